' Shows a Matrix(Of T) in the grid form, with the 16-pixel table icon on every constructor. Row
' and column counts come from the matrix, and each cell's text comes from the matrix's Text for
' that position. The footer string is kept for the base form to display. The header row and column
' counts are settable properties with a default of 0, and they reach the grid through
' ValueHeaders.
Imports WeldeMex.Aceit.Util.Drawing
Imports WeldeMex.Aceit.Util.Settings

Namespace Forms
Public Class MatrixForm(Of T)
    Inherits GridForm

    ''' <summary>
    ''' The matrix is held for the form's lifetime; every count and cell text is read from it
    ''' whenever the grid asks.
    ''' </summary>
    Private mData As Matrix(Of T)
    Private mFooter As String

    Public Sub New(ByVal caption As String, ByVal data As Matrix(Of T), ByVal footer As String)
        MyBase.New(caption, Icons.LoadIcon(16, IconEnum.Table))
        mData = data
        mFooter = footer
    End Sub

    Public Sub New(ByVal size As Size, ByVal caption As String, ByVal data As Matrix(Of T), ByVal footer As String)
        MyBase.New(size, caption, Icons.LoadIcon(16, IconEnum.Table))
        mData = data
        mFooter = footer
    End Sub

    Public Sub New(ByVal id As String, ByVal caption As String, ByVal data As Matrix(Of T), ByVal footer As String)
        MyBase.New(id, caption, Icons.LoadIcon(16, IconEnum.Table))
        mData = data
        mFooter = footer
    End Sub

    Public Overrides ReadOnly Property Values(ByVal orientation As MatrixItemEnum) As Integer
        Get
            ' Any orientation other than row or column reports 0.
            If orientation = MatrixItemEnum.Column Then
                Return mData.ColumnCount
            ElseIf orientation = MatrixItemEnum.Row Then
                Return mData.RowCount
            Else
                Return 0
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property ValueHeaders(ByVal orientation As MatrixItemEnum) As Integer
        Get
            If orientation = MatrixItemEnum.Column Then
                Return HeaderColumnCount
            ElseIf orientation = MatrixItemEnum.Row Then
                Return HeaderRowCount
            Else
                Return 0
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property Footer() As String
        Get
            Return mFooter
        End Get
    End Property

    ''' <summary>
    ''' The base form reads this in OnLoad, so it must be set before the form loads to style leading
    ''' rows as headers.
    ''' </summary>
    Public Property HeaderRowCount As Integer = 0

    Public Property HeaderColumnCount As Integer = 0

    ''' <summary>
    ''' Row and column are the grid's indices passed straight to the matrix, so grid cell (r, c)
    ''' shows matrix text at (r, c).
    ''' </summary>
    Public Overrides Function GetValueText(ByVal row As Integer, ByVal column As Integer) As String
        Return mData.Text(row, column)
    End Function
End Class
End Namespace
