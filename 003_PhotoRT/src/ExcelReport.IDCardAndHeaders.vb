' Writes two blocks of a target-star report into the Excel worksheet WS: a star identification
' table, and the header of the observation table. The ID table holds one 16-column row per star,
' in the order target, reference stars, check star, comparison stars. It is collected in memory,
' copied into a 2-D array and sent to Excel in one range assignment, then followed by a comment
' row. The observation header writes a shaded title row and a label row whose width grows with the
' number of reference and comparison stars, and with transformed reports. Both blocks share the
' class-wide Row cursor: each step starts at the current Row and leaves it on the next free row,
' so the calls must run in sequence on the same sheet.
Imports Microsoft.Office.Interop
Imports System.ComponentModel

Partial Public Class ExcelReport
    Inherits BaseReport
    ''' <summary>
    ''' Returns True once the ID table and comment row are written. Returns False if the worker asks
    ''' to cancel between reference stars, setting e.Cancel, or if any exception occurs. On success
    ''' Row has advanced by reference count plus comparison count plus 3: the target row, the check
    ''' row and the comment row.
    ''' </summary>
    Private Function WriteIDCard_Contents(ByVal mStarReport As ReportingEngine.TargetStarReport,
                                          ByVal mCreateReportsBGW As BackgroundWorker,
                                          ByVal e As System.ComponentModel.DoWorkEventArgs) As Boolean
        'Ok, we have to construct a List(Of Object()) collection, such that each Object() variable has
        '   the data for each row. The returned List(Of Object()) collection is then fed to the .Value.Set operator
        Try
            ' Starts at 2 to count the target row and the check-star row, which the loops do not
            ' count. It ends equal to the number of table rows, so Row - CurrExcelRow recovers the
            ' first table row. Example: 3 reference and 4 comparison stars give 2+3+4 = 9 rows.
            Dim CurrExcelRow As Int16 = 2
            Dim mList As New List(Of Object())

            Dim mListCols As List(Of Object)
            'Write the Target Star, then the check star. Then the reference stars, then the comparison stars.

            mListCols = New List(Of Object)
            mListCols.Add(mStarReport.TargetName)
            ' The second column is the catalog name taken from the designation, followed by the
            ' designation itself.
            mListCols.Add(ExtractPhotometricCatalogFromID(mStarReport.mGlobalReportInfo.TargetStarDesignation) & " " & mStarReport.mGlobalReportInfo.TargetStarDesignation)
            mListCols.Add("")
            ' Right ascension is held in degrees, and dividing by 15 converts it to hours (360
            ' degrees per 24 hours), so 180 becomes 12 before sexagesimal formatting. Declination
            ' is passed undivided.
            mListCols.Add(PrettyPrintRA(Hours_Double_To_HHMMSS_String(mStarReport.mGlobalReportInfo.RAd / 15, 2), True, 2))
            mListCols.Add(PrettyPrintDeg(Hours_Double_To_HHMMSS_String(mStarReport.mGlobalReportInfo.DEd, 2), True, 2))
            ' On the target row the ten band columns hold band labels instead of magnitudes, so
            ' this row acts as the header for the star rows below. For the same reason the number
            ' format later starts one row lower.
            mListCols.Add("U")
            mListCols.Add("B")
            mListCols.Add("V")
            mListCols.Add("R")
            mListCols.Add("I")
            mListCols.Add("SU")
            mListCols.Add("SG")
            mListCols.Add("SR")
            mListCols.Add("SI")
            mListCols.Add("SZ")
            ' Column 16 holds the comment. Star rows leave it empty, so every row has exactly 16
            ' entries to match the 16-column range.
            mListCols.Add(mStarReport.mGlobalReportInfo.AAVSOComment)
            mList.Add(mListCols.ToArray)   'Have to .ToArray the list since we have defined the row as an Object()
            ' Row is the class-wide worksheet cursor; it advances for each table row so the target
            ' range can be located afterwards.
            Row += 1

            ' Built once from mGlobalVars.PM and used both to format each magnitude value and as
            ' the Excel NumberFormat of the band columns.
            Dim mFormatString As String = BuildMagFormatString(mGlobalVars.PM)
            'First write the Ref stars
            Dim i As Int16 = 1
            For Each RefStar In mStarReport.mGlobalReportInfo.RefStars
                ' Cancellation is polled before each reference star. Nothing has reached the
                ' worksheet yet at this point, only the in-memory list, so returning here leaves
                ' the sheet unchanged.
                If mCreateReportsBGW.CancellationPending Then
                    e.Cancel = True
                    Return False
                End If

                mListCols = New List(Of Object)
                ' Labels are 1-based: RefStar-1, RefStar-2 and so on.
                mListCols.Add("RefStar-" & i.ToString)
                mListCols.Add(RefStar.PhotometricCatalogName & " " & UCAC4IdConverter(RefStar.PhotometricCatalogID))
                mListCols.Add(RefStar.AAVSOLabel)
                mListCols.Add(PrettyPrintRA(Hours_Double_To_HHMMSS_String(RefStar.RAd / 15, 2), True, 2))
                mListCols.Add(PrettyPrintDeg(Hours_Double_To_HHMMSS_String(RefStar.DEd, 2), True, 2))
                mListCols.Add(FormatValue(RefStar.U, mFormatString))
                mListCols.Add(FormatValue(RefStar.B, mFormatString))
                mListCols.Add(FormatValue(RefStar.V, mFormatString))
                mListCols.Add(FormatValue(RefStar.R, mFormatString))
                mListCols.Add(FormatValue(RefStar.I, mFormatString))
                mListCols.Add(FormatValue(RefStar.SU, mFormatString))
                mListCols.Add(FormatValue(RefStar.SG, mFormatString))
                mListCols.Add(FormatValue(RefStar.SR, mFormatString))
                mListCols.Add(FormatValue(RefStar.SI, mFormatString))
                mListCols.Add(FormatValue(RefStar.SZ, mFormatString))
                mListCols.Add("")
                mList.Add(mListCols.ToArray)   'Have to .ToArray the list since we have defined the row as an Object()
                Row += 1
                i += 1
                ' ^---- Must increment the excel spreadsheet row so that we know how many
                ' to collapse when done.
                CurrExcelRow += CType(1, Int16)
            Next

            ' The check star sits between the reference and comparison rows. It does not advance
            ' CurrExcelRow because it is already one of the 2 rows counted at initialization.
            mListCols = New List(Of Object)
            mListCols.Add("CheckStar")
            mListCols.Add(mStarReport.mGlobalReportInfo.CheckStar.PhotometricCatalogName & " " & UCAC4IdConverter(mStarReport.mGlobalReportInfo.CheckStar.PhotometricCatalogID))
            mListCols.Add(mStarReport.mGlobalReportInfo.CheckStar.AAVSOLabel)
            mListCols.Add(PrettyPrintRA(Hours_Double_To_HHMMSS_String(mStarReport.mGlobalReportInfo.CheckStar.RAd / 15, 2), True, 2))
            mListCols.Add(PrettyPrintDeg(Hours_Double_To_HHMMSS_String(mStarReport.mGlobalReportInfo.CheckStar.DEd, 2), True, 2))
            mListCols.Add(FormatValue(mStarReport.mGlobalReportInfo.CheckStar.U, mFormatString))
            mListCols.Add(FormatValue(mStarReport.mGlobalReportInfo.CheckStar.B, mFormatString))
            mListCols.Add(FormatValue(mStarReport.mGlobalReportInfo.CheckStar.V, mFormatString))
            mListCols.Add(FormatValue(mStarReport.mGlobalReportInfo.CheckStar.R, mFormatString))
            mListCols.Add(FormatValue(mStarReport.mGlobalReportInfo.CheckStar.I, mFormatString))
            mListCols.Add(FormatValue(mStarReport.mGlobalReportInfo.CheckStar.SU, mFormatString))
            mListCols.Add(FormatValue(mStarReport.mGlobalReportInfo.CheckStar.SG, mFormatString))
            mListCols.Add(FormatValue(mStarReport.mGlobalReportInfo.CheckStar.SR, mFormatString))
            mListCols.Add(FormatValue(mStarReport.mGlobalReportInfo.CheckStar.SI, mFormatString))
            mListCols.Add(FormatValue(mStarReport.mGlobalReportInfo.CheckStar.SZ, mFormatString))
            mListCols.Add("")
            mList.Add(mListCols.ToArray)   'Have to .ToArray the list since we have defined the row as an Object()
            Row += 1

            'Now write the Comp stars
            i = 1
            ' Comparison rows repeat the reference-row layout with their own 1-based counter.
            For Each CompStar In mStarReport.mGlobalReportInfo.CompStars
                mListCols = New List(Of Object)
                mListCols.Add("CompStar-" & i.ToString)
                mListCols.Add(CompStar.PhotometricCatalogName & " " & UCAC4IdConverter(CompStar.PhotometricCatalogID))
                mListCols.Add(CompStar.AAVSOLabel)
                mListCols.Add(PrettyPrintRA(Hours_Double_To_HHMMSS_String(CompStar.RAd / 15, 2), True, 2))
                mListCols.Add(PrettyPrintDeg(Hours_Double_To_HHMMSS_String(CompStar.DEd, 2), True, 2))
                mListCols.Add(FormatValue(CompStar.U, mFormatString))
                mListCols.Add(FormatValue(CompStar.B, mFormatString))
                mListCols.Add(FormatValue(CompStar.V, mFormatString))
                mListCols.Add(FormatValue(CompStar.R, mFormatString))
                mListCols.Add(FormatValue(CompStar.I, mFormatString))
                mListCols.Add(FormatValue(CompStar.SU, mFormatString))
                mListCols.Add(FormatValue(CompStar.SG, mFormatString))
                mListCols.Add(FormatValue(CompStar.SR, mFormatString))
                mListCols.Add(FormatValue(CompStar.SI, mFormatString))
                mListCols.Add(FormatValue(CompStar.SZ, mFormatString))
                mListCols.Add("")
                mList.Add(mListCols.ToArray)   'Have to .ToArray the list since we have defined the row as an Object()
                Row += 1
                i += 1
                ' ^---- Must increment the excel spreadsheet row so that we know how many
                ' to collapse when done.
                CurrExcelRow += CType(1, Int16)
            Next

            ' mList always holds at least the target row, so mList(0) exists, and its length of 16
            ' sets the array width.
            Dim NbrRows = mList.Count
            Dim NbrCols = mList(0).Length
            ' Range.Value accepts a 2-D Object array, so the whole table reaches Excel in one COM
            ' call instead of one call per cell.
            Dim ObservationArray(0 To NbrRows - 1, 0 To NbrCols - 1) As Object
            For IRow = 0 To NbrRows - 1
                For ICol = 0 To NbrCols - 1
                    ObservationArray(IRow, ICol) = mList(IRow)(ICol)
                Next
            Next

            'Now set all the ObservationArray entries into the RefLocal Sheet
            Dim RangeObject As Excel.Range = WS.Range(WS.Cells(Row - CurrExcelRow, 1), WS.Cells(Row - 1, 16))
            ' The range runs from row Row - CurrExcelRow to Row - 1 across columns 1 to 16,
            ' exactly NbrRows by 16. Example: if Row is 10 and CurrExcelRow is 9 here, the table
            ' fills rows 1 to 9.
            RangeObject.Value(Type.Missing) = ObservationArray
            RangeObject.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            ' Each Range obtained from COM is released right after use so Excel is not left
            ' holding references.
            ReleaseComObject(RangeObject)
            'End of setting star info

            'Now make all mag formats
            RangeObject = WS.Range(WS.Cells(Row - CurrExcelRow + 1, 6), WS.Cells(Row - 1, 15))
            ' The format covers columns 6 to 15, the ten bands, from the first star row to the
            ' last table row. It skips the target row, whose band cells hold labels.
            RangeObject.NumberFormat = mFormatString
            ReleaseComObject(RangeObject)
            'First the obs lines
            RangeObject = WS.Range(WS.Cells(Row - CurrExcelRow, 1), WS.Cells(Row, 1))
            ' Column 1 is left-aligned from the first table row through Row, which also covers the
            ' comment row written next.
            RangeObject.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
            ReleaseComObject(RangeObject)

            ' The comment row goes just below the table. The alignment that follows extends from
            ' it to the sheet's last row in columns 1 and 2.
            WS.Cells(Row, 1).Value = "Comment"
            WS.Cells(Row, 2) = mStarReport.mGlobalReportInfo.AAVSOComment
            RangeObject = WS.Range(WS.Cells(Row, 1), WS.Cells(WS.Rows.Count, 2))
            RangeObject.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
            ReleaseComObject(RangeObject)
            ' Leaves Row on the first free row after the comment.
            Row += 1

            Return True
        Catch ex As Exception
            ' The exception is not logged here; the caller only sees False.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True only if the header, contents and border steps all succeed. AndAlso skips later
    ''' steps once one returns False, but the averages call always runs and its result does not
    ''' change the returned value.
    ''' </summary>
    Private Overloads Function WriteObsLines(ByVal mStarReport As ReportingEngine.TargetStarReport,
                                   ByVal Logger As Logger,
                                   ByVal mGlobalVars As PhotometryForm.VariablesToBePassedToCreateReportsBGW,
                                   ByVal mCreateReportsBGW As BackgroundWorker,
                                   ByVal e As DoWorkEventArgs) As Boolean
        Try
            Dim ExcelSuccess As Boolean = True
            ' ExcelSuccess starts True so the first AndAlso always evaluates the header call.
            ExcelSuccess = ExcelSuccess AndAlso WriteObservations_Header(mStarReport)
            '^---Write the observation column headers
            ExcelSuccess = ExcelSuccess AndAlso WriteObservations_Contents(mStarReport, mCreateReportsBGW, e)
            '^---Write the observation contents
            WriteObservations_Averages(mStarReport, mCreateReportsBGW, e)
            '^---Write the averages
            ExcelSuccess = ExcelSuccess AndAlso DrawBorderLine(Row, 1)
            Return ExcelSuccess
        Catch ex As Exception
            ' Failures from any step surface here and are logged with the exception message before
            ' returning False.
            Logger.Log(Logger.LogType.ErrorM, "Unexpected error in ExcelReport WriteObsLines: " & ex.Message, Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes two rows at the current Row, a shaded bold title row and a bold row of column labels,
    ''' then advances Row past both. Returns False on any exception without logging.
    ''' </summary>
    Private Function WriteObservations_Header(ByVal mStarReport As ReportingEngine.TargetStarReport) As Boolean
        Try
            Dim RangeObj As Excel.Range
            '-------------------------------
            'Set up the error bar lines first
            '-------------------------------
            'Set background color
            RangeObj = WS.Range(WS.Cells(Row, 1), WS.Cells(Row, TotalNbrCols))
            ' A light blue fill across TotalNbrCols columns marks the title row.
            RangeObj.Interior.Color = RGB(173, 216, 230)
            RangeObj.Font.Bold = True
            ReleaseComObject(RangeObj)

            '2nd row, needed for excel line merges later to do the Verification line
            RangeObj = WS.Range(WS.Cells(Row + 1, 1), WS.Cells(Row + 1, TotalNbrCols))
            ' This range stays referenced while all labels are written and is released only
            ' afterwards.
            RangeObj.Font.Bold = True


            WS.Cells(Row, 1).Value = "Observations"
            Row += 1
            WS.Cells(Row, 1).Value = "Filename"
            WS.Cells(Row, 2).Value = "Target star"

            ' Column 3 names the time system. A JDType outside these three cases leaves the cell
            ' empty.
            Select Case mStarReport.mGlobalReportInfo.JDType
                Case ReportingEngine.eJDType.JD
                    WS.Cells(Row, 3).Value = "JD MidExp"
                Case ReportingEngine.eJDType.HJD
                    WS.Cells(Row, 3).Value = "HJD MidExp"
                Case ReportingEngine.eJDType.BJD
                    WS.Cells(Row, 3).Value = "BJD MidExp"
            End Select

            If TransformedMagsReport Then
                WS.Cells(Row, 4).Value = "Target MagTf"
            Else
                WS.Cells(Row, 4).Value = "Target Mag"
            End If
            WS.Cells(Row, 5).Value = "Target MagErr"
            ' i is the running column index. Five fixed columns come first, so the star columns
            ' start at 6.
            Dim i As Int16 = 6
            Dim RefStarCount As Int16 = 0
            ' One magnitude column per reference star, then one for the check star, then one per
            ' comparison star. With 2 references and 3 comparisons these are columns 6 to 7, 8,
            ' and 9 to 11.
            For Each RefStar In mStarReport.mGlobalReportInfo.RefStars        'Create 1 column of mag for each ref star
                RefStarCount += CType(1, Int16)
                If TransformedMagsReport Then
                    WS.Cells(Row, i).Value = "Ref-" & RefStarCount.ToString & " MagTf"
                Else
                    WS.Cells(Row, i).Value = "Ref-" & RefStarCount.ToString & " Mag"
                End If
                i += CType(1, Int16)
            Next

            If TransformedMagsReport Then
                WS.Cells(Row, i).Value = "Check MagTf"
                i += CType(1, Int16)
            Else
                WS.Cells(Row, i).Value = "Check Mag"
                i += CType(1, Int16)
            End If

            Dim J As Int16 = 0
            For Each CompStar In mStarReport.mGlobalReportInfo.CompStars        'Create 1 column of mag for each comp star
                J += CType(1, Int16)
                If TransformedMagsReport Then
                    WS.Cells(Row, i).Value = "Comp-" & J.ToString & " MagTf"
                Else
                    WS.Cells(Row, i).Value = "Comp-" & J.ToString & " Mag"
                End If
                i += CType(1, Int16)
            Next

            ' Fifteen fixed columns follow the star magnitudes; in the 2-reference, 3-comparison
            ' example they take columns 12 to 26.
            WS.Cells(Row, i).Value = "Filter" : i += CType(1, Int16)
            WS.Cells(Row, i).Value = "Verification" : i += CType(1, Int16)
            WS.Cells(Row, i).Value = "Denial reason" : i += CType(1, Int16)
            WS.Cells(Row, i).Value = "Target X" : i += CType(1, Int16)
            WS.Cells(Row, i).Value = "Target Y" : i += CType(1, Int16)
            WS.Cells(Row, i).Value = "Target SNR" : i += CType(1, Int16)
            WS.Cells(Row, i).Value = "Master SNR" : i += CType(1, Int16)                 '<--- This the the ensemble master series SNR (not null for ensemble AP's).
            WS.Cells(Row, i).Value = "ZeroPointError" : i += CType(1, Int16)            '<--- For Ensemble APs
            WS.Cells(Row, i).Value = "Eccentricity" : i += CType(1, Int16)
            ' The doubled quote inside the literal yields one quote character, giving the label
            ' AvgFWHM (") for arcseconds.
            WS.Cells(Row, i).Value = "AvgFWHM (""" & ")" : i += CType(1, Int16)
            WS.Cells(Row, i).Value = "Star aper. (p)" : i += CType(1, Int16)
            WS.Cells(Row, i).Value = "Airmass" : i += CType(1, Int16)
            WS.Cells(Row, i).Value = "Exp time (s)" : i += CType(1, Int16)
            WS.Cells(Row, i).Value = "Sky brightness" : i += CType(1, Int16)
            WS.Cells(Row, i).Value = "Limiting mag" : i += CType(1, Int16)

            ' Instrumental magnitudes repeat the target, reference, check, comparison order; in
            ' the example they fill columns 27 to 33.
            WS.Cells(Row, i).Value = "Target InMag" : i += CType(1, Int16)
            RefStarCount = 0
            For Each RefStar In mStarReport.mGlobalReportInfo.RefStars
                RefStarCount += CType(1, Int16)
                WS.Cells(Row, i).Value = "Ref-" & RefStarCount.ToString & " InMag"
                i += CType(1, Int16)
            Next
            WS.Cells(Row, i).Value = "Check InMag" : i += CType(1, Int16)
            J = 0
            For Each CompStar In mStarReport.mGlobalReportInfo.CompStars
                J += CType(1, Int16)
                WS.Cells(Row, i).Value = "Comp-" & J.ToString & " InMag"
                i += CType(1, Int16)
            Next
            ' Transformed reports add a Group column plus untransformed magnitudes in the same
            ' star order, pushing the error columns further right.
            If TransformedMagsReport Then
                WS.Cells(Row, i).Value = "Group" : i += CType(1, Int16)
                WS.Cells(Row, i).Value = "Target MagUtf" : i += CType(1, Int16)
                RefStarCount = 0
                For Each RefStar In mStarReport.mGlobalReportInfo.RefStars
                    RefStarCount += CType(1, Int16)
                    WS.Cells(Row, i).Value = "Ref-" & RefStarCount.ToString & " MagUtf"
                    i += CType(1, Int16)
                Next
                WS.Cells(Row, i).Value = "Check MagUtf" : i += CType(1, Int16)
                J = 0
                For Each CompStar In mStarReport.mGlobalReportInfo.CompStars
                    J += CType(1, Int16)
                    WS.Cells(Row, i).Value = "Comp-" & J.ToString & " MagUtf"
                    i += CType(1, Int16)
                Next
            End If

            ' Error columns close the row, filling 34 to 39 in the untransformed example. For n
            ' reference plus comparison stars, the last label lands at column 24 + 3n, or 27 + 4n
            ' when transformed (47 for n = 5).
            RefStarCount = 0
            For Each RefStar In mStarReport.mGlobalReportInfo.RefStars
                RefStarCount += CType(1, Int16)
                WS.Cells(Row, i).Value = "Ref-" & RefStarCount.ToString & " MagErr"
                i += CType(1, Int16)
            Next
            WS.Cells(Row, i).Value = "Check MagErr" : i += CType(1, Int16)
            J = 0
            For Each CompStar In mStarReport.mGlobalReportInfo.CompStars
                J += CType(1, Int16)
                WS.Cells(Row, i).Value = "Comp-" & J.ToString & " MagErr"
                i += CType(1, Int16)
            Next
            ' Releases the bold label-row range held since the start.
            ReleaseComObject(RangeObj)
            'Center the header lines
            RangeObj = WS.Range(WS.Cells(Row, 2), WS.Cells(WS.Rows.Count, TotalNbrCols))
            ' Centering runs from column 2 of the label row down to the sheet's last row across
            ' TotalNbrCols, so data written later below the labels is centered too. Column 1 keeps
            ' its alignment.
            RangeObj.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            ReleaseComObject(RangeObj)

            ' Row now points at the first row below the labels.
            Row += 1

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


End Class
