' Wraps one FITS image for plate solving and photometry. It loads the file, turning three-axis
' data and Bayer color data into a single grayscale plane, adds missing header keywords, draws a
' contrast-stretched display bitmap, and reads typed values from the header, falling back to other
' keywords and to saved settings. Solve chooses the configured solver and catalog, then tries
' cached .wcs/.exs2 files, then header WCS with fresh star extraction, then a full solve; the
' later steps all read the resulting WCS_header and ListOfExtractedStars. BuildListOfMatchedStars
' pairs extracted stars with catalog stars, and the FindNearest methods search those lists by
' pixel or sky position. Option Compare Text makes every = and <> on strings here
' case-insensitive; .NET methods such as Contains and StartsWith stay case-sensitive.
Option Compare Text

Imports System.IO
Imports System.Net
Imports System.Threading
Imports MyFITS

Partial Public Class FitsFile

  ''' <summary>
  ''' SingleFile is 0. Where PhotometryMode is used directly as a Boolean, as in "PhotometryMode
  ''' AndAlso ...", SingleFile counts as False and any other mode as True.
  ''' </summary>
  Public Enum ePhotometryMode
    SingleFile = 0
    MultiFile = 1
    DiscoverVariables = 2
  End Enum

  ''' <summary>
  ''' Holds one solver's outcome: a success flag, the solved center in degrees, the pixel scale in
  ''' arcsec per pixel and the position angle in degrees. PS3result keeps one per file.
  ''' </summary>
  Public Structure PlateSolve3Result
    Public Success As Boolean
    Public RaSolved_deg As Double
    Public DecSolved_deg As Double
    Public PixScale_arcsec_per_pixel As Double
    Public PositionAngle_deg As Double
  End Structure

  'NOTE: each image extracted star is flagged with this usage
  Public Class PhoransoStar
    ''' <summary>
    ''' X and Y are the star's pixel position in the image. FindNearestExtractedStar,
    ''' FindNearestMatchedStar and the FWHM fitter read them.
    ''' </summary>
    Public X As Double
    Public Y As Double
    Public HFD As Double
    ''' <summary>
    ''' A value of 0 or less means not measured. CalculateStarsAndImageFWHM only averages values
    ''' above 0, and RemoveFWHMoutliers drops stars whose FWHM is 0 or NaN.
    ''' </summary>
    Public FWHM As Double
    ''' <summary>
    ''' RAd and DEd are the sky position in degrees. Catalog matching, sorting and the RA/Dec-based
    ''' searches compare them with AngularSeparation.
    ''' </summary>
    Public RAd As Double
    Public DEd As Double
    Public snr As Integer
    ''' <summary>
    ''' When several stars match one catalog Id, flux picks the one kept. It is also compared with
    ''' MedianFlux in FindNearestMatchedStar_RADEbased.
    ''' </summary>
    Public flux As Long
    Public Usage As String
    ''' <summary>
    ''' Starts as an empty record. BuildListOfMatchedStars overwrites it with the matched catalog
    ''' star's PCS. De-duplication treats a null or empty PCS.Id as a star with no catalog identity.
    ''' </summary>
    Public PCS As PhotometricCatalogBase.PCS = New PhotometricCatalogBase.PCS 'found in Photometric Catalog
    Public UCAC4CrossRefID As String 'UCAC4 id of the PCS if PCS is retrieved from APASS
    Public Disabled As Boolean 'Phoranso user has opted to ignore this star when display Lightcurves
  End Class

  ''' <summary>
  ''' One variable-star entry built by RetrieveVSXVarsInFOV from the downloaded list. RA and Dec are
  ''' degrees taken from the item's 2000 coordinates. Magnitudes, period and epoch stay strings as
  ''' delivered.
  ''' </summary>
  Public Class VSXStar
    Public Name As String
    Public AUID As String 'https://www.aavso.org/frequently-asked-questions-what-auid "Each star is assigned a unique number called an AUID (AAVSO Unique Identifier). The AUID is the same as the ACS ID (AAVSO Codes Service ID)"
    Public VariabilityType As String
    Public Category As String
    Public MinMag As String
    Public MaxMag As String
    Public Period As String
    Public Epoch As String
    Public RA As Double
    Public Dec As Double
    ''' <summary>
    ''' ImageX and ImageY are this image's pixel position for the star, computed when the list is
    ''' built. Entries outside the image are never added. FindNearestVariableStar compares against
    ''' these values.
    ''' </summary>
    Public ImageX As Double
    Public ImageY As Double
  End Class

  'MAIN 
  Public FileName As String
  ''' <summary>
  ''' Every keyword accessor in this class goes through MyFitsImage.Header, so the first constructor
  ''' or LoadFile must set MyFitsImage before any of them is called.
  ''' </summary>
  Public MyFitsImage As FITSImage
  Public MasterBitMap As Bitmap = Nothing  'created from MyFitsImage
  Public mFastBitMap As FastBitmap 'created from MasterBitMap - dimensions are scaled, and rotations applied
  Public PM As PersistentMemory
  Public ParentIDCardForm As IDCardForm
  ''' <summary>
  ''' Nothing here gives the enum's zero value, SingleFile.
  ''' </summary>
  Public PhotometryMode As ePhotometryMode = Nothing
  ''' <summary>
  ''' True once mFastBitMap matches the current settings. RefreshFastBitmapContents returns early
  ''' while it is True. LoadFile and ReplaceImageInExistingFitsFile clear it to force a rebuild.
  ''' </summary>
  Public Scaled As Boolean = Nothing
  Public Mean As Double
  Public StdDev As Double
  Public Min As Double
  Public Max As Double
  Public Range As Double
  Public Contrast As Double = 1
  ''' <summary>
  ''' When set, the next RefreshFastBitmapContents rebuilds MasterBitMap with the current Contrast
  ''' before scaling, then clears the flag.
  ''' </summary>
  Public ContrastHasChanged As Boolean = Nothing
  Public NegativeImage As Boolean = Nothing
  ''' <summary>
  ''' Passed to FastBitmap.Rotate. Rotated treats 0, 180 and 360 as not rotated.
  ''' </summary>
  Public RotationAngle As Integer = Nothing 'in degrees
  ''' <summary>
  ''' Display size as a fraction of NAXIS1/NAXIS2. Init replaces a 0 with 1.0 so the bitmap never
  ''' collapses to zero size.
  ''' </summary>
  Public ScaleFactor As Double = 0.75
  Public MaxScaleFactor As Double = 1.0
  Public MinScaleFactor As Double = 0.25
  Public FWHMarcsec As Double
  Public FWHMnbrStarsUsed As Integer
  Public ScaledWidth As Integer
  Public ScaledHeight As Integer
  Public MirrorFile As Boolean = False
  ''' <summary>
  ''' Set only by Init. RefreshFastBitmapContents does nothing until Init has run, even if
  ''' MasterBitMap exists.
  ''' </summary>
  Private Initialized As Boolean = False
  Public AstrometricallySolved As Boolean = False
  Private ExtractedStarsLoaded As Boolean = False
  ''' <summary>
  ''' While True, BuildListOfMatchedStars returns at once. While False, the FindNearestMatched,
  ''' Variable and Catalog searches only return the 99.9E+100 "not found" distance.
  ''' </summary>
  Public CatalogMatchingCompleted As Boolean = False
  ''' <summary>
  ''' Created by Init. It is filled from the header (RetrieveWCSInfo), from a cached .wcs file, or
  ''' from the solver after Solve. Each WCStransform built in this class is constructed from it.
  ''' </summary>
  Public WCS_header As WCStransform.iWCSheader
  Public HasListOfVSXStarsBeenRetrieved As Boolean = False
  Public HasListOfAAVSOcompStarsBeenRetrieved As Boolean = False

  ''' <summary>
  ''' Latest readable failure text. Solve, HandleBayerColorFitsFile, RetrieveRAandDEC and
  ''' BuildListOfMatchedStars set it.
  ''' </summary>
  Public SolveError As String
  ''' <summary>
  ''' True when Solve accepted the header WCS plus a fresh star extraction instead of running the
  ''' solver.
  ''' </summary>
  Public SolvingSkipped As Boolean = False

  Private Logger As New Logger
  ''' <summary>
  ''' -1 means not computed yet. FindNearestMatchedStar_RADEbased fills it once through
  ''' CalculateMedianFlux and never refreshes it, even if the star list changes later.
  ''' </summary>
  Private MedianFlux As Integer = -1

  ''' <summary>
  ''' -1 in these three means unknown. BuildListOfMatchedStars asks the solver for center and radius
  ''' while both center values are still -1, or while the radius is negative or NaN.
  ''' </summary>
  Public ImageCenterRAd As Double = -1
  Public ImageCenterDEd As Double = -1
  Public ImageRadiusd As Double = -1

  Public UseOptimizedPositions As Boolean
  Public IsBlindSolved As Boolean
  ''' <summary>
  ''' When True, the RA/Dec-based nearest-star searches convert the position to pixels and search by
  ''' pixel distance instead of sky distance.
  ''' </summary>
  Public HasDoubleInstanceStars As Boolean

  ''' <summary>
  ''' Created during field initialization with a reference back to this instance, before either
  ''' constructor body runs.
  ''' </summary>
  Public DoubleInstanceHandler As DoubleInstanceStars = New DoubleInstanceStars(Me)

  Public NbrExtractedStars As Integer
  Public NbrUCAC4catalogStars As Integer
  Public NbrMatchedStars As Integer

  Public PS3result As PlateSolve3Result = New PlateSolve3Result 'used only when solving with PS3

  ''' <summary>
  ''' The working star list. After catalog matching it holds at most one star per catalog Id.
  ''' SaveExtractedStars writes it to .exs2.
  ''' </summary>
  Public ListOfExtractedStars As New List(Of PhoransoStar)
  ''' <summary>
  ''' The star list before de-duplication, written to .exs3. The FindNearestOriginal methods fill it
  ''' from ListOfExtractedStars when they find it empty.
  ''' </summary>
  Public ListOfOriginalExtractedStars As New List(Of PhoransoStar)
  Public ListOfVSXStars As New List(Of VSXStar)

  'Solvers
  Public Solver As AstrometricSolverBase
  ''' <summary>
  ''' Solve chooses it through SelectReferencePhotometricCatalog. SetMaxMatchDistanceDegrees,
  ''' BuildListOfMatchedStars and FindNearestCatalogStar read it without a null check.
  ''' </summary>
  Public PhotometricCatalog As PhotometricCatalogBase

  Private DownloadStringCompleted As Boolean = False 'AAVSO VSX: used to determine when the asynchronous call ended/failed
  Private DownloadFileCompleted As Boolean = False 'AAVSO VSX: used to determine when the asynchronous call ended/failed
  Private DownloadedString As String 'contains the raw information downloaded as XML from AAVSO VSX
  Private DownloadedFile As String 'contains the raw information downloaded as XML from AAVSO VSX saved in a file

  ''' <summary>
  ''' Resets display settings and the solved, loaded and VSX flags, and creates a fresh WCS_header.
  ''' RefreshFastBitmapContents does nothing until this has run. Because RotationAngle is an
  ''' Integer, a fractional angle is rounded: 12.6 becomes 13.
  ''' </summary>
  Public Sub Init(Optional mNegativeImage As Boolean = True, Optional mRotationAngle As Double = 0, Optional mScaleFactor As Double = 0.5, Optional mContrast As Double = 0.5)
    ' A zero scale would give a 0×0 bitmap in RebuildFastBitMap_From_MasterBitmap, so zero means
    ' full size instead. A zero contrast falls back to the middle slider value.
    If mScaleFactor = 0.0 Then mScaleFactor = 1.0
    If mContrast = 0.0 Then mContrast = 0.5

    Contrast = mContrast
    ScaleFactor = mScaleFactor
    RotationAngle = mRotationAngle
    NegativeImage = mNegativeImage

    Initialized = True
    MirrorFile = False
    AstrometricallySolved = False
    ExtractedStarsLoaded = False
    HasListOfVSXStarsBeenRetrieved = False
    WCS_header = New WCStransform.iWCSheader

  End Sub

  ''' <summary>
  ''' Wraps a FITSImage that is already loaded and takes FileName from it. Init still has to run
  ''' before the display methods do anything.
  ''' </summary>
  Public Sub New(mFitsImage As FITSImage, mPM As PersistentMemory, PMode As ePhotometryMode)
    MyFitsImage = mFitsImage
    FileName = mFitsImage.FullFileName
    PM = mPM
    PhotometryMode = PMode
  End Sub

  ''' <summary>
  ''' Sets only the mode. MyFitsImage stays Nothing until LoadFile runs, so header accessors fail
  ''' before then.
  ''' </summary>
  Public Sub New(ByVal pMode As Boolean)
    Me.PhotometryMode = pMode
  End Sub

  Public Sub Dispose()
    ' On Error Resume Next lets each later clean-up step run even if an earlier one throws.
    On Error Resume Next
    ListOfExtractedStars.Clear()
    ListOfVSXStars.Clear()

    If IsSomething(PhotometricCatalog) Then PhotometricCatalog.ListOfCatalogStars.Clear()

    If IsSomething(mFastBitMap) Then mFastBitMap.Dispose()
    If IsSomething(MasterBitMap) Then MasterBitMap.Dispose()

  End Sub

  ''' <summary>
  ''' Returns True for any angle other than 0, 180 and 360. For example, 90 or 270 gives True and
  ''' 180 gives False.
  ''' </summary>
  Public Function Rotated() As Boolean
    Return RotationAngle <> 0 AndAlso RotationAngle <> 360 AndAlso RotationAngle <> 180
  End Function

  ''' <summary>
  ''' Returns the bitmap inside mFastBitMap. Before the first rebuild mFastBitMap is Nothing, the
  ''' access throws, and Nothing is returned.
  ''' </summary>
  Public Function fBitMap() As Bitmap
    Dim FastBitmapImage As Bitmap

    Try
      FastBitmapImage = mFastBitMap.BaseBitmap
    Catch ex As Exception
      FastBitmapImage = Nothing
    End Try

    Return FastBitmapImage
  End Function

  ''' <summary>
  ''' Rebuilds both display bitmaps from MyFitsImage after its pixels were replaced. Clearing Scaled
  ''' is what makes RefreshFastBitmapContents rebuild instead of returning early. Errors are
  ''' swallowed.
  ''' </summary>
  Public Sub ReplaceImageInExistingFitsFile()
    'WARNING: this changes the image content and Header information, even though you are assigning a PixelMap having the Header information of the current image
    Try
      BuildMasterBitMap()
      Scaled = False
      RefreshFastBitmapContents()

    Catch ex As Exception

    End Try
  End Sub

  ''' <summary>
  ''' Reads FileName into MyFitsImage and optionally builds the display bitmaps. On failure it
  ''' returns False with ErrorMessage set; every Exit Function path returns the Boolean default
  ''' False. With ReadImageData False only the header is read, which skips the pixel check, Bayer
  ''' conversion and bitmap building.
  ''' </summary>
  Public Function LoadFile(ByRef mFileName As String, Optional CreateBitmap As Boolean = False, Optional ByRef ErrorMessage As String = "",
                           Optional ReadImageData As Boolean = True,
                           Optional ByRef IsBayerGrayScaleConvertedImage As Boolean = False) As Boolean
    ' Shared retry counter for every read failure. With the limit of 2, a file gets at most three
    ' FITSImage attempts, each retry after a half-second Wait.
    Dim NbrAttempts As Integer = 0
    Try
      'Note: The CrossProcessMutex variable is Disposed once it goes Out of scope
      Using mutex As New CrossProcessMutex("Phoranso_FitsFile_LoadFile", -1)
        WaitCursor(True)

        FileName = mFileName

        Dim BayerPattern As Boolean = False

        Dim bayerPaternString As String

        'Handle problematic fits files
        EnsureNetworkFileReady(FileName)

        ' Evaluated once. Even after a successful conversion, a three-axis file is excluded from
        ' the Bayer handling below.
        Dim Is3naxesFile As Boolean = FitsFile3naxes.Is3naxesFitsFile(FileName)
Validate3naxes:
        ' The file is copied next to itself as <base>.3fit, replacing any earlier copy, for
        ' example img\rgb.fit becomes img\rgb.3fit. FitsFile3naxes then converts from that copy
        ' after a 1.1 s pause.
        If Is3naxesFile Then
          Dim FullFileDirectory As String = IO.Path.GetDirectoryName(FileName)
          Dim FullFileLeft As String = IO.Path.GetFileNameWithoutExtension(FileName)
          Dim FullFileExtension As String = IO.Path.GetExtension(FileName)
          Dim OutputFileFullName As String = FullFileDirectory + "\" + FullFileLeft + ".3fit"
          If IO.File.Exists(OutputFileFullName) Then IO.File.Delete(OutputFileFullName)
          IO.File.Copy(mFileName, OutputFileFullName)
          Wait(1.1, False)
          Dim My3naxesFile As FitsFile3naxes = New FitsFile3naxes(OutputFileFullName, FileName)
          Dim Converted As Boolean = My3naxesFile.ConvertFile()
          ' A failed conversion ends the load with a generic message and False.
          If Converted = False Then
            WaitCursor(False)
            ErrorMessage = "Cannot load file: " + mFileName
            Exit Function
          End If
        End If

        ' Repeats until a header is read. Both an exception and a Nothing header trigger a retry,
        ' until the shared counter runs out.
        Do
          Try
            MyFitsImage = New FITSImage(FileName, Nothing, True, ReadImageData, True, True)
          Catch ex As Exception
            'The following is a hack needed to load files having 3 axes, e.g., rgb.fit
            If FitsFile3naxes.Is3naxesFitsFile(FileName) AndAlso NbrAttempts < 2 Then
              ' For three-axis files the retry jumps back to Validate3naxes, which repeats the
              ' copy and conversion before the next read.
              NbrAttempts += 1
              Wait(0.5, False)
              GoTo Validate3naxes
            End If
            ' Other read errors retry in place. After the second retry the exception text goes
            ' into ErrorMessage.
            If NbrAttempts < 2 Then
              NbrAttempts += 1
              Wait(0.5, False)
              Continue Do
            End If
            WaitCursor(False)
            ErrorMessage = "Cannot load file: " + mFileName + " " + ex.Message
            Exit Function
          End Try
          ' A header that comes back Nothing is retried the same way and finally reported as an
          ' empty header.
          If Not IsNothing(MyFitsImage.Header) Then
            Exit Do
          End If

          If NbrAttempts < 2 Then
            NbrAttempts += 1
            Wait(0.5, False)
          Else
            WaitCursor(False)
            ErrorMessage = "Empty Fits Header. Cannot open file: " + mFileName
            Exit Function
          End If
        Loop

        ' When image data was requested, a missing pixel array is a failure even though the header
        ' loaded.
        If ReadImageData Then
          If IsNothing(MyFitsImage.Image) Then
            WaitCursor(False)
            ErrorMessage = "Error processing Fits Image data. Cannot open file: " + mFileName
            Exit Function
          End If
        End If

        bayerPaternString = GetKeyValue("BAYERPAT")
        ' A non-empty BAYERPAT marks single-plane color-sensor data. A conversion failure returns
        ' False here without setting ErrorMessage; the reason is left in SolveError.
        BayerPattern = bayerPaternString <> ""
        Dim HandleBayerResult As Boolean = False
        If (Not Is3naxesFile) AndAlso ReadImageData AndAlso BayerPattern Then
          HandleBayerResult = HandleBayerColorFitsFile(mFileName, bayerPaternString)
          If Not HandleBayerResult Then
            WaitCursor(False)
            Return False
          Else
            ' Tells the caller that the file on disk now holds a grayscale version.
            IsBayerGrayScaleConvertedImage = True
          End If

        End If

        If ReadImageData Then
          If CreateBitmap = True Then
            ' An existing MasterBitMap is kept. Only a missing one is built here.
            If IsNothing(MasterBitMap) Then BuildMasterBitMap()
          End If
        End If

        ' Cleared so that RefreshFastBitmapContents, called here or later, rebuilds the fast
        ' bitmap from the new image.
        Scaled = False

        If ReadImageData AndAlso CreateBitmap Then RefreshFastBitmapContents()

        WaitCursor(False)

      End Using
      ' Reached after the Using block has released the mutex.
      Return True
    Catch ex As Exception
      ' Exceptions outside the inner read loop show a message box, depending on PhotometryMode,
      ' and return False.
      If ex.Message <> "" Then
        If Not PhotometryMode Then MsgBox("Loading of FITS file " + mFileName + " failed: " + ex.Message, MsgBoxStyle.Exclamation, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion())
      Else
        If Not PhotometryMode Then MsgBox("Loading of FITS file " + mFileName + " failed", MsgBoxStyle.Exclamation, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion())
      End If
      WaitCursor(False)
      Return False
    End Try

  End Function

  ''' <summary>
  ''' Adds header keywords that later steps need, each derived from other keywords, and writes the
  ''' file once if anything changed. It returns True at once for frames whose type contains BIAS,
  ''' DARK, FLAT or STD, and for images with no type keyword. It returns False with ErrorMessage
  ''' when a value cannot be derived, and False without a message on any exception. Solver must
  ''' already be set.
  ''' </summary>
  Public Function MandatoryKeywordsCheck(ByRef ErrorMessage As String) As Boolean
    Try
      Dim ImgType As String = GetKeyValue("IMAGETYP")
      If ImgType = "" Then ImgType = GetKeyValue("IMGTYPE")

      If ImgType <> "" Then
        ' ToUpper is needed because String.Contains stays case-sensitive under Option Compare
        ' Text.
        If ImgType.ToUpper.Contains("BIAS") Then Return True
        If ImgType.ToUpper.Contains("DARK") Then Return True
        If ImgType.ToUpper.Contains("FLAT") Then Return True
        If ImgType.ToUpper.Contains("STD") Then Return True
      Else
        Return True
      End If

      Dim FitsModified As Boolean = False

      'Check that the Fits header contains the following keywords and, if not found, try to see if the values can be
      '  retrieved from other keywords
      '
      'Object RA: If not found in keyword OBJCTRA, try to compute it from other keywords
      'Object DEC: If not found in keyword OBJCTDEC, try to compute it from other keywords
      'Date-OBS: if not found, try to obtain it from other keywords
      If Not Solver.SupportsBlindSolving() Then
        ' Center coordinates are required only when the solver cannot solve without a starting
        ' position. RAd returns degrees, and dividing by 15 gives hours for the formatter, for
        ' example 83.82° becomes 5.588 h. Colons in the result are replaced with spaces.
        If GetKeyValue("OBJCTRA") = "" Then
          Dim tRAd As Double
          If RAd(tRAd) Then
            Dim s As String = Hours_Double_To_HHMMSS_String(tRAd / 15.0, 2).Replace(":", " ")
            AddKeyValue("OBJCTRA", s, "S", "Added by Phoranso")
            FitsModified = True
          Else
            ErrorMessage = "Mandatory FITS keywords missing to retrieve image center RA position"
            Return False
          End If
        End If
      End If

      If Not Solver.SupportsBlindSolving() Then
        ' The declination goes to the same formatter without any division.
        If GetKeyValue("OBJCTDEC") = "" Then
          Dim tdec As Double
          If DEd(tdec) Then
            Dim s As String = Hours_Double_To_HHMMSS_String(tdec, 2).Replace(":", " ")
            AddKeyValue("OBJCTDEC", s, "S", "Added by Phoranso")
            FitsModified = True
          Else
            ErrorMessage = "Mandatory FITS keywords missing to retrieve image center DEC position"
            Return False
          End If
        End If
      End If

      Dim JDmid As Double
      Dim tDateOBS As String = GetKeyValue("DATE-OBS")
      ' A DATE-OBS without a "T" has no time part and is replaced. The new value is the start of
      ' the exposure, as JDStartExp reads DATE-OBS: half the exposure before the mid-exposure
      ' instant (the mid instant itself when the header gives no exposure).
      If IsNothing(tDateOBS) OrElse tDateOBS = "" OrElse Not tDateOBS.Contains("T") Then
        ' DSS images are left unchanged. Example: a mid instant of JD 2460000.75 (06:00:00) with
        ' EXPTIME 120 becomes 05:59:00.000 in DATE-OBS.
        If Not IsDSSimage(FileName) Then
          If JDMidExp(JDmid) Then
            Dim Exp As Double
            Exposure(Exp)
            UpdateKeyValue("DATE-OBS", DateFromJD(JDmid - ((Exp / 2) / 60 / 60 / 24)).ToString("yyyy-MM-ddTHH:mm:ss.fff"), "Start exposure time. Modified by Phoranso")
            FitsModified = True
          Else
            ErrorMessage = "Mandatory FITS keywords missing to retrieve image mid exposure time"
            Return False
          End If
        End If
      End If

      'Add pixel size if not present
      If GetKeyValue("XPIXSZ") = "" Then
        Dim xPixSz As Double
        Dim sPixSz As String = GetKeyValue("PIXWIDTH")
        ' PIXWIDTH becomes XPIXSZ. When the PIXWIDTH comment mentions MM the value is treated as
        ' millimetres and multiplied by 1000, so 0.0054 becomes 5.4.
        If sPixSz <> "" Then
          xPixSz = CType(sPixSz, Double)
          Dim PixWidthComment As String = GetKeyComment("PIXWIDTH")
          If PixWidthComment.ToUpper.Contains("MM") Then xPixSz = xPixSz * 1000
          AddKeyValue("XPIXSZ", xPixSz.ToString, "S", "In micron. Added by Phoranso")
          FitsModified = True
        End If
      End If
      ' Same derivation for YPIXSZ from PIXHEIGH, including the millimetre check on its comment.
      If GetKeyValue("YPIXSZ") = "" Then
        Dim yPixSz As Double
        Dim sPixSz As String = GetKeyValue("PIXHEIGH")
        If sPixSz <> "" Then
          yPixSz = CType(sPixSz, Double)
          Dim PixWidthComment As String = GetKeyComment("PIXHEIGH")
          If PixWidthComment.ToUpper.Contains("MM") Then yPixSz = yPixSz * 1000
          AddKeyValue("YPIXSZ", yPixSz.ToString, "S", "In micron. Added by Phoranso")
          FitsModified = True
        End If
      End If

      'Convert inches to mm if required
      If GetKeyValue("FOCALLEN") <> "" Then
        Dim FocalLengthComment As String = GetKeyComment("FOCALLEN") '1000   /[inches] Focal Length (inches)
        ' A FOCALLEN whose comment mentions inches is rewritten in millimetres, for example 40
        ' becomes 1016. The header string is converted to Double implicitly before the
        ' multiplication.
        If FocalLengthComment.ToUpper.Contains("INCH") Then
          Dim focn As Double = GetKeyValue("FOCALLEN") * 25.4
          UpdateKeyValue("FOCALLEN", focn.ToString, "FOCALLEN converted to mm. Modified by Phoranso")
          FitsModified = True
        End If
      End If

      ' One write covers all additions. The file on disk is untouched when nothing was added.
      If FitsModified Then
        FitsImage_WriteImage(PM, MyFitsImage, 0, Nothing)
      End If

      Return True

    Catch ex As Exception
      Return False
    End Try

  End Function

  ''' <summary>
  ''' Reads the file again and splits it into red, green and blue planes with FitsColorConverter. It
  ''' then combines them into one grayscale plane that replaces MyFitsImage, keeping the old header.
  ''' The original file is renamed to &lt;base&gt;.bfit and the grayscale image is written with
  ''' FitsImage_WriteImage. Failures set SolveError and return False.
  ''' </summary>
  Private Function HandleBayerColorFitsFile(ByRef mFileName As String, BPatternS As String) As Boolean
    Try
      Dim ColorConverter As FitsColorConverter = New FitsColorConverter(mFileName, BPatternS)
      Dim pact As FITSImage

      Try
        pact = New FITSImage(mFileName, Nothing, True, True, False, True)
      Catch ex As Exception
        SolveError = "Can not open FITS file: " + mFileName
        Return False
      End Try

      Dim MyfImage As Double(,) = pact.Image

      ' A Nothing pattern means the data is not recognised as a Bayer mosaic, so the file is
      ' rejected as not color.
      Dim BPat As FitsColorConverter.BayerPattern = ColorConverter.DetermineBayerPattern(MyfImage)
      If IsNothing(BPat) Then
        SolveError = "Not a color FITS file: " + mFileName
        Return False
      End If

      If IsNothing(MyfImage) Then
        SolveError = "Incorrect image data in file: " + mFileName
        Return False
      End If

      ' The first array index is x (width) and the second is y (height). All three planes and the
      ' gray array use the same layout.
      Dim WidthOfColorPlane As Integer = MyfImage.GetLength(0)
      Dim HeightOfColorPlane As Integer = MyfImage.GetLength(1)
      Dim RedColorPlaneOfPlanes(WidthOfColorPlane - 1, HeightOfColorPlane - 1) As Double
      Dim GreenColorPlaneOfPlanes(WidthOfColorPlane - 1, HeightOfColorPlane - 1) As Double
      Dim BlueColorPlaneOfPlanes(WidthOfColorPlane - 1, HeightOfColorPlane - 1) As Double

      Dim ReturnValue As Boolean = ColorConverter.SplitImageColors_BayerSpreading(MyfImage, BPat, RedColorPlaneOfPlanes, GreenColorPlaneOfPlanes, BlueColorPlaneOfPlanes)

      If Not ReturnValue Then Return False

      'Convert image to gray scale
      Dim GrayArray(WidthOfColorPlane - 1, HeightOfColorPlane - 1) As Single
      ' Rows run in parallel. Each iteration writes only the cells of its own row y, so no lock is
      ' needed.
      Parallel.For(0, HeightOfColorPlane, Sub(y)
                                            For x As Integer = 0 To WidthOfColorPlane - 1
                                              'grayscale=0.2126 x red + 0.7152 x green + 0.0722 x blue
                                              GrayArray(x, y) = 0.2126F * RedColorPlaneOfPlanes(x, y) + 0.7152F * GreenColorPlaneOfPlanes(x, y) + 0.0722F * BlueColorPlaneOfPlanes(x, y)
                                            Next
                                          End Sub)
      ' The header is copied before MyFitsImage is replaced, then attached to the new grayscale
      ' image so the keywords carry over.
      Dim OldHeader As FITSHeader = New FITSHeader(MyFitsImage.Header)
      MyFitsImage = New FITSImage(mFileName, GrayArray, True, True)
      MyFitsImage.Header = OldHeader

      'mark file as Bayer 1 color plane of 3 derived from a color image
      MyFitsImage.Header.RemoveKey("BAYERPAT")
      ' With BAYERPAT removed just above, a later LoadFile of the written file does not convert it
      ' a second time. The COMMENT card records the conversion.
      MyFitsImage.Header.SetKey("COMMENT", "", "Bayer spreading and greyscale by Phoranso", True, -1)

      Dim FullFileDirectory As String = IO.Path.GetDirectoryName(MyFitsImage.FullFileName)
      Dim FullFileLeft As String = IO.Path.GetFileNameWithoutExtension(MyFitsImage.FileName)
      Dim FullFileExtension As String = IO.Path.GetExtension(MyFitsImage.FileName)
      ' Any earlier .bfit with the same name is deleted first, because File.Move fails when the
      ' target exists.
      If IO.File.Exists(FullFileDirectory + "\" + FullFileLeft + ".bfit") Then IO.File.Delete(FullFileDirectory + "\" + FullFileLeft + ".bfit")
      IO.File.Move(mFileName, FullFileDirectory + "\" + FullFileLeft + ".bfit")
      ' Writes the grayscale image. The 0 and Nothing arguments go to FitsImage_WriteImage
      ' unchanged.
      FitsImage_WriteImage(PM, MyFitsImage, 0, Nothing)

      Return True
    Catch

      Return False
    End Try
  End Function

  ''' <summary>
  ''' Brings mFastBitMap up to date. It does nothing before Init or while Scaled is True. It
  ''' rebuilds MasterBitMap first only when the contrast changed, then rescales, rotates and
  ''' optionally inverts. Errors are logged and return False.
  ''' </summary>
  Public Function RefreshFastBitmapContents() As Boolean
    Try
      If Not Initialized Then Return True 'nothing to be done since I should not be here
      If Scaled Then Return True 'nothing to be done since I should not be here

      If ContrastHasChanged Then
        BuildMasterBitMap()
        ContrastHasChanged = False
      End If
      RebuildFastBitMap_From_MasterBitmap()
      ' After a rebuild, repeated calls return early until LoadFile or
      ' ReplaceImageInExistingFitsFile clears Scaled again.
      Scaled = True

    Catch ex As Exception
      Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": RefreshBitmapContents failed - " + ex.Message, Nothing)
      WaitCursor(False)
      Return False
    End Try

  End Function

  ''' <summary>
  ''' Draws the full-size display bitmap from MyFitsImage using percentile contrast limits. It
  ''' resets ScaledWidth and ScaledHeight to full size. On any error it returns False and leaves
  ''' MasterBitMap as it was.
  ''' </summary>
  Private Function BuildMasterBitMap() As Boolean
    Try
      Dim mWidth As Integer = HeaderWidth()
      Dim mHeight As Integer = HeaderHeight()
      Dim ImageSize As Integer = mWidth * mHeight

      ScaledWidth = mWidth
      ScaledHeight = mHeight

      Dim minVal As Double = MyFitsImage.Min
      ' Capping the top at 1,000,000 bounds the histogram range and so the bin count in
      ' PercentileHistogramAdaptive. The minimum is kept.
      Dim maxVal As Double = Math.Min(MyFitsImage.Max, 1_000_000) ' cap only the top end
      Dim pctLimits() As Double = GetPercentileContrastLimits(MyFitsImage.Image, Contrast, minVal, maxVal)

      ' The two percentile pixel values are passed to FITSImageToBmp as the display limits.
      MasterBitMap = MyBitMap.FITSImageToBmp(MyFitsImage, 0, 0, True, pctLimits, True)

      Return True

    Catch ex As Exception
      Return False
    End Try

  End Function

  ''' <summary>
  ''' Finds a pixel-value percentile with a histogram instead of sorting. Values are clamped to
  ''' [min, max] and binned, and the lower edge of the first bin where the running count reaches
  ''' percentile × valid pixels is returned. NaN and infinite pixels are left out of the count. A
  ''' zero or negative range returns minPixelValue at once.
  ''' </summary>
  Public Function PercentileHistogramAdaptive(image As Double(,), percentile As Double, minPixelValue As Double, maxPixelValue As Double, Optional maxBins As Integer = 100000) As Double
    Dim binWidth As Double = maxPixelValue - minPixelValue
    If binWidth <= 0 Then Return minPixelValue

    ' At least 1024 bins, roughly one per unit of range, at most maxBins. A range of 500 gives
    ' 1024 bins of about 0.488; a range of 1,000,000 gives 100,000 bins of 10.
    Dim numOfBins As Integer = Math.Min(maxBins, Math.Max(1024, CInt(Math.Ceiling(binWidth))))
    Dim binSize As Double = binWidth / numOfBins

    Dim histogram(numOfBins - 1) As Long
    Dim totalPixels As Long = CLng(image.GetLength(0)) * image.GetLength(1)

    Dim width As Integer = image.GetLength(0)
    Dim height As Integer = image.GetLength(1)
    Dim histogramList As New List(Of Long())
    Dim lockObj As Object = New Object()
    Dim nanCount As Long = 0

    Dim threadLocalLock As Object = New Object()

    ' One task per processor. Task k takes columns k, k+P, k+2P and so on, so no two tasks share a
    ' column. Each task fills its own histogram, so no lock is taken per pixel.
    Parallel.For(0, Environment.ProcessorCount,
    Sub(threadIndex)
      Dim localHistogram(numOfBins - 1) As Long
      Dim localNaNCount As Long = 0

      For x As Integer = threadIndex To width - 1 Step Environment.ProcessorCount
        For y As Integer = 0 To height - 1
          Dim val As Double = image(x, y)
          If Double.IsNaN(val) OrElse Double.IsInfinity(val) Then
            localNaNCount += 1
            Continue For
          End If

          ' Clamp to range
          If val < minPixelValue Then val = minPixelValue
          ' Clamping puts out-of-range pixels into the first or last bin, so they still count
          ' toward the percentile.
          If val > maxPixelValue Then val = maxPixelValue

          ' Assign to bin
          Dim binIndex As Long = CLng(Math.Floor((val - minPixelValue) / binSize))
          If binIndex < 0 Then binIndex = 0
          ' A value exactly equal to maxPixelValue gives index numOfBins, which is pulled back to
          ' the last bin.
          If binIndex >= numOfBins Then binIndex = numOfBins - 1

          localHistogram(binIndex) += 1
        Next
      Next

      ' Merge locally built histogram
      SyncLock lockObj
        ' Only the hand-over of each task's histogram and NaN count is locked.
        histogramList.Add(localHistogram)
        nanCount += localNaNCount
      End SyncLock
    End Sub)

    ' Combine all parallel histograms
    For Each localHist In histogramList
      ' The merge runs after Parallel.For has returned, so it needs no lock.
      For i As Integer = 0 To numOfBins - 1
        histogram(i) += localHist(i)
      Next
    Next

    ' Build cumulative histogram and find percentile
    Dim totalValidPixels As Long = 0
    For i As Integer = 0 To numOfBins - 1
      totalValidPixels += histogram(i)
    Next

    ' For example, 0.99 of 1,000,000 valid pixels gives 990,000. A percentile of 0 is met by the
    ' first bin and returns minPixelValue.
    Dim percentileCount As Long = CLng(percentile * totalValidPixels)

    Dim cumulative As Long = 0
    For i As Integer = 0 To numOfBins - 1
      cumulative += histogram(i)
      If cumulative >= percentileCount Then
        Return minPixelValue + i * binSize
      End If
    Next

    ' Reached only when no bin reaches the count, for example when every pixel is NaN or infinite.
    Return maxPixelValue
  End Function


  ''' <summary>
  ''' Maps the contrast slider, clamped to [0.01, 1], to a low and a high percentile and returns the
  ''' pixel values at them. From 0.01 to 0.5 both percentiles move linearly from 0.01/0.99 to
  ''' 0.03/0.999. Above 0.5 they move toward 0.04/0.99999 along t cubed.
  ''' </summary>
  Public Function GetPercentileContrastLimits(
    image As Double(,),
    sliderValue As Double,
    minPixVal As Double,
    maxPixVal As Double
  ) As Double()

    ' Define percentiles
    Dim lowRange As Double() = {0.01, 0.99}
    Dim midRange As Double() = {0.03, 0.999}
    Dim highRange As Double() = {0.04, 0.99999}

    Dim lowPercentile As Double
    Dim highPercentile As Double

    Dim slider As Double = Math.Max(0.01, Math.Min(1.0, sliderValue))
    Dim t As Double

    ' Example: slider 0.5 gives t = 1 and percentiles 0.03 and 0.999. Slider 0.25 gives t ≈ 0.49
    ' and percentiles of about 0.0198 and 0.9944.
    If slider <= 0.5 Then
      t = (slider - 0.01) / (0.5 - 0.01)
      lowPercentile = lowRange(0) + t * (midRange(0) - lowRange(0))
      highPercentile = lowRange(1) + t * (midRange(1) - lowRange(1))
    Else
      t = (slider - 0.5) / (1.0 - 0.5)
      Dim EaseFactor As Double = 3.0 ' Higher = more gradual finer steps in highest contrast
      ' Slider 0.75 gives t = 0.5 and an eased value of 0.125, so the percentiles are 0.03125 and
      ' about 0.999124. Cubing keeps most of the upper half of the slider close to the middle
      ' setting.
      Dim easedT As Double = t ^ EaseFactor

      lowPercentile = midRange(0) + easedT * (highRange(0) - midRange(0))
      highPercentile = midRange(1) + easedT * (highRange(1) - midRange(1))
    End If


    ' Compute fast percentile thresholds
    Dim fmin As Double = PercentileHistogramAdaptive(image, lowPercentile, minPixVal, maxPixVal, 100000)
    ' Each call makes a full pass over the image, so a contrast change costs two histogram passes.
    Dim fmax As Double = PercentileHistogramAdaptive(image, highPercentile, minPixVal, maxPixVal, 100000)

    Return {fmin, fmax}
  End Function

  ''' <summary>
  ''' Replaces mFastBitMap with MasterBitMap resized to ScaleFactor of the header size, then rotates
  ''' it and optionally inverts it. The previous fast bitmap is disposed first. MasterBitMap must
  ''' already exist.
  ''' </summary>
  Private Function RebuildFastBitMap_From_MasterBitmap() As Boolean
    Try

      If IsSomething(mFastBitMap) Then mFastBitMap.Dispose()
      ' Example: 4000×3000 at a factor of 0.5 gives 2000×1500. The Double product is rounded when
      ' it is stored in the Integer fields.
      ScaledWidth = HeaderWidth() * ScaleFactor
      ScaledHeight = HeaderHeight() * ScaleFactor
      mFastBitMap = New FastBitmap(New Bitmap(MasterBitMap, New Size(ScaledWidth, ScaledHeight)))
      mFastBitMap.Rotate(RotationAngle)
      If NegativeImage Then mFastBitMap.InvertColors(True)

      CollectMemory()
      WaitCursor(False)
      Return True
    Catch ex As Exception
      Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": RefreshBitmapContents_FromMasterBitmap failed - " + ex.Message, Nothing)
      WaitCursor(False)
      Return False
    End Try

  End Function

  ''' <summary>
  ''' Every header read in this class goes through here, so MyFitsImage and its header must be
  ''' loaded.
  ''' </summary>
  Public Function GetKeyValue(mKey As String) As String
    Return MyFitsImage.Header.GetKeyValue(mKey)
  End Function

  Public Function GetKeyComment(mKey As String) As String
    Return MyFitsImage.Header.GetKeyComment(mKey)
  End Function

  ''' <summary>
  ''' FieldType is not used. Only the key, value and comment reach the header.
  ''' </summary>
  Public Sub AddKeyValue(sKey As String, sVal As String, FieldType As String, Comm As String)
    MyFitsImage.Header.AddKey(sKey, sVal, Comm, -1)
  End Sub

  Public Sub UpdateKeyValue(sKey As String, sVal As String, Comm As String)
    MyFitsImage.Header.SetKey(sKey, sVal, Comm, True, -1)
  End Sub

  ' NOTE: for 2D images
  Public Function GetImageValueInt(x As Integer, y As Integer) As Integer
    ' Outside the NAXIS bounds it returns Integer.MaxValue instead of throwing, so callers can
    ' test for that value.
    If x >= 0 AndAlso x < HeaderWidth() AndAlso y >= 0 AndAlso y < HeaderHeight() Then
      Return CInt(MyFitsImage.Image.GetValue(x, y))
    Else
      Return Integer.MaxValue
    End If
  End Function

  ' NOTE: for 2D images
  Public Function GetImageValueDouble(x As Integer, y As Integer) As Double
    ' No bounds check here: an x or y outside the array throws from Array.GetValue.
    Return CType(MyFitsImage.Image.GetValue(x, y), Double)
  End Function

  ''' <summary>
  ''' Only CD1_1 is tested, as a marker that WCS keywords are present in the header.
  ''' </summary>
  Public Function HasWCSInfo() As Boolean
    Return IsSomething(GetKeyValue("CD1_1")) AndAlso GetKeyValue("CD1_1") <> ""
  End Function

  ''' <summary>
  ''' Builds a WorldCoordinateSolution from the rotation, the plate scale and the CRPIX/CRVAL
  ''' keywords, and copies it into MyFitsImage.WCS. Returns False if Rotation or
  ''' PlateScaleArcSecPerPixel fails or a keyword does not convert to Double.
  ''' </summary>
  Public Function PopulateWCSheader() As Boolean
    Try
      Dim Rot As Double
      If Not Rotation(Rot) Then
        Return False
      End If

      Dim arcsec_per_pix As Double
      If PlateScaleArcSecPerPixel(arcsec_per_pix) = False Then
        Return False
      End If

      Dim CRPIX1 As Double = GetKeyValue("CRPIX1")
      Dim CRPIX2 As Double = GetKeyValue("CRPIX2")
      Dim CRVAL1 As Double = GetKeyValue("CRVAL1")
      Dim CRVAL2 As Double = GetKeyValue("CRVAL2")

      Dim T As New WorldCoordinateSolution(arcsec_per_pix, CRPIX1, CRPIX2, False, CRVAL1, CRVAL2, Rot)
      MyFitsImage.WCS.CopyFrom(T)

      Return True

    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' When INSTRUME matches one of the telescope-name patterns below, the image center from
  ''' CRVAL1/CRVAL2 is copied into RA, DEC, OBJCTRA and OBJCTDEC as space-separated strings, so RAd
  ''' and DEd find it under the first keyword they try. Only the header in memory changes. A missing
  ''' INSTRUME or any error leaves the header untouched.
  ''' </summary>
  Public Sub PerformSeestarCorrection()
    Try
      Dim TelescopeS As String
      If Instrument(TelescopeS) Then
        TelescopeS = TelescopeS.ToUpper
        If TelescopeS.Contains("SEESTAR") OrElse (TelescopeS.StartsWith("ZWO") AndAlso TelescopeS.EndsWith("AIR")) OrElse TelescopeS.Contains("DWARF") Then
          'Add OBJCTRA, OBJCTDEC, RA and DEC keywords = copy of CRVAL1/2 keyword
          Dim CRVAL1 As Double = GetKeyValue("CRVAL1")
          Dim CRVAL2 As Double = GetKeyValue("CRVAL2")
          ' CRVAL1 is in degrees, and dividing by 15 gives the hours the formatter takes, for
          ' example 83.82 becomes 5.588.
          Dim RA As String = Hours_Double_To_HHMMSS_String(CRVAL1 / 15, 2).Replace(":", " ")
          Dim DEC As String = Hours_Double_To_HHMMSS_String(CRVAL2, 2).Replace(":", " ")

          UpdateKeyValue("RA", RA, "")
          UpdateKeyValue("DEC", DEC, "")
          UpdateKeyValue("OBJCTRA", RA, "")
          UpdateKeyValue("OBJCTDEC", DEC, "")

        End If
      End If
    Catch ex As Exception
    End Try
  End Sub


  Private Sub SelectReferencePhotometricCatalog()
    ' Indexes 0, 1 and 2 from the settings each create a new catalog object. Any other index
    ' leaves PhotometricCatalog as it was.
    Select Case PM.MainLevel.SelectedPhotometricCatalogIndex
      Case 0 : PhotometricCatalog = New ATLASPhotometricCatalog
      Case 1 : PhotometricCatalog = New UCAC4PhotometricCatalog
      Case 2 : PhotometricCatalog = New APASS_DR10
    End Select
  End Sub

  ''' <summary>
  ''' Makes the solver chosen in the settings (indices as in SolverNameFromSolverIndex) and
  ''' initializes it for this file. Init returns False when the solver cannot connect.
  ''' </summary>
  Private Function SelectAndInitSolverToUse() As Boolean
    Select Case PM.MainLevel.SelectedSolverIndex
      Case 0 : Solver = New AstapSolver(PM)
      Case 1 : Solver = New PinPoint32bitSolver(PM)
      Case 2 : Solver = New PinPoint64bitSolver(PM)
      Case 3 : Solver = New WCSAutoSolver(PM)
      Case 4 : Solver = New PlateSolve3Solver(PM)
      Case 5 : Solver = New AstrometryNetSolver_ansvr(PM)
      ' An unknown index returns False and leaves Solver as it was.
      Case Else : Return False
    End Select
    Return Solver.Init(Me)
  End Function

  ''' <summary>
  ''' Produces a WCS solution and an extracted-star list for the image. The order tried is: cached
  ''' files, or for perfectly aligned series any cached files in the folder; then header WCS with
  ''' fresh star extraction when skipping is enabled; then the selected solver. Each success path
  ''' marks the image solved and adds JD if missing. Failures put the reason in SolveError and
  ''' return False; exceptions are caught.
  ''' </summary>
  Public Function Solve(pIDCardForm As IDCardForm) As Boolean
    Try

      ParentIDCardForm = pIDCardForm

      If Not SelectAndInitSolverToUse() Then
        SolveError = "Error: cannot initialize solver"
        Return False
      End If

      ' The catalog must exist before SetMaxMatchDistanceDegrees runs on either success path
      ' below.
      SelectReferencePhotometricCatalog()
      Solver.ParentFitsImage = MyFitsImage
      ' An empty FileName is rebuilt from the image's path and name, because the cache file names
      ' below are derived from it.
      If IsNothing(FileName) OrElse FileName.Length = 0 Then FileName = MyFitsImage.FilePath + MyFitsImage.FileName
      Solver.ParentFitsFile = Me

      Dim SolveSuccess As Boolean = False

      If PM.PhotometryForm.PerfectlyAlignedImages Then
        ' For perfectly aligned images any cached solution in the memory folder is accepted. A DSS
        ' image counts as solved either way.
        SolveSuccess = PopulateWCSandListOfExtractedStarsFromFile_PerfectlyAlignedImages() OrElse IsDSSimage(FileName)
      Else
        'Check if WCS information is available, in which case star extraction can be skipped
        SolveSuccess = IsDSSimage(FileName) OrElse PopulateWCSandListOfExtractedStarsFromFile()
      End If

      If Not SolveSuccess Then
        ' In both modes this reduces to the SkipSolving setting. When it is off, the chain below
        ' short-circuits and the full solve follows. Each later step runs only if all earlier ones
        ' succeeded.
        SolveSuccess = (PhotometryMode AndAlso PM.MainLevel.SkipSolving) OrElse (Not PhotometryMode AndAlso PM.MainLevel.SkipSolving)
        'Solve is skipped if RetrieveWCSInfo returns true, i.e., image has already WSC coordinates
        'NOTE: PE (star centroiding) is mandatory to retrieve possibble extracted stars information
        SolveSuccess = SolveSuccess AndAlso RetrieveWCSInfo()
        ' Star extraction comes first because the next step loads its output and computes RA/Dec
        ' from the WCS that RetrieveWCSInfo just filled.
        SolveSuccess = SolveSuccess AndAlso PExtractStars()
        SolveSuccess = SolveSuccess AndAlso PopulateListOfExtractedStarsFromPExtractorFile()

        If SolveSuccess Then
          SolvingSkipped = True
        End If

      End If

      If SolveSuccess Then
        'Immediately set AstrometricallySolved flag otherwise Take methods fail to work
        AstrometricallySolved = True
        SetMaxMatchDistanceDegrees() 'Needed by FWHMarcsec
        ' JD is added from DATE-OBS only when the header has none.
        SetJDKeyWordIfMissing()
        WaitCursor(False)
        Return True
      End If

      'STILL NEED TO SOLVE

      Dim RAd As Double
      Dim DEd As Double
      ' Missing coordinates fail here only when all-sky solving is unavailable or disabled.
      ' Otherwise sentinel values are passed on to the solver.
      If Not RetrieveRAandDEC(RAd, DEd) Then
        WaitCursor(False)
        Return False
      End If

      Solver.ExtractStars = True
      Dim MsgB As String = ""
      SolveError = ""
      Dim ImgName As String = FileName
      Dim BlindSolving As Boolean = False

      Dim NbrSolveAttempts As Integer = 1

      ' RA goes to the solver in hours (degrees divided by 15) and Dec in degrees.
      AstrometricallySolved = Solver.Solve(Me, MyFitsImage, RAd / 15.0, DEd)
      ' UseBlindSolving gets the same coordinates. When it reports a blind solve, the solver's
      ' intermediate text and xylist files are deleted.
      If AstrometricallySolved AndAlso UseBlindSolving(RAd / 15.0, DEd) Then
        IsBlindSolved = True
        CleanUpIntermediateFiles()
      End If

      If AstrometricallySolved = False Then
        WaitCursor(False)
        MsgB = Solver.ErrorMessage
        ' One known solver message gets a hint about the image-scale setting appended.
        If IsSomething(MsgB) AndAlso MsgB.Contains("input plate scale being too far off") Then
          MsgB += vbCrLf & "Make sure the Image scale value in File -> Settings -> Default values is correctly set"
        End If
        If MsgB = "" Then
          If PhotometryMode Then
            MsgB = Solver.Name + " could not solve image"
          Else
            MsgB = SolveError
          End If
        End If
        ' If the message reports a missing DATE-OBS, the user is asked for a value and the file is
        ' rewritten before the failure is returned.
        CheckDATEOBS(MsgB)
        SolveError = MsgB
        Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": " + MsgB & vbCrLf, Nothing)
        Return False
      End If

      ' The solver's WCS becomes this file's WCS before the match distance, which depends on the
      ' image scale, is set.
      WCS_header = Solver.WCS_header
      SetMaxMatchDistanceDegrees() 'Needed by FWHMarcsec

      AstrometricallySolved = True

      If IsSomething(ParentIDCardForm) Then
        If PhotoRT.PM.MainLevel.UseAPASSDR10 Then
          PhotoRT.WriteStatus(ParentIDCardForm, "Retrieving APASS DR10 stars ...", False, 1)
        End If
      End If

      ' Stars are loaded and saved only after a full solve. The save result becomes the final
      ' solved state, so a failed write reports the solve as failed.
      If LoadExtractedStars() Then
        'WARNING: AstrometricallySolved MUST be true to be able to save wcs artifact files
        AstrometricallySolved = SaveExtractedStars()
      Else
        AstrometricallySolved = False
      End If

      SetJDKeyWordIfMissing()

      WaitCursor(False)
      Return AstrometricallySolved

    Catch ex As Exception
      ' Null-reference messages are not logged but still end up in SolveError.
      If Not ex.Message.Contains("not set to an instance") Then
        Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": Solver failed - " + ex.Message, Nothing)
      End If
      SolveError = ex.Message
      WaitCursor(False)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Reads the center RA and Dec in degrees from the header. When one is missing and the solver
  ''' supports all-sky solving with it enabled, a fixed sentinel (-14985 for RA, -999 for Dec) is
  ''' returned in its place. Otherwise SolveError names the setting to change and the result is
  ''' False.
  ''' </summary>
  Private Function RetrieveRAandDEC(ByRef RAd As Double, ByRef DEd As Double) As Boolean
    Try
      'Get object rad deg
      If Not Me.RAd(RAd) Then
        If Solver.SupportsBlindSolving Then
          If PM.MainLevel.EnableBlindSolving Then
            RAd = -14985 ' only for all-sky blind solve
          Else
            SolveError = "Could not retrieve Object RA. Enable all-sky solving in File -> Settings -> Astrometric solver"
            Return False
          End If
        Else
          SolveError = "Could not retrieve Object RA. Select a Phoranso solver that supports all-sky solving"
          Return False
        End If
      End If

      'Get object dec deg
      If Not Me.DEd(DEd) Then
        If Solver.SupportsBlindSolving Then
          If PM.MainLevel.EnableBlindSolving Then
            DEd = -999  ' only for all-sky blind solve
          Else
            SolveError = "Could not retrieve Object DEC. Enable all-sky solving in File -> Settings -> Astrometric solver"
            Return False
          End If
        Else
          SolveError = "Could not retrieve Object DEC. Select a Phoranso solver that supports all-sky solving"
          Return False
        End If
      End If

      Return True

    Catch
      Return False
    End Try
  End Function

  Private Sub CleanUpIntermediateFiles()
    Dim FullFileName As String = IO.Path.GetFileName(FileName)
    Dim FullFileDirectory As String = IO.Path.GetDirectoryName(FileName)

    Try
      IO.File.Delete(FullFileDirectory & "\" & FullFileName & ".err.txt")
    Catch ex As Exception
    End Try

    Try
      IO.File.Delete(FullFileDirectory & "\" & FullFileName & ".out.txt")
    Catch ex As Exception
    End Try

    Try
      IO.File.Delete(FullFileDirectory & "\" & FullFileName & ".xylist")
    Catch ex As Exception
    End Try

  End Sub

  ''' <summary>
  ''' Looks in the image's memory folder for &lt;base&gt;.wcs plus &lt;base&gt;.exs2 (m42.fit gives
  ''' m42.wcs and m42.exs2) and loads both. Failing that, it accepts &lt;base&gt;.wcs plus
  ''' &lt;base&gt;.exs, but only when the solver named in the .wcs file is the current one. Returns
  ''' False when files are missing or unreadable, or when the CD matrix is all zero.
  ''' </summary>
  Private Function PopulateWCSandListOfExtractedStarsFromFile() As Boolean
    Try
      Dim ImgName As String = FileName

      Dim IdentifiedSolver As String
      'Check if WCS and Extracted Stars file are present
      Dim memFolder As String = GetMemoryFolderFromFileName(ImgName) & "\"
      Dim WCSfile As String = RemoveFileExtension(ExtractFileNameFromPath(ImgName)) & ".wcs"
      Dim ExtractedStarsFile As String = RemoveFileExtension(ExtractFileNameFromPath(ImgName)) & ".exs2"

      If My.Computer.FileSystem.FileExists(memFolder & WCSfile) AndAlso My.Computer.FileSystem.FileExists(memFolder & ExtractedStarsFile) Then
        'Read WCS Header
        Dim SuccessWCS As Boolean = FillWCSHeaders_fromWCSfile(memFolder & WCSfile, IdentifiedSolver)
        If SuccessWCS Then SuccessWCS = FillListOfExtractedStars(memFolder & ExtractedStarsFile)
        Return SuccessWCS
      Else
        ExtractedStarsFile = RemoveFileExtension(ExtractFileNameFromPath(ImgName)) & ".exs"
        'if missing then check if old extracted stars file and WCS file are present
        If My.Computer.FileSystem.FileExists(memFolder & WCSfile) AndAlso My.Computer.FileSystem.FileExists(memFolder & ExtractedStarsFile) Then
          Dim SuccessOldWCSvsExtractedStarsFile As Boolean = FillWCSHeaders_fromWCSfile(memFolder & WCSfile, IdentifiedSolver)
          ' Under Option Compare Text this name comparison ignores case.
          SuccessOldWCSvsExtractedStarsFile = SuccessOldWCSvsExtractedStarsFile AndAlso (IdentifiedSolver = Solver.Name)
          If SuccessOldWCSvsExtractedStarsFile Then SuccessOldWCSvsExtractedStarsFile = FillListOfExtractedStars(memFolder & ExtractedStarsFile)
          Return SuccessOldWCSvsExtractedStarsFile
        Else
          Return False
        End If

      End If

    Catch ex As Exception
      Return False
    End Try

  End Function

  ''' <summary>
  ''' Uses the first .wcs and the first .exs2 that Directory.GetFiles returns for the memory folder,
  ''' whichever image they were saved for, so one solution serves every image of a perfectly aligned
  ''' series.
  ''' </summary>
  Private Function PopulateWCSandListOfExtractedStarsFromFile_PerfectlyAlignedImages() As Boolean
    Try
      Dim ImgName As String = FileName

      Dim IdentifiedSolver As String
      'Check if WCS and Extracted Stars file are present
      Dim memFolder As String = GetMemoryFolderFromFileName(ImgName) & "\"
      Dim WCSfile As String
      Dim ExtractedStarsFile As String
      Dim wcsFiles() As String = Directory.GetFiles(memFolder, "*.wcs")
      Dim Exs2Files() As String = Directory.GetFiles(memFolder, "*.exs2")

      If wcsFiles.Any() AndAlso Exs2Files.Any() Then
        WCSfile = wcsFiles(0)
        ExtractedStarsFile = Exs2Files(0)

        'Read WCS Header
        Dim SuccessWCS As Boolean = FillWCSHeaders_fromWCSfile(WCSfile, IdentifiedSolver)
        ' Passing True makes FillListOfExtractedStars read exactly this file and its .exs3
        ' sibling, not names built from FileName.
        If SuccessWCS Then SuccessWCS = FillListOfExtractedStars(ExtractedStarsFile, True)
        Return SuccessWCS
      Else
        Return False
      End If

    Catch ex As Exception
      Return False
    End Try

  End Function

  ''' <summary>
  ''' Serializes ListOfExtractedStars to &lt;base&gt;.exs2 and ListOfOriginalExtractedStars to
  ''' &lt;base&gt;.exs3 in the memory folder, creating the folder when needed. FileMode.Create
  ''' overwrites earlier files. Returns False on any write error.
  ''' </summary>
  Public Function SaveExtractedStars() As Boolean
    Try

      Dim ImgName As String = FileName

      Dim memFolder As String = GetMemoryFolderFromFileName(ImgName)
      Dim ExtractedStarsFile As String = RemoveFileExtension(ExtractFileNameFromPath(ImgName)) & ".exs2"
      Dim OriginalExtractedStarsFile As String = RemoveFileExtension(ExtractFileNameFromPath(ImgName)) & ".exs3"

      'Create folder if not present
      Try
        Directory.CreateDirectory(memFolder)
      Catch
      End Try

      Using fs As FileStream = File.Open(memFolder + "\" + ExtractedStarsFile, FileMode.Create)
        Dim ListOfExtractedStarsBytes As Byte() = PhoransoStarSerializer.Serialize(ListOfExtractedStars)
        fs.Write(ListOfExtractedStarsBytes, 0, ListOfExtractedStarsBytes.Length)
      End Using

      Using fs As FileStream = File.Open(memFolder + "\" + OriginalExtractedStarsFile, FileMode.Create)
        Dim ListOfExtractedStarsBytes As Byte() = PhoransoStarSerializer.Serialize(ListOfOriginalExtractedStars)
        fs.Write(ListOfExtractedStarsBytes, 0, ListOfExtractedStarsBytes.Length)
      End Using

      Return True

    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Function PopulateListOfExtractedStarsFromPExtractorFile() As Boolean
    Try
      ' A local VirtualSolver hides the Solver field here. It loads the star extractor's output,
      ' computes RA/Dec from the WCS and writes a .wcs file for FileName.
      Dim Solver As New VirtualSolver(PM, Me)
      'the following information is needed to compute the RADec of stars in the pextractor file
      Solver.ParentFitsImage = MyFitsImage

      ' The list is cleared first, so a failure in any step leaves it empty.
      ListOfExtractedStars.Clear()
      Dim Success As Boolean = Solver.LoadExtractedStars()  'only pExtractor
      Success = Success AndAlso Solver.ComputeRaDecOfExtractedStars(PM)   'NOTE: solver only method
      Success = Success AndAlso Solver.WriteWCSHeaderToFile(FileName)   'NOTE: solver only method
      If Success Then CalculateStarsAndImageFWHM() 'NOTE: This is needeed at this point since FWHMarcsec is saved in .exs2 file. It is redone at a later time if needed
      Success = Success AndAlso SaveExtractedStars()

      'Note: If not solved, FWHMarcsec may contain the value used in solving by the End User - DO NOT RESET THEM

      Return Success
    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Function FillWCSHeaders_fromWCSfile(WCSFile As String, ByRef SolverWithWhichImageWasSolved As String) As Boolean
    Try

      ' For one solver, identified by its name, the file is read through that solver's ReadResult
      ' and the parsing below is skipped.
      If Solver.Name() = "PlateSolve3" Then
        Return Solver.ReadResult(WCSFile)
      End If

      Using f As StreamReader = My.Computer.FileSystem.OpenTextFileReader(WCSFile)

        Dim ln As String = f.ReadLine()

        SolverWithWhichImageWasSolved = ln.Trim

        ln = f.ReadLine
        WCS_header.CRPIX1 = CDbl(ln)
        Solver.WCS_header.CRPIX1 = WCS_header.CRPIX1
        ln = f.ReadLine
        WCS_header.CRPIX2 = CDbl(ln)
        Solver.WCS_header.CRPIX2 = WCS_header.CRPIX2
        ln = f.ReadLine
        WCS_header.CD1_1 = CDbl(ln)
        Solver.WCS_header.CD1_1 = WCS_header.CD1_1
        ln = f.ReadLine
        WCS_header.CD1_2 = CDbl(ln)
        Solver.WCS_header.CD1_2 = WCS_header.CD1_2
        ln = f.ReadLine
        WCS_header.CD2_1 = CDbl(ln)
        Solver.WCS_header.CD2_1 = WCS_header.CD2_1
        ln = f.ReadLine
        WCS_header.CD2_2 = CDbl(ln)
        Solver.WCS_header.CD2_2 = WCS_header.CD2_2
        ln = f.ReadLine
        WCS_header.CRVAL1 = CDbl(ln)
        Solver.WCS_header.CRVAL1 = WCS_header.CRVAL1
        ln = f.ReadLine
        WCS_header.CRVAL2 = CDbl(ln)
        Solver.WCS_header.CRVAL2 = WCS_header.CRVAL2

        ' When the recorded solver name contains this string, three more lines follow: catalog
        ' star count, matched star count and mean residual. String.Contains is case-sensitive
        ' here.
        If SolverWithWhichImageWasSolved.Contains("PinPoint") Then
          Solver.NbrAstrometricCatalogStars = CInt(f.ReadLine)
          Solver.NbrMatchedStars = CInt(f.ReadLine)
          Solver.MatchedStarsAvgResidual = CDbl(f.ReadLine)
        End If

        ' An all-zero CD matrix cannot map pixels to the sky, so the file is rejected.
        If WCS_header.CD1_1 = 0.0 AndAlso
        WCS_header.CD1_2 = 0.0 AndAlso
        WCS_header.CD2_1 = 0.0 AndAlso
        WCS_header.CD2_2 = 0.0 Then
          Return False
        End If

        ' CRVAL1 and CRVAL2 are also stored as CCVALS1 and CCVALS2, the keywords RetrieveWCSInfo
        ' falls back to when CRVAL is 0.
        MyFitsImage.Header.SetKey("CCVALS1", WCS_header.CRVAL1, "", True, -1)
        MyFitsImage.Header.SetKey("CCVALS2", WCS_header.CRVAL2, "", True, -1)


        'Copy the following information to the Solver.
        Dim convWcsTransform As New WCStransform(WCS_header, PM.MainLevel.WcslibSupported)
        Solver.XPixelSizeArcSec = convWcsTransform.XPixelScale()
        Solver.YPixelSizeArcSec = convWcsTransform.YPixelScale()
        Solver.RollAngleDegrees = convWcsTransform.RotationAngle()
        ' Negative roll angles are shifted into the 0 to 360 range, for example −30 becomes 330.
        If Solver.RollAngleDegrees < 0 Then Solver.RollAngleDegrees += 360
        ' Example: 4000 pixels at 1.2 arcsec per pixel gives 80 arcmin.
        Solver.ImageSizeWidthArcMin = HeaderWidth() * Solver.XPixelSizeArcSec / 60.0 'used in phantom interface
        Solver.ImageSizeHeightArcMin = HeaderHeight() * Solver.YPixelSizeArcSec / 60.0 'used in phantom interface
      End Using
      Return True

    Catch ex As Exception
      Return False
    End Try

  End Function

  ''' <summary>
  ''' Loads ListOfExtractedStars from &lt;base&gt;.exs2 in the memory folder, or from
  ''' ExtractedStarsFile when UseProvidedFileName is True, and ListOfOriginalExtractedStars from the
  ''' matching .exs3. Without .exs2 it tries &lt;base&gt;.exs in MessagePack form and rebuilds
  ''' catalog matches. It returns True even when neither star file exists, and False only on an
  ''' exception.
  ''' </summary>
  Public Function FillListOfExtractedStars(ExtractedStarsFile As String, Optional UseProvidedFileName As Boolean = False) As Boolean
    Try
      'Check if Extracted Stars file is present
      Dim ImgName As String = FileName
      Dim memFolder As String = GetMemoryFolderFromFileName(ImgName)
      Dim ExtractedStarsFileName As String = RemoveFileExtension(ExtractFileNameFromPath(ImgName)) & ".exs2"
      Dim OriginalExtractedStarsFileName As String = RemoveFileExtension(ExtractFileNameFromPath(ImgName)) & ".exs3"
      Dim ExtractedStarsFullFileName As String = memFolder + "\" + ExtractedStarsFileName
      Dim OriginalExtractedStarsFullFileName As String = memFolder + "\" + OriginalExtractedStarsFileName
      If UseProvidedFileName Then
        ExtractedStarsFullFileName = ExtractedStarsFile
        OriginalExtractedStarsFullFileName = ReplaceFileExtension(ExtractedStarsFile, ".exs3")
      End If

      If IO.File.Exists(ExtractedStarsFullFileName) Then

        Using fs As New FileStream(ExtractedStarsFullFileName, FileMode.Open)
          Dim ListOfExtractedStarsBytes(fs.Length - 1) As Byte
          fs.Read(ListOfExtractedStarsBytes, 0, ListOfExtractedStarsBytes.Length)
          ListOfExtractedStars = PhoransoStarSerializer.Deserialize(ListOfExtractedStarsBytes)
        End Using

        ' Only fills FWHMarcsec if it is not already set; see the early exit in
        ' CalculateStarsAndImageFWHM.
        CalculateStarsAndImageFWHM()
        NbrExtractedStars = ListOfExtractedStars.Count
        CatalogMatchingCompleted = True 'This is needed otherwise ListOfStars save / load does not work

      Else
        'Try to check if old extracted stars file is present
        ExtractedStarsFileName = RemoveFileExtension(ExtractFileNameFromPath(ImgName)) & ".exs"
        If IO.File.Exists(memFolder + "\" + ExtractedStarsFileName) Then

          Dim mserializer = MsgPack.Serialization.MessagePackSerializer.[Get](Of List(Of PhoransoStar))()
          Dim ExtractedStarBytes As New MemoryStream(FileIO.FileSystem.ReadAllBytes(memFolder + "\" + ExtractedStarsFileName))
          ' The .exs file holds a MessagePack-packed List(Of PhoransoStar), read fully into memory
          ' before unpacking.
          ListOfExtractedStars = mserializer.Unpack(ExtractedStarBytes)
          'build astrometric matched stars list
          BuildListOfMatchedStars(PM)
          CalculateStarsAndImageFWHM()
          NbrExtractedStars = ListOfExtractedStars.Count
          CatalogMatchingCompleted = True 'This is needed otherwise ListOfStars save / load does not work
        End If
      End If

      If IO.File.Exists(OriginalExtractedStarsFullFileName) Then
        Using fs As New FileStream(OriginalExtractedStarsFullFileName, FileMode.Open)
          Dim ListOfOriginalExtractedStarsBytes(fs.Length - 1) As Byte
          fs.Read(ListOfOriginalExtractedStarsBytes, 0, ListOfOriginalExtractedStarsBytes.Length)
          ListOfOriginalExtractedStars = PhoransoStarSerializer.Deserialize(ListOfOriginalExtractedStarsBytes)
        End Using
      Else
        ' Without .exs3, the original list becomes a new list holding the same star objects as the
        ' working list, so later changes to a star show in both.
        ListOfOriginalExtractedStars = New List(Of PhoransoStar)(ListOfExtractedStars)
      End If

      Return True

    Catch ex As Exception
      Return False
    End Try

  End Function

  ''' <summary>
  ''' Keeps the positive, non-NaN FWHM values that RemoveOutliersIQR accepts. It then removes from
  ''' the list passed in every star whose FWHM is not among them, which includes stars with FWHM 0
  ''' or NaN. Matching is by value. The list is changed in place and the kept values are returned.
  ''' </summary>
  Public Function RemoveFWHMoutliers(ByRef ListOfExtractedStars As List(Of PhoransoStar)) As List(Of Double)
    Dim NewFWHMrange As List(Of Double) = RemoveOutliersIQR(ListOfExtractedStars.Select(Function(star) star.FWHM).ToList.Where(Function(value) value > 0 AndAlso Not Double.IsNaN(value)).ToList)
    ' Remove stars with FWHM outside the reasonable range
    ListOfExtractedStars.RemoveAll(Function(star) Not NewFWHMrange.Contains(star.FWHM))
    Return NewFWHMrange
  End Function

  ''' <summary>
  ''' Acts only on a message reporting a missing DATE-OBS. It asks the user for a value, wraps it in
  ''' single quotes, adds it to the header and writes the file. Cancel or an empty entry changes
  ''' nothing.
  ''' </summary>
  Public Sub CheckDATEOBS(ErrorMessage As String)
    If IsSomething(ErrorMessage) AndAlso ErrorMessage.Contains("DATE-OBS field is missing") Then
      Dim NewDATEOBS As String = InputBox("DATE-OBS field is missing in Fits Header. Enter a DATE-OBS value (e.g., 1971-01-01T01:00:00) or press Cancel", "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion, "1970-01-01T01:00:00", -1, -1)
      If NewDATEOBS = "" Then
        Exit Sub
      End If
      If Not NewDATEOBS.StartsWith("'") Then NewDATEOBS = "'" + NewDATEOBS
      If Not NewDATEOBS.EndsWith("'") Then NewDATEOBS += "'"
      AddKeyValue("DATE-OBS", NewDATEOBS, "S", "Added by Phoranso")
      FitsImage_WriteImage(PM, MyFitsImage, 0, MyFitsImage.FullFileName)
      Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": DATE-OBS field added.", Nothing)
    End If
  End Sub

  ''' <summary>
  ''' Adds JD when the header has none, taken from JDStartExp, which then reads DATE-OBS plus
  ''' TIME-OBS if needed, so the value is the exposure start. The file is rewritten. Errors are
  ''' ignored.
  ''' </summary>
  Private Sub SetJDKeyWordIfMissing()
    Try
      Dim JD As String = GetKeyValue("JD")
      If IsNothing(JD) OrElse JD = "" Then
        Dim JDmid As Double
        If JDStartExp(JDmid) Then
          AddKeyValue("JD", JDmid, "S", "Added by Phoranso")
          FitsImage_WriteImage(PM, MyFitsImage, 0, MyFitsImage.FullFileName)
        End If
      End If
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Sets the catalog match distance: 1% of NAXIS1, raised to at least 5, times the image scale in
  ''' arcsec, divided by 3600. Width 4000 gives 40 × 1.5 / 3600 ≈ 0.0167°. Width 300 gives 3, raised
  ''' to 5, so about 0.0021°. Solver and PhotometricCatalog must be set.
  ''' </summary>
  Private Sub SetMaxMatchDistanceDegrees()
    'Set Max Degrees for VarName search in catalog
    'Select 1% of the image width then, if result is less than 5’, set Max Match star distance to 5’.
    Dim DegreesOfImageWidthPercentage As Double = 0.01 '1% of the image width
    Dim PercentageOfImageWidthInArcMins As Double = DegreesOfImageWidthPercentage * HeaderWidth()
    If PercentageOfImageWidthInArcMins < 5 Then PercentageOfImageWidthInArcMins = 5
    PhotometricCatalog.MaxMatchDistanceDegrees = Solver.ImageScaleArcSec() * PercentageOfImageWidthInArcMins / 60 / 60 'maximum distance in degrees
  End Sub

  ''' <summary>
  ''' Returns the image center RA in degrees. It tries OBJCTRA (unless it reads "00 00 00"), then
  ''' RA, CRVAL1 and RA_OBJ. Quotes are stripped, commas become dots and colons become spaces. A
  ''' value containing a space goes to ConvertSpaceDelimitedRAtoDegrees; any other value is read as
  ''' a number. Only a value from RA_OBJ is multiplied by 15. Logs and returns False when nothing is
  ''' found or conversion throws.
  ''' </summary>
  Public Function RAd(ByRef RAdValue As Double) As Boolean
    Try
      Dim ValueInHours As Boolean = False
      Dim KeyValue As String = GetKeyValue("OBJCTRA")
      If IsNothing(KeyValue) OrElse KeyValue = "" OrElse KeyValue = "00 00 00" Then
        KeyValue = GetKeyValue("RA")
        If IsNothing(KeyValue) OrElse KeyValue = "" Then
          KeyValue = GetKeyValue("CRVAL1")
          If IsNothing(KeyValue) OrElse KeyValue = "" Then
            KeyValue = GetKeyValue("RA_OBJ")
            If IsNothing(KeyValue) OrElse KeyValue = "" Then
              Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": RA information missing in Fitsfile", Nothing)
              Return False
            End If
            ValueInHours = True
          End If
        End If
      End If

      If Left(KeyValue, 1) = "'" Then
        'Hour format
        KeyValue = StringRemoveFirstChar(StringRemoveLastChar(KeyValue))
      End If

      KeyValue = Replace(KeyValue, ",", ".")
      KeyValue = Replace(KeyValue, ":", " ")

      If KeyValue.Contains(" ") Then
        'RA format
        RAdValue = ConvertSpaceDelimitedRAtoDegrees(KeyValue)
      Else
        'DEGREE format
        RAdValue = CType(KeyValue, Double)
      End If
      If ValueInHours Then RAdValue *= 15
      Return True

    Catch ex As Exception
      Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": FitsFile - RAd exception: " + ex.Message, Nothing)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Same chain for declination: OBJCTDEC (unless "+00 00 00"), DEC, CRVAL2, DEC_OBJ, with no hours
  ''' scaling. "-05 23 28" or "-05:23:28" goes to ConvertSpaceDelimitedDECtoDegrees, while "-5.39"
  ''' is read directly.
  ''' </summary>
  Public Function DEd(ByRef DEdValue As Double) As Boolean
    Try
      Dim KeyValue As String = GetKeyValue("OBJCTDEC")
      If IsNothing(KeyValue) OrElse KeyValue = "" OrElse KeyValue = "+00 00 00" Then
        KeyValue = GetKeyValue("DEC")
        If IsNothing(KeyValue) OrElse KeyValue = "" Then
          KeyValue = GetKeyValue("CRVAL2")
          If IsNothing(KeyValue) OrElse KeyValue = "" Then
            KeyValue = GetKeyValue("DEC_OBJ")
            If IsNothing(KeyValue) OrElse KeyValue = "" Then
              Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": Dec information missing in Fitsfile", Nothing)
              Return False
            End If
          End If
        End If
      End If

      If Left(KeyValue, 1) = "'" Then
        'Degree format
        KeyValue = StringRemoveFirstChar(StringRemoveLastChar(KeyValue))
      End If

      KeyValue = Replace(KeyValue, ",", ".")
      KeyValue = Replace(KeyValue, ":", " ")
      If KeyValue.Contains(" ") Then
        'DEC format
        DEdValue = ConvertSpaceDelimitedDECtoDegrees(KeyValue)
      Else
        'DEGREE format
        DEdValue = CType(KeyValue, Double)
      End If
      Return True

    Catch ex As Exception
      Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": FitsFile - DEd exception: " + ex.Message, Nothing)
      Return False
    End Try


  End Function

  ''' <summary>
  ''' Logs a missing NAXIS1. HeaderWidth reads the same key without any logging or fallback.
  ''' </summary>
  Public Function NAXIS1(ByRef NAXIS1Value As Integer) As Boolean
    Try
      Dim KeyValue As String = GetKeyValue("NAXIS1")
      If IsNothing(KeyValue) OrElse KeyValue = "" Then
        Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": NAXIS1 information missing in Fitsfile", Nothing)
        Return False
      End If
      NAXIS1Value = CType(KeyValue, Integer)
      Return True
    Catch ex As Exception
      Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": FitsFile - NAXIS1 exception - " + ex.Message, Nothing)
      Return False
    End Try
  End Function

  Public Function NAXIS2(ByRef NAXIS2Value As Integer) As Boolean
    Try
      Dim KeyValue As String = GetKeyValue("NAXIS2")
      If IsNothing(KeyValue) OrElse KeyValue = "" Then
        Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": NAXIS2 information missing in Fitsfile", Nothing)
        Return False
      End If
      NAXIS2Value = CType(KeyValue, Integer)
      Return True
    Catch ex As Exception
      Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": FitsFile - NAXIS2 exception - " + ex.Message, Nothing)
      Return False
    End Try
  End Function

  Public Function Instrument(ByRef InstrS As String) As Boolean
    Try
      InstrS = GetKeyValue("INSTRUME")
      If IsNothing(InstrS) OrElse InstrS = "" Then
        Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": INSTRUME information missing in Fitsfile", Nothing)
        Return False
      End If
      Return True
    Catch ex As Exception
      Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": FitsFile - INSTRUME exception - " + ex.Message, Nothing)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Reads the 15 keys TR1_0 to TR1_14 into a new array indexed 0 to 14, replacing whatever array
  ''' was passed in.
  ''' </summary>
  Public Function TR1_i(ByRef TR1 As Double()) As Boolean
    ReDim TR1(0 To 14)
    TR1(0) = CType(GetKeyValue("TR1_0"), Double)
    TR1(1) = CType(GetKeyValue("TR1_1"), Double)
    TR1(2) = CType(GetKeyValue("TR1_2"), Double)
    TR1(3) = CType(GetKeyValue("TR1_3"), Double)
    TR1(4) = CType(GetKeyValue("TR1_4"), Double)
    TR1(5) = CType(GetKeyValue("TR1_5"), Double)
    TR1(6) = CType(GetKeyValue("TR1_6"), Double)
    TR1(7) = CType(GetKeyValue("TR1_7"), Double)
    TR1(8) = CType(GetKeyValue("TR1_8"), Double)
    TR1(9) = CType(GetKeyValue("TR1_9"), Double)
    TR1(10) = CType(GetKeyValue("TR1_10"), Double)
    TR1(11) = CType(GetKeyValue("TR1_11"), Double)
    TR1(12) = CType(GetKeyValue("TR1_12"), Double)
    TR1(13) = CType(GetKeyValue("TR1_13"), Double)
    TR1(14) = CType(GetKeyValue("TR1_14"), Double)

  End Function

  ''' <summary>
  ''' Same as TR1_i for the keys TR2_0 to TR2_14.
  ''' </summary>
  Public Function TR2_i(ByRef TR2 As Double()) As Boolean
    ReDim TR2(0 To 14)
    TR2(0) = CType(GetKeyValue("TR2_0"), Double)
    TR2(1) = CType(GetKeyValue("TR2_1"), Double)
    TR2(2) = CType(GetKeyValue("TR2_2"), Double)
    TR2(3) = CType(GetKeyValue("TR2_3"), Double)
    TR2(4) = CType(GetKeyValue("TR2_4"), Double)
    TR2(5) = CType(GetKeyValue("TR2_5"), Double)
    TR2(6) = CType(GetKeyValue("TR2_6"), Double)
    TR2(7) = CType(GetKeyValue("TR2_7"), Double)
    TR2(8) = CType(GetKeyValue("TR2_8"), Double)
    TR2(9) = CType(GetKeyValue("TR2_9"), Double)
    TR2(10) = CType(GetKeyValue("TR2_10"), Double)
    TR2(11) = CType(GetKeyValue("TR2_11"), Double)
    TR2(12) = CType(GetKeyValue("TR2_12"), Double)
    TR2(13) = CType(GetKeyValue("TR2_13"), Double)
    TR2(14) = CType(GetKeyValue("TR2_14"), Double)

  End Function

  ''' <summary>
  ''' Uses CROTA1 when present. Otherwise it derives 180 − atan2(CD1_2, CD1_1) in degrees: CD1_2 = 0
  ''' with CD1_1 &gt; 0 gives 180, and with CD1_1 &lt; 0 gives 0.
  ''' </summary>
  Public Function Rotation(ByRef CROTA1 As Double) As Boolean
    Try
      Dim pcrota1 As String
      pcrota1 = GetKeyValue("CROTA1")
      If IsNothing(pcrota1) OrElse pcrota1 = "" Then
        Dim num As Double = CType(GetKeyValue("CD1_2"), Double)
        Dim den As Double = CType(GetKeyValue("CD1_1"), Double)
        Dim AngleRad As Double = Math.Atan2(num, den)
        Dim AngleDeg As Double = AngleRad * (180 / Math.PI)
        CROTA1 = 180.0 - AngleDeg
      Else
        CROTA1 = CType(pcrota1, Double)
      End If
      Return True
    Catch ex As Exception
      Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": FitsFile - Rotation exception - " + ex.Message, Nothing)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Header BAYERPAT first, then the pattern from settings. Returns False when both are empty.
  ''' </summary>
  Public Function BayerPattern(ByRef sBayerPattern As String) As Boolean
    Try
      Dim tBayerPattern As String = GetKeyValue("BAYERPAT")
      If IsNothing(tBayerPattern) OrElse tBayerPattern = "" Then tBayerPattern = PhotoRT.PM.MainLevel.BayerPat
      If IsNothing(tBayerPattern) OrElse tBayerPattern = "" Then
        Return False
      Else
        sBayerPattern = tBayerPattern
        Return True
      End If
    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' With CD1_1 and CD2_1 present, the scale is √(CD1_1² + CD2_1²) × 3600. For example, CD1_1
  ''' −0.0003 and CD2_1 0.0004 give 0.0005° per pixel, which is 1.8 arcsec. Otherwise CDELT1 is
  ''' returned as it stands. With neither, PlateScale becomes −1 and the result is False.
  ''' </summary>
  Public Function PlateScaleArcSecPerPixel(ByRef PlateScale As Double) As Boolean
    Try
      'Accord to "Calculating pixel scale and field of view.pdf"
      '    scale = SQRT(CD1_1^2+CD1_2^2) (in degree/pixel)

      Dim pcd2_1 As String = GetKeyValue("CD2_1")
      If IsNothing(pcd2_1) OrElse pcd2_1 = "" Then
        ' legacy Phoranso astrometric solutions
      Else
        Dim pcd1_1 As String = GetKeyValue("CD1_1")
        If IsNothing(pcd1_1) OrElse pcd1_1 = "" Then
          ' legacy Phoranso astrometric solutions
        Else
          Dim CD2_1 As Double = CType(GetKeyValue("CD2_1"), Double)
          Dim CD1_1 As Double = CType(GetKeyValue("CD1_1"), Double)
          Dim ArcSecAsDegrees As Double = Math.Sqrt(CD1_1 ^ 2 + CD2_1 ^ 2)
          PlateScale = ArcSecAsDegrees * 3600
          Return True
        End If
      End If

      Dim tCDELT1 As String = GetKeyValue("CDELT1")
      If IsNothing(tCDELT1) OrElse tCDELT1 = "" Then
        PlateScale = -1
        Return False
      Else
        PlateScale = CType(tCDELT1, Double)
        Return True
      End If

    Catch ex As Exception
      Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": FitsFile - PlateScaleArcSecPerPixel exception - " + ex.Message, Nothing)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' IMAGETYP, else IMGTYPE. Only the first space-separated word is returned, so "Light Frame"
  ''' gives "Light".
  ''' </summary>
  Public Function ImageType(ByRef mType As String) As Boolean
    Try
      Dim KeyValue As String = GetKeyValue("IMAGETYP")
      If IsNothing(KeyValue) OrElse KeyValue = "" Then
        KeyValue = GetKeyValue("IMGTYPE")
        If IsNothing(KeyValue) OrElse KeyValue = "" Then
          Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": Image type information missing in FitsFile", Nothing)
          Return False
        End If
      End If
      mType = KeyValue.Split(CType(" ", Char()))(0) 'remove spaces (FRAME = 'Light Frame')
      Return True
    Catch ex As Exception
      Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": FitsFile - ImageType exception - " + ex.Message, Nothing)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' CCD-TEMP, else SET-TEMP. Commas become dots before the conversion to Double.
  ''' </summary>
  Public Function Temperature(ByRef mTemp As Double) As Boolean
    Try
      Dim KeyValue As String = GetKeyValue("CCD-TEMP")
      If IsNothing(KeyValue) OrElse KeyValue = "" Then
        KeyValue = GetKeyValue("SET-TEMP")
        If IsNothing(KeyValue) Then
          Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": Temperature information missing in FitsFile", Nothing)
          Return False
        End If
      End If
      KeyValue = Replace(KeyValue, ",", ".")
      mTemp = CType(KeyValue, Double)
      Return True
    Catch ex As Exception
      Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": FitsFile - Temperature exception - " + ex.Message, Nothing)
      Return False
    End Try
  End Function

  Public Function CALSTAT(ByRef mCalstat As String) As Boolean
    Try
      mCalstat = GetKeyValue("CALSTAT")
      If IsNothing(mCalstat) OrElse mCalstat = "" Then
        Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": CALSTAT information missing in FitsFile", Nothing)
        Return False
      End If
      Return True
    Catch ex As Exception
      Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": FitsFile - CALSTAT exception - " + ex.Message, Nothing)
      Return False
    End Try
  End Function

  Public Function XBinning(ByRef XBin As Integer) As Boolean
    Try
      Dim KeyValue As String = GetKeyValue("XBINNING")
      If IsNothing(KeyValue) OrElse KeyValue = "" Then
        Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": XBinning information missing in FitsFile", Nothing)
        Return False
      End If
      XBin = CType(KeyValue, Integer)
      Return True
    Catch ex As Exception
      Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": FitsFile - XBinning exception - " + ex.Message, Nothing)
      Return False
    End Try
  End Function

  Public Function YBinning(ByRef YBin As Integer) As Boolean
    Try
      Dim KeyValue As String = GetKeyValue("YBINNING")
      If IsNothing(KeyValue) OrElse KeyValue = "" Then
        Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": YBinning information missing in FitsFile", Nothing)
        Return False
      End If
      YBin = CType(KeyValue, Integer)
      Return True
    Catch ex As Exception
      Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": FitsFile - YBinning exception - " + ex.Message, Nothing)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Formats a value like "2 x 2". If either binning key is missing, Bin is left unchanged and the
  ''' result is still True.
  ''' </summary>
  Public Function Binning(ByRef Bin As String) As Boolean
    Try
      Dim xb As Integer
      Dim yb As Integer
      XBinning(xb)
      YBinning(yb)
      If xb <> 0 AndAlso yb <> 0 Then
        Bin = xb.ToString + " x " + yb.ToString
      End If
      Return True
    Catch ex As Exception
      Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": FitsFile - Binning exception - " + ex.Message, Nothing)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Returns "width x height" from NAXIS1/NAXIS2, for example "4000 x 3000".
  ''' </summary>
  Public Function FileSize(ByRef mFileSize As String) As Boolean
    Try
      Dim w As Integer = HeaderWidth()
      Dim h As Integer = HeaderHeight()
      mFileSize = w.ToString + " x " + h.ToString
      Return True
    Catch ex As Exception
      Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": FitsFile - FileSize exception - " + ex.Message, Nothing)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' EXPTIME, else EXPOSURE. The JD calculations treat the value as seconds and divide it by 86,400
  ''' to get days.
  ''' </summary>
  Public Function Exposure(ByRef ExpValue As Double) As Boolean
    Try
      Dim KeyValue As String = GetKeyValue("EXPTIME")
      If IsNothing(KeyValue) OrElse KeyValue = "" Then
        KeyValue = GetKeyValue("EXPOSURE")
        If IsNothing(KeyValue) OrElse KeyValue = "" Then
          Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": Exposure information missing in FitsFile", Nothing)
          Return False
        End If
      End If
      KeyValue = Replace(KeyValue, ",", ".")
      ExpValue = CType(KeyValue, Double)
      Return True
    Catch ex As Exception
      Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": FitsFile - Exposure exception - " + ex.Message, Nothing)
      Return False
    End Try
  End Function

  Public Function Pedestal(ByRef PedestalValue As Integer) As Boolean
    Try
      Dim KeyValue As String = GetKeyValue("PEDESTAL")
      If IsNothing(KeyValue) OrElse KeyValue = "" Then
        Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": Pedestal information missing in FitsFile", Nothing)
        Return False
      Else
        PedestalValue = CType(KeyValue, Integer)
        Return True
      End If
    Catch ex As Exception
      Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": FitsFile - Pedestal exception - " + ex.Message, Nothing)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Uses a JD keyword directly when present. Otherwise it parses DATE-OBS as ISO 8601. A DATE-OBS
  ''' of 10 characters or fewer (date only, YYYY-MM-DD) gets "T" and TIME-OBS appended; with no
  ''' TIME-OBS the result is False.
  ''' </summary>
  Public Function JDStartExp(ByRef JDValue As Double) As Boolean
    Try
      Dim tdat As String = GetKeyValue("JD")
      If IsNothing(tdat) OrElse tdat = "" Then
        tdat = GetKeyValue("DATE-OBS")
        If IsNothing(tdat) Then
          Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": JD information missing in FitsFile", Nothing)
          Return False
        Else
          Dim tdatDate As Date
          If Left(tdat, 1) = "'" Then
            'date format
            tdat = StringRemoveFirstChar(StringRemoveLastChar(tdat))
          End If
          tdat = Replace(tdat, ",", ".")

          If tdat.Length <= 10 Then
            'otherwise the time information is already in the DATE-OBS keyword
            Dim tTime As String = GetKeyValue("TIME-OBS")
            If tTime = "" Then Return False
            tdat = tdat + "T" + tTime
          End If
          If Not ISO8601DateToRegularDate(tdat, tdatDate) Then
            Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": Incorrect DATE-OBS information in Fitsfile", Nothing)
            Return False
          End If
          JDValue = DateToJD(tdatDate)
        End If
      Else
        tdat = Replace(tdat, ",", ".")
        JDValue = CType(tdat, Double)
      End If
      Return True
    Catch ex As Exception
      Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": FitsFile - JDStartExp exception - " + ex.Message, Nothing)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Uses MIDPOINT (ISO) when present. Otherwise MJD-OBS + 2400000.5 plus half the exposure, then
  ''' JDStartExp plus half the exposure. Example: MJD-OBS 60000.25 gives JD 2460000.75, and a 120 s
  ''' exposure adds 60/86400 ≈ 0.000694 day. Without an exposure keyword the last two routes fail.
  ''' </summary>
  Public Function JDMidExp(ByRef JDValue As Double) As Boolean
    Try
      Dim tdat As String = GetKeyValue("MIDPOINT")
      If IsNothing(tdat) OrElse tdat = "" Then
        Dim MJDOBS As String = GetKeyValue("MJD-OBS")
        If IsSomething(MJDOBS) AndAlso MJDOBS <> "" AndAlso MJDOBS <> "0" AndAlso CDbl(MJDOBS) > 0 Then
          Dim JDStart As Double = CDbl(MJDOBS) + 2400000.5
          Dim Exp As Double
          If Exposure(Exp) = False Then Return False
          JDValue = JDStart + ((Exp / 2) / 60 / 60 / 24)
          Return True
        End If
        Dim JdMid As Double
        If JDStartExp(JdMid) = False Then
          Return False
        End If
        Dim Exp2 As Double
        If Exposure(Exp2) = False Then Return False
        JDValue = JdMid + ((Exp2 / 2) / 60 / 60 / 24)
        Return True
      Else
        'ISO format 2022-05-25T01:16:11.770 or 2021-04-16T10:27:00
        If Left(tdat, 1) = "'" Then
          'ISO format
          tdat = StringRemoveFirstChar(StringRemoveLastChar(tdat))
        End If
        tdat = Replace(tdat, ",", ".")
        Dim tdatDate As Date
        If Not ISO8601DateToRegularDate(tdat, tdatDate) Then
          Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": Incorrect MIDPOINT information in Fitsfile", Nothing)
          Return False
        End If
        JDValue = DateToJD(tdatDate)
        Return True
      End If
    Catch ex As Exception
      Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": FitsFile - JDMidExp exception - " + ex.Message, Nothing)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' APTDIA divided by 1000. Scintillation treats the result as metres, so 200 gives 0.2. Zero is
  ''' rejected.
  ''' </summary>
  Public Function ScopeDiameter(ByRef DiamValue As Double) As Boolean
    Try
      Dim KeyValue As String = GetKeyValue("APTDIA")
      If IsNothing(KeyValue) OrElse KeyValue = "" Then
        Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": APTDIA information missing in FitsFile", Nothing)
        Return False
      End If
      KeyValue = Replace(KeyValue, ",", ".")
      DiamValue = CType(KeyValue, Double) / 1000
      If DiamValue = 0.0 Then
        Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": APTDIA information missing in FitsFile", Nothing)
        Return False
      End If
      Return True
    Catch ex As Exception
      Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": FitsFile - ScopeDiameter exception - " + ex.Message, Nothing)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' FILTER, else the filter from settings. Quotes and spaces are stripped and the result is
  ''' uppercased, so "'V '" gives "V".
  ''' </summary>
  Public Function Filter(ByRef FilterVal As String) As Boolean
    Try
      FilterVal = GetKeyValue("FILTER")
      If IsNothing(FilterVal) OrElse FilterVal = "" Then
        FilterVal = PM.MainLevel.Filter
      End If
      If IsNothing(FilterVal) OrElse FilterVal = "" Then
        Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": FILTER information missing in FitsFile", Nothing)
        Return False
      End If
      If Left(FilterVal, 1) = "'" Then
        'string format
        FilterVal = StringRemoveFirstChar(StringRemoveLastChar(FilterVal)).Trim
      End If
      FilterVal = FilterVal.ToUpper
      Return True
    Catch ex As Exception
      Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": FitsFile - Filter exception - " + ex.Message, Nothing)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Trimmed OBJECT value. Logs and returns False when it is missing.
  ''' </summary>
  Public Function FObject(ByRef ObjectVal As String) As Boolean
    Try
      ObjectVal = GetKeyValue("OBJECT")
      If IsNothing(ObjectVal) OrElse ObjectVal = "" Then
        Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": OBJECT information missing in FitsFile", Nothing)
        Return False
      End If
      ObjectVal = ObjectVal.Trim
      Return True
    Catch ex As Exception
      Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": FitsFile - FObject exception - " + ex.Message, Nothing)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' SITELONG, else LONG-OBS, else settings. Sexagesimal strings go through SexagesimalToDecimal.
  ''' The FlipLongitudeSign setting negates the result whatever its source, including the settings
  ''' value.
  ''' </summary>
  Public Function SiteLongD(ByRef ObjectVal As Double) As Boolean
    Try
      Dim tv As String = GetKeyValue("SITELONG")
      If IsNothing(tv) OrElse tv = "" Then
        'not properly used by Phoranso
        tv = GetKeyValue("LONG-OBS")
      End If
      tv = Replace(tv, ",", ".")

      If IsNothing(tv) OrElse tv = "" Then
        ObjectVal = PM.MainLevel.ObserverLongitude
      Else
        If IsSexagesimalFormat(tv) Then
          ObjectVal = SexagesimalToDecimal(tv)
        Else
          ObjectVal = CType(tv, Double)
        End If
      End If
      If InvalidDouble(ObjectVal) Then
        Return False
      End If
      If PM.MainLevel.FlipLongitudeSign Then
        ObjectVal = ObjectVal * -1
      End If
      Return True
    Catch ex As Exception
      Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": FitsFile - SiteLongD exception - " + ex.Message, Nothing)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' SITELAT, else LAT-OBS, else settings, with the same sexagesimal handling as SiteLongD but no
  ''' sign flip.
  ''' </summary>
  Public Function SiteLatD(ByRef ObjectVal As Double) As Boolean
    Try
      Dim tv As String = GetKeyValue("SITELAT")
      If IsNothing(tv) OrElse tv = "" Then
        'not properly used by Phoranso
        tv = GetKeyValue("LAT-OBS")
      End If
      tv = Replace(tv, ",", ".")
      If IsNothing(tv) OrElse tv = "" Then
        ObjectVal = PM.MainLevel.ObserverLatitude
      Else
        If IsSexagesimalFormat(tv) Then
          ObjectVal = SexagesimalToDecimal(tv)
        Else
          ObjectVal = CType(tv, Double)
        End If
      End If
      If InvalidDouble(ObjectVal) Then
        Return False
      End If
      Return True
    Catch ex As Exception
      Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": FitsFile - SiteLatD exception - " + ex.Message, Nothing)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' ALT-OBS first, then SITEELEV, then settings. A missing value still counts as success.
  ''' </summary>
  Public Function SiteElev(ByRef ObjectVal As Double) As Boolean
    Try
      Dim tv As String = GetKeyValue("ALT-OBS") 'not properly used by Phoranso
      If IsNothing(tv) OrElse tv = "" Then
        tv = GetKeyValue("SITEELEV") 'not properly used by Phoranso
      End If
      tv = Replace(tv, ",", ".")
      If IsNothing(tv) OrElse tv = "" Then
        ObjectVal = PM.MainLevel.ObserverElevation
        Return True
      End If
      ObjectVal = CType(tv, Double)
      Return True
    Catch ex As Exception
      Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": FitsFile - SiteElev exception - " + ex.Message, Nothing)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Header value, else the settings value. A missing keyword is still a success.
  ''' </summary>
  Public Function BscaleD(ByRef ObjectVal As Double) As Boolean
    Try
      Dim tv As String = GetKeyValue("BSCALE")
      tv = Replace(tv, ",", ".")
      If IsNothing(tv) OrElse tv = "" Then
        ObjectVal = PM.MainLevel.BScale
        Return True
      End If
      ObjectVal = CType(tv, Double)
      Return True
    Catch ex As Exception
      Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": FitsFile - BscaleD exception - " + ex.Message, Nothing)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Header value, else the settings value. A missing keyword is still a success.
  ''' </summary>
  Public Function BzeroD(ByRef ObjectVal As Double) As Boolean
    Try
      Dim tv As String = GetKeyValue("BZERO")
      tv = Replace(tv, ",", ".")
      If IsNothing(tv) OrElse tv = "" Then
        ObjectVal = PM.MainLevel.BZero
        Return True
      End If
      ObjectVal = CType(tv, Double)
      Return True
    Catch ex As Exception
      Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": FitsFile - BzeroD exception - " + ex.Message, Nothing)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Also falls back to the settings value when the header value is 0.
  ''' </summary>
  Public Function EgainD(ByRef ObjectVal As Double) As Boolean
    Try
      Dim tv As String = GetKeyValue("EGAIN")
      tv = Replace(tv, ",", ".")
      If IsNothing(tv) OrElse tv = "" Then
        ObjectVal = PM.MainLevel.Egain
        Return True
      End If
      ObjectVal = CType(tv, Double)
      If ObjectVal = 0.0 Then ObjectVal = PM.MainLevel.Egain
      Return True
    Catch ex As Exception
      Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": FitsFile - EgainD exception - " + ex.Message, Nothing)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Only a quoted OBSERVER value is used; an unquoted one is ignored. When nothing was taken and
  ''' ObjectVal came in empty, the name from settings is used. A non-empty value passed in is kept.
  ''' </summary>
  Public Function Observer(ByRef ObjectVal As String) As Boolean
    Try
      Dim tv As String = GetKeyValue("OBSERVER")
      If IsSomething(tv) AndAlso tv <> "" Then
        If Left(tv, 1) = "'" Then
          'string format
          ObjectVal = StringRemoveFirstChar(StringRemoveLastChar(GetKeyValue("OBSERVER"))).Trim
        End If
      End If
      If IsNothing(ObjectVal) OrElse ObjectVal.Length = 0 Then
        ObjectVal = PM.MainLevel.ObserverName
        Return True
      End If
      Return True
    Catch ex As Exception
      Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": FitsFile - Observer exception - " + ex.Message, Nothing)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Uses the AIRMASS keyword when present. Otherwise Airmass.kk computes it from center RA/Dec,
  ''' mid-exposure JD and site longitude and latitude, and the method fails if any of these is
  ''' missing.
  ''' </summary>
  Public Function Airmass(ByRef AirmassValue As Double) As Boolean
    Try
      Dim tv As String = GetKeyValue("AIRMASS")
      tv = Replace(tv, ",", ".")
      If IsSomething(tv) AndAlso tv <> "" Then
        AirmassValue = CType(tv, Double)
        Return True
      End If
      Dim RAd As Double
      Dim Decd As Double
      Dim JD As Double
      If Not Me.RAd(RAd) Then Return False
      If Not Me.DEd(Decd) Then Return False
      If Not JDMidExp(JD) Then Return False
      Dim AirMassData As New Global.PhotoRT.Airmass
      If Not SiteLongD(AirMassData.ObserverLongitudeD) Then
        Return False
      End If
      If Not SiteLatD(AirMassData.ObserverLatitudeD) Then
        Return False
      End If
      If Not AirMassData.kk(JD, RAd, Decd, AirmassValue) Then
        Return False
      End If
      Return True
    Catch ex As Exception
      Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": FitsFile - Airmass exception - " + ex.Message, Nothing)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Computes 0.09 × X^1.5 × e^(−h/8000) / (D^0.66666 × √(2t)), with D in cm and t in seconds, then
  ''' multiplies by 1.085736205. Example: X 1.5, D 20 cm, t 60 s and h 0 give about 0.0020, or about
  ''' 0.0022 after the factor. Airmass below 1 or no diameter returns 0 as a success. The elevation
  ''' comes from settings, not SiteElev.
  ''' </summary>
  Public Function Scintillation(ByRef ScintiValue As Double) As Boolean
    Try
      Dim Airmass As Double
      If Not Me.Airmass(Airmass) Then
        Return False
      End If
      If Airmass < 1 Then
        ScintiValue = 0
        Return True
      End If
      Dim Diameter As Double
      If Not ScopeDiameter(Diameter) Then
        ScintiValue = 0
        Return True
      End If
      Diameter = Diameter * 100 'Conversion from m to cm
      Dim Exp As Double
      If Not Me.Exposure(Exp) Then
        Return False
      End If
      ScintiValue = 0.09 * (Airmass ^ (3 / 2)) * Math.Exp(-PM.MainLevel.ObserverElevation / 8000) / (Diameter ^ 0.66666 * Math.Sqrt(2 * Exp))
      ScintiValue = ScintiValue * 1.085736205
      Return True
    Catch ex As Exception
      Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": FitsFile - Scintillation exception - " + ex.Message, Nothing)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' NAXIS2 × scale / 3600, for example 3000 × 1.2 / 3600 = 1.0°.
  ''' </summary>
  Public Function ImageHeightDegrees(ByRef ImHeightDeg As Double) As Boolean
    Try
      Dim PixScaleArcSec As Double = Solver.ImageScaleArcSec
      Dim Height As Integer
      If NAXIS2(Height) = False Then Return False
      ImHeightDeg = Height * (PixScaleArcSec / 3600)
      Return True
    Catch ex As Exception
      Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": FitsFile - ImageHeightDegrees exception - " + ex.Message, Nothing)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' NAXIS1 multiplied by ImageScaleYArcSec and divided by 3600.
  ''' </summary>
  Public Function ImageWidthDegrees(ByRef ImWidthDeg As Double) As Boolean
    Try
      Dim PixScaleArcSec As Double = Solver.ImageScaleYArcSec
      Dim Width As Integer
      If NAXIS1(Width) = False Then Return False
      ImWidthDeg = Width * (PixScaleArcSec / 3600)
      Return True
    Catch ex As Exception
      Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": FitsFile - ImageWidthDegrees exception - " + ex.Message, Nothing)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' CInt of the header value, with no fallback or logging.
  ''' </summary>
  Public Function HeaderWidth() As Integer
    Return CInt(MyFitsImage.Header.GetKeyValue("NAXIS1"))
  End Function

  Public Function HeaderHeight() As Integer
    Return CInt(MyFitsImage.Header.GetKeyValue("NAXIS2"))
  End Function

  Public Function HeaderBitPix() As Integer
    Return CInt(MyFitsImage.Header.GetKeyValue("BITPIX"))
  End Function


  ''' <summary>
  ''' Reports progress and runs the star extractor process on FileName.
  ''' PopulateListOfExtractedStarsFromPExtractorFile reads its output afterwards. The numeric
  ''' arguments are passed on unchanged.
  ''' </summary>
  Public Function PExtractStars() As Boolean
    Try
      If IsSomething(ParentIDCardForm) Then
        ParentIDCardForm.ReportProgress("Extracting stars...")
      End If

      Return RunPExtractorProcess(FileName, 1.5, 1.5, False)
    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Fills WCS_header from the header's CRPIX, CD and CRVAL keywords and derives pixel sizes, field
  ''' size and roll angle for the Solver. An all-zero CD fails. A CRVAL of 0 is replaced by parsing
  ''' CCVALS1/CCVALS2 as space-separated strings. The final CRVALs are written back to
  ''' CCVALS1/CCVALS2.
  ''' </summary>
  Public Function RetrieveWCSInfo() As Boolean
    Try
      WCS_header.CRPIX1 = CType(MyFitsImage.Header.GetKeyValue("CRPIX1"), Double)
      WCS_header.CRPIX2 = CType(MyFitsImage.Header.GetKeyValue("CRPIX2"), Double)
      WCS_header.CD1_1 = CType(MyFitsImage.Header.GetKeyValue("CD1_1"), Double)
      WCS_header.CD1_2 = CType(MyFitsImage.Header.GetKeyValue("CD1_2"), Double)
      WCS_header.CD2_1 = CType(MyFitsImage.Header.GetKeyValue("CD2_1"), Double)
      WCS_header.CD2_2 = CType(MyFitsImage.Header.GetKeyValue("CD2_2"), Double)
      If WCS_header.CD1_1 = 0.0 AndAlso
         WCS_header.CD1_2 = 0.0 AndAlso
         WCS_header.CD2_1 = 0.0 AndAlso
         WCS_header.CD2_2 = 0.0 Then
        Return False
      End If
      WCS_header.CRVAL1 = CType(MyFitsImage.Header.GetKeyValue("CRVAL1"), Double)
      ' A CRVAL1 of exactly 0 counts as missing. If CCVALS1 cannot be parsed, the whole method
      ' fails.
      If WCS_header.CRVAL1 = 0.0 Then
        Try
          'The image could be plate solved using Seestars (or a Zwo telescope like the Air)
          'NOTE: ConvertSpaceDelimitedRAtoDegrees() converts RaHour in 24 hours and WCStransform.vb needs RaHour in 360 hours
          WCS_header.CRVAL1 = ConvertSpaceDelimitedRAtoDegrees(ReplaceInStr(MyFitsImage.Header.GetKeyValue("CCVALS1"), ":", " "))
        Catch ex As Exception
          Return False
        End Try
      End If
      WCS_header.CRVAL2 = CType(MyFitsImage.Header.GetKeyValue("CRVAL2"), Double)
      If WCS_header.CRVAL2 = 0.0 Then
        'The image could be plate solved using Seestars (or a Zwo telescope like the Air)
        Try
          WCS_header.CRVAL2 = ConvertSpaceDelimitedDECtoDegrees(ReplaceInStr(MyFitsImage.Header.GetKeyValue("CCVALS2"), ":", " "))
        Catch ex As Exception
          Return False
        End Try
      End If

      MyFitsImage.Header.SetKey("CCVALS1", WCS_header.CRVAL1, "", True, -1)
      MyFitsImage.Header.SetKey("CCVALS2", WCS_header.CRVAL2, "", True, -1)

      Solver.WCS_header = WCS_header
      ' The pixel size on each axis is the length of that CD column × 3600. CD1_1 −0.0003 and
      ' CD2_1 0.0004 give 1.8 arcsec.
      Solver.XPixelSizeArcSec = Math.Sqrt(WCS_header.CD1_1 ^ 2 + WCS_header.CD2_1 ^ 2) * 3600.0 '[arcseconds per pixel]
      Solver.YPixelSizeArcSec = Math.Sqrt(WCS_header.CD1_2 ^ 2 + WCS_header.CD2_2 ^ 2) * 3600.0 '[arcseconds per pixel]
      Solver.ImageSizeWidthArcMin = Solver.XPixelSizeArcSec / 60.0 * CInt(MyFitsImage.Header.GetKeyValue("NAXIS1"))
      Solver.ImageSizeHeightArcMin = Solver.YPixelSizeArcSec / 60.0 * CInt(MyFitsImage.Header.GetKeyValue("NAXIS2"))
      ' atan2 of CD1_2 and −CD1_1, shifted by 180. For example, CD1_2 = 0 and CD1_1 = −0.0003 give
      ' 0 + 180 = 180.
      Solver.RollAngleDegrees = Math.Atan2(WCS_header.CD1_2, -WCS_header.CD1_1) * 180 / Math.PI + 180
      If Solver.RollAngleDegrees < 0 Then Solver.RollAngleDegrees = 180 - Solver.RollAngleDegrees 'roll angle
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' For DSS images, a WCSAutoSolver supplies the CD matrix and reference pixel, CRVAL comes from
  ''' the header, and the solver then extracts stars and computes their RA/Dec. Every other image is
  ''' handed to Solver.LoadExtractedStars.
  ''' </summary>
  Public Function LoadExtractedStars() As Boolean
    'Default behavior
    Solver.ParentFitsFile = Me

    If IsDSSimage(FileName) Then
      Dim convWCSsolver As New WCSAutoSolver(PM)
      Try
        WaitCursor(True)
        convWCSsolver.Init(Me)
        convWCSsolver.PopulateWCSHeader()
        WCS_header.CD1_1 = convWCSsolver.WCS_header.CD1_1
        WCS_header.CD1_2 = convWCSsolver.WCS_header.CD1_2
        WCS_header.CD2_1 = convWCSsolver.WCS_header.CD2_1
        WCS_header.CD2_2 = convWCSsolver.WCS_header.CD2_2

        WCS_header.CRPIX1 = convWCSsolver.WCS_header.CRPIX1
        WCS_header.CRPIX2 = convWCSsolver.WCS_header.CRPIX2
        WCS_header.CTYPE1 = "RA---TAN"
        WCS_header.CTYPE2 = "DEC--TAN"
        ' The reference sky position comes from the image header, not from the helper solver.
        WCS_header.CRVAL1 = CType(MyFitsImage.Header.GetKeyValue("CRVAL1"), Double)
        WCS_header.CRVAL2 = CType(MyFitsImage.Header.GetKeyValue("CRVAL2"), Double)

        PhotoRT.WriteStatus(ParentIDCardForm, "Extracting stars ...", False, 1)
        Dim Success As Boolean = convWCSsolver.ExtractStarsOnly(FileName)
        If Success Then
          PhotoRT.WriteStatus(ParentIDCardForm, "Computing coordinates ...", False, 1)
          WaitCursor(True)
          Success = convWCSsolver.ComputeRaDecOfExtractedStars(PM)
        Else
          PhotoRT.WriteStatus(ParentIDCardForm, "Star extraction failed", False, 1)
          WaitCursor(False)
          Return False
        End If
        convWCSsolver.Dispose()
        Return Success
      Catch ex As Exception
        convWCSsolver.Dispose()
        Return False
      End Try
    End If

    Return Solver.LoadExtractedStars()

  End Function

  ''' <summary>
  ''' Delegates to the current Solver, so Solve or another setter must have created it.
  ''' </summary>
  Public Function ComputeRaDecOfExtractedStars(PM As PersistentMemory) As Boolean
    'Default behavior
    Return Solver.ComputeRaDecOfExtractedStars(PM)
  End Function

  ''' <summary>
  ''' Matches each extracted star to the nearest catalog star near the image, keeps the brightest
  ''' star per catalog Id, and checks that at least two stars make good comparison stars. It returns
  ''' True at once if matching was already done. Failures set SolveError and return False.
  ''' </summary>
  Public Function BuildListOfMatchedStars(PM As PersistentMemory) As Boolean
    Try

      If CatalogMatchingCompleted Then
        WaitCursor(False)
        Return True
      End If

      ' Center and radius come from the solver while both center values are still -1, or when the
      ' radius is NaN or negative.
      If Not (((ImageCenterRAd <> -1) OrElse (ImageCenterDEd <> -1)) AndAlso Not Double.IsNaN(ImageRadiusd)) OrElse ImageRadiusd < 0 Then
        Solver.GetImageCenterRAdDEdRadiusd(ImageCenterRAd, ImageCenterDEd, ImageRadiusd)
      End If

      ' A radius above 20° is treated as an unusable solution.
      If ImageRadiusd > 20.0 Then
        SolveError = "Invalid WCS solver info"
        Return False
      End If

      If IsSomething(ParentIDCardForm) Then
        ParentIDCardForm.ReportProgress("Loading catalogs...")
      End If

      ' Catalog stars are requested for a circle of twice the image radius around the center.
      If Not PhotometricCatalog.GetListOfCatalogStarsForImage(Me, PM, ImageCenterRAd, ImageCenterDEd, Math.Abs(ImageRadiusd * 2)) Then
        WaitCursor(False)
        Return False
      End If

      'Find Extracted stars close dispance
      Dim ImageScaleDegrees As Double
      Dim NbrFoundStars As Integer = 0
      Dim ExtractedStarsArray As PhoransoStar()

      ' Catalog positions are copied into plain arrays once, outside the passes.
      Dim catalogStarPositions As Double()() = PhotometricCatalog.ListOfCatalogStars _
    .Select(Function(e) New Double() {e.PCS.RAd, e.PCS.DEd}) _
    .ToArray()
      NbrFoundStars = 0
      Dim Multiply5Counter As Integer = 0

      ' The starting tolerance is one pixel's angular size, for example 1.5 arcsec, about
      ' 0.000417°.
      ImageScaleDegrees = Solver.ImageScaleArcSec / 60 / 60

      ' Each pass matches every extracted star to its nearest catalog star within the tolerance.
      ' While fewer than a quarter match, the tolerance grows ×5, at most four times: 1.5″, 7.5″,
      ' 37.5″, 187.5″, 937.5″. Matches from earlier passes stay on the star objects; only the
      ' count restarts.
      Do
        NbrFoundStars = 0
        ExtractedStarsArray = ListOfExtractedStars.ToArray

        ' Each iteration writes only its own star object. The shared count is updated with
        ' Interlocked.
        Parallel.For(0, ExtractedStarsArray.Length,
                     Sub(i)
                       Dim thisValue = ExtractedStarsArray(i)
                       Dim closestDistance As Double = Double.MaxValue
                       Dim closestIndex As Integer = -1

                       ' Calculate the distance to each star in the catalog
                       For j As Integer = 0 To catalogStarPositions.Length - 1
                         Dim catalogStarPosition As Double() = catalogStarPositions(j)
                         Dim tdistance As Double = AngularSeparation(thisValue.RAd, thisValue.DEd, catalogStarPosition(0), catalogStarPosition(1))

                         If tdistance <= ImageScaleDegrees AndAlso tdistance < closestDistance Then
                           closestDistance = tdistance
                           closestIndex = j
                         End If
                       Next

                       If closestIndex <> -1 AndAlso closestIndex < PhotometricCatalog.ListOfCatalogStars.Count Then
                         Dim closestCatalogStar As PhoransoStar = PhotometricCatalog.ListOfCatalogStars(closestIndex)
                         thisValue.PCS = closestCatalogStar.PCS
                         thisValue.UCAC4CrossRefID = closestCatalogStar.UCAC4CrossRefID
                         Interlocked.Increment(NbrFoundStars)
                       End If
                     End Sub)


        If NbrFoundStars < ListOfExtractedStars.Count / 4 AndAlso Multiply5Counter <= 3 Then
          Multiply5Counter += 1
          ImageScaleDegrees *= 5
        Else
          Exit Do
        End If
      Loop

      ' A single extracted star with no match gets its own failure message.
      If NbrFoundStars = 0 AndAlso ListOfExtractedStars.Count = 1 Then
        Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": Retrieval of Catalog information failed - too few extracted stars", Nothing)
        SolveError = "Retrieval of Catalog information failed - too few extracted stars"
        WaitCursor(False)
        Return False
      End If

      If NbrFoundStars = 0 Then
        ' Only a catalog whose Name equals this string gets the advice to switch catalogs.
        If PhotometricCatalog.Name = "APASS10_DR3" Then
          Logger.Log(Logger.LogType.ErrorM, "Insufficient APASS DR10 stars. Select UCAC4 as photometric catalog using File -> Settings -> Catalogs", Nothing)
          SolveError = "Insufficient APASS DR10 catalog stars. Select UCAC4 as photometric catalog using File -> Settings -> Catalogs"
          Return False
        Else
          Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": Retrieval of Catalog information failed - too few extracted stars", Nothing)
          SolveError = "Retrieval of Catalog information failed - too few extracted stars"
          WaitCursor(False)
          Return False
        End If
      End If

      ' Stars matched to the same catalog Id collapse to the one with the highest flux. Stars
      ' whose Id is null or empty are grouped by that key, and only the first star of such a group
      ' is kept.
      Dim NewList As List(Of PhoransoStar) =
      ListOfExtractedStars _
      .GroupBy(Function(star) star.PCS.Id) _
      .Select(Function(group)
                If String.IsNullOrEmpty(group.Key) Then
                  ' Just return the first star
                  Return group.First()
                Else
                  ' Return the star with the highest flux in the group
                  Return group.OrderByDescending(Function(star) star.flux).First()
                End If
              End Function) _
      .ToList()

      ' The list before de-duplication is kept as the original list and saved as .exs3.
      ListOfOriginalExtractedStars = New List(Of PhoransoStar)(ListOfExtractedStars)
      ListOfExtractedStars = NewList

      ' Counts up to two comparison-star candidates: valid V and B, V not 0 or 20, V within the
      ' settings limits, and B−V from 0.3 to 1.0. For example, V 12.0 with B 12.6 gives 0.6 and
      ' qualifies.
      Dim NbrStarsMatchingCompStarCriterium As Int16 = 0
      For Each item In ListOfExtractedStars
        If InvalidDouble(item.PCS.Vmag) OrElse InvalidDouble(item.PCS.Bmag) Then
          Continue For
        End If
        If item.PCS.Vmag = 0.0 OrElse item.PCS.Vmag = 20.0 Then
          Continue For
        End If

        If item.PCS.Vmag <= PhotoRT.PM.MainLevel.BestCompStarsUpperMagLimit AndAlso
           item.PCS.Vmag >= PhotoRT.PM.MainLevel.BestCompStarsLowerMagLimit Then
          Dim tBV As Double = item.PCS.Bmag - item.PCS.Vmag
          If InBetween(tBV, 0.3, 1.0, True) Then
            NbrStarsMatchingCompStarCriterium += 1
          End If
          If NbrStarsMatchingCompStarCriterium >= 2 Then Exit For
        End If
      Next
      Dim mOk As Boolean = True
      ' Only MultiFile mode skips the question below. In every other mode, too few candidates ask
      ' the user whether to continue.
      If PhotometryMode <> ePhotometryMode.MultiFile Then mOk = False

      If NbrStarsMatchingCompStarCriterium < 2 AndAlso Not mOk Then
        Dim dlgResult As MsgBoxResult = MsgBox("Too few CompStars with B–V in [0.3, 1.0]. Relax criterion and retry?", MsgBoxStyle.YesNo, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion)
        If dlgResult = MsgBoxResult.No Then
          Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": insufficient Catalog stars matching Advised CompStars criteria. Consider using a different Catalog", Nothing)
          SolveError = "Insufficient Catalog stars matching Advised CompStars criteria. Consider using a different Catalog"
          WaitCursor(False)
          Return False
        End If
      End If


      ' Set only on success, so later calls return at once without fetching catalogs again.
      CatalogMatchingCompleted = True
      NbrExtractedStars = ListOfExtractedStars.Count
      WaitCursor(False)
      Return True


    Catch ex As Exception
      Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": Retrieval of Catalog information failed - " + ex.Message, Nothing)
      WaitCursor(False)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Runs the same steps as BuildListOfMatchedStars. The difference is that each pass copies the
  ''' stars into a ConcurrentBag, and afterwards ListOfExtractedStars is rebuilt from that bag.
  ''' </summary>
  Public Function BuildListOfMatchedStars_old(PM As PersistentMemory) As Boolean
    Try

      If CatalogMatchingCompleted Then
        WaitCursor(False)
        Return True
      End If

      If Not (((ImageCenterRAd <> -1) OrElse (ImageCenterDEd <> -1)) AndAlso Not Double.IsNaN(ImageRadiusd)) OrElse ImageRadiusd < 0 Then
        Solver.GetImageCenterRAdDEdRadiusd(ImageCenterRAd, ImageCenterDEd, ImageRadiusd)
      End If

      If ImageRadiusd > 20.0 Then
        SolveError = "Invalid WCS solver info"
        Return False
      End If

      If IsSomething(ParentIDCardForm) Then
        ParentIDCardForm.ReportProgress("Loading catalogs...")
      End If

      If Not PhotometricCatalog.GetListOfCatalogStarsForImage(Me, PM, ImageCenterRAd, ImageCenterDEd, Math.Abs(ImageRadiusd * 2)) Then
        WaitCursor(False)
        Return False
      End If

      'Find Extracted stars close dispance
      Dim ImageScaleDegrees As Double
      Dim NbrFoundStars As Integer = 0

      Dim CollectionOfListOfExtractedStars As Concurrent.ConcurrentBag(Of PhoransoStar)

      Dim catalogStarPositions As Double()() = PhotometricCatalog.ListOfCatalogStars _
    .Select(Function(e) New Double() {e.PCS.RAd, e.PCS.DEd}) _
    .ToArray()
      NbrFoundStars = 0
      Dim Multiply5Counter As Integer = 0
      ImageScaleDegrees = Solver.ImageScaleArcSec / 60 / 60
      Do
        CollectionOfListOfExtractedStars = New Concurrent.ConcurrentBag(Of PhoransoStar)
        For Each item In ListOfExtractedStars
          CollectionOfListOfExtractedStars.Add(item)
        Next
        Parallel.For(0, CollectionOfListOfExtractedStars.Count - 1,
                     Sub(i)
                       Dim thisValue = CollectionOfListOfExtractedStars.ElementAtOrDefault(i)
                       Dim closestDistance As Double = Double.MaxValue
                       Dim closestIndex As Integer = -1

                       ' Calculate the distance to each star in the catalog
                       For j As Integer = 0 To catalogStarPositions.Length - 1
                         Dim catalogStarPosition As Double() = catalogStarPositions(j)
                         Dim tdistance As Double = AngularSeparation(thisValue.RAd, thisValue.DEd, catalogStarPosition(0), catalogStarPosition(1))

                         If tdistance <= ImageScaleDegrees AndAlso tdistance < closestDistance Then
                           closestDistance = tdistance
                           closestIndex = j
                         End If
                       Next

                       ' Assign the closest catalog star if found
                       If closestIndex <> -1 AndAlso closestIndex < PhotometricCatalog.ListOfCatalogStars.Count - 1 Then
                         Dim closestCatalogStar As PhoransoStar = PhotometricCatalog.ListOfCatalogStars(closestIndex)
                         thisValue.PCS = closestCatalogStar.PCS
                         thisValue.UCAC4CrossRefID = closestCatalogStar.UCAC4CrossRefID
                         NbrFoundStars += 1
                       End If
                     End Sub)

        If NbrFoundStars < ListOfExtractedStars.Count / 4 AndAlso Multiply5Counter <= 3 Then
          Multiply5Counter += 1
          ImageScaleDegrees *= 5
        Else
          Exit Do
        End If
      Loop

      ' The list is rebuilt from the bag, whose enumeration order is not defined, so star order
      ' can change here.
      ListOfExtractedStars.Clear()
      For Each item In CollectionOfListOfExtractedStars
        ListOfExtractedStars.Add(item)
      Next

      If NbrFoundStars = 0 AndAlso ListOfExtractedStars.Count = 1 Then
        Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": Retrieval of Catalog information failed - too few extracted stars", Nothing)
        SolveError = "Retrieval of Catalog information failed - too few extracted stars"
        WaitCursor(False)
        Return False
      End If

      If NbrFoundStars = 0 Then
        If PhotometricCatalog.Name = "APASS10_DR3" Then
          Logger.Log(Logger.LogType.ErrorM, "Insufficient APASS DR10 stars. Select UCAC4 as photometric catalog using File -> Settings -> Catalogs", Nothing)
          SolveError = "Insufficient APASS DR10 catalog stars. Select UCAC4 as photometric catalog using File -> Settings -> Catalogs"
          Return False

        Else
          Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": Retrieval of Catalog information failed - too few extracted stars", Nothing)
          SolveError = "Retrieval of Catalog information failed - too few extracted stars"
          WaitCursor(False)
          Return False


        End If
      End If

      Dim NewList As List(Of PhoransoStar) =
        ListOfExtractedStars _
        .GroupBy(Function(star) star.PCS.Id) _
        .Select(Function(group)
                  If String.IsNullOrEmpty(group.Key) Then
                    ' Just return the first star
                    Return group.First()
                  Else
                    ' Return the star with the highest flux in the group
                    Return group.OrderByDescending(Function(star) star.flux).First()
                  End If
                End Function) _
        .ToList()

      ListOfOriginalExtractedStars = New List(Of PhoransoStar)(ListOfExtractedStars)
      ListOfExtractedStars = NewList

      Dim NbrStarsMatchingCompStarCriterium As Int16 = 0
      For Each item In ListOfExtractedStars
        If InvalidDouble(item.PCS.Vmag) OrElse InvalidDouble(item.PCS.Bmag) Then
          Continue For
        End If
        If item.PCS.Vmag = 0.0 OrElse item.PCS.Vmag = 20.0 Then
          Continue For
        End If

        If item.PCS.Vmag <= PhotoRT.PM.MainLevel.BestCompStarsUpperMagLimit AndAlso
           item.PCS.Vmag >= PhotoRT.PM.MainLevel.BestCompStarsLowerMagLimit Then
          Dim tBV As Double = item.PCS.Bmag - item.PCS.Vmag
          If InBetween(tBV, 0.3, 1.0, True) Then
            NbrStarsMatchingCompStarCriterium += 1
          End If
          If NbrStarsMatchingCompStarCriterium >= 2 Then Exit For
        End If
      Next
      Dim mOk As Boolean = True
      If PhotometryMode <> ePhotometryMode.MultiFile Then mOk = False

      If NbrStarsMatchingCompStarCriterium < 2 AndAlso Not mOk Then
        Dim dlgResult As MsgBoxResult = MsgBox("Too few CompStars with B–V in [0.3, 1.0]. Relax criterion and retry?", MsgBoxStyle.YesNo, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion)
        If dlgResult = MsgBoxResult.No Then
          Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": insufficient Catalog stars matching Advised CompStars criteria. Consider using a different Catalog", Nothing)
          SolveError = "Insufficient Catalog stars matching Advised CompStars criteria. Consider using a different Catalog"
          WaitCursor(False)
          Return False
        End If
      End If


      CatalogMatchingCompleted = True
      NbrExtractedStars = ListOfExtractedStars.Count
      WaitCursor(False)
      Return True


    Catch ex As Exception
      Logger.Log(Logger.LogType.ErrorM, ExtractFileNameFromPath(FileName) + ": Retrieval of Catalog information failed - " + ex.Message, Nothing)
      WaitCursor(False)
      Return False
    End Try
  End Function


  ''' <summary>
  ''' Sets FWHMarcsec to the mean positive FWHM of the extracted stars, and FWHMnbrStarsUsed to the
  ''' number averaged (−1 and 0 when there are none). It does nothing if both are already set, or
  ''' outside SingleFile mode when the StarApertureFWHM setting is off. Stored FWHM values are
  ''' reused; otherwise stars are fitted in parallel.
  ''' </summary>
  Public Sub CalculateStarsAndImageFWHM()
    Try
      If FWHMarcsec > 0 AndAlso FWHMnbrStarsUsed > 0 Then Exit Sub
      If PhotometryMode AndAlso Not PM.MainLevel.StarApertureFWHM_RBChecked Then
        Exit Sub
      End If

      DebugLogger.DebugLog_Add(GMN("CalculateStarsAndImageFWHM"), "in")
      Dim FWHMlist As New List(Of Double)

      'Check if FWHM data is present - if so, skip FWHM computation
      Dim FWHMpresent As Boolean = False
      ' If any star already has an FWHM, no fitting is done and only stars with FWHM above 0 are
      ' averaged.
      For Each item In ListOfExtractedStars
        If item.FWHM > 0 Then
          FWHMpresent = True
          Exit For
        End If
      Next
      If FWHMpresent = True Then
        FWHMlist = ListOfExtractedStars.
          Where(Function(star) star.FWHM > 0).
          Select(Function(star) star.FWHM).
          ToList()
        DebugLogger.DebugLog_Add(GMN("CalculateStarsAndImageFWHM"), "StarsFWHMcalculated Then = " + FWHMlist.Count.ToString + " stars")
      Else
        Dim FWHMsubList As New List(Of PhoransoStar)

        'NOTE: This updates all extracted start FWHM
        'This takes a lot of time
        If PM.MainLevel.OptimizeFWHM Then

          ' Sampling example: 1000 stars with a maximum of 200 give a rate of 5, so stars 0, 5, 10
          ' and so on are fitted, up to 200. With no stars NbrSamples is 0, the integer division
          ' throws, and the catch leaves the FWHM fields unchanged.
          Dim NbrSamples As Integer = Math.Min(ListOfExtractedStars.Count, PM.MainLevel.OptimizeFWHMmaxStars)
          Dim FWHMsubListSampleRate As Integer = ListOfExtractedStars.Count \ NbrSamples
          FWHMsubList = ListOfExtractedStars.Where(Function(x, index) index Mod FWHMsubListSampleRate = 0).Take(NbrSamples).ToList

        End If

        ' One FWHMfitter per worker thread, created on first use and disposed after the loop.
        Dim threadLocalFWHM As New ThreadLocal(Of FWHMfitter)(Function() New FWHMfitter(Me))

        If IsSomething(ParentIDCardForm) Then
          ParentIDCardForm.ReportProgress("Calc FWHM of " + ListOfExtractedStars.Count.ToString + " stars")
        End If

        Parallel.For(0, ListOfExtractedStars.Count, Sub(i)
                                                      Dim estar As PhoransoStar = ListOfExtractedStars(i)
                                                      ' Each iteration has its own flag: the iterations run at once.
                                                      Dim initLock As Boolean
                                                      'Check if FWHM referred to current star has to be calculated (current star is in the FWHMSubList)
                                                      If PM.MainLevel.OptimizeFWHM Then
                                                        ' Any compares with default equality, which for this
                                                        ' class means reference identity. The sample is
                                                        ' scanned once for every star.
                                                        initLock = FWHMsubList.Any(Function(item) EqualityComparer(Of PhoransoStar).Default.Equals(item, estar))
                                                      Else
                                                        initLock = True
                                                      End If

                                                      If initLock Then
                                                        'Calculate FWHM of current star
                                                        Dim fitter As FWHMfitter = threadLocalFWHM.Value
                                                        estar.FWHM = fitter.CalculateFWHM(estar.X, estar.Y)
                                                        If estar.FWHM > 0.0 Then
                                                          ' FWHMlist is shared by all iterations, so each add
                                                          ' is locked.
                                                          SyncLock FWHMlist
                                                            FWHMlist.Add(estar.FWHM)
                                                          End SyncLock
                                                        End If
                                                      End If
                                                    End Sub)
        If IsSomething(threadLocalFWHM) Then threadLocalFWHM.Dispose()
        DebugLogger.DebugLog_Add(GMN("CalculateStarsAndImageFWHM"), "StarsFWHMcalculated Else = " + FWHMlist.Count.ToString + " stars")
      End If

      If IsSomething(ParentIDCardForm) Then
        ParentIDCardForm.ReportProgress("")
      End If

      Dim FWHMmean As Double = -1
      If FWHMlist.Count > 0 Then FWHMmean = FWHMlist.Average

      FWHMarcsec = FWHMmean
      FWHMnbrStarsUsed = FWHMlist.Count

      DebugLogger.DebugLog_Add(GMN("CalculateStarsAndImageFWHM"), "FWHMarcsec = " & FWHMarcsec.ToString)
      DebugLogger.DebugLog_Add(GMN("CalculateStarsAndImageFWHM"), "out")

    Catch ex As Exception
      DebugLogger.DebugLog_Add(GMN("CalculateStarsAndImageFWHM"), "out" + " + ex: " + ex.Message)

    End Try
  End Sub

  ''' <summary>
  ''' Finds the nearest star by pixel distance over ListOfExtractedStars, in parallel, reading and
  ''' updating the running best under one lock. With no stars the distance stays 99.9E+100 and the
  ''' star stays Nothing.
  ''' </summary>
  Public Sub FindNearestExtractedStar(X As Double, Y As Double, ByRef mDistance As Double, ByRef NearestExtractedStar As PhoransoStar)
    Try
      Dim threadSafeDistance As Double = 99.9E+100
      Dim threadSafeExtractedStar As PhoransoStar = Nothing

      ' The nearest so far is compared and set under a lock: the iterations run at once.
      Dim Gate As New Object()
      'Parallel version did not improve the speed at all
      Parallel.For(0, ListOfExtractedStars.Count,
             Sub(index)
               Dim tDist As Double
               tDist = EuclideanDistance(X, Y, ListOfExtractedStars(index).X, ListOfExtractedStars(index).Y)
               SyncLock Gate
                 If tDist < threadSafeDistance Then
                   threadSafeDistance = tDist
                   threadSafeExtractedStar = ListOfExtractedStars(index)
                 End If
               End SyncLock
               ' An exact hit ends only the current iteration; the others still run.
               If threadSafeDistance < 0.000001 Then
                 Return
               End If
             End Sub)

      NearestExtractedStar = threadSafeExtractedStar
      mDistance = threadSafeDistance

    Catch ex As Exception
      mDistance = 99.9E+100
      NearestExtractedStar = Nothing
    End Try
  End Sub
  ''' <summary>
  ''' Same pixel search over the original list, which is first filled from the working list if it is
  ''' empty.
  ''' </summary>
  Public Sub FindNearestOriginalExtractedStar(X As Double, Y As Double, ByRef mDistance As Double, ByRef NearestExtractedStar As PhoransoStar)
    Try
      Dim threadSafeDistance As Double = 99.9E+100
      Dim threadSafeExtractedStar As PhoransoStar = Nothing
      If ListOfOriginalExtractedStars.Count = 0 Then
        If ListOfExtractedStars.Count > 0 Then
          ListOfOriginalExtractedStars = New List(Of PhoransoStar)(ListOfExtractedStars)
        End If
      End If
      ' The nearest so far is compared and set under a lock: the iterations run at once.
      Dim Gate As New Object()
      'Parallel version did not improve the speed at all
      Parallel.For(0, ListOfOriginalExtractedStars.Count,
             Sub(index)
               Dim tDist As Double
               tDist = EuclideanDistance(X, Y, ListOfOriginalExtractedStars(index).X, ListOfOriginalExtractedStars(index).Y)
               SyncLock Gate
                 If tDist < threadSafeDistance Then
                   threadSafeDistance = tDist
                   threadSafeExtractedStar = ListOfOriginalExtractedStars(index)
                 End If
               End SyncLock
               If threadSafeDistance < 0.000001 Then
                 Return
               End If
             End Sub)

      NearestExtractedStar = threadSafeExtractedStar
      mDistance = threadSafeDistance

    Catch ex As Exception
      mDistance = 99.9E+100
      NearestExtractedStar = Nothing

    End Try
  End Sub
  ''' <summary>
  ''' With HasDoubleInstanceStars it converts RA/Dec to pixels, runs the pixel search and converts
  ''' the distance to degrees by the plate scale (3 px × 1.8/3600 = 0.0015°). Otherwise it returns
  ''' the brightest star, not the closest, within four pixel-angles (1.5 arcsec gives 6 arcsec).
  ''' When none is found the distance is 4.995E+101 and NearestExtractedStar is unchanged.
  ''' </summary>
  Public Sub FindNearestExtractedStar_RADEbased(RAd As Double, DEd As Double, ImgScaleArcSec As Double, ByRef mDistance As Double, ByRef NearestExtractedStar As PhoransoStar)
    Try
      Dim MinScaleRatio As Double = ImgScaleArcSec / 60 / 60
      Dim tDistance As Double = 4.995E+101
      Dim tAngle As Double, MaxTbrightness As Integer = -Integer.MaxValue
      If HasDoubleInstanceStars Then
        Dim tWCS As New WCStransform(WCS_header, PM.MainLevel.WcslibSupported)
        Dim ImgX As Double
        Dim ImgY As Double
        tWCS.RADecDegreesToPixelXY(RAd, DEd, ImgX, ImgY, -1, -1, Nothing, Nothing)
        FindNearestExtractedStar(ImgX, ImgY, mDistance, NearestExtractedStar)
        Dim PixScale As Double
        If PlateScaleArcSecPerPixel(PixScale) Then mDistance = mDistance * (PixScale / 3600)
        Exit Sub
      End If
      For i As Int16 = 0 To ListOfExtractedStars.Count - 1
        tAngle = AngularSeparation(RAd, DEd, ListOfExtractedStars(i).RAd, ListOfExtractedStars(i).DEd)
        If tAngle < MinScaleRatio * 4 Then
          If ListOfExtractedStars(i).flux > MaxTbrightness Then
            MaxTbrightness = ListOfExtractedStars(i).flux
            NearestExtractedStar = ListOfExtractedStars(i)
            tDistance = tAngle
          End If
        End If
      Next
      mDistance = tDistance
    Catch ex As Exception
      mDistance = 99.9E+100
      NearestExtractedStar = Nothing
    End Try
  End Sub
  ''' <summary>
  ''' Same as FindNearestExtractedStar_RADEbased over the original list, which is filled from the
  ''' working list first if empty.
  ''' </summary>
  Public Sub FindNearestOriginalExtractedStar_RADEbased(RAd As Double, DEd As Double, ImgScaleArcSec As Double, ByRef mDistance As Double, ByRef NearestExtractedStar As PhoransoStar)
    Try
      Dim MinScaleRatio As Double = ImgScaleArcSec / 60 / 60
      Dim tDistance As Double = 4.995E+101
      Dim tAngle As Double, MaxTbrightness As Integer = -Integer.MaxValue
      If ListOfOriginalExtractedStars.Count = 0 Then
        If ListOfExtractedStars.Count > 0 Then
          ListOfOriginalExtractedStars = New List(Of PhoransoStar)(ListOfExtractedStars)
        End If
      End If
      If HasDoubleInstanceStars Then
        Dim tWCS As New WCStransform(WCS_header, PM.MainLevel.WcslibSupported)
        Dim ImgX As Double
        Dim ImgY As Double
        tWCS.RADecDegreesToPixelXY(RAd, DEd, ImgX, ImgY, -1, -1, Nothing, Nothing)
        FindNearestOriginalExtractedStar(ImgX, ImgY, mDistance, NearestExtractedStar)
        Dim PixScale As Double
        If PlateScaleArcSecPerPixel(PixScale) Then mDistance = mDistance * (PixScale / 3600)
        Exit Sub
      End If
      For i As Int16 = 0 To ListOfOriginalExtractedStars.Count - 1
        tAngle = AngularSeparation(RAd, DEd, ListOfOriginalExtractedStars(i).RAd, ListOfOriginalExtractedStars(i).DEd)
        If tAngle < MinScaleRatio * 4 Then
          If ListOfOriginalExtractedStars(i).flux > MaxTbrightness Then
            MaxTbrightness = ListOfOriginalExtractedStars(i).flux
            NearestExtractedStar = ListOfOriginalExtractedStars(i)
            tDistance = tAngle
          End If
        End If
      Next
      mDistance = tDistance
    Catch ex As Exception
      mDistance = 99.9E+100
      NearestExtractedStar = Nothing
    End Try
  End Sub

  ''' <summary>
  ''' Finds the catalog-matched extracted star nearest by pixel distance, and also returns its SNR,
  ''' plus HFD and FWHM rounded to two decimals. Before matching completes only the distance is set,
  ''' to 99.9E+100.
  ''' </summary>
  Public Sub FindNearestMatchedStar(X As Double, Y As Double, ByRef mDistance As Double, ByRef CatalogInfo As PhoransoStar, Optional ByRef SNR As Integer = -1, Optional ByRef HFD As Double = -1, Optional ByRef FWHM As Double = -1)
    Try
      Dim NSNR As Integer
      Dim NHFD As Double
      Dim NFWHM As Double
      If CatalogMatchingCompleted = False Then
        mDistance = 99.9E+100
        Exit Sub
      End If
      Dim tDistance As Double = 99.9E+100, tDist As Double
      For i As Int16 = 0 To ListOfExtractedStars.Count - 1
        If Not IsMatchedStar(ListOfExtractedStars(i)) Then Continue For
        tDist = EuclideanDistance(X, Y, ListOfExtractedStars(i).X, ListOfExtractedStars(i).Y)
        If tDist < tDistance Then
          tDistance = tDist
          CatalogInfo = ListOfExtractedStars(i)
          NSNR = ListOfExtractedStars(i).snr
          NHFD = ListOfExtractedStars(i).HFD
          NFWHM = ListOfExtractedStars(i).FWHM
        End If
        ' An exact position stops the search early.
        If tDistance < 0.000001 Then Exit For
      Next
      mDistance = tDistance
      SNR = NSNR
      HFD = Math.Round(NHFD, 2)
      FWHM = Math.Round(NFWHM, 2)
    Catch ex As Exception
      mDistance = 99.9E+100
    End Try
  End Sub

  ''' <summary>
  ''' Compares the given RA/Dec with each matched star's catalog position (PCS). Only stars brighter
  ''' than the median flux can be chosen. Before matching completes only the 99.9E+100 distance is
  ''' returned.
  ''' </summary>
  Public Sub FindNearestMatchedStar_RADEbased(RAd As Double, DEd As Double, ByRef mDistance As Double, ByRef MatchedStar As PhoransoStar)
    Try
      If CatalogMatchingCompleted = False Then
        mDistance = 99.9E+100
        Exit Sub
      End If
      If MedianFlux = -1 Then CalculateMedianFlux()
      Dim tDistance As Double = 99.9E+100
      Dim tDist As Double
      For i As Int16 = 0 To ListOfExtractedStars.Count - 1
        If Not IsMatchedStar(ListOfExtractedStars(i)) Then Continue For
        tDist = AngularSeparation(RAd, DEd, ListOfExtractedStars(i).PCS.RAd, ListOfExtractedStars(i).PCS.DEd)
        If tDist < tDistance Then
          If ListOfExtractedStars(i).flux > MedianFlux Then
            tDistance = tDist
            MatchedStar = ListOfExtractedStars(i)
          End If
        End If
        If tDistance < 0.000001 Then Exit For
      Next
      mDistance = tDistance
    Catch ex As Exception
      mDistance = 99.9E+100
    End Try
  End Sub

  ''' <summary>
  ''' Median flux of the extracted stars. Fluxes 100, 200, 300, 400 give (200 + 300)/2 = 250, and
  ''' 100, 200, 300 give 200. The result is stored in the Integer MedianFlux, so an average such as
  ''' 250.5 is rounded. An empty list throws from ElementAt.
  ''' </summary>
  Private Sub CalculateMedianFlux()
    Dim sortedData = ListOfExtractedStars.OrderBy(Function(star) star.flux)

    Dim midPoint As Integer = sortedData.Count \ 2

    ' Check if the total count is even or odd
    If sortedData.Count Mod 2 = 0 Then
      ' Even: average the two middle numbers
      MedianFlux = (sortedData.ElementAt(midPoint - 1).flux + sortedData.ElementAt(midPoint).flux) / 2
    Else
      ' Odd: return the middle number
      MedianFlux = sortedData.ElementAt(midPoint).flux
    End If

    Dim aa As Double = midPoint / 2
    Dim a As Integer = sortedData.ElementAtOrDefault(sortedData.Count - aa).flux

  End Sub

  ''' <summary>
  ''' Finds the nearest entry of ListOfVSXStars by pixel distance to its ImageX/ImageY. Returns the
  ''' 99.9E+100 distance until catalog matching has completed.
  ''' </summary>
  Public Sub FindNearestVariableStar(X As Double, Y As Double, ByRef mDistance As Double, ByRef mVSXStar As VSXStar)
    Try
      If CatalogMatchingCompleted = False Then
        mDistance = 99.9E+100
        Exit Sub
      End If
      Dim tDistance As Double = 99.9E+100, tDist As Double
      For i As Int16 = 0 To ListOfVSXStars.Count - 1
        tDist = EuclideanDistance(X, Y, ListOfVSXStars(i).ImageX, ListOfVSXStars(i).ImageY)
        If tDist < tDistance Then
          tDistance = tDist
          mVSXStar = ListOfVSXStars(i)
        End If
        If tDistance < 0.000001 Then Exit For
      Next
      mDistance = tDistance
    Catch ex As Exception
      mDistance = 99.9E+100
    End Try
  End Sub

  ''' <summary>
  ''' Nearest star by angular separation over the catalog's own RAd/DEd fields, not the PCS values.
  ''' </summary>
  Public Sub FindNearestCatalogStar(RAd As Double, DEd As Double, ByRef mDistance As Double, ByRef CatStar As PhoransoStar)
    Try
      If CatalogMatchingCompleted = False Then
        mDistance = 99.9E+100
        Exit Sub
      End If
      Dim tDistance As Double = 99.9E+100, tDist As Double
      For i As Int16 = 0 To PhotometricCatalog.ListOfCatalogStars.Count - 1
        tDist = AngularSeparation(RAd, DEd, PhotometricCatalog.ListOfCatalogStars(i).RAd, PhotometricCatalog.ListOfCatalogStars(i).DEd)
        If tDist < tDistance Then
          tDistance = tDist
          CatStar = PhotometricCatalog.ListOfCatalogStars(i)
        End If
        If tDistance < 0.000001 Then Exit For
      Next
      mDistance = tDistance
    Catch ex As Exception
      mDistance = 99.9E+100
    End Try
  End Sub

  ''' <summary>
  ''' Sorts ascending by angular separation from the given position. On error the list is left
  ''' unchanged.
  ''' </summary>
  Public Sub SortExtractedStarsByDistanceFromRADE(RAd As Double, DEd As Double)
    Try
      ListOfExtractedStars = ListOfExtractedStars.OrderBy(Function(star) AngularSeparation(star.RAd, star.DEd, RAd, DEd)).ToList()
    Catch ex As Exception
    End Try
  End Sub
  ''' <summary>
  ''' Same ascending sort for the original list.
  ''' </summary>
  Public Sub SortOriginalExtractedStarsByDistanceFromRADE(RAd As Double, DEd As Double)
    Try
      ListOfOriginalExtractedStars = ListOfOriginalExtractedStars.OrderBy(Function(star) AngularSeparation(star.RAd, star.DEd, RAd, DEd)).ToList()
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Returns true if call is properly performed, return false otherwise,
  ''' i.e., operation abandoned by END user, connection to VSX web site failed
  ''' NOTE: This is an aSync method since Phoranso needs to wait while the remote call is performed presenting the Phoranso UI and a "Pause" button
  '''       This requires InvokeRequired and DoEvents invocations
  ''' NOTE: The VSX website provides the information in UT (not mid-exposure UT time but a sanample every ten minutes). 
  ''' </summary>
  Public Function RetrieveVSXVarsInFOV(mIDCardF As IDCardForm) As Boolean
    Try
      Dim XmlParser As VSXObjectsToListConverter

      ' Fetched once per file. Init clears the flag so a new load fetches again.
      If HasListOfVSXStarsBeenRetrieved Then Return True

      Dim RAdMin As Double
      Dim RAdMax As Double
      Dim DEdMin As Double
      Dim DEdMax As Double
      ' The image's RA/Dec bounds go into the query. A magnitude limit is added only when the
      ' setting asks for it.
      Solver.GetImageBoundariesInRaDec(RAdMin, RAdMax, DEdMin, DEdMax, True)

      Dim VSXMaxMag As Double = PM.MainLevel.VSXMaxMag
      Dim AAVSOquery As String
      If PhotoRT.PM.MainLevel.VarStarsLimitingMag = True Then
        AAVSOquery = "&fromra=" + RAdMin.ToString + "&tora=" + RAdMax.ToString + "&fromdec=" + DEdMin.ToString + "&todec=" + DEdMax.ToString + "&tomag=" + VSXMaxMag.ToString
      Else
        AAVSOquery = "&fromra=" + RAdMin.ToString + "&tora=" + RAdMax.ToString + "&fromdec=" + DEdMin.ToString + "&todec=" + DEdMax.ToString
      End If

      Dim uriVSX As New Uri(AAVSOaddress(AAVSOvsxListURL) + AAVSOquery)

      Dim WC1 As New WebClient
      ' TLS 1.2 is set for the whole process before the request.
      ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

      ' The callback sets DownloadStringCompleted only on success. A failed or cancelled download
      ' therefore keeps the loop waiting until the timer runs out, which raises the connection
      ' error.
      AddHandler WC1.DownloadStringCompleted, AddressOf DownloadStringCallback
      Me.DownloadStringCompleted = False
      Dim IsInMainThread As Boolean = IsMainThread()
      Dim MyTimer As New LoopTimer
      MyTimer.TimerStart(20)
      WC1.DownloadStringAsync(uriVSX)
      ' Polls every 500 ms. On the UI thread DoEvents keeps the window responsive during the wait.
      While Not DownloadStringCompleted AndAlso MyTimer.TimerActive
        Thread.Sleep(500)
        If IsInMainThread Then Application.DoEvents()
      End While
      If Not MyTimer.TimerActive Then
        WaitCursor(False)
        Throw New Exception("Connection to AAVSO VSX website failed")
      End If
      MyTimer.TimerStop()

      XmlParser = New VSXObjectsToListConverter
      Dim Results As List(Of VSXObject) = XmlParser.ConvertXmlToList(DownloadedString)

      ListOfVSXStars.Clear()
      Dim w As Integer
      Dim h As Integer
      NAXIS1(w)
      NAXIS2(h)

      Dim cnt As Integer = 1
      Dim TotalCnt As Integer = Results.Count
      Dim AfterProcessingCnt As Double = TotalCnt / 100.0
      ' Progress is shown every ProgBarUpdateValue items. 5000 results give 50, and 300 results
      ' give max(10, 0) = 10.
      Dim ProgBarUpdateValue As Integer = Math.Max(10, CInt(Math.Round(AfterProcessingCnt / 10)) * 10)
      Dim PixelCoordinatesCalculationRequiresWCS As Boolean = False
      ' For one solver name only, and only when that solver reports it, pixel positions are
      ' computed through a WCStransform of WCS_header instead of the solver.
      If Solver.Name = "PinPoint 64-bit" Then PixelCoordinatesCalculationRequiresWCS = Solver.RADecDegreesToPixelXY_RequiresWCS
      For Each item In Results
        ' Errors on one item skip just that item.
        Try
          If (cnt Mod ProgBarUpdateValue = 0) OrElse (cnt = TotalCnt) Then PhotoRT.WriteStatus(mIDCardF, "Retrieving star " + cnt.ToString + " of " + Results.Count.ToString + " from AAVSO VSX ...", False, 1)
          ' Items whose Name is a valid AUID are skipped.
          If IsValidAUID(item.Name) Then Continue For 'If it has an AUID value, I will get the prper designation later in code. Keep is simple
          Dim Star As New VSXStar
          Star.Name = item.Name
          Star.AUID = item.AUID
          Star.RA = item.RA2000
          Star.Dec = item.Declination2000
          If PixelCoordinatesCalculationRequiresWCS Then
            'WARNING: Ra row in readResults SHOULD be in [0, 360] interval, while most plate solvers provide a [0, 24] value
            Dim tWCS As New WCStransform(WCS_header, PM.MainLevel.WcslibSupported)
            tWCS.RADecDegreesToPixelXY(Star.RA, Star.Dec, Star.ImageX, Star.ImageY, -1, -1, Nothing, Nothing)
          Else
            Solver.RADecDegreesToPixelXY(Star.RA, Star.Dec, Star.ImageX, Star.ImageY)
          End If
          ' Stars outside 0..NAXIS1 by 0..NAXIS2 are dropped.
          If Star.ImageX < 0 OrElse Star.ImageY < 0 OrElse Star.ImageX > w OrElse Star.ImageY > h Then
            'star is not in FOV
            cnt += 1
            Continue For
          End If
          Star.VariabilityType = item.VariabilityType
          Star.Period = item.Period
          Star.Epoch = item.Epoch
          Star.MaxMag = item.MaxMag
          Star.MinMag = item.MinMag
          Star.Category = item.Category
          ' Only Variable and Suspected categories are kept. The comparison ignores case under
          ' Option Compare Text.
          If Star.Category = "Variable" OrElse Star.Category = "Suspected" Then
            ListOfVSXStars.Add(Star)
          End If
          cnt += 1

        Catch ex As Exception
        End Try
      Next
      'if end is reached, set flag
      HasListOfVSXStarsBeenRetrieved = True
      WaitCursor(False)
      Return True
    Catch ex As Exception
      WaitCursor(False)
      If Not PhotometryMode Then
        MsgBox(ex.Message, MsgBoxStyle.Critical, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion)
      End If
      Return False
    End Try
  End Function


  ''' <summary>
  ''' Returns the first entry whose Name equals VarName, ignoring case under Option Compare Text, or
  ''' Nothing.
  ''' </summary>
  Public Function FindVSXVar(VarName As String) As VSXStar
    Try
      For Each item In ListOfVSXStars
        If item.Name = VarName Then Return item
      Next
      Return Nothing
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  Private Sub DownloadStringCallback(sender As Object, e As System.Net.DownloadStringCompletedEventArgs)
    ' Failed or cancelled downloads leave both fields unchanged.
    If e.Cancelled = False AndAlso e.Error Is Nothing Then
      Me.DownloadStringCompleted = True
      Me.DownloadedString = e.Result
    End If
  End Sub

  ''' <summary>
  ''' Writes the primary header to a text file without COMMENT and HISTORY cards and stops after
  ''' END. Returns an empty string on success, or a message naming the kind of error.
  ''' </summary>
  Public Function ExportHeaderToTextFile(ByVal outputPath As String) As String
    Try
      ' Get the FITS header block without updating any header fields.
      Dim headerLines() As String = MyFitsImage.Header.GetFormattedHeaderBlock(FITSHeader.HeaderUnitType.Primary, False)

      ' If no header lines are returned, report an error.
      If headerLines Is Nothing OrElse headerLines.Length = 0 Then
        Return "Error: The FITS header block is empty or could not be read."
      End If

      ' Write out the header lines except for COMMENT and HISTORY lines.
      Using writer As New System.IO.StreamWriter(outputPath)
        For Each line As String In headerLines
          Dim trimmedLine As String = line.Trim()
          ' Skip lines that start with COMMENT or HISTORY.
          If trimmedLine.StartsWith("COMMENT", System.StringComparison.OrdinalIgnoreCase) OrElse
           trimmedLine.StartsWith("HISTORY", System.StringComparison.OrdinalIgnoreCase) Then
            Continue For
          End If

          ' The END card is written trimmed as "END" and ends the output, so nothing after it is
          ' written.
          If trimmedLine.Equals("END", System.StringComparison.OrdinalIgnoreCase) Then
            writer.WriteLine("END")
            Exit For
          End If
          writer.WriteLine(line)
        Next
      End Using

      Return String.Empty
    Catch ex As UnauthorizedAccessException
      Return String.Format("Access Error: You do not have permission to write to path '{0}'.", outputPath)
    Catch ex As System.IO.DirectoryNotFoundException
      Return String.Format("Path Error: The destination directory for '{0}' does not exist.", outputPath)
    Catch ex As System.IO.IOException
      Return String.Format("I/O Error: A disk error occurred while writing to '{0}'. Details: {1}", outputPath, ex.Message)
    Catch ex As Exception
      Return String.Format("Unexpected Error: {0}", ex.Message)
    End Try
  End Function


  ''' <summary>
  ''' Writes a Width × Height window of pixel values centered on (Xcenter, Ycenter) as a text grid.
  ''' Odd sizes are rounded up to even, so 5 becomes 6, which samples offsets −3 to 2. Any error,
  ''' for example a window reaching past the image edge, ends the method silently.
  ''' </summary>
  Public Sub PrettyPrintSubImage(FilePath As String, Xcenter As Double, Ycenter As Double, Width As Integer, Height As Integer)
    If Not IsEven(Width) Then Width += 1
    If Not IsEven(Height) Then Height += 1

    Try
      ' Subimage array with uniform spacing
      Dim subImage(Width - 1, Height - 1) As Double

      ' Fill subimage array from original image
      For x As Integer = -(Width / 2) To (Width / 2) - 1
        For y As Integer = -(Height / 2) To (Height / 2) - 1
          ' Xcenter + x is a Double passed to an Integer parameter, so it is rounded to the
          ' nearest pixel.
          subImage(x + (Width / 2), y + (Height / 2)) = GetImageValueDouble(x + Xcenter, y + Ycenter)
        Next
      Next

      ' Determine column widths
      Dim cols As Integer = subImage.GetLength(0)
      Dim rows As Integer = subImage.GetLength(1)
      Dim colWidths(rows - 1) As Integer

      For y As Integer = 0 To rows - 1
        Dim colWidth As Integer = y.ToString().Length
        For x As Integer = 0 To cols - 1
          Dim cellWidth As Double = subImage(x, y).ToString().Length
          If cellWidth > colWidth Then colWidth = cellWidth
        Next
        colWidths(y) = colWidth
      Next

      ' Write formatted output to file
      Using writer As New StreamWriter(FilePath)
        ' The first line records the center coordinates, rounded to two decimals.
        writer.WriteLine("(ImX= " + Math.Round(Xcenter, 2).ToString() + ", ImY= " + Math.Round(Ycenter, 2).ToString() + ")")

        ' Write column headers
        writer.Write("   ")
        For x As Integer = 0 To rows - 1
          Dim header As String = x.ToString().PadLeft(colWidths(x))
          writer.Write(header)
          If x < rows - 1 Then writer.Write(" ")
        Next
        writer.WriteLine()

        ' Write horizontal separator
        writer.WriteLine(New String("-"c, (rows + 1) * (colWidths.Max() + 1)))

        ' Write data rows
        For y As Integer = 0 To cols - 1
          Dim rowHeader As String = y.ToString().PadLeft(3)
          writer.Write(rowHeader + "|")
          For x As Integer = 0 To rows - 1
            Dim cellValue As String = subImage(x, y).ToString().PadLeft(colWidths(x))
            writer.Write(cellValue)
            If x < rows - 1 Then writer.Write(" ")
          Next
          writer.WriteLine()
        Next
      End Using

    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Sum of u² for u = 0 to N−1; only the array length matters. N = 4 gives 0 + 1 + 4 + 9 = 14.
  ''' </summary>
  Private Function Count_Sxx(mArray As Double()) As Double
    Dim Sxx As Double = 0
    Dim N = mArray.Length
    For u = 0 To N - 1
      Sxx += u * u
    Next
    Return Sxx
  End Function

  ''' <summary>
  ''' Sum of each value times its index. {2, 4, 6} gives 0 + 4 + 12 = 16.
  ''' </summary>
  Private Function Count_Sxy(mArray As Double()) As Double
    Dim Sxy As Double = 0
    Dim N = mArray.Length
    For u = 0 To N - 1
      Sxy += mArray(u) * u
    Next
    Return Sxy
  End Function

End Class
