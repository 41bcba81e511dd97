Imports System.Runtime.InteropServices
Imports adodb
Imports WeldeMex.Aceit.Workspace

''' <summary>
''' An interface for ACEIT Librarian.
''' </summary>
<Guid("0A434440-239A-43A1-BC11-8CD1ACC08182"), InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(True)>
Public Interface IAceitLibrarian

	''' <summary>
	''' Gets the <see cref="Packager">Library Manager</see>.
	''' </summary>
	ReadOnly Property Packager As Workspace.Packager

	''' <summary>
	''' Gets or sets the path to the System Libraries.
	''' </summary>
	Property SystemLibrariesPath As String

	''' <summary>
	''' Gets or sets the path to the User Libraries.
	''' </summary>
	Property UserLibrariesPath As String

	''' <summary>
	''' Gets or sets the path to the Custom Shared.
	''' </summary>
	Property CustomSharedPath As String


	''' <summary>
	''' Initializes the Library Manager.
	''' </summary>
	''' <param name="Packager">The Packager to associate with the Librarian.</param>
	Sub Initialize(Packager As Workspace.Packager)


	''' <summary>
	''' Returns a boolean value that indicates whether or not a <see cref="SourceBase">Source</see> is a system source.
	''' </summary>
	''' <param name="Source">The <see cref="SourceBase">Source</see> to examine.</param>
	''' <returns>Returns a boolean value that indicates whether or not the <see cref="SourceBase">Source</see> is a system source.</returns>
	Function IsSystemSource(Source As SourceBase) As Boolean


	''' <summary>
	''' deprecated
	''' </summary>
	Function GetDefinitions(LibrariesProvider As ILibrariesProvider, ToDepth As Integer, SearchAncestors As Boolean) As DefinitionCollection


End Interface
