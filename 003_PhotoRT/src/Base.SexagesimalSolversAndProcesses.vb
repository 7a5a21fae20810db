Option Compare Text

Imports System.Globalization
Imports ASCOM
Imports System.IO.Compression
Imports System.Runtime.InteropServices
Imports System.Net.Http
Imports System.Text

Imports Newtonsoft.Json.Linq
Imports System.Windows.Forms.DataVisualization.Charting

Imports System.Diagnostics
Imports System.Management
Imports MyFITS.ZwoCameraData
Imports System.Drawing
Imports MyFITS

Partial Public Module Base

    ''' <summary>
    ''' Wait until a file specified by FilePath exists. This is useful when while waiting for a file to
    ''' be created by an external program (like SharpCap).
    ''' </summary>
    ''' <param name="FilePath">Full Path to File</param>
    ''' <param name="MaxWaitTimeSec">Give up after waiting this many seconds (floating point number).</param>
    ''' <returns>Returns True if file exists. If does not exist after waiting MaxWaitTimeSec, returns False.</returns>
    Public Function WaitForFileSecs(ByVal FilePath As String, ByVal MaxWaitTimeSec As Double) As Boolean
        ' Elapsed time counts only the sleep steps, so the real wait can exceed MaxWaitTimeSec. A
        ' file that already exists returns True with no wait, and a limit of 0 or less still
        ' sleeps once.
        Dim ElapsedTimeSecs As Double = 0
        Dim CheckEveryNumSecs As Double = 0.6
        Do While Not System.IO.File.Exists(FilePath)
            Base.Wait(CheckEveryNumSecs, False)
            ElapsedTimeSecs = ElapsedTimeSecs + CheckEveryNumSecs
            If ElapsedTimeSecs >= MaxWaitTimeSec Then Return False
        Loop
        Return True
    End Function

    ''' <summary>
    ''' Debugging: get CPU name
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RetrieveCPUname() As String
        Dim Name As String = ""
        Try
            Dim searcher As New ManagementObjectSearcher("SELECT * FROM Win32_Processor")
            ' Only the first processor's name is taken. Any WMI error gives "".
            For Each baseObject As ManagementBaseObject In searcher.Get()
                Name = DirectCast(baseObject, ManagementObject)("Name").ToString()
                Exit For
            Next baseObject
        Catch ex As Exception
            Name = ""
        End Try
        Return Name
    End Function

    Public Sub DeepCopyIDCard(mFromIDC As IDCard, ByRef mToIDC As IDCard)
        Try
            ' BinaryFormatter needs IDCard and everything it references to be serializable. On any
            ' failure mToIDC is left as it was.
            Dim formatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
            Dim stream As New IO.MemoryStream()
            formatter.Serialize(stream, mFromIDC)
            stream.Position = 0
            mToIDC = CType(formatter.Deserialize(stream), IDCard)
        Catch ex As Exception

        End Try
    End Sub

    Public Sub DeepCopyApertureResult(mFromAR As APR.ApertureResult, ByRef mToAR As APR.ApertureResult)
        Try
            ' On any failure mToAR is left as it was. Every object reachable from the result must
            ' be serializable.
            Dim formatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
            Dim stream As New IO.MemoryStream()
            formatter.Serialize(stream, mFromAR)
            stream.Position = 0
            mToAR = CType(formatter.Deserialize(stream), APR.ApertureResult)
        Catch ex As Exception

        End Try
    End Sub

    Public Sub UpdateIDCardDesignationNode(ByVal Designation As String, ByVal xmlFilePath As String)
        Try
            ' Step 1: Load the XML file
            Dim xmlDoc As New Xml.XmlDocument()

            ' Construct the new path using the components of the original path
            Dim xmlFileName As String = ExtractFileNameFromPath(xmlFilePath)
            ' The file name is sanitized before loading, so the file opened can differ from
            ' xmlFilePath when the name holds invalid characters.
            Dim Path As String = ExtractPathFromFileName(xmlFilePath) & "\"
            xmlFileName = ConvertToValidFileName(xmlFileName, False)
            ' Load the XML file from the new path
            xmlDoc.Load(Path & xmlFileName)

            ' Step 2: Select the desired node using the path
            Dim designationNode As Xml.XmlNode = xmlDoc.SelectSingleNode("/Settings/AAVSOinfo/Designation")

            ' Step 3: Check if the DESIGNATION node exists and its inner text is empty, then update the inner text
            If designationNode IsNot Nothing AndAlso String.IsNullOrEmpty(designationNode.InnerText) Then
                ' Only an empty Designation is filled, and an existing value is never overwritten.
                ' The file is saved only when a change was made.
                designationNode.InnerText = Designation

                ' Step 4: Save the updated XML file back to the same path
                xmlDoc.Save(Path & xmlFileName)
            Else
                ' DESIGNATION node not found or it already has a value, no update needed.
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Determines whether a string is in one of the ways to express sexagesimal numbers. 
    ''' Examples:
    ''' 
    ''' 1) 15°24'33.4"
    ''' 2) 15 24 33.4
    ''' 3) +15°24'33"
    ''' 4) -15°24'33"
    ''' 5) -125°14'18.963"
    ''' 6) 8h 23m 16.4s
    ''' 7) 8 23 16.4
    ''' 8) 8:23:16.4
    ''' 9) +15:24:33.4
    ''' </summary>
    ''' <param name="inputString">String to test.</param>
    ''' <returns>Returns True if string is in sexagesimal format. False otherwise.</returns>
    Public Function IsSexagesimalFormat(ByRef inputString As String) As Boolean
        ' inputString is ByRef, so a colon form is rewritten in the caller's variable too, e.g.
        ' 8:23:16.4 comes back as 8°23'16.4".
        Try
            If inputString.Contains(":") Then
                inputString = ConvertColonsToSexagesimal(inputString)
            End If
            ' This quick reject runs before the regex. A string with no °, no 'h' and no inner
            ' blank (a plain decimal such as 27.9875) is never treated as sexagesimal.
            If Not inputString.Contains("°") AndAlso
               Not inputString.Contains("h") AndAlso
               Not inputString.Trim.Contains(" ") Then
                Return False ' Neither a blank nor a '°' nor an 'h' is present, return false immediately
            End If
            ' Accepts an optional sign, a whole degree or hour number, then optional minutes and
            ' seconds, with the decimal part of the seconds allowed to use '.' or ','. Marks (°,
            ' h, ', m, ", s) and blanks between the parts are all optional.
            Dim pattern As String = "^([+-]?\d+)\s*[°h]?\s*(\d{1,2})?\s*['m]?\s*(\d{1,2}(?:[.,]\d+)?)?\s*[""s]?\s*$"
            Return System.Text.RegularExpressions.Regex.IsMatch(inputString, pattern)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function ConvertColonsToSexagesimal(S As String) As String
        Dim count As Integer = S.Count(Function(c) c = ":"c)
        If count = 2 Then
            ' Replace the first colon
            Dim firstColonIndex As Integer = S.IndexOf(":"c)
            Dim secondColonIndex As Integer = S.IndexOf(":"c, firstColonIndex + 1)
            ' Only a string with exactly two colons is converted: 8:23:16.4 becomes 8°23'16.4".
            ' Strings with one or three colons pass through unchanged and then fail the regex.
            S = S.Substring(0, firstColonIndex) & "°" & S.Substring(firstColonIndex + 1, secondColonIndex - firstColonIndex - 1) & "'" & S.Substring(secondColonIndex + 1)
            S = S & """"
        End If
        Return S
    End Function

    Public Function TestSexagesimalFormat() As Boolean
        Dim testCases() As String = {
            "15°24'33.4""",
            "15 24 33.4",
            "+15°24'33.4""",
            "-15°24'33.4""",
            "-15 24 33.4",
            "+15 24 33.4",
            "08h23m16.4s",
            "08 23 16.4",
            "8 23 16.4",
            "125 14 18.963",
            "-125 14 18.963",
            "-125°14'18.963""",
            "08h 23m 16.4s",
            "+15° 24' 33.4""",
            "-125° 14' 18.963"""
        }

        For Each testCase In testCases
            Dim inputString As String = testCase

            ' All provided test cases are expected to pass
            If IsSexagesimalFormat(inputString) Then
                ' Test passed
            Else
                ' Test failed
                Dim dummy1 As Integer = 5
            End If
        Next

        Return True
    End Function

    Public Function SexagesimalToDecimal(sexagesimalString As String) As Double
        Dim sexagesimal As String = sexagesimalString

        Dim signMultiplier As Double = 1.0
        ' Remove leading and trailing spaces
        sexagesimal = sexagesimal.Trim()

        ' Determine the sign of the degree part (if present)
        If sexagesimal.StartsWith("-") Then
            signMultiplier = -1.0
            sexagesimal = sexagesimal.Substring(1)
        ElseIf sexagesimal.StartsWith("+") Then
            sexagesimal = sexagesimal.Substring(1)
        End If

        ' Replace non-numeric characters with 'space' and split the string
        sexagesimal = sexagesimal.Replace("h", " ").Replace("°", " ").Replace("m", " ").Replace("'", " ").Replace("s", " ").Replace("""", " ")
        ' This second pass also catches typographic primes and backticks that the chained Replace
        ' above does not cover.
        Dim patterns() As String = {"h", "°", "m", "'", "’", "`", "′", "s", """", "″"}
        For Each pattern In patterns
            sexagesimal = sexagesimal.Replace(pattern, " ")
        Next
        Dim parts() As String = sexagesimal.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)

        ' Ensure we have at least two parts (if there are more than three, the extra parts are ignored)
        If parts.Length < 2 Then
            Return Double.NaN ' Return NaN as a placeholder to represent the failure
        End If

        ' Parse the parts as numbers and handle the plus or minus sign
        Dim degrees As Double = Convert.ToDouble(parts(0), CultureInfo.InvariantCulture)
        Dim minutes As Double = Convert.ToDouble(parts(1), CultureInfo.InvariantCulture)
        Dim seconds As Double = 0
        If parts.Length > 2 Then
            seconds = Convert.ToDouble(parts(2).Replace(","c, "."c), CultureInfo.InvariantCulture)
        End If

        ' Convert to decimal format
        Dim decimalValue As Double = degrees + (minutes / 60.0) + (seconds / 3600.0)

        ' Apply the sign multiplier if present
        decimalValue *= signMultiplier

        Return decimalValue
    End Function

    Public Function RAandDECsexagesimalTodegrees(inputString) As String
        Try
            ' Split the string into RA and Dec parts
            Dim parts() As String = inputString.Split(New Char() {" "c, vbTab}, StringSplitOptions.RemoveEmptyEntries)

            ' Extract RA and Dec parts
            Dim raString As String = parts(0)
            ' A closing seconds quote is trimmed from the Dec part. SexagesimalToDecimal would
            ' also drop it.
            Dim decString As String = parts(1).Trim(" "c, """"c)

            ' Convert RA and Dec parts to decimal degrees, round to 6 decimal places, and create the output string
            Return Math.Round(Base.SexagesimalToDecimal(raString) * 15, 6) & "  " & Math.Round(Base.SexagesimalToDecimal(decString), 6)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Converts either an RA or DEC string in sexagesimal format (1 h 51 m 59.7 s) to
    ''' in decimal format (27.9875).
    ''' </summary>
    ''' <param name="inputString"></param>
    ''' <returns></returns>
    Public Function RAorDECsexagesimalTodegrees(inputString) As String
        Try
            ' No factor of 15 is applied here, so an RA in hours comes back in hours. NaN and any
            ' exception both yield "".
            Dim Converted As Double = Base.SexagesimalToDecimal(inputString)
            If Double.IsNaN(Converted) Then Return ""
            ' The rounded Double is converted to the String return type using the current culture.
            Return Math.Round(Converted, 6)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function ReplaceMultipleBlancsBySingleBlanc(MyStr As String) As String
        Dim pattern As String = " {2,}" ' This pattern matches two or more spaces
        Dim replacement As String = " " ' Replace with a single space

        Return System.Text.RegularExpressions.Regex.Replace(MyStr, pattern, replacement)
    End Function

    Public Function ConvertSeparatorNameToValue(SepName As String) As String
        ' convert from combobox name to single character used to separate columns (e.g., "," for comma)
        Select Case SepName.ToUpper
            Case "Comma".ToUpper
                Return ","
            Case "Semicolon".ToUpper
                Return ";"
            Case "Space".ToUpper
                Return " "
            Case "Tab".ToUpper
                Return vbTab
            Case Else
        End Select
    End Function

    ''' <summary>
    ''' Return typecode of bitpix value of FITS file.
    ''' </summary>
    ''' <param name="mBitpix">Bitpix value of FITS file.</param>
    ''' <returns></returns>
    Public Function BitpixToTypeCode(ByVal mBitpix As Integer) As TypeCode
        ' Any bitpix not listed returns the default TypeCode value 0 (Empty).
        Select Case mBitpix
            Case 8
                Return TypeCode.Byte    ' equivalent to UInt8
            Case -32
                Return TypeCode.Single  ' 32-bit single-precision float with positive and neg values/significand
            Case -64
                Return TypeCode.Double  ' 64-bit double-precision float with positive and neg values/significand
            Case 16
                Return TypeCode.UInt16
            Case 32
                Return TypeCode.UInt32
            Case 64
                Return TypeCode.UInt64
            Case Else
        End Select
    End Function

    ''' <summary>
    ''' For a given number, returns the bitpix value necessary to store the number without overlow.
    ''' This requires storing the lowerst and highest possible value bits for a given category of bitpix values.
    ''' Bitpix categories are UInt8 (min=0, max=255), UInt16 (min=0, max=65535), UInt32 (min=0, 
    ''' max=4,294,967,295), UInt64, Float32 (min=-2,147,483,648, max=2,147,483,647), and Float64.
    ''' </summary>
    ''' <param name="N">Value for which bitpix value will be determined.</param>
    ''' <returns></returns>
    Public Function GetBitPixForNumber(ByVal N As Double) As TypeCode
        ' The value held is a bitpix number (8, 16, 32, 64, -32 or -64) returned through the
        ' TypeCode type. The tests run in order, so any non-negative N gets the smallest unsigned
        ' size: 300 gives 16, and -5 gives -32. NaN, or a value outside every range, leaves the
        ' default 0.
        Dim mBitPix As TypeCode

        If N >= 0 AndAlso N <= 255 Then
            mBitPix = 8     ' UInt8
        ElseIf N >= 0 AndAlso N <= 65535 Then
            mBitPix = 16    ' UInt16
        ElseIf N >= 0 AndAlso N <= 4294967295 Then
            mBitPix = 32    ' UInt32
        ElseIf N >= 0 AndAlso N <= 18446744073709551615UL Then
            mBitPix = 64    ' UInt64
        ElseIf N >= -2147483648 AndAlso N <= 2147483647 Then
            mBitPix = -32   ' Single
        ElseIf N >= Long.MinValue AndAlso N <= 9223372036854775807 Then
            mBitPix = -64   ' Double
        End If
        Return mBitPix
    End Function

    Public Function MatchingTemperatures(
            ByVal Temp1 As Double,
            ByVal Temp2 As Double,
            ByVal MaxTempDiff As Double) As Boolean
        ' -1 disables the check. Any other negative limit makes every pair fail, because Abs is
        ' never below it.
        If MaxTempDiff = -1 Then Return True ' if user sets MaxTempDiff = -1, temperature is always considered OK.
        Return Math.Abs(Temp1 - Temp2) <= MaxTempDiff
    End Function
    Public Function MatchingExposures(
            ByVal Exp1 As Double,
            ByVal Exp2 As Double,
            ByVal MaxExpDiff As Double) As Boolean
        ' -1 disables the check. Any other negative limit makes every pair fail.
        If MaxExpDiff = -1 Then Return True ' if user sets MaxExpDiff = -1, exposure is always considered OK.
        Return Math.Abs(Exp1 - Exp2) <= MaxExpDiff
    End Function

    Public Function LogFileName(
            Optional ByVal StartName As String = "\PhoransoPhotometryLog_") As String

        Dim DT As Date = DateTime.Now
        ' "yyMMdd_HHmmss" with a second underscore inserted at index 6 gives yyMMdd__HHmmss. The
        ' default StartName starts with a backslash so it can be appended to a folder path.
        Dim SimpleDateAndTime As String = DT.ToString("yyMMdd_HHmmss", CultureInfo.InvariantCulture).Insert(6, "_")
        Return StartName & SimpleDateAndTime & ".txt"

    End Function

    ''' <summary>
    ''' Under Option Compare Text this Select Case ignores case. An unknown name returns 0, which is
    ''' also ASTAP's index.
    ''' </summary>
    Public Function SolverNameToSolverIndex(SolverName As String) As Integer
        Select Case SolverName
            Case "ASTAP"
                Return 0
            Case "PinPoint 32-bit"
                Return 1
            Case "PinPoint 64-bit"
                Return 2
            Case "WCSAutoSolver"
                Return 3
            Case "PlateSolve3"
                Return 4
            Case "Astrometry.net"
                Return 5
            Case Else
        End Select
    End Function

    ''' <summary>
    ''' These indices must stay in step with SolverNameToSolverIndex and with the Select Case on
    ''' SelectedSolverIndex. An unknown index returns Nothing.
    ''' </summary>
    Public Function SolverNameFromSolverIndex(Index As Integer) As String
        Select Case Index
            Case 0
                Return "ASTAP"
            Case 1
                Return "PinPoint 32-bit"
            Case 2
                Return "PinPoint 64-bit"
            Case 3
                Return "WCSAutoSolver"
            Case 4
                Return "PlateSolve3"
            Case 5
                Return "Astrometry.net"
            Case Else
        End Select
    End Function

    Public Function IsASTAPversionStrAfter20240610(dateString As String) As Boolean
        ' Define the acceptable date formats
        Dim formats() As String = {"yyyy.MM.dd", "yyyy.M.dd", "yyyy.M.d"}

        ' Try to parse the date string into a DateTime object
        Dim parsedDate As DateTime
        ' A fixed en-US culture with the Gregorian calendar makes parsing independent of the
        ' machine's regional settings.
        Dim culture As Globalization.CultureInfo = New Globalization.CultureInfo("en-US")
        ' Force the use of the Gregorian calendar
        culture.DateTimeFormat.Calendar = New Globalization.GregorianCalendar()

        ' The whole string must match one of the formats exactly. Any extra text, such as a prefix
        ' or a build suffix, fails and returns False.
        If DateTime.TryParseExact(dateString, formats, culture, Globalization.DateTimeStyles.None, parsedDate) Then
            ' Define the date to compare against (June 10, 2024) using the Gregorian calendar
            Dim comparisonDate = New DateTime(2024, 6, 10, New Globalization.GregorianCalendar())

            ' Check if the parsed date is on or after June 10, 2024
            Return parsedDate >= comparisonDate
        Else
            ' If the parsing failed, the date string is not in one of the acceptable formats
            Return False
        End If
    End Function

    ''' <summary>
    ''' Given a solver (selected in DropDownList), returns version number of the plate solver in string format.
    ''' </summary>
    ''' <param name="PM">Phoranso persistent memory.</param>
    ''' <returns>Returns version numbe of the selected plate solver in string format.</returns>
    Public Function GetSelectedSolverVersionNbr(ByVal PM As PersistentMemory) As String
        ' Each solver is disposed right after its version is read. An index outside 0 to 5 returns
        ' Nothing.
        Select Case PM.MainLevel.SelectedSolverIndex
            Case 0 ' ASTAP
                Dim Solver0 As New AstapSolver(PM)
                Dim VNbr As String = Solver0.VersionNbr()
                Solver0.Dispose()
                GetSelectedSolverVersionNbr = VNbr
                ' The connection check comes first, so an unreachable ASTAP shows the install-path
                ' message rather than the version message. In both cases the raw string is still
                ' returned.
                If VNbr.ToUpper.Contains("FAILED TO CONNECT") Then
                    MsgBox("Set the ASTAP install path first. Click the ... button next to the Install path field", MsgBoxStyle.OkOnly, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                ElseIf Not IsASTAPversionStrAfter20240610(VNbr) Then
                    MsgBox("Phoranso requires a version of ASTAP released after June 10, 2024. Please visit the ASTAP website to download the most recent version", MsgBoxStyle.OkOnly, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                End If
            Case 1 ' PinPoint 32-bit
                Dim Solver1 As New PinPoint32bitSolver(PM)
                GetSelectedSolverVersionNbr = Solver1.VersionNbr() & " - 32-bit"
                Solver1.Dispose()
            Case 2 ' PinPoint 64-bit
                Dim Solver2 As New PinPoint64bitSolver(PM)
                GetSelectedSolverVersionNbr = Solver2.VersionNbr() & " - 64-bit"
                Solver2.Dispose()
            Case 3 ' WCSAutoSolver
                Dim Solver3 As New WCSAutoSolver(PM)
                GetSelectedSolverVersionNbr = Solver3.VersionNbr()
                Solver3.Dispose()
            Case 4 ' Plate Solve 3
                Dim Solver4 As New PlateSolve3Solver(PM)
                GetSelectedSolverVersionNbr = Solver4.VersionNbr
                Solver4.Dispose()
            Case 5 ' Astrometry.net
                Dim Solver5 As New AstrometryNetSolver_ansvr(PM)
                GetSelectedSolverVersionNbr = Solver5.VersionNbr
                Solver5.Dispose()
        End Select
    End Function

    ''' <summary>
    ''' Run pextractor.exe to find an initial list of stars in FITS file. 
    ''' See https://sextractor.readthedocs.io/en/latest/index.html?highlight=pextractor 
    ''' for more information about starfinder. Clone starfinder at 
    ''' Starfinder: https://github.com/Stargazer-Detective-Club/Starfinder 
    ''' Starfinder latest commit Aug 6, 2020, a 64-bit version of SExtractor using Intel C 17.0.4 compiled onWindows10.
    ''' Phoranso.prm and Phoranso.cfg defined at https://sextractor.readthedocs.io/en/latest/index.html?highlight=pextractor#id28.
    ''' pextractor options can be seen by typing >pextractor -dd at cmd prompt.
    ''' output file FileName.exs in same folder as FITS file.
    ''' </summary>
    ''' <param name="FitsFilePath"></param>
    ''' <returns></returns>
    Public Function RunPExtractorProcess(
        FitsFilePath As String,
        Optional detectThresh As Double = 1.5,
        Optional analysisThresh As Double = 1.5,
        Optional manualZeroBackground As Boolean = False) As Boolean

        Try
            ' Get the directory and file paths
            Dim MyFolder As String = System.IO.Path.GetDirectoryName(FitsFilePath)
            Dim exsFileName As String = System.IO.Path.GetFileNameWithoutExtension(FitsFilePath) & ".exs"
            ' Output first goes to this fixed temporary name in the FITS folder. It is renamed to
            ' <name>.exs only after exit code 0, so a failed run leaves any existing .exs
            ' untouched.
            Dim TempExsFileName As String = "Temp610530.exs"
            Dim tempExsFilePath As String = System.IO.Path.Combine(MyFolder, TempExsFileName)

            ' Determine the path to pextractor.exe (assumed to reside in the application's own folder)
            Dim pextractorPath As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Pextractor.exe")

            ' Build the argument string using an invariant culture to ensure decimal points (not commas)
            Dim culture As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
            ' The .cfg and .prm names carry no folder, so the extractor resolves them against its
            ' working directory, which is not set here.
            Dim args As String = $"""{FitsFilePath}"" -c ""Phoranso.cfg"" -PARAMETERS_NAME ""Phoranso.prm""" &
                $" -CATALOG_NAME ""{tempExsFilePath}""" &
                $" -DETECT_THRESH {detectThresh.ToString(culture)} -ANALYSIS_THRESH {analysisThresh.ToString(culture)}"
            ' For example, if detectThresh = 2.5 and analysisThresh = 2.5, then args becomes:
            '   "C:\path\to\file.fit" -c "Phoranso.cfg" -PARAMETERS_NAME "Phoranso.prm" -CATALOG_NAME "C:\path\to\Temp610530.exs" -DETECT_THRESH 2.5 -ANALYSIS_THRESH 2.5

            ' Append additional options for manual zero background if requested by user
            If manualZeroBackground Then
                args &= " -BACK_TYPE MANUAL -BACK_VALUE 0.0"
            End If

            ' Set up the process start info
            Dim psi As New ProcessStartInfo()
            psi.FileName = pextractorPath
            psi.Arguments = args
            psi.WindowStyle = ProcessWindowStyle.Hidden
            ' CreateNoWindow is set to prevent the console window from appearing,
            ' even though UseShellExecute is true and WindowStyle is Hidden.
            psi.CreateNoWindow = True

            Using proc As Process = Process.Start(psi)
                ' This waits with no timeout, so a hung extractor blocks the calling thread.
                proc.WaitForExit()
                Dim exitCode As Integer = proc.ExitCode

                If exitCode = 0 Then
                    Dim fileInfo As New IO.FileInfo(tempExsFilePath)

                    ' Check if the file exists and is empty, and if so, delete it and return False
                    If fileInfo.Exists AndAlso fileInfo.Length = 0 Then
                        Try
                            IO.File.Delete(tempExsFilePath)
                            Return False ' Return false immediately after deleting the empty file
                        Catch ex As Exception
                            ' Handle any exception if necessary
                        End Try
                    End If

                    ' Proceed with renaming if the file is not empty
                    ' Check if the output file exists and rename it to the expected name.
                    If IO.File.Exists(tempExsFilePath) Then
                        Dim finalPath As String = System.IO.Path.Combine(MyFolder, exsFileName)
                        Try
                            ' Delete the expected output file if it already exists, then rename the output.
                            IO.File.Delete(finalPath)
                        Catch ex As Exception
                            ' Handle any exception if necessary.
                        End Try
                        Try
                            IO.File.Move(tempExsFilePath, finalPath)
                        Catch ex As Exception
                            ' Handle any exception if necessary.
                            Return False
                        End Try
                    End If
                End If

                ' This is True whenever the extractor exits with 0 and no rename failed, even if no
                ' catalog was written.
                Return exitCode = 0
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function IsProcessRunning(AppName As String) As Boolean
        ' GetProcessesByName expects the name without ".exe", so the extension is stripped first.
        If System.IO.Path.GetExtension(AppName) <> "" Then
            ' User has passed file name with extension. Remove extension before testing for process running
            AppName = System.IO.Path.GetFileNameWithoutExtension(AppName)
        End If
        Dim MyProc() As Process = System.Diagnostics.Process.GetProcessesByName(AppName)
        Return MyProc.Length > 0
    End Function

    Public Sub KillProcess(ProcName As String, Optional JustOnce As Boolean = True)
        ' JustOnce: In the event there is more than one instance running, just kill the FIRST instance found
        ' If there are, say, three instances of ProgName running, setting JustOnce=False will kill all three.
        Try
            Dim myProc As Process
            For Each myProc In System.Diagnostics.Process.GetProcesses
                ' InStr does a case-insensitive substring match, so "excel" also matches any
                ' process whose name contains it. An exception from one Kill ends the loop for all
                ' remaining processes.
                If InStr(myProc.ProcessName.ToUpper, ProcName.ToUpper, Microsoft.VisualBasic.CompareMethod.Text) Then
                    myProc.Kill()
                    If JustOnce Then Exit For   ' In case of multiple instances, only get one of them
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub


    Public Sub KillProcessByOwner(ProcName As String, OwnerProcessId As Integer)
        Try
            Dim KillProc As New LowLevelProcessKiller
            Dim myProc As System.Diagnostics.Process
            For Each myProc In System.Diagnostics.Process.GetProcesses
                If InStr(myProc.ProcessName.ToUpper, ProcName.ToUpper, Microsoft.VisualBasic.CompareMethod.Text) Then
                    Dim parentProcessId As Integer = GetParentProcessId(myProc.Id)
                    ' A process whose parent cannot be read (result -1) is treated as owned and is
                    ' killed too.
                    If parentProcessId = OwnerProcessId OrElse parentProcessId = -1 Then
                        KillProc.KillProcessById(myProc.Id)
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Given a window handle (e.g., a child form or other window returned by 
    ''' ij or HostChild.FormGetHandle), kills the process that created it.
    ''' </summary>
    ''' <param name="hwnd">Handle to window to close.</param>
    Public Sub KillProcessByHwnd(hwnd As IntPtr)
        Dim procId As Integer = 0
        ' GetWindowThreadProcessId fills procId through its ByRef argument and leaves 0 for an
        ' invalid handle.
        GetWindowThreadProcessId(hwnd, procId)
        If procId <> 0 Then
            Try
                ' GetProcessById throws for an unknown or exited id rather than returning Nothing,
                ' so the Catch handles that case.
                Dim proc As Process = Process.GetProcessById(procId)
                If proc IsNot Nothing Then
                    proc.Kill()
                End If
            Catch ex As Exception
                ' Handle exceptions here
            End Try
        End If
    End Sub

    Public Function GetExcelProcesses() As List(Of Process)
        Return Process.GetProcessesByName("EXCEL").ToList()
    End Function


    Public Sub KillProcessById(processId As Integer)
        Try
            Dim proc As Process = Process.GetProcessById(processId)
            If proc IsNot Nothing Then
                proc.Kill()
            End If
        Catch ex As Exception
            ' Handle exceptions here
        End Try
    End Sub

    Private Function GetParentProcessId(ByVal processId As Integer) As Integer
        Try
            ' The WMI key Handle is the process id. Any failure, including a parent that already
            ' exited or denied access, maps to -1.
            Using search As New ManagementObject(String.Format("win32_process.handle='{0}'", processId))
                search.Get()
                Return Convert.ToInt32(search("ParentProcessId"))
            End Using
        Catch
            Return -1 ' Return -1 if parent process ID can't be found or if the owner info can't be accessed
        End Try
    End Function

    Public Function GetProcessId(ProcName As String) As Integer
        ' If several processes share the name, the first one returned is used. -1 means none are
        ' running.
        Dim myProc() As Process = System.Diagnostics.Process.GetProcessesByName(ProcName)
        If myProc.Length > 0 Then
            Return myProc(0).Id
        Else
            Return -1
        End If
    End Function

    Public Function LaunchProcess(ProcName As String) As Boolean
        If IsProcessRunning(ProcName) Then
            Return True
        Else
            ' Process.Start can return Nothing when the system hands the request to an already
            ' running process. In that case False is returned.
            Dim ProcVariable As Process = System.Diagnostics.Process.Start(ProcName)
            If IsSomething(ProcVariable) Then
                Dim ProcIsRunning As Boolean = False
                ' This polls five times at 0.2 s, so it waits at most about 1 s for the process to
                ' appear.
                For c As Integer = 1 To 5
                    Threading.Thread.Sleep(TimeSpan.FromSeconds(0.2))
                    ProcIsRunning = IsProcessRunning(ProcName)
                    If ProcIsRunning Then Exit For
                Next
                Return ProcIsRunning
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Help programmer release com objects previously created with CreateObject (ole)
    ''' </summary>
    ''' <param name="obj">Object to be released</param>
    Public Sub ReleaseComObject(ByRef obj As Object)
        Try
            If obj IsNot Nothing Then
                ' obj is set to Nothing through ByRef, including on failure, so the caller cannot
                ' reuse the released object.
                Marshal.ReleaseComObject(obj)
                obj = Nothing
            End If
        Catch ex As Exception
            obj = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Return the python version installed for Phoranso (e.g., in return Python 3.8).
    ''' Otherwise, return "None" if not found or other error.
    ''' </summary>
    ''' <returns></returns>
    Public Function PythonVersionInstalled() As String
        Try
            Dim checker As New MyFITS.PythonCheck()
            Dim V As String = checker.Version()
            ' The last two characters are removed before "Python" is stripped. "None" is returned
            ' only when an exception occurs.
            Return ReplaceInStr(StringRemoveLastChar(StringRemoveLastChar(V)), "Python", "")
        Catch ex As System.Exception
            Return "None"
        End Try
    End Function

    Public Function IsRunningOnMac() As Boolean
        Try
            Dim checker As New VirtualizationChecker()
            Return checker.IsRunningInMacVirtualMachine()
        Catch ex As System.Exception
            Return False
        End Try
    End Function

    Public Function IsRunningOnWin11() As Boolean
        Try
            Dim winInfo As OperatingSystem = Environment.OSVersion
            If winInfo.Platform = PlatformID.Win32NT Then
                Select Case winInfo.Version.Major
                    Case 10
                        ' Check the build number to differentiate between Win10 and Win11
                        If winInfo.Version.Build >= 22000 Then
                            ' Windows 11
                            Return True
                        Else
                            ' Windows 10
                            Return False
                        End If
                    Case 6
                        ' Windows 7, 8, or 8.1
                        Return False
                    Case Else
                        ' Unknown Windows version
                        Return False
                End Select
            Else
                ' Not a Windows operating system
            End If
            Return False
        Catch ex As System.Exception
            Return False
        End Try
    End Function

    Public Function IsWcslibSupported() As Boolean
        Try
            ' This is a load test only. The point is resolved against a minimal TAN header, the
            ' result is discarded, and success means the native call did not throw.
            Dim fitsHeader As New WcsLib.Client.FitsHeaderData()
            fitsHeader.CTYPE1 = "RA---TAN" ' Define coordinate type for RA
            fitsHeader.CTYPE2 = "DEC--TAN" ' Define coordinate type for DEC

            Dim pixCoords As New WcsLib.Client.WcsPoint(500, 500)
            WcsLib.Client.WcsLibClient.ResolvePoint(
                WcsLib.Client.TransformationMode.Pixel2Sky,
                fitsHeader, pixCoords, WcsLib.Client.Distortion.Disabled, -1, -1, Nothing, Nothing)

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Check if the KDTree compoment of the Accord library is correctly installed
    ''' and configured. It sometimes fails unless one has Microsoft Visual C++ Redistributable for Visual
    ''' Studio 2012 Update 4 (VC++ 11.0).
    ''' </summary>
    ''' <returns>True, if OK, otherwise False.</returns>
    Public Function CheckCorrectOperationOfKDTree() As Boolean
        Try
            ' Create a KD-Tree that is correctly installed and appears to be a valid instance
            Dim points = {
                    New Double() {1, 2},
                    New Double() {3, 4},
                    New Double() {5, 6}
                }

            ' The dimension 2 must match the length of each point. The nearest result is not
            ' checked, only that building and querying did not throw.
            Dim kdTree As New Accord.Collections.KDTree(Of String)(2)

            For i As Integer = 0 To points.Length - 1
                kdTree.Add(points(i), CStr(i))
            Next

            Dim query As Double() = New Double() {4, 5}

            Dim nearest = kdTree.Nearest(query)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Option Compare Text makes this comparison case-insensitive, so "true" and "TRUE" also give
    ''' True.
    ''' </summary>
    Public Function TrueFalseToTF(TFString As String) As Boolean
        ' Parses to Boolean value "True" or "False" to True or False, respectively
        Return TFString = "True"
    End Function

    ''' <summary>
    ''' The indices follow the order of the line-style combo box items. A style not listed returns
    ''' 0, which is Solid's index.
    ''' </summary>
    Public Function LineStyleComboBox_IndexFromDashStyle(mDS As ChartDashStyle) As Integer
        Select Case mDS
            Case ChartDashStyle.Solid
                Return 0
            Case ChartDashStyle.Dot
                Return 1
            Case ChartDashStyle.Dash
                Return 2
            Case ChartDashStyle.DashDot
                Return 3
            Case ChartDashStyle.DashDotDot
                Return 4
        End Select
    End Function

    ''' <summary>
    ''' An index not listed returns the default value 0, which is ChartDashStyle.NotSet.
    ''' </summary>
    Public Function LineStyleComboBox_DashStyleFromIndex(Ind As Integer) As ChartDashStyle
        Select Case Ind
            Case 0
                Return ChartDashStyle.Solid
            Case 1
                Return ChartDashStyle.Dot
            Case 2
                Return ChartDashStyle.Dash
            Case 3
                Return ChartDashStyle.DashDot
            Case 4
                Return ChartDashStyle.DashDotDot
        End Select
    End Function

    Public Function FontToString(f As Font) As String
        Dim fc As New FontConverter()
        ' The invariant form round-trips through FontFromString on machines with different
        ' regional settings.
        Return fc.ConvertToInvariantString(f)
    End Function

    Public Function FontFromString(s As String) As Font
        Dim fc As New FontConverter()
        Return CType(fc.ConvertFromInvariantString(s), Font)
    End Function

    Public Sub PrintMessageToStdOut(Message As String)
        Console.WriteLine(Message)
    End Sub

    Public Function InternetOK() As Boolean
        If WebSiteIsUp("http://www.google.com", 3) Then Return True
        ' The second site is tried only if the first does not answer, so one site being down does
        ' not report the internet as unreachable.
        If WebSiteIsUp("http://www.speedtest.net", 3) Then Return True
        Return False
    End Function
End Module
