' Loads icons from embedded manifest resources, the shell and Shell32.dll, and turns icon handles
' into bitmaps through Win32 calls. The LoadIcon overloads reduce a calling method, object, type
' or enum to one assembly-plus-namespace lookup of a "<namespace>.<name>.ico" resource. LoadIcons
' and LoadCompositeIcon build on them, and LoadCompositeIcon layers the results with
' Images.GetCompositeBitmap. GetAlphaBitmap reads an icon's colour bitmap through its handle and
' keeps it as 32bpp ARGB only when partial transparency is present.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Security
Imports Microsoft.Win32

Namespace Drawing
''' <summary>Defines specialized utility methods that facilitate working with system icon and bitmap resources.</summary>
Public Class Icons

#Region "   NATIVE: Support for resource management "

	Private Declare Ansi Function ExtractIcon Lib "Shell32.dll" Alias "ExtractIconA" (ByVal hInst As Integer, ByVal FileName As String, ByVal nIconIndex As Integer) As IntPtr

	<DllImport("User32.dll", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
	Private Shared Function DestroyIcon(ByVal hIcon As IntPtr) As Integer
	End Function

	Private Declare Ansi Function GetModuleHandle Lib "Kernel32.dll" Alias "GetModuleHandleA" (ByVal lpModuleName As String) As Integer

	''' <summary>
	''' SHGFI_ICON makes SHGetFileInfo fill hIcon, and the size flag picks small or large.
	''' SHGFI_LARGEICON is zero, so a large request sends only &amp;H100, while a small one sends
	''' &amp;H101.
	''' </summary>
	Private Const SHGFI_ICON As Integer = &H100
	Private Const SHGFI_SMALLICON As Integer = &H1
	Private Const SHGFI_LARGEICON As Integer = &H0

	''' <summary>
	''' The fixed-length 260 and 80 character strings are marshaled inline, so Marshal.SizeOf gives
	''' the structure size SHGetFileInfo expects.
	''' </summary>
	Private Structure SHFILEINFO
		Public hIcon As IntPtr
		Public iIcon As Integer
		Public dwAttributes As Integer
		<MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)> Public szDisplayName As String
		<MarshalAs(UnmanagedType.ByValTStr, SizeConst:=80)> Public szTypeName As String
		Public Sub New(ByVal dwAttributes As Integer)
			Me.hIcon = IntPtr.Zero
			Me.iIcon = 0
			Me.dwAttributes = dwAttributes
			Me.szDisplayName = New [String](ControlChars.NullChar, 260)
			Me.szTypeName = New [String](ControlChars.NullChar, 80)
		End Sub
	End Structure

	''' <summary>
	''' Declare Auto picks the Unicode or ANSI entry point and marshals the ByValTStr fields in the
	''' same character set.
	''' </summary>
	Private Declare Auto Function SHGetFileInfo Lib "shell32.dll" (ByVal pszPath As String, ByVal dwFileAttributes As Integer, ByRef psfi As _
		SHFILEINFO, ByVal cbFileInfo As Integer, ByVal uFlags As Integer) As IntPtr

	<DllImport("gdi32.dll", SetLastError:=True)> _
	Private Shared Function DeleteObject(ByVal hObject As IntPtr) As Boolean
	End Function

	''' <summary>
	''' GetIconInfo fills this with two GDI bitmap handles that the caller owns and must delete.
	''' </summary>
	Private Structure ICONINFO
		Public fIcon As Boolean
		Public xHotspot As Integer
		Public yHotspot As Integer
		Public hbmMask As IntPtr
		Public hbmColor As IntPtr
	End Structure

	<DllImport("user32", ExactSpelling:=True, SetLastError:=True, CharSet:=CharSet.Ansi)> _
	Private Shared Function GetIconInfo(ByVal hIcon As IntPtr, ByRef piconinfo As ICONINFO) As Boolean
	End Function

	Public Shared Sub Free(ByVal ParamArray iconArray() As Icon)
		For Each item As Icon In iconArray
			Icons.Free(item)
		Next
	End Sub
	''' <summary>
	''' Any exception raised while reading the handle is discarded.
	''' </summary>
	Public Shared Sub Free(ByVal icon As Icon)
		If icon IsNot Nothing Then
			Try
				Icons.Free(icon.Handle)
			Catch ex As System.Exception
			End Try
		End If
	End Sub
	Public Shared Sub Free(ByVal handle As IntPtr)
		IntPtr.Zero.Equals(handle)
	End Sub

	''' <summary>
	''' The values are pixel sizes.
	''' </summary>
	Public Enum SizeEnum As Integer
		Small = 16
		Large = 32
	End Enum

#End Region

	Public Sub New()
	End Sub

	''' <summary>
	''' The resource name joins the namespace, the name and "ico" with dots. For example, namespace
	''' "A.B" and name "Open" give "A.B.Open.ico". A missing resource returns Nothing, and the
	''' stream is disposed once the Icon has been built from it.
	''' </summary>
	Public Shared Function LoadIcon(ByVal pixels As Integer, ByVal name As String, ByVal assembly As Assembly, ByVal [namespace] As String) As Icon
		Dim stream As Stream = assembly.GetManifestResourceStream([namespace] & "." & name & ".ico")
		If stream IsNot Nothing Then
			Using stream
				Return New Icon(stream, pixels, pixels)
			End Using
		End If
	End Function
	Public Shared Function LoadIcon(ByVal pixels As Integer, ByVal name As String) As Icon
		Return LoadIcon(pixels, name, Runtime.GetCallingMethod())
	End Function
	Public Shared Function LoadIcon(ByVal pixels As Integer, ByVal name As String, ByVal method As MethodBase) As Icon
		If method IsNot Nothing Then Return LoadIcon(pixels, name, method.DeclaringType)
	End Function
	Public Shared Function LoadIcon(ByVal pixels As Integer, ByVal name As String, ByVal o As Object) As Icon
		If o IsNot Nothing Then Return LoadIcon(pixels, name, o.GetType())
	End Function
	Public Shared Function LoadIcon(ByVal pixels As Integer, ByVal name As String, ByVal type As Type) As Icon
		If type IsNot Nothing Then
			Dim assembly As System.Reflection.Assembly = type.Assembly
			' Types from this assembly resolve against Globals.RootNamespace, and types from other
			' assemblies resolve against their own namespace.
			If assembly Is System.Reflection.Assembly.GetExecutingAssembly Then
				Return LoadIcon(pixels, name, assembly, Globals.RootNamespace)
			Else
				Return LoadIcon(pixels, name, assembly, type.Namespace)
			End If
		End If
	End Function
	Public Shared Function LoadIcon(ByVal pixels As Integer, ByVal name As String, ByVal type As Type, ByVal [namespace] As String) As Icon
		If type IsNot Nothing Then Return LoadIcon(pixels, name, type.Assembly, [namespace])
	End Function
	''' <summary>
	''' The enum member's text is the resource name, looked up in the enum type's assembly under
	''' Globals.RootNamespace.
	''' </summary>
	Public Shared Function LoadIcon(ByVal pixels As Integer, ByVal [enum] As IconEnum) As Icon
		Return LoadIcon(pixels, [enum].ToString(), [enum].GetType(), Globals.RootNamespace)
	End Function
	Public Shared Function LoadIcon(ByVal pixels As Integer, ByVal [enum] As System.Enum) As Icon
		Return LoadIcon(pixels, [enum].ToString(), [enum].GetType())
	End Function
	Public Shared Function LoadIcon(ByVal pixels As Integer, ByVal [enum] As System.Enum, ByVal [namespace] As String) As Icon
		Return LoadIcon(pixels, [enum].ToString(), [enum].GetType(), [namespace])
	End Function

	Public Shared Function LoadIcons(ByVal pixels As Integer, ByVal ParamArray descriptorArray() As Object) As Icon()
		Return LoadIcons(pixels, Runtime.GetCallingMethod(), descriptorArray)
	End Function
	Public Shared Function LoadIcons(ByVal pixels As Integer, ByVal method As MethodBase, ByVal ParamArray descriptorArray() As Object) As Icon()
		' The result has one slot per descriptor in the same order. A descriptor of any other type
		' leaves Nothing in its slot, and an empty descriptor array gives an empty result because
		' the upper bound is -1.
		Dim iconArray(descriptorArray.Length - 1) As Icon
		For i As Integer = 0 To descriptorArray.Length - 1
			Dim o As Object = descriptorArray(i)
			If TypeOf o Is Icon Then
				iconArray(i) = CType(o, Icon)
			ElseIf TypeOf o Is System.Enum Then
				iconArray(i) = LoadIcon(pixels, CType(o, System.Enum))
			ElseIf TypeOf o Is String Then
				' Strings resolve against the supplied method's declaring type, as in
				' LoadIcon(pixels, name, method).
				iconArray(i) = LoadIcon(pixels, CStr(o), method)
			End If
		Next
		Return iconArray
	End Function
	Public Shared Function LoadCompositeIcon(ByVal pixels As Integer, ByVal ParamArray descriptorArray() As Object) As Icon
		Dim iconArray() As Icon = LoadIcons(pixels, Runtime.GetCallingMethod(), descriptorArray)
		Dim composite As Bitmap = Images.GetCompositeBitmap(pixels, pixels, iconArray)
		For i As Integer = 0 To iconArray.Length - 1
			' A reference comparison keeps icons that came in as descriptors for the caller to
			' manage, so only icons loaded here are freed after compositing.
			If iconArray(i) IsNot descriptorArray(i) Then Icons.Free(iconArray(i))
		Next
		Return Convert.ToIcon(composite, False)
	End Function

	Public Shared Function ExtractFileIcon(ByVal path As String, ByVal small As Boolean) As Icon
		Dim flags As Integer = SHGFI_ICON
		flags = flags Or If(small, SHGFI_SMALLICON, SHGFI_LARGEICON)
		Dim fileInfo As New SHFILEINFO(0)
		' hIcon starts as IntPtr.Zero, so a call that fills nothing passes zero on to
		' Convert.ToIcon.
		SHGetFileInfo(path, 0, fileInfo, Marshal.SizeOf(fileInfo), flags)
		Return Convert.ToIcon(fileInfo.hIcon, False)
	End Function

	Public Shared Function ExtractShellIcon(ByVal index As Integer) As Icon
		Dim path As String = [String].Empty
		Dim moduleHandle As Integer = GetModuleHandle(path)
		' The index selects an icon inside Shell32.dll.
		path = "Shell32.dll"
		Return Convert.ToIcon(ExtractIcon(moduleHandle, path, index), False)
	End Function

	Public Delegate Function GetIconDelegate(Of T)(ByVal item As T, ByVal size As SizeEnum) As Icon

	Friend Shared Function GetAlphaBitmap(ByVal icon As Icon) As Bitmap

		' For our purposes, we cannot extract the alpha channel information from an 
		' icon using the System.Drawing.Icon class, so we have to pull information  
		' directly from the Win32 icon resource handle: I know, I know...
		' call at your own risk!!! 
		Dim info As New ICONINFO
		GetIconInfo(icon.Handle, info)
		' FromHbitmap makes a managed copy, so both GDI handles from GetIconInfo can be deleted
		' straight away.
		Dim bmp As Bitmap = Bitmap.FromHbitmap(info.hbmColor)
		DeleteObject(info.hbmColor)
		DeleteObject(info.hbmMask)

		' Below 32 bits per pixel there is no alpha channel to preserve, so the ordinary ToBitmap
		' conversion is used.
		If Image.GetPixelFormatSize(bmp.PixelFormat) < 32 Then
			bmp.Dispose()
			Return icon.ToBitmap()
		Else
			' Create a new 32bbp bitmap in memory with the ICON's bitmap data.
			Dim data As BitmapData = bmp.LockBits(New System.Drawing.Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadOnly, bmp.PixelFormat)
			' bmp32 wraps the locked pixel memory and reads its bytes as ARGB. It has to be
			' disposed before UnlockBits releases that memory, which is the order used below.
			Dim bmp32 As New Bitmap(data.Width, data.Height, data.Stride, PixelFormat.Format32bppArgb, data.Scan0)

			' Check if there is Alpha transparency being used in this ICON.
			Dim alphaUse As Boolean = False
			For y As Integer = 0 To data.Height - 1
				For x As Integer = 0 To data.Width - 1
					' A pixel's byte offset is Stride*y + 4*x. For example, stride 64 at x=3, y=2
					' gives 128 + 12 = 140.
					Dim pixel As Color = Color.FromArgb(Marshal.ReadInt32(data.Scan0, (data.Stride * y) + (4 * x)))
					' Only partial alpha counts. A bitmap whose alpha values are all 0 or 255
					' takes the ToBitmap path.
					If (pixel.A > 0) And (pixel.A < 255) Then
						alphaUse = True
						Exit For
					End If
				Next
				If alphaUse Then Exit For
			Next

			' Cleanup and either return converted icon to 32bpp as new Bitmap or 
			' fall-back on original method of converting.
			Dim result As Bitmap = Nothing
			' Copying into a new Bitmap gives the result its own pixel memory before the locked
			' buffer is released.
			If alphaUse Then result = New Bitmap(bmp32)
			bmp32.Dispose()
			bmp.UnlockBits(data)
			bmp.Dispose()
			If result IsNot Nothing Then Return result
			' The fallback is copied into a new Bitmap so that the one from ToBitmap can be
			' disposed here.
			Using fallback As Bitmap = icon.ToBitmap()
				Return New Bitmap(fallback)
			End Using
		End If
	End Function

End Class ' Icons
End Namespace
