' Shared helpers for an astronomy imaging program, kept in a module so any form can call them:
' constants for unit conversion and web service endpoints, string routines for measuring,
' truncating, padding and formatting text, sexagesimal coordinate conversion, and an open-file
' dialog wrapper. Option Compare Text makes every = comparison, Select Case and InStr call in this
' file case-insensitive. Coordinate formatting is a chain. Hours_Double_To_HHMMSS_String splits a
' number into colon-separated fields, DelimitRADecStringBySpaces turns any separators into spaces,
' and PrettyPrintRA or PrettyPrintDeg turn those fields into labelled text; BuildCoordinatesString
' runs this chain for both axes. Several routines read precisions from PhotoRT.PM.MainLevel, and
' MyFileSelector both reads and updates the latest-file paths stored there, along with
' My.Settings.
Option Compare Text

#Region "Imports"

Imports System.Diagnostics.Eventing.Reader
Imports System.Globalization
Imports System.Net.Http
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows.Forms.DataVisualization.Charting
Imports Microsoft.WindowsAPICodePack.ApplicationServices
Imports Newtonsoft.Json

#End Region

Partial Public Module Base

#Region "Declarations"

    Public Const DGVRowHeight As Integer = 18
    ''' <summary>
    ''' Degree-to-radian and radian-to-degree factors (pi/180 and 180/pi), rounded to about nine
    ''' significant digits; multiply an angle by the matching factor to convert it.
    ''' </summary>
    Public Const D2R As Double = 0.0174532925
    Public Const R2D As Double = 57.2957795
    ''' <summary>
    ''' Named error markers; ErrorConstInt equals Int32.MaxValue, the largest Integer.
    ''' </summary>
    Public Const ErrorConst As Double = 9.99E+101
    Public Const ErrorConstInt As Integer = 2147483647
    Public Const InchToCm As Double = 2.54

    Public Const Phoranso_Base_URL As String = "https://www.astrosoftware.example/Phoranso"
    Public Const Phoranso_URL As String = "https://www.astrosoftware.example/Phoranso/#intro"
    Public Const Phoranso_AutoUpdateXML As String = "https://www.astrosoftware.example/Phoranso/PhoransoAutoUpdater.XML"
    Public Const Phoranso_Registration_URL As String = "https://www.astrosoftware.example/Phoranso/#purchase"
    Public Const Phoranso_UserGuide_URL As String = "http://www.astrosoftware.example/Phoranso/UserGuideHTML/html/Phoranso User Guide.html"
    Public Const Phoranso_UserGuideChm_URL As String = "Phoranso User Guide.chm"

    Public Const AAVSOvsxVotableURL As String = "https://vsx.aavso.org/index.php?view=query.votable"
    Public Const AAVSOvsxURL As String = "https://vsx.aavso.org/index.php?view=api.object&ident="
    Public Const AAVSOvsxListURL As String = "https://vsx.aavso.org/index.php?view=api.list"
    Public Const AAVSOvsxObjectURL As String = "https://vsx.aavso.org/index.php?view=api.object&ident="
    Public Const AAVSOapassDR10url As String = "https://vsx.aavso.org/index.php?view=api.calib"
    Public Const AAVSOvspBaseURL As String = "https://app.aavso.org/vsp/api/chart/"
    Public Const AAVSOvspURL As String = "https://app.aavso.org/vsp/api/chart/?format=xml&maglimit=22.0"
    Public Const AAVSOvsp2URL As String = "&north=up&east=left"
    Public Const AAVSOchartURL As String = "https://app.aavso.org/vsp/chart/"
    Public Const AAVSOretrieveAUIDuRL As String = "https://vsx.aavso.org/index.php?view=detail.requestauid&oid="

    Public Const Simbad_URL As String = "http://simbad.u-strasbg.fr/simbad/"
    Public Const Simbad_DeepSky_URL As String = "https://simbad.u-strasbg.fr/simbad/sim-id?Ident="

    ''' <summary>
    ''' The two SkyView parts are joined around a sky position: the first ends with the position
    ''' parameter, and the second continues the query with the return type, projection and rotation.
    ''' </summary>
    Public Const SkyView1URL As String = "https://skyview.gsfc.nasa.gov/cgi-bin/images?Survey=digitized+sky+survey&position="
    Public Const SkyView2URL As String = "&Return=FITS&Projection=Tan&Rotation=180"

    Public Const NasaJPLhorizonsURL As String = "https://ssd.jpl.nasa.gov/api/horizons.api?format=text"
    Public Const GaiaDR3URL As String = "https://gea.esac.esa.int"
    Public Const GaiaDR3germanMirrorURL As String = "https://gaia.aip.de/tap"

    Public Const PinPoint_Object As String = "PinPoint.Plate"
    Public Const ASTAP_StarCatalog As String = "D50 (Gaia)"

    Private fsIMG As System.IO.FileStream

    ''' <summary>
    ''' Resolved once, when the module initializes, from the user's Personal (Documents) folder plus
    ''' a fixed subfolder and file name.
    ''' </summary>
    Public PhoransoLayoutFile As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\Phoranso\PhoransoLayoutFile.nper"

    Dim Logger As Logger = New Logger()

    Private MemoryForSkipImageCalibration As Boolean = False

    ''' <summary>
    ''' Standard FITS World Coordinate System header keywords: reference values and pixels, the CD
    ''' matrix, increments and rotations, plus the PV and TR coefficient keywords.
    ''' </summary>
    Private ReadOnly WcsKeywords As String() = {"CRVAL1", "CRVAL2", "CRPIX1", "CRPIX2", "CD1_1", "CD1_2", "CD2_1", "CD2_2", "CDELT1", "CDELT2", "CROTA1", "CROTA2", "PV1_0", "PV1_1", "PV1_2", "PV1_3", "PV1_4", "PV1_5", "TR1_0", "TR1_1", "TR1_2", "TR2_0", "TR2_1", "TR2_2"}

    Private ReadOnly STR7 As String = "Location"
    Private ReadOnly STR77 As String = "HKEY_CURRENT_USER\SOFTWARE\Microsoft\XST"

    ''' <summary>
    ''' One shared HttpClient with a 20-second timeout; sharing a single instance lets requests
    ''' reuse connections instead of creating a client for each call.
    ''' </summary>
    Private ReadOnly http As New HttpClient() With {.Timeout = TimeSpan.FromSeconds(20.0#)}

    Private Const WM_VSCROLL As Integer = 277
    Private Const SB_PAGEBOTTOM As Integer = 7
    Dim DownloadedString As String
    Dim DownloadedFile As String
    Dim DownloadStringCompleted As Boolean = False
    Dim DownloadFileCompleted As Boolean = False

    ''' <summary>
    ''' Win32 call that returns the id of the thread owning a window and writes its process id into
    ''' lpdwProcessId.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="GetWindowThreadProcessId", SetLastError:=True)>
    Private Function GetWindowThreadProcessId(ByVal hWnd As IntPtr, ByRef lpdwProcessId As Integer) As Integer
    End Function

    ''' <summary>
    ''' ANSI entry point of the Win32 SendMessage; wParam and lParam are IntPtr, so the declaration
    ''' fits both 32-bit and 64-bit processes.
    ''' </summary>
    Private Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer

#End Region

    ''' <summary>
    ''' Forces a full garbage collection behind a wait cursor. Setting CompactOnce first makes that
    ''' collection also compact the large object heap. The runtime then resets the setting to its
    ''' default, which is why it is set again on every call.
    ''' </summary>
    Public Sub CollectMemory()
        WaitCursor(True)
        Runtime.GCSettings.LargeObjectHeapCompactionMode = Runtime.GCLargeObjectHeapCompactionMode.CompactOnce
        GC.Collect()
        WaitCursor(False)
    End Sub

#Region "AAVSO/Simbad routines"


#End Region

#Region "String Routines"

    ' ''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' ' Function that will truncate long WindowTitles ' '
    ' ''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function TruncatedFormTitle(TheTitle As String, FormWidth As Integer, Optional WhereEllipsis As String = "Start") As String

#Disable Warning BC42016 ' Conversion from 'PhotoRT.AutoEllipsis.EllipsisFormat' to 'PhotoRT.AutoEllipsis.EllipsisFormat' is not supported.
        ' When the measured caption is wider than the form width less SX(145), the title is
        ' compacted to fit a text box that is a further SX(25) narrower; otherwise the title is
        ' returned unchanged.
        Dim BoxMargin As Integer = SX(145)
        Dim TextSize As Size = TextRenderer.MeasureText(TheTitle, SystemFonts.CaptionFont)
        If TextSize.Width > (FormWidth - BoxMargin) Then
            Dim TB As New AutoEllipsis.TextBoxEllipsis
            TB.Width = FormWidth - BoxMargin - SX(25)

            Dim EF As AutoEllipsis.EllipsisFormat

            ' Option Compare Text makes these cases case-insensitive, so "mid" or "END" also
            ' match; any other value leaves EF at the enum's default value.
            Select Case WhereEllipsis
                Case "Start"
                    EF = AutoEllipsis.EllipsisFormat.Start
                Case "Mid"
                    EF = AutoEllipsis.EllipsisFormat.Middle
                Case "End"
                    EF = AutoEllipsis.EllipsisFormat.End
            End Select
            ' The text box only gives the compaction helper a target width; it is not added to any
            ' form here.
            Return AutoEllipsis.Ellipsis.Compact(TheTitle, TB, EF)
        Else
            Return TheTitle
        End If
#Enable Warning BC42016 ' Conversion from 'PhotoRT.AutoEllipsis.EllipsisFormat' to 'PhotoRT.AutoEllipsis.EllipsisFormat' is not supported.

    End Function

    ''' <summary>
    ''' Same logic as TruncatedFormTitle, but measured with the caller's font against a plain pixel
    ''' width, with no margins subtracted.
    ''' </summary>
    Public Function TruncatedString(TheString As String, TheFont As Font, MaxWidth As Integer, Optional WhereEllipsis As String = "Start") As String

#Disable Warning BC42016 ' Conversion from 'PhotoRT.AutoEllipsis.EllipsisFormat' to 'PhotoRT.AutoEllipsis.EllipsisFormat' is not supported.
        Dim TextSize As Size = TextRenderer.MeasureText(TheString, TheFont)
        If TextSize.Width > MaxWidth Then
            Dim TB As New AutoEllipsis.TextBoxEllipsis
            TB.Width = MaxWidth

            Dim EF As AutoEllipsis.EllipsisFormat

            Select Case WhereEllipsis
                Case "Start"
                    EF = AutoEllipsis.EllipsisFormat.Start
                Case "Mid"
                    EF = AutoEllipsis.EllipsisFormat.Middle
                Case "End"
                    EF = AutoEllipsis.EllipsisFormat.End
            End Select
            Return AutoEllipsis.Ellipsis.Compact(TheString, TB, EF)
        Else
            Return TheString
        End If
#Enable Warning BC42016 ' Conversion from 'PhotoRT.AutoEllipsis.EllipsisFormat' to 'PhotoRT.AutoEllipsis.EllipsisFormat' is not supported.

    End Function

    ' takes a double value as first parameter, rounds it to a number of decimal points as specified by the
    ' second parameter and then adds trailing zeroes.
    Public Function AddTrailingZeroesFrac(mNumber As Double, mLength As Short) As String
        ' For example, 3.14159 with length 3 gives "3.142" and 2 with length 2 gives "2.00"; the F
        ' format rounds rather than truncates.
        Return mNumber.ToString("F" & mLength.ToString(), New CultureInfo("EN-US"))  ' needed to use EN-US otherwise it goes wrong if compiler is on a different culture
    End Function

    ' Version of AddTrailingZeroesFrac that takes numbers as string input
    Public Function AddTrailingZeroesFracStr(mString As String, mLength As Short) As String

        ' Pads the fractional part with zeroes up to mLength digits and never shortens it.
        ' Example: "1.5" with 3 has the dot at position 2 and length 3, so the loop runs for 1 and
        ' 2 and yields "1.500". Likewise "7" first becomes "7.0" and, with 2, yields "7.00".
        Dim ResultString As String = mString
        Dim Dpos As Short = InStr(mString, ".")
        If Dpos = 0 Then ResultString = ResultString & ".0" : Dpos = InStr(ResultString, ".")
        Dim StrLen As Short = Len(ResultString)

        For i As Short = StrLen - Dpos To mLength - 1
            ResultString = ResultString & "0"
        Next
        Return ResultString

    End Function

    Public Function FormatDoubleWithPrecision(D As Double, P As Integer) As String
        ' Splits the default ToString text at the dot. An integral value gets a dot plus P zeroes,
        ' a shorter fraction is padded and a longer one is kept whole, so 3.1 with 3 gives "3.100"
        ' but 3.14159 with 2 stays "3.14159".
        Dim StringArray As String() = D.ToString().Split(".")

        If StringArray.Length = 1 Then
            Return StringArray(0) & "." & New String("0", P)
        ElseIf StringArray(1).Length < P Then
            Return StringArray(0) & "." & StringArray(1) & New String("0", P - StringArray(1).Length)
        Else
            Return StringArray(0) & "." & StringArray(1)
        End If
    End Function

    Public Function ReplaceInStr(mStr As String, mStr2 As String, mStr3 As String) As String
        ' String.Replace compares ordinally and case-sensitively, independent of the module's
        ' Option Compare Text, and replaces every occurrence.
        Return (mStr.Replace(mStr2, mStr3))
    End Function
    Public Function ReplaceNaNWithDashes(mStr As String) As String
        ' The "--" produced here is the marker AddLine and AddLine2 use to drop a line.
        Return Replace(mStr, "NaN", "--")
    End Function

    Public Function DelimitRADecStringBySpaces(mStr As String) As String
        ' Turns any sexagesimal notation into space-separated fields, so "12h34m56.7s" and
        ' "12:34:56.7" both become "12 34 56.7". Runs of three spaces and then two spaces are each
        ' collapsed once, and any exception returns an empty string.
        Try
            Dim mStr1 As String = ReplaceInStr(mStr, ":", " ")
            mStr1 = ReplaceInStr(mStr1, "h", " ")
            mStr1 = ReplaceInStr(mStr1, "m", " ")
            mStr1 = ReplaceInStr(mStr1, "s", " ")
            mStr1 = ReplaceInStr(mStr1, "d", " ")
            mStr1 = ReplaceInStr(mStr1, "°", " ")
            mStr1 = ReplaceInStr(mStr1, "'", " ")
            mStr1 = ReplaceInStr(mStr1, """", " ")
            mStr1 = ReplaceInStr(mStr1, "″", " ")
            mStr1 = ReplaceInStr(mStr1, "′", " ")
            mStr1 = ReplaceInStr(mStr1, "°", " ")
            mStr1 = ReplaceInStr(mStr1, "   ", " ")
            mStr1 = ReplaceInStr(mStr1, "  ", " ")
            Return mStr1.Trim
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ' returns the number of occurences of character Ch in string V
    Public Function CountCharacter(ByVal value As String, ByVal ch As Char) As Integer
        ' LINQ count of matching characters; CharCount below performs the same count.
        Return value.Count(Function(c As Char) c = ch)
    End Function

    Public Function AddLine(LinesStr As String, Key As String, Value As String) As String
        ' A value containing "--", such as NaN after ReplaceNaNWithDashes, leaves the text
        ' unchanged. Otherwise a CRLF and "Key: Value" are appended, so when LinesStr is empty the
        ' result starts with a line break.
        If Value.Contains("--") Then Return LinesStr
        AddLine = LinesStr & vbCrLf & Key & ": " & Value
    End Function

    Public Function AddLine2(LinesStr As String, Key As String, Value As String, Key2 As String) As String
        ' Same as AddLine, with Key2 appended after a space.
        If Value.Contains("--") Then Return LinesStr
        AddLine2 = LinesStr & vbCrLf & Key & ": " & Value & " " & Key2
    End Function

    Public Function BuildTimeFormatString(ByVal PM As PersistentMemory) As String
        ' Builds a custom numeric format with TimePrecision zeroes after the point, so a precision
        ' of 3 gives "0.000".
        Dim str = "0."
        For i = 1 To PM.MainLevel.TimePrecision
            str = str & "0"
        Next
        BuildTimeFormatString = str
    End Function

    Public Function BuildMagFormatString(ByVal PM As PersistentMemory) As String
        Dim str = "0."
        ' Same construction as BuildTimeFormatString, driven by MagPrecision.
        For i = 1 To PM.MainLevel.MagPrecision
            str = str & "0"
        Next
        BuildMagFormatString = str
    End Function

    Public Function BuildFormatString(ByVal Prec As Short) As String
        Dim str = "0."
        ' Same construction for an explicit precision, so Prec 2 gives "0.00".
        For i = 1 To Prec
            str = str & "0"
        Next
        BuildFormatString = str
    End Function

    Public Function PrettyPrintRA(RAStr As String, Optional Condensed As Boolean = False, Optional ExtendedSecs As Short = 0) As String
        ' Cleans the input with DelimitRADecStringBySpaces, then prints hours unpadded and minutes
        ' padded to two digits. Seconds are either rounded to two decimals or, when ExtendedSecs
        ' is positive, formatted as "00." plus that many zeroes. Example: "5 3 7.456" gives "5h
        ' 03m 07.46s", or "5h03m07.46s" when condensed.
        Try
            Dim mStr1 As String = DelimitRADecStringBySpaces(RAStr)
            Dim TmpArray As String() = mStr1.Trim.Split(" ")
            Dim HourSep As String = "h "
            Dim MinSep As String = "m "
            If Condensed Then
                HourSep = "h"
                MinSep = "m"
            End If
            Dim ResultStr As String = CShort(TmpArray(0)).ToString & HourSep
            ResultStr = ResultStr & AddLeadingZeroes(CShort(TmpArray(1)).ToString, 2) & MinSep
            ' When only hours and minutes are present, the seconds are printed as "00s".
            If TmpArray.Length = 2 Then
                ResultStr &= "00s"
            Else
                If ExtendedSecs > 0 Then
                    ' If the seconds do not parse as an invariant-culture number, the seconds
                    ' field is left out entirely.
                    If Double.TryParse(TmpArray(2), NumberStyles.Float, CultureInfo.InvariantCulture, 0.0#) Then
                        Dim Secs As Double = Double.Parse(TmpArray(2), NumberStyles.Float, CultureInfo.InvariantCulture)
                        Dim FormatStr As String = "00." & New String("0"c, ExtendedSecs)
                        Dim SecsStr As String = Secs.ToString(FormatStr)
                        ResultStr = ResultStr & SecsStr & "s"
                    End If
                Else
                    ' Rounded seconds go through AddLeadingZeroesFrac to gain a leading zero, so
                    ' 7.46 becomes "07.46".
                    ResultStr = ResultStr & AddLeadingZeroesFrac(Math.Round(CDbl(TmpArray(2)), 2).ToString, 2) & "s"
                End If
            End If
            Return ResultStr
        Catch
            ' Any failure, such as fewer than two fields or a non-numeric part, returns an empty
            ' string.
            Return ""
        End Try
    End Function

    Public Function PrettyPrintDeg(AzStr As String, Optional Condensed As Boolean = False, Optional ExtendedSecs As Short = 0) As String
        ' Works like PrettyPrintRA for degrees, arcminutes and arcseconds, using the degree, prime
        ' and double-prime symbols. It needs a third field, because with only two the index lookup
        ' fails and "" is returned.
        Try
            Dim mStr1 As String = DelimitRADecStringBySpaces(AzStr)
            Dim TmpArray As String() = mStr1.Trim.Split(" ")
            Dim DegSep As String = "° "
            Dim MinSep As String = "′ "
            If Condensed Then
                DegSep = "°"
                MinSep = "′"
            End If
            Dim ResultStr As String = CShort(TmpArray(0)).ToString & DegSep
            ResultStr = ResultStr & AddLeadingZeroes(CShort(TmpArray(1)).ToString, 2) & MinSep
            If ExtendedSecs > 0 Then
                If Double.TryParse(TmpArray(2), NumberStyles.Float, CultureInfo.InvariantCulture, 0.0#) Then
                    Dim Secs As Double = Double.Parse(TmpArray(2), NumberStyles.Float, CultureInfo.InvariantCulture)
                    Dim FormatStr As String = "00." & New String("0"c, ExtendedSecs)
                    Dim SecsStr As String = Secs.ToString(FormatStr)
                    ResultStr = ResultStr & SecsStr & "″"
                End If
            Else
                ResultStr = ResultStr & AddLeadingZeroesFrac(Math.Round(CDbl(TmpArray(2)), 2).ToString, 2) & "″"
            End If
            ' The sign is taken from the original text because CShort of "-0" is 0 and drops it,
            ' so "-0 30 15.5" becomes "-0° 30′ 15.5″". Inputs that do not start with "-" get a
            ' leading "+".
            If Left(AzStr, 1) = "-" Then
                If Left(ResultStr, 1) <> "-" Then ResultStr = "-" & ResultStr
                Return ResultStr
            ElseIf Left(ResultStr, 1) <> "+" Then
                ResultStr = "+" & ResultStr
                Return ResultStr
            End If
        Catch
            Return ""
        End Try
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''
    '' Hours_Double_To_HHMMSS_String      ' ''
    '' e.g. Hours = -6.44778 returns     ' ''
    ''  "-06:26:52"                      ' ''
    '''''''''''''''''''''''''''''''''''''''''''''''
    Public Function Hours_Double_To_HHMMSS_String(Hours As Double, Optional ExtendedSecs As Short = 0) As String

        ' Splits the absolute value into whole hours, whole minutes and seconds, and restores a
        ' leading "-" at the end. The same split works for degrees, which is how
        ' BuildCoordinatesString uses it for declination.
        Dim RA_Positive As Boolean = Hours >= 0.0#
        Hours = Math.Abs(Hours)
        Dim RA_H As String = System.Math.Truncate(Hours).ToString
        RA_H = AddLeadingZeroes(RA_H, 2)

        Dim RA_M As String = System.Math.Truncate((Hours - System.Math.Truncate(Hours)) * 60.0#).ToString
        RA_M = AddLeadingZeroes(RA_M, 2)

        Dim RA_S As String
        Dim dTemp As Double = (Hours - System.Math.Truncate(Hours)) * 60.0#
        ' With ExtendedSecs the seconds are rounded to that many decimals; otherwise they are
        ' truncated to whole seconds. Only the rounded path can therefore reach 60.
        If ExtendedSecs > 0 Then
            dTemp = (dTemp - System.Math.Truncate(dTemp)) * 60.0#
            RA_S = System.Math.Round(dTemp, ExtendedSecs).ToString
        Else
            RA_S = System.Math.Truncate((dTemp - System.Math.Truncate(dTemp)) * 60.0#).ToString
        End If

        ' Rounding carry: 60 seconds become 0 and add a minute, and a resulting 60 minutes add an
        ' hour. Example with ExtendedSecs 2: 1.999999 h gives 1 h, 59 min and 59.9964 s, which
        ' rounds to 60, so the result carries to 02 hours and 00 minutes.
        If RA_S = 60.0# Then
            RA_S = 0.0#
            RA_M = RA_M + 1.0#
            RA_M = AddLeadingZeroes(RA_M, 2)
            RA_S = AddLeadingZeroes(RA_S, 2)
        End If

        If RA_M = 60.0# Then
            RA_M = 0.0#
            RA_H = RA_H + 1.0#
            RA_H = AddLeadingZeroes(RA_H, 2)
            RA_M = AddLeadingZeroes(RA_M, 2)
        End If

        ' Re-renders the seconds with exactly ExtendedSecs decimals through AddTrailingZeroesFrac,
        ' so "5.5" with 2 becomes "5.50".
        If ExtendedSecs <> 0 Then RA_S = AddTrailingZeroesFrac(RA_S, ExtendedSecs)

        If RA_Positive Then
            Hours_Double_To_HHMMSS_String = RA_H & ":" & RA_M & ":" & RA_S
        Else
            Hours_Double_To_HHMMSS_String = "-" & RA_H & ":" & RA_M & ":" & RA_S
        End If
    End Function

    Public Function MMtoMonthStr(MM As Integer) As String
        Dim TmpStr As String
        ' Any value outside 1 to 12 leaves TmpStr unset, so the function returns Nothing.
        Select Case MM
            Case 1
                TmpStr = "Jan"
            Case 2
                TmpStr = "Feb"
            Case 3
                TmpStr = "Mar"
            Case 4
                TmpStr = "Apr"
            Case 5
                TmpStr = "May"
            Case 6
                TmpStr = "Jun"
            Case 7
                TmpStr = "Jul"
            Case 8
                TmpStr = "Aug"
            Case 9
                TmpStr = "Sep"
            Case 10
                TmpStr = "Oct"
            Case 11
                TmpStr = "Nov"
            Case 12
                TmpStr = "Dec"
        End Select
        MMtoMonthStr = TmpStr
    End Function


    Public Function ConvertSpaceDelimitedRAtoDegrees(RAStr As String) As Double
        ' Expects "H M S" separated by single spaces, with integer hours and minutes. Example: "2
        ' 30 0" gives (2 + 30/60) × 15 = 37.5 degrees. There is no error handling, so bad input
        ' throws.
        Dim TmpArray As String() = RAStr.Split(" ")
        Dim RAH As Integer = CInt(TmpArray(0))
        Dim RAM As Integer = CInt(TmpArray(1))
        Dim RAS As Double = CDbl(TmpArray(2))
        Return (RAH + (RAM + RAS / 60.0#) / 60.0#) * 15.0#
    End Function

    ' read space-delimited Dec coord string, convert to degrees and return as double
    Public Function ConvertSpaceDelimitedDECtoDegrees(DECStr As String) As Double
        Try
            Dim TmpArray As String() = DECStr.Split(" ")
            Dim DecD As Integer = CInt(TmpArray(0))
            Dim DecM As Integer = CInt(TmpArray(1))
            Dim DecS As Double = CDbl(TmpArray(2))
            ' Uses the absolute degrees and then applies the sign from the text, so "-0 30 0"
            ' gives -0.5 even though CInt("-0") is 0.
            Dim DegTotal As Double = Math.Abs(DecD) + (DecM + DecS / 60.0#) / 60.0#
            If Left(TmpArray(0), 1) = "-" Then
                DegTotal *= -1
            End If
            Return DegTotal
        Catch ex As Exception
            ' Any parse failure, including fewer than three fields, returns -1.0.
            Return -1.0#
        End Try
    End Function

    Public Function StringLastChar(String1 As String) As String
        StringLastChar = Microsoft.VisualBasic.Right(String1, 1).ToString
    End Function

    ' returns String1 with last character removed
    Public Function StringRemoveLastChar(String1 As String) As String
        ' An empty string gives Mid a negative length, which throws an ArgumentException.
        Return Microsoft.VisualBasic.Mid(String1, 1, String1.Length - 1)
    End Function

    ' returns String1 with first character removed
    Public Function StringRemoveFirstChar(String1 As String) As String
        ' A one-character string yields an empty string; an empty string gives Mid a negative
        ' length and throws.
        Return Microsoft.VisualBasic.Mid(String1, 2, String1.Length - 1)
    End Function

    ' identical to VisualBasic Left function for when using .Net
    Public Function StringsLeft(String1 As String, length As Short) As String
        If length < 0 Then
            Throw New ArgumentOutOfRangeException("length", "Length must be greater than or equal to zero.")
        End If

        ' If the string is null or empty, return it.
        If String.IsNullOrEmpty(String1) Then Return String.Empty

        ' Lengths beyond the string are clamped, so "abc" with 5 returns "abc".
        Return String1.Substring(0, Math.Min(length, String1.Length))
    End Function

    ' adds N leading zeroes to string mString so that length of returned string is L
    Public Function AddLeadingZeroes(mString As String, mLength As Short) As String
        ' Pads on the left only; a string that already has mLength or more characters comes back
        ' unchanged.
        Return mString.PadLeft(mLength, "0")
    End Function

    ' adds N leading zeroes to string F so that length of returned string is L
    Public Function AddLeadingZeroesFrac(mString As String, mLength As Short) As String
        ' mLength counts the width before the decimal point, and the dot's position decides how
        ' many zeroes go in front. So "7.46" (dot at 2) gets one zero and becomes "07.46", and
        ' ".5" gets two and becomes "00.5". "12.5" and "7" use plain padding and give "12.5" and
        ' "07".
        Select Case InStr(mString, ".")
            Case 0
                AddLeadingZeroesFrac = AddLeadingZeroes(mString, mLength)
            Case 1
                AddLeadingZeroesFrac = "00" & AddLeadingZeroes(mString, mLength)
            Case 2
                AddLeadingZeroesFrac = "0" & AddLeadingZeroes(mString, mLength)
            Case 3
                AddLeadingZeroesFrac = AddLeadingZeroes(mString, mLength)
            Case Else
                AddLeadingZeroesFrac = AddLeadingZeroes(mString, mLength + InStr(".", mString))
        End Select
    End Function

    Public Function CharCount(ByVal TheString As String, ByVal TheChar As Char) As Integer
        Return TheString.Count(Function(c As Char) c = TheChar)
    End Function

    Public Function GetNthIndex(ByVal s As String, ByVal t As Char, ByVal n As Integer) As Integer
        ' Returns the zero-based index of the n-th occurrence of t; the second comma in "a,b,c" is
        ' at 3. The result is -1 when there are fewer than n occurrences or n is not positive.
        Dim count As Integer = 0
        For i As Integer = 0 To s.Length - 1
            If s(i) = t Then
                count += 1
                If count = n Then
                    Return i
                End If
            End If
        Next
        Return -1
    End Function

    Public Function LongestSubstring(CrLfSeparatedString As String) As String
        Dim CrLfArray As String() = CrLfSeparatedString.Split(vbCrLf)
        ' finds longest substring separated by vbCrLf
        Dim LongestString As String = " "
        ' Starting from a single space means only lines longer than one character can win, and " "
        ' is returned if none is. On ties the earlier line is kept.
        For ii As Short = 0 To CrLfArray.Count - 1
            If CrLfArray(ii).Length > LongestString.Length Then
                LongestString = CrLfArray(ii)
            End If
        Next
        Return LongestString
    End Function

    Public Function LongestRepeatingSequence(ByVal s As String) As String
        ' returns the longest 'common' character sequence appearing in string s
        Dim longest As String = ""
        Dim n As Integer = s.Length
        ' Compares every pair of suffixes and keeps the longest common prefix, so repeats may
        ' overlap: "abcabc" gives "abc" and "aaaa" gives "aaa". Strings shorter than two
        ' characters give "", and the work grows roughly with the cube of the length.
        For i As Integer = 0 To n - 1
            For j As Integer = i + 1 To n - 1
                Dim temp As String = LongestRepeatingSequenceInt(s.Substring(i, n - i), s.Substring(j, n - j))
                If temp.Length > longest.Length Then
                    longest = temp
                End If
            Next
        Next
        Return longest
    End Function

    Private Function LongestRepeatingSequenceInt(ByVal s As String, ByVal t As String) As String
        ' Common prefix of two strings, ending at the first differing character or at the end of
        ' the shorter string.
        Dim n As Integer = Min(s.Length, t.Length)
        For i As Integer = 0 To n - 1
            If s.Chars(i) <> t.Chars(i) Then
                Return s.Substring(0, i)
            End If
        Next
        Return s.Substring(0, n)
    End Function

    Public Function InString(mStr1 As String, mStr2 As String, Optional UpperCase As Boolean = False) As Boolean
        If UpperCase Then
            ' UpperCase makes the check case-insensitive by upper-casing both sides; Contains on
            ' its own compares ordinally.
            Return mStr1.ToUpper.Contains(mStr2.ToUpper)
        Else
            Return mStr1.Contains(mStr2)
        End If
    End Function

    Public Function InStringPartialCompare(mStr1 As String, mStr2 As String, CompLength As Integer) As Boolean
        ' Compares only the first CompLength characters of both strings, upper-cased. A shorter
        ' string is compared whole, so "AB" does not match "ABC" at length 3. If either argument
        ' is Nothing, the result is False.
        If IsNothing(mStr1) OrElse IsNothing(mStr2) Then
            Return False
        Else
            Return Left(mStr1.ToUpper, CompLength) = Left(mStr2.ToUpper, CompLength)
        End If
    End Function

    Public Function SimplifiedCaption(LongCaption As String) As String
        ' Keeps the text before the first " - ", so "Chart - file.fit" becomes "Chart"; a caption
        ' without the separator is returned whole.
        Dim Pos As Integer = InStr(LongCaption, " - ")
        If Pos > 0 Then
            Return Left(LongCaption, Pos - 1)
        Else
            Return LongCaption
        End If
    End Function

    Public Function LastLineInLongString(TheString As String) As String
        'returns the final line in a string
        Try
            ' Reversing and splitting on line feed makes element 0 the text after the last line
            ' feed. A string ending with a line feed therefore yields an empty string, and a
            ' string with no line feed comes back whole.
            Dim StringArray As String() = StrReverse(TheString).Split(vbLf)
            Return (StrReverse(StringArray(0)))
        Catch ex As Exception
            Return TheString
        End Try
    End Function

    Public Function BuildCoordinatesString(RAd As Double, DEd As Double) As String
        ' Declination in degrees goes through the same sexagesimal splitter as hours, then into
        ' PrettyPrintDeg in condensed form with two-decimal seconds. The check that follows adds
        ' "+" to positive values if it is missing.
        Dim Decs As String = PrettyPrintDeg(DelimitRADecStringBySpaces(Hours_Double_To_HHMMSS_String(DEd, 2)), True, 2)
        If (DEd > 0 AndAlso Microsoft.VisualBasic.Left(Decs, 1) <> "+") Then Decs = "+" & Decs
        ' Right ascension is converted from degrees to hours by dividing by 15 before the same
        ' chain through PrettyPrintRA.
        BuildCoordinatesString = PrettyPrintRA(DelimitRADecStringBySpaces(Hours_Double_To_HHMMSS_String(RAd / 15.0#, 2)), True, 2) & "  " & Decs
        ' PrettyPrintRA does not pad hours, so a leading zero is added below 10 h; for example,
        ' 30° gives 2 h and "02h00m00.00s".
        If RAd / 15.0# < 10 Then BuildCoordinatesString = "0" & BuildCoordinatesString
    End Function

    Public Function MagCheck(Mag As Double) As String
        ' A magnitude of exactly zero is shown as "-"; any other value is rounded to
        ' PhotoRT.PM.MainLevel.MagPrecision decimals.
        If Mag = 0.0# Then
            MagCheck = "-"
        Else
            MagCheck = Math.Round(Mag, PhotoRT.PM.MainLevel.MagPrecision).ToString
        End If
    End Function

    Public Function GetFirstNcharacters(N As Short, input As String) As String
        ' Null, empty or non-positive N give an empty string, and an N beyond the length returns
        ' the whole input.
        If String.IsNullOrEmpty(input) OrElse N <= 0 Then
            Return String.Empty
        End If

        Return input.Substring(0, Math.Min(N, input.Length))
    End Function

#End Region

#Region "Filesearching routines"

    Public Function MyFileSelector(ByVal MultiSelect As Boolean, Optional FilterString As String = "", Optional TitleString As String = "", Optional UseLatestOpenPathCalibrateFiles As Boolean = False, Optional ForceThisPath As String = "") As Object
        ' Returns an Object: a String array of paths when MultiSelect is true, a single path
        ' String otherwise, and Nothing when the dialog is cancelled or anything throws. Callers
        ' must cast it according to the flag they passed.
        Try
            Dim FileBrowserDialog1 As New OpenFileDialog
            With FileBrowserDialog1
                .RestoreDirectory = True
                If TitleString <> "" Then .Title = TitleString
                ' The starting folder comes from the last file opened for calibration or for
                ' general use, whichever pair the flag selects, and falls back to
                ' PhotoRT.DocumentsFolder when none is stored. ForceThisPath overrides both.
                If UseLatestOpenPathCalibrateFiles Then
                    If PhotoRT.PM.MainLevel.LatestOpenFileCalibrateFiles = Nothing Then
                        .InitialDirectory = PhotoRT.DocumentsFolder
                    Else
                        .InitialDirectory = GetExistingParentFolder(PhotoRT.PM.MainLevel.LatestOpenFileCalibrateFiles)
                    End If
                Else
                    If PhotoRT.PM.MainLevel.LatestOpenFile = Nothing Then
                        .InitialDirectory = PhotoRT.DocumentsFolder
                    Else
                        .InitialDirectory = GetExistingParentFolder(PhotoRT.PM.MainLevel.LatestOpenFile)
                    End If
                End If
                If ForceThisPath <> "" Then .InitialDirectory = GetExistingParentFolder(ForceThisPath)
                .Multiselect = MultiSelect
                ' An empty filter means the default FITS extensions plus all files.
                If FilterString = "" Then
                    .Filter = "FITS files (*.fit, *.fits, *.fts)|*.fit;*.fits;*.fts|All files (*.*)|*.*"
                Else
                    .Filter = FilterString
                End If
                'Does an observer already have a file filter index stored?
                Dim MyDefaultFilterIndex As Integer = My.Settings.LastFilterIndex
                ' The saved index is applied only while it fits the current filter. With the
                ' default filter, 4 parts divided by 2 give 2, so a stored index of 3 is ignored
                ' and the dialog keeps its own default.
                If MyDefaultFilterIndex > 0 Then
                    'Check the index is still valid in the event of the Filter property being changed!
                    Dim myIndexMax = .Filter.Split("|").Length \ 2 ' Divide by two since the Filter string consists of both pairs, e.g. "jpg files (*.jpg)|*.jpg|All files (*.*)|*.*" has four entries when split
                    If MyDefaultFilterIndex <= myIndexMax Then .FilterIndex = MyDefaultFilterIndex
                End If
                If .ShowDialog = DialogResult.OK Then
                    If MultiSelect Then
                        ' Each selected file is added to the recently-used list and becomes the
                        ' latest file and folder, so after the loop the stored values reflect the
                        ' last name in FileNames.
                        For Each sFile In .FileNames
                            PhotoRT.MRUFileList.AddFile(sFile)
                            If UseLatestOpenPathCalibrateFiles Then
                                PhotoRT.PM.MainLevel.LatestOpenFileCalibrateFiles = sFile
                                PhotoRT.PM.MainLevel.LatestOpenPathCalibrateFiles = System.IO.Path.GetDirectoryName(sFile)
                            Else
                                PhotoRT.PM.MainLevel.LatestOpenFile = sFile
                                PhotoRT.PM.MainLevel.LatestOpenPath = System.IO.Path.GetDirectoryName(sFile)
                            End If
                        Next
                        ' The filter index is saved only after a successful selection, so a
                        ' cancelled dialog keeps the previous choice.
                        My.Settings.LastFilterIndex = .FilterIndex
                        My.Settings.Save()
                        Return .FileNames
                    Else
                        PhotoRT.MRUFileList.AddFile(.FileName)
                        If UseLatestOpenPathCalibrateFiles Then
                            PhotoRT.PM.MainLevel.LatestOpenFileCalibrateFiles = .FileName
                            PhotoRT.PM.MainLevel.LatestOpenPathCalibrateFiles = System.IO.Path.GetDirectoryName(.FileName)
                        Else
                            PhotoRT.PM.MainLevel.LatestOpenFile = .FileName
                            PhotoRT.PM.MainLevel.LatestOpenPath = System.IO.Path.GetDirectoryName(.FileName)
                        End If
                        My.Settings.LastFilterIndex = .FilterIndex
                        My.Settings.Save()
                        Return .FileName
                    End If
                Else
                    Return Nothing
                End If
            End With
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

#End Region


End Module
