' Appends a two-row summary, one row of averages and one of standard deviations, to the worksheet
' WS, laid out in the same columns as the observation rows above it. Per-star statistics come from
' tuple lists grouped by their Item1 key and ordered by that key, so the nth group lines up with
' the nth reference or comparison star. The running column counter CoC records which columns hold
' magnitudes, and those columns get one shared number format after the values are written. Row is
' shared state: it is advanced past the block so later writers continue below it.
Imports Microsoft.Office.Interop

Partial Public Class ExcelReport
    Inherits BaseReport

#Region "Methods for writing to spreadsheets"
#Region "Averages"
    ''' <summary>
    ''' Reads class-level value lists filled before this call and writes through WS at the shared
    ''' Row cursor; returns True on success and False on any exception, which is discarded. The two
    ''' trailing parameters are not read in this body.
    ''' </summary>
    Private Function WriteObservations_Averages(ByVal mStarReport As ReportingEngine.TargetStarReport, mCreateReportsBGW As System.ComponentModel.BackgroundWorker, e As System.ComponentModel.DoWorkEventArgs) As Boolean
        Try
            'To account for each datapoint

            Dim MeanTargetMagError = TargetMagErrValues.Average
            ' Calling Average on an empty list throws InvalidOperationException, so any empty
            ' single-valued list ends the method with False.
            Dim StdTargetMagError = StdDevList(TargetMagErrValues)

            ' Grouping by Item1 then ordering by the key yields one average per star, in ascending
            ' key order; e.g. (0,12.1),(1,11.0),(0,12.3) gives [12.2, 11.0]. Later loops read this
            ' list by star index, so keys must sort in the same order as RefStars.
            Dim MeanRefMagValues = (From x In RefMagValues
                                    Group x By x.Item1 Into g = Group
                                    Order By Item1
                                    Select Average = g.Average(Function(x) x.Item2)).ToList
            ' Uses the same grouping and ordering as the means, so index i of both lists refers to
            ' the same star.
            Dim StdevRefMagValues = (From x In RefMagValues
                                     Group x By x.Item1 Into g = Group
                                     Order By Item1
                                     Select StdDev = StdDevList(g.Select(Function(x) x.Item2).ToList)).ToList
            Dim MeanCheckMagValues = CheckMagValues.Average
            Dim StdevCheckMagValues = StdDevList(CheckMagValues)

            Dim MeanCompMagValues = (From x In CompMagValues
                                     Group x By x.Item1 Into g = Group
                                     Order By Item1
                                     Select Average = g.Average(Function(x) x.Item2)).ToList
            Dim StdevCompMagValues = (From x In CompMagValues
                                      Group x By x.Item1 Into g = Group
                                      Order By Item1
                                      Select StdDev = StdDevList(g.Select(Function(x) x.Item2).ToList)).ToList

            Dim MeanSNRValues = MasterSNRValues.Average
            Dim StdevSNRValues = StdDevList(MasterSNRValues)

            Dim MeanRefInstrMagValues = (From x In RefInstrMagValues
                                         Group x By x.Item1 Into g = Group
                                         Order By Item1
                                         Select Average = g.Average(Function(x) x.Item2)).ToList
            Dim StdevRefInstrMagValues = (From x In RefInstrMagValues
                                          Group x By x.Item1 Into g = Group
                                          Order By Item1
                                          Select StdDev = StdDevList(g.Select(Function(x) x.Item2).ToList)).ToList
            Dim MeanRefInstrMagErrValues = (From x In RefInstrMagErrValues
                                            Group x By x.Item1 Into g = Group
                                            Order By Item1
                                            Select Average = g.Average(Function(x) x.Item2)).ToList
            Dim StdevRefInstrMagErrValues = (From x In RefInstrMagErrValues
                                             Group x By x.Item1 Into g = Group
                                             Order By Item1
                                             Select StdDev = StdDevList(g.Select(Function(x) x.Item2).ToList)).ToList

            Dim MeanCheckInstrMagValues = CheckInstrMagValues.Average
            Dim StdevCheckInstrMagValues = StdDevList(CheckInstrMagValues)
            Dim MeanCheckInstrMagErrValues = CheckInstrMagErrValues.Average
            Dim StdevCheckCheckInstrMagErrValues = StdDevList(CheckInstrMagErrValues)

            Dim MeanCompInstrMagValues = (From x In CompInstrMagValues
                                          Group x By x.Item1 Into g = Group
                                          Order By Item1
                                          Select Average = g.Average(Function(x) x.Item2)).ToList
            Dim StdevCompInstrMagValues = (From x In CompInstrMagValues
                                           Group x By x.Item1 Into g = Group
                                           Order By Item1
                                           Select StdDev = StdDevList(g.Select(Function(x) x.Item2).ToList)).ToList
            Dim MeanCompInstrMagErrValues = (From x In CompInstrMagErrValues
                                             Group x By x.Item1 Into g = Group
                                             Order By Item1
                                             Select Average = g.Average(Function(x) x.Item2)).ToList
            Dim StdevCompInstrMagErrValues = (From x In CompInstrMagErrValues
                                              Group x By x.Item1 Into g = Group
                                              Order By Item1
                                              Select StdDev = StdDevList(g.Select(Function(x) x.Item2).ToList)).ToList

            ' Declared outside the If because the later TransformedMagsReport branch reads them;
            ' they stay Nothing or zero when that flag is off.
            Dim MeanUntrfRefMagValues As List(Of Double) = Nothing
            Dim StdevUntrfRefMagValues As List(Of Double) = Nothing
            Dim MeanUntrfCheckMagValues As Double
            Dim StdevUntrfCheckMagValues As Double
            Dim MeanUntrfCompMagValues As List(Of Double) = Nothing
            Dim StdevUntrfCompMagValues As List(Of Double) = Nothing
            If TransformedMagsReport Then
                MeanUntrfRefMagValues = (From x In UntrfRefMagValues
                                         Group x By x.Item1 Into g = Group
                                         Order By Item1
                                         Select Average = g.Average(Function(x) x.Item2)).ToList
                StdevUntrfRefMagValues = (From x In UntrfRefMagValues
                                          Group x By x.Item1 Into g = Group
                                          Order By Item1
                                          Select StdDev = StdDevList(g.Select(Function(x) x.Item2).ToList)).ToList
                MeanUntrfCheckMagValues = UntrfCheckMagValues.Average
                StdevUntrfCheckMagValues = StdDevList(UntrfCheckMagValues)
                MeanUntrfCompMagValues = (From x In UntrfCompMagValues
                                          Group x By x.Item1 Into g = Group
                                          Order By Item1
                                          Select Average = g.Average(Function(x) x.Item2)).ToList
                StdevUntrfCompMagValues = (From x In UntrfCompMagValues
                                           Group x By x.Item1 Into g = Group
                                           Order By Item1
                                           Select StdDev = StdDevList(g.Select(Function(x) x.Item2).ToList)).ToList
            End If

            ' Moves the shared cursor two rows down, and AveRow below captures that row as the top
            ' of the summary block.
            Row += 2

            Dim AveArray As New List(Of Object())
            Dim AveRow = Row
            Dim ThisRow As New List(Of Object)
            Dim SDRow As New List(Of Object)
            ' Invariant from here on: once the label is added CoC always equals ThisRow.Count + 1,
            ' i.e. the 1-based Excel column of the next cell appended.
            Dim CoC As Int16 = 4 'deal with initial offset to skip JD and filter name columns, and to account for the first instance of a composition change (ref)
            ' A set, so a column is never formatted twice; it only ever receives columns that hold
            ' numeric statistics.
            Dim formatGroups As New HashSet(Of Int16) 'To account for each datapoint
            Dim NumFormatString = BuildMagFormatString(mGlobalVars.PM)

            For SkipCol = 1 To 3
                ThisRow.Add("") 'for filter, JD and Frame #s
                SDRow.Add("")
            Next
            ThisRow.Add("Average")
            SDRow.Add("Standard dev.")
            ' Three blanks plus the label fill columns 1 to 4, so the target magnitude error lands
            ' in column 5.
            CoC += 1 'now CoC equals 5 to 'jump to' the next thing
            ThisRow.Add(ValOrNothing(MeanTargetMagError))
            SDRow.Add(ValOrNothing(StdTargetMagError))
            formatGroups.Add(CoC)
            CoC += 1

            'Deal with 1 ref star having to put "" instead of 0
            If mStarReport.mGlobalReportInfo.RefStars.Count = 1 Then
                ThisRow.Add("")
                SDRow.Add("")
                CoC += 1
            Else
                ' Indexing by loop counter needs at least RefStars.Count groups; fewer groups
                ' throws ArgumentOutOfRangeException and the method returns False.
                For RefStarLoop As Int16 = 0 To mStarReport.mGlobalReportInfo.RefStars.Count - 1
                    ThisRow.Add(ValOrNothing(MeanRefMagValues(RefStarLoop)))
                    SDRow.Add(ValOrNothing(StdevRefMagValues(RefStarLoop)))
                    formatGroups.Add(CoC)
                    CoC += 1
                Next
            End If

            ThisRow.Add(ValOrNothing(MeanCheckMagValues))
            SDRow.Add(ValOrNothing(StdevCheckMagValues))
            formatGroups.Add(CoC)
            CoC += 1
            ' Comparison-star means and deviations are indexed the same way against
            ' CompStars.Count.
            For CompStarLoop As Int16 = 0 To mStarReport.mGlobalReportInfo.CompStars.Count - 1
                ThisRow.Add(ValOrNothing(MeanCompMagValues(CompStarLoop)))
                SDRow.Add(ValOrNothing(StdevCompMagValues(CompStarLoop)))
                formatGroups.Add(CoC)
                CoC += 1
            Next

            ' Each blank is added to both rows and bumps CoC, keeping the two rows equal in length
            ' and aligned with the sixteen non-statistic columns that follow.
            ThisRow.Add("") : SDRow.Add("")
            CoC += 1 'for Group ID column

            ThisRow.Add("") : SDRow.Add("")
            CoC += 1 'for Instrument magnitude

            ThisRow.Add("") : SDRow.Add("")
            CoC += 1 'for Instrument magnitude error

            ThisRow.Add("") : SDRow.Add("")
            CoC += 1 'for FWHM

            ThisRow.Add("") : SDRow.Add("")
            CoC += 1 'for Elongation

            ThisRow.Add("") : SDRow.Add("")
            CoC += 1 'for CCD temperature

            ThisRow.Add("") : SDRow.Add("")
            CoC += 1 'for X drift

            ThisRow.Add("") : SDRow.Add("")
            CoC += 1 'for Y drift

            ThisRow.Add("") : SDRow.Add("")
            CoC += 1 'for Relative X drift

            ThisRow.Add("") : SDRow.Add("")
            CoC += 1 'for Relative Y drift

            ThisRow.Add("") : SDRow.Add("")
            CoC += 1 'for Mean-combining flag
            ThisRow.Add("") : SDRow.Add("")
            CoC += 1 'for drizzle-combining flag
            ThisRow.Add("") : SDRow.Add("")
            CoC += 1 'for star removal flag
            ThisRow.Add("") : SDRow.Add("")
            CoC += 1 'for noise dissipator flag
            ThisRow.Add("") : SDRow.Add("")
            CoC += 1 'for contrast adjustment flag
            ThisRow.Add("") : SDRow.Add("")
            CoC += 1 'for gamma adjustment flag

            ' Unlike the standard magnitudes, instrumental magnitudes are written for every
            ' reference star, even when there is only one.
            For RefStarLoop As Int16 = 0 To mStarReport.mGlobalReportInfo.RefStars.Count - 1
                ThisRow.Add(ValOrNothing(MeanRefInstrMagValues(RefStarLoop)))
                SDRow.Add(ValOrNothing(StdevRefInstrMagValues(RefStarLoop)))
                formatGroups.Add(CoC)
                CoC += 1
            Next

            ThisRow.Add(ValOrNothing(MeanCheckInstrMagValues))
            SDRow.Add(ValOrNothing(StdevCheckInstrMagValues))
            formatGroups.Add(CoC)
            CoC += 1
            For CompStarLoop As Int16 = 0 To mStarReport.mGlobalReportInfo.CompStars.Count - 1
                ThisRow.Add(ValOrNothing(MeanCompInstrMagValues(CompStarLoop)))
                SDRow.Add(ValOrNothing(StdevCompInstrMagValues(CompStarLoop)))
                formatGroups.Add(CoC)
                CoC += 1
            Next
            ' Only in transformed reports: two blank columns, then the untransformed reference,
            ' check and comparison values, using the same single-reference-star blank rule as the
            ' transformed block.
            If TransformedMagsReport Then
                ThisRow.Add("") : SDRow.Add("")
                CoC += 1
                ThisRow.Add("") : SDRow.Add("")
                CoC += 1
                If mStarReport.mGlobalReportInfo.RefStars.Count = 1 Then
                    ThisRow.Add("")
                    SDRow.Add("")
                    CoC += 1
                Else
                    For RefStarLoop As Int16 = 0 To mStarReport.mGlobalReportInfo.RefStars.Count - 1
                        ThisRow.Add(ValOrNothing(MeanUntrfRefMagValues(RefStarLoop)))
                        SDRow.Add(ValOrNothing(StdevUntrfRefMagValues(RefStarLoop)))
                        formatGroups.Add(CoC)
                        CoC += 1
                    Next
                End If
                ' The check star is a single series, so this is a plain Double rather than a
                ' per-star list.
                ThisRow.Add(ValOrNothing(MeanUntrfCheckMagValues))
                SDRow.Add(ValOrNothing(StdevUntrfCheckMagValues))
                formatGroups.Add(CoC)
                CoC += 1
                For CompStarLoop As Int16 = 0 To mStarReport.mGlobalReportInfo.CompStars.Count - 1
                    ThisRow.Add(ValOrNothing(MeanUntrfCompMagValues(CompStarLoop)))
                    SDRow.Add(ValOrNothing(StdevUntrfCompMagValues(CompStarLoop)))
                    formatGroups.Add(CoC)
                    CoC += 1
                Next
            End If

            ' Instrumental magnitude errors come last, in reference, check, comparison order,
            ' again one column per star.
            For RefStarLoop As Int16 = 0 To mStarReport.mGlobalReportInfo.RefStars.Count - 1
                ThisRow.Add(ValOrNothing(MeanRefInstrMagErrValues(RefStarLoop)))
                SDRow.Add(ValOrNothing(StdevRefInstrMagErrValues(RefStarLoop)))
                formatGroups.Add(CoC)
                CoC += 1
            Next
            ThisRow.Add(ValOrNothing(MeanCheckInstrMagErrValues))
            SDRow.Add(ValOrNothing(StdevCheckCheckInstrMagErrValues))
            formatGroups.Add(CoC)
            CoC += 1
            For CompStarLoop As Int16 = 0 To mStarReport.mGlobalReportInfo.CompStars.Count - 1
                ThisRow.Add(ValOrNothing(MeanCompInstrMagErrValues(CompStarLoop)))
                SDRow.Add(ValOrNothing(StdevCompInstrMagErrValues(CompStarLoop)))
                formatGroups.Add(CoC)
                CoC += 1
            Next

            ' Every step above added to both lists, so the two rows have the same length and the
            ' rectangular copy below is valid.
            AveArray.Add(ThisRow.ToArray)
            ' Row ends two rows past AveRow, the row just after the standard-deviation row.
            Row += 1
            AveArray.Add(SDRow.ToArray)
            Row += 1

            ' Copying into a 2D array lets Excel receive the whole block in one Range.Value
            ' assignment instead of one COM call per cell.
            Dim Rows As Integer = AveArray.Count
            Dim Cols As Integer = AveArray(0).Length
            Dim values(Rows - 1, Cols - 1) As Object
            For RowNum As Integer = 0 To Rows - 1
                For ColNum As Integer = 0 To Cols - 1
                    values(RowNum, ColNum) = AveArray(RowNum)(ColNum)
                Next
            Next
            ' Spans AveRow to AveRow + 1 and columns 1 to Cols; e.g. AveRow 40 with 30 columns
            ' covers A40:AD41.
            Dim AveRange As Excel.Range = WS.Range(WS.Cells(AveRow, 1), WS.Cells(AveRow + AveArray.Count - 1, Cols))
            AveRange.Value = values
            ' Excel COM objects are released explicitly as soon as each range has been used.
            ReleaseComObject(AveRange)
            Dim FormatRange As Excel.Range = Nothing
            ' Each magnitude column gets the format over both summary rows; the previous range is
            ' released before the variable is reassigned.
            For Each col As Int16 In formatGroups
                If FormatRange IsNot Nothing Then ReleaseComObject(FormatRange)
                FormatRange = WS.Range(WS.Cells(AveRow, col), WS.Cells(AveRow + AveArray.Count - 1, col))
                FormatRange.NumberFormat = NumFormatString
            Next
            ' formatGroups always holds column 5, so FormatRange has been assigned at least once
            ' before this final release.
            ReleaseComObject(FormatRange)

            Return True
        Catch ex As Exception
            ' The exception is discarded; Row keeps whatever increments happened before the
            ' failure.
            Return False
        End Try
    End Function
#End Region
#End Region

End Class
