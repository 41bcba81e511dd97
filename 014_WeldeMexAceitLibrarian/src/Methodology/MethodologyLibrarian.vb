' Forwards library queries for methodology content. GetLibraries passes the provider, depth and
' ancestor flag to MethodologyLibrary.GetLibraries, so the result holds only MethodologyLibrary
' sources. GetCers builds a CerCollection from the same three arguments plus a visibility setting.
Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Util
Imports WeldeMex.Aceit.Util.Collections

Namespace Methodology

  ''' <summary>
  ''' Represents the Methodologies sources
  ''' </summary>
  <Guid("6924EABA-3E00-4FA1-9596-236FD039FC9A")>
  <ComVisible(True)>
  Public Class MethodologyLibrarian
    Implements IMethodologyLibrarian

    Public Function GetLibraries(ByVal librariesProvider As ILibrariesProvider,
                                 ByVal toDepth As Integer,
                                 ByVal searchAncestors As Boolean) As LibraryCollection Implements IMethodologyLibrarian.GetLibraries
      Return MethodologyLibrary.GetLibraries(librariesProvider, toDepth, searchAncestors)
    End Function

    ''' <summary>
    ''' This method has no Implements clause, so callers reach it only through the class and not
    ''' through IMethodologyLibrarian.
    ''' </summary>
    Public Function GetCers(ByVal librariesProvider As ILibrariesProvider,
                            ByVal toDepth As Integer,
                            ByVal searchAncestors As Boolean,
                            ByVal cerVisibility As HierarchicalVisibilityEnum) As CerCollection
      Return New CerCollection(librariesProvider, toDepth, searchAncestors, cerVisibility)
    End Function

  End Class

End Namespace
