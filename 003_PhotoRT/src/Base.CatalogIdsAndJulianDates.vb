Option Compare Text

Imports System.Globalization
Imports System.Math
Imports System.Collections.Concurrent
Imports Microsoft.Win32
Imports StarCatalogues
Imports System.IO
Imports ReportingEngine
Imports System.Text.RegularExpressions
Imports System.Net.Mail

Partial Public Module Base

    ''' <summary>
    ''' Passes only when the region query returns more than 90 entries and more than 90 distinct
    ''' ones. Result stays empty on success. An IOException here comes from the retry helper after
    ''' 10 failed opens.
    ''' </summary>
    Public Function UCAC4baseTest(PM As PersistentMemory, ByRef Result As String) As Boolean
        Try
            Result = ""
            Dim mUCAC4 As StarCatalogues.UCAC4.UCAC4Catalogue = Nothing
            TryCreateUCAC4Catalogue(PM.MainLevel.UCAC4ReferencePath & "\u4b", PhotoRT.DocumentsFolder, mUCAC4)

            ' The query arguments are fixed; only the number of returned entries matters to the
            ' test.
            Dim starsWeNeed = mUCAC4.GetStarsInRegion(172, 56, 0.5, 17, 2000)
            ' Distinct uses the element type's default equality. A catalogue that returns one
            ' record many times therefore passes the raw count but not this one.
            Dim NumUniqueStars = starsWeNeed.Distinct.Count
            If NumUniqueStars < 90 Then Result = "all identical entries"
            Return (starsWeNeed.Count > 90) And (NumUniqueStars > 90)
        Catch ex As IOException
            Result = "Phoranso was unable to access ucac4.ind" & vbCrLf & "This usually happens when antivirus software is scanning the file at the same moment Phoranso needs it." & vbCrLf & "You can prevent it by adding the Phoranso folder to your antivirus program's exclusion/allow list." & vbCrLf & "Check your antivirus software's settings for an option like Exclusions/Scan Exceptions/Trusted Files."
            Return False
        Catch ex As Exception
            Result = "UCAC4 access failed. "
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Retries only IOException, up to 10 attempts with 1 s between them, so about 9 s pass before
    ''' the last failure is rethrown with the original as InnerException. Other exceptions propagate
    ''' at once.
    ''' </summary>
    Private Function TryCreateUCAC4Catalogue(path As String, docFolder As String, ByRef mUCAC4 As StarCatalogues.UCAC4.UCAC4Catalogue) As Boolean
        Dim attempt As Integer = 0
        While attempt < 10
            Try
                mUCAC4 = New StarCatalogues.UCAC4.UCAC4Catalogue(path, docFolder)
                Return True ' Success, return true
            Catch ex As System.IO.IOException
                attempt += 1
                If attempt >= 10 Then ' After 10 tries
                    Throw New System.IO.IOException("The process cannot access the file " & docFolder & "\ucac4.ind because it Is being used by another process", ex)
                Else
                    Threading.Thread.Sleep(1000) ' Wait for 1 second before retrying
                End If
            End Try
        End While
        ' Unreachable: every pass either returns True or, on the tenth IOException, throws.
        Return False ' Should not reach here, but just in case
    End Function

    Public Function UseMultipleRingsets(ByVal PM As PersistentMemory) As Boolean
        Return PM.MainLevel.MultipleRingsetsEnabled
    End Function

    ''' <summary>
    ''' Sorts the caller's list in place. Returns -1 on any failure, including an empty list, where
    ''' Average throws. Example: 2, 2, 2, 2, 2, 8 has mean 3 and population standard deviation
    ''' 2.236. Only 8 has |z| &gt; 2 (2.24), so k = 1, and the median of 2, 2, 2, 2 is 2.
    ''' </summary>
    Public Function CalculatePercentileMeanFWHM(fwhmList As List(Of Double)) As Double
        Try
            ' Step 1: Sort the list of FWHM values
            fwhmList.Sort()

            ' Step 2: Determine k using Z-Score method
            Dim k As Integer = DetermineKUsingZScore(fwhmList, 2) ' Z-Score threshold of 2

            ' Step 3: Calculate the median excluding extremes
            Return CalculateMedianExcludingExtremes(fwhmList, k)
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' data must already be sorted ascending, or skipping k from each end removes arbitrary values.
    ''' Requires 0 &lt;= k and 2k &lt; Count, so at least one value remains. Example: 7 values with
    ''' k = 2 keep 3, and the median is the middle one of those.
    ''' </summary>
    Function CalculateMedianExcludingExtremes(data As List(Of Double), k As Integer) As Double
        ' Validate inputs
        If data Is Nothing OrElse data.Count = 0 Then
            Throw New ArgumentException("The data list cannot be null Or empty.")
        End If
        If k < 0 OrElse k * 2 >= data.Count Then
            Throw New ArgumentException("Invalid value Of k: Too many values excluded.")
        End If

        ' Take the subset of data excluding the k smallest and k largest values
        Dim subset As List(Of Double) = data.Skip(k).Take(data.Count - 2 * k).ToList()

        ' Calculate the median of the subset
        Dim n As Integer = subset.Count
        If n Mod 2 = 1 Then
            ' If odd, the median Is the middle value
            Return subset(n \ 2)
        Else
            ' If even, the median Is the average of the two middle values
            Return (subset(n \ 2 - 1) + subset(n \ 2)) / 2
        End If
    End Function

    ''' <summary>
    ''' Counts values more than threshold standard deviations from the mean on either side. The
    ''' caller then trims that many values from each end, not only from the side where they lie.
    ''' </summary>
    Private Function DetermineKUsingZScore(Mdata As List(Of Double), threshold As Double) As Integer
        Dim Mean = Mdata.Average()
        ' Population standard deviation: it divides by Count, not Count - 1.
        Dim stdDev = Math.Sqrt(Mdata.Average(Function(v) (v - Mean) ^ 2))

        Dim k As Integer = 0
        For Each value In Mdata
            ' When every value is equal, stdDev is 0 and each z is 0/0 = NaN. NaN > threshold is
            ' False, so k stays 0.
            Dim zScore = Math.Abs((value - Mean) / stdDev)
            If zScore > threshold Then
                k += 1
            End If
        Next

        Return k
    End Function

    ''' <summary>
    ''' Returns values(CInt(percentile * Count)) from a list the caller must have sorted. CInt
    ''' rounds half to even: for 10 values, 0.25 gives index 2 (2.5 rounds to 2). A percentile of
    ''' 1.0 gives index Count, which is out of range.
    ''' </summary>
    Public Function GetPercentile(values As List(Of Double), percentile As Double) As Double
        Dim index As Integer = CInt(percentile * values.Count)
        Return values(index)
    End Function

    ' Convert pixel coordinates to RA and Dec, specifying a physical pixel scale in arcseconds per pixel and a rotation angle.
    Function XYToRaDecUsingPicScaleAndRotAngle(X As Double, Y As Double, ByVal X0 As Double, ByVal Y0 As Double, ByVal RA0deg As Double, ByVal Dec0deg As Double, ByVal scaleArcsec As Double, ByVal thetaDeg As Double) As (Double, Double)
        ' Subtract off a pixel since the X,Y coordinates from PHotranso are 1-indexed whereas any RA,Dec converter will expect 0-indexing
        X = X - 1
        ' X0 and Y0 are not shifted, so they must already be 0-indexed.
        Y = Y - 1

        ' Convert pixel offsets to arcseconds
        Dim xPixels As Double = (X - X0)
        ' These hold pixel offsets; the pixel scale is applied through
        ' scaleDeg below.
        Dim yPixels As Double = (Y - Y0)

        ' Convert arcsec offsets to degrees
        Dim scaleDeg = scaleArcsec / 3600
        ' Rotates the pixel offsets by thetaDeg and scales them to degrees. Example: theta 0, 1.5
        ' arcsec per pixel and X - X0 = 100 give deltaRA = 150 arcsec = 0.041667 degrees.
        Dim deltaRA As Double = scaleDeg * (xPixels * Math.Cos(thetaDeg * Math.PI / 180) - yPixels * Math.Sin(thetaDeg * Math.PI / 180))
        Dim deltaDec As Double = scaleDeg * (xPixels * Math.Sin(thetaDeg * Math.PI / 180) + yPixels * Math.Cos(thetaDeg * Math.PI / 180))

        ' Convert RA and Dec to radians
        Dim deltaRAR As Double = deltaRA * Math.PI / 180
        Dim deltaDecR As Double = deltaDec * Math.PI / 180
        Dim RA0radians As Double = RA0deg * Math.PI / 180
        Dim Dec0radians As Double = Dec0deg * Math.PI / 180

        ' Compute RA and Dec
        Dim mRa As Double
        Dim mDec As Double
        Dim r As Double = Math.Sqrt(deltaRAR * deltaRAR + deltaDecR * deltaDecR)
        ' Inverse gnomonic (tangent-plane) projection: r is the radial distance on the plane in
        ' radians, and c is the angular distance on the sky.
        Dim c As Double = Math.Atan(r)

        Dim sinDec0 As Double = Math.Sin(Dec0radians)
        Dim cosDec0 As Double = Math.Cos(Dec0radians)

        Dim sinc As Double = Math.Sin(c)
        Dim cosc As Double = Math.Cos(c)

        ' r = 0 means the pixel is the reference pixel, where the formulas would divide 0 by 0.
        If r <> 0 Then
            mDec = Math.Asin(cosc * sinDec0 + (deltaDecR * sinc * cosDec0) / r)
            mRa = RA0radians + Math.Atan2(deltaRAR * sinc, r * cosDec0 * cosc - deltaDecR * sinDec0 * sinc)
        Else
            mDec = Dec0radians
            mRa = RA0radians
        End If

        ' Convert RA and Dec from radians to degrees
        mRa = (mRa * 180 / Math.PI) Mod 360
        If mRa < 0 Then
            mRa += 360
        End If
        mDec = mDec * 180 / Math.PI

        Return (mRa, mDec)
    End Function

    ' Convert RA and Dec to pixel coordinates, specifying a physical pixel scale in arcseconds per pixel and a rotation angle.
    Function RaDecToXYUsingPicScaleAndRotAngle(RAdeg As Double, Decdeg As Double, ByVal X0 As Double, ByVal Y0 As Double, ByVal RA0deg As Double, ByVal Dec0deg As Double, ByVal scaleArcsec As Double, ByVal thetaDeg As Double) As (Double, Double)
        ' Convert RA and Dec to radians
        Dim RAradians As Double = RAdeg * Math.PI / 180
        Dim Decradians As Double = Decdeg * Math.PI / 180
        Dim RA0radians As Double = RA0deg * Math.PI / 180
        Dim Dec0radians As Double = Dec0deg * Math.PI / 180

        ' Compute tangent plane coordinates (xT, yT) in degrees
        Dim cosDec As Double = Math.Cos(Decradians)
        Dim sinDec As Double = Math.Sin(Decradians)
        Dim cosDec0 As Double = Math.Cos(Dec0radians)
        Dim sinDec0 As Double = Math.Sin(Dec0radians)
        Dim cosDeltaRA As Double = Math.Cos(RAradians - RA0radians)
        Dim sinDeltaRA As Double = Math.Sin(RAradians - RA0radians)
        ' denom is the cosine of the angular distance from (RA0, Dec0). It is zero 90 degrees
        ' away, where xT and yT become infinite, and negative beyond that. Only points within 90
        ' degrees project meaningfully.
        Dim denom As Double = sinDec0 * sinDec + cosDec0 * cosDec * cosDeltaRA
        Dim xT As Double = (cosDec * sinDeltaRA) / denom
        Dim yT As Double = (cosDec0 * sinDec - sinDec0 * cosDec * cosDeltaRA) / denom
        ' xT and yT are standard coordinates in radians; 0.01 rad becomes 0.573 degrees.
        Dim xTdeg As Double = xT * 180 / Math.PI
        Dim yTdeg As Double = yT * 180 / Math.PI

        ' Convert tangent plane coordinates from degrees to pixel coordinates
        Dim scaleDeg As Double = scaleArcsec / 3600
        Dim DeltaX As Double = xTdeg / scaleDeg
        Dim DeltaY As Double = yTdeg / scaleDeg

        ' Apply rotation
        Dim theta As Double = thetaDeg * Math.PI / 180
        Dim cosTheta As Double = Math.Cos(theta)
        Dim sinTheta As Double = Math.Sin(theta)
        ' Rotation by -theta, the inverse of the rotation in XYToRaDecUsingPicScaleAndRotAngle.
        Dim xRotated As Double = DeltaX * cosTheta + DeltaY * sinTheta
        Dim yRotated As Double = -DeltaX * sinTheta + DeltaY * cosTheta

        ' Add the reference pixel coordinates
        Dim mX As Double = X0 + xRotated
        Dim mY As Double = Y0 + yRotated

        Return (mX, mY)
    End Function

    ' Return the pixel scale in arcseconds per pixel from a World Coordinate System header class.
    Public Function ImageScaleArcSecFromWCS(ByVal WCSHeader As WCStransform.iWCSheader) As Double

        Try
            ' Calculate the pixel scale if the CD matrix elements are available
            If WCSHeader.CD1_1 <> 0 Then
                Dim mScaleArcSecPerPixel As Double
                ' CD elements are in degrees per pixel; the scale is the square root of the CD
                ' determinant times 3600. Example: CD1_1 = CD2_2 = 0.0004 with zero cross terms
                ' gives sqrt(1.6e-7) = 0.0004 degrees = 1.44 arcsec. The determinant is negative for
                ' the usual orientation (east left), so its size is taken.
                mScaleArcSecPerPixel = Math.Sqrt(Math.Abs(WCSHeader.CD1_1 * WCSHeader.CD2_2 - WCSHeader.CD1_2 * WCSHeader.CD2_1)) * 3600
                If Double.IsNaN(mScaleArcSecPerPixel) Then Return -1
                Return mScaleArcSecPerPixel
            Else
                ' If CD matrix elements are zero, return -1
                Return -1
            End If
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ' Return the rotation angle in degrees from a World Coordinate System header class.
    Public Function RollAngleDegreesFromWCS(ByVal WCSHeader As WCStransform.iWCSheader) As Double
        Try
            ' Calculate the roll angle if the CD matrix elements are available
            Dim rollAngleDegrees As Double
            ' Atan2 gives [-180, 180] degrees, and negatives are moved up by 360, so the result
            ' lies in [0, 360). Example: CD2_1 = -0.0004 and CD1_1 = 0.0004 give -45, returned as
            ' 315. Failure returns NaN here, not -1 as in ImageScaleArcSecFromWCS.
            rollAngleDegrees = Math.Atan2(WCSHeader.CD2_1, WCSHeader.CD1_1) * 180 / Math.PI

            ' Ensure the roll angle is within the range [0, 360)
            If (rollAngleDegrees < 0) Then
                rollAngleDegrees = rollAngleDegrees + 360
            End If

            Return rollAngleDegrees
        Catch ex As Exception
            Return Double.NaN
        End Try
    End Function

    Public Function IsValidAUID(input As String) As Boolean
        Try
            ' Any string containing "AUID" is accepted without the pattern. String.Contains is
            ' ordinal and ignores Option Compare Text. The regex is case-sensitive, so the letters
            ' must be upper case. Null input throws inside the Try and returns False.
            If input.Contains("AUID") Then Return True
            Dim AUIDpattern As String = "^\d{3}-[A-Z]{3}-\d{3}$"
            Dim AUIDregex As New Regex(AUIDpattern)
            Dim AUIDmatch As Match = AUIDregex.Match(input)
            Return AUIDmatch.Success
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' ByRef: when "UCAC4" is present it is removed from the caller's string. Otherwise any
    ''' 10-character string passes, whatever its content.
    ''' </summary>
    Public Function IsValidUCAC4id(ByRef UCACStr As String) As Boolean
        Try
            If UCACStr.Contains("UCAC4") Then
                UCACStr = ReplaceInStr(UCACStr, "UCAC4", "").Trim
                Return True
            End If
            If UCACStr.Length <> 10 Then Return False
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same contract, with the "APASS DR10" prefix and an 11-character length.
    ''' </summary>
    Public Function IsValidAPASSDR10id(ByRef ApassStr As String) As Boolean
        Try
            If ApassStr.Contains("APASS DR10") Then
                ApassStr = ReplaceInStr(ApassStr, "APASS DR10", "").Trim
                Return True
            End If
            If ApassStr.Length <> 11 Then Return False
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True for any non-null string. Only an id containing "ApassDR10" (case-sensitive
    ''' Contains) is rewritten, and it is upper-cased before "APASSDR10-" is removed. In
    ''' ExtractPhotometricCatalogAndID_ES this makes it match every id not claimed by an earlier
    ''' test.
    ''' </summary>
    Public Function IsValidTorvirenAPASSDR10id(ByRef ApassStr As String) As Boolean
        Try
            If ApassStr.Contains("ApassDR10") Then
                ApassStr = ReplaceInStr(ApassStr.ToUpper, "APASSDR10-", "").Trim
                Return True
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Requires "ATLAS" and more than 20 characters, which also keeps Substring(6) in the callers
    ''' from throwing.
    ''' </summary>
    Public Function IsValidATLASid(ByRef AtlasStr As String) As Boolean
        Try
            If AtlasStr.Contains("ATLAS") AndAlso AtlasStr.Length > 20 Then
                Return True
            End If
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Sub ExtractPhotometricCatalogAndID(mStar As APR.PhotometricStar, ByRef Catalog As String, ByRef ID As String)
        Try
            ' The IsValid checks take their argument ByRef and may strip a catalogue prefix from
            ' it, so they get this local copy. mStar.ID stays whole for the Substring calls below.
            Dim IngestedID As String = mStar.ID
            ' A non-empty Label marks the star as AUID whatever its id looks like. Exceptions are
            ' swallowed, leaving Catalog and ID as the caller passed them.
            If mStar.Label <> "" Then
                Catalog = "AUID"
                ID = IngestedID
            ElseIf IsValidUCAC4id(IngestedID) Then
                Catalog = "UCAC4"
                ' IndexOf returns -1 when there is no space, so the whole id is kept.
                ID = mStar.ID.Substring(mStar.ID.IndexOf(" ") + 1)
            ElseIf IsValidAPASSDR10id(IngestedID) Then
                Catalog = "APASS DR10"
                ID = mStar.ID.Substring(mStar.ID.IndexOf(" ") + 1)
            ElseIf IsValidATLASid(IngestedID) Then
                Catalog = "ATLAS"
                ID = mStar.ID.Substring(6)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Uses the stored catalogue name instead of pattern tests; an unknown name leaves Catalog and
    ''' ID unchanged.
    ''' </summary>
    Public Sub ExtractPhotometricCatalogAndID(mStar As ReportingEngine.cPhotometricStar, ByRef Catalog As String, ByRef ID As String)
        Try
            Dim IngestedID As String = mStar.PhotometricCatalogID
            If mStar.PhotometricCatalogName = "UCAC4" Then
                Catalog = "UCAC4"
                ID = UCAC4IdConverter(IngestedID)
            ElseIf mStar.PhotometricCatalogName = "AUID" Then
                Catalog = "AUID"
                ID = IngestedID
            ElseIf mStar.PhotometricCatalogName = "APASS DR10" Then
                Catalog = "APASS DR10"
                ID = IngestedID
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub ExtractPhotometricCatalogAndID_ES(mStar As FitsFile.PhoransoStar, ByRef Catalog As String, ByRef ID As String, ByRef CrossID As String)
        ' IngestedID absorbs any prefix stripping, and the IDs below are cut from mStar.PCS.Id.
        ' There is no Try here, so an id that is too short throws to the caller.
        Dim IngestedID As String = mStar.PCS.Id
        If IsValidUCAC4id(IngestedID) Then
            Catalog = "UCAC4"
            ID = mStar.PCS.Id.Substring(mStar.PCS.Id.IndexOf(" ") + 1)
            ' Replaces the fourth character with "-"; an id shorter than 4 characters throws.
            ID = ID.Substring(0, 3) & "-" & ID.Substring(4)
        ElseIf IsValidAUID(IngestedID) Then
            Catalog = "AUID"
            ID = mStar.PCS.Id
        ElseIf IsValidAPASSDR10id(IngestedID) Then
            Catalog = "APASS DR10"
            ID = mStar.PCS.Id.Substring(mStar.PCS.Id.IndexOf(" ") + 1)
            CrossID = mStar.UCAC4CrossRefID
        ElseIf IsValidTorvirenAPASSDR10id(IngestedID) Then
            Catalog = "APASS DR10"
            ID = mStar.PCS.Id.Substring(mStar.PCS.Id.IndexOf("-") + 1)
            CrossID = mStar.UCAC4CrossRefID
        ElseIf IsValidATLASid(IngestedID) Then
            Catalog = "ATLAS"
            ID = mStar.PCS.Id.Substring(6)
        End If
    End Sub

    ''' <summary>
    ''' The order of the checks decides the catalogue. An unprefixed 11-character AUID such as
    ''' 123-ABC-456 would also pass the APASS DR10 length test, so AUID is tested first. mID is
    ''' ByVal, so prefix stripping never reaches the caller. Returns Nothing when no check matches.
    ''' </summary>
    Public Function ExtractPhotometricCatalogFromID(mID As String) As String
        If IsValidAUID(mID) Then Return "AUID"
        If IsValidUCAC4id(mID) Then Return "UCAC4"
        If IsValidAPASSDR10id(mID) Then Return "APASS DR10"
        If IsValidATLASid(mID) Then Return "ATLAS"
        Return Nothing
    End Function

    ''' <summary>
    ''' Left and Mid are 1-based: "UCAC4 1230456789" becomes "UCAC4 123-456789", with character 10
    ''' replaced by "-". InStr with CompareMethod.Text matches "UCAC4" in any case.
    ''' </summary>
    Public Function UCAC4NameConverter(ByVal UCACStr As String) As String
        If InStr(UCACStr, "UCAC4", CompareMethod.Text) > 0 Then
            Return Left(UCACStr, 9) & "-" & Mid(UCACStr, 11)
        Else
            Return UCACStr
        End If
    End Function

    ''' <summary>
    ''' Same replacement on a bare id: "1230456789" becomes "123-456789". An id that already holds
    ''' "-" is returned unchanged, and Nothing becomes "-".
    ''' </summary>
    Public Function UCAC4IdConverter(ID As String) As String
        If IsNothing(ID) Then Return "-"
        If ID.Contains("-") Then Return ID
        Return ID.Substring(0, 3) & "-" & ID.Substring(4)
    End Function

    ''' <summary>
    ''' Only names of exactly 16 characters, such as "UCAC4 123-456789", are rewritten; all others
    ''' come back unchanged.
    ''' </summary>
    Public Function UCAC4InverseNameConverter(ByVal UCAC4ProperStr As String) As String
        If InStr(UCAC4ProperStr, "UCAC4", CompareMethod.Text) > 0 Then
            If UCAC4ProperStr.Length = 16 Then
                Return ReplaceInStr(UCAC4ProperStr, "-", "0")
            Else
                Return UCAC4ProperStr
            End If
        Else
            Return UCAC4ProperStr
        End If
    End Function

    ''' <summary>
    ''' Stars whose conversion returns Nothing are dropped, so the result can be shorter than the
    ''' input.
    ''' </summary>
    Public Function ConvertListOfPhoransoStarsToListOfPhotometricStars(ByVal mListOfPhoransoStars As List(Of FitsFile.PhoransoStar)) As List(Of APR.PhotometricStar)
        Dim mListOfPhotometricStars As New List(Of APR.PhotometricStar)
        For Each M As FitsFile.PhoransoStar In mListOfPhoransoStars
            Dim mPhotometricStar As APR.PhotometricStar = ConvertPhoransoStarToPhotometricStar(M)
            If IsSomething(mPhotometricStar) Then
                mListOfPhotometricStars.Add(mPhotometricStar)
            End If
        Next
        Return mListOfPhotometricStars
    End Function

    ''' <summary>
    ''' Any exception returns Nothing rather than a partly filled star.
    ''' </summary>
    Public Function ConvertPhoransoStarToPhotometricStar(mPhorStar As FitsFile.PhoransoStar) As APR.PhotometricStar
        Try
            Dim mStar As New APR.PhotometricStar
            mStar.U = mPhorStar.PCS.BigUmag
            mStar.Uerr = mPhorStar.PCS.BigU_sig
            mStar.Ucalc = mPhorStar.PCS.BigUcalc
            mStar.B = mPhorStar.PCS.Bmag
            mStar.Berr = mPhorStar.PCS.B_sig
            mStar.Bcalc = mPhorStar.PCS.Bcalc
            mStar.V = mPhorStar.PCS.Vmag
            mStar.Verr = mPhorStar.PCS.V_sig
            mStar.Vcalc = mPhorStar.PCS.Vcalc
            mStar.R = mPhorStar.PCS.BigRmag
            mStar.Rerr = mPhorStar.PCS.BigR_sig
            mStar.Rcalc = mPhorStar.PCS.BigRcalc
            mStar.I = mPhorStar.PCS.BigImag
            mStar.Ierr = mPhorStar.PCS.BigI_sig
            mStar.Icalc = mPhorStar.PCS.BigIcalc
            mStar.SU = mPhorStar.PCS.umag
            mStar.SUerr = mPhorStar.PCS.u_sig
            mStar.SUcalc = mPhorStar.PCS.ucalc
            mStar.SG = mPhorStar.PCS.gmag
            mStar.SGerr = mPhorStar.PCS.g_sig
            mStar.SGcalc = mPhorStar.PCS.gcalc
            mStar.SR = mPhorStar.PCS.rmag
            mStar.SRerr = mPhorStar.PCS.r_sig
            mStar.SRcalc = mPhorStar.PCS.rcalc
            mStar.SI = mPhorStar.PCS.imag
            mStar.SIerr = mPhorStar.PCS.i_sig
            mStar.SIcalc = mPhorStar.PCS.icalc
            mStar.SZ = mPhorStar.PCS.zmag
            mStar.SZerr = mPhorStar.PCS.z_sig
            mStar.SZcalc = mPhorStar.PCS.zcalc
            mStar.ID = mPhorStar.PCS.Id
            mStar.Label = mPhorStar.PCS.Label
            mStar.RAd = mPhorStar.PCS.RAd
            mStar.DEd = mPhorStar.PCS.DEd
            mStar.BmV = 0                               ' obsolete
            mStar.X = mPhorStar.X
            mStar.Y = mPhorStar.Y
            mStar.Comment = mPhorStar.PCS.Comment
            mStar.Disabled = mPhorStar.Disabled

            Dim mCatalog As String = ExtractPhotometricCatalogFromID(mStar.ID)
            ' ATLAS ids and unrecognised ids match no Case, leaving Origin at its default.
            Select Case mCatalog
                Case "AUID"
                    mStar.Origin = PhotometricCatalogBase.CatalogSource.AUID
                Case "UCAC4"
                    mStar.Origin = PhotometricCatalogBase.CatalogSource.UCAC4
                Case "APASS DR10"
                    mStar.Origin = PhotometricCatalogBase.CatalogSource.APASS_DR10
            End Select

            Return mStar
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Position goes to RAd and DEd on the star itself, not on PCS, and Origin becomes PCS.Source.
    ''' X, Y and Comment are not copied in this direction.
    ''' </summary>
    Public Function ConvertPhotometricStarToPhoransoStar(mStar As APR.PhotometricStar) As FitsFile.PhoransoStar
        Try
            Dim mPhorStar As New FitsFile.PhoransoStar

            mPhorStar.RAd = mStar.RAd
            mPhorStar.DEd = mStar.DEd

            mPhorStar.PCS.Source = mStar.Origin
            mPhorStar.PCS.Id = mStar.ID
            mPhorStar.PCS.Label = mStar.Label

            mPhorStar.PCS.BigUmag = mStar.U
            mPhorStar.PCS.BigU_sig = mStar.Uerr
            mPhorStar.PCS.BigUcalc = mStar.Ucalc

            mPhorStar.PCS.Bmag = mStar.B
            mPhorStar.PCS.B_sig = mStar.Berr
            mPhorStar.PCS.Bcalc = mStar.Bcalc

            mPhorStar.PCS.Vmag = mStar.V
            mPhorStar.PCS.V_sig = mStar.Verr
            mPhorStar.PCS.Vcalc = mStar.Vcalc

            mPhorStar.PCS.BigRmag = mStar.R
            mPhorStar.PCS.BigR_sig = mStar.Rerr
            mPhorStar.PCS.BigRcalc = mStar.Rcalc

            mPhorStar.PCS.BigImag = mStar.I
            mPhorStar.PCS.BigI_sig = mStar.Ierr
            mPhorStar.PCS.BigIcalc = mStar.Icalc

            mPhorStar.PCS.umag = mStar.SU
            mPhorStar.PCS.u_sig = mStar.SUerr
            mPhorStar.PCS.ucalc = mStar.SUcalc

            mPhorStar.PCS.gmag = mStar.SG
            mPhorStar.PCS.g_sig = mStar.SGerr
            mPhorStar.PCS.gcalc = mStar.SGcalc

            mPhorStar.PCS.rmag = mStar.SR
            mPhorStar.PCS.r_sig = mStar.SRerr
            mPhorStar.PCS.rcalc = mStar.SRcalc

            mPhorStar.PCS.imag = mStar.SI
            mPhorStar.PCS.i_sig = mStar.SIerr
            mPhorStar.PCS.icalc = mStar.SIcalc

            mPhorStar.PCS.zmag = mStar.SZ
            mPhorStar.PCS.z_sig = mStar.SZerr
            mPhorStar.PCS.zcalc = mStar.SZcalc
            mPhorStar.Disabled = mStar.Disabled

            Return mPhorStar
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Uses UTC, so the result does not depend on the local time zone.
    ''' </summary>
    Public Function JDNow() As Double
        Dim MyDateStamp As DateTime = DateTime.Now.ToUniversalTime
        Return DateToJD(MyDateStamp)
    End Function

    ''' <summary>
    ''' HH, Mi and SS are folded into the day as fractions; for example, 18:00:00 adds 0.75.
    ''' </summary>
    Public Function Jd(ByVal YYYY As Short, ByVal MM As Short,
       ByVal dd As Double, Optional ByVal HH As Short = 0, Optional ByVal Mi As Short = 0, Optional ByVal SS As Double = 0) As Double

        Dim mYYYY, mMM As Short
        Dim mA, mC, mD As Integer
        Dim mB As Short
        Dim mDay As Double

        ' Jan to Feb are counted as month 13 and 14 of the 
        ' preceding year
        ' Some formulas in AA convert the date to decimal years, 
        ' but using JD is safer.
        mDay = dd + HourToDayFraction(HH) + MinToDayFraction(Mi) + SecToDayFraction(SS)

        mYYYY = YYYY
        mMM = MM
        If MM <= 2 Then
            mYYYY -= 1
            mMM += 12
        End If

        ' Note - Int drops any remainders. 
        ' (or can be said to do a truncation)
        mA = Int(mYYYY / 100)
        ' The next formula applies to the Gregorian calendar.
        ' A different formula applies to the Julian calendar.
        mB = Int(Int(mA / 4) + 2 - mA)

        ' mB above is the Gregorian century correction: for mA = 20, mB = 5 + 2 - 20 = -13.
        mC = Int(365.25 * mYYYY)
        mD = Int(30.6001 * (mMM + 1))

        ' 1720994.5 equals 365.25 × 4716 − 1524.5, from the form that adds 4716 to the year inside
        ' Int. Because 365.25 × 4716 = 1722519 is whole, moving it outside Int gives the same
        ' result.
        Return 1720994.5 + mC + mD + mB + mDay
    End Function

    ''' <summary>
    ''' alfa and delta are degrees, as the angles of the sun below are; each is turned into radians
    ''' before Cos, Sin and Tan. The factor 0.0057755 days is about 499 s, the light time across one
    ''' astronomical unit.
    ''' </summary>
    Public Function helio_correction(jd As Double,
                                        alfa As Double, delta As Double) As Double
        ' Compute heliocentric correction (in days) for a given date (jd)
        ' and coords (ra, dec). Returns negative values if a correction 
        ' should be subtracted

        ' From ESO's ccf/readobs.c 
        Dim mTime As Double
        Dim m0, l_sun As Double
        Dim theta, delta_t As Double
        Dim epsilon As Double
        Dim x, y As Double

        'HD/AA Chpt 6, p36: days since Jan 1, 2000, 12:00 
        mTime = jd - JD2000

        ' get the mean anomaly for the sun:
        'HD/AA Chpt 27, p164: geometric mean anomaly
        m0 = (357.528 + 0.9856003 * mTime) * PI / 180

        'HD/AA Chpt 27, p164: geometric mean longitude
        l_sun = 280.466 + 0.9856474 * mTime

        ' HD/AA Chpt 23, p152: true longitude of the sun
        theta = (l_sun + 1.915 * Sin(m0) + 0.02 * Sin(2.0 * m0)) * PI / 180

        ' HD/AA Chpt 22, p152: distance of the sun
        delta_t = 1.00014 - 0.01671 * Cos(m0) - 0.00014 * Cos(2.0 * m0)

        ' HD/AA Chpt 6, p36: obliquity of the ecliptic
        epsilon = 23.446 * PI / 180

        ' Now compute x,y of Earth's motion 
        ' in parametric form.
        x = delta_t * Cos(theta)
        y = delta_t * Cos(epsilon) * Sin(theta)

        ' Compute correction 
        alfa *= PI / 180
        delta *= PI / 180
        Return -0.0057755 * (Cos(delta) * Cos(alfa) * x + (Cos(delta) * Sin(alfa) + Tan(epsilon) * Sin(delta)) * y)

    End Function

    ''' <summary>
    ''' Results are whole seconds, since the fraction is rounded away at TotalSeconds. A JD outside
    ''' the DateTime range of years 1 to 9999 makes the constructor throw.
    ''' </summary>
    Public Function DateFromJD(ByVal jd As Double) As DateTime
        Dim tmpDay As Double           'Stores the fractional part of JD
        Dim JDplusHalf As Double       'JD shifted by half a day
        Dim Z As Integer               'Z = Integer part of JD
        Dim W As Double                'W: Holds intermediate results
        Dim A As Integer
        Dim B, C, D, E As Integer      'Intermediate variables needed during algoritm
        Dim F As Double                'Intermediate variables needed during algoritm
        Dim Alpha As Integer
        Dim Day, Month, Year, Hour, Minutes As Integer
        Dim Seconds As Double
        Dim TotalSeconds As Integer

        'Add 0.5 to datetime because julian days start at noon and not at midnight.
        JDplusHalf = jd + 0.5
        Z = CInt(Fix(JDplusHalf))
        ' TmpDay stores the day's fractional part
        tmpDay = Frac(JDplusHalf)

        ' Between Oct 5 and 14, 1582 the Gregorian calendar replaced the Julian calendar.
        ' In the Gregorian calendar the 4 days following Oct 4 were Oct 15, 16, 17, and 18.
        ' In the Julian calendar, those days were Oct 5, 6, 7, and 8. Ten days were lost.
        '
        ' The significance of this is that if our algorithm is given a day after Oct 14 in 1582
        ' the result should be adjusted to conform with what was seen in history.
        If Z < 2299161 Then
            A = Z                  'Number was before Oct 15, 1582
        Else
            'The following algorithm calculates when the day given was after October 14, 1582
            Alpha = CInt(Fix((Z - 1867216.25) / 36524.25))
            A = CInt(Z + 1 + Alpha - Fix(Alpha / 4))
        End If

        B = A + 1524
        C = CInt(Fix((B - 122.1) / 365.25))
        D = CInt(Fix(365.25 * C))
        E = CInt(Fix((B - D) / 30.6001))
        F = B - D - Fix(30.6001 * E) + tmpDay

        ' Calculate the science date. Remember that the fractional part of JD
        ' is stored in F. In the previous line, the Fix function drops the fractional part
        ' and takes only the integer value.
        Day = CInt(Fix(F))
        W = (F - Day) * 24
        Hour = CInt(Fix(W))
        W = (W - Hour) * 60
        Minutes = CInt(Fix(W))
        Seconds = (W - Minutes) * 60
        TotalSeconds = CInt(Seconds)

        If E < 14 Then
            Month = E - 1
        Else
            Month = E - 13
        End If

        If Month > 2 Then
            Year = C - 4716
        Else
            Year = C - 4715
        End If

        ' (TotalSeconds=60) should only occur when rounding off microseconds. For example,
        ' the number of seconds could conceivably come out to be 59.9999999, which would
        ' be rounded off by CInt() to 60. The next two lines prevent this occurrence.
        If TotalSeconds = 60 Then
            Return New DateTime(Year, Month, Day, Hour, Minutes, 0).AddMinutes(1)
        Else
            Return New DateTime(Year, Month, Day, Hour, Minutes, TotalSeconds)
        End If

    End Function

    ''' <summary>
    ''' TryParse uses the current culture and keeps the parsed time as given, without converting it
    ''' to UTC. Returns -1 on failure.
    ''' </summary>
    Public Function JDfromDateString(DateString As String) As Double
        Dim TheNewDate As DateTime
        If DateTime.TryParse(DateString, TheNewDate) Then Return DateToJD(TheNewDate)
        Return -1
    End Function

    Public Function DateToJD(ByVal TheDate As DateTime) As Double
        ' Converts any regular day and time (datetime type) to a Julian day (double type)
        Return Jd(CShort(TheDate.Year), CShort(TheDate.Month), TheDate.Day, CShort(TheDate.Hour), CShort(TheDate.Minute), TheDate.Second + TheDate.Millisecond / 1000)
    End Function

    Public Function ISO8601DateToRegularDate(ByVal ISODate As String, ByRef ConvDate As DateTime) As Boolean
        Try
            ' ISO 8601 date examples: 
            ' 2020-10-17T09:41:42
            ' 2020-09-17T09:41:42.995
            If ISODate.Length > 23 Then ISODate = Left(ISODate, 23)
            ' The dot lands at position 20 (1-based) only when the date-time part is exactly 19
            ' characters; any other position returns False.
            Select Case InStr(ISODate, ".", CompareMethod.Text)
                Case 0  ' The decimals are missing, so add them
                    ISODate = ISODate & ".000"
                Case 20 ' The decimals are missing trailing zeros, so add them
                    ISODate = AddTrailingZeroesFracStr(ISODate, 3)
                Case Else   ' Or more drastic, just return false
                    Return False
            End Select
            Dim dt As DateTime
            If Not DateTime.TryParseExact(ISODate, "yyyy-MM-dd\THH:mm:ss.fff", CultureInfo.InvariantCulture, DateTimeStyles.None, dt) Then Return False
            ConvDate = dt
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' IsDate on a DateTime is always True, so this is True exactly when DateFromJD does not throw.
    ''' </summary>
    Public Function IsValidJD(TheJD As Double) As Boolean
        Try
            Return IsDate(DateFromJD(TheJD))
        Catch ex As Exception
            Return False
        End Try
    End Function

    Function HourToDayFraction(ByVal hour As Double) As Double        ' It's self explanitory.
        Return hour / 24
    End Function

    Function MinToDayFraction(ByVal min As Double) As Double        ' It's self explanitory.
        Return min / 60 / 24
    End Function

    Function SecToDayFraction(ByVal sec As Double) As Double        ' It's self explanitory.
        Return sec / 60 / 60 / 24
    End Function

    ' This should almost always return true
    Public Function IsMainThread() As Boolean
        ' Get the managed thread ID of the current thread
        Dim currentThreadId As Integer = Threading.Thread.CurrentThread.ManagedThreadId

        ' Get the managed thread ID of the main thread using Invoke
        Dim mainThreadId As Integer = CInt(Application.OpenForms(0).Invoke(Function() Threading.Thread.CurrentThread.ManagedThreadId))

        ' Compare the thread IDs
        Return currentThreadId = mainThreadId
    End Function

    ''' <summary>
    ''' Only checks that the App Paths key exists under HKLM. In a 32-bit process on 64-bit Windows,
    ''' the redirected 32-bit registry view is read.
    ''' </summary>
    Public Function IsExcelInstalled() As Boolean
        Try
            Dim Key As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\excel.exe")
            If IsSomething(Key) Then
                Key.Close()
                Return True
            Else
                Return False
            End If
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Seconds becomes milliseconds, so the 2 s rounding of ResponsiveSleepMilliSec applies:
    ''' Wait(1) returns after one DoEvents and no sleep.
    ''' </summary>
    Public Sub Wait(Seconds As Double, Optional InAsyncCall As Boolean = False)
        Call ResponsiveSleepMilliSec(Seconds * 1000, InAsyncCall)
    End Sub

    ''' <summary>
    ''' Sleeps in whole 2 s steps and pumps messages only between them, so the UI stalls for up to 2
    ''' s at a time. CInt rounds half to even: 3000 ms and 5000 ms both give 2 steps (4 s), and up
    ''' to 1000 ms gives no sleep, only one DoEvents.
    ''' </summary>
    Public Sub ResponsiveSleepMilliSec(ByVal iMillisec As Double, Optional InAsyncCall As Boolean = False)
        ' iMillisec is in millisec
        Dim IncrementalTime As Integer = 2000   ' millisec; will be executing tasks every 2 sec
        Dim i As Integer
        Dim NumberOfLoops As Integer = CInt(iMillisec / IncrementalTime)
        For i = 1 To NumberOfLoops
            Threading.Thread.Sleep(IncrementalTime)
            ' DoEvents lets queued UI events, including handlers that re-enter this code, run
            ' during the wait. InAsyncCall only suppresses DoEvents; the sleeps are unchanged.
            If Not InAsyncCall Then Application.DoEvents()
        Next i
        If NumberOfLoops = 0 Then If Not InAsyncCall Then Application.DoEvents()

    End Sub

End Module
