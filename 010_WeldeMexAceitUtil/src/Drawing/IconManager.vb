Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Windows.Forms

Namespace Drawing
''' <summary>Facilitates the creation of ImageLists containing Icons and provides a map 
''' of images to the associated ImageList index.</summary>
Public Class IconManager : Inherits ImageManager

	''' <summary>
	''' Keys are enum values or Icon instances; values are MapEntry objects. The map is set to
	''' Nothing on dispose, and every public method checks that to throw ObjectDisposedException.
	''' </summary>
	Private mIconMap As Hashtable
	''' <summary>
	''' The square size at which enum resource icons are loaded.
	''' </summary>
	Private mPixels As Integer

	Public Sub New()
		Me.New(16, ColorDepth.Depth32Bit)
	End Sub
	Public Sub New(ByVal pixels As Integer)
		Me.New(pixels, ColorDepth.Depth32Bit)
	End Sub
	Public Sub New(ByVal pixels As Integer, ByVal colorDepth As ColorDepth)
		MyBase.New(pixels, pixels, colorDepth)
		Me.mIconMap = New Hashtable
		Me.mPixels = pixels
	End Sub

	' - - - - - - - - - - - - - - - - - - - - - - - 
	' Methods
	' - - - - - - - - - - - - - - - - - - - - - - - 

	Public Function IndexOf(ByVal o As Object) As Integer
		' Any other type, including Nothing, falls through and returns 0.
		If TypeOf o Is Icon Then
			Return Me.IndexOf(CType(o, Icon))
		ElseIf TypeOf o Is System.Enum Then
			Return Me.IndexOf(CType(o, System.Enum))
		End If
	End Function

	Public Function IndexOf(ByVal [enum] As IconEnum) As Integer
		Return Me.IndexOf(CType([enum], System.Enum))
	End Function
	Public Function IndexOf(ByVal [enum] As System.Enum) As Integer
		If Me.mIconMap IsNot Nothing Then

			Dim index As Integer = -1
			' Values not defined on the enum are never loaded or mapped.
			If System.Enum.IsDefined([enum].GetType(), [enum]) Then
				' Check if we've already mapped an index to this icon.
				index = Me.GetMappedIndex([enum])

				' If we haven't already located an index for this icon, 
				' then add a new entry to the image list...
				If index < 0 Then
					Dim loadedIcon As Icon = Icons.LoadIcon(Me.mPixels, [enum])
					If loadedIcon IsNot Nothing Then
						index = MyBase.Add(Convert.ToImage(loadedIcon, True))
						Me.mIconMap([enum]) = New MapEntry(index)
					End If
				End If
			End If
			Return Math.LimitRange(index, 0, Integer.MaxValue)

		Else
			Throw New ObjectDisposedException(TypeName(Me))
		End If
	End Function

	Public Function IndexOf(ByVal icon As Icon) As Integer
		If Me.mIconMap IsNot Nothing Then
			Dim index As Integer = -1
			If icon IsNot Nothing Then
				' Check if we've already mapped an index to this icon.
				index = Me.GetMappedIndex(icon)

				' If we haven't already located an index for this icon, 
				' then add a new entry to the image list...
				If index < 0 Then
					' Note that we're not going to automatically dispose of the icon 
					' when we add it. Instead, we'll keep the icon in a cache so that 
					' we can reference the handle in the disposal of this ImageManager.
					index = MyBase.Add(Convert.ToImage(icon, False))
					' Free=False means the caller keeps ownership: Dispose will not free this
					' icon.
					Me.mIconMap(icon) = New MapEntry(index, False)
				End If
			End If
			Return Math.LimitRange(index, 0, Integer.MaxValue)
		Else
			Throw New ObjectDisposedException(TypeName(Me))
		End If
	End Function

	Public Shadows Function Add(ByVal icon As Icon) As Integer
		Return Me.Add(icon, False, False)
	End Function
	Public Shadows Function Add(ByVal icon As Icon, ByVal free As Boolean) As Integer
		Return Me.Add(icon, free, False)
	End Function
	Public Shadows Function Add(ByVal icon As Icon, ByVal free As Boolean, ByVal cache As Boolean) As Integer
		If Me.mIconMap IsNot Nothing Then
			Dim index As Integer = MyBase.Add(Convert.ToImage(icon, free AndAlso Not cache))
			' Only cached icons are recorded, so a later IndexOf(icon) finds them. The free flag
			' decides whether Dispose frees the icon.
			If (cache) AndAlso (index >= 0) Then Me.mIconMap(icon) = New MapEntry(index, free)
			Return index
		Else
			Throw New ObjectDisposedException(TypeName(Me))
		End If
	End Function

	Public Shadows Function Add(ByVal flags As Integer, ByVal [enum] As IconEnum) As Integer
		Return Me.Add(flags, CType([enum], System.Enum))
	End Function
	Public Shadows Function Add(ByVal flags As Integer, ByVal [enum] As System.Enum) As Integer
		If Me.mIconMap IsNot Nothing Then

			Dim index As Integer = -1
			If System.Enum.IsDefined([enum].GetType(), [enum]) Then
				' Check if we've already mapped an index to this icon.
				index = Me.GetMappedIndex([enum])

				' If we haven't already located an index for this icon, 
				' then add a new entry to the image list...
				If index < 0 Then
					Dim loadedIcon As Icon = Icons.LoadIcon(Me.mPixels, [enum])
					If loadedIcon IsNot Nothing Then
						index = MyBase.Add(flags, Convert.ToImage(loadedIcon, True))
						Me.mIconMap([enum]) = New MapEntry(index)
					End If
				Else
					' On a repeat request, the already stored image is added again with the new
					' flags. Each call adds a new list entry, while the map keeps the first index.
					index = MyBase.Add(flags, MyBase.ImageList.Images(index))
				End If
			End If
			Return index

		Else
			Throw New ObjectDisposedException(TypeName(Me))
		End If
	End Function

	Public Shadows Function Add(ByVal flags As Integer, ByVal icon As Icon) As Integer
		Return Me.Add(flags, icon, False)
	End Function
	Public Shadows Function Add(ByVal flags As Integer, ByVal icon As Icon, ByVal free As Boolean) As Integer
		If Me.mIconMap IsNot Nothing Then

			Dim index As Integer = MyBase.Add(flags, Convert.ToImage(icon, False))
			' Always recorded, replacing any earlier entry for the same icon.
			If index >= 0 Then Me.mIconMap(icon) = New MapEntry(index, free)
			Return index

		Else
			Throw New ObjectDisposedException(TypeName(Me))
		End If
	End Function

	Public Shadows Function Add(ByVal flags As Integer, ByVal ParamArray iconArray() As Icon) As Integer
		If Me.mIconMap IsNot Nothing Then

			' Components are drawn at the origin in array order, so later icons paint over earlier
			' ones.
			Dim composite As Image = Images.GetCompositeBitmap(Me.mPixels, Me.mPixels, iconArray)
			Return MyBase.Add(flags, composite)

		Else
			Throw New ObjectDisposedException(TypeName(Me))
		End If
	End Function

	''' <summary>
	''' Only icon keys marked Free are freed. Enum-loaded entries are left to the base image list.
	''' </summary>
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		MyBase.Dispose(disposing)

		If Me.mIconMap IsNot Nothing Then

			' Dispose of any individual icons that were specifically added and 
			' marked as disposable
			For Each key As Object In Me.mIconMap.Keys
				If TypeOf key Is Icon Then
					Dim keyIcon As Icon = CType(key, Icon)
					Dim entry As MapEntry = CType(Me.mIconMap(key), MapEntry)
					If (entry IsNot Nothing) AndAlso (entry.Free) Then
						Icons.Free(keyIcon)
					End If
				End If
			Next

			' Dispose of the hash table that is used to track the 
			' mapping of icons to indexes.
			Me.mIconMap = Nothing
		End If
	End Sub

	''' <summary>
	''' Returns -1 for Nothing or for an unmapped key, since Hashtable returns Nothing for missing
	''' keys.
	''' </summary>
	Private Function GetMappedIndex(ByVal key As Object) As Integer
		If key IsNot Nothing Then
			Dim entry As MapEntry = CType(Me.mIconMap(key), MapEntry)
			If entry IsNot Nothing Then Return entry.ImageIndex
		End If
		Return -1
	End Function

	Private Class MapEntry
		Public ImageIndex As Integer
		Public Free As Boolean
		Public Sub New(ByVal index As Integer)
			Me.New(index, False)
		End Sub
		Public Sub New(ByVal index As Integer, ByVal isFree As Boolean)
			Me.ImageIndex = index
			Me.Free = isFree
		End Sub
	End Class

End Class
End Namespace
