' Holds the caption, action and display settings of one command as public fields; the constructor
' only copies its arguments in.
Namespace Macros
   Public Class CommandButton

      Public Caption As String
      Public Action As String
		Public Mask As Integer
		Public BeginMenuGroup As Boolean
		Public BeginRibbonGroup As Boolean
      Public FaceId As Integer
      Public Enabled As Boolean
      Public Image As Object
      Public IsLarge As Boolean
      Public ToolTip As String
      Public AlternateText As String

      ''' <summary>
      ''' Only caption and action are required; by default the button is enabled, has a mask and
      ''' face id of 0, an empty tool tip and alternate text and no image, and starts no menu or
      ''' ribbon group.
      ''' </summary>
      Sub New(ByVal caption As String, ByVal action As String, Optional mask As Integer = 0,
              Optional beginMenuGroup As Boolean = False, Optional faceId As Integer = 0,
              Optional enabled As Boolean = True, Optional beginRibbonGroup As Boolean = False,
              Optional image As Object = Nothing, Optional isLarge As Boolean = False,
              Optional toolTip As String = "", Optional alternateText As String = "")

         Me.Caption = caption
         Me.Action = action
			Me.Mask = mask
			Me.BeginMenuGroup = beginMenuGroup
			Me.BeginRibbonGroup = beginRibbonGroup
			Me.FaceId = faceId
         Me.Enabled = enabled
         Me.Image = image
         Me.IsLarge = isLarge
         Me.ToolTip = toolTip
         Me.AlternateText = alternateText
      End Sub
   End Class
End Namespace
