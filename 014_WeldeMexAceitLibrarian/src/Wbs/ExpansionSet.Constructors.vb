Option Compare Text

Imports WeldeMex.Aceit.Workspace

Namespace Wbs

    ' The constructors of the partial class ExpansionSet (ExpansionSet.vb holds the rest).
    Partial Public Class ExpansionSet

        Public Sub New()
            MyBase.New()
            mExpansions = New ExpansionCollection()
            mPropertiesTracker = New Util.Events.PropertiesTracker(Me, AddressOf OnModified)
            mAggregatesTracker = New Util.Events.AggregatesTracker(Me, AddressOf OnModified, mExpansions)
        End Sub

        ''' <summary>Opens the set with the given id stored in source, in library.</summary>
        Public Sub New(ByVal source As SourceBase, ByVal id As String, ByVal library As Library)
            Me.New()
            mId = id
            mLibrary = library
            If library IsNot Nothing Then mIsSystem = library.IsSystem
            Me.Source = source
        End Sub

        ''' <summary>Makes a copy of original that belongs to library.</summary>
        Public Sub New(ByVal original As ExpansionSet, ByVal library As Library)
            Me.New()
            mLibrary = library
            Copy(original)
        End Sub

    End Class

End Namespace
