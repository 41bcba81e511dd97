' Turns 16-pixel icons, icon composites and images into fresh 32bpp ARGB bitmaps that are one
' pixel wider and taller than the source. Every path ends in GetImage(Image, Boolean), which
' copies the source onto the new bitmap. Its flag decides whether the source is disposed after the
' copy. The overloads without a flag leave the caller's icon or image alone, while the loading
' methods pass True because they own what they loaded.
Option Explicit On
Imports WeldeMex.Aceit.Util.Drawing

Namespace Forms
Public Class Buttons
    Public Shared Function LoadIconImage(ByVal [enum] As IconEnum) As System.Drawing.Image
        Return GetImage(Icons.LoadIcon(16, [enum]), True)
    End Function

    Public Shared Function LoadIconImage(ByVal [enum] As System.Enum) As System.Drawing.Image
        Return GetImage(Icons.LoadIcon(16, [enum]), True)
    End Function

    Public Shared Function LoadCompositeIconImage(ByVal ParamArray descriptorArray() As Object) As System.Drawing.Image
        Dim icons() As System.Drawing.Icon = Drawing.Icons.LoadIcons(16, Runtime.GetCallingMethod, descriptorArray)
        Dim bitmap As System.Drawing.Bitmap = Drawing.Images.GetCompositeBitmap(16, 16, icons)
        For i As Integer = 0 To icons.Length - 1
            ' Only icons that are not the same object passed at this position in descriptorArray
            ' are freed, so an Icon the caller passed in directly stays owned by the caller.
            If icons(i) IsNot descriptorArray(i) Then Drawing.Icons.Free(icons(i))
        Next
        ' The composite bitmap was created here, so it is disposed once it has been copied.
        Return GetImage(bitmap, True)
    End Function

    Public Shared Function GetImage(ByVal icon As System.Drawing.Icon) As System.Drawing.Image
        Return GetImage(icon, False)
    End Function

    Public Shared Function GetImage(ByVal icon As System.Drawing.Icon, ByVal free As Boolean) As System.Drawing.Image
        Dim image As System.Drawing.Image = Convert.ToImage(icon, free)
        If image IsNot Nothing Then Return GetImage(image, True)
        Return Nothing
    End Function

    Public Shared Function GetImage(ByVal image As System.Drawing.Image) As System.Drawing.Image
        Return GetImage(image, False)
    End Function

    Public Shared Function GetImage(ByVal image As System.Drawing.Image, ByVal dispose As Boolean) As System.Drawing.Image
        If image Is Nothing Then Return Nothing
        ' A 16x16 source gives a 17x17 bitmap; the copy is drawn at the origin, so the added right
        ' column and bottom row are left unpainted.
        Dim imageResize As New System.Drawing.Bitmap(image.Width + 1, image.Height + 1, System.Drawing.Imaging.PixelFormat.Format32bppArgb)

        ' Create a new Graphics object based on imageResize.
        Dim graphics As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(imageResize)

        ' Draw the original image at the origin of imageResize.
        graphics.DrawImage(image, 0, 0)

        ' Free the graphics object.
        graphics.Dispose()

        ' Free the image
        If dispose Then image.Dispose()

        ' Return the resized image.
        Return imageResize
    End Function

End Class
End Namespace
