Option Compare Text
Option Explicit On
Option Strict On

Imports WeldeMex.Aceit.Util.Events

Namespace Wbs

    ' The constructors of the partial class WbsFile (WbsFile.vb holds the rest).
    Partial Public Class WbsFile

        ''' <summary>Creates an empty wbs file of library; its source is set when the library finds library.wbs.</summary>
        Public Sub New(ByVal library As Library)
            MyBase.New()
            mLibrary = library
            mExpansions = New ExpansionCollection()
            mVariables = New VariableCollection()
            mPhases = New PhaseCollection()
            mSubjects = New SubjectCollection()
            mAggregatesTracker = New AggregatesTracker(Me, AddressOf OnModified, mExpansions, mVariables, mPhases, mSubjects)
        End Sub

        ''' <summary>Makes a copy of wbsFile that belongs to library.</summary>
        Public Sub New(ByVal wbsFile As WbsFile, ByVal library As Library)
            Me.New(library)
            Copy(wbsFile)
        End Sub

    End Class

End Namespace
