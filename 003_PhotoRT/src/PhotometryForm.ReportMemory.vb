' Decides from the stored reporting memory whether an image was already photometered with the
' current aperture, gap and annulus settings, and whether that run succeeded or failed. The memory
' is loaded once into ReportGenerator.mListOfAllReports and filtered to the current settings. Any
' target whose stars differ from its ID card clears the whole memory. The success and failure
' lists are rebuilt from that report list and then searched by image path. The file also finds
' folders holding FITS images and runs report creation on a BackgroundWorker, which passes status
' and messages back to the form through the ProgressChanged channel. With Option Compare Text,
' string "=" and "<>" compare without regard to case here, but String.Contains and List.Contains
' still compare exactly.
Option Compare Text

Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading

Partial Public Class PhotometryForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True when the memory already tells the outcome for ShortFileName, and sets
    ''' PhotometrySucceeded to that outcome. Returns False when the outcome is unknown and the image
    ''' must be processed. PhotometrySucceeded is left untouched in the unknown case.
    ''' </summary>
    Private Function SolvedFileHasPhotometry(ShortFileName As String, CalibFilePath As String, CalibSubFolderName As String, ByVal mGlobalVars As VariablesToBePassedToPhotometryBGW, ByRef PhotometrySucceeded As Boolean) As Boolean
        Try
            Dim FoundTarget As Boolean = False

            ' The memory file is read only while the report list is empty. Once any reports
            ' survive the filtering, later calls reuse them without reading the file again.
            If ReportGenerator.mListOfAllReports.Count = 0 Then
                Dim CalibSubFolderName1 As String = CalibSubFolderName
                ' If the folder ends in the calibrated-images subfolder name, the memory is read
                ' from its parent folder instead. The comparison ignores case.
                If GetEndFolder(CalibSubFolderName) = mGlobalVars.CalibratedImagesSubfolderTB Then CalibSubFolderName1 = RemoveLastFolder(CalibSubFolderName)
                ReportGenerator.ReadReportingMemoryFromFile(CalibSubFolderName1, mGlobalVars.PM)

                Dim AlreadyCheckedTargets As New List(Of String)
                ' ID cards are looked up first in the active folder under My Documents, then in
                ' its Inactives subfolder.
                Dim IDCardFolderPath As String = Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Phoranso", "IDCards")
                Dim InActiveIDCardFolderPath As String = Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Phoranso", "IDCards", "Inactives")

                Dim mIDCard As IDCard
                ' The loop runs backwards so that removing the current report does not shift the
                ' indices still to be visited.
                For i As Integer = ReportGenerator.mListOfAllReports.Count - 1 To 0 Step -1
                    Dim report = ReportGenerator.mListOfAllReports(i)

                    ' In multiple-ringset mode, a report is kept only if its aperture lies in the
                    ' configured from–to pixel range and its gap and annulus match the current
                    ' settings. Otherwise the FWHM factor must match instead of the aperture
                    ' range. The removed report is still compared with its ID card below.
                    If UseMultipleRingsets(mGlobalVars.PM) Then
                        If Not (InBetween(report.mGlobalReportInfo.Aperture.Pixels, mGlobalVars.PM.MainLevel.MultipleRingsetsFromPixels, mGlobalVars.PM.MainLevel.MultipleRingsetsToPixels, False) AndAlso
                                report.mGlobalReportInfo.Gap.Pixels = mGlobalVars.PM.MainLevel.ApertureRings_Gap) OrElse
                           Not (report.mGlobalReportInfo.SkyAnnulus.Pixels = mGlobalVars.PM.MainLevel.ApertureRings_Annulus) Then
                            ReportGenerator.mListOfAllReports.Remove(report)
                        End If
                    Else
                        If Not (report.mGlobalReportInfo.ApertureFWHMfactor = mGlobalVars.PM.MainLevel.StarApertureFWHMfactor AndAlso
                                report.mGlobalReportInfo.Gap.Pixels = mGlobalVars.PM.MainLevel.ApertureRings_Gap) OrElse
                           Not (report.mGlobalReportInfo.SkyAnnulus.Pixels = mGlobalVars.PM.MainLevel.ApertureRings_Annulus) Then
                            ReportGenerator.mListOfAllReports.Remove(report)
                        End If
                    End If

                    ' Each target is checked against its card only once. List.Contains compares
                    ' names exactly, so names that differ only in case are each checked.
                    If AlreadyCheckedTargets.Contains(report.TargetName) Then Continue For

                    mIDCard = Nothing
                    ' Read errors are swallowed, so a missing or unreadable card leaves mIDCard as
                    ' Nothing and the inactive folder is tried next.
                    Dim IDCardFilePath As String = ConvertToValidFileName(IDCardFolderPath & "\" & report.TargetName & ".xml", False)
                    Try
                        mIDCard = IDCardReaderFast.ReadIDCardFromCustomXmlFile_XmlReader(IDCardFilePath)
                    Catch ex As Exception
                    End Try
                    If IsNothing(mIDCard) Then
                        Dim InactiveIDCardFilePath As String = ConvertToValidFileName(InActiveIDCardFolderPath & "\" & report.TargetName & ".xml", False)
                        Try
                            mIDCard = IDCardReaderFast.ReadIDCardFromCustomXmlFile_XmlReader(InactiveIDCardFilePath)
                        Catch ex As Exception
                        End Try
                    End If

                    ' One target whose reference, comparison or check stars differ from its ID
                    ' card discards the whole memory. Every image is then treated as
                    ' unprocessed. A target whose ID card cannot be read is not compared.
                    If IsSomething(mIDCard) AndAlso Not IdenticalRefCheckCompStars(mIDCard, report) Then
                        ReportGenerator.mListOfAllReports.Clear()
                        mListOfSuccessfullyProcessedImages.Clear()
                        ' The report list is now empty, so the next call reads the memory file
                        ' again and repeats these checks.
                        Return False
                    End If

                    AlreadyCheckedTargets.Add(report.TargetName)
                Next i

                ' Outside batch mode, the light-curve broker receives the observations from the
                ' reports that survived filtering.
                If Not mGlobalVars.BatchMode Then mLCBroker.ExtractObsFromListOfAllReports(ReportGenerator.mListOfAllReports)
            End If

            ' Both flags are forced to True so the two update calls always rebuild their lists
            ' from the current report list.
            Me.ListOfSuccesfullyProcessedImagesHasChanged = True
            Me.ListOfFailedImagesHasChanged = True
            UpdateListOfSuccessfullyProcessedImages()
            UpdateListOfFailedImages()

            Dim PhotSucceeded As Boolean = True
            If UseMultipleRingsets(mGlobalVars.PM) Then
                ' Steps through each ring radius r from the "from" value to the "to" value. For
                ' example, with from 3, to 5 and step 1, r takes the values 3, 4 and 5.
                For r As Double = mGlobalVars.PM.MainLevel.MultipleRingsetsFromPixels To mGlobalVars.PM.MainLevel.MultipleRingsetsToPixels Step mGlobalVars.PM.MainLevel.MultipleRingsetsStepSize
                    ' For each r, a stored success counts if its aperture lies between r − gap and
                    ' r + gap and its gap and annulus match. With r = 4 and gap = 2, that is an
                    ' aperture between 2 and 6. Every radius needs such an entry, so the loop
                    ' stops at the first miss.
                    PhotSucceeded = PhotSucceeded AndAlso mListOfSuccessfullyProcessedImages.Any(
                        Function(x) x.ImagePath = ShortFileName AndAlso
                                    InBetween(x.StarAperture, r - mGlobalVars.PM.MainLevel.ApertureRings_Gap, r + mGlobalVars.PM.MainLevel.ApertureRings_Gap) AndAlso
                                    x.Gap = mGlobalVars.PM.MainLevel.ApertureRings_Gap AndAlso
                                    x.Annulus = mGlobalVars.PM.MainLevel.ApertureRings_Annulus)
                    If Not PhotSucceeded Then Exit For
                Next
            Else
                ' The FWHM factor must match the current setting.
                PhotSucceeded = mListOfSuccessfullyProcessedImages.Any(
                    Function(x) x.ImagePath = ShortFileName AndAlso
                                x.FWHMfactor = mGlobalVars.PM.MainLevel.StarApertureFWHMfactor AndAlso
                                x.Gap = mGlobalVars.PM.MainLevel.ApertureRings_Gap AndAlso
                                x.Annulus = mGlobalVars.PM.MainLevel.ApertureRings_Annulus)
            End If

            ' Set True when the memory shows success, and also when it shows only failure. In both
            ' cases the outcome is known.
            Dim SucceededInAtLeastOneCase As Boolean = False
            If PhotSucceeded Then
                PhotometrySucceeded = True
                SucceededInAtLeastOneCase = True
            End If

            ' Starts as True so the AndAlso chain below can only lower it. In ringset mode, it
            ' stays True only if every radius has a matching failed entry.
            Dim FailedAtLeastOnce As Boolean = True
            If UseMultipleRingsets(mGlobalVars.PM) Then
                For r As Double = mGlobalVars.PM.MainLevel.MultipleRingsetsFromPixels To mGlobalVars.PM.MainLevel.MultipleRingsetsToPixels Step mGlobalVars.PM.MainLevel.MultipleRingsetsStepSize
                    FailedAtLeastOnce = FailedAtLeastOnce AndAlso mListOfFailedImages.Any(
                        Function(x) x.ImagePath = ShortFileName AndAlso
                                    InBetween(x.StarAperture, r - mGlobalVars.PM.MainLevel.ApertureRings_Gap, r + mGlobalVars.PM.MainLevel.ApertureRings_Gap) AndAlso
                                    x.Gap = mGlobalVars.PM.MainLevel.ApertureRings_Gap AndAlso
                                    x.Annulus = mGlobalVars.PM.MainLevel.ApertureRings_Annulus)
                    If Not FailedAtLeastOnce Then Exit For
                Next
            Else
                FailedAtLeastOnce = mListOfFailedImages.Any(
                    Function(x) x.ImagePath = ShortFileName AndAlso
                                x.FWHMfactor = mGlobalVars.PM.MainLevel.StarApertureFWHMfactor AndAlso
                                x.Gap = mGlobalVars.PM.MainLevel.ApertureRings_Gap AndAlso
                                x.Annulus = mGlobalVars.PM.MainLevel.ApertureRings_Annulus)
            End If

            ' When both a success and a failure are stored, success wins. Failed entries that
            ' match on FWHM factor, gap and annulus are dropped, and the function returns True.
            If PhotSucceeded AndAlso FailedAtLeastOnce Then
                mListOfFailedImages.RemoveAll(Function(x) x.ImagePath = ShortFileName AndAlso
                                x.FWHMfactor = mGlobalVars.PM.MainLevel.StarApertureFWHMfactor AndAlso
                                x.Gap = mGlobalVars.PM.MainLevel.ApertureRings_Gap AndAlso
                                x.Annulus = mGlobalVars.PM.MainLevel.ApertureRings_Annulus)
                Return SucceededInAtLeastOneCase
            ElseIf FailedAtLeastOnce Then
                ' Only failures are stored, so the outcome is known and negative.
                PhotometrySucceeded = False
                SucceededInAtLeastOneCase = True
            Else
                'outcome is not known from the memory 
            End If

            Return SucceededInAtLeastOneCase

        Catch ex As Exception
            ' Any exception gives "unknown", and the image is processed again.
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Compares the star counts, the check star ID and the catalog name, and finds each card
    ''' reference and comparison star in the report, in the catalog name and ID form the report
    ''' writer stores (ExtractPhotometricCatalogAndID). mIDCard must not be Nothing.
    ''' </summary>
    Private Function IdenticalRefCheckCompStars(mIDCard As IDCard, mReport As ReportingEngine.TargetStarReport) As Boolean
        ' All counts are compared before the per-star search, so the loops below run only when the
        ' sizes agree.
        If mIDCard.ListOfRefStars.Count <> mReport.mGlobalReportInfo.RefStars.Count Then Return False
        If mIDCard.ListOfCompStars.Count <> mReport.mGlobalReportInfo.CompStars.Count Then Return False
        ' The check star ID and origin must match the report's catalog ID and name. Because of
        ' Option Compare Text, these comparisons ignore case.
        If mIDCard.CheckStar.ID <> mReport.mGlobalReportInfo.CheckStar.PhotometricCatalogID Then Return False
        If mIDCard.CheckStar.Origin.ToString <> mReport.mGlobalReportInfo.CheckStar.PhotometricCatalogName Then Return False

        For Each RefStar In mIDCard.ListOfRefStars
            Dim CatalogName As String = Nothing, CatalogID As String = Nothing
            ExtractPhotometricCatalogAndID(RefStar, CatalogName, CatalogID)
            ' Each card reference star, in its extracted catalog form, must appear somewhere in
            ' the report's reference stars. Order does not matter.
            Dim Res As Boolean = mReport.mGlobalReportInfo.RefStars.Any(Function(x) x.PhotometricCatalogID = CatalogID AndAlso
                                             x.PhotometricCatalogName = CatalogName)
            If Not Res Then Return False
        Next
        For Each CompStar In mIDCard.ListOfCompStars
            Dim CatalogName As String = Nothing, CatalogID As String = Nothing
            ExtractPhotometricCatalogAndID(CompStar, CatalogName, CatalogID)
            ' Comparison stars are matched in the same way as reference stars.
            Dim Res As Boolean = mReport.mGlobalReportInfo.CompStars.Any(Function(x) x.PhotometricCatalogID = CatalogID AndAlso
                                             x.PhotometricCatalogName = CatalogName)
            If Not Res Then Return False
        Next

        Return True

    End Function

    ''' <summary>
    ''' Rebuilds the success list only when its flag is set. Every non-failed report line becomes
    ''' one descriptor, carrying the aperture, gap, annulus and FWHM factor from its report's global
    ''' info.
    ''' </summary>
    Private Sub UpdateListOfSuccessfullyProcessedImages()

        If Not Me.ListOfSuccesfullyProcessedImagesHasChanged Then Exit Sub

        Me.mListOfSuccessfullyProcessedImages.Clear()
        For Each mReport In Me.ReportGenerator.mListOfAllReports
            For Each mLine In mReport.mReportLines
                If Not mLine.Failed Then
                    Dim NewImageDescriptor As New ImageDescriptor
                    NewImageDescriptor.ImagePath = mLine.FitsFileName
                    NewImageDescriptor.StarAperture = mReport.mGlobalReportInfo.Aperture.Pixels
                    NewImageDescriptor.Gap = mReport.mGlobalReportInfo.Gap.Pixels
                    NewImageDescriptor.Annulus = mReport.mGlobalReportInfo.SkyAnnulus.Pixels
                    NewImageDescriptor.FWHMfactor = mReport.mGlobalReportInfo.ApertureFWHMfactor
                    Me.mListOfSuccessfullyProcessedImages.Add(NewImageDescriptor)
                End If
            Next
        Next
        ' Duplicates, as defined by ImageDescriptorComparer, are removed. The field is then given
        ' a new list object, so any reference to the old list keeps the undeduplicated contents.
        Me.mListOfSuccessfullyProcessedImages = (From c As ImageDescriptor In Me.mListOfSuccessfullyProcessedImages
                                                 Select c).Distinct(New ImageDescriptorComparer()).ToList()
        ' Clearing the flag makes later calls skip the rebuild until the flag is set again.
        Me.ListOfSuccesfullyProcessedImagesHasChanged = False

    End Sub

    ''' <summary>
    ''' Mirrors UpdateListOfSuccessfullyProcessedImages, but keeps only report lines marked Failed.
    ''' </summary>
    Private Sub UpdateListOfFailedImages()

        If Not Me.ListOfFailedImagesHasChanged Then Exit Sub

        Me.mListOfFailedImages.Clear()
        For Each mReport In Me.ReportGenerator.mListOfAllReports
            For Each mLine In mReport.mReportLines
                If mLine.Failed Then
                    Dim NewImageDescriptor As New ImageDescriptor
                    NewImageDescriptor.ImagePath = mLine.FitsFileName
                    NewImageDescriptor.StarAperture = mReport.mGlobalReportInfo.Aperture.Pixels
                    NewImageDescriptor.Gap = mReport.mGlobalReportInfo.Gap.Pixels
                    NewImageDescriptor.Annulus = mReport.mGlobalReportInfo.SkyAnnulus.Pixels
                    NewImageDescriptor.FWHMfactor = mReport.mGlobalReportInfo.ApertureFWHMfactor
                    Me.mListOfFailedImages.Add(NewImageDescriptor)
                End If
            Next
        Next
        Me.mListOfFailedImages = (From c As ImageDescriptor In Me.mListOfFailedImages
                                  Select c).Distinct(New ImageDescriptorComparer()).ToList()

        Me.ListOfFailedImagesHasChanged = False

    End Sub

    ''' <summary>
    ''' Appends a failed line for the file to the last report in the memory list. If that list is
    ''' empty, the index is −1, and the exception is swallowed, so nothing is recorded.
    ''' </summary>
    Private Sub ReportGeneratorMarkFailedImage(aFailedFitsFile As String)
        Dim mFailedReportLineInfo As New ReportingEngine.ReportLineInfo
        mFailedReportLineInfo.Failed = True
        mFailedReportLineInfo.FitsFileName = aFailedFitsFile
        Try
            Me.ReportGenerator.mListOfAllReports(Me.ReportGenerator.mListOfAllReports.Count - 1).mReportLines.Add(mFailedReportLineInfo)
        Catch ex As Exception
        End Try

    End Sub

    Private Function GetSubFoldersWithFitsImages(FolderName As String) As List(Of String)

        Try
            Dim Res As New List(Of String)
            ' Enumerates every folder below FolderName at any depth. An access error anywhere ends
            ' in the Catch and returns Nothing.
            Dim subfolders As New List(Of String)(Directory.EnumerateDirectories(FolderName, "*", SearchOption.AllDirectories))
            For Each folder In subfolders
                ' Folders whose path contains the calibrated or master subfolder name, or
                ' "\Memory", are skipped. String.Contains here matches case exactly and also
                ' matches longer names that start with the pattern. The remaining folders are kept
                ' only if they hold FITS files.
                If mGlobalVars.CalibratedImagesSubfolderTB <> "" AndAlso folder.Contains("\" & mGlobalVars.CalibratedImagesSubfolderTB) Then
                ElseIf mGlobalVars.CalibratedImagesSubfolderTB <> "" AndAlso folder.Contains("\" & mGlobalVars.CalibratedImagesSubfolderTB & "\Memory") Then
                ElseIf mGlobalVars.MasterFilesSubfolderTB <> "" AndAlso folder.Contains("\" & mGlobalVars.MasterFilesSubfolderTB) Then
                ElseIf mGlobalVars.MasterFilesSubfolderTB <> "" AndAlso folder.Contains("\" & mGlobalVars.MasterFilesSubfolderTB & "\Memory") Then
                ElseIf folder.Contains("\Memory") Then
                Else
                    If ContainsFitsFiles(folder) Then Res.Add(folder)
                End If
            Next
            ' An empty subfolder name is not tested, since its pattern would be a bare
            ' backslash, which any full path contains.
            If Not (mGlobalVars.CalibratedImagesSubfolderTB <> "" AndAlso FolderName.Contains("\" & mGlobalVars.CalibratedImagesSubfolderTB)) AndAlso
                Not (mGlobalVars.MasterFilesSubfolderTB <> "" AndAlso FolderName.Contains("\" & mGlobalVars.MasterFilesSubfolderTB)) Then
                ' The root folder itself is tested last. It is not screened for "\Memory".
                If ContainsFitsFiles(FolderName) Then Res.Add(FolderName)
            End If

            ' Distinct removes any duplicate paths.
            Return (From c As String In Res
                    Select c).Distinct.ToList

        Catch ex As Exception
            ' Callers receive Nothing rather than an empty list on failure.
            Me.Logger.Log(Logger.LogType.ErrorM, "Unexpected error in GetSubFoldersWithFitsImages: " & ex.Message, Nothing)
            Return Nothing
        End Try

    End Function

    Private Sub CreateReportsBGW_DoWork(sender As Object, e As DoWorkEventArgs) Handles mCreateReportsBGW.DoWork
        ' Setting e.Cancel does not stop the work here, because CreateReports is still called.
        If mCreateReportsBGW.CancellationPending Then e.Cancel = True

        CreateReports(sender, e)

    End Sub

    Private Sub CreateReportsBGW_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles mCreateReportsBGW.RunWorkerCompleted
        ' Waits for the worker to stop being busy, then disposes it. Clearing the field makes the
        ' next click create a fresh worker.
        mCreateReportsBGW.CancelAsync()
        Try
            While mCreateReportsBGW.IsBusy
                'no code
            End While
            mCreateReportsBGW.Dispose()
        Catch ex As Exception
        End Try
        mCreateReportsBGW = Nothing
        Me.ShowLightCurves_Btn.Enabled = True
        Me.Photometry_Btn.Enabled = True
        Me.ShowLightCurves_Btn.Enabled = True
        Me.CreateReports_Btn.Enabled = True
        Me.LogFile_Btn.Enabled = True
        Me.Abort_Btn.Enabled = False
        Me.Options_GB.Enabled = True

    End Sub

    ''' <summary>
    ''' The recipient value travels in the progress-percentage slot and the text in UserState.
    ''' Exceptions are swallowed, for example once the worker field has been cleared.
    ''' </summary>
    Public Sub CreateReportsBgwReportProgress(mRecipient As CreateReportsRecipient, str1 As String)
        Try
            mCreateReportsBGW.ReportProgress(mRecipient, str1)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches on the recipient value carried in ProgressPercentage. Updates are ignored once
    ''' the user has aborted.
    ''' </summary>
    Private Sub CreateReportsBGW_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles mCreateReportsBGW.ProgressChanged
        Try
            If Me.Aborted Then Exit Sub
            Select Case e.ProgressPercentage
                Case CreateReportsRecipient.Status_TB
                    PhotoRT.WriteStatus(Me, e.UserState, False, 1)
                    ' When the status text contains "all reports created", the pending-image
                    ' counter is reset to 0. The match is case-sensitive.
                    If e.UserState.contains("all reports created") Then Me.ImagesToBeProcessed_TB.Text = "0"
                Case CreateReportsRecipient.Message_MSB
                    ' Message boxes are suppressed in batch mode, so the message is dropped.
                    If PhotoRT.BatchMode Then
                    Else
                        MsgBox(e.UserState, , "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion)
                    End If
            End Select
        Catch ex As Exception
        End Try

    End Sub

    Private Sub PopulateCreateReportsGlobals(ByRef mVarsToBePassedToBGW As VariablesToBePassedToCreateReportsBGW)

        ' The current settings are written to file and read back into a new PersistentMemory. The
        ' worker gets its own settings instance rather than sharing PhotoRT.PM.
        PhotoRT.PM.WriteMemoryToFile(False)

        mVarsToBePassedToBGW.PM = New PersistentMemory()
        mVarsToBePassedToBGW.PM.PhoransoSettingsFile = PhotoRT.PM.PhoransoSettingsFile
        mVarsToBePassedToBGW.PM.ReadMemoryFromFile()

        'globalvars2 are read-only and thus thread-safe
        mVarsToBePassedToBGW.FoldersTB = Me.ScienceImagesFolder_TB.Text
        mVarsToBePassedToBGW.ReportsSubfolderTB = Me.ReportsFolder_TB.Text
        mVarsToBePassedToBGW.BatchMode = PhotoRT.BatchMode
        mVarsToBePassedToBGW.TrialMode = PhotoRT.TM
        mVarsToBePassedToBGW.CleanMemory = CleanMemory_CB.Checked

    End Sub

    ''' <summary>
    ''' Locks the processing buttons and options while reports are generated.
    ''' CreateReportsBGW_RunWorkerCompleted re-enables them.
    ''' </summary>
    Private Sub CreateReports_Btn_Click(sender As Object, e As EventArgs) Handles CreateReports_Btn.Click
        Try
            Me.Photometry_Btn.Enabled = False
            Me.ShowLightCurves_Btn.Enabled = True
            Me.CreateReports_Btn.Enabled = False
            Me.ShowLightCurves_Btn.Enabled = True
            Me.Abort_Btn.Enabled = True
            Me.LogFile_Btn.Enabled = True
            Me.Progress_GB.Enabled = True
            Me.Aborted = False
            Me.Options_GB.Enabled = False

            If IsNothing(Logger) Then
                Me.Logger = New Logger
                ' The logger is created lazily. Its log file goes in the science-images folder.
                Logger.Init(ScienceImagesFolder_TB.Text & LogFileName("\PhoransoPhotometryLog_"), Me, False)
            End If

            Dim mVarsToBePassedToCreateReportsBGW As New VariablesToBePassedToCreateReportsBGW
            mVarsToBePassedToCreateReportsBGW.FoldersTB = Me.LastProcessedSubFolder

            If IsNothing(Me.mCreateReportsBGW) Then

                ' PopulateCreateReportsGlobals sets FoldersTB from the text box, so the next line
                ' sets it back to the last processed subfolder.
                PopulateCreateReportsGlobals(mVarsToBePassedToCreateReportsBGW)

                mVarsToBePassedToCreateReportsBGW.FoldersTB = Me.LastProcessedSubFolder
                ' The user is offered a cleanup of the reports subfolder before any worker starts.
                CleanupReportFolder(Path.Combine(Me.LastProcessedSubFolder, mVarsToBePassedToCreateReportsBGW.ReportsSubfolderTB))

                Me.mCreateReportsBGW = New BackgroundWorker()
                Me.mCreateReportsBGW.WorkerSupportsCancellation = True
                Me.mCreateReportsBGW.WorkerReportsProgress = True
            Else
                ' An existing worker is cancelled, waited on and replaced. In this branch
                ' FoldersTB keeps the text-box value from PopulateCreateReportsGlobals, and no
                ' report-folder cleanup is offered.
                Me.mCreateReportsBGW.CancelAsync()
                Try
                    While Me.mCreateReportsBGW.IsBusy
                        'no code
                    End While
                    Me.mCreateReportsBGW.Dispose()
                Catch ex As Exception
                End Try
                Me.mCreateReportsBGW = Nothing

                PopulateCreateReportsGlobals(mVarsToBePassedToCreateReportsBGW)

                Me.mCreateReportsBGW = New BackgroundWorker()
                Me.mCreateReportsBGW.WorkerSupportsCancellation = True
                Me.mCreateReportsBGW.WorkerReportsProgress = True

            End If

            ' The settings object reaches the worker as DoWorkEventArgs.Argument.
            mCreateReportsBGW.RunWorkerAsync(mVarsToBePassedToCreateReportsBGW)

        Catch ex As Exception
        End Try

    End Sub

    Public Sub CleanupReportFolder(reportsFolderPath As String)
        ' The user is prompted only when the folder exists and holds at least one file.
        If System.IO.Directory.Exists(reportsFolderPath) AndAlso System.IO.Directory.EnumerateFiles(reportsFolderPath).Any Then
            Dim result As DialogResult = MessageBox.Show("Found existing report files in the destination folder." & vbCrLf &
                                                            "Do you want to delete these reports before generating new reports?",
                                                            "Existing report files found",
                                                            MessageBoxButtons.YesNo,
                                                            MessageBoxIcon.Warning)
            If result = DialogResult.Yes Then
                Try
                    ' Only top-level files are deleted, and subfolders are untouched. The first
                    ' failed delete stops the loop, and the error is shown.
                    For Each file As String In System.IO.Directory.GetFiles(reportsFolderPath)
                        System.IO.File.Delete(file)
                    Next
                    MessageBox.Show("Existing files successfully deleted.", "Cleanup Complete", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Catch ex As Exception
                    MessageBox.Show("Error deleting files: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
        End If
    End Sub


    ''' <summary>
    ''' Trailing separators are stripped first. For example, "C:\Obs\Night1\Memory\" becomes
    ''' "C:\Obs\Night1". Any other path is returned exactly as given, including its trailing
    ''' separator.
    ''' </summary>
    Private Function PrettyPrintReportFolderName(FolderPath As String) As String
        Dim trimmedPath As String = FolderPath.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
        Dim lastComponent As String = Path.GetFileName(trimmedPath)
        If String.Equals(lastComponent, "Memory", StringComparison.OrdinalIgnoreCase) Then
            Return Path.GetDirectoryName(trimmedPath)
        Else
            Return FolderPath
        End If
    End Function

End Class
