Option Compare Text

Imports System.Globalization
Imports System.IO
Imports PhotoRT.HiddenDesktopRunner
Imports PhotoRT.Base

''' <summary>
''' Solves by running the external PlateSolve3 executable with the image centre and field size,
''' then reading its text result back into PS3result and the FITS header.
''' </summary>
Public Class PlateSolve3Solver
    Inherits AstrometricSolverBase


    'Private References


    Private Logger As New Logger


    'Constructors
    Public Sub New(mPM As PersistentMemory)
        MyBase.New(mPM)
    End Sub


    Public Overrides Function Name() As String
        Return "PlateSolve3"
    End Function

    ''' <summary>
    ''' Checks only the file on disk: it exists, ends in .exe, its name starts with PlateSolve3,
    ''' and it starts with "MZ". The program is never launched.
    ''' </summary>
    Public Overrides Function Connect(Optional DeleteResultsFile As Boolean = True) As Boolean
        Try

            ' Verify the file exists
            If Not IO.File.Exists(PM.MainLevel.PlateSolve3installPath) Then Return False

            ' Check file extension
            Dim extension As String = IO.Path.GetExtension(PM.MainLevel.PlateSolve3installPath)
            If Not String.Equals(extension, ".exe", StringComparison.OrdinalIgnoreCase) Then Return False

            ' Check file name
            Dim fileName As String = IO.Path.GetFileName(PM.MainLevel.PlateSolve3installPath)
            If Not fileName.StartsWith("PlateSolve3", StringComparison.OrdinalIgnoreCase) Then Return False

            ' Optional: Check if the file has a valid PE header
            Try
                ' Upper bound 1, so this holds two bytes.
                Dim headerBytes(1) As Byte
                Using fs As New FileStream(PM.MainLevel.PlateSolve3installPath, FileMode.Open, FileAccess.Read)
                    ' A file shorter than two bytes leaves zeros in the array, which fails the
                    ' check below.
                    fs.Read(headerBytes, 0, 2)
                End Using
                If headerBytes(0) <> &H4D OrElse headerBytes(1) <> &H5A Then ' "MZ" header check
                    Return False
                End If
            Catch
                Return False
            End Try

            ' If all checks pass, return True
            ' A proper test should also be done to determine PS3 version and proper connection to it's database
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Overrides Function VersionNbr() As String
        Try
            If Connect() Then
                ' The version is a fixed string and is not read from the executable.
                Return "3.82 (required)"
            Else
                Return "--"
            End If
        Catch ex As Exception
            Return "Failed to connect"
        End Try
    End Function

    Public Overrides Function SupportsBlindSolving() As Boolean
        Return True
    End Function

    Public Overrides Function Solve(mParentFitsFile As FitsFile, mFitsImage As MyFITS.FITSImage, RAhours As Double, DECdegrees As Double) As Boolean
        Dim TargetFileName As String = mParentFitsFile.FileName

        Try

            DebugLogger.DebugLog_Add(GMN("Solve"), "in")

            ' First do base class solve
            Dim cont As Boolean = MyBase.Solve(mParentFitsFile, mFitsImage, RAhours, DECdegrees)
            If Not cont Then
                DebugLogger.DebugLog_Add(GMN("Solve"), "My.Base solve fails")
                Return False
            End If
            ParentFitsFile = mParentFitsFile
            WaitCursor(True)

            'Convert params to solver parameets found in FITS file
            Dim RAdegrees As Double = RAhours * 15.0
            Dim DEdegrees As Double = DECdegrees

            Dim ImageWidth_arcmin As Double
            Dim ImageHeight_arcmin As Double

            Dim pixel_size_arcsec As Double = ImageScaleArcSec()
            ' Pixels × arcsec/pixel / 60, for example 4096 × 1.2 / 60 = 81.92 arcmin.
            ImageWidth_arcmin = mFitsImage.Width * pixel_size_arcsec / 60.0 ' in arcminutes
            ImageHeight_arcmin = mFitsImage.Height * pixel_size_arcsec / 60.0

            ' Serialises solves across all processes that open this mutex name. Using releases
            ' it on every Return and on exceptions.
            Using SolvingLock = New CrossProcessMutex("Phoranso_PS3_Solve", -1) 'wait until no other thread is performing a Solve
                DebugLogger.DebugLog_Add(GMN("Solve"), "Entering RunPS3BatchScript")
                Dim success As Boolean = RunPlateSolve3BatchScript(RAdegrees, DEdegrees, ImageWidth_arcmin, ImageHeight_arcmin)
                DebugLogger.DebugLog_Add(GMN("Solve"), "RunPSBatchScript : " & success.ToString)

                If success Then
                    ParentFitsImage.Header.SetKey("PLTSOLVD", "T", "Solved by PlateSolve3", True, -1)
                    ParentFitsImage.Header.RemoveKey("SOLVER")
                    FitsImage_WriteImage(PM, ParentFitsImage, 0, Nothing)
                    WaitCursor(False)
                    EnableAbortButton(False)
                    ' Must follow FitsImage_WriteImage, because LoadFile reloads from disk and
                    ' would otherwise lose PLTSOLVD and keep SOLVER.
                    ParentFitsFile.LoadFile(TargetFileName, False, "", True, False)
                    DebugLogger.DebugLog_Add(GMN("Solve"), "success")
                    DebugLogger.DebugLog_Add(GMN("Solve"), "out")
                    Return True
                Else
                    WaitCursor(False)
                    EnableAbortButton(False)
                    Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(TargetFileName) & ": PlateSolve3 solver: solving failed with unknown reason", Nothing)

                    ParentFitsFile.SolveError = "PlateSolve3 solver failed with unknown reason"
                    DebugLogger.DebugLog_Add(GMN("Solve"), "failure")
                    DebugLogger.DebugLog_Add(GMN("Solve"), "out")
                    Return False
                End If
            End Using

        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(TargetFileName) & ": exception raised during solving - " & ex.Message, Nothing)
            EnableAbortButton(False)

            DebugLogger.DebugLog_Add(GMN("Solve"), "out + ex: " & ex.Message)
            WaitCursor(False)
            Return False
        End Try

    End Function

    Public Function RunPlateSolve3BatchScript(RA_deg As Double, DEC_deg As Double,
                                              ImageWidth_arcmin As Double, ImageHeight_arcmin As Double) As Boolean
        Try

            'This routine runs PlateSolve3 on the parent FITS file (all data inserted as function parameters)
            'and reads the output into the PS3result structure of the parent FITS file

            DebugLogger.DebugLog_Add(GMN("RunPlateSolve3BatchScript"), "in")

            Dim InputFITSFilePath As String = ParentFitsFile.FileName
            Dim inputPath As String = PM.MainLevel.PlateSolve3installPath
            Dim RArad As Double = DegreesToRadians(RA_deg)
            Dim DECrad As Double = DegreesToRadians(DEC_deg)
            ' Arcminutes to degrees to radians: 81.92 arcmin = 1.3653° ≈ 0.02383 rad.
            Dim ImageWidthrad As Double = DegreesToRadians(ImageWidth_arcmin / 60.0)
            Dim ImageHeightrad As Double = DegreesToRadians(ImageHeight_arcmin / 60.0)

            'Confirm the PlateSolve3 executable exists
            If Not File.Exists(inputPath) Then Return False

            'The output file for PlateSolve3 has an altered path defined by this substitution
            Dim outputFilePath As String = ReplaceFileExtension(InputFITSFilePath, "_PS3.txt")

            'Delete the file in case it already exists
            Try
                ' Removes a stale result so an earlier run cannot be read as this one.
                ' File.Delete does not throw for a missing file.
                File.Delete(outputFilePath)
            Catch ex As Exception

            End Try

            ' InvariantCulture keeps a decimal point regardless of locale. The path is quoted
            ' so spaces survive. Argument order is path, RA, Dec, width, height, all angles in
            ' radians.
            Dim sArguments As String = String.Format(CultureInfo.InvariantCulture, """{0}"" {1} {2} {3} {4}", InputFITSFilePath, RArad, DECrad, ImageWidthrad, ImageHeightrad)

            ' The working directory is the folder of the FITS file
            Dim filePath As String = System.IO.Path.GetDirectoryName(InputFITSFilePath)

            'adjust max solve time by first giving out a timeout passed to HiddenDesktopRunner
            Dim MaxWaitTimeOrAbortCheck As Integer = 500 'milliseconds
            Try
                ' PlateSolve3 running with or without flashing terminals
                Dim showterminals As Boolean = PM.MainLevel.RunPlateSolve3Visible
                Dim timeout As Integer = MaxSolveTime
                ' Limits of 10 or less are replaced by 40.
                If (timeout <= 10) Then
                    timeout = 40
                End If
                If showterminals Then
                    Return RunPlateSolve3BatchScript_flashes(RA_deg, DEC_deg, ImageWidth_arcmin, ImageHeight_arcmin)
                Else
                    ' With an ID card form, the runner rechecks AbortButtonClicked every
                    ' MaxWaitTimeOrAbortCheck milliseconds and signals abort with
                    ' OperationCanceledException.
                    If IsSomething(ParentFitsFile.ParentIDCardForm) Then
                        'This particular waiting method allows the Abort Button to work
                        ' This test looks at the value of the "AbortButtonClicked" to know when to stop waiting for output results
                        HiddenDesktopRunner.RunExeHiddenWithAbortAndTimeout(inputPath, sArguments, filePath,
                            timeout, MaxWaitTimeOrAbortCheck,
                            ParentFitsFile.ParentIDCardForm.AbortButtonClicked)
                    Else
                        'This waiting method does not check the Abort button status
                        HiddenDesktopRunner.RunExeHiddenWithTimeout(inputPath, sArguments, filePath, timeout)
                    End If
                End If
            Catch ex As TimeoutException
                ' TimeoutException and OperationCanceledException must stay ahead of the
                ' general Exception catch, or they would never be reached.
                ErrorMessage = "PlateSolve3 timeout reached"
                ParentFitsFile.SolveError = ErrorMessage
                DebugLogger.DebugLog_Add(GMN("RunPlateSolve3BatchScript"), "out + ex: PlateSolve3 timeout reached")
                Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(ParentFitsFile.FileName) & ": PlateSolve3 timeout reached", Nothing)
                WaitCursor(False)
                Return False
            Catch ex As OperationCanceledException
                DebugLogger.DebugLog_Add(GMN("RunPlateSolve3BatchScript"), "out + ex: PlateSolve3 operation canceled")
                EnableAbortButton(False)
                ' Only the abort path clears BlindSolveIsRunning here; timeouts and other
                ' failures leave it unchanged.
                My.Forms.PhotoRT.BlindSolveIsRunning = False
                ErrorMessage = "PlateSolve3 Solve aborted by user"
                ParentFitsFile.SolveError = ErrorMessage
                Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(ParentFitsFile.FileName) & ": PlateSolve3 Solve aborted by user", Nothing)
                WaitCursor(False)
                Return False
            Catch ex As Exception
                DebugLogger.DebugLog_Add(GMN("RunPlateSolve3BatchScript"), "out + ex: PlateSolve3 : " & ex.Message)
                ErrorMessage = "PlateSolve3 failed - no reason given"
                ParentFitsFile.SolveError = ErrorMessage
                Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(ParentFitsFile.FileName) & ": PlateSolve3 failed - no reason given", Nothing)
                WaitCursor(False)
                Return False
            End Try

            DebugLogger.DebugLog_Add(GMN("RunPlateSolve3BatchScript"), "Entering ReadResult")
            ' ReadResult returns True only when the output file gives the solved centre; a
            ' missing file, a first line other than "true" or a read error give False.
            Dim success As Boolean = ReadResult(outputFilePath)
            DebugLogger.DebugLog_Add(GMN("RunPlateSolve3BatchScript"), "ReadResult : " & success.ToString)

            If success Then
                ' CRVAL1/CRVAL2 receive the solved centre in degrees before the image is
                ' rewritten.
                ParentFitsFile.UpdateKeyValue("CRVAL1", ParentFitsFile.PS3result.RaSolved_deg, "Updated by Phoranso")
                ParentFitsFile.UpdateKeyValue("CRVAL2", ParentFitsFile.PS3result.DecSolved_deg, "Updated by Phoranso")
                FitsImage_WriteImage(PM, ParentFitsFile.MyFitsImage, 0, ParentFitsFile.MyFitsImage.FullFileName)
                DebugLogger.DebugLog_Add(GMN("RunPlateSolve3BatchScript"), "FitsImage written")

                ' Failures while moving are swallowed so a successful solve still returns
                ' True. The _PS3.txt then stays beside the FITS file.
                Try
                    'If we have a success in the solve then we move the solution file into the memory directory
                    'and therefore avoid having to do another solve primitive to load it.
                    Dim memoryFolder As String = GetMemoryFolderFromFileName(InputFITSFilePath)
                    Dim solutionfileName As String = memoryFolder & "\" & RemoveFileExtension(ExtractFileNameFromPath(InputFITSFilePath)) & ".wcs"

                    ' File.Move throws if the destination exists, so any earlier .wcs is
                    ' deleted first.
                    If File.Exists(solutionfileName) Then File.Delete(solutionfileName)
                    Dim subdirPath As String = Path.GetDirectoryName(solutionfileName)
                    If Not Directory.Exists(subdirPath) Then
                        Directory.CreateDirectory(subdirPath)
                    End If
                    File.Move(outputFilePath, solutionfileName)
                    DebugLogger.DebugLog_Add(GMN("RunPlateSolve3BatchScript"), "File Move completed")

                Catch
                End Try

            End If
            DebugLogger.DebugLog_Add(GMN("RunPlateSolve3BatchScript"), "out")
            Return success

        Catch ex As Exception
            DebugLogger.DebugLog_Add(GMN("RunPlateSolve3BatchScript"), "out + ex: " & ex.Message)
            Return False
        End Try
    End Function ' RunBatchScript

    Public Function RunPlateSolve3BatchScript_flashes(RA_deg As Double, DEC_deg As Double, ImageWidth_arcmin As Double, ImageHeight_arcmin As Double) As Boolean
        'Variant run plateSolve3 with flashing terminals but a more accurate end loop timer to end the session
        Try

            'This routine runs PlateSolve3 on the parent FITS file (all data inserted as function parameters)
            'and reads the output into the PS3result structure of the parent FITS file

            Dim InputFITSFilePath As String = ParentFitsFile.FileName
            Dim inputPath As String = PM.MainLevel.PlateSolve3installPath
            Dim RArad As Double = DegreesToRadians(RA_deg)
            Dim DECrad As Double = DegreesToRadians(DEC_deg)
            Dim ImageWidthrad As Double = DegreesToRadians(ImageWidth_arcmin / 60.0)
            Dim ImageHeightrad As Double = DegreesToRadians(ImageHeight_arcmin / 60.0)

            'Confirm the PlateSolve3 executable exists
            If Not File.Exists(inputPath) Then Return False

            'The output file for PlateSolve3 has this substitution
            Dim outputFilePath As String = ReplaceFileExtension(InputFITSFilePath, "_PS3.txt")

            'Delete the file in case it already exists
            Try
                File.Delete(outputFilePath)
            Catch ex As Exception

            End Try

            Dim sArguments As String = String.Format(CultureInfo.InvariantCulture, """{0}"" {1} {2} {3} {4}", InputFITSFilePath, RArad, DECrad, ImageWidthrad, ImageHeightrad)

            'Prepare to run in hidden window...borrow a pattern from HidenDesktopRunner and its related class
            Dim startInfo As New ProcessStartInfo
            startInfo.FileName = inputPath
            startInfo.Arguments = sArguments
            startInfo.UseShellExecute = False
            startInfo.CreateNoWindow = True
            startInfo.WindowStyle = ProcessWindowStyle.Hidden
            ' The working directory is the folder of the FITS file
            startInfo.WorkingDirectory = System.IO.Path.GetDirectoryName(InputFITSFilePath)

            Dim LoopTimer As LoopTimer = New LoopTimer
            Dim ProcessKiller = New LowLevelProcessKiller

            'We set a LoopTimer and exit the waiting for a result with a Max solve time
            'or when the Abort button is clicked
            Dim timeout As Integer = MaxSolveTime
            If (timeout <= 10) Then
                timeout = 40
            End If
            ' Started before the process launches, so start-up time counts against the limit.
            LoopTimer.TimerStart(timeout)
            ' Reset before Start so a flag left True by an earlier run cannot end this wait at
            ' once.
            SolvingCompleted = False
            ' Assigning to the WithEvents field is what connects the Handles clause of
            ' SolvingCompletedCallback; a Process held only in a local variable would never
            ' set SolvingCompleted.
            SolvingProcess = New Process
            SolvingProcess.StartInfo = startInfo
            ' Without EnableRaisingEvents the Exited event is never raised, so the wait loop
            ' below would only end on timeout or abort.
            SolvingProcess.EnableRaisingEvents = True 'Allows us to intercept when process exits freeing the wait loop.
            SolvingProcess.Start()

            'The Exited event handler sets the solving complete flag
            If IsSomething(ParentFitsFile.ParentIDCardForm) Then
                ' Ends on process exit, timer expiry or Abort. The abort flag is only checked
                ' between waits.
                While Not SolvingCompleted AndAlso LoopTimer.TimerActive AndAlso Not ParentFitsFile.ParentIDCardForm.AbortButtonClicked
                    Wait(0.1, False)
                End While
            Else
                While Not SolvingCompleted AndAlso LoopTimer.TimerActive
                    Wait(0.1, False)
                End While
            End If

            'The loop was exited by either a successful solve, an abort button click event, or maximum time was exceeded

            'Check for time exceeded
            If Not LoopTimer.TimerActive Then
                ProcessKiller.KillProcessById(SolvingProcess.Id)
                EnableAbortButton(False)
                My.Forms.PhotoRT.BlindSolveIsRunning = False
                ParentFitsFile.SolveError = "Max Solve time has expired"
                WaitCursor(False)
                Return False
            End If

            'Now test for an abort request
            If IsSomething(ParentFitsFile.ParentIDCardForm) Then
                If ParentFitsFile.ParentIDCardForm.AbortButtonClicked Then
                    ProcessKiller.KillProcessById(SolvingProcess.Id)
                    LoopTimer.TimerStop()
                    EnableAbortButton(False)
                    My.Forms.PhotoRT.BlindSolveIsRunning = False
                    ErrorMessage = "PlateSolve3 Blind Solve aborted by user"
                    ParentFitsFile.SolveError = ErrorMessage
                    Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(ParentFitsFile.FileName) & ": PlateSolve3 Blind Solve aborted by user", Nothing)
                    WaitCursor(False)
                    Return False
                End If
            End If

            'else the process has exited ...stop the timer and read the result
            Try
                LoopTimer.TimerStop()
            Catch ex As Exception

            End Try

            Dim ret As Boolean = ReadResult(outputFilePath)

            If ret Then
                ParentFitsFile.UpdateKeyValue("CRVAL1", ParentFitsFile.PS3result.RaSolved_deg, "Updated by Phoranso")
                ParentFitsFile.UpdateKeyValue("CRVAL2", ParentFitsFile.PS3result.DecSolved_deg, "Updated by Phoranso")
                FitsImage_WriteImage(PM, ParentFitsFile.MyFitsImage, 0, ParentFitsFile.MyFitsImage.FullFileName)
            End If

            'always remove the memory file that PS3 creates
            Try
                ' Unlike the hidden path, this variant deletes the result text and keeps no
                ' .wcs copy.
                File.Delete(outputFilePath)

            Catch
            End Try

            Return ret

        Catch ex As Exception
            Return False
        End Try
    End Function 'Run batch script (flashing...original way)

    Private Sub SolvingCompletedCallback(sender As Object, e As EventArgs) Handles SolvingProcess.Exited
        SolvingCompleted = True
    End Sub
    ''' <summary>
    ''' Set from the Exited event, which runs on a different thread from the polling loop that
    ''' reads it.
    ''' </summary>
    Private SolvingCompleted As Boolean = False

    Private WithEvents SolvingProcess As Process 'This handles the scinario where the process timed out or exited.

    Public Overrides Function ReadResult(outputFilePath As String) As Boolean
        Try

            Dim result = ParentFitsFile.PS3result
            ' Writing the local back to PS3result at the end is skipped on the early False
            ' return and on exceptions.
            result.Success = False ' Initialize to false to handle cases where reading fails
            If File.Exists(outputFilePath) Then

                Using reader As New StreamReader(outputFilePath)
                    Dim line As String
                    Dim lineNumber As Integer = 0
                    line = reader.ReadLine()

                    While line IsNot Nothing
                        If lineNumber = 0 Then
                            If line.ToLower <> "true" Then
                                Return False
                            End If
                        End If

                        ' Splitting the line into values
                        Dim values As String() = line.Split(","c)

                        ' Processing based on line number
                        If lineNumber = 1 Then
                            If values.Length >= 2 Then
                                'These are the coordinates of the image center in radians
                                Dim c1 As Double = Double.Parse(values(0), CultureInfo.InvariantCulture)
                                Dim c2 As Double = Double.Parse(values(1), CultureInfo.InvariantCulture)
                                result.Success = True
                                result.RaSolved_deg = RadiansToDegrees(c1) ' The results need to be converted to degrees
                                result.DecSolved_deg = RadiansToDegrees(c2)
                            End If
                        End If

                        If lineNumber = 2 Then
                            If values.Length >= 2 Then
                                'These are the pixel scale and orientation angle
                                result.PixScale_arcsec_per_pixel = 206264.8 / Double.Parse(values(0), CultureInfo.InvariantCulture)
                                ParentFitsFile.Solver.XPixelSizeArcSec = result.PixScale_arcsec_per_pixel 'assume the same for now
                                ParentFitsFile.Solver.YPixelSizeArcSec = result.PixScale_arcsec_per_pixel 'assume the same for now
                                Dim NAXIS1 As Integer
                                Dim NAXIS2 As Integer
                                ParentFitsFile.NAXIS1(NAXIS1)
                                ParentFitsFile.NAXIS2(NAXIS2)
                                ' Both pixel sizes are set to the same value just above, so
                                ' crossing X with NAXIS2 and Y with NAXIS1 gives the same
                                ' result. For example, 1.2 arcsec × 3000 px / 60 = 60 arcmin.
                                ParentFitsFile.Solver.ImageSizeHeightArcMin = ParentFitsFile.Solver.XPixelSizeArcSec * NAXIS2 / 60
                                ParentFitsFile.Solver.ImageSizeWidthArcMin = ParentFitsFile.Solver.YPixelSizeArcSec * NAXIS1 / 60
                                result.PositionAngle_deg = Double.Parse(values(1), CultureInfo.InvariantCulture)
                                'Convert the rotation to the Phoranso reference system
                                result.PositionAngle_deg = ConvertRotationAnglePlateSolve3ToPhoransoReferenceSystem(result.PositionAngle_deg) Mod 360.0
                                'Set Phoranso rotation angle from solver
                                ParentFitsFile.Solver.RollAngleDegrees = result.PositionAngle_deg
                            End If
                        End If
                        lineNumber += 1
                        line = reader.ReadLine()

                    End While
                End Using

            End If
            ParentFitsFile.PS3result = result
            Return result.Success

        Catch ex As Exception

            Return False
        End Try
    End Function

    Public Overrides Function LoadExtractedStars() As Boolean
        Try
            'if our image already has a star extraction then nothing further needed
            If ParentFitsFile.ListOfExtractedStars.Count > 0 Then
                Return True
            Else
                Dim VS As VirtualSolver = New VirtualSolver(PM, ParentFitsFile)
                VS.ParentFitsImage = ParentFitsFile.MyFitsImage
                ParentFitsFile.ListOfExtractedStars.Clear()
                ' AndAlso stops at the first failure. RA/Dec need the loaded stars, and
                ' matching below needs RA/Dec.
                Dim result As Boolean = ParentFitsFile.PExtractStars()
                result = result AndAlso VS.LoadExtractedStars()
                result = result AndAlso ComputeRaDecOfExtractedStars(PM)
                If Not result Then Return False
                ParentFitsFile.BuildListOfMatchedStars(PM)
                ParentFitsFile.CalculateStarsAndImageFWHM()
                ExtractedStarsLoaded = True
                Return result
            End If

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Shadows hides the base member instead of overriding it, so a call made through an
    ''' AstrometricSolverBase reference runs the base version, not this one.
    ''' </summary>
    Public Overridable Shadows Function ComputeRaDecOfExtractedStars(PM As PersistentMemory) As Boolean
        Try
            Dim NAXIS1 As Integer
            Dim NAXIS2 As Integer
            ParentFitsFile.NAXIS1(NAXIS1)
            ParentFitsFile.NAXIS2(NAXIS2)
            ' Uses floating division, so odd sizes keep the half pixel, for example 4095 / 2.0
            ' = 2047.5.
            Dim centerX = NAXIS1 / 2.0
            Dim centerY = NAXIS2 / 2.0

            ' Each iteration writes only its own star and only reads PS3result. An exception
            ' inside the body surfaces as an AggregateException and returns False, and by then
            ' some stars may already be updated.
            Parallel.ForEach(ParentFitsFile.ListOfExtractedStars, Sub(mStar As FitsFile.PhoransoStar)
                                                                      'first compute the Ra/Dec of each extracted star using the image center as reference
                                                                      Dim newPos = XYToRaDecUsingPicScaleAndRotAngle(mStar.X, mStar.Y, centerX, centerY,
                                                    ParentFitsFile.PS3result.RaSolved_deg,
                                                    ParentFitsFile.PS3result.DecSolved_deg,
                                                    ParentFitsFile.PS3result.PixScale_arcsec_per_pixel,
                                                    ParentFitsFile.PS3result.PositionAngle_deg)

                                                                      mStar.RAd = newPos.Item1
                                                                      mStar.DEd = newPos.Item2
                                                                  End Sub)

            Return True

        Catch ex As Exception
            Return False
        End Try


    End Function




End Class
