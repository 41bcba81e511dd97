Option Compare Text

Imports System.Xml
Imports WeldeMex.Aceit.Util.Xml

Public Class Matrix(Of T)
    Implements IDbNode

#Region "  constructors  "
    ''' <summary>
    ''' Turns the text of a cell into a T. The Text setter uses it, and so does LoadData for every
    ''' "Col" element, so it decides how stored XML text becomes cell values.
    ''' </summary>
    Protected mCellFactory As CellFactoryDelegate
    ''' <summary>
    ''' Turns a cell into text for the Text getter and for SaveData. SaveData treats an empty result
    ''' the same as Nothing.
    ''' </summary>
    Protected mToString As ToValueDelegate(Of String)
    Public Sub New()
        Me.New(Nothing, Nothing, Nothing)
    End Sub
    Public Sub New(ByVal initializer As T)
        Me.New(initializer, Nothing, Nothing)
    End Sub
    Public Sub New(ByVal initializer As T, ByVal cellFactory As CellFactoryDelegate)
        Me.New(initializer, cellFactory, Nothing)
    End Sub
    Public Sub New(ByVal initializer As T, ByVal cellFactory As CellFactoryDelegate, ByVal toString As ToValueDelegate(Of String))
        mInitializer = initializer
        ' The overridable CellFactory and GetCellString are offered here as the alternatives to
        ' the caller's delegates, so a subclass can change conversion by overriding them.
        mCellFactory = Generics.AutoSelect(Of CellFactoryDelegate)(cellFactory, AddressOf Me.CellFactory)
        mToString = Generics.AutoSelect(Of ToValueDelegate(Of String))(toString, AddressOf GetCellString)
    End Sub
    ''' <summary>
    ''' Copies the initializer, the counts and the cells, but the delegates come from the
    ''' parameterless constructor, so a source built with custom conversion delegates does not pass
    ''' them on. Array.Copy over the flat 2-D storage lines up because both arrays have the same
    ''' (column, row) shape. Reference-type cells are shared with the source, not cloned.
    ''' </summary>
    Public Sub New(ByVal source As Matrix(Of T))
        Me.New()
        If Not source Is Nothing Then
            mInitializer = source.mInitializer
            mColumnCount = source.ColumnCount
            mRowCount = source.RowCount
            If mRowCount > 0 AndAlso mColumnCount > 0 Then
                mValues = New T(mColumnCount - 1, mRowCount - 1) {}
                System.Array.Copy(source.mValues, mValues, source.mValues.Length)
            End If
        End If
    End Sub
#End Region

#Region "  public API  "
    Public Enum ItemTypeEnum As Integer
        Row = 1
        Column = 2
    End Enum

    Public Delegate Function ToValueDelegate(Of V)(ByVal cell As T) As V
    Public Delegate Function CellFactoryDelegate(ByVal value As String) As T
    Public Delegate Sub SetValueDelegate(Of V)(ByVal cell As T, ByVal value As V)

    Protected mRowCount As Integer
    Protected mColumnCount As Integer
    ''' <summary>
    ''' Storage is indexed (column, row), the reverse of the public (row, column) order. Columns
    ''' come first because ReDim Preserve may change only the last dimension, so Resize can change
    ''' the row count in place. The array is Nothing after Resize(0, 0) or after deleting the last
    ''' row or column.
    ''' </summary>
    Protected mValues As T(,)
    ''' <summary>
    ''' Given to every cell that Resize adds. For a reference type, all those cells share this one
    ''' instance.
    ''' </summary>
    Protected mInitializer As T

    ''' <summary>
    ''' Setting either count goes through Resize, which keeps the overlapping cells and fills the
    ''' new ones with the initializer.
    ''' </summary>
    Public Property ColumnCount() As Integer
        Get
            Return mColumnCount
        End Get
        Set(ByVal Value As Integer)
            Resize(mRowCount, Value)
        End Set
    End Property

    Public Property RowCount() As Integer
        Get
            Return mRowCount
        End Get
        Set(ByVal Value As Integer)
            Resize(Value, mColumnCount)
        End Set
    End Property

    ''' <summary>
    ''' Both indices are checked against the counts before being swapped to reach the (column, row)
    ''' storage.
    ''' </summary>
    Default Public Overridable Property Value(ByVal rowIndex As Integer, ByVal columnIndex As Integer) As T
        Get
            If rowIndex < 0 OrElse rowIndex >= mRowCount Then Throw New ArgumentOutOfRangeException("rowIndex", String.Format("Invalid Row Index ({0})", rowIndex))
            If columnIndex < 0 OrElse columnIndex >= mColumnCount Then Throw New ArgumentOutOfRangeException("columnIndex", String.Format("Invalid Column Index ({0})", columnIndex))
            Value = mValues(columnIndex, rowIndex)
        End Get
        Set(ByVal Value As T)
            If rowIndex < 0 OrElse rowIndex >= mRowCount Then Throw New ArgumentOutOfRangeException("rowIndex", String.Format("Invalid Row Index ({0})", rowIndex))
            If columnIndex < 0 OrElse columnIndex >= mColumnCount Then Throw New ArgumentOutOfRangeException("columnIndex", String.Format("Invalid Column Index ({0})", columnIndex))
            mValues(columnIndex, rowIndex) = Value
        End Set
    End Property

    ''' <summary>
    ''' Goes through the conversion delegates. With the default CellFactory, setting text on a
    ''' matrix whose T cannot hold a String stores Nothing, the default of T.
    ''' </summary>
    Public Overridable Property Text(ByVal rowIndex As Integer, ByVal columnIndex As Integer) As String
        Get
            Return mToString.Invoke(Me.Value(rowIndex, columnIndex))
        End Get
        Set(ByVal Value As String)
            Me.Value(rowIndex, columnIndex) = mCellFactory.Invoke(Value)
        End Set
    End Property

    ''' <summary>
    ''' Passing no delegate with V equal to T takes the direct-cast branch of GetValues and
    ''' SetValues. The getter returns a new array, so changing it does not change the matrix.
    ''' </summary>
    Public Overridable Property Column(ByVal columnIndex As Integer) As T()
        Get
            Return GetValues(Of T)(ItemTypeEnum.Column, columnIndex, Nothing)
        End Get
        Set(ByVal Value As T())
            SetValues(Of T)(ItemTypeEnum.Column, columnIndex, Nothing, Value)
        End Set
    End Property

    Public Overridable Property Row(ByVal rowIndex As Integer) As T()
        Get
            Return GetValues(Of T)(ItemTypeEnum.Row, rowIndex, Nothing)
        End Get
        Set(ByVal Value As T())
            SetValues(Of T)(ItemTypeEnum.Row, rowIndex, Nothing, Value)
        End Set
    End Property

    ''' <summary>
    ''' Either returns True or throws; it never returns False.
    ''' </summary>
    Protected Function ValidateIndices(ByVal rowIndex As Integer, ByVal columnIndex As Integer) As Boolean
        If rowIndex < 0 OrElse rowIndex >= mRowCount Then Throw New ArgumentOutOfRangeException("rowIndex", String.Format("Invalid Row Index ({0})", rowIndex))
        If columnIndex < 0 OrElse columnIndex >= mColumnCount Then Throw New ArgumentOutOfRangeException("columnIndex", String.Format("Invalid Column Index ({0})", columnIndex))
        Return True
    End Function

    ''' <summary>
    ''' Builds a new array of one column (length RowCount) or one row (length ColumnCount). It stays
    ''' empty when the other dimension is zero or itemType is neither enum value.
    ''' </summary>
    Public Function GetValues(Of V)(ByVal itemType As ItemTypeEnum, ByVal itemLocation As Integer, ByVal toValue As ToValueDelegate(Of V)) As V()
        Dim result As V() = New V() {}
        If itemType = ItemTypeEnum.Column Then
            If itemLocation < 0 OrElse itemLocation >= mColumnCount Then Throw New ArgumentOutOfRangeException("columnIndex", String.Format("Invalid Column Index ({0})", itemLocation))
            If mRowCount > 0 Then
                ReDim result(mRowCount - 1)
                ' A supplied converter wins. Without one, cells are cast only when a T fits in V;
                ' otherwise the array keeps default V values of the right length.
                If Not toValue Is Nothing Then
                    For rowIndex As Integer = 0 To mRowCount - 1
                        result(rowIndex) = toValue(mValues(itemLocation, rowIndex))
                    Next
                ElseIf GetType(V).IsAssignableFrom(GetType(T)) Then
                    For rowIndex As Integer = 0 To mRowCount - 1
                        result(rowIndex) = DirectCast(CObj(mValues(itemLocation, rowIndex)), V)
                    Next
                End If
            End If
        ElseIf itemType = ItemTypeEnum.Row Then
            If itemLocation < 0 OrElse itemLocation >= mRowCount Then Throw New ArgumentOutOfRangeException("RowIndex", String.Format("Invalid Row Index ({0})", itemLocation))
            If mColumnCount > 0 Then
                ReDim result(mColumnCount - 1)
                If Not toValue Is Nothing Then
                    For columnIndex As Integer = 0 To mColumnCount - 1
                        result(columnIndex) = toValue(mValues(columnIndex, itemLocation))
                    Next
                ElseIf GetType(V).IsAssignableFrom(GetType(T)) Then
                    For columnIndex As Integer = 0 To mColumnCount - 1
                        result(columnIndex) = DirectCast(CObj(mValues(columnIndex, itemLocation)), V)
                    Next
                End If
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Mirrors GetValues. The values array must hold at least RowCount entries for a column, or
    ''' ColumnCount for a row, or indexing throws.
    ''' </summary>
    Public Sub SetValues(Of V)(ByVal itemType As ItemTypeEnum, ByVal itemLocation As Integer, ByVal setValue As SetValueDelegate(Of V), ByVal values As V())
        If itemType = ItemTypeEnum.Column Then
            If itemLocation < 0 OrElse itemLocation >= mColumnCount Then Throw New ArgumentOutOfRangeException("columnIndex", String.Format("Invalid Column Index ({0})", itemLocation))
            If mRowCount > 0 Then
                ' The delegate receives the existing cell and the new value, so it can change a
                ' cell only by mutating that object; the stored reference stays the same.
                If Not setValue Is Nothing Then
                    For rowIndex As Integer = 0 To mRowCount - 1
                        setValue(mValues(itemLocation, rowIndex), values(rowIndex))
                    Next
                ElseIf GetType(V).IsAssignableFrom(GetType(T)) Then
                    For rowIndex As Integer = 0 To mRowCount - 1
                        mValues(itemLocation, rowIndex) = DirectCast(CObj(values(rowIndex)), T)
                    Next
                End If
            End If
        ElseIf itemType = ItemTypeEnum.Row Then
            If itemLocation < 0 OrElse itemLocation >= mRowCount Then Throw New ArgumentOutOfRangeException("RowIndex", String.Format("Invalid Row Index ({0})", itemLocation))
            If mColumnCount > 0 Then
                If Not setValue Is Nothing Then
                    For columnIndex As Integer = 0 To mColumnCount - 1
                        setValue(mValues(columnIndex, itemLocation), values(columnIndex))
                    Next
                ElseIf GetType(V).IsAssignableFrom(GetType(T)) Then
                    For columnIndex As Integer = 0 To mColumnCount - 1
                        mValues(columnIndex, itemLocation) = DirectCast(CObj(values(columnIndex)), T)
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reports whether any cell in the row or column is not Nothing. For a value-type T no cell
    ''' equals Nothing, so any row or column with cells reports True.
    ''' </summary>
    Public Function HasValues(ByVal itemType As ItemTypeEnum, ByVal itemLocation As Integer) As Boolean
        If itemType = ItemTypeEnum.Column Then
            If itemLocation < 0 OrElse itemLocation >= mColumnCount Then Throw New ArgumentOutOfRangeException("columnIndex", String.Format("Invalid Column Index ({0})", itemLocation))
            If mRowCount > 0 Then
                For rowIndex As Integer = 0 To mRowCount - 1
                    If Not mValues(itemLocation, rowIndex) Is Nothing Then Return True
                Next
            End If
        ElseIf itemType = ItemTypeEnum.Row Then
            If itemLocation < 0 OrElse itemLocation >= mRowCount Then Throw New ArgumentOutOfRangeException("RowIndex", String.Format("Invalid Row Index ({0})", itemLocation))
            If mColumnCount > 0 Then
                For columnIndex As Integer = 0 To mColumnCount - 1
                    If Not mValues(columnIndex, itemLocation) Is Nothing Then Return True
                Next
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Copies every cell except the deleted row or column into a one-smaller array. Deleting the
    ''' only row or column leaves the storage Nothing, and the count still drops by one.
    ''' </summary>
    Public Sub Delete(ByVal itemType As ItemTypeEnum, ByVal itemLocation As Integer)
        Dim newValues As T(,) = Nothing
        If itemType = ItemTypeEnum.Row Then
            If itemLocation < 0 OrElse itemLocation >= mRowCount Then Throw New ArgumentOutOfRangeException("RowIndex", String.Format("Invalid Row Index ({0})", itemLocation))
            If mRowCount > 1 AndAlso mColumnCount > 0 Then
                newValues = New T(mColumnCount - 1, mRowCount - 2) {}
                For rowIndex As Integer = 0 To mRowCount - 2
                    ' Source indices skip the deleted one. Deleting row 1 of 3 fills new rows 0
                    ' and 1 from old rows 0 and 2.
                    Dim sourceRowIndex As Integer = rowIndex + Generics.IIf(Of Integer)(rowIndex >= itemLocation, 1, 0)
                    For columnIndex As Integer = 0 To mColumnCount - 1
                        newValues(columnIndex, rowIndex) = mValues(columnIndex, sourceRowIndex)
                    Next
                Next
            End If
            If mRowCount > 0 Then mRowCount -= 1
        ElseIf itemType = ItemTypeEnum.Column Then
            If itemLocation < 0 OrElse itemLocation >= mColumnCount Then Throw New ArgumentOutOfRangeException("ColumnIndex", String.Format("Invalid Column Index ({0})", itemLocation))
            If mColumnCount > 1 AndAlso mRowCount > 0 AndAlso mRowCount > 0 AndAlso mColumnCount > 1 Then
                newValues = New T(mColumnCount - 2, mRowCount - 1) {}
                For columnIndex As Integer = 0 To mColumnCount - 2
                    Dim sourceColumnIndex As Integer = columnIndex + Generics.IIf(Of Integer)(columnIndex >= itemLocation, 1, 0)
                    For rowIndex As Integer = 0 To mRowCount - 1
                        newValues(columnIndex, rowIndex) = mValues(sourceColumnIndex, rowIndex)
                    Next
                Next
            End If
            If mColumnCount > 0 Then mColumnCount -= 1
        End If
        mValues = newValues
    End Sub

    Public Sub LoadData(ByVal source As XmlDatabaseElement) Implements IDbNode.LoadData
        If source Is Nothing Then Throw New ArgumentNullException("source")
        ' Clearing first means cells not covered by the XML end up as the initializer, not as
        ' leftovers from earlier data.
        Resize(0, 0)
        Try
            Dim rows As Integer = source.GetAttribute("Rows", 0, 0, Integer.MaxValue)
            Dim columns As Integer = source.GetAttribute("Columns", 0, 0, Integer.MaxValue)
            ' The declared Rows and Columns only pre-size the matrix; the grow steps below still
            ' extend it when the data has more rows or wider spans.
            Resize(rows, columns)
            Dim rowIndex As Integer = 0
            For Each rowElement As XmlDatabaseElement In source
                If rowElement.Name = "Row" Then
                    ' Each "Row" element past the current row count adds one row, keeping the
                    ' column count.
                    If rowIndex > mRowCount - 1 Then Resize(rowIndex + 1, mColumnCount)
                    Dim columnIndex As Integer = 0
                    For Each columnElement As XmlDatabaseElement In rowElement
                        columnElement.ReadToEnd()
                        If columnElement.Name = "Col" Then
                            ' Span repeats one text across consecutive cells. For example, Span 3
                            ' starting at column 2 needs 5 columns, so the matrix widens first.
                            Dim columnSpan As Integer = columnElement.GetAttribute("Span", 1, 1, Integer.MaxValue)
                            If columnIndex + columnSpan - 1 > mColumnCount - 1 Then Resize(mRowCount, columnIndex + columnSpan)
                            Dim columnText As String = columnElement.Text
                            For spanIndex As Integer = 0 To columnSpan - 1
                                ' The factory runs once per spanned cell, so each cell gets its
                                ' own converted value.
                                mValues(columnIndex, rowIndex) = mCellFactory.Invoke(columnText)
                                columnIndex += 1
                            Next
                        End If
                    Next
                    rowIndex += 1
                Else
                    ' Children other than "Row" are skipped and do not advance rowIndex.
                    rowElement.ReadToEnd()
                End If
            Next
        Catch ex As XmlException
            ' XML parse errors surface as RethrownException; other exception types pass through
            ' unchanged.
            Throw New RethrownException(ex)
        End Try
    End Sub
    Public Sub SaveData(ByVal destination As XmlDatabaseElement, ByVal o As Object) Implements IDbNode.SaveData
        If destination Is Nothing Then Throw New ArgumentNullException("destination")
        ' Writes the counts so LoadData can pre-size, then writes each row as runs of equal text.
        destination.WriteAttribute("Rows", mRowCount.ToString)
        destination.WriteAttribute("Columns", mColumnCount.ToString)
        Dim currText As String = Nothing, prevText As String
        Dim currCount As Integer
        For rowIndex As Integer = 0 To mRowCount - 1
            Dim element As XmlDatabaseElement = destination.BeginChild("Row")
            currCount = 0
            currText = Nothing
            ' The loop runs one past the last column. That extra pass has currText Nothing and
            ' flushes the final run.
            For columnIndex As Integer = 0 To mColumnCount
                prevText = currText
                If columnIndex < mColumnCount Then
                    Dim cell As T = mValues(columnIndex, rowIndex)
                    If Not cell Is Nothing Then
                        currText = mToString.Invoke(cell)
                        ' Empty text becomes Nothing, so empty and missing cells compare equal and
                        ' join the same run.
                        If Not currText Is Nothing AndAlso currText.Length = 0 Then currText = Nothing
                    Else
                        currText = Nothing
                    End If
                Else
                    currText = Nothing
                End If
                If columnIndex = 0 Then
                    currCount += 1
                ElseIf String.Compare(prevText, currText, False) = 0 Then
                    currCount += 1
                ElseIf columnIndex < mColumnCount OrElse Not prevText Is Nothing Then
                    Dim cellElement As XmlDatabaseElement = element.BeginChild("Col")
                    If currCount > 1 Then
                        cellElement.WriteAttribute("Span", currCount.ToString)
                        ' Resets to 1 because the current cell starts the next run.
                        currCount = 1
                    End If
                    cellElement.WriteText(prevText)
                    cellElement.Close()
                End If
            Next
            element.Close()
        Next
    End Sub
#End Region

#Region "  resizing  "
    ''' <summary>
    ''' Cases in order: drop to empty; build fresh from empty; same column count, so ReDim Preserve
    ''' changes rows in place; otherwise copy the overlapping rectangle into a new array. From
    ''' empty, storage is allocated only when both new counts are positive.
    ''' </summary>
    Private Sub Resize(ByVal newRowCount As Integer, ByVal newColumnCount As Integer)
        If newColumnCount <= 0 AndAlso newRowCount <= 0 Then
            mValues = Nothing
        ElseIf mColumnCount <= 0 AndAlso mRowCount <= 0 Then
            If newRowCount > 0 AndAlso newColumnCount > 0 Then mValues = New T(newColumnCount - 1, newRowCount - 1) {}
        ElseIf newColumnCount = mColumnCount Then
            ReDim Preserve mValues(mColumnCount - 1, newRowCount - 1)
        Else
            Dim tempArray As T(,) = New T(newColumnCount - 1, newRowCount - 1) {}
            For iRowIndex As Integer = 0 To newRowCount - 1
                If iRowIndex < mRowCount Then
                    For iColumnIndex As Integer = 0 To newColumnCount - 1
                        If iColumnIndex < mColumnCount Then tempArray(iColumnIndex, iRowIndex) = mValues(iColumnIndex, iRowIndex)
                    Next
                End If
            Next
            mValues = tempArray
        End If
        Dim oldColumnCount As Integer = mColumnCount
        Dim oldRowCount As Integer = mRowCount
        mColumnCount = newColumnCount
        mRowCount = newRowCount
        ' Only growth needs filling; shrinking just truncates.
        If newRowCount > oldRowCount OrElse newColumnCount > oldColumnCount Then
            InitializeCells(oldRowCount, newRowCount, oldColumnCount, newColumnCount)
        End If
    End Sub

    ''' <summary>
    ''' Fills every cell outside the old rectangle. Growing 2x2 to 3x3 fills row 2 and column 2,
    ''' which is 5 cells.
    ''' </summary>
    Protected Overridable Sub InitializeCells(ByVal oldRowCount As Integer, ByVal newRowCount As Integer, ByVal oldColumnCount As Integer, ByVal newColumnCount As Integer)
        For rowIndex As Integer = 0 To newRowCount - 1
            For columnIndex As Integer = 0 To newColumnCount - 1
                If rowIndex >= oldRowCount OrElse columnIndex >= oldColumnCount Then mValues(columnIndex, rowIndex) = mInitializer
            Next
        Next
    End Sub
#End Region


#Region "  Data conversion (string)  "
    ''' <summary>
    ''' Default text conversion is ToString, and Nothing for a Nothing cell.
    ''' </summary>
    Protected Overridable Function GetCellString(ByVal cell As T) As String
        If Not cell Is Nothing Then
            Return cell.ToString
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' The string is returned only when it is already a T, for example when T is String or Object.
    ''' Otherwise the result is Nothing, the default of T.
    ''' </summary>
    Protected Overridable Function CellFactory(ByVal value As String) As T
        If TypeOf CObj(value) Is T Then
            Return CType(CType(value, Object), T)
        End If
        Return Nothing
    End Function
#End Region

End Class
