Namespace Forms.Views

  Partial Public Class EnumView(Of E)

    ''' <summary>
    ''' The radio button or check box shown for the item, found by the value in its Tag. Nothing
    ''' when the view shows a dropdown, has not rendered yet, or the control is not a T.
    ''' </summary>
    Private Function GetItemControl(Of T As Control)(ByVal item As E) As T
      If Me.mItemControls IsNot Nothing Then
        For Each ctrl As Control In Me.mItemControls
          If ctrl IsNot Nothing AndAlso item.Equals(ctrl.Tag) Then Return TryCast(ctrl, T)
        Next
      End If
      Return Nothing
    End Function

  End Class

End Namespace
