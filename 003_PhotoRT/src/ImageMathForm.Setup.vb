' Drives the setup and teardown of an MDI child form for image math, binning and folder combining.
' On load the form is attached to the PhotoRT parent and every control's click brings it to the
' front. Initialize shows the form and copies saved settings from PhotoRT.PM.Calibration into the
' controls. Closing copies the open tab back and writes the settings to file. Open images are
' chosen from a popup menu, and the form Tag sets which text box gets the chosen file name. Text
' comparison makes the Tag checks below case-insensitive.
Option Compare Text

Partial Public Class ImageMathForm
    Inherits System.Windows.Forms.Form

    Public WithEvents Status3_TB As TextBox

#Region "Form load and initialize"
    Private Sub Form_Loading(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            StartPosition = FormStartPosition.Manual
            ' Puts the form's top-left corner at the primary screen's full width and height,
            ' outside its visible area, until Initialize calls ParentChildWindowPlacement after
            ' Show.
            Dim Location As New Point(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)
            Me.Location = Location
            Me.MdiParent = PhotoRT
            PhotoRT.UpdateMainMenuItemsVisibility()
            ' Only controls that exist at load time are wired, so controls added later do not
            ' bring the form forward.
            HandleClickRecursive(Me)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Walks the whole control tree depth first, so controls nested in group boxes and tab pages
    ''' are reached too.
    ''' </summary>
    Protected Sub HandleClickRecursive(Container As Control)
        'Make sure that any click on the form brings the form to front (Click on non-control area)
        AddHandler Container.Click, AddressOf Control_Click
        'Make sure that any click on the form brings the form to front (all controls on form)
        ' Search the entire control array.
        For Each child As Control In Container.Controls
            AddHandler child.Click, AddressOf Control_Click
            ' Recursive call
            HandleClickRecursive(child)
        Next
    End Sub
#End Region

    Private Sub Control_Click(sender As Object, e As EventArgs)
        BringToFront()
    End Sub

    Private Sub Form_Close(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Clearing the active control first lets Leave handlers such as Image_Scalar_TB_Leave
            ' store their value in Calibration before WriteMemoryToFile saves it.
            Me.ActiveControl = Nothing '// this will trigger the Leave event on the active text box if its value has changed
            WaitCursor(False)
            PhotoRT.ImageMathFormVisible = False
            ' Initialize restores this index the next time the form opens.
            PhotoRT.PM.Calibration.ImageMathLastOpenTabIndex = TabControl1.SelectedIndex
            PhotoRT.PM.WriteMemoryToFile(False)
            ' Any exception ends these steps silently and the close still goes ahead, so a failure
            ' here can leave the later steps undone.
            CollectMemory()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Form_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        PhotoRT.ExtendedBringToFront(Me)
    End Sub

    Public Function Initialize() As Boolean
        Try
            ' FormIsLoading stays True while controls are filled from saved settings, and both
            ' exit paths reset it.
            FormIsLoading = True
            Me.MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
            ' The tab is chosen before Show, so the form opens on the last used tab.
            TabControl1.SelectedIndex = PhotoRT.PM.Calibration.ImageMathLastOpenTabIndex
            Me.Show()
            PhotoRT.ImageMathFormVisible = True
            ParentChildWindowPlacement(PhotoRT, Me, eWindowPlacementMethod.cTopLeftPlacement)
            ' A saved index past the combo box's item count throws, which jumps to the Catch and
            ' skips the rest of the restore.
            BinningMethod_CB.SelectedIndex = PhotoRT.PM.Calibration.BinningOperator
            Image_Scalar_TB.Text = PhotoRT.PM.Calibration.ImageScalar
            If PhotoRT.PM.Calibration.BinningPixelCombinationSum = True Then
                BinningSum_RB.Checked = True
            Else
                BinningAverage_RB.Checked = True
            End If
            MathMethod_CB.SelectedIndex = PhotoRT.PM.Calibration.StandardMathOperator
            Image_MathOperator_CB.SelectedIndex = PhotoRT.PM.Calibration.AdvancedScalarOperator
            Images_MathOperator_CB.SelectedIndex = PhotoRT.PM.Calibration.AdvancedMathOperator
            AdvancedFolder_MathOperator_CB.SelectedIndex = PhotoRT.PM.Calibration.AdvancedFolderMathOperator
            Sigma1_Lbl.Enabled = False
            Sigma2_Lbl.Enabled = False
            SigmaValue_TB.Enabled = False
            AdvancedFolder_SigmaLabel1_Lbl.Enabled = False
            AdvancedFolder_SigmaLabel2_Lbl.Enabled = False
            AdvancedFolder_SigmaValue_TB.Enabled = False
            AdvancedFolder_SourceFolder_TB.Text = PhotoRT.PM.Calibration.AdvancedFolderSource
            AdvancedFolder_DestinationFolder_TB.Text = PhotoRT.PM.Calibration.AdvancedFolderDestination
            SigmaValue_TB.Text = PhotoRT.PM.Calibration.AdvancedSigmaValue
            Derotate_CB.Checked = PhotoRT.PM.Calibration.AdvancedDerotate
            AdvancedFolder_SigmaValue_TB.Text = PhotoRT.PM.Calibration.AdvancedFolderSigmaValue
            ' Saved groupings below 2 are raised to 2, e.g. 0 or 1 becomes 2, and stored as shown,
            ' since the folder calculation reads the stored value. A value above the control's
            ' Maximum throws and ends Initialize.
            AdvancedFolder_Grouping_UD.Value = Max(PhotoRT.PM.Calibration.AdvancedFolderGrouping, 2)
            PhotoRT.PM.Calibration.AdvancedFolderGrouping = AdvancedFolder_Grouping_UD.Value
            Normalize_CB.Checked = PhotoRT.PM.Calibration.AdvancedNormalize
            Stack_CB.Checked = PhotoRT.PM.Calibration.AdvancedStack
            RemoveHotPixels_CB.Checked = PhotoRT.PM.Calibration.AdvancedRemoveHotPixels
            AdvancedFolder_Derotate_CB.Checked = PhotoRT.PM.Calibration.AdvancedFolderDerotate
            AdvancedFolder_Normalize_CB.Checked = PhotoRT.PM.Calibration.AdvancedFolderNormalize
            AdvancedFolder_Stack_CB.Checked = PhotoRT.PM.Calibration.AdvancedFolderStack
            AdvancedFolder_RemoveHotPixels_CB.Checked = PhotoRT.PM.Calibration.AdvancedFolderRemoveHotPixels
            ' Sigma controls are enabled only for the Sigma Mean operator. This recomputes the
            ' disable above from the restored operator, so it must come after the SelectedIndex
            ' assignments.
            AdvancedFolder_SigmaLabel1_Lbl.Enabled = (AdvancedFolder_MathOperator_CB.SelectedIndex = eMathOperator.cSigmaMean)
            AdvancedFolder_SigmaLabel2_Lbl.Enabled = AdvancedFolder_SigmaLabel1_Lbl.Enabled
            AdvancedFolder_SigmaValue_TB.Enabled = AdvancedFolder_SigmaLabel1_Lbl.Enabled
            Sigma1_Lbl.Enabled = (MathMethod_CB.SelectedIndex = eMathOperator.cSigmaMean)
            Sigma2_Lbl.Enabled = Sigma1_Lbl.Enabled
            SigmaValue_TB.Enabled = Sigma1_Lbl.Enabled
            AdvancedFolder_CombinedFileName_TB.Text = PhotoRT.PM.Calibration.AdvancedFolderCombinedFileName
            ' Three status slots, 1 to 3, each get their own instructions.
            PhotoRT.WriteStatus(Me, "Use the Add files button to add FITS files to the Selected images list or use the Add open images button to add already open images. Then press Calculate to apply the selected Math operator", False, 1)
            PhotoRT.WriteStatus(Me, "Use Add files or Add open images to add images to the Selected images list. Then press Calculate to apply the selected Binning operator", False, 2)
            PhotoRT.WriteStatus(Me, "Select the folder with source FITS images. Then select the folder to store the combined FITS images. Press Calculate to apply the selected Math operator and create the combined images", False, 3)
            FormIsLoading = False
            Return True
        Catch ex As Exception
            ' Controls after the failing step keep their designer defaults, and the False return
            ' reports the failure to the caller.
            Logger.Log(Logger.LogType.ErrorM, "ImageMathForm - Initialize failed: " & ex.Message, Nothing)
            FormIsLoading = False
            Return False
        End Try
    End Function

    Private Sub SelectOpenImage()
        Try
            ' With no open images, the user gets a warning and no menu is built.
            If PhotoRT.ListOfIDCardForms.Count = 0 Then
                MsgBox("You first have to open FITS images, using File -> Open FITS file, before you can select one", MsgBoxStyle.Exclamation, "Warning")
                Exit Sub
            End If
            ' Each open image's file name becomes one menu item. The chosen item's text is routed
            ' by PopUpMenuItemHandler.
            Dim Menu As New PopUpMenu(Me)
            For Each IDCardForm As IDCardForm In PhotoRT.ListOfIDCardForms
                Menu.AddItem(IDCardForm.FitsFile.FileName, True)
            Next
            Menu.SelectItem()
        Catch ex As Exception
        End Try
    End Sub

    Public Sub PopUpMenuItemHandler(ByVal sender As Object)
        Try
            ' Only the first six characters of Tag are compared. For example, "Image GroupBox
            ' button" gives "Image " with its trailing space, which picks Image_TB. A tag matching
            ' no branch changes nothing.
            Dim StrTag As String = Strings.Left(Tag, 6)
            If StrTag = "Image " Then
                ' sender.text is late-bound, so any sender object with a text member works here.
                Image_TB.Text = sender.text
            ElseIf StrTag = "Image1" Then
                Image1_TB.Text = sender.text
            ElseIf StrTag = "Image2" Then
                Image2_TB.Text = sender.text
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Image_AddFile_Btn_Click(sender As Object, e As EventArgs) Handles Image_AddFile_Btn.Click
        Dim FileName As String = MyFileSelector(False, "", "", True, "")
        ' A cancelled or empty selection leaves Image_TB unchanged.
        If IsSomething(FileName) AndAlso FileName <> "" Then
            Image_TB.Text = FileName
        End If
    End Sub

    Private Sub Image_AddOpenImage_Btn_Click(sender As Object, e As EventArgs) Handles Image_AddOpenImage_Btn.Click
        ' With exactly one open image, it is used directly and no menu is shown. With zero or
        ' several, SelectOpenImage either warns or shows the menu.
        If PhotoRT.ListOfIDCardForms.Count = 1 Then
            Image_TB.Text = PhotoRT.ListOfIDCardForms.Item(0).FitsFile.FileName
            Exit Sub
        End If
        ' Tag must be set before the menu opens, because PopUpMenuItemHandler reads it to choose
        ' the target text box.
        Tag = "Image GroupBox button"
        SelectOpenImage()
    End Sub

    Private Sub Image_Scalar_TB_Leave(sender As Object, e As EventArgs) Handles Image_Scalar_TB.Leave
        Try
            ' Non-numeric input falls back to 1, so "abc" becomes "1" before it is stored.
            ' Conversion errors are swallowed by the Catch.
            If Not IsNumeric(Image_Scalar_TB.Text) Then Image_Scalar_TB.Text = 1
            PhotoRT.PM.Calibration.ImageScalar = Image_Scalar_TB.Text
        Catch ex As Exception
        End Try
    End Sub

End Class
