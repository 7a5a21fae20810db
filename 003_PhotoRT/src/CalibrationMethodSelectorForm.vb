''' <summary>
''' Lets the user choose the calibration method (standard, advanced or custom, with a custom
''' sub-choice) held in the main PhotoRT window's shared persistent memory. It also keeps every open
''' copy of this form, and the calibrate-files form, in step with that choice. Initialize must run
''' first: it links the owning photometry form, shows this window as an MDI child and loads the
''' stored choice into the controls. Each user change writes to PM.Calibration, refreshes the
''' calibrate-files form if it is visible, then pushes the value into the other visible selector
''' forms. FormIsLoading silences the change handlers while code sets the controls, so a refresh
''' never writes back or recurses.
''' </summary>
Public Class CalibrationMethodSelectorForm
    ''' <summary>
    ''' Starts True so change events raised before Initialize finishes are ignored.
    ''' </summary>
    Private FormIsLoading As Boolean = True
    Private ParentPhotometryForm As PhotometryForm

#Region "Form Load Function"

    Private Sub Form_Loading(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Try
            StartPosition = FormStartPosition.Manual
            ' Puts the window at the primary screen's far bottom-right corner; Initialize moves it
            ' beside the parent form once it is shown.
            Dim TopLeft As New Point(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)
            Location = TopLeft
            MdiParent = My.Forms.PhotoRT

            My.Forms.PhotoRT.UpdateMainMenuItemsVisibility()

            ' Subscribes the form and every nested control, so a click anywhere brings this window
            ' to the front.
            HandleClickRecursive(Me)
        Catch ex As Exception
        End Try
    End Sub

    Protected Sub HandleClickRecursive(ByVal Container As Control)
        AddHandler Container.Click, AddressOf Control_Click
        For Each ctl As Control In Container.Controls
            AddHandler ctl.Click, AddressOf Control_Click
            HandleClickRecursive(ctl)
        Next
    End Sub

    Private Sub Control_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.BringToFront()
    End Sub

    Private Sub Form_Close(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            WaitCursor(False)
            ParentPhotometryForm.mCalibrationMethodSelectorFormVisible = False

            ' Saves the selection to the settings file. If this throws, the catch only warns the
            ' user and the form still closes.
            My.Forms.PhotoRT.PM.WriteMemoryToFile(False)

            CollectMemory()
        Catch ex As Exception
            MessageBox.Show("The calibration selection could not be saved to the Settings file: " & ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub Form_Activate(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Activated
        My.Forms.PhotoRT.ExtendedBringToFront(Me)
    End Sub
#End Region

    Public Function Initialize(mParentPhotometryForm As PhotometryForm) As Boolean
        Try
            ' Set again because Initialize may run on a form that has already loaded; it stays
            ' True while the controls are filled from memory.
            FormIsLoading = True
            ParentPhotometryForm = mParentPhotometryForm
            ParentPhotometryForm.mCalibrationMethodSelectorFormVisible = True

            PhotometrySettingsSave_Lbl.Text = "Your selection is automatically saved to the current Settings file (" & RemoveFileExtension(My.Forms.PhotoRT.PhoransoSettingsFile) & ")"

            MdiParent = My.Forms.PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
            Show()
            ParentChildWindowPlacement(ParentPhotometryForm, Me, eWindowPlacementMethod.cTopRightPlacement)
            UpdateCalibrationMethodFields()
            FormIsLoading = False

            Return True
        Catch ex As Exception
            ' Cleared on failure so later user changes are still stored.
            FormIsLoading = False
            Return False
        End Try
    End Function

    Private Sub StandardCalibration_RB_CheckedChanged(sender As Object, e As EventArgs) Handles StandardCalibration_RB.CheckedChanged
        If FormIsLoading Then Exit Sub
        My.Forms.PhotoRT.PM.Calibration.CalibrationMethod = PersistentMemory.eCalibrationMethod.cStandard
        If My.Forms.PhotoRT.CalibrateFilesFormVisible Then My.Forms.PhotoRT.CalibrateFilesForm.UpdateCalibrationMethodFields()
        UpdateVisibleCalibrationMethodSelectorForms()
    End Sub

    Private Sub AdvancedCalibration_RB_CheckedChanged(sender As Object, e As EventArgs) Handles AdvancedCalibration_RB.CheckedChanged
        If FormIsLoading Then Exit Sub
        My.Forms.PhotoRT.PM.Calibration.CalibrationMethod = PersistentMemory.eCalibrationMethod.cAdvanced
        If My.Forms.PhotoRT.CalibrateFilesFormVisible Then My.Forms.PhotoRT.CalibrateFilesForm.UpdateCalibrationMethodFields()
        UpdateVisibleCalibrationMethodSelectorForms()
    End Sub

    Private Sub CustomCalibration_RB_CheckedChanged(sender As Object, e As EventArgs) Handles CustomCalibration_RB.CheckedChanged
        If FormIsLoading Then Exit Sub
        My.Forms.PhotoRT.PM.Calibration.CalibrationMethod = PersistentMemory.eCalibrationMethod.cCustom
        If My.Forms.PhotoRT.CalibrateFilesFormVisible Then My.Forms.PhotoRT.CalibrateFilesForm.UpdateCalibrationMethodFields()
        UpdateVisibleCalibrationMethodSelectorForms()
    End Sub

    Private Sub CustomCalibration_CB_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CustomCalibration_CB.SelectedIndexChanged
        If FormIsLoading Then Exit Sub

        ' Index 0 maps to flat correction only and 1 to dark and flat correction; any other index,
        ' such as -1, leaves the custom sub-method unchanged.
        Select Case CustomCalibration_CB.SelectedIndex
            Case 0 : My.Forms.PhotoRT.PM.Calibration.CustomCalibrationMethod = PersistentMemory.eCustomCalibrationMethod.cFlatCorrectionOnly
            Case 1 : My.Forms.PhotoRT.PM.Calibration.CustomCalibrationMethod = PersistentMemory.eCustomCalibrationMethod.cDarkAndFlatCorrectionOnly
        End Select

        ' Choosing a custom sub-method also selects Custom. If the button was already checked, no
        ' CheckedChanged event fires, so the next line stores cCustom directly.
        CustomCalibration_RB.Checked = True
        My.Forms.PhotoRT.PM.Calibration.CalibrationMethod = PersistentMemory.eCalibrationMethod.cCustom
        If My.Forms.PhotoRT.CalibrateFilesFormVisible Then My.Forms.PhotoRT.CalibrateFilesForm.UpdateCalibrationMethodFields()
        UpdateVisibleCalibrationMethodSelectorForms()
    End Sub

    Public Sub UpdateCalibrationMethodFields()
        ' Saves and restores the flag, so the call is correct both inside Initialize (already
        ' True) and when another form calls it (False).
        Dim RestoreFormLoadingState As Boolean = FormIsLoading
        FormIsLoading = True

        ' Converts the stored enum straight to an index, the reverse of the mapping in
        ' CustomCalibration_CB_SelectedIndexChanged.
        CustomCalibration_CB.SelectedIndex = My.Forms.PhotoRT.PM.Calibration.CustomCalibrationMethod

        Select Case My.Forms.PhotoRT.PM.Calibration.CalibrationMethod
            Case PersistentMemory.eCalibrationMethod.cStandard : StandardCalibration_RB.Checked = True
            Case PersistentMemory.eCalibrationMethod.cAdvanced : AdvancedCalibration_RB.Checked = True
            Case PersistentMemory.eCalibrationMethod.cCustom : CustomCalibration_RB.Checked = True
        End Select

        FormIsLoading = RestoreFormLoadingState
    End Sub

    Private Sub UpdateVisibleCalibrationMethodSelectorForms()
        Try
            Dim VisibleForms As New List(Of CalibrationMethodSelectorForm)
            VisibleForms = GetVisibleFormsOfType(Of CalibrationMethodSelectorForm)()

            For Each I In VisibleForms
                ' Skips this form, which already shows the change. The target form's own flag
                ' blocks its handlers, so the update does not bounce back.
                If I IsNot Me Then I.UpdateCalibrationMethodFields()
            Next I
        Catch ex As Exception
        End Try
    End Sub

End Class
