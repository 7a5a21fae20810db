Option Compare Text


Imports System.Math
Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Globalization
Imports System.Xml
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Net.Http

Partial Module Base

    Private WithEvents ClockChangeTimer As ThreadSafeTimer


    ' Shared HttpClient instance (reuse for all requests)

    Public Function AAVSO_RetrieveFormalVSXName(InformalName As String, Optional BePatient As Boolean = True, Optional ByRef StarFound As Boolean = False) As String
        Try
            ' 1. the simplest way to get a website page by URL
            ' ------------------------------------------------------------------------------------------------------------------
            ' Try wget "https://vsx.aavso.org/index.php?view=results.get&coords=Recenter&format=t1&ident=$mystar",  without the square brackets and seems to always work

            ' ReplaceInStr: + --> %2B, and " ", "%20"
            Dim myWebClient As New WebClient()
            ' A literal "+" must become %2B or the server reads it as a space. Example: "V1405
            ' Cas" becomes "V1405%20Cas".
            Dim InformalNameURL As String = Replace(InformalName, "+", "%2B")
            InformalNameURL = Replace(InformalNameURL, " ", "%20")

            ' Run download for at most 1 or 10 sec
            Dim totalMs As Integer = 1000   ' timeout after 1 seconds
            ' BePatient = False allows only 1 s, so the caller gets the informal name back quickly
            ' when the service is slow.
            If BePatient Then
                totalMs = 10000             ' timeout after 10 seconds
            End If

            ' Task.WhenAny(...).Result blocks the calling thread for at most totalMs. On timeout
            ' the download is not cancelled and goes on running in the background, but its result
            ' is ignored.
            Dim VSXaddress As String = AAVSOaddress("https://vsx.aavso.org/index.php?view=results.get&coords=Recenter&format=t1&ident=") & InformalNameURL
            Dim theTask = Task.Run(Function() myWebClient.DownloadStringTaskAsync(VSXaddress))
            Dim timeoutTask = Task.Delay(totalMs)

            Dim firstCompleted As Task = Task.WhenAny(theTask, timeoutTask).Result

            ' If the download finished first, then parse result
            If firstCompleted Is theTask Then
                If Not theTask.IsFaulted AndAlso Not theTask.IsCanceled Then      ' succeeded (i.e., neither exception nor cancelled)
                    Dim returnValue As String = theTask.Result
                    Dim doc As XDocument = XDocument.Parse(returnValue)

                    StarFound = True
                    ' The formal name is the second TD element found anywhere in the t1 response.
                    ' If there are fewer than two, an exception is thrown, which is caught below,
                    ' so the informal name is returned with StarFound = False.
                    Return doc.Descendants().Elements("TD")(1).Value

                End If
            End If

            ' If we are here, then the download timed out
            StarFound = False
            Return InformalName            ' return the informal name if an error occurred

        Catch ex As Exception
            StarFound = False
            Return InformalName            ' return the informal name if an error occurred
        End Try

    End Function


    ''' <summary>
    ''' Example: RA 10..12 and Dec 20..24 give a center of (11, 22), half-extents of 1 and 2, and a
    ''' radius of Sqrt(1 + 4) ≈ 2.236 deg. The circle passes through the rectangle's corners.
    ''' </summary>
    Public Function CalculateCenterAndRadius(fromRA As Double, toRA As Double,
                                         fromDEC As Double, toDEC As Double) _
                                         As (CenterRAd As Double, CenterDECd As Double, RadiusDeg As Double)
        ' convert coords from APASS which gets the underlying rectangle from which to download the APASS database: from-to Dec  and  from-to RA
        ' into a circle: centerDec, centerRA and radius.
        ' This is required by Vizier, which does not allow to know exactly what stars are above the desired magnitude: e.g., is 16.1 enough to get mag 16? 16.12?

        Dim centerRA As Double = (fromRA + toRA) / 2.0
        Dim centerDec As Double = (fromDEC + toDEC) / 2.0

        ' Half-extents in RA and Dec
        Dim halfRA As Double = Abs(toRA - fromRA) / 2.0            ' returns also abs: positive NOT dependent on order!
        Dim halfDec As Double = Abs(toDEC - fromDEC) / 2.0         ' ditto

        ' Radius: hypotenuse distance from center to one corner
        ' as the center is always in the middle, here I compute the distance between center and the corner as Pythagoras hypotenuse
        Dim radiusDeg As Double = Sqrt(halfRA ^ 2 + halfDec ^ 2)

        ' The radius never depends on the order of the from/to arguments. The center is their
        ' plain average.
        Return (centerRA, centerDec, radiusDeg)
    End Function

    ''' <summary>
    ''' Returns Nothing for every failure: bad status, timeout, parse error or a reply shorter than
    ''' 100 characters. Callers cannot tell an empty area from a network error.
    ''' </summary>
    Public Function AAVSO_RetrieveAPASS10data(RAdegMin As Double, RAdegMax As Double, DEdegMin As Double, DEdegMax As Double) As String
        Try
            ' https://en.wikipedia.org/wiki/Talk:SkyQuery/Archive_1#Comment_on_edits_to_this_article,_May_22,_2009
            ' The procedure to download is super simple:
            ' 1) call this web address --> https://vsx.aavso.org/index.php?view=api.calib  (which gets you to the online data entry form)
            ' 2) Fill in the polar coords of the 4 corners
            ' 3) Select "APASS DR10" (which is the only choice)
            ' 4) Max/min magnitude
            ' 5) Limit the number of stars (i.e., set to 50000 to get them ll)
            ' 6) If security confirmation appears, you then click "Retrieve data" and that takes you to another page
            ' 7) There, just look at the source code and copy it 
            ' example APASS 10 download: https://www.aavso.org/apps/vsp/api/chart/v1.1/?maglimit=17&ra=22.004&dec=12.263&fov=288.51234567901236&format=json
            ' 8) The output file depends on the area of the sky;  1 deg box needs 5 sec, 17 deg^2 needs 10 sec. Approx linear: 5*AreaDeg2

            ' Parameter AreaDeg2 is in square degrees
            ' It must NEVER exceeds 360
            ' Measure AreaDeg2 on a geometrical rectangle bounded by 4 vertices defined by raMin/Max, decMin/Max
            ' it is approx the actual sky area, but it's OK to add a little more for safety


            DebugLogger.DebugLog_Add(GMN("AAVSO_RetrieveAPASS10data"), "in: " & RAdegMin.ToString & " " & RAdegMax.ToString & " " & DEdegMin.ToString & " " & DEdegMax.ToString)

            ' NEW PARAMETERS
            ' calculate area of circumscribed rectangle of the center-radius box

            Dim AreaDeg2 As Double = ComputeAreaDeg2(RAdegMin, RAdegMax, DEdegMin, DEdegMax)

            DebugLogger.DebugLog_Add(GMN("AAVSO_RetrieveAPASS10data"), "AreaDeg2 = " & AreaDeg2.ToString)

            ' calculate maximum timeout in seconds, given RA/Dec extensions
            Dim timeoutSec As Double = ComputeTimeoutSec(AreaDeg2)

            DebugLogger.DebugLog_Add(GMN("AAVSO_RetrieveAPASS10data"), "timeoutSec = " & timeoutSec.ToString)

            ' http.Timeout takes a TimeSpan
            Dim totalMs As Integer = CInt(timeoutSec * 1000.0)  ' convert timeoutSec to milliseconds


            ' aavsoURL must be correct or else vizier data query will fail
            Dim aavsoURL As String = AAVSOaddress(AAVSOapassDR10url)

            ' Drop coords precision
            Dim raHigh As Double = RAdegMax
            Dim raLow As Double = RAdegMin
            ' Only RA is put in order here. Dec goes out in whatever order the caller gave it.
            If raHigh < raLow Then
                Swap(raLow, raHigh)
            End If
            ' Three decimals is 0.001 deg, about 3.6 arcsec.
            aavsoURL &= "&fromra=" & raLow.ToString("0.000", CultureInfo.InvariantCulture) & "&tora=" & raHigh.ToString("0.000", CultureInfo.InvariantCulture)

            aavsoURL &= "&fromdec=" & DEdegMin.ToString("0.000", CultureInfo.InvariantCulture) & "&todec=" & DEdegMax.ToString("0.000", CultureInfo.InvariantCulture)

            ' MagUpperLimit
            ' Max allowed is 18 in AAVSO server
            aavsoURL &= "&tomag=18"

            ' APASS = 29, only this for now
            aavsoURL &= "&source=29"

            ' Max allowed is 50000 in AAVSO server
            aavsoURL &= "&limit=50000"

            Dim returnValue As String = Nothing

            ' This local HttpClient hides the module field of the same name inside the Using
            ' block. The per-call timeout is set only on this local one.
            Using http = New HttpClient()
                http.Timeout = TimeSpan.FromMilliseconds(totalMs)
                ' Optional: set a User-Agent since some servers reject default .NET UA
                http.DefaultRequestHeaders.UserAgent.ParseAdd("Mozilla/5.0 (Windows NT 10.0; Win64; x64)")

                ' GetAwaiter().GetResult() rethrows the original exception, not an
                ' AggregateException. A timeout surfaces as TaskCanceledException and ends in the
                ' Catch below.
                Dim response As HttpResponseMessage = http.GetAsync(aavsoURL).GetAwaiter().GetResult()
                ' Any non-2xx status throws, so the method returns Nothing.
                response.EnsureSuccessStatusCode()

                returnValue = response.Content.ReadAsStringAsync().GetAwaiter().GetResult()
            End Using

            ' Replies under 100 characters are treated as containing no stars.
            If returnValue.Length < 100 Then     ' if content is actually empty, then
                DebugLogger.DebugLog_Add(GMN("AAVSO_RetrieveAPASS10data"), "Return nothing")
                Return Nothing                  ' return nothing, I will try sometime later to find apass10 stars for high mags
            End If

            DebugLogger.DebugLog_Add(GMN("AAVSO_RetrieveAPASS10data"), "Return downloaded string")
            Return returnValue

        Catch ex As Exception
            DebugLogger.DebugLog_Add(GMN("AAVSO_RetrieveAPASS10data") & " False", "out")
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Example: RA span 10 deg, Dec 0..10 gives 0.1745 rad × Sin(10°) 0.1736 ≈ 0.0303 sr, × 3282.8
    ''' ≈ 99.5 deg². Equal RA limits give 0.
    ''' </summary>
    Private Function ComputeAreaDeg2(raMin As Double, raMax As Double, decMin As Double, decMax As Double) As Double
        ' Returns the area (in square degrees) of a spherical rectangle
        ' subtended by the given RA/Dec limits. It's the circumscribed rectangle to the center-radius circle
        '
        ' Parameters:
        '   raMin, raMax   – RA limits in degrees (any values, will be normalized)
        '   decMin, decMax – Dec limits in degrees (will be ordered internally)
        '
        ' Returns:
        '   Area in square degrees (always positive)
        '   Minimum 0.0

        ' Ensure Dec values are ordered correctly and within valid bounds
        Dim decLow As Double = Max(-90.0, Min(90.0, decMin))
        ' Dec is clamped to ±90 before ordering, so out-of-range input cannot push the sine
        ' difference past 2.
        Dim decHigh As Double = Max(-90.0, Min(90.0, decMax))
        If (decHigh < decLow) Then
            Dim tmpDec As Double = decLow
            decLow = decHigh
            decHigh = tmpDec
        End If

        ' Compute the longitudinal span accounting for RA wrap-around
        Dim raSpanDeg As Double = ComputeRaSpanDeg(raMin, raMax)

        ' Convert degrees to radians for trigonometric functions
        Dim degToRad As Double = PI / 180.0
        Dim raSpanRad As Double = raSpanDeg * degToRad
        Dim decLowRad As Double = decLow * degToRad
        Dim decHighRad As Double = decHigh * degToRad

        ' Calculate the area using the spherical rectangle formula:
        ' Area = ΔRA (in radians) * [sin(dec2) - sin(dec1)]
        Dim deltaSin As Double = Sin(decHighRad) - Sin(decLowRad)
        Dim areaRad2 As Double = raSpanRad * deltaSin

        ' Convert from radians² to degrees²: multiply by (180/π)^2 ≈ 3282.81
        Dim radToDeg As Double = 180.0 / PI
        Dim sqDegPerSr As Double = radToDeg * radToDeg

        ' Return the absolute value in square degrees
        Return Abs(areaRad2) * sqDegPerSr
    End Function

    Public Function NormalizeRA(raDeg As Double) As Double
        ' VB Mod on a Double keeps the sign of the dividend. For example, -10 Mod 360 = -10, which
        ' the next line turns into 350, and 725 gives 5.
        Dim adjustedRAdeg As Double = raDeg Mod 360.0
        If adjustedRAdeg < 0 Then adjustedRAdeg += 360.0
        Return adjustedRAdeg
    End Function

    ''' <summary>
    ''' The span is always measured eastward from raMinDeg to raMaxDeg. 350→10 gives 20 but 10→350
    ''' gives 340. 0 and 360 both normalise to 0, so that pair gives a span of 0.
    ''' </summary>
    Public Function ComputeRaSpanDeg(raMinDeg As Double, raMaxDeg As Double) As Double
        ' Normalize both RA values into [0, 360)
        Dim raLow As Double = NormalizeRA(raMinDeg)
        Dim raHigh As Double = NormalizeRA(raMaxDeg)

        ' Compute raw difference
        Dim spanDeg = raHigh - raLow

        ' Handle wrap-around (e.g., from 350 to 10 deg => span = 20)
        If spanDeg < 0.0 Then spanDeg += 360.0

        Return spanDeg
    End Function

    ''' <summary>
    ''' Timeout = 10 + 80 × area, capped at 120. 0.5 deg² gives 50 s, and anything from 1.375 deg²
    ''' up gives 120 s. A non-negative area never gives less than 10 s.
    ''' </summary>
    Private Function ComputeTimeoutSec(areaDeg2 As Double) As Double
        ' Computes a time‑out in seconds, increasing linearly with
        ' the search‑rectangle area (in deg²), up to a maximum of 120 s.

        ' Parameters
        Dim factorSecPerDeg2 As Double = 80.0   ' seconds of timeout per square degree
        Dim baseTimeoutSec = 10.0               ' minimum timeout in seconds
        Dim maxTimeoutSec = 120.0               ' maximum timeout in seconds

        ' Calculate timeout:  timeout = base + factor * area
        Dim timeoutSec As Double = baseTimeoutSec + factorSecPerDeg2 * areaDeg2

        ' Clamp to max
        If timeoutSec > maxTimeoutSec Then timeoutSec = maxTimeoutSec

        Return timeoutSec
    End Function

    ''' <summary>
    ''' True means only that the reply parsed as XML. An unknown star still returns True, with AUID
    ''' and OID set to "".
    ''' </summary>
    Public Function AAVSO_GetAUIDandOID(StarName As String, ByRef AUID As String, ByRef OID As String) As Boolean
        Try
            ' The name is upper-cased first, so the "OT J" test below is case-insensitive.
            Dim formalName As String = StarName.ToUpper

            ' Special case: "OT" stars must be prefixed with "MASTER"
            If formalName.StartsWith("OT J") Then
                formalName = "MASTER " & formalName
            End If

            ' Encode URL manually (optional if AAVSO does not require encoding)
            formalName = formalName.Replace("+", "%2B").Replace(" ", "%20")
            Dim aavsoUrl As String = AAVSOaddress(AAVSOvsxObjectURL) & formalName

            ' Blocking (needed only if you call this from UI thread for a reason)
            Dim response As HttpResponseMessage = http.GetAsync(aavsoUrl).Result
            response.EnsureSuccessStatusCode() ' very important
            Dim xmlString As String = response.Content.ReadAsStringAsync().Result

            ' Parse the XML content
            Dim doc As New XmlDocument()
            doc.LoadXml(xmlString)

            ' Directly extract the first OID and first AUID
            Dim oidNode As XmlNode = doc.SelectSingleNode("/VSXObject/OID")
            Dim auidNode As XmlNode = doc.SelectSingleNode("/VSXObject/AUID")

            ' Set found values
            OID = If(oidNode IsNot Nothing, oidNode.InnerText, "")
            AUID = If(auidNode IsNot Nothing, auidNode.InnerText, "")

            Return True

        Catch ex As TaskCanceledException
            OID = ""
            AUID = ""
            Return False     ' Timeout reached – fast handling
        Catch ex As Exception
            OID = ""
            AUID = ""
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Completion is signalled through module-level flags. Two overlapping calls of this kind share
    ''' DownloadStringCompleted and DownloadedString.
    ''' </summary>
    Public Function AAVSO_GetAUIDandOID_old(StarName As String, ByRef AUID As String, ByRef OID As String) As Boolean
        Try
            WaitCursor(True)
            Dim formalName As String = StarName.ToUpper
            If Left(StarName, 4) = "OT J" Then formalName = "MASTER " & formalName   ' only OT stars must be written with "MASTER " as prefix
            formalName = Base.ReplaceInStr(formalName, "+", "%2B")       ' URL have the + sign replaced with %2B
            formalName = Base.ReplaceInStr(formalName, " ", "%20")       ' URL have spaces replaced with %20

            Dim URL = New Uri("https://vsx.aavso.org/index.php?view=api.object&ident=" &
                          formalName)
            AUID = ""
            OID = ""

            Dim client As New WebClient()

            ' Explicitly force TLS 1.2 for WebClient (important for HTTPS)
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

            AddHandler client.DownloadStringCompleted, New DownloadStringCompletedEventHandler(AddressOf DownloadStringCallback)
            DownloadStringCompleted = False

            Dim workingFromMainThread As Boolean = Base.IsMainThread()
            ' Run download for at most 20 sec
            Dim myTimer As New LoopTimer          ' Was: 5 secs, increased to 20 on 2/10/2025
            myTimer.TimerStart(20)

            client.DownloadStringAsync(URL)

            ' The callback sets the flag only on success. A failed request therefore waits the
            ' full 20 s and then throws.
            Do Until DownloadStringCompleted OrElse Not myTimer.TimerActive
                System.Threading.Thread.Sleep(100)
                If workingFromMainThread Then
                    ' On the UI thread the WebClient completion event is posted to the message
                    ' loop. DoEvents is what lets the callback run and set the flag.
                    Application.DoEvents()
                End If
            Loop
            If Not myTimer.TimerActive Then
                WaitCursor(False)
                Throw New Exception("Connection to AAVSO VSX website failed")
            End If
            myTimer.TimerStop()

            ' Parse XML Data
            Dim doc As New XmlDocument()
            doc.LoadXml(DownloadedString)
            ' Get OID
            Dim foundNodes As XmlNodeList = doc.DocumentElement.SelectNodes("/VSXObject/OID")
            ' If several nodes match, the loop keeps the last one.
            For Each node As XmlNode In foundNodes
                OID = node.InnerText
            Next node
            ' Get AUID
            foundNodes = doc.DocumentElement.SelectNodes("/VSXObject/AUID")
            For Each node As XmlNode In foundNodes
                AUID = node.InnerText
            Next node
            WaitCursor(False)
            Return True          ' OK, return success

        Catch ex As Exception
            WaitCursor(False)
            Return False
        End Try

    End Function

    Public Function IsMatchedStar(mStar As FitsFile.PhoransoStar) As Boolean
        ' Under VB string comparison, Nothing = "" is True, so a Nothing Id also counts as
        ' unmatched.
        If mStar.PCS.Id = "" Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Function GetCoordFromAAVSO(StarName As String, ByRef RAdegrees As Double, ByRef DECdegrees As Double, ByRef MagRange As String, ByRef VarType As String, Optional ByRef Period As String = "", Optional ByRef EpochStr As String = "", Optional OnMainThread As Boolean = False) As Boolean
        Try
            WaitCursor(True)
            ' input Star Name, i.e., SNC 061
            ' may contain "+" signs or empty spaces which must be removed before injecting it in URL,
            Dim formalName As String = StarName.ToUpper
            ' Option Compare Text makes this test case-insensitive even though it reads the
            ' original, non-upper-cased name.
            If Left(StarName, 4) = "OT J" Then formalName = "MASTER " & formalName   ' only OT stars must be written with "MASTER " as prefix
            formalName = Base.ReplaceInStr(formalName, "+", "%2B")       ' URL have the + sign replaced with %2B
            formalName = Base.ReplaceInStr(formalName, " ", "%20")       ' URL have spaces replaced with %20

            Dim url As New Uri(AAVSOaddress(AAVSOvsxObjectURL) & formalName)

            Dim timeoutSec As Integer = 10  ' 10 seconds max
            Dim resultString As String

            Using httpClient As New HttpClient()
                httpClient.Timeout = TimeSpan.FromSeconds(timeoutSec)

                Dim response As HttpResponseMessage

                Try
                    response = httpClient.GetAsync(url).Result
                    response.EnsureSuccessStatusCode()
                    resultString = response.Content.ReadAsStringAsync().Result
                Catch ex As Exception
                    WaitCursor(False)
                    Return False
                End Try

            End Using

            ' InStr is 1-based and returns 0 when the text is not found. This guard comes before
            ' any XML parsing.
            Dim i As Integer = InStr(resultString, "<VSXObject>")
            If i = 0 Then
                WaitCursor(False)
                Return False
            End If

            ' Each GetFieldValue call parses the whole reply again and returns Nothing for a
            ' missing element. Only Epoch and Period get the "-" default.
            VarType = GetFieldValue(resultString, "VariabilityType")
            EpochStr = GetFieldValue(resultString, "Epoch")
            If IsNothing(EpochStr) Then
                EpochStr = "-"
            End If

            Period = GetFieldValue(resultString, "Period")
            If IsNothing(Period) Then
                Period = "-"
            End If

            RAdegrees = CDbl(GetFieldValue(resultString, "RA2000"))         ' already in degrees
            ' After this line the value is RA2000/15, for example 150.0 becomes 10.0.
            RAdegrees = RAdegrees / 15
            DECdegrees = CDbl(GetFieldValue(resultString, "Declination2000"))
            Dim maxMagStr As String = GetFieldValue(resultString, "MaxMag")
            Dim minMagStr As String = GetFieldValue(resultString, "MinMag")
            ' With MaxMag or MinMag missing, their Nothing values concatenate as empty strings, so
            ' both missing gives " - ".
            MagRange = maxMagStr & " - " & minMagStr
            WaitCursor(False)
            Return True
        Catch ex As Exception
            WaitCursor(False)
            ' Only errors after a successful download reach PhoransothrowError. Network and HTTP
            ' errors return False silently above.
            PhoransothrowError(ex, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Points an AAVSO address at the VSX and VSP servers of the settings, which are AAVSO's own
    ''' unless changed.
    ''' </summary>
    Public Function AAVSOaddress(URL As String) As String
        Return URL.Replace("https://vsx.aavso.org", PhotoRT.PM.MainLevel.AAVSOvsxServer).Replace("https://app.aavso.org", PhotoRT.PM.MainLevel.AAVSOvspServer)
    End Function

    Private Function GetFieldValue(xmlString As String, fieldName As String) As String
        ' Parse the XML string
        Dim xdoc As XElement = XElement.Parse(xmlString)

        ' Attempt to find the specified field
        Dim fieldElement As XElement = xdoc.Element(fieldName)

        ' Check if the field element was found and return its value
        If fieldElement IsNot Nothing Then
            Return fieldElement.Value  ' Return only the text value
        Else
            Return Nothing
        End If
    End Function

    Public Function GetCoordFromSIMBAD(StarName As String, ByRef RAdegrees As Double, ByRef DECdegrees As Double) As Boolean
        Try
            WaitCursor(True)
            ' Construct the SIMBAD VO-Table URL for the given star name
            Dim url As String = $"http://simbad.u-strasbg.fr/simbad/sim-id?Ident={Uri.EscapeDataString(StarName)}&output.format=VOTable"

            ' Fetch the VO-Table data from SIMBAD
            Dim client As New WebClient()
            Dim responseData As String = client.DownloadString(url)

            ' Parse the VO-Table XML response
            Dim doc As XDocument = XDocument.Parse(responseData)

            ' Define the namespace based on the VO-Table version used by SIMBAD
            Dim ns As XNamespace = "http://www.ivoa.net/xml/VOTable/v1.2"

            ' Extract RA and DEC values from the VO-Table
            Dim fields = doc.Descendants(ns + "TABLEDATA").Descendants(ns + "TR").Descendants(ns + "TD").ToList()

            If fields IsNot Nothing AndAlso fields.Count >= 7 Then
                ' The TD cells of all rows are flattened into one list, so indexes 5 and 6 are
                ' read from the first row.
                RAdegrees = CDbl(fields(5).Value) ' Assuming RA is in degrees
                DECdegrees = CDbl(fields(6).Value) ' Assuming DEC is in degrees
            Else
                WaitCursor(False)
                Return False
            End If

            WaitCursor(False)
            Return True ' Successfully retrieved coordinates

        Catch ex As Exception
            WaitCursor(False)
            Return False ' Return false in case of error
        End Try
    End Function

    ''' <summary>
    ''' Returns True whenever no exception occurs, even if the patterns do not match. In that case
    ''' RAdegrees and DECdegrees keep their incoming values.
    ''' </summary>
    Public Function GetCoordOfDeepSkyObject(ObjectName As String, ByRef RAdegrees As Double, ByRef DECdegrees As Double) As Boolean
        Try
            WaitCursor(True)
            Dim url As String = Simbad_DeepSky_URL & Uri.EscapeDataString(ObjectName) &
                                "&NbIdent=1&Radius=2&Radius.unit=arcmin&submit=submit+id"

            Using client As New WebClient()
                Dim html As String = client.DownloadString(url)

                ' Match the ICRS line containing ep=J2000 coordinates
                Dim m As Match = Regex.Match(html, "ICRS\s*</B>\s*coord\.\s*<I>\s*\(ep=J2000\)\s*:\s*</I>.*?<TT>(.*?)</TT>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                If m.Success Then
                    ' Strip any HTML inside like <A href=...>
                    Dim coordLine As String = Regex.Replace(m.Groups(1).Value, "<.*?>", "").Trim()

                    ' Parse RA and Dec in HMS and DMS
                    Dim coordMatch As Match = Regex.Match(coordLine, "(\d{2}) (\d{2}) ([\d\.]+)\s*([+\-]\d{2}) (\d{2}) (\d{2})")
                    If coordMatch.Success Then
                        Dim rah As Integer = Integer.Parse(coordMatch.Groups(1).Value)
                        Dim ram As Integer = Integer.Parse(coordMatch.Groups(2).Value)
                        Dim ras As Double = Double.Parse(coordMatch.Groups(3).Value, Globalization.CultureInfo.InvariantCulture)

                        ' Example: 05 35 17.3 gives (5 + 0.58333 + 0.00481) × 15 ≈ 83.822 deg.
                        RAdegrees = (rah + ram / 60.0 + ras / 3600.0) * 15.0

                        ' The sign is taken from the text because "-00" parses to 0 and would lose
                        ' it.
                        Dim dsign As Integer = If(coordMatch.Groups(4).Value.StartsWith("-"), -1, 1)
                        Dim dd As Integer = Math.Abs(Integer.Parse(coordMatch.Groups(4).Value))
                        Dim dm As Integer = Integer.Parse(coordMatch.Groups(5).Value)
                        Dim ds As Integer = Integer.Parse(coordMatch.Groups(6).Value)

                        ' Example: -05 23 28 gives -(5 + 0.38333 + 0.00778) ≈ -5.391 deg. The
                        ' pattern takes exactly two digits of Dec seconds, so they are whole.
                        DECdegrees = dsign * (dd + dm / 60.0 + ds / 3600.0)
                    End If
                End If
            End Using

            WaitCursor(False)
            Return True
        Catch ex As Exception
            WaitCursor(False)
            Return False
        End Try
    End Function

    Public Function IsAAVSOReportFile(aFile As String) As Boolean
        Try
            If aFile = "" Then
                Return False
            End If

            ' Returns False for an empty path or an unreadable file. Otherwise the whole file is
            ' read.
            Dim objReader As System.IO.StreamReader = My.Computer.FileSystem.OpenTextFileReader(aFile)
            Dim lineIn As String = ""
            Dim OBSCODE As Boolean, DELIM As Boolean, OBSTYPE As Boolean
            Do Until objReader.EndOfStream
                lineIn = objReader.ReadLine
                ' InStr's position is used as a Boolean: any nonzero value is True. Because of
                ' ElseIf, one line sets at most one tag. With Option Compare Text the tags match
                ' in any case.
                If InStr(lineIn, "#OBSCODE") Then               ' is it an AAVSO report file?
                    OBSCODE = True
                ElseIf InStr(lineIn, "#DELIM") Then
                    DELIM = True
                ElseIf InStr(lineIn, "#OBSTYPE") Then
                    OBSTYPE = True
                End If
            Loop
            objReader.Close()

            ' All three header tags must appear somewhere in the file.
            If OBSCODE And DELIM And OBSTYPE Then    ' over OBSCODE, DELIM, and OBSTYPE, it must be an AAVSO report
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function DSS_DownloadImage(RAd As Double, DECd As Double, SizeDegrees As Double, SizePixels As Integer, Catalog As String, Zipped As Boolean) As Boolean
        Try
            WaitCursor(True)

            Dim myurlPlus As String = SkyView1URL.Replace("https://skyview.gsfc.nasa.gov", PhotoRT.PM.MainLevel.SkyViewServer) & RAd.ToString & "," & DECd.ToString &
                "&Return=FITS&Projection=Tan&Rotation=180&Size=" & SizeDegrees.ToString &
                "&Pixels=" & SizePixels.ToString & "&Catalog=" & Catalog
            Dim myUrl = New Uri(myurlPlus)
            Dim client As New WebClient()
            AddHandler client.DownloadFileCompleted, New System.ComponentModel.AsyncCompletedEventHandler(AddressOf DownloadFileCallback)
            DownloadFileCompleted = False
            ' DSSdownloadFile must be set before calling. This check runs before any download
            ' starts.
            If PhotoRT.DSSdownloadFile = "" Then
                WaitCursor(False)
                Throw New Exception("Phoranso internal error: DSSdownloadFile should not be empty")
            End If

            Dim workingFromMainThread As Boolean = Base.IsMainThread()
            ' Run download for at most 30 sec
            Dim myTimer As New LoopTimer
            myTimer.TimerStart(30)

            client.DownloadFileAsync(myUrl, PhotoRT.DSSdownloadFile)

            ' A failed download never sets the flag, so the loop waits the full 30 s and then
            ' returns False.
            Do Until DownloadFileCompleted OrElse Not myTimer.TimerActive
                System.Threading.Thread.Sleep(100)
                If workingFromMainThread Then
                    Application.DoEvents()
                End If
            Loop
            If Not myTimer.TimerActive Then
                WaitCursor(False)
                Throw New Exception("Connection to SkyView website failed")
            End If
            myTimer.TimerStop()

            WaitCursor(False)
            Return True
        Catch ex As Exception
            WaitCursor(False)
            Return False
        End Try
    End Function

    Public Function IsDSSimage(FitsFilePath As String) As Boolean
        ' The marker test is case-sensitive (String.Contains), and the file name without its
        ' extension must be exactly 41 characters.
        If Path.GetFileNameWithoutExtension(FitsFilePath).Contains("DSS610530") AndAlso
           Path.GetFileNameWithoutExtension(FitsFilePath).Length = 41 Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function SIMBAD_GetCoords(StarName As String, ByRef RAdegrees As Double, ByRef DECdegrees As Double) As Boolean
        Try
            WaitCursor(True)
            ' The name is URL-encoded: spaces become %20 and a "+" of the name %2B, which the query
            ' string would otherwise read as a space.
            Dim formalName As String = Uri.EscapeDataString(StarName.ToUpper)  ' wget "http://simbad.u-strasbg.fr/simbad/sim-id?Ident=PNF+13660&NbIdent=1&Radius=2&Radius.unit=arcmin&submit=submit+id" -O - 
            Dim url As New Uri("http://simbad.u-strasbg.fr/simbad/sim-id?Ident=" & formalName & "&NbIdent=1&Radius=2&Radius.unit=arcmin&submit=submit+id")
            Dim client = New WebClient()

            ' Explicitly force TLS 1.2 for WebClient (important for HTTPS)
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

            AddHandler client.DownloadStringCompleted, New DownloadStringCompletedEventHandler(AddressOf DownloadStringCallback)
            DownloadStringCompleted = False

            Dim workingFromMainThread As Boolean = Base.IsMainThread()
            ' Run download for at most 20 sec
            Dim myTimer As New LoopTimer
            myTimer.TimerStart(20)

            client.DownloadStringAsync(url)

            Do Until DownloadStringCompleted OrElse Not myTimer.TimerActive
                System.Threading.Thread.Sleep(100)
                If workingFromMainThread Then
                    Application.DoEvents()
                End If
            Loop
            If Not myTimer.TimerActive Then
                WaitCursor(False)
                Return False
            End If
            myTimer.TimerStop()
            Dim ReturnedStr As String = DownloadedString
            ' The shared buffer is cleared so a later call cannot parse this reply again.
            DownloadedString = Nothing

            Dim i As Integer = InStr(ReturnedStr, "ICRS", CompareMethod.Text)
            If i = 0 Then
                WaitCursor(False)
                Return False
            End If
            ReturnedStr = Mid(ReturnedStr, i, ReturnedStr.Length - i)
            i = InStr(ReturnedStr, "NOWRAP", CompareMethod.Text)
            If i = 0 Then
                WaitCursor(False)
                Return False
            End If
            ReturnedStr = Mid(ReturnedStr, i, ReturnedStr.Length - i)
            i = InStr(ReturnedStr, "TT")
            If i = 0 Then
                WaitCursor(False)
                Return False
            End If
            ' Skips the four characters that start at "TT", then keeps up to 200 characters.
            ReturnedStr = Mid(ReturnedStr, i + 4, 200)
            ' If no line feed follows, Mid gets a length of -1 and throws, so the method returns
            ' False.
            ReturnedStr = Mid(ReturnedStr, 1, InStr(ReturnedStr, vbLf) - 1).Trim
            ' Six fields are expected: "hh mm ss.s ±dd mm ss". Fewer fields throw and return
            ' False.
            Dim MyCoords() As String = ReturnedStr.Split(" "c)
            ReturnedStr = Nothing
            RAdegrees = CDbl(MyCoords(0)) + (CDbl(MyCoords(1)) + CDbl(MyCoords(2)) / 60) / 60
            RAdegrees = RAdegrees * 15                               ' convert from hours to degrees
            DECdegrees = Abs(CDbl(MyCoords(3))) + (CDbl(MyCoords(4)) + CDbl(MyCoords(5)) / 60) / 60
            ' The sign comes from the text so that "-00" declinations stay negative.
            DECdegrees = DECdegrees * If(MyCoords(3).StartsWith("-"), -1, 1)        ' if negative, changes to negative
            WaitCursor(False)
            Return True
        Catch ex As Exception
            WaitCursor(False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Example: "12 30 45.5" is valid, while "24 00 00" and "12 60 00" are not. Numbers beyond the
    ''' Short range throw and return False.
    ''' </summary>
    Public Function IsValidHMSString(mStr As String) As Boolean
        Try
            Dim newStr As String = DelimitRADecStringBySpaces(mStr)
            Dim ss() As String = newStr.Trim.Split(" ")
            ' Split on a single space leaves empty entries where spaces are doubled, and such
            ' input fails here.
            If ss.Length <> 3 Then
                Return False
            End If
            Dim MyHours As Short = CInt(ss(0))
            If MyHours < 0 Or MyHours > 23 Then
                Return False
            End If
            Dim MyMinutes As Short = CShort(ss(1))
            If MyMinutes < 0 Or MyMinutes > 59 Then
                Return False
            End If
            Dim MySeconds As Double = CDbl(ss(2))
            If MySeconds < 0 Or MySeconds >= 60 Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function IsValidDMSString(mStr As String) As Boolean
        Dim MyDegrees As Short
        Try
            Dim newstr As String = DelimitRADecStringBySpaces(mStr)
            Dim ss() As String = newstr.Trim.Split(" ")
            If ss.Length <> 3 Then
                Return False
            End If
            MyDegrees = CInt(ss(0))
            ' Degrees are accepted anywhere in ±360. The sign of "-00" is not kept in MyDegrees.
            If MyDegrees < -360 OrElse MyDegrees > 360 Then
                Return False
            End If
            Dim MyMinutes As Short = CShort(ss(1))
            If MyMinutes < 0 Or MyMinutes > 59 Then
                Return False
            End If
            Dim mySeconds As Double = CDbl(ss(2))
            If mySeconds < 0 Or mySeconds >= 60 Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub DownloadStringCallback(sender As Object, e As DownloadStringCompletedEventArgs)
        ' If the request was not canceled and did not throw
        ' an exception, store the downloaded string.
        If Not e.Cancelled AndAlso e.Error Is Nothing Then
            DownloadStringCompleted = True
            DownloadedString = e.Result
        End If
    End Sub

    Private Sub DownloadFileCallback(sender As Object, e As AsyncCompletedEventArgs)
        ' If the request was not canceled and did not throw
        ' an exception, mark the download as completed.
        If Not e.Cancelled AndAlso e.Error Is Nothing Then
            DownloadFileCompleted = True
        End If
    End Sub

    Private Sub ClockChangeTimer_Handler(ByVal source As Object, ByVal e As System.EventArgs) Handles ClockChangeTimer.Tick
        ClockChangeTimerTick()
    End Sub

    Private Sub ClockChangeTimerTick()
        ' This sub is executed on every tick of the clock change timer
        If JDNow() <= PhotoRT.PM.MainLevel.LastClockTimeJD Then         ' look to see if clock time was modified back, at least of a little
            ' The End that follows stops the process at once, without running Finally blocks or
            ' form closing events.
            MsgBox("Phoranso will shutdown", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, Title:="Clock change detected")
            End
        Else
            PhotoRT.PM.MainLevel.LastClockTimeJD = JDNow()
        End If
    End Sub

    Public Sub ClockChangeTimerStart(MaxSec As Double)
        ' MaxSec is in seconds, for example 2.5 becomes 2500 ms.
        ClockChangeTimer = New ThreadSafeTimer(CInt(MaxSec * 1000.0))
        ClockChangeTimer.Start()
        ' The immediate tick checks the clock and stores the current time before the first
        ' interval passes. A stored time later than now shuts the program down at start.
        ClockChangeTimerTick()
    End Sub

    Public Sub ClockChangeTimerStop()
        ' ClockChangeTimer is created only in ClockChangeTimerStart, so Start must have run first.
        ClockChangeTimer.Stop()
    End Sub

End Module
