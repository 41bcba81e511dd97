' Declares the COM entry point for WBS data. It has five functions, and each one takes the same
' libraries provider, depth and ancestor-search flag. They return typed collections of libraries,
' expansion sets, phases, subjects and variables. Because the interface is dual with a fixed Guid,
' changing member order or signatures alters the contract that existing COM clients bind to.
Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Librarian.Aceit

Namespace Wbs
<ComVisible(True)> <Guid("E3E1DFBF-708F-467C-8B1E-472441AD75BE")> _
<InterfaceType(ComInterfaceType.InterfaceIsDual)> _
Public Interface IWbsLibrarian
	Function GetWbsLibraries(ByVal LibrariesProvider as ILibrariesProvider, _
	  ByVal ToDepth as Integer, ByVal SearchAncestors as Boolean) As LibraryCollection
	Function GetExpansionSets(ByVal LibrariesProvider as ILibrariesProvider, _
	  ByVal ToDepth as Integer, ByVal SearchAncestors as Boolean) As ExpansionSetCollection
	Function GetPhases(ByVal LibrariesProvider as ILibrariesProvider, _
	  ByVal ToDepth as Integer, ByVal SearchAncestors as Boolean) As PhaseCollection
	Function GetSubjects(ByVal LibrariesProvider as ILibrariesProvider, _
	  ByVal ToDepth as Integer, ByVal SearchAncestors as Boolean) As SubjectCollection
	Function GetVariables(ByVal LibrariesProvider as ILibrariesProvider, _
	  ByVal ToDepth as Integer, ByVal SearchAncestors as Boolean) As VariableCollection
End Interface
End Namespace
