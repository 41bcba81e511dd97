Option Compare Text

Namespace Methodology

    ' The constructors and the cer list of the partial class MethodologyFile (MethodologyFile.vb holds the rest).
    Partial Public Class MethodologyFile

        Private mCers As CerCollection

        ''' <summary>Creates an empty methodology file of library; its source is set when the library finds library.methodology.</summary>
        Public Sub New(library As Library)
            MyBase.New()
            mLibrary = library
            mCers = New CerCollection()
            mAggregatesTracker = New WeldeMex.Aceit.Util.Events.AggregatesTracker(Me, AddressOf OnModified, mCers)
        End Sub

        ''' <summary>Makes a copy of methodologyFile that belongs to library.</summary>
        Public Sub New(methodologyFile As MethodologyFile, library As Library)
            Me.New(library)
            Copy(methodologyFile)
        End Sub

    End Class

End Namespace
