' Models one section of a rich-text document as a set of public formatting fields, together with
' an ordered list of sections. A section can carry an RtfTable. Clone copies that table through
' RtfTable.Clone and copies every other field by value.
Imports System
Imports System.ComponentModel
Imports Microsoft.VisualBasic

Namespace Rtf
  Public Class RtfSection

#Region "Constructors"
    Public Sub New()
      ' New sections default to text sections; Clone builds on this constructor and then
      ' overwrites every public field.
      Me.SectionType = SectionTypeEnum.rtfSecTypeText
    End Sub
#End Region
#Region "Public Member Variables"
    Public SectionType As SectionTypeEnum
    Public Table As RtfTable
    Public Alignment As HorizontalAlignmentEnum = HorizontalAlignmentEnum.rtfAlignNone
    Public Text As String
    Public Bold As ValueSettingEnum
    Public Italic As ValueSettingEnum
    Public Underline As ValueSettingEnum
    ''' <summary>
    ''' These four start at VALUE_NOT_SET and keep that value until set; Clone copies them as they are.
    ''' </summary>
    Public FontSize As Single = RtfDocument.VALUE_NOT_SET
    Public FontNumber As Integer = RtfDocument.VALUE_NOT_SET
    Public LeftIndent As Integer = RtfDocument.VALUE_NOT_SET
    Public RightIndent As Integer = RtfDocument.VALUE_NOT_SET
#End Region
#Region "Private Member Variables"
    Private mIndex As Integer
#End Region
#Region "Public Properties"
    Public ReadOnly Property Index() As Integer
      Get
        Return mIndex
      End Get
    End Property
#End Region
#Region "Public Methods"
    Public Function Clone() As RtfSection
      Dim result As New RtfSection
      If Table IsNot Nothing Then
        result.Table = Table.Clone
      End If
      result.SectionType = SectionType
      result.Alignment = Alignment
      result.Text = Text
      result.Bold = Bold
      result.Italic = Italic
      result.Underline = Underline
      result.FontSize = FontSize
      result.FontNumber = FontNumber
      result.LeftIndent = LeftIndent
      result.RightIndent = RightIndent
      Return result
    End Function
#End Region
  End Class ' RtfSection
  Public Class RtfSections
    Inherits Generic.List(Of RtfSection)

#Region "Constructor"
    Public Sub New()
    End Sub
#End Region
#Region "Public Methods"
    ''' <summary>
    ''' A negative Index appends at the end, while an Index above Count makes List.Insert throw
    ''' ArgumentOutOfRangeException. Passing no section inserts a new default one. Section is ByRef
    ''' but never assigned, so the caller's variable is unchanged; the returned object is the one
    ''' that was inserted.
    ''' </summary>
    Public Overloads Function Add(Optional ByRef Section As RtfSection = Nothing, Optional ByVal Index As Integer = RtfDocument.VALUE_NOT_SET) As RtfSection
      If Index < 0 Then Index = Count
      Dim Result As RtfSection
      If Section Is Nothing Then
        Result = New RtfSection
      Else
        Result = Section
      End If
      Insert(Index, Result)
      Return Result
    End Function
#End Region

  End Class ' RtfSections
End Namespace ' WeldeMex.Aceit.Util.Rtf
