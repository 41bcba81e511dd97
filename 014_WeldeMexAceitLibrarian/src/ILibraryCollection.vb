Imports System.Collections
Imports System.Runtime.InteropServices

''' <summary>
''' Represents a collection of libraries.
''' </summary>
<Guid("20E34349-729F-4D4F-A349-39E25BBEBF04"), InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(True)>
Public Interface ILibraryCollection

	Inherits ICollection

#Region "Properties"

#Region "Implicit Index"

	''' <summary>
	''' Gets the number of libraries in the collection.
	''' </summary>
	''' <value>The number of <see cref="Library">Libraries</see> in the collection.</value>
	ReadOnly Property Count() As Integer

#End Region

#Region "Explicit Index"

	''' <summary>
	''' Gets a library at the specified index.
	''' </summary>
	''' <param name="Index">The index of the desired library.</param>
	''' <value>The requested <see cref="Library">Library</see>.</value>
	Default ReadOnly Property Item(ByVal Index As Integer) As Library

#End Region

#End Region

#Region "Methods"

	''' <summary>
	''' Adds a <see cref="Library">Library</see> to the <see cref="LibraryCollection">collection</see>.
	''' </summary>
	''' <param name="Library">A <see cref="Library">Library</see> to add to the <see cref="LibraryCollection">collection</see>.</param>
	''' <returns>The index of the <see cref="Library">Library</see> added to the <see cref="LibraryCollection">collection</see>.</returns>
	Function Add(ByVal Library As Library) As Integer

	''' <summary>
	''' Removes a <see cref="Library">Library</see> from the <see cref="LibraryCollection">collection</see>.
	''' </summary>
	''' <param name="Library">The <see cref="Library">Library</see> to remove from the <see cref="LibraryCollection">collection</see>.</param>
	''' <returns>The index of the <see cref="Library">Library</see> removed from the <see cref="LibraryCollection">collection</see> or -1 if the <see cref="Library">Libary</see>
	''' was not found.</returns>
	Function Remove(ByVal Library As Library) As Integer

	''' <summary>
	''' Removes a <see cref="Library">Libary</see> from the <see cref="LibraryCollection">collection</see>.
	''' </summary>
	''' <param name="Index">The index of the <see cref="Library">Library</see> in the <see cref="LibraryCollection">collection</see>.</param>
	''' <returns>The <see cref="Library">Library</see> that was removed from the <see cref="LibraryCollection">collection</see>.</returns>
	Function RemoveAt(ByVal Index As Integer) As Library

	''' <summary>
	''' Clears the contents of the <see cref="LibraryCollection">collection</see>.
	''' </summary>
	Sub Clear()

	''' <summary>
	''' Searches for a <see cref="Library">Library</see> and returns the index at which the
	''' <see cref="Library">Library</see> occurs in the <see cref="LibraryCollection">collection</see>.
	''' </summary>
	''' <param name="Library">The <see cref="Library">Library</see> to search for.</param>
	''' <returns>The index of the <see cref="Library">Library</see> found or -1 if the
	''' <see cref="Library">Library</see> was not found.</returns>
	Function IndexOf(ByVal Library As Library) As Integer

	''' <summary>
	''' Searches for a <see cref="Library">Library</see> with a given name.
	''' </summary>
	''' <param name="Name">The name of the library to find.</param>
	''' <returns>The <see cref="Library">Library</see> with the given name if found; otherwise null.</returns>
	''' <remarks>The <see cref="Name">name</see> can not be empty or contain only white space.
	''' <para>This method is not case sensitive.</para></remarks>
	Function Find(ByVal Name As String) As Library

#End Region

End Interface
