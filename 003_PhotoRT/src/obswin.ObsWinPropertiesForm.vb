''' <summary>
''' Edits how one observation window looks: legend labels and their fonts, toolbar, background
''' style, axis ranges and grid lines. Initialize binds the dialog to that window and fills every
''' control from it, and UpdateForm refills them later without adding the grid combo boxes again.
''' Apply writes the values back in the order form, axes, grid, then clears and redraws the parent.
''' The OK, Save as default and Load default buttons all go through Apply. Fonts the user picks are
''' held in dialog fields until Apply reads them. While the dialog is open, the parent's
''' ObsWinPropertiesFormVisible flag is True, and it is cleared on closing.
''' </summary>
Public Class ObsWinPropertiesForm
    ''' <summary>
    ''' Set only by Initialize, and read by almost every other method, so Initialize must run before
    ''' the dialog is used.
    ''' </summary>
    Private ParentObsWinForm As ObsWindowForm
    Private GridInitialized As Boolean = False ' true, if controls electing the properties of Grid have been correctly initialized
    Private IndicatorsInitialized As Boolean = False ' true, if controls electing the indicators have been correctly initialized
    ' keep these object in memory. They store temporarily the fonts and the color choosed from the user
    Private TitleFontD As FontDialog
    Private XAxisTitleFontD As FontDialog
    Private YAxisTitleFontD As FontDialog
    Private MouseLabelFontD As FontDialog
    ''' <summary>
    ''' Inside this class this field hides the inherited Form.BackColor, so Me.BackColor means this
    ''' field. It holds the user-style colour, and Form_Apply uses it whenever neither Windows nor
    ''' Classic style is checked. It is taken from the parent when user style is detected, and
    ''' replaced when a colour dialog is confirmed.
    ''' </summary>
    Private BackColor As Color
    ''' <summary>
    ''' Created in Initialize_Grid rather than here because it is built from the "General" colour
    ''' list. Its SelectedIndex is an index into that same list in both Update_Grid and Grid_Apply.
    ''' </summary>
    Private TicsColor_CB As ColorComboBox
    ''' <summary>
    ''' Created with the form but empty until Initialize_Grid adds items 0 to 4. Its index is
    ''' converted to and from a DashStyle by the LineStyleComboBox_ helpers.
    ''' </summary>
    Private TicsLineStyle_CB As New LSComboBoxCSharp.LineStyleComboBox

    Private Sub Form_Loading(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Location only takes effect with Manual start position. The point is the primary screen's
        ' width and height, so the form starts at that far bottom-right corner instead of a
        ' default placement.
        Me.StartPosition = FormStartPosition.Manual
        Dim p As Point = New Point(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)
        Me.Location = p

        Me.MdiParent = PhotoRT
        ' Wires the whole control tree so that a click anywhere in the dialog raises it above the
        ' other MDI children.
        HandleClickRecursive(Me)
    End Sub

    ''' <summary>
    ''' Walks the controls depth first and hooks Control_Click to the container and to every
    ''' descendant. Controls already present when Load runs are included, such as the grid combo
    ''' boxes that Initialize adds before Show; controls added afterwards are not.
    ''' </summary>
    Protected Sub HandleClickRecursive(ByVal Container As Control)
        AddHandler Container.Click, AddressOf Control_Click
        For Each c As Control In Container.Controls
            AddHandler c.Click, AddressOf Control_Click
            HandleClickRecursive(c)
        Next
    End Sub

    ''' <summary>
    ''' Shared click target for every control wired by HandleClickRecursive.
    ''' </summary>
    Private Sub Control_Click(sender As Object, e As EventArgs)
        Me.BringToFront()
    End Sub


    Private Sub Form_Close(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Clears the flag that Initialize set to True, so the parent no longer sees this dialog as
        ' open.
        ParentObsWinForm.ObsWinPropertiesFormVisible = False
        CollectMemory()
    End Sub

    Private Sub Form_MouseClick(sender As Object, e As MouseEventArgs) Handles Me.MouseClick
        Me.BringToFront()
    End Sub
    Private Sub FormTab_Click(sender As Object, e As EventArgs) Handles FormTab.Click
        Me.BringToFront()
    End Sub

    ''' <summary>
    ''' Entry point after construction, called with the window to edit. If any step throws, the
    ''' error is swallowed and the remaining steps are skipped, which leaves the controls partly
    ''' filled.
    ''' </summary>
    Public Sub Initialize(mParentObsWinForm As ObsWindowForm)
        Try
            Me.MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
            ParentObsWinForm = mParentObsWinForm
            Me.Text = "Window properties of " & ParentObsWinForm.Text
            ParentObsWinForm.ObsWinPropertiesFormVisible = True
            InitializeEntireForm()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Used only on first binding. Initialize_Grid adds the grid combo boxes once, and then fills
    ''' them through Update_Grid.
    ''' </summary>
    Private Sub InitializeEntireForm()
        Initialize_Form()
        Initialize_Axes()
        Initialize_Grid()
    End Sub

    ''' <summary>
    ''' Refill path used after defaults are loaded. It calls Update_Grid directly, which needs
    ''' TicsColor_CB to exist, so Initialize must have run first.
    ''' </summary>
    Public Sub UpdateForm()
        Try
            Initialize_Form()
            Initialize_Axes()
            Update_Grid()
        Catch ex As Exception

        End Try
    End Sub


#Region "Form properties"
    Private Sub Initialize_Form()
        Try
            Legend_XAxis_CB.Checked = ParentObsWinForm.XAxisTitleLabel.Visible
            Legend_XAxis_TB.Text = ParentObsWinForm.XAxisTitleLabelPrefix
            Legend_YAxis_CB.Checked = ParentObsWinForm.YAxisTitleLabel.Visible
            Legend_YAxis_TB.Text = ParentObsWinForm.YAxisTitleLabelPrefix
            Legend_Title_CB.Checked = ParentObsWinForm.TitleLabel.Visible
            Legend_Title_TB.Text = ParentObsWinForm.TitleLabel.Text
            Legend_MouseCoordVisible_CB.Checked = ParentObsWinForm.MouseLabel.Visible

            Toolbar_Show_CB.Checked = ParentObsWinForm.ToolStrip1.Visible

            ' The check box mirrors HideObsInfoCallOut directly, so a ticked box means the callout
            ' is hidden.
            ObservationInfoCallOut_CB.Checked = ParentObsWinForm.HideObsInfoCallOut

            ' The style is detected by exact ARGB match: (255,240,240,240) means Windows and
            ' opaque white means Classic. Any other colour, for example (255,250,250,250), counts
            ' as the user's own style and is kept in the BackColor field. Checking Style_Own_RB
            ' here raises its CheckedChanged handler, which opens the colour dialog if that button
            ' was not already checked.
            If ParentObsWinForm.Chart1.BackColor = Color.FromArgb(255, 240, 240, 240) Then
                Style_Windows_RB.Checked = True
            ElseIf ParentObsWinForm.Chart1.BackColor = Color.FromArgb(255, 255, 255, 255) Then
                Style_Classic_RB.Checked = True
            Else
                Me.BackColor = ParentObsWinForm.Chart1.BackColor
                Style_Own_RB.Checked = True
            End If

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Copies the legend, toolbar and callout settings to the parent, then the fonts, then the
    ''' background. Finally it picks how much of the parent to redraw.
    ''' </summary>
    Private Sub Form_Apply()
        Try
            ParentObsWinForm.XAxisTitleLabel.Visible = Legend_XAxis_CB.Checked
            ParentObsWinForm.XAxisTitleLabelPrefix = Legend_XAxis_TB.Text
            ParentObsWinForm.YAxisTitleLabel.Visible = Legend_YAxis_CB.Checked
            ParentObsWinForm.YAxisTitleLabelPrefix = Legend_YAxis_TB.Text
            ParentObsWinForm.TitleLabel.Visible = Legend_Title_CB.Checked
            ParentObsWinForm.TitleLabel.Text = Legend_Title_TB.Text
            ParentObsWinForm.MouseLabel.Visible = Legend_MouseCoordVisible_CB.Checked

            ParentObsWinForm.ToolStrip1.Visible = Toolbar_Show_CB.Checked

            ParentObsWinForm.HideObsInfoCallOut = ObservationInfoCallOut_CB.Checked

            ' A full DrawForm(False) is chosen only when some label's Font.Height changes. A
            ' change that keeps the height, such as a new colour at the same size, only needs
            ' DrawTitleLabel.
            Dim RedrawTitleX As Boolean = False
            Dim RedrawTitleY As Boolean = False
            Dim RedrawTitleTitle As Boolean = False
            Dim RedrawTitleMouse As Boolean = False
            Dim AnyFontChange As Boolean = False
            If Not IsNothing(TitleFontD) Then
                ' The height must be compared before the new font is assigned on the next line. In
                ' the other order both sides would be the same font and the flag would always be
                ' False.
                RedrawTitleTitle = TitleFontD.Font.Height <> ParentObsWinForm.TitleLabel.Font.Height
                ParentObsWinForm.TitleLabel.Font = TitleFontD.Font
                ParentObsWinForm.TitleLabel.ForeColor = TitleFontD.Color
                AnyFontChange = True
            End If
            If Not IsNothing(XAxisTitleFontD) Then
                RedrawTitleX = XAxisTitleFontD.Font.Height <> ParentObsWinForm.XAxisTitleLabel.Font.Height
                ParentObsWinForm.XAxisTitleLabel.Font = XAxisTitleFontD.Font
                ParentObsWinForm.XAxisTitleLabel.ForeColor = XAxisTitleFontD.Color
                AnyFontChange = True
            End If
            If Not IsNothing(YAxisTitleFontD) Then
                RedrawTitleY = YAxisTitleFontD.Font.Height <> ParentObsWinForm.YAxisTitleLabel.Font.Height
                ParentObsWinForm.YAxisTitleLabel.Font = YAxisTitleFontD.Font
                ParentObsWinForm.YAxisTitleLabel.ForeColor = YAxisTitleFontD.Color
                AnyFontChange = True
            End If
            If Not IsNothing(MouseLabelFontD) Then
                RedrawTitleMouse = MouseLabelFontD.Font.Height <> ParentObsWinForm.MouseLabel.Font.Height
                ParentObsWinForm.MouseLabel.Font = MouseLabelFontD.Font
                ' For the mouse label, the chosen colour goes to MouseLabelDefaultColor, not to
                ' the label's ForeColor.
                ParentObsWinForm.MouseLabelDefaultColor = MouseLabelFontD.Color
                AnyFontChange = True
            End If

            ' Windows and Classic write fixed colours, the same values Initialize_Form matches on.
            ' Own style writes the shadowing BackColor field, not this dialog's inherited colour.
            If Style_Windows_RB.Checked Then
                ParentObsWinForm.Chart1.BackColor = Color.FromArgb(255, 240, 240, 240)
                ParentObsWinForm.BackColor = Color.FromArgb(255, 240, 240, 240)
            ElseIf Style_Classic_RB.Checked Then
                ParentObsWinForm.Chart1.BackColor = Color.FromArgb(255, 255, 255, 255)
                ParentObsWinForm.BackColor = Color.FromArgb(255, 255, 255, 255)
            Else
                ParentObsWinForm.Chart1.BackColor = BackColor
                ParentObsWinForm.BackColor = BackColor
            End If


            ' When no font dialog was used, nothing is redrawn here. Apply_Btn_Click redraws the
            ' parent afterwards in any case.
            If AnyFontChange Then
                If RedrawTitleX OrElse RedrawTitleY OrElse RedrawTitleTitle OrElse RedrawTitleMouse Then
                    ParentObsWinForm.DrawForm(False)
                Else
                    ParentObsWinForm.DrawTitleLabel()
                End If
            End If

            ParentObsWinForm.TellParentObsWinContentsHaveChanged()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Legend_XAxis_Font_Btn_Click(sender As Object, e As EventArgs) Handles Legend_XAxis_Font_Btn.Click
        ' The returned dialog is kept as it is and only read in Form_Apply, which takes its Font
        ' and Color. Until then the parent's label is left unchanged by this handler.
        XAxisTitleFontD = ParentObsWinForm.ModifyXAxisTitleLabelFont()
    End Sub

    Private Sub Legend_YAxis_Font_Btn_Click(sender As Object, e As EventArgs) Handles Legend_YAxis_Font_Btn.Click
        YAxisTitleFontD = ParentObsWinForm.ModifyYAxisTitleLabelFont()
    End Sub

    Private Sub Legend_Title_Font_Btn_Click(sender As Object, e As EventArgs) Handles Legend_Title_Font_Btn.Click
        TitleFontD = ParentObsWinForm.ModifyTitleLabelFont()
    End Sub

    Private Sub Legend_MouseLabel_Font_Btn_Click(sender As Object, e As EventArgs) Handles Legend_MouseLabel_Font_Btn.Click
        MouseLabelFontD = ParentObsWinForm.ModifyMouseLabelFont()
    End Sub

    ''' <summary>
    ''' Style_Own_RB is set here with its CheckedChanged handler detached, so that handler does not
    ''' click this button again. If the dialog is cancelled, the previous colour
    ''' stays and the custom colours are not written to file.
    ''' </summary>
    Private Sub Style_Color_Btn_Click(sender As Object, e As EventArgs) Handles Style_Color_Btn.Click
        RemoveHandler Style_Own_RB.CheckedChanged, AddressOf Style_Own_RB_CheckedChanged
        Style_Own_RB.Checked = True
        AddHandler Style_Own_RB.CheckedChanged, AddressOf Style_Own_RB_CheckedChanged
        Dim ColorDialog As New ColorDialog()
        ColorDialog.AnyColor = True
        ColorDialog.FullOpen = False
        ' The custom colour slots are shared program-wide through MainLevel. After a confirmed
        ' choice they are stored back and written out with WriteMemoryToFile(False).
        ColorDialog.CustomColors = PhotoRT.PM.MainLevel.ColorDialogCustomColors
        Dim DR As DialogResult = ColorDialog.ShowDialog()
        If DR = DialogResult.Cancel Then Exit Sub
        Me.BackColor = ColorDialog.Color
        PhotoRT.PM.MainLevel.ColorDialogCustomColors = ColorDialog.CustomColors
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    ''' <summary>
    ''' Choosing Own style by hand opens the colour dialog at once. Unchecking the button does
    ''' nothing here.
    ''' </summary>
    Private Sub Style_Own_RB_CheckedChanged(sender As Object, e As EventArgs) Handles Style_Own_RB.CheckedChanged
        If Style_Own_RB.Checked Then
            Style_Color_Btn.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' These text boxes also raise the form on MouseDown, in addition to the Click wiring from
    ''' HandleClickRecursive.
    ''' </summary>
    Private Sub Legend_XAxis_TB_MouseDown(sender As Object, e As EventArgs) Handles Legend_XAxis_TB.MouseDown
        Me.BringToFront()
    End Sub

    Private Sub Legend_YAxis_TB_MouseDown(sender As Object, e As EventArgs) Handles Legend_YAxis_TB.MouseDown
        Me.BringToFront()
    End Sub

    Private Sub Legend_Title_TB_MouseDown(sender As Object, e As EventArgs) Handles Legend_Title_TB.MouseDown
        Me.BringToFront()
    End Sub
#End Region

#Region "Form axes"
    ''' <summary>
    ''' Shows the zoom range when ZoomMode is on and the overshoot range otherwise. X values are
    ''' rounded to TimeSignificantDigits decimals and Y values to BrightnessSignificantDigits. For
    ''' example, with 3 digits, Math.Round(12.34567, 3) gives 12.346.
    ''' </summary>
    Private Sub Initialize_Axes()
        If ParentObsWinForm.ParentObsWin.ZoomMode Then
            XAxisScale_Min_TB.Text = AddTrailingZeroesFrac(Math.Round(ParentObsWinForm.ParentObsWin.XAxisMinZoomValue, PhotoRT.PM.MainLevel.TimeSignificantDigits), PhotoRT.PM.MainLevel.TimeSignificantDigits)
            XAxisScale_Max_TB.Text = AddTrailingZeroesFrac(Math.Round(ParentObsWinForm.ParentObsWin.XAxisMaxZoomValue, PhotoRT.PM.MainLevel.TimeSignificantDigits), PhotoRT.PM.MainLevel.TimeSignificantDigits)
            YAxisScale_Min_TB.Text = AddTrailingZeroesFrac(Math.Round(ParentObsWinForm.ParentObsWin.YAxisMinZoomValue, PhotoRT.PM.MainLevel.BrightnessSignificantDigits), PhotoRT.PM.MainLevel.BrightnessSignificantDigits)
            YAxisScale_Max_TB.Text = AddTrailingZeroesFrac(Math.Round(ParentObsWinForm.ParentObsWin.YAxisMaxZoomValue, PhotoRT.PM.MainLevel.BrightnessSignificantDigits), PhotoRT.PM.MainLevel.BrightnessSignificantDigits)
        Else
            XAxisScale_Min_TB.Text = AddTrailingZeroesFrac(Math.Round(ParentObsWinForm.ParentObsWin.XAxisMinOvershootValue, PhotoRT.PM.MainLevel.TimeSignificantDigits), PhotoRT.PM.MainLevel.TimeSignificantDigits)
            XAxisScale_Max_TB.Text = AddTrailingZeroesFrac(Math.Round(ParentObsWinForm.ParentObsWin.XAxisMaxOvershootValue, PhotoRT.PM.MainLevel.TimeSignificantDigits), PhotoRT.PM.MainLevel.TimeSignificantDigits)
            YAxisScale_Min_TB.Text = AddTrailingZeroesFrac(Math.Round(ParentObsWinForm.ParentObsWin.YAxisMinOvershootValue, PhotoRT.PM.MainLevel.BrightnessSignificantDigits), PhotoRT.PM.MainLevel.BrightnessSignificantDigits)
            YAxisScale_Max_TB.Text = AddTrailingZeroesFrac(Math.Round(ParentObsWinForm.ParentObsWin.YAxisMaxOvershootValue, PhotoRT.PM.MainLevel.BrightnessSignificantDigits), PhotoRT.PM.MainLevel.BrightnessSignificantDigits)
        End If
        YAxisScale_ReverseY_CB.Checked = ParentObsWinForm.ReverseYAxis
    End Sub

    ''' <summary>
    ''' Always turns ZoomMode on, so the values in the boxes become the zoom range even when they
    ''' were filled from the overshoot range. CDbl parses with the current culture. If it throws,
    ''' the exception reaches Apply_Btn_Click's Try, and Grid_Apply and the redraw are skipped,
    ''' while Form_Apply's changes remain.
    ''' </summary>
    Private Sub Axes_Apply()
        ParentObsWinForm.ParentObsWin.ZoomMode = True
        ParentObsWinForm.ParentObsWin.XAxisMinZoomValue = CDbl(XAxisScale_Min_TB.Text)
        ParentObsWinForm.ParentObsWin.XAxisMaxZoomValue = CDbl(XAxisScale_Max_TB.Text)
        ParentObsWinForm.ParentObsWin.YAxisMinZoomValue = CDbl(YAxisScale_Min_TB.Text)
        ParentObsWinForm.ParentObsWin.YAxisMaxZoomValue = CDbl(YAxisScale_Max_TB.Text)
        ParentObsWinForm.ReverseYAxis = YAxisScale_ReverseY_CB.Checked
    End Sub

    ''' <summary>
    ''' When focus leaves with text that IsNumeric rejects, the box is reset to the window's current
    ''' value, chosen by ZoomMode as in Initialize_Axes. Numeric text is left exactly as typed,
    ''' without rounding.
    ''' </summary>
    Private Sub XAxisScale_Min_TB_Leave(sender As Object, e As EventArgs) Handles XAxisScale_Min_TB.Leave
        If Not IsNumeric(XAxisScale_Min_TB.Text) Then
            If ParentObsWinForm.ParentObsWin.ZoomMode Then
                XAxisScale_Min_TB.Text = AddTrailingZeroesFrac(Math.Round(ParentObsWinForm.ParentObsWin.XAxisMinZoomValue, PhotoRT.PM.MainLevel.TimeSignificantDigits), PhotoRT.PM.MainLevel.TimeSignificantDigits)
            Else
                XAxisScale_Min_TB.Text = AddTrailingZeroesFrac(Math.Round(ParentObsWinForm.ParentObsWin.XAxisMinOvershootValue, PhotoRT.PM.MainLevel.TimeSignificantDigits), PhotoRT.PM.MainLevel.TimeSignificantDigits)
            End If
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Same reset as the X minimum box, for the X maximum, using TimeSignificantDigits.
    ''' </summary>
    Private Sub XAxisScale_Max_TB_Leave(sender As Object, e As EventArgs) Handles XAxisScale_Max_TB.Leave
        If Not IsNumeric(XAxisScale_Max_TB.Text) Then
            If ParentObsWinForm.ParentObsWin.ZoomMode Then
                XAxisScale_Max_TB.Text = AddTrailingZeroesFrac(Math.Round(ParentObsWinForm.ParentObsWin.XAxisMaxZoomValue, PhotoRT.PM.MainLevel.TimeSignificantDigits), PhotoRT.PM.MainLevel.TimeSignificantDigits)
            Else
                XAxisScale_Max_TB.Text = AddTrailingZeroesFrac(Math.Round(ParentObsWinForm.ParentObsWin.XAxisMaxOvershootValue, PhotoRT.PM.MainLevel.TimeSignificantDigits), PhotoRT.PM.MainLevel.TimeSignificantDigits)
            End If
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Same reset for the Y minimum, rounded to BrightnessSignificantDigits instead.
    ''' </summary>
    Private Sub YAxisScale_Min_TB_Leave(sender As Object, e As EventArgs) Handles YAxisScale_Min_TB.Leave
        If Not IsNumeric(YAxisScale_Min_TB.Text) Then
            If ParentObsWinForm.ParentObsWin.ZoomMode Then
                YAxisScale_Min_TB.Text = AddTrailingZeroesFrac(Math.Round(ParentObsWinForm.ParentObsWin.YAxisMinZoomValue, PhotoRT.PM.MainLevel.BrightnessSignificantDigits), PhotoRT.PM.MainLevel.BrightnessSignificantDigits)
            Else
                YAxisScale_Min_TB.Text = AddTrailingZeroesFrac(Math.Round(ParentObsWinForm.ParentObsWin.YAxisMinOvershootValue, PhotoRT.PM.MainLevel.BrightnessSignificantDigits), PhotoRT.PM.MainLevel.BrightnessSignificantDigits)
            End If
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Same reset for the Y maximum, rounded to BrightnessSignificantDigits.
    ''' </summary>
    Private Sub YAxisScale_Max_TB_Leave(sender As Object, e As EventArgs) Handles YAxisScale_Max_TB.Leave
        If Not IsNumeric(YAxisScale_Max_TB.Text) Then
            If ParentObsWinForm.ParentObsWin.ZoomMode Then
                YAxisScale_Max_TB.Text = AddTrailingZeroesFrac(Math.Round(ParentObsWinForm.ParentObsWin.YAxisMaxZoomValue, PhotoRT.PM.MainLevel.BrightnessSignificantDigits), PhotoRT.PM.MainLevel.BrightnessSignificantDigits)
            Else
                YAxisScale_Max_TB.Text = AddTrailingZeroesFrac(Math.Round(ParentObsWinForm.ParentObsWin.YAxisMaxOvershootValue, PhotoRT.PM.MainLevel.BrightnessSignificantDigits), PhotoRT.PM.MainLevel.BrightnessSignificantDigits)
            End If
            Exit Sub
        End If
    End Sub
    Private Sub XAxisScale_Min_TB_MouseDown(sender As Object, e As EventArgs) Handles XAxisScale_Min_TB.MouseDown
        Me.BringToFront()
    End Sub

    Private Sub XAxisScale_Max_TB_MouseDown(sender As Object, e As EventArgs) Handles XAxisScale_Max_TB.MouseDown
        Me.BringToFront()
    End Sub

    Private Sub YAxisScale_Min_TB_MouseDown(sender As Object, e As EventArgs) Handles YAxisScale_Min_TB.MouseDown
        Me.BringToFront()
    End Sub

    Private Sub YAxisScale_Max_TB_MouseDown(sender As Object, e As EventArgs) Handles YAxisScale_Max_TB.MouseDown
        Me.BringToFront()
    End Sub
#End Region

#Region "Grid"
    Private Sub Initialize_Grid()
        Try
            ' Guards against adding a second set of combo boxes to TicsFormat_GB on a repeated
            ' call.
            If GridInitialized Then Exit Sub ' do not add NEW controls if already added

            ' Add ColorComboBox
            TicsColor_CB = New ColorComboBox(PhotoRT.CM.ColorArray("General"))
            AddHandler TicsColor_CB.DropDownClosed, AddressOf TicsColorComboBox_ValueChanged
            TicsColor_CB.Size = New System.Drawing.Size(SX(90), SY(21))
            ' Placed just to the right of Tics_Color_Lbl and vertically aligned with it.
            TicsColor_CB.Left = Tics_Color_Lbl.Left + Tics_Color_Lbl.Width + SX(3)
            TicsColor_CB.Top = Tics_Color_Lbl.Top - SY(3)
            TicsFormat_GB.Controls.Add(TicsColor_CB)


            ' Line style
            For i As Short = 0 To 4 Step 1
                TicsLineStyle_CB.Items.Add(i)
            Next i
            TicsLineStyle_CB.Left = Tics_Size_UD.Left
            TicsLineStyle_CB.Top = TicsFormat_Style_Lbl.Top
            AddHandler TicsLineStyle_CB.DropDownClosed, AddressOf TicsLineStyleComboBox_ValueChanged
            TicsFormat_GB.Controls.Add(TicsLineStyle_CB)


            ' GridInitialized is set only after Update_Grid completes. If Update_Grid throws, the
            ' catch below leaves the flag False.
            Update_Grid()
            GridInitialized = True

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Copies the parent's grid settings into the controls. The colour is found by its name in the
    ''' "General" list and the line style by its index. Assigning a NumericUpDown.Value outside its
    ''' Minimum and Maximum throws, and the caller's Try then stops the refill.
    ''' </summary>
    Private Sub Update_Grid()
        Tics_Size_UD.Value = ParentObsWinForm.GridLineWidth
        TicsColor_CB.SelectedIndex = PhotoRT.CM.IndexOfColorName("General", ParentObsWinForm.GridColor.Name)
        TicsLineStyle_CB.SelectedIndex = LineStyleComboBox_IndexFromDashStyle(ParentObsWinForm.GridLineStyle)
        Tics_LengthX_UD.Value = ParentObsWinForm.GridLengthXAxis
        Tics_LengthY_UD.Value = ParentObsWinForm.GridLengthYAxis

    End Sub

    Private Sub TicsColorComboBox_ValueChanged(sender As Object, e As EventArgs)

    End Sub
    Private Sub TicsLineStyleComboBox_ValueChanged(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' Reverses Update_Grid. The colour index is looked up in the same "General" list the combo box
    ''' was built from, so index n gives back the colour shown at position n. UpdateChartGridSeries
    ''' runs last, after all values are set.
    ''' </summary>
    Private Sub Grid_Apply()

        ParentObsWinForm.GridLineWidth = Tics_Size_UD.Value
        ParentObsWinForm.GridLengthXAxis = Tics_LengthX_UD.Value
        ParentObsWinForm.GridLengthYAxis = Tics_LengthY_UD.Value

        ParentObsWinForm.GridColor = PhotoRT.CM.ColorByIndex("General", TicsColor_CB.SelectedIndex)
        ParentObsWinForm.GridLineStyle = LineStyleComboBox_DashStyleFromIndex(TicsLineStyle_CB.SelectedIndex)
        ParentObsWinForm.GridLengthXAxis = Tics_LengthX_UD.Value
        ParentObsWinForm.GridLengthYAxis = Tics_LengthY_UD.Value
        ParentObsWinForm.UpdateChartGridSeries()

    End Sub
#End Region


    ''' <summary>
    ''' Applies through the Apply button's handler, then closes. The dialog closes even if applying
    ''' failed, because Apply swallows its errors.
    ''' </summary>
    Private Sub OK_Btn_Click(sender As Object, e As EventArgs) Handles OK_Btn.Click
        Apply_Btn.PerformClick()
        Me.Close()
    End Sub

    ''' <summary>
    ''' The order is form, axes, grid, then DataPicture_Cls and DrawForm. An exception in any step
    ''' skips the steps after it.
    ''' </summary>
    Private Sub Apply_Btn_Click(sender As Object, e As EventArgs) Handles Apply_Btn.Click
        Try
            Form_Apply()
            Axes_Apply()
            Grid_Apply()
            ParentObsWinForm.DataPicture_Cls()
            ParentObsWinForm.DrawForm(False)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Applies first, so edits still pending in the dialog are part of what SaveAsDefault stores.
    ''' </summary>
    Private Sub SaveAsDefault_Btn_Click(sender As Object, e As EventArgs) Handles SaveAsDefault_Btn.Click
        Try
            Apply_Btn.PerformClick()
            ParentObsWinForm.ParentObsWin.SaveAsDefault()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' The order matters. Defaults are loaded into the parent, fonts picked earlier are dropped,
    ''' Form_FullView runs, the dialog is refilled from the parent, then Apply writes the dialog
    ''' back. The axis boxes are read after Form_FullView, so the range written back is the full view.
    ''' </summary>
    Private Sub LoadDefault_Btn_Click(sender As Object, e As EventArgs) Handles LoadDefault_Btn.Click
        Try
            ParentObsWinForm.ParentObsWin.LoadDefault()
            GridInitialized = False
            IndicatorsInitialized = False
            ' Clearing these fields prevents Apply from putting back fonts that were picked before
            ' the defaults were loaded.
            TitleFontD = Nothing
            XAxisTitleFontD = Nothing
            YAxisTitleFontD = Nothing
            MouseLabelFontD = Nothing

            ParentObsWinForm.Form_FullView()
            UpdateForm()
            Apply_Btn.PerformClick()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Closes without applying, so edits made since the last Apply never reach the window.
    ''' </summary>
    Private Sub Cancel_Btn_Click(sender As Object, e As EventArgs) Handles Cancel_Btn.Click
        Me.Close()
    End Sub

End Class
