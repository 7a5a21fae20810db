' Runs an external 32-bit helper program to connect to PinPoint and to plate-solve a FITS image,
' talking to it only through command-line arguments, the process Exited event and a text result
' file in the FITS file's directory. Connect, SolveAllSky and SolveRegular each follow the same
' pattern: take a named cross-process mutex, start a fresh helper process, poll a completion flag
' against a LoopTimer, kill the helper on timeout, then read and delete the result file. Solve
' chooses between the blind (all-sky) path and the regular path, and feeds a successful blind
' result back in as the starting coordinates for another pass. With Option Compare Text, the = and
' <> string comparisons in this class ignore case, so "solved" would also match "Solved".
Option Compare Text

Imports System.IO

Public Class PinPoint32bitSolver
    Inherits AstrometricSolverBase

    ''' <summary>
    ''' Cached connection state, so Connect returns at once after its first success. Init reports it
    ''' to the caller, and VersionNbr clears it to make the helper run again.
    ''' </summary>
    Private IsConnected As Boolean = False
    Private Logger As New Logger
    Private PM As PersistentMemory
    ''' <summary>
    ''' Cleared before every helper start and set only by SolvingCompletedCallback. The polling
    ''' loops read it to see that the helper has exited.
    ''' </summary>
    Private SolvingCompleted As Boolean = False
    ''' <summary>
    ''' Because the field is WithEvents, assigning a new Process to it moves the Handles
    ''' SolvingProcess.Exited binding to that instance, so each run's exit reaches
    ''' SolvingCompletedCallback.
    ''' </summary>
    Private WithEvents SolvingProcess As New Process

    ''' <summary>
    ''' Binds the solver to an existing FITS file. The result-file path and the helper arguments are
    ''' built from that file's name.
    ''' </summary>
    Public Sub New(ParentFitsFile As FitsFile, mPM As PersistentMemory)
        MyBase.New(mPM, ParentFitsFile)
        PM = mPM
    End Sub

    ''' <summary>
    ''' Used when there is no image to solve. The placeholder file exists only to give
    ''' ParentFitsFile a name in the documents folder, so Path.GetDirectoryName has a folder for the
    ''' result file and Connect has a path to pass.
    ''' </summary>
    Public Sub New(mPM As PersistentMemory)
        MyBase.New(mPM)
        Dim PlaceholderFitsFile As New FitsFile(True) With {.FileName = PhotoRT.DocumentsFolder & "\foo.txt"}
        MyBase.SetFitsFile(PlaceholderFitsFile)
        PM = mPM
    End Sub

    Public Overrides Function Name() As String
        Name = "PinPoint 32-bit"
    End Function

    ''' <summary>
    ''' Starts the helper with the Connect command and waits for it to exit, within a LoopTimer
    ''' limit of 10. The connection counts as made only if a result file exists and each line it
    ''' contains has "Connected" in it.
    ''' </summary>
    Public Overrides Function Connect(Optional DeleteResultsFile As Boolean = True) As Boolean
        Try
            If IsConnected Then Return True
            ' The named mutex serialises connection attempts across processes, because every
            ' helper run writes to the same result-file name.
            Using CrossProcMutex As New CrossProcessMutex("Phoranso_PP32_Connect")
                Dim LT As New LoopTimer
                LT.TimerStart(10)
                Dim StartInfo As New ProcessStartInfo
                Dim ApplicationInstallFolder As String = AppDomain.CurrentDomain.BaseDirectory
                StartInfo.FileName = ApplicationInstallFolder & "PhoransoPP32.exe"
                ' Produces two quoted arguments, for example "Connect" "C:\Data\img.fit".
                StartInfo.Arguments = """" & "Connect" & """" & " " & """" & ParentFitsFile.FileName & """"
                SolvingCompleted = False
                ' The previous process object is disposed and replaced, because a Process that has
                ' already run cannot be started again with new StartInfo.
                SolvingProcess.Dispose()
                SolvingProcess = New Process()
                SolvingProcess.StartInfo = StartInfo
                ' Without this, Exited is never raised, SolvingCompleted stays False and the loop
                ' below always runs until the timer expires.
                SolvingProcess.EnableRaisingEvents = True
                SolvingProcess.Start()
                Do Until SolvingCompleted = True OrElse Not LT.TimerActive()
                    Wait(0.1)
                Loop
                ' An expired timer means the helper did not exit in time. It is killed so a hung
                ' helper does not hold PinPoint.
                If Not LT.TimerActive Then
                    SolvingProcess.Kill()
                    Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(ParentFitsFile.FileName) & ": PinPoint 32-bit connection failed")
                    Return False
                End If
                LT.TimerStop()
                ' The same path is rebuilt in VersionNbr, SolveAllSky and SolveRegular. All four
                ' must agree, or the reader will not find what the helper wrote.
                Dim PinPointResultFile As String = Path.GetDirectoryName(ParentFitsFile.FileName) & "\" & "PinPoint32result.txt"  'Had to put the result file in Phoranso's FITS directory because of problem with access rights
                If File.Exists(PinPointResultFile) Then
                    Try
                        Using sR As StreamReader = New StreamReader(PinPointResultFile)
                            Do While Not sR.EndOfStream
                                Dim Line As String = sR.ReadLine()
                                ' Returning here leaves the result file on disk and IsConnected
                                ' False.
                                If Not Line.Contains("Connected") Then Return False
                            Loop
                        End Using
                        ' VersionNbr passes False so that the file survives for it to read the
                        ' version text.
                        If DeleteResultsFile Then File.Delete(PinPointResultFile)  'EndWith deleting of file
                    Catch ex As Exception
                        Return False
                    End Try
                Else
                    Return False
                End If
                IsConnected = True
            End Using
            Return True
        Catch ex As Exception
            ' A user-facing message is set only outside batch mode. The log entry is written in
            ' both cases.
            If Not PhotoRT.BatchMode Then ErrorMessage = "Phoranso can not start PinPoint v6"
            Logger.Log(Logger.LogType.ErrorM, "PinPoint v6 connection failed. Make sure you have PinPoint v6 installed: " & ex.Message)
            Return False
        End Try
    End Function

    Public Overrides Function VersionNbr() As String
        ' Cleared so that Connect runs the helper again even on a connected instance, writing
        ' the result file the version is read from.
        IsConnected = False
        ' Connect(False) keeps the result file in place, so the lines checked by Connect can be
        ' read again below.
        If Not Connect(False) Then Return "Failed to connect"

        Dim PinPointResultFile As String = Path.GetDirectoryName(ParentFitsFile.FileName) & "\" & "PinPoint32result.txt"  'Had to put the result file in Phoranso's FITS directory because of problem with access rights
        If File.Exists(PinPointResultFile) Then
            Dim Text As String = Nothing
            Try
                Using sR As StreamReader = New StreamReader(PinPointResultFile)
                    Do While Not sR.EndOfStream
                        Dim Line As String = sR.ReadLine()
                        ' Each line is checked on its own, and the last line read decides the
                        ' returned text.
                        If Not Line.Contains("Connected") Then
                            Text = "Failed to connect"
                        Else
                            ' InStr is 1-based. For "Connected abc" the position is 10, Mid
                            ' returns " abc" and Trim gives "abc". A matching line with no space
                            ' makes InStr return 0, and Mid then throws, which reaches the Catch
                            ' below.
                            Dim pos As Integer = InStr(Line, " ", vbTextCompare)
                            Text = Mid(Line, pos).Trim
                        End If
                    Loop
                End Using
                ' The file is deleted on success and on exception. On the Else path there is no
                ' file to delete.
                File.Delete(PinPointResultFile)  'EndWith deleting of file
                Return Text
            Catch ex As Exception
                File.Delete(PinPointResultFile)  'EndWith deleting of file
                Return "Failed to connect"
            End Try
        Else
            Return "Failed to connect"
        End If
    End Function

    Public Overrides Function SupportsBlindSolving() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The base Solve must succeed first. In the loop, a blind pass that succeeds is followed by
    ''' another pass that starts from the solved centre. A regular pass, or a failed blind pass,
    ''' ends the loop, and the last pass's outcome is returned.
    ''' </summary>
    Public Overrides Function Solve(ParentFitsFile As FitsFile, mFitsImage As MyFITS.FITSImage, RAhours As Double, DECdegrees As Double) As Boolean
        Dim UpdatedFITSFileName As String = ParentFitsFile.FileName
        Try
            If Not MyBase.Solve(ParentFitsFile, mFitsImage, RAhours, DECdegrees) Then Return False
            WaitCursor(True)

            Dim PinPoint32BitSolveSucceeded As Boolean

            Do
                If UseBlindSolving(RAhours, DECdegrees) Then
                    ' PhotoRT.BlindSolveIsRunning is a shared flag that SolveAllSky sets while a
                    ' blind solve is in progress. This check turns a second concurrent request
                    ' away with a message instead of starting another helper.
                    If PhotoRT.BlindSolveIsRunning Then
                        MsgBox("PinPoint does not allow to run multiple Blind solves in parallel", MsgBoxStyle.Exclamation, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                        WaitCursor(False)
                        Return False
                    End If

                    EnableAbortButton(True)

                    PinPoint32BitSolveSucceeded = SolveAllSky(UpdatedFITSFileName, RAhours, DECdegrees)

                    If PinPoint32BitSolveSucceeded Then
                        ' The file is reloaded from UpdatedFITSFileName so that the next pass
                        ' works on the image as it is now stored.
                        ParentFitsFile.LoadFile(UpdatedFITSFileName, False, "", True, False)
                        ' CRVAL1 is in degrees and RA is wanted in hours, so it is divided by 15.
                        ' For example, 150 degrees gives 10 hours.
                        RAhours = WCS_header.CRVAL1 / 15
                        DECdegrees = WCS_header.CRVAL2
                        EnableAbortButton(False)
                    Else
                        Exit Do
                    End If
                Else
                    PinPoint32BitSolveSucceeded = SolveRegular(UpdatedFITSFileName, RAhours, DECdegrees)
                    Exit Do
                End If
            Loop
            WaitCursor(False)
            Return PinPoint32BitSolveSucceeded
        Catch ex As Exception
            WaitCursor(False)
            ' Any exception clears the shared blind-solve flag and disables the abort button, so
            ' later solves are not blocked.
            PhotoRT.BlindSolveIsRunning = False
            EnableAbortButton(False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs the all-sky helper and waits until it exits, the timer expires, or the user clicks
    ''' abort. On success it fills the WCS headers from the .wcs file in the memory folder, and the
    ''' result of that fill is returned.
    ''' </summary>
    Public Function SolveAllSky(FitsFilePath As String, RAhours As Double, DECdegrees As Double) As Boolean
        Try
            EnableAbortButton(True)
            WaitCursor(True)
            ' Leftovers from earlier runs are cleaned up before the new helper starts.
            PinPoint_CleanUpAnsvrFilesAndProcesses(FitsFilePath)
            Dim SolvingFlag = False

            ' The flag is set before the mutex is taken, so Solve refuses a second blind request
            ' even while this call is still waiting for the mutex.
            PhotoRT.BlindSolveIsRunning = True
            Using CrossProcMutex As New CrossProcessMutex("Phoranso_PP32_SolveAllSky")
                Dim LT As New LoopTimer
                ' When the program decides the settings, a blind solve gets a MaxSolveTime of 600.
                ' The local timer allows 3 more, so the helper gets a chance to give up on its own
                ' limit (passed below) before it is killed.
                If UseBlindSolving(RAhours, DECdegrees) Then If PM.MainLevel.PhotoRTdecides Then MaxSolveTime = 600
                LT.TimerStart(MaxSolveTime + 3)
                Dim StartInfo As New ProcessStartInfo
                Dim ApplicationInstallFolder As String = AppDomain.CurrentDomain.BaseDirectory
                StartInfo.FileName = ApplicationInstallFolder & "PhoransoPP32AllSky.exe"
                ' Argument order: command, FITS path, memory folder, RA, DEC, UCAC4 path, image
                ' scale, MaxSolveTime, MaxNbrStars, SNR, CatalogMaxMag, photometry flag.
                ' SolveRegular builds the same order.
                StartInfo.Arguments = """" & "SolveAllSky" & """" & " " & """" & ParentFitsFile.FileName & """" & " "
                StartInfo.Arguments &= """" & GetMemoryFolderFromFileName(ParentFitsFile.FileName) & """" & " " & RAhours.ToString() & " " & DECdegrees.ToString() & " "
                StartInfo.Arguments &= """" & PM.MainLevel.UCAC4ReferencePath & """" & " " & ImageScaleArcSec().ToString() & " "
                StartInfo.Arguments &= MaxSolveTime.ToString() & " " & MaxNbrStars.ToString() & " " & SNR.ToString() & " " & CatalogMaxMag.ToString() & " "
                Dim Photometry As Boolean = False
                ' Every photometry mode other than SingleFile passes True.
                If Not (ParentFitsFile.PhotometryMode = FitsFile.ePhotometryMode.SingleFile) Then Photometry = True
                StartInfo.Arguments &= Photometry.ToString()
                StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                SolvingCompleted = False
                SolvingProcess.Dispose()
                SolvingProcess = New Process()
                SolvingProcess.StartInfo = StartInfo
                SolvingProcess.EnableRaisingEvents = True
                SolvingProcess.Start()
                ' The abort button can be polled only when an ID card form is attached. Without
                ' one, only completion or the timeout ends the wait.
                If IsSomething(ParentFitsFile.ParentIDCardForm) Then
                    Do Until SolvingCompleted = True OrElse Not LT.TimerActive OrElse ParentFitsFile.ParentIDCardForm.AbortButtonClicked = True
                        Wait(0.1)
                    Loop
                Else
                    Do Until SolvingCompleted = True OrElse Not LT.TimerActive
                        Wait(0.1)
                    Loop
                End If

                ' The timeout is checked before the abort, so when both hold, the timeout message
                ' is the one reported.
                If Not LT.TimerActive Then
                    SolvingProcess.Kill()
                    PhotoRT.BlindSolveIsRunning = False
                    EnableAbortButton(False)
                    ErrorMessage = "PinPoint 32-bit could not Blind Solve image in Max. solve time"
                    ParentFitsFile.SolveError = ErrorMessage
                    Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(ParentFitsFile.FileName) & ": PinPoint 32-bit could not Blind Solve image")
                    WaitCursor(False)
                    Return False
                End If

                If IsSomething(ParentFitsFile.ParentIDCardForm) AndAlso ParentFitsFile.ParentIDCardForm.AbortButtonClicked Then
                    SolvingProcess.Kill()
                    LT.TimerStop()
                    PhotoRT.BlindSolveIsRunning = False
                    EnableAbortButton(False)
                    ErrorMessage = "PinPoint 32-bit Blind Solve aborted by user"
                    ParentFitsFile.SolveError = ErrorMessage
                    Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(ParentFitsFile.FileName) & ": PinPoint 32-bit Blind Solve aborted by user")
                    WaitCursor(False)
                    Return False
                End If

                LT.TimerStop()
                ' The flag is cleared once the helper has exited, whatever the result file then
                ' says.
                WaitCursor(True)
                PhotoRT.BlindSolveIsRunning = False
                Dim result As String
                Dim PinPointResultFile As String = Path.GetDirectoryName(ParentFitsFile.FileName) & "\" & "PinPoint32result.txt"  'Had to put the result file in Phoranso's FITS directory because of problem with access rights
                If File.Exists(PinPointResultFile) Then
                    Try
                        Using sR As StreamReader = New StreamReader(PinPointResultFile)
                            Do While Not sR.EndOfStream
                                result = sR.ReadLine()
                                ' Any line other than "Solved" becomes the error message and ends
                                ' the call as a failure. An empty file passes to the WCS step.
                                If result <> "Solved" Then
                                    ErrorMessage = result
                                    WaitCursor(False)
                                    EnableAbortButton(False)
                                    Return False
                                End If
                            Loop
                        End Using
                    Catch ex As Exception
                        WaitCursor(False)
                        EnableAbortButton(False)
                        Return False
                    End Try
                Else
                    WaitCursor(False)
                    EnableAbortButton(False)
                    Return False
                End If

                ' A failed delete is ignored, since the solve itself has already succeeded.
                Try
                    File.Delete(PinPointResultFile) 'EndWith deleting of file
                Catch ex As Exception
                End Try

                ' For "img.fit" this builds "<memory folder>\img.wcs", which is the file the WCS
                ' headers are filled from.
                Dim WCSfilename As String = GetMemoryFolderFromFileName(ParentFitsFile.FileName) & "\" & RemoveFileExtension(ExtractFileNameFromPath(FitsFilePath)) & ".wcs"
                SolvingFlag = ParentFitsFile.FillWCSHeaders_fromWCSfile(WCSfilename, "PinPoint32")
            End Using
            WaitCursor(False)
            EnableAbortButton(False)
            Return SolvingFlag
        Catch ex As Exception
            WaitCursor(False)
            ErrorMessage = ex.Message
            PhotoRT.BlindSolveIsRunning = False
            EnableAbortButton(False)
            Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FitsFilePath) & ": PhoransoPP32AllSky exception raised during solving: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A solve from known or estimated coordinates through the PhoransoPP32 helper. There is no
    ''' abort check here, only completion or the timeout. On success the image is reloaded from disk
    ''' before the WCS headers are filled.
    ''' </summary>
    Public Function SolveRegular(FitsFilePath As String, RAhours As Double, DECdegrees As Double) As Boolean
        Try
            WaitCursor(True)
            Dim SolvingFlag = False
            Using CrossProcMutex As New CrossProcessMutex("Phoranso_PP32_SolveRegular")
                Dim LT As New LoopTimer
                ' -999 marks a missing coordinate. If either coordinate is missing and the program
                ' decides the settings, MaxSolveTime becomes 300.
                If RAhours = -999 OrElse DECdegrees = -999 Then If PM.MainLevel.PhotoRTdecides Then MaxSolveTime = 300
                ' The wait limit is three times MaxSolveTime, so 300 gives 900.
                LT.TimerStart(MaxSolveTime * 3)
                Dim StartInfo As New ProcessStartInfo
                Dim ApplicationInstallFolder As String = AppDomain.CurrentDomain.BaseDirectory
                StartInfo.FileName = ApplicationInstallFolder & "PhoransoPP32.exe"
                StartInfo.Arguments = """" & "Solve" & """" & " " & """" & ParentFitsFile.FileName & """" & " "
                StartInfo.Arguments &= """" & GetMemoryFolderFromFileName(ParentFitsFile.FileName) & """" & " " & RAhours.ToString() & " " & DECdegrees.ToString() & " "
                StartInfo.Arguments &= """" & PM.MainLevel.UCAC4ReferencePath & """" & " " & ImageScaleArcSec().ToString() & " "
                StartInfo.Arguments &= MaxSolveTime.ToString() & " " & MaxNbrStars.ToString() & " " & SNR.ToString() & " " & CatalogMaxMag.ToString() & " "
                Dim Photometry As Boolean = False
                If Not (ParentFitsFile.PhotometryMode = FitsFile.ePhotometryMode.SingleFile) Then Photometry = True
                StartInfo.Arguments &= Photometry.ToString()
                StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                SolvingCompleted = False
                SolvingProcess.Dispose()
                SolvingProcess = New Process()
                SolvingProcess.StartInfo = StartInfo
                SolvingProcess.EnableRaisingEvents = True
                SolvingProcess.Start()
                Do Until SolvingCompleted = True OrElse Not LT.TimerActive
                    Wait(0.1)
                    ' The wait cursor is set again on every poll, so it stays shown throughout the
                    ' wait.
                    WaitCursor(True)
                Loop
                If Not LT.TimerActive Then
                    SolvingProcess.Kill()
                    ErrorMessage = "PinPoint 32-bit could not solve image in Max. solve time"
                    ParentFitsFile.SolveError = ErrorMessage
                    Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(ParentFitsFile.FileName) & ": PinPoint 32-bit could not solve image")
                    WaitCursor(False)
                    Return False
                End If
                LT.TimerStop()
                WaitCursor(True)
                Dim result As String
                Dim PinPointResultFile As String = Path.GetDirectoryName(ParentFitsFile.FileName) & "\" & "PinPoint32result.txt"  'Had to put the result file in Phoranso's FITS directory because of problem with access rights
                If File.Exists(PinPointResultFile) Then
                    Try
                        Using sR As StreamReader = New StreamReader(PinPointResultFile)
                            Do While Not sR.EndOfStream
                                result = sR.ReadLine()
                                ' Same result-file rule as SolveAllSky, except that on failure the
                                ' cursor and abort button are left as they are here and are reset
                                ' by the caller.
                                If result <> "Solved" Then
                                    ErrorMessage = result
                                    Return False
                                End If
                            Loop
                        End Using
                    Catch ex As Exception
                        Return False
                    End Try
                Else
                    Return False
                End If

                Try
                    File.Delete(PinPointResultFile) 'EndWith deleting of file
                Catch ex As Exception
                End Try

                ' The image and header are read again from FitsFilePath, and both ParentFitsFile
                ' and the base's ParentFitsImage are pointed at the new object, so they match the
                ' file as it is after the helper run.
                Dim NewFitsImage = New MyFITS.FITSImage(FitsFilePath, Nothing, True, True, True, True)
                Dim NewFitsHeader As New MyFITS.FITSHeader(FitsFilePath)
                NewFitsImage.Header = NewFitsHeader
                ParentFitsFile.MyFitsImage = NewFitsImage
                ParentFitsImage = NewFitsImage

                ' Applied to the reloaded image, before the WCS headers are filled.
                ParentFitsFile.PerformSeestarCorrection()

                Dim WCSfilename As String = GetMemoryFolderFromFileName(ParentFitsFile.FileName) & "\" & RemoveFileExtension(ExtractFileNameFromPath(FitsFilePath)) & ".wcs"
                SolvingFlag = ParentFitsFile.FillWCSHeaders_fromWCSfile(WCSfilename, "PinPoint32")

                ' Runs after the WCS headers are filled, so a visible header form is rebuilt from
                ' the updated file.
                Try
                    'Update FITS Header form if visible
                    If ParentFitsFile.ParentIDCardForm.FitsHeaderFormVisible Then
                        ParentFitsFile.ParentIDCardForm.mFitsHeaderForm.Clear()
                        ParentFitsFile.ParentIDCardForm.mFitsHeaderForm.Initialize(ParentFitsFile.ParentIDCardForm)
                    End If
                Catch ex As Exception
                    'There is no parent ID Card form so do simply nothing
                End Try
            End Using
            WaitCursor(False)
            Return SolvingFlag
        Catch ex As Exception
            WaitCursor(False)
            Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FitsFilePath) & ": PinPoint32bit exception raised during solving: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True without loading when the star list already has entries. Otherwise it loads the
    ''' list from "&lt;memory folder&gt;\&lt;base name&gt;.exs" and returns True unless an exception
    ''' occurs.
    ''' </summary>
    Public Overrides Function LoadExtractedStars() As Boolean
        Try
            If ParentFitsFile.ListOfExtractedStars.Count > 0 Then Return True
            WaitCursor(True)
            Dim ExstarsFullFilename As String = GetMemoryFolderFromFileName(ParentFitsFile.FileName) & "\" & RemoveFileExtension(ExtractFileNameFromPath(ParentFitsFile.FileName)) & ".exs"
            ParentFitsFile.FillListOfExtractedStars(ExstarsFullFilename, False)
            WaitCursor(False)
            Return True
        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "PinPoint loading of extracted stars failed: " & ex.Message)
            WaitCursor(False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rebinds the solver to another FITS file and resets the extracted-stars state. The return
    ''' value reports only whether this instance has already connected, and does not try to connect.
    ''' </summary>
    Public Overloads Overrides Function Init(mParentFitsFile As FitsFile) As Boolean
        ParentFitsFile = mParentFitsFile
        ExtractedStarsLoaded = False
        ParentFitsImage = ParentFitsImage
        MyBase.Init(mParentFitsFile)
        Return IsConnected
    End Function

    ''' <summary>
    ''' Raised when the helper exits, including after a Kill. Setting the flag ends whichever
    ''' polling loop is waiting.
    ''' </summary>
    Private Sub SolvingCompletedCallback(sender As Object, e As EventArgs) Handles SolvingProcess.Exited
        SolvingCompleted = True
    End Sub

End Class
