''' <summary>
''' Sigma clipping uses median and MAD rather than mean and standard deviation, so outliers affect
''' the estimate less.
''' </summary>
Public Module SigmaClipping

    ''' <summary>
    ''' Performs sigma clipping on the given data to compute the median and standard deviation.
    ''' </summary>
    ''' <param name="values">The input data as a List(Of Double).</param>
    ''' <param name="maxIterations">The maximum number of clipping iterations (default recommendation is 3).</param>
    ''' <param name="sigmaThreshold">The threshold for sigma clipping (default recommendation is 2.5).</param>
    ''' <param name="clippedMedian">Output: The computed clipped median.</param>
    ''' <param name="sigma">Output: The computed clipped standard deviation (sigma).</param>
    Public Sub GetClippedMedianAndSigma(
       values As List(Of Double),
       maxIterations As Integer,
       sigmaThreshold As Double,
       ByRef clippedMedian As Double,
       ByRef sigma As Double)

        ' Check for empty data
        If values.Count = 0 Then
            ' Empty input reports zero median and zero sigma, the same as perfectly flat data.
            clippedMedian = 0
            sigma = 0
            Exit Sub
        End If

        ' Clipping works on a copy, so the caller's list is never changed.
        Dim clippedValues As New List(Of Double)(values)

        ' Perform sigma clipping
        For iteration As Integer = 1 To maxIterations

            ' Compute the current median of the remaining data
            Dim med As Double = ComputeMedian(clippedValues)

            ' Compute the standard deviation (sigma) of the remaining data
            Dim madVal As Double = ComputeMAD(clippedValues, med)
            ' 1.4826 scales MAD to a standard deviation for normally distributed data; a MAD of 2
            ' gives sigma 2.9652.
            Dim currentSigma = madVal * 1.4826

            ' Zero MAD means at least half the values equal the median. Clipping would keep only
            ' those values, so the method stops here.
            If currentSigma = 0 Then 'no data is clipped

                clippedMedian = med
                sigma = currentSigma
                Exit Sub

            End If

            ' Identify values outside the range [med - sigmaThreshold * sigma, med + sigmaThreshold * sigma]
            Dim newClippedValues = clippedValues.Where(Function(x) Math.Abs(x - med) <= sigmaThreshold * currentSigma).ToList()

            ' If no values were clipped, stop the process
            If newClippedValues.Count = clippedValues.Count Then

                clippedMedian = med
                sigma = currentSigma
                Exit Sub

            End If

            ' Update the clipped data for the next iteration
            clippedValues = newClippedValues

        Next

        ' After clipping, recompute the median and standard deviation
        clippedMedian = ComputeMedian(clippedValues)
        ' Reached only when every pass removed values, or when maxIterations is 0 or less and the
        ' full data is measured once.
        sigma = ComputeMAD(clippedValues, clippedMedian) * 1.4826

    End Sub


    ''' <summary>
    ''' Computes the median of the given data using the QuickSelect algorithm.
    ''' </summary>
    ''' <param name="data">The input data as a List(Of Double).</param>
    ''' <returns>The median value.
    ''' For even N, the Median is the average of the two middle values
    ''' </returns>
    Public Function ComputeMedian(data As List(Of Double)) As Double
        Dim N As Integer = data.Count

        If N = 0 Then Return 0.0

        ' QuickSelect reorders its array in place, so it works on a copy.
        Dim arr As Double() = data.ToArray()  'quick select alters the array

        ' For odd N, the Median is the middle value.
        If N Mod 2 = 1 Then
            Return QuickSelect(arr, N \ 2)
        Else
            ' For even N, the Median is the average of the two middle values.
            Dim upperMed As Double = QuickSelect(CType(arr.Clone(), Double()), N \ 2)
            Dim lowerMed As Double = QuickSelect(CType(arr.Clone(), Double()), N \ 2 - 1)

            Return (lowerMed + upperMed) / 2.0
        End If

    End Function


    ''' <summary>
    ''' Computes the Median Absolute Deviation (MAD) of the given data.
    ''' </summary>
    ''' <param name="data">The input data as a List(Of Double).</param>
    ''' <param name="med">The median of the data.</param>
    ''' <returns>The MAD value.</returns>
    Public Function ComputeMAD(data As List(Of Double), med As Double) As Double
        ' Empty data gives 0, through ComputeMedian.
        Dim absoluteDeviations As New List(Of Double)(data.Count)

        For Each value As Double In data
            absoluteDeviations.Add(Math.Abs(value - med))
        Next

        ' Compute the median of the absolute deviations
        Return ComputeMedian(absoluteDeviations)
    End Function


    ''' <summary>
    ''' QuickSelect algorithm to find the k-th smallest element in an array.
    ''' </summary>
    ''' <param name="arr">The input array.</param>
    ''' <param name="k">The index of the desired element (0-based).</param>
    ''' <returns>The k-th smallest element in arr.</returns>
    Private Function QuickSelect(arr As Double(), k As Integer) As Double
        ' arr must be non-empty and k must be in range. Each pass narrows [left, right] toward k,
        ' and arr is left partially reordered.
        Dim left As Integer = 0
        Dim right As Integer = arr.Length - 1

        While True

            If left = right Then Return arr(left)

            Dim pivotIndex As Integer = Partition(arr, left, right)

            If k = pivotIndex Then
                Return arr(k)
            ElseIf k < pivotIndex Then
                right = pivotIndex - 1
            Else
                left = pivotIndex + 1
            End If
        End While

    End Function


    ''' <summary>
    ''' Partition function for QuickSelect.
    ''' </summary>
    ''' <param name="arr">The array to partition.</param>
    ''' <param name="left">The starting index.</param>
    ''' <param name="right">The ending index.</param>
    ''' <returns>The final position of the pivot.</returns>
    Private Function Partition(arr As Double(), left As Integer, right As Integer) As Integer
        ' The last element is the pivot. Values at or below it move left, and the returned index
        ' is the pivot's final sorted position.
        Dim pivot As Double = arr(right)
        Dim i As Integer = left

        For j As Integer = left To right - 1
            If arr(j) <= pivot Then
                Swap(arr, i, j)
                i += 1
            End If
        Next

        Swap(arr, i, right)
        Return i
    End Function

    ''' <summary>
    ''' Swaps two elements in an array.
    ''' </summary>
    ''' <param name="arr">The array containing the elements.</param>
    ''' <param name="i">Index of the first element.</param>
    ''' <param name="j">Index of the second element.</param>
    Private Sub Swap(arr As Double(), i As Integer, j As Integer)
        If i = j Then Exit Sub
        Dim temp As Double = arr(i)
        arr(i) = arr(j)
        arr(j) = temp
    End Sub

End Module
