' Declares the COM view of a WBS library: its phases, subjects and expansions, plus whether it has
' been modified.
Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Librarian.Aceit

Namespace Wbs
<ComVisible(True)> <Guid("187487E5-4D6C-4554-B32F-7DDBDDE9C768")> _
<InterfaceType(ComInterfaceType.InterfaceIsDual)> _
Public Interface IWbsLibrary
	
	ReadOnly Property Phases As PhaseCollection
	
	ReadOnly Property Subjects As SubjectCollection
	
	ReadOnly Property Expansions As ExpansionCollection
	
	ReadOnly Property IsModified As Boolean
	
End Interface
End Namespace
