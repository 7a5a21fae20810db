' Estimates the sky background of a 2-D flux image, finds compact sources in it, measures their
' shape and prepares background-subtracted cutouts. Construction runs the background pass at once.
' The image is tiled into square regions. Each region's median and sigma come from histogram
' percentiles with iterative clipping, and local maxima above each region's threshold are
' collected as peaks. GetObjectCentroids then filters those peaks by area and by a log-scaled flux
' cut. It flood-fills a component around each peak in parallel over one shared visited grid,
' splits components holding several peaks, and keeps candidates whose flux-weighted moments pass
' the shape criteria. PreprocessObjectFluxSamples and ComputePreciseShapeMetrics work on a
' detected centroid afterwards and read the annulus statistics and detection box that detection
' attached to it.
Imports FitsImageDecomposer.ImageRestoration
Imports FitsImageDecomposer.ObjectDetectionStructures
Imports FitsImageDecomposer.WaveletTransform
Imports System.Threading

Public Module FitsImageDecomposition

    ''' <summary>
    ''' One instance is bound to one flux array. The background metrics computed in the constructor
    ''' are reused by every later detection call and are not recomputed if the array's contents
    ''' change.
    ''' </summary>
    Public Class FitsImageEstimator
        ''' <summary>
        ''' Indexed (row, col). It holds the caller's array itself, since assigning an array copies
        ''' only the reference.
        ''' </summary>
        Private _fluxMatrix(,) As Double
        ''' <summary>
        ''' Filled once by EstimateGlobalBackgroundMetrics and then read by detection, flood fill
        ''' and splitting. Its per-region map is written by several threads at once during
        ''' estimation.
        ''' </summary>
        Private _BgMetrics As BackgroundMetrics

        ''' <summary>
        ''' ByRef lets the caller's variable be passed, but only the reference is stored. The
        ''' background pass runs immediately, so construction scans the image more than once.
        ''' sigmaTreshold serves both as the clipping width and as the multiplier in every
        ''' threshold. The region factor is always the automatic one because no factor is passed on.
        ''' </summary>
        Public Sub New(ByRef fluxMatrix(,) As Double, Optional sigmaTreshold As Double = 3.0)
            _fluxMatrix = fluxMatrix

            EstimateGlobalBackgroundMetrics(sigmaThreshold:=sigmaTreshold)

        End Sub

        ''' <summary>
        ''' Returns the same array the estimator reads, so writes through it change later detection
        ''' results without refreshing BgMetrics.
        ''' </summary>
        Public ReadOnly Property Flux As Double(,)
            Get
                Return _fluxMatrix
            End Get
        End Property

        Public ReadOnly Property BgMetrics As BackgroundMetrics
            Get
                Return _BgMetrics
            End Get
        End Property

        ''' <summary>
        ''' Dimension 0 is rows and dimension 1 is columns throughout the class.
        ''' </summary>
        Public ReadOnly Property RowsCount As Integer
            Get
                Return _fluxMatrix.GetLength(0)
            End Get
        End Property

        Public ReadOnly Property ColsCount As Integer
            Get
                Return _fluxMatrix.GetLength(1)
            End Get
        End Property

        ''' <summary>
        ''' Tiles the image into square regions, computes per-region background statistics and peaks
        ''' in parallel, then averages the region values into global ones. The filled metrics are
        ''' both returned and stored in _BgMetrics. The constructor supplies only sigmaThreshold, so
        ''' maxIterations stays 3.
        ''' </summary>
        Private Function EstimateGlobalBackgroundMetrics(Optional subregionSizeFactor As Integer? = Nothing,
                                                         Optional maxIterations As Integer = 3,
                                                         Optional sigmaThreshold As Double = 3.0) As BackgroundMetrics

            Dim totalRows As Integer = _fluxMatrix.GetLength(0)
            Dim totalCols As Integer = _fluxMatrix.GetLength(1)

            _BgMetrics = New BackgroundMetrics With {
                        .Rows = totalRows,
                        .Cols = totalCols
                    }

            ' Region size follows the larger image side, so tiles stay square on non-square
            ' images. Example: a 2000 x 1500 image gives imgMaxSize 2000, factor 7 and RegionSize
            ' 2000 \ 7 + 1 = 287.
            Dim imgMaxSize As Integer = Math.Max(totalRows, totalCols)
            _BgMetrics.RegionFactor = AutoSubregionSizeFactor(imgMaxSize)
            ' An explicit factor overrides the automatic one. A factor of zero makes the integer
            ' division below throw.
            If Not subregionSizeFactor Is Nothing Then
                _BgMetrics.RegionFactor = subregionSizeFactor.Value
            End If
            ' The +1 makes size times factor exceed the larger side, so at most factor tiles cover
            ' each axis.
            _BgMetrics.RegionSize = ((imgMaxSize \ _BgMetrics.RegionFactor) + 1)

            Dim regions As New List(Of BackgroundRegionMetrics)
            Dim regionCount As Integer = 0
            ' Loop bounds are the index of the tile that holds the last pixel. Continuing the
            ' example, (2000 - 1) \ 287 = 6 gives seven tile rows and (1500 - 1) \ 287 = 5 gives
            ' six tile columns, 42 regions in all.
            For rIndex As Integer = 0 To (totalRows - 1) \ _BgMetrics.RegionSize
                For cIndex As Integer = 0 To (totalCols - 1) \ _BgMetrics.RegionSize

                    Dim rowStart = rIndex * _BgMetrics.RegionSize
                    ' Edge tiles are cut at the image border. The last tile row of the example
                    ' spans rows 1722 to 1999 instead of 1722 to 2008.
                    Dim rowEndIndex = Math.Min(rowStart + _BgMetrics.RegionSize - 1, totalRows - 1)
                    Dim colStart = cIndex * _BgMetrics.RegionSize
                    Dim colEndIndex = Math.Min(colStart + _BgMetrics.RegionSize - 1, totalCols - 1)

                    ' Argument order is (top, left, bottom, right), so rows come first.
                    Dim box As New BoundingBox(rowStart, colStart, rowEndIndex, colEndIndex)
                    ' The sequence number is the row of FastLocalBgMapPerRegion that this region
                    ' owns, assigned in row-major tile order.
                    Dim rMetrics As New BackgroundRegionMetrics With {
                            .BoundingBox = box,
                            .RegionSequenceNumber = regionCount
                        }

                    regions.Add(rMetrics)
                    regionCount += 1
                Next
            Next
            ' One row per region, with column 0 the median, 1 the sigma and 2 the threshold. Each
            ' parallel worker writes only the row matching its region's sequence number, so these
            ' writes need no lock.
            _BgMetrics.FastLocalBgMapPerRegion = New Double(regions.Count - 1, 2) {}

            ' Concurrent bags collect results from the parallel workers. Their enumeration order
            ' does not follow region order.
            Dim localBackgroundMedians As New System.Collections.Concurrent.ConcurrentBag(Of Double)
            Dim localStdDevs As New System.Collections.Concurrent.ConcurrentBag(Of Double)
            Dim regionMetrics As New System.Collections.Concurrent.ConcurrentBag(Of BackgroundRegionMetrics)
            Dim fluxPeaks As New System.Collections.Concurrent.ConcurrentBag(Of FluxPixel)

            ' Seeds start at the opposite extremes, so the first region compared under the lock
            ' replaces them.
            Dim globalMinFlux As New FluxPixel(0, 0, Double.MaxValue)
            Dim globalMaxFlux As New FluxPixel(0, 0, Double.MinValue)
            ' Guards the two shared extreme pixels, which are updated one field at a time.
            Dim globalExtremesLock As New Object()

            Dim options = New ParallelOptions With {
                        .MaxDegreeOfParallelism = Environment.ProcessorCount
                    }

            ' Each region is processed independently: a min/max scan, histogram clipping, the
            ' threshold, then a second scan for the region's extreme pixels and peaks.
            Parallel.ForEach(regions, options, Sub(region)
                                                   ' The first scan finds the region's true range,
                                                   ' which gives the histogram its initial span.
                                                   Dim localMin = Double.MaxValue
                                                   Dim localMax = Double.MinValue

                                                   For row As Integer = region.BoundingBox.Top To region.BoundingBox.Bottom
                                                       For col As Integer = region.BoundingBox.Left To region.BoundingBox.Right
                                                           Dim pixel = _fluxMatrix(row, col)
                                                           If pixel < localMin Then localMin = pixel
                                                           If pixel > localMax Then localMax = pixel
                                                       Next
                                                   Next

                                                   ' Both are overwritten by HistogramIQRClipping
                                                   ' unless maxIterations is below 1, in which case
                                                   ' they stay 0.
                                                   Dim localMedian As Double = 0.0
                                                   Dim localSigma As Double = 0.0

                                                   ' Median and sigma come back through the two ByRef
                                                   ' locals.
                                                   HistogramIQRClipping(region, localMin, localMax, maxIterations, sigmaThreshold, localMedian, localSigma)

                                                   localBackgroundMedians.Add(localMedian)
                                                   localStdDevs.Add(localSigma)

                                                   region.LocalBackground = localMedian
                                                   region.LocalSigma = localSigma
                                                   ' Threshold = median + k * sigma. For median 200,
                                                   ' sigma 29.65 and k 3 it is about 288.95.
                                                   region.LocalBackgroundThresold = localMedian + (localSigma * sigmaThreshold)

                                                   _BgMetrics.FastLocalBgMapPerRegion(region.RegionSequenceNumber, 0) = region.LocalBackground
                                                   _BgMetrics.FastLocalBgMapPerRegion(region.RegionSequenceNumber, 1) = region.LocalSigma
                                                   _BgMetrics.FastLocalBgMapPerRegion(region.RegionSequenceNumber, 2) = region.LocalBackgroundThresold

                                                   ' Peaks are gathered in a local list and pushed to
                                                   ' the shared bag after the scan.
                                                   Dim localpeaks As New List(Of FluxPixel)
                                                   ' Kept apart from localMin and localMax so each
                                                   ' extreme also records its position. The >= and <=
                                                   ' tests keep the last pixel in scan order on ties.
                                                   Dim regionMinFlux As New FluxPixel(0, 0, Double.MaxValue)
                                                   Dim regionMaxFlux As New FluxPixel(0, 0, Double.MinValue)
                                                   For row As Integer = region.BoundingBox.Top To region.BoundingBox.Bottom
                                                       For col As Integer = region.BoundingBox.Left To region.BoundingBox.Right
                                                           Dim pixelValue = _fluxMatrix(row, col)

                                                           ' In a single-line If, every colon-separated
                                                           ' statement after Then is conditional, so value, row
                                                           ' and col change together.
                                                           If _fluxMatrix(row, col) >= regionMaxFlux.Value Then regionMaxFlux.Value = _fluxMatrix(row, col) : regionMaxFlux.Row = row : regionMaxFlux.Col = col
                                                           If _fluxMatrix(row, col) <= regionMinFlux.Value Then regionMinFlux.Value = _fluxMatrix(row, col) : regionMinFlux.Row = row : regionMinFlux.Col = col

                                                           ' A pixel is a peak when it reaches its region's
                                                           ' threshold and none of its eight neighbours is
                                                           ' strictly greater. Neighbours are read from the
                                                           ' whole image, so a pixel on a tile edge is compared
                                                           ' with pixels of the adjacent tile. Pixels on a flat
                                                           ' plateau can each count as a peak.
                                                           If pixelValue >= region.LocalBackgroundThresold Then
                                                               Dim isPeak As Boolean = True
                                                               For dr As Integer = -1 To 1
                                                                   For dc As Integer = -1 To 1
                                                                       If dr = 0 AndAlso dc = 0 Then Continue For
                                                                       Dim nRow As Integer = row + dr
                                                                       Dim nCol As Integer = col + dc
                                                                       ' Neighbours outside the image are skipped rather
                                                                       ' than counted, so border pixels need fewer
                                                                       ' comparisons to qualify.
                                                                       If nRow >= 0 AndAlso nRow < totalRows AndAlso nCol >= 0 AndAlso nCol < totalCols Then
                                                                           If _fluxMatrix(nRow, nCol) > pixelValue Then
                                                                               isPeak = False
                                                                               ' Exit For leaves only the inner loop. The check
                                                                               ' after it ends the outer one.
                                                                               Exit For
                                                                           End If
                                                                       End If
                                                                   Next
                                                                   If Not isPeak Then Exit For
                                                               Next
                                                               If isPeak Then
                                                                   localpeaks.Add(New FluxPixel(row, col, pixelValue))
                                                               End If
                                                           End If
                                                       Next
                                                   Next

                                                   For Each fp In localpeaks
                                                       fluxPeaks.Add(fp)
                                                   Next
                                                   ' Same tie rule as the per-region scan. Because
                                                   ' regions finish in any order, which tied pixel wins
                                                   ' across regions depends on scheduling.
                                                   SyncLock globalExtremesLock
                                                       If regionMaxFlux.Value >= globalMaxFlux.Value Then globalMaxFlux.Value = regionMaxFlux.Value : globalMaxFlux.Row = regionMaxFlux.Row : globalMaxFlux.Col = regionMaxFlux.Col
                                                       If regionMinFlux.Value <= globalMinFlux.Value Then globalMinFlux.Value = regionMinFlux.Value : globalMinFlux.Row = regionMinFlux.Row : globalMinFlux.Col = regionMinFlux.Col
                                                   End SyncLock
                                                   ' Regions are added in completion order.
                                                   regionMetrics.Add(region)
                                               End Sub)

            _BgMetrics.GlobalMinFluxAt = globalMinFlux
            _BgMetrics.GlobalMaxFluxAt = globalMaxFlux
            ' Array order is the bag's order, not sequence order. Look regions up by
            ' RegionSequenceNumber or through FastLocalBgMapPerRegion.
            _BgMetrics.Regions = regionMetrics.ToArray()
            _BgMetrics.AllFluxPeaks = fluxPeaks.ToArray()

            ' The global figures are plain means of the per-region medians and sigmas, not
            ' weighted by region size. A small edge tile therefore counts as much as a full one.
            If localBackgroundMedians.Count = 0 Then
                _BgMetrics.GlobalBackground = 0
            Else
                _BgMetrics.GlobalBackground = localBackgroundMedians.Average()
            End If
            If localStdDevs.Count = 0 Then
                _BgMetrics.GlobalSigma = 0
            Else
                _BgMetrics.GlobalSigma = localStdDevs.Average()
            End If
            ' GetObjectCentroids uses this as the low end of its log-scaled flux cut.
            _BgMetrics.GlobalBackgroundThreshold = _BgMetrics.GlobalBackground + _BgMetrics.GlobalSigma * sigmaThreshold

            Return _BgMetrics
        End Function

        ''' <summary>
        ''' Counts the region's pixels within [minVal, maxVal] into binCount equal bins. A zero or
        ''' negative span returns all-zero counts, which the caller treats as a flat region.
        ''' </summary>
        Private Function ComputeHistogram(
        region As BackgroundRegionMetrics,
        minVal As Double, maxVal As Double, binCount As Integer) As Integer()

            Dim histogram(binCount - 1) As Integer
            Dim range = maxVal - minVal
            If range <= 0 Then
                ' No "good" variation => histogram is trivial
                Return histogram
            End If

            ' Pixels outside the current range are ignored, which is how each clipping round drops
            ' outliers without copying data.
            For row As Integer = region.BoundingBox.Top To region.BoundingBox.Bottom
                For col As Integer = region.BoundingBox.Left To region.BoundingBox.Right
                    Dim pixel = _fluxMatrix(row, col)
                    If pixel < minVal OrElse pixel > maxVal Then
                        Continue For
                    End If
                    ' Map pixel to bin
                    Dim binIndex = CInt(Math.Floor(((pixel - minVal) / range) * (binCount - 1)))
                    ' Scaling by binCount - 1 puts minVal in bin 0 and maxVal exactly in the last
                    ' bin. Example: with a range of 100 to 500 and 4096 bins, 300 lands in bin
                    ' floor(0.5 * 4095) = 2047. The clamps catch rounding at either end.
                    If binIndex < 0 Then binIndex = 0
                    If binIndex >= binCount Then binIndex = binCount - 1
                    ' Increment bin
                    Threading.Interlocked.Add(histogram(binIndex), 1)
                Next
            Next

            Return histogram
        End Function

        ''' <summary>
        ''' Uses histogram-based IQR plus iterative sigma clipping
        ''' to refine outMedian and outSigma for the given subregion.
        ''' </summary>
        Private Sub HistogramIQRClipping(
        region As BackgroundRegionMetrics,
        minVal As Double,
        maxVal As Double,
        maxIterations As Integer,
        sigmaThreshold As Double,
        ByRef outMedian As Double,
        ByRef outSigma As Double)

            ' Number of bins for the histogram: for large images, 2048-4096 is plenty
            Dim binCount As Integer = 4096

            ' Each round histograms the pixels inside [curMin, curMax], reads the median and
            ' quartiles, derives sigma from the interquartile range and narrows the range to
            ' median +/- k * sigma. The last round's median and sigma are the outputs. The range
            ' can only shrink because each new one is clamped by the previous one.
            Dim curMin = minVal
            Dim curMax = maxVal

            ' Iteratively refine the bounding range
            For iter As Integer = 1 To maxIterations

                ' Create the histogram for the currently allowed pixel range
                Dim hist = ComputeHistogram(region, curMin, curMax, binCount)
                ' The total equals the number of region pixels inside the current range.
                Dim totalCount = hist.Sum()
                ' A flat region ends here in the first round, because ComputeHistogram returns
                ' zeros when min equals max. A tile of all 50s gives median (50 + 50) / 2 = 50 and
                ' sigma 0.
                If totalCount = 0 Then
                    ' Everything was out of range or empty subregion
                    outMedian = (curMin + curMax) / 2.0
                    outSigma = 0
                    Exit For
                End If

                ' Compute approximate 25th, 50th, 75th percentiles (median + IQR).
                Dim median = GetPercentileFromHistogram(hist, curMin, curMax, binCount, totalCount, 0.5)
                Dim q1 = GetPercentileFromHistogram(hist, curMin, curMax, binCount, totalCount, 0.25)
                Dim q3 = GetPercentileFromHistogram(hist, curMin, curMax, binCount, totalCount, 0.75)
                ' IQR / 1.349 equals sigma for a normal distribution. Example: q1 180 and q3 220
                ' give IQR 40 and sigma about 29.65.
                Dim iqr = (q3 - q1)
                ' approximate sigma if data were normal
                Dim sigma = iqr / 1.349

                ' Store 'current' estimates
                outMedian = median
                outSigma = sigma

                ' Zero sigma occurs when both quartiles fall in the same bin. The loop ends with
                ' that median and the range is left unchanged.
                If sigma = 0 Then
                    ' Degenerate background
                    ' (Can break if no variation or all pixels are the same.)
                    Exit For
                End If

                ' Compute the new bounding range for the next iteration.
                ' typically  median +/- (sigmaThreshold * sigma).
                ' (Sometimes uses the interquartile bounds; but median +/- k*sigma is simpler.)
                Dim rangeLow = median - (sigmaThreshold * sigma)
                ' With median 200, sigma 29.65 and k 3, the next range is about 111.05 to 288.95,
                ' intersected with the current one.
                Dim rangeHigh = median + (sigmaThreshold * sigma)

                ' We only allow the bounding to shrink or remain the same
                ' (we don't allow it to grow beyond the original [minVal..maxVal]).
                Dim oldSpan = (curMax - curMin)
                curMin = Math.Max(curMin, rangeLow)
                curMax = Math.Min(curMax, rangeHigh)

                ' If the range didn't shrink by more than, say 5%, break out to avoid extra passes
                If (curMax - curMin) >= (0.95 * oldSpan) Then
                    ' Convergence test: the loop stops once a round keeps at least 95% of the
                    ' previous span. A range narrowing from 400 wide to 390 wide ends it.
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>
        ''' Extract an approximate percentile from the histogram range.
        ''' </summary>
        Private Function GetPercentileFromHistogram(
        hist As Integer(),
        minVal As Double,
        maxVal As Double,
        binCount As Integer,
        totalCount As Integer,
        percentile As Double) As Double

            ' Walks the cumulative counts until they reach percentile * totalCount and returns the
            ' centre of that bin, taken as minVal + (i + 0.5) * span / binCount. Example: for a
            ' range of 100 to 500, bin 2047 maps back to 100 + 2047.5 * 400 / 4096, about 299.95.
            Dim targetCum = percentile * totalCount
            Dim cum = 0.0
            Dim binWidth = (maxVal - minVal) / binCount
            For i As Integer = 0 To binCount - 1
                cum += hist(i)
                If cum >= targetCum Then
                    ' This bin contains the requested percentile
                    ' Return the center of the bin
                    Return minVal + (i + 0.5) * binWidth
                End If
            Next
            ' Reached only if the counts never reach the target, which cannot happen when
            ' totalCount is the sum of hist and percentile is at most 1.
            Return maxVal
        End Function

        ''' <summary>
        ''' Maps the larger image side to a tile count per axis: 4 up to 100 px, 5 below 1000, 7
        ''' below 2500, 11 below 5000, 15 below 7000, otherwise 20. Tile size still grows with the
        ''' image; for example, 800 px gives 161 px tiles and 8000 px gives 401 px tiles.
        ''' </summary>
        Private Function AutoSubregionSizeFactor(ByVal n As Integer) As Integer
            If n <= 100 Then
                Return 4
            ElseIf n < 1000 Then
                Return 5
            ElseIf n < 2500 Then
                Return 7
            ElseIf n < 5000 Then
                Return 11
            ElseIf n < 7000 Then
                Return 15
            Else
                Return 20
            End If
        End Function

        ''' <summary>
        ''' Runs FloodFillAroundPeak for every peak, with the peaks split into one contiguous chunk
        ''' per processor, and collects all surviving centroids. It returns Nothing, not an empty
        ''' array, when there are no peaks, so callers of GetObjectCentroids must check for it.
        ''' </summary>
        Private Function GetConnectedComponents(
        ByVal fluxPeaks As FluxPixel(),
        ByVal centerFluxFilter As Double,
        Optional ByVal shapeCriteria As ObjectShapeCriteria? = Nothing) As ObjectCentroid()

            ' Count() is the LINQ extension on the array and equals its Length.
            Dim totalPeaks As Integer = fluxPeaks.Count()
            If totalPeaks = 0 Then
                Return Nothing
            End If

            ' The visited grid covers the whole image. Only the area's peaks start fills, but a
            ' fill can run beyond the analysed area.
            Dim rows As Integer = _fluxMatrix.GetLength(0)
            Dim cols As Integer = _fluxMatrix.GetLength(1)

            ' Criteria are defaulted here too, because .Value is read below.
            If shapeCriteria Is Nothing Then
                shapeCriteria = ObjectShapeCriteria.DefaultCriteria()
            End If

            ' Create a shared "visited" array once
            Dim visited(rows - 1, cols - 1) As Boolean

            ' Thread- or process-safe collection for final blobs
            Dim allCentroids As New System.Collections.Concurrent.ConcurrentBag(Of ObjectCentroid)()

            ' Split the peaks list among tasks
            Dim processorCount As Integer = Environment.ProcessorCount
            ' Example: 10 peaks on 4 processors give chunkSize 3, so the chunks cover indices 0-2,
            ' 3-5, 6-8 and 9. A chunk whose start lies past the end does nothing.
            Dim chunkSize As Integer = CInt(Math.Ceiling(CDbl(totalPeaks) / processorCount))

            ' Launch tasks in parallel
            ' Each task processes a chunk of the peaks
            Parallel.For(0, processorCount, Sub(chunkIndex As Integer)
                                                ' Determine this tasks assigned range
                                                Dim startIndex As Integer = chunkIndex * chunkSize
                                                If startIndex < totalPeaks Then
                                                    Dim endIndex As Integer = Math.Min(startIndex + chunkSize, totalPeaks)

                                                    For i As Integer = startIndex To endIndex - 1
                                                        ' Peaks are handled independently. When two peaks
                                                        ' share a component, whichever fill claims it first
                                                        ' returns it, and the other finds its peak already
                                                        ' visited and returns an empty list.
                                                        Dim fp As FluxPixel = fluxPeaks(i)
                                                        ' Perform the floodfill/connected-component search
                                                        Dim volatileBlobs = FloodFillAroundPeak(fp, centerFluxFilter, shapeCriteria.Value, visited)

                                                        ' Push results into the concurrent bag
                                                        For Each blob In volatileBlobs
                                                            allCentroids.Add(blob)
                                                        Next
                                                    Next
                                                End If
                                            End Sub)

            ' Result order depends on thread scheduling.
            Return allCentroids.ToArray()
        End Function

        ''' <summary>
        ''' Public entry point for detection. It keeps the precomputed peaks lying strictly inside
        ''' the area, picks a minimum peak flux from centerFluxGammaFilter, and hands both to
        ''' GetConnectedComponents. shapeCriteria is ByRef, so a Nothing passed by the caller comes
        ''' back set to the default criteria.
        ''' </summary>
        Public Function GetObjectCentroids(Optional areaToAnalyze As BoundingBox? = Nothing,
                                            Optional centerFluxGammaFilter As Double = 1,
                                            Optional ByRef shapeCriteria As ObjectShapeCriteria? = Nothing) As ObjectCentroid()

            ' With no area given, the whole image is used. Peaks on the image's outermost rows and
            ' columns still fail the strict tests below.
            If areaToAnalyze Is Nothing Then areaToAnalyze = New WithinBoundary(Me.RowsCount, Me.ColsCount).EntireImage()

            Dim bbox = areaToAnalyze.Value
            If shapeCriteria Is Nothing Then shapeCriteria = ObjectShapeCriteria.DefaultCriteria()
            ' The gamma filter is clamped to [0, 1].
            If centerFluxGammaFilter < 0 Then centerFluxGammaFilter = 0
            If centerFluxGammaFilter > 1 Then centerFluxGammaFilter = 1

            Dim trimmedPeaks As New List(Of FluxPixel)
            ' Find max flux in the area
            Dim areaMaxFlux As Double = 0
            For Each fPeak As FluxPixel In _BgMetrics.AllFluxPeaks
                ' Strict comparisons exclude peaks lying on the box's own edges.
                If fPeak.Row > bbox.Top AndAlso
                    fPeak.Row < bbox.Bottom AndAlso
                        fPeak.Col > bbox.Left AndAlso
                            fPeak.Col < bbox.Right Then
                    trimmedPeaks.Add(fPeak)
                    ' areaMaxFlux starts at 0 and stays 0 when no peak lies inside the area.
                    If fPeak.Value > areaMaxFlux Then
                        areaMaxFlux = fPeak.Value
                    End If
                End If
            Next

            Dim localMinThreshold As Double

            ' At gamma 1 the cut is the lowest local threshold over all regions. Each peak already
            ' reached its own region's threshold, so nearly every kept peak passes.
            localMinThreshold = (_BgMetrics.Regions.Min(Function(r) r.LocalBackgroundThresold))
            ' For gamma below 1, the cut is interpolated in log10 between the global threshold and
            ' the brightest peak in the area. Example: global threshold 100, brightest peak 10000
            ' and gamma 0.5 give 2 + (4 - 2) * 0.5 = 3, a cut of 1000. Gamma 0 gives the brightest
            ' peak itself.
            If ((centerFluxGammaFilter >= 0) And (centerFluxGammaFilter < 1)) Then
                Dim logGlobalThreshold As Double = Math.Log10(_BgMetrics.GlobalBackgroundThreshold)
                Dim logAreaMaxFlux As Double = Math.Log10(areaMaxFlux)

                Dim logcenterFluxFilter As Double = logGlobalThreshold + (((logAreaMaxFlux - logGlobalThreshold) * (1 - centerFluxGammaFilter)))
                localMinThreshold = 10 ^ logcenterFluxFilter
            End If
            ' The cut is applied later, in SplitBoundingBoxIntoCentroids, to each split peak's
            ' flux, not to the trimmed peaks here.
            Return GetConnectedComponents(trimmedPeaks.ToArray(), localMinThreshold, shapeCriteria)

        End Function

        ''' <summary>
        ''' Single-threaded flood fill around a single peak. 
        ''' The caller manages the 'visited' matrix to prevent pixel overlap.
        ''' </summary>
        Private Function FloodFillAroundPeak(
        ByVal fluxPeak As FluxPixel,
        ByVal centerFluxFilter As Double,
        ByVal shapeCriteria As ObjectShapeCriteria,
        ByVal visited As Boolean(,)) As List(Of ObjectCentroid)

            ' Grows one component from a peak, discards thin ones, finds up to seven sub-peaks in
            ' its box, splits the component among them and keeps the parts that pass the shape
            ' test. It returns an empty list whenever the fill is skipped or rejected.
            Dim centroids As New List(Of ObjectCentroid)
            Dim row As Integer = fluxPeak.Row
            Dim col As Integer = fluxPeak.Col

            ' The fill starts only if the peak pixel is strictly above element 2 of its own local
            ' background entry and no other fill has already claimed it. The visited array is
            ' shared by every task in GetConnectedComponents; the check, the claim and the fill
            ' hold its lock, so one fill takes a whole component and a pixel joins at most one
            ' component.
            If _fluxMatrix(row, col) > _BgMetrics.LocalBgMetrics(row, col)(2) Then
                ' The bounds feed the BoundingBox below in the same (top, left, bottom, right)
                ' order used for the region boxes.
                Dim minRow As Integer = row
                Dim maxRow As Integer = row

                Dim minCol As Integer = col
                Dim maxCol As Integer = col

                Dim connectPixels As New List(Of FluxPixel)
                Dim queue As New Queue(Of FluxPixel)
                ' Locking the shared array itself means only one fill runs at a time across the
                ' parallel chunks. Only the splitting and shape work after End SyncLock runs
                ' concurrently.
                SyncLock visited
                    ' A Return inside SyncLock still releases the lock.
                    If visited(row, col) Then Return centroids
                    queue.Enqueue(fluxPeak)
                    ' Pixels are marked when enqueued, not when dequeued, so none enters the queue
                    ' twice.
                    visited(row, col) = True

                    Do While queue.Count > 0
                        ' Pop front
                        Dim current As FluxPixel = queue.Dequeue()
                        ' Every pixel of the component is kept for the shape step in case the
                        ' component is not split.
                        connectPixels.Add(current)

                        ' Expand bounding box min and bounds if exceeded
                        Dim currentRow As Integer = current.Row
                        Dim currentCol As Integer = current.Col

                        If currentRow < minRow Then minRow = currentRow
                        If currentRow > maxRow Then maxRow = currentRow
                        If currentCol < minCol Then minCol = currentCol
                        If currentCol > maxCol Then maxCol = currentCol

                        ' Explore 8 neighbors
                        For dr As Integer = -1 To 1
                            For dc As Integer = -1 To 1
                                ' dr * dc = 0 admits only the four edge-sharing neighbours, plus
                                ' the pixel itself, which is already visited. The fill is
                                ' therefore 4-connected, and diagonal-only contacts start separate
                                ' components.
                                If dr * dc = 0 Then
                                    Dim nRow As Integer = currentRow + dr
                                    Dim nCol As Integer = currentCol + dc
                                    ' A neighbour joins when its flux is strictly above element 2
                                    ' of its own local entry, so the acceptance level can change
                                    ' across tile borders.
                                    If nRow >= 0 AndAlso nRow < Me.RowsCount AndAlso
                                        nCol >= 0 AndAlso nCol < Me.ColsCount AndAlso
                                        Not visited(nRow, nCol) AndAlso
                                            _fluxMatrix(nRow, nCol) > _BgMetrics.LocalBgMetrics(nRow, nCol)(2) Then
                                        visited(nRow, nCol) = True
                                        queue.Enqueue(New FluxPixel(nRow, nCol, _fluxMatrix(nRow, nCol)))

                                        ' Expand bounding box right away as well
                                        If nRow < minRow Then minRow = nRow
                                        If nRow > maxRow Then maxRow = nRow
                                        If nCol < minCol Then minCol = nCol
                                        If nCol > maxCol Then maxCol = nCol
                                    End If
                                End If
                            Next
                        Next
                    Loop
                End SyncLock

                ' Components spanning two pixels or fewer along either axis are dropped. A blob
                ' three rows tall and two columns wide has maxCol - minCol = 1 and is rejected,
                ' while a 3 x 3 blob passes.
                If maxCol - minCol <= 1 Or maxRow - minRow <= 1 Then
                    Return centroids
                End If
                Dim localBbox As New BoundingBox(minRow, minCol, maxRow, maxCol)



                ' The whole component uses the local entry at its box's top-left pixel for peak
                ' finding, splitting and the annulus threshold.
                Dim localBgMetrics = _BgMetrics.LocalBgMetrics(localBbox.Top, localBbox.Left)

                ' Upper limit on sub-peaks. The same value goes to FindLocalPeaks, and more than
                ' this many after merging leaves the component unused.
                Dim peakCount As Integer = 7
                Dim localPeaks = PeakDetection.FindLocalPeaks(_fluxMatrix,
                                                localBbox,
                                                localBgMetrics,
                                                peakCount)

                If Not localPeaks Is Nothing Then
                    If localPeaks.Count > 1 Then
                        localPeaks = PeakDetection.MergePeaks(_fluxMatrix, localPeaks, 3, 0.05)
                    End If

                    ' Zero peaks, or more than peakCount, produce no centroids for this component.
                    If localPeaks.Length > 0 AndAlso localPeaks.Length <= peakCount Then
                        Dim splittedCentroids = SplitBoundingBoxIntoCentroids(localBbox,
                                                                              localPeaks,
                                                                              localBgMetrics,
                                                                              centerFluxFilter)
                        ' The component's full pixel list goes along, because the shape step uses
                        ' it when only one candidate remains.
                        centroids.AddRange(AnalyzeComponentsFluxAndShapeInternal(splittedCentroids,
                                                                        shapeCriteria,
                                                                        connectPixels))

                    End If
                End If

            End If

            Return centroids

        End Function

        ''' <summary>
        ''' Attaches metadata and shape metrics to each candidate and keeps only those whose shape
        ''' passes the criteria. Accepted candidates have their centre moved to the flux-weighted
        ''' centroid, with x the column and y the row.
        ''' </summary>
        Private Function AnalyzeComponentsFluxAndShapeInternal(ByVal centroids As List(Of ObjectCentroid),
                                                       ByVal shapeCriteria As ObjectShapeCriteria,
                                                       ByVal connectedPixels As List(Of FluxPixel)) As List(Of ObjectCentroid)

            Dim resultBlobs As New List(Of ObjectCentroid)

            For Each candidateCentroid In centroids
                ' The metadata holds a back-reference to this estimator along with the raw cutout
                ' of the candidate's detection box.
                Dim cm As New CentroidMetadata(Nothing, Nothing)
                cm.CentroidRef = candidateCentroid
                cm.FluxEstimator = Me
                cm.FluxCutouts = GetObjectOriginalFluxCutout(candidateCentroid)
                ' When a component is split, the shape uses this candidate's assigned pixels;
                ' otherwise every pixel of the connected component. This candidate's box sizes the
                ' aperture.
                Dim shapePixels As List(Of FluxPixel) = If(centroids.Count > 1, New List(Of FluxPixel)(candidateCentroid.DetectedBlob), connectedPixels)
                ' Count is taken after the flux cut in SplitBoundingBoxIntoCentroids. A component
                ' whose three sub-peaks leave one survivor therefore shapes that survivor with
                ' every pixel of the component.
                Dim shape = AnalyzePixelBlobShape(shapePixels, candidateCentroid.DetectionBox)
                If shape.LooksLikeRealObject(shapeCriteria) Then
                    cm.ShapeMetrics = shape
                    candidateCentroid.SetMetadata(cm)
                    candidateCentroid.CenterX = shape.CentroidX
                    candidateCentroid.CenterY = shape.CentroidY
                    resultBlobs.Add(candidateCentroid)
                End If

            Next

            Return resultBlobs
        End Function

        ''' <summary>
        ''' Recomputes shape metrics from a prepared cutout, normally the result of
        ''' PreprocessObjectFluxSamples. Only pixels flagged in SignificanceMask are used, weighted
        ''' by background-subtracted flux, with image coordinates restored by adding the expanded
        ''' box's corner.
        ''' </summary>
        Public Function ComputePreciseShapeMetrics(ByRef fluxSamples As FluxCutouts) As ShapeMetrics
            Dim pixels As New List(Of FluxPixel)
            Dim bbox As BoundingBox = fluxSamples.BoundingBoxExpandedBackground
            Dim fVal As Double = 0
            For row = bbox.Top To bbox.Bottom
                For col = bbox.Left To bbox.Right
                    If fluxSamples.SignificanceMask(row - bbox.Top, col - bbox.Left) Then
                        fVal = fluxSamples.BgSubtractedFlux(row - bbox.Top, col - bbox.Left)
                        pixels.Add(New FluxPixel(row, col, fVal))
                    End If
                Next
            Next
            ' The expanded box, not the detection box, sets the aperture size, so the two-pixel
            ' margin can enlarge it.
            Return AnalyzePixelBlobShape(pixels, bbox)

        End Function

        ''' <summary>
        ''' Derives the flux-weighted centroid, second moments, roundness, and the fraction of flux
        ''' inside a small square aperture around the centroid. It returns Nothing for an empty
        ''' pixel list or when total flux is below 1e-6, which includes blobs whose negative pixels
        ''' cancel the positive ones.
        ''' </summary>
        Private Function AnalyzePixelBlobShape(ByRef regionPixels As List(Of FluxPixel), ByRef bbox As BoundingBox) As ShapeMetrics
            Dim blobs As FluxPixel() = regionPixels.ToArray

            If blobs.Length = 0 Then
                Return Nothing
            End If

            ' 1) Compute centroid (using fluxes as weights)
            Dim sumX As Double = 0.0
            Dim sumY As Double = 0.0
            Dim sumFlux As Double = 0.0

            ' Columns give x and rows give y.
            For Each fp In blobs
                sumX += (fp.Col * fp.Value)
                sumY += (fp.Row * fp.Value)
                sumFlux += fp.Value
            Next

            ' Guards the divisions below. A negative total also ends here.
            If sumFlux < 0.000001 Then
                Return Nothing
            End If

            Dim xBar As Double = sumX / sumFlux
            Dim yBar As Double = sumY / sumFlux

            ' 2) Compute flux-weighted second moments
            Dim varX As Double = 0.0
            Dim varY As Double = 0.0
            Dim covXY As Double = 0.0

            ' Moments are taken about the weighted centre. Pixels with negative flux reduce the
            ' sums.
            For Each fp In blobs
                Dim dx As Double = (fp.Col - xBar)
                Dim dy As Double = (fp.Row - yBar)
                Dim w As Double = fp.Value
                varX += w * dx * dx
                varY += w * dy * dy
                covXY += w * dx * dy
            Next
            varX /= sumFlux
            varY /= sumFlux
            covXY /= sumFlux

            ' 3) Compute roundness from eigenvalues
            Dim roundness As Double = 0.0
            ' Eigenvalues of the 2 x 2 covariance are (T +/- sqrt(T^2 - 4D)) / 2, with trace T and
            ' determinant D. Example: varX 4, varY 1 and covXY 0 give T 5, D 4, root 3,
            ' eigenvalues 4 and 1, and roundness 0.25. Equal variances with no covariance give 1.
            Dim sumVar As Double = (varX + varY)
            Dim detVar As Double = (varX * varY) - (covXY * covXY)
            Dim discriminant As Double = (sumVar * sumVar) - (4.0 * detVar)
            If discriminant >= 0.0 Then
                discriminant = Math.Sqrt(discriminant)
                Dim lambda2 As Double = (sumVar + discriminant) / 2.0
                Dim lambda1 As Double = (sumVar - discriminant) / 2.0
                ' Roundness stays 0 when either eigenvalue is not positive, for example a blob on
                ' a single row, whose varY is 0.
                If lambda2 > 0.0 AndAlso lambda1 > 0.0 Then
                    roundness = Math.Min(lambda2, lambda1) / Math.Max(lambda2, lambda1)
                End If
            End If

            ' 4) Automatically choose a small aperture size for the peak flux:
            Dim peakApertureSize As Integer = AutoApertureSizeForPeakFlux(bbox)

            ' 5) Sum flux in +/- peakApertureSize/2 of the estimated peak
            Dim halfAp As Integer = (peakApertureSize \ 2)
            ' CInt rounds to nearest with halves to even, so a centroid at 12.5 centres the
            ' aperture on 12 and one at 13.5 on 14.
            Dim rCenter As Integer = CInt(yBar)  ' approximate peak row
            Dim cCenter As Integer = CInt(xBar)  ' approximate peak col
            Dim peakPixelSum As Double = 0.0
            Dim rMax As Integer = RowsCount
            Dim cMax As Integer = ColsCount

            ' Only listed pixels count, so aperture cells missing from the list add nothing to the
            ' sum.
            For Each fp In regionPixels
                If fp.Row >= 0 AndAlso fp.Row < rMax AndAlso
                            fp.Col >= 0 AndAlso fp.Col < cMax AndAlso
                            fp.Row >= rCenter - halfAp AndAlso fp.Row <= rCenter + halfAp AndAlso
                            fp.Col >= cCenter - halfAp AndAlso fp.Col <= cCenter + halfAp Then
                    peakPixelSum += fp.Value
                End If
            Next

            Dim ratioPeakToTotalFlux As Double = 0.0
            If sumFlux > 0 Then
                ' Example: an aperture sum of 600 out of a total of 2000 gives 0.3.
                ratioPeakToTotalFlux = peakPixelSum / sumFlux
            End If
            Return New ShapeMetrics With {
                        .CentroidX = xBar,
                        .CentroidY = yBar,
                        .VarX = varX,
                        .VarY = varY,
                        .CovXY = covXY,
                        .Roundness = roundness,
                        .PeakToTotalFluxRatio = ratioPeakToTotalFlux,
                        .PeakAperturePx = peakApertureSize
                    }
        End Function

        ' ========== Helper: automatically pick aperture based on bounding box ==========
        Private Function AutoApertureSizeForPeakFlux(ByRef bbox As BoundingBox) As Integer
            ' Picks the side of the aperture square from the box's larger dimension and adds one
            ' for elongated boxes. Example: a 30 x 12 box has maxDim 30, giving 5, and an aspect
            ' of 2.5, above 1.5, raises it to 6.
            Dim bboxWidth As Integer = (bbox.Right - bbox.Left + 1)
            Dim bboxHeight As Integer = (bbox.Bottom - bbox.Top + 1)
            Dim maxDim As Integer = Math.Max(bboxWidth, bboxHeight)
            Dim ratioDim As Double
            If bboxWidth >= bboxHeight Then
                ' Dividing Integers with / yields a Double, so the aspect ratio keeps its
                ' fraction.
                ratioDim = (bboxWidth / bboxHeight)
            Else
                ratioDim = (bboxHeight / bboxWidth)
            End If


            ' Simple policy: if bounding box is < 8 px, use 1 for peak flux, if < 25 px use 3, if < 35 px use 5, otherwise 7.
            Dim aperture = 0
            If maxDim < 8 Then
                aperture = 1
            ElseIf maxDim >= 8 AndAlso maxDim < 25 Then
                aperture = 3
            ElseIf maxDim >= 25 AndAlso maxDim < 35 Then
                aperture = 5
            Else
                aperture = 7
            End If

            ' An even side loses its half in the integer division for halfAp. A side of 6 gives
            ' halfAp 3, the same 7 x 7 square that 7 gives.
            If ratioDim > 1.5 Then
                aperture += 1
            End If

            Return Math.Max(1, Math.Min(aperture, 9)) ' limit to 9 for safety
        End Function

        ''' <summary>
        ''' Shares the component's pixels among its peaks through AssignPixelsToPeaksWeighted. It
        ''' builds one centroid for each peak whose flux exceeds centerFluxFilter, each with its own
        ''' box, pixel list and annulus statistics.
        ''' </summary>
        Private Function SplitBoundingBoxIntoCentroids(originalBbox As BoundingBox,
                                                       ByRef localPeaks As FluxPixel(),
                                                       ByRef localBgMetrics As Double(),
                                                       centerFluxFilter As Double) As List(Of ObjectCentroid)
            Dim blobs As New List(Of ObjectCentroid)

            Dim bboxHeight = originalBbox.Bottom - originalBbox.Top + 1
            Dim bboxWidth = originalBbox.Right - originalBbox.Left + 1


            Dim localSubFlux(bboxHeight - 1, bboxWidth - 1) As Double
            For r = 0 To bboxHeight - 1
                For c = 0 To bboxWidth - 1
                    localSubFlux(r, c) = _fluxMatrix(originalBbox.Top + r, originalBbox.Left + c)
                Next
            Next

            Dim localRegionSize As Integer = Math.Max(bboxHeight, bboxWidth) + 1
            Dim localBgMetric As New BackgroundMetrics With {
                .Rows = bboxHeight,
                .Cols = bboxWidth,
                .RegionSize = localRegionSize,
                .RegionFactor = 1,
                .GlobalBackgroundThreshold = localBgMetrics(2),
                .FastLocalBgMapPerRegion = New Double(0, 2) {}
            }
            ' Perform weighted distribution across all peaks
            Dim peakToPixels = PeakDetection.AssignPixelsToPeaksWeighted(_fluxMatrix, _
                                originalBbox,
                                localPeaks,
                                localBgMetrics,
                                1.0)
            ' Dictionary key order decides candidate order. A peak failing the cut drops its
            ' assigned pixels rather than passing them to another peak.
            For Each peak In peakToPixels.Keys
                If peak.Value > centerFluxFilter Then
                    Dim assignedPixels = peakToPixels(peak)
                    ' Compute bounding box
                    Dim peakBbox As BoundingBox = ComputeSubBoundingBox(assignedPixels)
                    ' The constructor takes column before row.
                    Dim blob As New ObjectCentroid(peak.Col, peak.Row, localBgMetrics, peak, peakBbox)
                    blob.DetectedBlob = assignedPixels.ToArray
                    ' The annulus is grown outward from this peak's assigned pixels alone.
                    blob.Annulus = RawAnnulusStats(assignedPixels, localBgMetrics)
                    blobs.Add(blob)
                End If
            Next
            Return blobs
        End Function

        ''' <summary>
        ''' Collects pixels two to seven steps outside the blob that lie below the local threshold,
        ''' and summarises them by median and a MAD-based sigma.
        ''' </summary>
        Private Function RawAnnulusStats(blob As List(Of FluxPixel), localBgMetrics As Double()) As CentroidAnnulus
            Dim _annulus As New CentroidAnnulus

            ' The threshold is element 2 of the entry taken at the component box's top-left pixel.
            _annulus.RawPixels = GetAnnulusPixels(blob, localBgMetrics(2), 2, 7)
            ' Assume GetAnnulusPixels returns ALL pixels that satisfy the annulus criteria.
            Dim annulusValues As New List(Of Double)(_annulus.RawPixels.Length)

            For Each pix In _annulus.RawPixels
                annulusValues.Add(pix.Value)
            Next

            _annulus.MedianFlux = SigmaClipping.ComputeMedian(annulusValues)

            ' Compute the MAD for the pixel values and scale it to approximate sigma.
            Dim madVal As Double = SigmaClipping.ComputeMAD(annulusValues, _annulus.MedianFlux)
            ' 1.4826 * MAD estimates sigma for normally distributed values. A MAD of 10 gives
            ' about 14.8.
            _annulus.Sigma = madVal * 1.4826


            Return _annulus
        End Function

        ''' <summary>
        ''' Build a bounding box from an array of FluxPixels. 
        ''' </summary>
        Private Function ComputeSubBoundingBox(pixels As List(Of FluxPixel)) As BoundingBox
            ' An empty or missing list yields a one-pixel box at the origin rather than an error.
            If pixels Is Nothing OrElse pixels.Count = 0 Then
                Return New BoundingBox(0, 0, 0, 0)
            End If

            Dim minRow As Integer = pixels.Min(Function(p) p.Row)
            Dim maxRow As Integer = pixels.Max(Function(p) p.Row)
            Dim minCol As Integer = pixels.Min(Function(p) p.Col)
            Dim maxCol As Integer = pixels.Max(Function(p) p.Col)

            Return New BoundingBox(minRow, minCol, maxRow, maxCol)
        End Function

        ''' <summary>
        ''' Widens the detection box by a background margin, subtracts the annulus median and marks
        ''' as aperture the pixels reached from the peak, downhill, above the annulus threshold.
        ''' </summary>
        Public Function PreprocessObjectFluxSamples(centroid As ObjectCentroid) As FluxCutouts
            ' Requires centroid.Annulus, which SplitBoundingBoxIntoCentroids sets during
            ' detection. The result is what ComputePreciseShapeMetrics expects.
            Dim _cutout = GetObjectOriginalFluxCutout(centroid)
            Dim bbox = centroid.DetectionBox
            _cutout.BackgroundPixelsAroundApertureBox = 2
            Dim m = _cutout.BackgroundPixelsAroundApertureBox
            ' A two-pixel margin on every side adds background context around the detection box.
            ' WithinBoundary receives the image size along with the widened corners.
            Dim exBox = New WithinBoundary(RowsCount, ColsCount).CustomArea(bbox.Top - m, bbox.Left - m, bbox.Bottom + m, bbox.Right + m)
            _cutout.BoundingBoxExpandedBackground = exBox
            Dim bg As Double = centroid.Annulus.MedianFlux
            ' VB array bounds are upper indices, so the sizes are Bottom - Top + 1 by Right - Left
            ' + 1, matching the inclusive loops.
            Dim subtracted(exBox.Bottom - exBox.Top, exBox.Right - exBox.Left) As Double
            For row = exBox.Top To exBox.Bottom
                For col = exBox.Left To exBox.Right
                    subtracted(row - exBox.Top, col - exBox.Left) = _fluxMatrix(row, col) - bg
                Next
            Next
            _cutout.BgSubtractedFlux = subtracted
            ' The peak is moved into cutout coordinates, and the threshold is lowered by the same
            ' background so it compares against subtracted flux. Example: an annulus threshold of
            ' 130 with median 100 gives a mask level of 30.
            _cutout.SignificanceMask = CalculateSignificanceMaskExcludeUpwardSlopes(subtracted, centroid.PeakFlux.Row - exBox.Top,
                                                                                    centroid.PeakFlux.Col - exBox.Left, centroid.Annulus.Threshold() - bg)
            Return _cutout
        End Function

        ''' <summary>
        ''' Copies the detection box from the image into a new FluxCutouts with no expanded box and
        ''' no margin. Exact zeros are replaced by the centroid's local median, element 0 of its
        ''' local metrics.
        ''' </summary>
        Private Function GetObjectOriginalFluxCutout(centroid As ObjectCentroid) As FluxCutouts
            Dim _cutout As New FluxCutouts
            Dim totalRows As Integer = Me.RowsCount
            Dim totalCols As Integer = Me.ColsCount

            Dim bboxAp = centroid.DetectionBox
            _cutout.BoundingBoxAperture = centroid.DetectionBox
            _cutout.BoundingBoxExpandedBackground = Nothing
            _cutout.BackgroundPixelsAroundApertureBox = 0
            Dim fluxVal As Double
            Dim med As Double = centroid.LocalBgMetrics(0)

            ' ReDim uses inclusive upper bounds, giving one cell per box pixel.
            ReDim _cutout.OriginalFlux(bboxAp.Bottom - bboxAp.Top, bboxAp.Right - bboxAp.Left)

            For row = bboxAp.Top To bboxAp.Bottom
                For col = bboxAp.Left To bboxAp.Right
                    ' Example: a zero pixel in a box whose local median is 120 is stored as 120,
                    ' so empty pixels do not pull sums down.
                    fluxVal = If(_fluxMatrix(row, col) = 0, med, _fluxMatrix(row, col))
                    _cutout.OriginalFlux(row - bboxAp.Top, col - bboxAp.Left) = fluxVal
                Next
            Next

            Return _cutout
        End Function

        Private Function CalculateSignificanceMask(ByRef image As Double(,), backgroundThreshold As Double) As Boolean(,)
            Dim rows = image.GetLength(0)
            Dim cols = image.GetLength(1)
            Dim significant(rows - 1, cols - 1) As Boolean
            Dim significantVisited(rows - 1, cols - 1) As Boolean

            ' Find the center pixel
            Dim centerRow As Integer = rows \ 2
            Dim centerCol As Integer = cols \ 2

            ' BFS queue
            Dim queue As New Queue(Of Tuple(Of Integer, Integer))()

            ' Start BFS from the center
            queue.Enqueue(Tuple.Create(centerRow, centerCol))

            While queue.Count > 0
                Dim current = queue.Dequeue()
                Dim r = current.Item1
                Dim c = current.Item2

                ' If out of bounds or visited, skip
                If r < 0 OrElse r >= rows OrElse c < 0 OrElse c >= cols OrElse significantVisited(r, c) Then
                    Continue While
                End If

                significantVisited(r, c) = True

                ' Check flux threshold
                If image(r, c) > backgroundThreshold Then
                    significant(r, c) = True

                    ' Enqueue the 8 neighbors
                    For dr = -1 To 1
                        For dc = -1 To 1
                            If dr = 0 AndAlso dc = 0 Then Continue For
                            Dim nr = r + dr
                            Dim nc = c + dc
                            If nr >= 0 AndAlso nr < rows AndAlso nc >= 0 AndAlso nc < cols Then
                                If Not significantVisited(nr, nc) Then
                                    queue.Enqueue(Tuple.Create(nr, nc))
                                End If
                            End If
                        Next
                    Next
                End If
            End While

            Return significant
        End Function

        ''' <summary>
        ''' Marks 'significant' all pixels that are above the background AND NOT
        ''' upward-sloping relative to the reference pinhole pixel. We do a BFS
        ''' from the reference pinhole, discovering neighbors.  If a neighbor's flux
        ''' is >= refFlux + tolerance, we skip it (it is effectively "upward").
        ''' Downhill (or equal) neighbors above background are enqueued.
        ''' </summary>
        ''' <param name="flux">2D array of flux values</param>
        ''' <param name="refPixelRow">Row index of the reference pinhole peak</param>
        ''' <param name="refPixelCol">Col index of the reference pinhole peak</param>
        ''' <param name="bgThreshold">Background threshold (e.g. avgBg + k*sigma)</param>
        ''' <param name="upSlopeTolerance">
        ''' A small fraction (e.g. 0.05 for 5%) to avoid pixels that are only 
        ''' fractionally above refFlux being labeled 'upward'.
        ''' </param>
        ''' <returns>Boolean array of 'true' for pinhole-significant pixels.</returns>
        Public Function CalculateSignificanceMaskExcludeUpwardSlopes(ByVal flux As Double(,),
                                                             ByVal refPixelRow As Integer,
                                                             ByVal refPixelCol As Integer,
                                                             ByVal bgThreshold As Double,
                                                             Optional ByVal upSlopeTolerance As Double = 0.05) As Boolean(,)

            ' Grows the mask outward from the reference pixel, breadth-first. A neighbour is
            ' accepted only if it is strictly farther from the reference in squared distance than
            ' the pixel reaching it, is at least bgThreshold, and is below the reaching pixel's
            ' flux times (1 + upSlopeTolerance). The comparison is therefore with the parent
            ' pixel, not the reference. Accepted pixels keep growing the mask, and rejected ones
            ' stay false.
            Dim rows As Integer = flux.GetLength(0)
            Dim cols As Integer = flux.GetLength(1)

            Dim isSignificant(rows - 1, cols - 1) As Boolean
            ' Quick check: if pinhole pixel itself is below background, 
            ' then there's no real pinhole here.
            If flux(refPixelRow, refPixelCol) < bgThreshold Then
                Return isSignificant ' all false
            End If

            ' visited array to avoid re-enqueuing the same pixel
            Dim visited(rows - 1, cols - 1) As Boolean

            ' BFS frontier: (row, col, flux, squared distance from the pinhole)
            Dim queue As New Queue(Of Tuple(Of Integer, Integer, Double, Double))()

            ' The 'distance' from pinhole is zero at the start
            Dim refDist As Double = 0.0

            ' Enqueue the pinhole pixel
            queue.Enqueue(Tuple.Create(refPixelRow, refPixelCol, flux(refPixelRow, refPixelCol), refDist))
            visited(refPixelRow, refPixelCol) = True
            isSignificant(refPixelRow, refPixelCol) = True ' pinhole itself is significant

            ' BFS
            While queue.Count > 0
                Dim current = queue.Dequeue()
                Dim r = current.Item1
                Dim c = current.Item2
                Dim refFlux = current.Item3
                Dim refCurrentDist = current.Item4

                ' Explore 8 neighbors
                For Each neighbor In Get8Neighbors(r, c, rows, cols)
                    Dim nr = neighbor.Item1
                    Dim nc = neighbor.Item2
                    If visited(nr, nc) Then Continue For
                    ' The pixel is marked before the tests, so one rejected from one parent is
                    ' never retried from another parent that might accept it.
                    visited(nr, nc) = True

                    ' Compute this neighbor's squared distance from the pinhole 
                    ' ((nr - refRow)^2 + (nc - refCol)^2)
                    Dim neighborDist = Dist2(nr, nc, refPixelRow, refPixelCol)
                    ' Only proceed if it's actually further away from pinhole center
                    ' (avoid revisiting the 'center' or other near pixels 
                    '  that are physically at same or smaller radius).

                    If neighborDist <= refCurrentDist Then
                        ' It's not truly "further out" => skip
                        Continue For
                    End If

                    ' Evaluate neighbor flux
                    Dim nbFlux = flux(nr, nc)
                    ' If negative or below background => skip
                    If nbFlux < bgThreshold Then
                        ' For cutouts from PreprocessObjectFluxSamples, both the flux and this
                        ' threshold are already background-relative.
                        Continue For
                    End If

                    ' "Upward" slope check => 
                    ' if nbFlux >= refFlux*(1 + upSlopeTolerance), skip
                    ' (meaning this neighbor is significantly brighter)
                    Dim limit = refFlux * (1.0 + upSlopeTolerance)
                    ' Example: with a parent flux of 100 and tolerance 0.05 the limit is 105, so
                    ' 104 is accepted and 105 rejected.
                    If nbFlux >= limit Then
                        ' skip because it's 'upward'
                        Continue For
                    End If

                    ' Otherwise, neighbor is effectively at or below the reference flux 
                    ' and above background => mark significant, enqueue
                    isSignificant(nr, nc) = True
                    ' The neighbour's own flux and distance become the reference for its
                    ' neighbours. Flux along any accepted path may therefore rise by less than 5%
                    ' per step.
                    queue.Enqueue(Tuple.Create(nr, nc, nbFlux, neighborDist))
                Next
            End While

            Return isSignificant
        End Function

        ''' <summary>
        ''' Squared Euclidean distance. No square root is needed because the value is only compared.
        ''' </summary>
        Private Function Dist2(r1 As Integer, c1 As Integer,
                       r2 As Integer, c2 As Integer) As Double
            Dim dr = (r1 - r2)
            Dim dc = (c1 - c2)
            Return (dr * dr + dc * dc)
        End Function

        ''' <summary>
        ''' Searches breadth-first outward from the blob, moving only through below-threshold
        ''' pixels, and returns those whose distance falls between minOuterLayer and maxOuterLayer.
        ''' With the defaults 2 and 7, the ring touching the blob is left out.
        ''' </summary>
        Private Function GetAnnulusPixels(blobPixels As List(Of FluxPixel),
                                          bgThreshold As Double,
                                          Optional minOuterLayer As Integer = 2,
                                          Optional maxOuterLayer As Integer = 7) As FluxPixel()
            ' A HashSet to check quickly if a given pixel is already in the blob.
            Dim blobSet As New HashSet(Of FluxPixel)()
            For Each pix In blobPixels
                blobSet.Add(pix)
            Next

            ' A visited HashSet to ensure we don't re-enqueue pixels.
            Dim visited As New HashSet(Of FluxPixel)()

            ' This list will hold all pixels that satisfy the annulus conditions.
            Dim annulusList As New List(Of FluxPixel)()

            ' Create a queue for BFS. Each entry stores the pixel and its distance from the blob.
            Dim queue As New Queue(Of Tuple(Of FluxPixel, Integer))()
            ' All blob pixels start at distance 0, so a pixel's distance is its count of
            ' 8-connected steps to the nearest blob pixel along below-threshold paths.
            For Each pix In blobPixels
                queue.Enqueue(New Tuple(Of FluxPixel, Integer)(pix, 0))
            Next

            ' Begin BFS.
            While queue.Count > 0
                Dim current = queue.Dequeue()
                Dim pixel As FluxPixel = current.Item1
                Dim distance As Integer = current.Item2

                ' Stop expanding once we have reached maxOuterLayer.
                If distance >= maxOuterLayer Then Continue While

                ' Loop through the 8 neighbors.
                For dx As Integer = -1 To 1
                    For dy As Integer = -1 To 1
                        If dx = 0 AndAlso dy = 0 Then Continue For  ' Skip self.

                        ' The neighbour is rebuilt with its image flux. The blob and visited
                        ' lookups rely on FluxPixel equality for that rebuilt value.
                        Dim newCol As Integer = pixel.Col + dx
                        Dim newRow As Integer = pixel.Row + dy

                        ' Ensure the neighbor is within the image bounds.
                        If newCol < 0 OrElse newCol >= ColsCount OrElse newRow < 0 OrElse newRow >= RowsCount Then
                            Continue For
                        End If

                        ' Create a candidate pixel.
                        Dim neighbor As New FluxPixel(newRow, newCol, _fluxMatrix(newRow, newCol))

                        ' Skip if it belongs to the blob or has already been visited.
                        If blobSet.Contains(neighbor) OrElse visited.Contains(neighbor) Then
                            Continue For
                        End If

                        Dim newDistance As Integer = distance + 1

                        ' A pixel at or above the threshold is neither recorded nor marked
                        ' visited. It blocks the search but is retested from each bordering pixel,
                        ' so bright neighbours such as another source are never crossed.
                        If _fluxMatrix(newRow, newCol) < bgThreshold Then
                            visited.Add(neighbor)
                            ' If within our desired annulus radii, record this pixel.
                            If newDistance >= minOuterLayer AndAlso newDistance <= maxOuterLayer Then
                                annulusList.Add(neighbor)
                            End If
                            ' Enqueue the neighbor for further expansion.
                            queue.Enqueue(New Tuple(Of FluxPixel, Integer)(neighbor, newDistance))
                        End If
                    Next
                Next
            End While

            ' Convert the resulting list into an array and return.
            Return annulusList.ToArray()
        End Function

        ' Returns the eight neighbors (r +/-1, c +/-1) for a given pixel
        Private Iterator Function Get8Neighbors(
    r As Integer, c As Integer,
    numRows As Integer, numCols As Integer) As IEnumerable(Of Tuple(Of Integer, Integer))

            ' Yields up to eight in-image neighbours in row-major order, fewer at edges and
            ' corners.
            For dr = -1 To 1
                For dc = -1 To 1
                    If dr = 0 AndAlso dc = 0 Then Continue For
                    Dim nr = r + dr
                    Dim nc = c + dc
                    If nr >= 0 AndAlso nr < numRows AndAlso
                   nc >= 0 AndAlso nc < numCols Then
                        Yield Tuple.Create(nr, nc)
                    End If
                Next
            Next
        End Function

    End Class


End Module
