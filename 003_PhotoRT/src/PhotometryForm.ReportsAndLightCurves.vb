' Builds photometric reports and opens light-curve windows for the photometry form. CreateReports
' runs on a BackgroundWorker. It finds each Memory subfolder that holds report files and loads it
' into a fresh ReportingEngine. It then de-duplicates and time-sorts the report lines, can convert
' times to BJD and narrow the reports to the optimal aperture, writes each enabled format per
' target, and can delete the memory folders afterwards. Cancellation is polled between steps, and
' most exit paths reset the wait cursor. The light-curve path reads aperture settings from the
' PhotoRT form and collects the chosen targets in mSelectedTargetStars, through the selector form
' or directly; CreateLightCurveWindows consumes and clears that list. Option Compare Text makes
' the = string comparisons here case-insensitive.
Option Compare Text
#Region " 0 Imports Statements "

Imports System.IO
Imports UsefulStuff

#End Region
Partial Public Class PhotometryForm
    Inherits Form

#Region "Methods for making reports"
    ''' <summary>
    ''' Runs on the worker thread, and e.Argument must be a VariablesToBePassedToCreateReportsBGW
    ''' whose FoldersTB is the starting folder. Each Memory folder found below it is handled inside
    ''' its own Try, so a failure in one folder is logged and the loop moves on to the next. Status
    ''' text goes through CreateReportsBgwReportProgress, whose recipient argument chooses the
    ''' status box or the message box.
    ''' </summary>
    Private Sub CreateReports(BGWorker As ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim VariablesPassedToThisBGW As VariablesToBePassedToCreateReportsBGW
        VariablesPassedToThisBGW = New VariablesToBePassedToCreateReportsBGW()
        VariablesPassedToThisBGW = CType(e.Argument, VariablesToBePassedToCreateReportsBGW)

        Dim mReportingFolder As String = VariablesPassedToThisBGW.FoldersTB
        ' Trailing separators are trimmed so GetFileName returns the last segment:
        ' "C:\obs\Memory\" becomes "C:\obs\Memory", which gives "Memory".
        mReportingFolder = mReportingFolder.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
        Dim Candidate_Memory = Path.GetFileName(mReportingFolder)
        ' Picking the Memory folder itself steps up to its parent ("C:\obs"), because the search
        ' below lists only descendants, never the start folder. The comparison is
        ' case-insensitive, so "memory" also matches.
        If Candidate_Memory = "Memory" Then mReportingFolder = Path.GetDirectoryName(mReportingFolder)

        Dim AllReportingFolders As New List(Of String)

        Base.WaitCursor(True)

        ' Nothing means the folder scan threw and already logged the error. An empty list is not
        ' an error; it just makes the loop below do nothing.
        AllReportingFolders = GetSubFoldersWithMemoryContents(mReportingFolder)
        If AllReportingFolders Is Nothing Then
            Base.WaitCursor(False)
            Exit Sub
        End If

        For Each ReportingFolder In AllReportingFolders
            ' Cancellation pattern repeated throughout: set e.Cancel so the worker reports a
            ' cancelled run, restore the cursor, then leave the whole sub and abandon any
            ' remaining folders.
            If mCreateReportsBGW.CancellationPending = True Then
                e.Cancel = True
                Base.WaitCursor(False)
                Exit Sub
            End If

            Try
                CreateReportsBgwReportProgress(CreateReportsRecipient.Status_TB, "Report creation started for " & PrettyPrintReportFolderName(ReportingFolder) & "...")
                Logger.Log(Logger.LogType.ProgressM, "Report creation started for " & PrettyPrintReportFolderName(ReportingFolder) & "...", Nothing)
                ' A new engine for each folder, so report lists from one Memory folder never mix
                ' with those of the next.
                Dim mReportingEngine As New ReportingEngine(Logger)
                ' ReportingFolder is the Memory folder itself, so the engine is given its parent
                ' directory together with the photometry settings PM.
                mReportingEngine.ReadReportingMemoryFromFile(Path.GetDirectoryName(ReportingFolder), VariablesPassedToThisBGW.PM)
                ' Nothing was loaded for this folder: report the error and continue with the next
                ' folder instead of aborting the run.
                If mReportingEngine.mListOfAllReports.Count = 0 Then
                    CreateReportsBgwReportProgress(CreateReportsRecipient.Status_TB, "ERROR: No valid report entries found. Rerun your photometry")
                    Logger.Log(Logger.LogType.ErrorM, "No valid report entries found. Rerun your photometry", Nothing)
                    Continue For
                End If
                If mCreateReportsBGW.CancellationPending = True Then
                    e.Cancel = True
                    Base.WaitCursor(False)
                    Exit Sub
                End If

                ' Trial mode zeroes the JDMidExp of most lines so only a few per report keep a
                ' time. The zeroed lines are stripped later by the loop that removes leading zero
                ' times after sorting.
                If VariablesPassedToThisBGW.TrialMode = True Then
                    MsgBox("Trial mode restriction: photometric reports will contain a random selection of your observations",
                           MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                    'keep only 5 to 7 random exposures, per filter observations, for the entire event for each star
                    Dim rnd As New Random
                    For Each Star In mReportingEngine.mListOfAllReports
                        ' Despite its name, this is the number of lines to blank, not to keep.
                        ' With 20 lines and a draw of 6 (Next(5, 8) yields 5 to 7), 14 lines are
                        ' blanked and 6 survive. With 4 lines the difference is negative, so it
                        ' becomes 3 and only one line keeps its time.
                        Dim NbrExposuresToKeepy = Star.mReportLines.Count - rnd.Next(5, 8)
                        If NbrExposuresToKeepy < 0 Then NbrExposuresToKeepy = Star.mReportLines.Count - 1
                        If NbrExposuresToKeepy = 0 AndAlso Star.mReportLines.Count = 1 Then NbrExposuresToKeepy = 1
                        Dim BadIndexes As New List(Of Integer)
                        Do Until BadIndexes.Count >= NbrExposuresToKeepy
                            BadIndexes.Add(rnd.Next(1, Star.mReportLines.Count))
                            BadIndexes = BadIndexes.Distinct.ToList
                        Loop

                        For BadExposureIndex = 0 To BadIndexes.Count - 1
                            Star.mReportLines(BadIndexes(BadExposureIndex)).JDMidExp = 0
                        Next
                    Next
                End If

                'Make sure certain values are unique, like JDMidExp
                Dim ReportLineComparer = New ReportLineComparer
                ' The order matters: Distinct with ReportLineComparer drops duplicate lines, the
                ' sort puts lines in ascending JDMidExp, and only then are leading lines with
                ' JDMidExp 0 removed, including those blanked in trial mode. A failure here is
                ' logged per star, and that star keeps whatever state it had reached.
                For Each Star In mReportingEngine.mListOfAllReports
                    Try
                        If mCreateReportsBGW.CancellationPending = True Then
                            e.Cancel = True
                            Base.WaitCursor(False)
                            Exit Sub
                        End If
                        If Star.mReportLines.Count > 0 Then
                            Star.mReportLines = Star.mReportLines.Distinct(ReportLineComparer).ToList()
                            Star.mReportLines.Sort(Function(x, y) x.JDMidExp.CompareTo(y.JDMidExp))
                            Do While Star.mReportLines.Count > 0 AndAlso IsSomething(Star.mReportLines(0)) AndAlso Star.mReportLines(0).JDMidExp = 0
                                Star.mReportLines.RemoveAt(0)
                            Loop
                        End If
                    Catch ex As Exception
                        Logger.Log(Logger.LogType.ErrorM, "Report creation sorting problem with " & Star.TargetName & ": " & ex.Message, Nothing)
                    End Try
                Next

                'if no valid time is left in the memory, remove the report
                mReportingEngine.mListOfAllReports.RemoveAll(Function(report As ReportingEngine.TargetStarReport) report.mReportLines.Count = 0)
                ' Reports left with no lines were dropped just above, so every remaining report
                ' has at least one line. With SortPerFilter set, lines are regrouped by Filter.
                ' LINQ Order By is a stable sort, so the earlier time order survives within each
                ' filter.
                If VariablesPassedToThisBGW.PM.MainLevel.SortPerFilter = True Then
                    'Sort the filters
                    For Each Star In mReportingEngine.mListOfAllReports
                        Try
                            If mCreateReportsBGW.CancellationPending = True Then
                                e.Cancel = True
                                Base.WaitCursor(False)
                                Exit Sub
                            End If
                            If Star.mReportLines.Count > 0 Then
                                Star.mReportLines = (From Line In Star.mReportLines Order By Line.Filter).ToList
                            End If
                        Catch ex As Exception
                            Logger.Log(Logger.LogType.ErrorM, "Report creation Filter sorting problem with " & Star.TargetName & ": " & ex.Message, Nothing)
                        End Try
                    Next
                End If

                ' BJD conversion runs in two passes. First each star's JD array is converted and
                ' stored in AllBJD in list order; then a second pass walks the same list with
                ' StarIndex to apply the results. If any conversion throws, the sub exits before
                ' any BJDMidExp is written.
                If VariablesPassedToThisBGW.PM.MainLevel.TimeBJD = True Then
                    'Calculate new Times values for AAVSO and ZALVONOR reports
                    Dim myBJDconverter As New BJD
                    Dim arrBJD() As Double
                    Dim AllBJD As New List(Of Double())
                    For Each Star In mReportingEngine.mListOfAllReports
                        If mCreateReportsBGW.CancellationPending = True Then
                            e.Cancel = True
                            Base.WaitCursor(False)
                            Exit Sub
                        End If
                        Dim arrJD(0 To Star.mReportLines.Count - 1) As Double
                        ' ReDim allocates a fresh array for each star, so each entry added to
                        ' AllBJD is its own array and not one buffer overwritten by the next star.
                        ReDim arrBJD(0 To Star.mReportLines.Count - 1)
                        For index As Integer = 0 To Star.mReportLines.Count - 1
                            arrJD(index) = Star.mReportLines(index).JDMidExp
                        Next
                        Try
                            myBJDconverter.Convert_JDtoBJD_TT(Star.mGlobalReportInfo.RAd, Star.mGlobalReportInfo.DEd, arrJD, arrBJD,
                                                      Star.mGlobalReportInfo.Observer.Longitude, Star.mGlobalReportInfo.Observer.Latitude,
                                                      Star.mGlobalReportInfo.Observer.Elevation, VariablesPassedToThisBGW.PM.MainLevel.LeapSecs) 'this could crash if JPL Horizons is down
                        Catch ex As Exception
                            'notify user JPL Horizons is down, stop report generation, and note to logger
                            CreateReportsBgwReportProgress(CreateReportsRecipient.Message_MSB, "BJD calculation failed. NASA JPL Horizons website can not be reached. Try again later")
                            CreateReportsBgwReportProgress(CreateReportsRecipient.Status_TB, "ERROR: BJD calculation failed. NASA JPL Horizons website can not be reached. Try again later")
                            Logger.Log(Logger.LogType.ErrorM, "BJD calculation failed. NASA JPL Horizons website can not be reached. Try again later", Nothing)
                            Base.WaitCursor(False)
                            Exit Sub
                        End Try
                        AllBJD.Add(arrBJD)
                    Next
                    Dim StarIndex As Integer = 0
                    For Each Star In mReportingEngine.mListOfAllReports
                        arrBJD = AllBJD(StarIndex)
                        StarIndex += 1
                        ' Walks backwards so RemoveAt does not shift indices still to be visited.
                        ' arrBJD(index) lines up with line index because no lines are removed
                        ' between the two passes. A NaN BJD drops that line entirely.
                        For index As Integer = Star.mReportLines.Count - 1 To 0 Step -1
                            If Double.IsNaN(arrBJD(index)) = True Then
                                Star.mReportLines.RemoveAt(index)
                            Else
                                Star.mReportLines(index).BJDMidExp = arrBJD(index)
                            End If
                        Next
                    Next
                End If

                Dim NbrMultipleRingsetValues = 0
                ' Counts the apertures from From to To in Step increments, both ends included.
                ' From 2, To 6, Step 0.5 gives Int(4 / 0.5) + 1 = 9. From 3, To 5, Step 1 gives 3,
                ' below the 5 that the optimal aperture report needs.
                If VariablesPassedToThisBGW.PM.MainLevel.MultipleRingsetsEnabled = True Then
                    'Calculate the number of aperture ringsets used
                    NbrMultipleRingsetValues = Int((VariablesPassedToThisBGW.PM.MainLevel.MultipleRingsetsToPixels - VariablesPassedToThisBGW.PM.MainLevel.MultipleRingsetsFromPixels) /
                                                VariablesPassedToThisBGW.PM.MainLevel.MultipleRingsetsStepSize) + 1
                End If
                Dim CreateOptimalApertureRadiusReport = True
                Dim OptimalApertureRadius As Double = Double.NaN
                Dim OptimalApertureRadiusSuccess = False
                ' Order of calls: prepare each star, remove doubled entries, then generate from
                ' the first report, and read the success flag and radius back from the engine
                ' afterwards. When this block is skipped, OptimalApertureRadiusSuccess stays False
                ' and the optimal-only filter below does nothing.
                If CreateOptimalApertureRadiusReport = True AndAlso NbrMultipleRingsetValues >= 5 AndAlso mReportingEngine.mListOfAllReports.Count > 0 Then
                    'Do the optimal aperture radius calculation
                    CreateReportsBgwReportProgress(CreateReportsRecipient.Status_TB, "Creating Aperture Radius report...")
                    Logger.Log(Logger.LogType.ProgressM, "Creating Aperture Radius report...", Nothing)
                    If mCreateReportsBGW.CancellationPending = True Then
                        e.Cancel = True
                        Base.WaitCursor(False)
                        Exit Sub
                    End If
                    For Each Star In mReportingEngine.mListOfAllReports
                        mReportingEngine.OptimalApertureRadius_PrepareReport(Star, VariablesPassedToThisBGW)
                    Next
                    mReportingEngine.OptimalApertureRadius_RemoveDoubleEntries()
                    mReportingEngine.OptimalApertureRadius_GenerateReport(mReportingEngine.mListOfAllReports(0), VariablesPassedToThisBGW, mCreateReportsBGW, e)
                    OptimalApertureRadiusSuccess = mReportingEngine.MultipleRingset_OptimalApertureRadiusSuccess
                    OptimalApertureRadius = mReportingEngine.MultipleRingset_OptimalApertureRadiusValue
                    CreateReportsBgwReportProgress(CreateReportsRecipient.Status_TB, "")
                    Logger.Log(Logger.LogType.ProgressM, "", Nothing)
                End If

                Dim ONLY_CreateOptimalApertureRadiusReports As Boolean = False
                Dim OptimalApertureRadiusRounded As Double
                ' Optimal-only mode takes effect only when the radius calculation succeeded;
                ' otherwise every aperture keeps its reports.
                If VariablesPassedToThisBGW.PM.MainLevel.MultipleRingsetsReportsOptimalRadiusOnly = True Then
                    'Create ONLY the optimal Aperture Radius reports
                    If OptimalApertureRadiusSuccess = True AndAlso OptimalApertureRadius <> Double.NaN Then
                        ONLY_CreateOptimalApertureRadiusReports = True
                        ' Rounds to the nearest half pixel: 3.3 gives Round(6.6) / 2 = 3.5.
                        ' Math.Round defaults to banker's rounding, so 3.25 gives Round(6.5) = 6,
                        ' which is 3.0.
                        OptimalApertureRadiusRounded = Math.Round(OptimalApertureRadius * 2) / 2
                    End If
                End If
                ' Keeps only reports whose aperture, parsed with Val, equals the rounded radius
                ' exactly. With a radius of 3.5, a report at aperture 3.5 stays and one at 4 is
                ' removed.
                If ONLY_CreateOptimalApertureRadiusReports = True Then
                    'keep only the reports of the optimal Aperture Radius
                    mReportingEngine.mListOfAllReports.RemoveAll(Function(report As ReportingEngine.TargetStarReport) Val(report.mGlobalReportInfo.Aperture.Pixels) <> OptimalApertureRadiusRounded)
                End If

                ' Uses the singular "star" only when exactly one report remains.
                Dim mReportsString As String = " stars"
                If mReportingEngine.mListOfAllReports.Count = 1 Then mReportsString = " star"
                CreateReportsBgwReportProgress(CreateReportsRecipient.Status_TB, "Will create reports for " & mReportingEngine.mListOfAllReports.Count.ToString & mReportsString)
                Logger.Log(Logger.LogType.ProgressM, "Will create reports for " & mReportingEngine.mListOfAllReports.Count.ToString & mReportsString, Nothing)
                Dim Counter As Int16 = 1
                ' For each report, every enabled format is written in a fixed order (AAVSO,
                ' ZALVONOR, Excel, CSV), with a cancellation check after each. A False result from
                ' GenerateReport only resets the cursor, and the remaining formats and stars still
                ' run. Only ZALVONOR is passed the total report count as its last argument.
                For Each Star In mReportingEngine.mListOfAllReports
                    Try
                        If mCreateReportsBGW.CancellationPending = True Then
                            e.Cancel = True
                            Base.WaitCursor(False)
                            Exit Sub
                        End If
                        Dim mProgressString As String
                        ' Counter starts at 1 and advances only after all formats for a star
                        ' finish without an exception, so after an exception the next star shows
                        ' the same number.
                        mProgressString = "Report " & Counter.ToString & " of " & mReportingEngine.mListOfAllReports.Count.ToString & ": " & Star.TargetName
                        If VariablesPassedToThisBGW.PM.MainLevel.MultipleRingsetsEnabled = True Then
                            mProgressString &= " (Aperture: " & Star.mGlobalReportInfo.Aperture.Pixels.ToString & ")"
                        End If
                        If ONLY_CreateOptimalApertureRadiusReports = True Then mProgressString &= " [Optimal Radius]"
                        CreateReportsBgwReportProgress(CreateReportsRecipient.Status_TB, mProgressString)
                        Logger.Log(Logger.LogType.ProgressM, mProgressString, Nothing)

                        If VariablesPassedToThisBGW.PM.MainLevel.AAVSOReport = True Then
                            If mReportingEngine.GenerateReport(Star, ReportingEngine.eReportType.AAVSO, VariablesPassedToThisBGW, mCreateReportsBGW, e, 0) = False Then Base.WaitCursor(False)
                        End If
                        If mCreateReportsBGW.CancellationPending = True Then
                            e.Cancel = True
                            Base.WaitCursor(False)
                            Exit Sub
                        End If
                        If VariablesPassedToThisBGW.PM.MainLevel.ZALVONORReport = True Then
                            If mReportingEngine.GenerateReport(Star, ReportingEngine.eReportType.ZALVONOR, VariablesPassedToThisBGW, mCreateReportsBGW, e, mReportingEngine.mListOfAllReports.Count) = False Then Base.WaitCursor(False)
                        End If
                        If mCreateReportsBGW.CancellationPending = True Then
                            e.Cancel = True
                            Base.WaitCursor(False)
                            Exit Sub
                        End If

                        If VariablesPassedToThisBGW.PM.MainLevel.ExcelReport = True Then
                            If mReportingEngine.GenerateReport(Star, ReportingEngine.eReportType.Excel, VariablesPassedToThisBGW, mCreateReportsBGW, e, 0) = False Then Base.WaitCursor(False)
                        End If
                        If mCreateReportsBGW.CancellationPending = True Then
                            e.Cancel = True
                            Base.WaitCursor(False)
                            Exit Sub
                        End If

                        If VariablesPassedToThisBGW.PM.MainLevel.CSVReport = True Then
                            If mReportingEngine.GenerateReport(Star, ReportingEngine.eReportType.CSV, VariablesPassedToThisBGW, mCreateReportsBGW, e, 0) = False Then Base.WaitCursor(False)
                        End If
                        If mCreateReportsBGW.CancellationPending = True Then
                            e.Cancel = True
                            Base.WaitCursor(False)
                            Exit Sub
                        End If
                        Counter = CShort(Counter + 1)
                        CreateReportsBgwReportProgress(CreateReportsRecipient.Status_TB, "")
                        Logger.Log(Logger.LogType.ProgressM, "", Nothing)

                    Catch ex As Exception
                        Logger.Log(Logger.LogType.ErrorM, "Report generation problem with " & Star.TargetName & ": " & ex.Message, Nothing)
                    End Try
                Next

                ' Merging runs after all reports for this folder. Its path joins the untrimmed
                ' FoldersTB and ReportsSubfolderTB with a backslash, not the folder resolved at
                ' the start.
                If VariablesPassedToThisBGW.PM.MainLevel.AAVSOReportsMerge = True Then
                    'Combine multiple AAVSO reports
                    Dim Conc = New AAVSOReportConcatenator(VariablesPassedToThisBGW.FoldersTB & "\" & VariablesPassedToThisBGW.ReportsSubfolderTB)
                    Conc.ConcatenateReports()
                End If

                ' Every descendant of the Memory folder, plus the folder itself added last, is
                ' deleted when its path contains "\Memory". String.Contains is case-sensitive,
                ' unlike = under Option Compare Text. Errors are ignored, for example a folder
                ' already removed along with its parent.
                If VariablesPassedToThisBGW.CleanMemory = True Then
                    Dim Subfolders As New List(Of String)(Directory.EnumerateDirectories(ReportingFolder, "*", SearchOption.AllDirectories))
                    Subfolders.Add(ReportingFolder)
                    For Each SubfolderPath In Subfolders
                        Try
                            If SubfolderPath.Contains("\Memory") Then
                                Directory.Delete(SubfolderPath, True)
                                CreateReportsBgwReportProgress(CreateReportsRecipient.Status_TB, "Cleaned Photometric memory for " & SubfolderPath)
                                Logger.Log(Logger.LogType.ProgressM, "Cleaned Photometric memory for " & SubfolderPath, Nothing)
                            End If
                        Catch ex As Exception
                            'do nothing
                        End Try
                    Next
                End If

                ' In batch mode the sub returns here and skips the summary message.
                If VariablesPassedToThisBGW.BatchMode = True Then
                    Exit Sub
                End If
                If mCreateReportsBGW.CancellationPending = True Then
                    e.Cancel = True
                    Base.WaitCursor(False)
                    Exit Sub
                End If
                Dim mConnector As New System.Text.StringBuilder
                If VariablesPassedToThisBGW.PM.MainLevel.AAVSOReport = True Then mConnector.Append("AAVSO and ")
                If VariablesPassedToThisBGW.PM.MainLevel.ZALVONORReport = True Then mConnector.Append("ZALVONOR and ")
                If VariablesPassedToThisBGW.PM.MainLevel.ExcelReport = True Then mConnector.Append("Excel and ")
                If VariablesPassedToThisBGW.PM.MainLevel.CSVReport = True Then mConnector.Append("CSV and ")
                If mConnector.Length > 0 Then
                    ' This removes the trailing " and " (5 characters). Example: "AAVSO and ZALVONOR
                    ' and " becomes "AAVSO and ZALVONOR".
                    mConnector.Length -= 5
                End If
                Dim ConnectorString As String
                ConnectorString = mConnector.ToString
                ' The summary counts distinct target names, not reports, because several reports
                ' can share one star.
                Dim NbrUniqueStars As Integer = NbrUniqueStarsInListOfAllReports(mReportingEngine.mListOfAllReports)

                CreateReportsBgwReportProgress(CreateReportsRecipient.Status_TB, "Finished creating " & ConnectorString & " report(s) for " & NbrUniqueStars.ToString & " stars" & vbCrLf)
                Logger.Log(Logger.LogType.ProgressM, "Finished creating " & ConnectorString & " report(s) for " & NbrUniqueStars.ToString & " stars" & vbCrLf, Nothing)
                e.Cancel = True
                Base.WaitCursor(False)
            Catch ex As Exception
                'The user probably doesn't have permission to read the files for reporting
                Dim mWinIOError As Boolean = ex.StackTrace.Contains("WinIOError") OrElse ex.Message.Contains("find a part of the path")
                If IsSomething(ex.InnerException) Then
                    mWinIOError = mWinIOError OrElse ex.InnerException.Message.Contains("WinIOError")
                End If
                If VariablesPassedToThisBGW.BatchMode = False AndAlso mWinIOError = False Then CreateReportsBgwReportProgress(CreateReportsRecipient.Message_MSB, "Report creation unexpectedly failed: " & ex.Message)
                If mWinIOError = False Then Logger.Log(Logger.LogType.ErrorM, "Report creation unexpectedly failed: " & ex.Message, Nothing)
                Base.WaitCursor(False)
            End Try
        Next
        Base.WaitCursor(False)
    End Sub
    ''' <summary>
    ''' Returns the descendants of FolderName, never FolderName itself, that pass the Memory-folder
    ''' check and hold at least one file whose name contains "Phoranso_Report_". Returns Nothing on
    ''' any exception, which CreateReports treats as a reason to stop.
    ''' </summary>
    Private Function GetSubFoldersWithMemoryContents(FolderName As String) As List(Of String)
        Try
            Dim ListOfSubfoldersWithReports As New List(Of String)

            Dim AllSubFolders As New List(Of String)(Directory.EnumerateDirectories(FolderName, "*", SearchOption.AllDirectories))
            For Each Subfolder In AllSubFolders
                If IsLastFolderEqualTo(Subfolder & "\foo.txt", "Memory") Then
                    'this is the Memory foldername
                    Dim ListOfAllMemoryFiles As New List(Of String)
                    ListOfAllMemoryFiles = Directory.GetFiles(Subfolder).ToList
                    For Each ReportFileName In ListOfAllMemoryFiles
                        ' String.Contains is case-sensitive here, and Exit For stops at the first
                        ' matching file so each folder is added at most once.
                        If ReportFileName.Contains("Phoranso_Report_") Then
                            'found a valid report file for reporting
                            ListOfSubfoldersWithReports.Add(Subfolder)
                            Exit For
                        End If
                    Next
                End If
            Next
            Return ListOfSubfoldersWithReports
        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "Unexpected error in GetSubFoldersWithMemoryContents: " & ex.Message, Nothing)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Counts distinct TargetName values by exact, case-sensitive match, so 2 stars each reported
    ''' at 9 apertures give 18 reports but a count of 2.
    ''' </summary>
    Public Function NbrUniqueStarsInListOfAllReports(mListOfAllReports As List(Of ReportingEngine.TargetStarReport)) As Integer
        Dim UniqueStars = New List(Of String)
        For Each Star In mListOfAllReports
            If UniqueStars.Contains(Star.TargetName) = False Then UniqueStars.Add(Star.TargetName)
        Next
        Return UniqueStars.Count
    End Function
#End Region

#Region "Showing Light Curves"
    ''' <summary>
    ''' Builds an aperture ringset from the PhotoRT form's settings and asks mLCBroker for target
    ''' stars. With several targets or multiple ringsets, the user picks through the selector form.
    ''' With one target and one ringset, a descriptor is built and the windows are created at once.
    ''' Any exception is logged and shown in a message box.
    ''' </summary>
    Private Sub ShowLightCurves_Btn_Click(sender As Object, e As EventArgs) Handles ShowLightCurves_Btn.Click
        Try
            Dim mListOfActiveTargetStars As New List(Of String) 'called Light curves

            Dim ApertureRingset As New LightCurveBroker.ApRingset
            With ApertureRingset
                .AperturePixels = My.Forms.PhotoRT.PM.MainLevel.ApertureRings_Aperture
                .GapPixels = My.Forms.PhotoRT.PM.MainLevel.ApertureRings_Gap
                .AnnulusPixels = My.Forms.PhotoRT.PM.MainLevel.ApertureRings_Annulus
                .ApertureMinPixels = My.Forms.PhotoRT.PM.MainLevel.MultipleRingsetsFromPixels
                .ApertureMaxPixels = My.Forms.PhotoRT.PM.MainLevel.MultipleRingsetsToPixels
                .ApertureStepSize = My.Forms.PhotoRT.PM.MainLevel.MultipleRingsetsStepSize
                .FWHMFactor = My.Forms.PhotoRT.PM.MainLevel.StarApertureFWHMfactor
                .UseMultipleRingsets = My.Forms.PhotoRT.PM.MainLevel.MultipleRingsetsEnabled
                .FWHMEnabled = My.Forms.PhotoRT.PM.MainLevel.StarApertureFWHM_RBChecked
            End With

            mListOfActiveTargetStars = mLCBroker.GetListOfTargetStars(ApertureRingset)
            If mListOfActiveTargetStars.Count = 0 Then
                MsgBox("No Target stars found in " & Text, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                ' Exit Try jumps past End Try, so the handler ends right after the warning.
                Exit Try
            End If
            If mListOfActiveTargetStars.Count > 1 OrElse ApertureRingset.UseMultipleRingsets = True Then
                '1. show the Target Stars Selector window and make your selection
                SelectTargetStarsFromSelector(mListOfActiveTargetStars, ApertureRingset)
            Else
                'only one target star selected; proceed automatically
                Dim pTarget_star As New TargetStarDescriptor
                With pTarget_star
                    .TargetName = mListOfActiveTargetStars(0)
                    .StarAperture = ApertureRingset.AperturePixels
                    .Gap = ApertureRingset.GapPixels
                    .Annulus = ApertureRingset.AnnulusPixels
                    .FWHMfactor = ApertureRingset.FWHMFactor
                End With
                ' In FWHM mode StarAperture is set to -1 in place of a pixel radius.
                If ApertureRingset.FWHMEnabled = True Then pTarget_star.StarAperture = -1

                ' The descriptor goes into the shared mSelectedTargetStars list, which
                ' CreateLightCurveWindows consumes and then clears.
                mSelectedTargetStars.Add(pTarget_star)
                CreateLightCurveWindows()
            End If
        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "Light curves could not be shown: " & ex.Message, Nothing)
            MsgBox("Light curves could not be shown: " & ex.Message, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
        End Try
    End Sub
    ''' <summary>
    ''' Reuses the selector form while it is visible and otherwise creates a new one. The target
    ''' list and ringset are assigned before Initialize(Me) is called. Any exception is swallowed.
    ''' </summary>
    Private Sub SelectTargetStarsFromSelector(mListOfActiveTargetStars As List(Of String), ApertureRingset As LightCurveBroker.ApRingset)
        Try
            If PhotometrySelectorFormVisible = False Then
                PhotometrySelectorForm = New PhotometryFormSelectorForm
            End If
            PhotometrySelectorForm.ListOfTargetStars = mListOfActiveTargetStars
            PhotometrySelectorForm.ApertureRingset = ApertureRingset

            PhotometrySelectorForm.Initialize(Me)
            PhotometrySelectorForm.Show()
        Catch ex As Exception
            Exit Try
        End Try
    End Sub
    ''' <summary>
    ''' Creates one window per selected descriptor, then empties mSelectedTargetStars so the same
    ''' selection is not processed twice, and closes the selector if it is visible.
    ''' LightCurveCreationOngoing is True while this runs. A Nothing list returns before the flag is
    ''' set.
    ''' </summary>
    Public Sub CreateLightCurveWindows()
        If IsNothing(mSelectedTargetStars) Then Exit Sub
        LightCurveCreationOngoing = True
        For Each pTargetStar In mSelectedTargetStars
            'for each Target Star, check if there is already a window
            CreateOneLightCurveWindow(pTargetStar)
        Next
        mSelectedTargetStars.Clear()
        '2. close the Target Stars selector window
        Try
            If PhotometrySelectorFormVisible = True Then
                PhotometrySelectorForm.Close()
            End If
        Catch ex As Exception
            Exit Try
        End Try
        LightCurveCreationOngoing = False
    End Sub
    ''' <summary>
    ''' Returns the first connected window whose target name, aperture, gap, annulus and FWHM factor
    ''' all match exactly. Returns Nothing if none match or the search throws. The aperture values
    ''' are compared with =, so a -1 from FWHM mode matches only another -1.
    ''' </summary>
    Public Function LightCurveWindowExists(ConnectedTargetStar As TargetStarDescriptor) As ObsWindow
        Try
            For Each pObsWin In ListOfConnectedObsWins
                If pObsWin.ConnectedTargetStar.TargetName = ConnectedTargetStar.TargetName AndAlso
                    pObsWin.ConnectedTargetStar.StarAperture = ConnectedTargetStar.StarAperture AndAlso
                    pObsWin.ConnectedTargetStar.Gap = ConnectedTargetStar.Gap AndAlso
                    pObsWin.ConnectedTargetStar.Annulus = ConnectedTargetStar.Annulus AndAlso
                    pObsWin.ConnectedTargetStar.FWHMfactor = ConnectedTargetStar.FWHMfactor Then
                    Return pObsWin
                End If
            Next
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
#End Region

End Class
