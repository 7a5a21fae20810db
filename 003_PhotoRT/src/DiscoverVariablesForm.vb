' Runs photometry on every FITS image in a chosen folder on a BackgroundWorker, then ranks the
' measured stars by Stetson L as variable-star candidates. Discover checks the folder, starts a
' logger there, builds a parameter bundle holding its own copies of settings and ID cards, and
' starts the worker. The worker makes one reducer per image. Its progress reports reach the UI
' thread, which routes them to the status line or to a DetectVariables collector. On completion
' the collector's statistics are logged and the buttons and photometry mode are restored. Option
' Compare Text makes the string comparisons here case-insensitive.
Option Compare Text
Imports System.IO
Imports System.ComponentModel
Imports Accord.Math
Imports Microsoft.WindowsAPICodePack.Shell.PropertySystem
Imports System.Runtime.Remoting
Imports Accord.Math.Decompositions
Public Class DiscoverVariablesForm
    Public Logger As Logger
    Dim WithEvents mFSWatcher As New IO.FileSystemWatcher
    ''' <summary>
    ''' True while the constructor, the Load handler or Initialize is running.
    ''' </summary>
    Private FormIsLoading As Boolean
    ''' <summary>
    ''' Set by the Abort button and checked by the worker before each image.
    ''' </summary>
    Public Aborted As Boolean = False
    ''' <summary>
    ''' Holds the reducer for the image being processed. It is replaced for each image so that Abort
    ''' can flag the one that is running.
    ''' </summary>
    Public PhotometricReducer As PhotometricReduction

    Public Sub New()
        FormIsLoading = True
        InitializeComponent()
        FormIsLoading = False
    End Sub

    '   ********************************************************************************************
    '
    '   DiscoverVariablesForm.Form_Loading
    '
    '   ********************************************************************************************
    '
    Private Sub Form_Loading(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            FormIsLoading = True
            ' Parks the window at the primary screen's bottom-right corner, out of view.
            ' Initialize moves it to its real place right after Show, which raises this Load
            ' event.
            Me.StartPosition = FormStartPosition.Manual
            Dim Location As New Point(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)
            Me.Location = Location
            Me.MdiParent = PhotoRT

            ' Abort and Log stay disabled until a run has created the worker and the logger.
            Abort_Btn.Enabled = False
            LogFile_Btn.Enabled = False
            PhotoRT.UpdateMainMenuItemsVisibility()

            ' Walks the whole control tree depth first, so a click on any nested control brings
            ' this child window to the front.
            HandleClickRecursive(Me)

            PhotoRT.PM.MainLevel.SelectedSolverVersionNbr = GetSelectedSolverVersionNbr(PhotoRT.PM)

            FormIsLoading = False
        Catch ex As Exception

        End Try
    End Sub

    Protected Sub HandleClickRecursive(ByVal Container As Control)
        AddHandler Container.Click, AddressOf Control_Click
        For Each ctrl As Control In Container.Controls
            AddHandler ctrl.Click, AddressOf Control_Click
            HandleClickRecursive(ctrl)
        Next
    End Sub

    Private Sub Control_Click(sender As Object, e As EventArgs)
        Me.BringToFront()
    End Sub

    '   ********************************************************************************************
    '
    '   DiscoverVariablesForm_FormClosing
    '
    '   ********************************************************************************************
    '
    Private Sub Form_Close(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try

            Try
                Dim TimeOutStopWatch As New Stopwatch
                TimeOutStopWatch.Start()

                ' If no run was ever started, mDiscoverBGW is Nothing and this call throws. The
                ' inner Catch then skips the wait and Dispose.
                mDiscoverBGW.CancelAsync()
                ' Waits at most 2 seconds for the worker to stop. DoEvents keeps the message loop
                ' turning, so the worker's ProgressChanged and RunWorkerCompleted events, which
                ' run on this UI thread, can still be delivered.
                While mDiscoverBGW.IsBusy AndAlso TimeOutStopWatch.Elapsed.TotalSeconds < 2
                    Wait(0.1, False)
                    Application.DoEvents()
                End While
                TimeOutStopWatch.Stop()

                mDiscoverBGW.Dispose()
            Catch ex As Exception
            End Try

            Try
                ' Logger is Nothing if Discover was never clicked; that exception is caught here.
                Me.Logger.Terminate()
            Catch ex As Exception
            End Try

            PhotoRT.DiscoverVariablesFormVisible = False

            ' Saves the session settings before the form goes away.
            PhotoRT.PM.WriteMemoryToFile(False)

            Base.CollectMemory()

        Catch ex As Exception
            ' do nothing
        End Try
    End Sub

    '   *******************************************************************************************
    '
    '   Form_Activate
    '
    '   *******************************************************************************************
    '
    Private Sub Form_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Call PhotoRT.ExtendedBringToFront(Me)
    End Sub

    '   ********************************************************************************************
    '
    '   DiscoverVariablesForm Initialization
    '
    '   ********************************************************************************************
    '
    Public Function Initialize() As Boolean
        Try
            FormIsLoading = True
            Me.MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
            Me.Show()

            PhotoRT.DiscoverVariablesFormVisible = True

            Base.ParentChildWindowPlacement(PhotoRT, Me, Base.eWindowPlacementMethod.cTopLeftPlacement)

            ' Pre-fills the folder from the one last used by the photometry form.
            ScienceImagesFolder_TB.Text = PhotoRT.PM.PhotometryForm.ScienceImagesFolder

            FormIsLoading = False

            Return True
        Catch ex As Exception
            ' The logger exists only after a first Discover click, so early failures are reported
            ' only through the False result.
            If Logger IsNot Nothing Then Logger.Log(Logger.LogType.ErrorM, "DiscoverVariablesForm - Initialize failed: " + ex.Message, Nothing)
            FormIsLoading = False
            Return False
        End Try
    End Function

    '   ********************************************************************************************
    '
    '   DiscoverStart_Btn_Click
    '
    '   ********************************************************************************************
    '
    Public WithEvents mDiscoverBGW As BackgroundWorker
    Private Sub DiscoverStart_Btn_Click(sender As Object, e As EventArgs) Handles Discover_Btn.Click
        Try
            If ScienceImagesFolder_TB.Text = "" Then
                PhotoRT.WriteStatus(Me, "You have to select a folder with Science images before starting the Discover variables process", False, 1)
                Exit Sub
            End If
            If Not My.Computer.FileSystem.DirectoryExists(ScienceImagesFolder_TB.Text) Then
                PhotoRT.WriteStatus(Me, "Folder " + ScienceImagesFolder_TB.Text + " does not exist", False, 1)
                Exit Sub
            End If

            ' Clears any earlier error message from the status line.
            PhotoRT.WriteStatus(Me, " ", False, 1)

            Abort_Btn.Enabled = True
            LogFile_Btn.Enabled = True
            Discover_Btn.Enabled = False

            ' One logger is created per form and reused. Each run re-initialises it with a new log
            ' file inside the science folder.
            If IsNothing(Logger) Then Logger = New Logger
            Logger.Init(ScienceImagesFolder_TB.Text + LogFileName("\PhoransoPhotometryLog_"), Me, False)

            ' A new bundle is built for every run, so a worker never shares it with an earlier
            ' one.
            Dim DiscoverVariableFile As New PhotometryForm.VariablesToBePassedToPhotometryBGW
            If IsNothing(mDiscoverBGW) Then

                ' The mode must be set before PopulateWatchGlobals, which copies
                ' PhotoRT.PhotometryMode into the bundle.
                PhotoRT.PhotometryMode = FitsFile.ePhotometryMode.DiscoverVariables
                Call PopulateWatchGlobals(DiscoverVariableFile)

                mDiscoverBGW = New BackgroundWorker
                mDiscoverBGW.WorkerSupportsCancellation = True
                mDiscoverBGW.WorkerReportsProgress = True
            Else

                ' Discover is disabled during a run and re-enabled in RunWorkerCompleted, so the
                ' old worker met here has normally finished. It is cancelled, awaited and disposed
                ' before the new one is built.
                mDiscoverBGW.CancelAsync()
                Try
                    While (mDiscoverBGW.IsBusy)
                    End While
                    mDiscoverBGW.Dispose()
                Catch ex As Exception
                End Try
                mDiscoverBGW = Nothing

                PhotoRT.PhotometryMode = FitsFile.ePhotometryMode.DiscoverVariables
                Call PopulateWatchGlobals(DiscoverVariableFile)
                mDiscoverBGW = New BackgroundWorker
                mDiscoverBGW.WorkerSupportsCancellation = True
                mDiscoverBGW.WorkerReportsProgress = True
            End If
            ' The bundle arrives in DoWork as e.Argument.
            mDiscoverBGW.RunWorkerAsync(DiscoverVariableFile)

        Catch ex As Exception
            WaitCursor(False)
            ' Puts the mode, buttons and cursor back to their idle state, because no worker will
            ' reach RunWorkerCompleted to do it.
            PhotoRT.PhotometryMode = FitsFile.ePhotometryMode.SingleFile
            Discover_Btn.Enabled = True
            Abort_Btn.Enabled = False
            PhotoRT.WriteStatus(Me, "Discover variables process could not start: " + ex.Message, False, 1)
        End Try
    End Sub

    ''' <summary>
    ''' Gives the worker its own settings: the live settings are written to the settings file and
    ''' read back into a new PersistentMemory. Later edits in the UI therefore do not reach a
    ''' running job. The solver, Mac and wcslib flags are copied straight from the live object after
    ''' the read. The ID-card dictionary is deep-copied through serialization.
    ''' </summary>
    Private Sub PopulateWatchGlobals(ByRef mVarsToBePassedToBGW As PhotometryForm.VariablesToBePassedToPhotometryBGW)
        PhotoRT.PM.WriteMemoryToFile(False)
        mVarsToBePassedToBGW.PM = New PersistentMemory
        mVarsToBePassedToBGW.PM.PhoransoSettingsFile = PhotoRT.PM.PhoransoSettingsFile
        mVarsToBePassedToBGW.PM.ReadMemoryFromFile()
        mVarsToBePassedToBGW.PM.MainLevel.PP32bitSolver = PhotoRT.PM.MainLevel.PP32bitSolver

        mVarsToBePassedToBGW.IDCardsMemory = New IDCardsMemory(PhotoRT.IDCardsFolder, PhotoRT.Logger)
        mVarsToBePassedToBGW.IDCardsMemory.DeepCopyUsingSerializer(PhotoRT.mIDCardsMemory.IDCardDict)

        mVarsToBePassedToBGW.ScienceFoldersTB = ScienceImagesFolder_TB.Text

        mVarsToBePassedToBGW.DocumentsFolder = PhotoRT.DocumentsFolder
        mVarsToBePassedToBGW.TempDocumentsFolder = PhotoRT.TempDocumentsFolder
        mVarsToBePassedToBGW.BatchMode = PhotoRT.BatchMode
        mVarsToBePassedToBGW.PhotometryMode = PhotoRT.PhotometryMode
        mVarsToBePassedToBGW.PM.MainLevel.RunsOnMac = PhotoRT.PM.MainLevel.RunsOnMac
        mVarsToBePassedToBGW.PM.MainLevel.WcslibSupported = PhotoRT.PM.MainLevel.WcslibSupported
    End Sub

    ''' <summary>
    ''' Created at the start of each DoWork. It is filled by ProgressChanged and read by
    ''' RunWorkerCompleted, both on the UI thread.
    ''' </summary>
    Private mDiscoverVariables As DetectVariables

    ''' <summary>
    ''' Runs the photometry in DiscoverVariables mode on every FITS image of the folder. Each image
    ''' gets its own reducer, which sends that image's measurements back with progress code 9.
    ''' </summary>
    Private Sub DiscoverBGW_DoWork(sender As Object, e As DoWorkEventArgs) Handles mDiscoverBGW.DoWork
        Dim mVars As PhotometryForm.VariablesToBePassedToPhotometryBGW = e.Argument
        mDiscoverVariables = New DetectVariables
        For Each FileName As String In CalibrationBase.GetFitsFilesInFolder(mVars.ScienceFoldersTB)
            ' Cancellation is checked only between images. An image already in progress finishes
            ' unless its reducer acts on UserAborted.
            If Aborted OrElse mDiscoverBGW.CancellationPending Then e.Cancel = True : Exit For
            ' The reducer gets the worker so it can call ReportProgress, whose events end up in
            ' DiscoverBGW_ProgressChanged.
            PhotometricReducer = New PhotometricReduction(Logger) With {.PhotometryBGW = mDiscoverBGW, .BatchMode = mVars.BatchMode}
            PhotometricReducer.FindTargetStarsAndPerformPhotometry(FileName, mVars, mVars.BatchMode)
        Next
    End Sub

    Private Sub DiscoverBGW_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles mDiscoverBGW.ProgressChanged
        ' ProgressPercentage carries a recipient code, not a percentage. Codes not listed are
        ' ignored.
        Select Case e.ProgressPercentage
            Case PhotometryForm.PhotometryRecipient.Status_TB : PhotoRT.WriteStatus(Me, e.UserState, False, 1)
            Case PhotometryForm.PhotometryRecipient.StatusAppend_TB : PhotoRT.WriteStatusAppend(Me, e.UserState, False, 1)
            Case PhotometryForm.PhotometryRecipient.DVBroker : mDiscoverVariables.AddMeasurement(e.UserState)
        End Select
    End Sub

    ''' <summary>
    ''' Lists the measured stars in the log, most variable (highest Stetson L) first.
    ''' </summary>
    Private Sub DiscoverBGW_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles mDiscoverBGW.RunWorkerCompleted
        ' Also runs after a cancel, so statistics cover only the measurements that arrived before
        ' it.
        mDiscoverVariables.ComputeStatistics()
        For Each C In mDiscoverVariables.CandidatesList.OrderByDescending(Function(x) x.StetsonL)
            ' Uses invariant culture so the decimal separator is always a dot. The two-section Dec
            ' format forces a sign: 12.5 prints as +12.50000 and -3.2 as -3.20000.
            Logger.Log(Logger.LogType.ProgressM, String.Format(Globalization.CultureInfo.InvariantCulture, "{0}  RA {1:0.00000}  Dec {2:+0.00000;-0.00000}  mean mag {3:0.000}  Stetson L {4:0.00}  ({5} images)",
                                                                C.ID, C.RA, C.Dec, C.MeanMag, C.StetsonL, C.AllMeasurements.Count), Nothing)
        Next
        ' Flushes the candidate list to the log file.
        Logger.Log(Logger.LogType.WriteToFile, "", Nothing)
        PhotoRT.WriteStatus(Me, "Discover variables finished: " & mDiscoverVariables.CandidatesList.Count & " stars measured", False, 1)
        Abort_Btn.Enabled = False
        Discover_Btn.Enabled = True
        PhotoRT.PhotometryMode = FitsFile.ePhotometryMode.SingleFile
    End Sub

    Private Sub Abort_Btn_Click(sender As Object, e As EventArgs) Handles Abort_Btn.Click
        Aborted = True
        ' The reducer flag lets the image currently being processed stop early. Aborted and
        ' CancelAsync stop the loop before the next image.
        If IsSomething(PhotometricReducer) Then PhotometricReducer.UserAborted = True
        mDiscoverBGW.CancelAsync()
    End Sub

    Private Sub LogFile_Btn_Click(sender As Object, e As EventArgs) Handles LogFile_Btn.Click
        Logger.Log(Logger.LogType.WriteToFile, "", Nothing)
        ' Writes the log to its file first, then opens the log window.
        Logger.Log(Logger.LogType.ShowForm, "False", Nothing)
    End Sub

End Class
