Imports System.Runtime.InteropServices

Namespace Inflation

''' <summary>
''' Year is the key inside InflationRatesCollection, since Find and IndexOf match on it. Changing
''' Year on an object that is already in a collection changes which lookups find it. Escalation,
''' Compound and Composite are separate settable values.
''' </summary>
<Guid("6F862617-9D35-4532-B937-FC6251F124A0"), InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(True)>
Public Interface IInflationRates

#Region "Properties"

#Region "Implicit Index"

	' Member: any
	''' <summary>
	''' Gets or sets the effective year.
	''' </summary>
	''' <value>The year (as a <see cref="System.Int16">short</see> integer) for which this
	''' set of <see cref="InflationRates">Rates</see> is defined.</value>
	''' <remarks>The range of valid years is defined by the <see cref="AppropriationCache">AppropriationCache</see>.</remarks>
	Property Year() As Short

#End Region

#Region "Explicit Index"

	' Member: any
	''' <summary>
	''' The annual escalation rate for the year.
	''' </summary>
	''' <value>The annual escalation <see cref="System.double">(double)</see> value for the year.</value>
	Property Escalation() As Double

	''' <summary>
	''' The annual compound growth rate for the year.
	''' </summary>
	''' <value>The annual compound growth <see cref="System.double">(double)</see> value for the year.</value>
	Property Compound() As Double

	''' <summary>
	''' The annual composite rate for the year.
	''' </summary>
	''' <value>The annual composite <see cref="System.double">(double)</see> value for the year.</value>
	Property Composite() As Double

#End Region

	''' <summary>
	''' Indicates whether or not any modification have been made to the <see cref="InflationRates">Rates</see>.
	''' </summary>
	''' <value>The value <b>True</b> is any modifications have been made; otherwise, <b>False</b>.</value>
	ReadOnly Property IsModified() As Boolean

#End Region

End Interface

End Namespace
