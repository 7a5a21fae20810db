Option Strict On
Option Explicit On
Option Infer Off

Imports System.Numerics

''' <summary>
''' FFT-based optimal image subtraction per Zackay, Ofek & Gal-Yam 2016 (ZOGY).
''' Fn and Fr are the gain ratios from the catalog-ratio calibration (G_n / G_r).
''' </summary>
Public Class Zogy

    ''' <summary>Result of the ZOGY subtraction.</summary>
    Public Class SubtractionResult
        ''' <summary>Non-point-source subtraction image  (D).</summary>
        Public D(,)  As Double
        ''' <summary>Point-source subtraction image  (S / Fd).</summary>
        Public S(,)  As Double
        ''' <summary>Measurement kernel Pd.</summary>
        Public Pd(,) As Double
        ''' <summary>Flux normalisation scalar Fd.</summary>
        Public Fd    As Double
        ''' <summary>Science image PSF (centred at corner origin, for diagnostics).</summary>
        Public Pn(,) As Double
        ''' <summary>Reference image PSF (centred at corner origin, for diagnostics).</summary>
        Public Pr(,) As Double
    End Class


    ''' <summary>
    ''' Performs the ZOGY image subtraction using generic Double arrays.
    ''' Inputs must be in standard column-major layout: arr[x, y] where x is
    ''' the right-to-left (RA-decreasing) axis and y is the bottom-to-top
    ''' (Dec-increasing) axis.  Column-major here means [column, row] = [RA,
    ''' Dec] — the same layout used by CCDImage.ImageData.
    ''' </summary>
    ''' <param name="science">Pre-registered science image (source of truth for dimensions).</param>
    ''' <param name="reference">Pre-registered reference image.</param>
    ''' <param name="sciencePsfStamp">Science PSF model image.</param>
    ''' <param name="referencePsfStamp">Reference PSF model image.</param>
    ''' <param name="sigmaScience">Photon noise of the science image.</param>
    ''' <param name="sigmaReference">Photon noise of the reference image.</param>
    ''' <param name="Fn">Gain ratio G_n/G_r from catalog calibration (default 1.0).</param>
    ''' <param name="Fr">Reference gain ratio (default 1.0).</param>
    ''' <param name="scienceMask">Optional bad-pixel mask (True = masked).</param>
    ''' <param name="referenceMask">Optional bad-pixel mask (True = masked).</param>
    Public Shared Function RunSubtraction(
            science As Double(,), reference As Double(,),
            sciencePsfStamp As Double(,), referencePsfStamp As Double(,),
            sigmaScience As Double, sigmaReference As Double,
            Optional Fn As Double = 1.0, Optional Fr As Double = 1.0,
            Optional scienceMask As Boolean(,) = Nothing,
            Optional referenceMask As Boolean(,) = Nothing) As SubtractionResult

        ' Every output image is cropped back to W×H, so the science size fixes the result size.
        ' The reference and any mask are copied into the padded fW×fH grid and must not exceed it.
        Dim W As Integer = science.GetLength(0)
        Dim H As Integer = science.GetLength(1)

        ' 1. Zero-pad to next power of 2 for FFT
        Dim fW As Integer = NextPow2(W)
        ' FFT1D only handles power-of-two lengths, so each axis is padded up on its own. For
        ' example, a 1000×600 image becomes a 1024×1024 grid.
        Dim fH As Integer = NextPow2(H)

        ' Corner-origin PSFs and bad-pixel cleaning
        Dim pnCorner(,) As Double = CentreToCorner(sciencePsfStamp, fW, fH)
        ' Moving the PSF peak to index [0,0] keeps D and S from being shifted by the peak's offset
        ' within the stamp.
        Dim prCorner(,) As Double = CentreToCorner(referencePsfStamp, fW, fH)
        ' A single NaN or Infinity would spread through every frequency bin and so through every
        ' output pixel. That is why cleaning must come before FFT2D.
        Dim scienceClean(,) As Double = CleanImage(science, scienceMask)
        Dim referenceClean(,) As Double = CleanImage(reference, referenceMask)

        ' 2. FFT of each image and PSF
        Dim scienceFreq(,) As Complex = FFT2D(scienceClean, fW, fH)
        Dim referenceFreq(,) As Complex = FFT2D(referenceClean, fW, fH)
        Dim pnFreq(,) As Complex = FFT2D(pnCorner, fW, fH)
        Dim prFreq(,) As Complex = FFT2D(prCorner, fW, fH)

        Dim sigN2 As Double = sigmaScience * sigmaScience
        Dim sigR2 As Double = sigmaReference * sigmaReference
        Dim Fn2 As Double = Fn * Fn
        Dim Fr2 As Double = Fr * Fr

        ' 3. Denominator: σ_ref²·Fn²·|Pn_hat|² + σ_sci²·Fr²·|Pr_hat|²
        Dim denom(,) As Double = New Double(fW - 1, fH - 1) {}
        ' denom is real and non-negative at every frequency, because it is a weighted sum of
        ' squared magnitudes.
        For i As Integer = 0 To fW - 1
            For j As Integer = 0 To fH - 1
                Dim pn2 As Double = pnFreq(i, j).Real * pnFreq(i, j).Real + pnFreq(i, j).Imaginary * pnFreq(i, j).Imaginary
                Dim pr2 As Double = prFreq(i, j).Real * prFreq(i, j).Real + prFreq(i, j).Imaginary * prFreq(i, j).Imaginary
                denom(i, j) = sigR2 * Fn2 * pn2 + sigN2 * Fr2 * pr2
            Next
        Next

        ' Guard against zero denominator
        For i As Integer = 0 To fW - 1
            For j As Integer = 0 To fH - 1
                ' Where both PSF transforms are zero, this floor keeps the divisions in steps 4, 6
                ' and 7 finite.
                If denom(i, j) < 1.0E-30 Then denom(i, j) = 1.0E-30
            Next
        Next

        ' 4. Non-point-source D: D_hat = [I_hat·Pr_hat·Fr - I_r_hat·Pn_hat·Fn] / denom^0.5
        Dim dFreq(,) As Complex = New Complex(fW - 1, fH - 1) {}
        For i As Integer = 0 To fW - 1
            For j As Integer = 0 To fH - 1
                Dim numer As Complex = scienceFreq(i, j) * prFreq(i, j) * Fr - referenceFreq(i, j) * pnFreq(i, j) * Fn
                ' This repeats the floor above, so sqrtDenom is never below 1e-15.
                Dim sqrtDenom As Double = Math.Sqrt(Max(denom(i, j), 1.0E-30))
                dFreq(i, j) = numer / sqrtDenom
            Next
        Next
        ' The inputs and both PSFs are real, so the spectrum is conjugate-symmetric. The imaginary
        ' part left after the inverse is only rounding and is dropped.
        Dim DImage(,) As Double = CropToSize(RealPart(IFFT2D(dFreq, fW, fH)), W, H)

        ' 5. Flux scaling: Fd = Fn·Fr / sqrt(σ_sci²·Fr² + σ_ref²·Fn²)
        Dim Fd As Double = Fn * Fr / Math.Sqrt(sigN2 * Fr2 + sigR2 * Fn2)

        ' 6. Measurement kernel Pd_hat = Fn·Fr · Pn_hat · Pr_hat / (denom^0.5 · Fd)
        Dim pdFreq(,) As Complex = New Complex(fW - 1, fH - 1) {}
        For i As Integer = 0 To fW - 1
            For j As Integer = 0 To fH - 1
                Dim sqrtDenom As Double = Math.Sqrt(Max(denom(i, j), 1.0E-30))
                ' Both PSFs sum to 1, so their transforms are 1 at frequency (0,0). That makes
                ' Pd_hat(0,0) exactly 1, so Pd sums to 1 over the padded grid.
                pdFreq(i, j) = (Fn * Fr) * pnFreq(i, j) * prFreq(i, j) / (Fd * sqrtDenom)
            Next
        Next
        Dim PdImage(,) As Double = CropToSize(RealPart(IFFT2D(pdFreq, fW, fH)), W, H)

        ' 7. Point-source S: numerator times conj(Fn·Fr·Pn_hat·Pr_hat), over denom.
        Dim sFreq(,) As Complex = New Complex(fW - 1, fH - 1) {}
        For i As Integer = 0 To fW - 1
            For j As Integer = 0 To fH - 1
                Dim num As Complex = scienceFreq(i, j) * prFreq(i, j) * Fr _
            - referenceFreq(i, j) * pnFreq(i, j) * Fn
                ' Conjugating this product makes S a correlation with the combined PSF. It then
                ' peaks at a source's position instead of shifting it.
                Dim prPhysical As Complex = (Fn * Fr) * pnFreq(i, j) * prFreq(i, j)
                ' The full denom is used here, not its root. This equals D_hat·conj(Fd·Pd_hat), so
                ' S is D correlated with Pd and then scaled by Fd.
                sFreq(i, j) = num * Complex.Conjugate(prPhysical) / denom(i, j)
            Next
        Next
        Dim SImage(,) As Double = CropToSize(RealPart(IFFT2D(sFreq, fW, fH)), W, H)

        ' 8. Normalise S flux
        If Fd > 0.0 Then
            For i As Integer = 0 To W - 1
                For j As Integer = 0 To H - 1
                    SImage(i, j) /= Fd
                Next
            Next
        End If

        ' Pn and Pr are returned at the padded fW×fH size, not cropped.
        Return New SubtractionResult With {
            .D = DImage,
            .S = SImage,
            .Pd = PdImage,
            .Fd = Fd,
            .Pn = pnCorner,
            .Pr = prCorner
        }
    End Function

    ''' <summary>
    ''' Returns the median ratio of science to reference flux summed in circular
    ''' pixel apertures (default 5 px) around the given star positions.
    ''' Returns 1.0 when no star gives a usable ratio.
    ''' </summary>
    ''' <remarks>
    ''' Indexing convention (column-major): arr[x, y] where x is the RA axis
    ''' and y is the Dec axis. (starDim0(i), starDim1(i)) = (RA, Dec) = [column, row].
    ''' </remarks>
    Public Shared Function EstimateGainRatio(science As Double(,), reference As Double(,),
                                              starDim0 As Double(), starDim1 As Double(),
                                              Optional apertureRadius As Integer = 5) As Double
        Dim ratios As New List(Of Double)
        Dim NX As Integer = science.GetLength(0)  ' column count (RA axis)
        Dim NY As Integer = science.GetLength(1)  ' row count (Dec axis)

        For i As Integer = 0 To starDim0.Length - 1
            ' CInt rounds halves to even, so 10.5 gives 10 and 11.5 gives 12.
            Dim ix As Integer = CInt(starDim0(i))   ' column from RA coordinate
            Dim iy As Integer = CInt(starDim1(i))   ' row from Dec coordinate

            ' A star is skipped unless its whole square aperture lies inside the image. This keeps
            ' every index below in range.
            If ix - apertureRadius < 0 OrElse ix + apertureRadius >= NX Then Continue For
            If iy - apertureRadius < 0 OrElse iy + apertureRadius >= NY Then Continue For

            Dim sA As Double = 0.0
            Dim rA As Double = 0.0
            ' With radius 5 the circle test keeps 81 of the 121 pixels in the square.
            Dim r2 As Double = CDbl(apertureRadius * apertureRadius)
            For dx As Integer = -apertureRadius To apertureRadius
                For dy As Integer = -apertureRadius To apertureRadius
                    If dx * dx + dy * dy <= r2 Then
                        sA += science(ix + dx, iy + dy)
                        rA += reference(ix + dx, iy + dy)
                    End If
                Next
            Next

            ' Zero or negative sums would give negative or infinite ratios, so they are skipped. A
            ' NaN pixel fails this test as well.
            If rA > 0.0 AndAlso sA > 0.0 Then
                ratios.Add(sA / rA)
            End If
        Next

        If ratios.Count = 0 Then Return 1.0
        ratios.Sort()
        ' For an even count this takes the upper of the two middle values without averaging. For
        ' example, 4 ratios give index 2.
        Return ratios(ratios.Count \ 2)
    End Function

    '###################################################################
    '                       PRIVATE SUBROUTINES
    '###################################################################

    ''' <summary>Replaces NaN/Infinity/masked pixels with 0 before FFT.</summary>
    Private Shared Function CleanImage(img As Double(,), mask As Boolean(,)) As Double(,)
        Dim nW As Integer = img.GetLength(0)
        Dim nH As Integer = img.GetLength(1)
        Dim result(,) As Double = New Double(nW - 1, nH - 1) {}
        For i As Integer = 0 To nW - 1
            For j As Integer = 0 To nH - 1
                Dim v As Double = img(i, j)
                If Double.IsNaN(v) OrElse Double.IsInfinity(v) Then
                    result(i, j) = 0.0
                ElseIf mask IsNot Nothing AndAlso mask(i, j) Then
                    result(i, j) = 0.0
                Else
                    result(i, j) = v
                End If
            Next
        Next
        Return result
    End Function

    ''' <summary>Crops a padded array back to the original image size.</summary>
    Private Shared Function CropToSize(arr As Double(,), n0 As Integer, n1 As Integer) As Double(,)
        Dim out(,) As Double = New Double(n0 - 1, n1 - 1) {}
        For i As Integer = 0 To n0 - 1
            For j As Integer = 0 To n1 - 1
                ' arr must be at least n0×n1. Only its low-index corner is kept.
                out(i, j) = arr(i, j)
            Next
        Next
        Return out
    End Function

    ''' <summary>2D forward FFT, parallelised over rows then columns.</summary>
    Private Shared Function FFT2D(img As Double(,), fD0 As Integer, fD1 As Integer) As Complex(,)
        Dim nW As Integer = img.GetLength(0)
        Dim nH As Integer = img.GetLength(1)
        ' Cells beyond the image stay zero, which is the padding. An image larger than fD0×fD1
        ' would index out of range.
        Dim data(,) As Complex = New Complex(fD0 - 1, fD1 - 1) {}
        For i As Integer = 0 To nW - 1
            For j As Integer = 0 To nH - 1
                data(i, j) = New Complex(img(i, j), 0.0)
            Next
        Next

        ' Each iteration touches only its own row, and Parallel.For returns only when all rows are
        ' done. The column pass therefore always sees complete row transforms.
        Threading.Tasks.Parallel.For(0, fD0, Sub(i As Integer)
                                                  Dim row(fD1 - 1) As Complex
                                                  For j As Integer = 0 To fD1 - 1 : row(j) = data(i, j) : Next
                                                  FFT1D(row, inverse:=False)
                                                  For j As Integer = 0 To fD1 - 1 : data(i, j) = row(j) : Next
                                              End Sub)
        Threading.Tasks.Parallel.For(0, fD1, Sub(j As Integer)
                                                  Dim col(fD0 - 1) As Complex
                                                  For i As Integer = 0 To fD0 - 1 : col(i) = data(i, j) : Next
                                                  FFT1D(col, inverse:=False)
                                                  For i As Integer = 0 To fD0 - 1 : data(i, j) = col(i) : Next
                                              End Sub)
        Return data
    End Function

    ''' <summary>2D inverse FFT (normalised), parallelised over rows then columns.</summary>
    Private Shared Function IFFT2D(spectrum As Complex(,), fD0 As Integer, fD1 As Integer) As Complex(,)
        Dim data(,) As Complex = New Complex(fD0 - 1, fD1 - 1) {}
        For i As Integer = 0 To fD0 - 1
            For j As Integer = 0 To fD1 - 1
                data(i, j) = spectrum(i, j)
            Next
        Next

        Threading.Tasks.Parallel.For(0, fD0, Sub(i As Integer)
                                                  Dim row(fD1 - 1) As Complex
                                                  For j As Integer = 0 To fD1 - 1 : row(j) = data(i, j) : Next
                                                  FFT1D(row, inverse:=True)
                                                  ' Dividing by fD1 here and by fD0 below gives
                                                  ' 1/(fD0·fD1) overall. A forward transform followed
                                                  ' by this inverse then returns the input.
                                                  For j As Integer = 0 To fD1 - 1 : data(i, j) = row(j) / CDbl(fD1) : Next
                                              End Sub)
        Threading.Tasks.Parallel.For(0, fD1, Sub(j As Integer)
                                                  Dim col(fD0 - 1) As Complex
                                                  For i As Integer = 0 To fD0 - 1 : col(i) = data(i, j) : Next
                                                  FFT1D(col, inverse:=True)
                                                  For i As Integer = 0 To fD0 - 1 : data(i, j) = col(i) / CDbl(fD0) : Next
                                              End Sub)
        Return data
    End Function

    ''' <summary>In-place Cooley-Tukey radix-2 1D FFT.</summary>
    Private Shared Sub FFT1D(data() As Complex, inverse As Boolean)
        ' n must be a power of two. Otherwise the butterflies below read past the end of the
        ' array.
        Dim n As Integer = data.Length
        Dim j As Integer = 0
        For i As Integer = 1 To n - 1
            Dim bit As Integer = n >> 1
            ' This steps j through the bit-reversed counter. With n = 8, i = 1 gives j = 4 and i =
            ' 3 gives j = 6.
            Do While (j And bit) <> 0 : j = j Xor bit : bit >>= 1 : Loop
            j = j Xor bit
            ' Swapping only when i < j exchanges each reversed pair once.
            If i < j Then
                Dim t As Complex = data(i) : data(i) = data(j) : data(j) = t
            End If
        Next

        Dim length As Integer = 2
        Do While length <= n
            ' The forward transform uses the negative exponent and the inverse the positive one.
            ' No scaling happens here; IFFT2D divides afterwards.
            Dim ang As Double = (2.0 * Math.PI / length) * If(inverse, 1.0, -1.0)
            Dim wLen As New Complex(Math.Cos(ang), Math.Sin(ang))
            For i As Integer = 0 To n - 1 Step length
                Dim w As Complex = Complex.One
                For kk As Integer = 0 To length \ 2 - 1
                    Dim u As Complex = data(i + kk)
                    Dim v As Complex = data(i + kk + length \ 2) * w
                    data(i + kk) = u + v
                    data(i + kk + length \ 2) = u - v
                    ' Twiddles come from repeated multiplication, so rounding builds up over
                    ' length/2 steps.
                    w *= wLen
                Next
            Next
            length <<= 1
        Loop
    End Sub

    ''' <summary>Returns the smallest power of 2 that is ≥ n.</summary>
    Private Shared Function NextPow2(n As Integer) As Integer
        Dim p As Integer = 1
        ' n of 1 or less returns 1.
        Do While p < n : p <<= 1 : Loop
        Return p
    End Function

    ''' <summary>Extracts the real part from a complex 2D array.</summary>
    Private Shared Function RealPart(c As Complex(,)) As Double(,)
        Dim nW As Integer = c.GetLength(0)
        Dim nH As Integer = c.GetLength(1)
        Dim out(,) As Double = New Double(nW - 1, nH - 1) {}
        For i As Integer = 0 To nW - 1
            For j As Integer = 0 To nH - 1
                out(i, j) = c(i, j).Real
            Next
        Next
        Return out
    End Function

    ''' <summary>
    ''' Centre-to-corner circular shift of a PSF stamp.
    ''' Scans psfStamp for its maximum to find the PSF peak (not assumed to be
    ''' [W/2, H/2]) and places each stamp pixel at its offset from that peak,
    ''' wrapped onto the target grid.  The result is normalised by the stamp sum.
    ''' </summary>
    Public Shared Function CentreToCorner(psfStamp As Double(,), targetDim0 As Integer, targetDim1 As Integer) As Double(,)
        Dim dim0 As Integer = psfStamp.GetLength(0)
        Dim dim1 As Integer = psfStamp.GetLength(1)

        ' Sum for normalisation
        Dim stampSum As Double = 0.0
        For i As Integer = 0 To dim0 - 1
            For j As Integer = 0 To dim1 - 1
                stampSum += psfStamp(i, j)
            Next
        Next
        ' A stamp summing to about zero is left unnormalised rather than divided by zero.
        If Math.Abs(stampSum) < 1.0E-30 Then stampSum = 1.0

        ' Step 1: scan stamp for its maximum (not assumed to be stamp centre).
        Dim cx As Integer = dim0 \ 2
        Dim cy As Integer = dim1 \ 2  ' initial guess; refined below
        Dim maxX As Integer = cx, maxY As Integer = cy
        Dim maxV As Double = Double.MinValue
        For i As Integer = 0 To dim0 - 1
            For j As Integer = 0 To dim1 - 1
                ' The strict comparison keeps the first maximum in scan order when values tie.
                If psfStamp(i, j) > maxV Then
                    maxV = psfStamp(i, j) : maxX = i : maxY = j
                End If
            Next
        Next
        cx = maxX : cy = maxY

        ' Step 2: circular shift onto the target grid, wrapping at the boundaries.
        Dim corner(,) As Double = New Double(targetDim0 - 1, targetDim1 - 1) {}
        For i As Integer = 0 To dim0 - 1
            For j As Integer = 0 To dim1 - 1
                ' The peak lands at [0,0], and offsets are stored modulo the target size.
                ' For example, with cx = 10 and targetDim0 = 64, i = 11 goes to 1 and i = 9 goes
                ' to 63.
                Dim ix As Integer = ((i - cx) Mod targetDim0 + targetDim0) Mod targetDim0
                Dim iy As Integer = ((j - cy) Mod targetDim1 + targetDim1) Mod targetDim1
                ' The += means stamp pixels that wrap onto the same cell add together. This
                ' happens when the stamp is larger than the target grid.
                corner(ix, iy) += psfStamp(i, j) / stampSum
            Next
        Next
        Return corner
    End Function
End Class
