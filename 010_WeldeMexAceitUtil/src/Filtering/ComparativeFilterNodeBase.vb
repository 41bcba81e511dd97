' Decides whether an item passes a filter by comparing its value, or any of its values, with a
' reference value and checking the result against a required relationship, with Invert flipping
' the answer. Subclasses supply the reference value and the relationship and may supply a
' comparer. ValidateItem reads values through IItemValuesProvider or IItemValueProvider when the
' node implements them. CompareWithReference reduces any comparison result to an enum member by
' its sign.
Namespace Filtering
Public MustInherit Class ComparativeFilterNodeBase : Inherits FilterNodeBase

#Region " Comparative Relationship Helper Functions "

    Protected Shared Function IsComparativeRelationship(ByVal relationship As Integer) As Boolean
        Return System.Enum.IsDefined(GetType(ComparativeRelationshipEnum), relationship)
    End Function
    Protected Shared Function ToComparativeRelationship(ByVal relationship As Integer) As ComparativeRelationshipEnum
        ' Only the sign counts: a comparer result of -7 maps to LessThan and 42 maps to
        ' GreaterThan.
        If relationship = 0 Then
            Return ComparativeRelationshipEnum.EqualTo
        ElseIf relationship < 0 Then
            Return ComparativeRelationshipEnum.LessThan
        ElseIf relationship > 0 Then
            Return ComparativeRelationshipEnum.GreaterThan
        End If
    End Function
    Protected Shared Function ToComparativeRelationship(ByVal relationship As Integer, ByVal strict As Boolean) As ComparativeRelationshipEnum
        ' With strict set, a raw result that is not defined in the enum throws instead of being
        ' reduced to its sign.
        If Not strict OrElse IsComparativeRelationship(relationship) Then
            Return ToComparativeRelationship(relationship)
        Else
            Throw New ArgumentOutOfRangeException()
        End If
    End Function

#End Region
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal invert As Boolean)
        MyBase.New(invert)
    End Sub


    Protected Overridable ReadOnly Property Comparer() As IComparer
        Get
            Return Nothing
        End Get
    End Property
    Protected MustOverride Function GetReferenceValue() As Object
    Protected Function ValidateItem(ByVal item As Object) As Boolean
        Const SINGLE_ITEM_VALUE As Boolean = True
        Const MULTIPLE_ITEM_VALUES As Boolean = False

        ' With a multi-value provider the item passes if any one value passes; if the provider
        ' returns Nothing, the single-value provider is tried next.
        If TypeOf Me Is IItemValuesProvider Then
            Dim values As ICollection = CType(Me, IItemValuesProvider).GetValues(item)
            If values IsNot Nothing Then
                For Each mv As Object In values
                    If ValidateValue(mv) Then Return SINGLE_ITEM_VALUE
                Next
                Return MULTIPLE_ITEM_VALUES
            End If
        End If
        If TypeOf Me Is IItemValueProvider Then
            Return ValidateValue((CType(Me, IItemValueProvider).GetValue(item)))
        End If
    End Function

    Protected Overridable Function ValidateValue(ByVal value As Object) As Boolean
        Return ValidateValue(value, GetValueRelationship)
    End Function
    Protected Function ValidateValue(ByVal value As Object, ByVal valueRelationship As Integer) As Boolean
        ' Xor Invert applies after the equality test, so an inverted node passes exactly the
        ' values whose relationship differs from the required one.
        Return CompareWithReference(value) = valueRelationship Xor Invert
    End Function
    Protected MustOverride Function GetValueRelationship() As Integer

    Private Function CompareWithReference(ByVal value As Object) As ComparativeRelationshipEnum
        Dim refValue As Object = GetReferenceValue()

        ' Comparers are tried in order: this node's Comparer, then the node itself as IComparer,
        ' then the value's own CompareTo, then the reference's.
        If Me.Comparer IsNot Nothing Then
            Return ToComparativeRelationship(Me.Comparer.Compare(value, refValue))
        ElseIf TypeOf Me Is IComparer Then
            Return ToComparativeRelationship(CType(Me, IComparer).Compare(value, refValue))
        ElseIf TypeOf value Is IComparable Then
            Return ToComparativeRelationship(CType(value, IComparable).CompareTo(refValue))
        ElseIf TypeOf refValue Is IComparable Then
            ' The reference compares from its own side, so the sign is negated: reference 5
            ' against value 3 gives 1, negated to -1, which is LessThan, the same as comparing 3
            ' with 5.
            Return ToComparativeRelationship(-System.Math.Sign(CType(refValue, IComparable).CompareTo(value)))
        Else
            Throw New ArgumentException()
        End If

    End Function
End Class
End Namespace
