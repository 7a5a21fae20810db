Imports FitsImageDecomposer.ObjectDetectionStructures


''' <summary>
''' Peak finding, pixel assignment and peak merging work on flux arrays indexed (row, column), over
''' an inclusive bounding box.
''' </summary>
Public Module PeakDetection

    ''' <summary>
    ''' Given a 2D flux array and a bounding box (array of pixels), detect peaks defined as pixels whose flux
    ''' exceeds peakThreshold and is >= all 8 of its neighbors. A neighbor with flux below peakThreshold is disqualified.
    ''' If the number of detected peaks exceeds maxPeaks, the peakThreshold is increased a bit and the search repeats.
    ''' </summary>
    ''' <param name="flux">2D array of flux values.</param>
    ''' <param name="bbox">Bounding box defining the region.</param>
    ''' <param name="maxPeaks">Maximum number of peaks allowed; if exceeded, peakThreshold is increased.</param>
    ''' <returns>An array of FluxPixel structures representing the detected peaks.</returns>
    Public Function FindLocalPeaks(
        ByRef flux(,) As Double,
        ByRef bbox As BoundingBox,
        ByVal localBgMetrics() As Double,
        Optional ByVal maxPeaks As Integer = 7
    ) As FluxPixel()

        ' localBgMetrics(2) is the starting peak threshold; indices 0 and 1 are not read here.
        Dim detectedPeaks As FluxPixel() = FindPeaksInternal(flux, bbox, localBgMetrics(2))
        Const thresholdFactor As Double = 1.07  ' Factor by which peakThreshold is increased each iteration.

        If detectedPeaks.Count <= maxPeaks Then
            Return detectedPeaks
        End If

        ' At most five raises, so the threshold ends at most 1.07^5 ≈ 1.403 times the start (100
        ' becomes about 140.3). After the last try the result is returned even if it still holds
        ' more than maxPeaks.
        Dim tries As Integer = 5

        Do
            ' The array is shared with the caller, so the raised threshold stays in
            ' localBgMetrics(2) after this method returns.
            localBgMetrics(2) *= thresholdFactor
            detectedPeaks = FindPeaksInternal(flux, bbox, localBgMetrics(2))

            tries -= 1

        Loop Until tries = 0 Or detectedPeaks.Count <= maxPeaks

        ' This can still exceed maxPeaks when all five tries are used.
        Return detectedPeaks

    End Function


    ''' <summary>
    ''' A pixel is a candidate only when it is at or above peakThreshold and no neighbor is strictly
    ''' brighter. Equal neighbors pass, so a flat top yields several adjacent peaks, which
    ''' MergePeaks later reduces.
    ''' </summary>
    Private Function FindPeaksInternal(
        ByRef flux(,) As Double,
        ByRef bbox As BoundingBox,
        ByVal peakThreshold As Double
    ) As FluxPixel()

        Dim detectedPeaks As New List(Of FluxPixel)
        ' The box bounds index flux directly, so the box must lie inside the array; only the
        ' neighbors are bounds-checked.
        Dim rowCount = flux.GetLength(0)
        Dim colCount = flux.GetLength(1)

        ' Iterate over all pixels in the bounding box.
        For r As Integer = bbox.Top To bbox.Bottom
            For c As Integer = bbox.Left To bbox.Right

                Dim pix As Double = flux(r, c)

                ' Skip pixels with low flux.
                If pix < peakThreshold Then Continue For

                ' The below-threshold-neighbor rule applies only once at least two peaks have been
                ' recorded, so the first two in scan order need only be local maxima.
                Dim isPeak As Boolean = True

                ' A valid peak must be >= all its neighbors, and no neighbor may be below peakThreshold.
                For dr As Integer = -1 To 1
                    For dc As Integer = -1 To 1

                        If dr = 0 AndAlso dc = 0 Then Continue For

                        Dim nr As Integer = r + dr
                        Dim nc As Integer = c + dc

                        ' Neighbors outside the array are ignored, so edge and corner pixels are
                        ' judged on the 3 or 5 neighbors that exist.
                        If nr < 0 OrElse nr >= rowCount OrElse nc < 0 OrElse nc >= colCount Then Continue For

                        Dim neighbor As Double = flux(nr, nc)

                        ' If the neighbor is larger, this is not a local maximum.
                        If neighbor > pix Then
                            isPeak = False
                            Exit For

                            ' If the neighbor is below threshold, disqualify this candidate.
                        ElseIf (detectedPeaks.Count > 1) AndAlso (neighbor < peakThreshold) Then
                            isPeak = False
                            Exit For

                        End If

                    Next

                    ' Exit For above leaves only the dc loop; this leaves the dr loop as well.
                    If Not isPeak Then Exit For

                Next

                If isPeak Then detectedPeaks.Add(New FluxPixel(r, c, pix))

            Next
        Next

        Return detectedPeaks.ToArray()

    End Function


    ''' <summary>
    ''' Assigns each pixel in the bounding box to the closest peak based on a weighted distance metric.
    ''' The weighted distance is computed as:
    '''     w = (dRow² + dCol²) / (peakValue)^alpha,
    ''' where alpha controls how strongly brightness affects the assignment.
    ''' </summary>
    ''' <param name="flux">
    ''' The 2D array of flux values.
    ''' </param>
    ''' <param name="bbox">
    ''' The BoundingBox structure defining the subimage region.
    ''' </param>
    ''' <param name="peaks">
    ''' An array of FluxPixel structures representing the detected peaks.
    ''' </param>
    ''' <param name="localBgMetrics">
    ''' Only pixels with flux above localBgMetrics(2) will be assigned to a peak.
    ''' </param>
    ''' <param name="alpha">
    ''' Optional weighting exponent (default is 1.0). Higher alpha emphasizes brightness.
    ''' </param>
    ''' <returns>
    ''' A Dictionary mapping each peak (FluxPixel) to a list of FluxPixel structures assigned to that peak.
    ''' </returns>
    Public Function AssignPixelsToPeaksWeighted(
        ByRef flux(,) As Double,
        bbox As BoundingBox,
        peaks() As FluxPixel,
        localBgMetrics() As Double,
        Optional ByVal alpha As Double = 1.0
    ) As Dictionary(Of FluxPixel, List(Of FluxPixel))

        ' Every peak gets an entry, even one that ends up with no pixels. The indexer is used
        ' instead of Add, so a repeated peak does not throw.
        Dim pixelsPerPeak As New Dictionary(Of FluxPixel, List(Of FluxPixel))()

        For Each pk In peaks
            pixelsPerPeak(pk) = New List(Of FluxPixel)()
        Next

        For r As Integer = bbox.Top To bbox.Bottom
            For c As Integer = bbox.Left To bbox.Right
                ' Pixels at or below localBgMetrics(2) belong to no peak.
                If flux(r, c) <= localBgMetrics(2) Then Continue For

                Dim nearestPeak As FluxPixel? = Nothing
                Dim minWeightedDist As Double = Double.MaxValue

                For Each pk In peaks
                    ' Peaks with non-positive value never receive pixels. If all peaks are
                    ' non-positive, the pixel is dropped.
                    If pk.Value <= 0 Then Continue For

                    Dim dr As Double = r - pk.Row
                    Dim dc As Double = c - pk.Col
                    ' Example with alpha 1: a pixel 3 px from a peak of 100 scores 9/100 = 0.09.
                    ' The same pixel 2 px from a peak of 25 scores 4/25 = 0.16, so the farther,
                    ' brighter peak wins.
                    Dim distSq As Double = dr * dr + dc * dc

                    ' Weighted distance: divide by (peakValue)^alpha.
                    Dim weightedDist As Double = distSq / (pk.Value ^ alpha)

                    ' Strict comparison: on a tie the peak earlier in the array keeps the pixel.
                    If weightedDist < minWeightedDist Then
                        minWeightedDist = weightedDist
                        nearestPeak = pk
                    End If
                Next

                If nearestPeak IsNot Nothing Then
                    pixelsPerPeak(nearestPeak.Value).Add(New FluxPixel(r, c, flux(r, c)))
                End If
            Next
        Next

        Return pixelsPerPeak

    End Function


    ''' <summary>
    ''' Applies two processes sequentially:
    ''' 1. Try to disgard peaks smaller than their neighbors
    ''' 2. For each pair of peaks, if the pixels connecting them have flux values greater than or 
    '''     equal to (peakSmaller.value * (1 - fluctuation)), the smaller peak is merged with the bigger one.
    ''' </summary>
    ''' <param name="flux"></param>
    ''' <param name="peaks"></param>
    ''' <param name="neighborhoodRadius"></param>
    ''' <param name="fluctuation"></param>
    ''' <returns></returns>
    Public Function MergePeaks(
        flux(,) As Double,
        peaks() As FluxPixel,
        Optional ByVal neighborhoodRadius As Integer = 3,
        Optional ByVal fluctuation As Double = 0.05
    ) As FluxPixel()

        ' Apply overshadowing removal first, 
        Dim filteredPeaks = RemoveOvershadowedPeaks(flux, peaks, neighborhoodRadius)

        ' Then apply plateau merging criteria.
        Dim combPeaks = MergePlateauPeaks(flux, filteredPeaks, fluctuation)

        ' Overshadow removal runs first, so plateau merging only sees peaks that are the maximum
        ' of their own neighborhood.
        Return combPeaks.ToArray()

    End Function


    ''' <summary>
    ''' Tries to link peaks to brighter ones, odd ones will be removed from the list
    ''' NOTE THAT IN THIS CASE SMALLER PEAK MIGHT JUST HAVE BEEN SPLIT FROM THE BIGGER
    ''' </summary>
    ''' <param name="flux"></param>
    ''' <param name="peaks"></param>
    ''' <param name="neighborhoodRadius"></param>
    ''' <returns></returns>
    Private Function RemoveOvershadowedPeaks(
        flux(,) As Double,
        peaks() As FluxPixel,
        neighborhoodRadius As Integer
    ) As List(Of FluxPixel)

        ' A peak is dropped if any pixel in its (2r+1)x(2r+1) window, clipped to the image, is
        ' strictly brighter. Radius 3 gives a 7x7 window of 49 pixels. Pixels equal to the peak do
        ' not drop it. Only flux is compared, so input order does not change the result.
        Dim rowCount As Integer = flux.GetLength(0)
        Dim colCount As Integer = flux.GetLength(1)
        Dim preservedPeaks As New List(Of FluxPixel)

        For Each pk In peaks

            Dim keepPeak As Boolean = True
            Dim rMin = Math.Max(0, pk.Row - neighborhoodRadius)
            Dim rMax = Math.Min(rowCount - 1, pk.Row + neighborhoodRadius)
            Dim cMin = Math.Max(0, pk.Col - neighborhoodRadius)
            Dim cMax = Math.Min(colCount - 1, pk.Col + neighborhoodRadius)

            For rr As Integer = rMin To rMax
                For cc As Integer = cMin To cMax

                    If flux(rr, cc) > pk.Value Then
                        keepPeak = False
                        Exit For
                    End If

                Next

                ' Exit For above leaves only the column loop; this leaves the row loop too.
                If Not keepPeak Then Exit For

            Next

            If keepPeak Then preservedPeaks.Add(pk)

        Next

        Return preservedPeaks

    End Function


    ''' <summary>
    ''' Attempts to resolve plateaus in a list of detected peaks by merging nearby peaks that lie on the same plateau.
    ''' For each pair of peaks:
    ''' Bresenham line in considered between the two peaks. If none of the pixels has flux under 
    ''' 'pkSmaller * (1 - fluctuation)' value of the smaller peak then the smaller peak is
    ''' removed from the list.
    ''' </summary>
    ''' <returns>
    ''' A new list of peaks where some lower peaks have been merged into higher peaks if they are part of the same plateau.
    ''' </returns>
    Private Function MergePlateauPeaks(flux(,) As Double, peaks As List(Of FluxPixel), fluctuation As Double) As List(Of FluxPixel)

        ' Work on a copy of the list (sorted in descending order by flux value).
        Dim newPeaks As List(Of FluxPixel) = peaks.ToList()
        ' Sorted brightest first, so the element at i is never fainter than the one at j.
        newPeaks.Sort(Function(a, b) b.Value.CompareTo(a.Value))

        ' O(n^2) approach: consider all pairs of peaks.
        Dim i As Integer = 0
        Do While i < newPeaks.Count
            Dim j As Integer = i + 1
            Do While j < newPeaks.Count

                Dim peakA = newPeaks(i)
                Dim peakB = newPeaks(j)

                ' Determine which one is smaller and bigger.
                Dim peakSmaller = peakA, peakBigger = peakB
                ' Strict comparison: on equal values peakA, at index i, is treated as the smaller
                ' one and is the one removed.
                If peakA.Value > peakB.Value Then
                    peakSmaller = peakB
                    peakBigger = peakA
                End If

                ' Check if the pixels between the two peaks form a plateau.
                If IsPlateau(flux, peakSmaller, peakBigger, fluctuation) Then

                    ' Remove the smaller peak.
                    newPeaks.Remove(peakSmaller)

                    ' peakA, at index i, was removed, so everything after it shifted down.
                    ' Resetting j to i makes the next pass start at i + 1 again.
                    If peakSmaller.Value = peakA.Value Then
                        ' peaks changed location in the list
                        j = i
                    Else
                        ' The element at j was removed, so the next candidate slid into j;
                        ' stepping back keeps it from being skipped.
                        j -= 1
                    End If

                End If

                j += 1
            Loop
            i += 1
        Loop

        Return newPeaks

    End Function


    ''' <summary>
    ''' Determines whether the pixels along a line between two peaks indicate that they belong to the same plateau.
    ''' This is done using the Bresenham line algorithm.
    ''' All pixels along the line must exist and have flux values greater than
    ''' or equal to (peakSmaller.value * (1 - fluctuation)).
    ''' </summary>
    ''' <param name="peakSmaller">The smaller of the two peaks.</param>
    ''' <param name="peakBigger">The larger of the two peaks.</param>
    ''' <param name="fluctuation">The allowed fractional deviation (e.g. 0.05 for 5%).</param>
    ''' <returns>True if the pixels along the path represent a plateau; otherwise, False.</returns>
    Private Function IsPlateau(flux(,) As Double, peakSmaller As FluxPixel, peakBigger As FluxPixel, fluctuation As Double) As Boolean

        ' Example: a smaller peak of 200 with fluctuation 0.05 gives a threshold of 190.
        Dim threshold As Double = peakSmaller.Value * (1 - fluctuation)

        ' A non-positive smaller peak never merges.
        If peakSmaller.Value <= 0 Then Return False

        ' Otherwise, check that all pixels along the line have flux values >= threshold.
        Dim pathPixels As List(Of Tuple(Of Integer, Integer)) = BresenhamLine(peakSmaller.Row, peakSmaller.Col, peakBigger.Row, peakBigger.Col)

        For Each pt In pathPixels

            Dim pathFlux As Double = flux(pt.Item1, pt.Item2)

            ' Zero flux on the path rejects the merge even when the threshold is at or below zero.
            If pathFlux = 0 OrElse pathFlux < threshold Then Return False

        Next

        Return True

    End Function


    ''' <summary>
    ''' Implements the Bresenham line algorithm to compute all grid points between two points.
    ''' </summary>

    ''' <returns>A list of coordinates (row, col) forming the line.</returns>
    Private Function BresenhamLine(r0 As Integer, c0 As Integer, r1 As Integer, c1 As Integer) As List(Of Tuple(Of Integer, Integer))
        ' Both endpoints are included, and equal endpoints give one point. The count is max(dRow,
        ' dCol) + 1; for example, (0,0) to (2,5) gives 6 points.
        Dim points As New List(Of Tuple(Of Integer, Integer))()
        Dim dRow As Integer = Math.Abs(r1 - r0)
        Dim dCol As Integer = Math.Abs(c1 - c0)
        Dim stepRow As Integer = If(r0 < r1, 1, -1)
        Dim stepCol As Integer = If(c0 < c1, 1, -1)
        Dim err As Integer = dRow - dCol

        Dim currentRow As Integer = r0
        Dim currentCol As Integer = c0

        points.Add(Tuple.Create(currentRow, currentCol))

        While currentRow <> r1 OrElse currentCol <> c1

            Dim e2 As Integer = 2 * err

            If e2 > -dCol Then

                err -= dCol
                currentRow += stepRow

            End If

            ' Both branches may fire in one pass, which makes a diagonal step.
            If e2 < dRow Then

                err += dRow
                currentCol += stepCol

            End If

            points.Add(Tuple.Create(currentRow, currentCol))

        End While

        Return points

    End Function


End Module
