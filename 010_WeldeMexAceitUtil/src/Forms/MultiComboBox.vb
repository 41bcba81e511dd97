' Owner-drawn combo box that can act as a normal single-select list or, in checkbox mode, keep
' several checked items in mCheckedItems in the order they were checked. Refill adds a shared
' Select All entry in checkbox mode and collapses empty strings into one shared Blanks entry.
' WndProc attaches a NativeWindow to the drop-down list the first time Windows announces the
' list's handle. That window turns clicks and the Space key into calls to OnCheckedChanged, which
' toggles items and then swallows the message so the list stays open. OnDrawItem draws a check box
' for each item and a summary such as "3 Values" in the edit area.
Option Compare Text

Imports System.Windows.Forms.VisualStyles

Namespace Forms

Public Class MultiComboBox
    Inherits AssociativeComboBox

#Region "Constants"

    ' Constants for this control's window procedure
    Private Const WM_CTLCOLORLISTBOX As Integer = &H134 ' This code is sent to the parent of the combo's ListBox before it paints
    Private Const WM_LBUTTONDOWN As Integer = &H201
    Private Const WM_KEYDOWN As Integer = &H100
    Private Const WM_COMMAND As Integer = &H111

    ' Constants for reflected messages
    Private Const OCM_MASK As Integer = &H2000
    Private Const OCM_COMMAND As Integer = OCM_MASK + WM_COMMAND

    Private Const VK_SPACE As Integer = &H20
    Private Const CB_SHOWDROPDOWN As Integer = 335
    Private Const CBN_CLOSEUP As Integer = 8
    Private Const CBN_SELENDOK As Integer = 9

#End Region  ' Constants

#Region "Helper Classes"

    Public Class SpecialItem

        Public Enum TypeEnum
            SelectAll
            Blanks
        End Enum

        Public Type As TypeEnum

        Public Sub New(ByVal itemType As TypeEnum)
            Me.Type = itemType
        End Sub

        Public Overrides Function ToString() As String
            ' Displays the item as its enum name wrapped in parentheses.
            Return String.Format("({0})", [Enum].GetEnumWords(Type))
        End Function

        ''' <summary>
        ''' Used to determine whether the item shows up in the count of available values
        ''' in the combo box, e.g. "(2) values selected" or "All values"
        ''' </summary>
        Public Overridable ReadOnly Property IncludeInCount() As Boolean
            Get
                ' Select All is left out of the count and Blanks is counted, so checking every
                ' real value plus Blanks gives "All Values".
                Return Type <> TypeEnum.SelectAll
            End Get
        End Property

    End Class

#End Region  ' Helper Classes

#Region "Members"

    ''' <summary>
    ''' Shared single instances that the code compares by reference with Is. Refill discards any
    ''' SpecialItem passed in and adds these instances instead.
    ''' </summary>
    Public Shared ReadOnly SelectAllItem As New SpecialItem(SpecialItem.TypeEnum.SelectAll)
    Public Shared ReadOnly BlanksItem As New SpecialItem(SpecialItem.TypeEnum.Blanks)

    ' Checked items for multi-select (in the order they were selected)
    Private mCheckedItems As New List(Of Object)

    Private mHelperWindow As HelperWindow

#End Region  '  Members

    Public Sub New()
        Me.New(False)
    End Sub

    Public Sub New(ByVal checkBoxes As Boolean)

        MyBase.New()

        ' The helper window is created before the list's handle exists, and WndProc attaches it
        ' later.
        mHelperWindow = New HelperWindow(Me, AddressOf OnCheckedChanged)
        ' Owner drawing is what routes every item through OnDrawItem, where the check boxes are
        ' painted.
        DrawMode = DrawMode.OwnerDrawFixed
        mHelperWindow.CheckBoxes = checkBoxes

    End Sub

    Public Sub New(ByVal textDelegate As Strings.StringConversionDelegate, _
                   ByVal checkBoxes As Boolean)

        MyBase.New(textDelegate)

        mHelperWindow = New HelperWindow(Me, AddressOf OnCheckedChanged)
        DrawMode = DrawMode.OwnerDrawFixed
        mHelperWindow.CheckBoxes = checkBoxes

    End Sub

#Region "Properties"

    Public Property CheckBoxes() As Boolean
        Get
            Return mHelperWindow.CheckBoxes
        End Get
        Set(ByVal value As Boolean)
            If mHelperWindow.CheckBoxes <> value Then
                ' Rebuilding the items adds or removes the Select All entry to match the new mode.
                mHelperWindow.CheckBoxes = value
                Refill()
            End If
        End Set
    End Property

    Public ReadOnly Property CheckedItems() As List(Of Object)
        Get
            ' Returns the live list rather than a copy, so callers who change it also change what
            ' is drawn as checked.
            Return mCheckedItems
        End Get
    End Property

#End Region  ' Properties

    Public Overrides Sub Refill(ByVal items As IEnumerable, ByVal restoreSelection As Boolean)

        Dim allItems As New List(Of Object)

        If CheckBoxes Then
            allItems.Add(SelectAllItem)
        End If

        For Each item As Object In items
            ' Nothing items fail both tests and are dropped. For example, {"A", "", "B", ""} in
            ' checkbox mode becomes Select All, A, Blanks, B, with Blanks placed where the first
            ' empty string appeared.
            If TypeOf (item) Is String Then
                Dim str As String = item
                If str <> String.Empty Then
                    allItems.Add(item)
                ElseIf Not allItems.Contains(BlanksItem) Then
                    allItems.Add(BlanksItem)
                End If
            ElseIf item IsNot Nothing AndAlso _
                   Not TypeOf (item) Is SpecialItem Then
                allItems.Add(item)
            End If
        Next

        MyBase.Refill(allItems, restoreSelection)

    End Sub

    Private Function OnCheckedChanged(ByVal index As Integer, _
                                      ByVal keyboard As Boolean) As Boolean

        If Not mHelperWindow.CheckBoxes Then

            ' Single item select
            SelectedIndex = index

        ElseIf index >= 0 Then

            ' A negative index, such as LastFocused before any item was focused, reaches no branch
            ' in checkbox mode and only triggers a redraw.
            Dim item As Object = Me(index)

            If item IsNot SelectAllItem Then
                mCheckedItems.Contains(item)
                If mCheckedItems.Contains(item) Then
                    mCheckedItems.Remove(item)
                Else
                    mCheckedItems.Add(item)
                End If
            Else
                ' Select All acts as a toggle. If every counted item is already checked, all are
                ' cleared; otherwise the unchecked ones, Blanks included, are appended in list
                ' order.
                If mCheckedItems.Count = GetItemCount() Then
                    mCheckedItems.Clear()
                Else
                    For Each nextItem As Object In GetItems()
                        If nextItem IsNot SelectAllItem AndAlso _
                           Not mCheckedItems.Contains(nextItem) Then
                            mCheckedItems.Add(nextItem)
                        End If
                    Next
                End If
            End If

        End If

        RefreshItems()
        Refresh()

        ' Because the result is always True, the helper window never passes the click or key to
        ' the list's default handling.
        Return True  ' Don't close the list

    End Function

    Protected Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)

        If (e.State And DrawItemState.Focus) <> 0 Then
            ' Records the focused row so that Space can toggle it later.
            mHelperWindow.LastFocused = e.Index
        End If

        Using backBrush As New SolidBrush(e.BackColor)
            e.Graphics.FillRectangle(backBrush, e.Bounds)
        End Using

        Dim itemText As String = String.Empty
        Dim textBounds As Rectangle = e.Bounds

        ' A non-negative index is a list row. Index -1 is the edit area, which shows the summary
        ' in checkbox mode.
        If e.Index >= 0 Then

            Dim item As Object = Me(e.Index)
            itemText = TextDelegate.Invoke(item)

            Dim checked As Boolean = False
            If item Is SelectAllItem Then
                checked = (mCheckedItems.Count = GetItemCount())
            Else
                checked = mCheckedItems.Contains(item)
            End If

            If mHelperWindow.CheckBoxes Then
                ' The text is moved 16 pixels right to make room for the check box drawn at the
                ' row's top-left corner.
                textBounds = New Rectangle(e.Bounds.X + 16, e.Bounds.Y, e.Bounds.Width - 16, e.Bounds.Height)
                CheckBoxRenderer.RenderMatchingApplicationState = True
                CheckBoxRenderer.DrawCheckBox(e.Graphics, e.Bounds.Location, textBounds, String.Empty, _
                                              e.Font, False, Generics.IIf(Of CheckBoxState)(checked, _
                                                                                        CheckBoxState.CheckedNormal, _
                                                                                        CheckBoxState.UncheckedNormal))
            End If

        ElseIf mHelperWindow.CheckBoxes Then

            If mCheckedItems.Count = 0 Then
                itemText = "Select Values"
            ElseIf mCheckedItems.Count = GetItemCount() Then
                itemText = "All Values"
            ElseIf mCheckedItems.Count = 1 Then
                itemText = TextDelegate.Invoke(mCheckedItems(0))
            Else
                itemText = String.Format("{0} Values", mCheckedItems.Count)
            End If

        End If

        ' Text is drawn in the inactive caption colour when the control is disabled.
        Using textBrush As New SolidBrush(Generics.IIf(Of Color)(Me.Enabled, e.ForeColor, SystemColors.InactiveCaptionText))
            e.Graphics.DrawString(itemText, e.Font, textBrush, textBounds.Location)
        End Using

    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        Dim msg As Integer = m.Msg
        ' Clearing the reflected-message bit lets the reflected form of WM_COMMAND, 0x2111, be
        ' handled by the WM_COMMAND case below.
        If (msg And OCM_MASK) <> 0 Then
            msg = msg And Not OCM_MASK
        End If
        Select Case msg
            ' This is the first thing Windows sends before it paints a combo box
            Case WM_CTLCOLORLISTBOX
                ' The list handle is taken only once, from the first such message.
                If mHelperWindow.Handle = IntPtr.Zero Then
                    mHelperWindow.AssignHandle(m.LParam)
                End If
                ' LParam contains the listbox handle
            Case WM_COMMAND
                ' The notification code is in the high word of WParam. On close-up in checkbox
                ' mode the selection is cleared, so the edit area draws the summary instead of one
                ' item.
                If (Convert.GetHiWord(m.WParam.ToInt32()) = CBN_CLOSEUP AndAlso CheckBoxes) Then
                    SelectedIndex = -1
                End If
        End Select
        MyBase.WndProc(m)
    End Sub

    Private Function GetItemCount() As Integer
        Dim count As Integer = GetCount()
        ' Starting from GetCount, one is subtracted for each special item that is Nothing or is
        ' excluded from the count.
        For Each item As SpecialItem In GetItems(Of SpecialItem)()
            If item Is Nothing OrElse Not item.IncludeInCount Then
                count -= 1
            End If
        Next
        Return count
    End Function

#Region "Helper Window"

    ' This class takes care of mouse clicks and Space - all keyboard and
    ' mouse events that need to check/uncheck an item

    Private Class HelperWindow
        Inherits NativeWindow

        ''' <summary>
        ''' Both constructors of the owning combo box overwrite this default.
        ''' </summary>
        Public CheckBoxes As Boolean = True
        Public LastFocused As Integer = -1
        Private mOwner As MultiComboBox

        Delegate Function CheckedDelegate(ByVal index As Integer, ByVal keyboard As Boolean) As Boolean
        Private mOnCheckedChanged As CheckedDelegate

        Public Sub New(ByVal owner As MultiComboBox, _
                       ByVal onCheckedChanged As CheckedDelegate)
            MyBase.New()
            mOwner = owner
            mOnCheckedChanged = onCheckedChanged
        End Sub

        Protected Overrides Sub WndProc(ByRef m As Message)
            If CheckBoxes Then
                If m.Msg = WM_LBUTTONDOWN Then
                    Dim itemHeight As Integer = mOwner.ItemHeight
                    ' Point(Integer) splits the value into x from the low 16 bits and y from the
                    ' high 16 bits. With an item height of 15, y = 40 is row 2, which passes the
                    ' check only if the list has at least 3 items. The computed row only gates the
                    ' call; the index passed is the owner's SelectedIndex.
                    Dim coords As New Point(m.LParam.ToInt32())
                    ' Checkbox clicked?
                    If coords.Y >= 0 AndAlso _
                       coords.X >= 1 AndAlso _
                       coords.Y \ itemHeight <= mOwner.Items.Count - 1 AndAlso _
                       coords.Y \ itemHeight >= 0 AndAlso _
                       mOnCheckedChanged.Invoke(mOwner.SelectedIndex, False) Then
                        Return
                    End If
                ElseIf m.Msg = WM_KEYDOWN AndAlso _
                       m.WParam.ToInt32() = VK_SPACE AndAlso _
                       mOnCheckedChanged.Invoke(LastFocused, True) Then
                    Return
                End If
            End If
            ' All other messages, and every message when checkboxes are off, go to the list's
            ' normal handling.
            MyBase.WndProc(m)
        End Sub

    End Class

#End Region  ' Helper Window

End Class

End Namespace
