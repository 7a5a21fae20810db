''' <summary>
''' Shows the report and rejection settings held in PhotoRT.PM.MainLevel and writes each edit
''' straight back, saving through PhotoRT.PM.WriteMemoryToFile after every change. Initialize copies
''' the stored values into the controls while FormLoaded is False, so change handlers raised by that
''' copy return early instead of writing the values back. Check boxes and radio buttons store on
''' every CheckedChanged. Numeric text boxes are checked on Leave and stored only when their text is
''' numeric and within range. Loading and closing toggle PhotoRT.mReportsSettingsFormVisible, and
''' click, activation and resize events route the form to PhotoRT.ExtendedBringToFront.
''' </summary>
Public Class ReportsSettingsForm
    ''' <summary>
    ''' Gate for every change handler. While False, control changes come from code filling the form
    ''' rather than from the user, so they are not written to the settings.
    ''' </summary>
    Public FormLoaded As Boolean
    Private Sub Form_Loading(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Runs on first load. It makes the form an MDI child, opens the handler gate, tells the
        ' main window the form is visible so its menu can update, then hooks click handling on
        ' every control.
        Me.MdiParent = PhotoRT
        Me.FormLoaded = True
        PhotoRT.mReportsSettingsFormVisible = True
        Call PhotoRT.UpdateMainMenuItemsVisibility()
        Call HandleClickRecursive(Me)
    End Sub
    ''' <summary>
    ''' Walks the control tree depth first and attaches Control_Click to the container and every
    ''' descendant. A click on any label, box or panel, not just the bare form, then raises the
    ''' window.
    ''' </summary>
    Protected Sub HandleClickRecursive(Container As Control)
        AddHandler Container.Click, AddressOf Control_Click
        For Each childControl As Control In Container.Controls
            AddHandler childControl.Click, AddressOf Control_Click
            HandleClickRecursive(childControl)
        Next
    End Sub
    Private Sub Control_Click(sender As Object, e As EventArgs)
        Me.BringToFront()
    End Sub
    ''' <summary>
    ''' Handles FormClosing, not a button click. Any exception is swallowed, so a failed save or
    ''' cleanup never blocks the window from closing.
    ''' </summary>
    Private Sub Close_Click(sender As Object, e As EventArgs) Handles MyBase.FormClosing
        Try
            ' Clearing the active control takes focus off the current text box and raises its
            ' Leave handler. A value typed but not yet committed is stored before the final write
            ' below.
            Me.ActiveControl = Nothing
            PhotoRT.PM.WriteMemoryToFile(False)
            PhotoRT.mReportsSettingsFormVisible = False
            Call CollectMemory()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' This handler and the two after it pass the form to PhotoRT.ExtendedBringToFront on mouse
    ''' click, activation and the start of a resize.
    ''' </summary>
    Private Sub Form_MouseClick(sender As Object, e As MouseEventArgs) Handles MyBase.MouseClick
        PhotoRT.ExtendedBringToFront(Me)
    End Sub
    Private Sub Form_Activate(sender As Object, e As EventArgs) Handles Me.Activated
        PhotoRT.ExtendedBringToFront(Me)
    End Sub
    Private Sub Form_ResizeBeginChanged(sender As Object, e As EventArgs) Handles Me.ResizeBegin
        PhotoRT.ExtendedBringToFront(Me)
    End Sub
    ''' <summary>
    ''' Fills every control from MainLevel and is meant to be called before the form is shown. It
    ''' ends with the gate open and the form in front.
    ''' </summary>
    Public Sub Initialize()
        ' A failing assignment is skipped and the following ones still run, so one bad stored
        ' value leaves only its own control unfilled.
        On Error Resume Next

        Me.MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
        ' Closes the gate first, because each assignment below raises a CheckedChanged or
        ' TextChanged handler that would otherwise write the same value back and save the file
        ' once per control.
        Me.FormLoaded = False

        ' Shows the current settings file name without its extension. Edits on this form go to
        ' that file.
        Me.ReportSettingsSave_Lbl.Text = "Settings are automatically saved to the current Settings file (" & RemoveFileExtension(PhotoRT.PhoransoSettingsFile) & ")"

        Me.Settings_AAVSOComment_TB.Text = PhotoRT.PM.MainLevel.AAVSOComment

        Me.Settings_AAVSOReportsMerge_CB.Checked = PhotoRT.PM.MainLevel.AAVSOReportsMerge
        Me.Settings_SortPerFilter_CB.Checked = PhotoRT.PM.MainLevel.SortPerFilter
        Me.Settings_ZALVONORHeader_TB.Text = PhotoRT.PM.MainLevel.ZALVONORHeader
        Me.Settings_AAVSOReport_CB.Checked = PhotoRT.PM.MainLevel.AAVSOReport
        Me.Settings_ZALVONORReport_CB.Checked = PhotoRT.PM.MainLevel.ZALVONORReport
        Me.Settings_XLSReport_CB.Checked = PhotoRT.PM.MainLevel.ExcelReport
        Me.Settings_CSVLC_CB.Checked = PhotoRT.PM.MainLevel.CSVReport
        Me.Settings_RejectFlatness_CB.Checked = PhotoRT.PM.MainLevel.RejectFlatness
        Me.Settings_RejectADU_CB.Checked = PhotoRT.PM.MainLevel.RejectADU
        Me.Settings_RejectSNR_CB.Checked = PhotoRT.PM.MainLevel.RejectSNR
        ' The three threshold values are numbers placed into Text by implicit conversion, so their
        ' display format follows the current culture.
        Me.Settings_RejectFlatness_TB.Text = PhotoRT.PM.MainLevel.RejectFlatnessValue
        Me.Settings_RejectADU_TB.Text = PhotoRT.PM.MainLevel.RejectADUValue
        Me.Settings_RejectSNR_TB.Text = PhotoRT.PM.MainLevel.RejectSNRValue
        ' Each time-scale button is loaded from its own flag, so the last of these lines with a
        ' True flag decides which button ends up checked.
        Me.Settings_Time_JD_RB.Checked = PhotoRT.PM.MainLevel.TimeJD
        Me.Settings_Time_HJD_RB.Checked = PhotoRT.PM.MainLevel.TimeHJD
        Me.Settings_Time_BJD_RB.Checked = PhotoRT.PM.MainLevel.TimeBJD
        Me.Settings_ShortFileNames_CB.Checked = PhotoRT.PM.MainLevel.ShortFileNames
        Me.Settings_MRReportsOptimalRadius_CB.Checked = PhotoRT.PM.MainLevel.MultipleRingsetsReportsOptimalRadiusOnly

        ' The label text depends only on AllowFainterThan, which this form reads but never
        ' changes.
        If PhotoRT.PM.MainLevel.AllowFainterThan Then
            Me.StarTooFaint_Lbl.Text = "(star too faint; report as Fainther-than obs)"
        Else
            Me.StarTooFaint_Lbl.Text = "(star too faint)"
        End If

        ' A stored zero is treated as unset and replaced with 37, the same fallback the
        ' leap-second box uses. This change goes into memory but is not saved until a later write.
        If PhotoRT.PM.MainLevel.LeapSecs = 0 Then
            PhotoRT.PM.MainLevel.LeapSecs = 37
        End If
        Me.Settings_Time_LeapSec_TB.Text = PhotoRT.PM.MainLevel.LeapSecs

        ' Reopens the gate only after every control holds its stored value, so later changes are
        ' user edits.
        Me.FormLoaded = True

        PhotoRT.ExtendedBringToFront(Me)
    End Sub
    ''' <summary>
    ''' The header is stored both on Leave and on every keystroke below. Each keystroke therefore
    ''' triggers a full settings write.
    ''' </summary>
    Private Sub Settings_ZALVONORHeader_TB_LostFocus(sender As Object, e As EventArgs) Handles Settings_ZALVONORHeader_TB.Leave
        If Not Me.FormLoaded Then Exit Sub
        PhotoRT.PM.MainLevel.ZALVONORHeader = Settings_ZALVONORHeader_TB.Text
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub
    Private Sub Settings_ZALVONORHeader_TB_TextChanged(sender As Object, e As EventArgs) Handles Settings_ZALVONORHeader_TB.TextChanged
        If Not Me.FormLoaded Then Exit Sub

        PhotoRT.PM.MainLevel.ZALVONORHeader = Settings_ZALVONORHeader_TB.Text
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub
    Private Sub Settings_AAVSOReport_CB_CheckedChanged(sender As Object, e As EventArgs) Handles Settings_AAVSOReport_CB.CheckedChanged
        If Not Me.FormLoaded Then Exit Sub

        PhotoRT.PM.MainLevel.AAVSOReport = Settings_AAVSOReport_CB.Checked
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub
    Private Sub Settings_ZALVONORReport_CB_CheckedChanged(sender As Object, e As EventArgs) Handles Settings_ZALVONORReport_CB.CheckedChanged
        If Not Me.FormLoaded Then Exit Sub

        PhotoRT.PM.MainLevel.ZALVONORReport = Settings_ZALVONORReport_CB.Checked
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub
    Private Sub Settings_ExcelReport_CB_CheckedChanged(sender As Object, e As EventArgs) Handles Settings_XLSReport_CB.CheckedChanged
        If Not Me.FormLoaded Then Exit Sub
        PhotoRT.PM.MainLevel.ExcelReport = Settings_XLSReport_CB.Checked
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub
    Private Sub Settings_CSVSLC_CB_CheckedChanged(sender As Object, e As EventArgs) Handles Settings_CSVLC_CB.CheckedChanged
        If Not Me.FormLoaded Then Exit Sub
        PhotoRT.PM.MainLevel.CSVReport = Settings_CSVLC_CB.Checked
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    Private Sub Settings_ShortFileNames_CB_CheckedChanged(sender As Object, e As EventArgs) Handles Settings_ShortFileNames_CB.CheckedChanged
        Try
            If Not Me.FormLoaded Then Exit Sub
            PhotoRT.PM.MainLevel.ShortFileNames = Settings_ShortFileNames_CB.Checked
            PhotoRT.PM.WriteMemoryToFile(False)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' CheckedChanged fires when a button is unchecked as well as checked, so each flag follows its
    ''' own button, including back to False.
    ''' </summary>
    Private Sub Settings_Time_JD_RB_CheckedChanged(sender As Object, e As EventArgs) Handles Settings_Time_JD_RB.CheckedChanged
        If Not Me.FormLoaded Then Exit Sub
        PhotoRT.PM.MainLevel.TimeJD = Settings_Time_JD_RB.Checked
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub
    Private Sub Settings_Time_HJD_RB_CheckedChanged(sender As Object, e As EventArgs) Handles Settings_Time_HJD_RB.CheckedChanged
        If Not Me.FormLoaded Then Exit Sub
        PhotoRT.PM.MainLevel.TimeHJD = Settings_Time_HJD_RB.Checked
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub
    Private Sub Settings_Time_BJD_RB_CheckedChanged(sender As Object, e As EventArgs) Handles Settings_Time_BJD_RB.CheckedChanged
        If Not Me.FormLoaded Then Exit Sub
        PhotoRT.PM.MainLevel.TimeBJD = Settings_Time_BJD_RB.Checked
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub
    ''' <summary>
    ''' Accepts only numbers from 0 to 100. Anything else resets the box to 37 without storing it,
    ''' so the stored value keeps its previous setting until the box is left again with a valid
    ''' entry.
    ''' </summary>
    Private Sub Settings_Time_LeapSec_TB_LostFocus(sender As Object, e As EventArgs) Handles Settings_Time_LeapSec_TB.Leave
        If Not Me.FormLoaded Then Exit Sub

        If Not IsNumeric(Me.Settings_Time_LeapSec_TB.Text) Then
            Me.Settings_Time_LeapSec_TB.Text = "37"
        ElseIf CDbl(Me.Settings_Time_LeapSec_TB.Text) < 00 Then
            Me.Settings_Time_LeapSec_TB.Text = "37"
        ElseIf CDbl(Me.Settings_Time_LeapSec_TB.Text) > 100 Then
            Me.Settings_Time_LeapSec_TB.Text = "37"
        Else
            ' CInt rounds a fractional entry to an even integer on ties: "36.5" is stored as 36
            ' and "37.5" as 38. The box keeps the typed text.
            PhotoRT.PM.MainLevel.LeapSecs = CInt(Me.Settings_Time_LeapSec_TB.Text)
            PhotoRT.PM.WriteMemoryToFile(False)
        End If
    End Sub
    Private Sub Settings_RejectFlatness_CB_CheckedChanged(sender As Object, e As EventArgs) Handles Settings_RejectFlatness_CB.CheckedChanged
        If Not Me.FormLoaded Then Exit Sub
        PhotoRT.PM.MainLevel.RejectFlatness = Settings_RejectFlatness_CB.Checked
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub
    Private Sub Settings_RejectADU_CB_CheckedChanged(sender As Object, e As EventArgs) Handles Settings_RejectADU_CB.CheckedChanged
        If Not Me.FormLoaded Then Exit Sub
        PhotoRT.PM.MainLevel.RejectADU = Settings_RejectADU_CB.Checked
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub
    Private Sub Settings_RejectSNR_CB_CheckedChanged(sender As Object, e As EventArgs) Handles Settings_RejectSNR_CB.CheckedChanged
        If Not Me.FormLoaded Then Exit Sub
        PhotoRT.PM.MainLevel.RejectSNR = Settings_RejectSNR_CB.Checked
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub
    ''' <summary>
    ''' Accepts 0.0 to 1.0. Text that is not numeric or lies above the range becomes "1.0", and text
    ''' below it becomes "0.0". The corrected text is only displayed: with "1.5" the box shows
    ''' "1.0", but RejectFlatnessValue stays as it was until the next Leave.
    ''' </summary>
    Private Sub Settings_RejectFlatness_TB_Leave(sender As Object, e As EventArgs) Handles Settings_RejectFlatness_TB.Leave
        If Not Me.FormLoaded Then Exit Sub
        If Not IsNumeric(Me.Settings_RejectFlatness_TB.Text) Then
            Me.Settings_RejectFlatness_TB.Text = "1.0"
        ElseIf CDbl(Me.Settings_RejectFlatness_TB.Text) < 0.0 Then
            Me.Settings_RejectFlatness_TB.Text = "0.0"
        ElseIf CDbl(Me.Settings_RejectFlatness_TB.Text) > 1.0 Then
            Me.Settings_RejectFlatness_TB.Text = "1.0"
        Else
            PhotoRT.PM.MainLevel.RejectFlatnessValue = CDbl(Me.Settings_RejectFlatness_TB.Text)
            PhotoRT.PM.WriteMemoryToFile(False)
        End If
    End Sub
    ''' <summary>
    ''' Has no upper limit. Text that is not numeric or is negative is replaced by "65535" on screen
    ''' without being stored.
    ''' </summary>
    Private Sub Settings_RejectADU_TB_Leave(sender As Object, e As EventArgs) Handles Settings_RejectADU_TB.Leave
        If Not Me.FormLoaded Then Exit Sub
        If Not IsNumeric(Me.Settings_RejectADU_TB.Text) Then
            Me.Settings_RejectADU_TB.Text = "65535"
        ElseIf CDbl(Me.Settings_RejectADU_TB.Text) < 0 Then
            Me.Settings_RejectADU_TB.Text = "65535"
        Else
            PhotoRT.PM.MainLevel.RejectADUValue = CDbl(Me.Settings_RejectADU_TB.Text)
            PhotoRT.PM.WriteMemoryToFile(False)
        End If
    End Sub
    ''' <summary>
    ''' Accepts 0 to 1000. Text that is not numeric or falls outside that range shows "3" and is not
    ''' stored, so "1500" leaves RejectSNRValue unchanged.
    ''' </summary>
    Private Sub Settings_RejectSNR_TB_Leave(sender As Object, e As EventArgs) Handles Settings_RejectSNR_TB.Leave
        If Not Me.FormLoaded Then Exit Sub
        If Not IsNumeric(Me.Settings_RejectSNR_TB.Text) Then
            Me.Settings_RejectSNR_TB.Text = "3"
        ElseIf CDbl(Me.Settings_RejectSNR_TB.Text) < 0.0 Then
            Me.Settings_RejectSNR_TB.Text = "3"
        ElseIf CDbl(Me.Settings_RejectSNR_TB.Text) > 1000.0 Then
            Me.Settings_RejectSNR_TB.Text = "3"
        Else
            PhotoRT.PM.MainLevel.RejectSNRValue = CDbl(Me.Settings_RejectSNR_TB.Text)
            PhotoRT.PM.WriteMemoryToFile(False)
        End If
    End Sub
    ''' <summary>
    ''' Every "#" becomes a space before storing, so the stored comment never contains "#". The box
    ''' itself still shows what was typed.
    ''' </summary>
    Private Sub Settings_AAVSOComment_TB_Leave(sender As Object, e As EventArgs) Handles Settings_AAVSOComment_TB.Leave
        If Not Me.FormLoaded Then Exit Sub
        PhotoRT.PM.MainLevel.AAVSOComment = Base.ReplaceInStr(Me.Settings_AAVSOComment_TB.Text, "#", " ")
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub
    Private Sub Settings_AAVSOReportsMerge_CB_CheckedChanged(sender As Object, e As EventArgs) Handles Settings_AAVSOReportsMerge_CB.CheckedChanged
        If Not Me.FormLoaded Then Exit Sub
        PhotoRT.PM.MainLevel.AAVSOReportsMerge = Settings_AAVSOReportsMerge_CB.Checked
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub
    Private Sub Settings_SortPerFilter_CB_CheckedChanged(sender As Object, e As EventArgs) Handles Settings_SortPerFilter_CB.CheckedChanged
        If Not Me.FormLoaded Then Exit Sub
        PhotoRT.PM.MainLevel.SortPerFilter = Settings_SortPerFilter_CB.Checked
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub
    Private Sub Settings_MRReportsOptimalRadius_CB_CheckedChanged(sender As Object, e As EventArgs) Handles Settings_MRReportsOptimalRadius_CB.CheckedChanged
        If Not Me.FormLoaded Then Exit Sub
        PhotoRT.PM.MainLevel.MultipleRingsetsReportsOptimalRadiusOnly = Settings_MRReportsOptimalRadius_CB.Checked
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

End Class
