' Plate-solves a FITS image by running the local Astrometry.net server's solve-field through its
' bundled Cygwin bash, then reads the results back into the image and into the solver's own state.
' Solve drives the whole path. It derives scale limits from the header or the settings, may touch
' the index files, pipes one solve-field command into bash under a cross-process lock, and waits
' with a time limit. On success the matched stars come from the .corr and .axy tables and the WCS
' terms from the .awcs header. Intermediate files are then deleted, and the solved FITS copy
' replaces the original and is reloaded. Solve calls Connect first, which resolves the bash and
' index paths that the later steps use.
Option Compare Text

Imports System.IO
Imports MyFITS
Imports nom.tam.fits
Imports nom.tam.util
Imports System.Text.RegularExpressions

Public Class AstrometryNetSolver_ansvr
    Inherits AstrometricSolverBase

    ''' <summary>
    ''' Both paths stay empty until the first Connect fills them; an empty BashPath is what triggers
    ''' that resolution, and AnsvrIndexPath is read only by the index wake-up.
    ''' </summary>
    Private BashPath As String = ""
    Private AnsvrIndexPath As String = ""

    ' --- Explicitly set the solver name ---
    Public Overrides Function Name() As String
        Return "Astrometry.net"
    End Function

    Public Sub New(mPM As PersistentMemory)
        MyBase.New(mPM)
    End Sub

    ''' <summary>
    ''' Stores the file and its image, resets ExtractedStarsLoaded to False, then hands the file to
    ''' the base Init; it always reports success.
    ''' </summary>
    Public Overrides Function Init(mParentFitsFile As FitsFile) As Boolean
        ParentFitsFile = mParentFitsFile
        ExtractedStarsLoaded = False
        ParentFitsImage = mParentFitsFile.MyFitsImage
        MyBase.Init(ParentFitsFile)
        Return True
    End Function

    Public Overrides Function Connect(Optional DeleteResultsFile As Boolean = True) As Boolean
        Try
            ' Paths are resolved only on the first call, from the per-user local application data
            ' folder; every call checks that the server's bash is there.
            If Me.BashPath = "" Then
                Dim UserProfile As String = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
                BashPath = UserProfile & "\cygwin_ansvr\bin\bash.exe"
                AnsvrIndexPath = Path.Combine(UserProfile, "cygwin_ansvr", "usr", "share", "astrometry", "data")
            End If
            Return File.Exists(BashPath)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Shared across all instances, so the 20-minute throttle applies per process rather than per
    ''' solver; MinValue makes the first solve in a process always wake the index files.
    ''' </summary>
    Private Shared LastWakeUpTime As DateTime = DateTime.MinValue
    Private Shared ReadOnly WakeUpInterval As TimeSpan = TimeSpan.FromMinutes(20)

    ''' <summary>
    ''' Returns a fixed version string whenever bash is found; calling Connect here also resolves
    ''' the paths as a side effect.
    ''' </summary>
    Public Overrides Function VersionNbr() As String
        If Me.Connect Then
            Return "0.22"
        Else
            Return "not connected"
        End If

    End Function

    Public Overrides Function SupportsBlindSolving() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Returns True only when solve-field exits with code 0, its .solved marker exists and the star
    ''' tables load, with the WCS header also loading when they do. Failures after the wait cursor
    ''' is set reset it and delete intermediate files. An RAhours or DECdegrees of -999 selects a
    ''' solve without position hints.
    ''' </summary>
    Public Overrides Function Solve(ByVal ParentFitsFile As FitsFile, ByVal mFitsImage As FITSImage, ByVal RAhours As Double, ByVal DECdegrees As Double) As Boolean

        Dim FitsFilePath As String = ParentFitsFile.FileName
        Dim FolderPath As String = System.IO.Path.GetDirectoryName(FitsFilePath)

        ' Hours to degrees for --ra at 15 degrees per hour, e.g. 5.5 h becomes 82.5.
        Dim RAdegrees As Double = RAhours * 15

        Try

            If MyBase.Solve(ParentFitsFile, mFitsImage, RAhours, DECdegrees) = False Then
                Return False
            End If

            If Not Connect() Then
                ErrorMessage = "Could not establish connection with Astrometry.net solver"
                Return False
            End If

            Base.WaitCursor(True)

            Dim CygwinFolderPath As String = ConvertToCygwinPath(FolderPath)
            Dim CygwinFitsFilePath As String = ConvertToCygwinPath(FitsFilePath)

            ' Height starts from the configured default in arcminutes converted to degrees. The
            ' header value replaces it only when the header call succeeds and yields a number.
            Dim ImageHeightDegrees As Double = PM.MainLevel.Blind_ASTAP_ImageHeightArcMin / 60.0
            Dim HeaderHeightDegrees As Double

            If ParentFitsFile.ImageHeightDegrees(HeaderHeightDegrees) And (Not Double.IsNaN(HeaderHeightDegrees)) Then
                ImageHeightDegrees = HeaderHeightDegrees
            End If

            ' NaN marks an unknown width; if it is still NaN after the header call, the width
            ' falls back to the height below, which makes the field square.
            Dim ImageWidthDegrees As Double = Double.NaN

            ParentFitsFile.ImageWidthDegrees(ImageWidthDegrees)

            Dim imageHeightArcMin As Double = ImageHeightDegrees * 60
            Dim imageWidthArcMin As Double

            If Double.IsNaN(ImageWidthDegrees) Then
                imageWidthArcMin = imageHeightArcMin
            Else
                imageWidthArcMin = ImageWidthDegrees * 60
            End If

            Dim lowerLimitArcminPerPixel, upperLimitArcminPerPixel As Double

            ' These values go to solve-field as -L and -H with -u arcminwidth, so they bound the
            ' image width in arcminutes. A square 60-arcmin field gives 36 to 84, while a 60 by 40
            ' field gives 32 (40 × 0.8) to 72 (60 × 1.2).
            If imageHeightArcMin = imageWidthArcMin Then
                lowerLimitArcminPerPixel = imageHeightArcMin * 0.6
                upperLimitArcminPerPixel = imageHeightArcMin * 1.4
            Else
                lowerLimitArcminPerPixel = Math.Min(imageHeightArcMin, imageWidthArcMin) * 0.8
                upperLimitArcminPerPixel = Math.Max(imageHeightArcMin, imageWidthArcMin) * 1.2
            End If


            ' The base class's search radius is passed as --radius in degrees, but only in the
            ' hinted command.
            Dim RadiusDegrees As Double = MaxSearchRadius

            Dim pixelScaleArcSecPerPixel As Double
            ParentFitsFile.PlateScaleArcSecPerPixel(pixelScaleArcSecPerPixel)

            ' Touches the index files only when at least 20 minutes have passed since the last
            ' solve in this process. The time stamp below is refreshed on every solve, so steady
            ' solving never repeats the wake-up.
            If (System.DateTime.UtcNow - LastWakeUpTime) >= WakeUpInterval Then
                PerformSmartWakeUpIndexFiles(imageWidthArcMin, imageHeightArcMin)
            End If

            LastWakeUpTime = DateTime.UtcNow

            ' Invariant culture keeps a dot as the decimal separator, e.g. 36.5 and not 36,5,
            ' because bash passes the text to solve-field unchanged.
            Dim lowerLimitArcminPerPixelString As String = lowerLimitArcminPerPixel.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim upperLimitArcminPerPixelString As String = upperLimitArcminPerPixel.ToString(Globalization.CultureInfo.InvariantCulture)

            Dim batchScriptContent As String

            Dim CygwinAXYFilePath As String = Path.Combine(Path.GetDirectoryName(FitsFilePath), "Memory", Base.RemoveFileExtension(FitsFilePath) & ".axy")

            Dim CygwinNewWcsFilePathWindows As String = Path.Combine(Path.GetDirectoryName(FitsFilePath), "Memory", Base.RemoveFileExtension(FitsFilePath) & ".awcs")

            ' The solved copy sits beside the original with a _solved suffix, e.g. M42.fits gives
            ' M42_solved.fits; it later overwrites the original.
            Dim CygwinSolvedFitsFilePathWindows As String = Path.Combine(Path.GetDirectoryName(FitsFilePath), System.IO.Path.GetFileNameWithoutExtension(FitsFilePath) & "_solved" & System.IO.Path.GetExtension(FitsFilePath))

            Dim CorrFilePathWindows As String = Path.Combine(Path.GetDirectoryName(FitsFilePath), "Memory", Base.RemoveFileExtension(FitsFilePath) & ".corr")

            ' Creates the folder of the .axy path if it is missing; the .awcs and .corr paths are
            ' built the same way and share that folder.
            If Directory.Exists(Path.GetDirectoryName(CygwinAXYFilePath)) = False Then
                Directory.CreateDirectory(Path.GetDirectoryName(CygwinAXYFilePath))
            End If

            ' A -999 in either coordinate means no position is given, so the command omits --ra,
            ' --dec and --radius. When the PhotoRTdecides setting is on, the time limit for this
            ' case is set to 30 seconds.
            If RAhours = -999 OrElse DECdegrees = -999 Then
                If PM.MainLevel.PhotoRTdecides Then
                    Me.MaxSolveTime = 30
                End If

                ' Each path is wrapped by BashQuote so spaces survive as one bash word. -D names the
                ' output folder, where solve-field writes the .axy itself (a -k path of the same
                ' name makes it fail); -W, -B and -N name the .awcs, .corr and solved FITS; -M
                ' none and -R none suppress the match and rdls outputs.
                batchScriptContent = String.Format("/usr/bin/solve-field -p --uniformize 0 --overwrite --no-remove-lines -q -O -D {0} -W {2} -B {3} -N {4} -M none -R none -L {5} -H {6} -u arcminwidth --crpix-center {7}",
                           BashQuote(CygwinFolderPath),
                           BashQuote(CygwinAXYFilePath.Replace("\", "/").Replace("C:", "/cygdrive/c")),
                           BashQuote(CygwinNewWcsFilePathWindows.Replace("\", "/").Replace("C:", "/cygdrive/c")),
                           BashQuote(CorrFilePathWindows.Replace("\", "/").Replace("C:", "/cygdrive/c")),
                           BashQuote(CygwinSolvedFitsFilePathWindows.Replace("\", "/").Replace("C:", "/cygdrive/c")),
                           lowerLimitArcminPerPixelString,
                           upperLimitArcminPerPixelString,
                           BashQuote(CygwinFitsFilePath))

            Else
                ' Same command plus --ra and --dec in degrees and --radius, which confine the
                ' search around the given position.
                batchScriptContent = String.Format("/usr/bin/solve-field -p --uniformize 0 --overwrite --no-remove-lines -q -O -D {0} -W {2} -B {3} -N {4} -M none -R none -L {5} -H {6} -u arcminwidth --crpix-center {7} --ra {8} --dec {9} --radius {10}",
                                BashQuote(CygwinFolderPath),
                                BashQuote(CygwinAXYFilePath.Replace("\", "/").Replace("C:", "/cygdrive/c")),
                                BashQuote(CygwinNewWcsFilePathWindows.Replace("\", "/").Replace("C:", "/cygdrive/c")),
                                BashQuote(CorrFilePathWindows.Replace("\", "/").Replace("C:", "/cygdrive/c")),
                                BashQuote(CygwinSolvedFitsFilePathWindows.Replace("\", "/").Replace("C:", "/cygdrive/c")),
                                lowerLimitArcminPerPixelString,
                                upperLimitArcminPerPixelString,
                                BashQuote(CygwinFitsFilePath),
                                RAdegrees.ToString(Globalization.CultureInfo.InvariantCulture),
                                DECdegrees.ToString(Globalization.CultureInfo.InvariantCulture),
                                RadiusDegrees.ToString(Globalization.CultureInfo.InvariantCulture))
            End If

            ' --login runs bash as a login shell so its startup profile runs, and -s makes it read
            ' the command from standard input. That is why input and output are redirected and no
            ' shell window is used.
            Dim StartInfo As New ProcessStartInfo() With {
                .FileName = Me.BashPath,
                .Arguments = "--login -s",
                .UseShellExecute = False,
                .RedirectStandardInput = True,
                .RedirectStandardOutput = True,
                .CreateNoWindow = True
                }

            ' MaxSolveTime is in seconds while WaitForExit takes milliseconds, e.g. 30 becomes
            ' 30000.
            Dim AstrometrySolveTimeOut As Integer = Me.MaxSolveTime * 1000

            ' Collects solve-field's standard output so that a failure message can include it.
            Dim messages As New System.Text.StringBuilder()

            Dim StarsLoaded As Boolean
            Dim outputHandler As DataReceivedEventHandler

            ' Start the process and wait for it to exit
            Using solveMutex As New CrossProcessMutex("Phoranso_ANSVR_Solve", -1)

                ' The process runs inside the named cross-process lock, so solves that take the
                ' same lock run one at a time, even across application instances.
                Using solverProcess As New Process()

                    solverProcess.StartInfo = StartInfo

                    ' Runs on a worker thread for each output line; Data is Nothing once the
                    ' stream ends, and that call is skipped.
                    outputHandler = Sub(sender, e)
                                        If e.Data IsNot Nothing Then
                                            messages.AppendLine(e.Data)
                                        End If
                                    End Sub

                    AddHandler solverProcess.OutputDataReceived, outputHandler

                    Try

                        solverProcess.Start()
                        ' Asynchronous reading starts before the command is written, so a full
                        ' output pipe cannot stall bash while this code waits.
                        solverProcess.BeginOutputReadLine()

                        ' Uses UTF-8 without a byte-order mark and a bare LF ending. A mark would
                        ' prefix the first command word, and a CR would stick to the last
                        ' argument.
                        Dim scriptBytes As Byte() = New System.Text.UTF8Encoding(False).GetBytes(batchScriptContent & vbLf)
                        solverProcess.StandardInput.BaseStream.Write(scriptBytes, 0, scriptBytes.Length)
                        solverProcess.StandardInput.BaseStream.Flush()
                        ' Closing standard input gives bash end of input, so it exits after the
                        ' one command instead of waiting for more.
                        solverProcess.StandardInput.Close()

                        ' Check if the process has exited
                        If Not solverProcess.WaitForExit(AstrometrySolveTimeOut) Then
                            ' Kill is attempted only if the process is still alive, since it may
                            ' exit between the timed wait returning and this check.
                            If Not solverProcess.HasExited Then
                                solverProcess.Kill()
                                ParentFitsFile.SolveError = "Max solve time has expired"
                                Base.WaitCursor(False)
                                CleanUpIntermediaFiles(FitsFilePath)
                                Return False
                            End If
                        End If

                        ' The timed wait does not wait for the output reader; this one does.
                        solverProcess.WaitForExit()
                        ' Reading stops and the handler is removed only after the untimed wait, so
                        ' messages holds all output before it is used in an error text.
                        solverProcess.CancelOutputRead()
                        RemoveHandler solverProcess.OutputDataReceived, outputHandler

                        ' Exit code 0 alone does not count as success; the .solved marker named
                        ' after the image in the -D folder must also exist.
                        If solverProcess.ExitCode = 0 Then

                            Dim SolvedFilePath As String = Path.Combine(Path.GetDirectoryName(FitsFilePath), Path.GetFileNameWithoutExtension(FitsFilePath) & ".solved")
                            If System.IO.File.Exists(SolvedFilePath) Then
                                ' We solved it
                            Else
                                ParentFitsFile.SolveError = "Astrometry.net solver failed: " & messages.ToString()
                                Base.WaitCursor(False)
                                CleanUpIntermediaFiles(FitsFilePath)
                                Return False
                            End If
                        Else
                            ParentFitsFile.SolveError = "Astrometry.net solver failed: " & messages.ToString()
                            Base.WaitCursor(False)
                            CleanUpIntermediaFiles(FitsFilePath)
                            Return False
                        End If

                        solverProcess.CancelOutputRead()

                    Catch ex As Exception
                        ' Any exception while starting, feeding or waiting on the process is
                        ' reported with the time-out message and ends the solve.
                        ParentFitsFile.SolveError = "Max solve time has expired"
                        Base.WaitCursor(False)
                        CleanUpIntermediaFiles(FitsFilePath)
                        Return False
                    End Try

                End Using

            End Using

            ' The cursor is set again for star extraction, which runs after the lock and the
            ' process are released.
            Base.WaitCursor(True)

            If Base.IsSomething(ParentFitsFile.ParentIDCardForm) Then
                ParentFitsFile.ParentIDCardForm.ReportProgress("Extracting stars...")
            End If

            ' AndAlso skips the WCS read when star loading failed; stars already appended stay in
            ' the list even if the WCS read then fails.
            StarsLoaded = LoadStarsFromCorrAndAxyFile(CorrFilePathWindows, CygwinAXYFilePath)
            StarsLoaded = StarsLoaded AndAlso FitsBasicHDU_to_wcs(CygwinNewWcsFilePathWindows)

            ' Intermediate files are removed before the copy. The .corr file and the _solved FITS
            ' lack the listed extensions; the latter is copied over the original and deleted right
            ' after.
            CleanUpIntermediaFiles(FitsFilePath)

            File.Copy(CygwinSolvedFitsFilePathWindows, FitsFilePath, True)
            File.Delete(CygwinSolvedFitsFilePathWindows)

            ' The original path, now holding the solved copy, is loaded again, with ErrorMessage
            ' passed in for the load.
            ParentFitsFile.LoadFile(FitsFilePath, True, ErrorMessage, True, False)

            Base.WaitCursor(False)

            ' The result reflects only star and WCS loading; a failing copy throws into the catch
            ' below instead.
            Return StarsLoaded

        Catch ex As Exception
            Base.WaitCursor(False)
            Me.ErrorMessage = ex.Message
            CleanUpIntermediaFiles(FitsFilePath)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Builds the parent file's matched-star list first and then its FWHM values; it always returns
    ''' True.
    ''' </summary>
    Public Overrides Function LoadExtractedStars() As Boolean

        ParentFitsFile.BuildListOfMatchedStars(PM)
        ParentFitsFile.CalculateStarsAndImageFWHM()

        Return True

    End Function

    ''' <summary>
    ''' Appends one star per .corr row to the parent's extracted-star list, taking pixel and sky
    ''' coordinates from .corr and flux from the .axy row named by field_id. Returns False when the
    ''' .corr file, its table, its rows or any coordinate column is missing, or on any exception. A
    ''' missing .axy only leaves flux unset.
    ''' </summary>
    Private Function LoadStarsFromCorrAndAxyFile(corrFilePath As String, axyFilePath As String) As Boolean
        ' --- 1. Guard clause ---
        If Not File.Exists(corrFilePath) Then
            Return False
        End If

        Try
            ' --- 2. Load flux data ---
            Dim fluxLookup As Single() = Nothing
            ' fluxLookup stays Nothing when the .axy file, its table or a single-precision FLUX
            ' column is absent, and the loop below then sets no flux.
            If File.Exists(axyFilePath) Then
                Using fAxyStream As New FileStream(axyFilePath, FileMode.Open, FileAccess.Read, FileShare.Read)
                    Dim axyFits As New Fits(fAxyStream)
                    Dim axyHdu As BinaryTableHDU
                    axyHdu = TryCast(axyFits.GetHDU(1), BinaryTableHDU)

                    ' Directly get the column as a float array.
                    If axyHdu IsNot Nothing Then
                        fluxLookup = TryCast(axyHdu.GetColumn("FLUX"), Single())
                    End If
                End Using
            End If

            Using fStream As New FileStream(corrFilePath, FileMode.Open, FileAccess.Read, FileShare.Read)
                Dim fFits As New Fits(fStream)

                Dim fFWHMfitter = New FWHMfitter(ParentFitsFile)

                ' Upper flux bound from the image bit depth, e.g. BITPIX 16 gives 2^16 - 1 =
                ' 65535. Abs makes a floating-point BITPIX such as -32 give 2^32 - 1.
                Dim nBits As Integer = Math.Abs(CInt(ParentFitsImage.Header.GetKeyValue("BITPIX")))
                Dim MaxImValue As Double = 2 ^ nBits - 1

                ' --- 4. Access the BinaryTableHDU ---
                ' The CORR file data is in the *first* extension (HDU 1).
                Dim corrHdu As BinaryTableHDU
                corrHdu = TryCast(fFits.GetHDU(1), BinaryTableHDU)

                If corrHdu Is Nothing Then Return False
                Dim nrows As Integer = corrHdu.NRows
                If nrows = 0 Then Return False

                ' Use the helper function for reliable data extraction
                Dim corrFieldX() As Double = GetColumnAsDoubleArray(corrHdu, "field_x")
                Dim corrFieldY() As Double = GetColumnAsDoubleArray(corrHdu, "field_y")
                Dim corrFieldRa() As Double = GetColumnAsDoubleArray(corrHdu, "field_ra")
                Dim corrFieldDec() As Double = GetColumnAsDoubleArray(corrHdu, "field_dec")

                ' field_id is used only when stored as Integer(); otherwise it is Nothing and the
                ' flux lookup is skipped for every row.
                Dim corrFieldID() As Integer = TryCast(corrHdu.GetColumn("field_id"), Integer())

                If corrFieldX Is Nothing OrElse corrFieldY Is Nothing OrElse corrFieldRa Is Nothing OrElse corrFieldDec Is Nothing Then Return False
                Dim listOfExtractedStars As List(Of FitsFile.PhoransoStar) = ParentFitsFile.ListOfExtractedStars
                ' Capacity grows once to fit the new rows, since the list is appended to and not
                ' cleared.
                Dim newCapacity As Integer = listOfExtractedStars.Count + nrows
                If listOfExtractedStars.Capacity < newCapacity Then
                    listOfExtractedStars.Capacity = newCapacity
                End If
                For i As Integer = 0 To nrows - 1
                    Dim s As New FitsFile.PhoransoStar
                    s.X = corrFieldX(i) : s.Y = corrFieldY(i)
                    s.RAd = corrFieldRa(i) : s.DEd = corrFieldDec(i)
                    ' -1 marks a star whose FWHM was not measured.
                    s.FWHM = -1.0

                    ' Look up flux by the field id
                    If fluxLookup IsNot Nothing AndAlso corrFieldID IsNot Nothing Then
                        Dim fluxIndex As Integer = corrFieldID(i)
                        ' The id is range-checked against the .axy table, so an id outside it
                        ' leaves the flux unset. Convert.ToInt64 rounds the value to a whole
                        ' number, e.g. 1523.7 gives 1524.
                        If fluxIndex >= 0 AndAlso fluxIndex < fluxLookup.Length Then
                            s.flux = Convert.ToInt64(fluxLookup(fluxIndex))
                        End If
                    End If

                    ' FWHM is fitted only for flux strictly between 0 and the bound, so stars at
                    ' or above it, or without positive flux, keep -1.
                    If s.flux < MaxImValue AndAlso s.flux > 0 Then
                        s.FWHM = fFWHMfitter.CalculateFWHM(s.X, s.Y)
                    End If

                    listOfExtractedStars.Add(s)
                Next
            End Using

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the eight CD, CRVAL and CRPIX terms from the first header of the .awcs file. It copies
    ''' them into the image header, the parent file's WCS and this solver's WCS, then derives the
    ''' roll angle, pixel scale and field size. Returns False if any term's card held no parseable
    ''' number, or on any exception.
    ''' </summary>
    Private Function FitsBasicHDU_to_wcs(ByVal wcsFilePath As String) As Boolean

        Dim CD1_1 As Double
        Dim CD1_2 As Double
        Dim CD2_1 As Double
        Dim CD2_2 As Double
        Dim CRVAL1 As Double
        Dim CRVAL2 As Double
        Dim CRPIX1 As Double
        Dim CRPIX2 As Double

        Try
            Using wcsStream As New FileStream(wcsFilePath, FileMode.Open, FileAccess.Read, FileShare.Read)
                Dim wcsFits As New Fits(wcsStream)
                Dim hdu As BasicHDU = wcsFits.GetHDU(0)

                ' Starts at card 1. Matching is by substring, so each card sets the first term in
                ' the ElseIf chain whose name it contains.
                For i As Integer = 1 To hdu.Header.NumberOfCards - 1

                    Dim CardString As String = hdu.Header.GetCard(i)

                    If CardString.Contains("CD1_1") Then
                        CD1_1 = ExtractNumericValueFromCard(CardString)
                    ElseIf CardString.Contains("CD1_2") Then
                        CD1_2 = ExtractNumericValueFromCard(CardString)
                    ElseIf CardString.Contains("CD2_1") Then
                        CD2_1 = ExtractNumericValueFromCard(CardString)
                    ElseIf CardString.Contains("CD2_2") Then
                        CD2_2 = ExtractNumericValueFromCard(CardString)
                    ElseIf CardString.Contains("CRVAL1") Then
                        CRVAL1 = ExtractNumericValueFromCard(CardString)
                    ElseIf CardString.Contains("CRVAL2") Then
                        CRVAL2 = ExtractNumericValueFromCard(CardString)
                    ElseIf CardString.Contains("CRPIX1") Then
                        CRPIX1 = ExtractNumericValueFromCard(CardString)
                    ElseIf CardString.Contains("CRPIX2") Then
                        CRPIX2 = ExtractNumericValueFromCard(CardString)
                    End If

                    ' The scan stops early once all eight terms are nonzero; a term that stays
                    ' zero keeps the scan going to the last card.
                    If CD1_1 <> 0 AndAlso CD1_2 <> 0 AndAlso CD2_1 <> 0 AndAlso CD2_2 <> 0 AndAlso CRVAL1 <> 0 AndAlso CRVAL2 <> 0 AndAlso CRPIX1 <> 0 AndAlso CRPIX2 <> 0 Then
                        ' We have everything we want/need. No need to waste any more time.
                        Exit For
                    End If

                Next

                ' -1 is what ExtractNumericValueFromCard returns when a card has no number after
                ' its equals sign.
                If CD1_1 = -1 OrElse CD1_2 = -1 OrElse CD2_1 = -1 OrElse CD2_2 = -1 OrElse CRVAL1 = -1 OrElse CRVAL2 = -1 OrElse CRPIX1 = -1 OrElse CRPIX2 = -1 Then
                    Return False
                End If

                ' Add the WCS header to the FITS image in memory
                ParentFitsImage.Header.SetKey("CD1_1", CD1_1.ToString, True, -1)
                ParentFitsImage.Header.SetKey("CD1_2", CD1_2.ToString, True, -1)
                ParentFitsImage.Header.SetKey("CD2_1", CD2_1.ToString, True, -1)
                ParentFitsImage.Header.SetKey("CD2_2", CD2_2.ToString, True, -1)
                ParentFitsImage.Header.SetKey("CRVAL1", CRVAL1.ToString, True, -1)
                ParentFitsImage.Header.SetKey("CRVAL2", CRVAL2.ToString, True, -1)
                ParentFitsImage.Header.SetKey("CRPIX1", CRPIX1.ToString, True, -1)
                ParentFitsImage.Header.SetKey("CRPIX2", CRPIX2.ToString, True, -1)

                ' The header is written to the .awcs path with Memory removed from its folder,
                ' e.g. D:\obs\Memory\img.awcs becomes D:\obs\img.awcs.
                WriteWCSHeaderToFile(RemoveFolderFromPath(wcsFilePath, "Memory"))

                ParentFitsFile.WCS_header.CD1_1 = CD1_1
                ParentFitsFile.WCS_header.CD1_2 = CD1_2
                ParentFitsFile.WCS_header.CD2_1 = CD2_1
                ParentFitsFile.WCS_header.CD2_2 = CD2_2
                ParentFitsFile.WCS_header.CRVAL1 = CRVAL1
                ParentFitsFile.WCS_header.CRVAL2 = CRVAL2
                ParentFitsFile.WCS_header.CRPIX1 = CRPIX1
                ParentFitsFile.WCS_header.CRPIX2 = CRPIX2

                WCS_header.CD1_1 = CD1_1
                WCS_header.CD1_2 = CD1_2
                WCS_header.CD2_1 = CD2_1
                WCS_header.CD2_2 = CD2_2
                WCS_header.CRVAL1 = CRVAL1
                WCS_header.CRVAL2 = CRVAL2
                WCS_header.CRPIX1 = CRPIX1
                WCS_header.CRPIX2 = CRPIX2

                ' Atan2 gives -180 to 180 degrees, so adding 180 puts the roll in 0 to 360. For
                ' example, CD1_1 = -0.0004 and CD1_2 = 0.0004 give Atan2(0.0004, 0.0004) = 45, so
                ' the roll is 225.
                RollAngleDegrees = Math.Atan2(WCS_header.CD1_2, -WCS_header.CD1_1) * 180.0 / Math.PI + 180.0

                If RollAngleDegrees < 0.0 Then
                    RollAngleDegrees = 180.0 - RollAngleDegrees
                End If

                ' A single scale derived from the WCS terms is used for both axes.
                Dim PlateScaleArcSec As Double = Base.ImageScaleArcSecFromWCS(WCS_header)

                XPixelSizeArcSec = PlateScaleArcSec
                YPixelSizeArcSec = PlateScaleArcSec

                ' Field size is scale times pixel count, e.g. 1.5 arcsec × 4000 pixels / 60 = 100
                ' arcminutes.
                ImageSizeWidthArcMin = Math.Abs(XPixelSizeArcSec / 60.0 * CInt(ParentFitsFile.GetKeyValue("NAXIS1")))
                ImageSizeHeightArcMin = Math.Abs(YPixelSizeArcSec / 60.0 * CInt(ParentFitsFile.GetKeyValue("NAXIS2")))


            End Using

            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Reads one byte from each installed index file whose scale number falls in the range for this
    ''' field. Any error, such as a missing index folder, is swallowed, so the solve continues
    ''' regardless.
    ''' </summary>
    Private Sub PerformSmartWakeUpIndexFiles(ByVal ImWidthArcmin As Double, ByVal ImHeightArcMin As Double)
        Try
            ' 1. Compute the required arcmin range:
            Dim leastSide As Double = Math.Min(ImWidthArcmin, ImHeightArcMin)
            Dim mostSide As Double = Math.Max(ImWidthArcmin, ImHeightArcMin)
            ' The range runs from a tenth of the short side to the full long side, e.g. a 60 by 40
            ' field gives 4 to 60 arcminutes.
            Dim lowerLimit As Double = 0.1 * leastSide
            Dim upperLimit As Double = 1.0 * mostSide

            ' 2. Compute suggested index numbers for these arcmin values:
            Dim suggestedIndexFrom As Integer = CalculateAstrometryIndex(lowerLimit)
            ' With those numbers, 4 gives index 2 and 60 gives 9; the range is then widened below
            ' to 1 through 10.
            Dim suggestedIndexTo As Integer = CalculateAstrometryIndex(upperLimit)

            ' 3. Expand by one index on each end (but not below 0 or above 19):
            suggestedIndexFrom = Math.Max(0, suggestedIndexFrom - 1)
            suggestedIndexTo = Math.Min(19, suggestedIndexTo + 1)

            ' 4. Get list of available index files from AnsvrIndexPath:
            Dim allIndexFiles As String() = Directory.GetFiles(AnsvrIndexPath, "index-*.fits")

            For Each indexFile As String In allIndexFiles
                ' Extract the file name (e.g., "index-4208.fits" -> "index-4208")
                Dim fileNameOnly As String = System.IO.Path.GetFileNameWithoutExtension(indexFile)
                ' Expecting the last two characters to be the numeric part (e.g., "08")
                If fileNameOnly.Length >= 2 Then
                    ' The last two characters of the name are parsed, e.g. index-4208 gives 08,
                    ' that is 8; names that do not end in digits are skipped.
                    Dim numericPart As String = fileNameOnly.Substring(fileNameOnly.Length - 2)
                    Dim indexNumber As Integer
                    If Integer.TryParse(numericPart, indexNumber) Then
                        ' Keep only if indexNumber is within the expanded range.
                        If indexNumber >= suggestedIndexFrom AndAlso indexNumber <= suggestedIndexTo Then
                            ' Open and read one byte to wake up the file.
                            Using fs As New FileStream(indexFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                                fs.ReadByte()
                            End Using
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Maps an angular size in arcminutes to a scale number as 2 × log2(arcmin / 2), floored. For
    ''' example, 60 gives 2 × log2(30) ≈ 9.81, so 9; anything at or below 2 arcminutes gives 0.
    ''' </summary>
    Private Function CalculateAstrometryIndex(ByVal arcmin As Double) As Integer
        If arcmin <= 2 Then
            Return 0
        Else
            Dim indexDouble As Double = 2 * (Math.Log(arcmin / 2) / Math.Log(2))
            Return CInt(Math.Floor(indexDouble))
        End If
    End Function

    ' Quote a value as a single bash word
    Private Function BashQuote(ByVal value As String) As String
        ' Each embedded quote closes the quoted run, adds an escaped quote and reopens it, e.g.
        ' it's becomes 'it'\''s'. Spaces and quotes therefore reach solve-field inside one
        ' argument.
        Return "'" & value.Replace("'", "'\''") & "'"
    End Function

    ' Convert Windows path to Cygwin path
    Private Function ConvertToCygwinPath(windowsPath As String) As String
        ' Replace Windows path separator with Unix style
        Dim cygwinPath As String = windowsPath.Replace("\", "/")

        ' If path contains drive letter (e.g., "C:/"), convert to Cygwin format (e.g., "/cygdrive/c/")
        If cygwinPath.Length > 2 AndAlso cygwinPath.Substring(1, 2) = ":/" Then
            ' Reached only for a drive-letter prefix, e.g. D:\Data\img.fits becomes
            ' /cygdrive/d/Data/img.fits; other paths only get their slashes flipped.
            Dim driveLetter As String = cygwinPath.Substring(0, 1).ToLower()
            cygwinPath = "/cygdrive/" & driveLetter & "/" & cygwinPath.Substring(3)
        End If

        Return cygwinPath

    End Function

    ''' <summary>
    ''' Returns Double columns as they are and widens Single columns element by element. Any other
    ''' element type, a missing column or an exception gives Nothing, which the caller treats as
    ''' failure.
    ''' </summary>
    Private Function GetColumnAsDoubleArray(ByVal hdu As BinaryTableHDU, ByVal columnName As String) As Double()
        Try
            ' Get the raw column data using the simple GetColumn method
            Dim columnData As Object = hdu.GetColumn(columnName)
            If columnData Is Nothing Then Return Nothing

            ' Check the data type and convert
            If TypeOf columnData Is Double() Then
                Return DirectCast(columnData, Double())
            ElseIf TypeOf columnData Is Single() Then
                Dim floatData As Single() = DirectCast(columnData, Single())
                Dim doubleData(floatData.Length - 1) As Double
                For i As Integer = 0 To floatData.Length - 1
                    doubleData(i) = CType(floatData(i), Double)
                Next
                Return doubleData
            End If

        Catch
            ' Ignore errors and return Nothing on failure
            Return Nothing
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Deletes every file with one of these extensions in the image folder and its Memory
    ''' subfolder, not only those of this image. Extension matching ignores case, and a failed
    ''' single delete is skipped.
    ''' </summary>
    Private Sub CleanUpIntermediaFiles(ByVal FitsFilePath As String)
        Try
            Dim BaseFolder As String = Path.GetDirectoryName(FitsFilePath)
            Dim candidateFolders() As String = {
                    BaseFolder,
                    Path.Combine(BaseFolder, "Memory")
                }
            Dim extensionsToDelete As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
                    ".axy", ".awcs", ".xyls", ".solved"
                }

            For Each folder In candidateFolders
                If Not Directory.Exists(folder) Then Continue For
                For Each filePath In Directory.EnumerateFiles(folder)
                    If extensionsToDelete.Contains(Path.GetExtension(filePath)) Then
                        Try
                            File.Delete(filePath)
                        Catch
                            ' Ignore errors on deletion
                        End Try
                    End If
                Next
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Removes from the first HDU every card whose key starts with an underscore, and every COMMENT
    ''' card carrying one of the listed solver annotations. It then rewrites the file through a
    ''' temporary copy.
    ''' </summary>
    Public Sub CleanFitsHeader(ByVal filePath As String)
        Dim headerFits As New Fits(filePath)
        Dim hdu = headerFits.ReadHDU()
        If hdu Is Nothing Then
            ' With no HDU to clean, the stream is closed and the file is left untouched.
            headerFits.Stream.Close()
            Return
        End If

        Dim hduHeader = hdu.Header
        Dim c = hduHeader.GetCursor()
        Do While c.MoveNext()
            ' get the current DictionaryEntry
            Dim de = CType(c.Current, DictionaryEntry)
            ' now get HeaderCard out of the DictionaryEntry 
            Dim hc = CType(de.Value, HeaderCard)
            If hc Is Nothing Then Continue Do

            Dim key = hc.Key
            If key IsNot Nothing AndAlso key.StartsWith("_") Then
                c.Remove()
                Continue Do
            End If

            ' Option Compare Text makes this = match COMMENT in any letter case.
            If key = "COMMENT" Then
                Dim txt = hc.Value & hc.Comment
                If txt.Contains("Original key:") OrElse txt.Contains("Index(") OrElse txt.Contains("--Start of Astrometry.net WCS solution--") OrElse txt.Contains("--Put in by the new-wcs program--") Then
                    c.Remove()
                    Continue Do
                End If
            End If

        Loop
        ' The HDU is written to a .tmp file first because the source stream is still open; the
        ' original is deleted and replaced only after that stream is closed.
        Dim tmp = filePath & ".tmp"
        Using fs As New FileStream(tmp, FileMode.Create, FileAccess.ReadWrite)
            Using dis As New BufferedDataStream(fs)
                hdu.Write(dis)
                dis.Flush()
            End Using
        End Using

        headerFits.Stream.Close()
        File.Delete(filePath)
        File.Move(tmp, filePath)
    End Sub

    ''' <summary>
    ''' Removes every occurrence of the folder name from the directory part, e.g. D:\obs\Memory with
    ''' Memory gives D:\obs\, then Path.Combine rejoins the file name.
    ''' </summary>
    Public Function RemoveFolderFromPath(ByVal filePath As String, ByVal folderName As String) As String
        Dim directoryPart As String = Path.GetDirectoryName(filePath)
        Dim newDirectory As String = directoryPart.Replace(folderName, String.Empty)
        Return Path.Combine(newDirectory, Path.GetFileName(filePath))
    End Function

    Private Function ExtractNumericValueFromCard(ByVal cardString As String) As Double
        ' The lookbehind needs an equals sign before the number and allows spaces after it. So
        ' "CRPIX1  =  512.5 / ref" gives 512.5, and exponents such as 1.2E-04 are accepted.
        Dim cardMatch As Match = Regex.Match(cardString, "(?<=\=)\s*([+-]?\d*\.?\d+(?:[eE][+-]?\d+)?)")

        If cardMatch.Success Then
            ' If a match is found, parse the matched value as a double and return it
            Return CDbl(cardMatch.Groups(1).Value)
        Else
            ' If no match is found, return the error code
            Return -1.0
        End If
    End Function

End Class
