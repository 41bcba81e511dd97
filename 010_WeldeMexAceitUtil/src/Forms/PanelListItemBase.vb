' Base control for one row of a PanelListBase. It keeps its owning panel, a row height, a
' selection state shown through shared highlight colors, and the current and pending visibility
' that the panel's Update reconciles. Clicking an item toggles its selection, and each real change
' raises SelectionChanged for the panel to forward.
Option Explicit On
Option Strict On

Imports System.Drawing
Imports System.Windows.Forms

Namespace Forms

Public Class PanelListItemBase
  Inherits Control

  ''' <summary>
  ''' The values are signed so the panel can multiply them by a row's height to get the layout
  ''' shift, and 0 means no change is pending.
  ''' </summary>
  Public Enum VisibilityEnum
    Hide = -1
    Show = 1
  End Enum

  Public Event SelectionChanged(sender As Object, e As EventArgs)


#Region "Colors"

  Public Shared StandardBackColor As Color = SystemColors.Window
  Public Shared StandardTextColor As Color = SystemColors.WindowText
  Public Shared SelectedBackColor As Color = SystemColors.Highlight
  Public Shared SelectedTextColor As Color = SystemColors.HighlightText

  Public Shared Sub ApplyColor(control As Control, selected As Boolean)
    If selected Then
      control.BackColor = SelectedBackColor
      control.ForeColor = SelectedTextColor
    Else
      control.BackColor = StandardBackColor
      control.ForeColor = StandardTextColor
    End If
  End Sub

#End Region

  Public Sub New(panelList As PanelListBase)
    mPanelList = panelList
    Me.Size = New Size(panelList.ClientSize.Width, PanelHeight)
    Me.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right
    ' Applies the standard colors without raising SelectionChanged, because mSelected already
    ' holds False.
    Selected = False
  End Sub

  Protected Shared ReadOnly InnerPadding As Integer = 4
  Private mPanelList As PanelListBase
  Public ReadOnly Property PanelList As PanelListBase
    Get
      Return mPanelList
    End Get
  End Property
  Public Overridable ReadOnly Property PanelHeight As Integer
    Get
      Return 24
    End Get
  End Property

  ''' <summary>
  ''' Nothing here is 0, which is not a member, so no change is pending until Hide or Show sets one.
  ''' </summary>
  Private mPendingVisibility As VisibilityEnum = Nothing
  Private mCurrentVisibility As VisibilityEnum = VisibilityEnum.Show
  Private mSelected As Boolean = False
  Public Overridable Property Selected As Boolean
    Get
      Return mSelected
    End Get
    Set(value As Boolean)
      ' Colors are applied on every set, even when the value is unchanged, but the event is raised
      ' only on a real change.
      ApplyColor(Me, value)
      If mSelected <> value Then
        mSelected = value
        RaiseEvent SelectionChanged(Me, New EventArgs())
      End If
    End Set
  End Property
  Public Property PendingVisibility As VisibilityEnum
    Get
      Return mPendingVisibility
    End Get
    Set(value As VisibilityEnum)
      mPendingVisibility = value
    End Set
  End Property
  Public Property CurrentVisibility As VisibilityEnum
    Get
      Return mCurrentVisibility
    End Get
    Set(value As VisibilityEnum)
      mCurrentVisibility = value
      If mCurrentVisibility = VisibilityEnum.Show Then
        Me.Visible = True
      ElseIf mCurrentVisibility = VisibilityEnum.Hide Then
        Me.Visible = False
      End If
    End Set
  End Property

  Public Overridable Overloads Sub Update()
    MyBase.Update()
  End Sub

  Protected Overridable Sub OnItemClick(sender As Object, e As EventArgs)
    Try
      ' Selection toggles only when the sender is this item itself, not another control whose
      ' click is passed here.
      If sender Is Me Then Selected = Not Selected
    Catch ex As Exception
      Exceptions.Exception.Display(ex)
    End Try
  End Sub

End Class

End Namespace
