Option Compare Text
Imports System.ComponentModel
Imports System.IO
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Accord.Statistics.Filters
Imports AutoUpdaterDotNET
Imports Microsoft.Office.Interop.Excel ' Add COM > Microsoft Excel 16.0 Object Library reference: this assembly provides the .NET wrapper to Excel.
Imports MsgPack.Serialization
''' <summary>
''' Option Compare Text applies to this whole file. Every String "=" and "&lt;&gt;" here therefore
''' ignores case, including the matching on target name, save folder, filter and star type. String
''' methods such as Contains do not follow this setting.
''' </summary>
Public Class ReportingEngine

    ' Reporting Engine. This object contains one or more reports. Each report contains one or more Report Lines.

    Public Enum eReportType
        AAVSO = 0
        ZALVONOR = 1
        Excel = 2
        CSV = 3
    End Enum

    ''' <summary>
    ''' Stored in ReportGlobalInfo.JDType, which is written to the memory file, so changing these
    ''' members affects saved files.
    ''' </summary>
    Public Enum eJDType
        JD = 0
        HJD = 1
        BJD = 2
    End Enum

    ''' <summary>
    ''' Holds every report across all targets, apertures and save folders.
    ''' WriteReportingMemoryToFile filters them by SaveFolder.
    ''' </summary>
    Public mListOfAllReports As New List(Of TargetStarReport)

    Private Logger As Logger

    Public Sub New(mLogger As Logger)
        Logger = mLogger

        ' Initialize the Multi-Ringset Optimal Aperture Radius Data Set.
        mMR_OptimalApertureRadius.CheckMinRefResults.Clear()
        mMR_OptimalApertureRadius.CompMinRefResults.Clear()
        mMR_OptimalApertureRadius.RefMinRefResults.Clear()
        mMR_OptimalApertureRadius.CompMinCheckResults.Clear()
    End Sub

    ''' <summary>
    ''' Clears only the report list and replaces the logger. The aperture-radius lists and results
    ''' are kept.
    ''' </summary>
    Public Function Init(mLogger As Logger)
        Try
            Logger = mLogger
            mListOfAllReports.Clear()
        Catch ex As Exception
            mListOfAllReports = New List(Of TargetStarReport)
        End Try
    End Function

    ''' <summary>
    ''' Appends one ReportLineInfo (one FITS image) to the report for this target and aperture. On
    ''' first use it creates the report and its global info. Returns False on any unhandled
    ''' exception.
    ''' </summary>
    Public Function AddToReport(mTargetStar As IDCard, mPhotometryGlobalResult As APR.PhotometryGlobalResult, StarApertureVal As Double, PM As PersistentMemory, Optional SkipReportFilesCreation As Boolean = True) As Boolean
        ' This function adds a record to the report memory listing 1 target star
        Try
            Base.WaitCursor(True)

            ' Obtain an empty record associated with this Target Star in the report, to be filled in with more detail.
            Dim mCurReport As TargetStarReport = GetTargetStarReport(mTargetStar.TargetName, StarApertureVal)
            ' Global info, chart stars and observer data are captured only when the report is
            ' created. Later calls for the same target reuse them and refresh only AAVSOComment.
            If IsNothing(mCurReport) Then
                mCurReport = New TargetStarReport()
                mCurReport.TargetName = mTargetStar.TargetName
                mCurReport.mGlobalReportInfo.SaveFolder = mPhotometryGlobalResult.SaveFolder
                AddGlobalInfoToReport(mCurReport.mGlobalReportInfo, mTargetStar, mPhotometryGlobalResult, PM)
                ' The report is added to memory before its first line is built. If a later step
                ' throws, the report stays in memory without this line.
                mListOfAllReports.Add(mCurReport)
            End If
            mCurReport.mGlobalReportInfo.AAVSOComment = PM.MainLevel.AAVSOComment

            ' Add the physical line
            Dim mRL As New ReportLineInfo
            mRL.FitsFileName = mPhotometryGlobalResult.FitsFileName
            mRL.JDMidExp = mPhotometryGlobalResult.JDMidExp
            ' HJDMidExp is filled only for HJD reports and otherwise keeps its default of 0.
            ' BJDMidExp is not set here.
            If mCurReport.mGlobalReportInfo.JDType = eJDType.HJD Then
                mRL.HJDMidExp = mPhotometryGlobalResult.JDMidExp + Base.helio_correction(mPhotometryGlobalResult.JDMidExp, mTargetStar.TargetStar.RAd, mTargetStar.TargetStar.DEd)
            ElseIf mCurReport.mGlobalReportInfo.JDType = eJDType.BJD Then
            End If
            ' If the first photometry result cannot be read, the target magnitude fields keep
            ' their default of 0 and the line is still added.
            Try
                mRL.TargetMag = mTargetStar.TargetStar.PhotometryResults(0).MagMeas
                mRL.TargetInstrMag = mTargetStar.TargetStar.PhotometryResults(0).InstrMag
                mRL.TargetMagError = mTargetStar.TargetStar.PhotometryResults(0).MagError
                mRL.TargetTrfMag = Double.NaN
            Catch ex As Exception

            End Try
            ' The aperture result is read without a local guard. A target without one ends the
            ' whole call with False.
            mRL.TargetPosX = mTargetStar.TargetStar.ApertureResults(0).X
            mRL.TargetPosY = mTargetStar.TargetStar.ApertureResults(0).Y
            mRL.TargetSNR = mTargetStar.TargetStar.ApertureResults(0).SNR
            mRL.NOK = mTargetStar.TargetStar.ApertureResults(0).NOK
            mRL.FainterThan = mTargetStar.TargetStar.ApertureResults(0).FainterThan

            mRL.ExpTime = mPhotometryGlobalResult.ExpTime

            Dim ColorBandFilter As String = ColorBandFilterFromFILTERkeyword(PM, mPhotometryGlobalResult.Filter)
            mRL.Filter = ColorBandFilter

            ' Flatness ends up holding the value from the last ref star whose aperture result
            ' could be read. NaN is stored only if none could be read.
            Dim FlatnessOK As Boolean = False
            Dim Flatness As Double
            For Each mStar In mTargetStar.ListOfRefStars
                ' create this ref star's name and add it to the name list.
                Dim ReportName As String
                Dim ID As String

                Base.ExtractPhotometricCatalogAndID(mStar, ReportName, ID)
                ' Names are stored as "<catalog> <converted ID>". Comps and the check star are
                ' built the same way, so names line up across report lines.
                ID = ReportName + " " + Base.UCAC4IdConverter(ID)

                mRL.RefsNames.Add(ID)

                ' Add Flatness
                Try
                    Flatness = mStar.ApertureResults(0).Flatness
                    FlatnessOK = True
                Catch ex As Exception

                End Try

                Try
                    mRL.RefsMag.Add(mStar.PhotometryResults(0).MagMeas)
                    mRL.RefsMagError.Add(mStar.PhotometryResults(0).MagError)
                    mRL.RefsInstrMag.Add(mStar.PhotometryResults(0).InstrMag)
                    ' Transformed magnitudes start as NaN; this method never sets them.
                    mRL.RefsTrfMag.Add(Double.NaN)
                    mRL.RefsIntensity.Add(mStar.ApertureResults(0).Intensity)
                Catch ex As Exception
                    ' Keep the value lists aligned with RefsNames when a result is missing.
                    PadWithNaN(mRL.RefsNames.Count, mRL.RefsMag, mRL.RefsMagError, mRL.RefsInstrMag, mRL.RefsTrfMag, mRL.RefsIntensity)
                End Try
            Next

            Try
                For Each mStar In mTargetStar.ListOfCompStars
                    Try
                        Dim ReportName As String
                        Dim ID As String
                        Base.ExtractPhotometricCatalogAndID(mStar, ReportName, ID)
                        ID = ReportName + " " + Base.UCAC4IdConverter(ID)

                        mRL.CompsNames.Add(ID)
                        Try
                            mRL.CompsMag.Add(mStar.PhotometryResults(0).MagMeas)
                            mRL.CompsMagError.Add(mStar.PhotometryResults(0).MagError)
                            mRL.CompsInstrMag.Add(mStar.PhotometryResults(0).InstrMag)
                            mRL.CompsTrfMag.Add(Double.NaN)
                            mRL.CompsIntensity.Add(mStar.ApertureResults(0).Intensity)
                        Catch ex As Exception
                            ' Keep the value lists aligned with CompsNames when a result is missing.
                            PadWithNaN(mRL.CompsNames.Count, mRL.CompsMag, mRL.CompsMagError, mRL.CompsInstrMag, mRL.CompsTrfMag, mRL.CompsIntensity)
                        End Try
                    Catch ex As Exception

                    End Try
                Next
            Catch ex As Exception
                ' There maybe no Comp Stars (Sep2025)
            End Try

            Dim CheckName As String = Nothing
            Dim mID As String = Nothing
            Base.ExtractPhotometricCatalogAndID(mTargetStar.CheckStar, CheckName, mID)
            mID = CheckName + " " + Base.UCAC4IdConverter(mID)
            mRL.CheckName = mID
            Try
                mRL.CheckMag = mTargetStar.CheckStar.PhotometryResults(0).MagMeas
                mRL.CheckMagError = mTargetStar.CheckStar.PhotometryResults(0).MagError
                mRL.CheckInstrMag = mTargetStar.CheckStar.PhotometryResults(0).InstrMag
                mRL.CheckTrfMag = Double.NaN
                mRL.CheckIntensity = mTargetStar.CheckStar.ApertureResults(0).Intensity
            Catch ex As Exception

            End Try
            mRL.CheckFilterMags = mTargetStar.CheckStar ' mRL.CheckFilterMags contains the entire Photometric Star that holds the Check Star mags in all 5 filters.

            ' Add the rest of the Global Info here
            mRL.Airmass = mPhotometryGlobalResult.Airmass
            mRL.MasterSNR = mTargetStar.TargetStar.ApertureResults(0).MasterSNR
            mRL.ZeroPointError = mTargetStar.TargetStar.ApertureResults(0).ZeroPointError
            mRL.FWHM = mTargetStar.TargetStar.ApertureResults(0).FWHM
            If FlatnessOK Then mRL.Flatness = Flatness Else mRL.Flatness = Double.NaN

            mRL.LimMag = mPhotometryGlobalResult.LimMag
            mRL.SkyBrightness = mPhotometryGlobalResult.SkyBrightness

            mRL.AAVSOChartID = mTargetStar.ChartID
            mRL.Failed = False

            mCurReport.mReportLines.Add(mRL)
            Base.WaitCursor(False)

            Return True

        Catch ex As Exception
            Base.WaitCursor(False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Maps the FITS FILTER keyword to a band name through Base.FilterMapping. A Clear filter is
    ''' reported as CV or CR depending on FilterMapping_Clear_CB. Exceptions are rethrown to
    ''' AddToReport, which then returns False.
    ''' </summary>
    Private Function ColorBandFilterFromFILTERkeyword(PM As PersistentMemory, FILTERkeyword As String) As String
        Try
            ' Get the Color Band Filter name from the FILTER keyword.

            ' This is the line used to map from the string in the FITS Header "FILTER = <XXX>" to a generic name.
            Dim Filter As String = Base.FilterMapping(PM, FILTERkeyword.Trim) ' this string is one of: Clear, CV, CR, B, V, R, I, SU, SG, SR, SI, SZ, Unknown, False, Cancel

            If Filter.ToUpper = "CLEAR" Then
                If PM.PhotometryForm.FilterMapping_Clear_CB = "CV" Then Return "CV" Else Return "CR" ' Standardize the Bessell CLear Filter to whether it's a CV or CR
            ElseIf Filter = "Unknown" Then
                ' The function returns String, so this Boolean becomes the text "False".
                Return False
            Else
                Return Filter
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Copies values that stay constant for the whole run. Ref and comp stars are copied in
    ''' ListOfRefStars and ListOfCompStars order, the same order AddToReport uses for the per-line
    ''' lists, so RefStars(i) and RefsNames(i) describe the same star.
    ''' </summary>
    Private Sub AddGlobalInfoToReport(ByRef mGlobalReportInfo As ReportGlobalInfo, mTargetStar As IDCard, mPhotometryGlobalResult As APR.PhotometryGlobalResult, PM As PersistentMemory)
        mGlobalReportInfo.Observer.Name = mPhotometryGlobalResult.ObsName
        mGlobalReportInfo.Observer.AAVSOInitials = PM.MainLevel.AAVSOObsCode
        mGlobalReportInfo.Observer.Latitude = mPhotometryGlobalResult.ObsLatD
        mGlobalReportInfo.Observer.Longitude = mPhotometryGlobalResult.ObsLongD
        mGlobalReportInfo.Observer.Elevation = mPhotometryGlobalResult.ObsElev
        mGlobalReportInfo.Observer.ZALVONORFreeFields = PM.MainLevel.ZALVONORHeader
        mGlobalReportInfo.Observer.Notes = PM.MainLevel.Notes

        ' Get the Version of Phoranso
        mGlobalReportInfo.PhoransoVersion = "Phoranso " + Base.ConvertPhoransoProductVersionToAutoUpdaterVersion()

        ' Add the delimiter
        mGlobalReportInfo.Delimiter = ","

        ' Aperture and Gap
        If PM.MainLevel.StarApertureFWHM_RBChecked Then
            ' -1 marks an aperture that follows the FWHM factor instead of a fixed pixel radius.
            ' GetTargetStarReport treats a requested -1 as matching any aperture.
            mGlobalReportInfo.Aperture.Pixels = -1
        Else
            mGlobalReportInfo.Aperture.Pixels = PM.MainLevel.ApertureRings_Aperture
        End If
        mGlobalReportInfo.ApertureFWHMfactor = PM.MainLevel.StarApertureFWHMfactor
        mGlobalReportInfo.ImageScaleArcSecPix = mPhotometryGlobalResult.ArcsecPerPixel
        mGlobalReportInfo.Gap.Pixels = PM.MainLevel.ApertureRings_Gap
        mGlobalReportInfo.SkyAnnulus.Pixels = PM.MainLevel.ApertureRings_Annulus

        ' Angular sizes are pixels times the image scale. For example, 8 px at 1.5 arcsec/px gives
        ' 12 arcsec.
        mGlobalReportInfo.Aperture.ArcSec = mPhotometryGlobalResult.ArcsecPerPixel * mGlobalReportInfo.Aperture.Pixels
        mGlobalReportInfo.Gap.ArcSec = mPhotometryGlobalResult.ArcsecPerPixel * mGlobalReportInfo.Gap.Pixels
        mGlobalReportInfo.SkyAnnulus.ArcSec = mPhotometryGlobalResult.ArcsecPerPixel * mGlobalReportInfo.SkyAnnulus.Pixels

        ' Determine if we're looking at JD, HJD or BJD
        If PM.MainLevel.TimeJD Then
            mGlobalReportInfo.JDType = eJDType.JD
        ElseIf PM.MainLevel.TimeHJD Then
            mGlobalReportInfo.JDType = eJDType.HJD
        Else
            mGlobalReportInfo.JDType = eJDType.BJD
        End If

        ' Add the rest of the Global Stuff
        mGlobalReportInfo.RAd = mTargetStar.TargetStar.RAd
        mGlobalReportInfo.DEd = mTargetStar.TargetStar.DEd
        mGlobalReportInfo.LeapSecs = PM.MainLevel.LeapSecs

        ' Add details on the ref stars.
        mGlobalReportInfo.TargetStarDesignation = mTargetStar.TargetStar.ID
        mGlobalReportInfo.BayerSplitFile = mPhotometryGlobalResult.BayerSplitFile

        ' Add Chart Data
        Dim CatalogName As String
        ' CatalogName and mCatalogAndID are overwritten by each ExtractPhotometricCatalogAndID
        ' call. Each star reads them right after its own call.
        Dim mCatalogAndID As String = Nothing ' sometimes has the USNO - or UCAC4- precursor in it
        For i = 0 To mTargetStar.ListOfRefStars.Count - 1
            Dim RefStar As New cPhotometricStar
            Base.ExtractPhotometricCatalogAndID(mTargetStar.ListOfRefStars(i), CatalogName, mCatalogAndID)
            RefStar.PhotometricCatalogID = mCatalogAndID
            RefStar.PhotometricCatalogName = CatalogName
            RefStar.AAVSOLabel = mTargetStar.ListOfRefStars(i).Label
            RefStar.RAd = mTargetStar.ListOfRefStars(i).RAd
            RefStar.DEd = mTargetStar.ListOfRefStars(i).DEd
            RefStar.U = mTargetStar.ListOfRefStars(i).U
            RefStar.B = mTargetStar.ListOfRefStars(i).B
            RefStar.V = mTargetStar.ListOfRefStars(i).V
            RefStar.R = mTargetStar.ListOfRefStars(i).R
            RefStar.I = mTargetStar.ListOfRefStars(i).I
            RefStar.SU = mTargetStar.ListOfRefStars(i).SU
            RefStar.SG = mTargetStar.ListOfRefStars(i).SG
            RefStar.SR = mTargetStar.ListOfRefStars(i).SR
            RefStar.SI = mTargetStar.ListOfRefStars(i).SI
            RefStar.SZ = mTargetStar.ListOfRefStars(i).SZ

            mGlobalReportInfo.RefStars.Add(RefStar)
        Next

        For i = 0 To mTargetStar.ListOfCompStars.Count - 1
            Dim CompStar As New cPhotometricStar
            Base.ExtractPhotometricCatalogAndID(mTargetStar.ListOfCompStars(i), CatalogName, mCatalogAndID)
            CompStar.PhotometricCatalogID = mCatalogAndID
            CompStar.PhotometricCatalogName = CatalogName
            CompStar.AAVSOLabel = mTargetStar.ListOfCompStars(i).Label
            CompStar.RAd = mTargetStar.ListOfCompStars(i).RAd
            CompStar.DEd = mTargetStar.ListOfCompStars(i).DEd
            CompStar.U = mTargetStar.ListOfCompStars(i).U
            CompStar.B = mTargetStar.ListOfCompStars(i).B
            CompStar.V = mTargetStar.ListOfCompStars(i).V
            CompStar.R = mTargetStar.ListOfCompStars(i).R
            CompStar.I = mTargetStar.ListOfCompStars(i).I
            CompStar.SU = mTargetStar.ListOfCompStars(i).SU
            CompStar.SG = mTargetStar.ListOfCompStars(i).SG
            CompStar.SR = mTargetStar.ListOfCompStars(i).SR
            CompStar.SI = mTargetStar.ListOfCompStars(i).SI
            CompStar.SZ = mTargetStar.ListOfCompStars(i).SZ

            mGlobalReportInfo.CompStars.Add(CompStar)
        Next

        Base.ExtractPhotometricCatalogAndID(mTargetStar.CheckStar, CatalogName, mCatalogAndID)
        mGlobalReportInfo.CheckStar.PhotometricCatalogID = mCatalogAndID
        mGlobalReportInfo.CheckStar.PhotometricCatalogName = CatalogName
        mGlobalReportInfo.CheckStar.AAVSOLabel = mTargetStar.CheckStar.Label
        mGlobalReportInfo.CheckStar.RAd = mTargetStar.CheckStar.RAd
        mGlobalReportInfo.CheckStar.DEd = mTargetStar.CheckStar.DEd
        mGlobalReportInfo.CheckStar.U = mTargetStar.CheckStar.U
        mGlobalReportInfo.CheckStar.B = mTargetStar.CheckStar.B
        mGlobalReportInfo.CheckStar.V = mTargetStar.CheckStar.V
        mGlobalReportInfo.CheckStar.R = mTargetStar.CheckStar.R
        mGlobalReportInfo.CheckStar.I = mTargetStar.CheckStar.I
        mGlobalReportInfo.CheckStar.SU = mTargetStar.CheckStar.SU
        mGlobalReportInfo.CheckStar.SG = mTargetStar.CheckStar.SG
        mGlobalReportInfo.CheckStar.SR = mTargetStar.CheckStar.SR
        mGlobalReportInfo.CheckStar.SI = mTargetStar.CheckStar.SI
        mGlobalReportInfo.CheckStar.SZ = mTargetStar.CheckStar.SZ

        ' Add Mag Range
        mGlobalReportInfo.MagRange = mTargetStar.MaxMag + " - " + mTargetStar.MinMag
        ' Add Period
        mGlobalReportInfo.Period = mTargetStar.Period.ToString
        ' Add VarType
        mGlobalReportInfo.VarType = mTargetStar.VariabilityType
    End Sub

    ''' <summary>
    ''' Reports are keyed by target name plus Aperture.Pixels. A StarApertureVal of -1 matches the
    ''' first report with that name, whatever its aperture. The save folder is not part of the key.
    ''' </summary>
    Private Function GetTargetStarReport(TargetName As String, StarApertureVal As Double) As TargetStarReport
        ' This function returns the report in the Reporting Memory given the target name

        For Each item In mListOfAllReports
            If StarApertureVal = -1 Then
                If item.TargetName = TargetName Then Return item
            Else
                If item.TargetName = TargetName AndAlso item.mGlobalReportInfo.Aperture.Pixels = StarApertureVal Then Return item
            End If
        Next

        ' If we ever get here then the target star name was not found in the report memory
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds one report type for one target report. Transformed magnitudes are recomputed on each
    ''' call until TransformedMagsCalculated is True. Each type then writes a plain file and, when
    ''' that flag is True, a TransCorr file. Returns False if any of them failed.
    ''' </summary>
    Public Function GenerateReport(mStarReport As TargetStarReport, mReportType As eReportType, mGlobalVars As PhotometryForm.VariablesToBePassedToCreateReportsBGW, mCreateReportsBGW As BackgroundWorker, e As System.ComponentModel.DoWorkEventArgs, Optional NbrReports As Integer = 0) As Boolean
        ' This calls the different report types.

        Try
            Dim FailedAtLeastOnce As Boolean = False 'If a single report fails, that doesn't mean the rest of them will. Still, remember that at least 1 failed

            ' First compute the Transformed Mags portion of the Report.
            If Not mStarReport.mGlobalReportInfo.TransformedMagsCalculated Then
                Dim mTCC As New TransformationCoefficients.ColorSequence
                Dim errMsg As String = ""
                ' BuildColorSequence's result becomes the flag directly. If an error message comes
                ' back, ComputeTransformedMags is skipped and the flag stays as returned.
                mStarReport.mGlobalReportInfo.TransformedMagsCalculated = mTCC.BuildColorSequence(mStarReport, mGlobalVars, errMsg)
                ' Manage an error mesage if there is an error
                If errMsg <> "" Then
                    ' This condition could be either due to an Error or a Warning. Transformed Report Errors are of the form "Transformation Corrections..."
                    If errMsg.Contains("Transformation Corrections") Then
                        ' Create a Logging message but Don't populate the error box
                        Select Case mReportType
                            Case eReportType.AAVSO
                                Logger.Log(PhotoRT.Logger.LogType.ProgressM, "  > AAVSO TransCorr report creation failed: " & errMsg, Nothing)
                            Case eReportType.ZALVONOR
                                Logger.Log(PhotoRT.Logger.LogType.ProgressM, "  > ZALVONOR TransCorr report creation failed: " & errMsg, Nothing)
                            Case eReportType.CSV
                                Logger.Log(PhotoRT.Logger.LogType.ProgressM, "  > CSV TransCorr report creation failed: " & errMsg, Nothing)
                            Case eReportType.Excel
                                Logger.Log(PhotoRT.Logger.LogType.ProgressM, "  > Excel TransCorr report creation failed: " & errMsg, Nothing)
                        End Select
                    Else ' These reports could represent any part of the report not just limited to Transformation Corrections
                        Logger.Log(PhotoRT.Logger.LogType.ErrorM, errMsg, Nothing)
                    End If

                    If Not mGlobalVars.BatchMode AndAlso Not errMsg.Contains("Transformation Corrections") Then
                        MsgBox(errMsg, MsgBoxStyle.Critical, "Phoranso " + Base.ConvertPhoransoProductVersionToAutoUpdaterVersion())
                    End If
                Else
                    ' AndAlso skips ComputeTransformedMags when BuildColorSequence returned False.
                    mStarReport.mGlobalReportInfo.TransformedMagsCalculated = mStarReport.mGlobalReportInfo.TransformedMagsCalculated AndAlso mTCC.ComputeTransformedMags(mStarReport, mGlobalVars, mCreateReportsBGW, e)
                End If
            End If

            ' Create the report
            Select Case mReportType
                Case eReportType.AAVSO
                    Dim mAAVSOReport As New AAVSOReport
                    If Not mAAVSOReport.GenerateReport(mStarReport, "AAVSO", Logger, mGlobalVars, mCreateReportsBGW, e, 0) Then
                        FailedAtLeastOnce = True
                    Else
                        Logger.Log(PhotoRT.Logger.LogType.ProgressM, "  > AAVSO report created", Nothing)
                    End If

                    If mStarReport.mGlobalReportInfo.TransformedMagsCalculated Then
                        If Not mAAVSOReport.GenerateReport(mStarReport, "AAVSO TransCorr", Logger, mGlobalVars, mCreateReportsBGW, e, 0) Then
                            FailedAtLeastOnce = True
                        Else
                            Logger.Log(PhotoRT.Logger.LogType.ProgressM, "  > AAVSO TransCorr report created", Nothing)
                        End If
                    End If

                Case eReportType.ZALVONOR
                    Dim mZALVONORReport As New ZALVONORReport
                    ' Only the ZALVONOR report receives NbrReports; the other types get 0.
                    If Not mZALVONORReport.GenerateReport(mStarReport, "ZALVONOR", Logger, mGlobalVars, mCreateReportsBGW, e, NbrReports) Then
                        FailedAtLeastOnce = True
                    Else
                        Logger.Log(PhotoRT.Logger.LogType.ProgressM, "  > ZALVONOR report created", Nothing)
                    End If

                    If mStarReport.mGlobalReportInfo.TransformedMagsCalculated Then
                        If Not mZALVONORReport.GenerateReport(mStarReport, "ZALVONOR TransCorr", Logger, mGlobalVars, mCreateReportsBGW, e, NbrReports) Then
                            FailedAtLeastOnce = True
                        Else
                            Logger.Log(PhotoRT.Logger.LogType.ProgressM, "  > ZALVONOR TransCorr report created", Nothing)
                        End If
                    End If

                Case eReportType.CSV
                    Dim mCSVReport As New CSVReport
                    If Not mCSVReport.GenerateReport(mStarReport, "CSV", Logger, mGlobalVars, mCreateReportsBGW, e, 0) Then
                        FailedAtLeastOnce = True
                    Else
                        Logger.Log(PhotoRT.Logger.LogType.ProgressM, "  > CSV report created", Nothing)
                    End If

                    If mStarReport.mGlobalReportInfo.TransformedMagsCalculated Then
                        If Not mCSVReport.GenerateReport(mStarReport, "CSV TransCorr", Logger, mGlobalVars, mCreateReportsBGW, e, 0) Then
                            FailedAtLeastOnce = True
                        Else
                            Logger.Log(PhotoRT.Logger.LogType.ProgressM, "  > CSV TransCorr report created", Nothing)
                        End If
                    End If

                Case eReportType.Excel
                    ' Without Excel the step counts as failed, but the method still returns
                    ' normally.
                    If Not Base.IsExcelInstalled() Then
                        Logger.Log(PhotoRT.Logger.LogType.ErrorM, "  > Cannot create Excel report. Install Microsoft Office first", Nothing)
                        FailedAtLeastOnce = True
                        Exit Select
                    End If

                    Dim mExcelReport As New ExcelReport
                    ' The window handle is taken before generation, so the Excel process can be
                    ' ended afterwards even if both reports fail.
                    Dim hWnd As IntPtr = mExcelReport.ExcelApp.Hwnd 'This handle will be used to project a process if need be at the end of the report creation
                    mCreateReportsBGW.ReportProgress(PhotometryForm.CreateReportsRecipient.Status_TB, "  > Excel report creation started ...")
                    Logger.Log(PhotoRT.Logger.LogType.ProgressM, "  > Excel report creation started ...", Nothing)
                    If Not mExcelReport.GenerateReport(mStarReport,
                                                       "Excel",
                                                       Logger,
                                                       mGlobalVars,
                                                       mCreateReportsBGW,
                                                       e,
                                                       0) Then
                        FailedAtLeastOnce = True
                    Else
                        Logger.Log(PhotoRT.Logger.LogType.ProgressM, "  > Excel report created", Nothing)
                    End If

                    If mStarReport.mGlobalReportInfo.TransformedMagsCalculated Then
                        mCreateReportsBGW.ReportProgress(PhotometryForm.CreateReportsRecipient.Status_TB, "  > Excel TC report creation started ...")
                        Logger.Log(PhotoRT.Logger.LogType.ProgressM, "  > Excel TransCorr report creation started ...", Nothing)
                        If Not mExcelReport.GenerateReport(mStarReport,
                                                           "Excel TransCorr",
                                                           Logger,
                                                           mGlobalVars,
                                                           mCreateReportsBGW,
                                                           e,
                                                           0) Then
                            FailedAtLeastOnce = True
                        Else
                            Logger.Log(PhotoRT.Logger.LogType.ProgressM, "  > Excel TransCorr report created", Nothing)
                        End If
                    End If

                    ' The same ExcelReport object writes both files, so the process is ended only
                    ' once both are done.
                    Base.KillProcessByHwnd(hWnd) 'If the process is still running (probably in there somewhere even if we have closed the excel windows) then terminate it now
            End Select

            Return Not FailedAtLeastOnce
        Catch ex As Exception
            Logger.Log(PhotoRT.Logger.LogType.ErrorM, "Unexpected error in GenerateReport: " & ex.Message, Nothing)

            Base.WaitCursor(False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' One scatter measurement: the star name, the aperture radius in pixels, and the robust stddev
    ''' of that star's difference series at that aperture.
    ''' </summary>
    Public Class ApertureStddevItem
        Public StarName As String
        Public Aperture_pix As Double
        Public Stddev As Double
    End Class

    ''' <summary>
    ''' Collects ApertureStddevItem entries across several aperture ring sets, with one list per
    ''' comparison kind. Init does not clear these lists, so they keep growing until the engine is
    ''' replaced.
    ''' </summary>
    Public Class MultiRingset_OptimalApertureRadius
        Public CheckMinRefResults As New List(Of ApertureStddevItem)
        Public CompMinRefResults As New List(Of ApertureStddevItem)
        Public RefMinRefResults As New List(Of ApertureStddevItem)
        Public CompMinCheckResults As New List(Of ApertureStddevItem)

        ''' <summary>
        ''' Returns (0, 0) when all four lists are empty. Enumerable.Min on Double returns NaN if
        ''' any value is NaN, so a NaN entry left by CalculateStdevS becomes the minimum.
        ''' </summary>
        Public Function GetMinMax() As Tuple(Of Double, Double)
            ' Get MinMax method to get the min stddev across all four list
            Dim AllStddevs = CheckMinRefResults.Select(Function(i) i.Stddev) _
                .Concat(CompMinRefResults.Select(Function(i) i.Stddev)) _
                .Concat(RefMinRefResults.Select(Function(i) i.Stddev)) _
                .Concat(CompMinCheckResults.Select(Function(i) i.Stddev))

            If Not AllStddevs.Any() Then Return Tuple.Create(0.0, 0.0)
            Dim min As Double = AllStddevs.Min()
            Dim max As Double = AllStddevs.Max()

            Return Tuple.Create(min, max)
        End Function

        Public Sub Normalize()
            ' NORMALIZE the CheckMinRefResults Results
            NormalizeList(CheckMinRefResults)

            ' NORMALIZE the CompMinRefResults Results
            NormalizeList(CompMinRefResults)

            ' NORMALIZE the RefMinRefResults Results
            NormalizeList(RefMinRefResults)

            ' NORMALIZE the CompMinCheckResults Results
            NormalizeList(CompMinCheckResults)
        End Sub

        ''' <summary>
        ''' Min-max scaling to 0..1. For example, 0.02, 0.03 and 0.05 become 0, 0.333 and 1. A list
        ''' of identical values all become 0. Non-finite values are not excluded here.
        ''' </summary>
        Private Sub NormalizeList_old(list As List(Of ApertureStddevItem))
            If list Is Nothing OrElse list.Count = 0 Then Return

            Dim minHFD = list.Min(Function(i) i.Stddev)
            Dim maxHFD = list.Max(Function(i) i.Stddev)
            Dim range = maxHFD - minHFD

            If range = 0 Then
                ' Avoid division by zero; set all to 0
                For Each item In list
                    item.Stddev = 0
                Next
            Else
                For Each item In list
                    item.Stddev = (item.Stddev - minHFD) / range
                Next
            End If
        End Sub

        ''' <summary>
        ''' Scales each star's entries by that star's smallest finite stddev, so its best aperture
        ''' becomes 1.0. For example, 0.02, 0.03 and 0.05 become 1.0, 1.5 and 2.5. NaN and infinite
        ''' entries keep their value. Running it again changes nothing, because each minimum is
        ''' already 1.
        ''' </summary>
        Private Sub NormalizeList(list As List(Of ApertureStddevItem))
            If list Is Nothing OrElse list.Count = 0 Then Return

            ' Grouping uses the default string equality, so it is exact and case-sensitive. The
            ' same star under two spellings is normalised as two stars.
            Dim groupedByStarName = list.GroupBy(Function(i) i.StarName)

            For Each group In groupedByStarName
                Dim groupList = group

                ' Exclude non-finite values from the calculation
                Dim validGroup = groupList.Where(Function(i) Not Double.IsNaN(i.Stddev) AndAlso Not Double.IsInfinity(i.Stddev)).ToList()

                If validGroup.Count = 0 Then Continue For

                Dim minStddev = validGroup.Min(Function(i) i.Stddev)

                ' Normalize only valid entries
                If minStddev > 0 Then
                    For Each item In validGroup
                        item.Stddev = item.Stddev / minStddev
                    Next
                End If
            Next
        End Sub


    End Class

    ''' <summary>
    ''' Shared by the PrepareReport and RemoveDoubleEntries steps and by the Aperture Radius report,
    ''' which reaches it through mGlobalVars.RepEngine.
    ''' </summary>
    Public mMR_OptimalApertureRadius As New MultiRingset_OptimalApertureRadius
    ''' <summary>
    ''' Stays NaN until OptimalApertureRadius_GenerateReport succeeds. It keeps its previous value
    ''' after a failed report.
    ''' </summary>
    Public MultipleRingset_OptimalApertureRadiusValue As Double = Double.NaN
    Public MultipleRingset_OptimalApertureRadiusSuccess As Boolean = False


    ''' <summary>
    ''' Adds one entry per comparison to the aperture lists for this report's aperture. Names and
    ''' the single- versus multi-ref decision come from mReportLines(0). An empty report therefore
    ''' throws at the first line and returns False with nothing added.
    ''' </summary>
    Public Function OptimalApertureRadius_PrepareReport(mStarReport As TargetStarReport, mGlobalVars As PhotometryForm.VariablesToBePassedToCreateReportsBGW) As Boolean
        Try
            Dim IsMultipleRefStars As Boolean = mStarReport.mReportLines(0).RefsMag.Count > 1

            ' Check Star
            Dim mCheckMR_OAR_Result As New ApertureStddevItem
            mCheckMR_OAR_Result.Aperture_pix = mStarReport.mGlobalReportInfo.Aperture.Pixels
            mCheckMR_OAR_Result.Stddev = Me.CalculateStdevS(mStarReport, "CheckMinRef", 0)
            Dim CatalogName As String = Nothing
            Dim ID As String = Nothing
            ' Unlike the report-line names, this ID is not passed through UCAC4IdConverter.
            ' GetUniqueItems and NormalizeList match on this string, so it must be built the same
            ' way on every call.
            Base.ExtractPhotometricCatalogAndID(mStarReport.mGlobalReportInfo.CheckStar, CatalogName, ID)
            ID = CatalogName & " " & ID
            mCheckMR_OAR_Result.StarName = ID
            mMR_OptimalApertureRadius.CheckMinRefResults.Add(mCheckMR_OAR_Result)

            ' Comp Stars
            Dim CompCounter As Integer = 0
            ' CompCounter indexes CompsNames of the first line. This relies on CompStars and
            ' CompsNames sharing the order of ListOfCompStars.
            For Each mComp In mStarReport.mGlobalReportInfo.CompStars
                Dim newCompMinRefResults As New ApertureStddevItem
                newCompMinRefResults.Aperture_pix = mStarReport.mGlobalReportInfo.Aperture.Pixels
                newCompMinRefResults.Stddev = Me.CalculateStdevS(mStarReport, "CompMinRef", CompCounter)
                newCompMinRefResults.StarName = mStarReport.mReportLines(0).CompsNames(CompCounter)
                mMR_OptimalApertureRadius.CompMinRefResults.Add(newCompMinRefResults)

                ' Add the Compx minus Check function
                Dim newCompMinCheck As New ApertureStddevItem
                newCompMinCheck.Aperture_pix = mStarReport.mGlobalReportInfo.Aperture.Pixels
                newCompMinCheck.Stddev = Me.CalculateStdevS(mStarReport, "CompMinCheck", CompCounter)
                newCompMinCheck.StarName = mStarReport.mReportLines(0).CompsNames(CompCounter)
                mMR_OptimalApertureRadius.CompMinCheckResults.Add(newCompMinCheck)

                CompCounter += 1
            Next

            ' Multiple Ref Stars
            Dim RefCounter As Integer = 0
            ' Comparing a ref against the other refs needs at least two refs, so single-ref
            ' reports add nothing here.
            If IsMultipleRefStars Then
                For Each mRef In mStarReport.mGlobalReportInfo.RefStars
                    Dim newRefMinRefResults As New ApertureStddevItem
                    newRefMinRefResults.Aperture_pix = mStarReport.mGlobalReportInfo.Aperture.Pixels
                    newRefMinRefResults.Stddev = Me.CalculateStdevS(mStarReport, "RefMinRef", RefCounter)
                    newRefMinRefResults.StarName = mStarReport.mReportLines(0).RefsNames(RefCounter)
                    mMR_OptimalApertureRadius.RefMinRefResults.Add(newRefMinRefResults)

                    RefCounter += 1
                Next
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Drops repeated entries so that a report prepared more than once is not counted twice.
    ''' Returns False if any StarName is Nothing, because Trim throws.
    ''' </summary>
    Public Function OptimalApertureRadius_RemoveDoubleEntries() As Boolean
        Try
            ' Remove Double Check Star Entries
            mMR_OptimalApertureRadius.CheckMinRefResults = GetUniqueItems(mMR_OptimalApertureRadius.CheckMinRefResults)

            ' Remove Double Comp and Ref Star Entries
            mMR_OptimalApertureRadius.CompMinRefResults = GetUniqueItems(mMR_OptimalApertureRadius.CompMinRefResults)
            mMR_OptimalApertureRadius.RefMinRefResults = GetUniqueItems(mMR_OptimalApertureRadius.RefMinRefResults)
            mMR_OptimalApertureRadius.CompMinCheckResults = GetUniqueItems(mMR_OptimalApertureRadius.CompMinCheckResults)

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function OptimalApertureRadius_GenerateReport(mStarReport As TargetStarReport, mGlobalVars As PhotometryForm.VariablesToBePassedToCreateReportsBGW, mCreateReportsBGW As BackgroundWorker, e As System.ComponentModel.DoWorkEventArgs) As Boolean
        Try
            Dim FailedAtLeastOnce As Boolean = False 'If a single report fails, that doesn't mean the rest of them will. Still, remember that at least 1 failed

            If Not Base.IsExcelInstalled() Then
                Logger.Log(PhotoRT.Logger.LogType.ErrorM, "  > Cannot create Aperture Radius report. Install Microsoft Office first", Nothing)
                FailedAtLeastOnce = True
            Else
                Dim mCreateReportResult As ApertureRadiusReport
                mCreateReportResult = New ApertureRadiusReport ' This class contains a better error that needs to reported back.

                Dim hWnd As IntPtr = mCreateReportResult.ExcelApp.Hwnd 'This handle will be used to project a process if need be at the end of the report creation
                ' Gives the report access to this engine, including mMR_OptimalApertureRadius.
                mGlobalVars.RepEngine = Me

                If Not mCreateReportResult.GenerateReport(mStarReport,
                                                          "Aperture Radius",
                                                          Logger,
                                                          mGlobalVars,
                                                          mCreateReportsBGW,
                                                          e,
                                                          0) Then
                    FailedAtLeastOnce = True
                Else
                    Logger.Log(PhotoRT.Logger.LogType.ProgressM, "  > Aperture Radius report created", Nothing)

                    ' Success needs a non-red gate and a real number. The value below is stored
                    ' either way and may be NaN.
                    MultipleRingset_OptimalApertureRadiusSuccess = (mCreateReportResult.LastResult.Gate <> ApertureRadiusReport.GateStatus.StatusRed) AndAlso (Not Double.IsNaN(mCreateReportResult.LastResult.OptimalRadius))

                    MultipleRingset_OptimalApertureRadiusValue = mCreateReportResult.LastResult.OptimalRadius
                End If

                Base.KillProcessByHwnd(hWnd) 'If the process is still running (probably in there somewhere even if we have closed the excel windows) then terminate it now
            End If

            Return Not FailedAtLeastOnce
        Catch ex As Exception
            Logger.Log(PhotoRT.Logger.LogType.ErrorM, "Unexpected error in OptimalApertureRadius_GenerateReport: " & ex.Message, Nothing)

            Base.WaitCursor(False)
            Return False
        End Try
    End Function

    Private Function GetUniqueItems(inputList As List(Of ApertureStddevItem)) As List(Of ApertureStddevItem)
        If inputList Is Nothing Then Return New List(Of ApertureStddevItem)

        Return inputList _
            .GroupBy(Function(i) New With {Key .Name = i.StarName.Trim().ToLower(), Key .Pix = Math.Round(i.Aperture_pix, 4), Key .Dev = Math.Round(i.Stddev, 10)}) _
            .Select(Function(g) g.First()) _
            .ToList()
    End Function

    ''' <summary>
    ''' Robust scatter of one star's difference series across all report lines. StarType picks the
    ''' pair (CheckMinRef, CompMinRef, RefMinRef or CompMinCheck), and mIndex picks the comp or ref.
    ''' Returns NaN for an empty report, an unknown type, fewer than two finite values, or any
    ''' exception.
    ''' </summary>
    Private Function CalculateStdevS(mStarReport As TargetStarReport, StarType As String, Optional mIndex As Integer = 0) As Double
        Try
            Dim ThisPass As List(Of Double) = New List(Of Double)
            If mStarReport Is Nothing OrElse mStarReport.mReportLines Is Nothing OrElse mStarReport.mReportLines.Count = 0 Then
                Return Double.NaN
            End If

            ' Decided once from the first line; every later line is treated the same way.
            Dim IsMultipleRefStars As Boolean = mStarReport.mReportLines(0).RefsMag.Count > 1

            For Each ReportLine In mStarReport.mReportLines
                Select Case StarType
                    Case "CheckMinRef"
                        ' With several refs, the summed intensity of all refs is turned into one
                        ' instrumental magnitude, and the check's instrumental magnitude is
                        ' compared with it. With a single ref, the measured magnitudes CheckMag
                        ' and RefsMag(0) are differenced instead.
                        If IsMultipleRefStars Then
                            ' Validate arrays
                            If ReportLine.RefsIntensity Is Nothing OrElse ReportLine.RefsIntensity.Count = 0 Then
                                ' No refs to sum; skip this row
                                Continue For
                            End If

                            ' Combine the ref stars into a summed instr mag for the check star calculation
                            Dim SumIntensity As Double = 0
                            For i = 0 To ReportLine.RefsIntensity.Count - 1
                                SumIntensity += ReportLine.RefsIntensity(i)
                            Next

                            ' Guard against invalid log input
                            If SumIntensity <= 0 Then
                                Continue For
                            End If

                            ' SumIntensity = precombined ref intensities.
                            ' Compute mag from combination of refs
                            Dim RefIntrMag As Double = Base.InstrumentalMag(SumIntensity)

                            ' Check instr mag is already computed from intensity
                            Dim ChkInstrMag As Double = ReportLine.CheckInstrMag

                            ' Intensity difference between combined refstar and the Check
                            Dim UnMaggedMag As Double = ChkInstrMag - RefIntrMag
                            ThisPass.Add(UnMaggedMag)
                        Else
                            If ReportLine.RefsMag Is Nothing OrElse ReportLine.RefsMag.Count < 1 Then
                                Continue For
                            End If
                            ThisPass.Add(ReportLine.CheckMag - ReportLine.RefsMag(0))
                        End If

                    Case "CompMinRef"
                        If IsMultipleRefStars Then
                            ' Validate index and arrays
                            If ReportLine.CompsInstrMag Is Nothing OrElse mIndex >= ReportLine.CompsInstrMag.Count Then
                                Continue For
                            End If

                            If ReportLine.RefsIntensity Is Nothing OrElse ReportLine.RefsIntensity.Count = 0 Then
                                Continue For
                            End If

                            ' Combine the ref stars into a summed instr mag for the comp star calculation
                            Dim SumIntensity As Double = 0
                            For i = 0 To ReportLine.RefsIntensity.Count - 1
                                SumIntensity += ReportLine.RefsIntensity(i)
                            Next

                            ' Guard against invalid log input
                            If SumIntensity <= 0 Then
                                Continue For
                            End If

                            ' SumIntensity = precombined ref intensities.
                            ' Compute mag from combination of refs
                            Dim RefIntrMag As Double = Base.InstrumentalMag(SumIntensity)

                            ' Comp instr mag is already computed from intensity
                            Dim ChkInstrMag As Double = ReportLine.CompsInstrMag(mIndex)

                            ' Intensity difference between combined refstar and the Comp
                            Dim UnMaggedMag As Double = ChkInstrMag - RefIntrMag
                            ThisPass.Add(UnMaggedMag)
                        Else
                            If ReportLine.CompsMag Is Nothing OrElse mIndex >= ReportLine.CompsMag.Count Then
                                Continue For
                            End If
                            If ReportLine.RefsMag Is Nothing OrElse ReportLine.RefsMag.Count < 1 Then
                                Continue For
                            End If
                            ThisPass.Add(ReportLine.CompsMag(mIndex) - ReportLine.RefsMag(0))
                        End If

                    Case "RefMinRef"
                        If IsMultipleRefStars Then
                            If ReportLine.RefsIntensity Is Nothing OrElse ReportLine.RefsInstrMag Is Nothing Then
                                Continue For
                            End If

                            If mIndex >= ReportLine.RefsIntensity.Count OrElse mIndex >= ReportLine.RefsInstrMag.Count Then
                                Continue For
                            End If

                            If ReportLine.RefsIntensity.Count < 2 Then
                                ' No other refs to combine
                                Continue For
                            End If

                            ' Combine the other ref stars into a summed instr mag
                            Dim SumIntensity As Double = 0
                            ' For example, ref intensities of 1000, 2000 and 3000 with mIndex 1
                            ' give a sum of 4000, so ref 1 is compared with the other two
                            ' combined.
                            For i = 0 To ReportLine.RefsIntensity.Count - 1
                                If i = mIndex Then
                                    Continue For
                                Else
                                    SumIntensity += ReportLine.RefsIntensity(i)
                                End If
                            Next

                            ' Guard against invalid log input
                            If SumIntensity <= 0 Then
                                Continue For
                            End If

                            ' SumIntensity = precombined ref intensities of all BUT the current ref star.
                            ' Compute mag from combination of refs
                            Dim RefIntrMag As Double = Base.InstrumentalMag(SumIntensity)

                            ' Ref instr mag is already computed from intensity - this current ref star.
                            Dim ChkInstrMag As Double = ReportLine.RefsInstrMag(mIndex)

                            ' Intensity difference between the other combined refstars and this ref star
                            Dim UnMaggedMag As Double = ChkInstrMag - RefIntrMag
                            ThisPass.Add(UnMaggedMag)
                        Else
                            ' Not applicable for single-ref star registries
                        End If

                    ' Uses measured magnitudes regardless of the number of refs.
                    Case "CompMinCheck"
                        If ReportLine.CompsMag Is Nothing OrElse mIndex >= ReportLine.CompsMag.Count Then
                            Continue For
                        End If
                        ThisPass.Add(ReportLine.CompsMag(mIndex) - ReportLine.CheckMag)

                End Select
            Next

            ' Remove non-finite values
            ThisPass = ThisPass _
                .Where(Function(v) Not Double.IsNaN(v) AndAlso Not Double.IsInfinity(v)) _
                .ToList()

            ' At least two finite values are required. Lines skipped above do not count toward
            ' this.
            If ThisPass.Count < 2 Then
                Return Double.NaN
            End If

            ' Use Robust stddev
            Return RobustStddevMAD(Base.DetrendLinear(ThisPass))

        Catch ex As Exception
            Logger.Log(PhotoRT.Logger.LogType.ErrorM, "CalculateStdevS failed (" & StarType & ", index " & mIndex.ToString() & "): " & ex.Message, Nothing)
            Return Double.NaN
        End Try
    End Function

    ''' <summary>
    ''' Builds the same series as CalculateStdevS but without the guards. An exception falls through
    ''' the empty catch and returns 0 rather than NaN.
    ''' </summary>
    Private Function CalculateStdevS_old(mStarReport As TargetStarReport, StarType As String, Optional mIndex As Integer = 0) As Double
        Try
            Dim ThisPass As List(Of Double) = New List(Of Double)
            Dim IsMultipleRefStars As Boolean = mStarReport.mReportLines(0).RefsMag.Count > 1

            For Each ReportLine In mStarReport.mReportLines
                Select Case StarType
                    Case "CheckMinRef"
                        If IsMultipleRefStars Then
                            ' Combine the ref stars into a summed instr mag for the check star calculation
                            Dim SumIntensity As Double = 0
                            For i = 0 To ReportLine.RefsIntensity.Count - 1
                                SumIntensity += ReportLine.RefsIntensity(i)
                            Next
                            Dim RefIntrMag As Double = Base.InstrumentalMag(SumIntensity) 'SumIntensity = precombined ref intensities. Compute mag from combination of refs
                            Dim ChkInstrMag As Double = ReportLine.CheckInstrMag
                            Dim UnMaggedMag As Double = ChkInstrMag - RefIntrMag ' intensity difference between combined refstar and the Check
                            ThisPass.Add(UnMaggedMag)
                        Else
                            ThisPass.Add(ReportLine.CheckMag - ReportLine.RefsMag(0))
                        End If
                    Case "CompMinRef"
                        If IsMultipleRefStars Then
                            ' Combine the ref stars into a summed instr mag for the comp star calculation
                            Dim SumIntensity As Double = 0
                            For i = 0 To ReportLine.RefsIntensity.Count - 1
                                SumIntensity += ReportLine.RefsIntensity(i)
                            Next
                            Dim RefIntrMag As Double = Base.InstrumentalMag(SumIntensity) ' SumIntensity = precombined ref intensities. Compute mag from combination of refs
                            Dim ChkInstrMag As Double = ReportLine.CompsInstrMag(mIndex)
                            Dim UnMaggedMag As Double = ChkInstrMag - RefIntrMag ' intensity difference between combined refstar and the Comp
                            ThisPass.Add(UnMaggedMag)
                        Else
                            ThisPass.Add(ReportLine.CompsMag(mIndex) - ReportLine.RefsMag(0))
                        End If
                    Case "RefMinRef"
                        If IsMultipleRefStars Then
                            ' Combine the other ref stars into a summed instr mag
                            Dim SumIntensity As Double = 0
                            For i = 0 To ReportLine.RefsIntensity.Count - 1
                                If i = mIndex Then
                                    Continue For
                                Else
                                    SumIntensity += ReportLine.RefsIntensity(i)
                                End If
                            Next
                            Dim RefIntrMag As Double = Base.InstrumentalMag(SumIntensity) ' SumIntensity = precombined ref intensities of all BUT the current ref star. Compute mag from combination of refs
                            Dim ChkInstrMag As Double = ReportLine.RefsInstrMag(mIndex)
                            Dim UnMaggedMag As Double = ChkInstrMag - RefIntrMag ' intensity difference between the other combined refstars and this ref star
                            ThisPass.Add(UnMaggedMag)
                        Else
                            ' This else only executes if there is only a single refstar, so nothing is added.
                        End If
                    Case "CompMinCheck"
                        ThisPass.Add(ReportLine.CompsMag(mIndex) - ReportLine.CheckMag)
                End Select
            Next

            ' Assume the number of observations in any of these runs is greater than 1.
            ThisPass = ThisPass.Where(Function(v) Not Double.IsNaN(v) AndAlso Not Double.IsInfinity(v)).ToList()
            If ThisPass.Count < 2 Then
                Return Double.NaN
            End If

            Return RobustStddevMAD(Base.DetrendLinear(ThisPass))

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' MAD times 1.4826 estimates the standard deviation for normally distributed data while
    ''' resisting outliers. For example, 1, 2, 3, 4, 100 has median 3 and deviations 2, 1, 0, 1, 97,
    ''' so MAD is 1 and the result is 1.4826.
    ''' </summary>
    Private Function RobustStddevMAD(values As List(Of Double)) As Double
        ' Returns NaN for an empty list.
        If values.Count = 0 Then Return Double.NaN

        Dim Med As Double = Median(values)  ' Calculate the Median

        Dim deviations = values.Select(Function(v) Math.Abs(v - Med)).ToList()
        Dim MAD = Median(deviations)

        Return MAD * 1.4826 ' Scale factor for normal distribution
    End Function

    ' Helper that appends NaN until each list holds n items.
    Private Sub PadWithNaN(n As Integer, ParamArray lists() As List(Of Double))
        For Each list In lists
            While list.Count < n
                list.Add(Double.NaN)
            End While
        Next
    End Sub

    ' Helper function to calculate the median of a list of doubles
    Private Function Median(values As List(Of Double)) As Double
        ' The list must not be empty: with n = 0 the even branch indexes -1 and throws, which is
        ' why RobustStddevMAD checks first. For example, n = 4 averages indices 1 and 2.
        Dim sorted = values.OrderBy(Function(v) v).ToList()
        Dim n As Integer = sorted.Count
        If n Mod 2 = 0 Then
            ' Even number of items: average the two middle items
            Return (sorted(n \ 2 - 1) + sorted(n \ 2)) / 2
        Else
            ' Odd number of items: return the middle item
            Return sorted(n \ 2)
        End If
    End Function

    ''' <summary>
    ''' Saves, with MsgPack.Cli, only the reports whose SaveFolder equals aSubFolder (ignoring
    ''' case). Returns False without touching any file when there are none, so an emptied memory
    ''' never overwrites a saved one. The named mutex serialises writers across processes.
    ''' </summary>
    Public Function WriteReportingMemoryToFile(aSubFolder As String, PM As PersistentMemory, Optional ByVal InSkipCalibrationMode As Boolean = False) As Boolean
        ' This Function writes the reporting memory content to a file
        Try
            Base.WaitCursor(True)

            Using processMutex As New CrossProcessMutex("Phoranso_ReportingEngine_WriteReportingMemoryToFile", -1)
                Dim serializer As MessagePackSerializer(Of List(Of TargetStarReport)) = MessagePackSerializer.Get(Of List(Of TargetStarReport))()
                Dim mList As New List(Of TargetStarReport)
                For Each item In mListOfAllReports
                    If item.mGlobalReportInfo.SaveFolder = aSubFolder Then
                        mList.Add(item)
                    End If
                Next

                If mList.Count = 0 Then
                    Base.WaitCursor(False)
                    Return False ' Phoranso sometimes clears the report engine in memory before process terminates
                End If

                ' If the mode is Skipping Calibration entities, then write the prt file to the aSubfolder, otherwise write it to the parent of aSubFolder
                Dim ParentFolder As String
                If InSkipCalibrationMode Then
                    ParentFolder = aSubFolder
                Else
                    ' GetParent returns Nothing for a root path. ToString then throws, and the
                    ' method returns False.
                    ParentFolder = IO.Directory.GetParent(aSubFolder).ToString
                End If

                ' FileMode.Create replaces any existing file with this content.
                Using fs As FileStream = File.Open(PhotometryBase.BuildReportingMemoryFileName(ParentFolder, PM), FileMode.Create)
                    serializer.Pack(fs, mList)
                End Using
            End Using

            Base.WaitCursor(False)
            Return True
        Catch ex As Exception
            If Base.IsSomething(Logger) Then Logger.Log(PhotoRT.Logger.LogType.ErrorM, "Unexpected error in WriteReportingEngineMemoryToFile: " & ex.Message, Nothing)

            Base.WaitCursor(False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Loads a saved memory file for SubFolder, falling back to the first compatible file in
    ''' SubFolder\Memory. Nothing happens when neither exists.
    ''' </summary>
    Public Sub ReadReportingMemoryFromFile(SubFolder As String, PM As PersistentMemory)
        ' This Function reads the reporting engine memory contents from a file
        ' If the file is not found, it searches the Memory folder for a matching file pattern.
        Try
            ' Uses the same mutex name as WriteReportingMemoryToFile.
            Using processMutex As New CrossProcessMutex("Phoranso_ReportingEngine_WriteReportingMemoryToFile", -1)
                Dim strPhoransoReportingMemoryFile As String = PhotometryBase.BuildReportingMemoryFileName(SubFolder, PM)

                ' Check if file exists; if not, search for closest match
                If Not File.Exists(strPhoransoReportingMemoryFile) Then
                    Dim alternateFile As String = FindMatchingReportingMemoryFile(strPhoransoReportingMemoryFile, SubFolder, PM)
                    If alternateFile <> "" Then
                        strPhoransoReportingMemoryFile = alternateFile
                    Else
                        Exit Sub ' Not Found so, exit.
                    End If
                End If

                ReadReportingEngineMemoryContentsFromFile(strPhoransoReportingMemoryFile)
            End Using ' ensure only one thread accessing the PM file at a time

        Catch ex As Exception
            Logger.Log(PhotoRT.Logger.LogType.ErrorM, "Unexpected error in ReadReportingMemoryContentsFromFile: " & ex.Message, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Prints each position where a and b differ, with both code points. The shorter string is
    ''' padded with "∅" for the comparison.
    ''' </summary>
    Public Sub CompareStrings(a As String, b As String)
        Dim mStrLength = Math.Max(a.Length, b.Length)
        For i = 0 To mStrLength - 1
            Dim charA As Char = If(i < a.Length, a(i), "∅"c)
            Dim charB As Char = If(i < b.Length, b(i), "∅"c)

            If charA <> charB Then
                Console.WriteLine($"Mismatch at pos {i}: RF='{charA}' (U+{AscW(charA):X4}) vs Disk='{charB}' (U+{AscW(charB):X4})")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Appends every report in the file to mListOfAllReports and keeps the existing ones, so
    ''' reading twice duplicates reports unless Init is called in between. Reports are added only
    ''' after the whole list is unpacked, so a file that fails to unpack adds nothing and returns
    ''' False.
    ''' </summary>
    Public Function ReadReportingEngineMemoryContentsFromFile(PhoransoReportingMemoryFile As String) As Boolean
        ' This function reads the reporting engine file and populates the reporting engine with that content.
        Try
            Base.WaitCursor(True)

            Dim serializer As MessagePackSerializer(Of List(Of TargetStarReport)) = MessagePackSerializer.Get(Of List(Of TargetStarReport))()
            Using fs As New FileStream(PhoransoReportingMemoryFile, FileMode.Open, FileAccess.Read)
                ' The streams are read and then disposed of without the file being potentially locked.
                Using bs As New BufferedStream(fs)
                    Dim mList As New List(Of TargetStarReport)
                    mList = serializer.Unpack(bs)
                    For Each item In mList
                        mListOfAllReports.Add(item)
                    Next
                End Using
            End Using
            Base.WaitCursor(False)

            Return True
        Catch ex As Exception
            Logger.Log(PhotoRT.Logger.LogType.ErrorM, "Unexpected error in ReadReportingEngineMemoryContentsFromFile_int: " & ex.Message, Nothing)

            Base.WaitCursor(False)
            Return False
        End Try
    End Function

    Private Function FindMatchingReportingMemoryFile(InputMemoryFile As String, Subfolder As String, PM As PersistentMemory) As String
        Try
            ' Try Compare *.prt files to see if there is an equivalent file that matches the beginning: e.g. Report_G7.5__AN1.0__Bvsub.prt would be a match for Report_G7.5__AN1.0__Bvsub_DCT.prt but not a match for Report_G6.0__AN1.0__Bvsub_DCT.prt because it's a different gain.

            ' Fail if there is no file that matches
            Dim mSearchPath As String = Subfolder & "\Memory\"
            ' GetFiles throws if the Memory folder does not exist. The catch turns that into "",
            ' the same result as no match.
            Dim allPRT = Directory.GetFiles(mSearchPath, "*.prt").ToList()
            If allPRT.Count = 0 Then Return ""

            ' The first matching file in GetFiles order wins. That order is not sorted here, so
            ' when several files qualify, which one is picked does not depend on the name.
            For Each item In allPRT
                If IsMemoryFileSubset(InputMemoryFile, item) Then Return item ' Yay. Match found.
            Next

            ' If we got this far, then no match was found
            Return ""
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Returns True only when all four tests pass: identical equivalence sections, equal gain,
    ''' equal annulus value, and every Ap value of MemFile1 also present in MemFile2. Any regex miss
    ''' or exception returns False, so a name that cannot be parsed never counts as a match.
    ''' </summary>
    Private Function IsMemoryFileSubset(MemFile1 As String, MemFile2 As String) As Boolean
        ' If file two fits the pattern for file one then return True - these can be compared.
        ' If not, return false.
        Try
            ' Ensure equivalence section (everything after _AN<anvalue>__ is the same for both files)
            ' e.g. Everyting in Report_G7.5__AN0.5__<EQUIVALENCE_SECTION> must be the same for both.
            If GetEquivalenceSection(MemFile1) <> GetEquivalenceSection(MemFile2) Then Return False

            ' Extract the Arkfile version
            Dim pattern As String = "Report_(.*?)__"
            ' The lazy group stops at the first "__". Only the text between "Report_" and that
            ' double underscore is searched for the _G, _AN and Ap tokens below, so a token after
            ' the first "__" is never seen.
            Dim match As Match = Regex.Match(MemFile1, pattern)
            Dim ArkfilenameMemFile1 As String
            If (match.Success) Then ArkfilenameMemFile1 = match.Groups(1).Value Else Return False
            match = Regex.Match(MemFile2, pattern)
            Dim ArkfilenameMemFile2 As String
            If (match.Success) Then ArkfilenameMemFile2 = match.Groups(1).Value Else Return False

            ' Ensure gain is the same
            ' _G<gainvalue> e.g. _G15.3 - watch out is at the end as there are other numbers
            pattern = "_G(?<GValue>\d+(\.\d+)?)"
            ' The gain token needs a leading underscore inside that captured text. A capture that
            ' begins directly with "G" fails here, and the file is rejected.
            match = Regex.Match(ArkfilenameMemFile1, pattern)
            Dim g1 As Double
            If (match.Success) Then g1 = CDbl(match.Groups("GValue").Value) Else Return False
            match = Regex.Match(ArkfilenameMemFile2, pattern)
            Dim g2 As Double
            If (match.Success) Then g2 = CDbl(match.Groups("GValue").Value) Else Return False

            ' Gains are compared as Doubles, so "_G7.5" and "_G7.50" count as the same gain.
            If g1 <> g2 Then Return False

            ' Ensure ApertureANnulusRadius is the same
            ' _AN<AnnulusRadiusValue > e.g. _AN1.5 - watch out is at the end as there are other numbers
            pattern = "_AN(?<ANValue>\d+(\.\d+)?)"
            match = Regex.Match(ArkfilenameMemFile1, pattern)
            Dim an1 As Double
            If (match.Success) Then an1 = CDbl(match.Groups("ANValue").Value) Else Return False
            match = Regex.Match(ArkfilenameMemFile2, pattern)
            Dim an2 As Double
            If (match.Success) Then an2 = CDbl(match.Groups("ANValue").Value) Else Return False

            If an1 <> an2 Then Return False

            ' Ensure ApertureRadiusValues in file 1 are a subset of Ap values (inclusive) in file 2
            ' These values are strings with pattern _Ap<ringvalue>, are at the beginning and have floating point values.
            ' e.g. Getting Ap4.5_Ap8.4_Ap1.1  - we want 4.5, 8.4 and 1.1 values here.
            Dim apRegex As String = "Ap(?<ApValue>\d+(\.\d+)?)"
            Dim MemFile1Apertures As New List(Of Double)
            Dim MemFile2Apertures As New List(Of Double)
            ' Initialize match collection.
            Dim matches As MatchCollection = Regex.Matches(ArkfilenameMemFile1, apRegex)
            ' Collect the values in list object MemFile1Apertures
            For Each m As Match In matches
                Dim valString As String = m.Groups("ApValue").Value
                Dim valDouble As Double
                If Double.TryParse(valString, valDouble) Then
                    MemFile1Apertures.Add(valDouble)
                End If
            Next
            ' Now collect all the values in the second mem file for comparison
            If MemFile1Apertures.Count = 0 Then Return False ' Should never happen.
            matches = Regex.Matches(ArkfilenameMemFile2, apRegex) ' Change the search string
            ' Collect the values in list object MemFile2Apertures
            For Each m As Match In matches
                Dim valString As String = m.Groups("ApValue").Value
                Dim valDouble As Double
                If Double.TryParse(valString, valDouble) Then
                    MemFile2Apertures.Add(valDouble)
                End If
            Next
            If MemFile2Apertures.Count = 0 Then Return False ' should never happen

            ' Test if all MemFileApertures1 are inside ...2 and if they are then return true; otherwise return false.
            Return MemFile1Apertures.All(Function(value) MemFile2Apertures.Contains(value))
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function GetEquivalenceSection(filename As String) As String
        ' The greedy group takes everything after the first "_AN<number>__", file extension
        ' included, so the extensions must match as well.
        Dim pattern As String = "_AN\d+(?:\.\d+)?__(.+)"
        Dim match As Match = Regex.Match(filename, pattern)
        If match.Success Then
            ' return the part after the two underscores
            Return match.Groups(1).Value
        Else
            ' Two names that both lack this section both give Nothing. VB string comparison treats
            ' Nothing as "", so they compare equal and the gain and annulus tests decide.
            Return Nothing
        End If
    End Function

    Public Class cObserver
        ' Observer Name, Initials, Long, Lat, elevation, Free Fields
        Public Name As String
        Public AAVSOInitials As String
        Public Longitude As Double
        Public Latitude As Double
        Public Elevation As Double
        Public ZALVONORFreeFields As String
        Public Notes As String
    End Class

    Public Class cApertureRing
        ' Aperture, Gap and SkyAnnulus
        Public Pixels As Double
        Public ArcSec As Double
    End Class

    Public Class cPhotometricStar
        Public PhotometricCatalogID As String ' Previously UCAC4ID - USNO or UCAC4
        Public AAVSOLabel As String
        Public PhotometricCatalogName As String
        Public RAd As Double
        Public DEd As Double
        Public U As Double
        Public V As Double
        Public B As Double
        Public R As Double
        Public I As Double
        Public SU As Double
        Public SG As Double
        Public SR As Double
        Public SI As Double
        Public SZ As Double
    End Class

    ''' <summary>
    ''' Stored and reloaded with MsgPack.Cli as part of TargetStarReport, so changing these public
    ''' fields affects files already written.
    ''' </summary>
    Public Class ReportGlobalInfo
        ' For variables that are constant across the observation run.
        ' This includes items that were previously stored in the S_list data file.
        Public RAd As Double
        Public DEd As Double
        Public Observer As New cObserver
        Public Aperture As New cApertureRing
        Public Gap As New cApertureRing
        Public SkyAnnulus As New cApertureRing
        Public ApertureFWHMfactor As Double
        Public ImageScaleArcSecPix As Double
        Public Delimiter As String
        Public JDType As eJDType
        Public LeapSecs As Integer
        Public RefStars As New List(Of cPhotometricStar)
        Public CheckStar As New cPhotometricStar
        Public CompStars As New List(Of cPhotometricStar)
        Public PhoransoVersion As String
        Public AAVSOComment As String
        Public SaveFolder As String
        Public TargetStarDesignation As String
        ''' <summary>
        ''' GenerateReport computes transformed magnitudes only while this is False.
        ''' </summary>
        Public TransformedMagsCalculated As Boolean = False ' Default condition is false
        Public BayerSplitFile As Boolean = False ' Default condition is false
        ' Add for AAVSO
        Public MagRange As String
        Public Period As String
        Public VarType As String
        Public Epoch As String
    End Class

    Public Class ReportLineInfo

        ' --- Fields: The per-FITS-file Aperture, Gap and SkyAnnulus diameters are supplied in the ReportGlobal class and re-computed since they may change between different FITS files ---
        ' Physical Observation Fields
        Public FitsFileName As String
        Public TargetName As String
        Public Filter As String
        Public JDMidExp As Double
        Public HJDMidExp As Double          ' calculated from HJD Helicentric correction (vectors to the sun) - usually the best column to report
        Public BJDMidExp As Double          ' Not sure the exact definition of this yet.
        Public ExpTime As Double
        Public TargetMag As Double
        Public TargetInstrMag As Double
        Public TargetTrfMag As Double
        Public TargetMagError As Double

        Public CheckMag As Double
        Public CheckInstrMag As Double
        Public CheckTrfMag As Double
        Public CheckMagError As Double
        Public CheckIntensity As Double
        ' Since the system now supports multiple ref stars in Legacy Mode, this needs to be a list of mags. If there is only one Ref star in legacy mode, the list will contain only 1 item.
        Public RefsMag As New List(Of Double)
        Public RefsInstrMag As New List(Of Double)
        Public RefsTrfMag As New List(Of Double)
        Public RefsMagError As New List(Of Double)
        Public RefsIntensity As New List(Of Double)
        ' Now that Legacy version supports multiple comps then this needs to be a list of mags rather than a single mag.
        Public CompsMag As New List(Of Double)
        Public CompsInstrMag As New List(Of Double)
        Public CompsTrfMag As New List(Of Double)
        Public CompsMagError As New List(Of Double)
        Public CompsIntensity As New List(Of Double)

        Public RefsNames As New List(Of String)
        Public CompsNames As New List(Of String)

        Public CheckName As String
        Public AAVSOChartID As String
        Public CheckFilterMags As APR.PhotometricStar 'This contains all 5 filter mags for an APASS or UCAC4 reference star - needed for chart creation

        ' Physical Additional Aperture Fields in the standard report.
        Public TargetPosX As Double
        Public TargetPosY As Double
        Public Airmass As Double
        Public SkyBrightness As Double
        Public LimMag As Double
        Public TargetSNR As Double
        Public MasterSNR As Double
        Public ZeroPointError As Double
        Public Flatness As Double
        Public FWHM As Double
        Public HFD As Double
        Public FainterThan As Boolean
        Public NOK As String
        ' End Columns you should see
        Public Failed As Boolean = False ' this variable is used in the excel report generator to mark the background decoration on failed rows with a light red colour. - not necessarily exported in Excel report - user should be able to turn this off.
        ' Later
        Public Group As Int32

    End Class

    ''' <summary>
    ''' One report per target name and aperture, with one line per FITS image. The whole object is
    ''' saved to and reloaded from the memory file.
    ''' </summary>
    Public Class TargetStarReport ' Single Star_Aperture_FITSfolder
        ' Global report properties: need one per report
        Public TargetName As String
        Public mGlobalReportInfo As New ReportGlobalInfo
        Public mReportLines As New List(Of ReportLineInfo)
    End Class

End Class
