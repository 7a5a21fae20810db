' Shows and edits photometry options that live in PhotoRT.PM.MainLevel and PhotoRT.PM.IDCard,
' inside the PhotoRT MDI window. Initialize copies the model into the controls while FormLoaded is
' False, so the change handlers ignore those assignments, and then raises the flag. From then on
' each handler copies its control's value back into the model and calls
' PhotoRT.PM.WriteMemoryToFile(False) straight away, so every edit is saved as it happens. The two
' star-aperture radio buttons and the multiple-ringsets checkbox are kept exclusive through
' Set_MultipleRingsets_GB_Visibility and the checkbox handler. On closing, the form closes its
' filter-mapping form, saves once more and clears the visibility flag that PhotoRT reads.
Option Compare Text

Public Class PhotometrySettingsForm 
    ''' <summary>
    ''' Gate checked first by every change handler. It is False while Initialize fills the controls,
    ''' and the multiple-ringsets handler lowers it for a moment so that its own radio changes do
    ''' not run their handlers.
    ''' </summary>
    Public FormLoaded As Boolean

    Private mFilterKeywordMappingForm As FilterMappingForm

    ''' <summary>
    ''' This class only reads the flag: on closing and on the mapping button, to close or raise the
    ''' existing mapping form instead of making another. Being public, it can be set from outside.
    ''' </summary>
    Public mFilterKeywordMappingFormVisible As Boolean = False

    ''' <summary>
    ''' Created on the first switch to FWHM mode, reused after that, and disposed when the form
    ''' closes.
    ''' </summary>
    Private mToolTip As System.Windows.Forms.ToolTip

    ''' <summary>
    ''' Runs when the form is first shown. It registers the form as open with PhotoRT so the main
    ''' menu can update, and wires click-to-front on every control.
    ''' </summary>
    Private Sub Form_Loading(sender As Object, e As System.EventArgs) Handles Me.Load

        Me.MdiParent = PhotoRT
        FormLoaded = True
        PhotoRT.mPhotometrySettingsFormVisible = True
        PhotoRT.UpdateMainMenuItemsVisibility()
        '
        HandleClickRecursive(Me)

    End Sub 'Form_Loading

    ''' <summary>
    ''' Adds Control_Click to the container, then walks its children depth first. A click on the
    ''' form or on any nested control present at that moment raises the form; controls added later
    ''' are not wired.
    ''' </summary>
    Protected Sub HandleClickRecursive(Container As Control)
        AddHandler Container.Click, AddressOf Control_Click
        For Each ctrl As Control In Container.Controls
            AddHandler ctrl.Click, AddressOf Control_Click
            HandleClickRecursive(ctrl)
        Next
    End Sub

    Private Sub Control_Click(sender As Object, e As EventArgs)
        Me.BringToFront()
    End Sub


    ''' <summary>
    ''' Handles FormClosing, not a button. The mapping form is closed before the final save. If
    ''' anything throws, the visibility flag is still cleared so PhotoRT does not treat the form as
    ''' open, and the close goes ahead because nothing cancels it.
    ''' </summary>
    Private Sub Close_Click(sender As Object, e As System.EventArgs) Handles Me.FormClosing

        Try ' to get rid of this form

            If mFilterKeywordMappingFormVisible Then
                mFilterKeywordMappingForm.Close()
            End If

            PhotoRT.PM.WriteMemoryToFile(False)
            PhotoRT.mPhotometrySettingsFormVisible = False

            If mToolTip IsNot Nothing Then
                mToolTip.Dispose()
                mToolTip = Nothing
            End If

            Call Base.CollectMemory()

        Catch ex As Exception
            PhotoRT.mPhotometrySettingsFormVisible = False
        End Try

    End Sub

    ''' <summary>
    ''' A click on the form's own surface, activation and the start of a resize all go through
    ''' PhotoRT.ExtendedBringToFront, whereas clicks on child controls use plain BringToFront.
    ''' </summary>
    Private Sub Form_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        PhotoRT.ExtendedBringToFront(Me)
    End Sub

    Private Sub Form_Activate(sender As System.Object, e As System.EventArgs) Handles Me.Activated
        PhotoRT.ExtendedBringToFront(Me)
    End Sub 'Form_Activate

    Private Sub Form_ResizeBeginChanged(sender As Object, e As EventArgs) Handles Me.ResizeBegin
        PhotoRT.ExtendedBringToFront(Me)
    End Sub

    ''' <summary>
    ''' Must run before the user edits anything. On Error Resume Next skips any assignment that
    ''' throws, for example a stored value outside a NumericUpDown's Minimum or Maximum, and that
    ''' control keeps its designer value.
    ''' </summary>
    Public Sub Initialize()

        On Error Resume Next

        Me.MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
        ' Every assignment below raises CheckedChanged or ValueChanged; with the flag down, the
        ' handlers return at once instead of writing back and saving for each control.
        FormLoaded = False


        PhotometrySettingsSave_Lbl.Text = "Settings are automatically saved to the current Settings file (" & Base.RemoveFileExtension(PhotoRT.PhoransoSettingsFile) & ")"

        ' If neither aperture flag is stored as True, neither radio is set here.
        ' Set_MultipleRingsets_GB_Visibility then turns that state into multiple ringsets.
        If (PhotoRT.PM.MainLevel.StarAperturePix_RBChecked = True) Then
            Settings_StarAperturePix_RB.Checked = True
        ElseIf (PhotoRT.PM.MainLevel.StarApertureFWHM_RBChecked = True) Then
            Settings_StarApertureFWHM_RB.Checked = True
        End If
        Settings_EnsembleMaster_RB.Checked = PhotoRT.PM.MainLevel.EnsembleMasterRBChecked
        Settings_EnsembleMean_RB.Checked = PhotoRT.PM.MainLevel.EnsembleMeanRBChecked
        Settings_EnsembleWMean_RB.Checked = PhotoRT.PM.MainLevel.EnsembleWMeanRBChecked
        Settings_AllowFainterThan_RB.Checked = PhotoRT.PM.MainLevel.AllowFainterThan
        Settings_PositionAperture_RB.Checked = PhotoRT.PM.MainLevel.PositionApertureOnCoordinates
        Settings_HighProperMotion_RB.Checked = PhotoRT.PM.MainLevel.HighProperMotionTargetStar
        ' The stored Double is turned into text by implicit conversion; the Leave handler parses
        ' it back with CDbl.
        Settings_StarApertureFWHMfactor_TB.Text = PhotoRT.PM.MainLevel.StarApertureFWHMfactor
        Settings_ExcludeStars_CB.Checked = PhotoRT.PM.IDCard.ExcludeStars
        Settings_StarAperturePix_UD.Value = PhotoRT.PM.MainLevel.ApertureRings_Aperture
        Settings_Gap_UD.Value = PhotoRT.PM.MainLevel.ApertureRings_Gap
        Settings_SkyAnnulus_UD.Value = PhotoRT.PM.MainLevel.ApertureRings_Annulus
        Settings_SkyBGMean_RB.Checked = PhotoRT.PM.MainLevel.SkyBGMeanChecked
        Settings_SkyBgMedian_RB.Checked = PhotoRT.PM.MainLevel.SkyBGMedianChecked
        Settings_Pedestal_TB.Text = PhotoRT.PM.MainLevel.Pedestal
        Settings_Pedestal_CB.Checked = PhotoRT.PM.MainLevel.PedestalChecked
        Settings_MultipleRingsets_CB.Checked = PhotoRT.PM.MainLevel.MultipleRingsetsEnabled
        Settings_MultipleRingsets_FromPixels_UD.Value = PhotoRT.PM.MainLevel.MultipleRingsetsFromPixels
        Settings_MultipleRingsets_ToPixels_UD.Value = PhotoRT.PM.MainLevel.MultipleRingsetsToPixels
        Settings_MultipleRingsets_StepSize_UD.Value = PhotoRT.PM.MainLevel.MultipleRingsetsStepSize
        Settings_Extinction_CB.Checked = PhotoRT.PM.MainLevel.ApplyExtinctionCorrection
        Settings_Transformation_CB.Checked = PhotoRT.PM.MainLevel.ApplyTransformationCorrection

        ' A stored wait of 0 is replaced in the model itself, so a fresh settings set shows 3. The
        ' change is only saved by a later write.
        If PhotoRT.PM.MainLevel.WaitDuration = 0 Then
            PhotoRT.PM.MainLevel.WaitDuration = 3
        End If
        Settings_WaitDuration_UD.Value = PhotoRT.PM.MainLevel.WaitDuration
        Settings_LiveMode_Duration_RB.Checked = PhotoRT.PM.MainLevel.LiveModeDurationChecked
        Settings_LiveMode_StopTime_RB.Checked = PhotoRT.PM.MainLevel.LiveModeStopTimeChecked
        ' Date and time are split over two pickers. The time picker gets today's UTC date plus the
        ' stored time of day, but only its TimeOfDay is read back by the picker handlers.
        Settings_LiveMode_StopDate_DTP.Value = PhotoRT.PM.MainLevel.LiveModeStopDateTime.Date
        Dim reqTime As TimeSpan = PhotoRT.PM.MainLevel.LiveModeStopDateTime.TimeOfDay
        Settings_LiveMode_StopTime_DTP.Value = DateTime.UtcNow.Date.Add(reqTime)
 
        ' The checkbox follows the restored radio state: if neither aperture flag was stored,
        ' multiple ringsets end up checked. FormLoaded is True by then, so a change of the
        ' checkbox reaches the model (and its range) as a click on it does.
        FormLoaded = True
        Call Set_MultipleRingsets_GB_Visibility()

        ' Raises the form once the controls are filled.
        PhotoRT.ExtendedBringToFront(Me)

    End Sub

    ''' <summary>
    ''' Also runs when the radio is unchecked, storing False. Checking it makes
    ''' Set_MultipleRingsets_GB_Visibility uncheck the ringsets checkbox. If that box was checked,
    ''' its handler runs before the save here and writes its own save.
    ''' </summary>
    Private Sub Settings_StarAperturePix_RB_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles Settings_StarAperturePix_RB.CheckedChanged

        If Not FormLoaded Then Exit Sub

        PhotoRT.PM.MainLevel.StarAperturePix_RBChecked = Settings_StarAperturePix_RB.Checked
 
        Call Set_MultipleRingsets_GB_Visibility()
        PhotoRT.PM.WriteMemoryToFile(False)

    End Sub

    ''' <summary>
    ''' Editing the pixel aperture selects pixel mode, which runs the radio handler when the radio
    ''' was not already checked. The new radius is also passed to the aperture form.
    ''' </summary>
    Private Sub Settings_StarAperturePix_UD_ValueChanged(sender As System.Object, e As System.EventArgs) Handles Settings_StarAperturePix_UD.ValueChanged
        If Not FormLoaded Then Exit Sub

        PhotoRT.PM.MainLevel.ApertureRings_Aperture = Settings_StarAperturePix_UD.Value
        Settings_StarAperturePix_RB.Checked = True
        PhotoRT.UpdateApertureForm_StarAperture(Settings_StarAperturePix_UD.Value)
        PhotoRT.PM.WriteMemoryToFile(False)

    End Sub

    ''' <summary>
    ''' Stores only this radio's flag; the pixel flag is stored by its own handler.
    ''' </summary>
    Private Sub Settings_StarApertureFWHM_RB_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles Settings_StarApertureFWHM_RB.CheckedChanged
        If Not FormLoaded Then Exit Sub

        PhotoRT.PM.MainLevel.StarApertureFWHM_RBChecked = Settings_StarApertureFWHM_RB.Checked

        ' Only the text box is changed here. The model's factor is written only by the Leave
        ' handler.
        If Settings_StarApertureFWHM_RB.Checked AndAlso (Settings_StarApertureFWHMfactor_TB.Text = "0") Then
            Settings_StarApertureFWHMfactor_TB.Text = "1.0"
        End If

        ' One ToolTip is created on the first switch to FWHM mode and reused. It appears at the
        ' label's right edge for 8000 ms.
        If Settings_StarApertureFWHM_RB.Checked Then
            If mToolTip Is Nothing Then
                mToolTip = New System.Windows.Forms.ToolTip()
            End If
            mToolTip.Show("Star aperture uses the average FWHM of stars in the FITS image." & Chr(13) + Chr(10) & "Enable 'Optimize FWHM' in File Settings to limit stars included" & Chr(13) + Chr(10) & "in FWHM calculations and to speed up photometry", Settings_StarApertureFWHM_Lbl, Settings_StarApertureFWHM_Lbl.Width, 0, 8000)
        End If


        Call Set_MultipleRingsets_GB_Visibility()
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    ''' <summary>
    ''' Despite its name, this sets the checkbox's checked state and not a visibility: checked
    ''' exactly when neither aperture radio is checked. Assigning the value the box already has
    ''' raises no CheckedChanged, so the checkbox handler runs only on a real change.
    ''' </summary>
    Private Sub Set_MultipleRingsets_GB_Visibility()

        If Settings_StarAperturePix_RB.Checked = False AndAlso Settings_StarApertureFWHM_RB.Checked = False Then
            Settings_MultipleRingsets_CB.Checked = True
        Else
            Settings_MultipleRingsets_CB.Checked = False
        End If

    End Sub

    ''' <summary>
    ''' Invalid or zero input is reset to "1.0", with no model change, no save and no radio change.
    ''' Example: "abc" or "0" becomes "1.0"; "2.5" stores 2.5, selects FWHM mode and saves.
    ''' </summary>
    Private Sub Settings_StarApertureFWHMfactor_TB_LostFocus(sender As Object, e As EventArgs) Handles Settings_StarApertureFWHMfactor_TB.Leave


        If Not FormLoaded Then Exit Sub
        
        If  Not IsNumeric(Settings_StarApertureFWHMfactor_TB.Text) OrElse (CDbl(Settings_StarApertureFWHMfactor_TB.Text) = 0) Then
            Settings_StarApertureFWHMfactor_TB.Text = "1.0"
        Else
            PhotoRT.PM.MainLevel.StarApertureFWHMfactor = CDbl(Settings_StarApertureFWHMfactor_TB.Text)
            Settings_StarApertureFWHM_RB.Checked = True
            PhotoRT.PM.WriteMemoryToFile(False)
        End If

    End Sub


    ''' <summary>
    ''' Clicking the pixel input selects pixel mode; the radio handler does the model update when
    ''' the radio changes.
    ''' </summary>
    Private Sub Settings_StarAperturePix_UD_Click(sender As Object, e As EventArgs) Handles Settings_StarAperturePix_UD.Click

        If Not FormLoaded Then Exit Sub

        Settings_StarAperturePix_RB.Checked = True
        PhotoRT.PM.WriteMemoryToFile(False)

    End Sub

    ''' <summary>
    ''' Clicking the factor box selects FWHM mode in the same way.
    ''' </summary>
    Private Sub Settings_StarApertureFWHMfactor_TB_Click(sender As Object, e As EventArgs) Handles Settings_StarApertureFWHMfactor_TB.Click
        If Not FormLoaded Then Exit Sub

        Settings_StarApertureFWHM_RB.Checked = True
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    ''' <summary>
    ''' The labels act as extensions of their radio buttons.
    ''' </summary>
    Private Sub Settings_StarApertureFWHM_Lbl_Click(sender As Object, e As EventArgs) Handles Settings_StarApertureFWHM_Lbl.Click
        If Not FormLoaded Then Exit Sub

        Settings_StarApertureFWHM_RB.Checked = True
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    Private Sub Settings_StarAperturePix_Lbl_Click(sender As System.Object, e As System.EventArgs) Handles Settings_StarAperturePix_Lbl.Click
        If Not FormLoaded Then Exit Sub

        Settings_StarAperturePix_RB.Checked = True
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    ''' <summary>
    ''' Stores the enabled flag, then makes the aperture radios agree. FormLoaded is lowered around
    ''' the radio changes so their handlers do not run, and the model flags are set directly
    ''' instead. Example: checked leads to both radios and flags cleared; unchecked with FWHM
    ''' selected leaves the radios alone; unchecked otherwise falls back to pixel mode.
    ''' </summary>
    Private Sub Settings_MultipleRingsets_CB_CheckedChanged(sender As Object, e As EventArgs) Handles Settings_MultipleRingsets_CB.CheckedChanged
        
        If Not FormLoaded Then Exit Sub
 
        PhotoRT.PM.MainLevel.MultipleRingsetsEnabled = Settings_MultipleRingsets_CB.Checked

        If Settings_MultipleRingsets_CB.Checked Then
            FormLoaded = False

            Settings_StarAperturePix_RB.Checked = False
            PhotoRT.PM.MainLevel.StarAperturePix_RBChecked = False

            Settings_StarApertureFWHM_RB.Checked = False
            PhotoRT.PM.MainLevel.StarApertureFWHM_RBChecked = False

            FormLoaded = True
        Else
            FormLoaded = False

            If Not Settings_StarApertureFWHM_RB.Checked Then
                Settings_StarAperturePix_RB.Checked = True
                PhotoRT.PM.MainLevel.StarAperturePix_RBChecked = True

                Settings_StarApertureFWHM_RB.Checked = False
                PhotoRT.PM.MainLevel.StarApertureFWHM_RBChecked = False
            End If

            FormLoaded = True
        End If

        ' The range is copied from the controls on every toggle, so the model matches what is
        ' shown even for values set while the gate was down.
        PhotoRT.PM.MainLevel.MultipleRingsetsFromPixels = Settings_MultipleRingsets_FromPixels_UD.Value
        PhotoRT.PM.MainLevel.MultipleRingsetsToPixels = Settings_MultipleRingsets_ToPixels_UD.Value
        PhotoRT.PM.MainLevel.MultipleRingsetsStepSize = Settings_MultipleRingsets_StepSize_UD.Value

        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub
     
    ''' <summary>
    ''' Keeps From below To. Example: To is 10 and From is set to 12, so From becomes 9. That
    ''' assignment re-enters this handler, which stores 9 and saves before this call stores and
    ''' saves it again.
    ''' </summary>
    Private Sub Settings_MultipleRingsets_FromPixels_UD_ValueChanged(sender As Object, e As EventArgs) Handles Settings_MultipleRingsets_FromPixels_UD.ValueChanged

        If Not FormLoaded Then Exit Sub

        If Settings_MultipleRingsets_FromPixels_UD.Value >= Settings_MultipleRingsets_ToPixels_UD.Value Then
            Settings_MultipleRingsets_FromPixels_UD.Value = Settings_MultipleRingsets_ToPixels_UD.Value - 1
        End If

        PhotoRT.PM.MainLevel.MultipleRingsetsFromPixels = Settings_MultipleRingsets_FromPixels_UD.Value
        PhotoRT.PM.WriteMemoryToFile(False)

    End Sub

    ''' <summary>
    ''' Mirror of the From rule. Example: From is 5 and To is set to 5, so To becomes 6.
    ''' </summary>
    Private Sub Settings_MultipleRingsets_ToPixels_UD_ValueChanged(sender As Object, e As EventArgs) Handles Settings_MultipleRingsets_ToPixels_UD.ValueChanged

        If Not FormLoaded Then Exit Sub

        If Settings_MultipleRingsets_ToPixels_UD.Value <= Settings_MultipleRingsets_FromPixels_UD.Value Then
            Settings_MultipleRingsets_ToPixels_UD.Value = Settings_MultipleRingsets_FromPixels_UD.Value + 1
        End If

        PhotoRT.PM.MainLevel.MultipleRingsetsToPixels = Settings_MultipleRingsets_ToPixels_UD.Value
        PhotoRT.PM.WriteMemoryToFile(False)

    End Sub

    ''' <summary>
    ''' Besides the step, the From and To values are written again from the controls.
    ''' </summary>
    Private Sub Settings_MultipleRingsets_StepSize_UD_ValueChanged(sender As Object, e As EventArgs) Handles Settings_MultipleRingsets_StepSize_UD.ValueChanged

        If Not FormLoaded Then Exit Sub

        PhotoRT.PM.MainLevel.MultipleRingsetsStepSize = Settings_MultipleRingsets_StepSize_UD.Value
        PhotoRT.PM.MainLevel.MultipleRingsetsFromPixels = Settings_MultipleRingsets_FromPixels_UD.Value
        PhotoRT.PM.MainLevel.MultipleRingsetsToPixels = Settings_MultipleRingsets_ToPixels_UD.Value
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    ''' <summary>
    ''' Clicking any range input turns multiple ringsets on. The checkbox handler runs only if the
    ''' box was unchecked.
    ''' </summary>
    Private Sub Settings_MultipleRingsets_FromPixels_UD_Click(sender As Object, e As EventArgs) Handles Settings_MultipleRingsets_FromPixels_UD.Click
        If Not FormLoaded Then Exit Sub

        Settings_MultipleRingsets_CB.Checked = True
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub
    Private Sub Settings_MultipleRingsets_ToPixels_UD_Click(sender As Object, e As EventArgs) Handles Settings_MultipleRingsets_ToPixels_UD.Click
        If Not FormLoaded Then Exit Sub
 
        Settings_MultipleRingsets_CB.Checked = True
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub
    Private Sub Settings_MultipleRingsets_StepSize_UD_Click(sender As Object, e As EventArgs) Handles Settings_MultipleRingsets_StepSize_UD.Click
        If Not FormLoaded Then Exit Sub

        Settings_MultipleRingsets_CB.Checked = True
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    Private Sub Settings_MultipleRingsets_Aperture_Lbl_Click(sender As Object, e As EventArgs)
        If Not FormLoaded Then Exit Sub

        Settings_MultipleRingsets_CB.Checked = Not Settings_MultipleRingsets_CB.Checked
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub
    ''' <summary>
    ''' Each range label toggles the checkbox, switching between ringset mode and a single aperture
    ''' through the checkbox handler.
    ''' </summary>
    Private Sub Settings_MultipleRingsets_To_Lbl_Click(sender As Object, e As EventArgs) Handles Settings_MultipleRingsets_To_Lbl.Click
        If Not FormLoaded Then Exit Sub

        Settings_MultipleRingsets_CB.Checked = Not Settings_MultipleRingsets_CB.Checked
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub
    Private Sub Settings_MultipleRingsets_Pixels_Lbl_Click(sender As Object, e As EventArgs) Handles Settings_MultipleRingsets_Pixels_Lbl.Click
        If Not FormLoaded Then Exit Sub

        Settings_MultipleRingsets_CB.Checked = Not Settings_MultipleRingsets_CB.Checked
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub
    Private Sub Settings_MultipleRingsets_Step_Lbl_Click(sender As Object, e As EventArgs) Handles Settings_MultipleRingsets_Step_Lbl.Click
        If Not FormLoaded Then Exit Sub

        Settings_MultipleRingsets_CB.Checked = Not Settings_MultipleRingsets_CB.Checked
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub
    Private Sub Settings_MultipleRingsets_Pixel2_Lbl_Click(sender As Object, e As EventArgs) Handles Settings_MultipleRingsets_Pixel2_Lbl.Click
        If Not FormLoaded Then Exit Sub

        Settings_MultipleRingsets_CB.Checked = Not Settings_MultipleRingsets_CB.Checked
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    ''' <summary>
    ''' The gap and the annulus are also passed to the aperture form so it tracks the new ring
    ''' sizes.
    ''' </summary>
    Private Sub Settings_Gap_UD_ValueChanged(sender As System.Object, e As System.EventArgs) Handles Settings_Gap_UD.ValueChanged
        If Not FormLoaded Then Exit Sub

        PhotoRT.PM.MainLevel.ApertureRings_Gap = Settings_Gap_UD.Value
        PhotoRT.UpdateApertureForm_Gap(Settings_Gap_UD.Value)
        PhotoRT.PM.WriteMemoryToFile(False)

    End Sub

    Private Sub Settings_SkyAnnulus_UD_ValueChanged(sender As System.Object, e As System.EventArgs) Handles Settings_SkyAnnulus_UD.ValueChanged
        If Not FormLoaded Then Exit Sub

        PhotoRT.PM.MainLevel.ApertureRings_Annulus = Settings_SkyAnnulus_UD.Value
        PhotoRT.UpdateApertureForm_SkyAnnulus(Settings_SkyAnnulus_UD.Value)
        PhotoRT.PM.WriteMemoryToFile(False)

    End Sub

    ''' <summary>
    ''' Each ensemble radio stores only its own flag. If the radios share a container, WinForms
    ''' unchecks the others, and their handlers store False.
    ''' </summary>
    Private Sub Settings_EnsembleMaster_RB_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles Settings_EnsembleMaster_RB.CheckedChanged
        If Not FormLoaded Then Exit Sub

        PhotoRT.PM.MainLevel.EnsembleMasterRBChecked = Settings_EnsembleMaster_RB.Checked
        PhotoRT.PM.WriteMemoryToFile(False)

    End Sub

    Private Sub Settings_EnsembleMean_RB_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles Settings_EnsembleMean_RB.CheckedChanged
        If Not FormLoaded Then Exit Sub

        PhotoRT.PM.MainLevel.EnsembleMeanRBChecked = Settings_EnsembleMean_RB.Checked
        PhotoRT.PM.WriteMemoryToFile(False)

    End Sub

    Private Sub Settings_EnsembleWMean_RB_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles Settings_EnsembleWMean_RB.CheckedChanged
        If Not FormLoaded Then Exit Sub

        PhotoRT.PM.MainLevel.EnsembleWMeanRBChecked = Settings_EnsembleWMean_RB.Checked
        PhotoRT.PM.WriteMemoryToFile(False)

    End Sub

    ''' <summary>
    ''' This option is kept in IDCard, not MainLevel, and is also passed to the aperture form.
    ''' </summary>
    Private Sub Settings_ExcludeStars_CB_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles Settings_ExcludeStars_CB.CheckedChanged
        If Not FormLoaded Then Exit Sub

        PhotoRT.PM.IDCard.ExcludeStars = Settings_ExcludeStars_CB.Checked
        PhotoRT.UpdateApertureForm_ExcludeStars(Settings_ExcludeStars_CB.Checked)

        PhotoRT.PM.WriteMemoryToFile(False) ' later when form re-opens, settings are retrieved

    End Sub

    ''' <summary>
    ''' When the reports settings form is open, its faint-star label is rewritten at once to match
    ''' the new choice.
    ''' </summary>
    Private Sub Settings_AllowFainterThan_RB_CheckedChanged(sender As Object, e As EventArgs) Handles Settings_AllowFainterThan_RB.CheckedChanged

        If Not FormLoaded Then Exit Sub

        PhotoRT.PM.MainLevel.AllowFainterThan = Settings_AllowFainterThan_RB.Checked
        PhotoRT.PM.WriteMemoryToFile(False) ' later when form re-opens, settings are retrieved

        If PhotoRT.mReportsSettingsFormVisible Then
            If PhotoRT.PM.MainLevel.AllowFainterThan Then
                PhotoRT.mReportsSettingsForm.StarTooFaint_Lbl.Text = "(star too faint; report as Fainther-than obs)"
            Else
                PhotoRT.mReportsSettingsForm.StarTooFaint_Lbl.Text = "(star too faint)"
            End If
            PhotoRT.mReportsSettingsForm.Refresh()
        End If

    End Sub

    Private Sub Settings_PositionAperture_RB_CheckedChanged(sender As Object, e As EventArgs) Handles Settings_PositionAperture_RB.CheckedChanged

        If Not FormLoaded Then Exit Sub

        PhotoRT.PM.MainLevel.PositionApertureOnCoordinates = Settings_PositionAperture_RB.Checked
        PhotoRT.PM.WriteMemoryToFile(False) ' later when form re-opens, settings are retrieved

    End Sub

    Private Sub Settings_HighProperMotion_RB_CheckedChanged(sender As Object, e As EventArgs) Handles Settings_HighProperMotion_RB.CheckedChanged

        If Not FormLoaded Then Exit Sub

        PhotoRT.PM.MainLevel.HighProperMotionTargetStar = Settings_HighProperMotion_RB.Checked
        PhotoRT.PM.WriteMemoryToFile(False) ' later when form re-opens, settings are retrieved

    End Sub

    Private Sub Settings_RefColor_CB_SelectedIndexChanged(sender As System.Object, e As System.EventArgs)
        If Not FormLoaded Then Exit Sub

        PhotoRT.PM.WriteMemoryToFile(False) ' later when form re-opens, settings are retrieved

    End Sub

    ''' <summary>
    ''' Sky-background median and mean each store their own flag, as the ensemble radios do.
    ''' </summary>
    Private Sub Settings_SkyBgMedian_RB_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles Settings_SkyBgMedian_RB.CheckedChanged
        If Not FormLoaded Then Exit Sub

        PhotoRT.PM.MainLevel.SkyBGMedianChecked = Settings_SkyBgMedian_RB.Checked
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    Private Sub Settings_SkyBGMean_RB_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles Settings_SkyBGMean_RB.CheckedChanged
        If Not FormLoaded Then Exit Sub

        PhotoRT.PM.MainLevel.SkyBGMeanChecked = Settings_SkyBGMean_RB.Checked
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    Private Sub Settings_Pedestal_TB_Leave(sender As System.Object, e As System.EventArgs) Handles Settings_Pedestal_TB.Leave
        If Not FormLoaded Then Exit Sub

        ' Non-numeric text, or a number beyond the Integer range, shows "0" but leaves the model's
        ' pedestal unchanged and unsaved.
        If Not IsNumeric(Settings_Pedestal_TB.Text) OrElse Math.Round(CDbl(Settings_Pedestal_TB.Text)) > Integer.MaxValue OrElse Math.Round(CDbl(Settings_Pedestal_TB.Text)) < Integer.MinValue Then
            Settings_Pedestal_TB.Text = "0"
        Else
            ' CInt rounds halves to even: "2.5" stores 2 and "3.5" stores 4.
            PhotoRT.PM.MainLevel.Pedestal = CInt(Settings_Pedestal_TB.Text)
            PhotoRT.PM.WriteMemoryToFile(False)
        End If 

    End Sub

    ''' <summary>
    ''' The pedestal value and its checkbox are stored as separate fields.
    ''' </summary>
    Private Sub Settings_Pedestal_CB_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles Settings_Pedestal_CB.CheckedChanged
        If Not FormLoaded Then Exit Sub

        PhotoRT.PM.MainLevel.PedestalChecked = Settings_Pedestal_CB.Checked
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    ''' <summary>
    ''' The extinction and transformation flags are only stored here; nothing else on the form
    ''' depends on them.
    ''' </summary>
    Private Sub Settings_Extinction_CB_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles Settings_Extinction_CB.CheckedChanged
        If Not FormLoaded Then Exit Sub

        PhotoRT.PM.MainLevel.ApplyExtinctionCorrection = Settings_Extinction_CB.Checked
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    Private Sub Settings_Transformation_CB_CheckedChanged(sender As Object, e As EventArgs) Handles Settings_Transformation_CB.CheckedChanged
        If Not FormLoaded Then Exit Sub

        PhotoRT.PM.MainLevel.ApplyTransformationCorrection = Settings_Transformation_CB.Checked
        PhotoRT.PM.WriteMemoryToFile(False)
 
    End Sub

    ''' <summary>
    ''' Raises the existing mapping form when it is flagged visible, otherwise creates a new one and
    ''' initializes it with this form. Any exception is swallowed, so a failure leaves no mapping
    ''' form open.
    ''' </summary>
    Private Sub FilterKeywordMapping_Btn_Click(sender As Object, e As EventArgs) Handles FilterKeywordMapping_Btn.Click

        Try

            If mFilterKeywordMappingFormVisible Then
                PhotoRT.ExtendedBringToFront(mFilterKeywordMappingForm)
                Exit Sub
            End If

            ' initialize new object
            mFilterKeywordMappingForm = New FilterMappingForm()

            Call mFilterKeywordMappingForm.Initialize(Me)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The two live-mode radios store separate flags, like the ensemble radios.
    ''' </summary>
    Private Sub Settings_LiveMode_Duration_RB_CheckedChanged(sender As Object, e As EventArgs) Handles Settings_LiveMode_Duration_RB.CheckedChanged

        If Not FormLoaded Then Exit Sub

        PhotoRT.PM.MainLevel.LiveModeDurationChecked = Settings_LiveMode_Duration_RB.Checked
        PhotoRT.PM.WriteMemoryToFile(False)

    End Sub

    Private Sub Settings_LiveMode_StopTime_RB_CheckedChanged(sender As Object, e As EventArgs) Handles Settings_LiveMode_StopTime_RB.CheckedChanged

        If Not FormLoaded Then Exit Sub

        PhotoRT.PM.MainLevel.LiveModeStopTimeChecked = Settings_LiveMode_StopTime_RB.Checked
        PhotoRT.PM.WriteMemoryToFile(False)

    End Sub


    ''' <summary>
    ''' No minimum is enforced here beyond the control's own range; the zero default is applied only
    ''' in Initialize.
    ''' </summary>
    Private Sub WatchDuration_UD_ValueChanged(sender As Object, e As EventArgs) Handles Settings_WaitDuration_UD.ValueChanged

        If Not FormLoaded Then Exit Sub

        PhotoRT.PM.MainLevel.WaitDuration = Settings_WaitDuration_UD.Value
        PhotoRT.PM.WriteMemoryToFile(False)

    End Sub

    ''' <summary>
    ''' Both picker handlers rebuild the stop moment the same way: the date part of the date picker
    ''' plus the time of day of the time picker. Example: day D with 21:30 gives D at 21:30.
    ''' </summary>
    Private Sub Settings_StopDate_DTP_ValueChanged(sender As Object, e As EventArgs) Handles Settings_LiveMode_StopDate_DTP.ValueChanged

        If Not FormLoaded Then Exit Sub

        PhotoRT.PM.MainLevel.LiveModeStopDateTime = Settings_LiveMode_StopDate_DTP.Value.Date.Add(Settings_LiveMode_StopTime_DTP.Value.TimeOfDay)
        PhotoRT.PM.WriteMemoryToFile(False)

    End Sub

    ''' <summary>
    ''' Same rebuild as the date picker, so changing either picker keeps the other's part.
    ''' </summary>
    Private Sub Settings_StopTime_DTP_ValueChanged(sender As Object, e As EventArgs) Handles Settings_LiveMode_StopTime_DTP.ValueChanged

        If Not FormLoaded Then Exit Sub

        PhotoRT.PM.MainLevel.LiveModeStopDateTime = Settings_LiveMode_StopDate_DTP.Value.Date.Add(Settings_LiveMode_StopTime_DTP.Value.TimeOfDay)
        PhotoRT.PM.WriteMemoryToFile(False)

    End Sub
End Class
