' Plate-solves a FITS image by running the ASTAP executable as a separate process and turning its
' output into WCS values, a .wcs memory file and a list of extracted stars. Solve first backs up
' the image in a unique temp folder and builds either a blind or a position-hinted command line.
' It then starts the process under a cross-process mutex and polls until the Exited handler sets
' SolvingCompleted, the timer runs out or the user aborts. On success it moves the .csv star list
' into the memory folder and checks the .ini verdict before reading the WCS keys ASTAP wrote into
' the image. LoadExtractedStars can only read that .csv after Solve has moved it there. Option
' Compare Text makes the = and <> string tests below case-insensitive, such as the "F" test on the
' .ini line and the "astap.exe" name check.
Option Compare Text

Imports System.IO
Imports MyFITS

''' <summary>
''' Wraps the external ASTAP solver behind the AstrometricSolverBase interface, and fills the base's
''' WCS_header, pixel scale, image size and roll angle from its output.
''' </summary>
Public Class AstapSolver
    Inherits AstrometricSolverBase

    Dim Logger As New Logger
    ''' <summary>
    ''' Set only by the Exited handler, which runs apart from Solve's wait loop. Solve resets it
    ''' just before each process start.
    ''' </summary>
    Dim SolvingCompleted As Boolean = False

    Public Sub New(mPM As PersistentMemory)
        MyBase.New(mPM)
    End Sub

    Public Overrides Function Name() As String
        Return "ASTAP"
    End Function

    ''' <summary>
    ''' No connection step is needed because each solve starts its own process. DeleteResultsFile is
    ''' ignored, and the result is always True.
    ''' </summary>
    Public Overrides Function Connect(Optional DeleteResultsFile As Boolean = True) As Boolean
        Return True
    End Function

    Public Overrides Function VersionNbr() As String
        Dim VersionNbrStr As String
        Try
            If Not File.Exists(PM.MainLevel.ASTAPinstallPath) Then Throw New FileNotFoundException(PM.MainLevel.ASTAPinstallPath)
            ' The executable's last-write date stands in as the version, for example "2024.03.15".
            ' Any failure, including a missing file, yields "Failed to connect".
            VersionNbrStr = File.GetLastWriteTime(PM.MainLevel.ASTAPinstallPath).ToString("yyyy.MM.dd")
        Catch ex As Exception
            VersionNbrStr = "Failed to connect"
        End Try
        Return VersionNbrStr
    End Function

    Public Overrides Function SupportsBlindSolving() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Because the field is WithEvents, the Handles clause on SolvingCompletedCallback follows
    ''' whichever Process object is assigned to it, so the new object created for each solve raises
    ''' Exited into the same handler.
    ''' </summary>
    Private WithEvents SolvingProcess As Process

    Public Overrides Function Solve(ParentFitsFile As FitsFile, mFitsImage As FITSImage, RAhours As Double, DECdegrees As Double) As Boolean
        ' The base class gets the first say. If it returns False, nothing is copied, started or
        ' changed.
        If MyBase.Solve(ParentFitsFile, mFitsImage, RAhours, DECdegrees) = False Then Return False

        Dim FitsFilePath As String = ParentFitsFile.FileName
        Dim TempFolder As String = Nothing
        ' Records whether this call set the global blind-solve flag, so the Finally block clears
        ' only a flag it set itself. An early refusal because another blind solve is running
        ' therefore leaves that solve's flag alone.
        Dim BlindSolveStarted As Boolean = False

        Try
            If IsASTAPInstalled() = False Then
                If PhotoRT.BatchMode = False Then MsgBox("Phoranso requires that the (free) ASTAP astrometric solver is installed on your PC. Install it from www.hnsky.org, together with the D50 (Gaia) Large star database." + vbCrLf +
                    "Then go to the Phoranso File menu, select Settings and in the Astrometric Solver tab, select the path where ASTAP is installed on your PC." + vbCrLf +
                    "Without this software, Phoranso will not function properly.", MsgBoxStyle.Exclamation, "Error")
                ParentFitsFile.SolveError = "(free) ASTAP astrometric solver is not installed on your PC"
                Return False
            End If

            Base.WaitCursor(True)

            ' A GUID in "N" format (32 hex digits, no hyphens) gives each call its own folder, so
            ' parallel solves never overwrite each other's orig.fit.
            TempFolder = IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, "Phoranso", "Temp", System.Guid.NewGuid.ToString("N"))
            IO.Directory.CreateDirectory(TempFolder)
            Dim TempFitsFilePath As String = IO.Path.Combine(TempFolder, "orig.fit")
            ' Backup of the untouched image. The command line passes -update, and the code later
            ' reads the solution keys back from the original file. The timeout and abort branches
            ' copy this backup back over the original.
            File.Copy(FitsFilePath, TempFitsFilePath, True)

            ' The setting is held in arc minutes, so dividing by 60 gives degrees; for example, 90
            ' gives 1.5. The image's own height replaces it when ImageHeightDegrees succeeds with
            ' a non-NaN value.
            Dim FOV_height As Double = PM.MainLevel.Blind_ASTAP_ImageHeightArcMin / 60.0
            Dim result As Double
            If ParentFitsFile.ImageHeightDegrees(result) And Not Double.IsNaN(result) Then FOV_height = result

            RemoveWCSHeaderKeys(True)

            Dim MemoryFilePath As String = Base.GetMemoryFolderFromFileName(FitsFilePath)

            ' Failure here is ignored on purpose. MoveCSVfileToWCSfolder calls CreateDirectory
            ' again before moving the .csv.
            Try
                Base.CreateSubfolderWithPermissionsOfParentFolder(MemoryFilePath)
            Catch ex As Exception
            End Try

            ' The program's path unquoted: a file name is not split at spaces, and Mono's shell start
            ' quotes it once more, finding no file.
            Dim Pathname_astap As String = PM.MainLevel.ASTAPinstallPath

            Dim Arguments_astap3 As String
            Dim Arguments_astap2 As String

            If Base.UseBlindSolving(RAhours, DECdegrees) Then
                ' if More then one Blind solve is running in parallel then ASTAP fails. So don't allow it....
                If PhotoRT.BlindSolveIsRunning Then
                    ' This return happens before BlindSolveStarted is set, so Finally leaves the
                    ' running solve's flag set and only deletes this call's temp folder.
                    MsgBox("ASTAP does not allow to run multiple Blind solves in parallel", MsgBoxStyle.Exclamation, "Phoranso " + Base.ConvertPhoransoProductVersionToAutoUpdaterVersion())
                    Base.WaitCursor(False)
                    Return False
                End If

                ' MaxSolveTime is raised to 1200 for blind solves only when the setting lets the
                ' program decide. The timer at the Start call uses this value.
                If PM.MainLevel.PhotoRTdecides = True Then MaxSolveTime = 1200
                ' The RA setting is in degrees and -ra takes hours, so 180 becomes 12. -spd is Dec
                ' plus 90; for example, -30 becomes 60. InvariantCulture keeps a period as the
                ' decimal mark in every locale, so 1.5 is never written as 1,5.
                Arguments_astap3 = "-ra " + (PM.MainLevel.Blind_ASTAP_ApproxRADegrees / 15.0).ToString(System.Globalization.CultureInfo.InvariantCulture) + " "
                Arguments_astap3 += "-spd " + (PM.MainLevel.Blind_ASTAP_ApproxDecDegrees + 90.0).ToString(System.Globalization.CultureInfo.InvariantCulture) + " "
                Arguments_astap3 += "-r " + PM.MainLevel.Blind_ASTAP_MaxSearchRadiusDegrees.ToString(System.Globalization.CultureInfo.InvariantCulture) + " "
                Arguments_astap3 += "-update -fov " + FOV_height.ToString(System.Globalization.CultureInfo.InvariantCulture)
                EnableAbortButton(True)
                PhotoRT.BlindSolveIsRunning = True
                BlindSolveStarted = True
            Else
                ' The hinted solve passes RAhours as it is, since it is already in hours. It has
                ' no -r radius, unlike the blind branch.
                Arguments_astap3 = " -ra " + RAhours.ToString(System.Globalization.CultureInfo.InvariantCulture) + " -spd " + (DECdegrees + 90.0).ToString(System.Globalization.CultureInfo.InvariantCulture) + " "
                Arguments_astap3 += "-update -fov " + FOV_height.ToString(System.Globalization.CultureInfo.InvariantCulture)
            End If

            ' Only one ASTAP solve can be done at a time - otherwise one will abort when the other one starts
            Using AstapMutex = New CrossProcessMutex("Phoranso_ASTAP_Solve", -1)

                ' The image path is quoted so a path with spaces stays one argument. -extract2
                ' with the SNR threshold makes ASTAP write the .csv star list beside the image,
                ' which is then moved and read later. A double space where the two argument
                ' strings meet does no harm.
                Arguments_astap2 = " -f " + """" + FitsFilePath + """" + " -extract2 " + PM.MainLevel.SNRforStarDetection.ToString(System.Globalization.CultureInfo.InvariantCulture) + " "
                Dim ProcessKiller As New LowLevelProcessKiller
                Dim TimeoutLoopTimer As New LoopTimer

                ' The timer starts before the process does, so the time budget includes process
                ' start-up.
                TimeoutLoopTimer.TimerStart(MaxSolveTime)
                Dim oProcessStartInfo As ProcessStartInfo
                oProcessStartInfo = New ProcessStartInfo(Pathname_astap, Arguments_astap2 + Arguments_astap3)
                oProcessStartInfo.WindowStyle = ProcessWindowStyle.Hidden
                ' Reset before Start, so an Exited event from an earlier run cannot end this wait
                ' at once. EnableRaisingEvents must also be set before Start, or Exited never
                ' fires.
                SolvingCompleted = False
                If SolvingProcess IsNot Nothing Then SolvingProcess.Dispose()
                SolvingProcess = New System.Diagnostics.Process()
                SolvingProcess.StartInfo = oProcessStartInfo
                SolvingProcess.EnableRaisingEvents = True
                SolvingProcess.Start()

                If Base.IsSomething(ParentFitsFile.ParentIDCardForm) Then
                    ' Polls every 0.1 through Base.Wait. The abort button is checked only when the
                    ' file has an ID card form; without one, only completion or timeout ends the
                    ' wait.
                    Do Until SolvingCompleted OrElse Not TimeoutLoopTimer.TimerActive OrElse ParentFitsFile.ParentIDCardForm.AbortButtonClicked : Base.Wait(0.1, False) : Loop
                Else
                    Do Until SolvingCompleted OrElse Not TimeoutLoopTimer.TimerActive : Base.Wait(0.1, False) : Loop
                End If

                ' Timeout: the process is killed, and the backup is copied over any partial
                ' -update write before the temp folder is removed.
                If TimeoutLoopTimer.TimerActive = False Then
                    ProcessKiller.KillProcessById(SolvingProcess.Id)
                    EnableAbortButton(False)
                    PhotoRT.BlindSolveIsRunning = False
                    IO.File.Copy(TempFitsFilePath, FitsFilePath, True)
                    Base.SafeDeleteDir(TempFolder)
                    ParentFitsFile.SolveError = "Max Solve time has expired"
                    Base.WaitCursor(False)
                    Return False
                End If

                If Base.IsSomething(ParentFitsFile.ParentIDCardForm) Then
                    ' User abort: as with the timeout, the process is killed and the original is
                    ' restored from the backup. The message names a blind solve even when a hinted
                    ' solve was aborted.
                    If ParentFitsFile.ParentIDCardForm.AbortButtonClicked = True Then
                        ProcessKiller.KillProcessById(SolvingProcess.Id)
                        IO.File.Copy(TempFitsFilePath, FitsFilePath, True)
                        TimeoutLoopTimer.TimerStop()
                        EnableAbortButton(False)
                        PhotoRT.BlindSolveIsRunning = False
                        ErrorMessage = "ASTAP Blind Solve aborted by user"
                        ParentFitsFile.SolveError = ErrorMessage
                        Logger.Log(Logger.LogType.ErrorM, Base.ExtractFileNameFromPath(ParentFitsFile.FileName) + ": ASTAP Blind Solve aborted by user", Nothing)
                        Base.WaitCursor(False)
                        Return False
                    End If
                End If

                Try
                    ' A failure to stop the timer is ignored so that it cannot turn a finished
                    ' solve into a failure.
                    TimeoutLoopTimer.TimerStop()
                Catch ex As Exception
                End Try

                ' Waits up to 8 for the .csv to appear, since the file may show up only after the
                ' process has exited. The move then silently does nothing if the file never
                ' arrives.
                Base.WaitForFileSecs(Base.ReplaceFileExtension(FitsFilePath, ".csv"), 8.0)
                MoveCSVfileToWCSfolder(FitsFilePath)

                ' Check if the ini file is there and to see if the solving was successful
                If Base.FileExists(Base.ReplaceFileExtension(FitsFilePath, ".ini")) = False Then
                    Base.WaitCursor(False)
                    EnableAbortButton(False)
                    Logger.Log(Logger.LogType.ErrorM, Base.ExtractFileNameFromPath(FitsFilePath) + ": ASTAP solver: solving failed with unknown reason", Nothing)
                    ParentFitsFile.SolveError = "ASTAP solver failed with unknown reason"
                    Return False
                End If

                Dim ReasonForFailure As String = ""
                ' ReasonForFailure starts empty, and some failure paths in the check leave it that
                ' way.
                If Not CheckIniFileToSeeIfSolvingSucceeded(Base.ReplaceFileExtension(FitsFilePath, ".ini"), ReasonForFailure) Then
                    Logger.Log(Logger.LogType.ErrorM, Base.ExtractFileNameFromPath(FitsFilePath) + ": solving failed - " + ReasonForFailure, Nothing)
                    ParentFitsFile.SolveError = "ASTAP Solver failed: " + ReasonForFailure
                    ' Clears the result files beside the image. The .csv has already been moved,
                    ' so only the .wcs and .ini files are normally present.
                    RemoveWcsAndIniFiles(FitsFilePath)
                    EnableAbortButton(False)
                    Base.WaitCursor(False)
                    Return False
                End If
            End Using

            ' The reload makes ParentFitsFile see the keys ASTAP wrote into the file, which the
            ' WCS extraction reads next through GetKeyValue.
            ParentFitsFile.LoadFile(FitsFilePath, False, "", True, False)

            If Not ExtractWCSFromHeaderAndStoreInWCS_HeaderAndInWCSMemoryFile(FitsFilePath) Then
                Logger.Log(Logger.LogType.ErrorM, Base.ExtractFileNameFromPath(FitsFilePath) + ": solving failed - WCS extraction issue", Nothing)
                ParentFitsFile.SolveError = "ASTAP Solver failed: WCS extraction issue"
                Base.WaitCursor(False)
                EnableAbortButton(False)
                Return False
            End If

            ' Marks the image as solved, drops any SOLVER key and writes the in-memory image to
            ' disk. It then deletes the leftover files and reloads, so ParentFitsFile matches what
            ' was written.
            ParentFitsImage.Header.SetKey("PLTSOLVD", "T", "Solved by ASTAP", True, -1)
            ParentFitsImage.Header.RemoveKey("SOLVER")
            Base.FitsImage_WriteImage(PM, ParentFitsImage, 0, Nothing)
            RemoveWcsAndIniFiles(FitsFilePath)
            Base.WaitCursor(False)
            EnableAbortButton(False)
            ParentFitsFile.LoadFile(FitsFilePath, False, "", True, False)

            Return True
        Catch ex As Exception
            ' Any exception, including a failed backup copy or a failed process start, ends here.
            ' The original is not restored on this path.
            Logger.Log(Logger.LogType.ErrorM, Base.ExtractFileNameFromPath(FitsFilePath) + ": exception raised during solving - " + ex.Message, Nothing)
            RemoveWcsAndIniFiles(FitsFilePath)
            EnableAbortButton(False)
            Base.WaitCursor(False)
            Return False
        Finally
            ' Runs on every exit, including the early returns inside the Using block, so the temp
            ' folder never outlives the call. The mutex has already been released by then.
            If My.Computer.FileSystem.DirectoryExists(TempFolder) Then Directory.Delete(TempFolder, True)
            If BlindSolveStarted Then PhotoRT.BlindSolveIsRunning = False
        End Try
    End Function

    ''' <summary>
    ''' Moves the star .csv ASTAP wrote beside the image into the memory folder, replacing an older
    ''' one, where LoadExtractedStars reads it. A missing .csv is left to LoadExtractedStars.
    ''' </summary>
    Private Sub MoveCSVfileToWCSfolder(FitsFilePath As String)
        Try
            Dim MemoryFolder As String = Base.GetMemoryFolderFromFileName(FitsFilePath)
            ' The target name is the image's base name with .csv, in the memory folder, for
            ' example <memory folder>\m31.csv.
            Dim CsvFilePath As String = MemoryFolder + "\" + Base.RemoveFileExtension(Base.ExtractFileNameFromPath(FitsFilePath)) + ".csv"
            Directory.CreateDirectory(MemoryFolder)
            ' File.Move fails when the target exists, so an older .csv is deleted first. Any
            ' failure, including a missing source, is swallowed.
            If File.Exists(CsvFilePath) Then File.Delete(CsvFilePath)
            File.Move(Base.ReplaceFileExtension(FitsFilePath, ".csv"), CsvFilePath)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Renames every file in the old folder whose name starts with "foo" and does not end in .fit.
    ''' Each gets the new image's base name plus its own extension in the new folder; for example,
    ''' foo.ini becomes &lt;new base&gt;.ini. Path.GetExtension keeps the period despite the
    ''' variable's name.
    ''' </summary>
    Private Sub MoveTempFilesToRegularLocation(OldFitsFilePath As String, NewFitsFilePath As String)
        Try
            Dim list As String() = Directory.GetFiles(Base.ExtractPathFromFileName(OldFitsFilePath), "foo*")
            For Each Filename As String In list
                If Not Filename.EndsWith(".fit", StringComparison.OrdinalIgnoreCase) Then
                    Dim ExtensionNoPeriod As String = Path.GetExtension(Filename)
                    Dim BaseFilename As String = Base.RemoveFileExtension(Base.ExtractFileNameFromPath(NewFitsFilePath))
                    Dim NewFileName As String = Path.Combine(Base.ExtractPathFromFileName(NewFitsFilePath), BaseFilename + ExtensionNoPeriod)
                    File.Move(Filename, NewFileName)
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Success depends only on the first line: a value of "F" after the first "=" means failure,
    ''' and anything else means True. For example, a first line ending in "=T" returns True. A
    ''' missing file or a first line with no "=" (index out of range) gives False with FailReason
    ''' unchanged.
    ''' </summary>
    Private Function CheckIniFileToSeeIfSolvingSucceeded(IniFilePath As String, ByRef FailReason As String) As Boolean
        Try
            Dim CMDLINE_FoundCorrectly As Boolean = False
            Using sr As StreamReader = My.Computer.FileSystem.OpenTextFileReader(IniFilePath)
                Dim Line As String = sr.ReadLine
                Dim ResultArr() As String = Line.Split("=")
                If ResultArr(1) = "F" Then
                    ' Was not able to solve the image
                    Line = sr.ReadLine
                    ' On failure the second line must contain CMDLINE. Otherwise FailReason
                    ' becomes "Unknown error", which overwrites the line stored just above.
                    If Line.Contains("CMDLINE") Then
                        CMDLINE_FoundCorrectly = True
                    Else
                        FailReason = Line
                    End If

                    If CMDLINE_FoundCorrectly = False Then
                        FailReason = "Unknown error"
                        Return False
                    End If

                    Try
                        ' Third line: a WARNING line becomes the reason. A DIMENSIONS line makes
                        ' an ERROR or WARNING fourth line the reason; otherwise the call falls
                        ' through to False with the reason unchanged. Any other third line gives
                        ' "Unknown error". String.Contains is case-sensitive here, because Option
                        ' Compare Text does not affect it.
                        Line = sr.ReadLine
                        If Line.Contains("WARNING") Then
                            FailReason = Line
                            Return False
                        Else
                            If Line.Contains("DIMENSIONS") Then
                                Line = sr.ReadLine
                                If Line.Contains("ERROR") OrElse Line.Contains("WARNING") Then
                                    FailReason = Line
                                    Return False
                                End If
                            Else
                                FailReason = "Unknown error"
                                Return False
                            End If
                        End If
                    Catch ex As Exception
                        ' Reached when the file ends early: ReadLine returns Nothing and Contains
                        ' then throws.
                        FailReason = "no reason specified"
                        Return False
                    End Try

                    Return False
                Else
                    ' Everything is ok and the solving was successfull
                End If
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes the .csv, .wcs and .ini files in the image's folder that are named after this
    ''' image.
    ''' </summary>
    Private Sub RemoveWcsAndIniFiles(FitsFilePath As String)
        Try
            Dim CurrentWorkingDirectory As String = IO.Path.GetDirectoryName(FitsFilePath)
            Dim BaseName As String = IO.Path.GetFileNameWithoutExtension(FitsFilePath)
            ' GetFiles with an exact name works as an existence check. Each of the three lists
            ' holds at most that one file, and an empty list deletes nothing.
            Dim UserFiles As String() = Directory.GetFiles(CurrentWorkingDirectory, BaseName + ".csv")
            For Each fileName As String In UserFiles
                File.Delete(fileName)
            Next
            UserFiles = Directory.GetFiles(CurrentWorkingDirectory, BaseName + ".wcs")
            For Each fileName As String In UserFiles
                File.Delete(fileName)
            Next
            UserFiles = Directory.GetFiles(CurrentWorkingDirectory, BaseName + ".ini")
            For Each fileName As String In UserFiles
                File.Delete(fileName)
            Next
        Catch ex As Exception
        End Try
    End Sub

    Private Function ExtractWCSFromHeaderAndStoreInWCS_HeaderAndInWCSMemoryFile(FitsFilePath As String) As Boolean
        Try
            ' Every key must be present and convertible. A missing CDELT1 or CDELT2 makes CDbl
            ' throw, which removes the result files and returns False.
            WCS_header.CD1_1 = ParentFitsFile.GetKeyValue("CD1_1")
            WCS_header.CD1_2 = ParentFitsFile.GetKeyValue("CD1_2")
            WCS_header.CD2_1 = ParentFitsFile.GetKeyValue("CD2_1")
            WCS_header.CD2_2 = ParentFitsFile.GetKeyValue("CD2_2")
            WCS_header.CRPIX1 = ParentFitsFile.GetKeyValue("CRPIX1")
            WCS_header.CRPIX2 = ParentFitsFile.GetKeyValue("CRPIX2")
            WCS_header.CRVAL1 = ParentFitsFile.GetKeyValue("CRVAL1")
            WCS_header.CRVAL2 = ParentFitsFile.GetKeyValue("CRVAL2")
            Dim XPixelSize As Double = CDbl(ParentFitsFile.GetKeyValue("CDELT1"))
            Dim YPixelSize As Double = CDbl(ParentFitsFile.GetKeyValue("CDELT2"))

            Base.WaitForFileSecs(Base.ReplaceFileExtension(FitsFilePath, ".ini"), 8.0)
            Dim MemoryFilePath As String = Base.GetMemoryFolderFromFileName(FitsFilePath)
            Dim FilePathAndName As String = MemoryFilePath + "\" + Base.RemoveFileExtension(Base.ExtractFileNameFromPath(FitsFilePath)) + ".wcs"
            ' Creating the file and disposing the handle at once creates or empties the file and
            ' releases it before the writer reopens it.
            File.Create(FilePathAndName).Dispose()
            Base.Wait(0.5, False)
            ' UTF-8 without a byte-order mark, so the first line reads exactly "ASTAP". Nine lines
            ' follow in a fixed order: solver name, CRPIX1, CRPIX2, CD1_1, CD1_2, CD2_1, CD2_2,
            ' CRVAL1, CRVAL2.
            Dim utf8noBOM As New System. _
                Text.UTF8Encoding(False)
            Using sr As StreamWriter =
                      My.Computer.FileSystem.OpenTextFileWriter(FilePathAndName, False, utf8noBOM)
                sr.WriteLine(Name())
                sr.WriteLine(WCS_header.CRPIX1)
                sr.WriteLine(WCS_header.CRPIX2)
                sr.WriteLine(WCS_header.CD1_1)
                sr.WriteLine(WCS_header.CD1_2)
                sr.WriteLine(WCS_header.CD2_1)
                sr.WriteLine(WCS_header.CD2_2)
                sr.WriteLine(WCS_header.CRVAL1)
                sr.WriteLine(WCS_header.CRVAL2)
            End Using

            ' CDELT is in degrees per pixel, so multiplying by 3600 gives arc seconds; for
            ' example, 0.0005 gives 1.8. With NAXIS1 at 4000, the width is 1.8 / 60 × 4000 = 120
            ' arc minutes.
            XPixelSizeArcSec = Math.Abs(XPixelSize * 60.0 * 60.0)
            ImageSizeWidthArcMin = (XPixelSizeArcSec / 60) * CInt(ParentFitsFile.GetKeyValue("NAXIS1"))
            YPixelSizeArcSec = Math.Abs(YPixelSize * 60.0 * 60.0)
            ImageSizeHeightArcMin = (YPixelSizeArcSec / 60) * CInt(ParentFitsFile.GetKeyValue("NAXIS2"))

            ' Roll is taken from the first CD row. For example, CD1_1 = -0.0005 and CD1_2 = 0 give
            ' atan2(0, 0.0005) = 0, so the roll angle is 180.
            Dim rollrad As Double = Math.Atan2(WCS_header.CD1_2, -WCS_header.CD1_1)
            RollAngleDegrees = (rollrad * 180.0 / Math.PI) + 180.0
            If (RollAngleDegrees < 0.0) Then RollAngleDegrees = 180.0 - RollAngleDegrees

            ' Updates only the in-memory header. Solve writes the image to disk later, after
            ' setting PLTSOLVD.
            ReWriteFitsImageWithHeaderContainingWCS_Solution(True)

            Return True
        Catch ex As Exception
            RemoveWcsAndIniFiles(FitsFilePath)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Checks only that the configured file name is astap.exe (case-insensitive) and that its
    ''' folder exists, not that the executable itself exists.
    ''' </summary>
    Function IsASTAPInstalled() As Boolean
        Try
            Dim EXEfilename As String = Base.ExtractFileNameFromPath(PM.MainLevel.ASTAPinstallPath)
            If EXEfilename <> "astap.exe" Then Return False
            Dim EXEstoragePath As String = Base.ExtractPathFromFileName(PM.MainLevel.ASTAPinstallPath)
            If Not Directory.Exists(EXEstoragePath) Then Return False
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Overrides Function LoadExtractedStars() As Boolean
        Try

            ' A list that is already filled is kept, so the .csv is read at most once per list.
            If ParentFitsFile.ListOfExtractedStars.Count > 0 Then Return True

            ' ASTAP writes the Details to a CSV file in the memory folder... read and delete the csv file
            Dim CsvFilename As String = Base.RemoveFileExtension(Base.ExtractFileNameFromPath(ParentFitsFile.FileName)) + ".csv"
            Dim CsvFilePath As String = Base.GetMemoryFolderFromFileName(ParentFitsFile.FileName) + "\" + CsvFilename

            ' A missing .csv makes the parser throw, so the call logs the failure and returns
            ' False.
            Using MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(CsvFilePath)
            MyReader.Delimiters = New String() {","}
            MyReader.TextFieldType = FileIO.FieldType.Delimited

            MyReader.ReadLine() ' This should skip the column titles

            ParentFitsFile.ListOfExtractedStars.Clear()

            While Not (MyReader.EndOfData)
                Dim NewStar As New FitsFile.PhoransoStar
                Dim ReadStarLine() As String = MyReader.ReadFields()
                ' Nine fields occur when the RA and Dec were written with commas as decimal marks,
                ' which splits each into two fields. Fields 5 and 6 are rejoined as RA, and 7 and
                ' 8 as Dec; for example, 123,456,-12,5 becomes RA 123.456 and Dec -12.5.
                Select Case ReadStarLine.Length
                    Case 9
                        ReadStarLine(5) += "." + ReadStarLine(6)
                        ReadStarLine(6) = ReadStarLine(7) + "." + ReadStarLine(8)
                End Select

                NewStar.X = CDbl(ReadStarLine(0))
                NewStar.Y = CDbl(ReadStarLine(1))
                NewStar.RAd = CDbl(ReadStarLine(5))
                NewStar.DEd = CDbl(ReadStarLine(6))
                ' ASTAP seems to give HFD in pixel values - don't know if that's always the same ... ImageScale()
                NewStar.HFD = CDbl(ReadStarLine(2)) * ImageScaleArcSec()
                NewStar.snr = CInt(ReadStarLine(3))
                NewStar.flux = CInt(ReadStarLine(4))
                ' ASTAP FWHM seems not to be reliable
                NewStar.FWHM = -1
                ParentFitsFile.ListOfExtractedStars.Add(NewStar)
            End While

            MyReader.Close()
            End Using

            ' The .csv is deleted once read, so only the filled list remains.
            File.Delete(CsvFilePath)

            ' An empty .csv falls back to the separate extractor, and both that step and loading
            ' its output must succeed.
            If ParentFitsFile.ListOfExtractedStars.Count = 0 Then
                Dim Success = ParentFitsFile.PExtractStars
                Success = Success AndAlso ParentFitsFile.PopulateListOfExtractedStarsFromPExtractorFile()
                If Success = False Then Return False
            End If

            ' Matching and FWHM run only after the list is filled, from either source.
            ' ExtractedStarsLoaded is set only on this path.
            ParentFitsFile.BuildListOfMatchedStars(PM)
            ' Star load was OK if we got to this point.
            ParentFitsFile.CalculateStarsAndImageFWHM()
            ExtractedStarsLoaded = True
            Return True
        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "Loading of extracted ASTAP stars failed", Nothing)
            Return False
        End Try
    End Function

    Private Sub SolvingCompletedCallback(ByVal sender As Object, e As System.EventArgs) Handles SolvingProcess.Exited
        ' Runs when the process exits, for any reason, and ends Solve's wait loop.
        SolvingCompleted = True
    End Sub

    ' Writes WCS_header values to the Fits image header
    Private Sub ReWriteFitsImageWithHeaderContainingWCS_Solution(Optional InMemoryOnly As Boolean = False)
        Try
            ParentFitsImage.Header.SetKey("CRPIX1", WCS_header.CRPIX1.ToString, True, -1)
            ParentFitsImage.Header.SetKey("CRPIX2", WCS_header.CRPIX2.ToString, True, -1)
            ParentFitsImage.Header.SetKey("CD1_1", WCS_header.CD1_1.ToString, True, -1)
            ParentFitsImage.Header.SetKey("CD1_2", WCS_header.CD1_2.ToString, True, -1)
            ParentFitsImage.Header.SetKey("CD2_1", WCS_header.CD2_1.ToString, True, -1)
            ParentFitsImage.Header.SetKey("CD2_2", WCS_header.CD2_2.ToString, True, -1)
            ParentFitsImage.Header.SetKey("CRVAL1", WCS_header.CRVAL1.ToString, True, -1)
            ParentFitsImage.Header.SetKey("CRVAL2", WCS_header.CRVAL2.ToString, True, -1)

            If InMemoryOnly = False Then Base.FitsImage_WriteImage(PM, ParentFitsImage, 0, Nothing)

        Catch ex As Exception
        End Try
    End Sub

End Class
