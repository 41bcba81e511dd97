' A COM-visible class that gives one entry point for each kind of WBS content: libraries,
' expansion sets, variables, phases and subjects. Each method passes the libraries provider, depth
' limit and ancestor-search flag through unchanged to a collection, and that collection does the
' gathering. The class keeps no state, so its methods can be called in any order.
Imports System.Runtime.InteropServices

Namespace Wbs

''' <summary>Represents a class which can create and manage WBS libraries.</summary>
<ComVisible(True)> _
<Guid("E4665E57-5148-4721-BE5F-3DABCB282C28")> _
Public Class WbsLibrarian
    Implements IWbsLibrarian

    Public Function GetWbsLibraries(ByVal librariesProvider As ILibrariesProvider, ByVal toDepth As Integer, ByVal searchAncestors As Boolean) As LibraryCollection Implements IWbsLibrarian.GetWbsLibraries
        ' Goes through the shared WbsLibrary.GetLibraries overload that takes all three arguments,
        ' which builds a LibraryCollection restricted to the WbsLibrary type.
        Return WbsLibrary.GetLibraries(librariesProvider, toDepth, searchAncestors)
    End Function

    Public Function GetExpansionSets(ByVal librariesProvider As ILibrariesProvider, ByVal toDepth As Integer, ByVal searchAncestors As Boolean) As ExpansionSetCollection Implements IWbsLibrarian.GetExpansionSets
        ' The other getters build their collection directly, so what toDepth and searchAncestors
        ' mean is decided inside each collection constructor.
        Return New ExpansionSetCollection(librariesProvider, toDepth, searchAncestors)
    End Function

    Public Function GetVariables(ByVal librariesProvider As ILibrariesProvider, ByVal toDepth As Integer, ByVal searchAncestors As Boolean) As VariableCollection Implements IWbsLibrarian.GetVariables
        Return New VariableCollection(librariesProvider, toDepth, searchAncestors)
    End Function

    Public Function GetPhases(ByVal librariesProvider As ILibrariesProvider, ByVal toDepth As Integer, ByVal searchAncestors As Boolean) As PhaseCollection Implements IWbsLibrarian.GetPhases
        Return New PhaseCollection(librariesProvider, toDepth, searchAncestors)
    End Function

    Public Function GetSubjects(ByVal librariesProvider As ILibrariesProvider, ByVal toDepth As Integer, ByVal searchAncestors As Boolean) As SubjectCollection Implements IWbsLibrarian.GetSubjects
        Return New SubjectCollection(librariesProvider, toDepth, searchAncestors)
    End Function

End Class

End Namespace
