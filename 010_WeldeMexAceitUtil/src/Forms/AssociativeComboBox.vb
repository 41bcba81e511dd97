' A ComboBox that stores arbitrary objects in mItemList while the base Items list holds only their
' display strings, which mTextDelegate produces. The two lists share one index, because Refill
' adds to both in the same order and Clear empties both. Text and Item turn the base SelectedIndex
' into a string or an object through that shared index. A Text assigned while no objects are
' loaded is kept in mPendingSelection, which Text reports and which Refill then applies once and
' discards.
Imports System.ComponentModel


Namespace Forms

    Public Class AssociativeComboBox
        Inherits ComboBox

        Sub New()
            Me.New(Nothing)
        End Sub

        Sub New(textConverter As Strings.StringConversionDelegate)
            TextDelegate = textConverter
        End Sub


        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property TextDelegate As Strings.StringConversionDelegate
            Get
                Return mTextDelegate
            End Get
            Set(value As Strings.StringConversionDelegate)
                ' A null converter, including the one passed by the parameterless constructor,
                ' falls back to GetObjectText, so mTextDelegate is never Nothing.
                If value IsNot Nothing Then
                    mTextDelegate = value
                Else
                    mTextDelegate = AddressOf GetObjectText
                End If
            End Set
        End Property


        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overrides Property Text As String
            Get
                Dim selected = Me.Item

                If selected IsNot Nothing Then
                    Return mTextDelegate(selected)
                ElseIf mItemList.Count = 0 Then
                    Return mPendingSelection
                End If

                Return Nothing
            End Get
            Set(value As String)
                Dim index As Integer
                ' Matches by display string, ignoring case. If nothing matches and objects are
                ' loaded, the current selection is left as it is.
                index = Strings.FindCaseInsensitive(MyBase.Items, value)

                If index >= 0 AndAlso index < Items.Count Then
                    MyBase.SelectedIndex = index
                ElseIf index >= 0 Then
                    MyBase.SelectedIndex = -1
                ElseIf mItemList.Count = 0 Then
                    mPendingSelection = value
                End If
            End Set
        End Property


        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property Item As Object
            Get
                If MyBase.SelectedIndex >= 0 Then
                    ' The base index is used directly on mItemList, which relies on both lists
                    ' staying aligned.
                    Return mItemList(MyBase.SelectedIndex)
                End If

                Return Nothing
            End Get
            Set(value As Object)
                Dim index As Integer
                index = mItemList.IndexOf(value)

                If index >= 0 AndAlso index < Items.Count Then
                    MyBase.SelectedIndex = index
                ElseIf index >= 0 Then
                    MyBase.SelectedIndex = -1
                End If
            End Set
        End Property


        Default Public ReadOnly Property ItemAt(index As Integer) As Object
            Get
                If index >= 0 AndAlso index < mItemList.Count Then
                    Return mItemList(index)
                End If

                Return Nothing
            End Get
        End Property


        Public Shadows Sub Clear()
            MyBase.Items.Clear()
            mItemList.Clear()
        End Sub


        Public Overridable Overloads Sub Refill()
            ' Rebuilds from the current objects, which re-runs the converter (for example after
            ' TextDelegate changes) and keeps the selection.
            Me.Refill(mItemList.ToArray, True)
        End Sub


        Public Overridable Overloads Sub Refill(values As System.Collections.IEnumerable, restoreSelection As Boolean)
            ' Read before Clear, because afterwards the list is empty and Text would only return
            ' the pending value. When the list was already empty, this carries a pending value
            ' through instead.
            Dim savedText = Text

            Clear()

            If values IsNot Nothing Then
                For Each entry In values
                    ' The string and its object are added together so that base index i always
                    ' names mItemList(i).
                    MyBase.Items.Add(Strings.AutoSelect(mTextDelegate(entry), ""))
                    mItemList.Add(entry)
                Next
            End If

            If restoreSelection Then
                ' Restores by text, so if "Blue" was selected and the new values show "blue", that
                ' entry becomes selected.
                Text = savedText
            End If

            ' A pending value is therefore used by at most one Refill.
            mPendingSelection = Nothing
        End Sub


        Public Function IndexOf(value As Object) As Integer
            Return mItemList.IndexOf(value)
        End Function


        Public Function GetCount() As Integer
            Return mItemList.Count
        End Function

        Public Function GetCount(Of T)() As Integer
            Dim typed = Array.GetArray(Of T)(mItemList)

            ' Returns 0 when no typed array comes back.
            If typed IsNot Nothing Then
                Return typed.Length
            End If

            Return 0
        End Function


        Public Function GetItems() As Object()
            Return mItemList.ToArray
        End Function

        Public Function GetItems(Of T)() As T()
            Return Array.GetArray(Of T)(mItemList)
        End Function


        Private Function GetObjectText(value As Object) As String
            If value IsNot Nothing Then
                Return value.ToString
            End If

            Return Nothing
        End Function


        Private mTextDelegate As Strings.StringConversionDelegate

        Private mItemList As New List(Of Object)
        Private mPendingSelection As String

    End Class

End Namespace
