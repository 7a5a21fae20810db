' Runs aperture photometry on one FITS image per call. The file is loaded and plate-solved, the
' stored IDCards whose fields fall on the image are collected, and each card's target, reference,
' comparison and check stars are measured. Magnitudes are then derived, and results go to the
' report engine and, outside batch mode, to the UI through the BackgroundWorker.
' FindTargetStarsAndPerformPhotometry chains Step1 to Step8 in order, each step relying on
' instance state left by earlier ones (mFitsFile, image geometry, mListOfMatchingIDCards, MyAPR).
' Option Compare Text makes the = and <> string tests below case-insensitive; String.Contains
' calls stay case-sensitive.
Option Compare Text

Imports System.ComponentModel
Imports Accord.MachineLearning
Imports Newtonsoft.Json
Imports PhotoRT.ioFile

Public Class PhotometricReduction

    ''' <summary>
    ''' Holds one extracted star's result in discovery mode: its position, observation time and a
    ''' deep copy of the matched IDCard in which that star stands in as target. Mag and MagError are
    ''' filled only by Step6_DiscoverVariables.
    ''' </summary>
    Public Class DiscoverVariables_Measurement
        Public Property ID As String
        Public Property RA As Double
        Public Property Dec As Double
        Public Property Mag As Double
        Public Property MagError As Double
        Public Property JD As Double
        Public Property IDCard As New IDCard
    End Class

    ''' <summary>
    ''' Aperture reducer rebuilt by InitAperturePhotometryReducer_MyAPR at the start of each
    ''' aperture pass. Its ARingSet.Aperture is stamped on every stored result, and its ErrorMessage
    ''' is read after failed calls.
    ''' </summary>
    Public MyAPR As APR
    ''' <summary>
    ''' One global result per file, shared by every matching card. Step4 fills header data and
    ''' ensemble type, and Step6 rewrites SecondOrderExtinctionCorrectionAllowed per card just
    ''' before that card's magnitudes are computed.
    ''' </summary>
    Public mPhotometryGlobalResult As New APR.PhotometryGlobalResult
    Public PhotometryBGW As BackgroundWorker
    Public ReportGenerator As ReportingEngine
    ''' <summary>
    ''' Checked at the start of most steps and inside the card loops. It is reset to False at the
    ''' start of each file and set True by the top-level catch when an abort reaches it in
    ''' non-silent mode.
    ''' </summary>
    Public UserAborted As Boolean = False

    ''' <summary>
    ''' Set by ExtractFitsHeaderInfo to name the first missing header item, which Step4 then logs,
    ''' and by Step3 when the IDCard lookup itself fails.
    ''' </summary>
    Public ErrorMessage As String
    ''' <summary>
    ''' When True, Step7 and Step7_DiscoverVariables send nothing to the UI through PhotometryBGW;
    ''' report generation still runs.
    ''' </summary>
    Public BatchMode As Boolean

    ''' <summary>
    ''' Image centre in degrees and size in pixels, filled by Step2 and used by Step3 to find the
    ''' IDCards covering this image.
    ''' </summary>
    Private ImageCenterRAd As Double
    Private ImageCenterDEd As Double
    Private ImageWidth As Integer
    Private ImageHeight As Integer

    ''' <summary>
    ''' Reset to True at the start of each pass in Steps 5, 6 and 7 and cleared by any card that
    ''' succeeds, so those steps fail only when no card got through.
    ''' </summary>
    Private AllTargetStarsFailing As Boolean = True

    Public mFitsFile As FitsFile
    Private mFileName As String
    Private ShortFileName As String
    Private ShortFileNameNoExt As String
    Private Logger As Logger

    ''' <summary>
    ''' Cards matched to the current image. The list is rebuilt in Step3 and iterated in the same
    ''' order by every later step, and it is also searched as the pool of donors for homogeneous
    ''' aperture results.
    ''' </summary>
    Public mListOfMatchingIDCards As New List(Of IDCard)

    Private ImageShiftX As Double
    Private ImageShiftY As Double


    ''' <summary>
    ''' Both locks are Shared, so they serialize report additions and multi-ringset passes across
    ''' every PhotometricReduction instance, not only within one.
    ''' </summary>
    Private Shared ReadOnly mReportGeneratorLock As New Object()
    Private Shared ReadOnly mStep8Lock As New Object()
    ''' <summary>
    ''' Set by Step4 from UseMultipleRingsets. While True, Steps 5 to 7 return True without work so
    ''' that Step8 can run them per aperture radius; Step8 clears it before its own loop so those
    ''' calls then do the work.
    ''' </summary>
    Private Step8Needed As Boolean = False

    ''' <summary>
    ''' Discovery-mode measurements. Step5_DiscoverVariables fills the list, Step6_DiscoverVariables
    ''' replaces it with only the entries whose magnitudes succeeded, and Step7_DiscoverVariables
    ''' publishes it.
    ''' </summary>
    Private DiscoverVariables_MeasurementsList As New List(Of DiscoverVariables_Measurement)

    ''' <summary>
    ''' The logger is required: every step writes its progress and error lines through it.
    ''' </summary>
    Public Sub New(mLogger As Logger)
        Me.Logger = mLogger
    End Sub

    ''' <summary>
    ''' Returns True only if all eight steps succeed. The first step returning False stops the
    ''' chain, and the reason is left in the log rather than in the return value. SilentMode
    ''' suppresses progress messages, and aborts are recognised by the text "aborted by user" in an
    ''' exception message.
    ''' </summary>
    Public Function FindTargetStarsAndPerformPhotometry(ByVal FileName As String, ByVal mGlobalVars As PhotometryForm.VariablesToBePassedToPhotometryBGW, Optional SilentMode As Boolean = False) As Boolean
        Try
            WaitCursor(True)
            mFileName = FileName
            ShortFileName = ExtractFileNameFromPath(FileName)
            ShortFileNameNoExt = RemoveFileExtension(ShortFileName)
            ' Cleared per file so an abort of a previous file does not stop this one; the steps
            ' check it between their expensive calls.
            UserAborted = False

            ' Order matters: mFitsFile comes from Step1, image geometry from Step2, the matching
            ' cards from Step3, the global result and Step8Needed from Step4, aperture results
            ' from Step5 and magnitudes from Step6.
            If Not Step1(mGlobalVars, SilentMode) Then Return False
            If Not Step2() Then Return False
            If Not Step3(mGlobalVars.IDCardsMemory, SilentMode) Then Return False
            If Not Step4(mGlobalVars.PM) Then Return False
            If Not Step5(mGlobalVars.PM, SilentMode) Then Return False
            If Not Step6(mGlobalVars.PM, SilentMode) Then Return False
            ' -1 is the aperture value for the single-ringset pass. Step7 replaces it with the
            ' configured aperture when multiple ring sets are disabled, while Step8 passes the
            ' real radius of each of its passes.
            If Not Step7(mGlobalVars.PM, -1, SilentMode) Then Return False
            If Not Step8(mGlobalVars.PM, SilentMode) Then Return False
            WaitCursor(False)
            Return True

        Catch ex As Exception
            ' The abort is shown in the UI and recorded in UserAborted only in non-silent mode;
            ' silent runs just log it.
            If ex.Message.Contains("aborted by user") Then
                If SilentMode = False Then
                    PhotometryBGW.ReportProgress(PhotometryForm.PhotometryRecipient.Status_TB, ShortFileName & ": Aborted by user")
                    UserAborted = True
                End If
                Logger.Log(Logger.LogType.ProgressM, "Photometry of FITS file " & ShortFileName & " aborted by user")
            Else
                Logger.Log(Logger.LogType.ErrorM, "Unexpected error in FindTargetStarsAndPerformPhotometry: " & ex.Message)
            End If
            WaitCursor(False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Creates a fresh FitsFile for this image, configures it from the passed settings, then
    ''' delegates loading, solving and star extraction. CollectMemory runs before the new FitsFile
    ''' is allocated.
    ''' </summary>
    Private Function Step1(mGlobalVars As PhotometryForm.VariablesToBePassedToPhotometryBGW, Optional SilentMode As Boolean = False) As Boolean
        Try
            CollectMemory()
            ' The constructor flag is True for any photometry mode other than 0; PhotometryMode
            ' itself is assigned a few lines later.
            mFitsFile = New FitsFile(mGlobalVars.PhotometryMode <> 0)
            mFitsFile.PM = mGlobalVars.PM
            mFitsFile.Init(True)
            mFitsFile.MirrorFile = False
            mFitsFile.PhotometryMode = mGlobalVars.PhotometryMode
            mFitsFile.ContrastHasChanged = True
            If UserAborted Then Return False

            If Not LoadFitsSolveExtractCatalogInfo(mFileName, mGlobalVars.PM, SilentMode) Then
                WaitCursor(False)
                Return False
            End If

            Return True

        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "Unexpected error in Step1: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs file load, plate solve, star extraction and RA/Dec assignment of the extracted stars in
    ''' that fixed order. Each stage needs the previous one's result, and the first failure returns
    ''' False. UserAborted is rechecked after each long call.
    ''' </summary>
    Private Function LoadFitsSolveExtractCatalogInfo(ByVal FileName As String, PM As PersistentMemory, Optional SilentMode As Boolean = False) As Boolean
        Try
            If SilentMode = False Then PhotometryBGW.ReportProgress(PhotometryForm.PhotometryRecipient.Status_TB, "Loading FITS file " & ShortFileName & "...")
            Dim FileConvertedToGrayscale As Boolean = False


            Dim SuccessFileLoad As Boolean = mFitsFile.LoadFile(FileName, False, "", True, FileConvertedToGrayscale)
            If Not SuccessFileLoad Then
                Logger.Log(Logger.LogType.ErrorM, ShortFileName & ": file loading failed")
                ' SolveError also carries the load failure, so anything reading
                ' mFitsFile.SolveError sees why the file stopped.
                mFitsFile.SolveError = ": file loading failed"
                WaitCursor(False)
                Return False
            End If

            If SilentMode = False Then PhotometryBGW.ReportProgress(PhotometryForm.PhotometryRecipient.StatusAppend_TB, "Solving FITS file ...")
            If FileConvertedToGrayscale Then Logger.Log(Logger.LogType.ProgressM, ShortFileName & ": Bayer file converted to grayscale image")
            If UserAborted Then Return False

            ' Solve may take its solution from the WCS header instead of solving (SolvingSkipped);
            ' both outcomes count as success here.
            Dim success = mFitsFile.Solve(Nothing)
            If UserAborted Then Return False
            If success Then
                If mFitsFile.SolvingSkipped Then
                    Logger.Log(Logger.LogType.ProgressM, ShortFileName & ": solving info from WCS header")
                Else
                    Logger.Log(Logger.LogType.ProgressM, ShortFileName & ": solving succeeded")
                End If

                If SilentMode = False Then PhotometryBGW.ReportProgress(PhotometryForm.PhotometryRecipient.StatusAppend_TB, "Extracting stars ...")
                success = mFitsFile.LoadExtractedStars()
                If UserAborted Then Return False
            Else
                ' An empty SolveError gets a generic text so the log line never shows just the
                ' file name.
                If mFitsFile.SolveError = "" Then mFitsFile.SolveError = "solving failed"
                Logger.Log(Logger.LogType.ErrorM, ShortFileName & ": " & mFitsFile.SolveError & vbCrLf)
                WaitCursor(False)
                Return False
            End If

            If success Then
                ' Extracted stars get sky coordinates here; later steps match catalog stars to
                ' them by RA/Dec.
                success = mFitsFile.ComputeRaDecOfExtractedStars(PM)
                If UserAborted Then Return False
            Else
                WaitCursor(False)
                Return False
            End If

            If success Then
                WaitCursor(True)

                Dim mCatalogName As String
                mCatalogName = mFitsFile.PhotometricCatalog.Name()

                ' A matched-star count is logged only for the PinPoint solver and only when it is
                ' positive; every other case gets the plain success line.
                If mFitsFile.Solver.Name().Contains("PinPoint") AndAlso mFitsFile.Solver.NbrMatchedStars > 0 Then
                    Logger.Log(Logger.LogType.ProgressM, ShortFileName & ": star matching succeeded (" & mFitsFile.Solver.NbrMatchedStars.ToString & " stars)")
                Else
                    Logger.Log(Logger.LogType.ProgressM, ShortFileName & ": star matching succeeded")
                End If


            Else
                WaitCursor(False)
                Return False
            End If

            Return True

        Catch ex As Exception
            If ex.Message.Contains("aborted by user") Then
                Logger.Log(Logger.LogType.ProgressM, ShortFileName & ": photometry aborted by user")
            Else
                Logger.Log(Logger.LogType.ErrorM, "Unexpected error in LoadFitsSolveExtractCatalogInfo with file " & ShortFileName & ": " & ex.Message)
            End If
            WaitCursor(False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the image centre and dimensions into the fields Step3 needs; any value that cannot be
    ''' read ends the run.
    ''' </summary>
    Private Function Step2() As Boolean
        Try
            If UserAborted Then Return False
            If Not ExtractRAdDEd(ImageCenterRAd, ImageCenterDEd) Then
                WaitCursor(False)
                Return False
            End If
            If Not mFitsFile.NAXIS1(ImageWidth) Then
                WaitCursor(False)
                Return False
            End If
            If Not mFitsFile.NAXIS2(ImageHeight) Then
                WaitCursor(False)
                Return False
            End If

            Return True
        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "Unexpected error in Step2 with file " & ShortFileName & ": " & ex.Message)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' The ByRef parameters shadow the fields of the same name, so Step2 passes the fields
    ''' themselves to be filled.
    ''' </summary>
    Private Function ExtractRAdDEd(ByRef ImageCenterRAd As Double, ByRef ImageCenterDEd As Double) As Boolean
        Try
            If Not mFitsFile.RAd(ImageCenterRAd) Then
                WaitCursor(False)
                Return False
            End If
            If Not mFitsFile.DEd(ImageCenterDEd) Then
                WaitCursor(False)
                Return False
            End If

            Return True
        Catch ex As Exception
            If ex.Message.Contains("aborted by user") Then
                Logger.Log(Logger.LogType.ProgressM, "Photometry of FITS file " & ShortFileName & " aborted by user")
                PhotometryBGW.ReportProgress(PhotometryForm.PhotometryRecipient.Status_TB, ShortFileName & ": Aborted by user")
            Else
                Logger.Log(Logger.LogType.ErrorM, "Unexpected error in ExtractRAdDEd with file " & ShortFileName & ": " & ex.Message)
            End If
            WaitCursor(False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds mListOfMatchingIDCards for this image, removes disabled reference and comparison
    ''' stars, and wipes each card's old aperture and photometry results.
    ''' </summary>
    Private Function Step3(mIDCardsMemory As IDCardsMemory, Optional SilentMode As Boolean = False) As Boolean
        Try
            If UserAborted Then Return False

            Dim NotSolvedErrorMessage = ""

            If SilentMode = False Then PhotometryBGW.ReportProgress(PhotometryForm.PhotometryRecipient.StatusAppend_TB, "Searching IDCards for matching Target stars...")
            mListOfMatchingIDCards = New List(Of IDCard)
            ' A False return is fatal. An empty list with a True return is handled below with the
            ' more specific text collected in NotSolvedErrorMessage.
            If Not mIDCardsMemory.FindMatchingIDCards(ImageCenterRAd, ImageCenterDEd, ImageWidth, ImageHeight, mFitsFile.Solver, mListOfMatchingIDCards, True, NotSolvedErrorMessage) Then
                WaitCursor(False)
                ErrorMessage = "Fatal error: Phoranso has no matching IDCards"
                Return False
            End If


            'Remove all non-photometry enabled ref/comp stars from list of homogeneous aperture donor star
            RemoveNonPhotometryEnabledRefCompStarsFromListOfMatchingIDCards()
            If UserAborted Then Return False


            If mListOfMatchingIDCards.Count = 0 Then
                ' Several cards may report the same reason, so the text is deduplicated before
                ' logging. An empty text falls back to a default.
                NotSolvedErrorMessage = RemoveDuplicateLines(NotSolvedErrorMessage)
                If NotSolvedErrorMessage = "" Then NotSolvedErrorMessage = "No matching ID Cards found"
                If SilentMode = False Then PhotometryBGW.ReportProgress(PhotometryForm.PhotometryRecipient.StatusAppend_TB, "Error: " & NotSolvedErrorMessage)
                Logger.Log(Logger.LogType.ErrorM, ShortFileName & ": " & NotSolvedErrorMessage)
                Return False
            End If

            ' Results are set to Nothing rather than to empty lists.
            ' FindHomogeneousApertureDonorStar accepts only donors with non-empty target aperture
            ' results, so a card not yet measured in this file can never pass as a donor carrying
            ' values from an earlier file.
            For Each mIDCard In mListOfMatchingIDCards
                mIDCard.IsHomogeneousWith = Nothing
                mIDCard.TargetStar.ApertureResults = Nothing
                mIDCard.TargetStar.PhotometryResults = Nothing
                For Each mRefStar In mIDCard.ListOfRefStars
                    mRefStar.ApertureResults = Nothing
                    mRefStar.PhotometryResults = Nothing
                Next
                For Each mCompStar In mIDCard.ListOfCompStars
                    mCompStar.ApertureResults = Nothing
                    mCompStar.PhotometryResults = Nothing
                Next
                mIDCard.CheckStar.ApertureResults = Nothing
                mIDCard.CheckStar.PhotometryResults = Nothing
            Next

            If mListOfMatchingIDCards.Count = 1 Then
                Logger.Log(Logger.LogType.ProgressM, ShortFileName & ": 1 matching ID card found")
            Else
                Logger.Log(Logger.LogType.ProgressM, ShortFileName & ": " & mListOfMatchingIDCards.Count.ToString & " matching ID cards found")
            End If

            Return True
        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "Unexpected error in Step3 with file " & ShortFileName & ": " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Splits on "||", keeps the first occurrence of each piece, rejoins with "||" and drops the
    ''' last two characters. Example: "a||b||a||" splits into "a", "b", "a", ""; Distinct gives "a",
    ''' "b", ""; the join is "a||b||", and removing two characters yields "a||b".
    ''' </summary>
    Private Function RemoveDuplicateLines(input As String) As String
        ' Session (11-7-2024): Num 2, IDCard(s): 1 not found (4005824), IDCard(s): 1 not found (4005824)
        If String.IsNullOrEmpty(input) Then Return input

        Dim lines() = input.Split(New String() {"||"}, StringSplitOptions.None)
        Dim uniqueLines = String.Join("||", lines.Distinct).Trim()
        uniqueLines = uniqueLines.Substring(0, uniqueLines.Length - 2)
        Return uniqueLines.Trim()
    End Function

    ''' <summary>
    ''' Walks each list backwards so RemoveAt never shifts an element not yet visited. Exceptions
    ''' are swallowed, leaving the lists as far as the loop got.
    ''' </summary>
    Private Sub RemoveNonPhotometryEnabledRefCompStarsFromListOfMatchingIDCards()
        Try
            For Each mIDCard In mListOfMatchingIDCards
                For i = mIDCard.ListOfRefStars.Count - 1 To 0 Step -1
                    If mIDCard.ListOfRefStars(i).Disabled Then mIDCard.ListOfRefStars.RemoveAt(i)
                Next
                For i = mIDCard.ListOfCompStars.Count - 1 To 0 Step -1
                    If mIDCard.ListOfCompStars(i).Disabled Then mIDCard.ListOfCompStars.RemoveAt(i)
                Next
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Records file location and ensemble type, copies required header values into
    ''' mPhotometryGlobalResult, and decides whether the multi-ringset path through Step8 is taken.
    ''' </summary>
    Private Function Step4(PM As PersistentMemory) As Boolean
        Try
            If UserAborted Then Return False
            mPhotometryGlobalResult.SaveFolder = IO.Path.GetDirectoryName(mFileName)
            mPhotometryGlobalResult.FitsFileName = mFileName
            ' Master wins over Mean when both flags are set; with neither set, Weighted is used.
            If PM.MainLevel.EnsembleMasterRBChecked Then
                mPhotometryGlobalResult.EnsembleType = APR.eEnsembleType.Master
            ElseIf PM.MainLevel.EnsembleMeanRBChecked Then
                mPhotometryGlobalResult.EnsembleType = APR.eEnsembleType.Mean
            Else
                mPhotometryGlobalResult.EnsembleType = APR.eEnsembleType.Weighted
            End If

            If Not ExtractFitsHeaderInfo() Then
                WaitCursor(False)
                Logger.Log(Logger.LogType.ErrorM, "Incomplete FITS header in file: " & ErrorMessage & ": " & ShortFileName)
                Return False
            End If

            mPhotometryGlobalResult.ArcsecPerPixel = mFitsFile.Solver.ImageScaleArcSec()
            mPhotometryGlobalResult.BayerSplitFile = IsBayerSplitFile()

            ' This is the only place Step8Needed becomes True. It has to be set before Step5,
            ' which checks it.
            Step8Needed = UseMultipleRingsets(PM)

            Return True
        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "Unexpected error in Step4 with file " & ShortFileName & ": " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Treats the image as a single Bayer colour plane in three cases: the FILTER value contains
    ''' TR, TG or TB; the FILTER comment mentions a Bayer colour channel; or any HISTORY card
    ''' mentions extracting a Bayer plane. Any exception, such as ToUpper on a value returned as
    ''' Nothing, gives False.
    ''' </summary>
    Private Function IsBayerSplitFile() As Boolean
        Try
            Dim filter As String = mFitsFile.GetKeyValue("FILTER").ToUpper
            If filter.Contains("TR") OrElse filter.Contains("TG") OrElse filter.Contains("TB") Then Return True

            Dim comment As String = mFitsFile.GetKeyComment("FILTER").ToUpper
            If comment.Contains("BAYER COLOR CHANNEL") Then Return True


            Dim allKeyNames() As String = mFitsFile.MyFitsImage.Header.GetAllKeyNames()
            Dim historyValue As String
            Dim listOfKeysWithHistoryAsValue As New List(Of Integer) From {}
            ' Collects the header positions of every HISTORY key. That key name repeats, so each
            ' card must be read by index, not by name; under Option Compare Text the name test
            ' ignores case.
            listOfKeysWithHistoryAsValue = allKeyNames.Select(Function(value, index) New With {index, value}).Where(Function(x) x.value = "HISTORY").Select(Function(x) x.index).ToList
            For Each i In listOfKeysWithHistoryAsValue
                historyValue = mFitsFile.GetKeyValue(i).ToUpper
                If historyValue.Contains("EXTRACT BAYER PLANE") Then Return True
            Next

            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Each accessor writes straight into mPhotometryGlobalResult. The checks run in a fixed order,
    ''' and the first missing item sets ErrorMessage and stops, so only one missing item is reported
    ''' per file.
    ''' </summary>
    Private Function ExtractFitsHeaderInfo() As Boolean
        Try
            If Not mFitsFile.Airmass(mPhotometryGlobalResult.Airmass) Then
                ErrorMessage = "Airmass info missing"

                WaitCursor(False)
                Return False
            End If

            If Not mFitsFile.Filter(mPhotometryGlobalResult.Filter) Then
                ErrorMessage = "Filter info missing"
                WaitCursor(False)
                Return False
            End If

            If Not mFitsFile.JDMidExp(mPhotometryGlobalResult.JDMidExp) Then
                ErrorMessage = "Date time info missing"
                WaitCursor(False)
                Return False
            End If

            If Not mFitsFile.Scintillation(mPhotometryGlobalResult.Scintillation) Then
                ErrorMessage = "Scintillation info missing"
                WaitCursor(False)
                Return False
            End If

            If Not mFitsFile.Exposure(mPhotometryGlobalResult.ExpTime) Then
                ErrorMessage = "Exposure info missing"
                WaitCursor(False)
                Return False
            End If

            If Not mFitsFile.SiteLongD(mPhotometryGlobalResult.ObsLongD) Then
                ErrorMessage = "Site Longitude info missing"
                WaitCursor(False)
                Return False
            End If

            If Not mFitsFile.SiteLatD(mPhotometryGlobalResult.ObsLatD) Then
                ErrorMessage = "Site Latitude info missing"
                WaitCursor(False)
                Return False
            End If

            If Not mFitsFile.SiteElev(mPhotometryGlobalResult.ObsElev) Then
                ErrorMessage = "Site Elevantion info missing"
                WaitCursor(False)
                Return False
            End If

            If Not mFitsFile.Observer(mPhotometryGlobalResult.ObsName) Then
                ErrorMessage = "Observer name info missing"
                WaitCursor(False)
                Return False
            End If

            Return True
        Catch ex As Exception
            If ex.Message.Contains("aborted by user") Then
                PhotometryBGW.ReportProgress(PhotometryForm.PhotometryRecipient.Status_TB, ShortFileName & ": Aborted by user")
                Logger.Log(Logger.LogType.ProgressM, ShortFileName & ": photometry aborted by user")
            Else
                Logger.Log(Logger.LogType.ErrorM, "Unexpected error in ExtractFitsHeaderInfo with file " & ShortFileName & ": " & ex.Message)
            End If
            WaitCursor(False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Measures every matching card at the current aperture setting and returns True if at least
    ''' one card's measurements succeed. In discovery mode the step is handed to
    ''' Step5_DiscoverVariables for the first card only.
    ''' </summary>
    Private Function Step5(PM As PersistentMemory, Optional SilentMode As Boolean = False) As Boolean
        Try
            If UserAborted Then Return False
            If Step8Needed Then Return True
            If SilentMode = False Then PhotometryBGW.ReportProgress(PhotometryForm.PhotometryRecipient.StatusAppend_TB, "Performing aperture photometry...")

            ' A new reducer is built on every call from PM as it stands then; Step8 changes
            ' PM.MainLevel.ApertureRings_Aperture before each of these calls.
            If Not InitAperturePhotometryReducer_MyAPR(PM) Then Return False
            If UserAborted Then Return False

            If mFitsFile.PhotometryMode = FitsFile.ePhotometryMode.DiscoverVariables Then
                Return Step5_DiscoverVariables(mListOfMatchingIDCards(0), PM)
            End If

            ' AllTargetStarsFailing is reset here so the result reflects only this pass, and any
            ' card whose aperture calculations succeed sets it to False.
            AllTargetStarsFailing = True
            For Each mIDCard As IDCard In mListOfMatchingIDCards
                If UserAborted Then Return False

                ' Fresh empty lists for this card only. Cards later in the list keep what they
                ' held, and FindHomogeneousApertureDonorStar filters those by aperture.
                InitApertureResults(mIDCard)

                If Not PerformApertureCalculations(mIDCard, PM, SilentMode) Then
                Else
                    AllTargetStarsFailing = False
                End If
            Next

            ' Suffix only feeds the log line, e.g. "(4 - 2 - 5)" for aperture 4, gap 2 and annulus
            ' 5, or "(2x image FWHM - 2 - 5)" when the FWHM option is on.
            Dim Suffix = "(" & PM.MainLevel.ApertureRings_Aperture.ToString & " - " & PM.MainLevel.ApertureRings_Gap.ToString & " - " & PM.MainLevel.ApertureRings_Annulus.ToString & ")"
            If PM.MainLevel.StarApertureFWHM_RBChecked Then Suffix = "(" & PM.MainLevel.StarApertureFWHMfactor.ToString & "x image FWHM - " & PM.MainLevel.ApertureRings_Gap.ToString & " - " & PM.MainLevel.ApertureRings_Annulus.ToString & ")"
            If Not AllTargetStarsFailing Then
                Logger.Log(Logger.LogType.ProgressM, ShortFileName & ": aperture calculations " & Suffix & " succeeded")
            Else
                Logger.Log(Logger.LogType.ErrorM, ShortFileName & ": aperture calculations " & Suffix & " failed")
            End If
            Return Not AllTargetStarsFailing
        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "Unexpected error in Step5: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Measures the first matching card normally to obtain its reference, comparison and check
    ''' results. It then measures every extracted star in the image and, for each star passing the
    ''' rejection rules, stores a deep copy of that card with the star's result as target result.
    ''' Each copy later gets its own magnitude in Step6_DiscoverVariables against the same ref and
    ''' comp results.
    ''' </summary>
    Private Function Step5_DiscoverVariables(mIDCard As IDCard, PM As PersistentMemory) As Boolean
        Try
            mFitsFile.PhotometryMode = FitsFile.ePhotometryMode.DiscoverVariables
            DiscoverVariables_MeasurementsList.Clear()

            If Not InitAperturePhotometryReducer_MyAPR(PM) Then Return False

            InitApertureResults(mIDCard)

            ' If the card's own target, reference-star or other aperture work fails here, no
            ' extracted star is measured.
            If Not PerformApertureCalculations(mIDCard, PM, SilentMode:=False) Then Return False

            For Each mStar As FitsFile.PhoransoStar In mFitsFile.ListOfExtractedStars
                If UserAborted Then Return False

                Dim mApertureResult As New APR.ApertureResult

                Dim ErrorMessage As String = ""
                Dim TargetIsFainterThanLimMag As Boolean = False
                If Not PerformApertureCalculationsForStar_DiscoverVariables(mStar, mApertureResult, PM, ErrorMessage) Then Continue For
                ' Stars reported as not detected are skipped rather than recorded as fainter-than
                ' results.
                If IsSomething(ErrorMessage) AndAlso InStringPartialCompare(ErrorMessage, "star not detected", 14) Then Continue For

                If PM.MainLevel.RejectADU Then 'Check Saturation
                    If mApertureResult.MaxPixelValue > PM.MainLevel.RejectADUValue Then
                        mApertureResult.NOK = "saturated"
                        Continue For
                    End If
                End If
                If PM.MainLevel.RejectSNR Then 'Check SNR
                    ' Same rule as in PerformApertureCalculations: a low SNR rejects the star only
                    ' when fainter-than reporting is off.
                    If mApertureResult.SNR < PM.MainLevel.RejectSNRValue AndAlso Not PM.MainLevel.AllowFainterThan Then
                        mApertureResult.NOK = "SNR below minimum value"
                        Continue For
                    End If
                End If
                If PM.MainLevel.RejectFlatness Then 'Check eccentricity
                    If mApertureResult.Flatness >= PM.MainLevel.RejectFlatnessValue Then
                        mApertureResult.NOK = "eccentricity above threshold"
                        Continue For
                    End If
                End If

                mApertureResult.Aperture = MyAPR.ARingSet.Aperture
                ' The card's target result list is overwritten for each star, so the card is
                ' deep-copied right after. Keeping references to the card itself would leave every
                ' measurement with the last star's result.
                mIDCard.TargetStar.ApertureResults.Clear()
                mIDCard.TargetStar.ApertureResults.Add(mApertureResult)

                Dim mDiscoverVariables_Measurement As New DiscoverVariables_Measurement
                Base.DeepCopyIDCard(mIDCard, mDiscoverVariables_Measurement.IDCard)
                mDiscoverVariables_Measurement.RA = mStar.RAd
                mDiscoverVariables_Measurement.Dec = mStar.DEd
                ' JD is the header mid-exposure time, the same for every star in this file. The ID
                ' joins the catalog source with the id passed through UCAC4IdConverter.
                mFitsFile.JDMidExp(mDiscoverVariables_Measurement.JD)
                mDiscoverVariables_Measurement.ID = mStar.PCS.Source.ToString & " " & Base.UCAC4IdConverter(mStar.PCS.Id)
                DiscoverVariables_MeasurementsList.Add(mDiscoverVariables_Measurement)
            Next

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Measures one extracted star at its own pixel position, without the catalog-to-image matching
    ''' PerformApertureCalculationsForStar does. An exception ends in the Catch, and the function
    ''' then returns its default value, False.
    ''' </summary>
    Private Function PerformApertureCalculationsForStar_DiscoverVariables(mStar As FitsFile.PhoransoStar, ByRef mApertureResult As APR.ApertureResult, PM As PersistentMemory, ErrorMessage As String) As Boolean
        Try
            MyAPR.X0 = mStar.X
            MyAPR.Y0 = mStar.Y
            MyAPR.PhotometryMode = True
            MyAPR.ExcludeStarsInGapToAnnulusArea = PM.IDCard.ExcludeStars
            If Not MyAPR.ApertureResults(mApertureResult, 0, 0, mStar, False) Then
                ErrorMessage = MyAPR.ErrorMessage
                Return False
            End If

            Return True
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Builds MyAPR centred on the image midpoint with a zero-sized RingSet. The background type
    ''' given to the constructor is then overwritten from the SkyBGMeanChecked setting, and Init(PM)
    ''' has to succeed before the reducer is used.
    ''' </summary>
    Private Function InitAperturePhotometryReducer_MyAPR(PM As PersistentMemory) As Boolean
        Dim pAringSet As New APR.RingSet(0, 0, 0, PM, mFitsFile) 'Rings in pixels
        MyAPR = New APR(mFitsFile.HeaderWidth / 2, mFitsFile.HeaderHeight / 2, pAringSet, APR.eBackgroundType.Median, mFitsFile, PM)
        If PM.MainLevel.SkyBGMeanChecked Then
            MyAPR.BackgroundType = APR.eBackgroundType.Mean
        Else
            MyAPR.BackgroundType = APR.eBackgroundType.Median
        End If


        If Not MyAPR.Init(PM) Then
            WaitCursor(False)
            Return False
        End If

        Return True
    End Function


    ''' <summary>
    ''' A card counts as measured when its first target result has no NOK text. If the target has no
    ''' result at all, because it was rejected before Add, or the list is Nothing, Item(0) throws
    ''' and the catch returns False.
    ''' </summary>
    Private Function ApertureCalculationsSucceeded(mTargetStar As IDCard) As Boolean
        'Note: The ApertureResults of the ref and comp stars are not considered in the test

        Try
            Return IsNothing(mTargetStar.TargetStar.ApertureResults.Item(0).NOK) OrElse mTargetStar.TargetStar.ApertureResults.Item(0).NOK = ""
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Gives every star on the card an empty result list, replacing the Nothing set by Step3 or the
    ''' lists left by an earlier aperture pass.
    ''' </summary>
    Private Sub InitApertureResults(mTargetStar As IDCard)
        mTargetStar.TargetStar.ApertureResults = New List(Of APR.ApertureResult)
        mTargetStar.CheckStar.ApertureResults = New List(Of APR.ApertureResult)
        For Each mRefStar In mTargetStar.ListOfRefStars
            mRefStar.ApertureResults = New List(Of APR.ApertureResult)
        Next
        For Each mCompStar In mTargetStar.ListOfCompStars
            mCompStar.ApertureResults = New List(Of APR.ApertureResult)
        Next
    End Sub

    ''' <summary>
    ''' Measures the card's target first. It then either copies reference, comparison and check
    ''' results from a donor card with the same stars and aperture, or measures those stars itself.
    ''' Returns False when the target is rejected, or when any reference star fails or is saturated;
    ''' comparison-star failures and check-star saturation are only logged.
    ''' </summary>
    Private Function PerformApertureCalculations(ByRef mTargetStar As IDCard, PM As PersistentMemory, Optional SilentMode As Boolean = False) As Boolean
        Try
            WaitCursor(True)
            Dim TargetIsFainterThanLimMag As Boolean = False

            Dim mApertureResult As New APR.ApertureResult
            ' FWHM is preset from the image before the measurement fills in the rest of the
            ' result.
            mApertureResult.FWHM = mFitsFile.FWHMarcsec

            Dim ErrorMessage As String = ""
            Dim TargetIsFainterThanLimMagFirstDetail As Boolean = False
            If Not PerformApertureCalculationsForStar(mTargetStar.TargetStar, mApertureResult, ErrorMessage, PM, mTargetStar.TargetName) OrElse
               (IsSomething(ErrorMessage) AndAlso InStringPartialCompare(ErrorMessage, "star not detected", 14)) Then
                ' With AllowFainterThan on, an undetected target is kept and flagged FainterThan
                ' instead of failing the card. TargetIsFainterThanLimMagFirstDetail then
                ' suppresses the reference-star failure log line further down.
                If PM.MainLevel.AllowFainterThan Then
                    mApertureResult.FainterThan = True
                    Logger.Log(Logger.LogType.ErrorM, ShortFileName & ": " & mTargetStar.TargetName & ": " & ErrorMessage)
                    TargetIsFainterThanLimMagFirstDetail = True
                Else
                    TargetIsFainterThanLimMag = True
                    Logger.Log(Logger.LogType.ErrorM, ShortFileName & ": " & mTargetStar.TargetName & ": " & ErrorMessage)
                    Return False
                End If
            End If

            ' Saturation test, e.g. RejectADUValue 60000 and MaxPixelValue 61000: NOK becomes
            ' "saturated" and the card fails. The rejected result is never added to the list, so
            ' ApertureCalculationsSucceeded later returns False for this card.
            If Not TargetIsFainterThanLimMag AndAlso PM.MainLevel.RejectADU Then 'Check Saturation
                If mApertureResult.MaxPixelValue > PM.MainLevel.RejectADUValue Then
                    mApertureResult.NOK = "saturated"
                    Logger.Log(Logger.LogType.ErrorM, ShortFileName & " :" & mTargetStar.TargetName & ": target star saturated")
                    Return False
                End If
            End If
            If Not TargetIsFainterThanLimMag AndAlso PM.MainLevel.RejectSNR Then 'Check SNR
                ' With AllowFainterThan on, a low SNR is accepted, so faint targets go on to be
                ' reported.
                If mApertureResult.SNR < PM.MainLevel.RejectSNRValue AndAlso Not PM.MainLevel.AllowFainterThan Then
                    mApertureResult.NOK = "SNR below minimum value"
                    Logger.Log(Logger.LogType.ErrorM, ShortFileName & ": " & mTargetStar.TargetName & ": SNR of target star below minimum value")
                    Return False
                End If
            End If
            If Not TargetIsFainterThanLimMag AndAlso PM.MainLevel.RejectFlatness Then 'Check eccentricity
                If mApertureResult.Flatness >= PM.MainLevel.RejectFlatnessValue Then
                    mApertureResult.NOK = "eccentricity above threshold"
                    Logger.Log(Logger.LogType.ErrorM, ShortFileName & ": " & mTargetStar.TargetName & ": eccentricity of target star above threshold value")
                    Return False
                End If
            End If

            mApertureResult.Aperture = MyAPR.ARingSet.Aperture

            mTargetStar.TargetStar.ApertureResults.Add(mApertureResult)

            ' A donor lets this card skip re-measuring the stars it shares. Each result is copied
            ' with CopyTo into a new object, so the two cards never share result objects.
            If FindHomogeneousApertureDonorStar(mTargetStar) Then
                Dim mIsHomogeneousWithStarAperture = mTargetStar.IsHomogeneousWith
                For Each mRefstar In mTargetStar.ListOfRefStars
                    ' Find returns Nothing if the donor has no star with this Id. The For Each
                    ' then throws, the inner catch swallows it, and this star keeps an empty list.
                    Dim mIsHomogeneousWithRefStar = mIsHomogeneousWithStarAperture.ListOfRefStars.Find(Function(star) star.Id = mRefstar.Id)
                    Try
                        For Each mref In mIsHomogeneousWithRefStar.ApertureResults
                            Dim copy As New APR.ApertureResult
                            mref.CopyTo(copy)
                            mRefstar.ApertureResults.Add(copy)
                        Next
                    Catch ex As Exception
                    End Try
                Next
                For Each mCompstar In mTargetStar.ListOfCompStars
                    Dim mIsHomogeneousWithCompStar = mIsHomogeneousWithStarAperture.ListOfCompStars.Find(Function(star) star.Id = mCompstar.Id)
                    Try
                        For Each mReference In mIsHomogeneousWithCompStar.ApertureResults
                            Dim copy As New APR.ApertureResult
                            mReference.CopyTo(copy)
                            mCompstar.ApertureResults.Add(copy)
                        Next
                    Catch ex As Exception
                    End Try
                Next
                For Each mRef In mIsHomogeneousWithStarAperture.CheckStar.ApertureResults
                    Try
                        Dim copy As New APR.ApertureResult
                        mRef.CopyTo(copy)
                        mTargetStar.CheckStar.ApertureResults.Add(copy)
                    Catch ex As Exception
                    End Try
                Next
                Return True

            Else

                If TargetIsFainterThanLimMag Then Return False

                ' Any reference star that fails or is saturated fails the whole card; results
                ' already added to earlier reference stars stay in place.
                For i = mTargetStar.ListOfRefStars.Count - 1 To 0 Step -1
                    Dim mRefstar = mTargetStar.ListOfRefStars(i)

                    mApertureResult = New APR.ApertureResult
                    If Not PerformApertureCalculationsForStar(mRefstar, mApertureResult, ErrorMessage, PM) Then
                        mApertureResult.NOK = "RefStar aperture calculation failed"
                        If Not TargetIsFainterThanLimMagFirstDetail Then
                            Logger.Log(Logger.LogType.ErrorM, ShortFileName & ": " & mRefstar.ID & ": ref star aperture calculation failed: " & ErrorMessage)
                        End If
                        Return False
                    End If
                    If PM.MainLevel.RejectADU Then 'Check saturation
                        If mApertureResult.MaxPixelValue > PM.MainLevel.RejectADUValue Then
                            mApertureResult.NOK = "saturated"
                            Dim id As String = ""
                            Dim cat As String = ""
                            Base.ExtractPhotometricCatalogAndID(mRefstar, id, cat)
                            If id = "UCAC4" Then cat = UCAC4IdConverter(cat)
                            Logger.Log(Logger.LogType.ErrorM, ShortFileName & ": " & id & " " & cat & ": ref star saturated")
                            Return False
                        End If
                    End If
                    mApertureResult.Aperture = MyAPR.ARingSet.Aperture
                    mRefstar.ApertureResults.Add(mApertureResult)
                Next

                ' A failed comparison star still gets a result entry, marked NOK "star not found",
                ' so each comparison star keeps one entry per pass.
                For Each mCompstar In mTargetStar.ListOfCompStars
                    mApertureResult = New APR.ApertureResult
                    If Not PerformApertureCalculationsForStar(mCompstar, mApertureResult, ErrorMessage, PM) Then
                        mApertureResult.NOK = "star not found"
                        Dim id As String = ""
                        Dim cat As String = ""
                        Base.ExtractPhotometricCatalogAndID(mCompstar, id, cat)
                        If id = "UCAC4" Then cat = UCAC4IdConverter(cat)
                        Logger.Log(Logger.LogType.ErrorM, ShortFileName & ": " & id & " " & cat & " comp star aperture calculation failed: " & ErrorMessage)
                    End If
                    mApertureResult.Aperture = MyAPR.ARingSet.Aperture
                    mCompstar.ApertureResults.Add(mApertureResult)
                Next

                ' The flag is reused here to mean the check star failed. A failed check star gets
                ' no result entry and does not fail the card.
                TargetIsFainterThanLimMag = False
                mApertureResult = New APR.ApertureResult
                If Not PerformApertureCalculationsForStar(mTargetStar.CheckStar, mApertureResult, ErrorMessage, PM) Then
                    mApertureResult.NOK = "star not found"
                    If ErrorMessage = "" Then ErrorMessage = "CheckStar aperture calculation failed"
                    Dim id As String = ""
                    Dim cat As String = ""
                    Base.ExtractPhotometricCatalogAndID(mTargetStar.CheckStar, id, cat)
                    If id = "UCAC4" Then cat = UCAC4IdConverter(cat)
                    Logger.Log(Logger.LogType.ErrorM, ShortFileName & ": " & id & " " & cat & ": " & ErrorMessage)
                    TargetIsFainterThanLimMag = True
                End If
                ' Check-star saturation is only logged: the result is still stored and the card
                ' still succeeds.
                If Not TargetIsFainterThanLimMag AndAlso PM.MainLevel.RejectADU Then 'Check saturation
                    If mApertureResult.MaxPixelValue > PM.MainLevel.RejectADUValue Then
                        Logger.Log(Logger.LogType.ErrorM, ShortFileName & ": " & mTargetStar.CheckStar.ID & ": check star saturated")
                    End If
                End If
                mApertureResult.Aperture = MyAPR.ARingSet.Aperture
                If Not TargetIsFainterThanLimMag Then mTargetStar.CheckStar.ApertureResults.Add(mApertureResult)
            End If

            WaitCursor(False)
            Return True
        Catch ex As Exception
            DebugLogger.DebugLog_Add(GMN("PerformApertureCalculations"), "out + ex: " & ex.Message)
            If ex.Message.Contains("aborted by user") Then
                Logger.Log(Logger.LogType.ProgressM, ShortFileName & ": photometry aborted by user")
                If SilentMode = False Then PhotometryBGW.ReportProgress(PhotometryForm.PhotometryRecipient.Status_TB, ShortFileName & ": Aborted by user")
            Else
                Logger.Log(Logger.LogType.ProgressM, ShortFileName & ": aperture calculations failed. Check your image")
            End If
            WaitCursor(False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Picks the first other card that has the same ref and comp counts, the same check star, every
    ''' ref and comp ID of this card, a target result already measured at the same aperture, and
    ''' only numeric target intensities. Only cards measured earlier in this pass or in an earlier
    ''' Step8 pass have results, so the aperture test blocks a donor from another radius; a card
    ''' measured at 4 px cannot donate to one now at 6 px.
    ''' </summary>
    Private Function FindHomogeneousApertureDonorStar(mIDCard As IDCard) As Boolean
        For Each pIDCard In mListOfMatchingIDCards
            If mIDCard IsNot pIDCard AndAlso
               mIDCard.NbrRefStars = pIDCard.NbrRefStars AndAlso
               mIDCard.NbrCompStars = pIDCard.NbrCompStars AndAlso
               (mIDCard.CheckStar.ID = pIDCard.CheckStar.ID) AndAlso
               mIDCard.ListOfRefStars.All(Function(mRefStar) pIDCard.ListOfRefStars.Any(Function(pRefStar) mRefStar.ID = pRefStar.ID)) AndAlso
               mIDCard.ListOfCompStars.All(Function(mCompStar) pIDCard.ListOfCompStars.Any(Function(pCompStar) mCompStar.ID = pCompStar.ID)) AndAlso
               IsSomething(pIDCard.TargetStar.ApertureResults) AndAlso
               pIDCard.TargetStar.ApertureResults.Count > 0 AndAlso
               mIDCard.TargetStar.ApertureResults IsNot Nothing AndAlso
               mIDCard.TargetStar.ApertureResults.Count > 0 AndAlso
               (pIDCard.TargetStar.ApertureResults(0).Aperture = mIDCard.TargetStar.ApertureResults(0).Aperture) AndAlso
               pIDCard.TargetStar.ApertureResults.All(Function(result) (Double.TryParse(result.Intensity.ToString, 0.0))) Then
                mIDCard.IsHomogeneousWith = pIDCard
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Positions a catalog star on the image, then measures it with MyAPR. The extracted star
    ''' nearest in RA/Dec is used when it lies within 6 arcsec (6/3600 degrees); otherwise the
    ''' solver projects the catalog RA/Dec to pixels. Example: a match 4 arcsec away is about 0.0011
    ''' deg, below 0.00167 deg, so the extracted centroid replaces X and Y.
    ''' </summary>
    Private Function PerformApertureCalculationsForStar(mStar As APR.PhotometricStar, ByRef mApertureResult As APR.ApertureResult, ByRef ErrorMessage As String, PM As PersistentMemory, Optional TargetName As String = "") As Boolean
        Try
            Dim mDistanceResult As Double
            Dim StarX As Double
            Dim StarY As Double


            Dim mNearByFitsFileExtractedStar As FitsFile.PhoransoStar = Nothing
            mFitsFile.FindNearestOriginalExtractedStar_RADEbased(mStar.RAd, mStar.DEd, mFitsFile.Solver.ImageScaleArcSec, mDistanceResult, mNearByFitsFileExtractedStar)

            If mDistanceResult < 6 / 3600 Then
                mStar.X = mNearByFitsFileExtractedStar.X
                mStar.Y = mNearByFitsFileExtractedStar.Y
            Else
                mFitsFile.Solver.RADecDegreesToPixelXY(mStar.RAd, mStar.DEd, mStar.X, mStar.Y)
            End If

            ' The bounds are inclusive, so a position exactly at Width or Height still passes.
            If mStar.X > mFitsFile.MyFitsImage.Width OrElse mStar.Y > mFitsFile.MyFitsImage.Height OrElse
               mStar.X < 0.0 OrElse mStar.Y < 0.0 Then
                ErrorMessage = "star outside image"
                Return False
            End If


            MyAPR.X0 = mStar.X
            MyAPR.Y0 = mStar.Y
            MyAPR.PhotometryMode = True

            MyAPR.ExcludeStarsInGapToAnnulusArea = PM.IDCard.ExcludeStars
            ' The last argument is True for reference, comparison and check stars, which are
            ' called without a TargetName, and False for the target.
            If Not MyAPR.ApertureResults(mApertureResult, StarX, StarY, mNearByFitsFileExtractedStar, TargetName = "") Then
                ErrorMessage = MyAPR.ErrorMessage
                Return False
            End If


            Return True
        Catch ex As Exception
            DebugLogger.DebugLog_Add(GMN("PerformApertureCalculationsForStar"), "out + ex: " & ex.Message)
            If ex.Message.Contains("aborted by user") Then
                Logger.Log(Logger.LogType.ProgressM, ShortFileName & ": photometry aborted by user")
            Else
                Logger.Log(Logger.LogType.ErrorM, "Unexpected error in PerformApertureCalculationsForStar: " & ex.Message)
            End If
            WaitCursor(False)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Computes magnitudes for every card whose target measurement succeeded, then derives sky
    ''' brightness and limiting magnitude from one card. Fails when no card's magnitudes succeed or
    ''' when the sky-brightness call fails.
    ''' </summary>
    Private Function Step6(PM As PersistentMemory, Optional SilentMode As Boolean = False) As Boolean
        Dim mIDCardToReportDefaultStarApertureRadius As IDCard

        Try
            If UserAborted Then Return False
            If Step8Needed Then Return True
            If SilentMode = False Then PhotometryBGW.ReportProgress(PhotometryForm.PhotometryRecipient.StatusAppend_TB, "Performing magnitude calculations...")
            If mFitsFile.PhotometryMode = FitsFile.ePhotometryMode.DiscoverVariables Then
                Return Step6_DiscoverVariables(PM)
            End If

            AllTargetStarsFailing = True
            For Each mIDCard As IDCard In mListOfMatchingIDCards
                If UserAborted Then Return False

                InitMagnitudeResults(mIDCard)

                If Not ApertureCalculationsSucceeded(mIDCard) Then
                Else
                    Try
                        ' The global result is shared by all cards, so this flag is recomputed per
                        ' card just before its magnitudes. It needs four things: the extinction
                        ' option, a nonzero TargetStarBmV, nonzero B and V on every enabled
                        ' reference and comparison star, and nonzero B and V on the check star.
                        mPhotometryGlobalResult.SecondOrderExtinctionCorrectionAllowed = (PM.MainLevel.ApplyExtinctionCorrection AndAlso mIDCard.TargetStarBmV <> 0.0)
                        mPhotometryGlobalResult.SecondOrderExtinctionCorrectionAllowed = mPhotometryGlobalResult.SecondOrderExtinctionCorrectionAllowed AndAlso CheckPresenceOfB_and_VforAllCompStars(mIDCard)

                        If mPhotometryGlobalResult.SecondOrderExtinctionCorrectionAllowed Then
                            mIDCard.TargetStar.BmV = mIDCard.TargetStarBmV
                        End If

                        If Not PerformMagCalculationsOnTargetStar(mIDCard, SilentMode) Then
                        Else
                            AllTargetStarsFailing = False
                        End If

                    Catch ex As Exception
                    End Try
                End If
            Next
            If AllTargetStarsFailing Then
                Logger.Log(Logger.LogType.ErrorM, ShortFileName & ": magnitude calculations failed" & vbCrLf)
                Return False
            End If

            For Each mIDCard In mListOfMatchingIDCards
                ' The card found here feeds the sky-brightness and limiting-magnitude calculation.
                ' Cards with no ref stars are skipped.
                If mIDCard.ListOfRefStars.Count > 0 AndAlso mIDCard.ListOfRefStars(0).ApertureResults.Count > 0 Then
                    mIDCardToReportDefaultStarApertureRadius = mIDCard
                    Exit For
                End If

            Next

            ' If no card has a reference star with an aperture result,
            ' mIDCardToReportDefaultStarApertureRadius is still Nothing when passed here.
            If Not MyAPR.SkyBrightnessLimitingMag(mIDCardToReportDefaultStarApertureRadius, mFitsFile.Solver.ImageScaleArcSec, mPhotometryGlobalResult) Then
                If MyAPR.ErrorMessage.Contains("aborted by user") Then
                    If SilentMode = False Then PhotometryBGW.ReportProgress(PhotometryForm.PhotometryRecipient.Status_TB, ShortFileName & ": Aborted by user")
                    Logger.Log(Logger.LogType.ProgressM, ShortFileName & ": photometry aborted by user")
                Else
                    Logger.Log(Logger.LogType.ErrorM, "Unexpected error while performing magnitude calculations: " & MyAPR.ErrorMessage)
                End If
                WaitCursor(False)
                Return False
            End If

            Logger.Log(Logger.LogType.ProgressM, ShortFileName & ": magnitude calculations succeeded")


            Return True
        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "Unexpected error in Step6: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Computes magnitudes for each discovery measurement's own IDCard copy and keeps only the
    ''' measurements whose target magnitude succeeded. MagMeas and MagError are copied from the
    ''' first photometry result, and an exception drops only that one measurement.
    ''' </summary>
    Private Function Step6_DiscoverVariables(PM As PersistentMemory) As Boolean
        Try
            Dim mSucceededMeasurements As New List(Of DiscoverVariables_Measurement)
            For Each mDiscoverVariables_Measurement In DiscoverVariables_MeasurementsList

                If UserAborted Then Return False

                Dim mIDCard As IDCard = mDiscoverVariables_Measurement.IDCard

                InitMagnitudeResults(mIDCard)

                If Not ApertureCalculationsSucceeded(mIDCard) Then Continue For

                Try
                    mPhotometryGlobalResult.SecondOrderExtinctionCorrectionAllowed = (PM.MainLevel.ApplyExtinctionCorrection AndAlso mIDCard.TargetStarBmV <> 0.0)
                    mPhotometryGlobalResult.SecondOrderExtinctionCorrectionAllowed = mPhotometryGlobalResult.SecondOrderExtinctionCorrectionAllowed AndAlso CheckPresenceOfB_and_VforAllCompStars(mIDCard)

                    If mPhotometryGlobalResult.SecondOrderExtinctionCorrectionAllowed Then
                        mIDCard.TargetStar.BmV = mIDCard.TargetStarBmV
                    End If

                    If Not PerformMagCalculationsOnTargetStar(mIDCard) Then Continue For

                    mDiscoverVariables_Measurement.Mag = mIDCard.TargetStar.PhotometryResults(0).MagMeas
                    mDiscoverVariables_Measurement.MagError = mIDCard.TargetStar.PhotometryResults(0).MagError
                    mSucceededMeasurements.Add(mDiscoverVariables_Measurement)
                Catch ex As Exception
                End Try
            Next
            DiscoverVariables_MeasurementsList = mSucceededMeasurements

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A zero B or V counts as missing. Disabled stars are ignored, and the check star must have
    ''' both values. Exceptions give False, which turns the second-order correction off.
    ''' </summary>
    Private Function CheckPresenceOfB_and_VforAllCompStars(mTargetStar As IDCard) As Boolean
        Try
            For Each mref In mTargetStar.ListOfRefStars
                If mref.Disabled Then Continue For
                If mref.B = 0.0 OrElse mref.V = 0.0 Then
                    Return False
                End If
            Next
            For Each mComp In mTargetStar.ListOfCompStars
                If mComp.Disabled Then Continue For
                If mComp.B = 0.0 OrElse mComp.V = 0.0 Then
                    Return False
                End If
            Next
            Return mTargetStar.CheckStar.B <> 0.0 AndAlso mTargetStar.CheckStar.V <> 0.0
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fresh empty photometry lists for every star on the card, so magnitudes from an earlier
    ''' aperture pass or file are not mixed in.
    ''' </summary>
    Private Sub InitMagnitudeResults(mTargetStar As IDCard)
        mTargetStar.TargetStar.PhotometryResults = New List(Of APR.PhotometryResult)
        mTargetStar.CheckStar.PhotometryResults = New List(Of APR.PhotometryResult)
        For Each mRefStar In mTargetStar.ListOfRefStars
            mRefStar.PhotometryResults = New List(Of APR.PhotometryResult)
        Next
        For Each mCompStar In mTargetStar.ListOfCompStars
            mCompStar.PhotometryResults = New List(Of APR.PhotometryResult)
        Next
    End Sub

    ''' <summary>
    ''' Computes the card's global zero point first, then magnitudes for the target, each reference
    ''' star, the check star and each comparison star. Every one of these uses BaseMag and
    ''' ZeroPointError from the target's first aperture result. A reference or check failure fails
    ''' the card, comparison failures are ignored, and in discovery mode only the target is
    ''' processed.
    ''' </summary>
    Private Function PerformMagCalculationsOnTargetStar(mTargetStar As IDCard, Optional SilentMode As Boolean = False) As Boolean
        Try
            WaitCursor(True)

            MyAPR.ErrorMessage = ""
            If Not MyAPR.GlobalMasterSNRandZeroPointError(mTargetStar, mPhotometryGlobalResult) Then
                If MyAPR.ErrorMessage.Contains("aborted by user") Then
                    If SilentMode = False Then PhotometryBGW.ReportProgress(PhotometryForm.PhotometryRecipient.Status_TB, ShortFileName & ": Aborted by user")
                    Logger.Log(Logger.LogType.ProgressM, ShortFileName & ": photometry aborted by user")
                Else
                    If Not MyAPR.ErrorMessage = "" Then Logger.Log(Logger.LogType.ErrorM, ShortFileName & ": " & MyAPR.ErrorMessage)
                End If
                WaitCursor(False)
                Return False
            End If

            ' Outside discovery mode, a target failure that is not an abort does not stop the
            ' method: the stars below are still processed and the card can still succeed.
            If Not MyAPR.MagValuesForStar(mTargetStar.TargetStar, mPhotometryGlobalResult, mTargetStar.TargetStar.ApertureResults(0).BaseMag, mTargetStar.TargetStar.ApertureResults(0).ZeroPointError) Then
                If MyAPR.ErrorMessage.Contains("Aborted by user") Then
                    If SilentMode = False Then PhotometryBGW.ReportProgress(PhotometryForm.PhotometryRecipient.Status_TB, ShortFileName & ": Aborted by user")
                    Logger.Log(Logger.LogType.ProgressM, ShortFileName & ": photometry aborted by user")
                Else
                    If mFitsFile.PhotometryMode = FitsFile.ePhotometryMode.DiscoverVariables Then
                        Return False
                    End If
                End If
            End If
            If mFitsFile.PhotometryMode = FitsFile.ePhotometryMode.DiscoverVariables Then Return True

            For Each mRefStar In mTargetStar.ListOfRefStars
                If Not MyAPR.MagValuesForStar(mRefStar, mPhotometryGlobalResult, mTargetStar.TargetStar.ApertureResults(0).BaseMag, mTargetStar.TargetStar.ApertureResults(0).ZeroPointError) Then
                    WaitCursor(False)
                    Return False
                End If

            Next

            If Not MyAPR.MagValuesForStar(mTargetStar.CheckStar, mPhotometryGlobalResult, mTargetStar.TargetStar.ApertureResults(0).BaseMag, mTargetStar.TargetStar.ApertureResults(0).ZeroPointError) Then
                WaitCursor(False)
                Return False
            End If

            For Each mCompStar In mTargetStar.ListOfCompStars
                If Not MyAPR.MagValuesForStar(mCompStar, mPhotometryGlobalResult, mTargetStar.TargetStar.ApertureResults(0).BaseMag, mTargetStar.TargetStar.ApertureResults(0).ZeroPointError) Then
                End If
            Next

            WaitCursor(False)
            Return True
        Catch ex As Exception
            If ex.Message.Contains("aborted by user") Then
                If SilentMode = False Then PhotometryBGW.ReportProgress(PhotometryForm.PhotometryRecipient.Status_TB, ShortFileName & ": Aborted by user")
                Logger.Log(Logger.LogType.ProgressM, ShortFileName & ": photometry aborted by user")
            Else
                Logger.Log(Logger.LogType.ErrorM, "Unexpected error in PerformMagCalculationsOnTargetStar: " & ex.Message)
            End If
            WaitCursor(False)
            Return False
        End Try
    End Function


    Private Function FindHomogeneousPhotometryDonorStar(mIDCard As IDCard) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Publishes each card's results. Outside batch mode, a deep copy of the card with the global
    ''' result and ring-set settings goes to the UI through ReportProgress. Cards are offered to the
    ''' report engine under the shared lock. StarApertureVal is -1 for the single pass and the
    ''' current radius when called from Step8.
    ''' </summary>
    Private Function Step7(PM As PersistentMemory, StarApertureVal As Double, Optional SilentMode As Boolean = False) As Boolean
        Try
            If Step8Needed Then Return True

            ' Reset before the discovery branch as well, though only the card loop below reads it.
            AllTargetStarsFailing = True

            If mFitsFile.PhotometryMode = FitsFile.ePhotometryMode.DiscoverVariables Then
                Return Step7_DiscoverVariables(PM)
            End If

            For Each mIDCard As IDCard In mListOfMatchingIDCards
                ' The class-wide lock keeps report additions from different instances from
                ' interleaving; Return and Continue For inside it release the lock.
                SyncLock mReportGeneratorLock
                    If UserAborted Then Return False

                    If Not BatchMode Then
                        ' Only cards with magnitudes, or whose target was kept as fainter-than,
                        ' are sent to the light-curve UI.
                        If mIDCard.TargetStar.PhotometryResults.Count > 0 OrElse
                           (mIDCard.TargetStar.ApertureResults.Count > 0 AndAlso
                            IsSomething(mIDCard.TargetStar.ApertureResults(0)) AndAlso
                            mIDCard.TargetStar.ApertureResults(0).FainterThan) Then
                            Dim LightCurveBrokerItem As New LightCurveBroker.LightCurveBrokerItem
                            DeepCopyIDCard(mIDCard, LightCurveBrokerItem.TargetStar)
                            LightCurveBrokerItem.GlobalResult = mPhotometryGlobalResult
                            LightCurveBrokerItem.ApertureRingset = New LightCurveBroker.ApRingset
                            With LightCurveBrokerItem.ApertureRingset
                                .AperturePixels = StarApertureVal
                                .GapPixels = PM.MainLevel.ApertureRings_Gap
                                .AnnulusPixels = PM.MainLevel.ApertureRings_Annulus
                                .ApertureMinPixels = PM.MainLevel.MultipleRingsetsFromPixels
                                .ApertureMaxPixels = PM.MainLevel.MultipleRingsetsToPixels
                                .ApertureStepSize = PM.MainLevel.MultipleRingsetsStepSize
                                .FWHMFactor = PM.MainLevel.StarApertureFWHMfactor
                                .UseMultipleRingsets = PM.MainLevel.MultipleRingsetsEnabled
                                .FWHMEnabled = PM.MainLevel.StarApertureFWHM_RBChecked
                            End With
                            ' With a single ring set, the -1 from the single pass is replaced by
                            ' the configured aperture radius.
                            If Not PM.MainLevel.MultipleRingsetsEnabled Then LightCurveBrokerItem.ApertureRingset.AperturePixels = PM.MainLevel.ApertureRings_Aperture
                            If Not BatchMode Then PhotometryBGW.ReportProgress(PhotometryForm.PhotometryRecipient.LCBroker, LightCurveBrokerItem) ' send LightCurveBrokerItem to LightCurveImusPanel
                        End If
                    End If

                    'report to mReportingEngine in a safe way
                    If mIDCard.TargetStar.PhotometryResults.Count > 0 AndAlso Not ReportGenerator.AddToReport(mIDCard, mPhotometryGlobalResult, StarApertureVal, PM, True) Then
                        ' AddToReport ran because photometry results exist and refused the card;
                        ' the card is skipped and AllTargetStarsFailing is left as it was.
                        Continue For
                    ElseIf mIDCard.TargetStar.ApertureResults.Count > 0 AndAlso IsSomething(mIDCard.TargetStar.ApertureResults(0)) AndAlso mIDCard.TargetStar.ApertureResults(0).FainterThan Then
                        'If a star is fainter than lim mag, MinIC is set to Double.Maxvalue -> After normalization, all fainter than measurements will end at value 1.0 (only when the measurement is the faintest measurement for the night to report)
                        If Not ReportGenerator.AddToReport(mIDCard, mPhotometryGlobalResult, StarApertureVal, PM, True) Then
                            Continue For
                        Else
                            AllTargetStarsFailing = False
                        End If
                    Else
                        ' Reached when neither test above holds, which covers both a card
                        ' AddToReport accepted and a card with nothing to report.
                        AllTargetStarsFailing = False 'Determine not at file level most meas not reported in sum file, but at target star level
                    End If
                End SyncLock
            Next

            If AllTargetStarsFailing Then
                Return False
            End If

            Return True
        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "Unexpected error in Step7: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends each surviving discovery measurement to the UI with one ReportProgress call per star.
    ''' In batch mode nothing is sent, and the step still succeeds.
    ''' </summary>
    Private Function Step7_DiscoverVariables(PM As PersistentMemory) As Boolean
        Try
            For Each mDiscoverVariables_Measurement In DiscoverVariables_MeasurementsList
                If Not BatchMode Then PhotometryBGW.ReportProgress(PhotometryForm.PhotometryRecipient.DVBroker, mDiscoverVariables_Measurement)
            Next

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs Steps 5 to 7 once per aperture radius from MultipleRingsetsFromPixels to
    ''' MultipleRingsetsToPixels, writing each radius into PM.MainLevel.ApertureRings_Aperture
    ''' before the pass. Example: from 4 to 8 with step 2 gives passes at 4, 6 and 8, each reported
    ''' with its own radius. The first failed pass stops the loop.
    ''' </summary>
    Private Function Step8(PM As PersistentMemory, Optional SilentMode As Boolean = False) As Boolean
        ' The user's radius is saved first because every pass overwrites the PM setting. The
        ' Finally block restores it on every exit, including the early Return False inside the
        ' loop.
        Dim initialDefaultStarApertureRadius As Double = PM.MainLevel.ApertureRings_Aperture
        Try
            If UserAborted Then Return False
            If Not Step8Needed Then Return True

            WaitCursor(True)

            ' Cleared before the loop; otherwise Steps 5 to 7 would keep returning True without
            ' doing any work.
            Step8Needed = False
            Dim StartApertureRadius As Double = PM.MainLevel.MultipleRingsetsFromPixels
            Dim EndApertureRadius As Double = PM.MainLevel.MultipleRingsetsToPixels
            Dim Stepsize As Double = PM.MainLevel.MultipleRingsetsStepSize


            For StarApertureVal As Double = StartApertureRadius To EndApertureRadius Step Stepsize
                PM.MainLevel.ApertureRings_Aperture = StarApertureVal

                ' The class-wide lock lets only one pass run at a time across all instances; Step7
                ' takes the report lock inside it.
                SyncLock mStep8Lock
                    If Not Step5(PM, SilentMode) Then Return False
                    If Not Step6(PM, SilentMode) Then Return False
                    If Not Step7(PM, StarApertureVal, SilentMode) Then Return False
                End SyncLock

            Next

            PM.MainLevel.ApertureRings_Aperture = initialDefaultStarApertureRadius

            Return True
        Catch ex As Exception
            WaitCursor(False)
            PM.MainLevel.ApertureRings_Aperture = initialDefaultStarApertureRadius
            Return False
        Finally
            PM.MainLevel.ApertureRings_Aperture = initialDefaultStarApertureRadius
        End Try
    End Function


End Class
