Imports System.Windows.Forms

Namespace Forms
Public Class Controls

    ''' <summary>
    ''' Repaints an item in a listview as being selected when it loses focus
    ''' </summary>
    ''' <param name="listView">ListView to repaint</param>
    ''' <comments>This has to be done, because in VB.net listview performance has been severly decreased by setting BeginUpdate() EndUpdate() after Items.Add</comments>
    Public Shared Sub FixListViewFocus(ByRef listView As ListView)
        ' Nothing is ignored. Only one item can hold focus, so with several selected the last
        ' enumerated keeps it.
        If listView IsNot Nothing Then
            For Each item As ListViewItem In listView.SelectedItems
                item.Focused = True
            Next
        End If
    End Sub

End Class

End Namespace
