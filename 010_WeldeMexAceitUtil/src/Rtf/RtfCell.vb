Option Strict On
Option Explicit On


Imports Aceit.Licenser
Namespace Rtf

    ''' <summary>Represents a table cell.</summary>
    Public Class RtfCell

        ''' <summary>Indicates whether the contents should be resized to fit the cell.</summary>
        Public FitToCell As Boolean

        ''' <summary>Indicates the alignment of text when its height is less than the available cell height.</summary>
        Public Alignment As VerticalAlignmentEnum

        ''' <summary>Contains the contents of this cell.</summary>
        Public Section As RtfSection

        Public TopBorder As BorderTypeEnum
        Public LeftBorder As BorderTypeEnum
        Public RightBorder As BorderTypeEnum
        Public BottomBorder As BorderTypeEnum

        Private mShading As Single

        Public Function Clone() As RtfCell
            Dim value As RtfCell = New RtfCell
            ' Section must be set before cloning, or this line throws NullReferenceException.
            value.Section = Me.Section.Clone
            value.FitToCell = FitToCell
            value.Alignment = Alignment

            value.TopBorder = TopBorder
            value.LeftBorder = LeftBorder
            value.RightBorder = RightBorder
            value.BottomBorder = BottomBorder

            ' This goes through the Shading setter, but the stored value is already in range, so
            ' it is copied unchanged.
            value.Shading = mShading
            Return value
        End Function

        Public Property Shading() As Single
            Get
                Return Me.mShading
            End Get
            Set(ByVal Value As Single)
                ' Out-of-range values are clamped rather than rejected, e.g. 150 becomes 100 and
                ' -5 becomes 0. NaN fails both tests and is stored as given.
                If Value > 100 Then
                    mShading = 100
                ElseIf Value < 0 Then
                    mShading = 0
                Else
                    mShading = Value
                End If
            End Set
        End Property

    End Class

End Namespace
