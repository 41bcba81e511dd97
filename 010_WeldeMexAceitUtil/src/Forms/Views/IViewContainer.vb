Option Strict On
Option Explicit On

#Region " Imports "

Imports System.Runtime.InteropServices

#End Region

Namespace Forms.Views
  ''' <summary>
  ''' Represents an object which retains visual elements to be used by a view provider.
  ''' </summary>
  Public Interface IViewContainer

#Region " Properties "

    ''' <summary>
    ''' Sets and references the owner for this object.
    ''' </summary>
    ''' <value>The owner for this object.</value>
    ''' <returns>The owner.</returns>
    ''' <remarks>The owner reference is limited to only one.</remarks>
    Property Owner() As IViewContainer

    ''' <summary>
    ''' Holds the views this container keeps for its view provider.
    ''' </summary>
    ReadOnly Property Views() As ViewCollection

    ''' <summary>
    ''' Gets and sets the parents tooltip provider.
    ''' </summary>
    ''' <value>The tooltip provider.</value>
    ''' <returns>The parent's ToolTip provider.</returns>
    Property ToolTipProvider() As System.Windows.Forms.ToolTip

    ''' <summary>
    ''' These members have the same names and types as those on System.Windows.Forms.Control, so a
    ''' Control subclass can implement them with its own Controls, Anchor, Text, Enabled and
    ''' Visible.
    ''' </summary>
    ReadOnly Property Controls() As System.Windows.Forms.Control.ControlCollection

    Property Anchor() As System.Windows.Forms.AnchorStyles

    Property Text() As String

    ''' <summary>
    ''' Property for setting whether or not to enable this object. Property is used for both child and top level
    ''' setting of this attribute.
    ''' </summary>
    ''' <returns>True if enabled.</returns>
    ''' <remarks></remarks>
    Property Enabled() As Boolean

    Property Visible() As Boolean

#End Region

#Region " Methods "

    ''' <summary>
    ''' Gets the working area used to determine placement for child views.
    ''' </summary>
    ''' <returns>The working area rectangle.</returns>
    Function GetWorkingArea() As System.Drawing.Rectangle

    ''' <summary>
    ''' Setup the next view to be used as the current view in a wizard card.
    ''' </summary>
    ''' <returns>False if enable card is false.</returns>
    Function Activate() As Boolean

#End Region

  End Interface
End Namespace
