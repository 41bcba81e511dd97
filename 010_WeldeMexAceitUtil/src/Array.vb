Option Compare Text

''' <summary>
''' Under Option Compare Text, every String comparison in this file with = or &lt;&gt; ignores
''' case.
''' </summary>
Public Class Array

#Region "Class Methods"

    ''' <summary>
    ''' Indicates whether or not two arrays are equal.
    ''' </summary>
    ''' <param name="array0">An array.</param>
    ''' <param name="array1">An array.</param>
    ''' <returns>True if the arrays are equal or false otherwise.</returns>
    ''' <remarks>The object values are compared so the values are equal, not necessarily the references.</remarks>
    Public Shared Function CompareArrays(ByVal array0() As Object, ByVal array1() As Object) As Boolean
        ' Two Nothing arrays, or arrays of different length, compare as unequal. Two empty
        ' arrays compare as equal.
        If (Not array0 Is Nothing AndAlso Not array1 Is Nothing AndAlso array0.Length = array1.Length) Then
            Dim index As Integer
            For index = 0 To array0.Length - 1 Step 1
                If (TypeOf array0(index) Is String AndAlso TypeOf array1(index) Is String) Then
                    ' This ignores case because of Option Compare Text, so "abc" and "ABC"
                    ' count as equal.
                    If DirectCast(array0(index), String) <> DirectCast(array1(index), String) Then
                        Return False
                    End If
                Else
                    ' Only the left element's type picks the comparison. The right element is
                    ' passed to CompareTo as it is.
                    If (TypeOf array0(index) Is IComparable) Then
                        Try
                            If CType(array0(index), IComparable).CompareTo(array1(index)) <> 0 Then Return False
                        Catch ex As ArgumentException
                            ' Elements whose types cannot be compared count as unequal.
                            Return False
                        End Try
                    Else
                        ' Values that are not comparable fall back to reference identity, so
                        ' two Nothing elements match.
                        If array0(index) IsNot array1(index) Then Return False
                    End If
                End If
            Next
        Else : Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Indicates whether or not two arrays are equal.
    ''' </summary>
    ''' <param name="array0">An array.</param>
    ''' <param name="array1">An array.</param>
    ''' <returns>True if the arrays are equal or false otherwise.</returns>
    ''' <remarks>The object values are compared so the values are equal, not necessarily the references.</remarks>
    Public Shared Function CompareArrays(Of T As IComparable)(ByVal array0() As T, ByVal array1() As T) As Boolean
        If (Not array0 Is Nothing AndAlso Not array1 Is Nothing AndAlso array0.Length = array1.Length) Then
            Dim index As Integer
            For index = 0 To array0.Length - 1 Step 1
                ' A Nothing on the left matches only a Nothing on the right. CompareTo is
                ' never called on Nothing.
                If (Not array0(index) Is Nothing) Then
                    If array0(index).CompareTo(array1(index)) <> 0 Then Return False
                Else
                    If (Not array1(index) Is Nothing) Then Return False
                End If
            Next
        Else : Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Creates an array of the specified size with values set to the <paramref name="value">value</paramref>.
    ''' </summary>
    ''' <param name="count">The array size.</param>
    ''' <param name="value">An initial value to be set in the array.</param>
    ''' <returns>The new array.</returns>
    Public Shared Function CreateArray(Of T)(ByVal count As Integer, ByVal value As T) As T()
        ' A zero or negative count yields an empty array rather than an exception.
        If count > 0 Then
            Dim array(count - 1) As T
            Dim index As Integer
            For index = 0 To count - 1 Step 1
                ' For reference types, every slot holds the same reference.
                array(index) = value
            Next
            Return array
        Else : Return New T() {}
        End If
    End Function

    ''' <summary>
    ''' Creates a 2D array of the specified size with values set to the <paramref name="value">value</paramref>.
    ''' </summary>
    ''' <param name="size">The 2D array size.</param>
    ''' <param name="value">An initial value to be set in the array.</param>
    ''' <returns>The new array.</returns>
    Public Shared Function CreateArray(Of T)(ByVal size As Size, ByVal value As T) As T(,)
        ' Width becomes the row count and Height the column count.
        Return CreateArray(Of T)(size.Width, size.Height, value)
    End Function

    ''' <summary>
    ''' Creates an array of the specified size with values set by calling 
    ''' the <paramref name="valueFunction">function with the successive index value</paramref>.
    ''' </summary>
    ''' <param name="size">The array size.</param>
    ''' <param name="valueFunction">A function that will create array values</param>
    ''' <returns>The new array.</returns>
    Public Shared Function CreateArray(Of T)(ByVal size As Integer, ByVal valueFunction As Func(Of Integer, T)) As T()
        If size > 0 Then
            Dim array(size - 1) As T
            ' A Nothing function leaves every element at the default value of T.
            If Not valueFunction Is Nothing Then
                Dim index As Integer
                For index = 0 To size - 1 Step 1
                    array(index) = valueFunction.Invoke(index)
                Next
            End If
            Return array
        Else : Return New T() {}
        End If
    End Function

    ''' <summary>
    ''' Creates a 2D array of the specified size with values set to the <paramref name="value">value</paramref>.
    ''' </summary>
    ''' <param name="rows">The number of 2D array rows.</param>
    ''' <param name="columns">The number of 2D array columns.</param>
    ''' <param name="value">An initial value to be set in the array.</param>
    ''' <returns>The new array.</returns>
    Public Shared Function CreateArray(Of T)(ByVal rows As Integer, ByVal columns As Integer, ByVal value As T) As T(,)
        Dim array(rows - 1, columns - 1) As T
        Dim rowIndex As Integer
        For rowIndex = 0 To rows - 1 Step 1
            Dim colIndex As Integer
            For colIndex = 0 To columns - 1 Step 1
                array(rowIndex, colIndex) = value
            Next
        Next
        Return array
    End Function

    ''' <summary>
    ''' Creates an array of specified size of successive index values.
    ''' </summary>
    ''' <param name="count">The array size.</param>
    ''' <returns>The new array.</returns>
    Public Shared Function CreateIndexArray(ByVal count As Integer) As Integer()
        ' For example, a count of 4 gives {0, 1, 2, 3}.
        If count > 0 Then
            Dim array(count - 1) As Integer
            Dim index As Integer
            For index = 0 To count - 1 Step 1
                array(index) = index
            Next
            Return array
        Else : Return New Integer() {}
        End If
    End Function

    ''' <summary>
    ''' Creates a 2D array of specified size with values set to NaN unless equal in column and row where they will be set as 1.0.
    ''' </summary>
    ''' <param name="count">The number of 2D array rows and columns.</param>
    ''' <returns>The new array.</returns>
    Public Shared Function CreateIdentityMatrix(ByVal count As Integer) As Double(,)
        ' The diagonal is 1 and every other cell is NaN, not 0. For example, a count of 2
        ' gives {{1, NaN}, {NaN, 1}}.
        Dim array(count - 1, count - 1) As Double
        Dim rowIndex As Integer
        For rowIndex = 0 To count - 1 Step 1
            Dim colIndex As Integer
            For colIndex = 0 To count - 1 Step 1
                If rowIndex = colIndex Then array(rowIndex, colIndex) = 1 Else array(rowIndex, colIndex) = Double.NaN
            Next
        Next
        Return array
    End Function

    ''' <summary>
    ''' Convolves <paramref name="indices">indices</paramref> to match the current remapped array.
    ''' </summary>
    ''' <param name="indices">The indices to be convolved.</param>
    ''' <returns>The convolved indices</returns>
    Public Overloads Shared Function ConvolveIndices(ByVal indices() As Integer) As Integer()

        ' This builds the inverse of a permutation, so indices must hold each of 0 to n-1
        ' exactly once. A value outside that range throws. Nothing or empty input returns
        ' Nothing.
        If (Not indices Is Nothing AndAlso indices.Length > 0) Then
            Dim results(indices.Length - 1) As Integer

            Dim index As Integer
            For index = 0 To indices.Length - 1 Step 1
                ' For example, {2, 0, 1} gives {1, 2, 0}. Remapping with the indices and then
                ' with this result restores the original order.
                results(indices(index)) = index
            Next

            Return results
        End If

    End Function

    ''' <summary>
    ''' Remaps an array according to the specified indices.
    ''' </summary>
    ''' <typeparam name="T">The type of values being mapped.</typeparam>
    ''' <param name="values">The values to be mapped.</param>
    ''' <param name="indices">The mapping indices.</param>
    ''' <returns>The mapped values.</returns>
    Public Overloads Shared Function RemapArray(Of T)(ByVal values() As T, ByVal indices() As Integer) As T()

        ' The result length follows indices, not values, so entries may repeat or be dropped.
        ' For example, values {a, b, c} with indices {2, 2} gives {c, c}.
        Dim results(indices.Length - 1) As T

        Dim index As Integer
        For index = 0 To indices.Length - 1 Step 1
            results(index) = values(indices(index))
        Next

        Return results

    End Function

    ''' <summary>
    ''' Remaps a 2D array according to the specified indices.
    ''' </summary>
    ''' <typeparam name="T">The type of values being mapped.</typeparam>
    ''' <param name="values">The values to be mapped.</param>
    ''' <param name="indices1">The mapping indices for the first dimension of the 2D array.</param>
    ''' <param name="indices2">The mapping indices for the second dimension of the 2D array.</param>
    ''' <returns>The mapped values.</returns>
    Public Overloads Shared Function RemapArray(Of T)(ByVal values(,) As T, ByVal indices1() As Integer, ByVal indices2() As Integer) As T(,)

        ' Rows are picked by indices1 and columns by indices2. Each pair is independent, so
        ' the result can be any size.
        Dim results(indices1.Length - 1, indices2.Length - 1) As T

        Dim rowIndex As Integer
        For rowIndex = 0 To indices1.Length - 1 Step 1
            Dim index1 As Integer = indices1(rowIndex)
            Dim colIndex As Integer
            For colIndex = 0 To indices2.Length - 1 Step 1
                results(rowIndex, colIndex) = values(index1, indices2(colIndex))
            Next
        Next

        Return results

    End Function

    ''' <summary>
    ''' Removes the specified <paramref name="items">items</paramref> from the 
    ''' <paramref name="array">base array</paramref> and returns the new array.
    ''' </summary>
    ''' <param name="array">The base array.</param>
    ''' <param name="items">The items to be removed.</param>
    ''' <returns>The new array.</returns>
    Public Shared Function Remove(Of T)(ByVal array() As T, ByVal ParamArray items() As T) As T()

        ' List.Remove drops only the first equal element per item. For example, removing 2
        ' from {1, 2, 2} gives {1, 2}.
        Dim results As New System.Collections.Generic.List(Of T)(array)

        For Each item As T In items
            results.Remove(item)
        Next

        Return results.ToArray

    End Function

    ''' <summary>
    ''' Combines the <paramref name="arrays">specified arrays</paramref> into a single array and returns the results.
    ''' Overlapping elements are only added once.
    ''' </summary>
    ''' <typeparam name="T">The type of items with which the <paramref name="arrays">specified arrays</paramref> this method operates</typeparam>
    ''' <param name="arrays">The arrays to be combined.</param>
    ''' <returns>The new array.</returns>
    Public Overloads Shared Function Combine(Of T)(ByVal ParamArray arrays()() As T) As T()

        Dim results As New System.Collections.Generic.List(Of T)
        For Each array() As T In arrays
            If (Not array Is Nothing) Then
                For Each item As T In array
                    ' Order of first appearance is kept, and duplicates inside one array are
                    ' dropped too. For example, {1, 2} and {2, 3, 3} give {1, 2, 3}. Nothing
                    ' arrays are skipped.
                    If Not results.Contains(item) Then results.Add(item)
                Next
            End If
        Next

        Return results.ToArray

    End Function

    Public Overloads Shared Function GetArray(Of T)(ByVal items As IEnumerable) As T()
        Return GetArray(Of T)(Nothing, items)
    End Function

    Public Overloads Shared Function GetArray(Of T)(ByVal selects As Generics.SelectionDelegate(Of T), ByVal ParamArray items() As Object) As T()
        ' The cast makes this call bind to the IEnumerable overload. Passing the Object()
        ' directly would resolve back to this ParamArray overload.
        Return GetArray(Of T)(selects, CType(items, IEnumerable))
    End Function

    Public Overloads Shared Function GetArray(Of T)(ByVal selects As Generics.SelectionDelegate(Of T), ByVal items As IEnumerable) As T()
        Dim result As New List(Of T)
        If Not items Is Nothing Then
            For Each element As Object In items
                ' Nothing elements and elements of other types are skipped, never converted.
                If TypeOf element Is T Then
                    Dim item As T = CType(element, T)
                    ' A Nothing selector keeps every element of type T.
                    If selects Is Nothing OrElse selects.Invoke(item) Then result.Add(item)
                End If
            Next
        End If
        Return result.ToArray
    End Function

    Public Shared Function Contains(Of T)(ByVal array() As T, ByVal value As T, ByVal comparer As IComparer) As Boolean
        ' Without a comparer, the result is always False.
        If Not comparer Is Nothing Then
            For Each item As T In array
                If comparer.Compare(item, value) = 0 Then Return True
            Next
        End If
        Return False
    End Function

    Public Shared Function IsEmpty(Of T)(ByVal array() As T) As Boolean
        Return (array Is Nothing OrElse array.Length = 0)
    End Function

#End Region

End Class
