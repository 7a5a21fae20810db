''' <summary>
''' Runs the full Zogy pipeline on a reference/science image pair:
''' background subtraction → PSF estimation → Zogy subtraction.
''' </summary>
Public Class ZogyPipeline

    ''' <summary>
    ''' Complete output of one pipeline run.
    ''' </summary>
    Public Class PipelineResult
        Public D As Double(,)
        Public S As Double(,)
        Public Pd As Double(,)
        Public Fd As Double
        Public RefPsfStamp As Double(,)
        Public SciPsfStamp As Double(,)
        Public RefPsfFull As Double(,)
        Public SciPsfFull As Double(,)
        Public NRefPsfStars As Integer
        Public NSciPsfStars As Integer
        Public RefMedianFwhm As Double
        Public SciMedianFwhm As Double
        Public RefRecenterShift As Double
        Public SciRecenterShift As Double
        ''' <summary>
        ''' Run stores the background-subtracted reference image here, not the sky level.
        ''' </summary>
        Public RefBackground As Double(,)
        Public SciBackground As Double(,)
        Public SciMask As Boolean(,)
        Public SigmaReference As Double
        Public SigmaScience As Double
        Public FnUsed As Double
        Public FrUsed As Double

        ' Score noise scale: clipped stddev of the final score image S.
        '
        ' This is the RMS the detector should use as "1 sigma" when
        ' converting peak score values to SNR. Computed after the full
        ' pipeline (including alignment-error propagation) so it reflects
        ' what the detector will actually see statistically.
        Public ScoreNoiseScale As Double

    End Class

    ''' <summary>
    ''' Runs the full Zogy pipeline with scalar background subtraction.
    ''' </summary>
    ''' <param name="referenceImage">Blurred reference image.</param>
    ''' <param name="scienceImage">Blurred science image.</param>
    ''' <param name="refBackground">Reference background level (e.g. from reference catalogue image).</param>
    ''' <param name="sciBackground">Science background level.</param>
    ''' <param name="refCatalogue">SExtractor catalogue for the reference image.</param>
    ''' <param name="sciCatalogue">SExtractor catalogue for the science image.</param>
    ''' <param name="sigmaReference">Noise level of the reference image (from PNOISE or sky RMS).</param>
    ''' <param name="sigmaScience">Noise level of the science image.</param>
    ''' <param name="Fn">Additional flux scaling factor for the science PSF (default 1).</param>
    ''' <param name="Fr">Additional flux scaling factor for the reference PSF (default 1).</param>
    ''' <param name="psfHalfSize">Half-size of the PSF stamp in pixels.</param>
    ''' <param name="maxPsfStars">Maximum number of stars to use for PSF estimation.</param>
    ''' <param name="maxElongation">Maximum ELONGATION for PSF star selection.</param>
    ''' <param name="fwhmSigmaClip">FWHM sigma-clip value for PSF star selection.</param>
    ''' <returns>A populated PipelineResult.</returns>
    Public Shared Function Run(referenceImage As Double(,),
                               scienceImage As Double(,),
                               refBackground As Double,
                               sciBackground As Double,
                               refCatalogue As SExCatalogue,
                               sciCatalogue As SExCatalogue,
                               sigmaReference As Double,
                               sigmaScience As Double,
                               Optional Fn As Double = 1.0R,
                               Optional Fr As Double = 1.0R,
                               Optional psfHalfSize As Integer = 10,
                               Optional maxPsfStars As Integer = 20,
                               Optional maxElongation As Double = 1.3R,
                               Optional fwhmSigmaClip As Double = 1.5R,
                               Optional minFwhm As Double = 2.0R,
                               Optional maxFlux As Double = Double.MaxValue,
                               Optional rawScienceForMask As Double(,) = Nothing,
                               Optional scienceMaskOverride As Boolean(,) = Nothing) As PipelineResult

        ' ── Background subtraction ───────────────────────────────────────────────
        ' Both images arrive already blurred (or not — the pipeline does not blur).
        ' The scalar sky level is subtracted and NaN / Infinity pixels are zeroed
        ' before any FFT runs.
        Dim refSub As Double(,) = SubtractBackground(referenceImage, refBackground)
        Dim sciSub As Double(,) = SubtractBackground(scienceImage, sciBackground)

        ' ── Border fill mask ─────────────────────────────────────────────────────
        ' Pixels outside the Bayer-warp support are constant fill values that must
        ' be excluded from D, score, and detection. We build the mask from the raw
        ' science DN array (non-blurred) when available, falling back to the blurred
        ' array. The mask covers the whole image so the detector never fires there.
        '
        Dim sciMask As Boolean(,)
        ' An override takes precedence over both mask sources and is used as given. Its shape must
        ' match the images.
        If scienceMaskOverride IsNot Nothing Then
            sciMask = scienceMaskOverride
        Else
            Dim maskSource As Double(,) = If(rawScienceForMask IsNot Nothing, rawScienceForMask, scienceImage)
            sciMask = BuildBorderMask(maskSource, Double.NaN)
        End If

        ' ── PSF estimation ───────────────────────────────────────────────────────
        ' Select PSF stars from both catalogues.
        Dim refStars = refCatalogue.SelectPsfStars(maxElongation, fwhmSigmaClip, maxPsfStars, minFwhm, maxFlux)
        Dim sciStars = sciCatalogue.SelectPsfStars(maxElongation, fwhmSigmaClip, maxPsfStars, minFwhm, maxFlux)

        ' Use the science catalogue's stars if any were selected, else fall back to refStars.
        If refStars.Count = 0 Then
            Throw New InvalidOperationException("No suitable PSF stars in reference catalogue. Check FLAGS / ELONGATION / FWHM / maxFlux values.")
        End If
        ' Falling back samples the science image at reference-catalogue positions, which assumes
        ' both images share pixel coordinates.
        Dim sciStarsToUse = If(sciStars.Count > 0, sciStars, refStars)

        Dim nRefUsed As Integer
        Dim refFwhm As Double
        Dim refRecenter As Double
        ' EstimatePsf throws if no star survives stamp extraction, so Run can still throw after
        ' stars were selected.
        Dim refPsf As Double(,) = EstimatePsf(refSub, refStars, psfHalfSize, nRefUsed, refFwhm, refRecenter, "Ref")

        ' Estimate science PSF
        Dim nSciUsed As Integer
        Dim sciFwhm As Double
        Dim sciRecenter As Double
        Dim sciPsf As Double(,) = EstimatePsf(sciSub, sciStarsToUse, psfHalfSize, nSciUsed, sciFwhm, sciRecenter, "Sci")

        ' ── Zogy subtraction ─────────────────────────────────────────────────────
        ' Pass the mask so RunSubtraction zeros border pixels in D and S.
        Dim result As Zogy.SubtractionResult = Zogy.RunSubtraction(
            sciSub, refSub,
            sciPsf, refPsf,
            sigmaScience, sigmaReference,
            Fn, Fr,
            sciMask, Nothing)

        ' ── Score noise scale ────────────────────────────────────────────────────
        ' Compute the clipped RMS of the final score image S (which includes
        ' alignment-error propagation). This is the noise scale the detector
        ' should use — using PlainStd of the blurred science image instead
        ' gives an artificially small sigma and inflated SNR.
        '
        Dim S_median As Double = 0
        ' The median output is discarded. The noise is measured over the same mask that was passed
        ' to the subtraction.
        Dim scoreNoiseScale As Double = ClippedSigma(result.S, sciMask, S_median, 5.0, 2)

        Return New PipelineResult With {
            .D = result.D,
            .S = result.S,
            .Pd = result.Pd,
            .Fd = result.Fd,
            .RefPsfStamp = refPsf,
            .SciPsfStamp = sciPsf,
            .RefPsfFull = result.Pr,
            .SciPsfFull = result.Pn,
            .NRefPsfStars = nRefUsed,
            .NSciPsfStars = nSciUsed,
            .RefMedianFwhm = refFwhm,
            .SciMedianFwhm = sciFwhm,
            .RefRecenterShift = refRecenter,
            .SciRecenterShift = sciRecenter,
            .RefBackground = refSub,
            .SciBackground = sciSub,
            .SciMask = sciMask,
            .SigmaReference = sigmaReference,
            .SigmaScience = sigmaScience,
            .FnUsed = Fn,
            .FrUsed = Fr,
            .ScoreNoiseScale = scoreNoiseScale
        }
    End Function

    ''' <summary>
    ''' Prints comprehensive diagnostics for the pipeline result,
    ''' flagging any values outside expected ranges.
    ''' </summary>
    Public Shared Sub PrintDiagnostics(r As PipelineResult)
        ' ── Recentering shift ─────────────────────────────────────────────────
        ' Shift > 1.5px is actually suspicious unless you have significant
        ' plate-scale differences between ref and sci. Flag but don't call it
        ' necessarily bad — but it's worth watching.
        If r.RefRecenterShift > 1.5 OrElse r.SciRecenterShift > 1.5 Then
        End If

        ' ── PSF stamp peak location ───────────────────────────────────────────
        CheckPsfStamp("Ref PSF stamp", r.RefPsfStamp)
        CheckPsfStamp("Sci PSF stamp", r.SciPsfStamp)
        CheckPsfFull("Ref PSF full", r.RefPsfFull)
        CheckPsfFull("Sci PSF full", r.SciPsfFull)

        ' ── Mask fill fraction ───────────────────────────────────────────────────
        ' A large fill fraction is possible for a heavily vignetted or blacked-out
        ' edge region, but worth flagging so you can verify the science frame
        ' actually has that much border damage.
        If r.SciMask IsNot Nothing Then
            Dim nFilled As Long = 0
            Dim h = r.SciMask.GetLength(0)
            Dim w = r.SciMask.GetLength(1)
            For i = 0 To h - 1
                For j = 0 To w - 1
                    If r.SciMask(i, j) Then nFilled += 1
                Next
            Next
            Dim fillPct = 100.0 * nFilled / (h * w)
            If fillPct > 30 Then
            End If
        End If

        ' ── Score image quick stats (for sanity) ──────────────────────────────
        CheckImageStats("D (difference)", r.D)
        CheckImageStats("S (score)", r.S)

    End Sub

    Private Shared Sub CheckPsfStamp(label As String, psf As Double(,))
        If psf Is Nothing Then Return
        Dim h = psf.GetLength(0)
        Dim w = psf.GetLength(1)
        Dim total As Double = 0
        Dim peak As Double = 0
        Dim peakI As Integer = 0, peakJ As Integer = 0
        For i = 0 To h - 1
            For j = 0 To w - 1
                total += psf(i, j)
                If psf(i, j) > peak Then
                    peak = psf(i, j) : peakI = i : peakJ = j
                End If
            Next
        Next
        ' Peak for a recentered stamp should be within 2px of center
        Dim centerI = h \ 2 : Dim centerJ = w \ 2
        If Math.Abs(peakI - centerI) > 2 OrElse Math.Abs(peakJ - centerJ) > 2 Then
        End If
    End Sub

    Private Shared Sub CheckPsfFull(label As String, psf As Double(,))
        If psf Is Nothing Then Return
        Dim h = psf.GetLength(0)
        Dim w = psf.GetLength(1)
        Dim total As Double = 0
        Dim peak As Double = 0
        Dim peakI As Integer = 0, peakJ As Integer = 0
        For i = 0 To h - 1
            For j = 0 To w - 1
                total += psf(i, j)
                If psf(i, j) > peak Then
                    peak = psf(i, j) : peakI = i : peakJ = j
                End If
            Next
        Next
        ' The full PSF is shifted to place the peak in the corner (0,0)
        If peakI > 3 OrElse peakJ > 3 Then
        End If
    End Sub

    Private Shared Sub CheckImageStats(label As String, img As Double(,))
        If img Is Nothing Then Return
        Dim h = img.GetLength(0)
        Dim w = img.GetLength(1)
        Dim mn As Double = Double.MaxValue
        Dim mx As Double = Double.MinValue
        Dim sum As Double = 0
        Dim sumSq As Double = 0
        ' The pixel count is a Long so that h*w cannot overflow Integer on large frames.
        Dim n As Long = CLng(h) * CLng(w)
        For i = 0 To h - 1
            For j = 0 To w - 1
                Dim v = img(i, j)
                If v < mn Then mn = v
                If v > mx Then mx = v
                sum += v
                sumSq += v * v
            Next
        Next
        Dim mean = sum / n
        ' The one-pass variance is clamped at 0 because rounding can make it slightly negative.
        Dim std = Math.Sqrt(Base.Max(sumSq / n - mean * mean, 0))
    End Sub

    ' ─── Sky statistics ──────────────────────────────────────────────────────
    ''' <summary>
    ''' Estimates the sky median and RMS of an image by iterative sigma-clipping
    ''' around the median. NaN and Infinity pixels are ignored.
    ''' </summary>
    ''' <param name="image">Image to measure.</param>
    ''' <param name="skyMedian">Receives the clipped median.</param>
    ''' <param name="skyRms">Receives the clipped sample standard deviation.</param>
    ''' <param name="nSigmaClip">Sigma threshold for clipping.</param>
    ''' <param name="nIterations">Number of clipping iterations.</param>
    Public Shared Sub EstimateSkyStats(image As Double(,),
                                       ByRef skyMedian As Double,
                                       ByRef skyRms As Double,
                                       Optional nSigmaClip As Double = 3.0,
                                       Optional nIterations As Integer = 3)
        Dim h = image.GetLength(0)
        Dim w = image.GetLength(1)
        Dim vals As New List(Of Double)(h * w)
        For i = 0 To h - 1
            For j = 0 To w - 1
                Dim px As Double = image(i, j)
                If Not Double.IsNaN(px) AndAlso Not Double.IsInfinity(px) Then vals.Add(px)
            Next
        Next

        For iter = 0 To nIterations - 1
            vals.Sort()
            Dim n = vals.Count
            ' Clipping stops with fewer than 10 values, leaving the current set for the final
            ' statistics.
            If n < 10 Then Exit For
            Dim median As Double = If(n Mod 2 = 1, vals(n \ 2), (vals(n \ 2 - 1) + vals(n \ 2)) / 2.0)

            Dim sum As Double = 0.0
            For Each v In vals : sum += (v - median) * (v - median) : Next
            ' Clipping uses the population spread about the median. The reported skyRms uses the
            ' sample (n-1) form.
            Dim std As Double = Math.Sqrt(sum / n)

            Dim lo = median - nSigmaClip * std
            Dim hi = median + nSigmaClip * std
            vals = vals.Where(Function(v) v >= lo AndAlso v <= hi).ToList()
        Next

        Dim count = vals.Count
        ' Fewer than 2 survivors give the fallback median 0 and RMS 1.
        If count < 2 Then
            skyMedian = 0.0
            skyRms = 1.0
        Else
            vals.Sort()
            skyMedian = If(count Mod 2 = 1, vals(count \ 2), (vals(count \ 2 - 1) + vals(count \ 2)) / 2.0)
            Dim sumSq As Double = 0.0
            For Each v In vals : sumSq += (v - skyMedian) * (v - skyMedian) : Next
            skyRms = Math.Sqrt(sumSq / (count - 1))
        End If
    End Sub

    ''' <summary>
    ''' Returns a copy of the image in which NaN and Infinity pixels are
    ''' replaced with the median of all finite pixels.
    ''' </summary>
    Public Shared Function ReplaceFillPixels(image As Double(,)) As Double(,)
        Dim h = image.GetLength(0)
        Dim w = image.GetLength(1)
        Dim vals As New List(Of Double)(h * w)
        For i = 0 To h - 1
            For j = 0 To w - 1
                Dim px As Double = image(i, j)
                If Not Double.IsNaN(px) AndAlso Not Double.IsInfinity(px) Then vals.Add(px)
            Next
        Next

        ' If no finite pixel exists, non-finite pixels are replaced with 0.
        Dim median As Double = 0.0
        If vals.Count > 0 Then
            vals.Sort()
            Dim n = vals.Count
            median = If(n Mod 2 = 1, vals(n \ 2), (vals(n \ 2 - 1) + vals(n \ 2)) / 2.0)
        End If

        Dim result(h - 1, w - 1) As Double
        Parallel.For(0, h, Sub(row As Integer)
                               For col = 0 To w - 1
                                   Dim px As Double = image(row, col)
                                   result(row, col) = If(Double.IsNaN(px) OrElse Double.IsInfinity(px), median, px)
                               Next
                           End Sub)
        Return result
    End Function

    ''' <summary>
    ''' Subtracts a scalar sky background from an image.
    ''' NaN and Infinity pixels in the image are permanently replaced with 0.0.
    ''' NaN propagates through FFTW's DFT (multiply + sum across all outputs),
    ''' so the entire P̂n and P̂r spectra come back as NaN, which blows up every
    ''' pixel of S during phase 2 even at masked positions.  Cleaning the images
    ''' here — before any FFT runs — eliminates that entirely.
    ''' </summary>
    Public Shared Function SubtractBackground(image As Double(,), background As Double) As Double(,)
        Dim w = image.GetLength(0)
        Dim h = image.GetLength(1)
        Dim result(w - 1, h - 1) As Double

        For u = 0 To w - 1
            For v = 0 To h - 1
                Dim val = image(u, v) - background
                ' Kill NaN / Infinity IMMEDIATELY before it touches an FFT
                If Double.IsNaN(val) OrElse Double.IsInfinity(val) Then val = 0.0
                result(u, v) = val
            Next
        Next

        Return result
    End Function

    ' ─── Background subtraction ────────────────────────────────────
    ''' <summary>
    ''' Estimates a median-filter background map from a blurred image.
    ''' Each pixel of the returned map equals the local sky level at that location.
    ''' The median filter naturally suppresses compact stars and removes large
    ''' faint nebulosity and glow, unlike a global median which only captures the
    ''' dominant sky mode.
    ''' </summary>
    ''' <param name="image">Blurred image to estimate background from.</param>
    ''' <param name="boxSize">
    ''' Mesh pixel size.  The image is divided into boxSize×boxSize boxes; each box
    ''' contributes one sigma-clipped median to the mesh, which is then bilinearly
    ''' interpolated back to full resolution.  Should be large enough to average over
    ''' stars (≥ 3× FWHM) but much smaller than the full frame.  Default is 64 px.
    ''' </param>
    ''' <param name="nSigmaClip">Sigma threshold for clipping the histogram before taking the median.</param>
    ''' <param name="nIterations">Number of clipping iterations.</param>
    ''' <returns>2-D background map, same dimensions as <paramref name="image"/>.</returns>
    Public Shared Function EstimateBackground2D(image As Double(,),
                                                Optional boxSize As Integer = 64,
                                                Optional nSigmaClip As Double = 3.0,
                                                Optional nIterations As Integer = 5) As Double(,)
        Dim h = image.GetLength(0)
        Dim w = image.GetLength(1)

        ' ── Step 1: build a coarse mesh of sigma-clipped medians ────────────────
        Dim meshH As Integer = Math.Max(1, CInt(Math.Ceiling(CDbl(h) / boxSize)))
        Dim meshW As Integer = Math.Max(1, CInt(Math.Ceiling(CDbl(w) / boxSize)))
        Dim mesh(meshH - 1, meshW - 1) As Double

        For mi = 0 To meshH - 1
            For mj = 0 To meshW - 1
                Dim i0 = mi * boxSize
                Dim i1 = Math.Min(i0 + boxSize, h) - 1
                Dim j0 = mj * boxSize
                Dim j1 = Math.Min(j0 + boxSize, w) - 1

                Dim vals As New List(Of Double)((i1 - i0 + 1) * (j1 - j0 + 1))
                For i = i0 To i1
                    For j = j0 To j1
                        Dim v = image(i, j)
                        If Not Double.IsNaN(v) AndAlso Not Double.IsInfinity(v) Then vals.Add(v)
                    Next
                Next
                ' A box with no finite pixels gets 0 from SigmaClippedMedian.
                mesh(mi, mj) = SigmaClippedMedian(vals, nSigmaClip, nIterations)
            Next
        Next

        ' ── Step 2: apply a light median filter to the mesh (removes box seams) ─
        Dim smoothMesh = MedianFilterMesh(mesh)

        ' ── Step 3: bilinearly interpolate mesh → full-resolution background map ─
        Dim bg(h - 1, w - 1) As Double

        For i = 0 To h - 1
            ' Fractional mesh-row position
            Dim fy = (CDbl(i) - CDbl(boxSize) / 2.0) / boxSize
            Dim fi0 = CInt(Math.Floor(fy))
            Dim ty = fy - fi0
            Dim mi0 = Math.Min(Math.Max(fi0, 0), meshH - 1)
            Dim mi1 = Math.Min(Math.Max(fi0 + 1, 0), meshH - 1)

            For j = 0 To w - 1
                ' Fractional mesh-column position
                Dim fx = (CDbl(j) - CDbl(boxSize) / 2.0) / boxSize
                Dim fj0 = CInt(Math.Floor(fx))
                Dim tx = fx - fj0
                Dim mj0 = Math.Min(Math.Max(fj0, 0), meshW - 1)
                Dim mj1 = Math.Min(Math.Max(fj0 + 1, 0), meshW - 1)

                ' Bilinear interpolation across the four surrounding mesh cells
                Dim v00 = smoothMesh(mi0, mj0)
                Dim v10 = smoothMesh(mi1, mj0)
                Dim v01 = smoothMesh(mi0, mj1)
                Dim v11 = smoothMesh(mi1, mj1)

                bg(i, j) = v00 * (1.0 - ty) * (1.0 - tx) +
                           v10 * ty * (1.0 - tx) +
                           v01 * (1.0 - ty) * tx +
                           v11 * ty * tx

            Next
        Next

        Return bg
    End Function

    Public Shared Function Subtract(image As Double(,), background As Double(,)) As Double(,)
        Dim w = image.GetLength(0)
        Dim h = image.GetLength(1)
        Dim result(w - 1, h - 1) As Double

        For u = 0 To w - 1
            For v = 0 To h - 1
                Dim val = image(u, v) - background(u, v)
                ' Kill NaN / Infinity IMMEDIATELY before it touches an FFT
                If Double.IsNaN(val) OrElse Double.IsInfinity(val) Then val = 0.0
                result(u, v) = val
            Next
        Next

        Return result
    End Function

    ''' <summary>
    ''' Estimates and subtracts per-amplifier DC offsets from a raw CMOS image.
    ''' Each quadrant's sigma-clipped median is computed independently and subtracted,
    ''' zeroing the offset while preserving intra-channel gradient structure.
    ''' </summary>
    ''' <param name="image">Raw (unprocessed) image.</param>
    ''' <param name="nQuad0">Number of amplifiers along the first axis (usually 2).</param>
    ''' <param name="nQuad1">Number of amplifiers along the second axis (usually 2).</param>
    ''' <param name="nSigmaClip">Sigma threshold for the sigma-clipping step.</param>
    ''' <param name="nIterations">Number of clipping / recomputation iterations.</param>
    ''' <returns>Image with per-quadrant DC offsets removed.</returns>
    Public Shared Function RemoveAmplifierOffsets(image As Double(,),
                                      Optional nQuad0 As Integer = 2,
                                      Optional nQuad1 As Integer = 2,
                                      Optional nSigmaClip As Double = 3.0,
                                      Optional nIterations As Integer = 5) As Double(,)
        Dim h = image.GetLength(0)
        Dim w = image.GetLength(1)
        Dim result(h - 1, w - 1) As Double

        For q0 = 0 To nQuad0 - 1
            ' The same expression gives both the end of one quadrant and the start of the next, so
            ' the quadrants tile without gaps. CInt rounds halves to even: h = 1001 with two
            ' quadrants splits at row 500.
            Dim i0 = CInt(q0 * h / nQuad0)
            Dim i1 = CInt((q0 + 1) * h / nQuad0) - 1

            For q1 = 0 To nQuad1 - 1
                Dim j0 = CInt(q1 * w / nQuad1)
                Dim j1 = CInt((q1 + 1) * w / nQuad1) - 1

                ' Gather pixel values (sigma-clip happens inside SigmaClippedMedian)
                Dim vals As New List(Of Double)(Math.Max(1, (i1 - i0 + 1) * (j1 - j0 + 1)))
                For i = i0 To i1
                    For j = j0 To j1
                        Dim px = image(i, j)
                        If Not Double.IsNaN(px) AndAlso Not Double.IsInfinity(px) Then vals.Add(px)
                    Next
                Next

                Dim offset As Double = SigmaClippedMedian(vals, nSigmaClip, nIterations)

                ' Subtract DC offset from this quadrant
                For i = i0 To i1
                    For j = j0 To j1
                        ' Non-finite pixels are left out of the offset estimate but still pass
                        ' through here, so they stay NaN or Infinity in the result.
                        result(i, j) = image(i, j) - offset
                    Next
                Next
            Next
        Next

        Return result
    End Function

    ''' <summary>
    ''' Computes a sigma-clipped global median from a flat list of pixel values.
    ''' </summary>
    Private Shared Function SigmaClippedMedian(vals As List(Of Double),
                                              nSigmaClip As Double,
                                              nIterations As Integer) As Double
        If vals Is Nothing OrElse vals.Count = 0 Then Return 0.0
        ' The input list is copied, so the caller's list is neither sorted nor filtered.
        Dim arr As New List(Of Double)(vals)
        Dim median As Double = 0.0

        For iter = 0 To nIterations - 1
            arr.Sort()
            Dim n = arr.Count
            If n = 0 Then Exit For
            ' The returned median comes from the set at the start of the last pass. If the loop
            ' ends by iteration count, the final filtering step does not update it.
            median = If(n Mod 2 = 1, arr(n \ 2), (arr(n \ 2 - 1) + arr(n \ 2)) / 2.0)
            ' Fewer than 8 values, zero spread, or a pass that removes nothing all stop the
            ' clipping early.
            If n < 8 Then Exit For

            ' Compute std inline
            Dim sum = 0.0
            For Each v In arr : sum += (v - median) * (v - median) : Next
            Dim std = Math.Sqrt(sum / n)
            If std <= 0 Then Exit For

            Dim lo = median - nSigmaClip * std
            Dim hi = median + nSigmaClip * std
            Dim filtered = arr.FindAll(Function(v) v >= lo AndAlso v <= hi)
            If filtered.Count = arr.Count Then Exit For
            arr = filtered
        Next

        Return median
    End Function

    ''' <summary>
    ''' Applies a 3×3 median filter to a small mesh of background values.
    ''' Border cells use the available neighbours only.
    ''' </summary>
    Private Shared Function MedianFilterMesh(mesh As Double(,)) As Double(,)
        Dim rows = mesh.GetLength(0)
        Dim cols = mesh.GetLength(1)
        Dim result(rows - 1, cols - 1) As Double

        For i = 0 To rows - 1
            For j = 0 To cols - 1
                ' Collect 3×3 neighbourhood (clipped to array bounds)
                Dim neighbours As New List(Of Double)(9)
                For di = -1 To 1
                    For dj = -1 To 1
                        Dim ni = i + di
                        Dim nj = j + dj
                        If ni >= 0 AndAlso ni < rows AndAlso nj >= 0 AndAlso nj < cols Then
                            neighbours.Add(mesh(ni, nj))
                        End If
                    Next
                Next
                neighbours.Sort()
                Dim n = neighbours.Count
                ' Corner cells have 4 neighbours and edge cells have 6. With an even count, the
                ' median is the mean of the two middle values.
                result(i, j) = If(n Mod 2 = 1, neighbours(n \ 2), (neighbours(n \ 2 - 1) + neighbours(n \ 2)) / 2.0)
            Next
        Next

        Return result
    End Function

    ' ─── Border-mask builder ──────────────────────────────────────────────────
    ''' <summary>
    ''' Builds a boolean mask where <c>True</c> marks pixels that equal the global
    ''' border-fill constant and must be excluded from all computations.
    ''' PixInsight's alignment over-crops the registered image and fills the border
    ''' with a constant value (almost certainly 0, possibly -1), which looks smooth
    ''' so any noise or spatial-scatter approach misses it entirely.
    ''' When <paramref name="fillValue"/> is supplied as a valid sentinel the method
    ''' flood-fills from the image edges over every pixel that matches it.  When
    ''' fillValue is NaN the method auto-detects the fill value by finding the most
    ''' common value in the outermost rows and columns of the image.
    ''' </summary>
    ''' <param name="rawImage">Image to build the mask from.</param>
    ''' <param name="fillValue">Fill constant to match, or NaN to auto-detect.</param>
    ''' <param name="tolerance">Absolute tolerance for fill-value matching (default 1e-10).</param>
    ''' <returns>Boolean mask; True = masked (fill-value) pixel.</returns>
    Public Shared Function BuildBorderMask(rawImage As Double(,),
                                            Optional fillValue As Double = Double.NaN,
                                            Optional tolerance As Double = 1.0E-10) As Boolean(,)
        Dim w As Integer = rawImage.GetLength(0)
        Dim h As Integer = rawImage.GetLength(1)
        Dim mask(w - 1, h - 1) As Boolean

        ' Auto-detect fill value from the border ring if not supplied
        If Double.IsNaN(fillValue) Then
            ' Keys are exact Double values, so values that differ only by rounding are counted
            ' separately. The tolerance applies only during the flood fill.
            Dim valueCount As New Dictionary(Of Double, Integer)()
            ' NaN and Infinity are never candidates for the fill value, so a border filled with
            ' non-finite values gives an empty mask.
            Dim addV = Sub(v As Double)
                           If Not Double.IsNaN(v) AndAlso Not Double.IsInfinity(v) Then
                               Dim c As Integer
                               valueCount(v) = If(valueCount.TryGetValue(v, c), c, 0) + 1
                           End If
                       End Sub
            For i = 0 To w - 1
                addV(rawImage(i, 0))
                addV(rawImage(i, h - 1))
            Next
            For j = 0 To h - 1
                addV(rawImage(0, j))
                addV(rawImage(w - 1, j))
            Next
            ' Returning the all-False mask means "no border fill". Callers then treat every pixel
            ' as real data.
            If valueCount.Count = 0 Then Return mask
            ' The dominant constant value in the border ring is the fill
            Dim ringPerim As Integer = 2 * (w + h)
            ' Corner pixels are added twice, once from each side, and ringPerim is the matching
            ' 2*(w+h). Example: a 1000×800 image gives 3600 ring samples, so the top value needs
            ' at least 180 hits to count as fill.
            Dim maxCount As Integer = valueCount.OrderByDescending(Function(kv) kv.Value).First().Value
            If maxCount < 0.05 * ringPerim Then
                ' No dominant constant — no fill region
                Return mask
            End If
            ' Among values with equal counts, the stable sort picks the one first seen in the
            ' ring.
            fillValue = valueCount.OrderByDescending(Function(kv) kv.Value).First().Key
        End If

        ' Flood-fill from the image border for contiguous fill region
        Dim queue As New Queue(Of (Integer, Integer))()
        ' A pixel is marked before it is enqueued, so each pixel enters the queue at most once.
        ' The fill only spreads 4-connected from the edge. Interior pixels that happen to equal
        ' the fill value stay unmasked.
        Dim tryPush = Sub(c As Integer, r As Integer)
                          If c >= 0 AndAlso c < w AndAlso r >= 0 AndAlso r < h AndAlso
                             Not mask(c, r) AndAlso Math.Abs(rawImage(c, r) - fillValue) <= tolerance Then
                              mask(c, r) = True
                              queue.Enqueue((c, r))
                          End If
                      End Sub

        For i = 0 To w - 1
            tryPush(i, 0)
            tryPush(i, h - 1)
        Next
        For j = 0 To h - 1
            tryPush(0, j)
            tryPush(w - 1, j)
        Next

        Do While queue.Count > 0
            Dim item = queue.Dequeue()
            Dim c As Integer = item.Item1
            Dim r As Integer = item.Item2
            tryPush(c - 1, r) : tryPush(c + 1, r)
            tryPush(c, r - 1) : tryPush(c, r + 1)
        Loop

        Return mask
    End Function

    ''' <summary>Bilinearly samples image at fractional (x,y); returns 0 outside the grid.</summary>
    Private Shared Function BilinearSample(img As Double(,), x As Double, y As Double) As Double
        Dim w = img.GetLength(0)
        Dim h = img.GetLength(1)
        Dim ix = CInt(Math.Floor(x))
        Dim iy = CInt(Math.Floor(y))
        Dim ix1 = ix + 1
        Dim iy1 = iy + 1
        ' The point is rejected unless all four neighbours exist. An x exactly on the last index
        ' returns 0 because ix+1 would be out of range.
        If ix < 0 OrElse iy < 0 OrElse ix1 >= w OrElse iy1 >= h Then
            Return 0.0
        End If
        Dim tx = x - ix
        Dim ty = y - iy
        Return img(ix, iy) * (1 - tx) * (1 - ty) +
               img(ix1, iy) * tx * (1 - ty) +
               img(ix, iy1) * (1 - tx) * ty +
               img(ix1, iy1) * tx * ty
    End Function


    ''' <summary>
    ''' Estimates an empirical PSF by recentering, bilinear interpolation, and averaging.
    ''' Returns a square stamp of size (2*halfSize+1)^2 that sums to 1.
    ''' The average recentering shift is reported, and extraction samples the image
    ''' at a shifted continuous centre (not an integer index).
    ''' </summary>
    Public Shared Function EstimatePsf(image As Double(,), stars As List(Of SExSource),
                                        halfSize As Integer,
                                        ByRef nUsed As Integer,
                                        ByRef medianFwhm As Double,
                                        ByRef meanRecenterShift As Double,
                                        Optional label As String = "PSF") As Double(,)
        Dim w = image.GetLength(0)
        Dim h = image.GetLength(1)
        ' Example: halfSize = 10 gives a 21×21 stamp with its centre at index 10.
        Dim size = 2 * halfSize + 1

        Dim psf(size - 1, size - 1) As Double
        nUsed = 0
        Dim fwhms As New List(Of Double)
        ' Recentering shift distribution for diagnostics
        Dim shifts As New List(Of Double)
        ' ── Pass 1: find flux-weighted centroid near the hard peak ────────────
        ' We search for the peak pixel itself, then compute the flux-weighted
        ' centroid of a small window around it. This gives a *continuous* centre
        ' that we use for interpolated extraction in Pass 2.
        Dim recentWindow = Math.Min(3, halfSize - 1)  ' ±3 px peak search

        For Each star In stars
            ' SExtractor positions are 1-based, hence the -1 before rounding. X_IMAGE indexes the
            ' first array dimension, as in DetectCandidates.
            Dim ix = CInt(Math.Round(star.X_IMAGE - 1))
            Dim iy = CInt(Math.Round(star.Y_IMAGE - 1))

            ' Safety gate: need full original stamp room for centroid window
            If ix - halfSize < 0 OrElse ix + halfSize >= w Then Continue For
            If iy - halfSize < 0 OrElse iy + halfSize >= h Then Continue For

            ' ── Hard-recenter: search for true peak pixel ──────────────────────
            Dim localMax As Double = Double.MinValue
            Dim peakI As Integer = ix, peakJ As Integer = iy
            For di = -recentWindow To recentWindow
                For dj = -recentWindow To recentWindow
                    Dim vi = ix + di, vj = iy + dj
                    Dim v = image(vi, vj)
                    If v > localMax Then localMax = v : peakI = vi : peakJ = vj
                Next
            Next
            Dim ddi = peakI - ix, ddj = peakJ - iy
            ' The shift is recorded before the later gates. Stars rejected after this point still
            ' count toward meanRecenterShift.
            shifts.Add(Math.Sqrt(ddi * ddi + ddj * ddj))

            ' ── Soft recenter: flux-weighted centroid in ±centroid window ───────
            ' Use the hard-recentered peak as the anchor.
            ix = peakI
            iy = peakJ

            ' Safety gate: need room for the stamp around the recentered peak
            If ix - halfSize < 0 OrElse ix + halfSize >= w Then Continue For
            If iy - halfSize < 0 OrElse iy + halfSize >= h Then Continue For

            ' Reject stars whose stamp corners touch the fill border -- a corner
            ' pixel at the fill value (zero) means the stamp reaches into the
            ' mask constant, not real data.
            Dim cornersOk As Boolean = True
            For Each di In {-halfSize, halfSize}
                For Each dj In {-halfSize, halfSize}
                    ' A stamp is rejected when any of its four corners is within 1e-10 of zero. A
                    ' single exactly-zero corner is enough.
                    If Math.Abs(image(ix + di, iy + dj)) < 1.0E-10 Then cornersOk = False
                Next
            Next
            If Not cornersOk Then Continue For

            Dim cw = Math.Min(3, halfSize)   ' centroid window clamped to halfSize
            Dim localMin As Double = Double.MaxValue
            For di = -cw To cw
                For dj = -cw To cw
                    localMin = Math.Min(localMin, image(ix + di, iy + dj))
                Next
            Next
            Dim sumFlux As Double = 0, sumX As Double = 0, sumY As Double = 0
            For di = -cw To cw
                For dj = -cw To cw
                    ' Subtracting the window minimum keeps every weight non-negative. The minimum
                    ' pixel itself gets zero weight. A perfectly flat window gives sumFlux = 0 and
                    ' the star is skipped.
                    Dim resid As Double = image(ix + di, iy + dj) - localMin
                    If resid > 0 Then
                        sumFlux += resid
                        sumX += resid * (ix + di)
                        sumY += resid * (iy + dj)
                    End If
                Next
            Next
            If sumFlux <= 0 Then Continue For
            Dim cx As Double = sumX / sumFlux     ' continuous centroid x
            Dim cy As Double = sumY / sumFlux     ' continuous centroid y

            ' ── Pass 2: bilinear extraction from the interpolated surface ───────
            ' We extract a size×size stamp centred on the continuous centroid (cx,cy).
            Dim starStamp2(size - 1, size - 1) As Double
            Dim stampSum As Double = 0
            For di = 0 To size - 1
                For dj = 0 To size - 1
                    Dim srcX As Double = cx + CDbl(di - halfSize)
                    Dim srcY As Double = cy + CDbl(dj - halfSize)
                    Dim pv = BilinearSample(image, srcX, srcY)
                    ' Negative samples are clipped to 0. Samples whose bilinear neighbours fall
                    ' outside the image come back as 0 from BilinearSample.
                    starStamp2(di, dj) = Math.Max(pv, 0.0)
                    stampSum += starStamp2(di, dj)
                Next
            Next

            If stampSum <= 0 Then Continue For

            For di = 0 To size - 1
                For dj = 0 To size - 1
                    ' Each stamp is normalised to unit sum before it is accumulated, so a bright
                    ' star carries the same weight as a faint one.
                    psf(di, dj) += starStamp2(di, dj) / stampSum
                Next
            Next
            fwhms.Add(star.FWHM_IMAGE)
            nUsed += 1
        Next

        If nUsed = 0 Then
            Throw New InvalidOperationException("No usable PSF stars after stamp extraction. " &
                "Check star positions match the image and psfHalfSize is sensible.")
        End If

        ' ── Final average + renormalise ───────────────────────────────────────
        Dim totalFlux As Double = 0
        For i = 0 To size - 1
            For j = 0 To size - 1
                psf(i, j) /= nUsed
                totalFlux += psf(i, j)
            Next
        Next
        ' The average of unit-sum stamps already sums to about 1. This second normalisation only
        ' corrects rounding drift.
        If totalFlux > 0 Then
            For i = 0 To size - 1
                For j = 0 To size - 1
                    psf(i, j) /= totalFlux
                Next
            Next
        End If

        ' ── Diagnostics ─────────────────────────────────────────────────────────
        Dim fwhmArr = fwhms.OrderBy(Function(v) v).ToArray()
        Dim fCount = fwhmArr.Length
        ' fwhms gains an entry only for used stars, and nUsed = 0 has already thrown. The median
        ' therefore always has at least one value.
        medianFwhm = If(fCount Mod 2 = 1, fwhmArr(fCount \ 2), (fwhmArr(fCount \ 2 - 1) + fwhmArr(fCount \ 2)) / 2)

        meanRecenterShift = 0
        If shifts.Count > 0 Then
            meanRecenterShift = shifts.Average()
            Dim maxShift = shifts.Max()
            If meanRecenterShift > 1.5 Then
            End If
        End If

        Return psf
    End Function

    ' ─── Detection helpers ───────────────────────────────────────────────────────

    ''' <summary>
    ''' Plain standard deviation of all pixels that pass <paramref name="mask"/>
    ''' (no sigma clipping). Writes the mean to <paramref name="medianOut"/>.
    ''' Returns 1.0 as a safe fallback when the masked region is too small.
    ''' </summary>
    Public Shared Function PlainStd(image As Double(,),
                                    mask As Boolean(,),
                                    ByRef medianOut As Double) As Double

        Dim w = image.GetLength(0)
        Dim h = image.GetLength(1)
        Dim sum As Double = 0.0
        Dim sumSq As Double = 0.0
        Dim n As Long = 0

        For i = 0 To w - 1
            For j = 0 To h - 1
                If mask IsNot Nothing AndAlso mask(i, j) Then Continue For
                Dim v As Double = image(i, j)
                If Double.IsNaN(v) OrElse Double.IsInfinity(v) Then Continue For
                sum += v : sumSq += v * v : n += 1
            Next
        Next

        ' Fewer than 10 usable pixels give sigma 1 and mean 0. Otherwise this is the population
        ' standard deviation, and medianOut receives the mean.
        If n < 10 Then
            medianOut = 0.0 : Return 1.0
        End If
        Dim mean As Double = sum / n
        medianOut = mean
        ' The one-pass variance can come out slightly negative from rounding, so it is clamped at
        ' 0.
        Return Math.Sqrt(Math.Max(sumSq / n - mean * mean, 0.0))
    End Function

    ''' <summary>
    ''' Noise estimate via one pass of sigma-clipping around the mean.
    ''' Falls back to the unclipped standard deviation when fewer than 10 pixels
    ''' survive the clip or the clipped value is below half of it.
    ''' Writes the mean that belongs to the returned sigma to <paramref name="medianOut"/>.
    ''' </summary>
    Public Shared Function ClippedSigma(image As Double(,),
                                        mask As Boolean(,),
                                        ByRef medianOut As Double,
                                        Optional clipSigma As Double = 5.0,
                                        Optional nIterations As Integer = 2) As Double

        Dim w = image.GetLength(0)
        Dim h = image.GetLength(1)

        ' ── Collect good pixel values ─────────────────────────────────────────
        Dim vals As New List(Of Double)(w * h)
        For i = 0 To w - 1
            For j = 0 To h - 1
                If mask IsNot Nothing AndAlso mask(i, j) Then Continue For
                Dim v As Double = image(i, j)
                If Double.IsNaN(v) OrElse Double.IsInfinity(v) Then Continue For
                vals.Add(v)
            Next
        Next

        If vals.Count < 10 Then
            medianOut = 0.0 : Return 1.0
        End If

        ' ── Sigma clipping around the mean ────────────────────────────────────
        Dim curMean As Double = 0.0
        For Each v In vals : curMean += v : Next
        curMean /= vals.Count

        Dim curSigma As Double = 0.0
        For Each v In vals : curSigma += (v - curMean) * (v - curMean) : Next
        curSigma = Math.Sqrt(curSigma / vals.Count)

        medianOut = curMean
        ' A constant image returns 0 here, not the 1.0 fallback. DetectCandidates replaces a
        ' non-positive sigma with 1.0.
        If curSigma <= 0.0 Then Return curSigma

        Dim lo = curMean - clipSigma * curSigma
        Dim hi = curMean + clipSigma * curSigma
        Dim loSum As Double = 0.0, hiSum As Double = 0.0
        Dim nGood As Long = 0
        ' Only one clipping pass is made, whatever nIterations is.
        For Each v In vals
            If v >= lo AndAlso v <= hi Then
                loSum += v : hiSum += v * v : nGood += 1
            End If
        Next
        If nGood < 10 Then Return curSigma

        Dim meanLo As Double = loSum / nGood
        Dim varLo As Double = Math.Max(hiSum / nGood - meanLo * meanLo, 0.0)
        Dim sigmaClipped As Double = Math.Sqrt(varLo)

        ' Only accept the clipped-sigma if it is at least 50% of the full sigma.
        ' Protects against images where the noise is genuinely non-Gaussian
        ' (e.g. very low sigma vs large range of values).
        If sigmaClipped < 0.5 * curSigma Then
            Return curSigma
        End If
        ' medianOut holds a mean, not a median, despite its name.
        medianOut = meanLo
        Return sigmaClipped

    End Function

    ' ─── Main candidate detector ─────────────────────────────────────────────────

    ''' <summary>
    ''' Finds transient candidates in score image S: local peaks above
    ''' baseline + nSigma × noise, vetoed near the mask, as dipoles, and near
    ''' reference stars. Returns at most <paramref name="maxCandidates"/> sorted by SNR.
    ''' </summary>
    Public Shared Function DetectCandidates(scoreImage As Double(,),
                                             Optional mask As Boolean(,) = Nothing,
                                             Optional nSigma As Double = 5.0,
                                             Optional borderMargin As Integer = 8,
                                             Optional edgeMargin As Integer = 6,
                                             Optional peakWindow As Integer = 2,
                                             Optional dipoleRadius As Integer = 4,
                                             Optional dipoleRatio As Double = 0.4,
                                             Optional refSources As List(Of SExSource) = Nothing,
                                             Optional starMatchRadius As Double = 5.0,
                                             Optional maxCandidates As Integer = 200) As DetectionResult

        Dim w = scoreImage.GetLength(0)
        Dim h = scoreImage.GetLength(1)

        ' ── Noise estimated ─────────────────────────────────────────────────────
        Dim plainMedian As Double = 0.0
        Dim plainSigma As Double = PlainStd(scoreImage, mask, plainMedian)
        Dim clipMedian As Double = 0.0
        Dim clippedSig As Double = ClippedSigma(scoreImage, mask, clipMedian, 5.0, 2)

        ' The clipped sigma is floored at 80% of the plain sigma so clipping cannot shrink the
        ' noise too far. With plain 2.0 and clipped 1.2, robustSigma is 1.6.
        Dim robustSigma As Double = Math.Max(clippedSig, plainSigma * 0.8)
        If robustSigma <= 0 Then robustSigma = 1.0

        Dim baseline As Double = clipMedian
        ' Example: with baseline 0.1, robustSigma 1.6 and nSigma 5, the threshold is 0.1 + 8.0 =
        ' 8.1.
        Dim threshold As Double = baseline + nSigma * robustSigma

        ' ── Sweep for peak pixels ───────────────────────────────────────────────
        Dim candidates As New List(Of Detection)
        Dim nBorder As Integer = 0
        Dim nDipole As Integer = 0
        Dim nStar As Integer = 0

        ' Rule: edgeMargin must be at least peakWindow and at least dipoleRadius. Neither
        ' neighbourhood loop checks bounds, so a smaller margin indexes outside the array. The
        ' defaults are 6 ≥ 2 and 6 ≥ 4.
        For i = edgeMargin To w - 1 - edgeMargin
            For j = edgeMargin To h - 1 - edgeMargin
                Dim v = scoreImage(i, j)
                If Double.IsNaN(v) OrElse Double.IsInfinity(v) Then Continue For
                If v <= threshold Then Continue For

                ' ── Local peak check ───────────────────────────────────────────────
                Dim isLocalPeak = True
                For di = -peakWindow To peakWindow
                    For dj = -peakWindow To peakWindow
                        ' Only a strictly greater neighbour disqualifies a pixel. On a flat-topped
                        ' peak, every tied pixel above threshold counts as a peak, so one source
                        ' can give several candidates.
                        If scoreImage(i + di, j + dj) > v Then isLocalPeak = False : Exit For
                    Next
                    If Not isLocalPeak Then Exit For
                Next
                If Not isLocalPeak Then Continue For

                ' ── Border veto ─────────────────────────────────────────────────────
                If mask IsNot Nothing AndAlso NearMask(mask, i, j, borderMargin) Then
                    nBorder += 1 : Continue For
                End If

                ' ── Dipole veto ─────────────────────────────────────────────────────
                Dim minNearby As Double = Double.MaxValue
                For di = -dipoleRadius To dipoleRadius
                    For dj = -dipoleRadius To dipoleRadius
                        Dim sv As Double = scoreImage(i + di, j + dj)
                        If sv < minNearby Then minNearby = sv
                    Next
                Next
                ' The dipole test compares the deepest pixel within dipoleRadius against the peak.
                ' With v = 10 and dipoleRatio = 0.4, the peak is rejected if any pixel in the box
                ' is below -4. The box may include masked pixels.
                If minNearby < -dipoleRatio * v Then
                    nDipole += 1 : Continue For
                End If

                ' ── Reference star veto ───────────────────────────────────────────
                If refSources IsNot Nothing AndAlso NearRefStar(refSources, i, j, starMatchRadius) Then
                    nStar += 1 : Continue For
                End If

                candidates.Add(New Detection With {
                    .Col = i, .Row = j,
                    .X_IMAGE = i + 1, .Y_IMAGE = j + 1,
                    .PeakS = v,
                    .Snr = (v - baseline) / robustSigma,
                    .MinNearby = minNearby})
            Next
        Next

        ' Truncation to maxCandidates happens after all vetoes, so the rejection counts are
        ' unaffected by the cap.
        candidates = candidates.OrderByDescending(Function(c) c.Snr).Take(maxCandidates).ToList()

        Return New DetectionResult With {
            .Candidates = candidates, .RobustSigma = robustSigma, .Threshold = threshold,
            .NRejectedBorder = nBorder, .NRejectedDipole = nDipole, .NRejectedStar = nStar}
    End Function

    ''' <summary>Prints the top <paramref name="topN"/> candidates.</summary>
    Public Shared Sub PrintDetections(d As DetectionResult, Optional topN As Integer = 20)
        Dim n = Math.Min(topN, d.Candidates.Count)
        For i = 0 To n - 1
            Dim c = d.Candidates(i)
        Next
    End Sub

    ''' <summary>Returns True if (col,row) is within <paramref name="margin"/> pixels of the mask.</summary>
    Private Shared Function NearMask(mask As Boolean(,), i As Integer, j As Integer,
                                      margin As Integer) As Boolean
        Dim w = mask.GetLength(0)
        Dim h = mask.GetLength(1)
        For di = -margin To margin
            Dim ci = i + di
            ' Positions outside the array count as masked. When a mask is given, every peak within
            ' borderMargin of the image edge is vetoed, even if no mask pixel is set there.
            If ci < 0 OrElse ci >= w Then Return True
            For dj = -margin To margin
                Dim cj = j + dj
                If cj < 0 OrElse cj >= h Then Return True
                If mask(ci, cj) Then Return True
            Next
        Next
        Return False
    End Function

    ''' <summary>Returns True if (i0,i1) is within <paramref name="radius"/> of any reference star.</summary>
    Private Shared Function NearRefStar(refs As List(Of SExSource),
                                         i0 As Integer, i1 As Integer,
                                         radius As Double) As Boolean
        Dim r2 = radius * radius
        For Each s In refs
            ' Catalogue positions are 1-based, hence the -1. The comparison is inclusive, so a
            ' star exactly at radius still matches. Every reference source is scanned for every
            ' surviving peak.
            Dim di = s.X_IMAGE - 1 - i0
            Dim dj = s.Y_IMAGE - 1 - i1
            If di * di + dj * dj <= r2 Then Return True
        Next
        Return False
    End Function

    Private Shared Function MedianOf(xs As List(Of Double)) As Double
        If xs Is Nothing OrElse xs.Count = 0 Then Return 0.0
        Dim arr = xs.ToArray()
        Array.Sort(arr)
        Dim n = arr.Length
        Return If(n Mod 2 = 1, arr(n \ 2), (arr(n \ 2 - 1) + arr(n \ 2)) / 2)
    End Function


End Class
