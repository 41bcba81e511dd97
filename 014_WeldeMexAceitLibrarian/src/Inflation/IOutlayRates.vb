Imports System.Runtime.InteropServices

Namespace Inflation

''' <summary>
''' Outlay rates are decimal fractions. Per the member docs, stored values are clamped to the range
''' 0 to 1, so setting 1.2 keeps 1 and setting -0.1 keeps 0. Index 0 stays 0 because the base year
''' outlay is always 0. An index with no value reads as 0, so gaps count as zero outlay rather than
''' raising an error. RemoveAt refuses indexes 0 and 1.
''' </summary>
<Guid("021C7D6F-4944-4169-989F-29B7998F6AD8"), InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(True)>
Public Interface IOutlayRates

#Region "Properties"

#Region "Other"

#Region "Implicit Array Index"

	''' <summary>
	''' Gets or sets the starting year in which the outlay array starts.
	''' </summary>
	''' <value>The year (as a <see cref="System.Int16">short</see> integer) in which the outlay array starts.</value>
	''' <remarks>The starting year must be before or equal to the AppropriationCache's effective year.  The starting year
	''' must also be after the FirstYear of the <see cref="InflationTable">InflationTable</see>.</remarks>
	Property Year() As Short

	''' <summary>
	''' Gets the length of the outlay array.
	''' </summary>
	''' <value>The number (as an <see cref="System.Int32">integer</see>) of outlay values stored.</value>
	ReadOnly Property Count() As Integer

#End Region

#Region "Explicit Array Index"

	''' <summary>
	''' Gets or sets an individual outlay rate.
	''' </summary>
	''' <value>The individual outlay rate in decimal format.  If an attempt is made to store a value less than
	''' 0 or greater than 1, the value is clamped into that range.</value>
	''' <remarks>If no value is defined for the <paramref name="Index">Index</paramref>, 0 will be returned.
	''' This allows for missing years to have 0 outlays.  If the <paramref name="Index">Index</paramref> is 0, 
	''' the outlay value may not be set to anything other than 0.  This is because the base year outlay is always 0.</remarks>
	Default Property Value(ByVal Index As Integer) As Double

#End Region

	''' <summary>
	''' Indicates whether or not any modification have been made to the <see cref="OutlayRates">Rates</see>.
	''' </summary>
	''' <value>The value <b>True</b> is any modifications have been made; <b>otherwise</b>, <b>False</b>.</value>
	ReadOnly Property IsModified() As Boolean

#End Region

#End Region

#Region "Methods"

#Region "Implicit Array Index"

	''' <summary>
	''' Adds a value to the end of the array.
	''' </summary>
	''' <param name="Value">The value to add.  If an attempt is made to store a value less than
	''' 0 or greater than 1, the value is clamped into that range.</param>
	Sub Add(ByVal Value As Double)

#End Region

#Region "Explicit Array Index"

	' Member: item()
	''' <summary>
	''' Removes an item from the collection.
	''' </summary>
	''' <param name="Index">The index of the item to remove.  The index may not be
	''' less than 0 or 1 since the base year outlay is always 0, and the first year
	''' after the base year is the second year.</param>
	Sub RemoveAt(ByVal Index As Integer)

#End Region

#Region "Other"

	''' <summary>
	''' Clears all of the outlay rates.
	''' </summary>
	Sub Clear()

#End Region

#End Region

End Interface

End Namespace
