Imports System.Runtime.InteropServices

Namespace Inflation

''' <summary>
''' Represents the methodology for discounting expenditures.
''' </summary>
<ComVisible(True)>
Public Enum DiscountMethodEnum

	''' <summary>
	''' Assign the factor representing the inflation between the time
	''' of the expenditure and the base year.
	''' </summary>
	EndOfYear = 0

	''' <summary>
	''' Assign the factor representing the inflation between the
	''' midpoint of the year of the expenditure and the base year.
	''' </summary>
	MiddleOfYear = 1

	''' <summary>
	''' Assign the factor representing the inflation between the
	''' beginning of the year of the expenditure and the base year.
	''' </summary>
	BeginningOfYear = 2

End Enum

End Namespace
