' Holds a fixed top-left corner, an optional bottom-right corner and a movable Position cursor
' that starts at the top-left. A caller steps the cursor along one axis with Increment and returns
' it to the corner with Reset, either fully or on one axis only, to lay items out in rows or
' columns. The shared helpers offset existing rectangles and total the size that a row or column
' of items needs.
Namespace Drawing
	Public Class Rectangle
		Private mTopLeft As System.Drawing.Point
		Private mBottomRight As System.Drawing.Point
		Private mPosition As New System.Drawing.Point

		''' <summary>
		''' Adds each offset to the matching part of the reference, so (10,20,100,50) with offsets
		''' 5, -5, -10 and 0 gives (15,15,90,50); negative size offsets shrink it.
		''' </summary>
		Public Shared Function GetRelativeArea(referenceArea As System.Drawing.Rectangle, xOffset As Integer, yOffset As Integer, widthOffset As Integer, heightOffset As Integer) As System.Drawing.Rectangle
			Return New System.Drawing.Rectangle(referenceArea.X + xOffset, referenceArea.Y + yOffset, referenceArea.Width + widthOffset, referenceArea.Height + heightOffset)
		End Function
		Public Shared Function GetRelativeArea(referenceArea As System.Drawing.Rectangle, locationOffset As System.Drawing.Point, sizeDelta As System.Drawing.Size) As System.Drawing.Rectangle
			Return New System.Drawing.Rectangle(referenceArea.X + locationOffset.X, referenceArea.Y + locationOffset.Y, referenceArea.Width + sizeDelta.Width, referenceArea.Height + sizeDelta.Height)
		End Function
		''' <summary>
		''' Keeps the location and only grows or shrinks the size.
		''' </summary>
		Public Shared Function GetRelativeArea(referenceArea As System.Drawing.Rectangle, sizeDelta As System.Drawing.Size) As System.Drawing.Rectangle
			Return New System.Drawing.Rectangle(referenceArea.X, referenceArea.Y, referenceArea.Width + sizeDelta.Width, referenceArea.Height + sizeDelta.Height)
		End Function
		Public Shared Function GetRelativeArea(referenceArea As System.Drawing.Rectangle, locationOffset As System.Drawing.Point) As System.Drawing.Rectangle
			Return New System.Drawing.Rectangle(referenceArea.X + locationOffset.X, referenceArea.Y + locationOffset.Y, referenceArea.Width, referenceArea.Height)
		End Function
		''' <summary>
		''' Stacks the sizes: Vertical takes the widest width and sums the heights, and Horizontal
		''' sums the widths and takes the tallest height, so (30,10) and (50,20) give (50,30)
		''' vertically and (80,20) horizontally; any other orientation value sums both, and no sizes
		''' gives (0,0).
		''' </summary>
		Public Shared Function Add(orientation As OrientationEnum, ParamArray sizes() As System.Drawing.Size) As System.Drawing.Size
			Dim result As New System.Drawing.Size(0, 0)
			For Each item As System.Drawing.Size In sizes
				If orientation = OrientationEnum.Vertical Then
					result = New System.Drawing.Size(Math.Max(result.Width, item.Width), result.Height + item.Height)
				ElseIf orientation = OrientationEnum.Horizontal Then
					result = New System.Drawing.Size(result.Width + item.Width, Math.Max(result.Height, item.Height))
				Else
					result = New System.Drawing.Size(result.Width + item.Width, result.Height + item.Height)
				End If
			Next
			Return result
		End Function

		''' <summary>
		''' The cursor starts on the corner; with this constructor BottomRight stays at (0,0).
		''' </summary>
		Public Sub New(topLeft As System.Drawing.Point)
			mTopLeft = topLeft
			mPosition.Y = mTopLeft.Y
			mPosition.X = mTopLeft.X
		End Sub
		Public Sub New(topLeft As System.Drawing.Point, bottomRight As System.Drawing.Point)
			Me.New(topLeft)
			mBottomRight = bottomRight
		End Sub

		Public ReadOnly Property TopLeft As System.Drawing.Point
			Get
				Return mTopLeft
			End Get
		End Property
		Public ReadOnly Property BottomRight As System.Drawing.Point
			Get
				Return mBottomRight
			End Get
		End Property
		Public Property Position As System.Drawing.Point
			Get
				Return mPosition
			End Get
			Set(value As System.Drawing.Point)
				mPosition = value
			End Set
		End Property

		Public Sub Reset()
			mPosition.Y = mTopLeft.Y
			mPosition.X = mTopLeft.X
		End Sub
		''' <summary>
		''' Resets only the axis named; any other orientation value leaves the cursor unchanged.
		''' </summary>
		Public Sub Reset(orientation As OrientationEnum)
			If orientation = OrientationEnum.Vertical Then
				mPosition.Y = mTopLeft.Y
			ElseIf orientation = OrientationEnum.Horizontal Then
				mPosition.X = mTopLeft.X
			End If
		End Sub
		Public Sub Increment(orientation As OrientationEnum)
			Increment(orientation, 1)
		End Sub
		''' <summary>
		''' Moves the cursor along one axis by amount, which may be negative, and leaves the other
		''' axis untouched; an orientation other than the two members does nothing.
		''' </summary>
		Public Sub Increment(orientation As OrientationEnum, amount As Integer)
			If orientation = OrientationEnum.Vertical Then
				mPosition.Y += amount
			ElseIf orientation = OrientationEnum.Horizontal Then
				mPosition.X += amount
			End If
		End Sub

		Public Enum OrientationEnum As Integer
			Vertical = 1
			Horizontal = 2
		End Enum
	End Class
End Namespace
