Imports System.IO

' Aligns a science image to a reference image by matching triangles of stars.
Public Class AstroAlign

    ' Radius in pixels of invariant tolerance
    Public Const PIXEL_TOL As Double = 2
    ' Fraction of matches out of total invariants used as minimum for the model matching
    Public Const MIN_MATCHES_FRACTION = 0.8
    ' Number of nearest neighbours for a given point when forming invariants
    Public Const NUM_NEAREST_NEIGHBORS As Integer = 5
    ' Number of points to be used in the search for best fitting transform
    Public Const MAX_CONTROL_POINTS As Integer = 50

#Region "~~~~~~~~~~~~~~~~~~~~NUMERIC PAIRS~~~~~~~~~~~~~~~~~~~~"

    Public Structure StarPoint
        Public X As Double
        Public Y As Double

        Public Sub New(x As Double, y As Double)
            Me.X = x
            Me.Y = y
        End Sub

        Public Overrides Function ToString() As String
            Return $"({X:F2}, {Y:F2})"
        End Function
    End Structure

    ''' <summary>
    ''' (2) declares three elements, one per vertex; SrcIdx(k) and TgtIdx(k) are corresponding
    ''' stars.
    ''' </summary>
    Private Class TriMatch
        ' Indices for a matching pair of triangles
        Public SrcIdx(2) As Integer
        Public TgtIdx(2) As Integer
    End Class
#End Region
#Region "~~~~~~~~~~~~~~~~~~~~IMAGE TRANSFORM~~~~~~~~~~~~~~~~~~~~"
#Region "~~~~~~~~~~~~~~~~~~~~AFFINE~~~~~~~~~~~~~~~~~~~~"
    Public Class AffineTransform
        Implements IImageTransform

        ' Matrix
        ' (1 0 0)
        ' (0 1 0)
        Public A As Double = 1,
               B As Double = 0,
               C As Double = 0,
               D As Double = 1,
               Tx As Double = 0,
               Ty As Double = 0

        ' Scale amount from srcPts to tgtPts.
        Public ReadOnly Property Scale As Double Implements IImageTransform.Scale
            Get
                ' This is the square root of the absolute determinant, the area scale factor.
                ' For example, A = D = 2 and B = C = 0 give det 4 and Scale 2. A mirror flip,
                ' a negative determinant, does not change the value.
                Return Math.Sqrt(Math.Abs(A * D - B * C))
            End Get
        End Property

        ' Rotation (rads) in rotating from srcPts to tgtPts.
        Public ReadOnly Property Rotation As Double
            Get
                Return Base.Atan2(C - B, A + D)
            End Get
        End Property

        ' Rotation in degrees
        Public ReadOnly Property RotationDeg As Double Implements IImageTransform.RotationDeg
            Get
                Return Rotation * 180 / Math.PI
            End Get
        End Property

        Public Function Apply(ByVal p As StarPoint) As StarPoint Implements IImageTransform.Apply
            '(x',y') <-- M * (x y 1)'
            Return New StarPoint(A * p.X + B * p.Y + Tx,
                                 C * p.X + D * p.Y + Ty)
        End Function

        ''' <summary>Maps a target coordinate back to the source coordinate.</summary>
        Public Function ApplyInverse(ByVal p As StarPoint) As StarPoint Implements IImageTransform.ApplyInverse
            Dim det As Double = A * D - B * C
            ' A near-singular matrix, with |det| below 1e-12, returns the origin instead of
            ' throwing.
            If Math.Abs(det) < 0.000000000001 Then Return New StarPoint(0, 0)

            Dim dx As Double = p.X - Tx,
                dy As Double = p.Y - Ty

            ' The inverse of [[A, B], [C, D]] is [[D, -B], [-C, A]] / det, applied after
            ' removing the translation.
            Return New StarPoint((D * dx - B * dy) / det,
                                 (-C * dx + A * dy) / det)
        End Function

        ' Residual distance between source points and projected target points
        Public Function Residuals(src() As StarPoint, tgt() As StarPoint) As Double()
            ' src and tgt are paired by index, so tgt must be at least as long as src.
            Dim res As Double() = New Double(src.Length - 1) {}
            For i As Integer = 0 To src.Length - 1
                Dim proj As StarPoint = Apply(src(i))
                res(i) = Math.Sqrt(Math.Pow(proj.X - tgt(i).X, 2) + Math.Pow(proj.Y - tgt(i).Y, 2))
            Next
            Return res
        End Function
    End Class
#End Region
#Region "~~~~~~~~~~~~~~~~~~~~POLYNOMIAL~~~~~~~~~~~~~~~~~~~~"
    ''' <summary> Second Order Polynomial Transformations (for warping). In other words Quadratic. </summary>
    Public Class Polynomial2Transform
        Implements IImageTransform

        ''' <summary>
        ''' Index order is 0 constant, 1 x, 2 y, 3 x², 4 xy, 5 y²; FitPolynomial2 fills them in
        ''' this order.
        ''' </summary>
        Public CoeffX(5), CoeffY(5) As Double

        ' Rough approximation of the scale from the linear coefficients
        Public ReadOnly Property Scale As Double Implements IImageTransform.Scale
            Get
                ' Uses only the linear terms, i.e. the Jacobian determinant at (0, 0); away
                ' from the origin the quadratic terms change the local scale.
                Return Math.Sqrt(Math.Abs(CoeffX(1) * CoeffY(2) - CoeffX(2) * CoeffY(1)))
            End Get
        End Property

        ' Rotation in degrees from the linear coefficients
        Public ReadOnly Property RotationDeg As Double Implements IImageTransform.RotationDeg
            Get
                Return Base.Atan2(CoeffY(1) - CoeffX(2), CoeffX(1) + CoeffY(2)) * 180 / Math.PI
            End Get
        End Property

        Public Function Apply(ByVal p As StarPoint) As StarPoint Implements IImageTransform.Apply
            Dim x As Double = p.X,
                y As Double = p.Y,
                dx As Double = CoeffX(0) + CoeffX(1) * x + CoeffX(2) * y + CoeffX(3) * x * x + CoeffX(4) * x * y + CoeffX(5) * y * y,
                dy As Double = CoeffY(0) + CoeffY(1) * x + CoeffY(2) * y + CoeffY(3) * x * x + CoeffY(4) * x * y + CoeffY(5) * y * y
            Return New StarPoint(dx, dy)
        End Function

        ''' <summary>
        ''' A quadratic map has no closed-form inverse, so it is solved by Newton's method,
        ''' starting from the solution of the linear terms alone. If the linear part is
        ''' singular, the origin is returned.
        ''' </summary>
        Public Function ApplyInverse(ByVal p As StarPoint) As StarPoint Implements IImageTransform.ApplyInverse
            ' jacobian
            Dim dxdx As Double = CoeffX(1), dxdy As Double = CoeffX(2),
                dxdxdx As Double = CoeffX(3), dxdxdy As Double = CoeffX(4), dxdydy As Double = CoeffX(5),
                dydx As Double = CoeffY(1), dydy As Double = CoeffY(2),
                dydxdx As Double = CoeffY(3), dydxdy As Double = CoeffY(4), dydydy As Double = CoeffY(5),
                linDet As Double = dxdx * dydy - dxdy * dydx

            If Math.Abs(linDet) < 0.000000000001 Then Return New StarPoint(0, 0)

            ' Const
            Dim tx As Double = CoeffX(0), ty As Double = CoeffY(0)
            ' Variables
            Dim dx As Double = p.X - tx, dy As Double = p.Y - ty,
                x0 As Double = (dydy * dx - dxdy * dy) / linDet,
                y0 As Double = (-dydx * dx + dxdx * dy) / linDet,
                x As Double = x0, y As Double = y0,
                MaxError As Double = 0.00000001

            ' Newton iterations starting from the linear solution
            For i As Integer = 0 To 19
                Dim resx As Double = CoeffX(0) + CoeffX(1) * x + CoeffX(2) * y + CoeffX(3) * x * x + CoeffX(4) * x * y + CoeffX(5) * y * y - p.X,
                    resy As Double = CoeffY(0) + CoeffY(1) * x + CoeffY(2) * y + CoeffY(3) * x * x + CoeffY(4) * x * y + CoeffY(5) * y * y - p.Y

                ' The residual is tested before stepping, so a map with no quadratic terms
                ' exits on the first pass.
                If Math.Abs(resx) < MaxError AndAlso Math.Abs(resy) < MaxError Then
                    Exit For
                End If

                ' These are the partial derivatives of the forward map at (x, y). For example,
                ' CoeffX(3)·x² contributes 2·CoeffX(3)·x to d/dx, and CoeffX(4)·x·y
                ' contributes CoeffX(4)·y.
                Dim dx_x As Double = dxdx + 2 * dxdxdx * x + dxdxdy * y,
                    dx_y As Double = dxdy + dxdxdy * x + 2 * dxdydy * y,
                    dy_x As Double = dydx + 2 * dydxdx * x + dydxdy * y,
                    dy_y As Double = dydy + dydxdy * x + 2 * dydydy * y,
                    det As Double = dx_x * dy_y - dx_y * dy_x

                ' Avoid a singular jacobian
                If Math.Abs(det) < 0.000000000001 Then Return New StarPoint(x0, y0)

                ' The Newton step subtracts J⁻¹ times the residual, with the 2x2 inverse
                ' written out.
                Dim x1 As Double = x - (dy_y * resx - dx_y * resy) / det,
                    y1 As Double = y - (-dy_x * resx + dx_x * resy) / det

                ' If the iteration shoots far away, return the linear solution
                If Math.Abs(x1 - x) > 10 OrElse Math.Abs(y1 - y) > 10 Then Return New StarPoint(x0, y0)
                x = x1
                y = y1
            Next
            ' After 20 iterations without meeting the 1e-8 tolerance, the last iterate is
            ' returned as it stands.
            Return New StarPoint(x, y)
        End Function
    End Class
#End Region

    Public Interface IImageTransform
        Function Apply(p As StarPoint) As StarPoint
        Function ApplyInverse(p As StarPoint) As StarPoint
        ReadOnly Property Scale As Double
        ReadOnly Property RotationDeg As Double
    End Interface
#End Region
    Public Class FindTransformResult
        Public Transform As IImageTransform
        Public BestAffine As AffineTransform
        Public SourcePoints As StarPoint()
        Public TargetPoints As StarPoint()
    End Class

    Public Shared Function FindTransform(sourceCatalog As IEnumerable(Of StarPoint), targetCatalog As IEnumerable(Of StarPoint), Optional maxControlPoints As Integer = MAX_CONTROL_POINTS, Optional usePolynomial As Boolean = True) As FindTransformResult
        FindTransform = New FindTransformResult

        ' Only the first maxControlPoints stars of each catalogue are used, so catalogue order
        ' matters; ParseSExtractorCatalog returns them brightest first.
        Dim srcPts As StarPoint() = sourceCatalog.Take(maxControlPoints).ToArray(),
            tgtPts As StarPoint() = targetCatalog.Take(maxControlPoints).ToArray()

        If srcPts.Length < 3 Then Throw New ArgumentException("Source catalogue must contain at least 3 stars.")
        If tgtPts.Length < 3 Then Throw New ArgumentException("Target catalogue must contain at least 3 stars.")

        ' Create invariant "features" of source and target control points (CPs)
        Dim srcInv As List(Of Double()) = Nothing, tgtInv As List(Of Double()) = Nothing,
            srcTrip As List(Of Integer()) = Nothing, tgtTrip As List(Of Integer()) = Nothing

        ' Invariants and triplets are created in GenerateInvariants
        GenerateInvariants(srcPts, srcInv, srcTrip)
        GenerateInvariants(tgtPts, tgtInv, tgtTrip)

        ' Find the closest matching pairs of invariants of srcPts and tgtPts
        Dim matches As List(Of TriMatch) = MatchTriangles(srcInv, srcTrip, tgtInv, tgtTrip, 0.1)

        ' MatchTriangles compared side-length ratios within 0.1, a distance in ratio space,
        ' not pixels.
        If matches.Count = 0 Then Throw New MaxIterException("No matching triangle invariants found.")

        ' minMatches is 80% of the match count, rounded by CInt and kept within 1 to 10, but
        ' never more than the other matches available. For example, 4 matches give 3, 2 give
        ' 1, and 30 give 24 capped to 10. It counts matches other than the Ransac seed.
        Dim totalInvariants As Integer = matches.Count,
            minMatches As Double = Math.Min(totalInvariants - 1, Base.Max(1, Base.Min(10, CInt(totalInvariants * MIN_MATCHES_FRACTION)))),
            bestInlierIdxs As List(Of Integer) = Nothing,
            bestTrans As AffineTransform

        ' Special case where we can use just one match
        If (srcPts.Length = 3 OrElse tgtPts.Length = 3) AndAlso matches.Count = 1 Then
            ' With one match and a three-star catalogue Ransac could never find a second
            ' inlier, so the single triangle is fitted directly.
            bestTrans = FitFromTriMatches(matches.Take(1), srcPts, tgtPts)
            bestInlierIdxs = Enumerable.Range(0, matches.Count).ToList()
        Else
            bestTrans = Ransac(matches,
                               srcPts,
                               tgtPts,
                               thresh:=PIXEL_TOL,
                               minMatches:=CInt(minMatches),
                               bestInlierIdxs:=bestInlierIdxs)
        End If

        ' Final sanity check
        If bestTrans.Scale < 1 / 10 OrElse bestTrans.Scale > 10 Then
            ' A fit that shrinks or enlarges by more than tenfold is treated as a failed
            ' match.
            Throw New MaxIterException($"Transform scale ({bestTrans.Scale:F3}) outside plausible range [0.1, 10].")
        End If

        ' Map each source index to its closest target (tgtIdx, dist) among the inlier triangles
        Dim matchMap As New Dictionary(Of Integer, (tgtIdx As Integer, dist As Double))    ' srcIdx -> (tgtIdx, dist)

        ' A source star usually belongs to several inlier triangles and may be paired with a
        ' different target in each; only the pairing closest under bestTrans is kept. Targets
        ' are not deduplicated, so two source stars can share one target.
        For Each i In bestInlierIdxs
            Dim tm As TriMatch = matches(i)
            For j As Integer = 0 To 2
                Dim si As Integer = tm.SrcIdx(j),
                    ti As Integer = tm.TgtIdx(j)
                Dim proj As StarPoint = bestTrans.Apply(srcPts(si)),
                    d As Double = Math.Sqrt(Math.Pow(proj.X - tgtPts(ti).X, 2) + Math.Pow(proj.Y - tgtPts(ti).Y, 2))

                ' Keep the match only if it is new or closer than the one already stored
                If Not matchMap.ContainsKey(si) OrElse d < matchMap(si).dist Then
                    matchMap(si) = (ti, d)
                End If
            Next
        Next

        ' Point pairs sorted by source index
        Dim sortedSrc As StarPoint() = matchMap.Keys().OrderBy(Function(si) si).Select(Function(si) srcPts(si)).ToArray(),
            sortedTgt As StarPoint() = matchMap.Keys().OrderBy(Function(si) si).Select(Function(si) tgtPts(matchMap(si).tgtIdx)).ToArray()

        ' Try to fit polynomial if specified
        Dim finalTrans As IImageTransform
        If usePolynomial AndAlso sortedSrc.Length >= 6 Then
            ' Sort sources by errors
            Dim srcErr As Double() = New Double(sortedSrc.Length - 1) {},
                errIdx As Integer()
            For i As Integer = 0 To sortedSrc.Length - 1
                Dim proj As StarPoint = bestTrans.Apply(sortedSrc(i))
                srcErr(i) = Math.Sqrt(Math.Pow(proj.X - sortedTgt(i).X, 2) + Math.Pow(proj.Y - sortedTgt(i).Y, 2))
            Next
            errIdx = Enumerable.Range(0, sortedSrc.Length).
                OrderBy(Function(i) srcErr(i)).
                ToArray()

            ' Use best fitting pts to fit polynomial
            Dim numBestFitCPs As Integer = Base.Max(6, CInt(sortedSrc.Length * MIN_MATCHES_FRACTION)),
                bestSrc As New List(Of StarPoint),
                bestTgt As New List(Of StarPoint)
            For i As Integer = 0 To numBestFitCPs - 1
                bestSrc.Add(sortedSrc(errIdx(i)))
                bestTgt.Add(sortedTgt(errIdx(i)))
            Next
            Dim polyTrans As Polynomial2Transform = FitPolynomial2(bestSrc.ToArray(), bestTgt.ToArray())

            ' FitPolynomial2 returns Nothing when its normal equations are singular; the
            ' affine fit is used instead.
            If polyTrans Is Nothing Then
                finalTrans = bestTrans
            Else
                finalTrans = polyTrans
            End If
        Else
            finalTrans = bestTrans
        End If

        FindTransform.Transform = finalTrans
        ' BestAffine is returned even when Transform is the polynomial.
        FindTransform.BestAffine = bestTrans
        FindTransform.SourcePoints = sortedSrc
        FindTransform.TargetPoints = sortedTgt

        Return FindTransform
    End Function

    ' Custom catalogue parsers

    Public Shared Function ParseSExtractorCatalog(filePath As String) As List(Of StarPoint)
        ' Flux is kept with each star only to sort the list brightest first. In the flag test,
        ' -3 clears only the bit of value 2, so flags 2 passes and flags 3 is rejected.
        Dim results As New List(Of (flux As Double, star As StarPoint))
        ' Blank, comment, short or unparsable lines are skipped without error, so a malformed
        ' file yields an empty list.
        For Each ln As String In File.ReadAllLines(filePath)
            ' Strip whitespace
            Dim t As String = ln.Trim()
            ' Skip comments (SExtractor prefixes a '#')
            If t.Length = 0 OrElse t.StartsWith("#") Then Continue For
            ' X_IMG=1, Y_IMG=2, FLUX_AUTO=7, FLAGS=8, ELONGATION=11
            Dim f() As String = t.Split({" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            If f.Length < 11 Then Continue For     ' Need at least 11 columns.

            ' The column numbers above are 1-based; the field indices read are one less.
            Dim x As Double, y As Double, flux As Double, flags As Integer, elong As Double

            ' Firstly ensure all parameters can be read, then use the parameters for conditions.

            ' X_IMG and Y_IMG
            If Not Double.TryParse(f(0), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, x) Then Continue For
            If Not Double.TryParse(f(1), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, y) Then Continue For

            ' FLUX_AUTO
            If Not Double.TryParse(f(6), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, flux) Then Continue For

            ' FLAGS
            If Not Integer.TryParse(f(7), flags) Then Continue For

            ' ELONGATION
            If Not Double.TryParse(f(10), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, elong) Then Continue For

            ' ACTUAL STAR ELIMINATION PARAMETERS

            ' Ignore stars with any flag other than flag 2 (blended)
            If (flags And -3) <> 0 Then Continue For

            ' Reject elongated stars
            If elong > 1.7 Then Continue For

            ' Ignore those with null flux..
            If flux <= 0 Then Continue For

            ' Now add the flux + corresponding star to results
            results.Add((flux, New StarPoint(x, y)))
        Next

        ' Sort by flux, brightest first
        results.Sort(Function(a, b) b.flux.CompareTo(a.flux))

        ' Return just the stars
        Return results.Select(Function(e) e.star).ToList()
    End Function

#Region "~~~~~~~~~~~~~~~~~~~~PROPRIETARY~~~~~~~~~~~~~~~~~~~~"

    ''' <summary>
    ''' Resamples the science image onto the reference grid. With RowColSorted True both arrays
    ''' are indexed (row, column); with False they are indexed (x, y), and the result comes back
    ''' in that same (x, y) layout. Each output pixel is pulled back through ApplyInverse, so
    ''' the transform must map science to reference coordinates, that is, FindTransform must be
    ''' given the science catalogue as source.
    ''' </summary>
    Public Shared Function ApplyTransform(findTransformResult As FindTransformResult, mRefIm(,) As Double, mSciIm(,) As Double, Optional RowColSorted As Boolean = True) As Double(,)
        ' REFERENCE IMAGE
        Dim refRows As Integer = If(RowColSorted, mRefIm.GetLength(0), mRefIm.GetLength(1)),
            refCols As Integer = If(RowColSorted, mRefIm.GetLength(1), mRefIm.GetLength(0)),
            sciRows As Integer = If(RowColSorted, mSciIm.GetLength(0), mSciIm.GetLength(1)),
            sciCols As Integer = If(RowColSorted, mSciIm.GetLength(1), mSciIm.GetLength(0)),
            Threshold As Double = Double.MaxValue

        ' Threshold becomes the smallest finite science pixel. The bicubic kernel has negative
        ' lobes and can undershoot below every input value next to bright stars, so each
        ' result is floored at this value.
        For row As Integer = 0 To mSciIm.GetLength(0) - 1
            For col As Integer = 0 To mSciIm.GetLength(1) - 1
                Dim v As Double = mSciIm(row, col)
                If Not Double.IsNaN(v) AndAlso Not Double.IsInfinity(v) AndAlso v < Threshold Then Threshold = v
            Next
        Next
        ' With no finite pixel at all, the floor falls back to 0.
        If Threshold = Double.MaxValue Then Threshold = 0

        ' The matrix-from-matrix transformation is here:
        Dim resultantMtx(refRows - 1, refCols - 1) As Double

        ' Rows are filled in parallel, and each iteration writes only its own row of
        ' resultantMtx, so no lock is needed. tx and ty are the reference column and row, used
        ' as x and y.
        Parallel.For(0, refRows, Sub(ty)
                                     For tx As Integer = 0 To refCols - 1
                                         ' Reverse project target coordinate into source coordinate
                                         Dim src As StarPoint = findTransformResult.Transform.ApplyInverse(New StarPoint(tx, ty)),
                                             sx As Double = src.X,
                                             sy As Double = src.Y

                                         ' Outside the source image (with a 2 pixel buffer zone): set values as NaN
                                         If sx < -2 OrElse sx > sciCols - 3 OrElse sy < -2 OrElse sy > sciRows - 3 Then

                                             ' A position more than 2 pixels beyond the left or
                                             ' top edge, or past sciCols - 3 or sciRows - 3,
                                             ' becomes NaN; ReplaceFillPixels turns such NaN into
                                             ' 0.
                                             resultantMtx(ty, tx) = Double.NaN
                                         Else

                                             ' Bicubic interpolation needs neighbouring pixels (x-1,y-1) to (x+2,y+2)
                                             ' Clamp to the edge of the source image to avoid out-of-bounds
                                             Dim clampSx As Double = Math.Max(0, Math.Min(sciCols - 1, sx)),
                                                 clampSy As Double = Math.Max(0, Math.Min(sciRows - 1, sy)),
                                                 val As Double = If(RowColSorted,
                                                                    BicubicInterp(mSciIm, clampSx, clampSy),
                                                                    BicubicInterpJP(mSciIm, clampSx, clampSy))
                                             ' Positions between -2 and 0 were clamped to the
                                             ' edge before interpolation, so that margin repeats
                                             ' edge values.
                                             resultantMtx(ty, tx) = Math.Max(Threshold, val)
                                         End If
                                     Next
                                 End Sub)

        If RowColSorted Then
            Return resultantMtx
        Else

            ' Transposes back so the caller gets the same (x, y) layout it passed in.
            Dim tranposeMtx(refCols - 1, refRows - 1) As Double

            Parallel.For(0, refRows, Sub(i)
                                         For j As Integer = 0 To refCols - 1
                                             tranposeMtx(j, i) = resultantMtx(i, j)
                                         Next j
                                     End Sub)
            Return tranposeMtx
        End If
    End Function

    ' Replaces the fill pixels (NaN or infinity) with zero
    Public Shared Function ReplaceFillPixels(image(,) As Double) As Double(,)
        ' Returns a new array and leaves the input unchanged.
        Dim numRows As Integer = image.GetLength(0),
            numCols As Integer = image.GetLength(1)

        ' Collect the valid pixels
        Dim vals As New List(Of Double)(numRows * numCols)
        For i As Integer = 0 To numRows - 1
            For j As Integer = 0 To numCols - 1
                Dim v As Double = image(i, j)
                If Not Double.IsNaN(v) AndAlso Not Double.IsInfinity(v) Then vals.Add(v)
            Next
        Next

        ' Copy the image, replacing invalid pixels
        Dim result As Double(,) = New Double(numRows - 1, numCols - 1) {}
        ' NaN and both infinities become 0. Rows run in parallel, and each writes only its own
        ' row.
        Parallel.For(0, numRows, Sub(i)
                                     For j As Integer = 0 To numCols - 1
                                         Dim v As Double = image(i, j)
                                         result(i, j) = If(Double.IsNaN(v) OrElse Double.IsInfinity(v), 0, v)
                                     Next
                                 End Sub)
        Return result
    End Function

    ' Approximate median of the image from a histogram of its valid pixels
    Public Shared Function HistogramMedian(img(,) As Double) As Double
        ' nBins is the square root of the pixel count, kept within 1024 to 65536. For example,
        ' 100 x 100 gives 1024 bins and 2048 x 2048 gives 2048.
        Dim numRows As Integer = img.GetLength(0),
            numCols As Integer = img.GetLength(1),
            totalPixels As Long = CLng(numRows) * numCols,
            nBins As Integer = Base.Min(65536, Base.Max(1024, CInt(Math.Sqrt(totalPixels))))

        Dim globalMin As Double = Double.MaxValue, globalMax As Double = Double.MinValue
        Dim sync As New Object()
        ' Per-row extremes are merged under the lock once per row, not once per pixel.
        Parallel.For(0, numRows, Sub(r)
                                     Dim rowMin As Double = Double.MaxValue, rowMax As Double = Double.MinValue
                                     For c As Integer = 0 To numCols - 1
                                         Dim v As Double = img(r, c)
                                         If Double.IsNaN(v) OrElse Double.IsInfinity(v) Then Continue For
                                         If v < rowMin Then rowMin = v
                                         If v > rowMax Then rowMax = v
                                     Next
                                     SyncLock sync
                                         If rowMin < globalMin Then globalMin = rowMin
                                         If rowMax > globalMax Then globalMax = rowMax
                                     End SyncLock
                                 End Sub)

        ' Empty Image fix
        If globalMin = globalMax Then Return globalMin

        ' binWidth holds the whole value range. invWidth = (nBins - 1) / range puts globalMin
        ' in bin 0 and globalMax exactly in bin nBins - 1. For example, a range of 0 to 2047
        ' with 2048 bins gives invWidth 1, so value v lands in bin floor(v). The clamps below
        ' only catch rounding.
        Dim binWidth As Double = globalMax - globalMin, invWidth As Double = (nBins - 1) / binWidth
        Dim allHistograms As New List(Of Long())
        ' There is one partial histogram per processor, each taking every ProcessorCount-th
        ' row, so counting needs no lock. The lock is only taken to hand over each finished
        ' array.
        Parallel.For(0, Environment.ProcessorCount, Sub(threadIndex)
                                                        Dim localHist(nBins - 1) As Long
                                                        For r As Integer = threadIndex To numRows - 1 Step Environment.ProcessorCount
                                                            For c As Integer = 0 To numCols - 1
                                                                Dim v As Double = img(r, c)
                                                                If Double.IsNaN(v) OrElse Double.IsInfinity(v) Then Continue For
                                                                Dim binIdx As Long = CLng(Math.Floor((v - globalMin) * invWidth))
                                                                If binIdx < 0 Then binIdx = 0
                                                                If binIdx >= nBins Then binIdx = nBins - 1
                                                                localHist(CInt(binIdx)) += 1
                                                            Next
                                                        Next
                                                        SyncLock sync
                                                            allHistograms.Add(localHist)
                                                        End SyncLock
                                                    End Sub)

        ' Merge Histograms
        Dim merged(nBins - 1) As Long
        For Each localHist In allHistograms
            For i As Integer = 0 To nBins - 1
                merged(i) += localHist(i)
            Next
        Next

        ' --- Find the bin containing the middle pixel and return an approximation of the midpoint ---
        Dim halfTotal As Long = merged.Sum() \ 2, cumulative As Long = 0
        ' halfTotal is half of the finite pixels that were binned. The value returned is the
        ' lower edge of the first bin where the running
        ' count reaches halfTotal; with invWidth 1, bin 500 gives globalMin + 500.
        For i As Integer = 0 To nBins - 1
            cumulative += merged(i)
            If cumulative >= halfTotal Then
                Return globalMin + i / invWidth
            End If
        Next

        ' Not reached in practice, since the binned count always reaches halfTotal.
        Return globalMax
    End Function

#End Region
#Region "~~~~~~~~~~~~~~~~~~~~INVARIANT~~~~~~~~~~~~~~~~~~~~"
    ''' <summary> Two invariant features of the triangle formed by three points.</summary>
    Private Shared Function InvariantFeatures(x1 As StarPoint, x2 As StarPoint, x3 As StarPoint) As Double()

        ' Side lengths
        Dim sides() As Double = {Dist(x1, x2), Dist(x2, x3), Dist(x1, x3)}
        ' Ratios of sorted sides do not change under translation, rotation or uniform scaling,
        ' and both are at least 1. For example, sides 3, 4 and 5 give {5/4, 4/3} = {1.25,
        ' 1.333}.
        Array.Sort(sides)
        ' Coincident points give {0, 0} instead of a division by zero.
        If sides(0) < 0.0000000001 Then Return {0, 0}

        ' Ratio between max and middle sides, and middle and smallest side
        Return {sides(2) / sides(1), sides(1) / sides(0)}

    End Function
#End Region
#Region "~~~~~~~~~~~~~~~~~~~~MATCH TRIANGLES~~~~~~~~~~~~~~~~~~~~"
    ''' <summary>
    ''' Orders the vertices by side length so that matched triangles pair vertex for vertex. The
    ''' first vertex lies between the shortest and middle sides, the second between the middle
    ''' and longest, and the third between the longest and shortest. When two sides are equal,
    ''' the order depends on the sort.
    ''' </summary>
    Private Shared Function ArrangeTriplet(sources() As StarPoint, i1 As Integer, i2 As Integer, i3 As Integer) As Integer()

        ' 1. Compute each side's length with its two endpoint indices
        ' 2. Sort the sides by length
        Dim sideData As (i1 As Integer, i2 As Integer, len As Double)() =
            {(i1, i2, Dist(sources(i1), sources(i2))),
             (i2, i3, Dist(sources(i2), sources(i3))),
             (i3, i1, Dist(sources(i3), sources(i1)))
             }
        Array.Sort(sideData, Function(a, b) a.len.CompareTo(b.len))

        ' 3. Order the vertices by the sides they share
        Dim k1 As Integer = MostCommonVertex(sideData(0), sideData(1)),
            k2 As Integer = MostCommonVertex(sideData(1), sideData(2)),
            k3 As Integer = MostCommonVertex(sideData(2), sideData(0))
        Return {k1, k2, k3}
    End Function

    Private Shared Function MostCommonVertex(s1 As (i1 As Integer, i2 As Integer, len As Double), s2 As (i1 As Integer, i2 As Integer, len As Double)) As Integer

        ' Find the vertex shared by the two sides given
        Dim freq As New Dictionary(Of Integer, Integer)

        ' Two sides of a triangle share exactly one vertex, which is counted twice; the other
        ' two vertices are counted once.
        For Each v In {s1.i1, s1.i2, s2.i1, s2.i2}
            If freq.ContainsKey(v) Then
                freq(v) += 1
            Else
                freq(v) = 1
            End If
        Next
        Return freq.OrderByDescending(Function(kv) kv.Value).First().Key
    End Function
#End Region

#Region "~~~~~~~~~~~~~~~~~~~~GENERATE INVARIANTS~~~~~~~~~~~~~~~~~~~~"
    Private Shared Sub GenerateInvariants(sources() As StarPoint, ByRef invariants As List(Of Double()), ByRef triplets As List(Of Integer()))

        ' Generate invariants avoiding duplicates
        invariants = New List(Of Double())
        triplets = New List(Of Integer())
        Dim numSources As Integer = sources.Length,
            learningRate As Double = Base.Min(If(numSources = 3, 3, numSources - 1), NUM_NEAREST_NEIGHBORS)

        ' Each star uses up to 5 nearest neighbours, fewer in a smaller catalogue. Every
        ' 3-combination of those neighbours forms a triangle, C(5,3) = 10 per star, and the
        ' star itself is not a vertex. With 4 stars, each star yields one triangle. With 3
        ' stars, the one triangle of all three is used.
        For i As Integer = 0 To numSources - 1
            Dim neighbours() As Integer = If(numSources = 3, New Integer() {0, 1, 2}, KNearestNeighbors(sources, i, CInt(learningRate)))

            For j1 As Double = 0 To learningRate - 3
                For j2 As Double = j1 + 1 To learningRate - 2
                    For j3 As Double = j2 + 1 To learningRate - 1
                        Dim triIdx() As Integer = ArrangeTriplet(sources, neighbours(CInt(j1)), neighbours(CInt(j2)), neighbours(CInt(j3))),
                            curDist() As Double = InvariantFeatures(sources(triIdx(0)), sources(triIdx(1)), sources(triIdx(2)))

                        ' A triangle is skipped when both of its invariants lie within 1e-9 of
                        ' a stored pair. This drops the same triangle found from different
                        ' stars, and also keeps only one of any triangles with identical
                        ' shape. The check scans the whole list, so the cost grows with the
                        ' square of the triangle count.
                        If Not InvariantAlreadyPresent(invariants, curDist) Then
                            invariants.Add(curDist)
                            triplets.Add(triIdx)
                        End If
                    Next
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Returns up to k indices in order of increasing distance, never idx itself, and fewer
    ''' than k when the catalogue is smaller.
    ''' </summary>
    Private Shared Function KNearestNeighbors(sources() As StarPoint, idx As Integer, k As Integer) As Integer()
        Dim n As Integer = sources.Length,
            distList As New List(Of (dist As Double, idx As Integer))(n - 1)
        For i As Integer = 0 To n - 1
            If i = idx Then Continue For
            distList.Add((Dist(sources(idx), sources(i)), i))
        Next

        ' Sort distances to find the nearest neighbours
        distList.Sort(Function(a, b) a.dist.CompareTo(b.dist))
        Return distList.Take(k).Select(Function(p) p.idx).ToArray()
    End Function

    ' Checks to see whether Invariant pt is already present
    Private Shared Function InvariantAlreadyPresent(list As List(Of Double()), inv() As Double) As Boolean
        For Each o In list
            If Math.Abs(o(0) - inv(0)) < 0.000000001 AndAlso Math.Abs(o(1) - inv(1)) < 0.000000001 Then Return True
        Next
        Return False
    End Function

    ' Pairs of source and target triangles whose invariants lie within a radius r of each other
    Private Shared Function MatchTriangles(srcInv As List(Of Double()),
                                           srcTri As List(Of Integer()),
                                           tgtInv As List(Of Double()),
                                           tgtTri As List(Of Integer()),
                                           r As Double
                                           ) As List(Of TriMatch)
        Dim matches As New List(Of TriMatch)

        ' Every source invariant is compared with every target invariant, so one triangle may
        ' produce several matches.
        For i As Integer = 0 To srcInv.Count - 1
            For j As Integer = 0 To tgtInv.Count - 1
                Dim distx As Double = srcInv(i)(0) - tgtInv(j)(0),
                    disty As Double = srcInv(i)(1) - tgtInv(j)(1)

                ' Pass if the invariants are within a radius "r" of each other
                If Math.Sqrt(distx * distx + disty * disty) <= r Then
                    ' Indices are copied into the match's own arrays, so matches do not share
                    ' arrays with the triplet lists.
                    Dim match As New TriMatch()

                    ' Copy the triangle indices into the match
                    Array.Copy(srcTri(i), match.SrcIdx, 3)
                    Array.Copy(tgtTri(j), match.TgtIdx, 3)
                    matches.Add(match)
                End If
            Next
        Next
        Return matches
    End Function
#End Region

#Region "~~~~~~~~~~~~~~~~~~~~OPTIMIZE TRANSFORMATION~~~~~~~~~~~~~~~~~~~~"
    Private Shared Function FitFromTriMatches(matches As IEnumerable(Of TriMatch), srcPts() As StarPoint, tgtPts() As StarPoint) As AffineTransform
        Dim src As New List(Of StarPoint), tgt As New List(Of StarPoint)
        ' Each match adds its three vertex pairs. A star shared by several triangles is added
        ' once per triangle and so carries more weight in the fit.
        For Each t In matches
            For k As Integer = 0 To 2
                src.Add(srcPts(t.SrcIdx(k)))
                tgt.Add(tgtPts(t.TgtIdx(k)))
            Next
        Next
        Return FitAffine(src.ToArray(), tgt.ToArray())
    End Function

    ' Computes max error per triangle match
    Private Shared Function TriMatchErrors(matches As List(Of TriMatch), t As AffineTransform, srcPts() As StarPoint, tgtPts() As StarPoint) As Double()
        Dim errors(matches.Count - 1) As Double
        For i As Integer = 0 To matches.Count - 1
            ' A match's error is its worst vertex, so it counts as an inlier only if all three
            ' vertices land within the threshold.
            Dim maxErr As Double = 0
            For k As Integer = 0 To 2
                Dim proj As StarPoint = t.Apply(srcPts(matches(i).SrcIdx(k))),
                    tgt As StarPoint = tgtPts(matches(i).TgtIdx(k)),
                    d As Double = Math.Sqrt(Math.Pow(proj.X - tgt.X, 2) + Math.Pow(proj.Y - tgt.Y, 2))
                If d > maxErr Then maxErr = d
            Next
            errors(i) = maxErr
        Next
        Return errors
    End Function

    ' Fit the affine transform to the triangle matches by RANSAC
    Private Shared Function Ransac(matches As List(Of TriMatch),
                                    srcPts() As StarPoint,
                                    tgtPts() As StarPoint,
                                    thresh As Double,
                                    minMatches As Integer,
                                    ByRef bestInlierIdxs As List(Of Integer)
                                    ) As AffineTransform

        Dim n As Integer = matches.Count,
            indices() As Integer = Enumerable.Range(0, n).ToArray(),
            rng As New Random()

        ' Shuffle indices with Fisher-Yates
        For i As Integer = n - 1 To 1 Step -1
            Dim j As Integer = rng.Next(i + 1),
                tmp As Integer = indices(i)
            indices(i) = indices(j)
            indices(j) = tmp
        Next

        ' Search for an initial fit
        Dim bestTrans As AffineTransform = Nothing,
            bestInliers As List(Of Integer) = Nothing
        ' Each match is tried once as the seed, in shuffled order, and the first one with at
        ' least minMatches other matches within thresh is taken. Random is unseeded, so the
        ' chosen seed and the result may differ between runs.
        For i As Integer = 0 To n - 1
            ' Fit to the current match, test all others.
            Dim curIndex As Integer = indices(i),
                inliers As List(Of Integer) = indices.Where(Function(x) x <> curIndex).ToList()
            ' A single triangle gives three point pairs, which fix all six affine parameters
            ' exactly, so the seed always fits its own match.
            Dim curTrans As AffineTransform = FitFromTriMatches({matches(curIndex)}, srcPts, tgtPts),
                errors As Double() = TriMatchErrors(inliers.Select(Function(x) matches(x)).ToList(), curTrans, srcPts, tgtPts),
                filteredInliers As List(Of Integer) = inliers.Where(Function(idx, pos) errors(pos) < thresh).ToList()
            If (filteredInliers.Count >= minMatches) Then
                ' Fit the current match together with its inliers
                Dim includedInliers As New List(Of Integer) From {curIndex}
                includedInliers.AddRange(filteredInliers)
                bestTrans = FitFromTriMatches(includedInliers.Select(Function(x) matches(x)), srcPts, tgtPts)
                bestInliers = includedInliers
                Exit For
            End If
        Next
        If bestTrans Is Nothing Then Throw New MaxIterException("Matching triangles exhausted. Check that both images share at least 3 common stars.")

        Dim bestTrans1 As AffineTransform = bestTrans,
            bestInliers1 As List(Of Integer) = bestInliers

        ' Refine 3x
        For i As Integer = 0 To 2
            ' Each pass re-scores every match, the seed included, against the latest fit and
            ' refits on all of those within thresh. The inlier set may grow or shrink as the
            ' fit improves.
            Dim errors As Double() = TriMatchErrors(Enumerable.Range(0, n).Select(Function(x) matches(x)).ToList(), bestTrans1, srcPts, tgtPts),
                nbrInliers As List(Of Integer) = Enumerable.Range(0, n).Where(Function(x) errors(x) < thresh).ToList()
            ' With no match under thresh the previous fit and inliers are kept instead of
            ' fitting to nothing.
            If nbrInliers.Count = 0 Then Exit For

            ' Fit to best inliers
            bestTrans1 = FitFromTriMatches(nbrInliers.Select(Function(x) matches(x)), srcPts, tgtPts)
            bestInliers1 = nbrInliers
        Next
        bestInlierIdxs = bestInliers1
        Return bestTrans1
    End Function

    ' Least-squares affine fit mapping src points onto tgt points
    Private Shared Function FitAffine(src() As StarPoint, tgt() As StarPoint) As AffineTransform
        ' Least-squares solution of u = A·x + B·y + Tx and v = C·x + D·y + Ty. Both axes share
        ' the same 3x3 normal matrix, which is solved through its adjugate divided by the
        ' determinant.
        Dim n As Integer = src.Length
        If n < 3 Then Throw New ArgumentException("Need >= 3 point pairs to fit affine.")
        Dim Sxx As Double, Sxy As Double, Sx As Double, Syy As Double, Sy As Double
        Dim k As Double = n
        'Calculating summation from 0 to n-1 for src pts
        For i As Integer = 0 To n - 1
            Dim x As Double = src(i).X,
                y As Double = src(i).Y
            Sxx += x * x
            Sxy += x * y
            Sx += x
            Syy += y * y
            Sy += y
        Next
        Dim Sxu As Double, Syu As Double, Su As Double, Sxv As Double, Syv As Double, Sv As Double
        'Calculating summation from 0 to n-1 for both src & tgt pts
        For i As Integer = 0 To n - 1
            Dim x As Double = src(i).X,
                y As Double = src(i).Y,
                u As Double = tgt(i).X,
                v As Double = tgt(i).Y
            Sxu += x * u
            Syu += y * u
            Su += u
            Sxv += x * v
            Syv += y * v
            Sv += v
        Next

        ' Normal equation matrix
        Dim m11 As Double = Sxx,
            m12 As Double = Sxy,
            m13 As Double = Sx,
            m21 As Double = Sxy,
            m22 As Double = Syy,
            m23 As Double = Sy,
            m31 As Double = Sx,
            m32 As Double = Sy,
            m33 As Double = k
        ' Determinant
        Dim det As Double = m11 * (m22 * m33 - m23 * m32) -
                            m12 * (m21 * m33 - m23 * m31) +
                            m13 * (m21 * m32 - m22 * m31)

        ' Singular system: return the identity transform
        If Math.Abs(det) < 0.000000000001 Then Return New AffineTransform()

        ' The adjugates
        Dim i11 As Double = m22 * m33 - m23 * m32,
            i12 As Double = -(m21 * m33 - m23 * m31),
            i13 As Double = m21 * m32 - m22 * m31,
            i21 As Double = -(m12 * m33 - m13 * m32),
            i22 As Double = m11 * m33 - m13 * m31,
            i23 As Double = -(m11 * m32 - m12 * m31),
            i31 As Double = m12 * m23 - m13 * m22,
            i32 As Double = -(m11 * m23 - m13 * m21),
            i33 As Double = m11 * m22 - m12 * m21

        ' Each parameter uses one column of cofactors, which is one row of the adjugate. A, B
        ' and Tx come from the u sums; C, D and Ty come from the v sums.
        Dim A As Double = (i11 * Sxu + i21 * Syu + i31 * Su) / det,
            B As Double = (i12 * Sxu + i22 * Syu + i32 * Su) / det,
            Tx As Double = (i13 * Sxu + i23 * Syu + i33 * Su) / det,
            C As Double = (i11 * Sxv + i21 * Syv + i31 * Sv) / det,
            D As Double = (i12 * Sxv + i22 * Syv + i32 * Sv) / det,
            Ty As Double = (i13 * Sxv + i23 * Syv + i33 * Sv) / det

        Return New AffineTransform With {.A = A, .B = B, .Tx = Tx, .C = C, .D = D, .Ty = Ty}
    End Function

    ' Finds the best fit second order polynomial transformation
    Private Shared Function FitPolynomial2(src() As StarPoint, tgt() As StarPoint) As Polynomial2Transform
        Dim n As Integer = src.Length
        If n < 6 Then Throw New ArgumentException("Need >= 6 point pairs to fit polynomial.")

        ' Normal equations: MatVec * coeff = b
        Dim MatVec(5, 5) As Double,
            bX(5) As Double,
            bY(5) As Double
        For i As Integer = 0 To n - 1
            ' phi must list its terms in the same order as CoeffX and CoeffY in Apply: 1, x,
            ' y, x², xy, y².
            Dim x As Double = src(i).X,
                y As Double = src(i).Y,
                phi As Double() = {1, x, y, x * x, x * y, y * y},
                u As Double = tgt(i).X,
                v As Double = tgt(i).Y

            ' Accumulates X'X, X'u and X'v directly, so storage stays 6x6 whatever the number
            ' of points.
            For pj As Integer = 0 To 5
                bX(pj) += phi(pj) * u
                bY(pj) += phi(pj) * v

                For pk As Integer = 0 To 5
                    MatVec(pj, pk) += phi(pj) * phi(pk)
                Next
            Next
        Next

        ' Solve (X' X)b = X' v
        Dim coeffXVector() As Double = SolveLinear6(MatVec, bX),
            coeffYVector() As Double = SolveLinear6(MatVec, bY)
        ' SolveLinear6 works on copies, so MatVec serves both axes unchanged; a singular
        ' system for either axis gives Nothing.
        If coeffXVector Is Nothing OrElse coeffYVector Is Nothing Then Return Nothing

        Dim t As New Polynomial2Transform()
        Array.Copy(coeffXVector, t.CoeffX, 6)
        Array.Copy(coeffYVector, t.CoeffY, 6)
        Return t
    End Function

    ' Solves the 6x6 linear system M * x = b by Gaussian elimination with partial pivoting
    ' and back substitution. Returns Nothing if the system is singular.
    Private Shared Function SolveLinear6(M(,) As Double, b() As Double) As Double()

        ' Work on copies of M and b
        Dim Mp(5, 5) As Double, bv(5) As Double
        For i As Integer = 0 To 5
            bv(i) = b(i)
            For j As Integer = 0 To 5
                Mp(i, j) = M(i, j)
            Next
        Next
        ' Elimination runs over the first five columns; the last pivot is checked during back
        ' substitution.
        For i As Integer = 0 To 4
            Dim vari As Double = Math.Abs(Mp(i, i)),
                kj As Integer = i,
                ij As Integer = i + 1
            ' Find the pivot row
            For jk As Integer = ij To 5
                ' Partial pivoting takes the largest magnitude in the column to limit rounding
                ' growth.
                If Math.Abs(Mp(jk, i)) > vari Then
                    vari = Math.Abs(Mp(jk, i))
                    kj = jk
                End If
            Next
            ' A column with no entry of magnitude 1e-12 or more makes the system singular.
            If vari < 0.000000000001 Then Return Nothing
            If kj <> i Then
                ' Swap rows
                For col As Integer = 0 To 5
                    Dim temp As Double = Mp(i, col)
                    Mp(i, col) = Mp(kj, col)
                    Mp(kj, col) = temp
                Next
                Dim tempb As Double = bv(i)
                bv(i) = bv(kj)
                bv(kj) = tempb
            End If
            ' Eliminate below the pivot
            Dim f1 As Integer = i + 1
            For ji As Integer = f1 To 5
                Dim t As Double = Mp(ji, i) / Mp(i, i)
                For k As Integer = i To 5
                    Mp(ji, k) -= t * Mp(i, k)
                Next
                bv(ji) -= t * bv(i)
            Next
        Next

        ' Back substitution
        Dim sol(5) As Double
        For i As Integer = 5 To 0 Step -1
            sol(i) = bv(i)
            For j As Integer = i + 1 To 5
                sol(i) -= Mp(i, j) * sol(j)
            Next
            If Math.Abs(Mp(i, i)) < 0.000000000001 Then Return Nothing
            sol(i) /= Mp(i, i)
        Next
        Return sol
    End Function

#End Region

#Region "~~~~~~~~~~~~~~~~~~~~INTERPOLATION~~~~~~~~~~~~~~~~~~~~"
    Private Shared Function BicubicInterp(img(,) As Double, x As Double, y As Double) As Double
        ' Neighbour indices are clamped, so at the border the edge row or column is repeated.
        Dim h As Integer = img.GetLength(0),
            w As Integer = img.GetLength(1),
            xi As Integer = CInt(Math.Floor(x)),
            yi As Integer = CInt(Math.Floor(y)),
            dx As Double = x - xi,
            dy As Double = y - yi,
            p00 As Double = img(Clamp(yi - 1, 0, h - 1), Clamp(xi - 1, 0, w - 1)),
            p01 As Double = img(Clamp(yi - 1, 0, h - 1), Clamp(xi, 0, w - 1)),
            p02 As Double = img(Clamp(yi - 1, 0, h - 1), Clamp(xi + 1, 0, w - 1)),
            p03 As Double = img(Clamp(yi - 1, 0, h - 1), Clamp(xi + 2, 0, w - 1)),
            p10 As Double = img(Clamp(yi, 0, h - 1), Clamp(xi - 1, 0, w - 1)),
            p11 As Double = img(Clamp(yi, 0, h - 1), Clamp(xi, 0, w - 1)),
            p12 As Double = img(Clamp(yi, 0, h - 1), Clamp(xi + 1, 0, w - 1)),
            p13 As Double = img(Clamp(yi, 0, h - 1), Clamp(xi + 2, 0, w - 1)),
            p20 As Double = img(Clamp(yi + 1, 0, h - 1), Clamp(xi - 1, 0, w - 1)),
            p21 As Double = img(Clamp(yi + 1, 0, h - 1), Clamp(xi, 0, w - 1)),
            p22 As Double = img(Clamp(yi + 1, 0, h - 1), Clamp(xi + 1, 0, w - 1)),
            p23 As Double = img(Clamp(yi + 1, 0, h - 1), Clamp(xi + 2, 0, w - 1)),
            p30 As Double = img(Clamp(yi + 2, 0, h - 1), Clamp(xi - 1, 0, w - 1)),
            p31 As Double = img(Clamp(yi + 2, 0, h - 1), Clamp(xi, 0, w - 1)),
            p32 As Double = img(Clamp(yi + 2, 0, h - 1), Clamp(xi + 1, 0, w - 1)),
            p33 As Double = img(Clamp(yi + 2, 0, h - 1), Clamp(xi + 2, 0, w - 1)),
            wx0 As Double = CubicWeight(dx + 1),
            wx1 As Double = CubicWeight(dx),
            wx2 As Double = CubicWeight(dx - 1),
            wx3 As Double = CubicWeight(dx - 2),
            y0 As Double = wx0 * p00 + wx1 * p01 + wx2 * p02 + wx3 * p03,
            y1 As Double = wx0 * p10 + wx1 * p11 + wx2 * p12 + wx3 * p13,
            y2 As Double = wx0 * p20 + wx1 * p21 + wx2 * p22 + wx3 * p23,
            y3 As Double = wx0 * p30 + wx1 * p31 + wx2 * p32 + wx3 * p33,
            wy0 As Double = CubicWeight(dy + 1),
            wy1 As Double = CubicWeight(dy),
            wy2 As Double = CubicWeight(dy - 1),
            wy3 As Double = CubicWeight(dy - 2)

        Return wy0 * y0 + wy1 * y1 + wy2 * y2 + wy3 * y3
    End Function

    ' Bicubic interpolation for images stored with x as the first dimension
    Private Shared Function BicubicInterpJP(img(,) As Double, x As Double, y As Double) As Double
        Dim h As Integer = img.GetLength(0),
            w As Integer = img.GetLength(1),
            xi As Integer = CInt(Math.Floor(x)),
            yi As Integer = CInt(Math.Floor(y)),
            dx As Double = x - xi,
            dy As Double = y - yi,
            p(3, 3) As Double

        ' Extract 4x4 neighborhood
        Dim i As Integer = 0
        Do
            Dim j As Integer = 0
            Do
                ' img is indexed (x, y) here: x is clamped to GetLength(0) and y to
                ' GetLength(1), despite the names h and w. p(i, j) still has y offset i and x
                ' offset j, as in BicubicInterp.
                Dim sx As Integer = Clamp(xi - 1 + j, 0, h - 1),
                    sy As Integer = Clamp(yi - 1 + i, 0, w - 1)
                p(i, j) = img(sx, sy)
                j += 1
            Loop Until j > 3
            i += 1
        Loop Until i > 3

        ' Pass along x
        Dim col(3) As Double
        For i = 0 To 3
            col(i) = CubicWeight(dx + 1) * p(i, 0) +
                CubicWeight(dx) * p(i, 1) +
                CubicWeight(dx - 1) * p(i, 2) +
                CubicWeight(dx - 2) * p(i, 3)
        Next

        ' Pass along y
        Return CubicWeight(dy + 1) * col(0) +
            CubicWeight(dy) * col(1) +
            CubicWeight(dy - 1) * col(2) +
            CubicWeight(dy - 2) * col(3)
    End Function

    ' Cubic convolution kernel (a = -0.5)
    Private Shared Function CubicWeight(t As Double) As Double
        ' Keys cubic kernel with a = -0.5; the four weights for any fraction sum to 1. At
        ' fraction 0 they are 0, 1, 0, 0, so integer positions reproduce the pixel exactly. At
        ' 0.5 they are -0.0625, 0.5625, 0.5625, -0.0625, and the negative ends allow
        ' undershoot.
        t = Math.Abs(t)
        If t <= 1 Then
            Return 1.5 * t * t * t - 2.5 * t * t + 1
        ElseIf t <= 2 Then
            Return -0.5 * t * t * t + 2.5 * t * t - 4 * t + 2
        Else
            Return 0
        End If
    End Function

    Private Shared Function Clamp(v As Integer, lo As Integer, hi As Integer) As Integer
        Return Base.Max(lo, Base.Min(hi, v))
    End Function

#End Region

#Region "~~~~~~~~~~~~~~~~~~~~HELPER FUNCTIONS~~~~~~~~~~~~~~~~~~~~"
    Private Shared Function Dist(a As StarPoint, b As StarPoint) As Double
        Return Math.Sqrt(Math.Pow(a.X - b.X, 2) + Math.Pow(a.Y - b.Y, 2))
    End Function

    ' Thrown when no consistent transform can be found between the catalogues
    Public Class MaxIterException
        Inherits Exception
        Public Sub New(msg As String)
            MyBase.New(msg)
        End Sub
    End Class
#End Region

End Class
