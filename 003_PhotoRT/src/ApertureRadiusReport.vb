' Builds an Excel report on a copy of a template workbook. For each star pairing it lists the
' standard deviation at every aperture radius in the configured range, combines selected pairings
' into one curve, picks a recommended radius, plots every curve on the template's chart and writes
' a four-check reliability table. GenerateReport fixes the call order, and the order matters: each
' writer moves the shared Row cursor and leaves row positions, CalcStdDevPairs and OptimalRadius
' in fields for later steps. Option Compare Text makes the VB string comparisons on role names and
' labels case-insensitive. LastResult exposes the final gate and radius to the caller.
Option Compare Text

Imports Microsoft.Office.Interop

Public Class ApertureRadiusReport
    Inherits BaseReport
    ''' <summary>
    ''' Field initializers run when the object is constructed; GenerateReport assigns a new
    ''' application, workbook and sheet to these three fields at the start of every run.
    ''' </summary>
    Public ExcelApp As New Excel.Application
    Private WB As Excel.Workbook = ExcelApp.Workbooks.Add
    Private WS As Excel.Worksheet = WB.Sheets(1)
    ''' <summary>
    ''' Row is the worksheet row cursor shared by every writer. Each writer reads it and advances
    ''' it, so writers placed after another one depend on where that one stopped.
    ''' </summary>
    Private Row As Integer = 1
    Private ShortName As String = ""
    Private mGlobalVars As PhotometryForm.VariablesToBePassedToCreateReportsBGW
    ''' <summary>
    ''' Width in columns of each star block: the number of radii plus one, plus one more, and never
    ''' less than 15. For example, radii 2 to 10 in steps of 0.5 give Floor(8 / 0.5) + 1 + 1 = 18
    ''' columns.
    ''' </summary>
    Private TotalNbrCols As Int16
    ''' <summary>
    ''' These three fields locate the radius header row of the most recently written block. Every
    ''' chart series takes its X values from them, which works because every block lists the same
    ''' radii.
    ''' </summary>
    Private PlotRangeRadiusRow As Int32
    Private PlotRangeRadiusStartCol As Int32
    Private PlotRangeRadiusEndCol As Int32
    ''' <summary>
    ''' Row of the scaled combined standard deviation written by WriteOptimalRadiusValue. The
    ''' chart's "Combined StdDev" series reads its Y values from here.
    ''' </summary>
    Private CombinedStdDevRow As Integer
    ''' <summary>
    ''' Row holding the first star block's names. It is set only for the block written with
    ''' IncludeHeader, and the chart's top edge is aligned to it.
    ''' </summary>
    Private FirstStarRow As Integer
    Private TransformedMagsReport As Boolean = False
    ''' <summary>
    ''' PIDs of EXCEL processes that appeared after this report created its Excel instance. CleanUp
    ''' kills any of them that are still running.
    ''' </summary>
    Private spawnedExcelProcessIds As New System.Collections.Generic.List(Of Integer)
    Private OptimalRadius As Double
    ''' <summary>
    ''' True when the first report line carries more than one reference magnitude. It switches the
    ''' labels to EnsembleRef wording and adds one RefMinRef block per reference star.
    ''' </summary>
    Private EnsemblePhotometry As Boolean

    ''' <summary>
    ''' The declared order gives Green = 0, Orange = 1 and Red = 2. The gate keeps the worst result
    ''' by testing "curGate &gt; minStatus".
    ''' </summary>
    Public Enum GateStatus
        StatusGreen
        StatusOrange
        StatusRed
    End Enum

    ''' <summary>
    ''' The defaults are Red and NaN, so a run that fails before WriteReliabilityGate leaves the
    ''' caller with a red result and no radius.
    ''' </summary>
    Public Class ApertureRadiusResult
        Public Property Gate As GateStatus = GateStatus.StatusRed
        Public Property OptimalRadius As Double = Double.NaN
    End Class

    ''' <summary>
    ''' Replaced by a fresh instance at the start of every GenerateReport call, so LastResult never
    ''' carries values over from an earlier run.
    ''' </summary>
    Private mLastResult As New ApertureRadiusResult

    Public ReadOnly Property LastResult As ApertureRadiusResult
        Get
            Return mLastResult
        End Get
    End Property

    ''' <summary>
    ''' Each RowInfo records the worksheet row of a block's standard deviation row and its star
    ''' name. The chart reads the lists by position, so entry i must belong to the i-th comp or
    ''' reference star, in the order GenerateReport writes them.
    ''' </summary>
    Private CheckMinRefRowInfo As New RowInfo
    Private CompMinRefRowInfo As New System.Collections.Generic.List(Of RowInfo)
    Private CompMinCheckRowInfo As New System.Collections.Generic.List(Of RowInfo)
    Private RefMinRefRowInfo As New System.Collections.Generic.List(Of RowInfo)
    Public Class RowInfo
        Public StarName As String
        Public StddevRow As Integer
    End Class
    ''' <summary>
    ''' One curve used by the reliability checks. Values has one entry per radius in the scanned
    ''' range and may hold NaN. Role is one of the four StarType strings.
    ''' </summary>
    Private Class CurveInfo
        Public Label As String
        Public Values As Double()
        Public StarName As String
        Public Role As String
    End Class
    Public Class CalculatedStdDevPair
        Public Radius As Double
        Public CalcStdDev As Double
    End Class
    ''' <summary>
    ''' Holds the combined value for each radius, before scaling by maxY. WriteOptimalRadiusValue
    ''' clears and fills it; WriteReliabilityGate rebuilds its xs and ys arrays from it.
    ''' </summary>
    Private CalcStdDevPairs As New System.Collections.Generic.List(Of CalculatedStdDevPair)

    ''' <summary>
    ''' Returns True once the workbook is saved and every writing step succeeded, and False on
    ''' cancellation, on any failed writing step or exception, or when saving fails.
    ''' </summary>
    Public Overrides Function GenerateReport(mStarReport As ReportingEngine.TargetStarReport, ReportType As String, Logger As Logger, pGlobalVars As PhotometryForm.VariablesToBePassedToCreateReportsBGW, mCreateReportsBGW As System.ComponentModel.BackgroundWorker, e As System.ComponentModel.DoWorkEventArgs, Optional NbrReports As Integer = 0) As Boolean

        Try
            mLastResult = New ApertureRadiusResult
            ' Records the PIDs of all running EXCEL processes before a new instance is created.
            ' Comparing against this list afterwards isolates the processes started by this
            ' report.
            Dim existingExcel =
                   Process.GetProcessesByName("EXCEL").Select(Function(p) p.Id).ToList()
            ExcelApp = New Excel.Application
            WB = ExcelApp.Workbooks.Add
            WS = WB.Sheets(1)
            Row = 1
            For Each p In Process.GetProcessesByName("EXCEL").
                                         Where(Function(proc) Not existingExcel.Contains(proc.Id)).ToList()
                spawnedExcelProcessIds.Add(p.Id)
            Next

            ' Screen updating, automatic calculation and events are turned off so the many
            ' single-cell COM writes below do not trigger a redraw or recalculation each time.
            ExcelApp.ScreenUpdating = False
            ExcelApp.Calculation = Excel.XlCalculation.xlCalculationManual
            ExcelApp.EnableEvents = False
            Base.WaitCursor(True)
            mGlobalVars = pGlobalVars
            Dim FullReportFileName As String = BuildReportFileName("Aperture Radius", ReportType, mStarReport, mGlobalVars)
            ExcelApp.Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationManual
            WS.EnableCalculation = False
            WS.Parent.Windows(1).Zoom = 90
            ' Computes the block width from the radius range; the worked example is at the
            ' TotalNbrCols field. The division assumes a non-zero step size.
            TotalNbrCols = Math.Floor((pGlobalVars.PM.MainLevel.MultipleRingsetsToPixels - pGlobalVars.PM.MainLevel.MultipleRingsetsFromPixels) / pGlobalVars.PM.MainLevel.MultipleRingsetsStepSize) + 1 + 1
            TotalNbrCols = Base.Max(15, TotalNbrCols)
            ' Reads the first report line, so the report must contain at least one line. Otherwise
            ' the exception is caught below and the method returns False.
            EnsemblePhotometry = mStarReport.mReportLines(0).RefsMag.Count > 1

            If mCreateReportsBGW.CancellationPending Then
                e.Cancel = True
                CleanUp()
                Return False
            End If
            ' Copies the template over any existing report file of the same name. The template
            ' must be present in the documents folder, and its chart is the one the curve step
            ' looks up.
            System.IO.File.Copy(PhotoRT.DocumentsFolder & "\Aperture Radius report template.xlsx", FullReportFileName, True)

            ' Closes the blank workbook unsaved, releases it, and reopens the copied template in
            ' its place, so every later write goes into the template's layout.
            WB.Close(False)
            ReleaseComObject(WB)
            WB = ExcelApp.Workbooks.Open(FullReportFileName)
            WS = WB.Sheets(1)

            ' AndAlso short-circuits, so after the first step returns False no later writer runs.
            ' The Row increments in the loops still happen, and the workbook is still saved.
            Dim allOK As Boolean = True
            allOK = allOK AndAlso WriteLocationAndAperture_Contents(mStarReport)
            ' In ensemble mode there is no single reference star. Passing Nothing makes the header
            ' write "EnsembleRef" as the right-hand star.
            Dim RefStar As ReportingEngine.cPhotometricStar = If(EnsemblePhotometry, Nothing, mStarReport.mGlobalReportInfo.RefStars(0))
            ' The check-star block goes first and is the only block with IncludeHeader = True.
            ' That call writes the title row and sets FirstStarRow.
            allOK = allOK AndAlso WriteApertureRadiusResultsForStar(mStarReport.mGlobalReportInfo.CheckStar, RefStar, "CheckMinRef", mStarReport.mReportLines.Count, True, Logger)
            For Each mStar In mStarReport.mGlobalReportInfo.CompStars
                ' The extra row leaves a blank line between consecutive three-row blocks.
                Row += 1
                allOK = allOK AndAlso WriteApertureRadiusResultsForStar(mStar, RefStar, "CompMinRef", mStarReport.mReportLines.Count, False, Logger)
                Row += 1
                allOK = allOK AndAlso WriteApertureRadiusResultsForStar(mStar, mStarReport.mGlobalReportInfo.CheckStar, "CompMinCheck", mStarReport.mReportLines.Count, False, Logger)
            Next

            ' One RefMinRef block is written for every reference star, including when there are
            ' exactly two, even though the combined curve and the gate use only the first of two.
            If EnsemblePhotometry Then
                For Each mStar In mStarReport.mGlobalReportInfo.RefStars
                    Row += 1
                    allOK = allOK AndAlso WriteApertureRadiusResultsForStar(mStar, Nothing, "RefMinRef", mStarReport.mReportLines.Count, False, Logger)
                Next
            End If

            ' WriteOptimalRadiusValue must run before the chart and the gate: it sets
            ' CombinedStdDevRow, OptimalRadius and CalcStdDevPairs, which both of them read.
            allOK = allOK AndAlso WriteOptimalRadiusValue(mStarReport)
            allOK = allOK AndAlso DrawApertureRadiusContents_Curve(mStarReport, Logger, mCreateReportsBGW, e)
            allOK = allOK AndAlso WriteReliabilityGate(mStarReport)

            Try
                ' Calculation is turned back on before saving so the file is not stored with
                ' calculation off on the sheet.
                WS.EnableCalculation = True
                ExcelApp.DisplayAlerts = False
                Dim bSaved As Boolean = False
                Dim attempts As Integer = 0
                ' The save is tried up to five times, with a one-second pause after each of the
                ' first four failures. The fifth failure is rethrown to the surrounding Catch,
                ' which logs it, cleans up and returns False.
                Do While Not bSaved AndAlso attempts < 5
                    Try
                        WB.Save()
                        bSaved = True
                    Catch ex As Exception
                        attempts += 1
                        If attempts >= 5 Then Throw
                        Threading.Thread.Sleep(1000)
                    End Try
                Loop
            Catch ex2 As Exception
                Logger.Log(Logger.LogType.ErrorM, $"Could not save contents to Excel file: {ex2.Message}")
                Base.WaitCursor(False)
                CleanUp()
                Return False
            End Try

            ' On this path only the COM references are released. CleanUp, which quits Excel and
            ' kills the recorded processes, runs only on the cancellation, save-failure and
            ' exception paths.
            Base.WaitCursor(False)
            ReleaseAllComObjects()
            Return allOK

        Catch ex As Exception
            ' Formats the HResult as eight hex digits with a 0x prefix. For example, -2147467259
            ' becomes "0x80004005".
            Dim hexHResult As String = "0x" & ex.HResult.ToString("X8")
            Logger.Log(Logger.LogType.ErrorM, $"Unexpected error in ApertureRadius GenerateReport: {ex.Message} (HResult: {hexHResult})")
            Base.WaitCursor(False)
            CleanUp()
            Return False
        End Try
    End Function
    Private Function WriteLocationAndAperture_Contents(ByVal mStarReport As ReportingEngine.TargetStarReport) As Boolean
        Try
            ' The header area sits at fixed template positions: rows 2 to 6, in columns 2, 6, 11
            ' and 16. Row is reset to 2 here regardless of its earlier value.
            Row = 2
            WS.Cells(Row, 11).Value = Base.ConvertPhoransoProductVersionToAutoUpdaterVersion()
            WS.Cells(Row + 1, 11).Value = Base.SolverNameFromSolverIndex(mGlobalVars.PM.MainLevel.SelectedSolverIndex)
            ' Both flags are written as "No" first and overwritten only when the matching
            ' condition holds.
            WS.Cells(Row, 16).Value = "No"
            WS.Cells(Row + 1, 16).Value = "No"
            If mGlobalVars.PM.MainLevel.ApplyExtinctionCorrection Then WS.Cells(Row, 16).value = "Yes"
            If TransformedMagsReport Then WS.Cells(Row + 1, 16).value = "Yes"
            WS.Cells(Row, 2).Value = mStarReport.mGlobalReportInfo.Observer.Name
            WS.Cells(Row + 1, 2).Value = Base.PrettyPrintDeg(Base.Hours_Double_To_HHMMSS_String(mStarReport.mGlobalReportInfo.Observer.Latitude, 1), True, 1)
            WS.Cells(Row + 2, 2).Value = Base.PrettyPrintDeg(Base.Hours_Double_To_HHMMSS_String(mStarReport.mGlobalReportInfo.Observer.Longitude, 1), True, 1)
            WS.Cells(Row + 3, 2).Value = mStarReport.mGlobalReportInfo.Observer.Elevation
            WS.Cells(Row + 4, 2).Value = mStarReport.mGlobalReportInfo.Observer.Notes
            WS.Cells(Row, 6).Value = mGlobalVars.PM.MainLevel.MultipleRingsetsFromPixels.ToString + " pixels"
            WS.Cells(Row + 1, 6).Value = mGlobalVars.PM.MainLevel.MultipleRingsetsToPixels.ToString + " pixels"
            WS.Cells(Row + 2, 6).Value = mGlobalVars.PM.MainLevel.MultipleRingsetsStepSize.ToString + " pixels"
            ' With a single reference star the ensemble method is "None". Otherwise the first set
            ' radio flag picks the text; if none is set, the template's cell is left as it was.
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

            ' Leaves Row at 9. The check-star header then moves back to row 8 for the title and
            ' puts the star names on row 10.
            Row += 7
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function
    Private Function WriteApertureRadiusResultsForStar(ByVal mStarLeft As ReportingEngine.cPhotometricStar, ByVal mStarRight As ReportingEngine.cPhotometricStar, ByVal StarType As String, ByVal NbrObs As Integer, IncludeHeader As Boolean, ByVal Logger As Logger) As Boolean
        Try
            Dim allOK As Boolean = True
            allOK = allOK AndAlso WriteApertureRadiusResults_Header(mStarLeft, mStarRight, StarType, NbrObs, IncludeHeader)
            allOK = allOK AndAlso WriteApertureRadiusResults_Contents(mStarLeft, StarType)
            Return allOK

        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "Unexpected error in WriteApertureRadiusResultsForStar: " & ex.Message)
            Base.WaitCursor(False)
            ReleaseAllComObjects()
            Return False
        End Try
    End Function
    Private Function WriteApertureRadiusResults_Header(ByVal mStarLeft As ReportingEngine.cPhotometricStar, ByVal mStarRight As ReportingEngine.cPhotometricStar, ByVal StarType As String, ByVal NbrObs As Integer, IncludeHeader As Boolean) As Boolean
        Try
            Dim OriginalNbrCols As Integer = 2
            Dim allData As New System.Collections.Generic.List(Of Object())

            Dim curData As New System.Collections.Generic.List(Of Object)
            If IncludeHeader Then
                ' Trace from Row = 9: the title goes to row 8, Row becomes 10, and the star names
                ' and FirstStarRow use row 10, leaving row 9 empty.
                Row -= 1
                WS.Cells(Row, 1).Value = $"Aperture Radius results based on {NbrObs.ToString()} observations"
                Row += 2
                FirstStarRow = Row
            Else
                OriginalNbrCols -= 1
            End If

            curData = New System.Collections.Generic.List(Of Object)

            Dim sStar As String

            ' The pair label depends on the role and on ensemble mode. Only these four role
            ' strings are passed in by GenerateReport.
            Select Case StarType
                Case "CheckMinRef"
                    If EnsemblePhotometry Then
                        sStar = "[Checkstar - EnsembleRef]"
                    Else
                        sStar = "[Checkstar - Refstar]"
                    End If
                Case "CompMinRef"
                    If EnsemblePhotometry Then
                        sStar = "[Compstar - EnsembleRef]"
                    Else
                        sStar = "[Compstar - Refstar]"
                    End If
                Case "CompMinCheck"
                    sStar = "[Compstar - Checkstar]"
                Case "RefMinRef"
                    sStar = "[Refstar - EnsembleRef]"
            End Select
            curData.Add(sStar)

            ' Builds three cells: the pair label, the left star's catalog name and ID, and the
            ' right star's name, or "EnsembleRef" when no right star is given.
            curData.Add($"{mStarLeft.PhotometricCatalogName} {UCAC4IdConverter(mStarLeft.PhotometricCatalogID)}")
            If IsNothing(mStarRight) Then
                curData.Add($"EnsembleRef")
            Else
                curData.Add($"{mStarRight.PhotometricCatalogName} {UCAC4IdConverter(mStarRight.PhotometricCatalogID)}")
            End If

            allData.Add(curData.ToArray)

            ' Copies the list into a two-dimensional array so that the whole row is written with
            ' one Range.Value call instead of one COM call per cell.
            Dim nRows As Integer = allData.Count
            Dim nCols As Integer = allData(0).Length
            Dim dataArray(nRows - 1, nCols - 1) As Object
            For r As Integer = 0 To nRows - 1
                For c As Integer = 0 To nCols - 1
                    dataArray(r, c) = allData(r)(c)
                Next
            Next

            ' The target range is fixed to columns 1 to 3, matching the three entries built above.
            Dim Rng As Excel.Range = WS.Range(WS.Cells(Row, 1), WS.Cells(Row, 3))
            Rng.Value = dataArray
            Rng.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            ReleaseComObject(Rng)

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function
    Private Function WriteApertureRadiusResults_Contents(ByVal mStarLeft As ReportingEngine.cPhotometricStar, ByVal StarType As String) As Boolean
        Try
            Dim OriginalNbrCols As Integer = 2
            ' The name is built the same way as in WriteOptimalRadiusValue and
            ' CollectIndividualCurves, because GetStddev matches on it.
            Dim sStarName As String = $"{mStarLeft.PhotometricCatalogName} {UCAC4IdConverter(mStarLeft.PhotometricCatalogID)}"
            Dim allData As New System.Collections.Generic.List(Of Object())

            'Add header for contents
            Dim curData As New System.Collections.Generic.List(Of Object)
            curData = New System.Collections.Generic.List(Of Object)
            curData.Add("Radius")
            ' The Double loop includes both ends of the range. For example, from 2 to 4 in steps
            ' of 0.5 it yields 2, 2.5, 3, 3.5 and 4.
            For curRadius As Double = mGlobalVars.PM.MainLevel.MultipleRingsetsFromPixels To mGlobalVars.PM.MainLevel.MultipleRingsetsToPixels Step mGlobalVars.PM.MainLevel.MultipleRingsetsStepSize
                curData.Add(curRadius.ToString)
            Next
            ' StartCol is the number of radii, 5 in the example above. The padding loop then fills
            ' the rest of the row with single spaces, so columns past the radii are overwritten in
            ' the block's range.
            Dim StartCol As Integer = Math.Floor((mGlobalVars.PM.MainLevel.MultipleRingsetsToPixels - mGlobalVars.PM.MainLevel.MultipleRingsetsFromPixels) / mGlobalVars.PM.MainLevel.MultipleRingsetsStepSize) + 1
            For i As Integer = StartCol To TotalNbrCols - 1
                curData.Add(" ")
            Next
            ' The radii occupy columns 2 to StartCol + 1, which is 2 to 6 for five radii. The
            ' standard deviation row is the next row down; the chart and the RowInfo lists use
            ' both rows.
            PlotRangeRadiusRow = Row + 1
            PlotRangeRadiusStartCol = 2
            PlotRangeRadiusEndCol = StartCol + 1

            ' Each role formats its standard deviation row as bold with four decimals before the
            ' values are written, and appends a RowInfo to its own list in call order.
            Select Case StarType
                Case "CheckMinRef"
                    CheckMinRefRowInfo.StddevRow = PlotRangeRadiusRow + 1
                    CheckMinRefRowInfo.StarName = sStarName
                    Dim Rng As Excel.Range = WS.Range(WS.Cells(CheckMinRefRowInfo.StddevRow, 1), WS.Cells(CheckMinRefRowInfo.StddevRow, TotalNbrCols))
                    Rng.Font.Bold = True
                    Rng.NumberFormat = "0.0000"
                Case "CompMinRef"
                    Dim rowinfo As New RowInfo()
                    rowinfo.StddevRow = PlotRangeRadiusRow + 1
                    rowinfo.StarName = sStarName
                    CompMinRefRowInfo.Add(rowinfo)
                    Dim Rng As Excel.Range = WS.Range(WS.Cells(rowinfo.StddevRow, 1), WS.Cells(rowinfo.StddevRow, TotalNbrCols))
                    Rng.Font.Bold = True
                    Rng.NumberFormat = "0.0000"
                Case "CompMinCheck"
                    Dim rowinfo As New RowInfo()
                    rowinfo.StddevRow = PlotRangeRadiusRow + 1
                    rowinfo.StarName = sStarName
                    CompMinCheckRowInfo.Add(rowinfo)
                    Dim Rng As Excel.Range = WS.Range(WS.Cells(rowinfo.StddevRow, 1), WS.Cells(rowinfo.StddevRow, TotalNbrCols))
                    Rng.Font.Bold = True
                    Rng.NumberFormat = "0.0000"
                Case "RefMinRef"
                    Dim rowinfo As New RowInfo()
                    rowinfo.StddevRow = PlotRangeRadiusRow + 1
                    rowinfo.StarName = sStarName
                    RefMinRefRowInfo.Add(rowinfo)
                    Dim Rng As Excel.Range = WS.Range(WS.Cells(rowinfo.StddevRow, 1), WS.Cells(rowinfo.StddevRow, TotalNbrCols))
                    Rng.Font.Bold = True
                    Rng.NumberFormat = "0.0000"
            End Select

            allData.Add(curData.ToArray)

            Row += 1
            curData = New System.Collections.Generic.List(Of Object)
            curData.Add("Standard deviation")
            For curRadius As Double = mGlobalVars.PM.MainLevel.MultipleRingsetsFromPixels To mGlobalVars.PM.MainLevel.MultipleRingsetsToPixels Step mGlobalVars.PM.MainLevel.MultipleRingsetsStepSize
                ' Each standard deviation is written as text with four decimals. "N.A." marks a
                ' radius for which GetStddev finds no matching entry.
                Dim stdDev As Double = GetStddev(mGlobalVars.RepEngine.mMR_OptimalApertureRadius, curRadius, StarType, sStarName)
                If Double.IsNaN(stdDev) Then
                    curData.Add("N.A.")
                Else
                    curData.Add(stdDev.ToString("F4"))
                End If
            Next
            For i As Integer = StartCol To TotalNbrCols - 1
                curData.Add(" ")
            Next

            allData.Add(curData.ToArray)
            ' Together with the earlier increment, Row ends one row below the standard deviation
            ' row. For a block whose names are on row 10 that is row 13, and the two data rows are
            ' 11 and 12.
            Row += 2

            Dim nRows As Integer = allData.Count
            Dim nCols As Integer = allData(0).Length
            Dim dataArray(nRows - 1, nCols - 1) As Object
            For r As Integer = 0 To nRows - 1
                For c As Integer = 0 To nCols - 1
                    dataArray(r, c) = allData(r)(c)
                Next
            Next
            ' OriginalNbrCols counts the two rows written here, so the range spans rows Row - 2 to
            ' Row - 1 across TotalNbrCols columns.
            Dim ContentRng As Excel.Range = WS.Range(WS.Cells(Row - OriginalNbrCols, 1), WS.Cells(Row - 1, TotalNbrCols))
            ContentRng.Value = dataArray
            ContentRng.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            ReleaseComObject(ContentRng)

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function
    Private Function WriteOptimalRadiusValue(mStarReport As ReportingEngine.TargetStarReport) As Boolean
        Try
            ' Leaves one blank row after the last star block before the combined section.
            Row += 1
            ' Cleared so that a second run on the same instance does not append to the previous
            ' run's pairs.
            CalcStdDevPairs.Clear()
            Dim ColNbr As Integer = 2
            WS.Cells(Row, 1).Value = "Radius"
            WS.Cells(Row, 1).Font.Bold = True
            WS.Cells(Row, 1).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            Dim Rng As Excel.Range = WS.Cells(Row, 1)
            Rng.Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.LightGreen)

            For curRadius As Double = mGlobalVars.PM.MainLevel.MultipleRingsetsFromPixels To mGlobalVars.PM.MainLevel.MultipleRingsetsToPixels Step mGlobalVars.PM.MainLevel.MultipleRingsetsStepSize
                WS.Cells(Row, ColNbr).Value = curRadius.ToString
                WS.Cells(Row, ColNbr).Font.Bold = True
                WS.Cells(Row, ColNbr).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
                ColNbr += 1
            Next

            Row += 1
            WS.Cells(Row, 1).Value = "Phoranso Combined stddev"
            WS.Cells(Row, 1).Font.Bold = True
            WS.Cells(Row, 1).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            Rng = WS.Cells(Row, 1)
            Rng.Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.LightGreen)

            ColNbr = 2

            Dim sStarNames As String
            Dim curStddev As Double
            ' Item1 is captured as maxY before Normalize is called. The combined values computed
            ' below from lookups made after that call are multiplied by maxY before they are
            ' written. The per-star blocks were written before this call; CollectIndividualCurves
            ' in the gate performs its lookups after it.
            Dim MMStdDev = mGlobalVars.RepEngine.mMR_OptimalApertureRadius.GetMinMax()
            Dim maxY As Double = MMStdDev.Item1
            Dim minY As Double = MMStdDev.Item2
            mGlobalVars.RepEngine.mMR_OptimalApertureRadius.Normalize()
            Dim StarStdDevList As New System.Collections.Generic.List(Of Double)
            ' For each radius the combined curve gathers the check-star curve, every
            ' comp-minus-check curve and, in ensemble mode, the reference-star curves. NaN values
            ' are skipped. Comp-minus-ref curves are not part of it.
            For curRadius As Double = mGlobalVars.PM.MainLevel.MultipleRingsetsFromPixels To mGlobalVars.PM.MainLevel.MultipleRingsetsToPixels Step mGlobalVars.PM.MainLevel.MultipleRingsetsStepSize
                StarStdDevList.Clear()
                sStarNames = $"{mStarReport.mGlobalReportInfo.CheckStar.PhotometricCatalogName} {UCAC4IdConverter(mStarReport.mGlobalReportInfo.CheckStar.PhotometricCatalogID)}"
                curStddev = GetStddev(mGlobalVars.RepEngine.mMR_OptimalApertureRadius, curRadius, "CheckMinRef", sStarNames)
                If Not Double.IsNaN(curStddev) Then StarStdDevList.Add(curStddev)
                For Each mStar As ReportingEngine.cPhotometricStar In mStarReport.mGlobalReportInfo.CompStars
                    sStarNames = $"{mStar.PhotometricCatalogName} {UCAC4IdConverter(mStar.PhotometricCatalogID)}"
                    curStddev = GetStddev(mGlobalVars.RepEngine.mMR_OptimalApertureRadius, curRadius, "CompMinCheck", sStarNames)
                    If Not Double.IsNaN(curStddev) Then StarStdDevList.Add(curStddev)
                Next

                If EnsemblePhotometry Then
                    Dim refStars = mStarReport.mGlobalReportInfo.RefStars
                    ' With exactly two reference stars only the first one's curve enters the
                    ' combination, matching CollectIndividualCurves. With more than two, every
                    ' reference star is used.
                    If refStars.Count = 2 Then
                        Dim mStar = refStars(0)
                        sStarNames = $"{mStar.PhotometricCatalogName} {UCAC4IdConverter(mStar.PhotometricCatalogID)}"
                        curStddev = GetStddev(mGlobalVars.RepEngine.mMR_OptimalApertureRadius, curRadius, "RefMinRef", sStarNames)
                        If Not Double.IsNaN(curStddev) Then StarStdDevList.Add(curStddev)
                    ElseIf refStars.Count > 2 Then
                        For Each mStar As ReportingEngine.cPhotometricStar In refStars
                            sStarNames = $"{mStar.PhotometricCatalogName} {UCAC4IdConverter(mStar.PhotometricCatalogID)}"
                            curStddev = GetStddev(mGlobalVars.RepEngine.mMR_OptimalApertureRadius, curRadius, "RefMinRef", sStarNames)
                            If Not Double.IsNaN(curStddev) Then StarStdDevList.Add(curStddev)
                        Next
                    End If
                End If


                ' The values gathered for this radius are combined by Base.RMSaverageList and
                ' stored with the radius as one pair.
                Dim rmsCurve As Double = Base.RMSaverageList(StarStdDevList)

                Dim curPair As New CalculatedStdDevPair
                curPair.Radius = curRadius
                curPair.CalcStdDev = rmsCurve
                CalcStdDevPairs.Add(curPair)

                ColNbr += 1
            Next

            Dim xs() As Double = CalcStdDevPairs.Select(Function(p) p.Radius).ToArray()
            Dim ys() As Double = CalcStdDevPairs.Select(Function(p) p.CalcStdDev).ToArray()

            ' The recommended radius is found on the unscaled values. Multiplying by a positive
            ' constant moves neither the minimum nor the result of the 3 percent ratio test.
            OptimalRadius = FindLocalMinimumRadius(xs, ys)
            ' Clone keeps ys unscaled, so only the written copy is multiplied by maxY.
            Dim scaledYs() As Double = DirectCast(ys.Clone(), Double())
            For i = 0 To scaledYs.Length - 1
                scaledYs(i) *= maxY
            Next

            ColNbr = 2
            ' CombinedStdDevRow records this row so that the chart's combined series can reference
            ' the scaled values written here.
            CombinedStdDevRow = Row
            For i = 0 To scaledYs.Length - 1
                WS.Cells(Row, ColNbr).Value = scaledYs(i).ToString("F4")
                WS.Cells(Row, ColNbr).Font.Bold = True
                WS.Cells(Row, ColNbr).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
                WS.Cells(Row, ColNbr).NumberFormat = "0.0000"
                ColNbr += 1
            Next

            Row += 1
            WS.Cells(Row, 1).Value = "Optimal Radius"
            WS.Cells(Row, 1).Font.Bold = True
            WS.Cells(Row, 1).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            Rng = WS.Cells(Row, 1)
            Rng.Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.LimeGreen)

            ' A NaN radius is written as the text "NaN", and the OVERALL row later reports that no
            ' radius was found.
            WS.Cells(Row, 2).Value = OptimalRadius.ToString("F1")
            WS.Cells(Row, 2).Font.Bold = True
            WS.Cells(Row, 2).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            WS.Cells(Row, 2).NumberFormat = "0.0"
            Rng = WS.Cells(Row, 2)
            Rng.Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.LimeGreen)

            Row += 1

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Two passes. The first finds the lowest positive, non-NaN value. The second walks to larger
    ''' radii while each value stays within tolerance of that minimum and returns the last radius
    ''' reached, so near-ties favour the larger aperture. Example: radii 2, 3, 4, 5 with values
    ''' 0.050, 0.040, 0.041, 0.045. The minimum is 0.040 at r = 3, and the limit is 0.0412. The
    ''' value 0.041 is within it, 0.045 is not, so the result is 4.
    ''' </summary>
    Private Function FindLocalMinimumRadius(xs As Double(), ys As Double(), Optional tolerance As Double = 0.03) As Double

        ' Returns NaN for missing or empty input, and also below when no value is positive. xs
        ' must have at least as many entries as ys.
        If xs Is Nothing OrElse ys Is Nothing OrElse ys.Length = 0 Then Return Double.NaN

        Dim bestStdDevIndex As Integer = -1
        For i = 0 To ys.Length - 1
            If Double.IsNaN(ys(i)) OrElse ys(i) <= 0 Then Continue For
            If bestStdDevIndex = -1 OrElse ys(i) < ys(bestStdDevIndex) Then
                bestStdDevIndex = i
            End If
        Next
        If bestStdDevIndex = -1 Then Return Double.NaN

        Dim bestStdDev As Double = ys(bestStdDevIndex)
        Dim maxAllowed As Double = bestStdDev * (1 + tolerance)
        Dim lastWithinRange As Integer = bestStdDevIndex

        ' Only an unbroken run is followed. A NaN, zero or over-limit value ends the scan, even if
        ' later radii come back within tolerance.
        For i = bestStdDevIndex + 1 To ys.Length - 1
            Dim y = ys(i)
            If Double.IsNaN(y) OrElse y <= 0 Then
                ' Stop scanning if an invalid value is hit
                Exit For
            End If

            If y > maxAllowed Then Exit For
            lastWithinRange = i
        Next

        Return xs(lastWithinRange)
    End Function
    ''' <summary>
    ''' Fills the first chart in the template with one smoothed scatter series per star block, the
    ''' combined curve and a vertical line at the recommended radius, then sets both axis ranges.
    ''' Exit Function on cancellation returns the default False, so GenerateReport skips the gate
    ''' but still saves the file.
    ''' </summary>
    Private Function DrawApertureRadiusContents_Curve(ByVal mStarReport As ReportingEngine.TargetStarReport, ByVal Logger As Logger, mCreateReportsBGW As System.ComponentModel.BackgroundWorker, e As System.ComponentModel.DoWorkEventArgs) As Boolean
        Try
            Dim AllOK As Boolean = True

            Row += 1

            If mCreateReportsBGW.CancellationPending Then
                e.Cancel = True
                Exit Function
            End If

            Dim usedRange As Excel.Range

            ' ===== 1. Find Excel Chart Object =====
            Dim oCharts As Excel.ChartObjects = WS.ChartObjects()
            Dim oChart As Excel.ChartObject = Nothing

            ' Only the first chart object in the sheet is used, and the template must contain at
            ' least one.
            For Each obj In oCharts
                oChart = CType(obj, Excel.ChartObject)
                Exit For
            Next

            If oChart Is Nothing Then
                Logger.Log(Logger.LogType.ErrorM, "No Excel chart object found")
                Return False
            End If

            ' ===== 2. Position Chart Below Data =====
            Dim anchorCol As Integer = Math.Min(PlotRangeRadiusEndCol + 1, TotalNbrCols)
            usedRange = WS.Cells(FirstStarRow, anchorCol)
            oChart.Top = usedRange.Top
            oChart.Left = usedRange.Left
            ReleaseComObject(usedRange)

            ' ===== 3. Chart Style =====
            oChart.Chart.HasLegend = True
            oChart.Chart.Legend.Position = Excel.XlLegendPosition.xlLegendPositionRight

            If mCreateReportsBGW.CancellationPending Then
                e.Cancel = True
                Exit Function
            End If


            Dim oSeriesCollection As Microsoft.Office.Interop.Excel.SeriesCollection = oChart.Chart.SeriesCollection

            ' --- Series 1: CheckStar ---

            Dim CheckStarSeries As Excel.Series = oSeriesCollection.NewSeries
            CheckStarSeries.ChartType = Excel.XlChartType.xlXYScatterSmooth
            If EnsemblePhotometry Then
                CheckStarSeries.Name = "CheckStar - EnsembleRef"
            Else
                CheckStarSeries.Name = "CheckStar - RefStar"
            End If
            ' Every series takes its X values from the radius row of the last written block. This
            ' is valid because all blocks list the same radii.
            CheckStarSeries.XValues = WS.Range(WS.Cells(PlotRangeRadiusRow, PlotRangeRadiusStartCol), WS.Cells(PlotRangeRadiusRow, PlotRangeRadiusEndCol))
            CheckStarSeries.Values = WS.Range(WS.Cells(CheckMinRefRowInfo.StddevRow, PlotRangeRadiusStartCol), WS.Cells(CheckMinRefRowInfo.StddevRow, PlotRangeRadiusEndCol))

            CheckStarSeries.MarkerStyle = Excel.XlMarkerStyle.xlMarkerStyleTriangle
            CheckStarSeries.MarkerSize = 5
            CheckStarSeries.MarkerForegroundColor = RGB(173, 216, 230)
            CheckStarSeries.MarkerBackgroundColor = CheckStarSeries.MarkerForegroundColor
            CheckStarSeries.Border.Color = Microsoft.VisualBasic.RGB(173, 216, 230)

            Dim addedCompRefSeries As New System.Collections.Generic.List(Of Microsoft.Office.Interop.Excel.Series)
            ' CompMinRefRowInfo(i) matches comp star i because the blocks were written in
            ' CompStars order. The chart runs only if every earlier writer succeeded, so the lists
            ' are complete.
            For i = 0 To mStarReport.mGlobalReportInfo.CompStars.Count - 1
                If mCreateReportsBGW.CancellationPending Then
                    e.Cancel = True
                    Exit Function
                End If

                Dim CompRefSeries As Excel.Series = oChart.Chart.SeriesCollection.NewSeries
                CompRefSeries.ChartType = Excel.XlChartType.xlXYScatterSmooth
                CompRefSeries.Name = "CompStar " & CompMinRefRowInfo(i).StarName
                If EnsemblePhotometry Then
                    CompRefSeries.Name += " - EnsembleRef"
                Else
                    CompRefSeries.Name += " - RefStar"
                End If
                CompRefSeries.XValues = WS.Range(WS.Cells(PlotRangeRadiusRow, PlotRangeRadiusStartCol), WS.Cells(PlotRangeRadiusRow, PlotRangeRadiusEndCol))
                CompRefSeries.Values = WS.Range(WS.Cells(CompMinRefRowInfo(i).StddevRow, PlotRangeRadiusStartCol), WS.Cells(CompMinRefRowInfo(i).StddevRow, PlotRangeRadiusEndCol))

                CompRefSeries.MarkerStyle = Excel.XlMarkerStyle.xlMarkerStyleTriangle
                ' Copies the marker size of the chart's first series so that all triangle markers
                ' have the same size.
                CompRefSeries.MarkerSize = oChart.Chart.SeriesCollection(1).MarkerSize

                ' Each family gets its own hue band in degrees: comp-minus-ref uses 25 to 55,
                ' comp-minus-check uses 275 to 320, and ref-minus-ensemble uses 200 to 250.
                Dim color As Integer = SeriesColor(i, mStarReport.mGlobalReportInfo.CompStars.Count, 25, 55)
                CompRefSeries.MarkerForegroundColor = color
                CompRefSeries.MarkerBackgroundColor = color
                CompRefSeries.Border.Color = color
                addedCompRefSeries.Add(CompRefSeries)
            Next

            Dim addedCompCheckSeries As New System.Collections.Generic.List(Of Microsoft.Office.Interop.Excel.Series)
            For i = 0 To mStarReport.mGlobalReportInfo.CompStars.Count - 1
                If mCreateReportsBGW.CancellationPending Then
                    e.Cancel = True
                    Exit Function
                End If

                Dim CompCheckSeries As Excel.Series = oChart.Chart.SeriesCollection.NewSeries
                CompCheckSeries.ChartType = Excel.XlChartType.xlXYScatterSmooth
                CompCheckSeries.Name = "CompStar " & CompMinCheckRowInfo(i).StarName & " - CheckStar"
                CompCheckSeries.XValues = WS.Range(WS.Cells(PlotRangeRadiusRow, PlotRangeRadiusStartCol), WS.Cells(PlotRangeRadiusRow, PlotRangeRadiusEndCol))
                CompCheckSeries.Values = WS.Range(WS.Cells(CompMinCheckRowInfo(i).StddevRow, PlotRangeRadiusStartCol), WS.Cells(CompMinCheckRowInfo(i).StddevRow, PlotRangeRadiusEndCol))

                CompCheckSeries.MarkerStyle = Excel.XlMarkerStyle.xlMarkerStyleTriangle
                CompCheckSeries.MarkerSize = oChart.Chart.SeriesCollection(1).MarkerSize

                Dim color As Integer = SeriesColor(i, mStarReport.mGlobalReportInfo.CompStars.Count, 275, 320)
                CompCheckSeries.MarkerForegroundColor = color
                CompCheckSeries.MarkerBackgroundColor = color
                CompCheckSeries.Border.Color = color
                addedCompCheckSeries.Add(CompCheckSeries)
            Next


            Dim addedRefRefSeries As New System.Collections.Generic.List(Of Microsoft.Office.Interop.Excel.Series)

            If EnsemblePhotometry Then
                ' RefMinRefRowInfo has one entry for each reference star, because GenerateReport
                ' writes a block for each of them.
                For i = 0 To mStarReport.mGlobalReportInfo.RefStars.Count - 1
                    If mCreateReportsBGW.CancellationPending Then
                        e.Cancel = True
                        Exit Function
                    End If

                    Dim RefRefSeries As Excel.Series = oChart.Chart.SeriesCollection.NewSeries
                    RefRefSeries.ChartType = Excel.XlChartType.xlXYScatterSmooth
                    RefRefSeries.Name = "RefStar " & RefMinRefRowInfo(i).StarName
                    If EnsemblePhotometry Then
                        RefRefSeries.Name += " - EnsembleRef"
                    Else
                        RefRefSeries.Name += " - RefStar"
                    End If
                    RefRefSeries.XValues = WS.Range(WS.Cells(PlotRangeRadiusRow, PlotRangeRadiusStartCol), WS.Cells(PlotRangeRadiusRow, PlotRangeRadiusEndCol))
                    RefRefSeries.Values = WS.Range(WS.Cells(RefMinRefRowInfo(i).StddevRow, PlotRangeRadiusStartCol), WS.Cells(RefMinRefRowInfo(i).StddevRow, PlotRangeRadiusEndCol))

                    RefRefSeries.MarkerStyle = Excel.XlMarkerStyle.xlMarkerStyleTriangle
                    RefRefSeries.MarkerSize = oChart.Chart.SeriesCollection(1).MarkerSize

                    Dim color As Integer = SeriesColor(i, mStarReport.mGlobalReportInfo.RefStars.Count, 200, 250)
                    RefRefSeries.MarkerForegroundColor = color
                    RefRefSeries.MarkerBackgroundColor = color
                    RefRefSeries.Border.Color = color
                    addedRefRefSeries.Add(RefRefSeries)
                Next
            End If

            Dim CombinedStdDevSeries As Excel.Series = oSeriesCollection.NewSeries
            CombinedStdDevSeries.ChartType = Excel.XlChartType.xlXYScatterSmooth
            CombinedStdDevSeries.Name = "Combined StdDev"
            CombinedStdDevSeries.XValues = WS.Range(WS.Cells(PlotRangeRadiusRow, PlotRangeRadiusStartCol), WS.Cells(PlotRangeRadiusRow, PlotRangeRadiusEndCol))
            CombinedStdDevSeries.Values = WS.Range(WS.Cells(CombinedStdDevRow, PlotRangeRadiusStartCol), WS.Cells(CombinedStdDevRow, PlotRangeRadiusEndCol))

            CombinedStdDevSeries.MarkerStyle = Excel.XlMarkerStyle.xlMarkerStyleTriangle
            CombinedStdDevSeries.MarkerSize = 5
            CombinedStdDevSeries.MarkerForegroundColor = RGB(0, 255, 0)
            CombinedStdDevSeries.MarkerBackgroundColor = CombinedStdDevSeries.MarkerForegroundColor
            CombinedStdDevSeries.Border.Color = Microsoft.VisualBasic.RGB(0, 255, 0)
            CombinedStdDevSeries.Border.Weight = 4

            ' Collect all Y values to calculate axis range
            Dim GetSeriesValues = Function(s As Excel.Series) CType(s.Values, IEnumerable).Cast(Of Object)().Select(Function(v) Convert.ToDouble(v))
            Dim refRefValues As System.Collections.Generic.IEnumerable(Of Double) = addedRefRefSeries.SelectMany(Function(s) GetSeriesValues(s))
            Dim compCheckValues As System.Collections.Generic.IEnumerable(Of Double) = addedCompCheckSeries.SelectMany(Function(s) GetSeriesValues(s))
            Dim compRefValues As System.Collections.Generic.IEnumerable(Of Double) = addedCompRefSeries.SelectMany(Function(s) GetSeriesValues(s))
            ' The axis range takes only the per-star series. The combined curve and the
            ' recommended-radius line are added or left out here.
            Dim allYValues() As Double = GetSeriesValues(CheckStarSeries).Concat(refRefValues).Concat(compRefValues).Concat(compCheckValues).ToArray()

            ' Starting from the type's extremes means any real value replaces them in
            ' ValuesMinMax.
            Dim YAxisMin As Double = Double.MaxValue
            Dim YAxisMax As Double = Double.MinValue

            ValuesMinMax(allYValues, YAxisMin, YAxisMax)

            ' Base.DetermineIntelligentAxisMinMax adjusts the range in place; from here on only
            ' YAxisMax is used.
            Base.DetermineIntelligentAxisMinMax(YAxisMin, YAxisMax)

            Dim OptimalRadiusSeries As Excel.Series = oSeriesCollection.NewSeries
            OptimalRadiusSeries.ChartType = Excel.XlChartType.xlXYScatterSmooth
            OptimalRadiusSeries.Name = "Optimal Radius"
            ' Two points at the same X value, from 0 to YAxisMax, draw a vertical line at the
            ' recommended radius.
            OptimalRadiusSeries.XValues = New Double() {OptimalRadius, OptimalRadius}
            OptimalRadiusSeries.Values = New Double() {0.0, YAxisMax}

            OptimalRadiusSeries.MarkerStyle = Excel.XlMarkerStyle.xlMarkerStyleNone
            OptimalRadiusSeries.Border.Color = Microsoft.VisualBasic.RGB(0, 255, 0)
            OptimalRadiusSeries.Border.Weight = 3

            oChart.Chart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary).MajorTickMark = Excel.XlTickMark.xlTickMarkCross

            ' CrossesAt on the value axis places the category axis at YAxisMax, the top of the
            ' plotted range.
            oChart.Chart.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary).CrossesAt = YAxisMax

            ' Chart title
            oChart.Chart.HasTitle = True
            oChart.Chart.ChartTitle.Text = "Aperture Radius vs Standard deviation"

            ' Fixes the value axis to run from 0 to YAxisMax, so every series starts from a zero
            ' baseline.
            For Each s As Excel.Series In oSeriesCollection
                Dim valueAxis As Excel.Axis = CType(oChart.Chart.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary), Excel.Axis)
                valueAxis.MinimumScale = 0
                valueAxis.MaximumScale = YAxisMax
                ReleaseComObject(valueAxis)
            Next

            ' The X axis is limited to the scanned radius range, and its labels show one decimal.
            oChart.Chart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary).MinimumScale = mGlobalVars.PM.MainLevel.MultipleRingsetsFromPixels
            oChart.Chart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary).MaximumScale = mGlobalVars.PM.MainLevel.MultipleRingsetsToPixels
            oChart.Chart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary).TickLabels.NumberFormat = "0.0"

            If mCreateReportsBGW.CancellationPending Then
                e.Cancel = True
                Exit Function
            End If

            ReleaseComObject(oChart)
            ReleaseComObject(oCharts)
            ReleaseComObject(CheckStarSeries)
            CheckStarSeries = Nothing
            ReleaseComObject(CombinedStdDevSeries)
            ReleaseComObject(OptimalRadiusSeries)
            For Each curObj In addedCompRefSeries
                ReleaseComObject(curObj)
            Next
            ReleaseComObject(addedCompRefSeries)
            ReleaseComObject(oSeriesCollection)

            Return AllOK

        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "Unexpected error in ApertureRadiusReport DrawApertureRadiusContents_Curve: " & ex.Message)
            Return False
        Finally
            ' The Finally block runs on every exit, including the Exit Function paths for
            ' cancellation.
            System.GC.Collect() 'Required as the excel chart objects can't be released!!!!  ie com_error: "This object does not have a valid name"
        End Try

    End Function
    ''' <summary>
    ''' Writes the assessment table: observation count, position of the minimum, curve smoothness
    ''' and star agreement, then an OVERALL row. Each check rates Green, Orange or Red, and OVERALL
    ''' takes the worst of the four. The outcome is stored in mLastResult, with the radius cleared
    ''' to NaN when the result is Red.
    ''' </summary>
    Private Function WriteReliabilityGate(mStarReport As ReportingEngine.TargetStarReport) As Boolean
        Try
            Row += 2
            WS.Cells(Row, 1).Value = "Overall assessment"
            WS.Cells(Row, 1).Font.Bold = True
            Dim Rng As Excel.Range = WS.Range(WS.Cells(Row, 1), WS.Cells(Row, TotalNbrCols))
            Rng.Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.LightBlue)
            ReleaseComObject(Rng)

            Row += 1
            WS.Cells(Row, 1).Value = "Check"
            WS.Cells(Row, 2).Value = "Status"
            WS.Cells(Row, 3).Value = "Star"
            WS.Cells(Row, 4).Value = "Finding"
            Dim FindRange As Excel.Range = WS.Range(WS.Cells(Row, 1), WS.Cells(Row, 4))
            FindRange.Font.Italic = True
            ReleaseComObject(FindRange)
            Row += 1

            ' ------------------------------------------------------------------
            ' Build the per-curve records once
            ' ------------------------------------------------------------------
            Dim Curves As System.Collections.Generic.List(Of CurveInfo) = CollectIndividualCurves(mStarReport)

            ' Radii and combined stddev
            Dim xs() As Double = CalcStdDevPairs.Select(Function(p) p.Radius).ToArray()
            Dim ys() As Double = CalcStdDevPairs.Select(Function(p) p.CalcStdDev).ToArray()
            ' minStatus starts at Green and only moves up. After each check, "curGate > minStatus"
            ' keeps the worse status.
            Dim minStatus As GateStatus = GateStatus.StatusGreen

            ' ------------------------------------------------------------------
            ' Check 1. Observation count vs the uncertainty it delivers.
            ' ------------------------------------------------------------------
            Dim sample As Integer = mStarReport.mReportLines.Count
            ' Fractional uncertainty per point of a curve with N observations: ~ 100 / sqrt(2*(N-1)).
            Dim uncertainty As Double = 100.0 / Math.Sqrt(2.0 * Math.Max(sample - 1, 1))
            Dim countDetail As String = sample.ToString() & " observations (~" &
                                     uncertainty.ToString("F0") & "% uncertainty per point)"
            Dim curGate As GateStatus
            ' Thresholds: 100 or more observations is Green, 50 to 99 is Orange, and fewer than 50
            ' is Red.
            If sample >= 100 Then
                curGate = GateStatus.StatusGreen
                WriteGateRow("Observation count", curGate, countDetail & " - sufficient")
            ElseIf sample >= 50 Then
                curGate = GateStatus.StatusOrange
                WriteGateRow("Observation count", curGate, countDetail & " - curves will be visibly noisy; 100+ recommended")
            Else
                curGate = GateStatus.StatusRed
                WriteGateRow("Observation count", curGate, countDetail & " - too few; the result is dominated by sampling noise")
            End If
            If curGate > minStatus Then minStatus = curGate

            ' ------------------------------------------------------------------
            ' Check 2. Location of the minimum: interior vs edge of the scanned range.
            '          OptimalRadius is the largest radius within 3 percent of the
            '          minimum; the minimum index is used for the boundary classification.
            ' ------------------------------------------------------------------
            Dim minIndex As Integer = -1
            For i As Integer = 0 To ys.Length - 1
                If Double.IsNaN(ys(i)) OrElse ys(i) <= 0 Then Continue For
                If minIndex = -1 OrElse ys(i) < ys(minIndex) Then minIndex = i
            Next
            Dim maxIndex As Integer = ys.Length - 1
            Dim minAdvice As String = ""
            ' The advice is added only when the recommended radius differs from the raw minimum's
            ' radius by more than 0.0001 px.
            If minIndex >= 0 AndAlso Math.Abs(xs(minIndex) - OptimalRadius) > 0.0001 Then
                minAdvice = " Recommendation is " & OptimalRadius.ToString("F1") &
                            ": where radii are effectively tied, the larger aperture is preferred."
            End If
            If minIndex = -1 Then
                curGate = GateStatus.StatusRed
                WriteGateRow("Boundary minimum", curGate, "No valid combined values - cannot locate a minimum")
            ElseIf minIndex = 0 OrElse minIndex = maxIndex Then
                curGate = GateStatus.StatusRed
                WriteGateRow("Boundary minimum", curGate, "Minimum at r=" & xs(minIndex).ToString("F1") &
                       " sits at the edge of the scanned range - extend the range " &
                       If(minIndex = 0, "downwards", "upwards") & " and re-run." & minAdvice)
            ElseIf minIndex = 1 OrElse minIndex = maxIndex - 1 Then
                curGate = GateStatus.StatusOrange
                WriteGateRow("Boundary minimum", curGate, "Minimum at r=" & xs(minIndex).ToString("F1") &
                       " is one step from the edge - widen the range to confirm." & minAdvice)
            Else
                curGate = GateStatus.StatusGreen
                WriteGateRow("Boundary minimum", curGate, "Minimum at r=" & xs(minIndex).ToString("F1") &
                       " is well inside the scanned range (" & xs(0).ToString("F1") & " - " &
                       xs(maxIndex).ToString("F1") & ")." & minAdvice)
            End If
            If curGate > minStatus Then minStatus = curGate

            ' ------------------------------------------------------------------
            ' Check 3. Individual curve smoothness.
            '          For each segment between adjacent radii, the relative slope of each
            '          curve is compared with the median slope of all curves. A departure
            '          counts as near the recommended radius when it exceeds the tolerance
            '          and the segment midpoint lies within 0.75 px of the recommended radius.
            ' ------------------------------------------------------------------
            Dim peakTolerance As Double = 0.3
            ' There is one segment between each pair of adjacent radii. The CurveInfo values come
            ' from the same From/To/Step loop as xs, so the indexes line up.
            Dim nbrSegments As Integer = xs.Length - 1
            Dim segmentSlopes As New System.Collections.Generic.Dictionary(Of CurveInfo, Double())
            For Each cv In Curves
                Dim slopes(nbrSegments - 1) As Double
                For i As Integer = 0 To nbrSegments - 1
                    Dim v1 As Double = cv.Values(i)
                    Dim v2 As Double = cv.Values(i + 1)
                    If Double.IsNaN(v1) OrElse Double.IsNaN(v2) OrElse v1 <= 0 OrElse v2 <= 0 Then
                        slopes(i) = Double.NaN
                    Else
                        ' Relative slope divided by the smaller endpoint, so a rise and the
                        ' matching fall have the same size. For example, 0.040 to 0.050 gives 0.25
                        ' and 0.050 to 0.040 gives -0.25. A NaN or non-positive endpoint gives
                        ' NaN.
                        slopes(i) = (v2 - v1) / Math.Min(v1, v2)
                    End If
                Next
                segmentSlopes(cv) = slopes
            Next

            ' Takes the median slope per segment over all curves with a valid slope, or 0 when
            ' there is none. For example, slopes 0.1, 0.2, 0.3 and 0.5 give (0.2 + 0.3) / 2 =
            ' 0.25.
            Dim medianSlope As Double() = New Double(nbrSegments - 1) {}
            For i As Integer = 0 To nbrSegments - 1
                Dim med As New System.Collections.Generic.List(Of Double)
                For Each cv In Curves
                    If Not Double.IsNaN(segmentSlopes(cv)(i)) Then med.Add(segmentSlopes(cv)(i))
                Next
                If med.Count = 0 Then
                    medianSlope(i) = 0
                Else
                    med.Sort()
                    medianSlope(i) = If(med.Count Mod 2 = 0, (med(med.Count \ 2 - 1) + med(med.Count \ 2)) / 2, med(med.Count \ 2))
                End If
            Next

            Dim indDepartPct = New System.Collections.Generic.Dictionary(Of CurveInfo, Double)
            Dim indRadiusText = New System.Collections.Generic.Dictionary(Of CurveInfo, String)
            ' For each curve, records its largest absolute gap from the median slope over all
            ' segments, as a fraction (0.42 is shown as 42%), together with the radius interval
            ' where it occurs.
            For Each cv In Curves
                Dim indMax As Double = 0.0
                Dim indMaxRange As String = ""
                For i As Integer = 0 To nbrSegments - 1
                    If Double.IsNaN(segmentSlopes(cv)(i)) Then Continue For
                    Dim indDep As Double = Math.Abs(segmentSlopes(cv)(i) - medianSlope(i))
                    If indDep > indMax Then
                        indMax = indDep
                        indMaxRange = "r=" & xs(i).ToString("F1") & " to " & xs(i + 1).ToString("F1")
                    End If
                Next
                indDepartPct(cv) = indMax
                indRadiusText(cv) = indMaxRange
            Next

            ' Plausibility test, evaluated once per curve: does the curve's own strong
            ' departure from the others lie within 0.75 px of the recommended radius?
            Dim nearOptimum = New System.Collections.Generic.Dictionary(Of CurveInfo, Boolean)
            ' A curve is near the optimum if a segment with a gap above 0.3 has its midpoint
            ' within 0.75 px of OptimalRadius. For example, radii 3 and 4 have midpoint 3.5, which
            ' is 0.5 px from an optimum of 4.0. When OptimalRadius is NaN the test is always
            ' False.
            For Each cv In Curves
                Dim flagged As Boolean = False
                For i As Integer = 0 To nbrSegments - 1
                    If Double.IsNaN(segmentSlopes(cv)(i)) Then Continue For
                    Dim dev As Double = Math.Abs(segmentSlopes(cv)(i) - medianSlope(i))
                    If dev <= peakTolerance Then Continue For
                    Dim radiusMid As Double = (xs(i) + xs(i + 1)) / 2
                    If Math.Abs(radiusMid - OptimalRadius) <= 0.75 Then
                        flagged = True
                        Exit For
                    End If
                Next
                nearOptimum(cv) = flagged
            Next

            ' A curve is flagged when its largest gap from the median slope exceeds 0.3, the same
            ' value as peakTolerance.
            Dim flaggedCurves = Curves.Where(Function(c) indDepartPct(c) > 0.3).ToList()

            If flaggedCurves.Count = 0 Then
                curGate = GateStatus.StatusGreen
                ' With no flagged curve the check is Green, and the curve with the largest gap is
                ' still named. Curves can be empty when every lookup returned NaN.
                Dim worstOverall As CurveInfo = Curves.OrderByDescending(Function(c) indDepartPct(c)).FirstOrDefault()
                If worstOverall Is Nothing Then
                    WriteGateRow("Curve smoothness", curGate, "No curves available to check")
                Else
                    WriteGateRow("Curve smoothness", curGate,
                           "Largest departure from the shared curve shape is " & (indDepartPct(worstOverall) * 100).ToString("F0") &
                           "% at " & indRadiusText(worstOverall) & ". All curves behave consistently",
                           worstOverall.Label)
                End If
            Else
                ' Worst case: near-recommended first, then the most severe, then the largest departure.
                Dim ordered = flaggedCurves.OrderByDescending(Function(c) If(nearOptimum(c), 1, 0)) _
                              .ThenByDescending(Function(c) CInt(SeverityForCurve(c, flaggedCurves, Curves))) _
                              .ThenByDescending(Function(c) indDepartPct(c)).ToList()
                Dim primary As CurveInfo = ordered(0)
                Dim curSeverity As GateStatus = SeverityForCurve(primary, flaggedCurves, Curves)
                ' Far from the optimum a departure cannot change the recommendation, so it stays orange.
                If Not nearOptimum(primary) Then curSeverity = GateStatus.StatusOrange
                Dim bumpDetail As String = (indDepartPct(primary) * 100).ToString("F0") & "% departure at " & indRadiusText(primary)
                Dim bumpNote As String = ""
                If flaggedCurves.Count > 1 Then bumpNote = " (" & flaggedCurves.Count.ToString() &
                       " curves depart somewhere in the range, not all at the same radius)"
                ' Red needs both conditions: SeverityForCurve returns Red and the gap lies near
                ' the optimum. Far from it, the line above has already lowered the severity to
                ' Orange.
                If curSeverity = GateStatus.StatusRed Then
                    curGate = GateStatus.StatusRed
                    WriteGateRow("Curve smoothness", curGate, bumpDetail & bumpNote &
                           ". This is close to the recommended radius and involves a check or reference star, so it affects the assessment. Inspect " & primary.StarName & " and consider replacing it", primary.Label)
                ElseIf indDepartPct(primary) > 0.5 AndAlso nearOptimum(primary) Then
                    curGate = GateStatus.StatusOrange
                    WriteGateRow("Curve smoothness", curGate, bumpDetail & bumpNote &
                           ". " & primary.StarName & " is probably blended, but it is a comparison star, so the assessment still stands. Replacing it would improve future runs", primary.Label)
                Else
                    curGate = GateStatus.StatusOrange
                    Dim whyStays As String = If(nearOptimum(primary), "",
                                       ". Departure lies far from the recommended radius of " & OptimalRadius.ToString("F1") & " px, so the assessment is unaffected.")
                    WriteGateRow("Curve smoothness", curGate, bumpDetail & bumpNote &
                           ". This is larger than expected; check " & primary.StarName & whyStays, primary.Label)
                End If
            End If
            If curGate > minStatus Then minStatus = curGate

            ' ------------------------------------------------------------------
            ' Check 4. Disagreement about the best radius among stars,
            '          measured against OptimalRadius (pixels).
            ' ------------------------------------------------------------------
            Dim refIdx As Integer = 0
            For i As Integer = 1 To xs.Length - 1
                If Math.Abs(xs(i) - OptimalRadius) < Math.Abs(xs(refIdx) - OptimalRadius) Then refIdx = i
            Next
            Dim posDifferences As New System.Collections.Generic.List(Of Double)
            Dim maxDifference As Double = 0
            Dim maxDifferenceCurveName As String = ""
            For Each cv In Curves
                ' Best (lowest) stddev of this curve
                Dim bestOwn As Double = Double.MaxValue
                For j As Integer = 0 To cv.Values.Length - 1
                    If Not Double.IsNaN(cv.Values(j)) AndAlso cv.Values(j) > 0 AndAlso cv.Values(j) < bestOwn Then bestOwn = cv.Values(j)
                Next
                ' Skip if this curve has no valid data at all
                If bestOwn = Double.MaxValue Then Continue For
                ' Precision cost of this curve at the optimum radius.
                If refIdx >= cv.Values.Length OrElse Double.IsNaN(cv.Values(refIdx)) OrElse cv.Values(refIdx) <= 0 Then Continue For
                ' How much worse the curve is at the chosen radius than at its own best. For
                ' example, 0.046 against a best of 0.040 gives 0.15, shown as 15%.
                Dim posDifference As Double = cv.Values(refIdx) / bestOwn - 1.0
                posDifferences.Add(posDifference)
                If posDifference > maxDifference Then
                    maxDifference = posDifference
                    maxDifferenceCurveName = cv.Label
                End If
            Next

            ' Fewer than two usable curves give no cross-check, so the result is Orange whatever
            ' the values are.
            If posDifferences.Count < 2 Then
                curGate = GateStatus.StatusOrange
                If posDifferences.Count = 0 Then
                    WriteGateRow("Star agreement", curGate, "No usable curves - no independent confirmation of the optimum")
                Else
                    WriteGateRow("Star agreement", curGate, "Only " & posDifferences.Count.ToString() & " usable curve(s) - no independent confirmation of the optimum")
                End If
            Else
                ' Takes the median of the differences. A median below 0.0005 (0.05%) is reported
                ' as a count of curves already at their own best.
                Dim sortedByDistance = posDifferences.OrderBy(Function(v) v).ToList()
                Dim qDiff As Double = If(sortedByDistance.Count Mod 2 = 0, (sortedByDistance(sortedByDistance.Count \ 2 - 1) + sortedByDistance(sortedByDistance.Count \ 2)) / 2, sortedByDistance(sortedByDistance.Count \ 2))
                Dim spreadDetail As String
                If qDiff < 0.0005 Then
                    spreadDetail = posDifferences.Where(Function(p) p < 0.0005).Count.ToString() & " of " & posDifferences.Count.ToString() & " curves already at their own best"
                Else
                    spreadDetail = "median curve " & (qDiff * 100).ToString("F1") & "% above its own best"
                End If
                ' Identify the worst curve (maxDifferenceCurveName/maxDifference, from the loop
                ' above) and determine its severity based on its role.
                Dim worstCurve As CurveInfo = Curves.FirstOrDefault(Function(c) c.Label = maxDifferenceCurveName)
                Dim worstSeverity As GateStatus = GateStatus.StatusOrange
                Dim worstStar As String = maxDifferenceCurveName
                If worstCurve IsNot Nothing Then
                    ' Severity is judged as if only this curve were flagged. A comp-minus-check
                    ' curve then needs 2 > total with total >= 2, which cannot hold, so only check
                    ' and reference curves can be Red here.
                    Dim soloFlagged As New System.Collections.Generic.List(Of CurveInfo) From {worstCurve}
                    worstSeverity = SeverityForCurve(worstCurve, soloFlagged, Curves)
                    worstStar = worstCurve.StarName
                End If
                Dim pointDetail As String = "At r=" & xs(refIdx).ToString("F1") & ": " & spreadDetail &
                                             ". Worst case is " & worstStar & " at " & (maxDifference * 100).ToString("F1") & "% above its own best"
                ' Thresholds: a worst excess below 15% is Green, up to 30% is Orange, and above
                ' 30% is Red only for a check or reference star.
                If maxDifference < 0.15 Then
                    curGate = GateStatus.StatusGreen
                    WriteGateRow("Star agreement", curGate, pointDetail & " - all stars work well at this radius", maxDifferenceCurveName)
                ElseIf maxDifference <= 0.3 Then
                    curGate = GateStatus.StatusOrange
                    WriteGateRow("Star agreement", curGate, pointDetail & " - " & worstStar & " would prefer a different radius", maxDifferenceCurveName)
                Else
                    If worstSeverity = GateStatus.StatusRed Then
                        curGate = GateStatus.StatusRed
                        WriteGateRow("Star agreement", curGate, pointDetail & " - " & worstStar &
                               " is a check or reference star and would be measured noticeably better at a different radius", maxDifferenceCurveName)
                    Else
                        curGate = GateStatus.StatusOrange
                        WriteGateRow("Star agreement", curGate, pointDetail & " - " & worstStar &
                               " would be measured noticeably better at a different radius, but it is a comparison star, so the assessment stands", maxDifferenceCurveName)
                    End If
                End If
            End If
            If curGate > minStatus Then minStatus = curGate

            ' Leaves one blank row before the OVERALL line.
            Row += 1
            Select Case minStatus
                Case GateStatus.StatusGreen
                    WriteGateRow("OVERALL", minStatus, "Optimal Radius " & OptimalRadius.ToString("F1") & " px - all checks passed")
                Case GateStatus.StatusOrange
                    WriteGateRow("OVERALL", minStatus, "Optimal Radius " & OptimalRadius.ToString("F1") & " px - usable. The points flagged above are worth attention but do not invalidate the result")
                Case Else
                    If Double.IsNaN(OptimalRadius) Then
                        WriteGateRow("OVERALL", minStatus, "Optimal Radius not found; resolve the flagged checks above before using this value")
                    Else
                        WriteGateRow("OVERALL", minStatus, "Optimal Radius " & OptimalRadius.ToString("F1") & " px - NOT reliable; resolve the flagged checks above before using this value")
                    End If
            End Select

            ' WriteGateRow has already advanced Row, so Row - 1 is the OVERALL row.
            WS.Cells(Row - 1, 1).Font.Bold = True

            ' A Red gate reports NaN as the radius even when one was computed, so callers cannot
            ' use an unreliable value.
            mLastResult.Gate = minStatus
            If mLastResult.Gate = GateStatus.StatusRed Then
                mLastResult.OptimalRadius = Double.NaN
            Else
                mLastResult.OptimalRadius = OptimalRadius
            End If

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Writes one table row: the label in column 1, the colour-coded OK/CAUTION/FAIL text in column
    ''' 2, the optional star in column 3 and the explanation in column 4. It then moves Row down one
    ''' row, so consecutive calls stack.
    ''' </summary>
    Private Sub WriteGateRow(ByVal label As String, ByVal status As GateStatus, ByVal explanation As String, Optional ByVal starName As String = "")
        WS.Cells(Row, 1).Value = label
        WS.Cells(Row, 1).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
        Dim cell As Excel.Range = WS.Cells(Row, 2)
        Select Case status
            Case GateStatus.StatusGreen
                cell.Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.LimeGreen)
                cell.Value = "OK"
            Case GateStatus.StatusOrange
                cell.Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Orange)
                cell.Value = "CAUTION"
            Case Else
                cell.Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red)
                cell.Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.White)
                cell.Value = "FAIL"
        End Select
        cell.Font.Bold = True
        cell.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
        ReleaseComObject(cell)
        If starName <> "" Then
            WS.Cells(Row, 3).Value = starName
            WS.Cells(Row, 3).Font.Size = 9
            WS.Cells(Row, 3).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
        End If
        WS.Cells(Row, 4).Value = explanation
        WS.Cells(Row, 4).Font.Size = 9
        WS.Cells(Row, 4).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
        Row += 1
    End Sub
    ''' <summary>
    ''' Check and reference curves are Red, and comp-minus-ref curves are Orange. Comp-minus-check
    ''' curves are Red only when at least two exist and more than half are flagged. For example, 3
    ''' of 4 flagged gives 6 &gt; 4, which is Red, while 2 of 4 gives 4 &gt; 4, which is false, so
    ''' Orange.
    ''' </summary>
    Private Function SeverityForCurve(ByVal cv As CurveInfo, ByVal flaggedCurves As System.Collections.Generic.List(Of CurveInfo), ByVal allCurves As System.Collections.Generic.List(Of CurveInfo)) As GateStatus
        Select Case cv.Role
            Case "CheckMinRef", "RefMinRef"
                Return GateStatus.StatusRed
            Case "CompMinRef"
                Return GateStatus.StatusOrange
            Case "CompMinCheck"
                Dim totalCheck As Integer = allCurves.Where(Function(c) c.Role = "CompMinCheck").Count()
                Dim flaggedCheck As Integer = flaggedCurves.Where(Function(c) c.Role = "CompMinCheck").Count()
                If totalCheck >= 2 AndAlso flaggedCheck * 2 > totalCheck Then Return GateStatus.StatusRed
                Return GateStatus.StatusOrange
            Case Else
                Return GateStatus.StatusOrange
        End Select
    End Function
    ''' <summary>
    ''' Builds the curves the gate checks, in the same star order as the report blocks. A curve is
    ''' added only if at least one radius has a value, so Curves can be shorter than the list of
    ''' roles.
    ''' </summary>
    Private Function CollectIndividualCurves(ByVal mStarReport As ReportingEngine.TargetStarReport) As System.Collections.Generic.List(Of CurveInfo)
        Dim Curves As New System.Collections.Generic.List(Of CurveInfo)
        Dim radList As New System.Collections.Generic.List(Of Double)

        For r As Double = mGlobalVars.PM.MainLevel.MultipleRingsetsFromPixels To mGlobalVars.PM.MainLevel.MultipleRingsetsToPixels Step mGlobalVars.PM.MainLevel.MultipleRingsetsStepSize
            radList.Add(r)
        Next

        Dim AddCurve =
            Sub(lbl As String, starName As String, starType As String)
                Dim vals(radList.Count - 1) As Double
                Dim anyValid As Boolean = False
                For i As Integer = 0 To radList.Count - 1
                    ' These lookups run after WriteOptimalRadiusValue has called Normalize on the
                    ' same results object.
                    vals(i) = GetStddev(mGlobalVars.RepEngine.mMR_OptimalApertureRadius, radList(i), starType, starName)
                    If Not Double.IsNaN(vals(i)) Then anyValid = True
                Next
                If anyValid Then
                    Curves.Add(New CurveInfo With {.Label = lbl, .Values = vals, .StarName = starName, .Role = starType})
                End If
            End Sub

        ' Labels carry " - EnsRef" or " - Ref", plus " - Check" for comp-minus-check curves.
        ' StarName holds only the catalog name and ID, which GetStddev matches on.
        Dim suff = If(EnsemblePhotometry, " - EnsRef", " - Ref")
        Dim ckStarName As String = $"{mStarReport.mGlobalReportInfo.CheckStar.PhotometricCatalogName} {UCAC4IdConverter(mStarReport.mGlobalReportInfo.CheckStar.PhotometricCatalogID)}"
        AddCurve($"{ckStarName}{suff}", $"{ckStarName}", "CheckMinRef")

        For Each comp As ReportingEngine.cPhotometricStar In mStarReport.mGlobalReportInfo.CompStars
            Dim cp = $"{comp.PhotometricCatalogName} {UCAC4IdConverter(comp.PhotometricCatalogID)}"
            AddCurve($"{cp}{suff}", $"{cp}", "CompMinRef")
            AddCurve($"{cp} - Check", $"{cp}", "CompMinCheck")
        Next

        If EnsemblePhotometry Then
            Dim refStars = mStarReport.mGlobalReportInfo.RefStars
            ' With exactly two reference stars only the first gets a curve, matching the combined
            ' calculation.
            Dim refLoopCount As Integer = If(refStars.Count = 2, 1, refStars.Count)
            For i As Integer = 0 To refLoopCount - 1
                Dim rf = $"{refStars(i).PhotometricCatalogName} {UCAC4IdConverter(refStars(i).PhotometricCatalogID)}"
                AddCurve($"{rf} - EnsRef", $"{rf}", "RefMinRef")
            Next
        End If


        Return Curves
    End Function
    Private Function GetStddev(ByVal MR As ReportingEngine.MultiRingset_OptimalApertureRadius, ByVal Aperture As Double, ByVal StarType As String, ByVal mStarName As String) As Double
        '
        'Returns the calculated stddev at the selected Aperture Radius for the requested StarType
        'and star name, or NaN if no matching entry is found.
        '

        Dim ApertureStddevList As System.Collections.Generic.List(Of ReportingEngine.ApertureStddevItem) = Nothing

        ' StarType must be one of the four role strings. Any other value leaves the list as
        ' Nothing, and the For Each below then fails.
        Select Case StarType
            Case "CheckMinRef"
                ApertureStddevList = MR.CheckMinRefResults
            Case "CompMinRef"
                ApertureStddevList = MR.CompMinRefResults
            Case "CompMinCheck"
                ApertureStddevList = MR.CompMinCheckResults
            Case "RefMinRef"
                ApertureStddevList = MR.RefMinRefResults
        End Select

        For Each mApertureStddev As ReportingEngine.ApertureStddevItem In ApertureStddevList
            ' Radii are compared for exact Double equality. This relies on the stored Aperture_pix
            ' values being produced by the same From/To/Step stepping as the loops here.
            If mApertureStddev.Aperture_pix = Aperture Then
                ' String.Contains is a .NET method that Option Compare Text does not affect, so
                ' this substring match is case-sensitive. The first entry in list order that
                ' matches is returned.
                If mApertureStddev.StarName.Contains(mStarName) Then
                    Return mApertureStddev.Stddev
                End If
            End If
        Next

        Return Double.NaN

    End Function
    ''' <summary>
    ''' Spreads the hues evenly across the band and alternates lightness and saturation. For
    ''' example, with a total of 3, index 1 in the band 25 to 55 gets hue 25 + 30 × 1 / 2 = 40, with
    ''' lightness 0.3 and saturation 0.85. A total of 1 uses hueStart.
    ''' </summary>
    Private Function SeriesColor(index As Integer,
                             total As Integer,
                             hueStart As Double,
                             hueEnd As Double) As Integer
        ' Pick a hue within the block, then alternate lightness by ordinal parity so
        ' adjacent series are always distinguishable, regardless of how close their hues are.
        Dim hue As Double =
        If(total <= 1, hueStart, hueStart + (hueEnd - hueStart) * index / (total - 1))
        Dim lightness As Double =
        If(index Mod 2 = 0, 0.45, 0.3)   ' even = lighter, odd = darker
        Dim saturation As Double =
        If(index Mod 2 = 0, 1.0, 0.85)
        Dim r As Integer, g As Integer, b As Integer
        HslToRgb(hue, saturation, lightness, r, g, b)
        Return RGB(r, g, b)
    End Function
    ''' <summary>
    ''' Standard HSL to RGB conversion with hue in degrees and s and l between 0 and 1. For example,
    ''' hue 40, s = 1 and l = 0.45 give c = 0.9, x = 0.6, m = 0 and sector 0, so roughly (230, 153,
    ''' 0).
    ''' </summary>
    Private Sub HslToRgb(ByVal h As Double, ByVal s As Double, ByVal l As Double, ByRef r As Integer, ByRef g As Integer, ByRef b As Integer)
        ' Moves any hue, including a negative one, into the range 0 to below 360 before the sector
        ' is chosen.
        h = ((h Mod 360) + 360) Mod 360
        Dim c As Double = (1 - Math.Abs(2 * l - 1)) * s
        Dim x As Double = c * (1 - Math.Abs((h / 60) Mod 2 - 1))
        Dim m As Double = l - c / 2

        Dim rPrime As Double, gPrime As Double, bPrime As Double
        Select Case CInt(Math.Floor(h / 60)) Mod 6
            Case 0 : rPrime = c : gPrime = x : bPrime = 0
            Case 1 : rPrime = x : gPrime = c : bPrime = 0
            Case 2 : rPrime = 0 : gPrime = c : bPrime = x
            Case 3 : rPrime = 0 : gPrime = x : bPrime = c
            Case 4 : rPrime = x : gPrime = 0 : bPrime = c
            Case Else : rPrime = c : gPrime = 0 : bPrime = x
        End Select

        r = CInt((rPrime + m) * 255)
        g = CInt((gPrime + m) * 255)
        b = CInt((bPrime + m) * 255)
        ' Clamping keeps each channel within 0 to 255 after CInt rounding, as RGB requires.
        r = Math.Max(0, Math.Min(255, r))
        g = Math.Max(0, Math.Min(255, g))
        b = Math.Max(0, Math.Min(255, b))
    End Sub
    ''' <summary>
    ''' Runs on cancellation, a failed save or an exception. The order is: re-enable calculation,
    ''' close without saving, quit, wait, release COM references, then kill any process started by
    ''' this report that is still alive.
    ''' </summary>
    Private Sub CleanUp()
        Base.WaitCursor(False)

        ' Each step has its own Try, so a failure in one does not prevent the later steps.
        Try
            If IsSomething(WS) Then
                WS.EnableCalculation = True
            End If
        Catch
            ' Ignore errors
        End Try

        Try
            If IsSomething(WB) Then
                WB.Close(False)
            End If
        Catch
            ' Ignore errors
        End Try

        Try
            If IsSomething(ExcelApp) Then
                ExcelApp.Quit()
                Threading.Thread.Sleep(300)           ' give Excel time to exit
            End If
        Catch
        End Try

        ReleaseAllComObjects()

        ' Only PIDs recorded when this report created its Excel instance are checked, so Excel
        ' processes that were already running are not touched.
        For Each pid In spawnedExcelProcessIds
            Try
                Dim proc = Process.GetProcessById(pid)
                If Not proc.HasExited Then KillProcessById(pid)
            Catch
            End Try
        Next

        ' Collecting and waiting for finalizers lets the runtime-callable wrappers let go of their
        ' Excel objects after the explicit releases.
        System.Gc.Collect()
        System.Gc.WaitForPendingFinalizers()

    End Sub
    ''' <summary>
    ''' Applies the number format and, when ZeroIsBlank is set, clears a cell whose value equals 0.
    ''' Row and Col are Int16, which limits them to 32767.
    ''' </summary>
    Private Sub FormatCell(ByVal Row As Int16, ByVal Col As Int16, ByVal FormatString As String, Optional ByVal ZeroIsBlank As Boolean = True)
        WS.Cells(Row, Col).NumberFormat = FormatString
        If ZeroIsBlank Then
            If WS.Cells(Row, Col).Value = 0 Then
                WS.Cells(Row, Col).ClearContents
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns an empty string for exactly 0.0, so zero values appear as blank cells.
    ''' </summary>
    Private Function FormatValue(ByVal V As Double, ByVal formatString As String) As String
        If V = 0.0 Then
            Return String.Empty
        Else
            Return V.ToString(formatString)
        End If
    End Function
    ''' <summary>
    ''' Draws a bottom border across columns 1 to TotalNbrCols. A Weight outside 0 to 3 leaves the
    ''' border's weight unchanged.
    ''' </summary>
    Private Function DrawBorderLine(ByVal AtRow As Integer, ByVal Weight As Int16) As Boolean
        Try
            Dim Rng As Excel.Range = WS.Range(WS.Cells(AtRow, 1), WS.Cells(AtRow, TotalNbrCols))
            With Rng.Borders(Excel.XlBordersIndex.xlEdgeBottom)
                .LineStyle = Excel.XlLineStyle.xlContinuous
                .Color = Excel.XlRgbColor.rgbBlack
                .TintAndShade = 0
                'Weight
                '0 -> xlHairline
                '1 ->xlThin
                '2 -> xlMedium
                '3 -> xlThick
                Select Case Weight
                    Case 0
                        .Weight = Excel.XlBorderWeight.xlHairline
                    Case 1
                        .Weight = Excel.XlBorderWeight.xlThin
                    Case 2
                        .Weight = Excel.XlBorderWeight.xlMedium
                    Case 3
                        .Weight = Excel.XlBorderWeight.xlThick
                End Select

            End With
            ReleaseComObject(Rng)

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Moves the ByRef bounds only when a value goes beyond them, so the caller must start them at
    ''' the type's extremes. Zeros are ignored for the minimum but not for the maximum. An empty
    ''' array leaves both bounds as they were.
    ''' </summary>
    Private Sub ValuesMinMax(ByVal values As Double(), ByRef YAxisMin As Double, ByRef YAxisMAx As Double)
        ' Determine YAxis MIN and MAX value

        Dim iLowerBounds As Integer
        Dim iUpperBounds As Integer

        iLowerBounds = LBound(values)
        iUpperBounds = UBound(values)

        For i = iLowerBounds To iUpperBounds
            If values(i) < YAxisMin AndAlso values(i) <> 0 Then YAxisMin = values(i)
            If values(i) > YAxisMAx Then YAxisMAx = values(i)
        Next i

    End Sub
    ''' <summary>
    ''' Releases the sheet, then the workbook, then the application, children before their parent.
    ''' </summary>
    Private Sub ReleaseAllComObjects()
        ReleaseComObject(WS)
        ReleaseComObject(WB)
        ReleaseComObject(ExcelApp)
    End Sub

End Class
