Imports System.Drawing
Imports System.Windows.Forms
Imports WeldeMex.Aceit.Util.Environment
Imports WeldeMex.Aceit.Util.Sys

Namespace Drawing
Public Class Images

	Public Sub New()
	End Sub

	''' <summary>
	''' Composes unscaled onto a transparent 32bpp ARGB bitmap, in collection order. Images
	''' converted from icons are disposed after drawing; Image components stay with the caller.
	''' </summary>
	Public Shared Function GetCompositeBitmap(ByVal width As Integer, ByVal height As Integer, ByVal components As ICollection) As Bitmap
		Dim composite As New Bitmap(width, height, Imaging.PixelFormat.Format32bppArgb)
		Dim g As Graphics = Graphics.FromImage(composite)
		Dim img As Image
		For Each o As Object In components
			If TypeOf o Is Image Then
				img = CType(o, Image)
			ElseIf TypeOf o Is Icon Then
				img = Convert.ToImage(CType(o, Icon))
			End If
			g.DrawImage(img, 0, 0)
			If img IsNot o Then img.Dispose()
		Next
		g.Dispose()
		Return composite
	End Function

	''' <summary>Displays a splash screen using the image specified by the <paramref>imageFile</paramref> name. 
	''' The imageFile image may be a resource image stored in the IMAGES environment directory or the imageFile 
	''' may be the fully qualified path and name of a disk file.</summary>
	Public Shared Sub ShowSplash(ByVal imageFile As String, ByVal duration As Integer, ByVal wait As Boolean)
		' Relative names resolve against the images location. A missing file shows nothing.
		Dim file As String = FileLocations.GetQualifiedFileName(imageFile, FileLocationEnum.Images)
		If System.IO.File.Exists(file) Then ShowSplash(System.Drawing.Image.FromFile(file), duration, wait)
	End Sub

	Public Shared Sub ShowSplash(ByVal image As Image, ByVal duration As Integer, ByVal wait As Boolean)
		If image IsNot Nothing Then
			Dim info As New SplashInfo
			info.picture = image
			' The duration is clamped to 1..10. Example: 0 becomes 1 and 30 becomes 10.
			info.duration = Math.LimitRange(duration, 1, 10)
			If wait Then
				DrawSplash(info)
			Else
				Dim t As New System.Threading.Thread(AddressOf DrawSplash)
				t.SetApartmentState(System.Threading.ApartmentState.STA)
				t.IsBackground = True
				t.Start(info)
			End If
		End If
	End Sub

	Private Shared Sub DrawSplash(ByVal info As Object)
		If TypeOf info Is SplashInfo Then
			With CType(info, SplashInfo)
				Dim splash As New SplashScreen(.picture, .duration)
				' ShowDialog blocks the calling thread until the splash closes.
				splash.ShowDialog()
				splash.Dispose()
			End With
		End If
	End Sub

	Private Structure SplashInfo
		Dim picture As Image
		Dim duration As Integer
	End Structure

End Class ' Images
End Namespace
