' Writes one photometry report as a comma-separated text file. GenerateReport opens the output
' file, then calls WriteHeader for the column titles and WriteObsLines for one row per observation
' in the TargetStarReport. Both writers build their columns in the same order and both read the
' TransformedMagsReport field that GenerateReport sets from the report type, so GenerateReport has
' to run first. The number of Ref, Check and Comp columns follows the RefStars and CompStars lists
' of the report's global info, and most missing values become empty cells rather than dropped
' cells. Option Compare Text makes every string comparison here case-insensitive, including the
' report type, the filter names and the verification text.
Option Compare Text

Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports PhotoRT.ReportingEngine

''' <summary>
''' Overrides the three report steps of BaseReport for the CSV layout; the fields below carry state
''' from GenerateReport into the two writer methods.
''' </summary>
Public Class CSVReport
    Inherits BaseReport

    ''' <summary>
    ''' Appended after every header title and every row cell, so changing it changes the header and
    ''' the rows together.
    ''' </summary>
    Dim CSVDelimiter As String = ","
    Dim ShortName As String = ""
    ''' <summary>
    ''' Copy of the settings object handed to GenerateReport; WriteObsLines has a parameter with the
    ''' same name that shadows this field inside it.
    ''' </summary>
    Dim mGlobalVars As PhotometryForm.VariablesToBePassedToCreateReportsBGW
    ''' <summary>
    ''' Set by GenerateReport and read by WriteObsLines, which stops its row loop when this worker
    ''' reports a pending cancellation.
    ''' </summary>
    Dim ReportsBGW As BackgroundWorker
    ''' <summary>
    ''' Selects the transformed layout: the main magnitude columns show the transformed values, and
    ''' an extra Group and untransformed (MagUtf) block is written before the error columns.
    ''' </summary>
    Dim TransformedMagsReport As Boolean = False
    ''' <summary>
    ''' Returns True only when both the header and every row were written; a failed writer, a
    ''' cancellation or any exception closes the file and returns False, with exceptions logged.
    ''' </summary>
    Public Overrides Function GenerateReport(ByVal mStarReport As ReportingEngine.TargetStarReport, ByVal ReportType As String, ByVal Logger As Logger, ByVal pGlobalVars As PhotometryForm.VariablesToBePassedToCreateReportsBGW, ByVal mCreateReportsBGW As BackgroundWorker, ByVal e As DoWorkEventArgs, Optional ByVal NbrReports As Integer = 0) As Boolean
        Dim ReportWriter As StreamWriter
        Try
            WaitCursor(True)
            mGlobalVars = pGlobalVars
            ReportsBGW = mCreateReportsBGW

            ' Matches regardless of case under Option Compare Text; the flag is only ever set to
            ' True here and is not cleared, so it stays True for later calls on the same instance.
            If ReportType = "CSV TransCorr" Then TransformedMagsReport = True

            Dim ReportName As String = BuildReportFileName("CSV", ReportType, mStarReport, mGlobalVars)

            ' Passing False gives UTF-8 without a byte order mark, so the first header title
            ' starts at the first byte of the file.
            Dim UTF8enc As New UTF8Encoding(False)
            ' The False argument means an existing file of the same name is overwritten, not
            ' appended to.
            ReportWriter = My.Computer.FileSystem.OpenTextFileWriter(ReportName, False, UTF8enc)

            ' The header must be written before the rows because it fixes the column order that
            ' each row repeats.
            If WriteHeader(mStarReport, ReportWriter, Logger) = False Then
                WaitCursor(False)
                ReportWriter.Close()
                Return False
            End If

            ' Exit Function leaves the Boolean result at its default, so a cancellation here
            ' returns False with e.Cancel set for the worker.
            If mCreateReportsBGW.CancellationPending Then
                e.Cancel = True
                ReportWriter.Close()
                WaitCursor(False)
                Exit Function
            End If

            ' A cancellation inside WriteObsLines also ends in False here, so the file is closed
            ' with whatever rows were already written.
            If WriteObsLines(mStarReport, ReportWriter, Logger, mGlobalVars, mCreateReportsBGW, e) = False Then
                WaitCursor(False)
                ReportWriter.Close()
                Return False
            End If

            ReportWriter.Close()
            WaitCursor(False)
            Return True
        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "Unexpected error in CSVReport GenerateReport: " + ex.Message, Nothing)
            WaitCursor(False)
            ' ReportWriter is Nothing when the error came before the file was opened; the inner
            ' Try absorbs any error from Close so the method still returns False.
            Try
                ReportWriter.Close()
            Catch exx As Exception

            End Try
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds the single header line. For example, with two reference stars, one comparison star
    ''' and the untransformed layout it writes 33 titles: 5 target columns, 2 Ref, Check and 1 Comp
    ''' magnitudes, 15 fixed columns, 5 instrumental magnitudes and 4 magnitude errors. The
    ''' transformed layout adds Group plus 5 MagUtf titles, giving 39.
    ''' </summary>
    Public Overrides Function WriteHeader(mStarReport As ReportingEngine.TargetStarReport, ReportWriter As StreamWriter, Logger As Logger) As Boolean
        Try
            Dim l As String = "Filename" & CSVDelimiter
            l = l + "Target star" & CSVDelimiter
            ' Only the matching time scale gets a column; a JDType outside these three cases
            ' writes no time title, and WriteObsLines then writes no time cell either, so the two
            ' stay aligned.
            Select Case mStarReport.mGlobalReportInfo.JDType
                Case eJDType.JD
                    l = l + "JD MidExp" & CSVDelimiter
                Case eJDType.HJD
                    l = l + "HJD MidExp" & CSVDelimiter
                Case eJDType.BJD
                    l = l + "BJD MidExp" & CSVDelimiter
            End Select
            ' The Tf suffix marks transformed magnitudes; the same suffix choice repeats for the
            ' Ref, Check and Comp magnitude titles below.
            If TransformedMagsReport Then l = l + "Target MagTf" & CSVDelimiter Else l = l + "Target Mag" & CSVDelimiter
            l = l + "Target MagErr" & CSVDelimiter
            Dim Count As Int16 = 6 ' columns count
            Dim LoopCtrRefStar As Int16 = 0
            ' Ref and Comp titles are numbered from 1 in list order, and each later block loops
            ' over the same lists, so Ref-2 in every block refers to the same star.
            For Each RefStar As cPhotometricStar In mStarReport.mGlobalReportInfo.RefStars
                LoopCtrRefStar += 1
                If TransformedMagsReport Then l = l + "Ref-" + LoopCtrRefStar.ToString + " MagTf" & CSVDelimiter Else l = l + "Ref-" + LoopCtrRefStar.ToString + " Mag" & CSVDelimiter
                Count += 1
            Next
            If TransformedMagsReport Then l = l + "Check MagTf" & CSVDelimiter Else l = l + "Check Mag" & CSVDelimiter

            Dim LoopCtrCompStar As Int16 = 0
            For Each CompStar As cPhotometricStar In mStarReport.mGlobalReportInfo.CompStars
                LoopCtrCompStar += 1
                If TransformedMagsReport Then l = l + "Comp-" + LoopCtrCompStar.ToString + " MagTf" & CSVDelimiter Else l = l + "Comp-" + LoopCtrCompStar.ToString + " Mag" & CSVDelimiter
                Count += 1
            Next

            ' Verification and Denial reason follow Filter; WriteObsLines fills them only after it
            ' has built the diagnostic columns that come next.
            l = l + "Filter" & CSVDelimiter
            l = l + "Verification" & CSVDelimiter
            l = l + "Denial reason" & CSVDelimiter
            l = l + "Target X" & CSVDelimiter
            l = l + "Target Y" & CSVDelimiter
            l = l + "Target SNR" & CSVDelimiter
            l = l + "Master SNR" & CSVDelimiter
            l = l + "ZeroPointError" & CSVDelimiter
            l = l + "Eccentricity" & CSVDelimiter
            ' The doubled quote inside the literal puts a single double-quote character into the
            ' title, giving AvgFWHM (").
            l = l + "AvgFWHM ("")" & CSVDelimiter
            l = l + "Star aper. (p)" & CSVDelimiter
            l = l + "Airmass" & CSVDelimiter
            l = l + "Exp time (s)" & CSVDelimiter
            l = l + "Sky brightness" & CSVDelimiter
            l = l + "Limiting mag" & CSVDelimiter

            ' Instrumental magnitudes follow the same Target, Ref, Check, Comp order as the
            ' magnitude block above.
            l = l + "Target InMag" & CSVDelimiter
            LoopCtrRefStar = 0
            For Each RefStar As cPhotometricStar In mStarReport.mGlobalReportInfo.RefStars
                LoopCtrRefStar += 1
                l = l + "Ref-" + LoopCtrRefStar.ToString + " InMag" & CSVDelimiter
                Count += 1
            Next
            l = l + "Check InMag" & CSVDelimiter
            LoopCtrCompStar = 0
            For Each CompStar As cPhotometricStar In mStarReport.mGlobalReportInfo.CompStars
                LoopCtrCompStar += 1
                l = l + "Comp-" + LoopCtrCompStar.ToString + " InMag" & CSVDelimiter
                Count += 1
            Next

            ' These titles exist only in the transformed layout and match the Group and
            ' untransformed magnitude cells that WriteObsLines writes under the same flag.
            If TransformedMagsReport Then
                l = l + "Group" + CSVDelimiter

                l = l + "Target MagUtf" & CSVDelimiter
                LoopCtrRefStar = 0
                For Each RefStar As cPhotometricStar In mStarReport.mGlobalReportInfo.RefStars
                    LoopCtrRefStar += 1
                    l = l + "Ref-" + LoopCtrRefStar.ToString + " MagUtf" & CSVDelimiter
                    Count += 1
                Next
                l = l + "Check MagUtf" & CSVDelimiter
                LoopCtrCompStar = 0
                For Each CompStar As cPhotometricStar In mStarReport.mGlobalReportInfo.CompStars
                    LoopCtrCompStar += 1
                    l = l + "Comp-" + LoopCtrCompStar.ToString + " MagUtf" & CSVDelimiter
                    Count += 1
                Next
            End If

            ' The error block is always last, so its columns sit at the end of each row in both
            ' layouts.
            LoopCtrRefStar = 0
            For Each RefStar As cPhotometricStar In mStarReport.mGlobalReportInfo.RefStars
                LoopCtrRefStar += 1
                l = l + "Ref-" + LoopCtrRefStar.ToString + " MagErr" & CSVDelimiter
                Count += 1
            Next
            l = l + "Check MagErr" & CSVDelimiter
            LoopCtrCompStar = 0
            For Each CompStar As cPhotometricStar In mStarReport.mGlobalReportInfo.CompStars
                LoopCtrCompStar += 1
                l = l + "Comp-" + LoopCtrCompStar.ToString + " MagErr" & CSVDelimiter
                Count += 1
            Next

            ' Every title was followed by a delimiter; the one after the final title is dropped
            ' before the line is written.
            l = StringRemoveLastChar(l)

            ReportWriter.WriteLine(l)

            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Writes one CSV row per entry of mReportLines in header order. The row is assembled in two
    ''' strings: l holds the columns up to Filter, and l2 collects the diagnostic columns. The
    ''' Verification and Denial reason cells sit between them but depend on errors found while
    ''' building l2, so they are appended to l only after l2 is complete.
    ''' </summary>
    Public Overrides Function WriteObsLines(mStarReport As ReportingEngine.TargetStarReport, ReportWriter As StreamWriter, Logger As Logger, mGlobalVars As PhotometryForm.VariablesToBePassedToCreateReportsBGW, mCreateReportsBGW As BackgroundWorker, e As DoWorkEventArgs) As Boolean
        Try
            Dim l As String = ""
            ' Format strings are built once from the settings and reused for every row.
            Dim TimeFormatString As String = BuildTimeFormatString(mGlobalVars.PM)
            Dim MagFormatString As String = BuildMagFormatString(mGlobalVars.PM)
            Dim FormatString_1 As String = BuildFormatString(1)
            Dim FormatString_2 As String = BuildFormatString(2)
            Dim FormatString_3 As String = BuildFormatString(3)
            Dim FormatString_4 As String = BuildFormatString(4)
            ' Holds OK or NOK for the current row and is reset at the start of each row.
            Dim XSLT_DataKeepOK As String = "OK"
            For Each ObsLine As ReportLineInfo In mStarReport.mReportLines
                ' Cancellation through the worker parameter sets e.Cancel and exits with the
                ' default result False; the field check below only ends the loop, after which the
                ' method returns True.
                If mCreateReportsBGW.CancellationPending Then
                    e.Cancel = True
                    Exit Function
                End If
                If ReportsBGW.CancellationPending = True Then
                    Exit For
                End If
                Dim MultipleRefs As Boolean = False
                Dim ErrMessage As String = ""
                If ObsLine.RefsMag.Count > 1 Then MultipleRefs = True
                XSLT_DataKeepOK = "OK"
                ' A row already flagged by ErrorStatusInLine is marked NOK even when no cell below
                ' records an error message.
                If ErrorStatusInLine(ObsLine, ErrMessage) = True Then XSLT_DataKeepOK = "NOK"

                ' Only the file name is kept, without its folder.
                l = Path.GetFileName(ObsLine.FitsFileName) + CSVDelimiter
                l = l + mStarReport.TargetName + CSVDelimiter
                ' Uses the same JDType switch as WriteHeader so the time cell lands under the
                ' matching title.
                Select Case mStarReport.mGlobalReportInfo.JDType
                    Case eJDType.JD
                        l = l + FormatCell(ObsLine.JDMidExp, TimeFormatString, True) + CSVDelimiter
                    Case eJDType.HJD
                        l = l + FormatCell(ObsLine.HJDMidExp, TimeFormatString, True) + CSVDelimiter
                    Case eJDType.BJD
                        l = l + FormatCell(ObsLine.BJDMidExp, TimeFormatString, True) + CSVDelimiter
                End Select

                ' When the target was too faint to measure, the magnitude cell shows an upper
                ' limit from the limiting magnitude and the error cell shows na.
                If ObsLine.FainterThan = True Then
                    ' target not visible, limiting mag used: change the formatting
                    If InvalidDouble(ObsLine.LimMag) Then
                        ErrMessage = "Limiting mag calculation failed"
                        l = l + CSVDelimiter
                    Else
                        ' Rounded to two decimals and prefixed with <; for example a LimMag of
                        ' 15.347 becomes <15.35. Math.Round rounds exact midpoints to even.
                        l = l + "<" + AddTrailingZeroesFrac(Math.Round(ObsLine.LimMag, 2), 2) + CSVDelimiter
                    End If
                    l = l + "na" & CSVDelimiter
                Else
                    ' normal formatting
                    If InvalidDouble(ObsLine.TargetMag) Then
                        ErrMessage = "Invalid Target Mag"
                        l = l + CSVDelimiter
                    ElseIf TransformedMagsReport AndAlso InvalidDouble(ObsLine.TargetTrfMag) Then
                        ErrMessage = "Transformation Correction not possible"
                        l = l + CSVDelimiter + CSVDelimiter
                    Else
                        If TransformedMagsReport Then l = l + FormatCell(ObsLine.TargetTrfMag, MagFormatString, True) + CSVDelimiter Else l = l + FormatCell(ObsLine.TargetMag, MagFormatString, True) + CSVDelimiter
                        ' A magnitude error above 1.0 is treated as unusable: the cell is left
                        ' empty and the row is marked NOK.
                        If ObsLine.TargetMagError > 1.0 Then
                            ErrMessage = "Target MagErr >= 1.0"
                            l = l + CSVDelimiter
                        ElseIf InvalidDouble(ObsLine.TargetMagError) Then
                            ErrMessage = "Invalid Target MagErr"
                            l = l + CSVDelimiter
                        Else
                            l = l + FormatCell(ObsLine.TargetMagError, MagFormatString, True) + CSVDelimiter
                        End If
                    End If
                End If
                Dim RefStarCounter As Short = 0
                For Each refstar As cPhotometricStar In mStarReport.mGlobalReportInfo.RefStars
                    RefStarCounter = RefStarCounter + 1
                    ' Indexes RefsMag by the star's position in RefStars; if the row holds fewer
                    ' values, the resulting exception is caught below and leaves an empty cell, so
                    ' the columns stay aligned.
                    Try
                        If InvalidDouble(ObsLine.RefsMag(RefStarCounter - 1)) Then
                            ErrMessage = "Invalid RefStar Mag"
                            l = l + CSVDelimiter
                        Else
                            If TransformedMagsReport AndAlso InvalidDouble(ObsLine.RefsTrfMag(RefStarCounter - 1)) Then
                                ErrMessage = "Transformation Correction not possible"
                                l = l + CSVDelimiter
                            Else
                                If TransformedMagsReport Then l = l + FormatCell(ObsLine.RefsTrfMag(RefStarCounter - 1), MagFormatString, True) + CSVDelimiter Else l = l + FormatCell(ObsLine.RefsMag(RefStarCounter - 1), MagFormatString, True) + CSVDelimiter
                            End If
                        End If
                    Catch ex2 As Exception
                        ErrMessage = "Invalid RefStar Mag"
                        l = l + CSVDelimiter
                    End Try
                Next

                ' ErrMessage keeps only the most recent error, so a later failing cell replaces
                ' the reason recorded by an earlier one.
                If InvalidDouble(ObsLine.CheckMag) Then
                    ErrMessage = "Invalid CheckStar Mag"
                    l = l + CSVDelimiter
                ElseIf TransformedMagsReport AndAlso InvalidDouble(ObsLine.CheckTrfMag) Then
                    ErrMessage = "Transformation Correction not possible"
                    l = l + CSVDelimiter
                Else
                    If TransformedMagsReport Then l = l + FormatCell(ObsLine.CheckTrfMag, MagFormatString, True) + CSVDelimiter Else l = l + FormatCell(ObsLine.CheckMag, MagFormatString, True) + CSVDelimiter
                End If

                Dim CompStarCounter As Short = 0
                For Each cmpstar As cPhotometricStar In mStarReport.mGlobalReportInfo.CompStars
                    CompStarCounter = CompStarCounter + 1
                    ' Bounds are checked before indexing, so a row with fewer comparison
                    ' magnitudes than CompStars gets empty cells for the missing stars.
                    If CompStarCounter - 1 >= ObsLine.CompsMag.Count OrElse IsNothing(ObsLine.CompsMag(CompStarCounter - 1)) OrElse InvalidDouble(ObsLine.CompsMag(CompStarCounter - 1)) Then
                        ErrMessage = "Invalid CompStar Mag"
                        l = l + CSVDelimiter
                    Else
                        If TransformedMagsReport AndAlso InvalidDouble(ObsLine.CompsTrfMag(CompStarCounter - 1)) Then
                            ErrMessage = "Transformation Correction not possible"
                            l = l + CSVDelimiter
                        Else
                            If TransformedMagsReport Then l = l + FormatCell(ObsLine.CompsTrfMag(CompStarCounter - 1), MagFormatString, True) + CSVDelimiter Else l = l + FormatCell(ObsLine.CompsMag(CompStarCounter - 1), MagFormatString, True) + CSVDelimiter
                        End If
                    End If
                Next

                ' For Bayer-split files in the untransformed layout, R, V and B become TR, TG and
                ' TB. The change is written back into ObsLine.Filter, so the stored report line
                ' keeps the new name after this call.
                If mStarReport.mGlobalReportInfo.BayerSplitFile = True Then
                    If TransformedMagsReport = False Then
                        Select Case ObsLine.Filter
                            Case "R"
                                ObsLine.Filter = "TR"
                            Case "V"
                                ObsLine.Filter = "TG"
                            Case "B"
                                ObsLine.Filter = "TB"
                        End Select
                    End If
                End If

                ' Also changes the stored report line; a later pass over the same report sees CV
                ' instead of Clear.
                If ObsLine.Filter = "Clear" Then ObsLine.Filter = "CV"

                l = l + ObsLine.Filter + CSVDelimiter
                ' Diagnostic columns are collected separately because the errors they record
                ' decide the Verification cell, which must come before them in the row.
                Dim l2 As String = ""
                ' Pixel positions are rounded to whole numbers; Math.Round rounds exact midpoints
                ' to even, so 12.5 becomes 12.
                l2 = l2 + Math.Round(ObsLine.TargetPosX, 0).ToString + CSVDelimiter
                l2 = l2 + Math.Round(ObsLine.TargetPosY, 0).ToString + CSVDelimiter
                If InvalidDouble(ObsLine.TargetSNR) Then
                    ErrMessage = "Invalid SNR value"
                    l2 = l2 + CSVDelimiter
                Else
                    l2 = l2 + FormatCell(ObsLine.TargetSNR, FormatString_1, True) + CSVDelimiter
                End If
                ' With an ensemble mean or weighted-mean comparison there is no single master
                ' star, so the cell shows the method name instead of a number and no error is
                ' recorded.
                If InvalidDouble(ObsLine.MasterSNR) Then
                    If mGlobalVars.PM.MainLevel.EnsembleWMeanRBChecked Then
                        l2 = l2 + "Ensemble WMean" + CSVDelimiter
                    ElseIf mGlobalVars.PM.MainLevel.EnsembleMeanRBChecked Then
                        l2 = l2 + "Ensemble Mean" + CSVDelimiter
                    Else
                        ErrMessage = "Invalid Master SNR value"
                        l2 = l2 + CSVDelimiter
                    End If
                Else
                    l2 = l2 + FormatCell(ObsLine.MasterSNR, FormatString_1, False) + CSVDelimiter
                End If
                If InvalidDouble(ObsLine.ZeroPointError) Then
                    ErrMessage = "Invalid Zero Point Error value"
                    l2 = l2 + CSVDelimiter
                Else
                    l2 = l2 + FormatCell(ObsLine.ZeroPointError, FormatString_4, False) + CSVDelimiter
                End If
                If InvalidDouble(ObsLine.Flatness) Then
                    ErrMessage = "Invalid Eccentricity value"
                    l2 = l2 + CSVDelimiter
                Else
                    l2 = l2 + FormatCell(ObsLine.Flatness, FormatString_2, False) + CSVDelimiter
                End If
                If InvalidDouble(ObsLine.FWHM) Then
                    ErrMessage = "Invalid FWHM value"
                    l2 = l2 + CSVDelimiter
                ElseIf ObsLine.FWHM = 0 Then
                    l2 = l2 + "na" + CSVDelimiter
                Else
                    l2 = l2 + FormatCell(ObsLine.FWHM, FormatString_2, False) + CSVDelimiter
                End If
                ' An aperture of -1 pixels means it is derived from the seeing: FWHM times
                ' ApertureFWHMfactor, divided by the image scale in arcseconds per pixel.
                If mStarReport.mGlobalReportInfo.Aperture.Pixels = -1 Then
                    If ObsLine.FWHM <> 0 Then
                        ' For example, an FWHM of 3.0, a factor of 2 and a scale of 1.5 give 3.0 ×
                        ' 2 / 1.5 = 4.0 pixels before formatting.
                        l2 = l2 + FormatCell(ObsLine.FWHM * mStarReport.mGlobalReportInfo.ApertureFWHMfactor / mStarReport.mGlobalReportInfo.ImageScaleArcSecPix, FormatString_2, False) + CSVDelimiter
                    Else
                        ErrMessage = "Invalid Star aperture value"
                        l2 = l2 + CSVDelimiter
                    End If
                Else
                    ' A fixed aperture is the same for every row, so this cell repeats one value
                    ' down the column.
                    If InvalidDouble(mStarReport.mGlobalReportInfo.Aperture.Pixels) Then
                        ErrMessage = "Invalid Star aperture value"
                        l2 = l2 + CSVDelimiter
                    Else
                        l2 = l2 + FormatCell(mStarReport.mGlobalReportInfo.Aperture.Pixels, FormatString_2, False) + CSVDelimiter
                    End If
                End If
                If InvalidDouble(ObsLine.Airmass) Then
                    ErrMessage = "Invalid Airmass value"
                    l2 = l2 + CSVDelimiter
                Else
                    l2 = l2 + FormatCell(ObsLine.Airmass, FormatString_3, False) + CSVDelimiter
                End If
                If InvalidDouble(ObsLine.ExpTime) Then
                    ErrMessage = "Invalid Exposure time value"
                    l2 = l2 + CSVDelimiter
                Else
                    l2 = l2 + FormatCell(ObsLine.ExpTime, FormatString_1, False) + CSVDelimiter
                End If
                If InvalidDouble(ObsLine.SkyBrightness) Then
                    ErrMessage = "Invalid Sky brightness value"
                    l2 = l2 + CSVDelimiter
                Else
                    l2 = l2 + FormatCell(ObsLine.SkyBrightness, FormatString_2, False) + CSVDelimiter
                End If

                If InvalidDouble(ObsLine.LimMag) Then
                    ErrMessage = "Invalid Limiting mag value"
                    l2 = l2 + CSVDelimiter
                Else
                    l2 = l2 + FormatCell(ObsLine.LimMag, FormatString_2, False) + CSVDelimiter
                End If

                ' Instrumental magnitudes pass False for ZeroIsBlank, so a value of 0 is printed
                ' rather than left blank.
                If InvalidDouble(ObsLine.TargetInstrMag) Then
                    ErrMessage = "Invalid TargetStar Instr mag"
                    l2 = l2 + CSVDelimiter
                Else
                    l2 = l2 + FormatCell(ObsLine.TargetInstrMag, MagFormatString, False) + CSVDelimiter
                End If
                RefStarCounter = 0
                For Each refstar As cPhotometricStar In mStarReport.mGlobalReportInfo.RefStars
                    RefStarCounter = RefStarCounter + 1
                    ' Same exception-as-empty-cell handling as the Ref magnitude loop, keeping the
                    ' column count equal to the RefStars count.
                    Try
                        If InvalidDouble(ObsLine.RefsInstrMag(RefStarCounter - 1)) Then
                            ErrMessage = "Invalid RefStar Instr mag"
                            l2 = l2 + CSVDelimiter
                        Else
                            l2 = l2 + FormatCell(ObsLine.RefsInstrMag(RefStarCounter - 1), MagFormatString, False) + CSVDelimiter
                        End If
                    Catch ex2 As Exception
                        ErrMessage = "Invalid RefStar Instr mag"
                        l2 = l2 + CSVDelimiter
                    End Try
                Next
                If InvalidDouble(ObsLine.CheckInstrMag) Then
                    ErrMessage = "Invalid CheckStar Instr mag"
                    l2 = l2 + CSVDelimiter
                Else
                    l2 = l2 + FormatCell(ObsLine.CheckInstrMag, MagFormatString, False) + CSVDelimiter
                End If

                CompStarCounter = 0
                For Each cmpstar As cPhotometricStar In mStarReport.mGlobalReportInfo.CompStars
                    CompStarCounter = CompStarCounter + 1
                    ' Unlike the other cells, a missing comparison value here prints the word
                    ' invalid and records no error message, so it does not change the Verification
                    ' cell.
                    If CompStarCounter - 1 >= ObsLine.CompsMag.Count OrElse IsNothing(ObsLine.CompsMag(CompStarCounter - 1)) OrElse InvalidDouble(ObsLine.CompsInstrMag(CompStarCounter - 1)) Then
                        l2 = l2 + "invalid" + CSVDelimiter
                    Else
                        l2 = l2 + FormatCell(ObsLine.CompsInstrMag(CompStarCounter - 1), MagFormatString, False) + CSVDelimiter
                    End If
                Next

                ' Any recorded error message or an earlier NOK flag makes the row NOK and writes
                ' the last message as the denial reason; otherwise the reason cell is left empty.
                If ErrMessage <> "" Or XSLT_DataKeepOK <> "OK" Then
                    l = l + "NOK" & CSVDelimiter & ErrMessage & CSVDelimiter
                Else
                    l = l + "OK" & CSVDelimiter & CSVDelimiter
                End If

                ' The diagnostic columns are joined only now, after the verification cells, to
                ' match the header order.
                l = l + l2

                ' Error messages recorded from here to the end of the row are not written into it,
                ' since its verification cells are already in place.
                If TransformedMagsReport Then
                    l = l + ObsLine.Group.ToString + CSVDelimiter
                    l = l + FormatCell(ObsLine.TargetMag, MagFormatString, False) + CSVDelimiter
                    ' Untransformed magnitudes for the MagUtf columns; the index check against
                    ' RefsMag.Count leaves an empty cell for each missing value instead of raising
                    ' an error.
                    For RefIndex As Integer = 0 To mStarReport.mGlobalReportInfo.RefStars.Count - 1
                        If RefIndex >= ObsLine.RefsMag.Count OrElse InvalidDouble(ObsLine.RefsMag(RefIndex)) Then
                            ErrMessage = "Invalid RefStar Mag"
                            l = l + CSVDelimiter
                        Else
                            l = l + FormatCell(ObsLine.RefsMag(RefIndex), MagFormatString, False) + CSVDelimiter
                        End If
                    Next
                    If InvalidDouble(ObsLine.CheckMag) Then
                        ErrMessage = "Invalid CheckStar Mag"
                        l = l + CSVDelimiter
                    Else
                        l = l + FormatCell(ObsLine.CheckMag, MagFormatString, False) + CSVDelimiter
                    End If
                    For CompIndex As Integer = 0 To mStarReport.mGlobalReportInfo.CompStars.Count - 1
                        If CompIndex >= ObsLine.CompsMag.Count OrElse InvalidDouble(ObsLine.CompsMag(CompIndex)) Then
                            ErrMessage = "Invalid CompStar Mag"
                            l = l + CSVDelimiter
                        Else
                            l = l + FormatCell(ObsLine.CompsMag(CompIndex), MagFormatString, False) + CSVDelimiter
                        End If
                    Next
                End If

                ' Magnitude errors for Ref, Check and Comp stars close the row in both layouts,
                ' matching the final header block.
                For RefIndex As Integer = 0 To mStarReport.mGlobalReportInfo.RefStars.Count - 1
                    If RefIndex >= ObsLine.RefsMagError.Count OrElse InvalidDouble(ObsLine.RefsMagError(RefIndex)) Then
                        ErrMessage = "Invalid RefStar MagErr"
                        l = l + CSVDelimiter
                    Else
                        l = l + FormatCell(ObsLine.RefsMagError(RefIndex), MagFormatString, False) + CSVDelimiter
                    End If
                Next
                If InvalidDouble(ObsLine.CheckMagError) Then
                    ErrMessage = "Invalid CheckStar MagErr"
                    l = l + CSVDelimiter
                Else
                    l = l + FormatCell(ObsLine.CheckMagError, MagFormatString, False) + CSVDelimiter
                End If
                For CompIndex As Integer = 0 To mStarReport.mGlobalReportInfo.CompStars.Count - 1
                    If CompIndex >= ObsLine.CompsMagError.Count OrElse InvalidDouble(ObsLine.CompsMagError(CompIndex)) Then
                        ErrMessage = "Invalid CompStar MagErr"
                        l = l + CSVDelimiter
                    Else
                        l = l + FormatCell(ObsLine.CompsMagError(CompIndex), MagFormatString, False) + CSVDelimiter
                    End If
                Next

                ' Drops the delimiter left after the final cell so the row ends on a value.
                l = StringRemoveLastChar(l)

                ReportWriter.WriteLine(l)
            Next
            Return True
        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "Unexpected error in CSVReport WriteObsLines: " + ex.Message, Nothing)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' A value of exactly 0 becomes an empty cell when ZeroIsBlank is True. Other values are
    ''' formatted with Double.ToString using the invariant culture's number format.
    ''' </summary>
    Private Function FormatCell(cVal As Double, FormatString As String, Optional ZeroIsBlank As Boolean = True) As String
        If cVal = 0 AndAlso ZeroIsBlank Then
            Return ""
        Else
            ' The invariant culture always uses a period as the decimal separator, so formatted
            ' numbers never contain a comma that would clash with the delimiter.
            Return cVal.ToString(FormatString, CultureInfo.InvariantCulture)
        End If
    End Function

End Class
