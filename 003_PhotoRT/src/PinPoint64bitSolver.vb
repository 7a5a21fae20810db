' Plate-solves an image with the PinPoint COM engine, either in-process or, for blind solves,
' through the external PhoransoPP64AllSky.exe helper that reports back through files. Solve is the
' entry point: after the base checks it picks a path with UseBlindSolving. The regular path writes
' a hot-pixel-filtered temporary copy, prepares and solves it in the engine, reloads the solved
' copy as the parent image, then fills the WCS fields and writes the .wcs file. The blind path
' waits on the helper process under a cross-process mutex and reads its result text file and .wcs
' file. Connect must succeed before PP_PlateSolver is used, and the star-loading and
' coordinate-conversion methods call the same engine object, falling back to a WCS transform when
' a conversion call throws. Option Compare Text makes every string comparison here
' case-insensitive.
Option Compare Text

Imports System.IO

Public Class PinPoint64bitSolver
    Inherits AstrometricSolverBase

    ''' <summary>
    ''' Set only by a successful Connect and never reset, so later Connect calls return True without
    ''' creating another engine object.
    ''' </summary>
    Private IsConnected As Boolean = False
    ''' <summary>
    ''' Holds the result of the last MatchedStarsReady query made through
    ''' MatchedStarsCollectionReady.
    ''' </summary>
    Private MatchedStarsCollectionExists As Boolean = False
    ''' <summary>
    ''' Declared without a type, so every member access on it is late-bound and any mistake surfaces
    ''' as a runtime exception; this is why most engine calls sit inside Try blocks.
    ''' </summary>
    Public PP_PlateSolver
    Private Logger As New Logger
    ''' <summary>
    ''' Written only by the Exited handler and polled by the wait loop in SolveAllSky.
    ''' </summary>
    Private SolvingCompleted As Boolean = False
    ''' <summary>
    ''' WithEvents lets the Handles clause on SolvingCompletedCallback follow whatever Process
    ''' object is assigned here, including the new one created for each blind solve.
    ''' </summary>
    WithEvents SolvingProcess As Process = New Process

    Sub New(mPM As PersistentMemory)
        MyBase.new(mPM)
    End Sub

    Public Overrides Function Name() As String
        Return "PinPoint 64-bit"
    End Function

    Public Overrides Function VersionNbr() As String
        ' Connects lazily and reports failure as text instead of throwing.
        If Not Connect() Then
            Return "Failed to connect"
        End If
        Return PP_PlateSolver.EngineVersion
    End Function

    Public Overrides Function Connect(Optional DeleteResultsFile As Boolean = True) As Boolean
        Try
            If IsConnected Then Return True
            ' The object is created from its ProgID. The following EngineVersion read checks that
            ' it responds before IsConnected is set. If either step throws, IsConnected stays
            ' False and the next call tries again.
            PP_PlateSolver = CreateObject("PinPoint.Plate")
            Dim Version As String = PP_PlateSolver.EngineVersion
            IsConnected = True
            Return True
        Catch ex As Exception
            ' In batch mode the failure is only logged and no ErrorMessage is set.
            If Not PhotoRT.BatchMode Then
                ErrorMessage = "Phoranso can not start PinPoint. Make sure you are using PinPoint v7"
            End If
            Logger.Log(Logger.LogType.ErrorM, "PinPoint connection failed. Make sure you are using PinPoint v7: " & ex.Message, Nothing)
            Return False
        End Try
    End Function

    Public Overrides Function SupportsBlindSolving() As Boolean
        Return True   ' PinPoint supports Blind Solving
    End Function

    Public Overrides Function Solve(ParentFitsFile As FitsFile, mFitsImage As MyFITS.FITSImage, RAhours As Double, DECdegrees As Double) As Boolean
        If Not MyBase.Solve(ParentFitsFile, mFitsImage, RAhours, DECdegrees) Then Return False
        ' A blind solve runs in the helper beside the program; a regular one in the engine, on a copy with
        ' hot pixels removed, whose solved header the file then takes its WCS from.
        If UseBlindSolving(RAhours, DECdegrees) Then Return SolveAllSky(ParentFitsFile.FileName, RAhours, DECdegrees)
        ' OrElse short-circuits, so RetrieveWCSInfo runs only after the temporary solve has
        ' succeeded. It reads from the solved copy that TryWithHotPixelsRemoved assigned to the
        ' parent file.
        If Not TryWithHotPixelsRemoved(RAhours, DECdegrees) OrElse Not ParentFitsFile.RetrieveWCSInfo() Then Return False
        PopulateWCSHeader()
        Return WriteWCSHeaderToFile(ParentFitsFile.FileName)
    End Function

    Private Function TryWithHotPixelsRemoved(RAhours As Double, DECdegrees As Double) As Boolean
        ' A GUID in "N" format (32 hex digits, no hyphens) gives each solve its own folder, so
        ' concurrent solves do not overwrite each other's foo.fit.
        Dim TempDir As String = Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, "Phoranso", "Temp", Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(TempDir)
        Dim TempFile As String = Path.Combine(TempDir, "foo.fit")
        Try
            ' Arr gets the same two dimensions as the source image, so copying Image.Length
            ' elements fills it completely. For example, a 3000×2000 image copies 6,000,000
            ' values.
            Dim Nx As Integer = ParentFitsImage.Image.GetLength(0)
            Dim Ny As Integer = ParentFitsImage.Image.GetLength(1)
            Dim Arr(Nx - 1, Ny - 1) As Double

            Dim ImageCopy As New MyFITS.FITSImage("foo.fts", False)
            Array.Copy(ParentFitsImage.Image, Arr, ParentFitsImage.Image.Length)
            ImageCopy.Header = ParentFitsImage.Header
            Arr = HotPixelRemover.RemoveHotPixels(Arr)

            ImageCopy.SetImage(Arr, True, False)
            ' The copy is written with the original BITPIX, so it keeps the source file's pixel
            ' data type.
            Base.FitsImage_WriteImage(PM, ImageCopy, CInt(ParentFitsImage.Header.GetKeyValue("BITPIX")), TempFile)

            ' If preparation fails, the temporary folder is removed before returning, just as it
            ' is on the success and exception paths.
            If Not PinPoint_PlateSolvePrepare(TempFile, RAhours, DECdegrees) Then
                Base.SafeDeleteDir(TempDir)
                Return False
            End If

            Dim Ok As Boolean = PP_PlateSolver.Solve

            If Ok Then
                ' UpdateFITS writes the solution into the temporary file and DetachFITS releases
                ' it. Exceptions are swallowed, so Ok keeps the Solve result if UpdateFITS throws,
                ' and the UpdateFITS result if only DetachFITS throws.
                Try
                    Ok = PP_PlateSolver.UpdateFITS
                    Ok = PP_PlateSolver.DetachFITS()
                Catch ex As Exception
                End Try
                ' The solved temporary file is reloaded and made the parent image before
                ' SafeDeleteDir runs below. The WCS that Solve retrieves comes from this reloaded
                ' header.
                ParentFitsImage = New MyFITS.FITSImage(TempFile, Nothing, True, True, True, True)
                ParentFitsFile.MyFitsImage = ParentFitsImage
            End If

            Base.SafeDeleteDir(TempDir)
            Return Ok

        Catch ex As Exception
            ' Any exception, including one from a late-bound engine call, cleans up the folder and
            ' reports failure.
            Base.SafeDeleteDir(TempDir)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' The base class writes the WCS header first. Then three statistics lines are appended to
    ''' &lt;memory folder&gt;\&lt;name without extension&gt;.wcs; for example, m42.fits gives
    ''' m42.wcs. The append flag puts them after any existing content, and UTF8Encoding(False)
    ''' writes no byte-order mark. Any exception returns False.
    ''' </summary>
    Public Overrides Function WriteWCSHeaderToFile(FitsFilePath As String) As Boolean
        Try
            MyBase.WriteWCSHeaderToFile(FitsFilePath)
            Dim FolderPath = Base.GetMemoryFolderFromFileName(FitsFilePath)
            Dim WcsFilePath As String = FolderPath & "\" & RemoveFileExtension(Base.ExtractFileNameFromPath(FitsFilePath)) & ".wcs"
            Dim utf8WithoutBom As New System.Text.UTF8Encoding(False)
            Using writer As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(WcsFilePath, True, utf8WithoutBom)
                writer.WriteLine(Me.NbrAstrometricCatalogStars)
                writer.WriteLine(Me.NbrMatchedStars)
                writer.WriteLine(Me.MatchedStarsAvgResidual)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs the helper executable and waits for it to exit, for the time limit to pass or for the
    ''' user to abort. The helper's result file must then contain only "Solved" lines, and the WCS
    ''' is loaded from the .wcs file in the memory folder. Every exit path resets the wait cursor
    ''' and the abort button.
    ''' </summary>
    Private Function SolveAllSky(FitsFilePath As String, RAhours As Double, DECdegrees As Double) As Boolean
        Dim SolvedOK As Boolean = False
        Try
            EnableAbortButton(True)
            WaitCursor(True)
            PinPoint_CleanUpAnsvrFilesAndProcesses(FitsFilePath)

            PhotoRT.BlindSolveIsRunning = True
            ' The critical section ensures only one instance of and 64-bit solver at a time runs.
            ' PinPoint64 uses quite a lot of memory. 
            Using oMutex As New CrossProcessMutex("Phoranso_PP64_SolveAllSky", -1)

                Dim LoopTimer As New LoopTimer
                ' The 600 s cap applies only when the input calls for a blind solve and the
                ' program is set to decide; otherwise the configured MaxSolveTime is kept. The
                ' loop timer gets 3 s extra, so 600 becomes 603.
                If Base.UseBlindSolving(RAhours, DECdegrees) Then
                    If PM.MainLevel.PhotoRTdecides Then
                        MaxSolveTime = 600
                    End If
                End If
                LoopTimer.TimerStart(MaxSolveTime + 3)

                ' Prepare to run a background process
                Dim start_info As New ProcessStartInfo
                ' Set the process start information.
                Dim ApplicationFolder As String = System.AppDomain.CurrentDomain.BaseDirectory
                start_info.FileName = ApplicationFolder + "PhoransoPP64AllSky.exe"
                ' Arguments in order: the "SolveAllSky" verb, image path, memory folder, RA hours,
                ' Dec degrees, catalog path, image scale, max solve time, max stars, SNR, catalog
                ' max magnitude. Paths are quoted and numbers are not.
                start_info.Arguments = ControlChars.Quote + "SolveAllSky" & ControlChars.Quote + " " & ControlChars.Quote & ParentFitsFile.FileName & ControlChars.Quote + " "
                start_info.Arguments &= ControlChars.Quote + GetMemoryFolderFromFileName(ParentFitsFile.FileName) & ControlChars.Quote + " " + RAhours.ToString & " " & DECdegrees.ToString() & " "
                start_info.Arguments &= ControlChars.Quote + PM.MainLevel.UCAC4ReferencePath & ControlChars.Quote & " " & ImageScaleArcSec().ToString() & " "
                start_info.Arguments &= (MaxSolveTime).ToString & " " & (MaxNbrStars).ToString() & " " & (SNR).ToString() & " " & (CatalogMaxMag).ToString()

                start_info.WindowStyle = ProcessWindowStyle.Hidden

                ' The flag is reset before Start so that True left over from a previous run cannot
                ' end the wait loop at once.
                SolvingCompleted = False
                SolvingProcess = New Process
                SolvingProcess.StartInfo = start_info
                ' Without EnableRaisingEvents the Exited event never fires, and the loop would
                ' always run until the timer expired.
                SolvingProcess.EnableRaisingEvents = True
                SolvingProcess.Start()

                ' Polls every 0.1 s. The abort button is checked only when the file has a parent
                ' form.
                If IsSomething(ParentFitsFile.ParentIDCardForm) Then
                    Do Until SolvingCompleted OrElse Not LoopTimer.TimerActive() OrElse ParentFitsFile.ParentIDCardForm.AbortButtonClicked
                        Base.Wait(0.1, False)
                    Loop
                Else
                    Do Until SolvingCompleted OrElse Not LoopTimer.TimerActive()
                        Base.Wait(0.1, False)
                    Loop
                End If

                ' The timeout is tested before abort, so if both apply the timeout message is
                ' reported.
                If Not LoopTimer.TimerActive() Then
                    SolvingProcess.Kill()
                    PhotoRT.BlindSolveIsRunning = False
                    EnableAbortButton(False)
                    ErrorMessage = "PinPoint 64-bit could not Blind Solve image in Max. solve time"
                    ParentFitsFile.SolveError = ErrorMessage
                    Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(ParentFitsFile.FileName) & ": PinPoint 64-bit could not Blind Solve image", Nothing)
                    Base.WaitCursor(False)
                    Return False
                End If
                If IsSomething(ParentFitsFile.ParentIDCardForm) AndAlso ParentFitsFile.ParentIDCardForm.AbortButtonClicked Then
                    SolvingProcess.Kill()
                    LoopTimer.TimerStop()
                    PhotoRT.BlindSolveIsRunning = False
                    EnableAbortButton(False)
                    ErrorMessage = "PinPoint 64-bit Blind Solve aborted by user"
                    ParentFitsFile.SolveError = ErrorMessage
                    Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(ParentFitsFile.FileName) & ": PinPoint 64-bit Blind Solve aborted by user", Nothing)
                    Base.WaitCursor(False)
                    Return False
                End If
                LoopTimer.TimerStop()
                WaitCursor(True)
                PhotoRT.BlindSolveIsRunning = False

                ' The result file lives in the image's own directory, not the memory folder. Each
                ' line must equal "Solved", compared case-insensitively, and the first line that
                ' differs becomes ErrorMessage. An empty file counts as success.
                Dim result64 As String = System.IO.Path.GetDirectoryName(ParentFitsFile.FileName) & "\PinPoint64result.txt"
                Dim OutLine As String
                If System.IO.File.Exists(result64) Then
                    Try
                        Using sr As StreamReader = New StreamReader(result64)
                            Do While sr.EndOfStream = False
                                OutLine = sr.ReadLine()
                                If OutLine <> "Solved" Then
                                    ErrorMessage = OutLine
                                    Base.WaitCursor(False)
                                    EnableAbortButton(False)
                                    Return False
                                End If
                            Loop
                        End Using
                    Catch ex As Exception
                        Base.WaitCursor(False)
                        EnableAbortButton(False)
                        Return False
                    End Try
                Else
                    ' A missing result file fails without setting ErrorMessage.
                    Base.WaitCursor(False)
                    EnableAbortButton(False)
                    Return False
                End If
                Try
                    ' The result file is deleted only when every line passed. The failure paths
                    ' above return without deleting it.
                    File.Delete(result64)
                Catch ex As Exception
                End Try

                ' Uses the same memory-folder naming as WriteWCSHeaderToFile, with the extension
                ' of FitsFilePath replaced by .wcs.
                Dim WcsFilePath As String = Base.GetMemoryFolderFromFileName(ParentFitsFile.FileName) & "\" & Base.RemoveFileExtension(Base.ExtractFileNameFromPath(FitsFilePath)) & ".wcs"
                SolvedOK = ParentFitsFile.FillWCSHeaders_fromWCSfile(WcsFilePath, "PinPoint64")

            End Using
            Base.WaitCursor(False) ' Critical to do this here, or solver process prevent shutdown.
            EnableAbortButton(False)
            Return SolvedOK
        Catch ex As Exception
            ' The Using block has already released the mutex when control reaches this handler.
            Base.WaitCursor(False)
            PhotoRT.BlindSolveIsRunning = False
            ErrorMessage = ex.Message
            EnableAbortButton(False)
            Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FitsFilePath) & ": PhoransoPP64AllSky exception raised during solving: " & ex.Message, Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Exited can be raised on a thread-pool thread. The handler only sets the flag that the
    ''' polling loop reads.
    ''' </summary>
    Private Sub SolvingCompletedCallback(sender As Object, e As EventArgs) Handles SolvingProcess.Exited
        SolvingCompleted = True
    End Sub

    Public Sub PopulateWCSHeader()

        ' Once PinPoint has successfully solved (meaning an image is attached to PinPoint)
        ' then populate the WCS-related output variables in this plate-solver
        RollAngleDegrees = PP_PlateSolver.RollAngle
        ' A negative angle is shifted by 180, so -30 becomes 150.
        If RollAngleDegrees < 0 Then RollAngleDegrees += 180 ' This way the figure is always inverted, aligning with PixInsight
        XPixelSizeArcSec = Math.Abs(PP_PlateSolver.ArcSecPerPixelHoriz)
        YPixelSizeArcSec = Math.Abs(PP_PlateSolver.ArcSecPerPixelVert)
        ' Width in arcminutes is arcseconds per pixel divided by 60, times the pixel count. For
        ' example, 1.5 × 3000 / 60 = 75 arcmin.
        ImageSizeWidthArcMin = Math.Abs(XPixelSizeArcSec / 60 * CInt(ParentFitsFile.GetKeyValue("NAXIS1")))
        ImageSizeHeightArcMin = Math.Abs(YPixelSizeArcSec / 60 * CInt(ParentFitsFile.GetKeyValue("NAXIS2")))

        Try
            ' If the property throws, MatchedStarsAvgResidual keeps whatever value it had before.
            MatchedStarsAvgResidual = PP_PlateSolver.MatchAvgResidual
        Catch ex As Exception
            ' Does not work before PinPoint F-35
        End Try

    End Sub

    Private Function PinPoint_PlateSolvePrepare(ImageURL As String, RA As Double, Dec As Double) As Boolean
        ' Plate-solve preliminaries for when Phoranso has saved a temporary image copy

        ' I have experienced that PinPoint will try to solve the FITS image sometimes.
        ' In our application that is not needed because a pre-solve is not required. 
        Base.StripWcsKeywordsFast(ImageURL)

        Try
            PP_PlateSolver.DetachFITS() ' Just to be safe in case the AttachFITS below causes an error
        Catch ex As Exception
        End Try

        Try
            PP_PlateSolver.AttachFits(ImageURL)
        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(ImageURL) & ": PinPoint failed. Could not attach Fits image", Nothing)
            Return False
        End Try

        Try
            ' NOTE: PinPoint will corrupt the extracted star coordinates if the
            ' image scale is not specified in advance of loading extracted stars.
            PP_PlateSolver.ArcsecPerPixelHoriz = ImageScaleArcSec()
            PP_PlateSolver.ArcsecPerPixelVert = ImageScaleArcSec()

            ' For blind input, RA and Dec are not passed to the engine at all.
            If UseBlindSolving(RA, Dec) Then
                ' In pinpoint you can set the RA and DEC to any converivent invalid values
            Else
                PP_PlateSolver.RightAscension = RA
                PP_PlateSolver.Declination = Dec
            End If

            ' Specify which on-disk catalog PinPoint is going to use
            Select Case PM.MainLevel.SelectedSolverCatalogIndex
                ' Only index 0 configures a catalog. Indexes 1 and 2 leave the engine's current
                ' catalog settings unchanged.
                Case 0
                    PP_PlateSolver.Catalog = 11
                    PP_PlateSolver.CatalogPath = PM.MainLevel.UCAC4ReferencePath
                Case 1
                Case 2
            End Select
            PP_PlateSolver.MaxSolveStars = MaxNbrStars
            PP_PlateSolver.MaxSolveTime = MaxSolveTime
            ' SNR is clamped to the range 1–20: 0.5 becomes 1, 35 becomes 20, and 5 stays 5.
            PP_PlateSolver.SigmaAboveMean = Base.Min(Base.Max(1, SNR), 20)

            ' Use this method in situations where it seems that PinPoint has failed where lessor
            ' program would have solved just fine. Mostly due to catalog maximum mag. 
            ' I have not been able to document whether this mag value increases the risk of matching
            ' the wrong stars.
            PP_PlateSolver.CatalogMaximumMagnitude = Base.Min(Base.Max(2, CatalogMaxMag), 20)

            ' Set observation date
            Dim dr As Date
            ' Surrounding single quotes are stripped from DATE-OBS before parsing. A missing or
            ' unparsable date leaves ExposureStartTime unchanged.
            Dim ObservationDate As String = ParentFitsFile.GetKeyValue("DATE-OBS")
            If ObservationDate <> "" Then
                If Left(ObservationDate, 1) = "'" Then
                    ObservationDate = StringRemoveFirstChar(StringRemoveLastChar(ObservationDate))
                End If
                Dim Success As Boolean = ISO8601DateToRegularDate(ObservationDate, dr)
                If Success Then
                    PP_PlateSolver.ExposureStartTime = dr
                End If
            End If

            Return True
        Catch ex As Exception
            ErrorMessage = ex.Message
            ' This call is not wrapped in Try, so an exception here propagates to
            ' TryWithHotPixelsRemoved, which catches it and cleans up.
            PP_PlateSolver.DetachFITS() ' Just to be safe
            Return False
        End Try
    End Function

    Public Overrides Function LoadExtractedStars() As Boolean

        ' If the extracted stars have already been loaded, then do nothing
        Try
            ' A non-empty list returns True at once, without setting the wait cursor.
            If ParentFitsFile.ListOfExtractedStars.Count > 0 Then Return True
            Base.WaitCursor(True)  ' This routine can take several seconds to execute
            ParentFitsFile.ListOfExtractedStars.Clear()

            With ParentFitsFile
                For Each Extstar As Object In PP_PlateSolver.ImageStars
                    Dim Star As New FitsFile.PhoransoStar
                    Star.X = Extstar.X
                    Star.Y = Extstar.Y
                    ' The engine gives RA in hours; multiplying by 15 gives degrees, so 5.5 h
                    ' becomes 82.5°.
                    Star.RAd = Extstar.RightAscension * 15  ' in degrees
                    Star.DEd = Extstar.Declination
                    ' -1 marks values the engine does not supply.
                    Star.HFD = -1   ' PinPoint does not provide this
                    Star.snr = -1   ' PinPoint does not provide this
                    Star.flux = Extstar.RawFlux
                    .ListOfExtractedStars.Add(Star)
                Next
                ' Matching runs only after every extracted star has been added.
                ParentFitsFile.BuildListOfMatchedStars(PM)

                ' HFD computaton requires Gaussian fit of centroid and is time-consuming
                ' so only run it for those stars and image when it is required.
                If .PhotometryMode <> FitsFile.ePhotometryMode.DiscoverVariables Then
                    ' FWHM is computed in every photometry mode except DiscoverVariables.
                    .CalculateStarsAndImageFWHM()
                End If

                ExtractedStarsLoaded = True
                Base.WaitCursor(False)
                Return True
            End With
        Catch ex As Exception
            ' On failure the cursor is reset and False is returned. Stars already added stay in
            ' the list.
            Logger.Log(Logger.LogType.ErrorM, "PinPoint loading of extracted stars failed: " & ex.Message, Nothing)
            Base.WaitCursor(False)
            Return False
        End Try
    End Function


    Private Function MatchedStarsCollectionReady() As Boolean
        ' Queries the engine again on every call and caches the answer in the field.
        MatchedStarsCollectionExists = PP_PlateSolver.MatchedStarsReady
        Return MatchedStarsCollectionExists
    End Function

    Public Overrides Sub RADecDegreesToPixelXY(RAdegrees As Double, DECdegrees As Double, ByRef X_Pix As Double, ByRef Y_Pix As Double)
        Try
            ' Degrees are divided by 15 because the engine takes RA in hours, so 150° is passed as
            ' 10 h. The engine returns the pixel result in ScratchX and ScratchY.
            PP_PlateSolver.SkyToXy(RAdegrees / 15, DECdegrees) ' in hours
            X_Pix = PP_PlateSolver.ScratchX
            Y_Pix = PP_PlateSolver.ScratchY
        Catch Except As Exception
            ' PinPoint64 does not support SkyToXy in older versions
            Dim wcs As New WCStransform(ParentFitsFile.WCS_header, PM.MainLevel.WcslibSupported)
            ' If the engine call throws, the conversion uses a WCS transform built from the file's
            ' WCS header instead.
            wcs.RADecDegreesToPixelXY(RAdegrees, DECdegrees, X_Pix, Y_Pix, -1, -1, Nothing, Nothing)
        End Try
    End Sub

    Public Overrides Function RADecDegreesToPixelXY_RequiresWCS() As Boolean
        Dim ExceptionRaised As Boolean = False

        Try
            ' Probes the engine with a fixed coordinate. A True result means the engine threw, so
            ' callers must rely on the WCS-based conversion.
            PP_PlateSolver.SkyToXy(6.666666666666667, 5)
        Catch Except As Exception
            ExceptionRaised = True
        End Try
        Return ExceptionRaised
    End Function

    Public Overrides Sub PixelXYtoRADecDegrees(X_Pix As Double, Y_Pix As Double, ByRef RAdegrees As Double, ByRef DECdegrees As Double)
        Try
            PP_PlateSolver.XyToSky(X_Pix, Y_Pix)
            ' For this call ScratchX holds RA in hours and ScratchY holds Dec in degrees.
            RAdegrees = PP_PlateSolver.ScratchX
            RAdegrees = RAdegrees * 15    ' NOTE: everywhere else in Phoranso RA is measured in degrees
            DECdegrees = PP_PlateSolver.ScratchY
        Catch Except As Exception
            ' PinPoint64 does not support XyToSky in older versions
            Dim wcs As New WCStransform(ParentFitsFile.WCS_header, PM.MainLevel.WcslibSupported)
            wcs.PixelXYtoRADecDegrees(X_Pix, Y_Pix, RAdegrees, DECdegrees, -1, -1, Nothing, Nothing)
        End Try
    End Sub

End Class
