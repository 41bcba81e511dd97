Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Workspace

Namespace Inflation

''' <summary>
''' An interface for an InflationLibrary which provides access to 
''' Inflation and Discount Table information.
''' </summary>
<Guid("59FD3E44-254C-48CB-AD19-80E7DCB0285A"), InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(True)>
Public Interface IInflationLibrary		' ... interface InflationLibrary

	''' <summary>
	''' Gets or sets the name of this <see cref="InflationLibrary">Library</see>.
	''' </summary>
	''' <value>The <see cref="String">name</see> of this <see cref="InflationLibrary">Library</see>.</value>
	Property Name() As String

	''' <summary>
	''' Gets a <see cref="LibraryCollection">collection</see> of <see cref="Library">Libraries</see>
	''' which belong to this <see cref="InflationLibrary">library</see>.
	''' </summary>
	''' <value>The <see cref="LibraryCollection">LibraryCollection</see> of <see cref="Library">Libraries</see>.</value>
	''' <remarks>The Libraries Collection is tied to the underlying data store.
	''' If an Inflation Sets or collection exist within the target database, 
	''' there will always be at least one <see cref="InflationLibrary">Library</see>
	''' even if the <see cref="LibraryCollection">LibraryCollection</see> is empty.
	''' This allows other objects to be attached to a library even if the only
	''' object attached is an Inflation Library type object.</remarks>
	ReadOnly Property Libraries() As LibraryCollection

	''' <summary>
	''' Gets a <see cref="InflationSetCollection">collection</see> of
	''' <see cref="InflationSet">Inflation Sets</see>.
	''' </summary>
	''' <value>A <see cref="InflationSetCollection">InflationSetCollection</see> containing all of the
	''' <see cref="InflationSet">Inflation Sets</see> that belong to this <see cref="InflationLibrary">
	''' Library</see>.</value>
	''' <remarks>A reference to a Collection is returned, rather than a copy of the
	''' collection.  Therefore, it is possible to alter the state of the sets
	''' by modifying the <see cref="InflationSetCollection">collection</see>.</remarks>
	ReadOnly Property InflationSets() As InflationSetCollection

	''' <summary>
	''' Indicates whether or not any modification have been made to the <see cref="InflationLibrary">Library</see>.
	''' </summary>
	''' <value>The value <b>True</b> is any modifications have been made; otherwise, <b>False</b>.</value>
	ReadOnly Property IsModified() As Boolean

End Interface

End Namespace
