Imports System.Globalization
Imports System.Text.RegularExpressions

Public Class BJD

    '''<summary>JPLHorizon structure holds ephemeris data</summary>
    Private Structure JPLHorizons
        Public JD As Double
        Public X As Double
        Public Y As Double
        Public Z As Double
    End Structure

    ''' <summary> Convert JDs into BJDs at a specific location for a specific target. The position of the observer is taken from NASA JPL Horizons;
    ''' the time scale is corrected with the leap seconds of the observation date, or with the given number of leap seconds when no table value is known.</summary>
    Public Sub Convert_JDtoBJD_TT(ByVal radeg As Double, ByVal dedeg As Double, ByVal jd() As Double, ByRef bjd() As Double, Elong As Double, Lat As Double, Height_meter As Double, LeapSecondsSince1972 As Integer)

        '' Speed of light in A.U. per day
        Dim c As Double = 173.144633
        Dim iMax As Integer

        ' Vectors use indices 1 to 3; index 0 of u, v_eq and v_ec is never read.
        Dim u(3) As Double
        Dim v_eq(3) As Double
        Dim v_ec(3) As Double
        Dim DeltaClocks As Double

        iMax = UBound(jd)
        Dim success As Boolean
        ' The query spans only jd(0) to jd(iMax), so the first and last observations must be the
        ' earliest and latest. bjd must already hold at least as many elements as jd, since it is
        ' never resized here.
        Dim ephemeris() As JPLHorizons = JPLHorizonsSession(radeg, dedeg, jd(0), jd(iMax), Elong, Lat, Height_meter, success)
        If Not success Then
            Throw New Exception("Nasa JPL Horizons connection failed")
        End If

        Dim iLast As Integer = UBound(ephemeris)
        Dim i As Integer
        Dim k As Integer
        Dim kNext As Integer

        For i = 0 To iMax

            ''Find the ephemeris points around the observation time
            For ii As Integer = 0 To iLast - 1
                ' jd(i) must fall inside the downloaded span. When no pair brackets it, k and
                ' kNext keep the values found for the previous observation.
                If ephemeris(ii).JD <= jd(i) AndAlso ephemeris(ii + 1).JD >= jd(i) Then
                    k = ii : kNext = ii + 1 : Exit For
                End If
            Next ii

            ''Interpolate Position of the observer
            Dim x0 As Double = Interpolate(ephemeris(k).JD, ephemeris(kNext).JD, ephemeris(k).X, ephemeris(kNext).X, jd(i))
            Dim y0 As Double = Interpolate(ephemeris(k).JD, ephemeris(kNext).JD, ephemeris(k).Y, ephemeris(kNext).Y, jd(i))
            Dim z0 As Double = Interpolate(ephemeris(k).JD, ephemeris(kNext).JD, ephemeris(k).Z, ephemeris(kNext).Z, jd(i))

            ''Position as X,Y,Z Cartesian Coordinates in Ecliptic Plane in Astronomical Units (A.U)
            v_ec(1) = x0
            v_ec(2) = y0
            v_ec(3) = z0


            ''Convert from Ecliptic to Equatorial Coordinates
            CartesianEcliptic_To_CartesianEquatorial(v_ec, v_eq)


            '' Direction to the Target in Equatorial Cartesian Coordinates
            u(1) = cosdeg(dedeg) * cosdeg(radeg)
            u(2) = cosdeg(dedeg) * sindeg(radeg)
            u(3) = sindeg(dedeg)


            '' Light travel time along the direction to the target (in days)
            DeltaClocks = -1 * (v_eq(1) * u(1) + v_eq(2) * u(2) + v_eq(3) * u(3)) / c

            ''Leap seconds for the date of the observation
            Dim leapsec As Integer = LeapSecondsFromTable(jd(i))

            Dim deltaT_sec As Double
            ' For years up to 2020 the table never yields 0 (its minimum is 10), so 0 here means a
            ' year after 2020.
            If leapsec <> 0 Then
                deltaT_sec = leapsec
            Else
                deltaT_sec = LeapSecondsSince1972   '' no table value: use the given number of leap seconds
            End If

            ' Both corrections are in days. DeltaClocks is a projection in AU divided by c in AU
            ' per day, so a 1 AU projection gives 1 / 173.144633 ≈ 0.005775 days, about 499 s.
            ' With 37 leap seconds the last term is (32.184 + 37) / 86400 ≈ 0.000801 days.
            bjd(i) = jd(i) + DeltaClocks + (32.184 + deltaT_sec) / 86400.0

        Next i

    End Sub

    ''' <summary>Returns the exact date/time if a JD</summary>
    Private Function JDtoDate(JD As Double) As Date
        'JD -->>  Y, M, D
        Dim JL As Long
        ' JD days begin at noon, so adding 0.5 puts the day boundary at midnight, and FR is the
        ' fraction of the day since midnight.
        JL = Math.Truncate(JD + 0.5)
        Dim FR As Double = JD + 0.5 - JL
        Dim Jtemp As Long
        Dim Jtemp2 As Double
        ' Below JD 2299161 no Gregorian century correction is applied.
        If JL < 2299161 Then
            Jtemp = JL
        Else
            Dim ALPH As Long = Math.Truncate((JL - 1867216.25) / 36524.25)
            Jtemp = JL + 1 + ALPH - Math.Truncate(ALPH / 4)
        End If
        Jtemp2 = Jtemp + 1524
        Dim JC As Long = Math.Truncate((Jtemp2 - 122.1) / 365.25)
        Dim MJD As Long = Math.Truncate(365.25 * JC)
        Dim NG As Long = Math.Truncate((Jtemp2 - MJD) / 30.6001)
        Dim D As Integer = Jtemp2 - MJD - Math.Truncate(30.6001 * NG)
        Dim m As Integer
        If NG >= 14 Then
            m = NG - 13
        Else
            m = NG - 1
        End If
        Dim y As Integer
        If m <= 2 Then
            y = JC - 4715
        Else
            y = JC - 4716
        End If
        ' Example: JD 2451545.0 gives JL 2451545, FR 0.5, D 1, m 1 and y 2000, which is 1 January
        ' 2000 at 12:00.
        Return Date.FromOADate(DateSerial(y, m, D).ToOADate + FR)
    End Function

    '''<summary>Returns the number of leap second offsets between UTC and TAI between 1972 (when leap seconds were introduced) and the year 2020. The table holds the number of leap seconds inserted in every year.</summary>
    Private Function LeapSecondsFromTable(JD As Double) As Double
        ' Entry i holds the leap seconds inserted during year 1972 + i, and only years before the
        ' observation year are summed.
        Dim leapsec() As Integer = {2,
                                     1, 1, 1, 1, 1, 1, 1,
                                     0, 1, 1, 1,
                                     0,
                                     1,
                                     0, 1,
                                     0, 1, 1,
                                     0,
                                     1, 1, 1, 1,
                                     0,
                                     1, 1,
                                     0,
                                     0, 0, 0, 0, 0,
                                     1,
                                     0, 0,
                                     1,
                                     0, 0, 0,
                                     1,
                                     0, 0,
                                     1, 1,
                                     0, 0, 0, 0}
        Dim year As Integer = JDtoDate(JD).Year
        If year < 1972 Then 'Leap seconds handled differently before then
            Return 10   '10 sec in 1972.
        End If
        If year > 2020 Then Return 0 '' just a workaround for now.. The list below can be used to extend the table in the future.
        '  https://www.ietf.org/timezones/data/leap-seconds.list
        Dim yy As Integer = year - 1972 - 1
        Dim ls As Integer = 0
        For i = 0 To yy
            ls += leapsec(i)
        Next
        Return ls + 10  '10 sec in 1972.

    End Function

    ''' <summary>Convert to Equatorial Cartesian Coordinates on the Celestial Sphere using the obliquity of the ecliptic (in degrees).</summary>
    Private Sub CartesianEcliptic_To_CartesianEquatorial(Ec() As Double, ByRef Eq() As Double)

        ''' Obliquity of the ecliptic (in degrees)
        Dim epsilon As Double = 23.4392911

        ' This is a rotation about the X axis by the obliquity, so X is the same in both frames.
        Eq(1) = Ec(1)
        Eq(2) = Ec(2) * cosdeg(epsilon) - Ec(3) * sindeg(epsilon)
        Eq(3) = Ec(2) * sindeg(epsilon) + Ec(3) * cosdeg(epsilon)

    End Sub

    ''' <summary>Sine of an angle in degrees</summary>
    Private Function sindeg(angle As Double) As Double
        Return Math.Sin(angle * Math.PI / 180)
    End Function

    ''' <summary>Cosine of an angle in degrees</summary>
    Private Function cosdeg(angle As Double) As Double
        Return Math.Cos(angle * Math.PI / 180)
    End Function

    ''' <summary>This function starts the JPLHorizons session: gets the position vectors of the observer from Nasa's VECTORS API</summary>
    Private Function JPLHorizonsSession(radeg As Double, dedeg As Double, jd1 As Double, jd2 As Double, Elong As Double, Lat As Double, Height_meter As Double, ByRef success As Boolean) As JPLHorizons()
        Try
            WaitCursor(True)
            success = True  '' alway start with the optimistic assumption  that everything will be fine..

            '' Query Nasa JPL API for X-Y-Z coordinates
            If jd1 > jd2 Then
                ' The swap keeps START_TIME from being later than STOP_TIME.
                Dim tempjd As Double = jd2 : jd2 = jd1 : jd1 = tempjd
            End If

            ''' We need at least 1 day of data
            If jd2 - jd1 < 1.0 Then
                jd2 = jd2 + 1
            End If

            ' This is one sample per hour, counting both ends, and the Double is rounded when
            ' stored. A 1.4-day span gives 1 + 33.6 = 34.6, stored as 35.
            Dim JPL_API_STEPS As Integer = 1 + (jd2 - jd1) * 24 '' 1  hour increments

            '' Query format as described on https://ssd.jpl.nasa.gov/horizons/manual.html.
            Dim JPL_API_QUERY As String = "https://ssd.jpl.nasa.gov/api/horizons.api?format=text&COMMAND=%270%27&MAKE_EPHEM=%27YES%27&EPHEM_TYPE=%27VECTORS%27&CENTER=%27coord%27&COORD_TYPE=%22GEODETIC%22"
            JPL_API_QUERY += "&SITE_COORD=%27" + Elong.ToString(CultureInfo.InvariantCulture) + "," + Lat.ToString(CultureInfo.InvariantCulture) + "," + (Height_meter / 1000).ToString(CultureInfo.InvariantCulture) + "%27" '' need km
            JPL_API_QUERY += "&REF_PLANE=%22E%22" '' E = ECLIPTIC
            JPL_API_QUERY += "&START_TIME=%27JD" + jd1.ToString(CultureInfo.InvariantCulture) + "%27&STOP_TIME=%27JD" + jd2.ToString(CultureInfo.InvariantCulture) + "%27&STEP_SIZE=%271%20h%27&OUT_UNITS=%22AU-D%22"

            ''  Adjust timeout value
            Dim TIMEOUT As Integer = 10000

            Dim _address As Uri = New Uri(JPL_API_QUERY)
            Using httpClient = New System.Net.Http.HttpClient()
                httpClient.Timeout = TimeSpan.FromMilliseconds(TIMEOUT)

                Try
                    Dim response As Net.Http.HttpResponseMessage = httpClient.GetAsync(_address).Result
                    response.EnsureSuccessStatusCode()
                    DownloadedString = response.Content.ReadAsStringAsync().Result
                Catch e As System.Net.Http.HttpRequestException
                    WaitCursor(False)
                    success = False
                    Return Nothing
                End Try
            End Using

            Dim DataURL As String = DownloadedString


            ' Parse the response text
            Dim strData As String = DataURL

            Dim n As Integer = InStr(strData, "$$SOE", CompareMethod.Text)  ''Start Of Ephemeris
            ' InStr is 1-based, so starting at n + 6 skips the five characters of $$SOE and the
            ' line break after them.
            strData = Mid(strData, n + 6, strData.Length - n - 6)

            ''get data for each step
            Dim ephemeris(JPL_API_STEPS) As JPLHorizons
            Dim result() As String
            result = strData.Split(Chr(10))

            Dim ll As String = result(0)    ''First group of data
            Dim i As Integer = 0
            Dim xx As Double
            Dim yy As Double
            Dim zz As Double

            ' Each record spans four lines: the JD line, the X/Y/Z line and two more. The loop
            ' stops when the line that would start the next record contains $$EOE.
            Do Until ll.Contains("$$EOE") ''End Of Ephemeris

                Dim jpl As New JPLHorizons
                jpl.JD = Double.Parse(result(i * 4).Split(CChar(" "))(0), CultureInfo.InvariantCulture) '' first in the 4 strings of data. Others are the x-y-z positions and velocities

                ' A record without parsable X, Y and Z fails the whole session instead of leaving
                ' a gap in the table.
                If ParseXYZ(result(i * 4 + 1), xx, yy, zz) Then
                    jpl.X = xx
                    jpl.Y = yy
                    jpl.Z = zz
                    ephemeris(i) = jpl
                    i += 1

                    ll = (result(i * 4))
                Else
                    WaitCursor(False)
                    success = False
                    Return Nothing
                End If
            Loop
            '' Adjust real length of array ephemeris
            ReDim Preserve ephemeris(ephemeris.Count - 2)

            WaitCursor(False)
            Return ephemeris

        Catch ex As Exception
            ' Any other failure ends here. success becomes False and Nothing is returned, which
            ' the caller turns into an exception.
            WaitCursor(False)
            success = False
        End Try
    End Function

    ''' <summary>Extracts X-Y-Z coordinates for ephemeris</summary>
    Private Function ParseXYZ(input As String, ByRef X As Double, ByRef Y As Double, ByRef Z As Double) As Boolean
        ' Each value needs a decimal point and an exponent, as in 1.234E-01. Parsing uses the
        ' invariant culture, so the decimal separator does not depend on the system locale.
        Dim pattern As String = "X\s*=\s*([+-]?\d+\.\d+E[+-]?\d+)\s*Y\s*=\s*([+-]?\d+\.\d+E[+-]?\d+)\s*Z\s*=\s*([+-]?\d+\.\d+E[+-]?\d+)"
        Dim matchResult As Match = Regex.Match(input, pattern, RegexOptions.IgnoreCase)
        If Not matchResult.Success Then
            ' On failure the outputs are zeroed, and False makes the session abandon the download.
            X = 0
            Y = 0
            Z = 0
            Return False
        End If

        X = Double.Parse(matchResult.Groups(1).Value, CultureInfo.InvariantCulture)
        Y = Double.Parse(matchResult.Groups(2).Value, CultureInfo.InvariantCulture)
        Z = Double.Parse(matchResult.Groups(3).Value, CultureInfo.InvariantCulture)
        Return True

    End Function

    Dim DownloadStringCompleted As Boolean = False
    Dim DownloadedString As String

    ''' <summary> Called when the web data string is completed downloading</summary>
    Private Sub DownloadStringCallback(sender As Object, e As System.Net.DownloadStringCompletedEventArgs)

        ' Only a download that finished without cancellation or error sets the flag and keeps the
        ' text.
        If e.Cancelled = False AndAlso e.Error Is Nothing Then
            DownloadStringCompleted = True
            DownloadedString = e.Result
        End If
    End Sub

    '''<summary>Interpolate Position of the observer</summary>
    Private Function Interpolate(x1 As Double, x2 As Double, y1 As Double, y2 As Double, x As Double) As Double
        ' This is the straight line through (x1, y1) and (x2, y2). Halfway between two samples it
        ' gives the mean of their positions.
        Dim m As Double = (y2 - y1) / (x2 - x1)
        Dim b As Double = y1 - m * x1
        Interpolate = m * x + b
    End Function

    Private Function CompareString(ByVal Left As String, ByVal Right As String, ByVal TextCompare As Boolean) As Integer

        ' Nothing and an empty string compare as equal; otherwise Nothing sorts first.
        If Object.Equals(Left, Right) Then
            Return 0
        End If
        If Left Is Nothing Then
            If Right.Length = 0 Then
                Return 0
            End If
            Return -1
        ElseIf Right Is Nothing Then
            If Left.Length = 0 Then
                Return 0
            End If
            Return 1
        End If

        Dim iRet As Integer
        If TextCompare Then
            ' Text comparison uses the current thread culture and ignores case, kana type and
            ' width.
            iRet = GetCultureInfo().CompareInfo.Compare(Left, Right, CompareOptions.IgnoreCase Or CompareOptions.IgnoreKanaType Or CompareOptions.IgnoreWidth)
        Else
            iRet = String.CompareOrdinal(Left, Right)
        End If

        ' The result is reduced to -1, 0 or 1 whatever magnitude the comparer returns.
        If iRet = 0 Then
            Return 0
        ElseIf iRet > 0 Then
            Return 1
        Else
            Return -1
        End If
    End Function
    Private Function GetCultureInfo() As System.Globalization.CultureInfo
        Return Threading.Thread.CurrentThread.CurrentCulture
    End Function

End Class
