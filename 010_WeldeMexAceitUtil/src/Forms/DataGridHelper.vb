' Adds two optional behaviours to an existing DataGridView through its events: Ctrl+V pasting of
' tab-separated clipboard text into the cells starting at the current cell, and bold text from a
' caller-supplied function painted into each row's header. The constructor decides which handlers
' to hook from the grid's ReadOnly flag and from whether a header function was given. Both must
' therefore be settled before construction, because later changes are not picked up. AddRow adds
' an empty row and stores a caller object in its Tag.
Imports System.IO
Imports Microsoft.VisualBasic.FileIO
Imports System.Windows.Forms

Namespace Forms

''' <summary>
''' Helper class for DataGridView
''' </summary>
Public Class DataGridHelper

#Region "Members"

    ''' <summary>
    ''' Maps a row to the text painted in its header. The function receives the grid row, so it can
    ''' read the Tag set by AddRow.
    ''' </summary>
    Public Delegate Function RowHeaderFunction(ByVal row As DataGridViewRow) As String

    Private mDataGrid As DataGridView
    Private mGetRowHeader As RowHeaderFunction

#End Region ' Members

#Region "Constructors"

    Public Sub New(ByVal dataGrid As DataGridView)
        Me.New(dataGrid, Nothing)
    End Sub

    Public Sub New(ByVal dataGrid As DataGridView, _
                   ByVal getRowHeader As RowHeaderFunction)

        mDataGrid = dataGrid
        mGetRowHeader = getRowHeader

        ' Paste is hooked only for editable grids, and ReadOnly is read only once, here.
        If Not mDataGrid.ReadOnly Then
            AddHandler mDataGrid.KeyDown, AddressOf OnKeyDown
        End If

        If mGetRowHeader IsNot Nothing Then
            AddHandler mDataGrid.RowPostPaint, AddressOf OnRowPostPaint
        End If

    End Sub

#End Region ' Constructors

#Region "Public"

    ''' <summary>
    ''' Convienence function for adding a row to the grid and tagging it
    ''' </summary>
    Public Function AddRow(ByVal tag As Object) As DataGridViewRow
        Dim rowIndex As Integer = mDataGrid.Rows.Add()
        Dim row As DataGridViewRow = mDataGrid.Rows(rowIndex)
        row.Tag = tag
        Return row
    End Function

#End Region ' Public

#Region "Private"

    Private Sub OnRowPostPaint(ByVal sender As Object, _
                               ByVal e As DataGridViewRowPostPaintEventArgs)

        Try

            ' During updates the e.RowIndex gets bungled up
            ' And checking the InheritedRowStyle created silly errors

            Using boldFont As New Font(e.InheritedRowStyle.Font, FontStyle.Bold), _
                  textBrush As New SolidBrush(mDataGrid.RowHeadersDefaultCellStyle.ForeColor)

                ' The header text is drawn 10 pixels right and 4 pixels down from the row's
                ' top-left corner, in the row's inherited font made bold and in the header fore
                ' colour. Any exception raised while drawing is caught below and ignored, so
                ' painting goes on for the other rows.
                e.Graphics.DrawString(mGetRowHeader.Invoke(mDataGrid.Rows(e.RowIndex)), _
                                      boldFont, _
                                      textBrush, _
                                      e.RowBounds.Location.X + 10, _
                                      e.RowBounds.Location.Y + 4)

            End Using

        Catch ex As Exception
            ' Could be the header got deleted because they elected to debug
        End Try

    End Sub

    Private Sub OnKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)

        Try
            If e.Control AndAlso _
               e.KeyCode = Keys.V AndAlso _
               Clipboard.ContainsText() Then

                Dim lines As List(Of String()) = GetClipboardText()

                Dim rowIndex As Integer = mDataGrid.CurrentCell.RowIndex
                Dim colIndex As Integer = mDataGrid.CurrentCell.ColumnIndex

                ' The whole paste is rejected before any cell is written if the lines would run
                ' past the last row. For example, pasting 3 lines from row 5 into a 7-row grid
                ' gives 5 + 3 - 1 = 7, which is not a valid row index, so nothing is pasted.
                If (rowIndex + lines.Count - 1) >= mDataGrid.RowCount Then
                    Throw New UserException("There is too much data to paste", Exceptions.ErrorSeverityEnum.Information)
                End If

                For Each words As String() In lines
                    For i As Integer = 0 To words.Length - 1
                        ' Fields past the last column are dropped without notice, whereas too many
                        ' rows are rejected above.
                        If (colIndex + i) < mDataGrid.ColumnCount Then
                            mDataGrid.Rows(rowIndex).Cells(colIndex + i).Value = words(i)
                        End If
                    Next
                    rowIndex += 1
                Next

                ' Marks the key as handled so the grid does not process Ctrl+V itself after the
                ' cells are filled.
                e.Handled = True

            End If
        Catch ex As Exception
            ' Errors, including the too-much-data message, are shown through the shared display
            ' routine instead of escaping the key handler.
            Exceptions.Exception.Display(ex)
        End Try

    End Sub

    Private Function GetClipboardText() As List(Of String())
        Dim toReturn As New List(Of String())

        Dim copiedData As String = Clipboard.GetText()
        Using SR As New StringReader(copiedData)
            Using TFP As New TextFieldParser(SR)
                ' Tell the parser the delimiter
                TFP.Delimiters = New String() {vbTab}
                ' Each clipboard line becomes one array of fields split on tabs, so the first line
                ' fills the current row and each later line fills the row below it.
                While (Not TFP.EndOfData())
                    toReturn.Add(TFP.ReadFields())
                End While
            End Using
        End Using

        Return toReturn

    End Function

#End Region  ' "Private"

End Class

End Namespace
