' Stores a grid of RtfCell objects plus per-row heights and per-column widths, sized through
' RowCount, ColumnCount or SetSize. Growing either count reallocates the arrays and fills each new
' slot with a new RtfCell. Shrinking only lowers the count and leaves the arrays at their larger
' size. The Friend array properties copy arrays in and out, and Clone builds its copy through
' them.
Imports System
Imports System.ComponentModel
Imports Microsoft.VisualBasic

Namespace Rtf

  Public Class RtfTable
#Region "Constructor"
    Public Sub New()
    End Sub
#End Region
#Region "Private Member Variables"
    ''' <summary>
    ''' Starts as a 1x1 array holding Nothing while both counts are 0. The height and width arrays
    ''' stay Nothing until the first grow, which is why Clone checks them before copying.
    ''' </summary>
    Private mCells(0, 0) As RtfCell
    Private mColumnWidths() As Integer
    Private mRowHeights() As Integer
    Private mRowCount As Integer
    Private mColumnCount As Integer
#End Region
#Region "Public Properties"
    Default Public ReadOnly Property Cell(ByVal Row As Integer, ByVal Col As Integer) As RtfCell
      Get
        ' Indexes are not checked against RowCount or ColumnCount, so an index outside the array
        ' throws, and rows kept after a shrink can still be reached.
        Return mCells(Row, Col)
      End Get
    End Property
    ''' <summary>
    ''' Reads outside the current count return -1, and writes outside it are ignored.
    ''' </summary>
    Public Property RowHeight(ByVal rowIndex As Integer) As Integer
      Get
        ' Return
        If 0 <= rowIndex And rowIndex < mRowCount Then
          Return mRowHeights(rowIndex)
        Else
          Return -1
        End If

      End Get
      Set(ByVal Value As Integer)
        ' Set
        If 0 <= rowIndex And rowIndex < mRowCount Then
          mRowHeights(rowIndex) = Value
        End If

      End Set
    End Property
    Public Property ColumnWidth(ByVal columnIndex As Integer) As Integer
      Get
        ' Return
        If 0 <= columnIndex And columnIndex < mColumnCount Then
          Return mColumnWidths(columnIndex)
        Else
          Return -1
        End If
      End Get
      Set(ByVal Value As Integer)
        ' Set
        If 0 <= columnIndex And columnIndex < mColumnCount Then
          mColumnWidths(columnIndex) = Value
        End If
      End Set
    End Property
    Public Property RowCount() As Integer
      Get
        Return mRowCount
      End Get
      Set(ByVal Value As Integer)
        ' ReDim Preserve can only resize the last dimension, so rows are grown by copying the old
        ' grid into a new one. Example from an empty table with SetSize(2, 3): this step makes the
        ' grid 2x1 and creates no cells because ColumnCount is 0. The column step then widens it
        ' to 2x3 and fills all six cells.
        If Value > mRowCount Then
          ReDim Preserve mRowHeights(Value - 1)
          Dim Cells(,) As RtfCell = CType(mCells.Clone, RtfCell(,))
          ReDim mCells(Value - 1, mCells.GetUpperBound(1))
          For i As Integer = 0 To Math.Min(Cells.GetUpperBound(0), Value - 1)
            For ii As Integer = 0 To Cells.GetUpperBound(1)
              mCells(i, ii) = Cells(i, ii)
            Next ii
          Next i
          ' Fills rows from the old count upward, so after a shrink and re-grow the rows still
          ' held in the array are replaced with new cells.
          For i As Integer = 0 To ColumnCount - 1
            For j As Integer = mRowCount To Value - 1
              mCells(j, i) = New RtfCell
            Next j
          Next i
        End If
        mRowCount = Value
      End Set
    End Property
    Public Property ColumnCount() As Integer
      Get
        Return mColumnCount
      End Get
      Set(ByVal Value As Integer)
        If Value > mColumnCount Then
          ReDim Preserve mColumnWidths(Value - 1)
          ' Columns are the last dimension, so ReDim Preserve keeps the existing cells in place.
          ReDim Preserve mCells(mCells.GetUpperBound(0), Value - 1)
          For i As Integer = mColumnCount To Value - 1
            For j As Integer = 0 To RowCount - 1
              mCells(j, i) = New RtfCell
            Next j
          Next i
        End If
        mColumnCount = Value
      End Set
    End Property
    Friend Property Cells() As RtfCell(,)
      Get
        Return CType(mCells.Clone, RtfCell(,))
      End Get
      Set(ByVal Value As RtfCell(,))
        ' Setting the counts first sizes the height and width arrays. The grid they build is then
        ' replaced by a copy of Value, and because Array.Clone is shallow, the RtfCell objects are
        ' shared with the caller.
        RowCount = Value.GetUpperBound(0) + 1
        ColumnCount = Value.GetUpperBound(1) + 1
        mCells = CType(Value.Clone, RtfCell(,))
      End Set
    End Property
    Friend Property RowHeights() As Integer()
      Get
        Return mRowHeights.Clone
      End Get
      Set(ByVal Value As Integer())
        If Value.Length < RowCount Then
          Throw New ArgumentOutOfRangeException(
                    "Size of row height collection must be atleast as large as the number of rows.")
        End If
        mRowHeights = CType(Value.Clone, Integer())
      End Set
    End Property
    Friend Property ColumnWidths() As Integer()
      Get
        Return mColumnWidths.Clone
      End Get
      Set(ByVal Value As Integer())
        If Value.Length < ColumnCount Then
          Throw New ArgumentOutOfRangeException(
                    "Size of column width collection must be atleast as large as the number of columns.")
        End If
        mColumnWidths = CType(Value.Clone, Integer())
      End Set
    End Property
#End Region
#Region "Public Methods"
    Public Sub SetSize(ByVal rowCount As Integer, ByVal columnCount As Integer)
      Me.RowCount = rowCount
      Me.ColumnCount = columnCount
    End Sub
    Public Function Clone() As RtfTable
      Dim result As New RtfTable
      ' Passing the grid through the Cells setter means the clone shares the original's RtfCell
      ' objects. Resetting the counts afterwards restores the original counts when the array is
      ' larger than those counts.
      result.Cells = mCells
      result.RowCount = mRowCount
      result.ColumnCount = mColumnCount
      If mRowHeights IsNot Nothing Then result.RowHeights = mRowHeights
      If mColumnWidths IsNot Nothing Then result.ColumnWidths = mColumnWidths
      Return result
    End Function
#End Region
  End Class ' RtfTable


End Namespace
