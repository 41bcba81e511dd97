' Lays out a virtual-mode DataGridView whose size and cell text come from a subclass: it reports
' row and column counts, leading header rows and columns, a frozen-column count and the text of
' each cell. OnLoad places the grid in the display panel, sizes it, styles the leading rows and
' columns, and widens those columns to fit sampled text. After that the CellValueNeeded handler
' fetches every visible cell's text on demand from GetValueText. Because OnLoad reads these
' members, a subclass must be able to answer them by the time the form loads.
Option Compare Text
Imports WeldeMex.Aceit.Util.Settings

Namespace Forms
Public MustInherit Class GridForm

    Public Sub New(ByVal caption As String, ByVal icon As System.Drawing.Icon)
        MyBase.New(caption, icon)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Public Sub New(ByVal id As String, ByVal caption As String, ByVal icon As System.Drawing.Icon)
        MyBase.New(id, caption, icon)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Public Sub New(ByVal size As Size, ByVal caption As String, ByVal icon As System.Drawing.Icon)
        MyBase.New(size, caption, icon)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub


    ''' <summary>
    ''' Subclasses return the number of rows or columns for the given orientation; these counts
    ''' become the grid's RowCount and ColumnCount.
    ''' </summary>
    Public MustOverride ReadOnly Property Values(ByVal orientation As MatrixItemEnum) As Integer

    Public ReadOnly Property Values() As Integer
        Get
            ' The cell total, for example 3 rows by 4 columns gives 12; if either count is 0 the
            ' product is 0 and OnLoad skips all grid setup.
            Return Values(MatrixItemEnum.Row) * Values(MatrixItemEnum.Column)
        End Get
    End Property

    ''' <summary>
    ''' How many leading rows or columns are styled as headers; the default of 0 means no header
    ''' styling.
    ''' </summary>
    Public Overridable ReadOnly Property ValueHeaders(ByVal orientation As MatrixItemEnum) As Integer
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Only the column count is read, and it only widens the range of leading columns that OnLoad
    ''' measures and aligns.
    ''' </summary>
    Public Overridable ReadOnly Property Frozen(ByVal orientation As MatrixItemEnum) As Integer
        Get
            Return 0
        End Get
    End Property

    Public MustOverride Function GetValueText(ByVal row As Integer, ByVal column As Integer) As String

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        SetDisplayControl(GridView)

        GridView.VirtualMode = True
        If Values > 0 Then
            ' Existing columns are cleared before the column and row counts are set from Values.
            GridView.Columns.Clear() ' Clear then initilize
            GridView.ColumnCount = Values(MatrixItemEnum.Column)
            GridView.RowCount = Values(MatrixItemEnum.Row)

            For i As Integer = 0 To GridView.ColumnCount - 1
                ' Clicking a header never reorders rows, so displayed row i always matches row i
                ' passed to GetValueText.
                GridView.Columns(i).SortMode = DataGridViewColumnSortMode.NotSortable
            Next

            Dim headerRowCount As Integer = ValueHeaders(MatrixItemEnum.Row)
            If headerRowCount > 0 Then
                For i As Integer = 0 To headerRowCount - 1
                    ' Insure default style for column headers was used as the default style for the row headers.
                    GridView.Rows(i).DefaultCellStyle = GridView.ColumnHeadersDefaultCellStyle
                    ' Each header row takes the column-header style and then has its height fitted
                    ' to its content.
                    GridView.AutoResizeRow(i)
                Next
            End If

            Dim frozenColumnCount As Integer = Frozen(MatrixItemEnum.Column)
            Dim headerColumnCount As Integer = ValueHeaders(MatrixItemEnum.Column)
            If headerColumnCount > 0 OrElse frozenColumnCount > 0 Then
                ' The loop covers the larger of the two counts; for example, 1 header column and 3
                ' frozen columns give columns 0 to 2, where column 0 gets row-header style and
                ' columns 1 and 2 are aligned bottom-left.
                For i As Integer = 0 To Math.Max(headerColumnCount, frozenColumnCount) - 1
                    Dim isHeaderCell As Boolean = i < headerColumnCount
                    If isHeaderCell Then
                        GridView.Columns(i).DefaultCellStyle = GridView.RowHeadersDefaultCellStyle
                    Else
                        GridView.Columns(i).DefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomLeft
                    End If

                    ' Widths are measured on at most ten rows past the header rows; for example, 2
                    ' header rows and 100 rows give 12 sampled rows, while a 5-row grid gives 5.
                    Dim sampleRowCount As Integer = Math.Min(10 + headerRowCount, GridView.RowCount)
                    Try
                        ' Text is measured in bold when the column is a header column or any
                        ' header rows exist.
                        Dim font As New System.Drawing.Font(GridView.Columns(i).DefaultCellStyle.Font, _
                           Generics.IIf(Of System.Drawing.FontStyle)(isHeaderCell OrElse headerRowCount > 0, System.Drawing.FontStyle.Bold, System.Drawing.FontStyle.Regular))
                        Using graphics As System.Drawing.Graphics = Me.GridView.CreateGraphics
                            Dim scalingFactor As Double = Runtime.GetScreenScalingFactor(graphics)
                            Dim maxWidth As Integer = 0
                            For k As Integer = 0 To sampleRowCount - 1
                                Dim value As String = Me.GetValueText(k, i)
                                If value <> String.Empty Then
                                    ' Once a data row of a non-header column is reached while the
                                    ' form's font is bold, the measuring font switches to regular
                                    ' and stays regular for the rest of the sample.
                                    If Not isHeaderCell AndAlso Me.Font.Bold AndAlso (k >= headerRowCount) Then font = New System.Drawing.Font(GridView.Columns(i).DefaultCellStyle.Font, System.Drawing.FontStyle.Regular)
                                    ' The measured width is multiplied by the screen scaling
                                    ' factor and rounded to an integer.
                                    maxWidth = Math.Max(maxWidth, CInt(graphics.MeasureString(value, font).Width * scalingFactor))
                                End If
                            Next

                            ' Columns are only widened, never narrowed, below their current width.
                            If GridView.Columns(i).Width < maxWidth Then GridView.Columns(i).Width = maxWidth
                        End Using
                    Catch ex As Exception

                    End Try
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' In virtual mode the grid raises this event for each cell it displays, so cell text is never
    ''' stored in the grid itself.
    ''' </summary>
    Private Sub OnCellValueNeeded(ByVal sender As Object, ByVal e As DataGridViewCellValueEventArgs) Handles GridView.CellValueNeeded
        e.Value = GetValueText(e.RowIndex, e.ColumnIndex)
    End Sub

End Class
End Namespace
