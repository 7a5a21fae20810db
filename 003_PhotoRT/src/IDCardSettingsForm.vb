''' <summary>
''' Edits the ID card settings held in PhotoRT.PM.MainLevel and writes them to the settings file as
''' each one changes. Initialize copies the stored values into the controls while FormLoaded is
''' False. Every change handler returns early in that state, so filling the form writes nothing
''' back; Initialize sets the flag again at the end. Numeric text boxes are checked on Leave
''' (amplitude and name filter on each text change), limited to a range, stored and saved, and the
''' magnitude limits also invalidate the variable ID cards. Closing clears the active control so a
''' pending Leave runs, then saves once more.
''' </summary>
Public Class IDCardSettingsForm

    ''' <summary>
    ''' Values stored in SelectedCallOutType; Initialize maps each one back to its call-out radio
    ''' button.
    ''' </summary>
    Enum CallOutType
        Small
        Regular
        None
    End Enum

    ''' <summary>
    ''' Gate for all change handlers: False while Initialize loads stored values into controls, so
    ''' those assignments do not write settings back.
    ''' </summary>
    Dim FormLoaded As Boolean

    ''' <summary>
    ''' Makes the form an MDI child, marks it visible on the main window so its menu items update,
    ''' and hooks Control_Click into the whole control tree.
    ''' </summary>
    Private Sub Form_Loading(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.MdiParent = PhotoRT
        FormLoaded = True
        PhotoRT.mIDCardSettingsFormVisible = True
        PhotoRT.UpdateMainMenuItemsVisibility()
        HandleClickRecursive(Me)

    End Sub

    ''' <summary>
    ''' Adds Control_Click to the container and recurses into each child, so a click on a nested
    ''' control also brings the form forward.
    ''' </summary>
    Protected Sub HandleClickRecursive(Container As Control)
        AddHandler Container.Click, AddressOf Control_Click
        For Each ctl As Control In Container.Controls
            AddHandler ctl.Click, AddressOf Control_Click
            HandleClickRecursive(ctl)
        Next
    End Sub

    Private Sub Control_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Me.BringToFront()

    End Sub

    ''' <summary>
    ''' Setting ActiveControl to Nothing raises Leave on the focused text box, so its value is
    ''' checked and stored before the final save. Exceptions are caught and ignored so closing goes
    ''' ahead.
    ''' </summary>
    Private Sub Close_Click(sender As Object, e As EventArgs) Handles Me.FormClosing

        Try
            Me.ActiveControl = Nothing 'so that it triggers textbox changed to save current entry!

            PhotoRT.PM.WriteMemoryToFile(False)
            PhotoRT.mIDCardSettingsFormVisible = False
            Call Base.CollectMemory()
        Catch ex As Exception

        End Try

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

    ''' <summary>
    ''' On Error Resume Next lets one bad stored value, such as a catalog index outside the combo's
    ''' item range, skip its line while the remaining controls are still filled.
    ''' </summary>
    Sub Initialize()

        On Error Resume Next

        FormLoaded = False
        ' The window opens as a child of the main window (as Load sets it again): under Mono a window
        ' made a child only in its Load keeps a paint pending that reaches it once it is closed.
        Me.MdiParent = PhotoRT

        ' The label shows the settings file name without its extension; the second label copies
        ' it.
        IDCardSettingsSave_Lbl.Text = "Settings file (" & RemoveFileExtension(PhotoRT.PhoransoSettingsFile) & ")"
        IDCardSettingsSave2_Lbl.Text = IDCardSettingsSave_Lbl.Text

        Settings_DSSSelector_CB.SelectedIndex = PhotoRT.PM.MainLevel.DSScatalogIndex
        Settings_DSSsizeArcmin_TB.Text = PhotoRT.PM.MainLevel.DSSsizeArcmin
        Settings_DSSsizePixels_TB.Text = PhotoRT.PM.MainLevel.DSSsizePixels

        Settings_VSXMaxMag_TB.Text = PhotoRT.PM.MainLevel.VSXMaxMag
        Settings_BestCompStarsUpperMagLimit_TB.Text = PhotoRT.PM.MainLevel.BestCompStarsUpperMagLimit
        Settings_BestCompStarsLowerMagLimit_TB.Text = PhotoRT.PM.MainLevel.BestCompStarsLowerMagLimit
        Settings_VarStarsLimitingMag_CB.Checked = PhotoRT.PM.MainLevel.VarStarsLimitingMag

        Select Case PhotoRT.PM.MainLevel.SelectedCallOutType
            Case CallOutType.Small
                Settings_CallOutSmall_RB.Checked = True
            Case CallOutType.Regular
                Settings_CallOutRegular_RB.Checked = True
            Case CallOutType.None
                Settings_CallOutNone_RB.Checked = True

        End Select

        ' Codes 1 to 4 are None, BVRI, griz and APASS, the same numbers the MagTrans handlers
        ' store; any other value leaves the buttons as they were.
        Select Case PhotoRT.PM.MainLevel.SelectedMagTrans
            Case 1
                MagTrans_None_RB.Checked = True
            Case 2
                MagTrans_None_RB.Checked = False
                MagTrans_BVRI_RB.Checked = True
            Case 3
                MagTrans_None_RB.Checked = False
                MagTrans_griz_RB.Checked = True
            Case 4
                MagTrans_None_RB.Checked = False
                MagTrans_APASS_RB.Checked = True
        End Select

        Settings_Amplitude_TB.Text = PhotoRT.PM.MainLevel.CloneAmplitude
        Settings_NameFilter_TB.Text = PhotoRT.PM.MainLevel.NameFilter

        ' Reopened only after every control holds its stored value, so later user edits are saved.
        FormLoaded = True
        PhotoRT.ExtendedBringToFront(Me)

    End Sub

    ''' <summary>
    ''' The combo's index is stored directly as the catalog index and saved.
    ''' </summary>
    Private Sub Settings_DSSSelector_CB_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Settings_DSSSelector_CB.SelectedIndexChanged

        If Not FormLoaded Then Exit Sub

        PhotoRT.PM.MainLevel.DSScatalogIndex = Settings_DSSSelector_CB.SelectedIndex
        PhotoRT.PM.WriteMemoryToFile(False)

    End Sub

    Private Sub Settings_DSSsizeArcmin_TB_Leave(sender As Object, e As EventArgs) Handles Settings_DSSsizeArcmin_TB.Leave

        If Not FormLoaded Then Exit Sub

        ' Text that is not numeric is reset to 20 and nothing is stored. A rounded value above 30
        ' becomes 20, not 30: 30.4 rounds to 30 and is kept, while 30.6 rounds to 31 and becomes
        ' 20. A value that rounds below 5 becomes 5, so 4.4 gives 5. CInt then rounds halves to
        ' even, so 12.5 is stored as 12.
        If Not IsNumeric(Settings_DSSsizeArcmin_TB.Text) Then
            Settings_DSSsizeArcmin_TB.Text = "20"
        Else
            If Math.Round(CDbl(Settings_DSSsizeArcmin_TB.Text)) > 30 Then Settings_DSSsizeArcmin_TB.Text = "20"
            If Math.Round(CDbl(Settings_DSSsizeArcmin_TB.Text)) < 5 Then Settings_DSSsizeArcmin_TB.Text = "5"
            PhotoRT.PM.MainLevel.DSSsizeArcmin = CInt(Settings_DSSsizeArcmin_TB.Text)
            PhotoRT.PM.WriteMemoryToFile(False)
        End If

    End Sub

    Private Sub Settings_DSSsizePixels_TB_Leave(sender As Object, e As EventArgs) Handles Settings_DSSsizePixels_TB.Leave

        If Not FormLoaded Then Exit Sub

        ' Same scheme in pixels: text that is not numeric becomes 1200 without being stored. A
        ' rounded value above 2000 becomes 1200, for example 2500 gives 1200, while 2000.4 is kept
        ' and stored as 2000. A value that rounds below 200 becomes 200, so 150 gives 200.
        If Not IsNumeric(Settings_DSSsizePixels_TB.Text) Then
            Settings_DSSsizePixels_TB.Text = "1200"
        Else
            If Math.Round(CDbl(Settings_DSSsizePixels_TB.Text)) > 2000 Then Settings_DSSsizePixels_TB.Text = "1200"
            If Math.Round(CDbl(Settings_DSSsizePixels_TB.Text)) < 200 Then Settings_DSSsizePixels_TB.Text = "200"
            PhotoRT.PM.MainLevel.DSSsizePixels = CInt(Settings_DSSsizePixels_TB.Text)
            PhotoRT.PM.WriteMemoryToFile(False)
        End If

    End Sub

    Private Sub Settings_VSXMaxMag_TB_Leave(sender As Object, e As EventArgs) Handles Settings_VSXMaxMag_TB.Leave

        If Not FormLoaded Then Exit Sub

        ' Text that is not numeric becomes 17 and is not stored. Values above 25 are set to 25,
        ' but values below -5 become 0 rather than -5: -7 is stored as 0, while -3 is kept. The ID
        ' cards are then invalidated so they redraw with the new limit.
        If Not IsNumeric(Settings_VSXMaxMag_TB.Text) Then
            Settings_VSXMaxMag_TB.Text = "17"
        Else
            If CDbl(Settings_VSXMaxMag_TB.Text) > 25 Then Settings_VSXMaxMag_TB.Text = "25"
            If CDbl(Settings_VSXMaxMag_TB.Text) < -5 Then Settings_VSXMaxMag_TB.Text = "0"
            PhotoRT.PM.MainLevel.VSXMaxMag = CDbl(Settings_VSXMaxMag_TB.Text)
            PhotoRT.InvalidateAllVariableIDCards()
            PhotoRT.PM.WriteMemoryToFile(False)
        End If

    End Sub

    Private Sub Settings_BestCompStarsUpperMagLimit_TB_Leave(sender As Object, e As EventArgs) Handles Settings_BestCompStarsUpperMagLimit_TB.Leave

        If Not FormLoaded Then Exit Sub

        ' Default 16 for text that is not numeric. Values above 20 become 20 and values below -5
        ' become 0. The upper and lower limits are not compared with each other.
        If Not IsNumeric(Settings_BestCompStarsUpperMagLimit_TB.Text) Then
            Settings_BestCompStarsUpperMagLimit_TB.Text = "16"
        Else
            If CDbl(Settings_BestCompStarsUpperMagLimit_TB.Text) > 20 Then Settings_BestCompStarsUpperMagLimit_TB.Text = "20"
            If CDbl(Settings_BestCompStarsUpperMagLimit_TB.Text) < -5 Then Settings_BestCompStarsUpperMagLimit_TB.Text = "0"
            PhotoRT.PM.MainLevel.BestCompStarsUpperMagLimit = CDbl(Settings_BestCompStarsUpperMagLimit_TB.Text)
            PhotoRT.InvalidateAllVariableIDCards()
            PhotoRT.PM.WriteMemoryToFile(False)
        End If

    End Sub

    Private Sub Settings_BestCompStarsLowerMagLimit_TB_Leave(sender As Object, e As EventArgs) Handles Settings_BestCompStarsLowerMagLimit_TB.Leave
        If Not FormLoaded Then Exit Sub

        ' Default 8 for text that is not numeric, with the same range rule as the upper limit:
        ' above 20 becomes 20 and below -5 becomes 0.
        If Not IsNumeric(Settings_BestCompStarsLowerMagLimit_TB.Text) Then
            Settings_BestCompStarsLowerMagLimit_TB.Text = "8"
        Else
            If CDbl(Settings_BestCompStarsLowerMagLimit_TB.Text) > 20 Then Settings_BestCompStarsLowerMagLimit_TB.Text = "20"
            If CDbl(Settings_BestCompStarsLowerMagLimit_TB.Text) < -5 Then Settings_BestCompStarsLowerMagLimit_TB.Text = "0"
            PhotoRT.PM.MainLevel.BestCompStarsLowerMagLimit = CDbl(Settings_BestCompStarsLowerMagLimit_TB.Text)
            PhotoRT.InvalidateAllVariableIDCards()
            PhotoRT.PM.WriteMemoryToFile(False)
        End If
    End Sub
    ''' <summary>
    ''' Runs on every keystroke. Text that is not numeric, such as an empty box, or a negative value
    ''' is replaced by "0". That assignment raises TextChanged again, and the second pass stores and
    ''' saves 0.
    ''' </summary>
    Private Sub Settings_Amplitude_TB_TextChanged(sender As Object, e As EventArgs) Handles Settings_Amplitude_TB.TextChanged

        If Not FormLoaded Then Exit Sub

        If Not IsNumeric(Settings_Amplitude_TB.Text) Then
            Settings_Amplitude_TB.Text = "0"
        Else
            If CDbl(Settings_Amplitude_TB.Text) < 0 Then
                Settings_Amplitude_TB.Text = "0"
            Else
                PhotoRT.PM.MainLevel.CloneAmplitude = CDbl(Settings_Amplitude_TB.Text)
                PhotoRT.PM.WriteMemoryToFile(False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Stored and saved on each change. Then each visible ID card form has its image box repainted
    ''' so the new filter shows at once.
    ''' </summary>
    Private Sub Settings_NameFilter_TB_TextChanged(sender As Object, e As EventArgs) Handles Settings_NameFilter_TB.TextChanged

        If Not FormLoaded Then Exit Sub

        PhotoRT.PM.MainLevel.NameFilter = Settings_NameFilter_TB.Text
        PhotoRT.PM.WriteMemoryToFile(False)

        Dim ListOf As New List(Of IDCardForm)
        ListOf = GetVisibleFormsOfType(Of IDCardForm)()
        For Each openfrm As IDCardForm In ListOf
            openfrm.Image_PB.Invalidate()
        Next

    End Sub

    ''' <summary>
    ''' CheckedChanged fires for both the button being checked and the one being cleared. Only the
    ''' checked button stores its type, but every event saves the file.
    ''' </summary>
    Private Sub Settings_CallOutSmall_RB_CheckedChanged(sender As Object, e As EventArgs) Handles Settings_CallOutSmall_RB.CheckedChanged

        If Not FormLoaded Then Exit Sub

        If Settings_CallOutSmall_RB.Checked Then
            PhotoRT.PM.MainLevel.SelectedCallOutType = CallOutType.Small
        End If
        PhotoRT.PM.WriteMemoryToFile(False)

    End Sub

    Private Sub Settings_CallOutRegular_RB_CheckedChanged(sender As Object, e As EventArgs) Handles Settings_CallOutRegular_RB.CheckedChanged

        If Not FormLoaded Then Exit Sub

        If Settings_CallOutRegular_RB.Checked Then
            PhotoRT.PM.MainLevel.SelectedCallOutType = CallOutType.Regular
        End If
        PhotoRT.PM.WriteMemoryToFile(False)

    End Sub

    Private Sub Settings_CallOutNone_RB_CheckedChanged(sender As Object, e As EventArgs) Handles Settings_CallOutNone_RB.CheckedChanged

        If Not FormLoaded Then Exit Sub

        If Settings_CallOutNone_RB.Checked Then
            PhotoRT.PM.MainLevel.SelectedCallOutType = CallOutType.None
        End If
        PhotoRT.PM.WriteMemoryToFile(False)

    End Sub

    ''' <summary>
    ''' Clearing the other three buttons raises their CheckedChanged, but they store nothing because
    ''' they are unchecked. Only the checked button writes code 1 and saves.
    ''' </summary>
    Private Sub MagTrans_None_RB_CheckedChanged(sender As Object, e As EventArgs) Handles MagTrans_None_RB.CheckedChanged

        If Not FormLoaded Then Exit Sub

        If MagTrans_None_RB.Checked Then
            MagTrans_BVRI_RB.Checked = False
            MagTrans_griz_RB.Checked = False
            MagTrans_APASS_RB.Checked = False
            PhotoRT.PM.MainLevel.SelectedMagTrans = 1
            PhotoRT.PM.WriteMemoryToFile(False)
        End If

    End Sub

    ''' <summary>
    ''' Same pattern as the None button, storing code 2 when checked.
    ''' </summary>
    Private Sub MagTrans_BVRI_RB_CheckedChanged(sender As Object, e As EventArgs) Handles MagTrans_BVRI_RB.CheckedChanged

        If Not FormLoaded Then Exit Sub

        If MagTrans_BVRI_RB.Checked Then
            MagTrans_None_RB.Checked = False
            MagTrans_griz_RB.Checked = False
            MagTrans_APASS_RB.Checked = False
            PhotoRT.PM.MainLevel.SelectedMagTrans = 2
            PhotoRT.PM.WriteMemoryToFile(False)
        End If

    End Sub

    ''' <summary>
    ''' Same pattern, storing code 3 when checked.
    ''' </summary>
    Private Sub MagTrans_griz_RB_CheckedChanged(sender As Object, e As EventArgs) Handles MagTrans_griz_RB.CheckedChanged

        If Not FormLoaded Then Exit Sub

        If MagTrans_griz_RB.Checked Then
            MagTrans_BVRI_RB.Checked = False
            MagTrans_None_RB.Checked = False
            MagTrans_APASS_RB.Checked = False
            PhotoRT.PM.MainLevel.SelectedMagTrans = 3
            PhotoRT.PM.WriteMemoryToFile(False)
        End If

    End Sub

    ''' <summary>
    ''' Same pattern, storing code 4 when checked.
    ''' </summary>
    Private Sub MagTrans_APASS_RB_CheckedChanged(sender As Object, e As EventArgs) Handles MagTrans_APASS_RB.CheckedChanged

        If Not FormLoaded Then Exit Sub

        If MagTrans_APASS_RB.Checked Then
            MagTrans_BVRI_RB.Checked = False
            MagTrans_griz_RB.Checked = False
            MagTrans_None_RB.Checked = False
            PhotoRT.PM.MainLevel.SelectedMagTrans = 4
            PhotoRT.PM.WriteMemoryToFile(False)
        End If

    End Sub

    ''' <summary>
    ''' The check state is stored as-is and saved.
    ''' </summary>
    Private Sub Settings_VarStarsLimitingMag_CB_CheckedChanged(sender As Object, e As EventArgs) Handles Settings_VarStarsLimitingMag_CB.CheckedChanged

        If Not FormLoaded Then Exit Sub

        PhotoRT.PM.MainLevel.VarStarsLimitingMag = Settings_VarStarsLimitingMag_CB.Checked
        PhotoRT.PM.WriteMemoryToFile(False)

    End Sub

End Class
