' Provides the shared base for plate solvers: it holds the solve settings, references to the FITS
' file and image being solved, and the pixel-to-sky conversions that later photometry steps rely
' on. Init fills the settings from the persistent memory and then calls Connect, which derived
' solvers override along with Solve, ReadResult and the other stubs that return False here. After
' a solve, ComputeRaDecOfExtractedStars turns each extracted star's pixel position into RA/Dec
' and, in multi-file modes, builds the matched star list. The conversion routines pick their path
' from the string Name() returns: extra distortion terms, a scale-and-angle model from a stored
' solve result, or the plain WCS transform. Helpers read scale and centre from header keys, write
' a small .wcs text file, and strip the solve keys from the header. Option Compare Text makes
' every string = and <> in this file ignore case, including the Name() checks.
Option Compare Text
Imports System.Data.Common
Imports System.Drawing.Drawing2D
Imports System.Numerics
Imports System.Runtime.ConstrainedExecution
Imports System.Text
Imports System.Threading
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ToolBar
Imports PhotoRT.FitsFile
Imports PhotoRT.WCStransform

''' <summary>
''' MustInherit, so only subclasses are created; each one supplies Name() and overrides the stubs
''' below, whose base versions report failure or "Unknown".
''' </summary>
Public MustInherit Class AstrometricSolverBase
    Implements IDisposable

    Public ErrorMessage As String
    ''' <summary>
    ''' This is the solver's own set of WCS values, filled by PopulateSolverWCSHeader and read by
    ''' the scale fallbacks; the coordinate conversions build their transform from
    ''' ParentFitsFile.WCS_header instead.
    ''' </summary>
    Public WCS_header As iWCSheader = New iWCSheader
    Public ExtractStars As Boolean = False
    Public ExtractedStarsLoaded As Boolean = False
    Public MaxSolveTime As Integer
    Public MaxSearchRadius As Double
    Public SNR As Double
    Public CatalogMaxMag As Double
    Public MaxNbrStars As Integer
    Public XPixelSizeArcSec As Double
    Public YPixelSizeArcSec As Double
    Public ImageSizeWidthArcMin As Double
    Public ImageSizeHeightArcMin As Double
    Public RollAngleDegrees As Double
    ''' <summary>
    ''' Starts as NaN, and nothing in this class assigns it.
    ''' </summary>
    Public MatchedStarsAvgResidual As Double = Double.NaN
    Public ParentFitsFile As FitsFile
    Public ParentFitsImage As FITSImage
    ''' <summary>
    ''' Init, the conversions and ComputeRaDecOfExtractedStars read PM.MainLevel with no null check,
    ''' so PM must be set before any of them run.
    ''' </summary>
    Public PM As PersistentMemory
    Private Logger As New Logger
    Private disposedValue As Boolean = False
    Public NbrMatchedStars As Integer
    Public NbrAstrometricCatalogStars As Integer

    Public Sub New(mPM As PersistentMemory)
        PM = mPM
    End Sub
    ''' <summary>
    ''' This constructor leaves PM unset, so PM has to be assigned before Init, whose first line
    ''' reads it.
    ''' </summary>
    Public Sub New(FitsFile As FitsFile)
        ParentFitsFile = FitsFile
    End Sub
    Public Sub New(mPM As PersistentMemory, FitsFile As FitsFile)
        PM = mPM
        ParentFitsFile = FitsFile
    End Sub
    Public Sub SetFitsFile(FitsFile As FitsFile)
        ParentFitsFile = FitsFile
    End Sub
    ''' <summary>
    ''' Chooses solve limits, binds the file and its image, clears the extracted-star flag and
    ''' returns whatever Connect reports, so in the base class Init returns False. When the program
    ''' decides, fixed limits apply. Otherwise the user values are taken, and an unset entry falls
    ''' back to a default; for example, MaxSolveTime 0 becomes 5, while the fixed branch uses 30.
    ''' </summary>
    Public Overridable Function Init(mParentFitsFile As FitsFile) As Boolean
        If PM.MainLevel.PhotoRTdecides Then
            MaxSolveTime = 30
            MaxSearchRadius = 2
            MaxNbrStars = 500
            SNR = 3
            CatalogMaxMag = 20
        Else
            MaxSolveTime = PM.MainLevel.MaxSolveTime
            MaxSearchRadius = PM.MainLevel.SearchRadius
            MaxNbrStars = PM.MainLevel.MaxNbrStars
            SNR = PM.MainLevel.SNRforStarDetection
            CatalogMaxMag = PM.MainLevel.CatalogMaxMag
            ' Zero means unset for the time, radius and star count; SNR and catalog magnitude also
            ' reject negative values.
            If MaxSolveTime = 0 Then MaxSolveTime = 5
            If MaxSearchRadius = 0.0 Then MaxSearchRadius = 2.0
            If MaxNbrStars = 0 Then MaxNbrStars = 500
            If SNR <= 0.0 Then SNR = 3.0
            If CatalogMaxMag <= 0.0 Then CatalogMaxMag = 20.0
        End If
        ' The file is bound after the settings so that Connect, called last, sees the new file and
        ' its image.
        ParentFitsFile = mParentFitsFile
        ExtractedStarsLoaded = False
        ParentFitsImage = mParentFitsFile.MyFitsImage
        Return Connect()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in 'Dispose(disposing As Boolean)' method
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Only marks the object as disposed; overrides add any cleanup of their own.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub
    ''' <summary>
    ''' Subclasses return their solver name. The conversion methods and WriteWCSHeaderToFile compare
    ''' this text to choose their path, so a solver whose name matches none of those strings always
    ''' takes the plain WCS path.
    ''' </summary>
    Public Overridable Function Name() As String
        Return "Unknown"
    End Function
    Public Overridable Function VersionNbr() As String
        Return "Unknown"
    End Function
    Public Overridable Function SupportsBlindSolving() As Boolean
        Return False
    End Function
    ''' <summary>
    ''' The base version cannot connect and returns False, which becomes Init's result unless a
    ''' subclass overrides it.
    ''' </summary>
    Public Overridable Function Connect(Optional DeleteResultsFile As Boolean = True) As Boolean
        Return False
    End Function
    ''' <summary>
    ''' True enables the abort button and clears any earlier abort click, so a new run does not stop
    ''' at once; False only disables the button. Any exception, including the case where no form is
    ''' attached, is ignored.
    ''' </summary>
    Public Sub EnableAbortButton(Status As Boolean)
        Try
            If IsSomething(ParentFitsFile.ParentIDCardForm) Then ParentFitsFile.ParentIDCardForm.Abort_TSB.Enabled = Status
            If Status Then ParentFitsFile.ParentIDCardForm.AbortButtonClicked = False
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' This is only the base check. It fails with ErrorMessage from the mandatory keyword check and
    ''' restores the normal cursor; the image and the RA/Dec arguments are not used here.
    ''' </summary>
    Public Overridable Function Solve(ParentFitsFile As FitsFile,
                                      mFitsImage As FITSImage,
                                      RAhours As Double,
                                      DECdegrees As Double) As Boolean
        If Not ParentFitsFile.MandatoryKeywordsCheck(ErrorMessage) Then
            WaitCursor(False)
            Return False
        End If
        Return True
    End Function
    Public Overridable Function LoadExtractedStars() As Boolean
        Return False
    End Function
    Public Overridable Function ProcessWCSfile(TheFile As String) As Boolean
        Return False
    End Function
    Public Overridable Function ReadResult(outputFilePath As String) As Boolean
        Return False
    End Function
    ''' <summary>
    ''' Fills RA/Dec in degrees, in parallel, for extracted stars that have no coordinates yet, then
    ''' decides success by photometry mode. An empty list counts as success before any mode check.
    ''' Stars that already hold coordinates are left untouched, and a star at exactly (0,0) is
    ''' treated as not yet computed.
    ''' </summary>
    Public Overridable Function ComputeRaDecOfExtractedStars(PM As PersistentMemory) As Boolean
        Try
            If ParentFitsFile.ListOfExtractedStars.Count = 0 Then Return True
            If IsSomething(ParentFitsFile.ParentIDCardForm) Then ParentFitsFile.ParentIDCardForm.ReportProgress("Computing coords...")

            ' Parallel computation setup
            Dim threadLocalWCS As New ThreadLocal(Of WCStransform)(Function() New WCStransform(ParentFitsFile.WCS_header, PM.MainLevel.WcslibSupported))
            ' Parallel.For indexes this snapshot, so the list itself is not enumerated while the
            ' worker threads run.
            Dim starsArray = ParentFitsFile.ListOfExtractedStars.ToArray() ' Convert list to array for safe access

            ' Parallel computation
            Parallel.For(0, starsArray.Length, Sub(i)
                                                   Dim star = starsArray(i)
                                                   Dim WCS = threadLocalWCS.Value ' Retrieve thread-specific WCStransform instance

                                                   ' Check and compute RAd/DEd
                                                   If Double.IsNaN(star.RAd) OrElse Double.IsNaN(star.DEd) OrElse (star.RAd = 0 AndAlso star.DEd = 0) Then
                                                       ' This goes through the parallel variant, which
                                                       ' handles the distortion-term case but has no branch
                                                       ' for the scale-and-angle model that
                                                       ' PixelXYtoRADecDegrees can use.
                                                       PixelXYtoRADecDegrees_parallel(star.X, star.Y, star.RAd, star.DEd, WCS)
                                                   End If
                                               End Sub)

            ' Dispose ThreadLocal to release resources
            threadLocalWCS.Dispose()

            Dim Succeeded As Boolean
            ' Photometry modes not listed here leave Succeeded False, so the method returns False.
            Select Case ParentFitsFile.PhotometryMode
                Case ePhotometryMode.SingleFile
                    Succeeded = True
                Case ePhotometryMode.MultiFile, ePhotometryMode.DiscoverVariables
                    ' In multi-file and variable-discovery modes the result depends on building
                    ' the matched star list, which uses the coordinates just computed.
                    Succeeded = ParentFitsFile.BuildListOfMatchedStars(PM)
            End Select

            Return Succeeded AndAlso ParentFitsFile.ListOfExtractedStars.Count > 0

        Catch ex As Exception
            ' Any failure, such as a missing file or header, is logged with a fixed message and
            ' reported as False.
            Logger.Log(Logger.LogType.ErrorM, "Computation of extracted stars coordinates failed", Nothing)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sequential form of the method above. It walks the list in order and stops at the first star
    ''' that already has coordinates, so stars after it keep whatever values they had. Its mode
    ''' handling differs too: single-file mode builds the matched list and every other mode
    ''' succeeds.
    ''' </summary>
    Public Overridable Function ComputeRaDecOfExtractedStars_old(PM As PersistentMemory) As Boolean
        Try
            If ParentFitsFile.ListOfExtractedStars.Count = 0 Then Return True
            If IsSomething(ParentFitsFile.ParentIDCardForm) Then ParentFitsFile.ParentIDCardForm.ReportProgress("Computing coords...")

            'PHD2 fix
            For Each star In ParentFitsFile.ListOfExtractedStars
                If Double.IsNaN(star.RAd) OrElse Double.IsNaN(star.DEd) OrElse (star.RAd = 0 AndAlso star.DEd = 0) Then
                    PixelXYtoRADecDegrees(star.X, star.Y, star.RAd, star.DEd)
                Else
                    Exit For
                End If
            Next
            Dim Succeeded As Boolean
            Select Case ParentFitsFile.PhotometryMode
                Case ePhotometryMode.SingleFile
                    Succeeded = ParentFitsFile.BuildListOfMatchedStars(PM)
                Case Else
                    Succeeded = True
            End Select
            Return Succeeded AndAlso ParentFitsFile.ListOfExtractedStars.Count > 0
        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "Computation of extracted stars coordinates failed", Nothing)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Reads the fifteen header values TR1_0 through TR1_14 into an array. If reading or converting
    ''' any key fails, the method returns Nothing, which makes the callers pass no distortion terms.
    ''' </summary>
    Public Function GetTR1distortionCoefficients() As Double()
        Try
            Dim TR1 As Double() = New Double(14) {}
            TR1(0) = ParentFitsFile.GetKeyValue("TR1_0")
            TR1(1) = ParentFitsFile.GetKeyValue("TR1_1")
            TR1(2) = ParentFitsFile.GetKeyValue("TR1_2")
            TR1(3) = ParentFitsFile.GetKeyValue("TR1_3")
            TR1(4) = ParentFitsFile.GetKeyValue("TR1_4")
            TR1(5) = ParentFitsFile.GetKeyValue("TR1_5")
            TR1(6) = ParentFitsFile.GetKeyValue("TR1_6")
            TR1(7) = ParentFitsFile.GetKeyValue("TR1_7")
            TR1(8) = ParentFitsFile.GetKeyValue("TR1_8")
            TR1(9) = ParentFitsFile.GetKeyValue("TR1_9")
            TR1(10) = ParentFitsFile.GetKeyValue("TR1_10")
            TR1(11) = ParentFitsFile.GetKeyValue("TR1_11")
            TR1(12) = ParentFitsFile.GetKeyValue("TR1_12")
            TR1(13) = ParentFitsFile.GetKeyValue("TR1_13")
            TR1(14) = ParentFitsFile.GetKeyValue("TR1_14")
            Return TR1
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Works the same way as the TR1 reader, for keys TR2_0 through TR2_14; both arrays must be
    ''' read for the distortion terms to be used.
    ''' </summary>
    Public Function GetTR2distortionCoefficients() As Double()
        Try
            Dim TR2 As Double() = New Double(14) {}
            TR2(0) = ParentFitsFile.GetKeyValue("TR2_0")
            TR2(1) = ParentFitsFile.GetKeyValue("TR2_1")
            TR2(2) = ParentFitsFile.GetKeyValue("TR2_2")
            TR2(3) = ParentFitsFile.GetKeyValue("TR2_3")
            TR2(4) = ParentFitsFile.GetKeyValue("TR2_4")
            TR2(5) = ParentFitsFile.GetKeyValue("TR2_5")
            TR2(6) = ParentFitsFile.GetKeyValue("TR2_6")
            TR2(7) = ParentFitsFile.GetKeyValue("TR2_7")
            TR2(8) = ParentFitsFile.GetKeyValue("TR2_8")
            TR2(9) = ParentFitsFile.GetKeyValue("TR2_9")
            TR2(10) = ParentFitsFile.GetKeyValue("TR2_10")
            TR2(11) = ParentFitsFile.GetKeyValue("TR2_11")
            TR2(12) = ParentFitsFile.GetKeyValue("TR2_12")
            TR2(13) = ParentFitsFile.GetKeyValue("TR2_13")
            TR2(14) = ParentFitsFile.GetKeyValue("TR2_14")
            Return TR2
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Variant for the parallel loop that takes a transform owned by the caller instead of building
    ''' one. Distortion terms and the image size are passed only when Name() matches the first
    ''' solver string and both coefficient arrays are read; every other case passes -1 sizes and no
    ''' arrays. The coefficients are read from the header again on each call.
    ''' </summary>
    Public Overridable Sub PixelXYtoRADecDegrees_parallel(X_Pix As Double, Y_Pix As Double, ByRef RA_deg As Double, ByRef Dec_deg As Double, WCS As WCStransform)
        If Name() = "PinPoint 32-bit" Then  'Apply rectifications only if PinPoint solving was used
            Dim TR1 As Double() = GetTR1distortionCoefficients()
            If IsSomething(TR1) Then
                Dim TR2 As Double() = GetTR2distortionCoefficients()
                If IsSomething(TR2) Then
                    Dim NAXIS1 As Integer, NAXIS2 As Integer
                    ParentFitsFile.NAXIS1(NAXIS1)
                    ParentFitsFile.NAXIS2(NAXIS2)
                    WCS.PixelXYtoRADecDegrees(X_Pix, Y_Pix, RA_deg, Dec_deg, NAXIS1, NAXIS2, TR1, TR2)
                Else
                    WCS.PixelXYtoRADecDegrees(X_Pix, Y_Pix, RA_deg, Dec_deg, -1, -1, Nothing, Nothing)
                End If
            Else
                WCS.PixelXYtoRADecDegrees(X_Pix, Y_Pix, RA_deg, Dec_deg, -1, -1, Nothing, Nothing)
            End If
        Else
            WCS.PixelXYtoRADecDegrees(X_Pix, Y_Pix, RA_deg, Dec_deg, -1, -1, Nothing, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Builds a new transform from the file's WCS header on every call. It then picks one of three
    ''' paths by Name(): distortion terms as in the parallel variant, the stored scale-and-angle
    ''' solve result, or the plain transform.
    ''' </summary>
    Public Overridable Sub PixelXYtoRADecDegrees(X_Pix As Double, Y_Pix As Double, ByRef RA_deg As Double, ByRef Dec_deg As Double)
        Dim WCS As WCStransform = New WCStransform(ParentFitsFile.WCS_header, PM.MainLevel.WcslibSupported)
        If Name() = "PinPoint 32-bit" Then  'Apply rectifications only if PinPoint solving was used
            Dim TR1 As Double() = GetTR1distortionCoefficients()
            If IsSomething(TR1) Then
                Dim TR2 As Double() = GetTR2distortionCoefficients()
                If IsSomething(TR2) Then
                    Dim NAXIS1 As Integer, NAXIS2 As Integer
                    ParentFitsFile.NAXIS1(NAXIS1)
                    ParentFitsFile.NAXIS2(NAXIS2)
                    WCS.PixelXYtoRADecDegrees(X_Pix, Y_Pix, RA_deg, Dec_deg, NAXIS1, NAXIS2, TR1, TR2)
                Else
                    WCS.PixelXYtoRADecDegrees(X_Pix, Y_Pix, RA_deg, Dec_deg, -1, -1, Nothing, Nothing)
                End If
            Else
                WCS.PixelXYtoRADecDegrees(X_Pix, Y_Pix, RA_deg, Dec_deg, -1, -1, Nothing, Nothing)
            End If
        ElseIf Name() = "PlateSolve3" AndAlso Not IsDSSimage(ParentFitsFile.FileName) Then
            If Not ParentFitsFile.PS3result.Success Then
                WCS.PixelXYtoRADecDegrees(X_Pix, Y_Pix, RA_deg, Dec_deg, -1, -1, Nothing, Nothing)
            Else
                Dim NAXIS1 As Integer, NAXIS2 As Integer
                ParentFitsFile.NAXIS1(NAXIS1)
                ParentFitsFile.NAXIS2(NAXIS2)
                ' The reference pixel is the image centre, and with "/" the halves stay
                ' fractional; for example, NAXIS1 = 2001 gives 1000.5. The solved centre, the
                ' arcsec-per-pixel scale and the position angle define the mapping, so the WCS
                ' header is not read on this path.
                Dim tup As (Double, Double) = XYToRaDecUsingPicScaleAndRotAngle(X_Pix, Y_Pix, NAXIS1 / 2, NAXIS2 / 2, ParentFitsFile.PS3result.RaSolved_deg, ParentFitsFile.PS3result.DecSolved_deg, ParentFitsFile.PS3result.PixScale_arcsec_per_pixel, ParentFitsFile.PS3result.PositionAngle_deg)
                RA_deg = tup.Item1
                Dec_deg = tup.Item2
            End If
        Else
            WCS.PixelXYtoRADecDegrees(X_Pix, Y_Pix, RA_deg, Dec_deg, -1, -1, Nothing, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' This is the sky-to-pixel direction. It uses the same branch selection as
    ''' PixelXYtoRADecDegrees, so both directions agree on which model applies.
    ''' </summary>
    Public Overridable Sub RADecDegreesToPixelXY(RA_deg As Double, Dec_deg As Double, ByRef X_Pix As Double, ByRef Y_Pix As Double)
        Dim WCS As WCStransform = New WCStransform(ParentFitsFile.WCS_header, PM.MainLevel.WcslibSupported)
        If Name() = "PinPoint 32-bit" Then  'Apply rectifications only if PinPoint solving was used
            Dim TR1 As Double() = GetTR1distortionCoefficients()
            If IsSomething(TR1) Then
                Dim TR2 As Double() = GetTR2distortionCoefficients()
                If IsSomething(TR2) Then
                    Dim NAXIS1 As Integer, NAXIS2 As Integer
                    ParentFitsFile.NAXIS1(NAXIS1)
                    ParentFitsFile.NAXIS2(NAXIS2)
                    WCS.RADecDegreesToPixelXY(RA_deg, Dec_deg, X_Pix, Y_Pix, NAXIS1, NAXIS2, TR1, TR2)
                Else
                    WCS.RADecDegreesToPixelXY(RA_deg, Dec_deg, X_Pix, Y_Pix, -1, -1, Nothing, Nothing)
                End If
            Else
                WCS.RADecDegreesToPixelXY(RA_deg, Dec_deg, X_Pix, Y_Pix, -1, -1, Nothing, Nothing)
            End If
        ElseIf Name() = "PlateSolve3" AndAlso Not IsDSSimage(ParentFitsFile.FileName) Then
            If Not ParentFitsFile.PS3result.Success Then
                WCS.RADecDegreesToPixelXY(RA_deg, Dec_deg, X_Pix, Y_Pix, -1, -1, Nothing, Nothing)
            Else
                Dim NAXIS1 As Integer, NAXIS2 As Integer
                ParentFitsFile.NAXIS1(NAXIS1)
                ParentFitsFile.NAXIS2(NAXIS2)
                Dim tup As (Double, Double) = RaDecToXYUsingPicScaleAndRotAngle(RA_deg, Dec_deg, NAXIS1 / 2, NAXIS2 / 2, ParentFitsFile.PS3result.RaSolved_deg, ParentFitsFile.PS3result.DecSolved_deg, ParentFitsFile.PS3result.PixScale_arcsec_per_pixel, ParentFitsFile.PS3result.PositionAngle_deg)
                X_Pix = tup.Item1
                Y_Pix = tup.Item2
            End If
        Else
            WCS.RADecDegreesToPixelXY(RA_deg, Dec_deg, X_Pix, Y_Pix, -1, -1, Nothing, Nothing)
        End If
    End Sub
    Public Overridable Function RADecDegreesToPixelXY_RequiresWCS() As Boolean
    End Function
    ''' <summary>
    ''' Maps the four corner pixels, from (1,1) to (NAXIS1,NAXIS2) in 1-based form, to the sky and
    ''' returns the minimum and maximum RA and Dec among them. On any failure the ByRef outputs keep
    ''' the values the caller passed in.
    ''' </summary>
    Public Overridable Sub GetImageBoundariesInRaDec(ByRef FromRAd As Double, ByRef ToRAd As Double, ByRef FromDECd As Double, ByRef ToDECd As Double, Optional Overshoot As Boolean = False)
        Try
            Dim NAXIS1 As Integer = ParentFitsFile.GetKeyValue("NAXIS1")
            Dim NAXIS2 As Integer = ParentFitsFile.GetKeyValue("NAXIS2")
            Dim RAs(3), DECs(3) As Double
            Dim XYs() As (Double, Double) = {(1, 1), (NAXIS1, 1), (1, NAXIS2), (NAXIS1, NAXIS2)}
            For i = 0 To 3
                PixelXYtoRADecDegrees(XYs(i).Item1, XYs(i).Item2, RAs(i), DECs(i))
            Next i
            ' Determine maximum and minimum values
            FromRAd = RAs.Min()
            ToRAd = RAs.Max()
            FromDECd = DECs.Min()
            ToDECd = DECs.Max()

        Catch
        End Try
    End Sub
    Public Overridable Sub GetImageCenterRAdDEdRadiusd(ByRef RAd As Double, ByRef DEd As Double, ByRef Radiusd As Double)
        Try
            ' CenterRAd returns hours, so multiplying by 15 gives degrees; for example, 6 h
            ' becomes 90 degrees.
            RAd = CenterRAd() * 15
            DEd = CenterDEd()

            Dim Xc As Double, Yc As Double
            ' The sky centre is projected back to pixels because it need not sit at the geometric
            ' middle of the image.
            RADecDegreesToPixelXY(RAd, DEd, Xc, Yc)
            Dim NAXIS1 As Integer = ParentFitsFile.GetKeyValue("NAXIS1")
            Dim NAXIS2 As Integer = ParentFitsFile.GetKeyValue("NAXIS2")
            ' Calculate the maximum distance from (X, Y) to each corner
            Dim X, Y, XDist, YDist, DistFromCenter, MaxDist, ScaleArcSecPerPixel As Double
            MaxDist = 0.0
            ' The corners here are 0-based, from (0,0) to (NAXIS1,NAXIS2), unlike the 1-based
            ' corners in GetImageBoundariesInRaDec.
            Dim NAXIS1s() As Integer = {0, NAXIS1, 0, NAXIS1}
            Dim NAXIS2s() As Integer = {0, 0, NAXIS2, NAXIS2}
            For i As Integer = 0 To 3
                X = NAXIS1s(i)
                Y = NAXIS2s(i)
                XDist = X - Xc
                YDist = Y - Yc
                DistFromCenter = Math.Sqrt(XDist * XDist + YDist * YDist)
                If DistFromCenter > MaxDist Then MaxDist = DistFromCenter
            Next
            ScaleArcSecPerPixel = ImageScaleArcSec()
            ' The largest corner distance in pixels, times arcsec per pixel, divided by 3600 gives
            ' degrees. For example, a centre at (1000,750) in a 2000x1500 image is 1250 pixels
            ' from each corner, and at 2 arcsec per pixel that is 2500 arcsec, about 0.694
            ' degrees.
            Radiusd = MaxDist * ScaleArcSecPerPixel / 3600.0
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Returns the X scale in arcsec per pixel. From header values it treats XPIXSZ as microns and
    ''' FOCALLEN as millimetres, since 206.265 is 206265 arcsec per radian times 1e-3; for example,
    ''' 3.76 and 1000 give about 0.776. Without both values it asks ImageScaleArcSecFromWCS using
    ''' this solver's WCS_header, and a -1 result or any exception falls back to the stored
    ''' ArcSecPerPixel setting.
    ''' </summary>
    Public Function ImageScaleArcSec() As Double
        Try
            Dim s As String
            Dim XPixSz As Double = 0.0
            Dim FL As Double
            s = ParentFitsFile.GetKeyValue("FOCALLEN")
            If s <> "" Then
                Dim comment As String = ParentFitsFile.GetKeyComment("FOCALLEN")
                ' A focal length whose key comment mentions inches is converted to millimetres;
                ' for example, 40 becomes 1016.
                If comment.ToLower.Contains("inch") Then
                    FL = CDbl(s) * 25.4
                Else
                    FL = CDbl(s)
                End If
            End If
            s = ParentFitsFile.GetKeyValue("XPIXSZ")
            If s <> "" Then XPixSz = CDbl(s)
            If FL <> 0.0 AndAlso XPixSz <> 0.0 Then
                Return XPixSz / FL * 206.265
            End If
            Dim ArcSecPerPixel As Double = ImageScaleArcSecFromWCS(WCS_header)
            If ArcSecPerPixel = -1 Then Return PM.MainLevel.ArcSecPerPixel
            Return ArcSecPerPixel
        Catch ex As Exception
            Return PM.MainLevel.ArcSecPerPixel
        End Try
    End Function
    ''' <summary>
    ''' Same computation as ImageScaleArcSec but using YPIXSZ. The WCS fallback and the stored
    ''' setting are the same as for X, so both methods give one value when pixel sizes are absent.
    ''' </summary>
    Public Function ImageScaleYArcSec() As Double
        Try
            Dim s As String
            Dim YPixSz As Double = 0.0
            Dim FL As Double
            s = ParentFitsFile.GetKeyValue("FOCALLEN")
            If s <> "" Then
                Dim comment As String = ParentFitsFile.GetKeyComment("FOCALLEN")
                If comment.ToLower.Contains("inch") Then
                    FL = CDbl(s) * 25.4
                Else
                    FL = CDbl(s)
                End If
            End If
            s = ParentFitsFile.GetKeyValue("YPIXSZ")
            If s <> "" Then YPixSz = CDbl(s)
            If FL <> 0.0 AndAlso YPixSz <> 0.0 Then
                Return YPixSz / FL * 206.265
            End If
            Dim ArcSecPerPixel As Double = ImageScaleArcSecFromWCS(WCS_header)
            If ArcSecPerPixel = -1 Then Return PM.MainLevel.ArcSecPerPixel
            Return ArcSecPerPixel
        Catch ex As Exception
            Return PM.MainLevel.ArcSecPerPixel
        End Try
    End Function
    ''' <summary>
    ''' Returns the centre RA in hours. CCVALS1 takes priority over CRVAL1. Colon-separated text is
    ''' turned into space-separated text for the degree converter, and plain numbers are read as
    ''' degrees; every form is divided by 15 at the end.
    ''' </summary>
    Public Function CenterRAd() As Double
        Dim s As String = ParentFitsImage.Header.GetKeyValue("CCVALS1")
        If s = "" Then Return CDbl(ParentFitsImage.Header.GetKeyValue("CRVAL1")) / 15
        If InString(s, ":", False) Then
            Return ConvertSpaceDelimitedRAtoDegrees(ReplaceInStr(s, ":", " ")) / 15
        Else
            Return CDbl(s) / 15
        End If
    End Function
    ''' <summary>
    ''' Returns the centre declination in degrees, with the same key priority as CenterRAd but no
    ''' division by 15. The colon branch reads CCVALS2 from the header again rather than reusing s,
    ''' which gives the same text.
    ''' </summary>
    Public Function CenterDEd() As Double
        Dim s As String = ParentFitsImage.Header.GetKeyValue("CCVALS2")
        If s = "" Then Return CDbl(ParentFitsImage.Header.GetKeyValue("CRVAL2"))
        If InString(s, ":", False) Then
            Return ConvertSpaceDelimitedDECtoDegrees(ReplaceInStr(ParentFitsImage.Header.GetKeyValue("CCVALS2"), ":", " "))
        Else
            Return CDbl(s)
        End If
    End Function
    ''' <summary>
    ''' Copies the eight linear WCS values from the image header into this solver's WCS_header. If
    ''' any value fails to convert it returns False, and the fields assigned before that failure
    ''' stay changed.
    ''' </summary>
    Public Function PopulateSolverWCSHeader() As Boolean
        Try
            WCS_header.CD1_1 = CDbl(ParentFitsImage.Header.GetKeyValue("CD1_1"))
            WCS_header.CD1_2 = CDbl(ParentFitsImage.Header.GetKeyValue("CD1_2"))
            WCS_header.CD2_1 = CDbl(ParentFitsImage.Header.GetKeyValue("CD2_1"))
            WCS_header.CD2_2 = CDbl(ParentFitsImage.Header.GetKeyValue("CD2_2"))
            WCS_header.CRPIX1 = CDbl(ParentFitsImage.Header.GetKeyValue("CRPIX1"))
            WCS_header.CRPIX2 = CDbl(ParentFitsImage.Header.GetKeyValue("CRPIX2"))
            WCS_header.CRVAL1 = CDbl(ParentFitsImage.Header.GetKeyValue("CRVAL1"))
            WCS_header.CRVAL2 = CDbl(ParentFitsImage.Header.GetKeyValue("CRVAL2"))
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Writes nine lines to a .wcs file named after the FITS file inside its memory folder: the
    ''' solver name, CRPIX1, CRPIX2, the four CD terms, then the reference RA and Dec. Values are
    ''' written as header text, except under the third solver name, where the centre comes from
    ''' CCVALS converted to decimal degrees. Returns False on any failure.
    ''' </summary>
    Public Overridable Function WriteWCSHeaderToFile(FitsFilePath As String) As Boolean
        Try
            Dim AstrometryFolder As String = GetMemoryFolderFromFileName(FitsFilePath)
            Try
                ' MkDir throws when the folder already exists, so that error is ignored and the
                ' write goes ahead.
                MkDir(AstrometryFolder)
            Catch ex As Exception
            End Try
            Dim WCSfile As String = AstrometryFolder + "\" + RemoveFileExtension(ExtractFileNameFromPath(FitsFilePath)) + ".wcs"
            Dim utf8WithoutBom = New System.Text.UTF8Encoding(False) ' Did NOT work with PW PHD solvers if you don't do this
            ' The append flag is False, so an existing .wcs file is overwritten.
            Using sw As IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(WCSfile, False, utf8WithoutBom)
                sw.WriteLine(Name())
                sw.WriteLine(ParentFitsImage.Header.GetKeyValue("CRPIX1"))
                sw.WriteLine(ParentFitsImage.Header.GetKeyValue("CRPIX2"))
                sw.WriteLine(ParentFitsImage.Header.GetKeyValue("CD1_1"))
                sw.WriteLine(ParentFitsImage.Header.GetKeyValue("CD1_2"))
                sw.WriteLine(ParentFitsImage.Header.GetKeyValue("CD2_1"))
                sw.WriteLine(ParentFitsImage.Header.GetKeyValue("CD2_2"))
                If Name() = "WCSAutoSolver" Then     'if CR96-DR2 catalog used then the image center coordinates are in FITS heasder key
                    'CRVAL1 and CRVAL2 not specified in sigma fov file.  They are spcified as literal sextuple strings in keys CCVALS1 and CCVALS2

                    sw.WriteLine(ConvertSpaceDelimitedRAtoDegrees(ReplaceInStr(ParentFitsImage.Header.GetKeyValue("CCVALS1"), ":", " ")).ToString)      'We need them as decimal number strings in the .wcs file
                    sw.WriteLine(ConvertSpaceDelimitedDECtoDegrees(ReplaceInStr(ParentFitsImage.Header.GetKeyValue("CCVALS2"), ":", " ")).ToString)
                Else
                    sw.WriteLine(ParentFitsImage.Header.GetKeyValue("CRVAL1"))
                    sw.WriteLine(ParentFitsImage.Header.GetKeyValue("CRVAL2"))
                End If
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Ends the process named BlindSolver and deletes, from the FITS file's folder, every file
    ''' ending in .axy, .awcs, .err.txt, .out.txt or .xylist, leaving out the FITS path itself. A
    ''' file that cannot be deleted is skipped, and any other error ends the cleanup without notice.
    ''' </summary>
    Public Sub PinPoint_CleanUpAnsvrFilesAndProcesses(FitsFilePath As String)
        Try
            KillProcess("BlindSolver", True)
            Dim targetDir As String = IO.Path.GetDirectoryName(FitsFilePath)
            ' The same find, exclude and delete block repeats once per suffix, so a new suffix
            ' needs another block like it.
            Dim fileEndVariable As String = ".axy"
            Dim filesToDelete() As String = System.IO.Directory.GetFiles(targetDir, "*" & fileEndVariable)
            ' Exclude the specific filename
            filesToDelete = filesToDelete.Where(Function(file) Not String.Equals(file, FitsFilePath, StringComparison.OrdinalIgnoreCase)).ToArray()
            For Each filename As String In filesToDelete
                Try
                    System.IO.File.Delete(filename)
                Catch e As Exception
                End Try
            Next
            fileEndVariable = ".awcs"
            filesToDelete = System.IO.Directory.GetFiles(targetDir, "*" & fileEndVariable)
            filesToDelete = filesToDelete.Where(Function(file) Not String.Equals(file, FitsFilePath, StringComparison.OrdinalIgnoreCase)).ToArray()
            For Each filename As String In filesToDelete
                Try
                    System.IO.File.Delete(filename)
                Catch e As Exception
                End Try
            Next
            fileEndVariable = ".err.txt"
            filesToDelete = System.IO.Directory.GetFiles(targetDir, "*" & fileEndVariable)
            filesToDelete = filesToDelete.Where(Function(file) Not String.Equals(file, FitsFilePath, StringComparison.OrdinalIgnoreCase)).ToArray()
            For Each filename As String In filesToDelete
                Try
                    System.IO.File.Delete(filename)
                Catch e As Exception
                End Try
            Next
            fileEndVariable = ".out.txt"
            filesToDelete = System.IO.Directory.GetFiles(targetDir, "*" & fileEndVariable)
            filesToDelete = filesToDelete.Where(Function(file) Not String.Equals(file, FitsFilePath, StringComparison.OrdinalIgnoreCase)).ToArray()
            For Each filename As String In filesToDelete
                Try
                    System.IO.File.Delete(filename)
                Catch e As Exception
                End Try
            Next
            fileEndVariable = ".xylist"
            filesToDelete = System.IO.Directory.GetFiles(targetDir, "*" & fileEndVariable)
            filesToDelete = filesToDelete.Where(Function(file) Not String.Equals(file, FitsFilePath, StringComparison.OrdinalIgnoreCase)).ToArray()
            For Each filename As String In filesToDelete
                Try
                    System.IO.File.Delete(filename)
                Catch e As Exception
                End Try
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Strips the solve keys: projection types, reference pixel and value, CD matrix, CDELT and
    ''' CROTA, the centre strings, SOLVER, PLTSOLVD and all thirty TR coefficients. After this,
    ''' GetTR1distortionCoefficients and GetTR2distortionCoefficients can no longer read their keys.
    ''' </summary>
    Public Sub RemoveWCSHeaderKeys(Optional UpdateFileToo As Boolean = False)
        ' On Error Resume Next lets the removal continue past any key whose removal fails.
        On Error Resume Next
        ParentFitsImage.Header.RemoveKey("CTYPE1")
        ParentFitsImage.Header.RemoveKey("CTYPE2")
        ParentFitsImage.Header.RemoveKey("CRPIX1")
        ParentFitsImage.Header.RemoveKey("CRPIX2")
        ParentFitsImage.Header.RemoveKey("CRVAL1")
        ParentFitsImage.Header.RemoveKey("CRVAL2")
        ParentFitsImage.Header.RemoveKey("CD1_1")
        ParentFitsImage.Header.RemoveKey("CD1_2")
        ParentFitsImage.Header.RemoveKey("CD2_1")
        ParentFitsImage.Header.RemoveKey("CD2_2")
        ParentFitsImage.Header.RemoveKey("CDELT1")
        ParentFitsImage.Header.RemoveKey("CDELT2")
        ParentFitsImage.Header.RemoveKey("CROTA1")
        ParentFitsImage.Header.RemoveKey("CROTA2")
        ParentFitsImage.Header.RemoveKey("CCVALS1")
        ParentFitsImage.Header.RemoveKey("CCVALS2")
        ParentFitsImage.Header.RemoveKey("CVALRM")
        ParentFitsImage.Header.RemoveKey("CVALRS")
        ParentFitsImage.Header.RemoveKey("SOLVER")
        ParentFitsImage.Header.RemoveKey("PLTSOLVD")
        ' Indices 0 to 14 match the fifteen-entry arrays read by the two TR coefficient readers.
        For i = 0 To 14
            ParentFitsImage.Header.RemoveKey("TR1_" & i.ToString)   'This keyword replaces TR1-1 made illegal by FitsWorks
            ParentFitsImage.Header.RemoveKey("TR2_" & i.ToString)   'This keyword replaces TR2-1 made illegal by FitsWorks
        Next
        ' The change is saved only when UpdateFileToo is set: the software stamp key is set and
        ' the image is written back through FitsImage_WriteImage. Otherwise only the in-memory
        ' header changes.
        If UpdateFileToo Then
            ParentFitsImage.Header.SetKey("PHOTOMSW", "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion(), True, -1)
            FitsImage_WriteImage(PM, ParentFitsImage, 0, Nothing)
        End If
    End Sub
End Class
