Imports System.Runtime.InteropServices

Namespace Inflation

''' <summary>
''' Represents the type of discount rate in a set.
''' </summary>
<ComVisible(True)>
Public Enum DiscountRateEnum

	''' <summary>
	''' A Nominal Rate includes the average effect of inflation on prices over that same period, or: 
	''' <para>(1 + nominal interest rate) = (1 + real interest rate) * (1 + average expected rate of inflation)</para>
	'''   <para> Nominal Interest Rate: Stated in Dollars already adjusted for inflation (1 + Nominal Rate = (1 + Real Rate)*(1 + Inflation Rate)</para>
	''' for a period of time expressed in dollars.</summary>
	Nominal = 0

	''' <summary>
	''' A Real Rate does not include the average effect of inflation on prices over that same period, or:
	''' <para>(1 + real interest rate) = (1 + nominal interest rate) / (1 + average expected rate of inflation)</para>
	'''   <para> Real Interest Rate: Expressed in real dollars (constant dollars) as if no inflation over the period, or in dollars not adjusted for inflation</para>
	''' for a period of time expressed in dollars.</summary>
	Real = 1

End Enum

End Namespace
