Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Util

Namespace Inflation

''' <summary>
''' Represents the base class for a cache of inflation/escalation data.
''' </summary>
''' <remarks>The cache stores the inflation/escalation data for a CCC
''' Potential Vendor. This data includes AppropriationRates, Composite Rates
''' (25-year outlay data), and Discount Rates. In addition to the actual
''' data, this cache provides caching and business logic to
''' start the cache and find values it stores, given an vendor code or term, or
''' engine request.</remarks>
<Guid("68CF6ED9-554E-4783-8493-7093392BB991"), InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(True)>
Public Interface IAppropriation

#Region "Properties"

	''' <summary>
	''' Gets or sets the name of the <see cref="Appropriation">Appropriation</see>.
	''' </summary>
	''' <value>The <see cref="String">name</see> of the <see cref="Appropriation">Appropriation</see>.</value>
	Property Name() As String

	''' <summary>
	''' Gets or sets the appropriation code.
	''' </summary>
	''' <value>The code that uniquely identifies the Comptroller Commodity Code appropriation type.</value>
	Property Code() As Integer

	''' <summary>
	''' Gets or sets the appropriation term.  
	''' </summary>
	''' <value>The term that uniquely identifies the Comptroller Commodity Code appropriation type.</value>
	Property Term() As String

	''' <summary>
	''' Gets or sets the base year.
	''' </summary>
	''' <value>The base-year of the appropriation.</value>
	Property BaseYear() As Short

	''' <summary>
	''' Gets or Sets whether or not the cache is defined according to fiscal years.
	''' </summary>
	''' <value>True if the staffing matrix is defined according to fiscal years; otherwise, False.</value>
	Property IsFiscal() As Boolean

	''' <summary>
	''' Gets or Sets the start month if the Appropriation is defined according to fiscal years.
	''' </summary>
	''' <value>The start month for the fiscal year, if the appropriation is defined according to fiscal years.</value>
	Property StartMonth() As Short

	''' <summary>
	''' Gets or sets the revision date of the appropriation.
	''' </summary>
	''' <value>The revision <see cref="Date">date</see> of the appropriation.</value>
	Property Revision() As DateTime

	''' <summary>
	''' Gets or sets the effective value for the FMS annual escalation rate.  This is
	''' a region-wide rate that is derived from the omb NNecon data.
	''' </summary>
	''' <value>The <see cref="System.Double">value</see> of this cache's escalation rate.</value>
	''' <remarks>The setter may clamp the value within a certain range for validation.  The actual
	''' range of valid values will be implementation specific.</remarks>
	Property AnnualEscalation() As Double

	''' <summary>
	''' Gets or sets the service agency (USA, USAF, USN, USMC).
	''' </summary>
	''' <value>The service agency.</value>
	Property Agency() As String

	''' <summary>
	''' Gets or sets the currency code.
	''' </summary>
	''' <value>The currency code to which this table is normalized.</value>
	Property Currency() As String

	''' <summary>
	''' Gets or sets the source code.
	''' </summary>
	''' <value>The source code of the table.</value>
	Property SourceCode() As String

	''' <summary>
	''' Gets or sets the Source Description of the table.
	''' </summary>
	''' <value>The detailed description of the table.</value>
	Property SourceDescription() As String

	''' <summary>
	''' Gets or sets the Phase of the table.
	''' </summary>
	''' <value>The detailed description of the table.</value>
	''' <remarks>This field was called Fund in prior versions of Inflation tables.</remarks>
	Property Phase() As String

	''' <summary>
	''' Determines if the cache should calculate and store a collection of
	''' compound rates, or whether the caller should be given the base rates.
	''' </summary>
	''' <value>The <see cref="Util.TriState">value</see> determining if the cache should calculate
	''' and store the compound rates for the first year.</value>
	''' <remarks>If set to Auto or true, the compounded rates are always calculated whenever the effective year changes.
	''' If not, reading the valus returns only the base rates, and the type of value returned depends on the base class.</remarks>
	Property CalculateCompoundRates() As Util.TriState

	''' <summary>
	''' Gets or sets the composite rate methodology.
	''' </summary>
	''' <value>The <see cref="CompositeRateMethodEnum">CompositeRateMethodEnum</see> that represents the methodology for calculating the composite rates.</value>
	''' <remarks>The composite rates are only calculated if <see cref="CalculateCompoundRates">CalculateCompoundRates</see> is set to Auto or true.</remarks>
	Property CompositeRatesMethod() As CompositeRateMethodEnum

	''' <summary>
	''' Gets the outlay rates collection.
	''' </summary>
	ReadOnly Property OutlayRates() As OutlayRatesCollection

	''' <summary>
	''' Gets the inflation rates collection.
	''' </summary>
	ReadOnly Property InflationRates() As InflationRatesCollection

	''' <summary>
	''' Gets the inflation/escalation cache.
	''' </summary>
	''' <value>The actual cached inflation/escalation rates, both historical and forecast.</value>
	''' <remarks>This returns the <see cref="AppropriationRatesCache">AppropriationRatesCache</see>.</remarks>
	ReadOnly Property RateCache() As AppropriationRatesCache

	''' <summary>
	''' Indicates whether or not any modification have been made to the <see cref="Appropriation">Appropriation</see>.
	''' </summary>
	''' <value>The value <b>True</b> if any modifications have been made; otherwise, <b>False</b>.</value>
	ReadOnly Property IsModified() As Boolean

	''' <summary>
	''' IsSigned has no setter, so through this interface a caller can only check for a signature,
	''' not apply one. Unlike IDiscountTable.IsSigned, nothing here says that edits made after
	''' signing turn it False. When the state of the data matters, check IsModified as well rather
	''' than relying on this flag alone. Its slot, between IsModified and the Methods region, is
	''' part of the dual-interface layout under this GUID. Moving it would shift Inflate, Expend,
	''' BeginUpdate and EndUpdate for early-bound COM clients, so add new members only after
	''' EndUpdate.
	''' </summary>
	ReadOnly Property IsSigned() As Boolean

#End Region

#Region "Methods"

	''' <summary>
	''' Inflates a value given the year to use as a base and the year to inflate-to.  This method checks only
	''' one table.
	''' </summary>
	''' <param name="Value">The value to inflate.</param>
	''' <param name="FromYear">The base year.</param>
	''' <param name="ToYear">The year to which the value is inflated.</param>
	''' <param name="Method">The methodology for inflating the value.</param>
	''' <returns>The inflated value.</returns>
	Function Inflate(Value As Double, FromYear As Short, ToYear As Short, Method As InflationMethodEnum) As Double

	''' <summary>
	''' Expends the given value into the future.
	''' </summary>
	''' <param name="values">The base year value.</param>
	''' <param name="baseYear">The base year.</param>
	''' <param name="firstYear">The first year.</param>
	''' <param name="inflate">True to inflate the values, false to keep the values constant.</param>
	''' <returns>The expended values.</returns>
	Function Expend(values() As Double, baseYear As Short, firstYear As Short, inflate As Boolean) As Double()

	''' <summary>
	''' Begins an Update.  Updates are expected to update each other, and to enable coalescing of updates into more
	''' direct updates to the database.
	''' </summary>
	''' <remarks>Whenever an object is updating itself, it should set the update state of elements contained within.</remarks>
	Sub BeginUpdate()


	''' <summary>
	''' Ends an Update, completing the Update Session and saving any work to the database.
	''' </summary>
	Sub EndUpdate()

#End Region

End Interface

End Namespace
