' Runs a photometry pass from the window. The Photometry button checks the inputs, copies settings
' and control values into a variables object, and starts a background worker. That worker calls
' CalibrateSolvePhotometryImages, which calibrates when asked, runs photometry image by image in
' each subfolder and, in live mode, keeps polling a queue that a file-system watcher fills. The
' worker never touches controls: it sends tagged messages through PhotometryBgwReportProgress, and
' PhotometryBGW_ProgressChanged handles them on the window's thread. Form fields such as
' mGlobalVars, CalibSubFolderName, ReportGenerator and the watcher lists carry state between
' steps. Option Compare Text makes the =, <> and Select Case string tests here case-insensitive.
Option Compare Text

Imports System.ComponentModel
Imports System.IO
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports ScottPlot
Imports ScottPlot.WinForms
Imports SkiaSharp

Partial Public Class PhotometryForm
	Inherits Form

    ''' <summary>
    ''' Runs on the worker thread. Its argument is the VariablesToBePassedToPhotometryBGW object
    ''' that Photometry_Btn_Click built with PopulateWatchGlobals.
    ''' </summary>
    Private Sub PhotometryBGW_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles mPhotometryBGW.DoWork

		' Get the BackgroundWorker that raised this event.
		Dim worker As BackgroundWorker = CType(sender, BackgroundWorker)
        ' Stores the snapshot in the shared field, where every later step of the run reads it,
        ' including the watcher handler.
        mGlobalVars = e.Argument
		mPhotometryBGW.WorkerSupportsCancellation = True
		mPhotometryBGW.WorkerReportsProgress = True
		' The Boolean result is not used here. An abort reaches RunWorkerCompleted only through
		' e.Cancel, which PhotometryFolder sets.
		RunPhotometryOnAllFolders(worker, e)
	End Sub


	''' <summary>
	''' Raised on the window's thread when DoWork returns, whether the run succeeded, failed or was
	''' aborted.
	''' </summary>
	Private Sub PhotometryBGW_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles mPhotometryBGW.RunWorkerCompleted
        ' Cancels and waits until the worker is no longer busy before disposing it. The field is
        ' then cleared, so the next click builds a fresh worker.
        mPhotometryBGW.CancelAsync()
        Try
            Do While mPhotometryBGW.IsBusy
            Loop
            mPhotometryBGW.Dispose()
        Catch ex As Exception
        End Try
        mPhotometryBGW = Nothing

        Try
            ' Writes the reporting memory of the subfolder that was current when the run ended. A
            ' folder interrupted by an abort is therefore also saved. Any failure is ignored, so
            ' the controls are still restored.
            ReportGenerator.WriteReportingMemoryToFile(CalibSubFolderName,mGlobalVars.PM, Not mGlobalVars.CalibrateScienceImagesCB)
        Catch ex As Exception

        End Try
        ' Must run last so the buttons come back only after the worker and the reporting memory
        ' are settled.
        RestoreAfterRun()
    End Sub

    ''' <summary>
    ''' Gives the controls back and restores the cursor and the single-file mode, after a run or a
    ''' run that could not start.
    ''' </summary>
    Private Sub RestoreAfterRun()
        ' Abort is switched off and the input groups are re-enabled, the reverse of what the click
        ' handler disabled.
        Abort_Btn.Enabled = False
        OutputResults_GB.Enabled = True
        InputSet_GB.Enabled = True
        Photometry_Btn.Enabled = True
		Options_GB.Enabled = True
		LogFile_Btn.Enabled = True
        ' Resets the mode that the click handler switched to MultiFile before taking its snapshot.
        PhotoRT.PhotometryMode = FitsFile.ePhotometryMode.SingleFile
        WaitCursor(False)
    End Sub

	''' <summary>
	''' The three overloads differ only in payload type. Each passes the recipient code as the
	''' progress percentage, and ProgressChanged uses that number to route the payload.
	''' </summary>
	Public Sub PhotometryBgwReportProgress(mRecipient As PhotometryForm.PhotometryRecipient, str1 As String)
		Try
			' When no worker exists, as on the command line, the call throws and the message is
			' silently dropped.
			mPhotometryBGW.ReportProgress(mRecipient, str1)
		Catch ex As Exception

		End Try
	End Sub
	''' <summary>
	''' Used for payloads such as NbrImagesProcessed, FitsWindowProgressData and
	''' VariablesToBePassedToCreateReportsBGW, which ProgressChanged casts back by recipient.
	''' </summary>
	Public Sub PhotometryBgwReportProgress(mRecipient As PhotometryForm.PhotometryRecipient, ImagesProcessed As Object)
		Try
			mPhotometryBGW.ReportProgress(mRecipient, ImagesProcessed)
		Catch ex As Exception

		End Try
	End Sub

	''' <summary>
	''' Same routing as the other overloads, for a list of IDCard objects.
	''' </summary>
	Public Sub PhotometryBgwReportProgress(mRecipient As PhotometryForm.PhotometryRecipient, mListOfMatchingIDCards As List(Of IDCard))
		Try
			mPhotometryBGW.ReportProgress(mRecipient, mListOfMatchingIDCards)
		Catch ex As Exception

		End Try
	End Sub

	''' <summary>
	''' Runs on the window's thread, so it is the only place in this file where the worker's
	''' messages reach controls. Any exception in a branch is swallowed, and that single message is
	''' lost.
	''' </summary>
	Private Sub PhotometryBGW_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles mPhotometryBGW.ProgressChanged
        Try
            ' The percentage is a PhotometryRecipient code, not a percentage.
            Select Case e.ProgressPercentage
                Case PhotometryRecipient.Status_TB 

                    'this is a global status used to show the progress of the whole photometry process, 
                    'so it also includes issues encountered when solving the images and then when clicking on the notification to update the list of comparison stars
                    PhotoRT.WriteStatus(Me, e.UserState, False, 1)
                    ' A status text containing "Aborted by user" also sets the reducer's abort
                    ' flag, which UserAbortedPhotometry checks before every image.
                    If e.UserState.Contains("Aborted by user") Then PhotometricReducer.UserAborted = True
                    ' Create Reports becomes available only on the exact finish text that
                    ' CalibrateSolvePhotometryImages sends at the end of a run.
                    If e.UserState = "Photometry finished" Then CreateReports_Btn.Enabled = True

                ' Same as Status_TB but appends to the status box instead of replacing it.
                Case PhotometryRecipient.StatusAppend_TB
                    PhotoRT.WriteStatusAppend(Me, e.UserState, False, 1)
                Case PhotometryRecipient.Progress_GB
                    ' In batch mode the counters are not shown.
                    If PhotoRT.BatchMode Then Exit Sub
                    Dim mNbrImagesProcessed As NbrImagesProcessed = CType(e.UserState, NbrImagesProcessed)
                    ' The counters come from PhotometryOnImage, which sends successes, failures
                    ' and the remaining count after every image.
                    ImagesProcessed_TB.Text = mNbrImagesProcessed.NbrImagesSuccessfullyProcessed
                    ImagesFailed_TB.Text = mNbrImagesProcessed.NbrImagesFailed
                    ImagesToBeProcessed_TB.Text = mNbrImagesProcessed.NbrImagesToBeProcessed
                    ' In live mode the total is unknown because new files keep arriving, so
                    ' neither the remaining count nor a time estimate is shown.
                    If LiveMode_CB.Checked Then
                        ImagesToBeProcessed_TB.Text = "---"
                        RemainingTime_TB.Text = "---"
                    Else
                        ' Once nothing is left to do, the remaining time is shown as a plain 0
                        ' instead of a formatted duration.
                        If mNbrImagesProcessed.NbrImagesToBeProcessed = 0 Then
                            RemainingTime_TB.Text = "0"
                        Else
                            Dim medianTime As Double = TimeKeeper.Photometry_Median
                            ' A median of 0 or -1 is treated as no usable timing yet, for example
                            ' before the first image has been timed.
                            If medianTime = 0 OrElse medianTime = -1 Then
                                RemainingTime_TB.Text = "---"
                            Else
                                ' Remaining time is the remaining count times the median seconds
                                ' per image. For example, 30 images at 4.2 s give 126 s, shown as
                                ' 00:00:02:06.
                                Dim RemainingTimeSeconds As Long = CLng(Math.Abs(mNbrImagesProcessed.NbrImagesToBeProcessed * medianTime))
                                ' A very small product rounds to zero. For example, 1 image at 0.3
                                ' s gives CLng(0.3) = 0, which is shown as "---" rather than a
                                ' misleading zero.
                                If mNbrImagesProcessed.NbrImagesToBeProcessed > 0 AndAlso RemainingTimeSeconds = 0 Then
                                    RemainingTime_TB.Text = "---"
                                Else
                                    ' Each part is padded to two digits to form dd:hh:mm:ss. Days
                                    ' are not capped, so 100 days or more show three digits.
                                    Dim ts As TimeSpan = TimeSpan.FromSeconds(RemainingTimeSeconds)
                                    Dim sDays As String = ts.Days.ToString
                                    If sDays.Length = 1 Then sDays = "0" & sDays
                                    Dim sHours As String = ts.Hours.ToString
                                    If sHours.Length = 1 Then sHours = "0" & sHours
                                    Dim sMinutes As String = ts.Minutes.ToString
                                    If sMinutes.Length = 1 Then sMinutes = "0" & sMinutes
                                    Dim sSeconds As String = ts.Seconds.ToString
                                    If sSeconds.Length = 1 Then sSeconds = "0" & sSeconds
                                    RemainingTime_TB.Text = sDays & ":" & sHours & ":" & sMinutes & ":" & sSeconds
                                End If
                            End If
                        End If
                    End If

                ' Sent only by a live run that is not in batch mode. The reports worker is created
                ' once and reused for later runs.
                Case PhotometryRecipient.GenerateReports 'from PhotometricReducer.DonePerformingPhotometry_Notification
                    If IsNothing(mCreateReportsBGW) Then mCreateReportsBGW = New BackgroundWorker
                    mCreateReportsBGW.WorkerReportsProgress = True
                    mCreateReportsBGW.WorkerSupportsCancellation = True
                    ' The trial flag is read here, on the window's thread.
                    e.UserState.TrialMode = PhotoRT.TM
                    ' The payload is the VariablesToBePassedToCreateReportsBGW prepared at the end
                    ' of CalibrateSolvePhotometryImages. Starting the worker from this thread
                    ' keeps its progress events on the window's thread.
                    mCreateReportsBGW.RunWorkerAsync(e.UserState)


                ' Light curve updates are ignored while a light curve is being created and in
                ' batch mode. The broker is created on first use.
                Case PhotometryRecipient.LCBroker
                    If LightCurveCreationOngoing Or PhotoRT.BatchMode Then Exit Sub
                    If IsNothing(mLCBroker) Then mLCBroker = New LightCurveBroker
                    ' A string payload is a command. "Clear" empties the broker, and any other
                    ' text is ignored.
                    If TypeOf e.UserState Is String Then
                        Dim Command As String = e.UserState
                        Select Case Command
                            Case "Clear"
                                mLCBroker.Clear()
                        End Select
                    Else
                        ' The named mutex is held across the broker update and all redraws, and
                        ' the Using block releases it even if drawing throws.
                        Using mMutex As New CrossProcessMutex("Phoranso_PhotometryForm_ProgressChangedLCBroker", -1)
                            Dim mLCBrokerItem As LightCurveBroker.LightCurveBrokerItem = e.UserState
                            'add it to the light curve broker (singleton repository of light curves)
                            mLCBroker.AddNewObs(mLCBrokerItem)
                            'then update the light curves for the various Connected Obs Windows
                            'Note that the New obs can be for a different target star as those for the previous obs windows
                            'or for the same target star but different reduction parameters
                            ' As a result, the number of data points for the New Light Curve
                            'can be different than those for the previous light curve
                            For Each myListItem In ListOfConnectedObsWins
                                ' Only connected windows for the same target name are redrawn.
                                ' With Option Compare Text, names that differ only in case count
                                ' as the same.
                                If mLCBrokerItem.TargetStar.TargetName <> myListItem.ConnectedTargetStar.TargetName Then Continue For
                                ' Builds a key from the window's target name and reduction
                                ' parameters. The broker then returns only the observations made
                                ' with those parameters.
                                Dim MyTargetStarDescriptor As New TargetStarDescriptor
                                With MyTargetStarDescriptor
                                    .TargetName = myListItem.ConnectedTargetStar.TargetName
                                    .StarAperture = myListItem.ConnectedTargetStar.StarAperture
                                    .Gap = myListItem.ConnectedTargetStar.Gap
                                    .Annulus = myListItem.ConnectedTargetStar.Annulus
                                    .FWHMfactor = myListItem.ConnectedTargetStar.FWHMfactor
                                End With
                                Dim mListOfObs As List(Of LightCurveBroker.BrokerItem) = New List(Of LightCurveBroker.BrokerItem)

                                'At that moment, connectedObsWin.ObsSets(0).obs only contains the considered target, ref stars, check stars and the associated
                                'light curve for the last Reduction Parameters (i.e. the current reduction parameters)
                                'so the subsequent lines of code only retrieve the obs for the current reduction parameters
                                'This assumes that the current reduction parameters are the same as those of the obs set with index=0 !
                                mListOfObs = mLCBroker.GetListOfObs(MyTargetStarDescriptor)

                                'only update the LC if its number of data points differs from the number of obs of the originating connected window
                                If myListItem.ObsSets(0).obs.Count = mListOfObs.Count Then Continue For
                                ' Redrawing happens only when the point count changed, so an
                                ' observation for other parameters leaves the window untouched.
                                myListItem.DrawLightCurve(mListOfObs)
                                ' Lets the window repaint before the next connected window is
                                ' drawn.
                                Application.DoEvents()
                            Next
                        End Using
                    End If
                Case PhotometryRecipient.DVBroker
                    ' Variable-discovery measurements are added under their own named mutex,
                    ' separate from the light curve one.
                    Using mMutex As New CrossProcessMutex("Phoranso_PhotometryForm_ProgressChangedDVBroker", -1)
                        Dim mMeas As PhotometricReduction.DiscoverVariables_Measurement = e.UserState
                        mDiscoverVariables.AddMeasurement(mMeas)
                    End Using
                ' This branch has two phases. A message with a path opens the viewer and loads the
                ' image before photometry. A later message with an empty path reloads that same
                ' stored path and overlays the stars the reducer found.
                Case PhotometryRecipient.FitsWindow 'used to update the fitsfilewindow for the currently processed image
                    Dim mData As FitsWindowProgressData = TryCast(e.UserState, FitsWindowProgressData)
                    If Not mData.MyString = "" Then
                        'first save the fitsfilepath for further use
                        mFitsFilePath = mData.MyString
                        ' The viewer is created on first use next to the window, or next to the
                        ' log window when that is visible. FitsViewer_FormClosing clears the field
                        ' so a later image opens a new viewer.
                        If IsNothing(mFitsViewer) Then
                            mFitsViewer = New FitsViewer
                            mFitsViewer.Initialize(True, False)
                            mFitsViewer.Top = 0
                            mFitsViewer.Left = Me.Left + Me.Width
                            If IsSomething(Logger) AndAlso Logger.LogFormVisible Then mFitsViewer.Left = Logger.LogForm.Left + Logger.LogForm.Width
                            AddHandler mFitsViewer.FormClosing, AddressOf FitsViewer_FormClosing
                            Dim Success As Boolean = mFitsViewer.LoadFitsImage(mFitsFilePath, mData.myPM, True, False)
                        Else
                            Dim Success As Boolean = mFitsViewer.LoadFitsImage(mFitsFilePath, mData.myPM, True, False)
                        End If
                    Else
                        ' The reducer sent with the message is the one that has just processed the
                        ' stored image. Its stars are drawn over the reloaded picture.
                        Dim mPhotometricReducer As PhotometricReduction = mData.MyPhotometricReducer

                        Dim Success As Boolean = mFitsViewer.LoadFitsImage(mFitsFilePath, mData.myPM, True, True)
                        mFitsViewer.DrawTargetRefCompCheckStars(mPhotometricReducer, mData.myPM)
                        mFitsViewer.Refresh()

                        ' Pauses for half a second after the overlay is drawn, before this handler
                        ' returns.
                        Wait(0.5, False)
                    End If
                ' Sent first thing by CalibrateSolvePhotometryImages, so Abort is enabled once the
                ' run has actually started.
                Case PhotometryRecipient.EnableAbortBtn
                    Abort_Btn.Enabled = True
                    Photometry_Btn.Enabled = False
            End Select
        Catch ex As Exception
        End Try
	End Sub

	''' <summary>
	''' Clearing the field makes the next FitsWindow message with a path create a fresh viewer.
	''' </summary>
	Private Sub FitsViewer_FormClosing(sender As Object, e As FormClosingEventArgs)
		mFitsViewer = Nothing
	End Sub

    ''' <summary>
    ''' Builds the worker's snapshot on the window's thread, so the worker reads plain values and
    ''' never the controls.
    ''' </summary>
    Private Sub PopulateWatchGlobals(ByRef mVarsToBePassedToBGW As VariablesToBePassedToPhotometryBGW)

        ' Current settings are saved first. The worker's PersistentMemory is then read back from
        ' that file, giving it its own object rather than the window's.
        PhotoRT.PM.WriteMemoryToFile(False)

        mVarsToBePassedToBGW.PM = New PersistentMemory()
        mVarsToBePassedToBGW.PM.PhoransoSettingsFile = PhotoRT.PM.PhoransoSettingsFile
        mVarsToBePassedToBGW.PM.ReadMemoryFromFile()
        ' These fields are copied after the read, so the worker's copy carries the live values
        ' whatever the settings file held for them.
        mVarsToBePassedToBGW.PM.MainLevel.PP32bitSolver = PhotoRT.PM.MainLevel.PP32bitSolver

        ' The worker gets its own IDCardsMemory, filled from the current dictionary.
        ' Photometry_Btn_Click then re-initialises the shared one after this copy is taken.
        mVarsToBePassedToBGW.IDCardsMemory = New IDCardsMemory(PhotoRT.IDCardsFolder, Logger)
        mVarsToBePassedToBGW.IDCardsMemory.DeepCopyUsingSerializer(PhotoRT.mIDCardsMemory.IDCardDict)
        mVarsToBePassedToBGW.ScienceFoldersTB = ScienceImagesFolder_TB.Text
        mVarsToBePassedToBGW.CalibGroupNameTB = CalibrateImages_CalibrationGroupName_TB.Text
        mVarsToBePassedToBGW.CalibratedImagesSubfolderTB = CalibratedFilesFolder_TB.Text
        mVarsToBePassedToBGW.MasterFilesSubfolderTB = MasterFilesFolder_TB.Text
        mVarsToBePassedToBGW.ReportsSubfolderTB = ReportsFolder_TB.Text
        mVarsToBePassedToBGW.DocumentsFolder = PhotoRT.DocumentsFolder
        mVarsToBePassedToBGW.TempDocumentsFolder = PhotoRT.TempDocumentsFolder
        mVarsToBePassedToBGW.LiveModeCB = LiveMode_CB.Checked
        mVarsToBePassedToBGW.ShowFitsWindowCB = ShowFitsImage_CB.Checked
        ' Live mode wait duration in minutes, compared with the idle time in the live loop of
        ' CalibrateSolvePhotometryImages.
        mVarsToBePassedToBGW.LiveModeWaitDurationUD = PhotoRT.PM.MainLevel.WaitDuration
        mVarsToBePassedToBGW.CleanMemoryCB = CleanMemory_CB.Checked
        mVarsToBePassedToBGW.SkipSolvingCB = PhotoRT.PM.MainLevel.SkipSolving
        mVarsToBePassedToBGW.CalibrateScienceImagesCB = CalibrateImages_CB.Checked
        mVarsToBePassedToBGW.CalibrationMethod = PhotoRT.PM.Calibration.CalibrationMethod
        mVarsToBePassedToBGW.CustomCalibrationMethod = PhotoRT.PM.Calibration.CustomCalibrationMethod
        mVarsToBePassedToBGW.LogErrorsOnlyCB = LogErrorsOnly_CB.Checked
        mVarsToBePassedToBGW.BatchMode = PhotoRT.BatchMode
        ' Captures the mode that the click handler set to MultiFile just before calling this
        ' method.
        mVarsToBePassedToBGW.PhotometryMode = PhotoRT.PhotometryMode
        mVarsToBePassedToBGW.PM.MainLevel.RunsOnMac = PhotoRT.PM.MainLevel.RunsOnMac
        mVarsToBePassedToBGW.PM.MainLevel.WcslibSupported = PhotoRT.PM.MainLevel.WcslibSupported
    End Sub

	''' <summary>
	''' Checks the inputs, locks the controls, snapshots the settings and starts a new worker. Each
	''' failed check only writes a status message and leaves the controls untouched.
	''' </summary>
	Private Sub Photometry_Btn_Click(sender As Object, e As EventArgs) Handles Photometry_Btn.Click
		Try
			If ScienceImagesFolder_TB.Text = "" Then
                PhotoRT.WriteStatus(Me, "You have to select a folder with Science images before pressing the Photometry button", False, 1)
                Exit Sub
            End If
            If Not My.Computer.FileSystem.DirectoryExists(ScienceImagesFolder_TB.Text) Then
                PhotoRT.WriteStatus(Me, "Folder " & ScienceImagesFolder_TB.Text & " does not exist", False, 1)
                Exit Sub
            End If
            ' The three calibration checks apply only when calibration is ticked. The non-empty
            ' calibrated subfolder name is also what the watcher handler relies on when it filters
            ' paths by that name.
            If CalibrateImages_CB.Checked AndAlso CalibrateImages_CalibrationGroupName_TB.Text.Trim = "" Then ' if the Calibration Group Name is empty
                PhotoRT.WriteStatus(Me, "You first have to select a valid Calibration group", False, 1)
                Exit Sub
            End If
            If CalibrateImages_CB.Checked AndAlso CalibratedFilesFolder_TB.Text.Trim = "" Then ' if the Calibrated images Folder Name is empty
                PhotoRT.WriteStatus(Me, "You first have to enter a name for the Calibrated files subfolder", False, 1)
                Exit Sub
            End If
            If CalibrateImages_CB.Checked AndAlso MasterFilesFolder_TB.Text.Trim = "" Then ' if the Master images Folder Name is empty
                PhotoRT.WriteStatus(Me, "You first have to enter a name for the Master files subfolder", False, 1)
                Exit Sub
            End If

            'If the user selects the Calibrated files subfolder as the science images folder, then revert back to its parent directory
            If Not CalibratedFilesFolder_TB.Text = "" AndAlso ScienceImagesFolder_TB.Text.EndsWith(CalibratedFilesFolder_TB.Text) Then
                ' If so, always go back one folder level
                ScienceImagesFolder_TB.Text = Directory.GetParent(ScienceImagesFolder_TB.Text).FullName
            End If

            ' A single space clears the previous status text.
            PhotoRT.WriteStatus(Me, " ", False, 1)

            Abort_Btn.Enabled = True
            ShowLightCurves_Btn.Enabled = True
            Options_GB.Enabled = False
            LogFile_Btn.Enabled = True
            ' -1 resets the last used FWHM-based aperture before the new run.
            PhotoRT.PM.MainLevel.LastUsedFWHMbasediApertureValue = -1
            Photometry_Btn.Enabled = False
            OutputResults_GB.Enabled = False
            ShowLightCurves_Btn.Select()
            CreateReports_Btn.Enabled = False
            Aborted = False
            InputSet_GB.Enabled = False

            ' Resets the timing that produces the median seconds per image used for the
            ' remaining-time estimate.
            TimeKeeper.Photometry_Init()
			If IsNothing(Logger) Then Logger = New Logger
			' The log file is written inside the science images folder.
			Logger.Init(ScienceImagesFolder_TB.Text & LogFileName("\PhoransoPhotometryLog_"), Me, False)
            '######################################################################
            Dim mVarsToBePassedToBGW As VariablesToBePassedToPhotometryBGW = New VariablesToBePassedToPhotometryBGW
            ' Both branches end with a new worker. The second branch first cancels, waits for and
            ' disposes a leftover one. The mode is set to MultiFile before the snapshot so the
            ' worker sees it.
            If IsNothing(mPhotometryBGW) Then
                PhotoRT.PhotometryMode = FitsFile.ePhotometryMode.MultiFile
                PopulateWatchGlobals(mVarsToBePassedToBGW)
                mPhotometryBGW = New BackgroundWorker
                mPhotometryBGW.WorkerSupportsCancellation = True
                mPhotometryBGW.WorkerReportsProgress = True
            Else
                mPhotometryBGW.CancelAsync()
                Try
                    Do While mPhotometryBGW.IsBusy
                    Loop
                    mPhotometryBGW.Dispose()
                Catch ex As Exception
                End Try
                mPhotometryBGW = Nothing
                PhotoRT.PhotometryMode = FitsFile.ePhotometryMode.MultiFile
                PopulateWatchGlobals(mVarsToBePassedToBGW)
                mPhotometryBGW = New BackgroundWorker
                mPhotometryBGW.WorkerSupportsCancellation = True
                mPhotometryBGW.WorkerReportsProgress = True
            End If
            '######################################################################
            PhotoRT.mIDCardsMemory.InitializeIDCardsMemory()
            ' The snapshot becomes e.Argument in PhotometryBGW_DoWork.
            mPhotometryBGW.RunWorkerAsync(mVarsToBePassedToBGW)
		Catch ex As Exception
			' On failure the cursor, the single-file mode and the controls are restored.
            RestoreAfterRun()
            PhotoRT.WriteStatus(Me, "Photometry could not be started: " & ex.Message, False, 1)
        End Try
	End Sub

	''' <summary>
	''' Shows the wait cursor and returns PhotometryFolder's result. Any exception becomes False,
	''' and RunWorkerCompleted still restores the window.
	''' </summary>
	Private Function RunPhotometryOnAllFolders(BGWorker As BackgroundWorker, e As DoWorkEventArgs) As Boolean
		Try
			WaitCursor(True)
			Dim Success As Boolean = PhotometryFolder(BGWorker, e)
			RunPhotometryOnAllFolders = Success

		Catch ex As Exception
			Return False

		End Try
	End Function

    ''' <summary>
    ''' Runs the whole science folder in one call. When the user aborted, it sets e.Cancel so the
    ''' worker's completion reports a cancelled run.
    ''' </summary>
    Public Function PhotometryFolder(BGWorker As System.ComponentModel.BackgroundWorker, e As System.ComponentModel.DoWorkEventArgs) As Boolean
        Dim AbortedByUser As Boolean
        Dim ScienceFolder As String
		mGlobalVars = CType(e.Argument, VariablesToBePassedToPhotometryBGW)

		ScienceFolder = mGlobalVars.ScienceFoldersTB
        Try
            If Not CalibrateSolvePhotometryImages(ScienceFolder, mGlobalVars, AbortedByUser, False, False) Then
                If AbortedByUser Then e.Cancel = True
                WaitCursor(False)
                Return False
            End If
        Catch ex As Exception
            ' An unexpected error is logged and the run ends with False.
            Logger.Log(Logger.LogType.ErrorM, "Unexpected error in PhotometryFolder: " & ex.Message, Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Calibrates (when set) and runs photometry on every science image under ScienceFolder, one
    ''' subfolder at a time, then watches the folder for new images in live mode. Runs on the
    ''' photometry worker, or directly from the command line, where no worker exists and the
    ''' reports are written at the end.
    ''' </summary>
    Public Function CalibrateSolvePhotometryImages(ScienceFolder As String, pGlobalVars As VariablesToBePassedToPhotometryBGW, ByRef AbortedByUser As Boolean, Verbose As Boolean, ErrorsOnly As Boolean) As Boolean
        ' Shared state for the run is reset here. The light curve broker is kept across runs and
        ' only created when missing.
        Try
            mGlobalVars = pGlobalVars
            mListOfSuccessfullyProcessedImages = New List(Of ImageDescriptor)
            mListOfFailedImages = New List(Of ImageDescriptor)
            FSWatcherFileList = New List(Of String)
            FSWatcherProcessedFilesList = New List(Of String)
            If IsNothing(mLCBroker) Then mLCBroker = New LightCurveBroker
            ReportGenerator.Init(Logger)
            PhotometricReducer = New PhotometricReduction(Logger)
            ' The reducer gets the worker so it can send its own progress messages. On the command
            ' line this field may be empty.
            PhotometricReducer.PhotometryBGW = mPhotometryBGW
            PhotometricReducer.ReportGenerator = ReportGenerator
            PhotometricReducer.BatchMode = mGlobalVars.BatchMode
            PhotometryBgwReportProgress(PhotometryRecipient.EnableAbortBtn, "")

            ' When calibrating, every subfolder gets its calibrated and master folders, and all
            ' raw images are calibrated before any photometry starts.
            If mGlobalVars.CalibrateScienceImagesCB Then
                CreateSubFolders(ScienceFolder, mGlobalVars)
                PhotometryBgwReportProgress(PhotometryRecipient.Status_TB, "Calibrating science images...")
                CalibrateScienceImages(ScienceFolder, Verbose)
            End If

            Dim SubFolders As List(Of String) = GetSubFoldersWithScienceImages(ScienceFolder, mGlobalVars)
            Dim NbrOK, NbrFailed As Integer
            ' Counts the .fit, .fits and .fts files directly inside each science subfolder, in any
            ' letter case. This count seeds the remaining-images counter.
            Dim NbrToDo As Integer = CountFilesWithExtensions(SubFolders, {".fit", ".fits", ".fts"})
            For Each SubFolder In SubFolders
                ' Photometry and the reporting memory use the calibrated subfolder when
                ' calibrating, otherwise the subfolder itself. For example, "D:\N\A" with
                ' "Calibrated" gives "D:\N\A\Calibrated".
                CalibSubFolderName = If(mGlobalVars.CalibrateScienceImagesCB, SubFolder & "\" & mGlobalVars.CalibratedImagesSubfolderTB, SubFolder)
                LastProcessedSubFolder = SubFolder
                ' The report generator is re-initialised per subfolder, so each subfolder's
                ' reporting memory holds only its own images and is written when the subfolder
                ' ends.
                ReportGenerator.Init(Logger)
                PhotometryBgwReportProgress(PhotometryRecipient.Status_TB, "Photometry of folder " & SubFolder)
                For Each ScienceFile In CalibrationBase.GetFitsFilesInFolder(SubFolder)
                    ' The abort check comes before each image, so an abort stops between images
                    ' and leaves the current subfolder's reporting memory to RunWorkerCompleted.
                    If UserAbortedPhotometry() Then AbortedByUser = True : Return False
                    ' When calibrating, the raw file name is mapped to its calibrated counterpart,
                    ' and photometry runs on that.
                    Dim FileName As String = If(mGlobalVars.CalibrateScienceImagesCB, ScienceImageNameToCalibratedImageName(ScienceFile, mGlobalVars.CalibratedImagesSubfolderTB), ScienceFile)
                    PhotometryOnImage(FileName, NbrOK, NbrFailed, NbrToDo, Verbose, ErrorsOnly)
                Next
                ReportGenerator.WriteReportingMemoryToFile(CalibSubFolderName, mGlobalVars.PM, Not mGlobalVars.CalibrateScienceImagesCB)
            Next

            ' Live mode keeps watching the whole tree after the existing images are done. New fits
            ' files are queued by OnFSWatcherFileCreated.
            If mGlobalVars.LiveModeCB Then
                PhotometryBgwReportProgress(PhotometryRecipient.Status_TB, "Waiting for new images in " & ScienceFolder)
                mFSWatcher.Path = ScienceFolder
                mFSWatcher.IncludeSubdirectories = True
                AddHandler mFSWatcher.Created, AddressOf OnFSWatcherFileCreated
                mFSWatcher.EnableRaisingEvents = True
                Dim LastImageTime As DateTime = Now
                ' With a stop time set, the loop ends once that time has passed. Otherwise it ends
                ' after the set number of idle minutes. For example, with 10 minutes and a last
                ' image at 22:00, it stops at the first check after 22:10.
                Do Until If(mGlobalVars.PM.MainLevel.LiveModeStopTimeChecked, Now > mGlobalVars.PM.MainLevel.LiveModeStopDateTime, (Now - LastImageTime).TotalMinutes > mGlobalVars.LiveModeWaitDurationUD)
                    ' An abort leaves the loop but still lets the watcher be shut down and the
                    ' current reporting memory be written.
                    If UserAbortedPhotometry() Then AbortedByUser = True : Exit Do
                    ' With an empty queue the loop polls every 2 seconds. The idle time keeps
                    ' growing because LastImageTime is only updated when a file is taken.
                    If FSWatcherFileList.Count = 0 Then
                        Wait(2, True)
                        Continue Do
                    End If
                    ' The image may still be being written when the watcher reports it.
                    Wait(2, True)
                    ' Files are handled first in, first out. Recording the path as processed stops
                    ' a later Created event for the same path from queuing it again.
                    Dim ScienceFile As String = FSWatcherFileList(0)
                    FSWatcherFileList.RemoveAt(0)
                    FSWatcherProcessedFilesList.Add(ScienceFile)
                    LastImageTime = Now
                    Dim SubFolder As String = ExtractPathFromFileName(ScienceFile)
                    ' The file's own subfolder is prepared and calibrated, and the photometry then
                    ' runs on the calibrated copy of the new image.
                    If mGlobalVars.CalibrateScienceImagesCB Then
                        CreateSubFolders(SubFolder, mGlobalVars)
                        CalibrateScienceImages(SubFolder, Verbose)
                        ScienceFile = ScienceImageNameToCalibratedImageName(ScienceFile, mGlobalVars.CalibratedImagesSubfolderTB)
                    End If
                    ' When a new image belongs to another folder, the previous folder's reporting
                    ' memory is written and a fresh one is started. IsSomething skips the write
                    ' when no folder has been set yet.
                    If CalibSubFolderName <> ExtractPathFromFileName(ScienceFile) Then
                        If IsSomething(CalibSubFolderName) Then ReportGenerator.WriteReportingMemoryToFile(CalibSubFolderName, mGlobalVars.PM, Not mGlobalVars.CalibrateScienceImagesCB)
                        CalibSubFolderName = ExtractPathFromFileName(ScienceFile)
                        LastProcessedSubFolder = SubFolder
                        ReportGenerator.Init(Logger)
                    End If
                    PhotometryOnImage(ScienceFile, NbrOK, NbrFailed, NbrToDo, Verbose, ErrorsOnly)
                Loop
                ' The watcher is stopped and its handler removed so a later live run does not add
                ' the handler twice.
                mFSWatcher.EnableRaisingEvents = False
                RemoveHandler mFSWatcher.Created, AddressOf OnFSWatcherFileCreated
                ReportGenerator.WriteReportingMemoryToFile(CalibSubFolderName, mGlobalVars.PM, Not mGlobalVars.CalibrateScienceImagesCB)
                If AbortedByUser Then Return False
            End If

            ' This exact text is what enables Create Reports in ProgressChanged.
            PhotometryBgwReportProgress(PhotometryRecipient.Status_TB, "Photometry finished")
            Logger.Log(Logger.LogType.ProgressM, "Photometry finished: " & NbrOK & " images succeeded, " & NbrFailed & " failed", Nothing)
            If Verbose Then PrintMessageToStdOut("Photometry finished: " & NbrOK & " images succeeded, " & NbrFailed & " failed")

            ' The live run and the command line end with the reports; a static run leaves them to
            ' the Create Reports button.
            If mGlobalVars.LiveModeCB OrElse mGlobalVars.BatchMode Then
                Dim mReportsVars As New VariablesToBePassedToCreateReportsBGW
                mReportsVars.FoldersTB = LastProcessedSubFolder
                mReportsVars.ReportsSubfolderTB = mGlobalVars.ReportsSubfolderTB
                mReportsVars.PM = mGlobalVars.PM
                mReportsVars.BatchMode = mGlobalVars.BatchMode
                mReportsVars.CleanMemory = mGlobalVars.CleanMemoryCB
                ' In batch mode no window thread is available, so reports are created right here
                ' on the current thread. A fresh worker is passed only as the progress channel for
                ' CreateReports.
                If mGlobalVars.BatchMode Then
                    mReportsVars.TrialMode = PhotoRT.TM
                    mCreateReportsBGW = New BackgroundWorker
                    mCreateReportsBGW.WorkerReportsProgress = True
                    CreateReports(mCreateReportsBGW, New DoWorkEventArgs(mReportsVars))
                Else
                    ' Otherwise the window's thread starts the reports worker through the
                    ' GenerateReports branch of ProgressChanged.
                    PhotometryBgwReportProgress(PhotometryRecipient.GenerateReports, mReportsVars)
                End If
            End If
            Return True
        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "Unexpected error in CalibrateSolvePhotometryImages: " & ex.Message, Nothing)
            If Verbose Then PrintMessageToStdOut("ERROR: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' There are three abort sources: the form's Aborted flag, the reducer's flag set from an
    ''' "Aborted by user" status, and a cancellation request on the worker. The IsSomething guard
    ''' lets the command line, which has no worker, use this too.
    ''' </summary>
    Private Function UserAbortedPhotometry() As Boolean
        Return Aborted OrElse PhotometricReducer.UserAborted OrElse (IsSomething(mPhotometryBGW) AndAlso mPhotometryBGW.CancellationPending)
    End Function

    ''' <summary>
    ''' Calibrates the not yet calibrated science images under Folder with the photometry run's
    ''' calibration group; the photometry solves the calibrated images itself.
    ''' </summary>
    Private Sub CalibrateScienceImages(Folder As String, Verbose As Boolean)
        ' Copies the run's calibration settings into the calibration form's variables type, so
        ' ImageCalibration can be driven without that form.
        Dim CalibrateVariables As New CalibrateFilesForm.VariablesToBePassedToBGW
        CalibrateVariables.RawImagesFolderTBText = Folder
        CalibrateVariables.CalibratedFilesFolderName = mGlobalVars.CalibratedImagesSubfolderTB
        CalibrateVariables.MasterFilesFolderName = mGlobalVars.MasterFilesSubfolderTB
        CalibrateVariables.CalibrationGroupName = mGlobalVars.CalibGroupNameTB
        CalibrateVariables.CalibrationGroupFolder = mGlobalVars.DocumentsFolder & "\CalibrationGroups"
        CalibrateVariables.PM = mGlobalVars.PM
        CalibrateVariables.CalibrationMethod = mGlobalVars.CalibrationMethod
        CalibrateVariables.CustomCalibrationMethod = mGlobalVars.CustomCalibrationMethod
        CalibrateVariables.TempDocumentsFolder = mGlobalVars.TempDocumentsFolder
        CalibrateVariables.BatchMode = mGlobalVars.BatchMode
        CalibrateVariables.PhotometryMode = mGlobalVars.PhotometryMode
        ' A new calibrator is built for each folder. No worker is passed, so calibration runs on
        ' the calling thread and finishes before photometry continues.
        ImageCalibrator = New ImageCalibration(Folder, Logger)
        ImageCalibrator.CalibratedFilesFolderName = CalibrateVariables.CalibratedFilesFolderName
        ImageCalibrator.MasterFilesFolderName = CalibrateVariables.MasterFilesFolderName
        ImageCalibrator.ParentCalibrateFilesForm = CalibrateVariables.ParentCalibrateFilesForm
        ImageCalibrator.CalibrateImages(Nothing, Nothing, False, CalibrateVariables, Verbose)
    End Sub

    ''' <summary>
    ''' Runs photometry on one image unless the reporting memory already settles it, and reports
    ''' the outcome and the running counts.
    ''' </summary>
    Private Sub PhotometryOnImage(FileName As String, ByRef NbrOK As Integer, ByRef NbrFailed As Integer, ByRef NbrToDo As Integer, Verbose As Boolean, ErrorsOnly As Boolean)
        ' The short name is used only in messages. The full path is used for the memory lookup and
        ' the photometry.
        Dim ShortFileName As String = ExtractFileNameFromPath(FileName)
        Dim PhotometrySucceeded As Boolean
        Dim MyMessage As String
        ' Report lines keep the full path of the image, so the memory is searched with it.
        If SolvedFileHasPhotometry(FileName, FileName, CalibSubFolderName, mGlobalVars, PhotometrySucceeded) Then
            MyMessage = ShortFileName & ": photometry " & If(PhotometrySucceeded, "succeeded", "failed") & " (from memory)"
        Else
            ' Only real photometry is timed, so the median behind the remaining-time estimate
            ' ignores images answered from memory.
            TimeKeeper.Photometry_Start()
            ' First phase of the viewer update: load the image before its photometry.
            If mGlobalVars.ShowFitsWindowCB Then PhotometryBgwReportProgress(PhotometryRecipient.FitsWindow, New FitsWindowProgressData With {.MyString = FileName, .myPM = mGlobalVars.PM})
            PhotometrySucceeded = PhotometricReducer.FindTargetStarsAndPerformPhotometry(FileName, mGlobalVars, mGlobalVars.BatchMode)
            TimeKeeper.Photometry_Stop()
            ' A failed image is marked for the report generator.
            If Not PhotometrySucceeded Then ReportGeneratorMarkFailedImage(FileName)
            ' Second phase: an empty path tells ProgressChanged to redraw the stored image with
            ' the reducer's stars.
            If PhotometrySucceeded AndAlso mGlobalVars.ShowFitsWindowCB Then PhotometryBgwReportProgress(PhotometryRecipient.FitsWindow, New FitsWindowProgressData With {.MyString = "", .myPM = mGlobalVars.PM, .MyPhotometricReducer = PhotometricReducer})
            MyMessage = ShortFileName & ": photometry " & If(PhotometrySucceeded, "succeeded", "failed")
        End If
        If PhotometrySucceeded Then NbrOK += 1 Else NbrFailed += 1
        ' The remaining count never goes below zero. In live mode, images beyond the initial count
        ' leave it at 0. For example, 2 OK, 1 failed and 5 to do become 3, 1 and 4 after a
        ' success.
        If NbrToDo > 0 Then NbrToDo -= 1
        Logger.Log(If(PhotometrySucceeded, Logger.LogType.ProgressM, Logger.LogType.ErrorM), MyMessage, Nothing)
        ' On the console, a failure is always printed when verbose, and a success only when
        ' ErrorsOnly is off.
        If Verbose AndAlso Not (ErrorsOnly AndAlso PhotometrySucceeded) Then PrintMessageToStdOut(MyMessage)
        PhotometryBgwReportProgress(PhotometryRecipient.Status_TB, MyMessage)
        PhotometryBgwReportProgress(PhotometryRecipient.Progress_GB, New NbrImagesProcessed(NbrOK, NbrFailed, NbrToDo))
    End Sub

	''' <summary>
	''' Creates the calibrated and master subfolders in every subfolder that holds fits images. Both
	''' callers run it only when calibration is ticked, so its last argument is always False there.
	''' </summary>
	Private Sub CreateSubFolders(FolderName As String, mGlobalVars As VariablesToBePassedToPhotometryBGW)
		Dim ListOfSubFolders As New List(Of String)
		Dim FoundAtLeastOneFitsFile As Boolean = False
        ListOfSubFolders = GetSubFoldersWithFitsImages(FolderName)
        For Each SubFolder As String In ListOfSubFolders
            Dim CalibImagesSubfolder, MasterFilesSubfolder As String
            PhotometryBase.CreateCalibratedImagesAndMasterImagesSubfolders(SubFolder, mGlobalVars.CalibratedImagesSubfolderTB, mGlobalVars.MasterFilesSubfolderTB, CalibImagesSubfolder, MasterFilesSubfolder, True, Not mGlobalVars.CalibrateScienceImagesCB)
        Next
    End Sub


	''' <summary>
	''' Returns True unless the current folder is the last in the list. The comparison is exact,
	''' including case. An empty list or a missing folder throws inside and gives False.
	''' </summary>
	Private Function LiveMode_MoreSubFoldersToProcess(SubFoldersList As List(Of String), CurrentFolder As String) As Boolean
		Try
            Return Not CurrentFolder.Equals(SubFoldersList.Last)
        Catch ex As Exception
            Return False
        End Try
    End Function

	''' <summary>
	''' Returns Nothing on any error. The following file count then fails, and the caller's Catch
	''' ends the run with False.
	''' </summary>
	Private Function GetSubFoldersWithScienceImages(FolderName As String, mGlobalVars As VariablesToBePassedToPhotometryBGW) As List(Of String)
		'Returns the subfolders with fits files and not containing calibrated fits files, master files, memory files, document files or folders with no fits files. Only used for Science folders
		Dim TempList, ListOfSubFolders As List(Of String)
		Try
            TempList = New List(Of String)
			' All descendants are listed recursively, and the root is appended after them, so its
			' own images are processed last.
			ListOfSubFolders = New List(Of String)(Directory.EnumerateDirectories(FolderName, "*", SearchOption.AllDirectories))
            'add the main directory itself
            ListOfSubFolders.Add(FolderName)

            For Each SubFolder As String In ListOfSubFolders
                ' Folders are filtered by their last path part only. For example,
                ' "D:\N\A\Calibrated" is skipped when the calibrated subfolder name is
                ' "Calibrated". Under Option Compare Text, "memory" also matches "Memory".
                Dim SubFolderName As String = GetEndFolder(SubFolder) ' getendsubfolder only returns the lowermost folder in the pathstring
                If SubFolderName = mGlobalVars.CalibratedImagesSubfolderTB Then Continue For ' skip calibrated images folder
                If SubFolderName = mGlobalVars.ReportsSubfolderTB Then Continue For ' skip reports folder
                If SubFolderName = mGlobalVars.MasterFilesSubfolderTB Then Continue For ' skip master files folder
                If SubFolderName = "Memory" Then Continue For ' skip Memory files folder
                If Not ContainsFitsFiles(SubFolder) Then Continue For ' skip folders with no fits files
                TempList.Add(SubFolder)
            Next
            Return TempList
        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "Unexpected error in GetSubFoldersWithCalibratedImages: " & ex.Message, Nothing)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Only files directly in each folder are counted. The extension test ignores case, so "a.FIT"
    ''' counts and "a.fz" does not.
    ''' </summary>
    Private Function CountFilesWithExtensions(ByVal folderPaths As List(Of String), ByVal extensions As String()) As Integer
        Dim count As Integer = 0
        For Each folderPath In folderPaths
            ' Obtenir tous les fichiers avec les extensions spécifiées dans le dossier
            Dim files As String() = Directory.GetFiles(folderPath, "*.*", SearchOption.TopDirectoryOnly) _
                                         .Where(Function(file) extensions.Contains(Path.GetExtension(file), StringComparer.OrdinalIgnoreCase)) _
                                         .ToArray()
            ' Ajouter le nombre de fichiers trouvés à la somme totale
            count += files.Length
        Next
        Return count
    End Function

    ''' <summary>
    ''' Lets the command line set the shared variables before it calls
    ''' CalibrateSolvePhotometryImages directly.
    ''' </summary>
    Sub CommandLineInterpreter_SetGlobalVars(GlobalVars As VariablesToBePassedToPhotometryBGW)
        mGlobalVars = GlobalVars
    End Sub

	''' <summary>
	''' Called by the watcher for each created file. It only queues the path; the live loop in
	''' CalibrateSolvePhotometryImages does the processing.
	''' </summary>
	Private Sub OnFSWatcherFileCreated(sender As Object, e As System.IO.FileSystemEventArgs)
		Dim fileName As String = e.FullPath

        If Not IsFitsFile(fileName) Then
            Return
        End If

        ' in calibration mode, files located in the calibrated images subfolder are ignored
        If mGlobalVars.CalibrateScienceImagesCB AndAlso fileName.Contains(mGlobalVars.CalibratedImagesSubfolderTB) Then
            Return
        End If

        Dim parent = Directory.GetParent(fileName)
        ' Files whose parent folder is named Memory are never queued. The test ignores case and is
        ' skipped when there is no parent.
        If String.Equals(parent?.Name, "Memory", StringComparison.OrdinalIgnoreCase) Then
            Return
        End If

        ' The empty-name guard matters because every string contains the empty string. Without it,
        ' an empty master name would reject every file.
        If Not String.IsNullOrEmpty(mGlobalVars.MasterFilesSubfolderTB) AndAlso fileName.Contains(mGlobalVars.MasterFilesSubfolderTB) Then
            Return
        End If

        ' Paths already processed are ignored. Paths still waiting in the queue are not checked.
        If FSWatcherProcessedFilesList.Contains(fileName) Then
            Return
        End If

        FSWatcherFileList.Add(e.FullPath)
    End Sub

    ''' <summary>
    ''' Treats an image as solved when its folder's Memory subfolder holds a same-named .exs2 or
    ''' .exs file and a .wcs file. For example, "D:\N\Cal\img1.fit" needs
    ''' "D:\N\Cal\Memory\img1.exs2" or "img1.exs", plus "img1.wcs".
    ''' </summary>
    Private Function CalibratedFileSolved(ScienceFileName As String) As Boolean
        Try
            Dim ScienceFilePath As String = ExtractPathFromFileName(ScienceFileName)
            Dim MemoryFilesSubFolder As String = ScienceFilePath & "\Memory"
            Dim OutputStarListFileName As String = RemoveFileExtension(ExtractFileNameFromPath(ScienceFileName))
            Dim PpFileExists As Boolean = My.Computer.FileSystem.FileExists(MemoryFilesSubFolder & "\" & OutputStarListFileName & ".exs2") OrElse My.Computer.FileSystem.FileExists(MemoryFilesSubFolder & "\" & OutputStarListFileName & ".exs")
            Return PpFileExists AndAlso My.Computer.FileSystem.FileExists(MemoryFilesSubFolder & "\" & OutputStarListFileName & ".wcs")
        Catch
            ' Any error while building the paths or checking the files counts as not solved.
            Return False
        End Try
    End Function


End Class
