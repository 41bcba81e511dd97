Imports System.Runtime.InteropServices

Namespace Inflation

''' <summary>
''' Represents the methodology for calculating the composite rates.
''' </summary>
<ComVisible(True)>
Public Enum CompositeRateMethodEnum

	''' <summary>
	''' Do not create composite rates.
	''' </summary>
	None = 0

	''' <summary>
	''' Create the composite rates from the information given in the table.
	''' </summary>
	DirectRates = 1

	''' <summary>
	''' Create the composite rates using the standard outlay rates approach
	''' provided in the discount tool. Each year's compound growth rate is
	''' applied to each of the prior years' outlay rates.
	''' </summary>
	StandardOutlay = 2

	''' <summary>
	''' Create the composite rates using the Army outlay rates approach
	''' provided in the discount tool. The composite rate for any year is
	''' the compound rate for that year factored by the sum of the compound
	''' rates for that year and all previous years.
	''' </summary>
	ArmyOutlay = 3

	''' <summary>
	''' The composite rates follow the compound rate history.
	''' </summary>
	ComHist = 4

End Enum

End Namespace
