Public Class Generics

	' IIf function
	Public Shared Function IIf(Of T)(ByVal expression As Boolean, ByVal truePart As T) As T
		' Nothing becomes T's default: 0 for Integer, Nothing for reference types.
		Return IIf(Of T)(expression, truePart, Nothing)
	End Function
	''' <summary>
	''' Both parts are evaluated before the call. Use the If operator when a part may throw or has
	''' side effects.
	''' </summary>
	Public Shared Function IIf(Of T)(ByVal expression As Boolean, ByVal truePart As T, ByVal falsePart As T) As T
		If expression Then Return truePart Else Return falsePart
	End Function

	' Extends generic collections to support resizing
	Public Shared Sub Resize(Of T)(ByVal list As System.Collections.Generic.List(Of T), ByVal count As Integer, ByVal [default] As T)

		' Compare the requested size with the current count of items
		If count <= 0 Then
			' Set the count to 0 by clearing the list
			list.Clear()
		ElseIf count < list.Count Then
			' Truncate the list by removing objects from the end
			list.RemoveRange(count, list.Count - count)
		Else
			' Every new slot gets the same [default]. For a reference type, growing 2 items to 5
			' adds three references to one object.
			Do While list.Count < count
				' Expand the list by adding the default value
				list.Add([default])
			Loop
		End If

	End Sub

	' Extends a generic collection to support resizing with newly created items
	Public Shared Sub Resize(Of T As New)(ByVal list As System.Collections.Generic.List(Of T), ByVal count As Integer)

		' Compare the requested size with the current count of items
		If count <= 0 Then
			' Set the count to 0 by clearing the list
			list.Clear()
		ElseIf count < list.Count Then
			' Truncate the list by removing objects from the end
			list.RemoveRange(count, list.Count - count)
		Else
			' Each slot gets its own instance, unlike the overload that takes a default.
			Do While list.Count < count
				' Expand the list by adding objects which are created separately each time
				list.Add(New T())
			Loop
		End If

	End Sub

	' Returns the first non-null item, or the type's default value if there is none
	Public Shared Function AutoSelect(Of T)(ByVal primary As T, ByVal ParamArray alternates As T()) As T
		' For a value type T this test is never true, so primary is returned even when it is 0.
		If Not primary Is Nothing Then
			Return primary
		End If
		Dim i As Integer = 0
		Do While i < alternates.Length
			Dim current As T = alternates(i)
			If Not current Is Nothing Then
				Return current
			End If
			i += 1
		Loop
		Return Nothing
	End Function

	''' <summary>
	''' Nothing for selects returns T's default. primary is tested first, then alternates in order,
	''' and the first match wins.
	''' </summary>
	Public Shared Function AutoSelect(Of T)(ByVal selects As Generics.SelectionDelegate(Of T), ByVal primary As T, ByVal ParamArray alternates As T()) As T
		If selects Is Nothing Then
			Return Nothing
		End If
		If selects.Invoke(primary) Then
			Return primary
		End If
		Dim i As Integer = 0
		Do While i < alternates.Length
			Dim current As T = alternates(i)
			If selects.Invoke(current) Then
				Return current
			End If
			i += 1
		Loop
		Return Nothing
	End Function

	' Applies the operation to all items
	Public Shared Sub Run(Of T)(ByVal operation As Generics.OperationDelegate(Of T), ByVal ParamArray items As T())

		' The cast makes the call bind to the IEnumerable overload. Without it the array would
		' match this ParamArray overload again and recurse forever.
		Run(Of T)(operation, DirectCast(items, IEnumerable(Of T)))

	End Sub

	' Applies the operation to all items
	Public Shared Sub Run(Of T)(ByVal operation As Generics.OperationDelegate(Of T), ByVal items As IEnumerable(Of T))

		' A Nothing operation fails only when items is non-empty.
		For Each item As T In items
			operation.Invoke(item)
		Next

	End Sub

	Public Shared Sub Swap(Of T)(ByRef first As T, ByRef second As T)

		' Setup
		Dim temp As T

		' Swap
		temp = first
		first = second
		second = temp

	End Sub

	Public Delegate Sub OperationDelegate(Of T)(ByVal item As T)

	Public Delegate Function SelectionDelegate(Of T)(ByVal item As T) As Boolean

End Class
