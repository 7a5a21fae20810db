' Manages the lifecycle of one photometry window inside the PhotoRT MDI parent: construction,
' Load, Initialize, activation and closing. Load parks the window at the primary screen's far
' corner, disables several buttons, adds tooltips and wires click handlers so a click anywhere
' raises the form. Initialize attaches and shows the window, which fires Load. It then cascades
' the window using offsets stored on PhotoRT, fills the controls from PhotoRT.PM settings and
' writes mode-specific status text. Closing stops both background workers, ends the logger,
' deregisters the form and saves the folder fields back to PM. FormIsLoading is set True around
' each setup phase and reset on both the success and the error path.
Imports System.Threading
Imports System.IO
Imports System.ComponentModel
Partial Public Class PhotometryForm
    Inherits System.Windows.Forms.Form

    Private WithEvents mFSWatcher As New IO.FileSystemWatcher
    Public Aborted As Boolean = False

    ''' <summary>
    ''' The initializer is evaluated during instance field initialization, after the base
    ''' constructor and before InitializeComponent runs in Sub New, so it receives whatever
    ''' Me.Logger holds at that moment.
    ''' </summary>
    Public ReportGenerator As New ReportingEngine(Me.Logger)
    Public ListOfConnectedObsWins As New List(Of ObsWindow)
    '====================================================================================
    Public LightCurveCreationOngoing As Boolean = False

    ''' <summary>
    ''' Initialization etc
    ''' </summary>
    Sub New()

        ' The flag stays True while the designer code assigns control values, so any event raised
        ' during InitializeComponent sees it set.
        FormIsLoading = True
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        FormIsLoading = False
    End Sub

    Private Sub Form_Loading(sender As Object, e As EventArgs) Handles Me.Load

        Try
            FormIsLoading = True
            '*************************************************************
            Me.StartPosition = FormStartPosition.Manual
            ' Using the screen's width and height as coordinates puts the window at the far
            ' corner, for example (1920, 1080) on a 1920x1080 screen. Initialize moves it
            ' afterwards through ParentChildWindowPlacement and
            ' PositionFormRelativeToPreviousForm.
            Dim loc As Point = New Point(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)
            Me.Location = loc

            Me.MdiParent = PhotoRT
            '==============================================================

            ShowLightCurves_Btn.Enabled = False
            ShowLightCurves_Btn.Enabled = False
            Abort_Btn.Enabled = False
            CreateReports_Btn.Enabled = False
            LogFile_Btn.Enabled = False
            '==============================================================
            PhotoRT.UpdateMainMenuItemsVisibility()
            '==============================================================
            SetToolTips()
            ' Wiring starts at the form itself so clicks on the background and on every nested
            ' control all reach Control_Click.
            HandleClickRecursive(Me)
            '==============================================================
            PhotoRT.PM.MainLevel.SelectedSolverVersionNbr = GetSelectedSolverVersionNbr(PhotoRT.PM)
            FormIsLoading = False
        Catch ex As Exception
            ' Errors here go to PhotoRT.Logger, while Initialize logs through Me.Logger.
            PhotoRT.Logger.Log(Logger.LogType.ErrorM, "PhotometryForm - Form loading failed: " & ex.Message)
            FormIsLoading = False
        End Try
    End Sub

    ''' <summary>
    ''' Walks the control tree depth first and attaches Control_Click to the container and to each
    ''' descendant. Only controls that exist at call time are covered; a control added later gets no
    ''' handler.
    ''' </summary>
    Protected Sub HandleClickRecursive(ByVal Container As Control)

        ' *** You should add additional condition checking for your specific sub form ***

        AddHandler Container.Click, AddressOf Control_Click

        For Each curControl As Control In Container.Controls
            AddHandler curControl.Click, AddressOf Control_Click
            HandleClickRecursive(curControl)
        Next
    End Sub
    ''' <summary>
    ''' Raising the form on any click keeps the window the user is working in on top of its sibling
    ''' MDI children.
    ''' </summary>
    Private Sub Control_Click(sender As Object, e As EventArgs)
        Me.BringToFront()
    End Sub

    ''' <summary>
    ''' Each shutdown step sits in its own Try, so a failure in one step does not skip the later
    ''' ones. The outer Try swallows the rest and e.Cancel is never set, so the close always
    ''' proceeds. Workers are stopped before the logger is terminated and before settings are saved.
    ''' </summary>
    Private Sub Form_Close(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            Try
                Dim sw As Stopwatch = New Stopwatch
                sw.Start()
                mPhotometryBGW.CancelAsync()
                ' Polls every 0.1 s and pumps messages with DoEvents so the worker's completion
                ' events can run on the UI thread. It gives up after 2 s, so the two workers
                ' together can delay closing by about 4 s.
                While mPhotometryBGW.IsBusy AndAlso sw.Elapsed.TotalSeconds < 2
                    Wait(0.1, False)
                    System.Windows.Forms.Application.DoEvents()
                End While
                sw.Stop()
                ' Dispose runs even when the worker is still busy after the timeout.
                mPhotometryBGW.Dispose()
            Catch ex As Exception

            End Try
            Try
                Dim sw As Stopwatch = New Stopwatch
                sw.Start()
                mCreateReportsBGW.CancelAsync()
                While mCreateReportsBGW.IsBusy AndAlso sw.Elapsed.TotalSeconds < 2
                    Wait(0.1, False)
                    System.Windows.Forms.Application.DoEvents()
                End While
                sw.Stop()
                mCreateReportsBGW.Dispose()
            Catch ex As Exception

            End Try
            Try
                ' The logger is terminated only after both workers have had their chance to stop,
                ' so messages they log while finishing can still be written.
                Me.Logger.Terminate()
            Catch ex As Exception

            End Try
            PhotoRT.PhotometryFormVisible = False
            ' Once the last form is removed, the next form's PositionFormRelativeToPreviousForm
            ' sees an empty list and restarts the cascade at the origin.
            PhotoRT.ListOfPhotometryForms.Remove(Me)

            '===============================================================
            'Save things
            PhotoRT.PM.Calibration.ScienceImagesFolder = ScienceImagesFolder_TB.Text
            ' Folder text boxes are copied into PM before WriteMemoryToFile, so the saved file
            ' holds the values shown at close time.
            PhotoRT.PM.Calibration.CalibratedImagesSubfolder = CalibratedFilesFolder_TB.Text
            PhotoRT.PM.Calibration.MasterFilesSubfolder = MasterFilesFolder_TB.Text
            PhotoRT.PM.WriteMemoryToFile(False)
            '===============================================================

            CollectMemory()

            ' The viewer is closed only when one exists; the selector form is closed only while
            ' its visibility flag is True.
            If IsSomething(mFitsViewer) Then
                mFitsViewer.Close()
            End If
            If mCalibrationMethodSelectorFormVisible Then
                mCalibrationMethodSelectorForm.Close()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Form_Activate(sender As Object, e As EventArgs) Handles Me.Activated
        PhotoRT.ExtendedBringToFront(Me)
    End Sub
    Private Sub SetToolTips()
        Dim myToolTip1 As New ToolTip
        myToolTip1.SetToolTip(Photometry_Btn, "Start/Resume Photometry")
        Dim myToolTip2 As New ToolTip
        myToolTip2.SetToolTip(Abort_Btn, "Stop Photometry")
        Dim myToolTip3 As New ToolTip
        myToolTip3.SetToolTip(LogFile_Btn, "Show Log File")
        Dim myToolTip4 As New ToolTip
        myToolTip4.SetToolTip(ShowLightCurves_Btn, "Show Light Curves")
        Dim myToolTip5 As New ToolTip
        myToolTip5.SetToolTip(CreateReports_Btn, "Create Reports")
        Dim myToolTip6 As New ToolTip
        myToolTip6.SetToolTip(Settings_btn, "Photometry Settings")
        Dim myToolTip7 As New ToolTip
        myToolTip7.SetToolTip(ReportSettings_Btn, "Report Settings")

    End Sub


    ''' <summary>
    ''' Returns True when the window was shown and populated, and False after logging an exception.
    ''' Setting MdiParent before Show matters because Show fires Form_Loading.
    ''' </summary>
    Function Initialize() As Boolean
        Try
            FormIsLoading = True
            Me.MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
            Me.Show()
            PhotoRT.PhotometryFormVisible = True
            '=================================================================================
            ParentChildWindowPlacement(PhotoRT, Me, eWindowPlacementMethod.cTopLeftPlacement)
            ' Runs after ParentChildWindowPlacement and overwrites its Top and Left with the
            ' cascade position.
            PositionFormRelativeToPreviousForm()
            '=================================================================================
            CalibrateImages_CalibrationGroupName_TB.Text = PhotoRT.PM.Calibration.ActiveCalibrationGroup
            ScienceImagesFolder_TB.Text = PhotoRT.PM.PhotometryForm.ScienceImagesFolder
            CalibratedFilesFolder_TB.Text = PhotoRT.PM.Calibration.CalibratedImagesSubfolder
            MasterFilesFolder_TB.Text = PhotoRT.PM.Calibration.MasterFilesSubfolder
            LiveMode_CB.Checked = PhotoRT.PM.PhotometryForm.LiveMode
            ReportsFolder_TB.Text = PhotoRT.PM.PhotometryForm.ReportsSubfolder
            CleanMemory_CB.Checked = PhotoRT.PM.PhotometryForm.CleanMemory
            PerfectlyAlignedImages_CB.Checked = PhotoRT.PM.PhotometryForm.PerfectlyAlignedImages
            ShowFitsImage_CB.Checked = PhotoRT.PM.PhotometryForm.ShowFitsImage
            CalibrateImages_CB.Checked = PhotoRT.PM.PhotometryForm.CalibrateImages
            '======================================================================================
            UpdateHeaderAndFooterForLiveMode()
            '=================================================================================
            FormIsLoading = False
            Return True
        Catch ex As Exception
            Me.Logger.Log(Logger.LogType.ErrorM, "PhotometryForm - Initialize failed: " & ex.Message)
            FormIsLoading = False
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sets the caption to Live or Static Photometry. It writes one WriteStatus line whose wording
    ''' depends on calibration, then appends two fixed lines in live mode or one in static mode.
    ''' </summary>
    Private Sub UpdateHeaderAndFooterForLiveMode()
        If LiveMode_CB.Checked Then
            Me.Text = "Live Photometry"
            Dim Accumulator As String
            Accumulator = "Use the Select button (...) to indicate the folder which Phoranso has to monitor for incoming Science images." & vbNewLine

            If CalibrateImages_CB.Checked Then
                Accumulator &= "Each new incoming image will immediately be calibrated and photometrically solved. Intermediate reports and"
            Else
                Accumulator &= "Each new incoming image will immediately be photometrically solved. Intermediate reports and"
            End If

            PhotoRT.WriteStatus(Me, Accumulator, False, 1)
            PhotoRT.WriteStatusAppend(Me, "light curves are available at each moment in time. When the wait time specified in Live Mode is reached,", False, 1)
            PhotoRT.WriteStatusAppend(Me, "Reports will be automatically generated. Press the Start/Resume Photometry button to start the photometric monitoring", False, 1)
        Else
            Me.Text = "Static Photometry"
            Dim Accumulator As String
            Accumulator = "Use the Select button (...) to indicate the folder with the Science images. "

            If CalibrateImages_CB.Checked Then
                Accumulator &= "Each Science image will be calibrated and photometrically solved."
            Else
                Accumulator &= "Each Science image will be photometrically solved."
            End If

            PhotoRT.WriteStatus(Me, Accumulator, False, 1)
            PhotoRT.WriteStatusAppend(Me, "Intermediate reports and light curves are available at each moment in time. Press the Start/Resume Photometry button to start the photometric processing", False, 1)
        End If
    End Sub

    ''' <summary>
    ''' Cascades forms by placing this one at the stored offsets, then advancing the stored top by
    ''' the window's non-client height less the border height and SY(4). For example, with Height
    ''' 600, ClientSize.Height 570 and BorderSize.Height 1, the top advances by 29 less SY(4).
    ''' </summary>
    Public Sub PositionFormRelativeToPreviousForm()
        ' An empty form list resets the stored offsets to zero, so the first form sits at the
        ' origin.
        If PhotoRT.ListOfPhotometryForms.Count = 0 Then
            Me.Top = 0
            Me.Left = 0
            PhotoRT.PhotometryFormPreviousTop = 0
            PhotoRT.PhotometryFormPreviousLeft = 0
        End If

        Me.Top = PhotoRT.PhotometryFormPreviousTop
        Me.Left = PhotoRT.PhotometryFormPreviousLeft
        PhotoRT.PhotometryFormPreviousTop += (Me.Height - Me.ClientSize.Height) - SystemInformation.BorderSize.Height - SY(4)

        '--------------------------------------------------------------------------------------------------------------
        If PhotoRT.PhotometryFormPreviousTop > PhotoRT.Height - SY(100) Then
            PhotoRT.PhotometryFormPreviousTop = 0
            PhotoRT.PhotometryFormPreviousLeft += SX(50)
        End If
        '--------------------------------------------------------------------------------------------------------------
    End Sub


End Class
