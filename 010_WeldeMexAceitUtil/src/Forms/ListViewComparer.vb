' Sorts ListView items for a ListView's sorter, in three stages. Items whose ImageIndex is a key
' of ImageIndicieZOrder come ahead of all others, and among themselves a higher mapped rank comes
' first. Items still tied are compared on the text of sub-item Column, using a comparer registered
' for that column or a case-insensitive comparer otherwise. The direction in Order is applied only
' in this text stage, so image precedence and missing sub-items ignore the sort direction.
Option Explicit On
' The sort comparer
Imports System.Windows.Forms

Namespace Forms
Public Class ListViewComparer
    Implements IComparer

    ' The column currently being used to sort the ListView.
    Private mObjectCompare As New CaseInsensitiveComparer
    Private mColumn As Integer = 0
    Private mOrder As SortOrder = SortOrder.None
    Private mBlankLast As Boolean = False
    ''' <summary>
    ''' Maps image index to rank; larger ranks sort earlier.
    ''' </summary>
    Private mTopImageIndicies As New Dictionary(Of Integer, Integer)
    ''' <summary>
    ''' Per-column comparers keyed by column index; they receive the two sub-item strings, not the
    ''' items.
    ''' </summary>
    Private mSpecialColumnComparers As New Dictionary(Of Integer, IComparer)

    Public ReadOnly Property SpecialColumnComparers() As Dictionary(Of Integer, IComparer)
        Get
            Return mSpecialColumnComparers
        End Get
    End Property

    Public ReadOnly Property ImageIndicieZOrder() As Dictionary(Of Integer, Integer)
        Get
            Return mTopImageIndicies
        End Get
    End Property

    Public Property Column() As Integer
        Get
            Return mColumn
        End Get
        Set(ByVal Value As Integer)
            mColumn = Value
        End Set
    End Property

    Public Property Order() As SortOrder
        Get
            Return mOrder
        End Get
        Set(ByVal Value As SortOrder)
            mOrder = Value
        End Set
    End Property

    Public Property BlankLast() As Boolean
        Get
            Return mBlankLast
        End Get
        Set(ByVal value As Boolean)
            mBlankLast = value
        End Set
    End Property

    ' Compare the items in the appropriate column
    ' for objects x and y.
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        ' With no sort order every pair compares equal, so the list keeps no particular ordering.
        If Order = SortOrder.None Then Return 0

        Dim listX As ListViewItem
        Dim listY As ListViewItem

        listX = CType(x, ListViewItem)
        listY = CType(y, ListViewItem)

        ' Give the top images precedence.
        Dim topImageX As Boolean = mTopImageIndicies.ContainsKey(listX.ImageIndex)
        Dim topImageY As Boolean = mTopImageIndicies.ContainsKey(listY.ImageIndex)
        If topImageX AndAlso Not topImageY Then
            Return -1
        ElseIf Not topImageX AndAlso topImageY Then
            Return 1
        Else
            If topImageX AndAlso topImageY Then
                Dim topImageOrderX As Integer = mTopImageIndicies(listX.ImageIndex)
                Dim topImageOrderY As Integer = mTopImageIndicies(listY.ImageIndex)
                ' The rank difference is taken Y minus X, so X ranked 5 against Y ranked 2 gives
                ' -3 and sign -1, putting X first.
                Dim topImageOrderDifference As Integer = topImageOrderY - topImageOrderX
                If topImageOrderDifference <> 0 Then Return System.Math.Sign(topImageOrderDifference)
            End If

            Dim textA As String
            Dim textB As String
            Try
                textA = listX.SubItems(Column).Text
            Catch
                ' If X lacks the sub-item and the column is also out of range for Y, the two are
                ' equal; otherwise X, the item missing it, sorts first.
                If Column < 0 OrElse Column >= listY.SubItems.Count Then Return 0
                Return -1
            End Try

            Try
                textB = listY.SubItems(Column).Text
            Catch
                ' Y lacks the sub-item while X has it, so Y sorts first.
                Return 1
            End Try

            ' Text that is empty or only spaces counts as blank.
            Dim blankA As Boolean = Len(Trim(textA)) < 1
            Dim blankB As Boolean = Len(Trim(textB)) < 1
            Dim blank As Boolean = blankA OrElse blankB

            ' Compare the two items
            Dim intResult As Integer = 0
            If Me.SpecialColumnComparers.ContainsKey(Column) Then
                intResult = Me.SpecialColumnComparers(Column).Compare(textA, textB)
            Else
                intResult = mObjectCompare.Compare(textA, textB)
            End If
            ' When either side is blank the result is inverted, so with BlankLast set "" against
            ' "abc" turns -1 into 1 and the blank sorts after; two blanks compare 0 and stay
            ' equal. The direction step below still applies to this result.
            If blank AndAlso BlankLast Then intResult = -intResult

            ' Return the correct result depending 
            ' on whether the column is sorted ascending or descending.
            If Order = SortOrder.Ascending Then
                Return intResult
            ElseIf Order = SortOrder.Descending Then
                Return -intResult
            Else
                Return 0
            End If
        End If
    End Function
End Class
End Namespace
