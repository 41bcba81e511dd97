Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Namespace Inflation

''' <summary>
''' BeginUpdate and EndUpdate must be paired. Per their docs, events stay suppressed until EndUpdate
''' runs, so an exception that skips EndUpdate leaves notifications off; call EndUpdate in a Finally
''' block. DiscountRates hands out the live collection, not a copy, and editing it marks this table
''' modified. That in turn makes IsSigned return False, because any change since the signature was
''' validated counts as unsigned. Display returns False when the user cancels, so callers should
''' leave their own state unchanged in that case.
''' </summary>
<Guid("82703366-8E14-4ED7-AAA0-D2975D758FF0"), InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(True)>
Public Interface IDiscountTable

#Region "Properties"

	' MEMBER: property
	''' <summary>
	''' Gets or sets the <see cref="DiscountTable">DiscountTable's</see> Effective Year.
	''' </summary>
	''' <value>The year which this <see cref="DiscountTable">table</see> becomes effective.</value>
	Property EffectiveYear() As Short

	' MEMBER: property
	''' <summary>
	''' Gets or sets the <see cref="DiscountTable">DiscountTable</see> 
	''' <see cref="DiscountTable.Revision">Revision</see> Date.
	''' </summary>
	''' <value>The date this <see cref="DiscountTable">table</see> was created.</value>
	''' <remarks>The date could have come either from the underlying
	''' data source of the <see cref="DiscountTable">DiscountTable</see>
	''' or from the system clock.</remarks>
	Property Revision() As DateTime

	' MEMBER: property
	''' <summary>
	''' Gets the <see cref="DiscountTable">DiscountTable's</see> collection of 
	''' <see cref="DiscountRates">Rates</see> objects.
	''' </summary>
	''' <value>The <see cref="DiscountRatesCollection">Rates</see> for this 
	''' Table.</value>
	''' <remarks>This method does not return a copy of the
	''' rates collection.  Therefore, it is possible to alter the state of the
	''' rates by modifying the collection.  Any modification to the rates collection
	''' directly will mark the parent table as modified.</remarks>
	ReadOnly Property DiscountRates() As DiscountRatesCollection

	''' <summary>
	''' Indicates whether or not any modification have been made to the 
	''' <see cref="DiscountTable">DiscountTable</see>.
	''' </summary>
	''' <value>The value <b>True</b> is any modifications have been made; otherwise, 
	''' <b>False</b>.</value>
	ReadOnly Property IsModified() As Boolean

	''' <summary>
	''' Indicates whether or not the <see cref="DiscountTable">DiscountTable's</see> has
	''' been signed and whether or not any modifications have been made since the sign
	''' was last validated. If the table is not signed or any modification have been
	''' made, this method returns False.
	''' </summary>
	''' <remarks>If the table has been signed but the underlying data has been modified the
	''' time stamp may become corrupt.  This method validates the timestamp if a time
	''' stamp is present.</remarks>
	ReadOnly Property IsSigned() As Boolean
#End Region

#Region "Methods"

	' MEMBER: Method
	''' <summary>
	''' Begins a group of updates.  Any events that may be triggered by updates
	''' are suppressed until <see cref="EndUpdate">EndUpdate</see> is called.
	''' </summary>
	''' <seealso cref="EndUpdate"></seealso>
	''' <remarks>This method is needed for multi-threaded objects that should not be
	''' modified by any other thread during the update process.</remarks>
	Sub BeginUpdate()

	' MEMBER: Method
	''' <summary>
	''' Ends a group of updates.  Any events that may have been suppressed during
	''' the update period are now re-enabled and are triggered.
	''' </summary>
	''' <seealso cref="BeginUpdate"></seealso>
	''' <remarks>This method is needed for multi-threaded objects that should not be
	''' modified by any other thread during the update process.</remarks>
	Sub EndUpdate()

	' MEMBER: Method
	''' <summary>
	''' Displays a user interface which allows the user to change the 
	''' <see cref="DiscountTable">DiscountTable's</see> settings and items.
	''' </summary>
	''' <returns>True if the dialog was accepted; false if the dialog was
	''' canceled.</returns>
	''' <remarks>Typically, the Inflation Library will set the <see cref="Aceit.Packager.PackagerBase.DesktopProvider">DesktopProvider</see>
	''' at a higher level.  This method should use the Packager's UI Provider
	''' to maintain a consistent state and look for the application.  Therefore,
	''' this method will be overridable by higher level modules to provide
	''' the actual UI and this class may only implement the default UI provided by the
	''' <see cref="Aceit.Packager.PackagerBase.DesktopProvider">UI Provider</see>.</remarks>
	Function Display() As Boolean
#End Region

End Interface

End Namespace
