''' <summary>
''' A properties window that edits the star name, marker colour, error-bar colour and marker size of
''' one ObsSet, and shows read-only time and magnitude statistics. Initialize must run first. It
''' builds the two colour boxes, fills the fields through CopyValuesFromObsSetToForm and reads PM
''' memory. CopyValuesFromFormToActiveObsSet writes the edits back, redraws the owning ObsWindowForm
''' and makes the set active again. Apply calls it and keeps the window open, and OK calls it and
''' then closes. Closing writes PM memory and clears the parent's visibility flag.
''' </summary>
Public Class ObsSetPropertiesForm
    Private ParentObsWinForm As ObsWindowForm
    Private ParentObsWin As ObsWindow
    Private ActiveObsSet As ObsSet
    ''' <summary>
    ''' Set True while CopyValuesFromObsSetToForm fills the controls, and reset on both its normal
    ''' and its exception exit.
    ''' </summary>
    Private FormLoading As Boolean
    ''' <summary>
    ''' The two colour boxes are created at run time in Initialize rather than in the designer, so
    ''' both Copy methods need Initialize to have run.
    ''' </summary>
    Private MagColor_CB As ColorComboBox
    Private MagErrorColor_CB As ColorComboBox

    Private Sub Form_Loading(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.StartPosition = FormStartPosition.Manual
        ' Places the form's top-left corner at the primary screen's bottom-right corner.
        Dim ObsSetLocation As Drawing.Point = New Point(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)
        Me.Location = ObsSetLocation
        Me.MdiParent = PhotoRT
        HandleClickRecursive(Me)
    End Sub

    ''' <summary>
    ''' Each child gets Control_Click once from its parent's loop and once more as Container in its
    ''' own call, so a click brings the form forward twice. Controls added after Load get no
    ''' handler.
    ''' </summary>
    Protected Sub HandleClickRecursive(Container As Control)
        AddHandler Container.Click, AddressOf Control_Click
        For Each C As Control In Container.Controls
            AddHandler C.Click, AddressOf Control_Click
            HandleClickRecursive(C)
        Next
    End Sub

    Private Sub Control_Click(sender As Object, e As EventArgs)
        Me.BringToFront()
    End Sub

    Private Sub Form_Close(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Pairs with ReadMemoryFromFile in Initialize.
        PhotoRT.PM.WriteMemoryToFile(False)
        ParentObsWinForm.ObsSetPropertiesFormVisible = False
        Base.CollectMemory()
    End Sub

    Private Sub Form_MouseClick(sender As Object, e As MouseEventArgs) Handles Me.MouseClick
        Me.BringToFront()
    End Sub

    Private Sub OK_Btn_Click(sender As Object, e As EventArgs) Handles OK_Btn.Click
        Call CopyValuesFromFormToActiveObsSet()
        Me.Close()
    End Sub

    Private Sub Apply_Btn_Click(sender As Object, e As EventArgs) Handles Apply_Btn.Click
        Call CopyValuesFromFormToActiveObsSet()
    End Sub

    Private Sub Close_Btn_Click(sender As Object, e As EventArgs) Handles Close_Btn.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The colour boxes are created here, before the fields are filled, because
    ''' CopyValuesFromObsSetToForm selects their items. Any exception skips the remaining steps
    ''' and is reported in a message box.
    ''' </summary>
    Public Sub Initialize(mParentObsWinForm As ObsWindowForm, mObsSet As ObsSet)
        Try
            Me.MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
            ParentObsWinForm = mParentObsWinForm
            ParentObsWin = ParentObsWinForm.ParentObsWin
            ActiveObsSet = mObsSet
            ' Both boxes list the "General" palette, the same one IndexOfColorName searches when
            ' the form is filled, so the stored indices line up with the items.
            MagColor_CB = New ColorComboBox(PhotoRT.CM.ColorArray("General"))
            AddHandler MagColor_CB.DropDownClosed, AddressOf MagColorComboBox_ValueChanged
            MagErrorColor_CB = New ColorComboBox(PhotoRT.CM.ColorArray("General"))
            AddHandler MagErrorColor_CB.DropDownClosed, AddressOf MagErrorColorComboBox_ValueChanged
            MagColor_CB.Size = New Size(SX(108), SY(21))
            MagErrorColor_CB.Size = New Size(SX(108), SY(21))
            MagColor_CB.Left = StarName_TB.Left
            MagErrorColor_CB.Left = MagColor_CB.Left
            MagColor_CB.Top = StarName_TB.Top + SY(28)
            MagErrorColor_CB.Top = BrightErrColor_Lbl.Top - SY(4)
            EditFields_GB.Controls.Add(MagColor_CB)
            EditFields_GB.Controls.Add(MagErrorColor_CB)
            ' Runs only after both boxes are added, because filling sets their SelectedIndex.
            Call CopyValuesFromObsSetToForm(mObsSet)
            MagColor_CB.Enabled = True
            MagErrorColor_CB.Enabled = MagColor_CB.Enabled
            BrightnessColor_Lbl.Enabled = MagColor_CB.Enabled
            BrightErrColor_Lbl.Enabled = MagColor_CB.Enabled
            PhotoRT.PM.ReadMemoryFromFile()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Public Sub CopyValuesFromFormToActiveObsSet()
        Try
            Dim ObsSetChanged As Boolean = False
            ActiveObsSet.StarName = StarName_TB.Text
            ParentObsWinForm.TitleLabel.Text = StarName_TB.Text
            ' Colours are rebuilt from the selected items' names. If nothing is selected, the
            ' exception is caught below and the later steps are skipped.
            ActiveObsSet.MarkerColor = Color.FromName(MagColor_CB.SelectedItem.Name)
            ActiveObsSet.MagErrorColor = Color.FromName(MagErrorColor_CB.SelectedItem.Name)
            ActiveObsSet.MarkerSize = CInt(DotSize_UD.Value)
            ' ObsSetChanged starts False and nothing here sets it, so only DrawForm and
            ' SetActiveObsSet run after the copy.
            Dim EditedObsSet As ObsSet = ActiveObsSet
            If ObsSetChanged Then
                ActiveObsSet.ResetMinMaxJDMag()
                Call ParentObsWin.RecalcAxesMinMaxValues()
            End If
            Call ParentObsWinForm.DrawForm(True)
            If ObsSetChanged Then ParentObsWinForm.Form_FullView()
            Call ParentObsWinForm.SetActiveObsSet(EditedObsSet)
            ' Every ObsSet in the parent window receives the edited star name, not only the active
            ' one.
            For Each ListOfObsSets As ObsSet In ParentObsWin.ObsSets
                ListOfObsSets.StarName = ActiveObsSet.StarName
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Public Sub CopyValuesFromObsSetToForm(mObsSet As ObsSet)
        Try
            Me.Text = "Properties of " + ParentObsWinForm.Text
            ActiveObsSet = mObsSet
            Refresh()
            FormLoading = True

            StarName_TB.Text = mObsSet.StarName
            MagColor_CB.SelectedIndex = PhotoRT.CM.IndexOfColorName("General", mObsSet.MarkerColor.Name)
            MagErrorColor_CB.SelectedIndex = PhotoRT.CM.IndexOfColorName("General", mObsSet.MagErrorColor.Name)
            ' Sizes below 3 are shown as 3. For example, a stored size of 1 displays 3 and is
            ' saved as 3 on Apply.
            DotSize_UD.Value = Max(3, mObsSet.MarkerSize)
            ' The digit count comes from PM. With 3 digits, 2459000.12345 shows as 2459000.123.
            TimeMin_TB.Text = CStr(Math.Round(mObsSet.JDActiveMin, PhotoRT.PM.MainLevel.TimeSignificantDigits))
            TimeMax_TB.Text = CStr(Math.Round(mObsSet.JDActiveMax, PhotoRT.PM.MainLevel.TimeSignificantDigits))
            ' The span is taken from the unrounded ends and then rounded.
            TimeSpan_TB.Text = CStr(Math.Round(mObsSet.JDActiveMax - mObsSet.JDActiveMin, PhotoRT.PM.MainLevel.TimeSignificantDigits))
            MagMin_TB.Text = CStr(Math.Round(mObsSet.MinMag, PhotoRT.PM.MainLevel.BrightnessSignificantDigits))
            MagMax_TB.Text = CStr(Math.Round(mObsSet.MaxMag, PhotoRT.PM.MainLevel.BrightnessSignificantDigits))
            Dim SumMag, SumMagSquares As Double
            ' Returns both sums through ByRef arguments.
            mObsSet.SumMagSumMagSquare(SumMag, SumMagSquares)
            Dim NbrTotalObs As Long = mObsSet.NbrObs
            Dim NbrActiveObs As Long = mObsSet.NbrActiveObs
            ' The average uses only active observations. With none, the Double division gives NaN
            ' or infinity, not an exception.
            MagAvg_TB.Text = CStr(Math.Round(SumMag / NbrActiveObs, PhotoRT.PM.MainLevel.BrightnessSignificantDigits))
            ' This count includes inactive observations.
            TotalObs_TB.Text = CStr(NbrTotalObs)
            FormLoading = False
        Catch ex As Exception
            FormLoading = False
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Colour choices take effect only when Apply or OK copies the selections to the ObsSet.
    ''' </summary>
    Private Sub MagColorComboBox_ValueChanged(sender As Object, e As EventArgs)
    End Sub

    Private Sub MagErrorColorComboBox_ValueChanged(sender As Object, e As EventArgs)
    End Sub

End Class
