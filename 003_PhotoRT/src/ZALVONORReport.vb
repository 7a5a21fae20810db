' Writes a plain-text photometry report for one target: a header that describes the observer, the
' corrections, the target, the reference, check and comparison stars and the apertures, then one
' space-separated row for each usable observation. GenerateReport opens the output file and stores
' the settings, report count and transformed-magnitude flag in fields before it calls WriteHeader
' and then WriteObsLines. The StarN numbering that WriteHeader gives (references, then the check
' star, then comps) matches the column order of each row in WriteObsLines. The background worker's
' cancellation flag is checked after the header and again before each row.
Option Compare Text

Imports System.IO

''' <summary>
''' Writes one plain-text ZALVONOR report per GenerateReport call. GenerateReport sets the fields below
''' (transformed flag, global vars, report count), and WriteHeader and WriteObsLines read them, so
''' those two must run after it.
''' </summary>
Public Class ZALVONORReport
    Inherits BaseReport

#Region " Shared vars between routines "

    ''' <summary>
    ''' A single space separates the columns. WriteObsLines writes it after every value, including
    ''' the last one on a row.
    ''' </summary>
    Dim ZALVONORDelimiter As String = " "
    ''' <summary>
    ''' Settings stored by GenerateReport. WriteHeader reads the extinction and ensemble choices
    ''' from here, because its own signature does not pass them.
    ''' </summary>
    Private tGlobalVars As PhotometryForm.VariablesToBePassedToCreateReportsBGW
    ''' <summary>
    ''' When True, rows use the transformed magnitude fields and fill the Group column, the Bayer
    ''' filter relabelling is skipped, and the header says "Transformation: Yes".
    ''' </summary>
    Private TransformedMagsReport As Boolean = False
    ''' <summary>
    ''' Number of reports in the current run. When it is above 150, WriteHeader skips the AAVSO
    ''' lookup, so no Epoch is written.
    ''' </summary>
    Private TotalNbrReports As Integer = 0

#End Region
    ''' <summary>Generates the ZALVONOR report given all of the information passed to it</summary>
    Public Overrides Function GenerateReport(ByVal mStarReport As ReportingEngine.TargetStarReport, ByVal ReportType As String, ByVal Logger As Logger, ByVal mGlobalVars As PhotometryForm.VariablesToBePassedToCreateReportsBGW, ByVal mCreateReportsBGW As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs, Optional ByVal NbrReports As Integer = 0) As Boolean

        Dim ReportWriter As StreamWriter
        Dim ReportName As String

        Try
            Base.WaitCursor(True)

            ' These values go into fields because WriteHeader and WriteObsLines read them from
            ' there, not from their parameters.
            tGlobalVars = mGlobalVars
            TotalNbrReports = NbrReports

            ' Should we produce the (airmass,sky) transformed mags report?
            If ReportType = "ZALVONOR TransCorr" Then TransformedMagsReport = True

            ' The file name is built from the format name, the report type, the target and the
            ' settings. OpenTextFileWriter below is called with append False, so an existing file
            ' with that name is overwritten.
            ReportName = Base.BuildReportFileName("ZALVONOR", ReportType, mStarReport, mGlobalVars)

            ' UTF8Encoding(False) writes UTF-8 without a byte order mark, so the file starts
            ' directly with the header's dash line.
            Dim utf8WithoutBom As New System.Text.UTF8Encoding(False)
            ReportWriter = My.Computer.FileSystem.OpenTextFileWriter(ReportName, False, utf8WithoutBom)

            ' Write out the header of the report
            If WriteHeader(mStarReport, ReportWriter, Logger) = False Then
                ' Each early exit resets the cursor and closes the writer before returning, so the
                ' partly written file is released.
                Base.WaitCursor(False)
                ReportWriter.Close()
                Return False
            End If

            ' Have we clicked on the CANCEL button?
            If mCreateReportsBGW.CancellationPending = True Then
                ' Exit Function leaves the Boolean result at its default False, so the caller
                ' treats the cancelled report as not generated, and e.Cancel tells it why.
                e.Cancel = True
                Base.WaitCursor(False)
                ReportWriter.Close()
                Exit Function
            End If

            ' Get the observation lines and write them out
            If WriteObsLines(mStarReport, ReportWriter, Logger, mGlobalVars, mCreateReportsBGW, e) = False Then
                Base.WaitCursor(False)
                ReportWriter.Close()
                Return False
            End If

            ' Close up the report
            ReportWriter.Close()

            Base.WaitCursor(False)

            Return True

        Catch ex As Exception

            Logger.Log(Logger.LogType.ErrorM, "Unexpected error in ZALVONORReport GenerateReport: " & ex.Message, Nothing)
            Base.WaitCursor(False)

            ' The writer is still Nothing if the failure happened before the file was opened, so
            ' Close can throw here too. That second exception is discarded so that False is still
            ' returned.
            Try
                ReportWriter.Close()
            Catch ex2 As Exception
            End Try

            Return False

        End Try

    End Function

    ''' <summary>Writes the report header</summary>
    Public Overrides Function WriteHeader(ByVal mStarReport As ReportingEngine.TargetStarReport, ByVal ReportWriter As StreamWriter, ByVal Logger As Logger) As Boolean

        Dim TextLine As String
        Dim tStr As String
        Dim tStr2 As String
        Dim MagRange As String = ""
        Dim VarType As String = ""
        Dim Period As String = ""
        Dim Epoch As String
        Dim RA As Double
        Dim DE As Double
        Dim vmag As String
        Dim bmv As String
        Dim SpectralType As String
        Dim IsVariable As Boolean
        Dim RefsCtr As Integer

        Try

            TextLine = "----------------------------------------------------------------------------"
            ReportWriter.WriteLine(TextLine)

            TextLine = "PHOTOMETRIC CCD OBSERVATIONS"
            ReportWriter.WriteLine(TextLine)

            ' Get the date of observations
            tStr = Base.DateFromJD(mStarReport.mReportLines(0).JDMidExp).ToString("yyyy-MM-dd")
            ' The month digits at characters 6 and 7 of the yyyy-MM-dd string become a
            ' three-letter invariant-culture name, so a month field of 03 gives "Mar" and the text
            ' reads year-Mar-day. Because the first report line is read, an empty line list throws
            ' here and the Catch returns False.
            tStr2 = System.Globalization.CultureInfo.InvariantCulture.DateTimeFormat.GetMonthName(CInt(Mid(tStr, 6, 2)))
            tStr2 = Microsoft.VisualBasic.Left(tStr2, 3)
            tStr = Microsoft.VisualBasic.Left(tStr, 4) & "-" & tStr2 & "-" & Mid(tStr, 9)

            ' The starting and ending JDs come from the first and last entries of mReportLines,
            ' each rounded to 3 decimals.
            TextLine = mStarReport.TargetName & " on " & tStr & "; starting JD = " & Math.Round(mStarReport.mReportLines(0).JDMidExp, 3).ToString & "; ending JD = "
            TextLine = TextLine & Math.Round(mStarReport.mReportLines(mStarReport.mReportLines.Count - 1).JDMidExp, 3).ToString
            ReportWriter.WriteLine(TextLine)

            TextLine = "----------------------------------------------------------------------------"
            ReportWriter.WriteLine(TextLine)

            ' Write the proper ZALVONOR free field
            TextLine = mStarReport.mGlobalReportInfo.Observer.ZALVONORFreeFields
            ReportWriter.WriteLine(TextLine)

            TextLine = "----------------------------------------------------------------------------"
            ReportWriter.WriteLine(TextLine)

            TextLine = "Observer = " & mStarReport.mGlobalReportInfo.Observer.Name
            ReportWriter.WriteLine(TextLine)

            ' Latitude and longitude go through the same HHMMSS formatter used for coordinates,
            ' with 1 as its precision argument, and are then passed to DelimitRADecStringBySpaces.
            TextLine = "Observer Latitude = " & Base.DelimitRADecStringBySpaces(Base.Hours_Double_To_HHMMSS_String(mStarReport.mGlobalReportInfo.Observer.Latitude, 1))
            ReportWriter.WriteLine(TextLine)

            TextLine = "Observer Longitude = " & Base.DelimitRADecStringBySpaces(Base.Hours_Double_To_HHMMSS_String(mStarReport.mGlobalReportInfo.Observer.Longitude, 1))
            ReportWriter.WriteLine(TextLine)

            TextLine = "Notes = " & mStarReport.mGlobalReportInfo.Observer.Notes
            ReportWriter.WriteLine(TextLine)

            ' Extinction status comes from the stored settings and transformation status from
            ' TransformedMagsReport; both end up on the same line.
            If tGlobalVars.PM.MainLevel.ApplyExtinctionCorrection = True Then
                TextLine = "Corrections applied = Extinction: Yes; "
            Else
                TextLine = "Corrections applied = Extinction: No; "
            End If

            If TransformedMagsReport = True Then
                TextLine = TextLine & "Transformation: Yes"
                ReportWriter.WriteLine(TextLine)
            Else
                TextLine = TextLine & "Transformation: No"
                ReportWriter.WriteLine(TextLine)
            End If

            TextLine = "Produced with " & mStarReport.mGlobalReportInfo.PhoransoVersion
            ReportWriter.WriteLine(TextLine)

            TextLine = " "
            ReportWriter.WriteLine(TextLine)

            TextLine = "Obj1: " & mStarReport.TargetName & "; RA = "
            ' RAd is in degrees, and dividing by 15 gives hours for the HHMMSS formatter, so 180
            ' degrees becomes 12 h. DEd is passed to the formatter in degrees, unchanged.
            Dim tmpRA As Double = (mStarReport.mGlobalReportInfo.RAd / 15)
            TextLine = TextLine & Base.PrettyPrintRA(Base.Hours_Double_To_HHMMSS_String(tmpRA, 2), True, 2) & "; DEC = "
            TextLine = TextLine & Base.PrettyPrintDeg(Base.Hours_Double_To_HHMMSS_String(mStarReport.mGlobalReportInfo.DEd, 2), True, 2)
            ReportWriter.WriteLine(TextLine)

            MagRange = mStarReport.mGlobalReportInfo.MagRange
            VarType = mStarReport.mGlobalReportInfo.VarType
            Period = mStarReport.mGlobalReportInfo.Period

            IsVariable = False
            ' The AAVSO lookup runs only when the run has 150 reports or fewer. Otherwise
            ' IsVariable stays False and the Epoch field is left off the line below. The RA, DE
            ' and other values the lookup returns are not used in this header.
            If Not TotalNbrReports > 150 Then
                IsVariable = Base.GetCoordFromAAVSO(mStarReport.TargetName, RA, DE, vmag, bmv, SpectralType, Epoch, True)
            End If

            If IsVariable = True Then
                TextLine = "      Mag. range = " & MagRange & "; Variability type = " & VarType & "; Period (d) = " & Period & "; Epoch = " & Epoch
            Else
                TextLine = "      Mag. range = " & MagRange & "; Variability type = " & VarType & "; Period (d) = " & Period
            End If
            ReportWriter.WriteLine(TextLine)

            TextLine = " "
            ReportWriter.WriteLine(TextLine)

            ' One reference star means no ensemble. With more than one, the label follows
            ' whichever ensemble option is checked, tested in the order Master, Mean, Weighted
            ' mean.
            If mStarReport.mGlobalReportInfo.RefStars.Count = 1 Then
                TextLine = "Ensemble type: None"
            Else
                If tGlobalVars.PM.MainLevel.EnsembleMasterRBChecked = True Then
                    TextLine = "Ensemble type : Master"
                ElseIf tGlobalVars.PM.MainLevel.EnsembleMeanRBChecked = True Then
                    TextLine = "Ensemble type : Mean"
                ElseIf tGlobalVars.PM.MainLevel.EnsembleWMeanRBChecked = True Then
                    TextLine = "Ensemble type : Weighted mean"
                End If
            End If
            ReportWriter.WriteLine(TextLine)

            TextLine = " "
            ReportWriter.WriteLine(TextLine)

            TextLine = "Reference star(s)"
            ReportWriter.WriteLine(TextLine)

            ' Write out the Reference stars
            RefsCtr = 1
            ' RefsCtr numbers stars from 1 and keeps counting through the check star and the comp
            ' stars, so every star gets its own StarN label. With 2 references and 3 comps, the
            ' labels are Star1 and Star2, then Star3 for the check star, then Star4 to Star6, and
            ' RefsCtr ends at 7.
            For Each mPhotStar As ReportingEngine.cPhotometricStar In mStarReport.mGlobalReportInfo.RefStars

                TextLine = "Star" & RefsCtr.ToString & ": " & mPhotStar.PhotometricCatalogName & " " & Base.UCAC4IdConverter(mPhotStar.PhotometricCatalogID)
                If mPhotStar.AAVSOLabel <> "" Then
                    TextLine = TextLine & "; AAVSO Label = " & mPhotStar.AAVSOLabel & "; RA = "
                Else
                    TextLine = TextLine & "; RA = "
                End If

                Dim tmpRA2 As Double = (mPhotStar.RAd / 15)
                TextLine = TextLine & Base.PrettyPrintRA(Base.Hours_Double_To_HHMMSS_String(tmpRA2, 2), True, 2) & "; DEC = "
                TextLine = TextLine & Base.PrettyPrintDeg(Base.Hours_Double_To_HHMMSS_String(mPhotStar.DEd, 2), True, 2) & "; "
                ' A band value of exactly 0 is treated as absent and left out of the line, so a
                ' star with only B and V values lists just those two.
                If mPhotStar.U <> 0.0# Then TextLine = TextLine & "U = " & Base.AddTrailingZeroesFrac(mPhotStar.U, 3) & "; "
                If mPhotStar.B <> 0.0# Then TextLine = TextLine & "B = " & Base.AddTrailingZeroesFrac(mPhotStar.B, 3) & "; "
                If mPhotStar.V <> 0.0# Then TextLine = TextLine & "V = " & Base.AddTrailingZeroesFrac(mPhotStar.V, 3) & "; "
                If mPhotStar.R <> 0.0# Then TextLine = TextLine & "R = " & Base.AddTrailingZeroesFrac(mPhotStar.R, 3) & "; "
                If mPhotStar.I <> 0.0# Then TextLine = TextLine & "I = " & Base.AddTrailingZeroesFrac(mPhotStar.I, 3)

                ReportWriter.WriteLine(TextLine)
                RefsCtr = RefsCtr + 1

            Next

            TextLine = " "
            ReportWriter.WriteLine(TextLine)

            TextLine = "Check star"
            ReportWriter.WriteLine(TextLine)

            ' The check star takes the number after the last reference star, which matches its
            ' column position right after the reference columns in each observation row.
            TextLine = "Star" & RefsCtr.ToString & ": " & mStarReport.mGlobalReportInfo.CheckStar.PhotometricCatalogName & " " & Base.UCAC4IdConverter(mStarReport.mGlobalReportInfo.CheckStar.PhotometricCatalogID)
            If mStarReport.mGlobalReportInfo.CheckStar.AAVSOLabel <> "" Then
                TextLine = TextLine & "; AAVSO Label = " & mStarReport.mGlobalReportInfo.CheckStar.AAVSOLabel & "; RA = "
            Else
                TextLine = TextLine & "; RA = "
            End If

            Dim tmpRA4 As Double = (mStarReport.mGlobalReportInfo.CheckStar.RAd / 15)
            TextLine = TextLine & Base.PrettyPrintRA(Base.Hours_Double_To_HHMMSS_String(tmpRA4, 2), True, 2) & "; DEC = "
            TextLine = TextLine & Base.PrettyPrintDeg(Base.Hours_Double_To_HHMMSS_String(mStarReport.mGlobalReportInfo.CheckStar.DEd, 2), True, 2) & "; "
            If mStarReport.mGlobalReportInfo.CheckStar.U <> 0.0# Then TextLine = TextLine & "U = " & Base.AddTrailingZeroesFrac(mStarReport.mGlobalReportInfo.CheckStar.U, 3) & "; "
            If mStarReport.mGlobalReportInfo.CheckStar.B <> 0.0# Then TextLine = TextLine & "B = " & Base.AddTrailingZeroesFrac(mStarReport.mGlobalReportInfo.CheckStar.B, 3) & "; "
            If mStarReport.mGlobalReportInfo.CheckStar.V <> 0.0# Then TextLine = TextLine & "V = " & Base.AddTrailingZeroesFrac(mStarReport.mGlobalReportInfo.CheckStar.V, 3) & "; "
            If mStarReport.mGlobalReportInfo.CheckStar.R <> 0.0# Then TextLine = TextLine & "R = " & Base.AddTrailingZeroesFrac(mStarReport.mGlobalReportInfo.CheckStar.R, 3) & "; "
            If mStarReport.mGlobalReportInfo.CheckStar.I <> 0.0# Then TextLine = TextLine & "I = " & Base.AddTrailingZeroesFrac(mStarReport.mGlobalReportInfo.CheckStar.I, 3)

            ReportWriter.WriteLine(TextLine)
            ' This increment lets the comp stars continue the numbering, and it makes the column
            ' header loop below count the check star.
            RefsCtr = RefsCtr + 1

            TextLine = " "
            ReportWriter.WriteLine(TextLine)

            ' Are there any comp stars?
            If mStarReport.mGlobalReportInfo.CompStars.Count >= 1 Then
                ' When there are no comp stars, this whole section, including its trailing blank
                ' line, is left out.
                TextLine = "Comp star(s)"
                ReportWriter.WriteLine(TextLine)

                ' Write out the Comparison stars
                For Each mPhotStar As ReportingEngine.cPhotometricStar In mStarReport.mGlobalReportInfo.CompStars

                    TextLine = "Star" & RefsCtr.ToString & ": " & mPhotStar.PhotometricCatalogName & " " & Base.UCAC4IdConverter(mPhotStar.PhotometricCatalogID)
                    If mPhotStar.AAVSOLabel <> "" Then
                        TextLine = TextLine & "; AAVSO Label = " & mPhotStar.AAVSOLabel & "; RA = "
                    Else
                        TextLine = TextLine & "; RA = "
                    End If

                    Dim tmpRA3 As Double = (mPhotStar.RAd / 15)
                    TextLine = TextLine & Base.PrettyPrintRA(Base.Hours_Double_To_HHMMSS_String(tmpRA3, 2), True, 2) & "; DEC = "
                    TextLine = TextLine & Base.PrettyPrintDeg(Base.Hours_Double_To_HHMMSS_String(mPhotStar.DEd, 2), True, 2) & "; "
                    If mPhotStar.U <> 0.0# Then TextLine = TextLine & "U = " & Base.AddTrailingZeroesFrac(mPhotStar.U, 3) & "; "
                    If mPhotStar.B <> 0.0# Then TextLine = TextLine & "B = " & Base.AddTrailingZeroesFrac(mPhotStar.B, 3) & "; "
                    If mPhotStar.V <> 0.0# Then TextLine = TextLine & "V = " & Base.AddTrailingZeroesFrac(mPhotStar.V, 3) & "; "
                    If mPhotStar.R <> 0.0# Then TextLine = TextLine & "R = " & Base.AddTrailingZeroesFrac(mPhotStar.R, 3) & "; "
                    If mPhotStar.I <> 0.0# Then TextLine = TextLine & "I = " & Base.AddTrailingZeroesFrac(mPhotStar.I, 3)

                    ReportWriter.WriteLine(TextLine)
                    RefsCtr = RefsCtr + 1

                Next

                TextLine = " "
                ReportWriter.WriteLine(TextLine)

            End If

            ' Write out the aperture information
            If mStarReport.mGlobalReportInfo.Aperture.Pixels = -1 Then
                ' A pixel count of -1 marks an aperture sized from each star's FWHM, so the
                ' scaling factor is shown instead of a fixed size.
                TextLine = "Star aperture: based on FWHM of star; FWHM scaling factor = " & mStarReport.mGlobalReportInfo.ApertureFWHMfactor.ToString
                ReportWriter.WriteLine(TextLine)
            Else
                TextLine = "Star aperture: " & mStarReport.mGlobalReportInfo.Aperture.Pixels.ToString & " pixels, " & Base.AddTrailingZeroesFrac(Math.Round(mStarReport.mGlobalReportInfo.Aperture.ArcSec, 2), 2) & " arcsec"
                ReportWriter.WriteLine(TextLine)
            End If

            TextLine = "Gap: " & mStarReport.mGlobalReportInfo.Gap.Pixels.ToString & " pixels, " & Base.AddTrailingZeroesFrac(Math.Round(mStarReport.mGlobalReportInfo.Gap.ArcSec, 2), 2) & " arcsec"
            ReportWriter.WriteLine(TextLine)

            TextLine = "Sky annulus: " & mStarReport.mGlobalReportInfo.SkyAnnulus.Pixels.ToString & " pixels, " & Base.AddTrailingZeroesFrac(Math.Round(mStarReport.mGlobalReportInfo.SkyAnnulus.ArcSec, 2), 2) & " arcsec"
            ReportWriter.WriteLine(TextLine)

            TextLine = " "
            ReportWriter.WriteLine(TextLine)

            ' Here we cycle through and display the MP lines
            ' Write out the header of the file
            Select Case mStarReport.mGlobalReportInfo.JDType
                ' The time column label follows JDType, and WriteObsLines reads the matching JD,
                ' HJD or BJD field for the same setting.
                Case ReportingEngine.eJDType.JD
                    TextLine = "   T (JD)    Obj1    Err    "
                Case ReportingEngine.eJDType.HJD
                    TextLine = "   T (HJD)    Obj1    Err    "
                Case ReportingEngine.eJDType.BJD
                    TextLine = "   T (BJD_TT) Obj1    Err    "
            End Select

            ' RefsCtr - 1 is the total number of stars (references, check star and comps), so this
            ' adds one StarN column per star, in the same order the rows are written. In the case
            ' of 2 references and 3 comps, the loop adds Star1 to Star6.
            For i As Integer = 1 To RefsCtr - 1
                TextLine = TextLine & "Star" & i.ToString & "   "
            Next

            TextLine = TextLine & "  Airm   Filter   Group    SkyBrightness  ExpTime LimitingMag"
            ReportWriter.WriteLine(TextLine)

            Return True

        Catch ex As Exception

            Logger.Log(Logger.LogType.ErrorM, "Unexpected error in ZALVONORReport WriteHeader: " & ex.Message, Nothing)
            Base.WaitCursor(False)
            Return False

        End Try

    End Function

    ''' <summary>Writes observations</summary>
    Public Overrides Function WriteObsLines(ByVal mStarReport As ReportingEngine.TargetStarReport, ByVal ReportWriter As StreamWriter, ByVal Logger As Logger, ByVal mGlobalVars As PhotometryForm.VariablesToBePassedToCreateReportsBGW, ByVal mCreateReportsBGW As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs) As Boolean

        Dim TextLine As String = ""
        Dim TimePrecision As Integer
        Dim MagPrecision As Integer

        Try

            ' Both precisions come from the mGlobalVars argument, not from the stored field. Times
            ' and magnitudes are rounded to these digit counts and passed to AddTrailingZeroesFrac
            ' with the same count; with TimePrecision 4, a time of 123.456789 rounds to 123.4568.
            TimePrecision = mGlobalVars.PM.MainLevel.TimePrecision
            MagPrecision = mGlobalVars.PM.MainLevel.MagPrecision

            For Each mReportLine As ReportingEngine.ReportLineInfo In mStarReport.mReportLines

                ' Have we clicked on the CANCEL button?
                If mCreateReportsBGW.CancellationPending = True Then
                    ' Exit Function returns the default False, so GenerateReport closes the file
                    ' and reports failure. Rows already written are flushed by that Close and stay
                    ' in the file.
                    e.Cancel = True
                    Exit Function
                End If

                ' Lines with an NOK label are dropped, unless FainterThan is set; those lines go
                ' on to the upper-limit branch below.
                If ErrorStatusInLine(mReportLine) = True Then
                    Continue For
                End If

                TextLine = ""
                Select Case mStarReport.mGlobalReportInfo.JDType
                    Case ReportingEngine.eJDType.JD
                        ' A zero time in the selected JD system drops the whole row.
                        If mReportLine.JDMidExp = 0.0# Then Continue For
                        TextLine = TextLine & Base.AddTrailingZeroesFrac(Math.Round(mReportLine.JDMidExp, TimePrecision), TimePrecision) & ZALVONORDelimiter
                    Case ReportingEngine.eJDType.HJD
                        If mReportLine.HJDMidExp = 0.0# Then Continue For
                        TextLine = TextLine & Base.AddTrailingZeroesFrac(Math.Round(mReportLine.HJDMidExp, TimePrecision), TimePrecision) & ZALVONORDelimiter
                    Case ReportingEngine.eJDType.BJD
                        If mReportLine.BJDMidExp = 0.0# Then Continue For
                        TextLine = TextLine & Base.AddTrailingZeroesFrac(Math.Round(mReportLine.BJDMidExp, TimePrecision), TimePrecision) & ZALVONORDelimiter
                End Select

                ' An upper-limit row puts "<" and the limiting magnitude, rounded to 2 decimals,
                ' in the magnitude column, and "na" in the error column; for example, a limit of
                ' 15.236 is written from 15.24. If the limit is invalid, the row is dropped.
                If mReportLine.FainterThan = True Then
                    ' Let's make sure we don't have INVALID values
                    If Base.InvalidDouble(mReportLine.LimMag) Then
                        Continue For
                    Else
                        TextLine = TextLine & "<" & Base.AddTrailingZeroesFrac(Math.Round(mReportLine.LimMag, 2), 2) & ZALVONORDelimiter
                        TextLine = TextLine & "na" & ZALVONORDelimiter
                    End If
                Else
                    ' A row is dropped when its target error is above 1.0 mag or its target
                    ' magnitude or error is invalid. In a transformed report, an invalid
                    ' transformed magnitude also drops the row, but the error column always shows
                    ' TargetMagError.
                    If mReportLine.TargetMagError > 1.0# Then Continue For
                    If Base.InvalidDouble(mReportLine.TargetMag) Then Continue For
                    If Base.InvalidDouble(mReportLine.TargetMagError) Then Continue For
                    If TransformedMagsReport = True Then
                        If Base.InvalidDouble(mReportLine.TargetTrfMag) Then Continue For
                        TextLine = TextLine & Base.AddTrailingZeroesFrac(Math.Round(mReportLine.TargetTrfMag, MagPrecision), MagPrecision) & ZALVONORDelimiter
                    Else
                        TextLine = TextLine & Base.AddTrailingZeroesFrac(Math.Round(mReportLine.TargetMag, MagPrecision), MagPrecision) & ZALVONORDelimiter
                    End If
                    TextLine = TextLine & Base.AddTrailingZeroesFrac(Math.Round(mReportLine.TargetMagError, MagPrecision), MagPrecision) & ZALVONORDelimiter
                End If

                ' Cycle through the RefStars
                For x As Integer = 1 To mStarReport.mGlobalReportInfo.RefStars.Count
                    ' The Try catches a RefsMag or RefsTrfMag list shorter than RefStars. A missing
                    ' or invalid magnitude prints "na", as for the comp stars, so later columns keep
                    ' their place.
                    Try
                        If Base.InvalidDouble(mReportLine.RefsMag(x - 1)) OrElse (TransformedMagsReport AndAlso Base.InvalidDouble(mReportLine.RefsTrfMag(x - 1))) Then
                            TextLine = TextLine & "na" & ZALVONORDelimiter
                            Continue For
                        End If
                    Catch ex As Exception
                        TextLine = TextLine & "na" & ZALVONORDelimiter
                        Continue For
                    End Try

                    If TransformedMagsReport = True Then
                        TextLine = TextLine & Base.AddTrailingZeroesFrac(Math.Round(mReportLine.RefsTrfMag(x - 1), MagPrecision), MagPrecision) & ZALVONORDelimiter
                    Else
                        TextLine = TextLine & Base.AddTrailingZeroesFrac(Math.Round(mReportLine.RefsMag(x - 1), MagPrecision), MagPrecision) & ZALVONORDelimiter
                    End If
                Next

                ' Check stars
                If Base.InvalidDouble(mReportLine.CheckMag) Then Continue For
                ' An invalid check magnitude, or in a transformed report an invalid transformed
                ' check magnitude, drops the whole row instead of printing "na". These Continue
                ' For statements sit outside the inner loops, so they move on to the next report
                ' line.
                If TransformedMagsReport = True Then
                    If Base.InvalidDouble(mReportLine.CheckTrfMag) Then Continue For
                    TextLine = TextLine & Base.AddTrailingZeroesFrac(Math.Round(mReportLine.CheckTrfMag, MagPrecision), MagPrecision) & ZALVONORDelimiter
                Else
                    TextLine = TextLine & Base.AddTrailingZeroesFrac(Math.Round(mReportLine.CheckMag, MagPrecision), MagPrecision) & ZALVONORDelimiter
                End If

                ' Now deal with the Comp stars
                For x As Integer = 1 To mStarReport.mGlobalReportInfo.CompStars.Count
                    ' OrElse short-circuits, so the index is checked against CompsMag.Count before
                    ' CompsMag(x - 1) is read. A short list therefore gives "na" in the remaining
                    ' comp columns instead of an exception.
                    If (x - 1 >= mReportLine.CompsMag.Count) OrElse IsNothing(mReportLine.CompsMag(x - 1)) OrElse
                    Base.InvalidDouble(mReportLine.CompsMag(x - 1)) Then
                        TextLine = TextLine & "na" & ZALVONORDelimiter
                    Else
                        If TransformedMagsReport = True Then
                            ' An invalid transformed magnitude also prints "na" in this column.
                            If Base.InvalidDouble(mReportLine.CompsTrfMag(x - 1)) Then
                                TextLine = TextLine & "na" & ZALVONORDelimiter
                            Else
                                TextLine = TextLine & Base.AddTrailingZeroesFrac(Math.Round(mReportLine.CompsTrfMag(x - 1), MagPrecision), MagPrecision) & ZALVONORDelimiter
                            End If
                        Else
                            TextLine = TextLine & Base.AddTrailingZeroesFrac(Math.Round(mReportLine.CompsMag(x - 1), MagPrecision), MagPrecision) & ZALVONORDelimiter
                        End If
                    End If
                Next

                ' Left with the Airmass, Filter, and Group info
                TextLine = TextLine & Base.AddTrailingZeroesFrac(Math.Round(mReportLine.Airmass, 3), 3) & ZALVONORDelimiter
                ' Had we Bayer split the image, then we correct the filter label accordingly
                If mStarReport.mGlobalReportInfo.BayerSplitFile = True Then
                    ' Relabelling applies only to untransformed Bayer-split data: R, V and B
                    ' become TR, TG and TB, and other filter names pass through unchanged. The new
                    ' label is written back into mReportLine.Filter itself, not just into the
                    ' output text.
                    If TransformedMagsReport = False Then
                        If mReportLine.Filter = "R" Then
                            mReportLine.Filter = "TR"
                        ElseIf mReportLine.Filter = "V" Then
                            mReportLine.Filter = "TG"
                        ElseIf mReportLine.Filter = "B" Then
                            mReportLine.Filter = "TB"
                        End If
                    End If
                End If
                ' "Clear" becomes "CV" in every report type, and under Option Compare Text this
                ' match ignores case.
                If mReportLine.Filter = "Clear" Then mReportLine.Filter = "CV"
                TextLine = TextLine & mReportLine.Filter & ZALVONORDelimiter

                ' The Group column holds a value only in transformed reports. Otherwise it holds
                ' "na", so every row keeps the same number of columns.
                If TransformedMagsReport = True Then
                    TextLine = TextLine & mReportLine.Group.ToString & ZALVONORDelimiter
                Else
                    TextLine = TextLine & "na" & ZALVONORDelimiter
                End If
                ' Sky brightness, exposure time and limiting magnitude are rounded to 2, 1 and 1
                ' decimals. The delimiter after the last value leaves a trailing space on every
                ' row.
                TextLine = TextLine & Base.AddTrailingZeroesFrac(Math.Round(mReportLine.SkyBrightness, 2), 2) & ZALVONORDelimiter
                TextLine = TextLine & Base.AddTrailingZeroesFrac(Math.Round(mReportLine.ExpTime, 1), 1) & ZALVONORDelimiter
                TextLine = TextLine & Base.AddTrailingZeroesFrac(Math.Round(mReportLine.LimMag, 1), 1) & ZALVONORDelimiter

                ReportWriter.WriteLine(TextLine)

            Next

            ' Reaching this point means every report line was either written or skipped; skipped
            ' lines leave nothing in the file.
            Return True

        Catch ex As Exception

            Logger.Log(Logger.LogType.ErrorM, "Unexpected error in ZALVONORReport WriteObsLines: " & ex.Message, Nothing)
            Base.WaitCursor(False)
            Return False

        End Try

    End Function

End Class
