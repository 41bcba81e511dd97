Imports System.Runtime.InteropServices

Namespace Inflation

''' <summary>
''' Rate is indexed by DiscountRateEnum, so one object holds a Nominal and a Real rate. Example: 3%
''' real with 2% inflation gives 1.03 × 1.02 = 1.0506, which is 5.06% nominal.
''' </summary>
<Guid("EEE1C6DA-04E5-4CFB-9674-BA92D503A7F1"), InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(True)>
Public Interface IDiscountRates

#Region "Properties"

#Region "Implicit Index"

	' Member: any
	''' <summary>
	''' Gets or sets the number of years.
	''' </summary>
	''' <value>The number of years for this set of rates.</value>
	''' <remarks>The number of valid years is governed by the <see cref="DiscountTool">DiscountTool</see>.</remarks>
	Property Years() As Short

#End Region

#Region "Explicit Index"

	' Member: any
	''' <summary>
	''' Gets or sets the discount rate.
	''' </summary>
	''' <param name="type">The type of the discount rate: either nominal or real.</param>
	''' <returns>The value of the discount rate.</returns>
	Default Property Rate(ByVal type As DiscountRateEnum) As Double

#End Region

	''' <summary>
	''' Indicates whether or not any modification have been made to the <see cref="DiscountRates">Rates</see>.
	''' </summary>
	''' <value>The value <b>True</b> is any modifications have been made; otherwise, <b>False</b>.</value>
	ReadOnly Property IsModified() As Boolean

#End Region

End Interface

End Namespace
