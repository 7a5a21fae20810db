' Writes the light-curve section of an Excel report and connects the worksheet's existing XY chart
' to the data columns, with small helpers for number formatting, row borders, axis-range scanning
' and COM release. DrawLightCurve reads the rows from PlotRangeStartRow to PlotRangeEndRow, which
' must already hold the columns in a fixed order, and uses the class's shared Row, WS and
' TotalNbrCols state. It reuses the first chart object on the sheet, adds one series per star and
' scales both axes from the plotted data. COM objects are released at one exit label, and a
' garbage collection is forced afterwards. Option Compare Text makes the series-name matches
' case-insensitive.
Option Compare Text
Imports Microsoft.Office.Interop
Imports System.ComponentModel

Partial Public Class ExcelReport
    Inherits BaseReport



    '====== Members used in constructing and populating of Excel cells =========================================
    '==========================================================================================================
    '==========================================================================================================

    Private Function ValOrNothing(V As Object) As String
        ' The format string depends on the shared PM setting, so the same value can render
        ' differently between reports.
        Dim FormatString As String = BuildMagFormatString(mGlobalVars.PM)
        ' Anything that is not a Double, including Nothing or a string, becomes an empty cell
        ' text. A Double of zero is also blanked, by FormatValue.
        If TypeOf V Is Double Then
            Return FormatValue(V, FormatString)
        Else
            Return ""
        End If
    End Function


    Private Function DrawLightCurve(mStarReport As ReportingEngine.TargetStarReport, Logger As Logger,
                                     mCreateReportsBGW As BackgroundWorker, e As DoWorkEventArgs) As Boolean
        Try
            Dim r As Boolean = True

            ' Row is shared report state. The header goes on the next free row, and the row after
            ' it is made bold for column headings.
            Row += 1

            Dim cr As Excel.Range = WS.Range(WS.Cells(Row, 1), WS.Cells(Row, TotalNbrCols))
            cr.Interior.Color = RGB(173, 216, 230)
            cr.Font.Bold = True
            ReleaseComObject(cr)

            cr = WS.Range(WS.Cells(Row + 1, 1), WS.Cells(Row + 1, TotalNbrCols))
            cr.Font.Bold = True
            WS.Cells(Row, 1).Value = "Light curve"
            ReleaseComObject(cr)


            If mCreateReportsBGW.CancellationPending = True Then
                e.Cancel = True
                ' Only the header row's range exists at this point and it has already been
                ' released, so the early exit returns False without going through the release
                ' block.
                GoTo getout
            End If

            ' Column layout in the plot rows is 3 = mid date, 4 = target magnitude, 5 = magnitude
            ' error, then one column per reference star from 6.
            Dim MidDateRange As Excel.Range = WS.Range(WS.Cells(PlotRangeStartRow, 3), WS.Cells(PlotRangeEndRow, 3))
            Dim magRange As Excel.Range = WS.Range(WS.Cells(PlotRangeStartRow, 4), WS.Cells(PlotRangeEndRow, 4))
            Dim magerrRange As Excel.Range = WS.Range(WS.Cells(PlotRangeStartRow, 5), WS.Cells(PlotRangeEndRow, 5))
            Dim RefStar_MagRanges As New List(Of Excel.Range)
            For I As Integer = 0 To mStarReport.mGlobalReportInfo.RefStars.Count - 1
                RefStar_MagRanges.Add(WS.Range(WS.Cells(PlotRangeStartRow, 6 + I), WS.Cells(PlotRangeEndRow, 6 + I)))
            Next
            ' The check star follows the reference stars, and comparison stars follow it. For
            ' example, with 2 reference stars they use columns 6 and 7, the check star uses 8 and
            ' comparison stars start at 9.
            Dim ColNbr As Short = 5 + mStarReport.mGlobalReportInfo.RefStars.Count + 1
            Dim CheckStarRange As Excel.Range = WS.Range(WS.Cells(PlotRangeStartRow, ColNbr), WS.Cells(PlotRangeEndRow, ColNbr))

            Dim CompStar_MagRanges As New List(Of Excel.Range)
            For I As Integer = 0 To mStarReport.mGlobalReportInfo.CompStars.Count - 1
                CompStar_MagRanges.Add(WS.Range(WS.Cells(PlotRangeStartRow, ColNbr + 1 + I), WS.Cells(PlotRangeEndRow, ColNbr + 1 + I)))
            Next

            Dim chartsObj As Excel.ChartObjects = WS.ChartObjects
            Dim [cObj] As Excel.ChartObject = Nothing
            ' Only the first chart object on the sheet is used, and any further charts are
            ' ignored.
            For Each tmp2 In chartsObj
                [cObj] = tmp2
                Exit For
            Next
            If [cObj] Is Nothing Then
                Logger.Log(Logger.LogType.ErrorM, "No Excel chart object found", Nothing)
                r = False
                GoTo ReleaseAll
            End If

            ' Top is in points. Multiplying the row count by the sheet's standard row height puts
            ' the chart about five rows below the last plotted row.
            [cObj].Top = (PlotRangeEndRow + 5) * WS.StandardHeight

            If mCreateReportsBGW.CancellationPending = True Then
                e.Cancel = True
                r = False
                GoTo ReleaseAll
            End If

            Dim oSeriesCollection As Excel.SeriesCollection = [cObj].Chart.SeriesCollection
            Dim oSeries As Excel.Series = Nothing
            For Each cSeries As Excel.Series In oSeriesCollection
                ' The target series is renamed here. The axis-scaling loop further down finds it
                ' again by that new name.
                If cSeries.Name = "magnitude" Then              'This is the default series name when a user inserts a 2D xy-chart in excel
                    oSeries = cSeries
                    oSeries.Name = mStarReport.TargetName
                    Exit For
                End If
            Next
            If oSeries Is Nothing Then
                Logger.Log(Logger.LogType.ErrorM, "'magnitude' series not found in Excel chart", Nothing)
                r = False
                GoTo ReleaseAll
            End If
            oSeries.XValues = MidDateRange
            oSeries.Values = magRange
            ' Custom error bars take both the plus and the minus amounts from the same error
            ' column, so each bar is symmetric.
            oSeries.ErrorBar(Direction:=Excel.XlErrorBarDirection.xlY, Include:=Excel.XlErrorBarInclude.xlErrorBarIncludeBoth, Type:=Excel.XlErrorBarType.xlErrorBarTypeCustom, Amount:=magerrRange, MinusValues:=magerrRange)

            Dim RefStarSeries As New List(Of Excel.Series)
            For I As Integer = 0 To mStarReport.mGlobalReportInfo.RefStars.Count - 1
                If mCreateReportsBGW.CancellationPending = True Then
                    e.Cancel = True
                    r = False
                    GoTo ReleaseAll
                End If
                ' Each new series copies its X values and marker size from the first series in the
                ' collection.
                Dim s As Excel.Series = [cObj].Chart.SeriesCollection.NewSeries
                s.Name = "RefStar-" & (I + 1).ToString
                s.Values = RefStar_MagRanges(I)
                s.XValues = [cObj].Chart.SeriesCollection(1).XValues
                s.MarkerStyle = Excel.XlMarkerStyle.xlMarkerStyleTriangle
                s.MarkerSize = [cObj].Chart.SeriesCollection(1).MarkerSize
                ' The red channel drops by 25 for each reference star. For example, I=0 gives 255
                ' and I=1 gives 230. Math.Abs keeps the value non-negative past the tenth star:
                ' I=11 gives |255-275| = 20.
                s.MarkerForegroundColor = RGB(Math.Abs(255 - I * 25), 0, 0)
                s.MarkerBackgroundColor = s.MarkerForegroundColor
                RefStarSeries.Add(s)
            Next

            Dim CheckStarSeries As Excel.Series = [cObj].Chart.SeriesCollection.NewSeries
            CheckStarSeries.Name = "CheckStar"
            CheckStarSeries.Values = CheckStarRange
            CheckStarSeries.XValues = [cObj].Chart.SeriesCollection(1).XValues
            CheckStarSeries.MarkerStyle = Excel.XlMarkerStyle.xlMarkerStyleTriangle
            CheckStarSeries.MarkerSize = [cObj].Chart.SeriesCollection(1).MarkerSize
            CheckStarSeries.MarkerForegroundColor = RGB(0, 0, 255)
            CheckStarSeries.MarkerBackgroundColor = RGB(0, 0, 255)

            Dim CompStarSeries As New List(Of Excel.Series)
            For I As Integer = 0 To mStarReport.mGlobalReportInfo.CompStars.Count - 1
                ' The series is created before the cancellation check, so it is released on that
                ' path because it has not yet been added to CompStarSeries.
                Dim s As Excel.Series = [cObj].Chart.SeriesCollection.NewSeries
                If mCreateReportsBGW.CancellationPending = True Then
                    e.Cancel = True
                    ReleaseComObject(s)
                    r = False
                    GoTo ReleaseAll
                End If
                s.Name = "CompStar-" & (I + 1).ToString
                s.Values = CompStar_MagRanges(I)
                s.XValues = [cObj].Chart.SeriesCollection(1).XValues
                s.MarkerStyle = Excel.XlMarkerStyle.xlMarkerStyleStar
                s.MarkerSize = [cObj].Chart.SeriesCollection(1).MarkerSize
                ' The green channel steps down from 165 by 25 per comparison star, giving shades
                ' that run from orange toward red.
                s.MarkerForegroundColor = RGB(255, Math.Abs(165 - I * 25), 0)
                s.MarkerBackgroundColor = s.MarkerForegroundColor
                CompStarSeries.Add(s)
            Next

            'This manually finds the plot range
            Dim XAxisMin As Double = Double.MaxValue
            Dim XAxisMax As Double = Double.MinValue
            ValuesMinMax(oSeries.XValues, XAxisMin, XAxisMax)

            ' Pads the X range by a tenth of its span on each side. For example, dates from 100 to
            ' 110 give 99 and 111 before DetermineIntelligentAxisMinMax is called.
            Dim XaxisMinHasBeenDetermined As Double = XAxisMin - (XAxisMax - XAxisMin) / 10
            Dim XaxisMaxHasBeenDetermined As Double = XAxisMax + (XAxisMax - XAxisMin) / 10
            DetermineIntelligentAxisMinMax(XaxisMinHasBeenDetermined, XaxisMaxHasBeenDetermined)


            ' Seeding with MaxValue and MinValue lets ValuesMinMax widen the range across every
            ' target, check, reference and comparison series in turn.
            Dim YAxisMin As Double = Double.MaxValue
            Dim YAxisMax As Double = Double.MinValue
            ValuesMinMax(oSeries.Values, YAxisMin, YAxisMax)
            ValuesMinMax(CheckStarSeries.Values, YAxisMin, YAxisMax)
            For I As Integer = 0 To mStarReport.mGlobalReportInfo.RefStars.Count - 1
                ValuesMinMax(RefStarSeries(I).Values, YAxisMin, YAxisMax)
            Next
            For I As Integer = 0 To mStarReport.mGlobalReportInfo.CompStars.Count - 1
                ValuesMinMax(CompStarSeries(I).Values, YAxisMin, YAxisMax)
            Next

            DetermineIntelligentAxisMinMax(YAxisMin, YAxisMax)

            [cObj].Chart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary).MajorTickMark = Excel.XlTickMark.xlTickMarkCross


            ' The category axis crosses at the Y maximum computed above, which is assigned to
            ' the value axis below.
            [cObj].Chart.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary).CrossesAt = YAxisMax


            [cObj].Chart.HasTitle = True
            [cObj].Chart.ChartTitle.Text = mStarReport.TargetName


            'Determine the major unit for the category axis
            Dim NbrMajorValueLabels As Integer = 5
            ' Four intervals give five category labels. For example, 99 to 111 gives a unit of 3.
            ' If the span is zero, as when all dates are equal, the unit falls back to 1.
            Dim MajorUnit As Double = (XaxisMaxHasBeenDetermined - XaxisMinHasBeenDetermined) / (NbrMajorValueLabels - 1)
            If MajorUnit <= 0 Then MajorUnit = 1.0

            ''+++++++++ MANUALLY SETTING THE PLOT RANGE ++++++++++++++++++++++++++++++++++++++++
            'The general expression for the number of labels
            'ix = int[(maxRange - minRange) / (ValueMajorGridUnit)] + 1
            [cObj].Chart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary).MajorUnit = MajorUnit

            ' The value-axis scale is set only if the renamed target series is still found by its
            ' target name.
            For Each cSeries As Excel.Series In oSeriesCollection
                If cSeries.Name = mStarReport.TargetName Then   'This is the series that plotted the observed magnitudes for the target
                    Dim YAxis_PHR As Excel.Axis = [cObj].Chart.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary)
                    YAxis_PHR.MinimumScale = YAxisMin
                    YAxis_PHR.MaximumScale = YAxisMax
                    ReleaseComObject(YAxis_PHR)
                    Exit For
                End If
            Next

            [cObj].Chart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary).MinimumScale = XaxisMinHasBeenDetermined
            [cObj].Chart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary).MaximumScale = XaxisMaxHasBeenDetermined
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

            If mCreateReportsBGW.CancellationPending = True Then
                e.Cancel = True
                r = False
            End If

' Single cleanup point for every exit after the header. ReleaseIfSet and the If(...) fallbacks
' cover the series and lists that are still Nothing when an earlier GoTo skipped their creation.
ReleaseAll:
            ReleaseIfSet([cObj])
            ReleaseComObject(chartsObj)
            ReleaseIfSet(oSeries)
            ReleaseIfSet(CheckStarSeries)

            ReleaseComObject(MidDateRange)
            ReleaseComObject(magRange)
            ReleaseComObject(magerrRange)
            ReleaseComObject(CheckStarRange)
            ReleaseIfSet(oSeriesCollection)

            For Each RefS As Excel.Range In RefStar_MagRanges
                ReleaseComObject(RefS)
            Next
            For Each CompS As Excel.Range In CompStar_MagRanges
                ReleaseComObject(CompS)
            Next
            RefStar_MagRanges.Clear() : RefStar_MagRanges = Nothing
            CompStar_MagRanges.Clear() : CompStar_MagRanges = Nothing

            For Each tmp As Excel.Series In If(RefStarSeries, New List(Of Excel.Series))
                ReleaseComObject(tmp)
            Next
            For Each tmp As Excel.Series In If(CompStarSeries, New List(Of Excel.Series))
                ReleaseComObject(tmp)
            Next
            If RefStarSeries IsNot Nothing Then RefStarSeries.Clear() : RefStarSeries = Nothing
            If CompStarSeries IsNot Nothing Then CompStarSeries.Clear() : CompStarSeries = Nothing

            Return r

getout:
            Return False
        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "Unexpected error in ExcelReport CreateObsWin: " & ex.Message, Nothing)
            Return False
        Finally
            ' Forces collection of runtime-callable wrappers that were not released explicitly,
            ' such as the intermediate Axes and Chart objects created inline above.
            GC.Collect()
        End Try

    End Function
    ''' <summary>
    ''' When ZeroIsBlank is set, a cell whose value equals 0 has its contents cleared after
    ''' formatting, so zero readings show as blank.
    ''' </summary>
    Private Sub FormatCell(Row As Short, Col As Short, FormatString As String, Optional ZeroIsBlank As Boolean = True)
        WS.Cells(Row, Col).NumberFormat = FormatString
        If ZeroIsBlank Then
            If WS.Cells(Row, Col).Value = 0 Then WS.Cells(Row, Col).ClearContents()
        End If
    End Sub
    ''' <summary>
    ''' Zero maps to an empty string, matching how FormatCell blanks zero cells. Any other value
    ''' uses .NET numeric formatting with the given format string.
    ''' </summary>
    Private Function FormatValue(V As Double, formatString As String) As String
        If V = 0 Then
            Return String.Empty
        Else
            Return V.ToString(formatString)
        End If
    End Function
    ''' <summary>
    ''' Draws a continuous black bottom edge across columns 1 to TotalNbrCols of one row. Weight 0
    ''' to 3 maps to hairline, thin, medium and thick, and any other value leaves Excel's current
    ''' weight unchanged. Any COM exception makes it return False.
    ''' </summary>
    Private Function DrawBorderLine(AtRow As Integer, Weight As Short) As Boolean
        Try
            Dim RowRange As Excel.Range = WS.Range(WS.Cells(AtRow, 1), WS.Cells(AtRow, TotalNbrCols))
            RowRange.Borders(Excel.XlBordersIndex.xlEdgeBottom).LineStyle = Excel.XlLineStyle.xlContinuous
            RowRange.Borders(Excel.XlBordersIndex.xlEdgeBottom).Color = Excel.XlRgbColor.rgbBlack
            RowRange.Borders(Excel.XlBordersIndex.xlEdgeBottom).TintAndShade = 0 'No Tint
            Select Case Weight
                Case 0
                    RowRange.Borders(Excel.XlBordersIndex.xlEdgeBottom).Weight = Excel.XlBorderWeight.xlHairline
                Case 1
                    RowRange.Borders(Excel.XlBordersIndex.xlEdgeBottom).Weight = Excel.XlBorderWeight.xlThin
                Case 2
                    RowRange.Borders(Excel.XlBordersIndex.xlEdgeBottom).Weight = Excel.XlBorderWeight.xlMedium
                Case 3
                    RowRange.Borders(Excel.XlBordersIndex.xlEdgeBottom).Weight = Excel.XlBorderWeight.xlThick
            End Select
            ReleaseComObject(RowRange)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Widens the caller's running min and max in place, so the caller must seed them first. Zeros
    ''' never lower the minimum but can raise the maximum. For example, {0, 12.3, 11.8} starting
    ''' from MaxValue and MinValue gives a minimum of 11.8 and a maximum of 12.3.
    ''' </summary>
    Private Sub ValuesMinMax(values As Object, ByRef YAxisMin As Double, ByRef YAxisMAx As Double)
        ' The values come from a series as an array, and LBound and UBound adapt to its lower
        ' bound rather than assuming zero.
        Dim StartNdx As Integer = LBound(values)
        Dim EndNdx As Integer = UBound(values)
        For I As Integer = StartNdx To EndNdx
            If values(I) < YAxisMin AndAlso values(I) <> 0 Then YAxisMin = values(I)
            If values(I) > YAxisMAx Then YAxisMAx = values(I)
        Next
    End Sub
    ''' <summary>
    ''' Lets the shared cleanup block pass variables that may never have been assigned.
    ''' </summary>
    Private Sub ReleaseIfSet(o As Object)
        If o IsNot Nothing Then ReleaseComObject(o)
    End Sub
    ''' <summary>
    ''' Releases in child-to-parent order: the sheet first, then the workbook, then the application.
    ''' </summary>
    Private Sub ReleaseAllComObjects()
        ReleaseComObject(WS)
        ReleaseComObject(WB)
        ReleaseComObject(ExcelApp)
    End Sub

End Class
