' Runs a transient-detection pipeline on a reference and a science FITS image and shows its
' progress in an MDI child window. Clicking Process checks the inputs, resets the display, locks
' the inputs and awaits RunPipelineAsync, which hands the paths, the numeric settings and the form
' itself to ImageSubtractionTest_Swarp_Hotpants.RunTest on a background task. The pipeline reports
' back through the public AppendLog, SetStage, SetStat, AddCandidateRow and header/rejection
' setters, each of which marshals onto the UI thread through RunOnUi. Both Process and Close share
' one CancellationTokenSource and the _running flag, and a Close clicked mid-run is carried out
' once the run ends. Option Compare Text makes the string comparisons here, including the
' stage-name Select Case blocks, case-insensitive.
Option Compare Text
Imports System.Threading
Public Class DetectTransientsForm_Claude
    Inherits Form

    ''' <summary>
    ''' Set by the caller before the form loads; Load copies a non-empty value into the text box,
    ''' and later edits go only to the text box.
    ''' </summary>
    Public Property ReferencePath As String = ""
    Public Property SciencePath As String = ""

#Region "Form lifecycle and utilities"

    ''' <summary>
    ''' A new source is created for each run and disposed and cleared in btnProcess_Click's Finally,
    ''' so it is Nothing between runs; hence the ?. calls.
    ''' </summary>
    Private _cts As CancellationTokenSource
    ''' <summary>
    ''' Written only inside SetRunningState's UI-thread action; Process and Close read it to choose
    ''' between cancelling and their normal action.
    ''' </summary>
    Private _running As Boolean = False
    ''' <summary>
    ''' Set when Close is clicked during a run; btnProcess_Click's Finally clears it and replays the
    ''' close after the run has ended.
    ''' </summary>
    Private _closeRequested As Boolean = False

    Private Sub DetectTransientsForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.MdiParent = PhotoRT
        PhotoRT.mDetectTransientsFormVisible = True
        PhotoRT.UpdateMainMenuItemsVisibility()
        ' Wires Control_Click into every control, so a click anywhere in the window brings the
        ' form to the front.
        Call HandleClickRecursive(Me)

        If ReferencePath <> "" Then txtReference.Text = ReferencePath
        If SciencePath <> "" Then txtScience.Text = SciencePath

        ' Puts the stage labels and statistics into their pending look and the buttons into the
        ' idle state, keeping any paths just loaded.
        ResetUiForRun(clearInputsToo:=False)
        SetRunningState(False)
    End Sub

    ''' <summary>
    ''' Walks the control tree depth-first, attaching Control_Click to the container and then
    ''' recursing into each child.
    ''' </summary>
    Protected Sub HandleClickRecursive(ByVal Container As Control)
        ' Add Click handler to this container
        AddHandler Container.Click, AddressOf Me.Control_Click

        ' Add Click handler to all of the container's children
        For Each Child As Control In Container.Controls
            AddHandler Child.Click, AddressOf Me.Control_Click
            Call HandleClickRecursive(Child)
        Next
    End Sub

    Private Sub Control_Click(sender As Object, e As EventArgs)
        Me.BringToFront()
    End Sub

    Private Sub Form_MouseClick(sender As Object, e As MouseEventArgs) Handles Me.MouseClick
        PhotoRT.ExtendedBringToFront(Me)
    End Sub

    Private Sub Form_Activate(sender As Object, e As EventArgs) Handles Me.Activated
        PhotoRT.ExtendedBringToFront(Me)
    End Sub

    Private Sub Form_ResizeBeginChanged(sender As Object, e As EventArgs) Handles Me.ResizeBegin
        PhotoRT.ExtendedBringToFront(Me)
    End Sub

    Private Sub MyForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Moves each caret to the end so that the file name at the end of a long path is visible.
        txtReference.SelectionStart = txtReference.Text.Length
        txtReference.ScrollToCaret()
        txtScience.SelectionStart = txtScience.Text.Length
        txtScience.ScrollToCaret()
    End Sub

    Private Sub btnBrowseReference_Click(sender As Object, e As EventArgs) Handles btnBrowseReference.Click
        BrowseInto(txtReference)
    End Sub

    Private Sub btnBrowseScience_Click(sender As Object, e As EventArgs) Handles btnBrowseScience.Click
        BrowseInto(txtScience)
    End Sub

    ''' <summary>
    ''' Starts the dialog in the folder of the current path. GetDirectoryName can throw on a
    ''' malformed path; the empty Catch lets the dialog open in its default folder instead.
    ''' </summary>
    Private Sub BrowseInto(target As TextBox)
        Using ofd As New OpenFileDialog
            ofd.Filter = "FITS images (*.fit;*.fits)|*.fit;*.fits|All files (*.*)|*.*"
            If Not String.IsNullOrWhiteSpace(target.Text) Then
                Try
                    ofd.InitialDirectory = IO.Path.GetDirectoryName(target.Text)
                Catch
                End Try
            End If
            ' Only OK overwrites the text box; a cancelled dialog leaves the current path
            ' unchanged.
            If ofd.ShowDialog(Me) = DialogResult.OK Then
                target.Text = ofd.FileName
            End If
        End Using
    End Sub

    Private Sub btnAdvanced_Click(sender As Object, e As EventArgs) Handles btnAdvanced.Click
        pnlAdvanced.Visible = Not pnlAdvanced.Visible
        ' The button caption follows the panel state, so it always shows what the next click will
        ' do.
        btnAdvanced.Text = If(pnlAdvanced.Visible, "Advanced settings  (hide)", "Advanced settings")
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        ' Signals the worker so it stops at its next stage check.
        ' The form closes once the run has ended.
        If _running Then
            _cts?.Cancel()
            _closeRequested = True
            Return
        End If

        ' Reached only when no run is active.
        Me.ActiveControl = Nothing
        PhotoRT.PM.WriteMemoryToFile(False)

        PhotoRT.mDetectTransientsFormVisible = False
        CollectMemory()
        Me.Dispose()
        Application.DoEvents()

        Me.Close()
    End Sub

    ''' <summary>
    ''' Checks the trimmed paths, the reference first, and shows one warning for the first missing
    ''' file only.
    ''' </summary>
    Private Function ValidateInputs() As Boolean
        If Not IO.File.Exists(txtReference.Text.Trim()) Then
            MessageBox.Show(Me, "Reference image not found.", "Detect transients",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        If Not IO.File.Exists(txtScience.Text.Trim()) Then
            MessageBox.Show(Me, "Science image not found.", "Detect transients",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Opens the checked outputs, which the pipeline writes beside the science image, in image
    ''' windows.
    ''' </summary>
    Private Sub OpenRequestedOutputs()
        ' Each tuple pairs a checkbox with an output file name in the science image's folder;
        ' checked outputs are opened without first checking that the file exists.
        Dim Folder As String = IO.Path.GetDirectoryName(txtScience.Text.Trim())
        For Each Output In {(chkOpenDiff, "Sci_resamp_diff.fit"), (chkOpenSignificance, "diff_significance.fit"), (chkOpenResampRef, "Ref_resamp.fit"), (chkOpenResampSci, "Sci_resamp.fit")}
            If Output.Item1.Checked Then PhotoRT.OpenFITSimage(IO.Path.Combine(Folder, Output.Item2))
        Next
    End Sub


    ''' <summary>
    ''' Locks the path, browse and advanced controls while a run is active so inputs cannot change
    ''' mid-run. Process stays enabled and doubles as the cancel button.
    ''' </summary>
    Private Sub SetRunningState(running As Boolean)
        RunOnUi(Sub()
                    ' From the UI thread RunOnUi runs this inline, so the flag is set before
                    ' btnProcess_Click reaches its Await.
                    _running = running
                    If running Then
                        btnProcess.Text = "Cancel run"
                        progressBarMain.Style = ProgressBarStyle.Marquee
                    Else
                        btnProcess.Text = "Process"
                        progressBarMain.Style = ProgressBarStyle.Continuous
                        progressBarMain.Value = 0
                    End If
                    txtReference.Enabled = Not running
                    txtScience.Enabled = Not running
                    btnBrowseReference.Enabled = Not running
                    btnBrowseScience.Enabled = Not running
                    pnlAdvanced.Enabled = Not running
                    btnAdvanced.Enabled = Not running
                End Sub)
    End Sub

    Private Sub ResetUiForRun(clearInputsToo As Boolean)
        RunOnUi(Sub()
                    rtbLog.Clear()
                    dgvCandidates.Rows.Clear()
                    lblRejection.Text = ""
                    SetStatDirect(lblRegValue, "-", SystemColors.ControlText)
                    SetStatDirect(lblFramesValue, "-", SystemColors.ControlText)
                    SetStatDirect(lblCandValue, "-", SystemColors.ControlText)
                    lblCandHeader.Text = "Transient candidates"

                    SetStageDirect("Solve", StageState.Pending)
                    SetStageDirect("Resample", StageState.Pending)
                    SetStageDirect("Align", StageState.Pending)
                    SetStageDirect("Subtract", StageState.Pending)
                    SetStageDirect("Detect", StageState.Pending)

                    If clearInputsToo Then
                        txtReference.Clear()
                        txtScience.Clear()
                    End If
                End Sub)
    End Sub

    ''' <summary>
    ''' Off the UI thread, BeginInvoke posts the action without waiting, and posted actions run in
    ''' the order queued. Before the handle exists, or on the UI thread, the action runs
    ''' immediately.
    ''' </summary>
    Private Sub RunOnUi(action As Action)
        If Me.IsHandleCreated AndAlso Me.InvokeRequired Then
            Me.BeginInvoke(action)
        Else
            action()
        End If
    End Sub

    Public Sub AppendLog(text As String)
        RunOnUi(Sub()
                    ' Each line gets a local-time stamp, e.g. "[14:05:09] Solve: ...", and the log
                    ' scrolls to its end.
                    rtbLog.AppendText($"[{DateTime.Now:HH:mm:ss}] {text}{Environment.NewLine}")
                    rtbLog.SelectionStart = rtbLog.TextLength
                    rtbLog.ScrollToCaret()
                End Sub)
    End Sub

    Public Sub AppendLogBlock(block As String)
        RunOnUi(Sub()
                    rtbLog.AppendText(block)
                    ' Blocks get no timestamp; a trailing newline is added when missing so the
                    ' next AppendLog starts on a fresh line.
                    If Not block.EndsWith(Environment.NewLine) Then
                        rtbLog.AppendText(Environment.NewLine)
                    End If
                    rtbLog.SelectionStart = rtbLog.TextLength
                    rtbLog.ScrollToCaret()
                End Sub)
    End Sub

    ''' <summary>
    ''' Unknown stat names are silently ignored; a missing color falls back to ControlText.
    ''' </summary>
    Public Sub SetStat(which As String, value As String, Optional color As Color? = Nothing)
        RunOnUi(Sub()
                    Dim c = If(color, SystemColors.ControlText)
                    Select Case which
                        Case "Registration" : SetStatDirect(lblRegValue, value, c)
                        Case "Frames" : SetStatDirect(lblFramesValue, value, c)
                        Case "Candidates" : SetStatDirect(lblCandValue, value, c)
                    End Select
                End Sub)
    End Sub

    Private Sub SetStatDirect(lbl As Label, value As String, color As Color)
        lbl.Text = value
        lbl.ForeColor = color
    End Sub

    ''' <summary>
    ''' Pending shows grey plain text, Running blue bold with " ...", Done green with a check mark,
    ''' and Failed red bold with a cross.
    ''' </summary>
    Public Enum StageState
        Pending
        Running
        Done
        Failed
    End Enum

    Public Sub SetStage(name As String, state As StageState)
        RunOnUi(Sub() SetStageDirect(name, state))
    End Sub

    ''' <summary>
    ''' Unknown stage names are ignored. The caption is rebuilt from the name on each call, so
    ''' repeated state changes never stack prefixes or suffixes.
    ''' </summary>
    Private Sub SetStageDirect(name As String, state As StageState)
        Dim lbl = StageLabel(name)
        If lbl Is Nothing Then Exit Sub
        Select Case state
            Case StageState.Pending
                lbl.ForeColor = SystemColors.GrayText
                lbl.Font = New Font(lbl.Font, FontStyle.Regular)
                lbl.Text = name
            Case StageState.Running
                lbl.ForeColor = Color.FromArgb(0, 102, 204)
                lbl.Font = New Font(lbl.Font, FontStyle.Bold)
                lbl.Text = name & " ..."
            Case StageState.Done
                lbl.ForeColor = Color.FromArgb(0, 150, 60)
                lbl.Font = New Font(lbl.Font, FontStyle.Regular)
                lbl.Text = "✓ " & name
            Case StageState.Failed
                lbl.ForeColor = Color.FromArgb(200, 40, 40)
                lbl.Font = New Font(lbl.Font, FontStyle.Bold)
                lbl.Text = "✗ " & name
        End Select
    End Sub

    Private Function StageLabel(name As String) As Label
        Select Case name
            Case "Solve" : Return lblStageSolve
            Case "Resample" : Return lblStageResample
            Case "Align" : Return lblStageAlign
            Case "Subtract" : Return lblStageSubtract
            Case "Detect" : Return lblStageDetect
            Case Else : Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Invariant culture keeps '.' as the decimal separator, e.g. x 1023.456 shows "1023.46" and
    ''' sigma 7.46 shows "7.5". The argument order must match the grid's column order.
    ''' </summary>
    Public Sub AddCandidateRow(rank As Integer, raDec As String, x As Double, y As Double,
                               sigma As Double, fwhm As Double, elong As Double)
        RunOnUi(Sub()
                    Dim ci = Globalization.CultureInfo.InvariantCulture
                    dgvCandidates.Rows.Add(rank.ToString(), raDec,
                                           x.ToString("0.00", ci),
                                           y.ToString("0.00", ci),
                                           sigma.ToString("0.0", ci),
                                           fwhm.ToString("0.00", ci),
                                           elong.ToString("0.00", ci))
                End Sub)
    End Sub

    Public Sub SetRejectionSummary(text As String)
        ' Adds the "Rejected: " prefix to the text the caller supplies.
        RunOnUi(Sub() lblRejection.Text = "Rejected: " & text)
    End Sub

    Public Sub SetCandidateHeader(text As String)
        RunOnUi(Sub() lblCandHeader.Text = text)
    End Sub

    Private Sub Stage_Click(sender As Object, e As EventArgs) Handles lblStageSolve.Click, lblStageResample.Click,
                                                                      lblStageAlign.Click, lblStageSubtract.Click,
                                                                      lblStageDetect.Click
        ' A stage label's Tag holds the text searched for in the log; labels without a string Tag
        ' do nothing.
        Dim stageName = TryCast(DirectCast(sender, Label).Tag, String)
        If stageName Is Nothing Then Exit Sub
        JumpLogToStage(stageName)
    End Sub

    Private Sub JumpLogToStage(name As String)
        ' Finds the first occurrence from the start of the log; without MatchCase the search
        ' ignores case.
        Dim idx = rtbLog.Find(name, 0, RichTextBoxFinds.None)
        If idx >= 0 Then
            rtbLog.SelectionStart = idx
            rtbLog.ScrollToCaret()
            rtbLog.Focus()
        End If
    End Sub

#End Region

#Region "Run"

    ''' <summary>
    ''' While a run is active, a second click only requests cancellation. The worker stops at its
    ''' next check.
    ''' </summary>
    Private Async Sub btnProcess_Click(sender As Object, e As EventArgs) Handles btnProcess.Click
        If _running Then
            _cts?.Cancel()
            AppendLog("Cancellation requested - will stop after the current stage...")
            Return
        End If

        If Not ValidateInputs() Then Return

        ' A fresh source is needed for each run because the previous one was disposed in Finally.
        _cts = New CancellationTokenSource()

        ResetUiForRun(clearInputsToo:=False)
        SetRunningState(True)

        Try
            ' Passes the same trimmed paths that ValidateInputs checked.
            Await RunPipelineAsync(txtReference.Text.Trim(), txtScience.Text.Trim(), _cts.Token)
            AppendLog("Done.")
        Catch ex As OperationCanceledException
            AppendLog("Run cancelled.")
        Catch ex As Exception
            AppendLog("ERROR: " & ex.Message)
            MessageBox.Show(Me, ex.Message, "Detect transients",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The continuation after Await runs on the UI thread, so _running is already False
            ' when a pending close is replayed and btnClose_Click closes instead of cancelling
            ' again.
            SetRunningState(False)
            _cts?.Dispose()
            _cts = Nothing
            If _closeRequested Then
                _closeRequested = False
                btnClose_Click(btnClose, EventArgs.Empty)
            End If
        End Try
    End Sub

    Private Async Function RunPipelineAsync(refPath As String, sciPath As String, ct As CancellationToken) As Task

        ' Reads the settings on the UI thread before switching to the worker, which then works
        ' only with these copies.
        Dim Gain As Double = numGain.Value, ReadNoise As Double = numReadNoise.Value, Saturation As Double = numSaturation.Value
        Dim DetectThresh As Double = numDetectThresh.Value, StarMask As Double = numStarMask.Value
        ' Passing ct means a run cancelled before the task starts never runs and the Await throws
        ' OperationCanceledException.
        Await Task.Run(Sub()
                           ct.ThrowIfCancellationRequested()
                           SetStage("Solve", StageState.Running)
                           ' Solve only logs an assumption and is marked Done at once.
                           AppendLog("Solve: assuming Astrometry.net WCS+SIP already present.")
                           SetStage("Solve", StageState.Done)

                           ' The pipeline runs the Resample, Align, Subtract and Detect stages and
                           ' shows them and its results here.
                           If Not ImageSubtractionTest_Swarp_Hotpants.RunTest(refPath, sciPath, Gain, ReadNoise, Saturation, DetectThresh, StarMask, Me, ct) Then
                               ' On a False result, cancellation is rethrown first so it is
                               ' reported as "Run cancelled." rather than as a failure.
                               ct.ThrowIfCancellationRequested()
                               Throw New Exception("Image subtraction failed; see the progress log.")
                           End If
                           SetStage("Detect", StageState.Done)

                           ' The checkboxes are read and the windows opened on the UI thread.
                           ' BeginInvoke may let the task finish before they open.
                           RunOnUi(Sub() OpenRequestedOutputs())
                       End Sub, ct)
    End Function

#End Region

End Class
