' Measures stars in a FITS image by aperture photometry and turns the measurements into calibrated
' magnitudes. For one centre (X0, Y0), BackgroundValues collects sky pixels from the ring between
' the gap and annulus radii supplied by ARingSet, optionally masking neighbouring stars.
' IntensityValues then sums the background-subtracted flux inside the aperture, weighting edge
' pixels by their covered fraction, and derives SNR and a flatness figure; ApertureResults repeats
' both steps over a 3×3 grid of one-pixel shifts and keeps the best.
' GlobalMasterSNRandZeroPointError turns reference-star results into a base magnitude and
' zero-point error, with optional extinction correction, and MagValuesForStar and
' SkyBrightnessLimitingMag consume that result. Init must run first because it fills Egain,
' Bscale, BZero and Pedestal, which later steps read; ErrorMessage holds the text of the latest
' failure, and Option Compare Text makes the filter-name comparisons case-insensitive.
Option Compare Text
''' <summary>
''' All aperture routines measure at the instance's X0, Y0 and read its ring set and header
''' constants, so moving the measurement centre means changing those fields.
''' </summary>
Public Class APR
    ''' <summary>
    ''' When True, a centre with no extracted star within the aperture radius is judged against the
    ''' positioning and faint-target flags, and the neighbour search uses a wider distance window;
    ''' when False such a centre is accepted without a message.
    ''' </summary>
    Public PhotometryMode As Boolean
    ''' <summary>
    ''' When True, GetArrayOfPixelsInGapToAnnulusArea drops sky pixels lying within one aperture
    ''' radius of any neighbour recorded in StarCoords, so their light does not raise the background
    ''' estimate.
    ''' </summary>
    Public ExcludeStarsInGapToAnnulusArea As Boolean
    ''' <summary>
    ''' Holds the text of the most recent failure; the star-finding helper resets it to an empty
    ''' string on every call, so a message set for an earlier star does not survive into the next
    ''' background measurement.
    ''' </summary>
    Public ErrorMessage As String
    ''' <summary>
    ''' Pixel coordinates of the measurement centre read by every aperture routine; ApertureResults
    ''' moves it by up to one pixel in each axis while searching and restores the caller's value
    ''' before returning.
    ''' </summary>
    Public X0 As Double
    Public Y0 As Double
    ''' <summary>
    ''' Supplies the aperture, gap and annulus radii; when it is FWHM-based, the aperture radius
    ''' comes from the image FWHM rather than from the stored Aperture.
    ''' </summary>
    Public ARingSet As RingSet
    ''' <summary>
    ''' Chooses whether IntensityValues subtracts the annulus mean or the annulus median as
    ''' BackgroundLevel.
    ''' </summary>
    Public BackgroundType As eBackgroundType
    Public PM As PersistentMemory
    Public FitsFile As FitsFile

    '---- retrieved from input fits file
    Private Egain As Double
    ''' <summary>
    ''' Scale and offset read from BSCALE and BZERO; only SkyBrightnessLimitingMag uses them, to
    ''' form the star term Intensity × Bscale + BZero.
    ''' </summary>
    Private Bscale As Double
    Private BZero As Double
    ''' <summary>
    ''' Added to the sky level before sky brightness is computed; Init takes it from PM.MainLevel
    ''' when its pedestal flag is set, else from the header, else 0.
    ''' </summary>
    Private Pedestal As Integer
    Private Logger As New Logger

    ''' <summary>
    ''' Stores the inputs only; header keywords are not read until Init is called, so a freshly
    ''' built instance has Egain, Bscale, BZero and Pedestal at 0.
    ''' </summary>
    Public Sub New(ByVal mX0 As Double, ByVal mY0 As Double, ByVal mRingSet As RingSet, ByVal BackgroundType As eBackgroundType, ByVal mFitsFile As FitsFile, ByVal mPM As PersistentMemory)
        X0 = mX0
        Y0 = mY0
        ARingSet = mRingSet
        Me.BackgroundType = BackgroundType
        FitsFile = mFitsFile
        PM = mPM
    End Sub

    ''' <summary>
    ''' Completes the setup that later calculations depend on and returns False with ErrorMessage
    ''' set if EGAIN, BSCALE or BZERO cannot be read. It reads from the PM argument, which shadows
    ''' the PM field inside this method. A missing pedestal is not an error. Any exception is
    ''' reported in ErrorMessage and also yields False.
    ''' </summary>
    Public Function Init(ByVal PM As PersistentMemory) As Boolean
        Try
            ' An Aperture of 0 marks the ring set as unset, so all four ring values are taken from
            ' PM.MainLevel together; a nonzero Aperture leaves Gap, Annulus and FWHMbased as the
            ' caller set them.
            If ARingSet.Aperture = 0 Then
                ARingSet.Aperture = PM.MainLevel.ApertureRings_Aperture
                ARingSet.Gap = PM.MainLevel.ApertureRings_Gap
                ARingSet.Annulus = PM.MainLevel.ApertureRings_Annulus
                ARingSet.FWHMbased = PM.MainLevel.StarApertureFWHM_RBChecked
            End If

            '--- Egain
            If FitsFile.EgainD(Egain) = False Then
                ErrorMessage = "EGAIN keyword not found in CalculateIntensityValues"
                Return False
            End If

            '--- Bscale
            If FitsFile.BscaleD(Bscale) = False Then
                ErrorMessage = "BSCALE keyword not found in CalculateIntensityValues"
                Return False
            End If

            '--- BZero
            If FitsFile.BzeroD(BZero) = False Then
                ErrorMessage = "BZERO keyword not found in CalculateIntensityValues"
                Return False
            End If

            '--- Pedestal
            If PM.MainLevel.PedestalChecked Then
                ' Precedence: the PM.MainLevel pedestal when its check flag is set, otherwise the
                ' header value when FitsFile.Pedestal succeeds, otherwise 0.
                Pedestal = PM.MainLevel.Pedestal
            ElseIf FitsFile.Pedestal(Pedestal) = False Then
                Pedestal = 0
            End If

            Return True
        Catch ex As Exception
            ErrorMessage = "AperturePhotometricReducer Init failed: " & ex.Message
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Which annulus statistic IntensityValues uses as the sky level under the star.
    ''' </summary>
    Public Enum eBackgroundType
        Median
        Mean
    End Enum

    ''' <summary>
    ''' How GlobalMasterSNRandZeroPointError combines reference stars: Master uses one star or the
    ''' summed flux of several, Mean averages the per-star zero points, and Weighted averages them
    ''' with inverse-variance weights.
    ''' </summary>
    Public Enum eEnsembleType
        Master
        Mean
        Weighted
    End Enum


#Region "Classes and Structures"
    ''' <summary>
    ''' Outcome of one aperture measurement at one centre: background statistics from
    ''' BackgroundValues; flux, area, SNR and flatness from IntensityValues; and zero-point fields
    ''' filled on the target star by GlobalMasterSNRandZeroPointError. NOK carries a short failure
    ''' note, and FainterThan flags a target not found among the extracted stars.
    ''' </summary>
    <Serializable> Public Class ApertureResult
        Public X As Double
        Public Y As Double
        Public Intensity As Double
        ''' <summary>
        ''' Effective aperture area in pixels, with partial edge pixels counted by their covered
        ''' fraction, so it is usually not a whole number.
        ''' </summary>
        Public IntensitySurface As Double
        Public BackgroundLevel As Double
        Public BackgroundMin As Double
        Public BackgroundMax As Double
        Public BackgroundMedian As Double
        Public BackgroundMean As Double
        Public BackgroundStDev As Double
        ''' <summary>
        ''' Number of sky pixels used; it is set to 0 when fewer than two pixels survived, and in
        ''' that case the other background statistics keep their earlier values.
        ''' </summary>
        Public BackgroundCount As Double
        Public MaxPixelValue As Double
        Public SNR As Double
        Public Flatness As Double
        Public HFD As Double
        Public BaseMag As Double
        Public MasterSNR As Double
        Public ZeroPointError As Double
        Public FWHM As Double
        Public NbrExtractedStarsInSkyAnnulus As Integer
        Public FainterThan As Boolean
        Public NOK As String
        Public Aperture As Double

        ''' <summary>
        ''' Copies the measurement fields into an existing instance; BaseMag, MasterSNR and
        ''' ZeroPointError are not copied and keep the target's values.
        ''' </summary>
        Public Sub CopyTo(ByRef mNewResult As ApertureResult)
            mNewResult.X = X
            mNewResult.Y = Y
            mNewResult.Intensity = Intensity
            mNewResult.IntensitySurface = IntensitySurface
            mNewResult.BackgroundLevel = BackgroundLevel
            mNewResult.BackgroundMin = BackgroundMin
            mNewResult.BackgroundMax = BackgroundMax
            mNewResult.BackgroundMedian = BackgroundMedian
            mNewResult.BackgroundMean = BackgroundMean
            mNewResult.BackgroundStDev = BackgroundStDev
            mNewResult.BackgroundCount = BackgroundCount
            mNewResult.MaxPixelValue = MaxPixelValue
            mNewResult.SNR = SNR
            mNewResult.Flatness = Flatness
            mNewResult.HFD = HFD
            mNewResult.FWHM = FWHM
            mNewResult.NbrExtractedStarsInSkyAnnulus = NbrExtractedStarsInSkyAnnulus
            mNewResult.FainterThan = FainterThan
            mNewResult.NOK = NOK
            mNewResult.Aperture = Aperture
        End Sub

    End Class

    ''' <summary>
    ''' Magnitudes derived for one star by MagValuesForStar; each successful call appends one
    ''' instance to PhotometricStar.PhotometryResults.
    ''' </summary>
    <Serializable> Public Class PhotometryResult
        Public InstrMag As Double
        Public ExoInstrMag As Double
        Public MagMeas As Double
        Public MagError As Double
        Public StdMag As Double
        Public Sub CopyTo(ByRef mNewResult As PhotometryResult)
            mNewResult.InstrMag = InstrMag
            mNewResult.ExoInstrMag = ExoInstrMag
            mNewResult.MagMeas = MagMeas
            mNewResult.MagError = MagError
            mNewResult.StdMag = StdMag
        End Sub

    End Class

    ''' <summary>
    ''' Per-image inputs and outputs shared by the magnitude routines: Filter selects the catalog
    ''' band and extinction coefficients, JDMidExp feeds the extinction step, Scintillation is added
    ''' to each magnitude error, and LimMag and SkyBrightness are written by
    ''' SkyBrightnessLimitingMag. EnsembleType can be overwritten with Master.
    ''' </summary>
    Public Class PhotometryGlobalResult
        Public Scintillation As Double
        Public Airmass As Double
        Public ArcsecPerPixel As Double
        Public LimMag As Double
        Public SkyBrightness As Double
        Public ObsLongD As Double
        Public ObsLatD As Double
        Public ObsName As String
        Public ObsElev As String
        Public EnsembleType As eEnsembleType
        Public JDMidExp As Double
        Public ExpTime As Double
        Public Filter As String
        Public SaveFolder As String
        Public FitsFileName As String
        ''' <summary>
        ''' When False, the second-order term that multiplies the colour index is set to zero in
        ''' both extinction routines.
        ''' </summary>
        Public SecondOrderExtinctionCorrectionAllowed As Boolean
        Public BayerSplitFile As Boolean

    End Class

    <Serializable> Public Class PhotometricStar
        '---- a photometric star contains arrays which depend on the
        '     aperture parameters (like FWHM) and magnitute parameters
        '     like BaseMag or ZeroPointError
        ' for all other data  a LocalStar object is generated( e.g. RA, DEC)
        Public U As Double 'Mag
        Public B As Double 'Mag
        Public V As Double 'Mag
        Public R As Double 'Mag
        Public I As Double 'Mag
        Public SU As Double 'Mag
        Public SG As Double 'Mag
        Public SR As Double 'Mag
        Public SI As Double 'Mag
        Public SZ As Double 'Mag

        Public Uerr As Double 'Mag err
        Public Berr As Double 'Mag err
        Public Verr As Double 'Mag err
        Public Rerr As Double 'Mag err
        Public Ierr As Double 'Mag err
        Public SUerr As Double 'Mag err
        Public SGerr As Double 'Mag err
        Public SRerr As Double 'Mag err
        Public SIerr As Double 'Mag err
        Public SZerr As Double 'Mag err

        Public Ucalc As Boolean
        Public Bcalc As Boolean
        Public Vcalc As Boolean
        Public Rcalc As Boolean
        Public Icalc As Boolean
        Public SUcalc As Boolean
        Public SRcalc As Boolean
        Public SGcalc As Boolean
        Public SIcalc As Boolean
        Public SZcalc As Boolean

        Public ID As String 'id in catalog
        Public Label As String 'star label from KKKStarlist or Target star label
        Public Origin As PhotometricCatalogBase.CatalogSource 'Star source = Target star, catalog or KKKStarlist
        Public RAd As Double
        Public DEd As Double
        ''' <summary>
        ''' Fallback colour index: the extinction routines use B − V when both B and V are nonzero,
        ''' and this value otherwise.
        ''' </summary>
        Public BmV As Double 'color index from photometric catalog in magnitudes
        Public X As Double
        Public Y As Double

        ''' <summary>
        ''' The magnitude routines read only the first entry, which they index directly as Item(0).
        ''' </summary>
        Public ApertureResults As List(Of ApertureResult)
        Public PhotometryResults As List(Of PhotometryResult)

        Public Comment As String

        Public Disabled As Boolean
    End Class

    ''' <summary>
    ''' One entry of the StarCoords array built by the star-finding helper; a slot that is Nothing
    ''' or has InAnnulus False ends the run of entries that GetLastEntryInAnnulus counts.
    ''' </summary>
    Public Class StarsInAnnulus
        Public X As Double
        Public Y As Double
        Public InAnnulus As Boolean
    End Class

#End Region

    ''' <summary>
    ''' RingSet encapsulates the properties of a star, depending on it's detected parameters
    '''     in housed in a ExtractedStar. If it s not present a reference or sky value
    '''     will be filled.
    ''' </summary>
    Public Class RingSet
        ''' <summary>
        ''' Aperture is a radius, while Gap and Annulus are widths stacked outside it; GapRadius and
        ''' AnnulusRadius add them up.
        ''' </summary>
        Private _Aperture As Double
        Private _Gap As Double
        Private _Annulus As Double
        Public FWHMbased As Boolean
        ''' <summary>
        ''' Multiplier applied to the image FWHM, converted to pixels, when FWHMbased is set.
        ''' </summary>
        Public FWHMfactor As Double
        Private PM As PersistentMemory
        Private FitsFile As FitsFile

        ''' <summary>
        ''' FWHMbased and FWHMfactor start from PM.MainLevel; OverruleFWHMbased forces fixed radii,
        ''' so Aperture is then used as given.
        ''' </summary>
        Public Sub New(ByVal mAperture As Double, ByVal mGap As Double, ByVal mAnnulus As Double, ByVal mPM As PersistentMemory, ByVal mFitsFile As FitsFile, Optional ByVal OverruleFWHMbased As Boolean = False)
            _Aperture = mAperture
            _Gap = mGap
            _Annulus = mAnnulus
            PM = mPM
            FitsFile = mFitsFile
            FWHMbased = PM.MainLevel.StarApertureFWHM_RBChecked
            FWHMfactor = PM.MainLevel.StarApertureFWHMfactor
            If OverruleFWHMbased Then FWHMbased = False
        End Sub

        Public Property Aperture As Double
            Get
                Return _Aperture
            End Get
            Set(ByVal value As Double)
                _Aperture = value
            End Set
        End Property

        Public Property Gap As Double
            Get
                Return _Gap
            End Get
            Set(ByVal value As Double)
                _Gap = value
            End Set
        End Property

        Public Property Annulus As Double
            Get
                Return _Annulus
            End Get
            Set(ByVal value As Double)
                _Annulus = value
            End Set
        End Property

        ''' <summary>
        ''' Effective aperture radius in pixels. With FWHMbased it is FWHMfactor ×
        ''' FitsFile.FWHMarcsec / image scale; for example, factor 2, a 3.6 arcsec FWHM and 1.2
        ''' arcsec per pixel give 6. The value is cached in
        ''' PM.MainLevel.LastUsedFWHMbasediApertureValue and recomputed when a star with positive
        ''' FWHM is passed or the cache is not positive. The star's own FWHM only triggers the
        ''' refresh; it does not enter the formula. Without FWHMbased the stored Aperture is
        ''' returned.
        ''' </summary>
        Public Function iAperture(Optional ByVal ExtractedStar As FitsFile.PhoransoStar = Nothing) As Double
            If FWHMbased Then
                If IsSomething(ExtractedStar) AndAlso ExtractedStar.FWHM > 0 Then
                    PM.MainLevel.LastUsedFWHMbasediApertureValue =
                        FWHMfactor * FitsFile.FWHMarcsec / FitsFile.Solver.ImageScaleArcSec()
                    Return PM.MainLevel.LastUsedFWHMbasediApertureValue
                ElseIf PM.MainLevel.LastUsedFWHMbasediApertureValue <= 0 Then
                    PM.MainLevel.LastUsedFWHMbasediApertureValue =
                        FWHMfactor * FitsFile.FWHMarcsec / FitsFile.Solver.ImageScaleArcSec()
                    Return PM.MainLevel.LastUsedFWHMbasediApertureValue
                Else
                    Return PM.MainLevel.LastUsedFWHMbasediApertureValue
                End If
            Else
                Return Aperture
            End If
        End Function

        ''' <summary>
        ''' Radius of the star aperture, the same value iAperture gives.
        ''' </summary>
        Public Function ApertureRadius(Optional ByVal ExtractedStar As FitsFile.PhoransoStar = Nothing) As Double
            Return iAperture(ExtractedStar)
        End Function

        ''' <summary>
        ''' Inner radius of the sky ring: aperture plus gap width, for example 6 + 3 = 9 pixels.
        ''' </summary>
        Public Function GapRadius(Optional ByVal ExtractedStar As FitsFile.PhoransoStar = Nothing) As Double
            Return iAperture(ExtractedStar) + Gap
        End Function

        ''' <summary>
        ''' Outer radius of the sky ring: aperture, gap and annulus widths summed, for example 6 + 3
        ''' + 5 = 14 pixels.
        ''' </summary>
        Public Function AnnulusRadius(Optional ByVal ExtractedStar As FitsFile.PhoransoStar = Nothing) As Double
            Return iAperture(ExtractedStar) + Gap + Annulus
        End Function
    End Class

#Region "Aperture"
    ''' <summary>
    ''' Scans FitsFile.ListOfExtractedStars in list order, records the first star whose squared
    ''' distance from (x0, y0) lies between gapRadius² and (annulusOuterRadius + apertureRadius)²,
    ''' both bounds inclusive, and then stops. The returned array has slots 0 to 10; at most slot 0
    ''' is filled and the rest stay Nothing.
    ''' </summary>
    Public Function FindBiasStars(ByVal x0 As Double, ByVal y0 As Double, ByVal apertureRadius As Double,
                                        ByVal gapRadius As Double, ByVal annulusOuterRadius As Double) As StarsInAnnulus()
        Const maxStars As Integer = 10
        ' A VB array bound gives the upper index, so maxStars = 10 yields 11 slots.
        Dim starsInAnnulus(maxStars) As StarsInAnnulus
        Dim starCounter As Integer = 0
        Dim gapRadiusSquared As Double = gapRadius ^ 2
        ' The outer bound adds the aperture radius to annulusOuterRadius; 14 and 6, for example,
        ' give a limit of 400, that is 20 pixels.
        Dim annulusOuterRadiusSquared As Double = (annulusOuterRadius + apertureRadius) ^ 2

        Dim r1 As Double = apertureRadius
        Dim r2 As Double = gapRadius - r1
        Dim r3 As Double = annulusOuterRadius - r2
        Dim r2AndR3scale As Double = (r1 + r2 + 1.5 * r3) ^ 2

        Dim r1Squared As Double = r1 ^ 2

        For Each extractedStar As FitsFile.PhoransoStar In Me.FitsFile.ListOfExtractedStars
            Dim distanceToStarSquared As Double = (x0 - extractedStar.X) ^ 2 + (y0 - extractedStar.Y) ^ 2
            ' Example: with gapRadius 9 (squared 81) and a limit of 400, a star 12 pixels away
            ' (squared 144) is recorded and the scan ends.
            If gapRadiusSquared <= distanceToStarSquared AndAlso distanceToStarSquared <= annulusOuterRadiusSquared Then
                starsInAnnulus(starCounter) = New StarsInAnnulus() With {.X = extractedStar.X, .Y = extractedStar.Y, .InAnnulus = True}
                Exit For
            ElseIf starCounter >= maxStars Then
                Exit For
            End If
        Next
        Return starsInAnnulus
    End Function

    ''' <summary>
    ''' Fills the background fields of mApertureResult for the current X0, Y0. The helper first
    ''' records the target's presence and any neighbour stars; then the ring pixels are gathered and
    ''' their min, max, mean, median and sample standard deviation are stored. Returns False when
    ''' either helper fails, when the median equals Double.MaxValue, or on an exception; with fewer
    ''' than two usable pixels it returns True with BackgroundCount 0.
    ''' </summary>
    Public Function BackgroundValues(ByRef mApertureResult As ApertureResult,
                             Optional ByVal XCorr As Double = 0,
                             Optional ByVal YCorr As Double = 0,
                             Optional ByVal ExtractedStar As FitsFile.PhoransoStar = Nothing,
                             Optional ByVal IsRefCheckOrCompStar As Boolean = False) As Boolean

        Dim Data() As Double
        Dim MinSkyPixelValue As Double
        Dim MaxSkyPixelValue As Double

        Try
            Dim IndexOfFirstStarInSkyAnnulus As Integer = 0
            Dim IndexOfLastStarInSkyAnnulus As Integer = 0
            ' Eleven slots, matching the neighbour scan that runs up to index 10.
            Dim StarCoords(10) As StarsInAnnulus

            ' These values are not read below, but each call runs iAperture with ExtractedStar,
            ' which refreshes the cached FWHM-based radius when that star has a positive FWHM.
            Dim ApertureRadiusRD = ARingSet.ApertureRadius(ExtractedStar)
            Dim GapRadiusRD = ARingSet.GapRadius(ExtractedStar)
            Dim AnnulusRadiusRD = ARingSet.AnnulusRadius(ExtractedStar)
            If CheckIfExtractedStarIsPresentInApertureAndFindAllStarsPresentInGapToAnnulus(IndexOfFirstStarInSkyAnnulus,
                                                                                           IndexOfLastStarInSkyAnnulus,
                                                                                           StarCoords, mApertureResult,
                                                                                           XCorr, YCorr, IsRefCheckOrCompStar) Then
                ' PixelArray comes back larger than needed, with unfilled slots at 0, so the
                ' following statement removes trailing entries that are ≤ 0; for example, [5, 0,
                ' 7, 0, 0] becomes [5, 0, 7]. Zeros between real values are kept.
                If GetArrayOfPixelsInGapToAnnulusArea(StarCoords, IndexOfFirstStarInSkyAnnulus,
                                                      IndexOfLastStarInSkyAnnulus, Data, ExtractedStar) Then
                    ' remove trailing zeros
                    Data = Data.Reverse().SkipWhile(Function(value) value <= 0).Reverse().ToArray
                    Dim StartCutAt As Integer = Data.GetLowerBound(0)
                    Dim EndCutAt As Integer = Data.GetUpperBound(0)
                    Dim tmp As Integer = EndCutAt - StartCutAt + 1

                    ' At least two pixels are needed because the spread below divides by n − 1.
                    If tmp > 1 Then
                        '--- Min and max of all pixel values in background annulus
                        MinSkyPixelValue = Data.Min
                        MaxSkyPixelValue = Data.Max
                        ' sort dta ascending

                        Dim DataInBackG() As Double = Data.ToArray

                        Dim meanSkyLevel As Double = DataInBackG.Average()
                        Dim SkyMedian = (From row In DataInBackG
                                         Order By row
                                         Select row).ToArray
                        Dim tmp1 As Integer = SkyMedian.Length
                        Dim MedianSkyLevel As Double
                        ' Median from the sorted copy: with 4 values [1, 2, 3, 9] it averages
                        ' indices 1 and 2 to give 2.5; with 5 values it takes index 2.
                        If tmp1 Mod 2 = 0 Then
                            MedianSkyLevel = (SkyMedian((tmp1 \ 2) - 1) + SkyMedian((tmp1 \ 2))) / 2
                        Else
                            MedianSkyLevel = SkyMedian(tmp1 \ 2)
                        End If
                        ' Despite its name this is the sample variance, dividing by n − 1, and
                        ' SkyVar is its square root. Example: 1, 2, 3 have mean 2 and squared
                        ' deviations 1 + 0 + 1 = 2, giving variance 1 and deviation 1.
                        Dim SumOfSquaredDifferences As Double = DataInBackG.Select(Function(x) Math.Pow(x - meanSkyLevel, 2)).Sum() / (tmp1 - 1)
                        Dim SkyVar As Double = Math.Sqrt(SumOfSquaredDifferences)

                        ' Records the centre that was measured; inside ApertureResults this is the
                        ' shifted trial position.
                        mApertureResult.X = X0
                        mApertureResult.Y = Y0
                        mApertureResult.BackgroundMin = MinSkyPixelValue
                        mApertureResult.BackgroundMax = MaxSkyPixelValue
                        mApertureResult.BackgroundMean = meanSkyLevel
                        mApertureResult.BackgroundStDev = SkyVar
                        mApertureResult.BackgroundCount = CType(tmp1, Double)
                        mApertureResult.BackgroundMedian = MedianSkyLevel

                        If mApertureResult.BackgroundMedian = Double.MaxValue Then
                            Return False
                        End If
                    Else
                        ' With zero or one pixel only the count is written; the other background
                        ' fields keep their earlier values.
                        mApertureResult.BackgroundCount = 0
                    End If

                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            ErrorMessage = "Background values calculation failed"
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sums the background-subtracted flux inside the aperture around X0, Y0 and derives area,
    ''' peak, SNR and flatness, relying on the background fields that BackgroundValues wrote into
    ''' mApertureResult. Returns False, with NOK and ErrorMessage set, when a pixel read returns
    ''' ErrorConst or the net sum is not positive; it also returns False when flatness returns
    ''' ErrorConst or an exception occurs.
    ''' </summary>
    Public Function IntensityValues(ByRef mApertureResult As ApertureResult, Optional ByVal ExtractedStar As FitsFile.PhoransoStar = Nothing) As Boolean
        Dim PixCount As Double
        Dim PartialPixIntensity As Double
        Dim MaxPixelValue As Double

        Try
            ' ApertureResults calls this repeatedly on the same result, so a "star not detected"
            ' note left by an earlier trial centre is removed before measuring again.
            If InStringPartialCompare(mApertureResult.NOK, "star not detected", 14) Then mApertureResult.NOK = Nothing
            '--- determine which is the local background
            Select Case BackgroundType
                ' If BackgroundType matches neither case, BackgroundLevel keeps its previous
                ' value.
                Case eBackgroundType.Mean
                    mApertureResult.BackgroundLevel = mApertureResult.BackgroundMean
                Case eBackgroundType.Median
                    mApertureResult.BackgroundLevel = mApertureResult.BackgroundMedian
            End Select

            Dim TargetStarIntensity As Double
            Dim StarPixValue As Double
            Dim ApertureRadiusClosest As Double
            Dim ApertureRadiusFurthest As Double
            ' Squared bounds of a two-pixel band around the aperture edge. Pixels whose squared
            ' distance is below (r − 1)² count fully, pixels up to (r + 1)² count by their covered
            ' fraction, and the rest are ignored; for r = 5 the limits are 16 and 36.
            ApertureRadiusClosest = Math.Pow(ARingSet.iAperture(ExtractedStar) - 1, 2)
            ApertureRadiusFurthest = Math.Pow(ARingSet.iAperture(ExtractedStar) + 1, 2)
            Dim impactOfStarPixelIsUnknown As Boolean = False
            ' This is zero, so the loops span exactly CInt(X0 ± radius) and CInt(Y0 ± radius).
            Dim AperturePrecisionCorrectionPixelSize As Int16 = 0

            ' Starts at 0, so MaxPixelValue stays 0 if every pixel read in the box is ≤ 0.
            MaxPixelValue = 0

            TargetStarIntensity = 0
            PartialPixIntensity = 0
            PixCount = 0
            For xPixel As Integer = CInt(X0 - ARingSet.ApertureRadius(ExtractedStar) - AperturePrecisionCorrectionPixelSize) To CInt(X0 + ARingSet.ApertureRadius(ExtractedStar) + AperturePrecisionCorrectionPixelSize)
                For yPixel As Integer = CInt(Y0 - ARingSet.ApertureRadius(ExtractedStar) - AperturePrecisionCorrectionPixelSize) To CInt(Y0 + ARingSet.ApertureRadius(ExtractedStar) + AperturePrecisionCorrectionPixelSize)
                    ' A read returning ErrorConst marks the measurement as unusable, but the loops
                    ' keep going and the failure is reported after them.
                    StarPixValue = FitsFile.GetImageValueDouble(xPixel, yPixel)
                    If StarPixValue = ErrorConst Then
                        impactOfStarPixelIsUnknown = True
                    Else
                        If StarPixValue > MaxPixelValue Then
                            MaxPixelValue = StarPixValue
                        End If
                        ' Squared distance from the integer pixel position to the fractional
                        ' centre.
                        Dim distanceToCenter As Double = (xPixel - X0) ^ 2 + (yPixel - Y0) ^ 2
                        If distanceToCenter < ApertureRadiusClosest Then
                            TargetStarIntensity += StarPixValue - mApertureResult.BackgroundLevel
                            PixCount += 1
                        ElseIf (distanceToCenter <= ApertureRadiusFurthest) Then
                            ' Fraction between 0 and 1 of this pixel inside the radius; it is
                            ' added to the area and scales the pixel's net value, so a
                            ' half-covered pixel adds 0.5 to PixCount and half its net value to
                            ' the sum.
                            PartialPixIntensity = FindIntensityFactor(xPixel, yPixel, X0, Y0, ARingSet.iAperture(ExtractedStar))
                            PixCount += PartialPixIntensity
                            TargetStarIntensity += (StarPixValue - mApertureResult.BackgroundLevel) * PartialPixIntensity
                        End If
                    End If
                Next
            Next

            ' Reported as a border problem whenever any pixel read in the box returned ErrorConst.
            If impactOfStarPixelIsUnknown Then
                mApertureResult.NOK = "star too close to image border"
                ErrorMessage = mApertureResult.NOK
                Return False
            End If

            ' A net sum at or below zero means nothing stands out above the sky level.
            If (TargetStarIntensity = 0) OrElse TargetStarIntensity <= 0 Then
                mApertureResult.NOK = "star not detected"
                ErrorMessage = mApertureResult.NOK
                Return False
            End If

            mApertureResult.Intensity = TargetStarIntensity
            mApertureResult.IntensitySurface = PixCount
            mApertureResult.MaxPixelValue = MaxPixelValue

            '--- calculate SNR
            Dim tmp1 As Double = 1 / Egain
            Dim tmp2 As Double = mApertureResult.IntensitySurface * Math.Pow(mApertureResult.BackgroundStDev, 2)
            Dim tmp3 As Double = (1 / mApertureResult.Intensity)
            Dim tmp4 As Double = (1 + 1 / mApertureResult.BackgroundCount)
            Dim sig As Double = tmp1 + tmp2 * tmp3 * tmp4
            mApertureResult.SNR = Math.Sqrt(TargetStarIntensity / sig)

            '--- star flatness
            Dim Treshold As Double = (mApertureResult.MaxPixelValue - mApertureResult.BackgroundLevel) / 4 + mApertureResult.BackgroundLevel
            ' The threshold sits a quarter of the way from sky to peak (sky 100 and peak 900 give
            ' 300). The aperture radius is rounded to whole pixels and used as the half-length of
            ' the width and height scans.
            mApertureResult.Flatness = CalculateStarFlatness(X0, Y0, CInt(ARingSet.iAperture(ExtractedStar)), Treshold)
            If mApertureResult.Flatness = ErrorConst Then
                Return False
            End If
            '---------------------
            If InStringPartialCompare(mApertureResult.NOK, "star not detected", 14) Then
                ErrorMessage = mApertureResult.NOK
                Return False
            End If

            Return True
        Catch ex As Exception
            mApertureResult.NOK = "intensity values calculation failed"
            ErrorMessage = mApertureResult.NOK
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Refines the centre by trying all nine positions within one pixel of X0, Y0, in two passes.
    ''' The first pass keeps the background result with the lowest standard deviation; the second
    ''' starts from that background and keeps the trial with the highest net intensity. The recorded
    ''' X and Y remain those of the chosen background centre, because IntensityValues does not write
    ''' them. X0 and Y0 are restored on every return path, and False is returned if no background or
    ''' no positive intensity is found.
    ''' </summary>
    Public Function ApertureResults(ByRef mApertureResult As ApertureResult, ByVal XCorr As Double, ByVal YCorr As Double,
           Optional ByVal ExtractedStar As FitsFile.PhoransoStar = Nothing,
           Optional ByVal IsRefCheckOrCompStar As Boolean = False) As Boolean

        Dim x As Double
        Dim y As Double
        Dim StartIncr As Int16
        Dim ApertureResultHolding As New ApertureResult
        Dim MaxIncrCount As Int16
        Dim StartCountdown As Int16

        ' The caller's centre is saved here because the loops overwrite X0 and Y0.
        x = X0
        y = Y0
        StartIncr = 1

        '--- get the star that has the lowest background std dev
        Dim lowestStdDev As Double = Double.MaxValue
        ' Offsets of −1, 0 and +1 in each axis give nine background trials.
        For StartCountdown = -StartIncr To StartIncr
            For MaxIncrCount = -StartIncr To StartIncr
                X0 = x + StartCountdown
                Y0 = y + MaxIncrCount
                ' Each trial overwrites mApertureResult, so the best one so far is snapshotted
                ' into ApertureResultHolding.
                If BackgroundValues(mApertureResult, XCorr, YCorr, ExtractedStar, IsRefCheckOrCompStar) Then
                    If mApertureResult.BackgroundStDev < lowestStdDev Then
                        lowestStdDev = mApertureResult.BackgroundStDev
                        DeepCopyApertureResult(mApertureResult, ApertureResultHolding)
                    End If
                End If
            Next
        Next

        Dim maxIntensity = -1.0

        ' Restores the best background into mApertureResult. If no trial succeeded, the holding
        ' object is still freshly created and its deviation is 0, so the test below rejects it,
        ' just as it rejects a genuinely zero spread.
        DeepCopyApertureResult(ApertureResultHolding, mApertureResult)
        If mApertureResult.BackgroundStDev = 0 Then
            X0 = x
            Y0 = y
            Return False
        End If

        X0 = x
        Y0 = y
        Dim MaxIntensityHolding As Double = Double.MinValue

        ' Second pass: every trial reuses the chosen background statistics already in
        ' mApertureResult; only the aperture position changes.
        For StartCountdown = -StartIncr To StartIncr
            For MaxIncrCount = -StartIncr To StartIncr
                X0 = x + StartCountdown
                Y0 = y + MaxIncrCount
                If IntensityValues(mApertureResult, ExtractedStar) Then
                    If mApertureResult.Intensity > MaxIntensityHolding Then
                        MaxIntensityHolding = mApertureResult.Intensity
                        DeepCopyApertureResult(mApertureResult, ApertureResultHolding)
                    End If
                End If
            Next
        Next

        ' Holding now contains the brightest trial; if no trial succeeded, it still contains the
        ' background result, whose intensity is checked below.
        DeepCopyApertureResult(ApertureResultHolding, mApertureResult)
        If mApertureResult.Intensity <= 0 Then
            X0 = x
            Y0 = y
            Return False
        End If

        X0 = x
        Y0 = y
        Return True
    End Function

    ''' <summary>
    ''' Single-position variant: background, then intensity at X0, Y0, with no search and with
    ''' IsRefCheckOrCompStar left at False for the star-finding helper. Any failure or exception
    ''' yields False; on the normal paths X0 and Y0 are reset to their entry values.
    ''' </summary>
    Public Function ApertureResults_Regular(ByRef mApertureResult As ApertureResult, ByVal XCorr As Double, ByVal YCorr As Double,
       Optional ByVal ExtractedStar As FitsFile.PhoransoStar = Nothing) As Boolean

        Dim x As Double
        Dim y As Double

        Try
            x = X0
            y = Y0

            If BackgroundValues(mApertureResult, XCorr, YCorr, ExtractedStar) = True Then
                If IntensityValues(mApertureResult, ExtractedStar) = False Then
                    X0 = x
                    Y0 = y
                    Return False
                End If
            Else
                X0 = x
                Y0 = y
                Return False
            End If

            X0 = x
            Y0 = y
            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

#End Region

#Region "PreviousModule"

    ''' <summary>
    ''' 2 modes: sum the calculated intensities from the ref stars or calculate their mean
    ''' Using the neutral ref star phot formula, the ref stars are now explicitly assumed to
    ''' share the same color index, so the ZP differences are solely determined by the difference
    ''' in catalog magnitude, and the extinction effects are also identical.
    ''' If this star is also an embedded target star, the variable star fiel stars are still assumed
    ''' to have the same color index as the other reference star pair components. The corresponding
    ''' error will probably be way smaller than the target star color index error.
    ''' </summary>
    ''' <param name="mTargetStar"></param>
    ''' <returns>false on failure</returns>
    Public Function GlobalMasterSNRandZeroPointError(ByVal mTargetStar As IDCard,
                                                     ByVal mPhotometryGlobalResult As PhotometryGlobalResult) As Boolean
        ' Writes BaseMag, MasterSNR and ZeroPointError into the first aperture result of
        ' mTargetStar.TargetStar. Most failure branches set ErrorMessage; an exception returns
        ' False without touching it.
        Try


            '----------------------------------------- V measure ------------------------------------------------------
            Dim RefStarMagV As Double
            Dim RefStarExoMag As Double

            ' When EnsemblePhotometry reports False, the Master scheme is forced and that choice
            ' is written back to mPhotometryGlobalResult for later readers.
            If Not EnsemblePhotometry(mTargetStar) Then
                mPhotometryGlobalResult.EnsembleType = eEnsembleType.Master
            End If

            Select Case mPhotometryGlobalResult.EnsembleType
                Case eEnsembleType.Master
                    ' Exactly one reference star is used directly; any other count goes to the
                    ' summed-ensemble branch.
                    If mTargetStar.ListOfRefStars.Count = 1 Then
                        '----------------------- Master Star ------------------------------
                        Dim STv As PhotometricStar = mTargetStar.ListOfRefStars.Item(0) 'Ref star V
                        '-------------------------------------------------------------------------------------------{VMAG
                        If CatalogMagForFilter(STv, mPhotometryGlobalResult.Filter, RefStarMagV) = False Or RefStarMagV = 0 Then
                            WaitCursor(False)
                            ErrorMessage = mTargetStar.TargetName & ": Ref star " & mPhotometryGlobalResult.Filter & " band not found. Check FILTER mapping in Photometry settings"
                            Return False
                        End If
                        ' The looked-up magnitude is also rejected when InvalidDouble flags it,
                        ' after the zero test above.
                        If InvalidDouble(RefStarMagV) Then
                            WaitCursor(False)
                            ErrorMessage = mTargetStar.TargetName & ": Ref star " & mPhotometryGlobalResult.Filter & " band not found. Check FILTER mapping in Photometry settings"
                            Return False
                        End If
                        ' RefStarExoMag receives the reference star's instrumental magnitude with
                        ' any extinction correction applied.
                        ExtinctionInstrMagForFilter(STv, mPhotometryGlobalResult, RefStarExoMag)
                        '--- master SNR of target star is based on single ref star at this time
                        Dim SNRmaster As Double = STv.ApertureResults.Item(0).SNR
                        ' −2.5·log10(10^(−m/2.5)) returns m, so BaseMag is the catalog magnitude
                        ' minus the corrected instrumental magnitude; for example, 10.0 − (−5.2) =
                        ' 15.2. MagValuesForStar later adds this offset to each star's corrected
                        ' instrumental magnitude.
                        mTargetStar.TargetStar.ApertureResults.Item(0).BaseMag =
                            -2.5 * Math.Log10(Math.Pow(10,
                            -RefStarMagV / 2.5)) - RefStarExoMag
                        ' With one reference star, the master SNR is that star's SNR, and the
                        ' zero-point error follows from it through MagError.
                        mTargetStar.TargetStar.ApertureResults.Item(0).MasterSNR = SNRmaster
                        mTargetStar.TargetStar.ApertureResults.Item(0).ZeroPointError = MagError(SNRmaster)
                        '---------------------------------------------------------------------------------------------}VMAG
                    Else
                        '------------------ Ensemble of ref stars at V --------------------
                        Dim NumeratorExoAvgIntens As Double
                        Dim DenominatorCatAvgMag As Double
                        Dim NumeratorMasterSNRV As Double
                        Dim DenominatorMasterSNRV As Double
                        Dim RefStarIntensityV As Double
                        ' Ensemble: the reference stars are treated as one combined star by
                        ' summing their corrected intensities and their catalog fluxes; stars
                        ' without aperture results are skipped.
                        For Each STv In mTargetStar.ListOfRefStars
                            If STv.ApertureResults.Count = 0 Then Continue For

                            RefStarIntensityV = STv.ApertureResults.Item(0).Intensity
                            ' Returns 0 when site coordinates are missing or on an exception, and
                            ' the calculation then stops with an error.
                            Dim RefStarExoIntensityV As Double = ExtinctionIntensity(RefStarIntensityV, STv, mPhotometryGlobalResult)
                            If RefStarExoIntensityV = 0 Then
                                WaitCursor(False)
                                ErrorMessage = mTargetStar.TargetName & ": extinction correction failed. Check site coordinates in the image header"
                                Return False
                            End If
                            NumeratorExoAvgIntens += RefStarExoIntensityV

                            '-------------------------------------------------------------------------------------------{VMAG
                            CatalogMagForFilter(STv, mPhotometryGlobalResult.Filter, RefStarMagV)
                            ' A catalog magnitude of 0 counts as missing and stops the whole
                            ' calculation.
                            If RefStarMagV = 0 Then
                                WaitCursor(False)
                                ErrorMessage = mTargetStar.TargetName & ": Ref star " & mPhotometryGlobalResult.Filter & " band not found. Check FILTER mapping in Photometry settings"
                                Return False
                            End If

                            ' Catalog fluxes are summed as 10^(−m/2.5). Stars of magnitude 10 and
                            ' 11 give 1e-4 + 3.98e-5 = 1.398e-4, whose −2.5·log10 is 9.64, the
                            ' magnitude of the pair combined.
                            DenominatorCatAvgMag += Math.Pow(10, -RefStarMagV / 2.5)

                            ' Accumulates I/SNR² for each reference star; the mean of these terms
                            ' becomes the denominator of the master SNR below.
                            NumeratorMasterSNRV += RefStarExoIntensityV / Math.Pow(STv.ApertureResults.Item(0).SNR, 2)

                            '---------------------------------------------------------------------------------------------}VMAG
                        Next
                        '-------------------------------------------------------------------------
                        '------------------------------------------------------------------------------------------------{VMAG
                        mTargetStar.TargetStar.ApertureResults.Item(0).BaseMag = -2.5 * Math.Log10(DenominatorCatAvgMag) -
                            InstrumentalMag(NumeratorExoAvgIntens)
                        ' Example: two stars, each with I = 10000 and SNR = 100, give terms of 1
                        ' and a mean of 1, so the master SNR is sqrt(20000 / 1) ≈ 141.4, the
                        ' single-star SNR times √2.
                        DenominatorMasterSNRV = NumeratorMasterSNRV / mTargetStar.ListOfRefStars.Count
                        mTargetStar.TargetStar.ApertureResults.Item(0).MasterSNR =
                            Math.Sqrt(NumeratorExoAvgIntens / DenominatorMasterSNRV)
                        mTargetStar.TargetStar.ApertureResults.Item(0).ZeroPointError = MagError(mTargetStar.TargetStar.ApertureResults.Item(0).MasterSNR)
                        '------------------------------------------------------------------------------------------------}VMAG
                    End If
                ' Mean: each reference star contributes its own zero point (catalog magnitude
                ' minus corrected instrumental magnitude), and these are averaged. BaseMag is
                ' accumulated with += from its value on entry, so it must be 0 beforehand for the
                ' result to be the plain mean.
                Case eEnsembleType.Mean

                    Dim SquareOfZeroPointError As Double
                    For Each STv In mTargetStar.ListOfRefStars
                        ' Squared magnitude errors are summed so that the error of the mean is
                        ' sqrt(Σ err²) / N; errors of 0.01 and 0.02 give sqrt(0.0005) / 2 ≈
                        ' 0.0112.
                        SquareOfZeroPointError += Math.Pow(MagError(STv.ApertureResults.Item(0).SNR), 2)
                        '-------------------------------------------------------------------------------------------{VMAG
                        Dim CatMag As Double
                        If CatalogMagForFilter(STv, mPhotometryGlobalResult.Filter, CatMag) = False Or CatMag = 0 Then
                            WaitCursor(False)
                            ErrorMessage = mTargetStar.TargetName & ": Ref star " & mPhotometryGlobalResult.Filter & " band not found. Check FILTER mapping in Photometry settings"
                            Return False
                        End If
                        Dim ExoInstrumentalMag As Double
                        ' Fails without setting ErrorMessage when the header lacks site
                        ' coordinates for the extinction step.
                        If ExtinctionInstrMagForFilter(STv, mPhotometryGlobalResult, ExoInstrumentalMag) = False Then
                            WaitCursor(False)
                            Return False
                        End If
                        mTargetStar.TargetStar.ApertureResults.Item(0).BaseMag += CatMag - ExoInstrumentalMag
                        '-------------------------------------------------------------------------------------------}VMAG
                    Next
                    '-------------------------------------------------------------------------
                    mTargetStar.TargetStar.ApertureResults.Item(0).BaseMag /= mTargetStar.ListOfRefStars.Count
                    mTargetStar.TargetStar.ApertureResults.Item(0).ZeroPointError = Math.Sqrt(SquareOfZeroPointError) / mTargetStar.ListOfRefStars.Count
                    ' No single SNR describes an averaged zero point, so MasterSNR is set to NaN.
                    mTargetStar.TargetStar.ApertureResults.Item(0).MasterSNR = Double.NaN
                ' Weighted: zero points are averaged with weights of 1/err², so reference stars
                ' with higher SNR dominate; BaseMag again accumulates from its entry value.
                Case eEnsembleType.Weighted

                    Dim SquareOfZeroPointError As Double
                    Dim SumOfWeights As Double
                    For Each STv In mTargetStar.ListOfRefStars
                        ' Example: errors of 0.01 and 0.02 give weights of 10000 and 2500; zero
                        ' points of 15.20 and 15.25 then average to (152000 + 38125) / 12500 =
                        ' 15.21.
                        Dim Weight As Double = 1 / Math.Pow(MagError(STv.ApertureResults.Item(0).SNR), 2)
                        SumOfWeights += Weight
                        '-------------------------------------------------------------------------------------------{VMAG
                        Dim CatMag As Double
                        If CatalogMagForFilter(STv, mPhotometryGlobalResult.Filter, CatMag) = False Or CatMag = 0 Then
                            WaitCursor(False)
                            ErrorMessage = mTargetStar.TargetName & ": Ref star " & mPhotometryGlobalResult.Filter & " band not found. Check FILTER mapping in Photometry settings"
                            Return False
                        End If
                        Dim ExoInstrumentalMag As Double
                        If ExtinctionInstrMagForFilter(STv, mPhotometryGlobalResult, ExoInstrumentalMag) = False Then
                            WaitCursor(False)
                            Return False
                        End If
                        mTargetStar.TargetStar.ApertureResults.Item(0).BaseMag += (CatMag - ExoInstrumentalMag) * Weight
                        '-------------------------------------------------------------------------------------------}VMAG
                    Next
                    '-------------------------------------------------------------------------
                    mTargetStar.TargetStar.ApertureResults.Item(0).BaseMag /= SumOfWeights
                    ' Error of the weighted mean: sqrt(1 / 12500) ≈ 0.0089 for the weights in the
                    ' example above.
                    mTargetStar.TargetStar.ApertureResults.Item(0).ZeroPointError = Math.Sqrt(1 / SumOfWeights)
                    mTargetStar.TargetStar.ApertureResults.Item(0).MasterSNR = Double.NaN
            End Select

            Return True
        Catch ex As Exception
            ' Exceptions, such as a reference star with an empty ApertureResults list in the Mean
            ' or Weighted branch, end in False with ErrorMessage left as it was.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns a star's intensity after extinction removal, for use by the summed ensemble. The
    ''' intensity is turned into a magnitude, corrected by first- and second-order terms, and turned
    ''' back. With correction disabled the input is returned unchanged; 0 is returned when site
    ''' coordinates are missing or an exception occurs.
    ''' </summary>
    Private Function ExtinctionIntensity(ByVal intensity As Double, mStar As PhotometricStar,
                                    mPhotometryGlobalResult As PhotometryGlobalResult) As Double
        Try
            If PM.MainLevel.ApplyExtinctionCorrection Then
                ' Colour index from the catalog B and V; if either is 0, it is treated as missing
                ' and the stored BmV is used instead.
                Dim BmV As Double = mStar.B - mStar.V
                If mStar.B = 0 OrElse mStar.V = 0 Then
                    BmV = mStar.BmV
                End If
                Dim InstrumentalMag As Double = -2.5 * Math.Log10(intensity)
                Dim SecFO As Double
                Dim SecSO As Double

                Dim Airm As New Airmass
                ' Missing longitude or latitude ends the calculation with 0, which the ensemble
                ' caller reports as an error.
                If Not FitsFile.SiteLongD(Airm.ObserverLongitudeD) Then Return 0
                If Not FitsFile.SiteLatD(Airm.ObserverLatitudeD) Then Return 0
                Dim airmassResult As Double
                ' Airm.kk receives the mid-exposure Julian date and the star's RA and Dec and
                ' writes airmassResult, which scales both correction terms.
                Airm.kk(mPhotometryGlobalResult.JDMidExp, mStar.RAd, mStar.DEd, airmassResult)

                Dim ExtincFOcoef As Double
                Dim ExtincSOcoef As Double

                ' Filters mapped to Clear, SG, SR, SI or SZ get zero coefficients, as does any
                ' mapped name not listed, since the variables start at 0; for those filters only
                ' the round trip through magnitudes remains.
                Select Case FilterMapping(PM, mPhotometryGlobalResult.Filter)
                    Case "Clear"
                        ExtincFOcoef = 0
                        ExtincSOcoef = 0
                    Case "U"
                        ExtincFOcoef = PM.CorrectionCoef.EC_FO_U
                        ExtincSOcoef = PM.CorrectionCoef.EC_SO_U
                    Case "B"
                        ExtincFOcoef = PM.CorrectionCoef.EC_FO_B
                        ExtincSOcoef = PM.CorrectionCoef.EC_SO_B
                    Case "V"
                        ExtincFOcoef = PM.CorrectionCoef.EC_FO_V
                        ExtincSOcoef = PM.CorrectionCoef.EC_SO_V
                    Case "R"
                        ExtincFOcoef = PM.CorrectionCoef.EC_FO_R
                        ExtincSOcoef = PM.CorrectionCoef.EC_SO_R
                    Case "I"
                        ExtincFOcoef = PM.CorrectionCoef.EC_FO_I
                        ExtincSOcoef = PM.CorrectionCoef.EC_SO_I
                    Case "SG"
                        ExtincFOcoef = 0
                        ExtincSOcoef = 0
                    Case "SR"
                        ExtincFOcoef = 0
                        ExtincSOcoef = 0
                    Case "SI"
                        ExtincFOcoef = 0
                        ExtincSOcoef = 0
                    Case "SZ"
                        ExtincFOcoef = 0
                        ExtincSOcoef = 0
                End Select

                SecFO = ExtincFOcoef * airmassResult
                ' The second-order term is k''·X·(B − V) and applies only when allowed; otherwise
                ' only k'·X is removed.
                If mPhotometryGlobalResult.SecondOrderExtinctionCorrectionAllowed Then
                    SecSO = ExtincSOcoef * airmassResult * BmV
                Else
                    SecSO = 0
                End If
                ' Example: I = 10000 gives m = −10; k' = 0.2 at X = 1.5 removes 0.3, giving −10.3
                ' and a returned intensity of 10^4.12 ≈ 13183.
                Dim ExoInstrMagV As Double = InstrumentalMag - SecFO - SecSO

                Return 10 ^ (-ExoInstrMagV / 2.5)
            Else
                Return intensity
            End If
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Magnitude-space counterpart of ExtinctionIntensity for the first aperture result of mStar.
    ''' ExoInstrMag is set to the instrumental magnitude and, when correction is enabled, reduced by
    ''' k'·X and, if allowed, by k''·X·(B − V). Returns False when site longitude or latitude cannot
    ''' be read, which leaves the uncorrected magnitude in ExoInstrMag, or when an exception occurs.
    ''' </summary>
    Private Function ExtinctionInstrMagForFilter(ByVal mStar As PhotometricStar,
                                    ByVal mPhotometryGlobalResult As PhotometryGlobalResult,
                                    ByRef ExoInstrMag As Double) As Boolean
        Try
            ExoInstrMag = InstrumentalMag(mStar.ApertureResults.Item(0).Intensity)
            Dim BmV As Double = mStar.B - mStar.V
            If mStar.B = 0 OrElse mStar.V = 0 Then BmV = mStar.BmV

            Dim Filter As String = mPhotometryGlobalResult.Filter

            If PM.MainLevel.ApplyExtinctionCorrection Then
                Dim SecFO As Double
                Dim SecSO As Double

                '--- airmass
                Dim Airm As New Airmass
                If Not FitsFile.SiteLongD(Airm.ObserverLongitudeD) Then Return False
                If Not FitsFile.SiteLatD(Airm.ObserverLatitudeD) Then Return False
                Dim airmassResult As Double
                Airm.kk(mPhotometryGlobalResult.JDMidExp, mStar.RAd, mStar.DEd, airmassResult)

                Dim ExtincFOcoef As Double
                Dim ExtincSOcoef As Double

                ' The coefficient lookup matches ExtinctionIntensity, so magnitudes and
                ' intensities are corrected alike.
                Select Case FilterMapping(PM, mPhotometryGlobalResult.Filter)
                    Case "Clear"
                        ExtincFOcoef = 0
                        ExtincSOcoef = 0
                    Case "U"
                        ExtincFOcoef = PM.CorrectionCoef.EC_FO_U
                        ExtincSOcoef = PM.CorrectionCoef.EC_SO_U
                    Case "B"
                        ExtincFOcoef = PM.CorrectionCoef.EC_FO_B
                        ExtincSOcoef = PM.CorrectionCoef.EC_SO_B
                    Case "V"
                        ExtincFOcoef = PM.CorrectionCoef.EC_FO_V
                        ExtincSOcoef = PM.CorrectionCoef.EC_SO_V
                    Case "R"
                        ExtincFOcoef = PM.CorrectionCoef.EC_FO_R
                        ExtincSOcoef = PM.CorrectionCoef.EC_SO_R
                    Case "I"
                        ExtincFOcoef = PM.CorrectionCoef.EC_FO_I
                        ExtincSOcoef = PM.CorrectionCoef.EC_SO_I
                    Case "SG"
                        ExtincFOcoef = 0
                        ExtincSOcoef = 0
                    Case "SR"
                        ExtincFOcoef = 0
                        ExtincSOcoef = 0
                    Case "SI"
                        ExtincFOcoef = 0
                        ExtincSOcoef = 0
                    Case "SZ"
                        ExtincFOcoef = 0
                        ExtincSOcoef = 0
                End Select

                SecFO = ExtincFOcoef * airmassResult
                If mPhotometryGlobalResult.SecondOrderExtinctionCorrectionAllowed Then
                    SecSO = ExtincSOcoef * airmassResult * BmV
                Else
                    SecSO = 0
                End If
                ' Example: an instrumental magnitude of −5.0 with k' = 0.2, X = 1.5 and second
                ' order off becomes −5.3.
                ExoInstrMag -= SecFO + SecSO
            End If

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the catalog magnitude for the image filter after FilterMapping translates the filter
    ''' name. For Clear, V is used when PhotometryForm.FilterMapping_Clear_CB is CV, otherwise R.
    ''' For Unknown or any other unlisted mapped name, Mag is left as passed in and True is still
    ''' returned, with ErrorMessage set only for Unknown. Callers therefore spot a missing band by
    ''' Mag being 0. Exceptions set ErrorMessage and return False.
    ''' </summary>
    Private Function CatalogMagForFilter(ByVal mStar As PhotometricStar, ByVal Filter As String, ByRef Mag As Double) As Boolean
        Try
            Dim Fltr As String = FilterMapping(PM, Filter.Trim())
            If Fltr = "Clear" Then
                If PM.PhotometryForm.FilterMapping_Clear_CB.ToUpper = "CV" Then
                    Mag = mStar.V
                Else
                    Mag = mStar.R
                End If
                Return True
            ElseIf Fltr = "U" Then
                Mag = mStar.U
                Return True
            ElseIf Fltr = "B" Then
                Mag = mStar.B
                Return True
            ElseIf Fltr = "V" Then
                Mag = mStar.V
                Return True
            ElseIf Fltr = "R" Then
                Mag = mStar.R
                Return True
            ElseIf Fltr = "I" Then
                Mag = mStar.I
                Return True
            ElseIf Fltr = "SG" Then
                Mag = mStar.SG
                Return True
            ElseIf Fltr = "SI" Then
                Mag = mStar.SI
                Return True
            ElseIf Fltr = "SU" Then
                Mag = mStar.SU
                Return True
            ElseIf Fltr = "SR" Then
                Mag = mStar.SR
                Return True
            ElseIf Fltr = "SZ" Then
                Mag = mStar.SZ
                Return True
            ElseIf Fltr = "Unknown" Then
                ErrorMessage = "Unknown filter. Correct filter information in Photometry Settings, using the FILTER keyword mapping button"
            End If
            Return True
        Catch ex As Exception
            ' An exception whose message contains "aborted by user" is reported with that fixed
            ' text.
            If ex.Message.Contains("aborted by user") Then
                ErrorMessage = "Aborted by user"
            Else
                ErrorMessage = ex.Message
            End If
            WaitCursor(False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Magnitude error from SNR: an SNR of 100 gives 0.0109 mag and an SNR of 10 gives 0.109. A
    ''' zero SNR yields positive infinity, since Double division does not throw.
    ''' </summary>
    Private Function MagError(ByVal SNR As Double) As Double
        Return 1.085736205 / SNR
    End Function

#End Region

#Region "FinalModule"
    ''' <summary>
    ''' Appends one PhotometryResult for mStar, built from its first aperture result and the zero
    ''' point found by GlobalMasterSNRandZeroPointError. Stars without aperture results are skipped
    ''' and True is returned. Returns False if the extinction step fails, InvalidDouble flags a
    ''' result, the catalog lookup fails, or the append throws, for example when PhotometryResults
    ''' is Nothing.
    ''' </summary>
    Public Function MagValuesForStar(ByRef mStar As PhotometricStar,
                                     ByVal mPhotometryGlobalResult As PhotometryGlobalResult,
                                     ByVal BaseMag As Double, ByVal ZeroPointError As Double) As Boolean
        Try
            If IsNothing(mStar.ApertureResults) OrElse mStar.ApertureResults.Count = 0 Then Return True
            '--------------------------------------------------------------------------------------------------------
            Dim PhotRes As New PhotometryResult
            PhotRes.InstrMag = InstrumentalMag(mStar.ApertureResults.Item(0).Intensity)
            If Not ExtinctionInstrMagForFilter(mStar, mPhotometryGlobalResult, PhotRes.ExoInstrMag) Then
                WaitCursor(False)
                Return False
            End If
            ' The measured magnitude is the corrected instrumental magnitude plus the base
            ' magnitude; for example, −5.3 + 15.2 = 9.9.
            PhotRes.MagMeas = PhotRes.ExoInstrMag + BaseMag
            If InvalidDouble(PhotRes.MagMeas) Then
                Return False
            End If

            ' Independent errors are added in quadrature: photometric 0.01, zero point 0.005 and
            ' scintillation 0.003 give sqrt(0.000134) ≈ 0.0116.
            PhotRes.MagError = Math.Sqrt(Math.Pow(MagError(mStar.ApertureResults.Item(0).SNR), 2) +
                                         Math.Pow(ZeroPointError, 2) +
                                         Math.Pow(mPhotometryGlobalResult.Scintillation, 2))
            If InvalidDouble(PhotRes.MagError) Then
                Return False
            End If

            ' StdMag holds the catalog magnitude for the same band, for comparison with MagMeas; a
            ' missing band leaves it unchanged rather than causing a failure.
            If Not CatalogMagForFilter(mStar, mPhotometryGlobalResult.Filter, PhotRes.StdMag) Then
                WaitCursor(False)
                Return False
            End If

            mStar.PhotometryResults.Add(PhotRes)
            Return True

        Catch ex As Exception
            If ex.Message.Contains("aborted by user") Then
                ErrorMessage = "Aborted by user"
            Else
                ErrorMessage = ex.Message
            End If
            WaitCursor(False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Derives the sky brightness per square arcsecond and a limiting magnitude from the first
    ''' reference star. Both outputs start as NaN, so a failed or skipped step leaves them as NaN.
    ''' Returns False if the catalog lookup fails or an exception occurs, for example when there are
    ''' no reference stars.
    ''' </summary>
    Public Function SkyBrightnessLimitingMag(ByVal mTargetStar As IDCard, ByVal ImageScaleArcSec As Double,
                                             ByVal mPhotometryGlobalResult As PhotometryGlobalResult) As Boolean
        Try
            mPhotometryGlobalResult.LimMag = Double.NaN
            mPhotometryGlobalResult.SkyBrightness = Double.NaN
            Dim ReferenceStar As PhotometricStar = mTargetStar.ListOfRefStars.Item(0)
            Dim ReferenceStarMag As Double
            If Not CatalogMagForFilter(ReferenceStar, mPhotometryGlobalResult.Filter, ReferenceStarMag) Then
                WaitCursor(False)
                Return False
            End If

            ' Sky level plus Pedestal per pixel, divided by the pixel area in square arcseconds;
            ' for example, (900 + 100) / 2² = 250.
            Dim N_B As Double = (ReferenceStar.ApertureResults.Item(0).BackgroundLevel + Pedestal) /
                            ImageScaleArcSec ^ 2
            ' Star term using the header scale and offset; with Bscale 1 and BZero 0 it equals the
            ' net intensity.
            Dim N_S As Double = (ReferenceStar.ApertureResults.Item(0).Intensity * Bscale + BZero)
            Dim Ratio As Double = N_B / N_S
            ' A non-positive ratio has no logarithm, so SkyBrightness stays NaN.
            If Ratio <= 0 Then
                mPhotometryGlobalResult.SkyBrightness = Double.NaN
            Else
                ' Example: a ratio of 250 / 50000 = 0.005 gives −2.5·log10(0.005) = 5.75, so a
                ' magnitude-10 reference star yields a sky brightness of 15.75.
                mPhotometryGlobalResult.SkyBrightness = ReferenceStarMag - 2.5 * Math.Log10(Ratio)
            End If
            ' Star signal over the background noise in the aperture, I / (sqrt(n)·σ); the limit is
            ' where this would fall to 3. Example: I = 50000, n = 50 and σ = 10 give 707.1, and
            ' the limit is then 10 + 2.5·log10(235.7) ≈ 15.93.
            Dim tmp As Double = (ReferenceStar.ApertureResults.Item(0).Intensity /
                                (Math.Sqrt(ReferenceStar.ApertureResults.Item(0).IntensitySurface) *
                                 ReferenceStar.ApertureResults.Item(0).BackgroundStDev))
            mPhotometryGlobalResult.LimMag = ReferenceStarMag + 2.5 * Math.Log10(tmp / 3)

            Return True
        Catch ex As Exception
            If ex.Message.Contains("aborted by user") Then
                ErrorMessage = "Aborted by user"
            Else
                ErrorMessage = ex.Message
            End If
            WaitCursor(False)
            Return False
        End Try
    End Function
#End Region

#Region "Helpers"

    ''' <summary>
    ''' The target star is extracted from the image but if not present check if it is present
    ''' in the list of original extracted stars. It happens that it is listed there because
    ''' initially it had a very low flux or SNR.
    ''' If the target is fainter than the faintest detected extracted star then the original coordinates
    ''' list is used to get an annulus of stars, and the calculate a manual intensity.
    ''' </summary>
    ''' <param name="mIndexOfFirstStarInSkyAnnulus"></param>
    ''' <returns>false on failure, or when LRGB extraction is used and the target star isn't present in the L image</returns>
    Private Function CheckIfExtractedStarIsPresentInApertureAndFindAllStarsPresentInGapToAnnulus(ByRef mIndexOfFirstStarInSkyAnnulus As Integer,
                                                                                 ByRef mIndexOfLastStarInSkyAnnulus As Integer,
                                                                                 ByRef StarCoords() As StarsInAnnulus,
                                                                                 ByRef mApertureResult As ApertureResult,
                                                                                 ByVal XCorr As Double, ByVal YCorr As Double,
                                                                                 ByVal IsRefCheckOrCompStar As Boolean) As Boolean
        ' Checks for an original extracted star at the centre and applies the faint-target rules
        ' in PhotometryMode. When PM.IDCard.ExcludeStars is set, it also lists neighbouring stars
        ' into StarCoords for masking. Returns True with NbrExtractedStarsInSkyAnnulus set, or
        ' False with ErrorMessage set when a required star is missing or an exception occurs.
        Try
            mIndexOfFirstStarInSkyAnnulus = 0
            mIndexOfLastStarInSkyAnnulus = 0
            Dim NbrOfStarsInSkyAnnulus As Integer = 0

            '--- find if extracted star is present
            Dim minDistanceToExtractedStar As Double
            Dim ExtractedStar As FitsFile.PhoransoStar = Nothing
            ' Fills minDistanceToExtractedStar and ExtractedStar for the current centre; the
            ' distance is compared with the aperture radius below, and the star then drives the
            ' FWHM-based radii.
            FitsFile.FindNearestOriginalExtractedStar(X0, Y0, minDistanceToExtractedStar, ExtractedStar)
            ' Cleared here so that messages from earlier stars do not carry over.
            ErrorMessage = ""


            '--- find if there are stars present in the annulus
            If minDistanceToExtractedStar > ARingSet.ApertureRadius(ExtractedStar) Then
                '--- the when target star is fainter than the faintest detected start, then it is not extracted. Check if it is present in 
                '    the list of original star coordinates

                mIndexOfFirstStarInSkyAnnulus = 0

                ' No extracted star lies within the aperture radius. Outside PhotometryMode this
                ' is accepted silently. Inside it, PositionApertureOnCoordinates or
                ' HighProperMotionTargetStar is accepted; a missing reference, check or comparison
                ' star fails when AllowFainterThan is on; otherwise AllowFainterThan flags the
                ' star as FainterThan; and without AllowFainterThan the call fails.
                If PhotometryMode Then
                    If PM.MainLevel.PositionApertureOnCoordinates OrElse PM.MainLevel.HighProperMotionTargetStar Then
                        '--- target star is fainter than the faintest extracted stars, but it was found on the coordinates/propermotion

                    ElseIf PM.MainLevel.AllowFainterThan AndAlso IsRefCheckOrCompStar Then
                        ErrorMessage = "Ref/Check/Comp star not found."
                        Return False
                    ElseIf PM.MainLevel.AllowFainterThan Then
                        ErrorMessage = "star not found. Will be reported as Fainter than observation"
                        mApertureResult.FainterThan = True
                    Else
                        ErrorMessage = "star not found. Enable 'Allow very faint Target star' in Photometry settings -> Other parameters"
                        Return False
                    End If
                End If
            Else
                ' A star sits at the centre. Slot 0 holds it so that GetLastEntryInAnnulus sees an
                ' unbroken run from index 0, while a first index of 1 keeps the target itself out
                ' of the neighbour scan and the masking.
                mIndexOfFirstStarInSkyAnnulus = 1

                '--- add the extracted star to the StarCoords list at index 0
                Dim sia As New StarsInAnnulus()
                StarCoords(0) = sia
                StarCoords(0).InAnnulus = True
                StarCoords(0).X = X0
                StarCoords(0).Y = Y0
            End If

            ' Neighbour scan: the RA and Dec come from the extracted star when one was found,
            ' otherwise from the plate solution at X0, Y0.
            ' SortOriginalExtractedStarsByDistanceFromRADE is called with that position before the
            ' list is read by index, so the loop depends on the order it leaves.
            If PM.IDCard.ExcludeStars Then
                Dim RAd As Double
                Dim DEd As Double
                If IsSomething(ExtractedStar) Then
                    RAd = ExtractedStar.RAd
                    DEd = ExtractedStar.DEd
                Else
                    FitsFile.Solver.PixelXYtoRADecDegrees(X0, Y0, RAd, DEd)
                End If
                FitsFile.SortOriginalExtractedStarsByDistanceFromRADE(RAd, DEd)
                ' Starts one below the first index so that each star found advances it to that
                ' star's index; a first index of 1 with three neighbours gives 3.
                mIndexOfLastStarInSkyAnnulus = mIndexOfFirstStarInSkyAnnulus - 1

                ' Walks the nearest stars up to index 10 and stops at the first one outside the
                ' window.
                For i As Integer = mIndexOfFirstStarInSkyAnnulus To 10
                    Dim ExtractedStarInAnnulus As FitsFile.PhoransoStar = FitsFile.ListOfOriginalExtractedStars.Item(i)
                    Dim sia As New StarsInAnnulus()
                    StarCoords(i) = sia
                    minDistanceToExtractedStar = Math.Sqrt((X0 - ExtractedStarInAnnulus.X) ^ 2 + (Y0 - ExtractedStarInAnnulus.Y) ^ 2)
                    ' Radii are computed for each neighbour, so a neighbour with positive FWHM
                    ' refreshes the cached FWHM-based radius through iAperture.
                    Dim ApertureRadiusRD = ARingSet.ApertureRadius(ExtractedStarInAnnulus)
                    Dim GapRadiusRD = ARingSet.GapRadius(ExtractedStarInAnnulus)
                    Dim AnnulusRadiusRD = ARingSet.AnnulusRadius(ExtractedStarInAnnulus)

                    Dim InAnnulus As Boolean
                    ' PhotometryMode uses a wide window from the aperture radius to the outer
                    ' radius plus the gap width plus 1.5 annulus widths; with radii 6, 9 and 14
                    ' that is 6 < d < 24.5. Otherwise the window is the sky ring plus one pixel, 9
                    ' < d < 15.
                    If PhotometryMode Then
                        Dim GapRD = GapRadiusRD - ApertureRadiusRD
                        Dim AnnulusRD = AnnulusRadiusRD - GapRadiusRD
                        InAnnulus = minDistanceToExtractedStar > ApertureRadiusRD AndAlso
                                    minDistanceToExtractedStar < AnnulusRadiusRD + GapRD + 1.5 * AnnulusRD
                    Else
                        InAnnulus = minDistanceToExtractedStar > GapRadiusRD AndAlso
                                    minDistanceToExtractedStar < AnnulusRadiusRD + 1
                    End If
                    If InAnnulus Then
                        StarCoords(i).X = ExtractedStarInAnnulus.X
                        StarCoords(i).Y = ExtractedStarInAnnulus.Y
                        StarCoords(i).InAnnulus = True
                        mIndexOfLastStarInSkyAnnulus += 1
                        NbrOfStarsInSkyAnnulus += 1
                    Else
                        StarCoords(i).InAnnulus = False
                        Exit For
                    End If
                Next
            End If
            ' Stays 0 when ExcludeStars is off.
            mApertureResult.NbrExtractedStarsInSkyAnnulus = NbrOfStarsInSkyAnnulus

            Return True
        Catch ex As Exception
            ErrorMessage = "FindStarCoordsInApertureToAnnulusArea unexpectedly failed"
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Collects pixel values from the ring between the sky radii around X0, Y0, skipping pixels
    ''' outside the image and, with ExcludeStarsInGapToAnnulusArea, pixels near neighbour stars
    ''' listed in StarCoords. The array is over-allocated and filled from index 0; slots past the
    ''' last pixel stay 0 for BackgroundValues to trim.
    ''' </summary>
    Private Function GetArrayOfPixelsInGapToAnnulusArea(ByVal StarCoords() As StarsInAnnulus, ByVal IndexOfFirstStar As Integer, ByVal IndexOfLastStar As Integer,
                                                  ByRef PixelArray() As Double,
                                                  Optional ByVal ExtractedStar As FitsFile.PhoransoStar = Nothing) As Boolean
        Try
            Dim ApertureRadius = ARingSet.ApertureRadius(ExtractedStar)
            ' GapRadius and AnnulusRadius are widths here, not radii: with radii 6, 9 and 14 they
            ' are 3 and 5.
            Dim GapRadius = ARingSet.GapRadius(ExtractedStar) - ApertureRadius
            Dim AnnulusRadius = ARingSet.AnnulusRadius(ExtractedStar) - GapRadius - ApertureRadius

            Dim lStarCount As Integer = IndexOfFirstStar
            ' Masking covers StarCoords from IndexOfFirstStar to the last consecutive in-ring
            ' entry.
            Dim lastStar As Integer = GetLastEntryInAnnulus(StarCoords)

            Dim InnerRadius As Integer = CInt(ApertureRadius + GapRadius)
            ' Both radii are rounded to whole pixels; with 6 + 3 and 5, the ring runs from 9 to
            ' 14.
            Dim OuterRadius As Integer = CInt(InnerRadius + AnnulusRadius)

            Dim ObjectiveAA As Double = Math.Pow(ApertureRadius - 1, 2)
            Dim ObjectiveBB As Double = Math.Pow(ApertureRadius + 1, 2)

            ' Pixels are kept when inner² < d² < outer², for example 81 < d² < 196, with both
            ' bounds exclusive.
            Dim ObjectiveInnerRadius As Int32 = CInt(Math.Pow(InnerRadius + 0, 2))
            Dim ObjectiveOuterRadius As Int32 = CInt(Math.Pow(OuterRadius - 0, 2))

            Dim xstart As Integer = CInt(X0 - OuterRadius - 1)
            Dim ystart As Integer = CInt(Y0 - OuterRadius - 1)
            '--- the array which holds all the background annulus pixel values
            Dim ArrSize As Integer = CInt(4 * (Math.Pow(OuterRadius, 2) - Math.Pow(InnerRadius, 2))) + 1
            ' The size is 4·(outer² − inner²) + 1; for example, 4·(196 − 81) + 1 = 461 slots for a
            ' ring of about 361 pixels.
            ReDim PixelArray(ArrSize - 1)
            Dim i As Int32 = -1

            ' The scan covers a square of side 2·outer + 2, starting one pixel beyond the outer
            ' radius.
            Dim stopY As Integer = 2 * OuterRadius + 2
            Dim r As Double

            For yp As Integer = 0 To (stopY - 1)
                Dim y As Integer = ystart + yp
                ' The squared distance is updated incrementally. Starting from (xstart − X0)² +
                ' dy², each step adds 2·(x − 1 − X0) + 1; since (a + 1)² = a² + 2a + 1, this gives
                ' (x − X0)² + dy² for the current x.
                Dim Dy0dX As Double = Math.Pow((xstart - X0), 2) + Math.Pow((y - Y0), 2)
                Dim x As Integer = xstart + 1
                For xp As Integer = 0 To (stopY - 1)
                    Dim DxdY As Double = Dy0dX + 2 * ((x - 1) - X0) + 1

                    If ObjectiveOuterRadius > DxdY AndAlso DxdY > ObjectiveInnerRadius Then
                        Dim IsNotInSkyError As Boolean = True

                        If ExcludeStarsInGapToAnnulusArea Then
                            ' A pixel is dropped when it lies closer than one aperture radius to
                            ' any listed neighbour.
                            For starIndex As Integer = lStarCount To lastStar
                                If StarCoords(starIndex).InAnnulus Then
                                    r = Math.Sqrt(Math.Pow(x - StarCoords(starIndex).X, 2) +
                                        Math.Pow(y - StarCoords(starIndex).Y, 2))
                                    If r < ApertureRadius * 1 Then
                                        IsNotInSkyError = False
                                    End If
                                Else
                                    IsNotInSkyError = False
                                End If
                            Next
                        End If

                        If IsNotInSkyError Then
                            ' Pixels outside 1 to Width − 1 and 1 to Height − 1 are not read, so a
                            ' star near the border gets fewer sky samples.
                            If x > 0 AndAlso y > 0 AndAlso x <= (FitsFile.HeaderWidth - 1) AndAlso y <= (FitsFile.HeaderHeight - 1) Then
                                i += 1
                                PixelArray(i) = FitsFile.GetImageValueDouble(x, y)
                            End If
                        End If
                    End If
                    x += 1
                    ' Carries the squared distance over to the next column.
                    Dy0dX = DxdY
                Next
            Next

            Return True
        Catch ex As Exception
            ErrorMessage = "GetArrayOfPixelsInGapToAnnulusArea unexpectedly failed"
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the index of the last entry in the unbroken run of InAnnulus entries starting at 0;
    ''' the run ends at the first Nothing or InAnnulus False. Returns −1 when slot 0 is empty; for
    ''' example, [in, in, out] gives 1.
    ''' </summary>
    Private Function GetLastEntryInAnnulus(ByVal StarCoords() As StarsInAnnulus) As Integer
        Dim lastStar As Integer = -1

        For counter As Integer = 0 To StarCoords.Length - 1
            If IsSomething(StarCoords(counter)) Then
                If StarCoords(counter).InAnnulus Then
                    lastStar = counter
                Else
                    Exit For
                End If
            Else
                Exit For
            End If
        Next

        Return lastStar
    End Function

    ''' <summary>
    ''' Return the percentage of the intensity of a pixel that is inside the radius of which xo, yo are the center coordinates
    ''' Returned value is relative to 100% e.g. value is 0 - 1
    ''' </summary>
    ''' <param name="xPixel">The X coordinate</param>
    ''' <param name="yPixel">The Y coordinate</param>
    ''' <param name="xo">The x coordinate of the centre point</param>
    ''' <param name="yo">The y coordinate of the centre point</param>
    ''' <param name="r1">The radius</param>
    ''' <returns></returns>
    Private Function FindIntensityFactor(ByVal xPixel As Integer, ByVal yPixel As Integer,
                                 ByVal xo As Double, ByVal yo As Double, ByVal r1 As Double) As Double
        ' Splits the pixel into 11 × 11 sub-pixels and tests each against the radius in sub-pixel
        ' units. A sub-pixel within one unit inside the scaled radius counts 2, one within one
        ' unit outside it counts 1, so the edge band is credited by half. Dividing by 2 × 121
        ' gives a value from 0 to 1; a fully covered pixel scores 242 / 242 = 1. Any exception is
        ' logged and ErrorConst is returned.
        Try
            '--- the count of pixels
            Dim COUNTER_AREA As Int32 = 0
            '--- increase the accuracy of pixels for instance by given value
            Dim IncreaseVal As Int32 = 11
            '--- the area size of the square in that check for fitting pixels
            Dim AREASIZE As Int32 = IncreaseVal * IncreaseVal
            '--- reformed values for better performance
            Dim ScaledR1 As Double = r1 * IncreaseVal
            Dim ScaledXO As Double = xo * IncreaseVal
            Dim ScaledYO As Double = yo * IncreaseVal
            '--- checks objective to save multiplications in loop
            Dim OBJTV_ADD_SMALL = ScaledR1 + 1
            Dim OBJTV_ADD_SMALL_PWR As Double = OBJTV_ADD_SMALL * OBJTV_ADD_SMALL
            Dim OBJTV_SUB_SMALL = ScaledR1 - 1
            Dim OBJTV_SUB_SMALL_PWR As Double = OBJTV_SUB_SMALL * OBJTV_SUB_SMALL


            '--- the DeltaX, DeltaY starting point
            Dim XSTART As Int32 = xPixel * IncreaseVal - ((IncreaseVal - 1) / 2) - 1
            ' XSTART is one lower than the first sub-pixel column, because the loop starts at
            ' XSTART + 1 and the incremental distance uses x − 1. The samples therefore run from
            ' 11·xPixel − 5 to 11·xPixel + 5, centred on the pixel, and the rows do the same.
            Dim YSTART As Int32 = yPixel * IncreaseVal - ((IncreaseVal - 1) / 2)

            Dim CONTR_LOOP1 As Int32
            Dim stopY As Int32 = IncreaseVal - 1
            For CONTR_LOOP1 = 0 To stopY
                Dim y As Int32 = YSTART + CONTR_LOOP1
                Dim Dy0dX As Double = (XSTART - ScaledXO) ^ 2 + (y - ScaledYO) ^ 2

                Dim CONTR_LOOP2 As Int32
                Dim x As Int32 = XSTART + 1
                For CONTR_LOOP2 = 0 To IncreaseVal - 1
                    ' Same incremental square as in GetArrayOfPixelsInGapToAnnulusArea: adding
                    ' 2·(x − 1 − ScaledXO) + 1 turns (x − 1 − ScaledXO)² into (x − ScaledXO)².
                    Dim DxdY As Double = Dy0dX + 2 * ((x - 1) - ScaledXO) + 1

                    If DxdY < OBJTV_SUB_SMALL_PWR Then
                        COUNTER_AREA += 2
                    ElseIf DxdY <= OBJTV_ADD_SMALL_PWR Then
                        COUNTER_AREA += 1
                    End If
                    Dy0dX = DxdY
                    x += 1
                Next
            Next

            Return (COUNTER_AREA / (AREASIZE * 2))
        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "FindIntensityFactor failed: " & ex.Message, Nothing)
            Return ErrorConst
        End Try
    End Function

    ''' <summary>
    ''' Flatness is (larger − smaller) / larger of the star's width and height at Treshold: a width
    ''' of 8 and a height of 6 give 0.25, and 0 means the two are equal. If the result is NaN, as
    ''' when both extents are 0, the threshold is lowered to 75% once and the measurement is
    ''' repeated. Exceptions are logged and return ErrorConst.
    ''' </summary>
    Private Function CalculateStarFlatness(ByVal xo As Double, ByVal yo As Double, ByVal r1 As Integer, ByVal Treshold As Double) As Double
        Try
            Dim ReductionPerformed As Boolean = False
            Dim Width As Double
            Dim Height As Double
            Dim rv As Double
            Dim Flatness As Double
            '--- try twice to find a reliable star flatness, with a lowered treshold
            Do
                rv = CalculateStarWidth(xo, yo, r1, Treshold)
                Width = Math.Abs(rv)
                rv = CalculateStarHeight(xo, yo, r1, Treshold)
                Height = Math.Abs(rv)
                If Width <= Height Then
                    Flatness = (Height - Width) / Height
                Else
                    Flatness = (Width - Height) / Width
                End If
                If Double.IsNaN(Flatness) AndAlso Not ReductionPerformed Then
                    Treshold *= 0.75
                    ReductionPerformed = True
                Else
                    Exit Do
                End If
            Loop
            Return Math.Abs(Flatness)
        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "CalculateStarFlatness failed: " & ex.Message, Nothing)
            Return ErrorConst
        End Try
    End Function

    ''' <summary>
    ''' Horizontal extent at Treshold through the rounded centre. Each side is scanned up to
    ''' 2·Aperture pixels and keeps the largest offset whose value exceeds Treshold, not the first
    ''' crossing; linear interpolation then adds a fraction of a pixel. The result is the left
    ''' extent plus the right extent.
    ''' </summary>
    Private Function CalculateStarWidth(ByVal xo As Double, ByVal yo As Double, ByVal Aperture As Int32, ByVal Treshold As Double) As Double
        Dim xLeft As Double
        Dim xRight As Double
        Dim CX As Int32 = CInt(xo)
        Dim CY As Int32 = CInt(yo)
        '--- loop in x-axis left
        Dim vValue As Double
        For i As Int32 = 0 To Aperture * 2
            If FitsFile.GetImageValueInt(CX - i, CY) > Treshold Then
                xLeft = i
            End If
        Next
        ' The fraction is (v_edge − T) / (v_edge − v_next); for example, v_edge 400, next 200 and
        ' T 300 give 0.5. Values outside the range 0 to 1 are replaced by 0.
        vValue = (FitsFile.GetImageValueInt(CInt(CX - xLeft), CY) - Treshold) / (FitsFile.GetImageValueInt(CInt(CX - xLeft), CY) - FitsFile.GetImageValueInt(CInt(CX - xLeft - 1), CY))
        If (vValue < 0) OrElse (vValue >= 1) Then
            vValue = 0
        End If
        xLeft += vValue

        '--- loop in x-axis right
        For i As Int32 = 0 To Aperture * 2
            If FitsFile.GetImageValueInt(CX + i, CY) > Treshold Then
                xRight = i
            End If
        Next
        vValue = (FitsFile.GetImageValueInt(CInt(CX + xRight), CY) - Treshold) / (FitsFile.GetImageValueInt(CInt(CX + xRight), CY) - FitsFile.GetImageValueInt(CInt(CX + xRight + 1), CY))
        If (vValue < 0) OrElse (vValue >= 1) Then
            vValue = 0
        End If
        xRight += vValue

        Return xLeft + xRight
    End Function

    ''' <summary>
    ''' Vertical counterpart of CalculateStarWidth, scanning towards decreasing y for yTop and
    ''' towards increasing y for yBottom.
    ''' </summary>
    Private Function CalculateStarHeight(ByVal xo As Double, ByVal yo As Double, ByVal Aperture As Int32, ByVal Treshold As Double) As Double
        Dim yTop As Double
        Dim yBottom As Double
        Dim CX As Int32 = CInt(xo)
        Dim CY As Int32 = CInt(yo)
        '--- loop in y-axis top
        Dim vValue As Double
        For i As Int32 = 0 To Aperture * 2
            If FitsFile.GetImageValueInt(CX, CY - i) > Treshold Then
                yTop = i
            End If
        Next
        vValue = (FitsFile.GetImageValueInt(CX, CInt(CY - yTop)) - Treshold) / (FitsFile.GetImageValueInt(CX, CInt(CY - yTop)) - FitsFile.GetImageValueInt(CX, CInt(CY - yTop - 1)))
        If (vValue < 0) OrElse (vValue >= 1) Then
            vValue = 0
        End If
        yTop += vValue

        '--- loop in y-axis bottom
        For i As Int32 = 0 To Aperture * 2
            If FitsFile.GetImageValueInt(CX, CY + i) > Treshold Then
                yBottom = i
            End If
        Next
        vValue = (FitsFile.GetImageValueInt(CX, CInt(CY + yBottom)) - Treshold) / (FitsFile.GetImageValueInt(CX, CInt(CY + yBottom)) - FitsFile.GetImageValueInt(CX, CInt(CY + yBottom + 1)))
        If (vValue < 0) OrElse (vValue >= 1) Then
            vValue = 0
        End If
        yBottom += vValue

        Return yBottom + yTop
    End Function

    ''' <summary>
    ''' Dissolve 1/3 of the intensity to the outside will result in -33% / 1/3 for the biggest value but
    ''' 3 time 25% because of the gradient (100%-12.5%) / 3 for the other values := 100% / 3
    ''' </summary>
    ''' <param name="xo"></param>
    ''' <param name="yo"></param>
    ''' <param name="r1"></param>
    ''' <returns></returns>
    Private Function CalculateStarFlatness_sophisticated_but_not_really_realiable(ByVal xo As Double, ByVal yo As Double, ByVal r1 As Integer, ByVal Treshold As Double) As Double
        ' Alternative flatness measure that delegates to a Flatness object built on the same
        ' FitsFile; exceptions are logged and ErrorConst is returned, the same error contract as
        ' CalculateStarFlatness.
        Try
            Dim FlatnessObj As New Flatness(FitsFile)
            Return FlatnessObj.CalculateFlatness(xo, yo, r1)
        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "CalculateStarFlatness failed: " & ex.Message, Nothing)
            Return ErrorConst
        End Try
    End Function
#End Region

End Class
