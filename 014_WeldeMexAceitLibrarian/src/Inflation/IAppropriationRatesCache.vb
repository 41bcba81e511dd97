Imports System.Runtime.InteropServices

Namespace Inflation

''' <summary>
''' Default property, so rates(year) returns AnnualEscalationRate. Years are Short, so a year held
''' in an Integer outside -32768 to 32767 overflows on conversion before the call. Defined and
''' available years are separate properties, so the two spans need not match.
''' </summary>
<Guid("C7293F71-1FC8-4BE5-BF86-6AD9B8284741"), InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(True)>
Public Interface IAppropriationRatesCache
	''' <summary>
	''' Gets the annual escalation rate for the given year.
	''' </summary>
	''' <param name="Year">The year for which the escalation rate is desired.</param>
	''' <returns>The <see cref="AppropriationCache.AppropriationRates.AnnualEscalationRate">AnnualEscalationRate</see> from the 
	''' <see cref="InflationRatesCollection">RatesCollection</see> for the specified year.</returns>
	''' <exception cref="Exception">Appropriate exceptions are thrown in the event the collection of rates cannot be built.</exception>
	Default ReadOnly Property AnnualEscalationRate(ByVal Year As Short) As Double

	''' <summary>
	''' Gets the first year in which an inflation rate is defined.
	''' </summary>
	ReadOnly Property FirstDefinedYear() As Short

	''' <summary>
	''' Gets the last year in which an inflation rate is defined.
	''' </summary>
	ReadOnly Property LastDefinedYear() As Short

	''' <summary>
	''' Gets the first year in which an inflation rate is available.
	''' </summary>
	ReadOnly Property FirstAvailableYear() As Short

	''' <summary>
	''' Gets the last year in which an inflation rate is available.
	''' </summary>
	ReadOnly Property LastAvailableYear() As Short

	''' <summary>
	''' Gets whether or not the cache has been initialized.
	''' </summary>
	ReadOnly Property IsInitialized() As Boolean

	''' <summary>
	''' Expands the cache (currently only able to contract) to the specified first and last year.
	''' </summary>
	''' <param name="FirstYear">The first year to which to expand the cache.</param>
	''' <param name="SecondYear">The second year to which to expand the cache.</param>
	Sub Expand(ByVal FirstYear As Short, ByVal SecondYear As Short)

	''' <summary>
	''' Clears the cached values and reloads them.
	''' </summary>
	Sub Reset(DeferInitialize As Boolean)
	''' <summary>
	''' Initialize sits after Reset in the dual-interface layout. Together with IsInitialized, it
	''' lets a caller check and start the cache explicitly.
	''' </summary>
	Sub Initialize()
End Interface


End Namespace
