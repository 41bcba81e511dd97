' Provides numeric helpers that use NaN as the marker for a missing value. The Min, Max and Sum
' overloads funnel into a ranged form that scans count elements from start, skips NaN, and returns
' NaN when nothing is present. The MathOperation classes plug into Sum as a per-element transform.
' The vector routines combine arrays element by element and grow the result to the longest input.
' The rest covers clamping, typed conditional selection, Gauss-Jordan matrix inversion, Pearson
' correlation, exponent extraction from equation text, and percentile lookups on ordered arrays.
Option Compare Text

''' -----------------------------------------------------------------------------
''' <summary>
''' Various useful math routines.
''' </summary>
''' -----------------------------------------------------------------------------
Public Class Math

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' This is useful for generating best-answer lists.  If the first variable is
	''' positive, i.e. > 0, it is returned.  Else the next positive value is
	''' returned.  If all values are &lt;= 0, i.e. no positive values are found,
	''' zero is returned.
	''' </summary>
	''' <param name="values">Array of integer variables to check.</param>
	''' <returns>Result, either the first positive number or zero if no positive
	''' numbers are found.</returns>
	''' -----------------------------------------------------------------------------
	Public Shared Function AutoPositive(ByVal ParamArray values() As Integer) As Integer
		' Stops at the first strictly positive value. For example, (0, -3, 5, 7) returns 5, and an
		' empty list returns 0.
		For Each lValue As Integer In values
			If lValue > 0 Then
				Return lValue
			End If
		Next

		Return 0
	End Function

	''' -----------------------------------------------------------------------------
	''' <param name="values">Array of double variables to check.</param>
	''' <returns>Minimum value in the array.</returns>
	''' <remarks>
	''' N/A values are skipped.
	''' If the array has no values, NaN is returned.
	''' </remarks>
	''' -----------------------------------------------------------------------------
	Public Shared Function Min(ByVal ParamArray values As Double()) As Double
		' Passing Nothing yields NaN instead of an exception; otherwise the whole array is scanned
		' from index 0.
		If values IsNot Nothing Then
			Return Min(values, values.Length, 0)
		Else
			Return Double.NaN
		End If
	End Function
	''' <summary>
	''' Scans the first count elements, and a count past the end is clamped by the ranged overload.
	''' </summary>
	Public Shared Function Min(ByVal values As Double(), ByVal count As Integer) As Double
		If values IsNot Nothing Then
			Return Min(values, count, 0)
		Else
			Return Double.NaN
		End If
	End Function
	Public Shared Function Min(ByVal values As Double(), ByVal count As Integer, ByVal start As Integer) As Double
		' Starting from NaN lets the first present value be taken as is, and leaves NaN when the
		' range is empty or all NaN.
		Dim lResult As Double = Double.NaN
		If values IsNot Nothing Then
               ' The upper bound is clamped to the array length, so an oversized count stops at
               ' the last element, but start is used as given. For example, {3, NaN, 1, 4} with
               ' count 2 and start 1 visits indices 1 and 2, skips the NaN, and returns 1.
               For lIndex As Integer = start To System.Math.Min(start + count, values.Length) - 1
                   Dim lValue As Double = values(lIndex)
				If Not Double.IsNaN(lValue) Then
					If Double.IsNaN(lResult) OrElse lResult > lValue Then
						lResult = lValue
					End If
				End If
               Next
		End If
		Return lResult
	End Function

	''' -----------------------------------------------------------------------------
	''' <param name="values">Array of double variables to check.</param>
	''' <returns>Maximum value in the array.</returns>
	''' <remarks>
	''' N/A values are skipped.
	''' If the array has no values, NaN is returned.
	''' </remarks>
	''' -----------------------------------------------------------------------------
	Public Shared Function Max(ByVal ParamArray values As Double()) As Double
		If values IsNot Nothing Then
			Return Max(values, values.Length, 0)
		Else
			Return Double.NaN
		End If
	End Function
	Public Shared Function Max(ByVal values As Double(), ByVal count As Integer) As Double
		If values IsNot Nothing Then
			Return Max(values, count, 0)
		Else
			Return Double.NaN
		End If
	End Function
       ''' <summary>
       ''' Mirrors the ranged Min with the comparison reversed; {3, NaN, 1, 4} over the whole array
       ''' returns 4.
       ''' </summary>
       Public Shared Function Max(ByVal values As Double(), ByVal count As Integer, ByVal start As Integer) As Double
           Dim lResult As Double = Double.NaN
           If values IsNot Nothing Then
               For lIndex As Integer = start To System.Math.Min(start + count, values.Length) - 1
                   Dim lValue As Double = values(lIndex)
				If Not Double.IsNaN(lValue) Then
					If Double.IsNaN(lResult) OrElse lResult < lValue Then
						lResult = lValue
					End If
				End If
               Next
           End If
           Return lResult
       End Function

	''' -----------------------------------------------------------------------------
	''' <param name="values">Array of double variables to sum.</param>
	''' <returns>Sum of the values in the array.</returns>
	''' <remarks>
	''' N/A values are skipped.
	''' If the array has no values, NaN is returned.
	''' </remarks>
	''' -----------------------------------------------------------------------------
       Public Shared Function Sum(ByVal ParamArray values As Double()) As Double
           If values IsNot Nothing Then
               Return Sum(values, values.Length, 0)
           Else
               Return Double.NaN
           End If
       End Function
       Public Shared Function Sum(ByVal values As Double(), ByVal count As Integer) As Double
           If values IsNot Nothing Then
               Return Sum(values, count, 0)
           Else
               Return Double.NaN
           End If
       End Function
       Public Shared Function Sum(ByVal values As Double(), ByVal count As Integer, ByVal start As Integer) As Double
           ' Starts at NaN rather than zero, so a range with no present values sums to NaN, while
           ' {1, NaN, 2} sums to 3.
           Dim lResult As Double = Double.NaN
           If values IsNot Nothing Then
               For lIndex As Integer = start To System.Math.Min(start + count, values.Length) - 1
                   Dim lValue As Double = values(lIndex)
                   If Not Double.IsNaN(lValue) Then
                       If Not Double.IsNaN(lResult) Then
                           lResult += lValue
                       Else
                           lResult = lValue
                       End If
                   End If
               Next
           End If
           Return lResult
       End Function

	''' -----------------------------------------------------------------------------
	''' <param name="values">Array of double variables to sum.</param>
	''' <param name="operation">Optional math operation is performed on each value
	''' before adding to the total.</param>
	''' <returns>Sum of the values in the array.</returns>
	''' <remarks>
	''' N/A values are skipped.
	''' If the array has no values, NaN is returned.
	''' </remarks>
	''' -----------------------------------------------------------------------------
       Public Shared Function Sum(ByVal values As Double(), ByVal operation As MathOperation) As Double
           ' A Nothing array gives NaN, and a Nothing operation is accepted and means no
           ' transform.
           If values IsNot Nothing Then
               Return Sum(values, operation, values.Length, 0)
           Else
               Return Double.NaN
           End If
       End Function
       Public Shared Function Sum(ByVal values As Double(), ByVal operation As MathOperation, ByVal count As Integer) As Double
           If values IsNot Nothing Then
               Return Sum(values, operation, count, 0)
           Else
               Return Double.NaN
           End If
       End Function
       ''' <summary>
       ''' A Nothing operation becomes a Nothing delegate, which sums the values unchanged.
       ''' Otherwise the delegate binds to the instance's Calculate, so a subclass override such as
       ''' Deviation is the one that runs.
       ''' </summary>
       Public Shared Function Sum(ByVal values As Double(), ByVal operation As MathOperation, ByVal count As Integer, ByVal start As Integer) As Double
           If operation Is Nothing Then
               Return Sum(values, CType(Nothing, MathOperation.OperatorDelegate), count, start)
           Else
               Return Sum(values, AddressOf operation.Calculate, count, start)
           End If
       End Function
       Public Shared Function Sum(ByVal values As Double(), ByVal operatorFunction As MathOperation.OperatorDelegate, ByVal count As Integer, ByVal start As Integer) As Double
           Dim lResult As Double = Double.NaN
           If values IsNot Nothing Then
               For lIndex As Integer = start To System.Math.Min(start + count, values.Length) - 1
                   Dim lValue As Double = values(lIndex)
                   ' The operator sees only present values, and a NaN it returns is skipped like a
                   ' missing value. With Difference(2) on {1, 3, NaN} the terms are -1 and 1,
                   ' giving 0.
                   If operatorFunction IsNot Nothing AndAlso Not Double.IsNaN(lValue) Then
                       lValue = operatorFunction(lValue)
                   End If
                   If Not Double.IsNaN(lValue) Then
                       If Not Double.IsNaN(lResult) Then
                           lResult += lValue
                       Else
                           lResult = lValue
                       End If
                   End If
               Next
           End If
           Return lResult
       End Function

       ''' -----------------------------------------------------------------------------
       ''' <summary>
       ''' Sum arrays of values.
       ''' </summary>
       ''' <param name="vectors">Arrays of double variables to sum.</param>
       ''' <returns>Sum of the values in the arrays.</returns>
       ''' <remarks>
       ''' N/A values are treated as zeros (i.e. skipped).
       ''' </remarks>
       ''' -----------------------------------------------------------------------------
       Public Shared Function Sum(ByVal ParamArray vectors As Double()()) As Double()
           ' Starts empty, so an argument list with no arrays, or only Nothing arrays, yields an
           ' empty array.
           Dim lResults As Double() = New Double() {}
           For Each lVector As Double() In vectors
               If lVector IsNot Nothing Then
                   ' ReDim Preserve pads the new slots with zeros, so positions that a shorter
                   ' array lacks contribute nothing. For example, {1, 2} plus {10, NaN, 5} gives
                   ' {11, 2, 5}.
                   If lResults.Length < lVector.Length Then
                       ' extend the first vector
                       ReDim Preserve lResults(lVector.Length - 1)
                   End If
                   For lIndex As Integer = 0 To lVector.Length - 1
                       Dim lValue As Double = lVector(lIndex)
                       If Not Double.IsNaN(lValue) Then
                           lResults(lIndex) += lValue
                       End If
                   Next
               End If
           Next
           Return lResults
       End Function
       Public Shared Function Sum(ByVal offset As Integer, ByVal fixedVector As Double(), ByVal offsetVector As Double()) As Double()
           ' Adds offsetVector shifted right by offset onto fixedVector, sizing the result to
           ' cover both. With offset 2, {1, 1, 1} and {5, 5}, the length is max(3, 4) = 4 and the
           ' result is {1, 1, 6, 5}. NaN elements add nothing, and positions neither array covers
           ' stay zero.
           Dim lCount As Integer = System.Math.Max(fixedVector.Length, offset + offsetVector.Length)
           If lCount > 0 Then
               Dim lResult(lCount - 1) As Double
               For lIndex As Integer = 0 To lCount - 1
                   If lIndex < fixedVector.Length Then
                       Dim lValue As Double = fixedVector(lIndex)
                       If Not Double.IsNaN(lValue) Then
                           lResult(lIndex) += lValue
                       End If
                   End If
                   ' A negative offset shifts left, so offsetVector elements whose shifted index
                   ' falls below zero are dropped.
                   Dim lOffsetIndex As Integer = lIndex - offset
                   If 0 <= lOffsetIndex AndAlso lOffsetIndex < offsetVector.Length Then
                       Dim lValue As Double = offsetVector(lOffsetIndex)
                       If Not Double.IsNaN(lValue) Then
                           lResult(lIndex) += lValue
                       End If
                   End If
               Next
               Return lResult
           Else
               Return New Double(-1) {}
           End If
       End Function

	''' -----------------------------------------------------------------------------
	''' <param name="values">Array of values to multiply.</param>
	''' <param name="multiplier">constant by which to multiply each value.</param>
	''' <returns>Array equal to the input array with each value multiplied by the
	''' multiplier.</returns>
	''' -----------------------------------------------------------------------------
	Public Shared Function Multiply(ByVal values As Double(), ByVal multiplier As Double) As Double()
		' Nothing and empty input both give an empty array. The input array is never written to,
		' and NaN elements stay NaN in the result.
		If values Is Nothing OrElse values.Length = 0 Then
			Return New Double(-1) {}
		End If
		Dim lResult(values.Length - 1) As Double
		For lIndex As Integer = 0 To values.Length - 1
			lResult(lIndex) = values(lIndex) * multiplier
		Next
		Return lResult
	End Function
	''' <summary>
	''' Works like Multiply but divides. A zero divisor follows IEEE rules and gives infinities or
	''' NaN rather than an exception.
	''' </summary>
	Public Shared Function Divide(ByVal values As Double(), ByVal divisor As Double) As Double()
		If values Is Nothing OrElse values.Length = 0 Then
			Return New Double(-1) {}
		End If
		Dim lResult(values.Length - 1) As Double
		For lIndex As Integer = 0 To values.Length - 1
			lResult(lIndex) = values(lIndex) / divisor
		Next
		Return lResult
	End Function

       ''' -----------------------------------------------------------------------------
       ''' <param name="vectors">Arrays of double variables to multiply.</param>
       ''' <returns>Product of the values in the arrays.</returns>
       ''' <remarks>
       ''' N/A values are treated as one (i.e. skipped), but if all values array
       ''' values are N/A, the result is N/A for a member.
       ''' </remarks>
       ''' -----------------------------------------------------------------------------
       Public Shared Function Multiply(ByVal ParamArray vectors As Double()()) As Double()
           ' Stays Nothing until the first non-Nothing array, so a call with none returns Nothing.
           Dim lResults As Double() = Nothing
           For Each lVector As Double() In vectors
               If lVector IsNot Nothing Then
                   If lResults Is Nothing Then
                       ' The first array is cloned as the starting product, so the caller's array
                       ' is not altered, and its own NaN slots stay open for later values.
                       lResults = lVector.Clone
                   Else
                       If lResults.Length < lVector.Length Then
                           ' extend the first vector
                           Dim lOldLength As Integer = lResults.Length
                           ReDim Preserve lResults(lVector.Length - 1)
                           ' New slots are set to NaN rather than zero, so the next present value
                           ' is copied in instead of multiplying zero. For example, {2, NaN} times
                           ' {3, 4, 5} gives {6, 4, 5}.
                           For lExtendIndex As Integer = lOldLength To lVector.Length - 1
                               lResults(lExtendIndex) = Double.NaN
                           Next
                       End If
                       For lIndex As Integer = 0 To lVector.Length - 1
                           Dim lValue As Double = lVector(lIndex)
                           If Not Double.IsNaN(lValue) Then
                               If Double.IsNaN(lResults(lIndex)) Then
                                   lResults(lIndex) = lValue
                               Else
                                   lResults(lIndex) *= lValue
                               End If
                           End If
                       Next
                   End If
               End If
           Next
           Return lResults
       End Function
       ''' <summary>
       ''' Subtracts every later non-Nothing array from a clone of the first, element by element,
       ''' and returns Nothing when no array is given. NaN in a later array is skipped, but NaN in
       ''' the first stays NaN, and slots added by growth start at zero. So {5, NaN} minus {1, 2, 3}
       ''' gives {4, NaN, -3}.
       ''' </summary>
       Public Shared Function Subtract(ByVal ParamArray vectors As Double()()) As Double()
           Dim lResults As Double() = Nothing
           For Each lVector As Double() In vectors
               If lVector IsNot Nothing Then
                   If lResults Is Nothing Then
                       lResults = lVector.Clone
                   Else
                       If lResults.Length < lVector.Length Then
                           ' extend the first vector
                           ReDim Preserve lResults(lVector.Length - 1)
                       End If
                       For lIndex As Integer = 0 To lVector.Length - 1
                           Dim lValue As Double = lVector(lIndex)
                           If Not Double.IsNaN(lValue) Then
                               lResults(lIndex) -= lValue
                           End If
                       Next
                   End If
               End If
           Next
           Return lResults
       End Function

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Prorate values so the sum of all values equals the target.
	''' </summary>
	''' <remarks>
	''' The ratios of the values are maintained.
	''' The array is modified.
	''' </remarks>
	''' -----------------------------------------------------------------------------
       Public Shared Function Prorate(ByRef values As Double(), ByVal target As Double) As Boolean
           ' Calls the single-array Sum, so NaN elements are left out of the total and remain NaN
           ' after scaling. For {1, 3} with target 8, the sum is 4 and the ratio 2, so the values
           ' become {2, 6} and the call returns True. A sum already equal to the target returns
           ' False and leaves the values untouched.
           Dim lSum As Double = Sum(values)
           ' A zero sum cannot be scaled to reach the target, so it throws instead of dividing by
           ' zero.
           If lSum = 0 Then
               Throw New InvalidOperationException("Zero sum vector")
           Else
               Dim lRatio As Double = target / lSum
               If target = lSum Then
                   Return False
               Else
                   For lIndex As Integer = 0 To values.Length - 1
                       values(lIndex) *= lRatio
                   Next
                   Return True
               End If
           End If
       End Function

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Returns a value limited to a specified range.
	''' </summary>
	''' <param name="value">Value to limit to a range.</param>
	''' <param name="min">Inclusive minimum value.</param>
	''' <param name="max">Inclusive maximum value.</param>
	''' <returns>Value if within min and max, else it returns the nearest limit.</returns>
	''' -----------------------------------------------------------------------------
	Public Shared Function LimitRange(ByVal value As Integer, ByVal min As Integer, ByVal max As Integer) As Integer
		' min is tested first, so if min exceeds max, a value below min returns min. For example,
		' 7 with min 10 and max 5 returns 10.
		If value < min Then
			Return min
		ElseIf value > max Then
			Return max
		Else
			Return value
		End If
	End Function
	''' <summary>
	''' Same clamp for Short; the overloads that follow repeat it for Long, Single, Double and
	''' Decimal.
	''' </summary>
	Public Shared Function LimitRange(ByVal value As Short, ByVal min As Short, ByVal max As Short) As Short
		If value < min Then
			Return min
		ElseIf value > max Then
			Return max
		Else
			Return value
		End If
	End Function
	Public Shared Function LimitRange(ByVal value As Long, ByVal min As Long, ByVal max As Long) As Long
		If value < min Then
			Return min
		ElseIf value > max Then
			Return max
		Else
			Return value
		End If
	End Function
	Public Shared Function LimitRange(ByVal value As Single, ByVal min As Single, ByVal max As Single) As Single
		If value < min Then
			Return min
		ElseIf value > max Then
			Return max
		Else
			Return value
		End If
	End Function
	''' <summary>
	''' A NaN value fails both comparisons and is returned unchanged.
	''' </summary>
	Public Shared Function LimitRange(ByVal value As Double, ByVal min As Double, ByVal max As Double) As Double
		If value < min Then
			Return min
		ElseIf value > max Then
			Return max
		Else
			Return value
		End If
	End Function
	Public Shared Function LimitRange(ByVal value As Decimal, ByVal min As Decimal, ByVal max As Decimal) As Decimal
		If value < min Then
			Return min
		ElseIf value > max Then
			Return max
		Else
			Return value
		End If
	End Function

	''' <summary>
	''' Typed form of VB's Object-based IIf, so the result needs no cast. Both parts are evaluated
	''' before the call, unlike the If operator.
	''' </summary>
	Public Shared Function IIf(ByVal expression As Boolean, ByVal truePart As Integer, ByVal falsePart As Integer) As Integer
		If expression Then
			Return truePart
		End If
		Return falsePart
	End Function
	Public Shared Function IIf(ByVal expression As Boolean, ByVal truePart As Short, ByVal falsePart As Short) As Short
		If expression Then
			Return truePart
		End If
		Return falsePart
	End Function
	Public Shared Function IIf(ByVal expression As Boolean, ByVal truePart As Long, ByVal falsePart As Long) As Long
		If expression Then
			Return truePart
		End If
		Return falsePart
	End Function
	Public Shared Function IIf(ByVal expression As Boolean, ByVal truePart As Double, ByVal falsePart As Double) As Double
		If expression Then
			Return truePart
		End If
		Return falsePart
	End Function
	Public Shared Function IIf(ByVal expression As Boolean, ByVal truePart As Single, ByVal falsePart As Single) As Single
		If expression Then
			Return truePart
		End If
		Return falsePart
	End Function
	Public Shared Function IIf(ByVal expression As Boolean, ByVal truePart As Decimal, ByVal falsePart As Decimal) As Decimal
		If expression Then
			Return truePart
		End If
		Return falsePart
	End Function

	''' <summary>
	''' Inverts a square matrix by Gauss-Jordan elimination on an augmented [matrix | identity]
	''' array, with index loops that run from 1 and subtract 1 on each access. Nothing returns
	''' Nothing, an empty or non-square matrix throws ArgumentException, and a matrix with no
	''' nonzero pivot throws UserException. For [[2, 0], [0, 4]] the result is [[0.5, 0], [0,
	''' 0.25]].
	''' </summary>
	Public Shared Function Inverse(ByVal matrix As Double(,)) As Double(,)
		If matrix Is Nothing Then Return Nothing

		If matrix.GetLength(0) < 1 Then Throw New ArgumentException
		If matrix.GetLength(0) <> matrix.GetLength(1) Then Throw New ArgumentException

		Dim lSize As Integer = matrix.GetLength(0)
		Dim lDoubleSize As Integer = lSize * 2

		' Columns 0 to lSize - 1 hold the copy of the input, and the remaining columns hold the
		' identity that becomes the inverse.
		Dim lMatrix(lSize - 1, lDoubleSize - 1) As Double
		Dim lSwap As Integer
		Dim lInverse(,) As Double


		For lColumn As Integer = 1 To lSize
			For lRow As Integer = 1 To lSize
				lMatrix(lRow - 1, lColumn - 1) = matrix(lRow - 1, lColumn - 1)
			Next
		Next

		For lColumn As Integer = 1 To lSize
			For lRow As Integer = 1 To lSize
				If lColumn = lRow Then
					lMatrix(lRow - 1, lColumn + lSize - 1) = 1
				Else
					lMatrix(lRow - 1, lColumn + lSize - 1) = 0
				End If
			Next
		Next

		lSwap = 0
		For lIndex As Integer = 1 To lSize
			Dim lFactor As Double
			' An exactly zero pivot triggers a search down the same column for a nonzero entry.
			' For [[0, 1], [1, 0]], row 2 is swapped up and the inverse comes out equal to the
			' input.
			If lMatrix(lIndex - 1, lIndex - 1) = 0 Then
				lSwap = 0
				For lInvertIndex As Integer = lIndex To lSize
					If lMatrix(lInvertIndex - 1, lIndex - 1) <> 0 Then
						lSwap = lInvertIndex
						Exit For
					End If
				Next

				If lSwap = 0 Then
					Throw New UserException("Cannot calculate inverse of matrix")
				Else
					' The swap starts at the pivot column because the earlier columns are already
					' zero in both rows.
					For lDoubleIndex As Integer = lIndex To lSize * 2
						Dim lTemporary As Double = lMatrix(lIndex - 1, lDoubleIndex - 1)
						lMatrix(lIndex - 1, lDoubleIndex - 1) = lMatrix(lSwap - 1, lDoubleIndex - 1)
						lMatrix(lSwap - 1, lDoubleIndex - 1) = lTemporary
					Next
				End If
			End If

			' Dividing the pivot row by its pivot makes the pivot 1, so the multiplier below is
			' just the entry in the pivot column.
			lFactor = lMatrix(lIndex - 1, lIndex - 1)
			For lDoubleIndex As Integer = lIndex To lSize * 2
				lMatrix(lIndex - 1, lDoubleIndex - 1) = lMatrix(lIndex - 1, lDoubleIndex - 1) / lFactor
			Next

			For lVariableIndex As Integer = 1 To lSize
				' Changing the loop variable skips the pivot row: when it equals lIndex it moves
				' to the next row, or exits when the pivot row is the last one. The For step then
				' advances as usual, so every other row is eliminated exactly once.
				If lVariableIndex = lIndex And lVariableIndex = lSize Then
					Exit For
				ElseIf lVariableIndex = lIndex And lVariableIndex < lSize Then
					lVariableIndex = lVariableIndex + 1
				End If

				If lMatrix(lVariableIndex - 1, lIndex - 1) <> 0 Then
					Dim lMultiplier As Double = lMatrix(lVariableIndex - 1, lIndex - 1) / lMatrix(lIndex - 1, lIndex - 1)
					For lDoubleIndex As Integer = lIndex To lSize * 2
						lMatrix(lVariableIndex - 1, lDoubleIndex - 1) = lMatrix(lVariableIndex - 1, lDoubleIndex - 1) - (lMatrix(lIndex - 1, lDoubleIndex - 1) * lMultiplier)
					Next
				End If
			Next
		Next

		' The right half of the augmented array now holds the inverse and is copied out.
		ReDim lInverse(lSize - 1, lSize - 1)
		For lRow As Integer = 1 To lSize
			For lColumn As Integer = 1 To lSize
				lInverse(lRow - 1, lColumn - 1) = lMatrix(lRow - 1, lSize + lColumn - 1)
			Next
		Next
		Return lInverse
	End Function

       ''' -----------------------------------------------------------------------------
       ''' <summary>
       ''' Calculates the linear Pearson product-moment correlation coefficient
       ''' between data pairs. The correlation is only calculated using the x,y pairs
       ''' where both values are present.
       ''' </summary>
       ''' <returns>Correlation coefficient, -1 to 1.</returns>
       ''' <remarks>NaN (i.e. not-a-number) is returned if there are less than three
       ''' present data pairs.</remarks>
       ''' -----------------------------------------------------------------------------
       Public Shared Function PearsonCorrelation(ByVal x As Double(), ByVal y As Double()) As Double
           Dim lPresentCount As Integer
           Dim lSumX As Double, lSumY As Double, lSumXY As Double
           Dim lSumXX As Double, lSumYY As Double
           ' Only the first min(x.Length, y.Length) pairs are read, and a pair is counted only
           ' when both values are present.
           Dim lCountRange As Integer = math.IIf(x.Length < y.Length, x.Length, y.Length) - 1
           For lIndex As Integer = 0 To lCountRange
               If Not Double.IsNaN(x(lIndex)) AndAlso Not Double.IsNaN(y(lIndex)) Then
                   lPresentCount += 1
                   lSumX += x(lIndex)
                   lSumY += y(lIndex)
                   lSumXY += x(lIndex) * y(lIndex)
                   lSumXX += x(lIndex) * x(lIndex)
                   lSumYY += y(lIndex) * y(lIndex)
               End If
           Next
           If lPresentCount < 3 Then
               Return Double.NaN
           Else
               Dim lMeanX As Double = lSumX / lPresentCount
               Dim lMeanY As Double = lSumY / lPresentCount
               ' Uses one-pass forms: the centered cross sum is sum(XY) - sum(X)*meanY, and the
               ' centered squares are sum(XX) - sum(X)*meanX. For x = {1, 2, 3} and y = {2, 4, 6},
               ' these are 28 - 6*4 = 4, 14 - 6*2 = 2 and 56 - 12*4 = 8, so 4 / (sqrt 2 * sqrt 8)
               ' = 1.
               Dim lSumXYCentered As Double = lSumXY - lSumX * lMeanY
               Dim lSumVarX As Double = lSumXX - lSumX * lMeanX
               Dim lSumVarY As Double = lSumYY - lSumY * lMeanY
               Dim lSumVarXY As Double
               ' A constant series has zero centered squares, which leaves the denominator at
               ' zero, so NaN is returned below instead of dividing by zero.
               If lSumVarX > 0 And lSumVarY > 0 Then
                   lSumVarXY = System.Math.Sqrt(lSumVarX) * System.Math.Sqrt(lSumVarY)
               End If
               If Not lSumVarXY = 0 Then
                   Return lSumXYCentered / lSumVarXY
               Else
                   Return Double.NaN
               End If
           End If
       End Function

       Public Shared Function GetEquationExponent(ByRef Equation As String, ByRef Term As String) As Double
           Dim lCurrentValue As Double = Double.NaN
           Dim lCharacter As Char
           If Equation = "" OrElse Term = "" Then Return lCurrentValue
           ' Only the text between the first and second '=' is searched. The exponent must follow
           ' the first occurrence of Term, with nothing but spaces before its '^'. Equation and
           ' Term are only read, despite being ByRef.
           Dim EquationArray As String() = Equation.Split("="c)
           If EquationArray.Length > 1 Then
               Dim lEquation As String = EquationArray(1).Trim
               If lEquation = "" OrElse Not lEquation.Contains(Term) Then Return lCurrentValue
               Dim lExponent As String = lEquation.Substring(lEquation.IndexOf(Term) + Term.Length).Trim
               If lExponent.Length = 0 OrElse Not lExponent.Chars(0) = "^"c Then Return lCurrentValue
               ' Removes the '^' and any opening parentheses after it. lCharacter is left as the
               ' last removed character, which lets a leading sign still be accepted.
               Do
                   lCharacter = lExponent.Chars(0)
                   lExponent = lExponent.Remove(0, 1).Trim
                   ' this whole do s/could be removed if parenthesis were not allowed
               Loop While lExponent.Length > 0 AndAlso lExponent.Chars(0) = "("
               Dim lValue As String = String.Empty
               ' Collects digits, '.', E and e, plus a sign only at the start or right after an
               ' exponent letter. Commas are consumed without being added, and any other character
               ' ends the number. For "y = a*x^(2.5)+b" with Term "x" this yields "2.5" and stops
               ' at ')'; for "y = x^-1.2E+3" it yields -1200.
               Do While lExponent.Length > 0
                   Dim lNextCharacter As Char = lExponent.Chars(0)
                   Dim lAdd As Boolean = False
                   If Char.IsDigit(lNextCharacter) OrElse lNextCharacter = "."c OrElse lNextCharacter = "E"c OrElse lNextCharacter = "e"c Then
                       lAdd = True
                   ElseIf lNextCharacter = "+"c OrElse lNextCharacter = "-"c Then
                       If (lCharacter = "E"c OrElse lCharacter = "e"c) OrElse lValue.Length = 0 Then
                           lAdd = True
                       End If
                   ElseIf lNextCharacter = ","c Then
                       ' combine exponents
                   Else
                       Exit Do
                   End If
                   If lAdd Then lValue &= lNextCharacter
                   lCharacter = lNextCharacter
                   lExponent = lExponent.Remove(0, 1)
               Loop
               If Not lValue = String.Empty Then
                   Return System.Convert.ToDouble(lValue, System.Globalization.CultureInfo.InvariantCulture)
               End If
           End If
           Return lCurrentValue
       End Function
       Public Shared Function GetPercentileValue(ByVal values As Double(), ByVal n As Integer, ByVal k As Double) As Double
           ' k = 1 maps to the first element and k = 0 to element n - 1, so percentiles rise
           ' toward index 0. An n of one or less, or a k outside 0 to 1, returns NaN.
           If n <= 1 Then
           ElseIf k = 0 Then
               Return values(n - 1)
           ElseIf k = 1 Then
               Return values(0)
           ElseIf 0 < k AndAlso k < 1 Then
               ' Grid points sit at multiples of 1/(n - 1). For n = 5 and k = 0.5, 5 - 0.5*4 = 3
               ' gives index 2, and 0.5 Mod 0.25 is 0, so values(2) is returned exactly. For k =
               ' 0.6, 5 - 2.4 truncates to 2, giving index 1, and 0.6 Mod 0.25 = 0.1 leads to
               ' interpolation.
               Dim lIndex As Integer = CInt(Fix(n - k * (n - 1))) - 1
               If lIndex < n AndAlso k Mod (1 / (n - 1)) > 0.000001 Then
                   ' n*k+0.5 truncates into an integer giving index 'q' adjacent to the index
                   ' that 'k' lies on.  The fractional part of the result then is used to
                   ' give a weighting factor to the neigboring values.
                   Dim lN_K_5 As Double = n * k + 0.5
                   ' For k = 0.6 and n = 5, n*k + 0.5 = 3.5, so the fraction is 0.5 and the result
                   ' is the average of values(1) and values(2).
                   Dim lFraction As Double = lN_K_5 - CInt(Fix(lN_K_5))
                   Return lFraction * values(lIndex) + (1 - lFraction) * values(lIndex + 1)
               Else
                   Return values(lIndex)
               End If
           ElseIf n = 1 Then
               Return values(0)
           End If
           Return Double.NaN
       End Function
       Public Shared Function GetPercentile(ByVal values As Double(), ByVal n As Integer, ByVal value As Double) As Double
           ' Binary search that assumes values(0 .. n - 1) are in descending order, since a value
           ' smaller than the midpoint moves lMin up. An exact match at index i returns (n - i) /
           ' n. Otherwise the range narrows until the midpoint touches a bound, then lMin is
           ' picked if its value is below the target, else lMax. With {50, 40, 30, 20, 10}, 30
           ' gives 0.6, 60 gives 1.0 and 5 gives 0.2; an n of zero or less gives NaN.
           If n <= 0 Then
               Return Double.NaN
           Else
               Dim lMin As Integer = 0
               Dim lMax As Integer = n - 1
               Dim lIndex As Integer
               Do
                   lIndex = lMin + ((lMax - lMin) \ 2)
                   If value = values(lIndex) Then
                       Return (n - lIndex) / n
                   ElseIf lIndex = lMin OrElse lIndex = lMax Then
                       If values(lMin) < value Then
                           Return (n - lMin) / n
                       Else
                           Return (n - lMax) / n
                       End If
                   ElseIf value < values(lIndex) Then
                       lMin = lIndex
                   Else
                       lMax = lIndex
                   End If
               Loop
           End If
       End Function

''' <summary>The N/A value the vector routines skip: NaN.</summary>
	Public NotInheritable Class NoValue
		''' <summary>
		''' NaN never equals itself, so comparing a value to this constant with = is always False;
		''' test with Double.IsNaN as the routines here do.
		''' </summary>
		Public Const Number As Double = Double.NaN
	End Class

#Region "MathOperations"

       ''' <summary>
       ''' Base transform for Sum. Calculate returns the value unchanged, so a plain instance sums
       ''' like no operation, and subclasses override Calculate.
       ''' </summary>
       Public Class MathOperation

           ''' <summary>
           ''' Signature the operator-based Sum takes; Calculate on any MathOperation matches it.
           ''' </summary>
           Public Delegate Function OperatorDelegate(ByVal value As Double) As Double

           Public Overridable Function Calculate(ByVal value As Double) As Double
               Return value
           End Function

       End Class

       ''' <summary>
       ''' Shifts each value by From, so Sum with Difference(c) over n present values equals their
       ''' plain sum minus n*c.
       ''' </summary>
       Public Class Difference
           Inherits MathOperation

           ''' <summary>
           ''' Protected so that Deviation can reuse the same reference point.
           ''' </summary>
           Protected From As Double

           Public Sub New(ByVal from As Double)
               Me.From = from
           End Sub

           Public Overrides Function Calculate(ByVal value As Double) As Double
               Return value - Me.From
           End Function

       End Class

       ''' <summary>
       ''' Squares the difference, so Sum with Deviation(mean) gives the sum of squared deviations;
       ''' for {1, 3} around 2 that is 1 + 1 = 2.
       ''' </summary>
       Public Class Deviation
           Inherits Difference

           Public Sub New(ByVal from As Double)
               MyBase.New(from)
           End Sub

           Public Overrides Function Calculate(ByVal value As Double) As Double
               Return (value - Me.From) ^ 2
           End Function

       End Class

#End Region

End Class
