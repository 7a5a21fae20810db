' Plate-solves an astro image by downloading a Gaia DR3 reference catalog around the given centre
' through AstraCarta, caching it on disk, and passing it to MyFITS.WCSAutoSolver. Solve makes up
' to three attempts: the raw image, then a copy with hot pixels removed, then the raw image with a
' lower match-stop count. A present, non-zero CD matrix decides success. On success the WCS is
' written into the header, CRPIX is moved to the image centre, the WCS_header and scale fields are
' filled in, and the file is rewritten. Star extraction runs PointSourceExtractor with an adaptive
' lower pixel threshold and fills the FitsFile's extracted-star list, guarded by
' ExtractedStarsLoaded.
Option Compare Text

Imports MyFITS
Imports System.Threading

''' <summary>
''' A solver that uses Astra Carta to generate a catalog and then MyFITS.WCSAutoSolver to solve it
''' </summary>
Public Class WCSAutoSolver
    Inherits AstrometricSolverBase

    ''' <summary>
    ''' Created in the constructor and used only for solve and extraction failure messages.
    ''' </summary>
    Dim Logger As Logger
    Public Sub New(ByVal mPM As PersistentMemory)
        MyBase.New(mPM)
        Logger = New Logger
    End Sub
    Public Overrides Function Name() As String
        Return "WCSAutoSolver"
    End Function

    ''' <summary>
    ''' Clearing ExtractedStarsLoaded makes the next ExtractStarsOnly call extract again for this
    ''' file. ParentFitsImage, which the extraction and header helpers read, is taken from the
    ''' file's MyFitsImage.
    ''' </summary>
    Public Overrides Function Init(ByVal mParentFitsFile As FitsFile) As Boolean
        ParentFitsFile = mParentFitsFile
        ExtractedStarsLoaded = False

        ParentFitsImage = mParentFitsFile.MyFitsImage
        Return True
    End Function

    ''' <summary>
    ''' There is no connection step, so this returns True whatever DeleteResultsFile is.
    ''' </summary>
    Public Overrides Function Connect(Optional ByVal DeleteResultsFile As Boolean = True) As Boolean
        Return True
    End Function

    Public Overrides Function VersionNbr() As String
        Return "2.0.8"
    End Function

    ''' <summary>
    ''' Solving needs an approximate centre, because the catalog query in Solve is built around
    ''' RAhours and DECdegrees.
    ''' </summary>
    Public Overrides Function SupportsBlindSolving() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Try to solve the astromnetric positions, fov and rotation of this astro image.
    ''' </summary>
    ''' <param name="ParentFitsFile"></param>
    ''' <returns>'True' = success and ParentFitsFile.WCSheader has been updated</returns>
    Public Overrides Function Solve(ByVal ParentFitsFile As FitsFile, ByVal mFitsImage As FITSImage, ByVal RAhours As Double,
                                    ByVal DECdegrees As Double) As Boolean
        Dim filename As String = ParentFitsFile.FileName
        Dim isSolved As Boolean = True
        Dim solveThread As System.Threading.Thread
        ' Because this is False, every attempt runs ExecuteSolveJob on the calling thread. The
        ' thread, Join(10000) and Abort branches never execute.
        Dim MULTITHREADING_SUPPORT As Boolean = False
        Dim wcsas As MyFITS.WCSAutoSolver
        Dim scale As Double
        ' These are filled ByRef by CorrectCRPIXvalues and then copied into the solver's solution.
        Dim CRPIX1, CRPIX2 As Double

        Try
            ' The base Solve must succeed before any catalog work starts.
            If Not MyBase.Solve(ParentFitsFile, mFitsImage, RAhours, DECdegrees) Then
                Return False
            End If

            WaitCursor(True)

            ' The scale in arcseconds per pixel sizes the catalog query and also centres the
            ' solver's scale search range.
            scale = ImageScaleArcSec()

            ' Nothing means the query failed, and PerformAstraCartaQuery has already put the
            ' reason in SolveError.
            Dim strVOTable As String = PerformAstraCartaQuery(RAhours, DECdegrees, scale)
            If IsNothing(strVOTable) Then
                Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(ParentFitsFile.FileName) & ": Solving failed - " + ParentFitsFile.SolveError, Nothing)
                Logger.Log(Logger.LogType.WriteToFile, "", Nothing)
                WaitCursor(False)
                Return False
            End If

            Dim N_tries As Integer = 0
            Dim N_stars As Integer = 25

            ' The limit is 85% of the image maximum, rounded by CInt. For example, a maximum of
            ' 65535 gives 55704.75, which becomes 55705.
            Dim mag_lim As Integer = CInt(ParentFitsImage.Max * 0.85)

            Const MAX_QUERY As Integer = 500
            ' Set to 10 for the first two attempts and lowered to 5 for the third.
            Dim N_matches_stop As Integer = 10

            ' In the normal case this loop runs once, and Exit Do follows the attempt whether or
            ' not it solved. Continue Do repeats it only from the catch, once, after Wait(1).
            Do
                wcsas = New MyFITS.WCSAutoSolver(0,
                                                 N_stars, ParentFitsImage, Nothing,
                                                 mag_lim, True, 2, 21, strVOTable, "GaiaDR3", "ra", "dec",
                                                 "phot_g_mean_mag", MAX_QUERY)
                Try
                    If MULTITHREADING_SUPPORT Then
                        solveThread = New System.Threading.Thread(Sub() isSolved = ExecuteSolveJob(wcsas, scale, N_matches_stop))
                        solveThread.Start()
                        If solveThread.Join(10000) = False Then
                            solveThread.Abort()
                            isSolved = False
                        End If
                    Else
                        isSolved = ExecuteSolveJob(wcsas, scale, N_matches_stop)
                    End If
                    Exit Do
                Catch ex As Exception
                    ' The retry branch needs isSolved to already be False. Because isSolved starts
                    ' True, an exception before any attempt completes goes straight to the error
                    ' return.
                    If Not isSolved AndAlso N_tries = 0 Then
                        N_tries += 1
                        Wait(1)
                        Continue Do
                    Else
                        ParentFitsFile.SolveError = ex.Message
                        WaitCursor(False)
                        Return False
                    End If
                End Try
            Loop

            ' The second attempt works on a hot-pixel-filtered copy inside a temporary FITSImage
            ' that shares the original header. The pixels of ParentFitsImage itself are left
            ' unchanged.
            If Not isSolved Then
                Dim nx As Integer = ParentFitsImage.Image.GetLength(0)
                Dim ny As Integer = ParentFitsImage.Image.GetLength(1)
                Dim myImage = New Double(nx - 1, ny - 1) {}
                Dim filtered = New FITSImage("foo.fts", False)
                ' Array.Copy over the full Length copies every element of the two-dimensional
                ' array into the new buffer of the same shape.
                Array.Copy(ParentFitsImage.Image, myImage, ParentFitsImage.Image.Length)
                filtered.Header = ParentFitsImage.Header
                myImage = HotPixelRemover.RemoveHotPixels(myImage)
                filtered.SetImage(myImage, True, False) 'need to let system know the new image is here and the statistics need to be recomputed

                wcsas = New MyFITS.WCSAutoSolver(0,
                                                 N_stars, filtered, Nothing,
                                                 mag_lim, True, 2, 21, strVOTable, "GaiaDR3", "ra", "dec",
                                                 "phot_g_mean_mag", MAX_QUERY)
                Try
                    If MULTITHREADING_SUPPORT Then
                        solveThread = New System.Threading.Thread(Sub() isSolved = ExecuteSolveJob(wcsas, scale, N_matches_stop))
                        solveThread.Start()
                        If solveThread.Join(10000) = False Then
                            solveThread.Abort()
                            isSolved = False
                        End If
                    Else
                        isSolved = ExecuteSolveJob(wcsas, scale, N_matches_stop)
                    End If
                Catch ex As Exception
                End Try
            End If
            ' The third attempt goes back to the unfiltered image and needs only 5 matches to
            ' stop.
            If Not isSolved Then
                N_matches_stop = 5
                wcsas = New MyFITS.WCSAutoSolver(0,
                                                 N_stars, ParentFitsImage, Nothing,
                                                 mag_lim, True, 2, 21, strVOTable, "GaiaDR3", "ra", "dec",
                                                 "phot_g_mean_mag", MAX_QUERY)
                Try
                    If MULTITHREADING_SUPPORT Then
                        solveThread = New System.Threading.Thread(Sub() isSolved = ExecuteSolveJob(wcsas, scale, N_matches_stop))
                        solveThread.Start()
                        If solveThread.Join(10000) = False Then
                            solveThread.Abort()
                            isSolved = False
                        End If
                    Else
                        isSolved = ExecuteSolveJob(wcsas, scale, N_matches_stop)
                    End If
                Catch ex As Exception
                End Try
            End If

            ' Success is confirmed only by the solution itself. A missing CD matrix, or one whose
            ' four elements are all zero, turns isSolved to False. These checks can only turn
            ' success into failure.
            If IsNothing(wcsas.WCS_Solution.CD_Matrix) Then
                isSolved = False

            ElseIf wcsas.WCS_Solution.GetCDi_j(1, 1) = 0 AndAlso wcsas.WCS_Solution.GetCDi_j(1, 2) = 0 AndAlso wcsas.WCS_Solution.GetCDi_j(2, 1) = 0 AndAlso wcsas.WCS_Solution.GetCDi_j(2, 2) = 0 Then
                isSolved = False

            End If
            If isSolved Then
                ' The WCS must be on ParentFitsImage first, because CorrectCRPIXvalues calls
                ' ParentFitsImage.WCS.Get_Pixel.
                ParentFitsImage.WCS = wcsas.WCS_Solution
                ' CopyTo puts the CD and CRPIX keys into the header, and PopulateWCSHeader reads
                ' them back from there.
                wcsas.WCS_Solution.CopyTo(ParentFitsImage.Header, False)

                CorrectCRPIXvalues(CRPIX1, CRPIX2)

                wcsas.WCS_Solution.SetCRPIXn(1, CRPIX1)
                wcsas.WCS_Solution.SetCRPIXn(2, CRPIX2)

                PopulateWCSHeader()
                ' This must run exactly once per solve, because it divides the stored CDELT values
                ' by 3600 every time it is called.
                CorrectCDELTvalues()
                ' The image is written before the WCS header is written to the file.
                FitsImage_WriteImage(PM, ParentFitsImage, 0, Nothing)
                ParentFitsFile.MyFitsImage = ParentFitsImage
                WriteWCSHeaderToFile(filename)

                'success
                WaitCursor(False)
                Return True
            End If
            'failure
            Dim s As String = wcsas.Status_Log
            ' The solver's status log becomes the error text, with any log containing "No
            ' solution" shortened to a fixed message.
            If s.Contains("No solution") Then s = "No solving solution"

            Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(ParentFitsFile.FileName) & ": Solving failed - " & s, Nothing)
            Logger.Log(Logger.LogType.WriteToFile, "", Nothing)
            ParentFitsFile.SolveError = s
            WaitCursor(False)
            Return False
        Catch ex As Exception
            ParentFitsFile.SolveError = ex.Message
            WaitCursor(False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs one solve attempt. The scale search covers scale/1.5 to scale*1.5 and rotation covers
    ''' -180 to 180 degrees. For example, 1.2"/px gives a search from 0.8 to 1.8. The result is read
    ''' from wcsas.Solved, and any exception gives False.
    ''' </summary>
    Private Function ExecuteSolveJob(ByVal wcsas As MyFITS.WCSAutoSolver, ByVal scale As Double, ByVal N_matches_stop As Integer) As Boolean
        Try
            Dim ARCSEC_PIXEL_TOLERANCE As Double = 0.15
            Const DETECTION_TRIES As Integer = 35
            wcsas.SolveAsync(scale, scale / 1.5, scale * 1.5, 0, -180, 180, ARCSEC_PIXEL_TOLERANCE, N_matches_stop, DETECTION_TRIES, True, False)
            Return wcsas.Solved
        Catch ex As System.Threading.ThreadAbortException
            System.Threading.Thread.ResetAbort()
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sets the reference pixel to the pixel position of the image centre. The centre comes from
    ''' CenterRAd() times 15, the same hours-to-degrees step used in the query, together with
    ''' CenterDEd(). The result is projected through the new TAN WCS and rounded to 0.1 px, so
    ''' 1023.4567 becomes 1023.5. The value is written to the header, the WCS and the ByRef outputs,
    ''' and the solve keywords are stamped.
    ''' </summary>
    Public Sub CorrectCRPIXvalues(ByRef CRPIX1 As Double, ByRef CRPIX2 As Double)
        Dim RArad As Double = CenterRAd() * 15
        Dim DECdeg As Double = CenterDEd()

        'get CRPIX1 and CRPIX2
        ParentFitsImage.WCS.Get_Pixel(RArad, DECdeg, "TAN", CRPIX1, CRPIX2, False)
        CRPIX1 = Math.Round(CRPIX1, 1)
        CRPIX2 = Math.Round(CRPIX2, 1)

        ParentFitsImage.Header.SetKey("CRPIX1", CRPIX1.ToString, True)
        ParentFitsImage.Header.SetKey("CRPIX2", CRPIX2.ToString, True)

        ParentFitsImage.WCS.SetCRPIXn(1, CRPIX1)
        ParentFitsImage.WCS.SetCRPIXn(2, CRPIX2)

        ParentFitsImage.Header.SetKey("EQUINOX", "2000.0", "Equatorial coordinates are J2000.0", True)
        ParentFitsImage.Header.SetKey("CUNIT1", "deg", "Unit of coordinates", True)
        ParentFitsImage.Header.SetKey("PLTSOLVD", "T", "Solved by WCSAutoSolver", True)

        ParentFitsImage.Header.RemoveKey("SOLVER")
        ParentFitsImage.Header.SetKey("PHOTOMSW", "Phoranso " & Base.ConvertPhoransoProductVersionToAutoUpdaterVersion, True)
    End Sub

    ''' <summary>
    ''' Treats the stored CDELT values as arcseconds and converts them to degrees. For example, 1.8
    ''' becomes 0.0005.
    ''' </summary>
    Public Sub CorrectCDELTvalues()
        Dim CDELT1 As Double = CDbl(ParentFitsFile.GetKeyValue("CDELT1"))
        Dim CDELT2 As Double = CDbl(ParentFitsFile.GetKeyValue("CDELT2"))

        'change to degrees
        CDELT1 /= 3600
        CDELT2 /= 3600
        ParentFitsImage.Header.SetKey("CDELT1", CDELT1.ToString, "WCS plate scale on axis 1 (degrees)")
        ParentFitsImage.Header.SetKey("CDELT2", CDELT2.ToString, "WCS plate scale on axis 2 (degrees)")
    End Sub

    ''' <summary>
    ''' Returns True at once if stars were already extracted since the last Init. FitsFilePath is
    ''' not read, because the pixels come from ParentFitsImage.
    ''' </summary>
    Public Function ExtractStarsOnly(ByVal FitsFilePath As String) As Boolean
        Try

            If ExtractedStarsLoaded = True Then
                Return True
            End If

            Dim mag_lim As Double = ParentFitsImage.Max * 0.85

            Dim pixMin, pixMax As Double
            FindReasonablePixMinMaxValue(pixMin, pixMax)

            Dim HFDMin As Double = 0
            Dim HFDMax As Double = Double.MaxValue

            ' The aperture setting is also used as the shortest perimeter passed to the extractor.
            Dim apert As Integer = CInt(PM.MainLevel.ApertureRings_Aperture)
            Dim File2SaveStars As String = ""

            Dim AllCatalogStars As Boolean = False
            Dim ShortestPerimeter As Integer = apert

            Dim remove_colinear_stars As Boolean = True
            Dim AllowedStars As Boolean(,) = Nothing
            Dim volume_only As Boolean = False

            Dim Retry As Boolean = False
            Dim ObjectCataloguer As New MyFITS.PointSourceExtractor

            ' Adjusts the lower threshold until the source count is usable. More than 8000 sources
            ' doubles pixMin and retries, with no limit on the number of retries. Fewer than 250
            ' halves pixMin once, and after that the count is accepted. For example, with pixMin
            ' 400, a count of 120 gives 200, and a second low count exits.
            Do
                ObjectCataloguer.Extract_Sources(ParentFitsImage.Image, mag_lim, pixMin, pixMax, HFDMin, HFDMax, AllCatalogStars,
                                             apert, ShortestPerimeter, remove_colinear_stars, File2SaveStars, AllowedStars,
                                             volume_only, 0.0, False, False)
                If ObjectCataloguer.N_Sources > 8000 Then
                    pixMin *= 2
                Else
                    If ObjectCataloguer.N_Sources < 250 Then
                        If Retry Then
                            Exit Do
                        Else
                            pixMin /= 2
                            Retry = True
                        End If
                    Else
                        Exit Do
                    End If
                End If
            Loop

            ' Each source becomes a star whose RA/Dec comes from the current WCS. Flux is taken
            ' from the centroid volume.
            For i As Integer = 0 To ObjectCataloguer.N_Sources - 1
                Dim ExtractedStar As New FitsFile.PhoransoStar()
                ExtractedStar.X = ObjectCataloguer.Centroids_X(i)
                ExtractedStar.Y = ObjectCataloguer.Centroids_Y(i)
                PixelXYtoRADecDegrees(ExtractedStar.X, ExtractedStar.Y, ExtractedStar.RAd, ExtractedStar.DEd)
                ExtractedStar.HFD = -1 'not computed currently
                ' SNR is clamped to Int32.MaxValue before CInt, because CInt throws
                ' OverflowException above that value.
                ExtractedStar.snr = If(ObjectCataloguer.Signal_to_Noise_SNR(i) <= Int32.MaxValue, CInt(ObjectCataloguer.Signal_to_Noise_SNR(i)), Int32.MaxValue)
                ExtractedStar.flux = CLng(ObjectCataloguer.Centroids_Volume(i))
                ExtractedStar.FWHM = -1 'not computed currently
                ParentFitsFile.ListOfExtractedStars.Add(ExtractedStar)
            Next

            ' The flag is set before matching. If the list turns out empty, later calls still
            ' return True early until Init resets the flag.
            ExtractedStarsLoaded = True
            ParentFitsFile.BuildListOfMatchedStars(PM)
            Try
                ' A failure while computing FWHM does not fail the extraction.
                ParentFitsFile.CalculateStarsAndImageFWHM()
            Catch ex As Exception

            End Try

            If ParentFitsFile.ListOfExtractedStars.Count = 0 Then
                Return False
            End If
            Return True
        Catch ex As Exception
            ParentFitsFile.SolveError = "Extraction of stars failed"
            Logger.Log(Logger.LogType.ErrorM, "Extraction of stars failed", Nothing)
            Return False
        End Try
    End Function

    Public Overrides Function LoadExtractedStars() As Boolean
        ' A non-empty list is taken to mean stars were already extracted, so no extraction runs.
        If ParentFitsFile.ListOfExtractedStars.Count > 0 Then
            Return True
        End If
        Return ExtractStarsOnly(ParentFitsFile.FileName)
    End Function

    Public Overrides Function ComputeRaDecOfExtractedStars(ByVal PM As PersistentMemory) As Boolean
        ' Success needs both the base computation and at least one extracted star.
        If MyBase.ComputeRaDecOfExtractedStars(PM) Then
            If ParentFitsFile.ListOfExtractedStars.Count = 0 Then
                Return False
            End If
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' pixMax is 80% of the image maximum. If Stdv &gt;= Min, pixMin is Min, or the larger of 100
    ''' and Stdv when Min &lt;= 0. Otherwise pixMin is Min minus Stdv, with the multiplier halved
    ''' while the result is negative. For example, Min 1000 and Stdv 200 give 800.
    ''' </summary>
    Private Sub FindReasonablePixMinMaxValue(ByRef pixMin As Double, ByRef pixMax As Double)
        pixMax = ParentFitsImage.Max * 0.8
        Dim mult As Double = 1.0#
        If ParentFitsImage.Stdv >= ParentFitsImage.Min Then
            pixMin = ParentFitsImage.Min
            If pixMin <= 0.0# Then
                pixMin = Max(100.0#, ParentFitsImage.Stdv)
            End If
        Else

            Do
                pixMin = ParentFitsImage.Min - mult * ParentFitsImage.Stdv
                If pixMin < 0.0# Then mult /= 2.0#
            Loop While pixMin < 0.0#

        End If
    End Sub

    ''' <summary>
    ''' Returns the VOTable text for the field, or Nothing with SolveError set. Results are cached
    ''' in a folder derived from the FITS file name, in a file named from the RA, Dec and scale
    ''' strings, so the same centre and scale reuse the earlier download.
    ''' </summary>
    Private Function PerformAstraCartaQuery(ByVal RAhours As Double, ByVal DECdegrees As Double, ByVal scale As Double) As String
        Try
            Dim query As String
            Dim startLogString As String = GetMemoryFolderFromFileName(ParentFitsFile.FileName)
            Try
                ' A failure to create the folder is ignored, and a later write failure is caught
                ' below.
                CreateSubfolderWithPermissionsOfParentFolder(startLogString)
            Catch ex As Exception

            End Try

            'caching
            Dim cachedVO_Table_File As String = (startLogString & "\" + RAhours.ToString + "_" + DECdegrees.ToString + "_" + scale.ToString)
            If My.Computer.FileSystem.FileExists(cachedVO_Table_File) = True Then
                ' Two trailing characters are removed from the cached text, to strip the line
                ' ending that WriteLine added when the cache was saved. An empty result falls
                ' through to a new query.
                query = StringRemoveLastChar(StringRemoveLastChar(My.Computer.FileSystem.ReadAllText(cachedVO_Table_File)))
                If query = "" Then
                    'start query process - cached info is wrong
                Else
                    'return previously queried VOTable data for solving
                    Return query
                End If
            End If

            Dim sArgs As New System.Collections.ArrayList
            ' AstraCarta receives the RA in degrees, so the hours are multiplied by 15.
            Dim RAdeg As Double = RAhours * 15
            sArgs.Add("-fitsout")
            sArgs.Add("-outdir")
            sArgs.Add(startLogString)
            sArgs.Add("-overwrite")
            sArgs.Add("-nquery")
            sArgs.Add(2500)
            Try
                AstraCarta.Server = PM.MainLevel.GaiaDR3Server
                query = AstraCarta.Query(RAdeg,
                                         DECdegrees,
                                         scale,
                                         ParentFitsImage.Width,
                                         ParentFitsImage.Height,
                                         sArgs)
                ' Text containing "Fatal error" is treated as a connection failure and is not
                ' cached.
                If query.Contains("Fatal error") Then
                    ParentFitsFile.SolveError = "Gaia DR3 catalog internet connection failure"
                    Return Nothing
                End If
                'Save query to cache file for next time
                Dim utf8WithoutBom As New System.Text.UTF8Encoding(False)
                Dim f As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(cachedVO_Table_File, False, utf8WithoutBom)
                f.WriteLine(query)
                f.Close()
                Return query
            Catch ex As Exception
                ParentFitsFile.SolveError = "AstraCarta query failed"
                Return Nothing
            End Try
        Catch ex As Exception
            ParentFitsFile.SolveError = "AstraCarta query failed"
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Refreshes WCS_header and the scale fields from the header keys written during the solve.
    ''' CRVAL values come from sexagesimal CCVALS1/CCVALS2, with colons replaced by spaces. If
    ''' parsing fails, the earlier CRVAL values are kept.
    ''' </summary>
    Public Sub PopulateWCSHeader()
        WCS_header.CRPIX1 = CDbl(ParentFitsImage.Header.GetKeyValue("CRPIX1"))
        WCS_header.CRPIX2 = CDbl(ParentFitsImage.Header.GetKeyValue("CRPIX2"))
        WCS_header.CD1_1 = CDbl(ParentFitsImage.Header.GetKeyValue("CD1_1"))
        WCS_header.CD1_2 = CDbl(ParentFitsImage.Header.GetKeyValue("CD1_2"))
        WCS_header.CD2_1 = CDbl(ParentFitsImage.Header.GetKeyValue("CD2_1"))
        WCS_header.CD2_2 = CDbl(ParentFitsImage.Header.GetKeyValue("CD2_2"))
        Try
            WCS_header.CRVAL1 = ConvertSpaceDelimitedRAtoDegrees(ReplaceInStr(ParentFitsImage.Header.GetKeyValue("CCVALS1"), ":", " "))
            WCS_header.CRVAL2 = ConvertSpaceDelimitedDECtoDegrees(ReplaceInStr(ParentFitsImage.Header.GetKeyValue("CCVALS2"), ":", " "))
        Catch ex As Exception
            'just means we leave alone what we have gotten so far for CRVAL1 & 2
        End Try
        Dim f As New WCStransform(WCS_header, PM.MainLevel.WcslibSupported)

        ' The pixel scales come from a WCStransform of WCS_header and are taken as absolute
        ' values, so a flipped axis still gives a positive size.
        XPixelSizeArcSec = Math.Abs(f.XPixelScale())
        YPixelSizeArcSec = Math.Abs(f.YPixelScale())

        RollAngleDegrees = f.RotationAngle()
        ' The roll angle is kept in 0 to 360 degrees, so -30 becomes 330.
        If RollAngleDegrees < 0.0# Then RollAngleDegrees += 360
        ' The field size is the pixel scale times the axis length, divided by 60. For example,
        ' 1.5"/px over 2000 pixels gives 50 arcminutes.
        ImageSizeWidthArcMin = (XPixelSizeArcSec * CInt(ParentFitsImage.Header.GetKeyValue("NAXIS1"))) / 60
        ImageSizeHeightArcMin = (YPixelSizeArcSec * CInt(ParentFitsImage.Header.GetKeyValue("NAXIS2"))) / 60
    End Sub

End Class
