' Builds an Excel workbook report for one target star through Excel COM interop, running inside a
' BackgroundWorker. GenerateReport starts a fresh Excel instance and records which EXCEL processes
' appeared with it. It copies the template to the report file, reopens it, then writes the header,
' observation rows and light curve in that order. Row is a shared cursor that each writer reads
' and advances. Cancellation is checked between stages, and failures and cancellations go through
' CleanUp, which closes the workbook, quits Excel and kills only the Excel processes this report
' spawned.
Option Compare Text
Option Explicit On

Imports System.ComponentModel                                 'Needed for BackgroundWorker
Imports System.IO


Partial Public Class ExcelReport
    Inherits BaseReport
    ''' <summary>
    ''' These initializers start an Excel instance and workbook when the object is built. That
    ''' instance already exists when GenerateReport takes its process snapshot, so it is never added
    ''' to spawnedExcelProcessIds.
    ''' </summary>
    Public ExcelApp As New Microsoft.Office.Interop.Excel.Application
    Dim WB As Microsoft.Office.Interop.Excel.Workbook = ExcelApp.Workbooks.Add()
    Dim WS As Microsoft.Office.Interop.Excel.Worksheet = CType(WB.Sheets(1), Microsoft.Office.Interop.Excel.Worksheet)
    ''' <summary>
    ''' One-based sheet row cursor shared by the writer methods; each one starts from it and leaves
    ''' it just past what it wrote.
    ''' </summary>
    Dim Row As Integer = 1
    Dim ShortName As String = ""
    Private mGlobalVars As PhotometryForm.VariablesToBePassedToCreateReportsBGW
    ''' <summary>
    ''' Width of the report in columns, computed in GenerateReport and used to colour the full
    ''' header band.
    ''' </summary>
    Dim TotalNbrCols As Short
    Dim PlotRangeStartRow As Integer
    Dim PlotRangeEndRow As Integer
    ''' <summary>
    ''' Set when ReportType is "Excel TransCorr"; it adds columns and makes the transformation cell
    ''' read "Yes".
    ''' </summary>
    Dim TransformedMagsReport As Boolean = False
    ''' <summary>
    ''' Ids of Excel processes that first appeared during GenerateReport; CleanUp kills those still
    ''' running.
    ''' </summary>
    Private spawnedExcelProcessIds As New List(Of Integer)

    Dim TargetMagErrValues As New List(Of Double)
    Dim RefMagValues As New List(Of (NbrUsedStars As Short, Value As Double))     'For the Mags-and-SD line of the target star
    Dim CheckMagValues As New List(Of Double)
    Dim CompMagValues As New List(Of (NbrUsedStars As Short, Value As Double))
    Dim MasterSNRValues As New List(Of Double)
    Dim RefInstrMagValues As New List(Of (NbrUsedStars As Short, Value As Double))
    Dim RefInstrMagErrValues As New List(Of (NbrUsedStars As Short, Value As Double))
    Dim CheckInstrMagValues As New List(Of Double)
    Dim CheckInstrMagErrValues As New List(Of Double)
    Dim CompInstrMagValues As New List(Of (NbrUsedStars As Short, Value As Double))
    Dim CompInstrMagErrValues As New List(Of (NbrUsedStars As Short, Value As Double))
    Dim UntrfRefMagValues As New List(Of (NbrUsedStars As Short, Value As Double))
    Dim UntrfCheckMagValues As New List(Of Double)
    Dim UntrfCompMagValues As New List(Of (NbrUsedStars As Short, Value As Double))
    '============================================================================================================================================

    Public Overrides Function GenerateReport(ByVal mStarReport As ReportingEngine.TargetStarReport, ByVal ReportType As String, Logger As Logger,
                                             pGlobalVars As PhotometryForm.VariablesToBePassedToCreateReportsBGW,
                                             mCreateReportsBGW As BackgroundWorker, e As System.ComponentModel.DoWorkEventArgs,
                                             Optional NbrReports As Integer = 0) As Boolean
        ' Worked example: 2 reference stars and 1 comparison star give 23 + (4 + 2) + (2 + 1 + 1)
        ' = 33 columns, or 33 + (2 + 1 + 3) = 39 for a transformed report.
        Const TotalFixedCols As Short = 23

        Try
            'Find the current IDs of all running "Excel" processes BEFORE creating the report
            Dim existingExcelProcessIds As List(Of Integer) = Process.GetProcessesByName("EXCEL").Select(Function(p) p.Id).ToList()

            ' Each call gets a fresh Application, workbook and sheet, and Row restarts at 1, so a
            ' reused object writes from the top.
            ExcelApp = New Microsoft.Office.Interop.Excel.Application
            WB = ExcelApp.Workbooks.Add()
            WS = CType(WB.Sheets(1), Microsoft.Office.Interop.Excel.Worksheet)
            Row = 1

            ' Build a list of only the NEW processes this report creates
            Dim newExcelProcesses As List(Of Process) = Process.GetProcessesByName("EXCEL") _
                .Where(Function(p) Not existingExcelProcessIds.Contains(p.Id)).ToList()
            ' Any EXCEL process whose Id was not in the snapshot is recorded, so Excel sessions
            ' that were open beforehand are left alone by CleanUp.
            For Each p As Process In newExcelProcesses
                spawnedExcelProcessIds.Add(p.Id)
            Next

            ' Screen updating, automatic calculation and events are switched off so cell-by-cell
            ' writes stay fast; sheet calculation is turned back on just before saving.
            ExcelApp.ScreenUpdating = False
            ExcelApp.Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationManual
            ExcelApp.EnableEvents = False
            WaitCursor(True)

            mGlobalVars = pGlobalVars

            ' Must be set before the column count and the header writers, because both read it.
            If ReportType = "Excel TransCorr" Then TransformedMagsReport = True
            Dim Filename As String = BuildReportFileName("Excel", ReportType, mStarReport, mGlobalVars)

            ExcelApp.Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationManual
            WS.EnableCalculation = False

            WS.Parent.Windows(1).Zoom = 90

            TotalNbrCols = TotalFixedCols
            TotalNbrCols += mStarReport.mGlobalReportInfo.RefStars.Count * 2 + mStarReport.mGlobalReportInfo.CompStars.Count * 2
            TotalNbrCols += mStarReport.mGlobalReportInfo.RefStars.Count + mStarReport.mGlobalReportInfo.CompStars.Count + 1
            If TransformedMagsReport Then
                TotalNbrCols += mStarReport.mGlobalReportInfo.RefStars.Count + mStarReport.mGlobalReportInfo.CompStars.Count + 3
            End If

            ' Cancellation here happens before any file is touched; Exit Function returns the
            ' default False with e.Cancel set.
            If mCreateReportsBGW.CancellationPending Then
                e.Cancel = True
                CleanUp()
                Exit Function
            End If

            ' The template is copied over any existing report file, and the blank workbook from
            ' Workbooks.Add is discarded unsaved, so only the copy is written to.
            File.Copy(PhotoRT.DocumentsFolder & "\Excel report template.xlsx", Filename, True)

            'To make sure the destination workbook is not locked:
            WB.Close(False)
            ReleaseComObject(WB)

            ' Open destination workbook
            WB = ExcelApp.Workbooks.Open(Filename)
            ' WS must be re-pointed because the previous reference belonged to the workbook that
            ' was just closed.
            WS = CType(WB.Sheets(1), Microsoft.Office.Interop.Excel.Worksheet)   'This IS necessary...

            'WriteHeaderBGW() writes the first several lines of the Excel report
            If Not WriteHeaderBGW(mStarReport, Logger, mCreateReportsBGW, e) Then
                WaitCursor(False)
                CleanUp()
                Return False
            End If

            If mCreateReportsBGW.CancellationPending Then
                e.Cancel = True
                CleanUp()
                Exit Function
            End If

            'WriteObsLines() writes all the observation rows, and fills in the following values needed by the light curve plot:
            '   1. TargetMag()
            '   2. TargetInstr()
            '   3, MasterReferenceMag()
            '   4. MasterReferenceInstrMag()

            If Not WriteObsLines(mStarReport, Logger, mGlobalVars, mCreateReportsBGW, e) Then
                CleanUp()
                Return False
            End If

            If Not DrawLightCurve(mStarReport, Logger, mCreateReportsBGW, e) Then
                CleanUp()
                Return False
            End If

#Disable Warning BC42105, BC42106
            Try
                ' Calculation is re-enabled so the template's formulas evaluate before saving, and
                ' alerts are off so overwriting does not prompt.
                WS.EnableCalculation = True
                ExcelApp.DisplayAlerts = False 'To avoid popup message to appear if file already exists

                ' Retry loop for saving
                Dim check As Boolean = False
                Dim NumberOfFailedAttempts As Integer = 0
                ' Up to five save attempts, one second apart. For example, two failures and then a
                ' success leave check True after about two seconds. A fifth failure rethrows to
                ' the catch below, which logs it and returns False.
                While (Not check) AndAlso (NumberOfFailedAttempts < 5)
                    Try
                        WB.Save()
                        check = True
                    Catch ex As Exception
                        NumberOfFailedAttempts += 1
                        If NumberOfFailedAttempts >= 5 Then Throw
                        Threading.Thread.Sleep(1000)
                    End Try
                End While
                ' CleanUp runs only after the save has succeeded or finally failed. Its process kill must not happen
                ' while the file is still being written.
                CleanUp()
            Catch ex As Exception
                Logger.Log(Logger.LogType.ErrorM, "Could not save contents to Excel file: " & ex.Message, Nothing)
                WaitCursor(False)
                CleanUp()
                Return False
            End Try

            WaitCursor(False)
            ' The success path has already run CleanUp inside the save block, so only the wait
            ' cursor and the COM release remain here.
            ReleaseAllComObjects()
            Return True
        Catch ex As Exception
            ' Also catches failures from the template copy and the workbook open, which have no
            ' handler of their own.
            Logger.Log(Logger.LogType.ErrorM, "Unexpected error in ExcelReport GenerateReport: " & ex.Message, Nothing)
            WaitCursor(False)
            CleanUp()
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Each step has its own Try, so a failing COM call cannot stop the later steps. The order is:
    ''' restore calculation, close the workbook unsaved, quit Excel, release COM references, and
    ''' then force-kill leftovers.
    ''' </summary>
    Private Sub CleanUp()
        WaitCursor(False)
        Try
            If IsSomething(WS) Then WS.EnableCalculation = True
        Catch
        End Try

        Try
            If IsSomething(WB) Then WB.Close(False)
        Catch
        End Try

        Try
            If IsSomething(ExcelApp) Then
                ExcelApp.Quit()
                ' Gives Excel a moment to exit by itself before the spawned-process kill below.
                System.Threading.Thread.Sleep(300) ' Try giving it a moment
            End If
        Catch
        End Try

        ReleaseAllComObjects()

        ' Kill only those processes that weren't present on the system before the report was created
        For Each processId As Integer In spawnedExcelProcessIds
            Try
                ' GetProcessById throws if the process has already ended; that exception is
                ' swallowed, since the goal is already met.
                If Not Process.GetProcessById(processId).HasExited Then KillProcessById(processId)
            Catch
            End Try
        Next

        ' Collecting and waiting for finalizers lets the runtime wrappers of any leftover COM
        ' objects release their references.
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub


    ''' <summary>
    ''' The writers are chained with AndAlso, so the first one to return False skips the rest. Row
    ''' still advances past the border line before the combined result is returned.
    ''' </summary>
    Private Function WriteHeaderBGW(ByVal mStarReport As ReportingEngine.TargetStarReport, Logger As Logger,
                                 mCreateReportsBGW As BackgroundWorker, e As System.ComponentModel.DoWorkEventArgs) As Boolean

        Try

            Dim mResult As Boolean = True
            mResult = mResult AndAlso WriteLocationAndAperture_Contents(mStarReport)
            mResult = mResult AndAlso WriteIDCard_Header(mStarReport)
            mResult = mResult AndAlso WriteIDCard_Contents(mStarReport, mCreateReportsBGW, e)
            mResult = mResult AndAlso DrawBorderLine(Row, 1)
            Row += 1
            Return mResult
        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "Unexpected error in ExcelReport WriteHeader: " & ex.Message, Nothing)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Writes fixed template positions in rows 2 to 6, with labels assumed to be already in the
    ''' template, and finishes with Row = 7 for the ID card header.
    ''' </summary>
    Private Function WriteLocationAndAperture_Contents(ByVal mStarReport As ReportingEngine.TargetStarReport) As Boolean
        'Fill in the MPC code, software/solver name, and aperture-related values

        Try
            Row = 2
            WS.Cells(Row, 11).Value = ConvertPhoransoProductVersionToAutoUpdaterVersion()     'Version number
            WS.Cells(Row + 1, 11).Value = SolverNameFromSolverIndex(mGlobalVars.PM.MainLevel.SelectedSolverIndex)

            WS.Cells(Row, 16).Value = "No"
            WS.Cells(Row + 1, 16).Value = "No"
            If mGlobalVars.PM.MainLevel.ApplyExtinctionCorrection Then WS.Cells(Row, 16).value = "Yes"
            If TransformedMagsReport Then WS.Cells(Row + 1, 16).value = "Yes"

            WS.Cells(Row, 2).Value = mStarReport.mGlobalReportInfo.Observer.Name 'Note, this is site.mpccode

            WS.Cells(Row + 1, 2).Value = PrettyPrintDeg(Hours_Double_To_HHMMSS_String(mStarReport.mGlobalReportInfo.Observer.Latitude, 1), True, 1)
            WS.Cells(Row + 2, 2).Value = PrettyPrintDeg(Hours_Double_To_HHMMSS_String(mStarReport.mGlobalReportInfo.Observer.Longitude, 1), True, 1)
            WS.Cells(Row + 3, 2).Value = mStarReport.mGlobalReportInfo.Observer.Elevation
            WS.Cells(Row + 4, 2).Value = mStarReport.mGlobalReportInfo.Observer.Notes

            'If aperture is manual, then write the pixels and the ArcSec values. If automatic, write the FWHM factor
            If mStarReport.mGlobalReportInfo.Aperture.Pixels = -1 Then
                WS.Cells(Row, 6).Value = mStarReport.mGlobalReportInfo.ApertureFWHMfactor.ToString & " * FWHM"
                WS.Cells(Row, 7).Value = "-"
            Else
                WS.Cells(Row, 6).Value = mStarReport.mGlobalReportInfo.Aperture.Pixels.ToString & " pixels"
                ' Arc-second values are rounded to two decimals, and Chr(34), the double-quote
                ' character, is appended as the arc-second mark.
                WS.Cells(Row, 7).Value = AddTrailingZeroesFrac(Math.Round(mStarReport.mGlobalReportInfo.Aperture.ArcSec, 2), 2) & Chr(34)
            End If
            WS.Cells(Row + 1, 6).Value = mStarReport.mGlobalReportInfo.Gap.Pixels.ToString & " pixels"
            WS.Cells(Row + 2, 6).Value = mStarReport.mGlobalReportInfo.SkyAnnulus.Pixels.ToString & " pixels"

            WS.Cells(Row + 1, 7).Value = AddTrailingZeroesFrac(Math.Round(mStarReport.mGlobalReportInfo.Gap.ArcSec, 2), 2) & Chr(34)
            WS.Cells(Row + 2, 7).Value = AddTrailingZeroesFrac(Math.Round(mStarReport.mGlobalReportInfo.SkyAnnulus.ArcSec, 2), 2) & Chr(34)

            ' A single reference star means there is no ensemble, so the cell says "None".
            ' Otherwise the checked ensemble option is named; if none of the three is checked, the
            ' cell is left as the template has it.
            If mStarReport.mGlobalReportInfo.RefStars.Count = 1 Then
                WS.Cells(Row + 2, 11).Value = "None"
            Else
                If mGlobalVars.PM.MainLevel.EnsembleMasterRBChecked Then
                    WS.Cells(Row + 2, 11).Value = "Master"
                ElseIf mGlobalVars.PM.MainLevel.EnsembleMeanRBChecked Then
                    WS.Cells(Row + 2, 11).Value = "Mean"
                ElseIf mGlobalVars.PM.MainLevel.EnsembleWMeanRBChecked Then
                    WS.Cells(Row + 2, 11).Value = "Weighted mean"
                End If
            End If

            Row += 5
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Called with Row = 7, it draws the border on row 7, colours and bolds row 8 across
    ''' TotalNbrCols, writes the title in row 8, and returns with Row = 9.
    ''' </summary>
    Private Function WriteIDCard_Header(ByVal mStarReport As ReportingEngine.TargetStarReport) As Boolean
        Try
            With WS.Range(WS.Cells(Row + 1, 1), WS.Cells(Row + 1, TotalNbrCols))
                .Interior.Color = RGB(173, 216, 230)
                .Font.Bold = True
            End With
            DrawBorderLine(Row, 1)

            WS.Cells(Row + 1, 1).Value = "ID Card of " & mStarReport.TargetName
            Row += 2
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
