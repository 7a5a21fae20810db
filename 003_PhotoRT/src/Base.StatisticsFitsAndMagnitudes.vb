Option Compare Text

Imports nom.tam.fits
Imports nom.tam.util
Imports System.IO
Imports System.Threading
Imports Newtonsoft.Json
Imports System.Text

Partial Public Module Base

    ''' <summary>
    ''' Stand deviation of a list of doubles
    ''' </summary>
    ''' <param name="values"></param>
    ''' <returns></returns>
    Public Function StdDevList(values As List(Of Double)) As Double
        ' An empty or Nothing list makes Average throw, which is returned as NaN.
        Try
            Dim average As Double = values.Average()
            Dim sumOfSquaredDifferences As Double = 0

            For Each value As Double In values
                sumOfSquaredDifferences += (value - average) ^ 2
            Next

            ' This divides by N, giving the population deviation rather than the N-1 estimate.
            ' Example: 1 and 3 give sqrt(2 / 2) = 1.
            Return Math.Sqrt(sumOfSquaredDifferences / values.Count)
        Catch ex As Exception
            Return Double.NaN
        End Try
    End Function

    ''' <summary>
    ''' Computes the mean of a 2d array, discarding pixels more than sigma standard deviations above / below mean, calculated iteratively until convergence.
    ''' </summary>
    ''' <param name="image"></param>
    ''' <param name="sigma"></param>
    ''' <returns></returns>
    Public Function Sigma_Clipped_Mean(image As Double(,), sigma As Double) As Double
        Dim data As List(Of Double) = image.Cast(Of Double)().ToList()

        '   compute mean
        Dim std As Double
        Dim m As Double
        Dim previousCount As Integer = 0

        ' Each pass recomputes the mean and deviation from the survivors, with inclusive bounds.
        ' It stops when a pass removes nothing. sigma must keep at least one value, or the next
        ' Average throws.
        Do
            m = data.Average()
            std = Math.Sqrt(data.Average(Function(v As Double) (v - m) ^ 2))

            '   filter by sigma
            Dim minValue As Double = m - sigma * std
            Dim maxValue As Double = m + sigma * std
            data = data.Where(Function(v) v <= maxValue AndAlso v >= minValue).ToList()

            '   loop stopping condition: no more values to filter
            If data.Count = previousCount Then Exit Do
            previousCount = data.Count
        Loop
        '   return 
        Return data.Average()
    End Function

    Public Function DetrendLinear(values As List(Of Double)) As List(Of Double)
        Dim n As Integer = values.Count
        Dim detrendedValues As New List(Of Double)

        If n < 2 Then
            Return New List(Of Double)(values)
        End If

        Dim sumX As Double = 0
        Dim sumY As Double = 0
        Dim sumXY As Double = 0
        Dim sumXX As Double = 0

        For i As Integer = 0 To n - 1
            Dim xi As Double = i
            Dim yi As Double = values(i)
            sumX += xi
            sumY += yi
            sumXY += xi * yi
            sumXX += xi * xi
        Next

        ' For x = 0..n-1 this equals n^2(n^2 - 1) / 12, positive for n >= 2. Example: 1, 3, 5 give
        ' a determinant of 6, slope 2 and intercept 1, so every residual is 0.
        Dim determinant As Double = n * sumXX - sumX * sumX
        If Math.Abs(determinant) < 1e-10 Then
            Return New List(Of Double)(values)
        End If

        Dim slope As Double = (n * sumXY - sumX * sumY) / determinant
        Dim intercept As Double = (sumY - slope * sumX) / n

        For i As Integer = 0 To n - 1
            Dim trendValue As Double = slope * i + intercept
            detrendedValues.Add(values(i) - trendValue)
        Next

        Return detrendedValues
    End Function

    ''' <summary>
    ''' Removes outliers from a list of doubles
    ''' </summary>
    ''' <param name="data"></param>
    ''' <returns></returns>
    Public Function RemoveOutliersIQR(data As List(Of Double)) As List(Of Double)
        ' Sort the list
        Dim sortedData As List(Of Double) = data.OrderBy(Function(x) x).ToList()
        ' Calculate the first quartile (Q1)
        Dim Q1 As Double = CalculatePercentile(sortedData, 25)
        ' Calculate the third quartile (Q3)
        Dim Q3 As Double = CalculatePercentile(sortedData, 75)
        ' Calculate the IQR
        Dim iqr As Double = Q3 - Q1
        ' Define the lower and upper bounds
        Dim lowerBound As Double = Q1 - 1.5 * iqr
        ' Tukey fences. Example: Q1 = 2 and Q3 = 6 give an IQR of 4 and keep values from -4 to 12.
        ' The result comes back in sorted order, not input order.
        Dim upperBound As Double = Q3 + 1.5 * iqr
        ' Filter out the outliers
        Return sortedData.Where(Function(x) x >= lowerBound AndAlso x <= upperBound).ToList()
    End Function

    Private Function CalculatePercentile(data As List(Of Double), percentile As Double) As Double
        ' Calculate the index for the given percentile    
        Dim index As Integer = Math.Ceiling(percentile / 100 * data.Count) - 1
        ' Return the value at the index
        Return data(index)
    End Function

    Public Function RandomNbrBetweenLowerAndUpperBound(ByVal Lowerbound As Integer, ByVal Upperbound As Integer) As Integer
        '   returns a random nbr between lowerbout and upperbound
        Return CInt(Math.Floor(CDbl((Upperbound - Lowerbound + 1) * Rnd()))) + Lowerbound
    End Function

    Public Function AngularSeparation(ByVal ra1Deg As Double, ByVal dec1Deg As Double, ByVal ra2Deg As Double, ByVal dec2Deg As Double) As Double
        '   Calculates angular separation between 2 points on the sphere, knowing their R.A and Declinations
        'Convert to Radians
        Dim pi As Double = Math.PI
        Dim ra1Rad As Double = ra1Deg * pi / 180.0
        Dim dec1Rad As Double = dec1Deg * pi / 180.0
        Dim ra2Rad As Double = ra2Deg * pi / 180.0
        Dim dec2Rad As Double = dec2Deg * pi / 180.0

        'Calculate delta R.A. and Delta declination
        Dim dRa As Double = ra2Rad - ra1Rad
        Dim dDec As Double = dec2Rad - dec1Rad

        'Havershine formula
        Dim a As Double = Math.Sin(dDec / 2) * Math.Sin(dDec / 2) + Math.Cos(dec1Rad) * Math.Cos(dec2Rad) * Math.Sin(dRa / 2) * Math.Sin(dRa / 2)
        ' The Atan2 form of haversine keeps precision for tiny separations. Example: (0, 0) to (0,
        ' 1) gives 1 degree.
        Dim c As Double = 2 * Math.Atan2(Math.Sqrt(a), Math.Sqrt(1 - a))
        Dim distanceDeg As Double = c * 180 / pi

        Return Math.Abs(distanceDeg)
    End Function

    Public Function EuclideanDistance(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double) As Double
        '   Euclidean distance between two points in the plane, in pixels
        Return Math.Sqrt((X2 - X1) * (X2 - X1) + (Y2 - Y1) * (Y2 - Y1))
    End Function

    ''' <summary>
    ''' returns true if star is in the FOV
    ''' note the star can be in the FOV of the image, but this function won't return "true" unless more than half of the star FWHM is in the FOV
    ''' </summary>
    ''' <param name="starRA"></param>
    ''' <param name="starDEC"></param>
    ''' <param name="fovCenterRA"></param>
    ''' <param name="fovCenterDEC"></param>
    ''' <param name="fovWidth"></param>
    ''' <param name="fovHeight"></param>
    ''' <param name="rollAngle"></param>
    ''' <returns></returns>
    Public Function IsStarInFOV(ByVal starRA As Double, ByVal starDEC As Double, ByVal fovCenterRA As Double, ByVal fovCenterDEC As Double, ByVal fovWidth As Double, ByVal fovHeight As Double, ByVal rollAngle As Double) As Boolean
        ' fovWidth & fovHeight are in arcminutes

        Dim fovWidthRadians As Double = DegreesToRadians(fovWidth / 60)
        ' The width is converted from arcminutes to degrees to radians, so the bounds compare in
        ' radians with the offsets below.
        Dim fovHeightRadians As Double = DegreesToRadians(fovHeight / 60)
        Dim starRARadians As Double = DegreesToRadians(starRA)
        Dim starDECRadians As Double = DegreesToRadians(starDEC)
        Dim fovCenterRARadians As Double = DegreesToRadians(fovCenterRA)
        Dim fovCenterDECRadians As Double = DegreesToRadians(fovCenterDEC)
        Dim rollAngleRadians As Double = DegreesToRadians(rollAngle)

        ' Transform R.A. and Declination to local FOV coordinates. The R.A. offset is taken the short
        ' way round 0/360 and scaled by cos(Dec), so it is an arc of sky as the Dec offset is.
        Dim deltaRA As Double = Math.IEEERemainder(starRARadians - fovCenterRARadians, 2 * Math.PI) * Math.Cos(starDECRadians)
        Dim deltaDEC As Double = starDECRadians - fovCenterDECRadians

        Dim xLocal As Double = deltaRA * Math.Cos(rollAngleRadians) - deltaDEC * Math.Sin(rollAngleRadians)
        Dim yLocal As Double = deltaRA * Math.Sin(rollAngleRadians) + deltaDEC * Math.Cos(rollAngleRadians)

        ' Check if the local coordinates are within the FOV bounds
        Dim isWithinWidth As Boolean = (Math.Abs(xLocal) <= (fovWidthRadians / 2))
        Dim isWithinHeight As Boolean = (Math.Abs(yLocal) <= (fovHeightRadians / 2))

        Return isWithinWidth AndAlso isWithinHeight
    End Function

    Public Function DegreesToRadians(degrees As Double) As Double
        Return degrees * Math.PI / 180.0
    End Function

    Public Function RadiansToDegrees(radians As Double) As Double
        Return radians * 180 / Math.PI
    End Function

    Public Function Pixels_per_radians_To_arcsec_per_pixel(pixels_per_radian As Double) As Double
        ' There are 206264.80625 arcseconds per radian. Example: 100000 pixels per radian is about
        ' 2.06 arcsec per pixel.
        Return 206264.80625 / pixels_per_radian
    End Function

    ''' <summary>
    ''' The result is not wrapped into 0..360: inputs in -180..180 map to 360..720. Example: 0 gives
    ''' 540 (180 after wrapping), -90 gives 630 (270), +90 gives 450 (90).
    ''' </summary>
    Public Function ConvertRotationAnglePlateSolve3ToPhoransoReferenceSystem(PS3_RotAngle As Double) As Double
        '   Convert rotation angle given by Plate Solve 3 to the rotation angle reference system used by Phoranso
        '   Rotation angle is a FITS keyword, passed by Maxim DL, as a result of plate solving by PixInsight PS engine
        '   PixInsight PS engine rotation angle reference system
        '       0 deg    : North is "up"
        '       -90 deg  : North is "right"
        '       +90 deg  : North is "left"
        '       +/- 180  : North is "down"
        Return 540 - PS3_RotAngle
    End Function

    ''' <summary>
    ''' checks whether x has the same value as y to nbr of digits. nbrDigits is the number of decimal digits (positive value allowed only).
    ''' </summary>
    ''' <param name="x"></param>
    ''' <param name="y"></param>
    ''' <param name="nbrDigits"></param>
    Public Function NumbersEqualToNdigits(x As Double, y As Double, nbrDigits As Short) As Boolean
        ' Round both numbers to the specified number of decimal places
        Dim roundedX As Double = Math.Round(x, nbrDigits)
        ' Math.Round rounds half to even and throws for more than 15 digits. Close values can
        ' straddle a boundary: 1.2341 and 1.2349 at 3 digits give 1.234 and 1.235, so they are not
        ' equal.
        Dim roundedY As Double = Math.Round(y, nbrDigits)

        ' Check if the rounded numbers are equal
        Return roundedX = roundedY
    End Function

    ''' <summary>
    ''' Computes the median of a 2d array, via an histogram of the contents of the array
    ''' </summary>
    ''' <param name="img"></param>
    ''' <returns></returns>
    Public Function HistogramMedian(img As Double(,)) As Double
        Dim width As Integer = img.GetLength(0)
        Dim height As Integer = img.GetLength(1)
        ' The CLng conversions keep width * height from overflowing Integer on large images.
        Dim totalCount As Long = CLng(width) * CLng(height)

        ' Choose bin count ~ sqrt(N), clamped between 1024 and 65536
        Dim binCount As Integer = Math.Min(65536, Math.Max(1024, CInt(Math.Sqrt(totalCount))))

        'Find min and max values in a parallel manner
        Dim minValue As Double = Double.MaxValue
        Dim maxValue As Double = Double.MinValue
        Dim lockObj As New Object()

        Parallel.For(0, width,
        Sub(x As Integer)
            Dim localMin As Double = Double.MaxValue
            Dim localMax As Double = Double.MinValue

            For y As Integer = 0 To height - 1
                Dim val As Double = img(x, y)
                If val < localMin Then localMin = val
                If val > localMax Then localMax = val
            Next

            SyncLock lockObj
                If localMin < minValue Then minValue = localMin
                If localMax > maxValue Then maxValue = localMax
            End SyncLock
        End Sub)

        ' A constant image returns here, which also keeps the division by a zero range below from
        ' happening.
        If minValue = maxValue Then
            Return minValue
        End If

        Dim binWidth As Double = maxValue - minValue
        ' The scale maps minValue to bin 0 and maxValue to bin binCount - 1. Example: range
        ' 0..1023 with 1024 bins gives a scale of 1.
        Dim scale As Double = (binCount - 1) / binWidth  ' Map value to bin index

        ' Build histogram using thread-local arrays to avoid contention
        Dim threadLocalHistograms As New List(Of Long())() ' Each thread will have its own histogram

        Parallel.For(0, Environment.ProcessorCount,
        Sub(t As Integer)
            Dim localHist(binCount - 1) As Long
            ' List(Of T) is not thread-safe, so adds are serialized.
            SyncLock threadLocalHistograms
                threadLocalHistograms.Add(localHist)
            End SyncLock

            ' Each partition bins only its own share of the columns, so every pixel is counted once.
            Parallel.For(t * width \ Environment.ProcessorCount, (t + 1) * width \ Environment.ProcessorCount,
                Sub(x As Integer)
                    For y As Integer = 0 To height - 1
                        Dim val = img(x, y)

                        ' Map pixel value to bin index using linear interpolation
                        Dim binIndex As Integer = CInt((val - minValue) * scale)
                        ' The clamp keeps floating-point rounding at the extremes inside
                        ' 0..binCount-1. CInt rounds to the nearest bin rather than truncating.
                        If binIndex < 0 Then binIndex = 0 Else If binIndex >= binCount Then binIndex = binCount - 1

                        ' The columns of one partition run on several threads, so each count is added atomically.
                        Interlocked.Increment(localHist(binIndex))
                    Next
                End Sub)
        End Sub)

        ' Combine thread-local histograms into the global histogram
        Dim histogram(binCount - 1) As Long
        For Each localHist In threadLocalHistograms
            For i As Integer = 0 To binCount - 1
                histogram(i) += localHist(i)
            Next
        Next

        ' Find the median bin based on the histogram
        Dim halfCount As Long = totalCount \ 2
        Dim cumulativeCount As Long = 0

        For binLow As Integer = 0 To binCount - 1
            cumulativeCount += histogram(binLow)
            If cumulativeCount >= halfCount Then
                ' Convert bin index into value estimate
                Return minValue + (binLow / scale)
            End If
        Next

        ' Fallback (should not normally reach this)
        Return maxValue
    End Function

    Public Sub WarmUpAstrometryIndices(indexFolder As String)
        ' Only the top folder is scanned, and a missing folder throws to the caller. Only the
        ' first 1024 bytes of each file are read.
        Dim files() As String = Directory.GetFiles(indexFolder, "*.fits")

        For Each file In files
            Using fs As New FileStream(file, FileMode.Open, FileAccess.Read)
                Dim buffer(1023) As Byte
                fs.Read(buffer, 0, 1024)
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Remove WCS keywords from a FITS file
    ''' </summary>
    ''' <param name="filePath">Full path to the FITS file</param>
    ''' <returns>True if successful, False otherwise</returns>
    Public Function StripWcsKeywordsFast(filePath As String) As Boolean
        Try
            Using fs As New FileStream(filePath, FileMode.Open, FileAccess.ReadWrite, FileShare.Read)
                Dim headerBlock(2879) As Byte ' FITS header blocks are 2880 bytes
                Dim endFound As Boolean = False
                Dim position As Long = 0

                ' Only the first header is scanned; the loop stops at the first END card.
                While Not endFound
                    fs.Seek(position, SeekOrigin.Begin)
                    Dim bytesRead As Integer = fs.Read(headerBlock, 0, 2880)
                    ' A short read returns False, but blocks already rewritten on earlier passes
                    ' stay changed.
                    If bytesRead < 2880 Then Return False ' corrupt or incomplete file

                    Dim wcsKeywordDeleted As Boolean = False

                    ' A 2880-byte block holds 36 cards of 80 bytes, at offsets 0 through 2800.
                    For i As Integer = 0 To 2800 Step 80
                        ' The keyword is the card's first 8 bytes with trailing spaces trimmed.
                        ' Under Option Compare Text the "END" test ignores case. The WcsKeywords
                        ' lookup is a LINQ Contains, which ignores Option Compare, so it is
                        ' case-sensitive.
                        Dim keyword = Encoding.ASCII.GetString(headerBlock, i, 8).TrimEnd()

                        If keyword = "END" Then
                            endFound = True
                            Exit For
                        End If

                        If WcsKeywords.Contains(keyword) Then
                            ' Replace with spaces
                            For j As Integer = i To i + 80 - 1
                                ' A blank card of 80 spaces keeps the header the same length, so
                                ' the data that follows never moves and the file is edited in
                                ' place.
                                headerBlock(j) = CByte(Asc(" "))
                            Next
                            wcsKeywordDeleted = True
                        End If
                    Next

                    ' Only blocks with a blanked card are written back, which keeps I/O low on
                    ' large files.
                    If wcsKeywordDeleted Then
                        ' Write back to the same block
                        fs.Seek(position, SeekOrigin.Begin)
                        fs.Write(headerBlock, 0, 2880)
                    End If

                    position += 2880
                End While

                fs.Flush()
            End Using

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Write a FITS Image to disk. All improved code goes here only (de-bug, etc.). Calling this method should be in *one place* only
    ''' </summary>
    ''' <param name="ParentFitsImage">the FITS image to write</param>
    ''' <param name="ImagePath">full path</param>
    Public Sub FitsImage_WriteImage(PM As PersistentMemory, ParentFitsImage As MyFITS.FITSImage, Optional mForcedBitpix As Integer = 0, Optional ImagePath As String = Nothing)
        Try
            ' Get original BITPIX to enforce consistency
            Dim originalBitpix As Integer = CInt(ParentFitsImage.Header.GetKeyValue("BITPIX"))
            Dim mBitpix As Integer

            ' True when every pixel lies within 0..2; such images are written as 32-bit float
            ' unless a BITPIX is forced.
            Dim ImageWithinZeroToTwo As Boolean = ParentFitsImage.Max <= 2 AndAlso ParentFitsImage.Min >= 0

            ' The order of precedence is: a forced non-zero BITPIX, then float for 0..2 data, then
            ' the original BITPIX if the data fits, then float, unless PreserveFitsFileSize keeps
            ' the integer type and rescales below.
            If IsSomething(mForcedBitpix) AndAlso mForcedBitpix <> 0 Then
                mBitpix = mForcedBitpix
            ElseIf ImageWithinZeroToTwo Then
                mBitpix = -32
            Else
                If DataFitsInRange(ParentFitsImage.Min, ParentFitsImage.Max, originalBitpix) Then
                    ' 1. First try original BITPIX if data fits
                    mBitpix = originalBitpix
                ElseIf Not PM.MainLevel.PreserveFitsFileSize Then
                    ' 3. If allowed, switch to Float32
                    mBitpix = -32
                Else
                    ' 4. Preserve integer - we still haven't determined how to scale the data
                    mBitpix = originalBitpix
                End If
            End If

            ' Determine if normalization needed
            Dim needsNormalization As Boolean = (mBitpix > 0) AndAlso
                                          (Not DataFitsInRange(ParentFitsImage.Min, ParentFitsImage.Max, mBitpix))

            Dim imageData As Double(,)
            ' Rescaling happens only for integer BITPIX values whose range cannot hold Min..Max.
            ' Example: 16-bit data spanning -100..70000 maps -100 to 0 and 70000 to 65535.
            If needsNormalization Then
                imageData = NormalizeDataForBitpix(ParentFitsImage.Image, mBitpix, ParentFitsImage.Min, ParentFitsImage.Max)
            Else
                imageData = ParentFitsImage.Image
            End If

            Dim typecode As TypeCode = BitpixToTypeCode(mBitpix)
            ' The image object is given the array actually written, so after a rescale the
            ' caller's image holds the rescaled values.
            ParentFitsImage.SetImage(imageData, True, True)

            If IsSomething(ImagePath) Then
                ParentFitsImage.WriteImage(ImagePath, typecode, True)
            Else
                ParentFitsImage.WriteImage(typecode, True)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Function DataFitsInRange(min As Double, max As Double, bitpix As Integer) As Boolean
        ' Returns the minimum and maximum possible value that can be encoded for each bitpix.
        Select Case bitpix
            Case 8
                ' 8 and 16 accept only non-negative values, 0..255 and 0..65535. The 32 and 64
                ' cases accept the signed ranges. Any other value, including negative float
                ' BITPIX, counts as fitting.
                Return min >= 0 AndAlso max <= 255
            Case 16
                Return min >= 0 AndAlso max <= 65535
            Case 32
                Return min >= Integer.MinValue AndAlso max <= Integer.MaxValue
            Case 64
                Return min >= Long.MinValue AndAlso max <= Long.MaxValue
            Case Else
                Return True ' For floats, assume OK unless known range is crazy
        End Select
    End Function

    ''' <summary>
    ''' Normalizes a floating-point image to a specified integer range using actual pixel values
    ''' </summary>
    ''' <param name="data">The image data array to normalize (2D array of Double)</param>
    ''' <param name="bitpix">Target FITS bitpix value (8, 16, 32, 64, or negative for floating point)</param>
    ''' <param name="actualMin">Actual minimum pixel value in the data</param>
    ''' <param name="actualMax">Actual maximum pixel value in the data</param>
    ''' <returns>Normalized image array with values in target range</returns>
    ''' <remarks>
    ''' This function scales pixel values to fit within the range supported by the specified bitpix:
    ''' - For positive bitpix (8-64): scales values from [actualMin, actualMax] to [intMin, intMax]
    ''' - For Float32 (bitpix = -32): no change (returns the original data)
    ''' - For Float64 (bitpix = -64): no change (returns the original data)
    ''' </remarks>
    Public Function NormalizeDataForBitpix(data As Double(,), bitpix As Integer, actualMin As Double, actualMax As Double) As Double(,)
        If bitpix = -32 OrElse bitpix = -64 Then
            Return data ' Use data as-is for floats
        End If

        Dim width = data.GetLength(0)
        Dim height = data.GetLength(1)

        Dim normalizedData(width - 1, height - 1) As Double

        ' Calculate scaling ranges
        Dim intMax As Double
        Dim intMin As Double

        Select Case bitpix
            Case 8
                intMin = 0
                intMax = 255
            Case 16
                intMin = 0
                intMax = 65535
            Case 32
                intMin = Integer.MinValue
                intMax = Integer.MaxValue
            Case 64
                intMin = Long.MinValue
                intMax = Long.MaxValue
            Case Else
                Throw New ArgumentException("Unsupported BITPIX value: " & bitpix)
        End Select

        ' With a zero range every pixel maps to intMin, because value - actualMin is then 0.
        Dim actualRange = actualMax - actualMin
        If actualRange = 0 Then actualRange = 1 ' Avoid divide-by-zero

        ' Example: 8-bit with data 10..20 gives a scale of 25.5, so 15 becomes 127.5. Values are
        ' not rounded here.
        Dim scale = (intMax - intMin) / actualRange

        ' Rescale
        Parallel.For(0, width,
            Sub(x)
                For y = 0 To height - 1
                    Dim value = data(x, y)
                    normalizedData(x, y) = (value - actualMin) * scale + intMin
                Next
            End Sub)

        Return normalizedData
    End Function

    ''' <summary>
    ''' Adds/modifies a keyword to a Fits File
    ''' </summary>
    ''' <param name="FilePath">Full path name of the fits file</param>
    ''' <param name="Keyword"></param>
    ''' <param name="KeywordValue"></param>
    ''' <param name="Comment"></param>
    Public Sub SetFitsKeywordValueComment(FilePath As String, Keyword As String, KeywordValue As Object, Comment As String)
        ' The temp file sits beside the target, so the Move stays a rename on one volume. An
        ' existing file of that name is overwritten.
        Dim tempFilePath As String = FilePath & ".tmp" ' Temp file to ensure atomic write

        Try
            ' Open file with shared read access
            Using stream As New FileStream(FilePath, FileMode.Open, FileAccess.Read)
                Dim fptr As New Fits(stream)
                Dim hdu = fptr.ReadHDU()
                Dim header As nom.tam.fits.Header = hdu.Header ' Get header
                ' The keyword is always stored upper-case.
                header.AddValue(Keyword.ToUpper, KeywordValue, Comment) ' Modify header

                ' Write to a temporary file first
                Using tempStream As New FileStream(tempFilePath, FileMode.Create)
                    Dim bstream As New BufferedDataStream(tempStream)
                    fptr.Write(bstream) ' Write updated header
                    ' Closing the buffered stream flushes its contents before tempStream is
                    ' disposed.
                    bstream.Close()
                End Using
            End Using

            ' Safely replace the original file
            File.Delete(FilePath)
            File.Move(tempFilePath, FilePath)

        Catch ex As Exception
            ' In case of failure, keep the original file intact
            If File.Exists(tempFilePath) Then
                File.Delete(tempFilePath) ' Cleanup temp file
            End If
        End Try
    End Sub

    '*************************************************************************************************************
    '    Cmag = -2.5 * LOG10(Cflux)
    '  where Cflux is the background-subtracted brightness in your chosen units (can be in raw counts or photons).
    '   Background subtraction can be done using one of the circular-annulus or rectangular-annulus method.
    '   Any constant factors, such as exposure time, aperture area, etc., in the Cflux will not affect the Cmag computed with the above formula,
    '       and can be ignored because they will just cancel out from the difference between two objects' Cmag's if you are computing relative photometry. 
    '       The natural logarithm (base e, or "ln") can used in place of the the base-10 log (ie LOG10) in the above equation. 
    ' Assuming "LOG" in your photometry package is a natural logarithm, then the numerical factor 0.4 in the formula
    '   in the above post (the previous message) is equivalent to -2.5/ln(10) since 1/ln(10) = 0.4343 = log10(e).
    '*************************************************************************************************************
    Public Function InstrumentalMag(Intensity As Double) As Double
        If InvalidDouble(Intensity) Then Return Double.NaN
        Try
            ' Example: 100 gives -5. Zero gives -Infinity and a negative value gives NaN, because
            ' Math.Log10 returns these instead of throwing.
            Return -2.5 * Math.Log10(Intensity)
        Catch ex As Exception
            Return Double.NaN
        End Try
    End Function

    ''' <summary>
    ''' Copies header keyword from one header (source header) to another (target header)
    ''' </summary>
    ''' <param name="sourceHeader"></param>
    ''' <param name="targetHeader"></param>
    Public Sub CopyHeader(sourceHeader As MyFITS.FITSHeader, targetHeader As MyFITS.FITSHeader)
        '   copies keyword(s) from Header to Fits
        Try
            Dim i As Integer = 0
            Do
                Dim Keyname = sourceHeader.GetKeyName(i)
                If Keyname Is Nothing OrElse Keyname.Trim.ToUpper = "END" Then Exit Do
                Dim KeywordValue = sourceHeader.GetKeyValue(i)
                Dim comment = sourceHeader.GetKeyComment(i)
                ' An exception ends the copy silently, and keys already copied stay in the target.
                targetHeader.SetKey(Keyname, KeywordValue, comment, True, -1)
                i += 1
            Loop
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' If image has negative values, translates the entire image until min value is zero
    ''' </summary>
    ''' <param name="lhs_img"></param>
    ''' <returns></returns>
    Public Function NegativeToZero(lhs_img As MyFITS.FITSImage) As Double(,)
        Dim newimg As Double(,) = New Double(lhs_img.Width - 1, lhs_img.Height - 1) {}
        '   If image has negative values, translates the entire image until min value is zero
        Parallel.For(0, lhs_img.Width, Sub(func_x)
                                           For func_y As Integer = 0 To lhs_img.Height - 1
                                               Dim value As Double = lhs_img.Image(func_x, func_y)
                                               ' Pixels are shifted up by a negative Min only, so
                                               ' with Min 0 or above they keep their values (a NaN
                                               ' pixel gives 0 either way). Example: Min -100 turns
                                               ' 150 into 250.
                                               newimg(func_x, func_y) = If(value - Math.Min(lhs_img.Min, 0) >= 0, value - Math.Min(lhs_img.Min, 0), 0)
                                           Next
                                       End Sub)
        Return newimg
    End Function

    ''' <summary>
    ''' If image pixel value is zero, rescale pixel value with the median of neighboring non-zero pixels
    ''' </summary>
    ''' <param name="lhs_img"></param>
    ''' <param name="flatMean"></param>
    ''' <param name="windowSize"></param>
    ''' <param name="minValidNeighbors"></param>
    ''' <returns></returns>
    Public Function FixZeroFlatPixels(lhs_img As MyFITS.FITSImage, flatMean As Double, Optional windowSize As Integer = 5, Optional minValidNeighbors As Integer = 5) As Double(,)
        Dim Width As Integer = lhs_img.Width
        Dim Height As Integer = lhs_img.Height
        Dim newimg(Width - 1, Height - 1) As Double
        Dim halfWindow As Integer = windowSize \ 2
        ' windowSize*windowSize - 1
        Dim ArrayMaxIndex As Integer = windowSize * windowSize - 1
        Parallel.For(0, Width, Sub(x)
                                   ' Pre-allocation of the array outside the loop ===========================================
                                   ' Instead of allocating this array millions of times, we allocate it once per (x) outer loop.
                                   Dim neighborhood(ArrayMaxIndex) As Double
                                   '==========================================================================================
                                   For y As Integer = 0 To Height - 1
                                       Dim centerPixel As Double = lhs_img.Image(x, y)
                                       newimg(x, y) = centerPixel
                                       ' Only exact zeros are replaced, and only by flatMean. A
                                       ' zero needs minValidNeighbors non-zero values in the
                                       ' window, clipped at the image edges, or it stays zero.
                                       ' With the defaults, that is 5 of up to 24 neighbors in a 5
                                       ' x 5 window.
                                       If centerPixel = 0 Then
                                           Dim count As Integer = 0
                                           For dy As Integer = -halfWindow To halfWindow
                                               Dim ny As Integer = y + dy
                                               If ny < 0 OrElse ny >= Height Then Continue For
                                               For dx As Integer = -halfWindow To halfWindow
                                                   Dim nx As Integer = x + dx
                                                   If nx < 0 OrElse nx >= Width Then Continue For
                                                   Dim neighborValue As Double = lhs_img.Image(nx, ny)
                                                   If neighborValue <> 0 Then
                                                       neighborhood(count) = neighborValue
                                                       count += 1
                                                       ' Early exit if maxNeighbors reached
                                                       If count >= minValidNeighbors Then
                                                           Exit For
                                                       End If
                                                   End If
                                               Next
                                               ' Early exit for dy loop if enough neighbors found
                                               If count >= minValidNeighbors Then
                                                   Exit For
                                               End If
                                           Next
                                           If count >= minValidNeighbors Then
                                               newimg(x, y) = flatMean
                                           End If
                                       End If
                                   Next
                               End Sub)
        Return newimg
    End Function

    Private Function MedianOfSlice(arr As Double(), count As Integer) As Double
        ' The copy leaves the caller's buffer unsorted. count must be at least 1. Example: 5, 1,
        ' 3, 9 sorts to 1, 3, 5, 9, giving (3 + 5) / 2 = 4.
        Dim slice(count - 1) As Double
        Array.Copy(arr, slice, count)
        Array.Sort(slice)
        If count Mod 2 = 1 Then
            Return slice(count \ 2)
        Else
            Return (slice(count \ 2 - 1) + slice(count \ 2)) / 2.0
        End If
    End Function

    Public Function EnsemblePhotometry(mIDCard As IDCard) As Boolean
        '   Need at least 2 very good non-variable comparison stars ("A..." See logbook)
        If mIDCard.ListOfRefStars.Count <= 1 Then Return False
        Dim usableCompStars As Integer = 0

        For Each cmpstar In mIDCard.ListOfRefStars
            If Not cmpstar.Disabled AndAlso IsSomething(cmpstar.ApertureResults) AndAlso cmpstar.ApertureResults.Count >= 1 Then usableCompStars += 1
            If usableCompStars >= 2 Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Transforms magntidues UBVRI to into magnitudes Sloan's SU SG SR SI SZ
    ''' </summary>
    ''' <param name="SU"></param>
    ''' <param name="SG"></param>
    ''' <param name="SR"></param>
    ''' <param name="SI"></param>
    ''' <param name="SZ"></param>
    ''' <param name="U"></param>
    ''' <param name="B"></param>
    ''' <param name="V"></param>
    ''' <param name="R"></param>
    ''' <param name="I"></param>
    ''' <returns></returns>
    Public Function CalculateSU_SG_SR_SI_SZ_from_UBVRI(ByRef SU As Double, ByRef SG As Double, ByRef SR As Double, ByRef SI As Double, ByRef SZ As Double, U As Double, B As Double, V As Double, R As Double, I As Double) As Boolean
        CalculateSU_SG_SR_SI_SZ_from_UBVRI = False

        ' Steps run in order because later ones use SR and SG from earlier ones. Outputs whose
        ' inputs are missing keep their incoming values, and True means at least one step ran.
        ' Example: B = 10.5 and V = 10 give SG = 10.18 and SR = 9.90.
        If IsNotZero(B) AndAlso IsNotZero(V) Then
            '   Rozenberg http://2aa9ed4f7d9e8ab5aee0-23fd837bd54079d3fef06c399d3cbbc5.r19.cf2.rackcdn.com/SUSS.1.177-184_MNRAS52.pdf BASS paper, page 5, top
            SG = V + 0.60 * (B - V) - 0.12
            SR = V - 0.42 * (B - V) + 0.11
            CalculateSU_SG_SR_SI_SZ_from_UBVRI = True
        End If
        ' SR is ByRef, so when B or V is missing, the value the caller passed in feeds SI and SZ
        ' here.
        If IsNotZero(R) AndAlso IsNotZero(I) AndAlso IsNotZero(SR) Then
            '   Lupton  http://www.sdss.org/dr5/algorithms/sdssUBVRITransform.html#Lupton2005
            SI = SR - 0.91 * (R - I) + 0.20
            SZ = SR - 1.72 * (R - I) + 0.41
            CalculateSU_SG_SR_SI_SZ_from_UBVRI = True
        End If
        If IsNotZero(U) AndAlso IsNotZero(B) AndAlso IsNotZero(SG) Then
            '   Rozenberg http://2aa9ed4f7d9e8ab5aee0-23fd837bd54079d3fef06c399d3cbbc5.r19.cf2.rackcdn.com/SUSS.1.177-184_MNRAS52.pdf BASS paper, page 6, top, U
            SU = SG + 1.28 * (U - B) + 1.13
            CalculateSU_SG_SR_SI_SZ_from_UBVRI = True
        End If
    End Function

    ''' <summary>
    ''' Transforms magntidues Sloan's SU SG SR SI to magntidues UBVRI
    ''' </summary>
    ''' <param name="U"></param>
    ''' <param name="B"></param>
    ''' <param name="V"></param>
    ''' <param name="R"></param>
    ''' <param name="I"></param>
    ''' <param name="SU"></param>
    ''' <param name="SG"></param>
    ''' <param name="SR"></param>
    ''' <param name="SI"></param>
    ''' <returns></returns>
    Public Function CalculateUBVRI_from_SU_SG_SR_SI(ByRef U As Double, ByRef B As Double, ByRef V As Double, ByRef R As Double, ByRef I As Double, SU As Double, SG As Double, SR As Double, SI As Double) As Boolean
        CalculateUBVRI_from_SU_SG_SR_SI = False
        ' V and B from this step feed R and U in the later steps, so the order matters.
        If IsNotZero(SG) AndAlso IsNotZero(SR) Then
            '   Rozenberg http://2aa9ed4f7d9e8ab5aee0-23fd837bd54079d3fef06c399d3cbbc5.r19.cf2.rackcdn.com/SUSS.1.177-184_MNRAS52.pdf BASS paper, page 5, top
            '   SG = V + 0.60 * (B - V) - 0.12
            '   SR = V - 0.42 * (B - V) + 0.11
            V = SG - 0.59 * (SG - SR) - 0.01
            B = SG + 0.39 * (SG - SR) + 0.21
            CalculateUBVRI_from_SU_SG_SR_SI = True
        End If
        If IsNotZero(V) AndAlso IsNotZero(SR) AndAlso IsNotZero(SI) Then
            '   Lupton  http://www.sdss.org/dr5/algorithms/sdssUBVRITransform.html#Lupton2005
            '   SI = SR - 0.91 * (R - I) + 0.20
            '   SZ = SR - 1.72 * (R - I) + 0.41
            R = V - 1.09 * (SR - SI) - 0.22
            I = R - 1.0 * (SR - SI) - 0.21
            CalculateUBVRI_from_SU_SG_SR_SI = True
        End If
        If IsNotZero(B) AndAlso IsNotZero(SU) AndAlso IsNotZero(SG) Then
            '   Rozenberg http://2aa9ed4f7d9e8ab5aee0-23fd837bd54079d3fef06c399d3cbbc5.r19.cf2.rackcdn.com/SUSS.1.177-184_MNRAS52.pdf BASS paper, page 6, top, U
            '   SU = SG + 1.28 * (U - B) + 1.13
            U = B + 0.78 * (SU - SG) - 0.88
            CalculateUBVRI_from_SU_SG_SR_SI = True
        End If
    End Function

    ''' <summary>
    ''' Transforms altogether the "extras" R, I and SZ magnitudes from V, SR and SI magnitudes
    ''' </summary>
    ''' <param name="R"></param>
    ''' <param name="I"></param>
    ''' <param name="SZ"></param>
    ''' <param name="V"></param>
    ''' <param name="SR"></param>
    ''' <param name="SI"></param>
    ''' <returns></returns>
    Public Function CalculateR_I_SZ_from_V_SR_SI(ByRef R As Double, ByRef I As Double, ByRef SZ As Double, V As Double, SR As Double, SI As Double) As Boolean
        CalculateR_I_SZ_from_V_SR_SI = False

        If IsNotZero(V) AndAlso IsNotZero(SR) AndAlso IsNotZero(SI) Then
            '   Lupton  http://www.sdss.org/dr5/algorithms/sdssUBVRITransform.html#Lupton2005
            '   SI = SR - 0.91 * (R - I) + 0.20
            '   SZ = SR - 1.72 * (R - I) + 0.41
            R = V - 1.09 * (SR - SI) - 0.22
            I = R - 1.0 * (SR - SI) - 0.21
            SZ = SR - 1.72 * (R - I) + 0.41
            CalculateR_I_SZ_from_V_SR_SI = True
        End If
    End Function

    Public Function IsNotZero(x As Object) As Boolean
        ' Zero and NaN both mean "no magnitude" to the transforms above.
        If Double.IsNaN(x) Then Return False
        If x = 0 Then Return False
        Return True
    End Function

    Public Sub ComputeMissingMagnitudes(ByRef mStar As PhotometricCatalogBase.PCS)
        '   Use magntidues transformations to compute "missing", i.e not listed magntidues

        Select Case My.Forms.PhotoRT.PM.MainLevel.SelectedMagTrans

            Case 1 ' No trans
                mStar.Comment = ""

            Case 2 ' Multi Filter UCAC4 magntiude first (Uxmag Bxmag Vxmag Ixmag)
                If CalculateUBVRI_from_SU_SG_SR_SI(mStar.BigUmag, mStar.Bmag, mStar.Vmag, mStar.BigRmag, mStar.BigImag, mStar.umag, mStar.gmag, mStar.rmag, mStar.imag) Then
                    mStar.BigUcalc = True
                    mStar.Bcalc = True
                    mStar.Vcalc = True
                    mStar.BigRcalc = True
                    mStar.BigIcalc = True
                    mStar.Comment = "UBVRI from Sloan u g r i"
                End If

            Case 3 '(umag gmag rmag imag zmag) given first (Sloan catalog) 
                If CalculateSU_SG_SR_SI_SZ_from_UBVRI(mStar.umag, mStar.gmag, mStar.rmag, mStar.imag, mStar.zmag, mStar.BigUmag, mStar.Bmag, mStar.Vmag, mStar.BigRmag, mStar.BigImag) Then
                    mStar.ucalc = True
                    mStar.gcalc = True
                    mStar.rcalc = True
                    mStar.icalc = True
                    mStar.zcalc = True
                    mStar.Comment = "Sloan u g r i z from UBVRI"
                End If

            Case 4 '(aavso V)
                If CalculateR_I_SZ_from_V_SR_SI(mStar.BigRmag, mStar.BigImag, mStar.zmag, mStar.Vmag, mStar.rmag, mStar.imag) Then
                    mStar.BigRcalc = True
                    mStar.BigIcalc = True
                    mStar.zcalc = True
                    mStar.Comment = "APASS R I z from V r i"
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Converts user-specified filter name into its equivalent in VizieR catalog first column header
    ''' </summary>
    ''' <param name="UserSpecifiedFilterName"></param>
    ''' <returns></returns>
    Public Function FilterMapping(PM As PersistentMemory, UserSpecifiedFilterName As String) As String
        Dim mappingSetting As String = PM.PhotometryForm.FilterMapping_Clear
        ' Each setting is a comma-separated list, trimmed and upper-cased. Groups are tested in a
        ' fixed order, so a name listed under two filters maps to the earlier one. The user's name
        ' is upper-cased but not trimmed, and an unmatched name gives "Unknown".
        Dim filterNames As String() = mappingSetting.Split(","c).Select(Function(value As String) value.Trim().ToUpper()).ToArray()
        If filterNames.Contains(UserSpecifiedFilterName.ToUpper) Then Return "Clear"

        mappingSetting = PM.PhotometryForm.FilterMapping_B
        filterNames = mappingSetting.Split(","c).Select(Function(value As String) value.Trim().ToUpper()).ToArray()
        If filterNames.Contains(UserSpecifiedFilterName.ToUpper) Then Return "B"

        mappingSetting = PM.PhotometryForm.FilterMapping_V
        filterNames = mappingSetting.Split(","c).Select(Function(value As String) value.Trim().ToUpper()).ToArray()
        If filterNames.Contains(UserSpecifiedFilterName.ToUpper) Then Return "V"

        mappingSetting = PM.PhotometryForm.FilterMapping_R
        filterNames = mappingSetting.Split(","c).Select(Function(value As String) value.Trim().ToUpper()).ToArray()
        If filterNames.Contains(UserSpecifiedFilterName.ToUpper) Then Return "R"

        mappingSetting = PM.PhotometryForm.FilterMapping_I
        filterNames = mappingSetting.Split(","c).Select(Function(value As String) value.Trim().ToUpper()).ToArray()
        If filterNames.Contains(UserSpecifiedFilterName.ToUpper) Then Return "I"

        mappingSetting = PM.PhotometryForm.FilterMapping_SG
        filterNames = mappingSetting.Split(","c).Select(Function(value As String) value.Trim().ToUpper()).ToArray()
        If filterNames.Contains(UserSpecifiedFilterName.ToUpper) Then Return "SG"

        mappingSetting = PM.PhotometryForm.FilterMapping_SR
        filterNames = mappingSetting.Split(","c).Select(Function(value As String) value.Trim().ToUpper()).ToArray()
        If filterNames.Contains(UserSpecifiedFilterName.ToUpper) Then Return "SR"

        mappingSetting = PM.PhotometryForm.FilterMapping_SI
        filterNames = mappingSetting.Split(","c).Select(Function(value As String) value.Trim().ToUpper()).ToArray()
        If filterNames.Contains(UserSpecifiedFilterName.ToUpper) Then Return "SI"

        mappingSetting = PM.PhotometryForm.FilterMapping_SZ
        filterNames = mappingSetting.Split(","c).Select(Function(value As String) value.Trim().ToUpper()).ToArray()
        If filterNames.Contains(UserSpecifiedFilterName.ToUpper) Then Return "SZ"

        Return "Unknown"
    End Function

    Public Function UseBlindSolving(RA As Double, DE As Double) As Boolean
        ' -999 in either coordinate marks the position as unknown. The test is exact equality.
        Return (RA = -999 OrElse DE = -999)
    End Function

End Module
