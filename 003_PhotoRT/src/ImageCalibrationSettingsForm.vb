''' <summary>
''' Dialog for editing two calibration tolerances, temperature difference and exposure difference,
''' held on PhotoRT.PM.Calibration. Initialize copies the stored values into the text boxes. Each
''' box's Leave handler validates its text, writes the value back and saves at once, and closing the
''' form saves again and clears PhotoRT's visibility flag. Click, mouse, activate and resize events
''' all raise the form above its sibling MDI windows.
''' </summary>
Public Class ImageCalibrationSettingsForm

    ''' <summary>
    ''' False while Initialize fills the text boxes, True otherwise.
    ''' </summary>
    Private FormLoaded As Boolean

    Private Sub Form_Loading(sender As Object, e As EventArgs) Handles Me.Load
        Me.MdiParent = PhotoRT
        FormLoaded = True
        PhotoRT.mImageCalibrationSettingsFormVisible = True
        PhotoRT.UpdateMainMenuItemsVisibility()

        ' Walks the control tree depth-first so a click on any nested control, not just the form's
        ' surface, brings the form forward.
        HandleClickRecursive(Me)

    End Sub

    Protected Sub HandleClickRecursive(Container As Control)
        ' Handle all nested controls and containers
        AddHandler Container.Click, AddressOf Control_Click
        For Each c As Control In Container.Controls
            AddHandler c.Click, AddressOf Control_Click
            HandleClickRecursive(c)
        Next
    End Sub

    Private Sub Control_Click(sender As Object, e As EventArgs)
        Me.BringToFront()
    End Sub

    ''' <summary>
    ''' Any exception is swallowed, so the form still closes when saving fails; the flag and memory
    ''' cleanup are then skipped.
    ''' </summary>
    Private Sub Close_Click(sender As Object, e As EventArgs) Handles Me.FormClosing
        Try
            PhotoRT.PM.WriteMemoryToFile(False)
            PhotoRT.mImageCalibrationSettingsFormVisible = False
            CollectMemory()
        Catch ex As Exception

        End Try

    End Sub

    Private Sub Form_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        Call PhotoRT.ExtendedBringToFront(Me)
    End Sub

    Private Sub Form_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Call PhotoRT.ExtendedBringToFront(Me)
    End Sub

    Private Sub Form_ResizeBeginChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeBegin
        Call PhotoRT.ExtendedBringToFront(Me)
    End Sub

    Public Sub Initialize()
        ' A failing statement is skipped and the rest still runs, so the form can open with partly
        ' filled fields.
        On Error Resume Next
        Me.MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
        FormLoaded = False

        Settings_TemperatureTolerance_TB.Text = PhotoRT.PM.Calibration.TemperatureDifference
        Settings_ExposureTolerance_TB.Text = PhotoRT.PM.Calibration.ExposureDifference

        SettingsSave_Lbl.Text = "Settings are automatically saved to the current Settings file (" & RemoveFileExtension(PhotoRT.PhoransoSettingsFile) & ")"

        FormLoaded = True
        PhotoRT.ExtendedBringToFront(Me)
    End Sub

    Private Sub Settings_TemperatureTolerance_TB_Leave(sender As Object, e As EventArgs) Handles Settings_TemperatureTolerance_TB.Leave

        ' Non-numeric text such as "abc" is replaced by "1.5" for display only; the stored value
        ' stays unchanged and nothing is saved.
        If Not IsNumeric(Settings_TemperatureTolerance_TB.Text) Then
            Settings_TemperatureTolerance_TB.Text = "1.5"
        Else
            PhotoRT.PM.Calibration.TemperatureDifference = CDbl(Settings_TemperatureTolerance_TB.Text)
            PhotoRT.PM.WriteMemoryToFile(False)
        End If

    End Sub

    Private Sub Settings_ExposureTolerance_TB_Leave(sender As Object, e As EventArgs) Handles Settings_ExposureTolerance_TB.Leave

        ' Same rule as the temperature box, with "2" as the shown fallback.
        If Not IsNumeric(Settings_ExposureTolerance_TB.Text) Then
            Settings_ExposureTolerance_TB.Text = "2"
        Else
            PhotoRT.PM.Calibration.ExposureDifference = CDbl(Settings_ExposureTolerance_TB.Text)
            PhotoRT.PM.WriteMemoryToFile(False)
        End If
    End Sub

End Class
