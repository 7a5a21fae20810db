' Holds the photometry form's data carriers, the equality comparers for image and target-star
' descriptors, and the form's button and option handlers. A light curve is shown by reusing an
' open window for the same target star or by building a new window and form pair, listing it,
' titling it and drawing it from the broker's observations. Abort cancels both background workers,
' ends helper processes started under this process, waits for the workers to stop and then
' restores the controls and flushes the log and reporting memory. Most option handlers copy a
' control's value into PhotoRT.PM and persist it with WriteMemoryToFile, and some of them skip
' that while FormIsLoading is set. Option Compare Text makes every string "=" here
' case-insensitive, and the comparers' hashes are built to agree with that.
Option Compare Text

Imports System.Windows.Forms.DataVisualization.Charting
Imports Microsoft.WindowsAPICodePack.Dialogs
Imports Microsoft.WindowsAPICodePack.Shell

Partial Public Class PhotometryForm
    Inherits Form


#Region "        Variables to be passed to the Background Worker"
    ''' <summary>
    ''' Carries the folder names, option flags, photometry and calibration modes and the shared
    ''' memory objects as one object, since a BackgroundWorker takes a single argument. The field
    ''' names mirror the form controls whose values they hold.
    ''' </summary>
    Public Class VariablesToBePassedToPhotometryBGW
        Public ScienceFoldersTB As String
        Public CalibGroupNameTB As String
        Public CalibratedImagesSubfolderTB As String
        Public MasterFilesSubfolderTB As String
        Public ReportsSubfolderTB As String
        Public DocumentsFolder As String
        Public TempDocumentsFolder As String
        Public LiveModeCB As Boolean
        Public CleanMemoryCB As Boolean
        Public SkipSolvingCB As Boolean
        Public CalibrateScienceImagesCB As Boolean
        Public LogErrorsOnlyCB As Boolean
        Public ShowFitsWindowCB As Boolean
        Public BatchMode As Boolean
        Public PhotometryMode As FitsFile.ePhotometryMode
        Public CalibrationMethod As PersistentMemory.eCalibrationMethod
        Public CustomCalibrationMethod As PersistentMemory.eCustomCalibrationMethod
        Public LiveModeWaitDurationUD As Integer
        Public PM As PersistentMemory
        Public IDCardsMemory As IDCardsMemory
    End Class


    ''' <summary>
    ''' Groups the persistent memory, a photometric reducer and a text into one object so the three
    ''' can travel together as a single value.
    ''' </summary>
    Public Class FitsWindowProgressData
        Public Property myPM As PersistentMemory
        Public Property MyPhotometricReducer As PhotometricReduction
        Public Property MyString As String
    End Class

    ''' <summary>
    ''' Tallies successes, failures and images still queued. The constructor sets all three at once,
    ''' so a caller builds a new instance for each update instead of changing one shared instance.
    ''' </summary>
    Private Class NbrImagesProcessed
        Public NbrImagesSuccessfullyProcessed As Integer
        Public NbrImagesFailed As Integer
        Public NbrImagesToBeProcessed As Integer

        Public Sub New(SuccessfullProcessed As Integer, Failed As Integer, ToBeProcessed As Integer)
            NbrImagesSuccessfullyProcessed = SuccessfullProcessed
            NbrImagesFailed = Failed
            NbrImagesToBeProcessed = ToBeProcessed
        End Sub
    End Class

    ''' <summary>
    ''' Identifies one measurement setup for an image: the file path plus the aperture, FWHM factor,
    ''' gap and annulus used.
    ''' </summary>
    Public Class ImageDescriptor
        Public Property ImagePath As String
        Public Property StarAperture As Double
        Public Property FWHMfactor As Double
        Public Property Gap As Double
        Public Property Annulus As Double
    End Class

    ''' <summary>
    ''' Lets hashed collections treat two descriptors as one when the path matches
    ''' case-insensitively and all four numbers are equal.
    ''' </summary>
    Public Class ImageDescriptorComparer
        Implements IEqualityComparer(Of ImageDescriptor)

        Public Overloads Function Equals(x As ImageDescriptor, y As ImageDescriptor) As Boolean Implements IEqualityComparer(Of ImageDescriptor).Equals
            ' ImagePath is compared case-insensitively under Option Compare Text, so "a.fit" and
            ' "A.FIT" match. The Doubles use exact equality, so 2.5 and 2.5000001 count as
            ' different descriptors.
            Return x.ImagePath = y.ImagePath AndAlso x.StarAperture = y.StarAperture AndAlso x.Gap = y.Gap AndAlso x.Annulus = y.Annulus AndAlso x.FWHMfactor = y.FWHMfactor
        End Function

        Public Overloads Function GetHashCode(obj As ImageDescriptor) As Integer Implements IEqualityComparer(Of ImageDescriptor).GetHashCode
            ' The hash is built from the same five fields as Equals, the path hashed with the
            ' culture and options Option Compare Text compares it with, so descriptors equal in
            ' every field share a hash. Joining the values without separators can make different
            ' descriptors collide, which only costs a bucket because Equals decides.
            Return TextCompareHash(obj.ImagePath) Xor (obj.StarAperture.ToString & obj.Gap.ToString & obj.Annulus.ToString & obj.FWHMfactor.ToString).GetHashCode
        End Function
    End Class

    ''' <summary>
    ''' Bundles the folder, reports subfolder, memory, mode flags and reporting engine into one
    ''' object so they can travel together as a single value.
    ''' </summary>
    Public Class VariablesToBePassedToCreateReportsBGW
        Public FoldersTB As String
        Public ReportsSubfolderTB As String
        Public PM As PersistentMemory
        Public BatchMode As Boolean
        Public TrialMode As Boolean
        Public CleanMemory As Boolean
        Public RepEngine As ReportingEngine
    End Class

    ''' <summary>
    ''' Treats two report lines as duplicates when they share the mid-exposure Julian date and the
    ''' filter.
    ''' </summary>
    Public Class ReportLineComparer
        Implements IEqualityComparer(Of ReportingEngine.ReportLineInfo)

        Private Function Equals1(x As ReportingEngine.ReportLineInfo, y As ReportingEngine.ReportLineInfo) As Boolean Implements IEqualityComparer(Of ReportingEngine.ReportLineInfo).Equals
            Return x.JDMidExp = y.JDMidExp AndAlso x.Filter = y.Filter
        End Function

        Public Overloads Function GetHashCode(obj As ReportingEngine.ReportLineInfo) As Integer Implements IEqualityComparer(Of ReportingEngine.ReportLineInfo).GetHashCode
            ' The hash depends only on JDMidExp, so two lines that Equals calls equal share a
            ' JDMidExp, take the same branch and get the same hash.
            Return If(obj.JDMidExp = 0, CInt(0 = obj.JDMidExp.GetHashCode), 0)
        End Function
    End Class

    ''' <summary>
    ''' Same setup as ImageDescriptor but keyed on the target's name. It gives one light curve per
    ''' target and aperture setting.
    ''' </summary>
    Public Class TargetStarDescriptor
        Public Property TargetName As String
        Public Property StarAperture As Double
        Public Property FWHMfactor As Double
        Public Property Gap As Double
        Public Property Annulus As Double
    End Class

    ''' <summary>
    ''' Used to tell whether two target-star setups are the same. The name is compared
    ''' case-insensitively and the four numbers exactly.
    ''' </summary>
    Public Class TargetStarDescriptorComparer
        Implements IEqualityComparer(Of TargetStarDescriptor)

        Public Overloads Function Equals(x As TargetStarDescriptor, y As TargetStarDescriptor) As Boolean Implements IEqualityComparer(Of TargetStarDescriptor).Equals
            Return x.TargetName = y.TargetName AndAlso x.StarAperture = y.StarAperture AndAlso x.Gap = y.Gap AndAlso x.Annulus = y.Annulus AndAlso x.FWHMfactor = y.FWHMfactor
        End Function

        Public Overloads Function GetHashCode(obj As TargetStarDescriptor) As Integer Implements IEqualityComparer(Of TargetStarDescriptor).GetHashCode
            ' The hash is built from the same fields as Equals, the name hashed as Option Compare
            ' Text compares it, the numbers joined without separators, so a collision is settled
            ' by Equals.
            Return TextCompareHash(obj.TargetName) Xor (obj.StarAperture.ToString & obj.Gap.ToString & obj.Annulus.ToString & obj.FWHMfactor.ToString).GetHashCode
        End Function
    End Class

    ''' <summary>
    ''' Hash of a string that agrees with Option Compare Text's "=", which compares with the current
    ''' culture ignoring case, kana type and width, and treats Nothing as "".
    ''' </summary>
    Private Shared Function TextCompareHash(Value As String) As Integer
        ' Uses the same three CompareOptions as Option Compare Text, so two names such as "RR Lyr"
        ' and "rr lyr" that compare equal with "=" also get equal hashes.
        Return Globalization.CultureInfo.CurrentCulture.CompareInfo.GetHashCode(If(Value, ""), Globalization.CompareOptions.IgnoreCase Or Globalization.CompareOptions.IgnoreKanaType Or Globalization.CompareOptions.IgnoreWidth)
    End Function

#End Region


#Region "        CreateOneLightCurveWindow"

    ''' <summary>
    ''' Shows the light curve for one target-star setup and opens at most one window per setup.
    ''' Failures are reported in a message box instead of being thrown to the caller.
    ''' </summary>
    Private Sub CreateOneLightCurveWindow(ConnectedTargetStar As TargetStarDescriptor)

        Try
            ' An open window for the same setup is only brought to the front. Without this check,
            ' each click would stack another copy of the window.
            Dim ExistingObsWin As ObsWindow = LightCurveWindowExists(ConnectedTargetStar)
            If IsSomething(ExistingObsWin) Then
                ExistingObsWin.ObsWinForm.BringToFront()
                Exit Sub
            End If

            ' We need to run the MainSub to create the LightCurve MainLevel structure
            Dim NewObsWin As ObsWindow = CreateNewObsWindowAndForm(Me.Text, ConnectedTargetStar, True, True)
            ' CreateNewObsWindowAndForm returns Nothing when it fails after reporting the error
            ' itself. Throwing here sends the flow to the message box below, so no half-built
            ' window is listed.
            If Not IsSomething(NewObsWin) Then Throw New Exception("The light curve window could not be created")
            ' The window is listed before drawing, so it stays listed even if drawing later throws
            ' and the error is reported below.
            ListOfConnectedObsWins.Add(NewObsWin)

            ' Set all the CreationDay to Today because we use VSO and do not care of the sorting out the date of the observing night.
            NewObsWin.CreationDateJD = JDNow()

            ' Draw a dummy form
            NewObsWin.ConnectedTargetStar = ConnectedTargetStar
            ' An aperture of -1 marks a setup whose aperture is a multiple of the FWHM. Target "X"
            ' with FWHMfactor 2.5, Gap 3 and Annulus 5 gets the title "X (2.5xFWHM - 3 - 5)". With
            ' StarAperture 8 the title is "X (8 - 3 - 5)".
            If ConnectedTargetStar.StarAperture = -1 Then
                NewObsWin.ObsWinForm.TitleLabel.Text = ConnectedTargetStar.TargetName & " (" & ConnectedTargetStar.FWHMfactor.ToString & "xFWHM" & " - " & ConnectedTargetStar.Gap.ToString & " - " & ConnectedTargetStar.Annulus.ToString & ")"
            Else
                NewObsWin.ObsWinForm.TitleLabel.Text = ConnectedTargetStar.TargetName & " (" & ConnectedTargetStar.StarAperture.ToString & " - " & ConnectedTargetStar.Gap.ToString & " - " & ConnectedTargetStar.Annulus.ToString & ")"
            End If

            ' The empty form is drawn first, and DrawLightCurve then plots onto it.
            NewObsWin.ObsWinForm.DrawForm(False)

            Dim RegionSelect As Boolean = False
            Dim ListToSort As List(Of LightCurveBroker.BrokerItem) = New List(Of LightCurveBroker.BrokerItem)
            ' The broker hands back its own list, which replaces the empty one made on the line
            ' above.
            ListToSort = mLCBroker.GetListOfObs(ConnectedTargetStar)

            NewObsWin.DrawLightCurve(ListToSort)

        Catch ex As Exception
            WaitCursor(False)
            MsgBox("Light curve of " & ConnectedTargetStar.TargetName & " could not be shown: " & ex.Message, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
        End Try

    End Sub

    ''' <summary>
    ''' Builds a window object and its form, links the two both ways and makes the form an MDI child
    ''' of PhotoRT. On any exception it reports the error and returns Nothing, which the caller must
    ''' check.
    ''' </summary>
    Private Function CreateNewObsWindowAndForm(ConnectedPhotometryFormName As String, ConnectedTargetStar As TargetStarDescriptor, Optional ShowWin As Boolean = True, Optional LoadDefaults As Boolean = False) As ObsWindow
        Try

            Dim NewObsWinForm As New ObsWindowForm
            Dim NewObsWin As New ObsWindow
            NewObsWin.ConnectedPhotometryForm = Me
            Dim Title As String
            ' The -1 aperture check gives the same two title layouts as the title label. The
            ' window title also adds a "Light curve of" prefix and the name of the photometry
            ' form.
            If ConnectedTargetStar.StarAperture = -1 Then ' this is a VSP
                Title = "Light curve of " & ConnectedTargetStar.TargetName & " (" & ConnectedTargetStar.FWHMfactor.ToString & "xFWHM" & " - " & ConnectedTargetStar.Gap.ToString & " - " & ConnectedTargetStar.Annulus.ToString & ")"
            Else
                Title = "Light curve of " & ConnectedTargetStar.TargetName & " (" & ConnectedTargetStar.StarAperture.ToString & " - " & ConnectedTargetStar.Gap.ToString & " - " & ConnectedTargetStar.Annulus.ToString & ")"
            End If
            NewObsWinForm.Text = Title & " for " & ConnectedPhotometryFormName
            NewObsWinForm.MdiParent = PhotoRT
            NewObsWinForm.ParentObsWin = NewObsWin
            NewObsWinForm.XAxisTitleLabel.Visible = True
            NewObsWinForm.YAxisTitleLabel.Visible = True
            If ShowWin Then
                NewObsWinForm.Show()
            End If
            ' Registration comes after Show when ShowWin is True. LoadDefault runs after
            ' registration, so the defaults apply to a window that already knows its form.
            NewObsWin.RegisterObsWindowForm(NewObsWinForm)
            If LoadDefaults Then NewObsWin.LoadDefault()

            Return NewObsWin

        Catch ex As Exception
            WaitCursor(False)
            PhoransothrowError(ex, False)
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Stopping is cooperative: CancelAsync only asks each worker to stop. The helper processes are
    ''' killed so that workers blocked on them can return and notice the request.
    ''' </summary>
    Private Sub Abort_Btn_Click(sender As Object, e As EventArgs) Handles Abort_Btn.Click
        Try
            PhotometryBgwReportProgress(PhotometryRecipient.Status_TB, "Aborted by user")
            Logger.Log(Logger.LogType.ProgressM, "Aborted by user", Nothing)
            WaitCursor(False)
            If IsSomething(mPhotometryBGW) Then
                mPhotometryBGW.CancelAsync()
                If IsSomething(mCreateReportsBGW) Then mCreateReportsBGW.CancelAsync()
                IntelligentProcessKill()
                Try
                    '               The code of the worker will do 'e.cancel = true
                    Dim sw3 As Stopwatch = New Stopwatch()
                    sw3.Start()
                    ' AndAlso binds tighter than OrElse, so this waits while the photometry worker
                    ' is busy or the reports worker exists and is busy. The wait ends after 5
                    ' seconds even if a worker is still running.
                    Do While mPhotometryBGW.IsBusy OrElse IsSomething(mCreateReportsBGW) AndAlso mCreateReportsBGW.IsBusy
                        If sw3.ElapsedMilliseconds > 5000 Then
                            Exit Do
                        End If
                        PhotoRT.Wait(0.5)
                        PhotoRT.WriteStatus(Me, "Aborted by user", True, 1)
                    Loop
                    sw3.Stop()
                Catch ex As Exception
                End Try
            End If
            ' The reports worker is cancelled and the helpers are killed again whether or not a
            ' photometry worker existed. The loop that follows waits for the reports worker with
            ' no time limit.
            If IsSomething(mCreateReportsBGW) Then mCreateReportsBGW.CancelAsync()
            IntelligentProcessKill()

            Try
                Do While IsSomething(mCreateReportsBGW) AndAlso mCreateReportsBGW.IsBusy
                    PhotoRT.Wait(0.5)
                    PhotoRT.WriteStatus(Me, "Aborted by user", True, 1)
                Loop
            Catch ex As Exception
            End Try

            Aborted = True
            ' Puts the shared photometry mode back to SingleFile and re-enables the controls that
            ' stay disabled while processing.
            PhotoRT.PhotometryMode = FitsFile.ePhotometryMode.SingleFile
            Photometry_Btn.Enabled = True
            Abort_Btn.Enabled = False
            OutputResults_GB.Enabled = True
            InputSet_GB.Enabled = True
            CreateReports_Btn.Enabled = True
            Options_GB.Enabled = True
            LogFile_Btn.Enabled = True
            ShowLightCurves_Btn.Select()
            Logger.Log(Logger.LogType.WriteToFile, "", Nothing)
            ' The log and reporting memory are written to disk after the workers stop, so the
            ' results gathered before the abort are kept.
            ReportGenerator.WriteReportingMemoryToFile(CalibSubFolderName, PhotoRT.PM, CalibrateImages_CB.Checked)
            WaitCursor(False)
        Catch ex As Exception
            WaitCursor(False)
        End Try
    End Sub

    ''' <summary>
    ''' Passes each helper tool's process name, together with this process's id, to
    ''' KillProcessByOwner. Any failure is ignored, so an abort never stops at this step.
    ''' </summary>
    Private Sub IntelligentProcessKill()
        Try
            Dim PhoransoproList() As Process
            PhoransoproList = Process.GetProcessesByName("Phoranso")
            Dim PhoransoProcessId As Integer = Process.GetCurrentProcess.Id
            KillProcessByOwner("PhoransoPP64AllSky", PhoransoProcessId)
            KillProcessByOwner("PhoransoPP32AllSky", PhoransoProcessId)
            KillProcessByOwner("PhoransoPP32", PhoransoProcessId)
            KillProcessByOwner("Astrometric STAcking Program", PhoransoProcessId)
            KillProcessByOwner("astap", PhoransoProcessId)

        Catch ex As Exception
        End Try
    End Sub

    Private Sub ShowLogFile_Btn_Click(sender As Object, e As EventArgs) Handles LogFile_Btn.Click
        Try
            ' The pending log is written to file before the log form opens. The errors-only choice
            ' goes to the form as text.
            Logger.Log(Logger.LogType.WriteToFile, "", Nothing)
            Logger.Log(Logger.LogType.ShowForm, LogErrorsOnly_CB.Checked.ToString, Nothing)
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Refreshes the log form with the new filter at once and stores the choice in memory without
    ''' writing it to disk.
    ''' </summary>
    Private Sub LogErrorsOnly_CB_CheckedChanged(sender As Object, e As EventArgs) Handles LogErrorsOnly_CB.CheckedChanged
        Try
            Logger.Log(Logger.LogType.ShowForm, LogErrorsOnly_CB.Checked.ToString, Nothing)
            PhotoRT.PM.PhotometryForm.LogErrorsOnly = LogErrorsOnly_CB.Checked

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' This sub show the Fits images as it is being MPfitted
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub ShowFitsImage_CB_CheckedChanged(sender As Object, e As EventArgs) Handles ShowFitsImage_CB.CheckedChanged

        ' Only stored in memory here. A worker picks the setting up when the option is copied into
        ' ShowFitsWindowCB.
        PhotoRT.PM.PhotometryForm.ShowFitsImage = ShowFitsImage_CB.Checked

    End Sub

    Private Sub ScienceImagesFolder_Btn_Click(sender As Object, e As EventArgs) Handles ScienceImagesFolder_Btn.Click
        Using chooser As New CommonOpenFileDialog()
            ' Starts in the last used folder, or in its nearest existing parent when that folder
            ' no longer exists.
            chooser.InitialDirectory = GetExistingParentFolder(PhotoRT.PM.MainLevel.LatestOpenPath)
            chooser.IsFolderPicker = True
            chooser.Title = "Select folder where your science FITS images are stored"
            chooser.Multiselect = False
            ' After a folder is chosen, the cloud storage warning is shown first. The path then
            ' becomes both the latest open path and the science folder, and is saved to disk.
            If chooser.ShowDialog = CommonFileDialogResult.Ok Then  'The user selected a folder
                DisplayCloudStorageWarning(chooser.FileNames(0))
                ScienceImagesFolder_TB.Text = chooser.FileNames(0)
                PhotoRT.PM.MainLevel.LatestOpenPath = ScienceImagesFolder_TB.Text
                PhotoRT.PM.PhotometryForm.ScienceImagesFolder = ScienceImagesFolder_TB.Text
                PhotoRT.PM.WriteMemoryToFile(False)
            End If
        End Using
    End Sub

    Private Sub Settings_btn_Click(sender As Object, e As EventArgs) Handles Settings_btn.Click
        Try
            ' Reuses the open settings window instead of making a second one. A new form is
            ' initialized before Show and is placed next to this form after it appears.
            If PhotoRT.mPhotometrySettingsFormVisible Then
                PhotoRT.mPhotometrySettingsForm.BringToFront()
                PhotoRT.UpdateMainMenuItemsVisibility()
                Exit Sub
            End If

            PhotoRT.mPhotometrySettingsForm = New PhotometrySettingsForm
            PhotoRT.mPhotometrySettingsForm.Initialize()
            PhotoRT.mPhotometrySettingsForm.Show()
            ParentChildWindowPlacement(Me, PhotoRT.mPhotometrySettingsForm, eWindowPlacementMethod.cTopRightPlacement)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ReportSettings_Btn_Click(sender As Object, e As EventArgs) Handles ReportSettings_Btn.Click

        Try
            ' Same reuse-or-create pattern as the photometry settings window, applied to the
            ' reports settings window.
            If PhotoRT.mReportsSettingsFormVisible Then
                PhotoRT.mReportsSettingsForm.BringToFront()
                PhotoRT.UpdateMainMenuItemsVisibility()
                Exit Sub
            End If

            PhotoRT.mReportsSettingsForm = New ReportsSettingsForm
            PhotoRT.mReportsSettingsForm.Initialize()
            PhotoRT.mReportsSettingsForm.Show()
            ParentChildWindowPlacement(Me, PhotoRT.mReportsSettingsForm, eWindowPlacementMethod.cTopRightPlacement)
        Catch ex As Exception
        End Try

    End Sub

    Private Sub LiveMode_CB_CheckedChanged(sender As Object, e As EventArgs) Handles LiveMode_CB.CheckedChanged
        ' Skipped while the form loads, so setting the checkbox from saved values does not write
        ' the memory file back.
        If FormIsLoading Then Exit Sub
        PhotoRT.PM.PhotometryForm.LiveMode = LiveMode_CB.Checked
        PhotoRT.PM.WriteMemoryToFile(False)
        UpdateHeaderAndFooterForLiveMode()
        ' Changing live mode puts the buttons back to idle, with Photometry enabled and Abort
        ' disabled.
        Photometry_Btn.Enabled = True
        Abort_Btn.Enabled = False

    End Sub


#Region "        CleanMemory etc"
    Private Sub CleanMemory_CB_CheckedChanged(sender As Object, e As EventArgs) Handles CleanMemory_CB.CheckedChanged
        ' Skipped while the form loads. Otherwise the choice is stored and saved to disk.
        If FormIsLoading Then Exit Sub
        PhotoRT.PM.PhotometryForm.CleanMemory = CleanMemory_CB.Checked
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    Private Sub PerfectlyAlignedImages_CB_CheckedChanged(sender As Object, e As EventArgs) Handles PerfectlyAlignedImages_CB.CheckedChanged
        ' Skipped while the form loads. Otherwise the choice is stored and saved to disk.
        If FormIsLoading Then Exit Sub
        PhotoRT.PM.PhotometryForm.PerfectlyAlignedImages = PerfectlyAlignedImages_CB.Checked
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub


    Private Sub Settings_ImageCalibration_CB_CheckedChanged(sender As Object, e As EventArgs) Handles _
            CalibrateImages_CB.CheckedChanged
        If FormIsLoading Then Exit Sub
        PhotoRT.PM.PhotometryForm.CalibrateImages = CalibrateImages_CB.Checked
        PhotoRT.PM.WriteMemoryToFile(False)
        ' All calibration-group controls follow the checkbox together. When calibration is off,
        ' the science folder is labelled as already holding calibrated images.
        LoadCalibrationGroup_Btn.Enabled = CalibrateImages_CB.Checked
        CalibrationGroup_Lbl.Enabled = LoadCalibrationGroup_Btn.Enabled
        SubFolderCalibratedImages_Lbl.Enabled = LoadCalibrationGroup_Btn.Enabled
        CalibratedFilesFolder_TB.Enabled = LoadCalibrationGroup_Btn.Enabled
        CalibrateImages_CalibrationGroupName_TB.Enabled = LoadCalibrationGroup_Btn.Enabled
        MasterFilesFolder_TB.Enabled = LoadCalibrationGroup_Btn.Enabled
        SubFolderCalibrationGroup_Lbl.Enabled = LoadCalibrationGroup_Btn.Enabled
        If CalibrateImages_CB.Checked Then
            FolderWithScienceImages_Lbl.Text = "Folder with (incoming) Science images:"
        Else
            FolderWithScienceImages_Lbl.Text = "Folder with calibrated images:"
        End If
        UpdateHeaderAndFooterForLiveMode()
    End Sub

    Private Sub CalibratedFilesFolder_TB_Leave(sender As Object, e As EventArgs) Handles CalibratedFilesFolder_TB.Leave
        ' Only a valid name reaches memory. An invalid entry resets the box to "Calibrated" and
        ' leaves the stored value unchanged. Nothing is written to disk here.
        If IsValidFileName(CalibratedFilesFolder_TB.Text, False) Then
            PhotoRT.PM.Calibration.CalibratedImagesSubfolder = CalibratedFilesFolder_TB.Text
        Else
            CalibratedFilesFolder_TB.Text = "Calibrated"
        End If
    End Sub


    Private Sub MasterFilesFolder_TB_Leave(sender As Object, e As EventArgs) Handles MasterFilesFolder_TB.Leave
        ' Same rule as the calibrated-images subfolder, with "Masterfiles" as the fallback text.
        If IsValidFileName(MasterFilesFolder_TB.Text, False) Then
            PhotoRT.PM.Calibration.MasterFilesSubfolder = MasterFilesFolder_TB.Text
        Else
            MasterFilesFolder_TB.Text = "Masterfiles"
        End If
    End Sub

    Private Sub ReportsFolder_TB_Leave(sender As Object, e As EventArgs) Handles ReportsFolder_TB.Leave
        ' Same rule again, with "Reports" as the fallback text.
        If IsValidFileName(ReportsFolder_TB.Text, False) Then
            PhotoRT.PM.PhotometryForm.ReportsSubfolder = ReportsFolder_TB.Text
        Else
            ReportsFolder_TB.Text = "Reports"
        End If
    End Sub

    Private Sub LoadCalibrationGroup_Btn_Click(sender As Object, e As EventArgs) Handles LoadCalibrationGroup_Btn.Click
        Try
            ' An existing selector is shown again and repositioned instead of being recreated. A
            ' new one is initialized with this form.
            If CalibrationGroupSelectorVisible Then
                CalibrationGroupSelector.Show()
                ParentChildWindowPlacement(Me, CalibrationGroupSelector, eWindowPlacementMethod.cTopRightPlacement)
                PhotoRT.ExtendedBringToFront(CalibrationGroupSelector)
                Exit Sub
            End If

            CalibrationGroupSelector = New CalibrationGroupSelectorForm()
            CalibrationGroupSelector.Initialize(Me)
            CalibrationGroupSelector.Show()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub CalibrationMethod_Btn_Click(sender As Object, e As EventArgs) Handles CalibrationMethod_Btn.Click
        Try
            ' Same reuse-or-create pattern as the calibration group selector, applied to the
            ' calibration method selector.
            If mCalibrationMethodSelectorFormVisible Then
                mCalibrationMethodSelectorForm.Show()
                ParentChildWindowPlacement(Me, mCalibrationMethodSelectorForm, eWindowPlacementMethod.cTopRightPlacement)
                PhotoRT.ExtendedBringToFront(mCalibrationMethodSelectorForm)
                Exit Sub
            End If

            mCalibrationMethodSelectorForm = New CalibrationMethodSelectorForm()
            mCalibrationMethodSelectorForm.Initialize(Me)
            mCalibrationMethodSelectorForm.Show()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Public entry point that sets the active calibration group. It keeps the text box and memory
    ''' in step and saves the change to disk at once.
    ''' </summary>
    Public Sub SetCalibrationGroup(CalibrationGroupName As String)
        CalibrateImages_CalibrationGroupName_TB.Text = CalibrationGroupName
        PhotoRT.PM.Calibration.ActiveCalibrationGroup = CalibrationGroupName
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

#End Region

End Class
