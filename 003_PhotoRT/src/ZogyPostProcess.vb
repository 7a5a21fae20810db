''' <summary>
''' Image post-processing for the ZOGY score: masks bright sources and a galaxy
''' region, and suppresses outlier residuals. Operates on a double(,) score
''' and returns a masked/suppressed copy.
''' </summary>
Public Class ZogyPostProcess

    ''' <summary>Blank discs around reference sources brighter than brightFluxCut and,
    '''   optionally, around a galaxy centre.</summary>
    ''' <returns>A masked copy. </returns>
    Public Shared Function MaskBrightAndGalaxy(score As Double(,),
                                               refSources As List(Of SExSource),
                                               Optional brightFluxCut As Double = 50000,
                                               Optional maskRadius As Integer = 9,
                                               Optional galaxyCx As Integer = -1,
                                               Optional galaxyCy As Integer = -1,
                                               Optional galaxyRadius As Integer = 60) As Double(,)
        ' Dimension 0 is treated as x (column) and dimension 1 as y (row) throughout; Array.Copy
        ' copies the whole same-shaped array element for element, so the input is never modified.
        Dim nx As Integer = score.GetLength(0)
        Dim ny As Integer = score.GetLength(1)
        Dim out(nx - 1, ny - 1) As Double
        Array.Copy(score, out, score.Length)

        If Not refSources Is Nothing Then
            Dim radSq As Integer = maskRadius * maskRadius
            For Each s As SExSource In refSources
                ' A source with FLUX_AUTO exactly equal to brightFluxCut is still masked; only
                ' fainter ones are skipped.
                If s.FLUX_AUTO < brightFluxCut Then Continue For
                ' Converts the 1-based SExtractor centroid to a 0-based index, rounded by CInt to
                ' the nearest integer (halves go to even): X_IMAGE 10.6 gives 9.6, then column 10.
                Dim c0 As Integer = CInt(s.X_IMAGE - 1)
                Dim c1 As Integer = CInt(s.Y_IMAGE - 1)
                BlankDisc(out, c0, c1, maskRadius, radSq)
            Next
        End If

        ' The default of -1 for either coordinate skips the galaxy disc; unlike the sources, these
        ' coordinates are taken as already 0-based.
        If galaxyCx >= 0 AndAlso galaxyCy >= 0 Then
            BlankDisc(out, galaxyCx, galaxyCy, galaxyRadius, galaxyRadius * galaxyRadius)
        End If
        Return out
    End Function

    Private Shared Sub BlankDisc(img As Double(,), c0 As Integer, c1 As Integer,
                                 rad As Integer, r2 As Integer)
        Dim nx As Integer = img.GetLength(0)
        Dim ny As Integer = img.GetLength(1)
        ' Bounds are clipped to the image, so a disc near an edge is partly blanked and one wholly
        ' outside blanks nothing; c0 = 3 with rad = 9 scans columns 0 to 12.
        For xx As Integer = Math.Max(0, c0 - rad) To Math.Min(nx - 1, c0 + rad)
            For yy As Integer = Math.Max(0, c1 - rad) To Math.Min(ny - 1, c1 + rad)
                Dim dx = xx - c0
                Dim dy = yy - c1
                ' Compares squared distances to avoid a square root: with rad 9 (r2 = 81), offset
                ' (9,0) is blanked but (7,6), at 85, is not.
                If dx * dx + dy * dy <= r2 Then img(xx, yy) = 0
            Next
        Next
    End Sub

    ''' <summary>Replaces pixels more than clipSigma standard deviations from the mean
    '''   of the unmasked finite pixels, together with their neighbours within
    '''   growRadius, by that mean.</summary>
    ''' <returns>A suppressed copy.</returns>
    Public Shared Function SuppressBrightResiduals(score As Double(,),
                                                   Optional mask As Boolean(,) = Nothing,
                                                   Optional clipSigma As Double = 8.0,
                                                   Optional growRadius As Integer = 3) As Double(,)
        Dim nx As Integer = score.GetLength(0)
        Dim ny As Integer = score.GetLength(1)

        ' Mean and variance come from one pass over sums; the variance is clamped at zero so
        ' rounding can't make it negative.
        Dim s1 As Double = 0, s2 As Double = 0
        Dim nP As Long = 0
        For xx As Integer = 0 To nx - 1
            For yy As Integer = 0 To ny - 1
                If Not mask Is Nothing AndAlso mask(xx, yy) Then Continue For
                Dim v = score(xx, yy)
                If Double.IsNaN(v) OrElse Double.IsInfinity(v) Then Continue For
                s1 += v : s2 += v * v : nP += 1
            Next
        Next
        ' With no usable pixel the mean is 0 and sd 1, giving bounds of plus or minus clipSigma.
        Dim mean As Double = If(nP > 0, s1 / nP, 0.0)
        Dim sd As Double = If(nP > 0, Math.Sqrt(Math.Max(s2 / nP - mean * mean, 0.0)), 1.0)
        Dim upper As Double = mean + clipSigma * sd
        Dim lower As Double = mean - clipSigma * sd

        Dim out(nx - 1, ny - 1) As Double
        Array.Copy(score, out, score.Length)
        Dim radSq As Integer = growRadius * growRadius
        For xx As Integer = 0 To nx - 1
            For yy As Integer = 0 To ny - 1
                ' The test reads the unmodified score, so replaced pixels never trigger further
                ' growth; NaN fails both comparisons, and masked pixels are still tested. Mean 0,
                ' sd 2, clipSigma 8 gives bounds of plus or minus 16.
                If score(xx, yy) > upper OrElse score(xx, yy) < lower Then
                    For u As Integer = Math.Max(0, xx - growRadius) To Math.Min(nx - 1, xx + growRadius)
                        For v As Integer = Math.Max(0, yy - growRadius) To Math.Min(ny - 1, yy + growRadius)
                            Dim du = u - xx : Dim dv = v - yy
                            If du * du + dv * dv <= radSq Then out(u, v) = mean
                        Next
                    Next
                End If
            Next
        Next
        Return out
    End Function

End Class
