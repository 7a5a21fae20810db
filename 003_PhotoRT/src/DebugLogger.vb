Option Compare Text

''' <summary>
''' Logging is on only while Log.txt or Log.txt.txt exists in the documents folder. Every public
''' entry point repeats that file check, so creating or deleting either file turns logging on or off
''' without a restart.
''' </summary>
Module DebugLogger ' can be used to write debug messages to log file. just add DebugLog_Add("MODULENAME", "FUNCTIONAME") to every method

    Private DebugLogWriter As System.IO.StreamWriter
    ''' <summary>
    ''' Read once when the module is first used, so later changes to the documents folder are not
    ''' picked up.
    ''' </summary>
    Dim BaseFolder As String = PhotoRT.DocumentsFolder
    Private DebugLogFile As String ' path of log file
    ''' <summary>
    ''' Keeps the system header to one write per process, even if DebugLog_Init runs again.
    ''' </summary>
    Dim OSSettingsAlreadyWritten As Boolean = False
    ''' <summary>
    ''' Nesting depth in spaces, shared by all callers; it moves in steps of two through the "in"
    ''' and "out" markers.
    ''' </summary>
    Dim indentationLevel As Integer = 0

    ''' <summary>
    ''' Must run before DebugLog_Add writes anything, because it sets the log file path that
    ''' DebugLog_Add appends to. Any exception here is swallowed and leaves logging without a file.
    ''' </summary>
    Public Sub DebugLog_Init()
        Try ' write OS info once
            Dim LogFilePathOld As String = BaseFolder + "\Log.txt"
            Dim LogFilePathNew As String = BaseFolder + "\Log.txt.txt"
            Dim EnableDebugLog As Boolean = False
            If System.IO.File.Exists(LogFilePathOld) Then
                EnableDebugLog = True
            End If
            If System.IO.File.Exists(LogFilePathNew) Then
                EnableDebugLog = True
            End If
            If EnableDebugLog = False Then Exit Sub

            ' The file name carries JDNow rounded to three decimals, so runs whose values round
            ' alike share one file and append to it.
            DebugLogFile = BaseFolder + "\PhoransoDebugLog_" + Math.Round(JDNow, 3).ToString + ".txt"

            If OSSettingsAlreadyWritten = False Then
                DebugLog_WriteOSSettings()
                OSSettingsAlreadyWritten = True
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Applies the same on/off test as the other methods, with no file access beyond the two
    ''' existence checks.
    ''' </summary>
    Public Function DebugLog_Active() As Boolean
        Dim LogFilePathOld As String = BaseFolder + "\Log.txt"
        Dim LogFilePathNew As String = BaseFolder + "\Log.txt.txt"
        Dim EnableDebugLog As Boolean = False
        If System.IO.File.Exists(LogFilePathOld) Then
            EnableDebugLog = True
        End If
        If System.IO.File.Exists(LogFilePathNew) Then
            EnableDebugLog = True
        End If
        Return EnableDebugLog
    End Function

    ''' <summary>
    ''' Each call opens the log in append mode and closes it when done, so no handle stays open
    ''' between calls. Under Option Compare Text the "in" and "out" checks ignore case.
    ''' </summary>
    Public Sub DebugLog_Add(CallerName As String, Optional ExprStr As String = "")
        ' CallerName: name of function that calls the debug log
        ' ExprStr: can contain "in" or "out" to increase the indentation. "in" when a function starts, "out" when it ends. it can also contain a string to be written to the log
        Try
            Dim LogFilePathOld As String = BaseFolder + "\Log.txt"
            Dim LogFilePathNew As String = BaseFolder + "\Log.txt.txt"
            Dim EnableDebugLog As Boolean = False
            If System.IO.File.Exists(LogFilePathOld) Then
                EnableDebugLog = True
            End If
            If System.IO.File.Exists(LogFilePathNew) Then
                EnableDebugLog = True
            End If
            If EnableDebugLog = False Then Exit Sub

            ' UTF-8 without a byte order mark, matching the header writer.
            Dim UTF8Encoding As System.Text.Encoding = New System.Text.UTF8Encoding(False)

            Using writer As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(DebugLogFile, True, UTF8Encoding)
                ' An "out" moves back before writing so the closing line lines up with its "in".
                ' For example, at level 0 an "in" writes at 0 and sets 2, then the "out" returns
                ' to 0 and writes at 0.
                If ExprStr = "out" Then
                    If indentationLevel >= 2 Then
                        indentationLevel -= 2
                    End If
                End If
                Dim x As String = New String(" "c, indentationLevel) ' Indent function calls
                writer.WriteLine($"{x}> {CallerName}: {ExprStr}")
                writer.Flush()
                If ExprStr = "in" Then
                    indentationLevel += 2
                End If
                ' Caps runaway nesting from unmatched "in" calls: starting from 0, the 26th
                ' unmatched "in" raises the level to 52 and it snaps back to 0.
                If indentationLevel > 50 Then
                    indentationLevel = 0
                End If
            End Using

        Catch ex As Exception
        End Try
    End Sub

    Public Function GetDebugLogFilePath() As String
        Return DebugLogFile
    End Function

    ''' <summary>
    ''' Appends a block of machine, user and program details to the log file. Any failure stops the
    ''' block where it occurred and is ignored.
    ''' </summary>
    Private Sub DebugLog_WriteOSSettings()
        Try
            Dim Bits As String = "64-bit"

            ' get UTC offset
            Dim zone As TimeZone = TimeZone.CurrentTimeZone
            Dim offset As TimeSpan = zone.GetUtcOffset(DateTime.Now)
            'Ensure no BOM codes are created when writing this text file
            Dim UTF8Encoding As System.Text.Encoding = New System.Text.UTF8Encoding(False)
            DebugLogWriter = My.Computer.FileSystem.OpenTextFileWriter(DebugLogFile, True, UTF8Encoding)
            ' If the registry key or value is missing, the null-conditional chain yields Nothing,
            ' the If treats it as false, and the label stays 64-bit.
            If My.Computer.Registry.LocalMachine.OpenSubKey("Hardware\Description\System\CentralProcessor\0")?.GetValue("Identifier")?.ToString.Contains("x86") Then
                Bits = "32-bit"
            End If

            DebugLogWriter.WriteLine("Operating system: " & My.Computer.Info.OSFullName & " " & Bits)
            DebugLogWriter.WriteLine("  Version: " & My.Computer.Info.OSVersion.ToString)
            DebugLogWriter.WriteLine("  Runs on Mac: " & PhotoRT.PM.MainLevel.RunsOnMac.ToString)
            DebugLogWriter.WriteLine("  Wcslib supported: " & PhotoRT.PM.MainLevel.WcslibSupported.ToString)
            DebugLogWriter.WriteLine("  Microsoft .NET framework: " & System.Runtime.InteropServices.RuntimeInformation.FrameworkDescription)

            DebugLogWriter.WriteLine("Computer Name: " & My.Computer.Name.ToString)
            DebugLogWriter.WriteLine("  Language: " & Globalization.CultureInfo.CurrentCulture.DisplayName)
            DebugLogWriter.WriteLine("  CPU: " & RetrieveCPUname())
            ' Bytes are divided by 1024 twice to get MB, and the printed figure divides by 1000,
            ' so 17,179,869,184 bytes gives 16384 MB and prints 16.4.
            Dim MemoryMB As Integer = CInt(My.Computer.Info.TotalPhysicalMemory / 1024 / 1024)
            DebugLogWriter.WriteLine("  Memory: " & Math.Round(MemoryMB / 1000.0, 1).ToString & " GB RAM")
            DebugLogWriter.WriteLine("  Total Physical Memory: " & Math.Round(My.Computer.Info.TotalPhysicalMemory / 1000000000, 1).ToString & " GB")
            DebugLogWriter.WriteLine("  Total Virtual Memory: " & Math.Round(My.Computer.Info.TotalVirtualMemory / 1000000000, 1).ToString & " GB")
            DebugLogWriter.WriteLine("  Available Physical Memory: " & Math.Round(My.Computer.Info.AvailablePhysicalMemory / 1000000000, 1).ToString & " GB")
            DebugLogWriter.WriteLine("  Available Virtual Memory: " & Math.Round(My.Computer.Info.AvailableVirtualMemory / 1000000000, 1).ToString & " GB")
            DebugLogWriter.WriteLine("Monitors: " + System.Windows.Forms.Screen.AllScreens.Count().ToString)
            Dim ResX As Integer = Screen.PrimaryScreen.Bounds.Width
            Dim ResY As Integer = Screen.PrimaryScreen.Bounds.Height
            DebugLogWriter.WriteLine("  Primary Screen Resolution: " & ResX & " x " & ResY)
            Dim mainScreen As Screen = Screen.PrimaryScreen
            Dim dpiX As Integer = GetDPI(mainScreen, "X")
            Dim dpiY As Integer = GetDPI(mainScreen, "Y")
            DebugLogWriter.WriteLine("  DPI: " & dpiX & " x " & dpiY)
            ' write current date and time
            DebugLogWriter.WriteLine("Current Date/Time: " & DateTime.Now.ToLongDateString & ", " + DateTime.Now.ToLongTimeString)
            DebugLogWriter.WriteLine("  UTC Offset: " + offset.ToString)
            DebugLogWriter.WriteLine("Anti-virus: " + DebugLog_NameAntiVirusSoftware)
            DebugLogWriter.WriteLine("User: ")
            DebugLogWriter.WriteLine("  Name: " + Environment.UserName)
            DebugLogWriter.WriteLine("  Domain: " + Environment.UserDomainName)
            DebugLogWriter.WriteLine("Phoranso version: " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
            DebugLogWriter.WriteLine("Phoranso Documents folder: " & PhotoRT.DocumentsFolder)
            DebugLogWriter.WriteLine("Active Variable Star Database: " & PhotoRT.CurrentDataBaseName)
            DebugLogWriter.WriteLine(" ")
            DebugLogWriter.Close()
        Catch ex As Exception
        Finally
            ' Closes the writer when an exception skips the Close above; a second Close on a
            ' StreamWriter has no effect.
            If DebugLogWriter IsNot Nothing Then DebugLogWriter.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Queries WMI's SecurityCenter2 namespace and returns the first antivirus product's name and
    ''' state. A failing query gives "not found", while a query with no results reaches the end
    ''' without a Return.
    ''' </summary>
    Private Function DebugLog_NameAntiVirusSoftware() As String
        Try
            Using antiv = New System.Management.ManagementObjectSearcher("root\SecurityCenter2", "SELECT * FROM AntiVirusProduct")
                Using results = antiv.Get()
                    For Each instance As System.Management.ManagementObject In results
                        Return instance("displayname") + " " + instance("productState").ToString
                    Next
                End Using
            End Using
        Catch ex As Exception
            Return "not found"
        End Try
    End Function

End Module
