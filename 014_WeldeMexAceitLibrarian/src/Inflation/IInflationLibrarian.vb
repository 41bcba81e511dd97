Imports System.Runtime.InteropServices
Imports adodb
Imports WeldeMex.Aceit.Workspace

Namespace Inflation

''' <summary>
''' An interface for an InflationLibrary which Provides access to 
''' Inflation and Discount Table information.
''' </summary>
<Guid("403D676B-9992-42D6-89D0-966AE48321B5"), InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(True)>
Public Interface IInflationLibrarian

	''' <summary>
	''' Obtains a collection of inflation sets according to the provided
	''' text or criteria.
	''' </summary>
	''' <param name="LibrariesProvider">The libraries provider.</param>
	''' <param name="ToDepth">The maximum level in the Recordset hierarchy
	''' for which Inflation Sets should be considered.  If 0, only sets
	''' directly within the Recordset hierarchy will be returned.  If 1, then
	''' only the current Recordset and its parent Recordset will be searched.</param>
	''' <param name="SearchAncestors">True if the search should include Ancestor libraries,
	''' false otherwise.</param>
	''' <returns>The collection of Inflation Sets that match the provided criteria.</returns>
	Function GetInflationSets(LibrariesProvider As ILibrariesProvider, ToDepth As Integer, SearchAncestors As Boolean) As InflationSetCollection

	''' <summary>
	''' Obtains a collection of inflation tables according to the provided
	''' text or criteria.
	''' </summary>
	''' <param name="LibrariesProvider">The libraries provider.</param>
	''' <param name="ToDepth">The maximum level in the Recordset hierarchy
	''' for which Inflation Tables should be considered.  If 0, only tables
	''' directly within the Recordset hierarchy will be returned.  If 1, then
	''' only the current Recordset and its parent Recordset will be searched.</param>
	''' <param name="SearchAncestors">True if the search should include Ancestor libraries,
	''' false otherwise.</param>
	''' <returns>The collection of Inflation Tables that match the provided criteria.</returns>
	Function GetInflationTables(LibrariesProvider As ILibrariesProvider, ToDepth As Integer, SearchAncestors As Boolean) As InflationTableCollection

End Interface

End Namespace
