' Stacks list items vertically in a scrollable, bordered panel, each PanelGap pixels below the
' lowest existing item. Hide and Show only record a pending state on an item. Update then applies
' all pending states in one pass and shifts the items after each change by the space freed or
' needed. Each added item's SelectionChanged is forwarded through this panel's own event, and the
' handler is detached again on Remove and Clear.
Option Explicit On
Option Strict On

Namespace Forms

Public Class PanelListBase
	Inherits Panel

  Public Event SelectionChanged(sender As Object, e As EventArgs)
  Public Sub New()
    MyBase.New()
    Me.BorderStyle = BorderStyle.Fixed3D
    Me.BackColor = SystemColors.ControlDark
    Me.AutoScroll = True
  End Sub

  Public Shared ReadOnly PanelGap As Integer = 4

  Public ReadOnly Property ListItems() As PanelListItemBase()
    Get
      Return Array.GetArray(Of PanelListItemBase)(Controls)
    End Get
  End Property

  ''' <summary>
  ''' Only items that are both selected and currently shown count, so a selected item that has been
  ''' hidden is left out.
  ''' </summary>
  Public ReadOnly Property SelectedListItems() As PanelListItemBase()
    Get
      Dim ItemList As New List(Of PanelListItemBase)
      For Each ListItem As PanelListItemBase In Me.ListItems
        If ListItem.Selected AndAlso ListItem.CurrentVisibility = PanelListItemBase.VisibilityEnum.Show Then ItemList.Add(ListItem)
      Next ListItem
      Return ItemList.ToArray
    End Get
  End Property

  Protected Sub Add(listItem As PanelListItemBase)
    Add(listItem, GetBottom() + PanelGap)
  End Sub

  Private Sub Add(listItem As PanelListItemBase, top As Integer)
    If listItem Is Nothing Then Exit Sub
    listItem.Location = New Point(PanelGap, top)
    ' Width leaves a PanelGap margin on both sides, and height comes from the item's PanelHeight,
    ' which is 24 unless overridden.
    listItem.Size = New Size(Me.ClientSize.Width - PanelGap * 2, listItem.PanelHeight)
    AddHandler listItem.SelectionChanged, AddressOf OnSelectionChanged
    Me.Controls.Add(listItem)
  End Sub

  Protected Sub AddRange(ParamArray listItems As PanelListItemBase())
    Dim Top As Integer = GetBottom()
    For Each listItem As PanelListItemBase In listItems
      Add(listItem, Top + PanelGap)
      Top = listItem.Bottom
    Next
  End Sub

  Public Sub Remove(listItem As PanelListItemBase)
    If Controls.Contains(listItem) Then
      Me.Hide(listItem, True)
      Me.Controls.Remove(listItem)
      RemoveHandler listItem.SelectionChanged, AddressOf OnSelectionChanged
    End If
  End Sub

  Public Sub Clear()
    For Each listItem As PanelListItemBase In Me.ListItems
      Me.Controls.Remove(listItem)
      RemoveHandler listItem.SelectionChanged, AddressOf OnSelectionChanged
    Next
  End Sub

  Public Overloads Sub Hide(listItem As PanelListItemBase, immediate As Boolean)
    If listItem IsNot Nothing Then listItem.PendingVisibility = PanelListItemBase.VisibilityEnum.Hide
    If immediate Then Update()
  End Sub

  Public Overloads Sub Show(listItem As PanelListItemBase, immediate As Boolean)
    If listItem IsNot Nothing Then listItem.PendingVisibility = PanelListItemBase.VisibilityEnum.Show
    If immediate Then Update()
  End Sub

  Public Overloads Sub Update()
    MyBase.Update()
    ' Gap is the net shift from items earlier in Controls order. It is added to each item before
    ' that item's own change counts, so an item never moves for its own hide or show.
    Dim Gap As Integer = 0
    For Each listItem As PanelListItemBase In Me.ListItems
      If Gap <> 0 Then
        listItem.Top += Gap
      End If
      If [Enum].IsDefined(listItem.PendingVisibility) AndAlso listItem.PendingVisibility <> listItem.CurrentVisibility Then
        ' Hide is -1 and Show is 1, so hiding a 24-high first item gives -1 * (24 + 4) = -28 and
        ' moves a second item from top 32 up to 4.
        Gap += CInt(listItem.PendingVisibility) * (listItem.Height + PanelGap)
        listItem.CurrentVisibility = listItem.PendingVisibility
        ' Resetting to Nothing stores 0, which IsDefined rejects, so each pending change is
        ' applied only once.
        listItem.PendingVisibility = Nothing
      End If
      listItem.Update()
    Next listItem
  End Sub

  Public Overridable Sub OnSelectionChanged(sender As Object, e As EventArgs)
    RaiseEvent SelectionChanged(sender, e)
  End Sub

  Private Function GetBottom() As Integer
    Dim Bottom As Integer = 0
    For Each listItem As PanelListItemBase In Me.ListItems
      Bottom = System.Math.Max(Bottom, listItem.Bottom)
    Next listItem
    Return Bottom
  End Function

End Class

End Namespace
