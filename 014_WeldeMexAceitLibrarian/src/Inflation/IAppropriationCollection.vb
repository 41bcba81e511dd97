Imports System.Collections
Imports System.Runtime.InteropServices

Namespace Inflation

''' <summary>
''' Count is declared again even though ICollection has its own. An implementing class must map
''' both, for example with Implements IAppropriationCollection.Count, ICollection.Count. Find takes
''' Type ByRef so it can report which kind of ID matched.
''' </summary>
<Guid("BD5EA59F-FCE8-4DA9-AF8C-7B7E8EB3FDF4"), InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(True)>
Public Interface IAppropriationCollection
	Inherits ICollection

#Region "Properties"

#Region "Implicit Index"

	' Member: any
	ReadOnly Property Count() As Integer

#End Region

#Region "Explicit Index"

	' Member: any
	Default ReadOnly Property Item(Index As Integer) As Appropriation

#End Region

#End Region

#Region "Methods"

	' Member: method
	Function Add(Appropriation As Appropriation) As Integer

	' Member: method
	Function Remove(Appropriation As Appropriation) As Integer

	' Member: method
	Function RemoveAt(Index As Integer) As Appropriation

	' Member none
	Sub Clear()

	''' <summary>
	''' Finds a desired appropriation by looking either for the term or by the code.
	''' </summary>
	''' <param name="Id">The ID to use in searching the collection.</param>
	''' <param name="Type">The ID type (term or code).</param>
	Function Find(Id As String, ByRef Type As AppropriationTypeEnum) As Appropriation

	''' <summary>
	''' Searches for a term or code and returns the index at which the appropriation occurs in the 
	''' collection.
	''' </summary>
	''' <param name="Appropriation">The <see cref="Inflation.Appropriation">Appropriation</see> whose ID should be
	''' compared against the collection.</param>
	Function IndexOf(Appropriation As Appropriation) As Integer

#End Region

End Interface

End Namespace
