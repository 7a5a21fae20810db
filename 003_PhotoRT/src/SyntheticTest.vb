''' <summary>
''' Builds reproducible pairs of synthetic star-field images, a reference frame and a science frame,
''' for exercising image subtraction and transient detection. Each public generator draws star
''' positions and log-uniform fluxes from a seeded Random, fills a background, and deposits each
''' star's flux with pixel-integrated Gaussian profiles through AddStar or AddStarImperfect. It then
''' adds noise through GaussianDraw using separately seeded generators. The frames come back through
''' ByRef arrays and the star list is the return value. Arrays are indexed (x, y), with the first
''' dimension nx and the second ny.
''' </summary>
Public Class SyntheticTest

    ''' <summary>
    ''' One source to render: a centre in pixel coordinates, where pixel i spans i-0.5 to i+0.5, a
    ''' total flux and a profile FWHM in pixels.
    ''' </summary>
    Public Structure SynthStar
        Public X As Double
        Public Y As Double
        Public Flux As Double     ' integrated count rate (source electrons)
        Public Fwhm As Double
    End Structure

    ''' <summary>
    ''' Returns the drawn stars and writes two separate arrays with identical contents, so
    ''' subtracting them gives exactly zero, sky noise included.
    ''' </summary>
    Public Shared Function MakeIdenticalFrames(ByRef frameA(,) As Double,
                                               ByRef frameB(,) As Double,
                                               Optional nx As Integer = 1000,
                                               Optional ny As Integer = 1000,
                                               Optional background As Double = 1000,
                                               Optional fwhm As Double = 4.5,
                                               Optional nStars As Integer = 200,
                                               Optional seed As Integer = 12345,
                                               Optional skyNoise As Double = 5) As List(Of SynthStar)
        ' A fixed seed makes the star list repeatable; with the defaults, the same 200 stars come
        ' back on every call.
        Dim rngS As New Random(seed)
        Dim stars As New List(Of SynthStar)
        ' Keeps centres away from the edges so that profiles are not clipped; fwhm 4.5 gives
        ' Ceiling(22.5) = 23, so X lies in [23, 977) for nx = 1000.
        Dim margin = CInt(Math.Ceiling(fwhm * 5))
        For i = 0 To nStars - 1
            Dim s As New SynthStar
            s.X = margin + rngS.NextDouble() * (nx - 2 * margin)
            s.Y = margin + rngS.NextDouble() * (ny - 2 * margin)
            Dim u = rngS.NextDouble()
            ' Log-uniform flux of 2000 * 500^u, spanning 2000 up to nearly 1,000,000; for example,
            ' u = 0.5 gives 2000 * 22.36 ≈ 44,721.
            s.Flux = 2000.0 * Math.Exp(u * Math.Log(500))
            s.Fwhm = fwhm
            stars.Add(s)
        Next
        ' The image is noiseless at this point, so both frames share a single noise realisation
        ' when noise is added below.
        Dim base(,) = RenderStars(nx, ny, background, stars)
        If skyNoise > 0 Then
            ' A second generator, seeded from seed, keeps the noise draws from changing the star
            ' sequence produced by rngS.
            Dim rngN As New Random(seed Xor &H5A5A5A5)
            For x = 0 To nx - 1
                For y = 0 To ny - 1
                    base(x, y) += GaussianDraw(rngN) * skyNoise
                Next
            Next
        End If
        ' Separate copies are required because MakeFramesWithTransient adds a star to frameB only,
        ' which must leave frameA untouched.
        frameA = CloneArray(base)
        frameB = CloneArray(base)
        Return stars
    End Function
    ''' <summary>
    ''' Starts from identical noisy frames and adds one noiseless extra source only to frameSci. Its
    ''' position is returned through transientX and transientY, and it is not included in the
    ''' returned list.
    ''' </summary>
    Public Shared Function MakeFramesWithTransient(ByRef frameRef(,) As Double,
                                                   ByRef frameSci(,) As Double,
                                                   ByRef transientX As Double,
                                                   ByRef transientY As Double,
                                                   Optional nx As Integer = 1000,
                                                   Optional ny As Integer = 1000,
                                                   Optional background As Double = 1000,
                                                   Optional fwhm As Double = 4.5,
                                                   Optional nStars As Integer = 200,
                                                   Optional transientFlux As Double = 50000,
                                                   Optional seed As Integer = 12345) As List(Of SynthStar)
        ' Sky noise is fixed at 5 here, so the pair differs only by the added source.
        Dim stars = MakeIdenticalFrames(frameRef, frameSci, nx, ny, background, fwhm, nStars, seed, 5)
        ' With the default 1000x1000 frame, the source sits at (500, 500), exactly on a pixel
        ' centre.
        transientX = nx * 0.5
        transientY = ny * 0.5
        Dim s As New SynthStar
        s.X = transientX
        s.Y = transientY
        s.Flux = transientFlux
        s.Fwhm = fwhm
        AddStar(frameSci, s)
        Return stars
    End Function
    ''' <summary>
    ''' Produces a pair that differs in more than the nova: slightly different seeing, a small
    ''' sub-pixel shift, per-star ellipticity, and independent shot and read noise in each frame.
    ''' </summary>
    Public Shared Function MakeRealisticPair(ByRef frameRef(,) As Double,
                                             ByRef frameSci(,) As Double,
                                             ByRef novaX As Double,
                                             ByRef novaY As Double,
                                             Optional nx As Integer = 1000,
                                             Optional ny As Integer = 1000,
                                             Optional background As Double = 1200,
                                             Optional fwhm As Double = 4.5,
                                             Optional nStars As Integer = 300,
                                             Optional novaFlux As Double = 6000,
                                             Optional readNoise As Double = 8.0,
                                             Optional gain As Double = 1.5,
                                             Optional regJitter As Double = 0.35,
                                             Optional seeingDelta As Double = 0.06,
                            Optional seed As Integer = 24680,
                            Optional swapAxesForFitsRoundTrip As Boolean = False _
                            ) As List(Of SynthStar)

        ' Every random choice in the rendering draws from rngS in a fixed order: positions and
        ' fluxes, then dx and dy, then one ellipticity per star in each frame, then the nova.
        ' Reordering these calls changes every frame for a given seed.
        Dim rngS As New Random(seed)
        Dim stars As New List(Of SynthStar)
        Dim margin = CInt(Math.Ceiling(fwhm * 5))
        For i = 0 To nStars - 1
            Dim s As New SynthStar
            Dim w1 As Double = margin + rngS.NextDouble() * (nx - 2 * margin)
            Dim w2 As Double = margin + rngS.NextDouble() * (ny - 2 * margin)
            ' The draws are made against nx and ny, then swapped. On a non-square frame, a swapped
            ' X can therefore reach up to ny.
            If swapAxesForFitsRoundTrip Then
                s.X = w2
                s.Y = w1
            Else
                s.X = w1
                s.Y = w2
            End If
            Dim u = rngS.NextDouble()
            ' Log-uniform flux of 1500 * 800^u, ranging from 1500 up to nearly 1,200,000.
            s.Flux = 1500.0 * Math.Exp(u * Math.Log(800))
            s.Fwhm = fwhm
            stars.Add(s)
        Next

        ' The seeing is split around the nominal FWHM; for 4.5 and 0.06, the reference uses 4.365
        ' and the science frame uses 4.635.
        Dim fwhmRef As Double = fwhm * (1.0 - seeingDelta * 0.5)
        Dim fwhmSci As Double = fwhm * (1.0 + seeingDelta * 0.5)
        ' A single shift, uniform within ±regJitter (±0.35 px by default), is applied to every
        ' science-frame source, including the nova.
        Dim dx As Double = (rngS.NextDouble() - 0.5) * 2.0 * regJitter
        Dim dy As Double = (rngS.NextDouble() - 0.5) * 2.0 * regJitter

        Dim img1(,) As Double = New Double(nx - 1, ny - 1) {}
        For i = 0 To nx - 1
            For j = 0 To ny - 1
                img1(i, j) = background
            Next
        Next
        For Each s0 In stars
            ' SynthStar is a structure, so changing s.Fwhm alters only the local copy and leaves
            ' the returned list holding the nominal fwhm.
            Dim s = s0
            s.Fwhm = fwhmRef
            AddStarImperfect(img1, s, rngS)
        Next

        Dim img2(,) As Double = New Double(nx - 1, ny - 1) {}
        For i = 0 To nx - 1
            For j = 0 To ny - 1
                img2(i, j) = background
            Next
        Next
        ' The returned list keeps reference positions; the science-frame positions are these plus
        ' (dx, dy).
        For Each s0 In stars
            Dim s = New SynthStar
            s.X = s0.X + dx
            s.Y = s0.Y + dy
            s.Flux = s0.Flux
            s.Fwhm = fwhmSci
            AddStarImperfect(img2, s, rngS)
        Next

        ' With the defaults the nova is at (420, 580), or at (580, 420) when axes are swapped. The
        ' returned position excludes the jitter that is added when rendering.
        Dim novaXStack As Double = nx * 0.42
        Dim novaYStack As Double = ny * 0.58
        If swapAxesForFitsRoundTrip Then
            novaX = novaYStack
            novaY = novaXStack
        Else
            novaX = novaXStack
            novaY = novaYStack
        End If

        Dim nova As New SynthStar
        nova.X = novaX + dx
        nova.Y = novaY + dy
        nova.Flux = novaFlux
        nova.Fwhm = fwhmSci
        AddStarImperfect(img2, nova, rngS)

        ' Each frame gets its own seeded generator, so the noise is independent between frames yet
        ' repeatable for a given seed.
        AddPoissonReadNoise(img1, gain, readNoise, New Random(seed Xor &H1111))
        AddPoissonReadNoise(img2, gain, readNoise, New Random(seed Xor &H2222))

        frameRef = img1
        frameSci = img2

        Return stars
    End Function

    ''' <summary>
    ''' Renders a pixel-integrated Gaussian that is slightly elongated along x or y, with an axis
    ''' ratio that varies randomly per call within about ±1.5%.
    ''' </summary>
    Private Shared Sub AddStarImperfect(ByVal img(,) As Double, ByVal s As SynthStar, ByVal rng As Random)
        Dim nx As Integer = img.GetLength(0)
        Dim ny As Integer = img.GetLength(1)
        ' Dividing by 2*sqrt(2 ln 2) converts FWHM to sigma; 4.5 gives about 1.911.
        Dim sigCenter As Double = s.Fwhm / 2.354820045
        ' One draw from rng per star, giving ell in (-0.015, 0.015); sigmaX and sigmaY move in
        ' opposite directions.
        Dim ell As Double = 0.015 * (rng.NextDouble() - 0.5) * 2.0
        Dim sigmaX As Double = sigCenter * (1.0 + ell)
        Dim sigmaY As Double = sigCenter * (1.0 - ell)
        ' The box reaches 6 sigma along the wider axis; sigma 1.94 gives Ceiling(11.64) = 12, a
        ' 25x25 window clipped at the image edges.
        Dim radius As Integer = CInt(Math.Ceiling(Max(sigmaX, sigmaY) * 6.0))
        Dim cx As Integer = CInt(Math.Floor(s.X))
        Dim cy As Integer = CInt(Math.Floor(s.Y))
        Dim invX As Double = 1.0 / (sigmaX * Math.Sqrt(2.0))
        Dim invY As Double = 1.0 / (sigmaY * Math.Sqrt(2.0))
        Dim ix, iy As Integer
        For i = -radius To radius
            ix = cx + i
            If ix < 0 OrElse ix >= nx Then Continue For
            ' The erf difference is the fraction of a 1-D normal falling within this pixel's
            ' extent. The product of the x and y fractions therefore sums to nearly the full flux
            ' over the window.
            Dim integralX As Double = 0.5 * (Erf((ix + 0.5 - s.X) * invX) - Erf((ix - 0.5 - s.X) * invX))
            For j = -radius To radius
                iy = cy + j
                If iy < 0 OrElse iy >= ny Then Continue For
                Dim integralY As Double = 0.5 * (Erf((iy + 0.5 - s.Y) * invY) - Erf((iy - 0.5 - s.Y) * invY))
                img(ix, iy) += s.Flux * integralX * integralY
            Next
        Next
    End Sub
    ''' <summary>
    ''' Adds Gaussian-approximated shot noise, with variance taken from the pixel value times gain,
    ''' plus read noise applied directly in image units.
    ''' </summary>
    Private Shared Sub AddPoissonReadNoise(ByVal img(,) As Double, ByVal gain As Double, ByVal readNoise As Double, ByVal rng As Random)
        Dim nx As Integer = img.GetLength(0)
        Dim ny As Integer = img.GetLength(1)
        Dim electrons, shot, e1 As Double
        For x = 0 To nx - 1
            For y = 0 To ny - 1
                ' Negative pixels are clamped to zero electrons, so Sqrt never receives a negative
                ' argument.
                electrons = Max(img(x, y) * gain, 0.0)
                ' The noise is converted back to image units. For example, 1200 * 1.5 = 1800 e-,
                ' sqrt gives 42.4 e-, and dividing by 1.5 gives 28.3 per pixel.
                shot = Math.Sqrt(electrons) / gain
                ' Two independent standard normal draws per pixel, one scaled by shot noise and
                ' one by read noise.
                e1 = GaussianDraw(rng) * shot + GaussianDraw(rng) * readNoise
                img(x, y) += e1
            Next
        Next
    End Sub
    ''' <summary>
    ''' Matches MakeRealisticPair draw for draw, except that axes are swapped by default and the
    ''' reference frame gets lower noise, scaled down by sqrt(nRefStack).
    ''' </summary>
    Public Shared Function MakeLiteratureCase(ByRef frameRef(,) As Double,
                                              ByRef frameSci(,) As Double,
                                              ByRef novaX As Double,
                                              ByRef novaY As Double,
                                              Optional nx As Integer = 1000,
                                              Optional ny As Integer = 1000,
                                              Optional background As Double = 1200,
                                              Optional fwhm As Double = 4.5,
                                              Optional nStars As Integer = 300,
                                              Optional novaFlux As Double = 6000,
                                              Optional readNoise As Double = 8.0,
                                              Optional gain As Double = 1.5,
                                              Optional regJitter As Double = 0.35,
                                              Optional seeingDelta As Double = 0.06,
                             Optional nRefStack As Integer = 25,
                             Optional seed As Integer = 24680,
                             Optional swapAxesForFitsRoundTrip As Boolean = True _
                             ) As List(Of SynthStar)

        Dim rngS As New Random(seed)
        Dim stars As New List(Of SynthStar)
        Dim margin = CInt(Math.Ceiling(fwhm * 5))
        For i = 0 To nStars - 1
            Dim s As New SynthStar
            Dim w1 = margin + rngS.NextDouble() * (nx - 2 * margin)
            Dim w2 = margin + rngS.NextDouble() * (ny - 2 * margin)
            If swapAxesForFitsRoundTrip Then
                s.X = w2
                s.Y = w1
            Else
                s.X = w1
                s.Y = w2
            End If
            Dim u = rngS.NextDouble()
            s.Flux = 1500.0 * Math.Exp(u * Math.Log(800))
            s.Fwhm = fwhm
            stars.Add(s)
        Next

        Dim fwhmRef As Double = fwhm * (1.0 - seeingDelta * 0.5)
        Dim fwhmSci As Double = fwhm * (1.0 + seeingDelta * 0.5)
        Dim dx As Double = (rngS.NextDouble() - 0.5) * 2.0 * regJitter
        Dim dy As Double = (rngS.NextDouble() - 0.5) * 2.0 * regJitter

        Dim img1(,) As Double = New Double(nx - 1, ny - 1) {}
        For i = 0 To nx - 1
            For j = 0 To ny - 1
                img1(i, j) = background
            Next
        Next
        For Each s0 In stars
            Dim s = New SynthStar
            s.X = s0.X
            s.Y = s0.Y
            s.Flux = s0.Flux
            s.Fwhm = fwhmRef
            AddStarImperfect(img1, s, rngS)
        Next

        Dim img2(,) As Double = New Double(nx - 1, ny - 1) {}
        For i = 0 To nx - 1
            For j = 0 To ny - 1
                img2(i, j) = background
            Next
        Next
        For Each s0 In stars
            Dim s = New SynthStar
            s.X = s0.X + dx
            s.Y = s0.Y + dy
            s.Flux = s0.Flux
            s.Fwhm = fwhmSci
            AddStarImperfect(img2, s, rngS)
        Next

        Dim novaXStack As Double = nx * 0.42
        Dim novaYStack As Double = ny * 0.58
        If swapAxesForFitsRoundTrip Then
            novaX = novaYStack
            novaY = novaXStack
        Else
            novaX = novaXStack
            novaY = novaYStack
        End If

        Dim nova As New SynthStar
        nova.X = novaX + dx
        nova.Y = novaY + dy
        nova.Flux = novaFlux
        nova.Fwhm = fwhmSci
        AddStarImperfect(img2, nova, rngS)

        ' For 25 frames, both the read noise and the shot noise of the reference shrink by 1/5, so
        ' 8.0 becomes 1.6.
        Dim refReadNoise As Double = readNoise / Math.Sqrt(nRefStack)
        AddPoissonReadNoiseScaled(img1, gain, refReadNoise, 1.0 / Math.Sqrt(nRefStack), New Random(seed Xor &H3333))
        AddPoissonReadNoise(img2, gain, readNoise, New Random(seed Xor &H4444))

        frameRef = img1
        frameSci = img2

        Return stars
    End Function
    ''' <summary>
    ''' Identical to AddPoissonReadNoise, except that the shot term is multiplied by shotScale
    ''' before the read noise is added.
    ''' </summary>
    Private Shared Sub AddPoissonReadNoiseScaled(ByVal img(,) As Double, ByVal gain As Double, ByVal readNoise As Double, ByVal shotScale As Double, ByVal rng As Random)
        Dim nx As Integer = img.GetLength(0)
        Dim ny As Integer = img.GetLength(1)
        Dim electrons, shot, e1 As Double
        For x = 0 To nx - 1
            For y = 0 To ny - 1
                electrons = Max(img(x, y) * gain, 0.0)
                ' With a 1200 background, gain 1.5 and shotScale 0.2, the shot sigma is 28.3 * 0.2
                ' ≈ 5.7.
                shot = (Math.Sqrt(electrons) / gain) * shotScale
                e1 = GaussianDraw(rng) * shot + GaussianDraw(rng) * readNoise
                img(x, y) += e1
            Next
        Next
    End Sub
    ''' <summary>
    ''' Returns a new noiseless image: a flat background plus every star, each rendered with a
    ''' circular profile.
    ''' </summary>
    Private Shared Function RenderStars(ByVal nx As Integer, ByVal ny As Integer, ByVal background As Double, ByVal stars As List(Of SynthStar)) As Double(,)
        ' Initialize all pixels to background
        Dim img(nx - 1, ny - 1) As Double
        For i = 0 To nx - 1
            For j = 0 To ny - 1
                img(i, j) = background
            Next
        Next

        ' Add each star as a 2D Gaussian
        For Each s0 In stars
            AddStar(img, s0)
        Next

        Return img

    End Function
    ''' <summary>
    ''' The circular counterpart of AddStarImperfect, using one sigma on both axes and no random
    ''' input. Flux falling outside the image or beyond the window is dropped.
    ''' </summary>
    Private Shared Sub AddStar(ByVal img(,) As Double, ByVal s As SynthStar)
        Dim nx = img.GetLength(0)
        Dim ny = img.GetLength(1)

        ' Convert FWHM to Gaussian sigma
        Dim sigma As Double = s.Fwhm / 2.354820045

        ' Kernel half-width (pixels) 
        Dim rad As Integer = CInt(Math.Ceiling(sigma * 6.0))  ' ~6 sigmas for faster loop. Could increase more if I want to.
        ' Floor keeps the window centred on the pixel that contains the source for both positive
        ' and fractional coordinates.
        Dim cx As Integer = CInt(Math.Floor(s.X))
        Dim cy As Integer = CInt(Math.Floor(s.Y))

        ' Precompute inverse denominators
        Dim invSig As Double = 1.0 / (sigma * Math.Sqrt(2.0))
        Dim ix, iy As Integer
        Dim integralX, integralY As Double

        ' Each deposit is added to what is already in the pixel, so overlapping stars and repeated
        ' calls accumulate.
        For i = -rad To rad
            ix = cx + i
            If ix < 0 OrElse ix >= nx Then Continue For

            ' Analytic integral over x-pixel
            integralX = 0.5 * (Erf((ix + 0.5 - s.X) * invSig) - Erf((ix - 0.5 - s.X) * invSig))

            For j = -rad To rad
                iy = cy + j
                If iy < 0 OrElse iy >= ny Then Continue For

                ' Analytic integral over y-pixel
                integralY = 0.5 * (Erf((iy + 0.5 - s.Y) * invSig) - Erf((iy - 0.5 - s.Y) * invSig))

                ' Deposit flux
                img(ix, iy) += s.Flux * integralX * integralY
            Next
        Next
    End Sub
    ''' <summary>
    ''' Returns an independent array of the same shape, so later writes to one copy do not affect
    ''' the other.
    ''' </summary>
    Private Shared Function CloneArray(ByVal a(,) As Double) As Double(,)
        Dim nx = a.GetLength(0)
        Dim ny = a.GetLength(1)
        Dim b(nx - 1, ny - 1) As Double
        ' Array.Copy walks a two-dimensional array in flat element order, so copying a.Length
        ' elements fills b entirely.
        Array.Copy(a, b, a.Length)
        Return b
    End Function
    ''' <summary>
    ''' Returns one standard normal value per two uniform draws, keeping only the cosine branch of
    ''' the pair.
    ''' </summary>
    Private Shared Function GaussianDraw(ByVal rng As Random) As Double
        ' Box–Muller transform: generate standard normal from two uniforms
        Dim u1 = rng.NextDouble()
        Dim u2 = rng.NextDouble()

        ' Protect against log(0)
        If u1 < 0.000000000001 Then u1 = 0.000000000001

        ' Because u1 is clamped, the magnitude is capped at about sqrt(-2 ln 1e-12) ≈ 7.43.
        Return Math.Sqrt(-2.0 * Math.Log(u1)) * Math.Cos(2.0 * Math.PI * u2)
    End Function
    ''' <summary>
    ''' Odd symmetry is applied through sign, so the rational approximation is only ever evaluated
    ''' for x &gt;= 0.
    ''' </summary>
    Private Shared Function Erf(ByVal x As Double) As Double
        ' Abramowitz & Stegun approximation, max error ~1.5e-7
        Dim sign = If(x < 0, -1.0, 1.0)
        x = Math.Abs(x)

        ' At x = 0, t is 1 and the coefficients sum to about 0.999999999, so the result is about
        ' 1e-9 rather than exactly 0; as x grows large, the result approaches 1.
        Dim t = 1.0 / (1.0 + 0.3275911 * x)
        Dim y = 1.0 - ((((1.061405429 * t - 1.453152027) * t + 1.421413741) * t - 0.284496736) * t + 0.254829592) * t * Math.Exp(-x * x)

        Return sign * y
    End Function
End Class
