' A list of strings with one extra integer, DefaultFont, which is stored and returned as given
' with no check against the list's Count.
Imports System
Imports Microsoft.VisualBasic

Namespace Rtf
  Public Class RtfFonts
    Inherits System.Collections.Generic.List(Of String)

#Region "Private Member Variables"
    Private mDefaultFont As Integer
#End Region
#Region "Constructor"
    Public Sub New()
    End Sub
#End Region
#Region "Public Properties"
    Public Property DefaultFont() As Integer
      Get
        Return mDefaultFont
      End Get
      Set(ByVal Value As Integer)
        mDefaultFont = Value
      End Set
    End Property
#End Region

  End Class ' RtfFonts

End Namespace ' WeldeMex.Aceit.Util.Rtf
