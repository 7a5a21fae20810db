''' <summary>
''' Measures a star's FWHM in arcseconds by fitting an anisotropic Moffat profile to a square box of
''' pixels around it, and finds a centroid in the same box.
''' </summary>
Public Class FWHMfitter

    Dim ParentFitsFile As FitsFile
    Dim OptimalBoxSize As Integer
    Dim mImageScaleArcsec As Double
    Dim LowerSeeingLimPixels As Double
    Dim UpperSeeingLimPixels As Double

    Public Sub New(ByVal mParentFitsFile As FitsFile)
        ParentFitsFile = mParentFitsFile
        mImageScaleArcsec = ParentFitsFile.Solver.ImageScaleArcSec
        GetSeeingLimitsPixels(mImageScaleArcsec, LowerSeeingLimPixels, UpperSeeingLimPixels)
        Dim InputVariable = UpperSeeingLimPixels
        ' The box side is three times the upper seeing limit, made even; e.g. scale 1.5 gives
        ' Max(15, 10.5) / 1.5 = 10 pixels, so 30 before MakeEven.
        OptimalBoxSize = MakeEven(CInt(InputVariable * 3)) 'need to fit the star with a real boxsize
    End Sub

    ''' <summary>
    ''' Limits are Max(1, 1.2 x scale) and Max(15, 7 x scale) arcseconds, divided by the scale;
    ''' e.g. scale 3 gives 3.6 and 21 arcseconds, so 1.2 and 7 pixels.
    ''' </summary>
    Public Sub GetSeeingLimitsPixels(ImageScaleArcSec As Double, ByRef LowerLimitPixels As Double, ByRef UpperLimitPixels As Double)
        Dim LowerLimitArcSec As Double
        Dim UpperLimitArcSec As Double
        'lower limit seeing should be set with regard to sampling theorem. The lower limit should never be less than pixel scale, given that the pixel scale equals the 
        'the sampling scale, signal aliasing always occurs below the sampling theorem limit of 2 x PixelScaleArcSec.
        LowerLimitArcSec = Max(1, 1.2 * ImageScaleArcSec)
        'upper limit seeing: at least 15, or 7 times the image scale for coarse sampling.
        UpperLimitArcSec = Max(15, 7 * ImageScaleArcSec)
        LowerLimitPixels = LowerLimitArcSec / ImageScaleArcSec
        UpperLimitPixels = UpperLimitArcSec / ImageScaleArcSec
    End Sub


    Public Function CalculateFWHM(ByVal x As Double, ByVal y As Double) As Double
        'the x, y values here are accurate to 0.1 of a pixel - subpixel accuracy
        'works best when the input x,y have high accuracy and are close to the center of the star
        Return CalculateFWHM_moffat_anisotropic(x, y)
    End Function

    Private Function CalculateFWHM_moffat_anisotropic(ByVal x As Double, ByVal y As Double) As Double
        'x, y are floating point
        Try
            ' A full box width of margin is required on every side, though the subimage only
            ' reaches half a box from x, y.
            If x < OptimalBoxSize Or y < OptimalBoxSize Then Return -1 'star too close to left or bottom edge of the light frame
            If x + OptimalBoxSize > ParentFitsFile.HeaderWidth Then Return -1 'star too close to right edge of the light frame
            If y + OptimalBoxSize > ParentFitsFile.HeaderHeight Then Return -1 'star too close to top edge of the light frame
            ' One more than the box side because CreateSubImage fills x - box/2 to x + box/2
            ' inclusive; e.g. box 46 gives 47 pixels. An even box keeps both rounded ends exactly
            ' box apart.
            Dim ArraySize As Integer = OptimalBoxSize + 1
            Dim SubImage(0 To ArraySize - 1, 0 To ArraySize - 1) As Double 'the subimage around the star with sidelength OptimalBoxSize
            CreateSubImage(SubImage, x, y)


            Dim ListOfPixels As New List(Of Double)
            For i = 0 To SubImage.GetLength(0) - 1
                For j = 0 To SubImage.GetLength(1) - 1
                    ListOfPixels.Add(SubImage(j, i))
                Next
            Next
            ' Ascending order puts the brightest pixels last, where the clipping loop below
            ' removes them.
            ListOfPixels.Sort(Function(xx, yy) xx.CompareTo(yy))
            Dim OldMean As Double = 0
            Dim NewMean As Double
            Dim NewMedian As Double
            Dim StdDev As Double
            Dim MaxAllowed As Double

            Try
                ' Sigma clipping: each pass drops up to 100 pixels at or above median + 3 sigma
                ' from the bright end, until the mean moves by less than 0.2%. With OldMean 0 on
                ' the first pass the ratio is infinite or NaN, so it never exits there. A pass
                ' that removes nothing repeats the mean and the next pass exits; an emptied list
                ' makes Last throw, which returns -1.
                Do
                    NewMean = ListOfPixels.Average()
                    NewMedian = MedianListDouble(ListOfPixels)
                    StdDev = CalculateStandardDeviationDouble(ListOfPixels)
                    MaxAllowed = NewMedian + 3 * StdDev
                    If Math.Abs((NewMean - OldMean) / OldMean) < 0.002 Then Exit Do
                    OldMean = NewMean
                    For j = 0 To 99
                        Dim LastElem = ListOfPixels.Last
                        ListOfPixels.RemoveAt(ListOfPixels.Count - 1)
                        If LastElem < MaxAllowed Then
                            ListOfPixels.Add(LastElem)
                            Exit For
                        End If
                    Next
                Loop
            Catch ex As Exception
                Return -1 ' cannot graph the star
            End Try

            Dim NumRows As Integer = SubImage.GetLength(0)
            Dim NumCols As Integer = SubImage.GetLength(1)

            ' The clipped mean is taken as background; subtracting it and flooring at zero leaves
            ' only star signal for the fit.
            For i = 0 To NumRows - 1
                For j = 0 To NumCols - 1
                    SubImage(j, i) -= NewMean
                    If SubImage(j, i) < 0 Then SubImage(j, i) = 0

                Next
            Next


            Dim xmax As Double
            Dim ymax As Double
            Dim maxpixval As Double = SubImageMaxPix(SubImage, xmax, ymax)


            Dim Data1 As Double(,) = SubImage
            Dim Rows = OptimalBoxSize
            Dim Cols = OptimalBoxSize
            Dim CustomVar As New Base.CustomUserVariable With {.Rows = Rows, .Cols = Cols, .Data = Data1}
            ' Order is x0, y0, amplitude, width x, width y, alpha. The first three are held fixed
            ' at the guess; only the widths and alpha are fitted, each bounded to 0 to three
            ' quarters of the box.
            Dim IniialGuess() As Double = {xmax, ymax, maxpixval, 2.5, 2.2, 1.5}
            Dim IsFixedVar(5) As MPFitLib.mp_par
            IsFixedVar(0) = New MPFitLib.mp_par With {.isFixed = 1}
            IsFixedVar(1) = New MPFitLib.mp_par With {.isFixed = 1}
            IsFixedVar(2) = New MPFitLib.mp_par With {.isFixed = 1}
            IsFixedVar(3) = New MPFitLib.mp_par With {.limited = {1, 1}, .limits = {0, OptimalBoxSize * 3 / 4}}
            IsFixedVar(4) = New MPFitLib.mp_par With {.limited = {1, 1}, .limits = {0, OptimalBoxSize * 3 / 4}}
            IsFixedVar(5) = New MPFitLib.mp_par With {.limited = {1, 1}, .limits = {0, OptimalBoxSize * 3 / 4}}
            Dim mpresult As New MPFitLib.mp_result(IniialGuess.Length) 'Setup for the optimization result variable, you'll need to give it the number of parameters
            ' MPFit writes the best-fit values back into IniialGuess, which is read below. Only
            ' status 1 is accepted.
            Dim result = MPFitLib.MPFit.Solve(AddressOf MoffatFunc_anisotropic, Rows * Cols, IniialGuess.Length, IniialGuess, IsFixedVar, Nothing, CustomVar, mpresult, Nothing) 'This will return 1 if the optimization succeeded
            If result <> 1 Then
                Return -1
            End If
            Dim FWHMx As Double = IniialGuess(3)
            Dim FWHMy As Double = IniialGuess(4)
            Dim MoffatAlpha As Double = IniialGuess(5)
            If FWHMx = OptimalBoxSize * 3 / 4 OrElse FWHMy = OptimalBoxSize * 3 / 4 OrElse MoffatAlpha = OptimalBoxSize * 3 / 4 Then Return -1 'shape cannot be distinguished from noise

            ' Moffat FWHM is 2 x sqrt(2^(1/alpha) - 1) x width; e.g. alpha 1.5 gives 2 x
            ' sqrt(0.587) = 1.533.
            Dim FWHMampRat As Double = 2 * Math.Sqrt(Math.Pow(2, 1 / MoffatAlpha) - 1)

            Dim FWHMxArcSec As Double = FWHMampRat * FWHMx * mImageScaleArcsec
            Dim FWHMyArcSec As Double = FWHMampRat * FWHMy * mImageScaleArcsec
            ' The two axes are combined as a root sum of squares; e.g. 3 and 4 arcsec give 5.
            Dim RSSArcSec As Double = Math.Sqrt(FWHMxArcSec * FWHMxArcSec + FWHMyArcSec * FWHMyArcSec)

            ' Converted back to pixels and checked against the seeing limits; outside them the
            ' result is -1.
            If Not InBetween(RSSArcSec / mImageScaleArcsec, LowerSeeingLimPixels, UpperSeeingLimPixels, False) Then
                RSSArcSec = -1
            End If

            Return RSSArcSec

        Catch
            Return -1
        End Try


    End Function

    Public Function CalculateCentroid(ByVal x As Double, ByVal y As Double, ByRef centx As Double, ByRef centy As Double) As Boolean
        'the x, y values here are accurate to 0.1 of a pixel - subpixel accuracy
        'works best when the input x,y have high accuracy and are close to the center of the star
        ' x, y are floating point
        ' centx, centy are also floating point
        ' and return value indicates whether an adequate centroid was found
        Try
            If x < OptimalBoxSize Or y < OptimalBoxSize Then Return False 'star too close to left or bottom edge of the light frame
            If x + OptimalBoxSize > ParentFitsFile.HeaderWidth Then Return False 'star too close to right edge of the light frame
            If y + OptimalBoxSize > ParentFitsFile.HeaderHeight Then Return False 'star too close to top edge of the light frame
            Dim ArraySize As Integer = OptimalBoxSize + 1
            Dim SubImage(0 To ArraySize - 1, 0 To ArraySize - 1) As Double 'the subimage around the star with sidelength OptimalBoxSize
            CreateSubImage(SubImage, x, y)


            Dim ListOfPixels As New List(Of Double)
            For i = 0 To SubImage.GetLength(0) - 1
                For j = 0 To SubImage.GetLength(1) - 1
                    ListOfPixels.Add(SubImage(j, i))
                Next
            Next
            ListOfPixels.Sort(Function(xx, yy) xx.CompareTo(yy))
            Dim OldMean As Double = 0
            Dim NewMean As Double
            Dim NewMedian As Double
            Dim StdDev As Double
            Dim MaxAllowed As Double

            Try
                Do
                    NewMean = ListOfPixels.Average()
                    NewMedian = MedianListDouble(ListOfPixels)
                    StdDev = CalculateStandardDeviationDouble(ListOfPixels)
                    MaxAllowed = NewMedian + 3 * StdDev
                    If Math.Abs((NewMean - OldMean) / OldMean) < 0.002 Then Exit Do
                    OldMean = NewMean
                    For j = 0 To 99
                        Dim LastElem = ListOfPixels.Last
                        ListOfPixels.RemoveAt(ListOfPixels.Count - 1)
                        If LastElem < MaxAllowed Then
                            ListOfPixels.Add(LastElem)
                            Exit For
                        End If
                    Next
                Loop
            Catch ex As Exception
                Return False ' cannot graph the star
            End Try

            Dim NumRows As Integer = SubImage.GetLength(0)
            Dim NumCols As Integer = SubImage.GetLength(1)

            For i = 0 To NumRows - 1
                For j = 0 To NumCols - 1
                    SubImage(j, i) -= NewMean
                    If SubImage(j, i) < 0 Then SubImage(j, i) = 0

                Next
            Next


            Dim SubImageMaxPixelVal As Double = SubImageMaxPix(SubImage, centy, centx)
            Dim OptimalBoxSizeOver2 As Double = CDbl(OptimalBoxSize) / 2
            ' Box coordinates start at the rounded x - box/2; e.g. x 200.3, box 46, local 22.8
            ' gives CInt(177.3) + 22.8 = 199.8.
            centx = CInt(x - OptimalBoxSizeOver2) + centx
            centy = CInt(y - OptimalBoxSizeOver2) + centy

            ' True when the brightest of the central pixels, after background removal, exceeds the
            ' clipped standard deviation.
            Return SubImageMaxPixelVal > StdDev 'return False if pixel values are indistinguishable from background noise
        Catch
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Residual callback for MPFit: dy gets data minus model for every pixel in row-major order,
    ''' with model a / (1 + dx²/fx² + dy²/fy²)^alpha. dvec is left untouched.
    ''' </summary>
    Public Shared Function MoffatFunc_anisotropic(ByVal p As Double(), ByVal dy As Double(), ByVal dvec As IList(Of Double)(), ByVal vars As Object) As Integer
        'p contains the unknown parameters: p[0]=x0, p[1]=y0, p[2]=a, p[3]=fwhmx, p[4]=fwhmy, p[5]=alpha
        'vars contains a Custom Variable with a Data vector and other info
        'dy will be filled with the residual; dy[i] = f(p, i)
        'dvec == Jacobian; dvec[j][i] must hold dF(i)/dp[j]. If NULL, no jacobian is being requested.
        Dim UserVar As Base.CustomUserVariable = DirectCast(vars, Base.CustomUserVariable)
        Dim data(,) As Double = UserVar.Data, NumRows As Integer = UserVar.Rows, NumCols As Integer = UserVar.Cols, r As Integer, c As Integer
        Dim x0 As Double = p(0)
        Dim y0 As Double = p(1)
        Dim a0 As Double = p(2)
        Dim fwhmx As Double = p(3)
        Dim fwhmy As Double = p(4)
        Dim alpha As Double = p(5)
        Dim i As Integer = 0
        Dim dx As Double, dy2 As Double, r2 As Double, z As Double

        For r = 0 To NumRows - 1
            For c = 0 To NumCols - 1
                dx = c - x0
                dy2 = r - y0
                r2 = dx * dx / (fwhmx * fwhmx) + dy2 * dy2 / (fwhmy * fwhmy)
                z = a0 * ((1 + r2) ^ -alpha)
                dy(i) = data(r, c) - z
                i += 1
            Next
        Next

        Return 0
    End Function


    Private Function CalculateStandardDeviationDouble(ByVal values As List(Of Double)) As Double
        Dim ave As Double = values.Average()
        Dim NewSum As Double = 0
        For Each val As Double In values
            NewSum += ((val - ave) ^ 2)
        Next
        ' Sample deviation with n - 1; a one-element list gives 0/0, so NaN rather than an
        ' exception.
        Dim sd As Double = NewSum / (values.Count - 1)
        Return Math.Sqrt(sd)
    End Function


    ''' <summary>
    ''' Intensity-weighted centroid over the 3 x 3 block around the box centre guess, e.g. box 46
    ''' gives guess 22. The return value is the largest of those nine pixels, not of the whole box.
    ''' If their sum is not positive, the guess itself is returned.
    ''' </summary>
    Private Function SubImageMaxPix(ByVal SubImage(,) As Double, ByRef maxX As Double, ByRef maxY As Double) As Double
        Dim Rows As Integer = SubImage.GetLength(0)
        Dim Cols As Integer = SubImage.GetLength(1)
        Dim GuessX As Integer = CInt(OptimalBoxSize / 2 - 1)
        Dim GuessY As Integer = CInt(OptimalBoxSize / 2 - 1)
        Dim maxval As Double = SubImage(GuessX, GuessY)
        Dim weightedX As Double = 0.0
        Dim weightedY As Double = 0.0
        Dim totalWeight As Double = 0
        Dim maxPixelVal As Double = Double.MinValue
        Dim x As Integer
        For y = Math.Max(0, GuessY - 1) To Math.Min(Rows - 1, GuessY + 1)
            For x = Math.Max(0, GuessX - 1) To Math.Min(Cols - 1, GuessX + 1)
                Dim pixelValue As Double = SubImage(y, x)
                totalWeight += pixelValue
                weightedX += x * pixelValue
                weightedY += y * pixelValue
                If pixelValue > maxPixelVal Then maxPixelVal = pixelValue
            Next
        Next
        If totalWeight > 0 Then
            maxX = weightedX / totalWeight
            maxY = weightedY / totalWeight
        Else
            maxX = GuessX
            maxY = GuessY
        End If
        Return maxPixelVal
    End Function

    Private Sub CreateSubImage(ByRef SubImage(,) As Double, ByVal x As Double, ByVal y As Double)
        'x and y are real numbers
        Dim HeaderWidth As Integer = ParentFitsFile.HeaderHeight
        Dim HeaderHeight As Integer = ParentFitsFile.HeaderWidth
        ' CInt rounds halves to even, so a star at a half pixel can shift the box by one.
        Dim BoxMinX As Integer = CInt(x - OptimalBoxSize / 2)
        Dim BoxMinY As Integer = CInt(y - OptimalBoxSize / 2)
        Dim BoxMaxX As Integer = CInt(x + OptimalBoxSize / 2)
        Dim BoxMaxY As Integer = CInt(y + OptimalBoxSize / 2)


        For i = BoxMinX To BoxMaxX
            For j = BoxMinY To BoxMaxY
                SubImage(i - BoxMinX, j - BoxMinY) = ParentFitsFile.GetImageValueDouble(i, j)
            Next
        Next
        'this subimage is correctly flipped for viewing in an image...
    End Sub

    Private Sub DisplaySubImage(ByVal data(,) As Double)
        Dim md As New MatrixDisplayForm()
        md.Show()
        md.DisplayMatrix(data)
        md.Refresh()
    End Sub

End Class
