' Holds the module's screen-scaling helpers, the axis logic that picks round grid steps and limits
' for plots, and the AAVSO web calls that check a target through VSX, fetch chart ids and
' comparison stars through VSP, download chart images and parse VSX magnitude ranges. The scaling
' helpers multiply or divide by PhotoRT.ScaleX or PhotoRT.ScaleY. DetermineIntelligentAxisMinMax
' drives OptimizedAxisValue, FloatingPointResolution and RoundValueToExactDecimals in that order.
' The WebClient calls share the module-level completion flags and DownloadedString: each clears a
' flag before its request and then polls it, so two such requests must not run at once. Option
' Compare Text makes the = comparisons and Select Case on strings case-insensitive, so "OT J" also
' matches "ot j".
Option Compare Text

Imports Phoranso.AstroMath
Imports Phoranso.VPhotometry
Imports System.IO
Imports System.Data.OleDb
Imports VB = Microsoft.VisualBasic
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Net
Imports System.Net.Http
Imports System.Xml
Imports PhotometricCatalogBase

Partial Public Module Base
    ''' <summary>
    ''' Scales a height given for a 1080-pixel-tall screen to the primary screen's height and
    ''' PhotoRT.ScaleY. Screens 800 pixels tall or less get 6 added to the seed first. Example: seed
    ''' 24 on a 1440-tall screen with ScaleY 1 gives 32, while on a 768-tall screen it gives
    ''' 30/1080*768, about 21.3, returned as 21.
    ''' </summary>
    Public Function GetToolStripButtonHeight(ByVal seed As Integer) As Integer
        'This is how it should be displayed on 1920x1080 resoluator displays
        If Screen.PrimaryScreen.Bounds.Height > 800 Then
            Return (seed / 1080 * Screen.PrimaryScreen.Bounds.Height * PhotoRT.ScaleY)
        Else
            Return ((seed + 6) / 1080 * Screen.PrimaryScreen.Bounds.Height * PhotoRT.ScaleY)
        End If
    End Function
    ''' <summary>
    ''' Converts a design-time horizontal size to the current scale, and the Double product is
    ''' rounded back to Integer. With ScaleX 1.25, SX(100) gives 125 and SX(10) gives 12, because
    ''' 12.5 rounds to even.
    ''' </summary>
    Public Function SX(ByVal x As Integer) As Integer
        Return x * PhotoRT.ScaleX
    End Function
    ''' <summary>
    ''' Vertical counterpart of SX, rounding the product of y and PhotoRT.ScaleY the same way.
    ''' </summary>
    Public Function SY(ByVal y As Integer) As Integer
        Return y * PhotoRT.ScaleY
    End Function
    ''' <summary>
    ''' Undoes SX by dividing by PhotoRT.ScaleX. Because both directions round, a round trip can
    ''' lose a pixel: with ScaleX 0.5, SX(1) gives 0 and InvSX(0) gives 0.
    ''' </summary>
    Public Function InvSX(ByVal x As Integer) As Integer
        Return x / PhotoRT.ScaleX
    End Function
    ''' <summary>
    ''' Vertical counterpart of InvSX, dividing by PhotoRT.ScaleY with the same rounding.
    ''' </summary>
    Public Function InvSY(ByVal y As Integer) As Integer
        Return y / PhotoRT.ScaleY
    End Function
    ''' <summary>
    ''' Chooses a grid step for an axis from MinVal to MaxVal. The step is 2, 3, 4, 5 or 10 times
    ''' the power of ten at or below delta/MaxNbrTics, taking the first multiple that yields fewer
    ''' than MaxNbrTics whole steps. StartVal is MinVal floored to a multiple of the step, and
    ''' FPResolution is the number of decimals needed to print that step.
    ''' </summary>
    Public Sub OptimizedAxisValue(ByVal MinVal As Double, ByVal MaxVal As Double, ByVal MaxNbrTics As Integer, ByRef GridRes As Double, ByRef StartVal As Double, ByRef FPResolution As Integer)
        Try
            Dim delta As Double = Math.Abs(MinVal - MaxVal)
            ' A zero range would make Log10 of zero undefined, so a fixed step of 0.1 with one
            ' decimal is returned and the start is placed one step below the value.
            If delta = 0 Then
                GridRes = 0.1
                StartVal = MinVal - GridRes
                FPResolution = 1
                Exit Sub
            End If

            ' Example: MinVal 0.35, MaxVal 1.85 and 10 tics give delta 1.5 and GridTest 0.15.
            ' Log10 is about -0.82, and Int floors it to -1, so the order of magnitude is 0.1.
            Dim GridTest As Double = delta / MaxNbrTics
            Dim lOrderOfMagnitude As Double = 10 ^ Int(Math.Log10(GridTest))

            Dim GridRes2 As Double = 2 * lOrderOfMagnitude
            Dim GridRes5 As Double = 5 * lOrderOfMagnitude
            Dim GridRes10 As Double = 10 * lOrderOfMagnitude
            Dim GridRes3 As Double = 3 * lOrderOfMagnitude
            Dim GridRes4 As Double = 4 * lOrderOfMagnitude

            ' Continuing the example, 1.5/0.2 is 7.5 and Int gives 7, which is below 10, so the
            ' step is 0.2. Since GridTest is under ten times the magnitude, the final 10x choice
            ' always gives fewer than MaxNbrTics steps.
            If Int(delta / GridRes2) < MaxNbrTics Then
                GridRes = GridRes2
            ElseIf Int(delta / GridRes3) < MaxNbrTics Then
                GridRes = GridRes3
            ElseIf Int(delta / GridRes4) < MaxNbrTics Then
                GridRes = GridRes4
            ElseIf Int(delta / GridRes5) < MaxNbrTics Then
                GridRes = GridRes5
            Else
                GridRes = GridRes10
            End If

            ' Int floors toward negative infinity, so the start lands at or below MinVal, also for
            ' negative values. In the example, Int(0.35/0.2) is 1, which gives 0.2.
            StartVal = Int(MinVal / GridRes) * GridRes
            FPResolution = FloatingPointResolution(delta, MaxNbrTics)
        Catch ex As Exception
            ' Errors are passed to PhoransothrowError, and the ByRef outputs keep whatever they
            ' already held.
            PhoransothrowError(ex, False)
        End Try
    End Sub
    ''' <summary>
    ''' Repeats the step selection of OptimizedAxisValue and returns how many decimals that step
    ''' needs: the Int of its base-10 logarithm, made positive when below 1, otherwise 0. Example: a
    ''' step of 0.2 has Log10 about -0.7, and Int gives -1, so 1 decimal. A step of 0.05 gives 2,
    ''' and steps of 1 or more give 0.
    ''' </summary>
    Public Function FloatingPointResolution(ByVal delta As Double, ByVal MaxNbrTics As Integer) As Integer
        Try
            ' A zero range needs no decimals.
            If delta = 0 Then Return 0

            Dim GridTest As Double = Math.Abs(delta) / MaxNbrTics
            Dim lOrderOfMagnitude As Double = 10 ^ Int(Math.Log10(GridTest))

            Dim GridRes2 As Double = 2 * lOrderOfMagnitude
            Dim GridRes5 As Double = 5 * lOrderOfMagnitude
            Dim GridRes10 As Double = 10 * lOrderOfMagnitude
            Dim GridRes4 As Double
            Dim GridRes3 As Double
            Dim GridRes As Double

            If Int(delta / GridRes2) < MaxNbrTics Then
                GridRes = GridRes2
            ElseIf Int(delta / GridRes3) < MaxNbrTics Then
                GridRes = GridRes3
            ElseIf Int(delta / GridRes4) < MaxNbrTics Then
                GridRes = GridRes4
            ElseIf Int(delta / GridRes5) < MaxNbrTics Then
                GridRes = GridRes5
            Else
                GridRes = GridRes10
            End If

            Dim exponentFloat As Integer = Int(Math.Log10(GridRes))
            If exponentFloat < 1 Then Return Math.Abs(exponentFloat) Else Return 0
        Catch ex As Exception
            PhoransothrowError(ex, False)
            ' After reporting an error, the caller still gets 2 decimals as a default.
            Return 2
        End Try
    End Function
    ''' <summary>
    ''' Widens the given limits to tick-aligned values. AxisMin becomes the floored start from
    ''' OptimizedAxisValue, and AxisMax becomes the first tick at or above the old maximum, with ten
    ''' as the tic limit. Example: 0.35 to 1.85 gives step 0.2 and one decimal, so the limits become
    ''' 0.2 and 2.0.
    ''' </summary>
    Public Sub DetermineIntelligentAxisMinMax(ByRef AxisMin As Double, ByRef AxisMax As Double)
        Dim MaxNumberOfTics As Integer = 10
        Dim ticDelta As Double = 0.0
        Dim FixedAxisStart As Double = 0.0
        Dim nbrDecimals As Double = 0.0
        OptimizedAxisValue(AxisMin, AxisMax, MaxNumberOfTics, ticDelta, FixedAxisStart, nbrDecimals)
        Dim FirstTick As Double
        RoundValueToExactDecimals(FixedAxisStart, nbrDecimals, FirstTick)
        AxisMin = FixedAxisStart
        ' Each tick is rounded to the chosen decimals so that repeated addition of a step such as
        ' 0.2 does not build up binary error, which could stop the loop one tick early or late.
        Do While FirstTick < AxisMax
            FirstTick += ticDelta
            RoundValueToExactDecimals(FirstTick, nbrDecimals, FirstTick)
        Loop
        AxisMax = FirstTick
    End Sub
    ''' <summary>
    ''' Rounds val to Precision decimals by way of its text form. Str always writes a period as the
    ''' decimal separator and puts a leading space before positive values, which LTrim removes.
    ''' </summary>
    Public Sub RoundValueToExactDecimals(ByVal val As Double, ByVal Precision As Integer, ByRef ResValDbl As Double)
        Dim ValStr As String = LTrim(Str(Math.Round(val, Precision)))
        ' Str writes values between -1 and 1 without the leading zero, for instance ".5" or "-.5",
        ' so the zero is put back to give "0.5" or "-0.5".
        If Left(ValStr, 1) = "." Then ValStr = "0" & ValStr
        If Left(ValStr, 2) = "-." Then ValStr = "-0" & Mid(ValStr, 2, Len(ValStr) - 1)

        Dim DecPoint As Integer = InStr(1, ValStr, ".", vbTextCompare)
        ' A whole number with no exponent gets a period and Precision zeros; for example, "12"
        ' with Precision 2 becomes "12.00".
        If DecPoint = 0 And Not (InStr(ValStr, "E", vbTextCompare) > 0) Then
            ValStr = ValStr & "." & New String("0", Precision)
        End If

        Dim i As Integer
        ' Pads the decimals out to Precision digits. "1.2" with Precision 3 has DecPoint 2 and one
        ' digit after it, so two zeros are appended to give "1.200".
        For i = 1 To Precision
            If Len(ValStr) - DecPoint = i Then
                ValStr = ValStr & New String("0", Precision - i)
            End If
        Next i
        ' With Precision 0, the whole-number branch leaves a bare trailing period, which is
        ' dropped before conversion.
        If Right(ValStr, 1) = "." Then ValStr = Left(ValStr, Len(ValStr) - 1)
        ResValDbl = Convert.ToDouble(ValStr)
    End Sub
    ''' <summary>
    ''' The test is inclusive on all four edges, and when Xstart exceeds Xend or Ystart exceeds
    ''' Yend, no point qualifies.
    ''' </summary>
    Public Function IsInRectangle(x As Double, y As Double, Xstart As Double, Xend As Double, Ystart As Double, Yend As Double) As Boolean
        Return (x >= Xstart AndAlso x <= Xend) AndAlso (y >= Ystart AndAlso y <= Yend)
    End Function
    ''' <summary>
    ''' Treats a star as an AAVSO comparison star when its catalog source is AUID or, failing that,
    ''' when its Id passes IsValidAUID.
    ''' </summary>
    Public Function IsAAVSOcompStar(ByVal mStar As FitsFile.PhoransoStar) As Boolean
        Return (mStar.PCS.Source = PhotometricCatalogBase.CatalogSource.AUID OrElse IsValidAUID(mStar.PCS.Id))
    End Function
    ''' <summary>
    ''' Looks the target up in VSX and, on success, replaces TargetName through ByRef with the name
    ''' the service reports. It returns False on a timeout, on a response without a table, when the
    ''' name column or cell is missing, and on any exception.
    ''' </summary>
    Public Function AAVSO_IsValidTarget(ByRef TargetName As String) As Boolean
        Try
            WaitCursor(True)
            ' The identifier is upper-cased, and its plus signs and spaces are percent-encoded by
            ' hand as %2B and %20, because the query string is built by concatenation.
            Dim VSXstr As String = "&ident=" & TargetName.ToUpper
            If Microsoft.VisualBasic.Left(TargetName, 4) = "OT J" Then
                'Prepend "MASTER" for AAVSO database query purposes
                VSXstr = "&ident=MASTER " & TargetName.ToUpper
            End If

            VSXstr = ReplaceInStr(VSXstr, "+", "%2B")
            VSXstr = ReplaceInStr(VSXstr, " ", "%20")

            Dim Source As Uri = New Uri(AAVSOaddress(AAVSOvsxVotableURL) & VSXstr)
            Dim client As New WebClient()
            ' TLS 1.2 is set process-wide on ServicePointManager before the request is made.
            System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
            AddHandler client.DownloadStringCompleted, New System.Net.DownloadStringCompletedEventHandler(AddressOf DownloadStringCallback)
            ' The shared completion flag is cleared after the callback is attached and before the
            ' download starts, so a completion left over from an earlier request is not read as
            ' this one's.
            DownloadStringCompleted = False

            Dim mIsMainThread As Boolean = IsMainThread()

            Dim t As New LoopTimer
            t.TimerStart(20)
            client.DownloadStringAsync(Source)
            ' Polls every 500 ms until the callback signals completion or the LoopTimer started
            ' with 20 runs out. On the UI thread, DoEvents lets queued window messages run while
            ' waiting.
            While DownloadStringCompleted = False AndAlso t.TimerActive()
                System.Threading.Thread.Sleep(500)
                If mIsMainThread Then Application.DoEvents()
            End While
            ' An expired timer becomes an exception, which the Catch below turns into False.
            If Not (t.TimerActive()) Then
                WaitCursor(False)
                Throw New Exception("Connection to AAVSO VSX website failed")
            End If
            t.TimerStop()

            Dim ProvisionalStr As String = DownloadedString
            ' Everything before the first "<TABLE>" is discarded so that field positions are
            ' counted only inside the table.
            Dim CenterPos As Integer = InStr(ProvisionalStr, "<TABLE>", vbTextCompare)
            If CenterPos = 0 Then
                WaitCursor(False)
                Return False
            End If

            ProvisionalStr = Mid(ProvisionalStr, CenterPos, ProvisionalStr.Length - CenterPos)
            ' The position of the first quoted "name" among the FIELD tags gives the column whose
            ' cell supplies the reported name.
            Dim NamePos As Short = AAVSO_vsxPositionOf("name", ProvisionalStr)
            If NamePos > 0 Then
                Dim StarNameProv As String = AAVSOvsxValueOf(NamePos, ProvisionalStr)
                If IsNothing(StarNameProv) Then
                    WaitCursor(False)
                    Return False
                Else
                    TargetName = StarNameProv
                End If
            Else
                Return False
            End If

            WaitCursor(False)
            Return True
        Catch ex As Exception
            WaitCursor(False)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns the 1-based column of a VOTable field by counting the "&lt;FIELD id=" tags that
    ''' occur before the first quoted Attr. If Attr is absent, Mid yields an empty string and the
    ''' count is 0.
    ''' </summary>
    Private Function AAVSO_vsxPositionOf(Attr As String, SearchStr As String) As Short
        Dim CenterPos As Integer = InStr(SearchStr, """" & Attr & """", vbTextCompare)
        Dim ProvStr As String = Mid(SearchStr, 1, CenterPos)
        Return Regex.Split(ProvStr, "<FIELD id=").Length - 1
    End Function
    ''' <summary>
    ''' Returns the text of the Index-th cell. Each loop pass drops everything up to and including
    ''' the next "&lt;/TD&gt;"; then four characters, the length of "&lt;TD&gt;", are dropped, and
    ''' the text up to the following "&lt;/TD&gt;" is kept. When a closing tag is not found, InStr
    ''' returns 0, Mid or Left throws, and the Catch returns Nothing.
    ''' </summary>
    Private Function AAVSOvsxValueOf(Index As Short, SearchStr As String) As String
        Try
            Dim ProvStr As String = SearchStr
            For i As Short = 1 To Index - 1
                ProvStr = Mid(ProvStr, InStr(ProvStr, "</TD>", vbTextCompare))
                ProvStr = Right(ProvStr, ProvStr.Length - Len("</TD>"))
            Next
            ProvStr = Right(ProvStr, ProvStr.Length - Len("<TD>"))
            ProvStr = Left(ProvStr, InStr(ProvStr, "</TD>", vbTextCompare) - 1)
            Return ProvStr
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Downloads the PNG for ChartId to the path in PhotoRT.AAVSOChartDownloadFile, waiting on the
    ''' shared DownloadFileCompleted flag with a 10 ms poll. It returns False only on timeout or
    ''' exception, and the file's content is not checked here.
    ''' </summary>
    Public Function AAVSO_DownloadChartAsPng(ChartId As String) As Boolean
        Try
            WaitCursor(True)
            Dim address As String = AAVSOaddress(AAVSOchartURL) & ChartId & ".png"
            Dim url As New Uri(address)
            Using client As New WebClient()
                AddHandler client.DownloadFileCompleted, New System.ComponentModel.AsyncCompletedEventHandler(AddressOf DownloadFileCallback)
                DownloadFileCompleted = False

                Dim MainThreadRunning As Boolean = IsMainThread()
                Dim t As New LoopTimer
                t.TimerStart(20)
                client.DownloadFileAsync(url, PhotoRT.AAVSOChartDownloadFile)

                While DownloadFileCompleted = False AndAlso t.TimerActive()
                    System.Threading.Thread.Sleep(10)
                    If MainThreadRunning Then Application.DoEvents()
                End While
                If Not (t.TimerActive()) Then
                    WaitCursor(False)
                    Throw New Exception("Connection to AAVSO website failed")
                End If
                t.TimerStop()
            End Using
            WaitCursor(False)
            Return True
        Catch ex As Exception
            WaitCursor(False)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Runs in two modes selected by FOVSizeArcMin. Zero skips the VSP search and uses the ChartId
    ''' passed in, while a nonzero field of view first resolves the formal VSX name and asks VSP for
    ''' a chart, filling ChartId, Designation, RAStr and DECStr. Unless RetrieveCompStars is False,
    ''' the chart's comparison stars are then downloaded and appended to ListOfAAVSOCompStars, which
    ''' must already exist.
    ''' </summary>
    Public Function AAVSO_GetUIDChartId(ByVal StarName As String, ByRef FormalName As String, ByRef Designation As String, ByRef ChartId As String, ByRef RAStr As String, ByRef DECStr As String, ByRef ListOfAAVSOCompStars As List(Of FitsFile.PhoransoStar), Optional ByRef ErrorMessage As String = "", Optional FOVSizeArcMin As Double = 0.0, Optional RetrieveCompStars As Boolean = True) As Boolean
        Try
            WaitCursor(True)
            ' The caller's ChartId is kept so that, when it is not empty, it overrides the one
            ' returned by the VSP search before the comparison stars are fetched.
            Dim local_ChartId As String = ChartId

            If FOVSizeArcMin = 0 Then
                'We still need to search the catalog: ChartId is an empty string
            Else
                'We have already identified the target and we
                'need to get the ChartId
                FormalName = AAVSO_RetrieveFormalVSXName(StarName, True, False)
                Dim starStr = FormalName
                If Microsoft.VisualBasic.Left(starStr, 4) = "OT J" Then
                    'Prepend "MASTER" for AAVSO database query purposes
                    starStr = "MASTER " & starStr
                End If
                starStr = System.Net.WebUtility.UrlEncode(starStr)
                Dim FovString As String = "&fov="
                If Not (FOVSizeArcMin = 0) Then
                    ' Field sizes above 180 arcminutes are capped at 179.99, and the absolute
                    ' value is rounded to two decimals, so 250 becomes "179.99" and 35.456 becomes
                    ' "35.46".
                    If FOVSizeArcMin > 180 Then FOVSizeArcMin = 179.99
                    FovString = FovString & Math.Round(Math.Abs(FOVSizeArcMin), 2).ToString
                Else
                    FovString = FovString & "20.0"
                End If
                Dim Source As Uri = New Uri(AAVSOaddress(AAVSOvspURL) & FovString & "&star=" & starStr & AAVSOvsp2URL)

                Dim client As New WebClient()
                System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                AddHandler client.DownloadStringCompleted, New System.Net.DownloadStringCompletedEventHandler(AddressOf DownloadStringCallback)
                DownloadStringCompleted = False

                Dim mIsMainThread As Boolean = IsMainThread()

                Dim t As New LoopTimer
                ' This wait uses a LoopTimer started with 12 and a 100 ms poll. On expiry the
                ' exception's text is also copied to ErrorMessage by the Catch, so the caller sees
                ' the reason.
                t.TimerStart(12)
                client.DownloadStringAsync(Source)
                While DownloadStringCompleted = False AndAlso t.TimerActive()
                    System.Threading.Thread.Sleep(100)
                    If mIsMainThread Then Application.DoEvents()
                End While

                If Not (t.TimerActive()) Then
                    WaitCursor(False)
                    ErrorMessage = "Target star not found on the AAVSO VSP website"
                    Throw New Exception("Target star not found on the AAVSO VSP website")
                End If
                t.TimerStop()

                client.Dispose()

                Dim doc As XmlDocument = New XmlDocument()
                doc.LoadXml(DownloadedString)

                Dim nodes As XmlNodeList
                ' Only the first node of each of chartid, auid, ra and dec is read, and when a
                ' node is absent the matching ByRef argument keeps its incoming value.
                nodes = doc.DocumentElement.SelectNodes("/root/chartid")
                For Each xn As XmlNode In nodes
                    ChartId = xn.InnerText
                    Exit For
                Next

                nodes = doc.DocumentElement.SelectNodes("/root/auid")
                For Each xn As XmlNode In nodes
                    Designation = xn.InnerText
                    Exit For
                Next

                nodes = doc.DocumentElement.SelectNodes("/root/ra")
                For Each xn As XmlNode In nodes
                    RAStr = xn.InnerText
                    ' The target's RA passes through CheckAndCorrectRA, so a value given in
                    ' degrees is rewritten as hours.
                    CheckAndCorrectRA(RAStr)
                    Exit For
                Next

                nodes = doc.DocumentElement.SelectNodes("/root/dec")
                For Each xn As XmlNode In nodes
                    DECStr = xn.InnerText
                    Exit For
                Next
                If RetrieveCompStars = False Then
                    WaitCursor(False)
                    Return True
                End If
            End If

            If Not (local_ChartId = "") Then
                ChartId = local_ChartId
            End If

            Dim url As New Uri(AAVSOaddress(AAVSOvspBaseURL) & ChartId & "/?format=xml")

            ' The comparison-star XML is fetched synchronously with a 15-second timeout, and each
            ' photometry list-item becomes one star.
            Dim xdoc As XDocument = DownloadAAVSOCompStarsXmlFileSync(url, ChartId, 15)
            Dim photometryEntries = xdoc.Descendants("photometry").Elements("list-item")
            Dim stars As New List(Of Node)
            For Each entry In photometryEntries
                Dim CurrentStar As New FitsFile.PhoransoStar
                ' A list item without auid, ra, dec or label makes .Value throw on Nothing, which
                ' fails the whole call with that exception's message.
                CurrentStar.PCS.Id = entry.Element("auid").Value
                ' RAStr is reused for each star, so after this loop it holds the RA of the last
                ' comparison star rather than the target's. Colons become spaces because the
                ' conversion functions take space-delimited text.
                RAStr = entry.Element("ra").Value
                CheckAndCorrectRA(RAStr)
                CurrentStar.PCS.RAd = ConvertSpaceDelimitedRAtoDegrees(ReplaceInStr(RAStr, ":", " "))
                CurrentStar.PCS.DEd = ConvertSpaceDelimitedDECtoDegrees(ReplaceInStr(entry.Element("dec").Value, ":", " "))
                CurrentStar.PCS.Label = entry.Element("label").Value
                Dim bandEntries = entry.Element("bands").Descendants("list-item")
                For Each bandEntry In bandEntries
                    Dim bnd As New IDCardForm.AAVSOBand
                    bnd.band = bandEntry.Element("band").Value
                    bnd.mag = CDbl(bandEntry.Element("mag").Value)
                    Try
                        bnd.bError = CDbl(bandEntry.Element("error").Value)
                    Catch ex As Exception
                        ' A missing or non-numeric error value is recorded as -9.99E+101, so the
                        ' band still keeps its magnitude.
                        bnd.bError = -9.99E+101
                    End Try
                    ' Under Option Compare Text these labels match regardless of case, so "u"
                    ' would fill BigUmag just as "U" does. Bands not listed are skipped.
                    Select Case bnd.band
                        Case "U"
                            CurrentStar.PCS.BigUmag = bnd.mag
                            CurrentStar.PCS.BigU_sig = bnd.bError
                        Case "B"
                            CurrentStar.PCS.Bmag = bnd.mag
                            CurrentStar.PCS.B_sig = bnd.bError
                        Case "V"
                            CurrentStar.PCS.Vmag = bnd.mag
                            CurrentStar.PCS.V_sig = bnd.bError
                        Case "R", "Rc"
                            CurrentStar.PCS.BigRmag = bnd.mag
                            CurrentStar.PCS.BigR_sig = bnd.bError
                        Case "I", "Ic"
                            CurrentStar.PCS.BigImag = bnd.mag
                            CurrentStar.PCS.BigI_sig = bnd.bError
                        Case "SU"
                            CurrentStar.PCS.umag = bnd.mag
                            CurrentStar.PCS.u_sig = bnd.bError
                        Case "SG"
                            CurrentStar.PCS.gmag = bnd.mag
                            CurrentStar.PCS.g_sig = bnd.bError
                        Case "SR"
                            CurrentStar.PCS.rmag = bnd.mag
                            CurrentStar.PCS.r_sig = bnd.bError
                        Case "SI"
                            CurrentStar.PCS.imag = bnd.mag
                            CurrentStar.PCS.i_sig = bnd.bError
                        Case "SZ"
                            CurrentStar.PCS.zmag = bnd.mag
                            CurrentStar.PCS.z_sig = bnd.bError
                    End Select
                Next
                ListOfAAVSOCompStars.Add(CurrentStar)
            Next
            WaitCursor(False)
            Return True
        Catch ex As Exception
            ErrorMessage = ex.Message
            WaitCursor(False)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Parses a VSX magnitude range into the first value (MaxMag), the second value (MinMag) and an
    ''' amplitude, trying three regular expressions in turn. A trailing colon on a value is kept as
    ''' ": " before the band, and single spaces are required around " - " and before each band.
    ''' </summary>
    Public Function AAVSO_ExtractMinMaxMagAmplitude(ByVal MagRange As String, ByRef MinMag As String, ByRef MaxMag As String, Optional ByRef Amplitude As String = "") As Boolean
        Try
            'Example formats
            'MinMag = "-14.5: g"
            'MaxMag = "-14.0 r"
            'MinMag = "-14.4 g"
            'MaxMag = "14.0: R"
            'MinMag = "-14.4: g"
            'MaxMag = "-14.0: R"
            'MinMag = "15.70 g"
            'MaxMag = "14.0 r"
            'MaxMag = "12.0 V - (<16.0) V"
            'MaxMag = "12.02 V - (16.6) R"  ':   --> Amplitude = 4.58
            'MaxMag = "12.0: V - (<16.6:) R"   ':   --> Amplitude ignored
            'MaxMag = "13.8 V - ?"

            Dim match As Match = Regex.Match(MagRange, "^(-?\d+(?:\.\d+)?)(:?) ([A-Za-z]+\d?|[A-Za-z]) - \((\d+(?:\.\d+)?)(:?)\)\s*([A-Za-z]+\d?|[A-Za-z])$")

            ' Handles the first form, "value band - (amp) band", where the number in parentheses
            ' is taken as an amplitude and added to the first value to give MinMag. Example:
            ' "12.02 V - (4.58) R" gives MaxMag "12.02 V", Amplitude "4.58" and MinMag "16.6 R".
            If match.Success Then
                ' Extract the float values and other components from the match
                Dim maxmagValue As Double = Double.Parse(match.Groups(1).Value)
                Dim minmagValueStr As String = match.Groups(1).Value
                Dim maxmagColon As String = match.Groups(2).Value
                Dim maxmagBand As String = match.Groups(3).Value
                Amplitude = Double.Parse(match.Groups(4).Value)
                Dim minmagColon As String = match.Groups(5).Value
                Dim minmagBand As String = match.Groups(6).Value

                If maxmagColon = ":" Then
                    MaxMag = minmagValueStr & ": " & maxmagBand
                Else
                    MaxMag = minmagValueStr & " " & maxmagBand
                End If

                ' Construct the MinMag and MaxMag strings
                If minmagColon = ":" Then
                    MinMag = Math.Round(maxmagValue + CDbl(Amplitude), 4).ToString & ": " & minmagBand
                    ' An amplitude marked with a colon carries it into both MinMag and Amplitude,
                    ' so "(4.58:)" gives Amplitude "4.58:".
                    Amplitude = Amplitude & ":"
                Else
                    MinMag = Math.Round(maxmagValue + CDbl(Amplitude), 4).ToString & " " & minmagBand
                End If

                Return True
            Else
                ' Handles the second form, a value followed by " - ?", where only MaxMag is known:
                ' "13.8 V - ?" gives MaxMag "13.8 V" and "--" for MinMag and Amplitude.
                Dim match2 As Match = Regex.Match(MagRange, "^(-?\d+(?:\.\d+)?)(:?) ([A-Za-z]+\d?|[A-Za-z]) - \?$")
                If match2.Success Then
                    Dim maxMagValue As String = match2.Groups(1).Value
                    Dim maxColon As String = match2.Groups(2).Value
                    Dim maxBand As String = match2.Groups(3).Value
                    If maxColon = ":" Then
                        MaxMag = maxMagValue & ": " & maxBand
                    Else
                        MaxMag = maxMagValue & " " & maxBand
                    End If
                    MinMag = "--"
                    Amplitude = "--"
                    Return True
                Else
                    ' Handles the third form, two plain limits with an optional "<" on the second.
                    ' "11.2 V - 14.7 V" gives MaxMag "11.2 V", MinMag "14.7 V" and Amplitude
                    ' "3.5", while "11.2 V - <14.7 V" keeps "<14.7 V" as MinMag.
                    Dim match3 As Match = Regex.Match(MagRange, "^(-?\d+(?:\.\d+)?)(:?) ([A-Za-z]+\d?|[A-Za-z]) - (<)?(-?\d+(?:\.\d+)?)(:?) ([A-Za-z]+\d?|[A-Za-z])$")
                    If match3.Success Then
                        Dim maxMagValue As String = match3.Groups(1).Value
                        Dim maxColon As String = match3.Groups(2).Value
                        Dim maxBand As String = match3.Groups(3).Value
                        Dim minMagSign As String = match3.Groups(4).Value
                        Dim minMagValue As String = match3.Groups(5).Value
                        Dim minColon As String = match3.Groups(6).Value
                        Dim minBand As String = match3.Groups(7).Value

                        ' Create the MaxMag string
                        If maxColon = ":" Then
                            MaxMag = maxMagValue & ": " & maxBand
                        Else
                            MaxMag = maxMagValue & " " & maxBand
                        End If

                        ' Create the MinMag string
                        If minColon = ":" Then
                            MinMag = (minMagSign & minMagValue & ": " & minBand).Trim()
                        Else
                            MinMag = (minMagSign & minMagValue & " " & minBand).Trim()
                        End If

                        ' Calculate Amplitude
                        Dim maxMagNum As Double
                        Dim minMagNum As Double
                        ' The amplitude is computed only when neither value carries a colon or
                        ' "<". It is the absolute difference, so the order of the two values does
                        ' not matter, and the bands are not compared.
                        If Double.TryParse(match3.Groups(1).Value, maxMagNum) AndAlso
                        Double.TryParse(match3.Groups(5).Value, minMagNum) AndAlso
                        maxColon <> ":" AndAlso
                        minColon <> ":" AndAlso
                        minMagSign <> "<" Then
                            ' Calculate Amplitude when all fields are numeric
                            Amplitude = Math.Round(Math.Abs(maxMagNum - minMagNum), 4)
                        Else
                            ' Set Amplitude to "--" if any field is ":" or "<"
                            Amplitude = "--"
                        End If

                        Return True
                    Else
                        ' Unrecognised text yields "--" for both limits and False, and Amplitude
                        ' is left as it was passed in.
                        MinMag = "--"
                        MaxMag = "--"
                        Return False
                    End If
                End If
            End If

        Catch ex As Exception
            MinMag = "--"
            MaxMag = "--"
            Return False
        End Try
    End Function
    ' Method to download the XML file synchronously
    Public Function DownloadAAVSOCompStarsXmlFileSync(mUri As Uri, chartId As String, timeoutSeconds As Integer) As XDocument
        ' A new HttpClient is created for each call and released by the Using block once the
        ' document is parsed or an exception leaves. A non-success status makes
        ' EnsureSuccessStatusCode throw.
        Using httpClient As New HttpClient()
            ' Set timeout duration to the specified number of seconds
            httpClient.Timeout = TimeSpan.FromSeconds(timeoutSeconds)

            Try
                ' Send a GET request to the specified URL
                Dim response As HttpResponseMessage = httpClient.GetAsync(mUri).Result ' .Result is blocking

                ' Ensure the response is successful before reading its content
                response.EnsureSuccessStatusCode()

                ' Read the content of the response as a string
                Dim xmlContent As String = response.Content.ReadAsStringAsync().Result ' .Result is blocking

                ' Parse the XML content into an XDocument object
                Dim xdoc As XDocument = XDocument.Parse(xmlContent)

                ' Return the XDocument for further processing if needed
                Return xdoc

            Catch ex As Threading.Tasks.TaskCanceledException
                ' Handle timeout exception
                Throw New Exception("Connection to AAVSO VSP website failed due to timeout")
            Catch ex As HttpRequestException
                ' Handle other request exceptions
                Throw New Exception("Connection to AAVSO VSP website failed", ex)
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Returns the attribute's value, or an empty string when the element lacks that attribute.
    ''' </summary>
    Private Function GetAttributeValue(parentElement As XmlElement, attributeName As String) As String
        Dim Value As String = ""
        If parentElement.HasAttribute(attributeName) Then Value = parentElement.GetAttribute(attributeName)
        Return Value
    End Function
    ''' <summary>
    ''' Normalises an RA string to hours. The text, with colons turned into spaces, is converted and
    ''' divided by 15. A result of 24 or more cannot be an hour value, so it is taken as degrees,
    ''' divided by 15 again and written back through Hours_Double_To_HHMMSS_String with 2 as its
    ''' second argument. Example: a result of 187.5 becomes 12.5 hours, while values under 24 leave
    ''' RAstr untouched.
    ''' </summary>
    Public Sub CheckAndCorrectRA(ByRef RAstr As String)
        Dim RAval As Double = ConvertSpaceDelimitedRAtoDegrees(ReplaceInStr(RAstr, ":", " ")) / 15.0#
        If RAval >= 24 Then
            RAval = RAval / 15
            RAstr = Hours_Double_To_HHMMSS_String(RAval, 2)
        End If
    End Sub

End Module
