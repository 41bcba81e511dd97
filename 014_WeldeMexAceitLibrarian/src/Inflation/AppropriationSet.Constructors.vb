Option Compare Text

Imports Util = WeldeMex.Aceit.Util

Namespace Inflation

    ' The constructors of AppropriationSet (AppropriationSet.vb holds the rest of the class).
    Partial Public Class AppropriationSet

        Public Sub New()
            MyBase.New()
            mPropertiesTracker = New Util.Events.PropertiesTracker(Me, AddressOf OnModified)
        End Sub

        ''' <summary>Creates an empty set for a system (True) or user library.</summary>
        Public Sub New(ByVal isSystem As Boolean)
            Me.New()
            mIsSystem = isSystem
        End Sub

        ''' <summary>Makes a copy of appropriationSet that belongs to library.</summary>
        Public Sub New(ByVal appropriationSet As AppropriationSet, ByVal library As Library)
            Me.New()
            Copy(appropriationSet)
            mLibrary = library
        End Sub

        ''' <summary>Opens the set stored in source, in library.</summary>
        Public Sub New(ByVal name As String, ByVal source As Workspace.SourceBase, ByVal library As Library)
            MyBase.New(name, source)
            mPropertiesTracker = New Util.Events.PropertiesTracker(Me, AddressOf OnModified)
            mLibrary = library
            If library IsNot Nothing Then mIsSystem = library.IsSystem
        End Sub

    End Class

End Namespace
