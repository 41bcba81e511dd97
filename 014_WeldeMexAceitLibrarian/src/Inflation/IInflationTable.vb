Imports System.Runtime.InteropServices

Namespace Inflation

''' <summary>
''' IsSystem and IsFiscal are Util.TriState rather than Boolean, so a plain True/False test does not
''' cover every value. Setting Name changes only the in-memory name, which the library overwrites
''' when it assembles its tables. Revisions returns the live collection, so edits to it change this
''' table.
''' </summary>
<Guid("0BBE2BB3-9996-48CE-9FF7-313BF7CAA76E"), InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(True)>
Public Interface IInflationTable

#Region "Properties"

	' MEMBER: property
	ReadOnly Property IsSystem() As Util.TriState

	' MEMBER: property
	''' <summary>
	''' Gets or sets the <see cref="InflationTable">InflationTable's</see> name.
	''' </summary>
	''' <value>The name to assign to this <see cref="InflationTable">table</see>.</value>
	''' <remarks>The type of the underlying recordset is dynamic and in some cases may
	''' be read-only.  Since this is unknown, setting the name will not update the underlying recordset
	''' but will only update the name of the table in memory.  When the <see cref="InflationLibrary">Library</see>
	''' assembles the collection of tables, the given name will be overwritten with the correct name.</remarks>
	Property Name() As String

	' MEMBER: property
	''' <summary>
	''' Gets or sets the <see cref="InflationTable">InflationTable's</see> As Of Date.
	''' </summary>
	''' <value>The date this <see cref="InflationTable">table</see> was created.</value>
	Property AsOfDate() As DateTime

    ''' <summary>
    ''' InflationSets is the only member here without docs. Its position after AsOfDate still fixes
    ''' its slot in the dual-interface vtable.
    ''' </summary>
    ReadOnly Property InflationSets() As InflationSetCollection

	''' <summary>
	''' Gets whether or not the Inflation Table is defined according to fiscal years.
	''' </summary>
	''' <value>True if the Inflation Table is defined according to fiscal years; otherwise, False.</value>
	ReadOnly Property IsFiscal() As Util.TriState

	''' <summary>
	''' Gets the start month if the CCC is defined according to fiscal years.
	''' </summary>
	''' <value>The start month for the fiscal year, if the Inflation Table is defined according to fiscal years.</value>
	ReadOnly Property StartMonth() As Short

	''' <summary>
	''' Gets a reference to all of the rates for each of the table's years organized by revision date.
	''' </summary>
	''' <remarks>This property returns a reference to the internal collection of 
	''' <see cref="InflationTable.Rates">Rates</see>, not a copy of those rates.
	''' Therefore, it is possible to update the state of the rates collection by
	''' modifying the returned collection.</remarks>
	ReadOnly Property Revisions() As System.Collections.ICollection

	''' <summary>
	''' Gets a collection of <see cref="Appropriation">Appropriations</see>.
	''' </summary>
	''' <value>The <see cref="AppropriationCollection">AppropriationCollection</see> containing this table's
	''' <see cref="Appropriation">Appropriations</see>.</value>
	ReadOnly Property Appropriations() As AppropriationCollection

	''' <summary>
	''' Gets the collection of discount tables.
	''' </summary>
	''' <returns>The collection of discount tables.</returns>
	ReadOnly Property DiscountTables() As DiscountTableCollection

#End Region

End Interface

End Namespace
