Option Compare Text

Imports Microsoft.WindowsAPICodePack.Dialogs

Partial Public Class GlobalSettingsForm
    Inherits Form

    ''' <summary>
    ''' Gain must parse as a number above zero. Anything else, e.g. "abc" or "-1", puts 0.6 back in
    ''' the box without touching the stored value, and only an accepted value is written to file.
    ''' </summary>
    Private Sub Settings_EGAIN_TB_Leave(sender As Object, e As EventArgs) Handles Settings_EGAIN_TB.Leave
        If Not FormLoaded Then Exit Sub
        If Not IsNumeric(Settings_EGAIN_TB.Text) Then
            Settings_EGAIN_TB.Text = "0.6"
        ElseIf CDbl(Settings_EGAIN_TB.Text) <= 0 Then
            Settings_EGAIN_TB.Text = "0.6"
        Else
            My.Forms.PhotoRT.PM.MainLevel.Egain = CDbl(Settings_EGAIN_TB.Text)
            My.Forms.PhotoRT.PM.WriteMemoryToFile(False)
        End If
    End Sub

    ''' <summary>
    ''' The filter name is stored exactly as typed, blank included, with no check.
    ''' </summary>
    Private Sub Settings_FILTER_TB_Leave(sender As Object, e As EventArgs) Handles Settings_FILTER_TB.Leave
        If Not FormLoaded Then Exit Sub
        My.Forms.PhotoRT.PM.MainLevel.Filter = Settings_FILTER_TB.Text
        My.Forms.PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    ''' <summary>
    ''' The Bayer pattern gets the same treatment: no validation, and it is stored and written on
    ''' every leave once the form is loaded.
    ''' </summary>
    Private Sub Settings_BAYERPAT_TB_Leave(sender As Object, e As EventArgs) Handles Settings_BAYERPAT_TB.Leave
        If Not FormLoaded Then Exit Sub
        My.Forms.PhotoRT.PM.MainLevel.BayerPat = Settings_BAYERPAT_TB.Text
        My.Forms.PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

#Region "GUI for Photometric Catalog"

    ''' <summary>
    ''' A cancelled dialog changes neither the box nor memory, and a chosen path is kept in memory
    ''' only, with no file write here.
    ''' </summary>
    Private Sub Settings_ATLASReferenceFolder_Btn_Click(sender As Object, e As EventArgs) Handles Settings_ATLASReferenceFolder_Btn.Click
        If Catalog_FB.ShowDialog() = DialogResult.OK Then
            Settings_ATLASReferenceFolder_TB.Text = Catalog_FB.SelectedPath
            My.Forms.PhotoRT.PM.MainLevel.ATLASReferencePath = Catalog_FB.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' Follows the same pattern as the ATLAS folder and shares the one Catalog_FB dialog, so its
    ''' SelectedPath carries over between the two buttons.
    ''' </summary>
    Private Sub Settings_UCAC4ReferenceFolder_Btn_Click(sender As Object, e As EventArgs) Handles Settings_UCAC4ReferenceFolder_Btn.Click
        If Catalog_FB.ShowDialog() = DialogResult.OK Then
            Settings_UCAC4ReferenceFolder_TB.Text = Catalog_FB.SelectedPath
            My.Forms.PhotoRT.PM.MainLevel.UCAC4ReferencePath = Catalog_FB.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' CheckedChanged fires on both checking and unchecking, so only the button that becomes
    ''' checked sets the index. The three reference buttons map to catalog indexes 0, 1 and 2.
    ''' </summary>
    Private Sub Settings_UCAC4Reference_RB_CheckedChanged(sender As Object, e As EventArgs) Handles Settings_UCAC4Reference_RB.CheckedChanged
        If Not FormLoaded Then Exit Sub
        If Settings_UCAC4Reference_RB.Checked Then
            My.Forms.PhotoRT.PM.MainLevel.SelectedPhotometricCatalogIndex = 1
            My.Forms.PhotoRT.PM.WriteMemoryToFile(False)

            ' Only this catalog choice re-runs the main form's check for required software, after
            ' the new index is stored and written.
            My.Forms.PhotoRT.CheckPresenceMandatorySoftware()
        End If
    End Sub

    Private Sub Settings_ATLASReference_RB_CheckedChanged(sender As Object, e As EventArgs) Handles Settings_ATLASReference_RB.CheckedChanged
        If Not FormLoaded Then Exit Sub
        If Settings_ATLASReference_RB.Checked Then
            My.Forms.PhotoRT.PM.MainLevel.SelectedPhotometricCatalogIndex = 0
            My.Forms.PhotoRT.PM.WriteMemoryToFile(False)
        End If
    End Sub

    ''' <summary>
    ''' Unlike the other two buttons, the APASS flag follows this button in both directions, while
    ''' the catalog index and the file write happen only on checking.
    ''' </summary>
    Private Sub Settings_APASSDR10Reference_RB_CheckedChanged(sender As Object, e As EventArgs) Handles Settings_APASSDR10Reference_RB.CheckedChanged
        If Not FormLoaded Then Exit Sub
        My.Forms.PhotoRT.PM.MainLevel.UseAPASSDR10 = Settings_APASSDR10Reference_RB.Checked
        If Settings_APASSDR10Reference_RB.Checked Then
            My.Forms.PhotoRT.PM.MainLevel.SelectedPhotometricCatalogIndex = 2
            My.Forms.PhotoRT.PM.WriteMemoryToFile(False)
        End If
    End Sub

#End Region

#Region "Astrometric Solver Setup"

    ''' <summary>
    ''' Sets the solver catalog index in memory only; unchecking does nothing here.
    ''' </summary>
    Private Sub Settings_UCAC4forSolver_RB_CheckedChanged(sender As Object, e As EventArgs) Handles Settings_UCAC4forSolver_RB.CheckedChanged
        If Not FormLoaded Then Exit Sub
        If Settings_UCAC4forSolver_RB.Checked Then My.Forms.PhotoRT.PM.MainLevel.SelectedSolverCatalogIndex = 0
    End Sub

    Private Sub Settings_Solver_CB_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Settings_Solver_CB.SelectedIndexChanged
        If Not FormLoaded Then Exit Sub
        ' Stored first because every helper called below reads SelectedSolverIndex from memory,
        ' not from the combo.
        My.Forms.PhotoRT.PM.MainLevel.SelectedSolverIndex = Settings_Solver_CB.SelectedIndex
        If Settings_Solver_CB.SelectedIndex = 3 Then
            ' Index 3 depends on the Gaia DR3 site. Two probes are tried, and the choice is
            ' rejected only when both fail.
            If Not Base.GaiaDR3WebSiteIsUp() AndAlso Not Base.WebSiteIsUp("https://gea.esac.esa.int", 3) Then
                MsgBox("The Gaia DR3 website required for WCSAutoSolver appears to be inaccessible. Please choose another solver", MsgBoxStyle.Critical, "Phoranso " & Base.ConvertPhoransoProductVersionToAutoUpdaterVersion())
                Version_Lbl.Text = "Version: ---"
                ' The early return leaves the new index in memory but skips the field layout, the
                ' version lookup and the file write.
                Exit Sub
            End If
        End If

        ' Order matters here. SetFields(False) disables every tuning field, then the per-solver
        ' step re-enables only those the solver uses; while the program-decides box is checked,
        ' they all stay disabled.
        SetSolverFieldsEnablement()
        Settings_AstrometricSolver_SetFields(False)
        If Not Settings_PhotoRTdecides_CB.Checked Then Settings_AstrometricSolver_SetFieldsAsFunctionOfSelectedSolver()
        ' For index 3 this unchecks the blind-solving box, and that box's handler stores False and
        ' disables the blind groups.
        Settings_AstrometricSolver_SetBlindField()

        ' Indexes 1 and 2 cannot skip solving. Unchecking the box also stores False through its
        ' own handler before the box is disabled.
        If Settings_Solver_CB.SelectedIndex = 1 OrElse Settings_Solver_CB.SelectedIndex = 2 Then
            Settings_SkipSolving_CB.Checked = False
            Settings_SkipSolving_CB.Enabled = False
        Else
            Settings_SkipSolving_CB.Enabled = True
        End If

        ' Runs after the index is stored, because the version is looked up from PM.
        SetSolverVersionNbr()
        My.Forms.PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    ''' <summary>
    ''' Looks up the version of whichever solver PM holds as selected and copies the label text into
    ''' memory, prefix included, e.g. "Version: " followed by the number. A result containing
    ''' "Failed" becomes "Not connected".
    ''' </summary>
    Private Sub SetSolverVersionNbr()
        ' Any exception leaves the label and the stored version as they were.
        Try
            Dim VersionNbr As String = Base.GetSelectedSolverVersionNbr(My.Forms.PhotoRT.PM)
            Version_Lbl.Text = "Version: " & VersionNbr
            If Version_Lbl.Text.Contains("Failed") Then Version_Lbl.Text = "Not connected"
            My.Forms.PhotoRT.PM.MainLevel.SelectedSolverVersionNbr = Version_Lbl.Text
            Version_Lbl.Visible = True
            Version_Lbl.Refresh()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Reads the solver index from memory, so callers must store it first. One path box serves two
    ''' solvers: index 0 shows ASTAPinstallPath and index 4 shows PlateSolve3installPath, while
    ''' other indexes hide the box and leave its text unchanged.
    ''' </summary>
    Public Sub SetSolverFieldsEnablement()
        Settings_ASTAPexe_TB.Visible = (My.Forms.PhotoRT.PM.MainLevel.SelectedSolverIndex = 0) OrElse (My.Forms.PhotoRT.PM.MainLevel.SelectedSolverIndex = 4)
        If My.Forms.PhotoRT.PM.MainLevel.SelectedSolverIndex = 0 Then
            Settings_ASTAPexe_TB.Text = My.Forms.PhotoRT.PM.MainLevel.ASTAPinstallPath
        ElseIf My.Forms.PhotoRT.PM.MainLevel.SelectedSolverIndex = 4 Then
            Settings_ASTAPexe_TB.Text = My.Forms.PhotoRT.PM.MainLevel.PlateSolve3installPath
        End If
        Settings_ASTAPFileSel_Btn.Visible = Settings_ASTAPexe_TB.Visible
        Settings_ASTAPExe_Lbl.Visible = Settings_ASTAPexe_TB.Visible
        Settings_SolveSettings_GB.Enabled = True
        ' The not-supported label, shown only for index 3, takes the place of the blind-solving
        ' checkbox, so exactly one of the two is visible.
        Settings_NotSupported_Lbl.Visible = (My.Forms.PhotoRT.PM.MainLevel.SelectedSolverIndex = 3)
        Settings_NotSupported_Lbl.Left = Base.SX(20)
        Settings_NotSupported_Lbl.Top = Base.SY(23)
        Settings_EnableBlindSolving_CB.Visible = Not Settings_NotSupported_Lbl.Visible
    End Sub

    ''' <summary>
    ''' The same box feeds two settings: index 4 stores into PlateSolve3installPath and every other
    ''' index into ASTAPinstallPath. This is memory only, with no file write.
    ''' </summary>
    Private Sub Settings_ASTAPexe_TB_Leave(sender As Object, e As EventArgs) Handles Settings_ASTAPexe_TB.Leave
        If Not FormLoaded Then Exit Sub
        If My.Forms.PhotoRT.PM.MainLevel.SelectedSolverIndex = 4 Then
            My.Forms.PhotoRT.PM.MainLevel.PlateSolve3installPath = Settings_ASTAPexe_TB.Text
        Else
            My.Forms.PhotoRT.PM.MainLevel.ASTAPinstallPath = Settings_ASTAPexe_TB.Text
        End If
    End Sub

    ''' <summary>
    ''' Has no FormLoaded guard. The button is visible only for indexes 0 and 4, the only ones whose
    ''' path is stored below.
    ''' </summary>
    Private Sub ASTAPFileSel_Btn_Click(sender As Object, e As EventArgs) Handles Settings_ASTAPFileSel_Btn.Click
        Dim ExeFileDialog As New OpenFileDialog()
        ExeFileDialog.Filter = "Exe files (*.exe)|*.exe|All files (*.*)|*.*"
        ExeFileDialog.RestoreDirectory = True
        ' The Documents folder is set as the start only while no file has been opened yet;
        ' otherwise InitialDirectory is left unset.
        If My.Forms.PhotoRT.PM.MainLevel.LatestOpenFile = Nothing Then ExeFileDialog.InitialDirectory = My.Forms.PhotoRT.DocumentsFolder
        If ExeFileDialog.ShowDialog() = DialogResult.OK Then
            Settings_ASTAPexe_TB.Text = ExeFileDialog.FileName
            If My.Forms.PhotoRT.PM.MainLevel.SelectedSolverIndex = 0 Then
                My.Forms.PhotoRT.PM.MainLevel.ASTAPinstallPath = ExeFileDialog.FileName
            ElseIf My.Forms.PhotoRT.PM.MainLevel.SelectedSolverIndex = 4 Then
                My.Forms.PhotoRT.PM.MainLevel.PlateSolve3installPath = ExeFileDialog.FileName
            End If
        End If
    End Sub

    ''' <summary>
    ''' Memory only. The value is the up-down's Decimal, already held within the control's own
    ''' minimum and maximum.
    ''' </summary>
    Private Sub Settings_SearchRadius_UD_ValueChanged(sender As Object, e As EventArgs) Handles Settings_SearchRadius_UD.ValueChanged
        If Not FormLoaded Then Exit Sub
        My.Forms.PhotoRT.PM.MainLevel.SearchRadius = Settings_SearchRadius_UD.Value
    End Sub


    ''' <summary>
    ''' When checked, every tuning field stays disabled; when unchecked, the selected solver's own
    ''' fields are enabled again.
    ''' </summary>
    Private Sub Settings_PhotoRTdecides_CB_CheckedChanged(sender As Object, e As EventArgs) Handles Settings_PhotoRTdecides_CB.CheckedChanged
        If Not FormLoaded Then Exit Sub
        My.Forms.PhotoRT.PM.MainLevel.PhotoRTdecides = Settings_PhotoRTdecides_CB.Checked

        ' enable/disable the solver fields given what solver solver1 is selected
        Settings_AstrometricSolver_SetFields(False)

        If Not Settings_PhotoRTdecides_CB.Checked Then
            Settings_AstrometricSolver_SetFieldsAsFunctionOfSelectedSolver()
        End If
    End Sub

    ''' <summary>
    ''' The checkbox state goes to memory first, and all three blind groups follow the stored value,
    ''' whichever of them is visible.
    ''' </summary>
    Private Sub Settings_EnableBlindSolving_CB_CheckedChanged(sender As Object, e As EventArgs) Handles Settings_EnableBlindSolving_CB.CheckedChanged
        If Not FormLoaded Then Exit Sub
        My.Forms.PhotoRT.PM.MainLevel.EnableBlindSolving = Settings_EnableBlindSolving_CB.Checked
        Settings_Blind_ASTAP_GB.Enabled = My.Forms.PhotoRT.PM.MainLevel.EnableBlindSolving

        Settings_Blind_PinPoint_GB.Enabled = My.Forms.PhotoRT.PM.MainLevel.EnableBlindSolving
        Settings_Blind_AstrometryNet_GB.Enabled = My.Forms.PhotoRT.PM.MainLevel.EnableBlindSolving
    End Sub

    ''' <summary>
    ''' Memory only; the solver combo forces this off for indexes 1 and 2.
    ''' </summary>
    Private Sub Settings_SkipSolving_CB_CheckedChanged(sender As Object, e As EventArgs) Handles Settings_SkipSolving_CB.CheckedChanged
        If Not FormLoaded Then Exit Sub
        My.Forms.PhotoRT.PM.MainLevel.SkipSolving = Settings_SkipSolving_CB.Checked
    End Sub

    ''' <summary>
    ''' Only enables and never disables, so it relies on SetFields(False) having run first. Indexes
    ''' outside 0 to 5 enable nothing.
    ''' </summary>
    Private Sub Settings_AstrometricSolver_SetFieldsAsFunctionOfSelectedSolver()
        Select Case My.Forms.PhotoRT.PM.MainLevel.SelectedSolverIndex
            Case 0 ' ASTAP
                Settings_MaxSolveTime1_Lbl.Enabled = True
                Settings_MaxSolveTime2_Lbl.Enabled = True
                Settings_SolveTime_TB.Enabled = True
                Settings_MinSNR_Lbl.Enabled = True
                Settings_SNR_TB.Enabled = True
            Case 1, 2 ' PinPoint
                Settings_MaxSolveTime1_Lbl.Enabled = True
                Settings_MaxSolveTime2_Lbl.Enabled = True
                Settings_SolveTime_TB.Enabled = True
                Settings_MaxNbrStars_TB.Enabled = True
                Settings_MaxNbrStars_Lbl.Enabled = True
                Settings_MinSNR_Lbl.Enabled = True
                Settings_SNR_TB.Enabled = True
                Settings_CatalogMaxMag_Lbl.Enabled = True
                Settings_CatalogMaxMag.Enabled = True
            Case 3 ' Gaia DR3
                ' Setting Checked raises the program-decides handler. That handler stores True and
                ' calls SetFields(False) again, but not this method, because the box is now
                ' checked.
                Settings_PhotoRTdecides_CB.Checked = True
            Case 4 ' PlateSolveIII
                Settings_MaxSolveTime1_Lbl.Enabled = True
                Settings_MaxSolveTime2_Lbl.Enabled = True
                Settings_SolveTime_TB.Enabled = True
            Case 5 ' Astrometry.Net
                Settings_MaxSolveTime1_Lbl.Enabled = True
                Settings_MaxSolveTime2_Lbl.Enabled = True
                Settings_SolveTime_TB.Enabled = True
                Settings_SearchRadius1_Lbl.Enabled = True
                Settings_SearchRadius_UD.Enabled = True
                Settings_SearchRadius2_Lbl.Enabled = True
        End Select
    End Sub

    ''' <summary>
    ''' Moves the one blind group a solver uses to a common position and hides the others. Indexes
    ''' 1, 2 and 4 share the PinPoint group and only change its title.
    ''' </summary>
    Private Sub Settings_AstrometricSolver_SetBlindField()
        Dim BlindGBLeft As Short = CShort(Base.SX(12))
        Dim BlindGBTop As Short = CShort(Base.SY(45))
        Select Case My.Forms.PhotoRT.PM.MainLevel.SelectedSolverIndex
            Case 0 ' ASTAP
                Settings_BlindSolving_GB.Enabled = True
                Settings_Blind_ASTAP_GB.Left = BlindGBLeft
                Settings_Blind_ASTAP_GB.Top = BlindGBTop
                Settings_Blind_ASTAP_GB.Visible = True
                Settings_Blind_PinPoint_GB.Visible = False
                Settings_Blind_AstrometryNet_GB.Visible = False
            Case 1, 2 ' PinPoint
                Settings_BlindSolving_GB.Enabled = True
                Settings_Blind_PinPoint_GB.Left = BlindGBLeft
                Settings_Blind_PinPoint_GB.Top = BlindGBTop
                Settings_Blind_ASTAP_GB.Visible = False
                Settings_Blind_PinPoint_GB.Visible = True
                Settings_Blind_AstrometryNet_GB.Visible = False
                Settings_Blind_PinPoint_GB.Text = "PinPoint"
            Case 3 ' Gaia DR3
                Settings_BlindSolving_GB.Enabled = False
                ' Index 3 turns blind solving off entirely. Unchecking the box runs its handler,
                ' which stores False.
                Settings_EnableBlindSolving_CB.Checked = False
                Settings_Blind_ASTAP_GB.Visible = False
                Settings_Blind_PinPoint_GB.Visible = False
                Settings_Blind_AstrometryNet_GB.Visible = False
            Case 4 ' PlateSolveIII
                Settings_BlindSolving_GB.Enabled = True
                Settings_Blind_PinPoint_GB.Left = BlindGBLeft
                Settings_Blind_PinPoint_GB.Top = BlindGBTop
                Settings_Blind_ASTAP_GB.Visible = False
                Settings_Blind_PinPoint_GB.Visible = True
                Settings_Blind_AstrometryNet_GB.Visible = False
                Settings_Blind_PinPoint_GB.Text = "PlateSolve3"
            Case 5 ' Astrometry.Net
                Settings_BlindSolving_GB.Enabled = True
                Settings_Blind_AstrometryNet_GB.Left = BlindGBLeft
                Settings_Blind_AstrometryNet_GB.Top = BlindGBTop
                Settings_Blind_ASTAP_GB.Visible = False
                Settings_Blind_PinPoint_GB.Visible = False
                Settings_Blind_AstrometryNet_GB.Visible = True
        End Select
    End Sub

    ''' <summary>
    ''' A single switch for all twelve tuning controls; callers pass False as the first step before
    ''' per-solver enabling.
    ''' </summary>
    Private Sub Settings_AstrometricSolver_SetFields(IsEnabled As Boolean)
        Settings_SearchRadius_UD.Enabled = IsEnabled
        Settings_SolveTime_TB.Enabled = IsEnabled
        Settings_MaxNbrStars_TB.Enabled = IsEnabled
        Settings_SearchRadius1_Lbl.Enabled = IsEnabled
        Settings_SearchRadius2_Lbl.Enabled = IsEnabled
        Settings_MaxSolveTime1_Lbl.Enabled = IsEnabled
        Settings_MaxSolveTime2_Lbl.Enabled = IsEnabled
        Settings_MaxNbrStars_Lbl.Enabled = IsEnabled
        Settings_MinSNR_Lbl.Enabled = IsEnabled
        Settings_SNR_TB.Enabled = IsEnabled
        Settings_CatalogMaxMag_Lbl.Enabled = IsEnabled
        Settings_CatalogMaxMag.Enabled = IsEnabled
    End Sub

    ''' <summary>
    ''' Numbers are clamped to 100..1000, e.g. 50 becomes 100 and 2500 becomes 1000. Non-numeric
    ''' text shows 500 and stores nothing; accepted values go to memory only.
    ''' </summary>
    Private Sub Settings_MaxNbrStars_TB_Leave(sender As Object, e As EventArgs) Handles Settings_MaxNbrStars_TB.Leave
        If Not FormLoaded Then Exit Sub
        If Not IsNumeric(Settings_MaxNbrStars_TB.Text) Then
            Settings_MaxNbrStars_TB.Text = "500"
            Exit Sub
        End If
        ' CInt rounds, so "150.6" is compared and stored as 151 while the box keeps showing
        ' "150.6".
        If CInt(Settings_MaxNbrStars_TB.Text) > 1000 Then Settings_MaxNbrStars_TB.Text = "1000"
        If CInt(Settings_MaxNbrStars_TB.Text) < 100 Then Settings_MaxNbrStars_TB.Text = "100"
        My.Forms.PhotoRT.PM.MainLevel.MaxNbrStars = CInt(Settings_MaxNbrStars_TB.Text)
    End Sub

    ''' <summary>
    ''' A value above 30 falls back to 20 rather than being clamped to 30, e.g. 35 shows 20, and a
    ''' value below 10 becomes 10. Bounds are tested with CInt but the value is stored with CDbl, so
    ''' "12.4" is kept as 12.4.
    ''' </summary>
    Private Sub Settings_CatalogMaxMag_Leave(sender As Object, e As EventArgs) Handles Settings_CatalogMaxMag.Leave
        If Not FormLoaded Then Exit Sub
        If Not IsNumeric(Settings_CatalogMaxMag.Text) Then
            Settings_CatalogMaxMag.Text = "20"
            Exit Sub
        End If
        If CInt(Settings_CatalogMaxMag.Text) > 30 Then Settings_CatalogMaxMag.Text = "20"
        If CInt(Settings_CatalogMaxMag.Text) < 10 Then Settings_CatalogMaxMag.Text = "10"
        My.Forms.PhotoRT.PM.MainLevel.CatalogMaxMag = CDbl(Settings_CatalogMaxMag.Text)
    End Sub
    ''' <summary>
    ''' The upper bound is tested on the rounded integer and the lower bound on the exact value. For
    ''' example, "0.05" passes the first test as 0 and is then raised to "0.1".
    ''' </summary>
    Private Sub Settings_SNR_TB_Leave(sender As Object, e As EventArgs) Handles Settings_SNR_TB.Leave
        If Not FormLoaded Then Exit Sub
        If Not IsNumeric(Settings_SNR_TB.Text) Then
            Settings_SNR_TB.Text = "2"
            Exit Sub
        End If
        If CInt(Settings_SNR_TB.Text) > 500 Then Settings_SNR_TB.Text = "500"
        If CDbl(Settings_SNR_TB.Text) < 0.1 Then Settings_SNR_TB.Text = "0.1"
        My.Forms.PhotoRT.PM.MainLevel.SNRforStarDetection = CDbl(Settings_SNR_TB.Text)
    End Sub
    ''' <summary>
    ''' Values above 600 become 600, and anything that rounds below 1, e.g. 0, becomes 2 rather than
    ''' 1. The result is stored as an integer in memory only.
    ''' </summary>
    Private Sub Settings_SolveTime_TB_Leave(sender As Object, e As EventArgs) Handles Settings_SolveTime_TB.Leave
        If Not FormLoaded Then Exit Sub
        If Not IsNumeric(Settings_SolveTime_TB.Text) Then
            Settings_SolveTime_TB.Text = "5"
            Exit Sub
        End If
        If CInt(Settings_SolveTime_TB.Text) > 600 Then Settings_SolveTime_TB.Text = "600"
        If CInt(Settings_SolveTime_TB.Text) < 1 Then Settings_SolveTime_TB.Text = "2"
        My.Forms.PhotoRT.PM.MainLevel.MaxSolveTime = CInt(Settings_SolveTime_TB.Text)
    End Sub
    ''' <summary>
    ''' Up-down values need no parsing, and each change is written at once.
    ''' </summary>
    Private Sub Settings_MagPrec_UD_ValueChanged(sender As Object, e As EventArgs) Handles Settings_MagPrec_UD.ValueChanged
        If Not FormLoaded Then Exit Sub
        My.Forms.PhotoRT.PM.MainLevel.MagPrecision = Settings_MagPrec_UD.Value
        My.Forms.PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    Private Sub Settings_TimePrec_UD_ValueChanged(sender As Object, e As EventArgs) Handles Settings_TimePrec_UD.ValueChanged
        If Not FormLoaded Then Exit Sub
        My.Forms.PhotoRT.PM.MainLevel.TimePrecision = Settings_TimePrec_UD.Value
        My.Forms.PhotoRT.PM.WriteMemoryToFile(False)
    End Sub


#End Region

#Region "GUI for Astrometric Solver 3, Blind Solving Setup"

    ''' <summary>
    ''' Memory only.
    ''' </summary>
    Private Sub Settings_Blind_ASTAP_MaxSearchRadius_UD_ValueChanged(sender As Object, e As EventArgs) Handles Settings_Blind_ASTAP_MaxSearchRadius_UD.ValueChanged
        If Not FormLoaded Then Exit Sub
        My.Forms.PhotoRT.PM.MainLevel.Blind_ASTAP_MaxSearchRadiusDegrees = Settings_Blind_ASTAP_MaxSearchRadius_UD.Value
    End Sub

    ''' <summary>
    ''' A zero, negative or unparsable height falls back to 35. Unlike most boxes here, the fallback
    ''' value is stored too.
    ''' </summary>
    Private Sub Settings_Blind_ASTAP_ImageHeight_TB_LostFocus(sender As Object, e As EventArgs) Handles Settings_Blind_ASTAP_ImageHeight_TB.Leave
        If Not FormLoaded Then Exit Sub
        Dim Val As Double = 0.0
        If Double.TryParse(Settings_Blind_ASTAP_ImageHeight_TB.Text, Val) AndAlso Val > 0 Then
            ' The round trip rewrites the text in normal form, e.g. "35.0" becomes "35".
            Settings_Blind_ASTAP_ImageHeight_TB.Text = Val.ToString
        Else
            Settings_Blind_ASTAP_ImageHeight_TB.Text = "35"
        End If
        My.Forms.PhotoRT.PM.MainLevel.Blind_ASTAP_ImageHeightArcMin = CDbl(Settings_Blind_ASTAP_ImageHeight_TB.Text)


    End Sub

    ''' <summary>
    ''' An invalid string is replaced by zero degrees and still stored, so the approximate
    ''' declination becomes 0; the GoTo skips the pretty-printing for the replacement.
    ''' </summary>
    Private Sub Settings_Blind_ASTAP_Dec_TB_LostFocus(sender As Object, e As EventArgs) Handles Settings_Blind_ASTAP_Dec_TB.Leave
        If Not FormLoaded Then Exit Sub
        If Not Base.IsValidDMSString(Settings_Blind_ASTAP_Dec_TB.Text) Then
            Settings_Blind_ASTAP_Dec_TB.Text = "00° 00' 00" & Chr(34)
            GoTo Alus
        End If
        Settings_Blind_ASTAP_Dec_TB.Text = Base.PrettyPrintDeg(Settings_Blind_ASTAP_Dec_TB.Text, False, 0)
Alus:
        ' Both paths reach this conversion, so the stored degrees always come from the text the
        ' box ends up showing.
        My.Forms.PhotoRT.PM.MainLevel.Blind_ASTAP_ApproxDecDegrees = Base.ConvertSpaceDelimitedDECtoDegrees(Base.DelimitRADecStringBySpaces(Settings_Blind_ASTAP_Dec_TB.Text))
    End Sub

    ''' <summary>
    ''' Works like the declination box. Invalid text becomes zero hours and is stored as 0 degrees;
    ''' valid text is reformatted before conversion.
    ''' </summary>
    Private Sub Settings_Blind_ASTAP_RA_TB_LostFocus(sender As Object, e As EventArgs) Handles Settings_Blind_ASTAP_RA_TB.Leave
        If Not FormLoaded Then Exit Sub
        If Not Base.IsValidDMSString(Settings_Blind_ASTAP_RA_TB.Text) Then
            Settings_Blind_ASTAP_RA_TB.Text = "00h 00m 00s"
            GoTo Alus
        End If
        Settings_Blind_ASTAP_RA_TB.Text = Base.PrettyPrintRA(Settings_Blind_ASTAP_RA_TB.Text, False, 0)
Alus:
        My.Forms.PhotoRT.PM.MainLevel.Blind_ASTAP_ApproxRADegrees = Base.ConvertSpaceDelimitedRAtoDegrees(Base.DelimitRADecStringBySpaces(Settings_Blind_ASTAP_RA_TB.Text))
    End Sub


#End Region

#Region "Correction Settings - First order extinction coefficient setup"

    ''' <summary>
    ''' Fills both sets of extinction boxes. The first-order set reads named members directly, and
    ''' the second-order set goes through reflection.
    ''' </summary>
    Private Sub ExtinctionCoefficients_Initialize()
        EC_FirstOrderCoef_Initialize()
        EC_SecondOrderCoef_Initialize()
    End Sub

    ''' <summary>
    ''' Each stored first-order coefficient is shown as text, and one that reads back blank is shown
    ''' as "0.0".
    ''' </summary>
    Private Sub EC_FirstOrderCoef_Initialize()
        EC_FO_U_TB.Text = My.Forms.PhotoRT.PM.CorrectionCoef.EC_FO_U
        If EC_FO_U_TB.Text.Trim() = "" Then
            EC_FO_U_TB.Text = "0.0"
            AddHandler EC_FO_U_TB.Leave, AddressOf EC_FO_U_TB_Leave
        End If

        EC_FO_B_TB.Text = My.Forms.PhotoRT.PM.CorrectionCoef.EC_FO_B
        If EC_FO_B_TB.Text.Trim() = "" Then
            EC_FO_B_TB.Text = "0.0"
            AddHandler EC_FO_B_TB.Leave, AddressOf EC_FO_B_TB_Leave
        End If

        EC_FO_V_TB.Text = My.Forms.PhotoRT.PM.CorrectionCoef.EC_FO_V
        If EC_FO_V_TB.Text.Trim() = "" Then
            EC_FO_V_TB.Text = "0.0"
            AddHandler EC_FO_V_TB.Leave, AddressOf EC_FO_V_TB_Leave
        End If

        EC_FO_R_TB.Text = My.Forms.PhotoRT.PM.CorrectionCoef.EC_FO_R
        If EC_FO_R_TB.Text.Trim() = "" Then
            EC_FO_R_TB.Text = "0.0"
            AddHandler EC_FO_R_TB.Leave, AddressOf EC_FO_R_TB_Leave
        End If

        EC_FO_I_TB.Text = My.Forms.PhotoRT.PM.CorrectionCoef.EC_FO_I
        If EC_FO_I_TB.Text.Trim() = "" Then
            EC_FO_I_TB.Text = "0.0"
            AddHandler EC_FO_I_TB.Leave, AddressOf EC_FO_I_TB_Leave
        End If

    End Sub

    ''' <summary>
    ''' All five first-order boxes follow the same shape. Valid text is rewritten in the current
    ''' culture's number form, stored and written; anything else shows 0.0 and leaves the stored
    ''' value unchanged. sender.Text is a late-bound call on Object, and there is no FormLoaded
    ''' guard.
    ''' </summary>
    Private Sub EC_FO_U_TB_Leave(sender As Object, e As EventArgs) Handles EC_FO_U_TB.Leave
        Dim Val As Double
        If Double.TryParse(sender.Text, Val) Then
            EC_FO_U_TB.Text = Val.ToString
            My.Forms.PhotoRT.PM.CorrectionCoef.EC_FO_U = Val
            My.Forms.PhotoRT.PM.WriteMemoryToFile(False)
        Else
            EC_FO_U_TB.Text = "0.0"
        End If
    End Sub

    Private Sub EC_FO_B_TB_Leave(sender As Object, e As EventArgs) Handles EC_FO_B_TB.Leave
        Dim Val As Double
        If Double.TryParse(sender.Text, Val) Then
            EC_FO_B_TB.Text = Val.ToString
            My.Forms.PhotoRT.PM.CorrectionCoef.EC_FO_B = Val
            My.Forms.PhotoRT.PM.WriteMemoryToFile(False)
        Else
            EC_FO_B_TB.Text = "0.0"
        End If
    End Sub

    Private Sub EC_FO_V_TB_Leave(sender As Object, e As EventArgs) Handles EC_FO_V_TB.Leave
        Dim Val As Double
        If Double.TryParse(sender.Text, Val) Then
            EC_FO_V_TB.Text = Val.ToString
            My.Forms.PhotoRT.PM.CorrectionCoef.EC_FO_V = Val
            My.Forms.PhotoRT.PM.WriteMemoryToFile(False)
        Else
            EC_FO_V_TB.Text = "0.0"
        End If
    End Sub

    Private Sub EC_FO_R_TB_Leave(sender As Object, e As EventArgs) Handles EC_FO_R_TB.Leave
        Dim Val As Double
        If Double.TryParse(sender.Text, Val) Then
            EC_FO_R_TB.Text = Val.ToString
            My.Forms.PhotoRT.PM.CorrectionCoef.EC_FO_R = Val
            My.Forms.PhotoRT.PM.WriteMemoryToFile(False)
        Else
            EC_FO_R_TB.Text = "0.0"
        End If
    End Sub

    Private Sub EC_FO_I_TB_Leave(sender As Object, e As EventArgs) Handles EC_FO_I_TB.Leave
        Dim Val As Double
        If Double.TryParse(sender.Text, Val) Then
            EC_FO_I_TB.Text = Val.ToString
            My.Forms.PhotoRT.PM.CorrectionCoef.EC_FO_I = Val
            My.Forms.PhotoRT.PM.WriteMemoryToFile(False)
        Else
            EC_FO_I_TB.Text = "0.0"
        End If
    End Sub

    ''' <summary>
    ''' Clearing only sets the text. Storing the zeros depends on the Leave handlers, which run as
    ''' focus moves from box to box.
    ''' </summary>
    Private Sub Settings_EC_Clear_Btn_Click(sender As Object, e As EventArgs) Handles Settings_EC_Clear_Btn.Click
        EC_FO_U_TB.Text = "0.0"
        EC_FO_B_TB.Text = "0.0"
        EC_FO_V_TB.Text = "0.0"
        EC_FO_R_TB.Text = "0.0"
        EC_FO_I_TB.Text = "0.0"

        EC_SO_U_TB.Text = "0.0"
        EC_SO_B_TB.Text = "0.0"
        EC_SO_V_TB.Text = "0.0"
        EC_SO_R_TB.Text = "0.0"
        EC_SO_I_TB.Text = "0.0"

        ' Each Focus call makes the previously focused box lose focus and raise Leave, which
        ' stores 0.0 for that box. This needs the boxes to be able to take focus, that is, to be
        ' on a visible page.
        EC_FO_U_TB.Focus()
        EC_FO_B_TB.Focus()
        EC_FO_V_TB.Focus()
        EC_FO_R_TB.Focus()
        EC_FO_I_TB.Focus()

        EC_SO_U_TB.Focus()
        EC_SO_B_TB.Focus()
        EC_SO_V_TB.Focus()
        EC_SO_R_TB.Focus()
        EC_SO_I_TB.Focus()

        ' Writes once here; the Leave of the last second-order box, raised by the Select below,
        ' writes again.
        My.Forms.PhotoRT.PM.WriteMemoryToFile(False)
        ' Moving focus to the save button makes EC_SO_I_TB leave, so the last cleared box is
        ' stored too.
        SaveSettings_Btn.Select()

    End Sub


#End Region

#Region "Correction Settings - Second order extinction and transformation coefficients"

    ''' <summary>
    ''' Shows each stored second-order value through its field's ToString, e.g. 0 shows as "0".
    ''' There is no blank check here, unlike the first-order set.
    ''' </summary>
    Private Sub EC_SecondOrderCoef_Initialize()
        For Each Box As TextBox In {EC_SO_U_TB, EC_SO_B_TB, EC_SO_V_TB, EC_SO_R_TB, EC_SO_I_TB}
            Box.Text = CorrectionCoefField(Box).GetValue(My.Forms.PhotoRT.PM.CorrectionCoef).ToString
        Next
    End Sub

    ''' <summary>
    ''' Uses the same reflection lookup for all 26 transformation boxes.
    ''' </summary>
    Private Sub TransformationCoefficients_Initialize()
        For Each Box As TextBox In TransformationCoefficientBoxes()
            Box.Text = CorrectionCoefField(Box).GetValue(My.Forms.PhotoRT.PM.CorrectionCoef).ToString
        Next
    End Sub

    ''' <summary>
    ''' One list is shared by initialise, clear and import, so a new transformation box must be
    ''' added here and to the Handles clause of the shared Leave handler.
    ''' </summary>
    Private Function TransformationCoefficientBoxes() As TextBox()
        Return {TC_Tub_TB, TC_Tuv_TB, TC_Tur_TB, TC_Tui_TB, TC_Tbv_TB, TC_Tbr_TB, TC_Tbi_TB, TC_Tvr_TB, TC_Tri_TB, TC_Tvi_TB,
                TC_Tu_ub_TB, TC_Tu_uv_TB, TC_Tu_ur_TB, TC_Tu_ui_TB, TC_Tb_ub_TB, TC_Tb_bv_TB, TC_Tb_br_TB, TC_Tb_bi_TB,
                TC_Tv_bv_TB, TC_Tv_vr_TB, TC_Tr_vr_TB, TC_Tr_ri_TB, TC_Ti_ri_TB, TC_Tv_vi_TB, TC_Ti_vi_TB, TC_Tr_vi_TB}
    End Function

    ''' <summary>
    ''' The box name without its "TC_" prefix and "_TB" suffix is the coefficient's field in
    ''' CorrectionCoef, e.g. TC_Tb_bv_TB holds Tb_bv and EC_SO_U_TB holds EC_SO_U.
    ''' </summary>
    Private Function CorrectionCoefField(Box As Control) As Reflection.FieldInfo
        ' Replace removes every occurrence, so a field name must not itself contain "TC_" or
        ' "_TB". GetField finds only public fields, and a box without a matching field yields
        ' Nothing, which makes the caller's GetValue or SetValue fail.
        Return GetType(PersistentMemory.cCorrectionCoef).GetField(Box.Name.Replace("TC_", "").Replace("_TB", ""))
    End Function

    ''' <summary>
    ''' Like the first order boxes: unparsable text resets to 0.0 without storing, valid text is
    ''' rewritten in normalised form, stored and saved.
    ''' </summary>
    Private Sub CorrectionCoef_TB_Leave(sender As Object, e As EventArgs) Handles EC_SO_U_TB.Leave, EC_SO_B_TB.Leave, EC_SO_V_TB.Leave, EC_SO_R_TB.Leave, EC_SO_I_TB.Leave,
            TC_Tub_TB.Leave, TC_Tuv_TB.Leave, TC_Tur_TB.Leave, TC_Tui_TB.Leave, TC_Tbv_TB.Leave, TC_Tbr_TB.Leave, TC_Tbi_TB.Leave, TC_Tvr_TB.Leave, TC_Tri_TB.Leave, TC_Tvi_TB.Leave,
            TC_Tu_ub_TB.Leave, TC_Tu_uv_TB.Leave, TC_Tu_ur_TB.Leave, TC_Tu_ui_TB.Leave, TC_Tb_ub_TB.Leave, TC_Tb_bv_TB.Leave, TC_Tb_br_TB.Leave, TC_Tb_bi_TB.Leave,
            TC_Tv_bv_TB.Leave, TC_Tv_vr_TB.Leave, TC_Tr_vr_TB.Leave, TC_Tr_ri_TB.Leave, TC_Ti_ri_TB.Leave, TC_Tv_vi_TB.Leave, TC_Ti_vi_TB.Leave, TC_Tr_vi_TB.Leave
        ' Because sender is late bound, one handler serves all 31 boxes; it has no FormLoaded
        ' guard.
        Dim Val As Double
        If Double.TryParse(sender.Text, Val) Then
            sender.Text = Val.ToString
            ' SetValue boxes the Double into the field, so the field must be a Double for the
            ' assignment to succeed.
            CorrectionCoefField(sender).SetValue(My.Forms.PhotoRT.PM.CorrectionCoef, Val)
            My.Forms.PhotoRT.PM.WriteMemoryToFile(False)
        Else
            sender.Text = "0.0"
        End If
    End Sub

    ''' <summary>
    ''' Unlike the extinction clear button, this stores each zero directly instead of relying on
    ''' focus changes, then writes once.
    ''' </summary>
    Private Sub Settings_TC_Clear_Btn_Click(sender As Object, e As EventArgs) Handles Settings_TC_Clear_Btn.Click
        For Each Box As TextBox In TransformationCoefficientBoxes()
            Box.Text = "0.0"
            CorrectionCoefField(Box).SetValue(My.Forms.PhotoRT.PM.CorrectionCoef, 0.0)
        Next
        My.Forms.PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    ''' <summary>
    ''' Names with "_" are magnitude coefficients in the export file, the others colour-index
    ''' coefficients. A coefficient the file lacks becomes 0.0.
    ''' </summary>
    Private Sub Settings_TC_ImportTG_Btn_Click(sender As Object, e As EventArgs) Handles Settings_TC_ImportTG_Btn.Click
        ' A cancelled dialog changes nothing.
        Dim dialog As New OpenFileDialog()
        dialog.Filter = "Text files (*.txt)|*.txt|All files (*.*)|*.*"
        dialog.RestoreDirectory = True
        If dialog.ShowDialog() <> DialogResult.OK Then Exit Sub
        Dim TG As New TransformationCoefficients
        ' If the reader finds no coefficients, the boxes and memory stay as they were.
        If Not TG.ReadCoefficientsFromAAVSOTransformExportFile(dialog.FileName) Then
            MsgBox("No transformation coefficients found in " & dialog.FileName, MsgBoxStyle.Critical, "Phoranso " & Base.ConvertPhoransoProductVersionToAutoUpdaterVersion())
            Exit Sub
        End If
        For Each Box As TextBox In TransformationCoefficientBoxes()
            Dim Field As Reflection.FieldInfo = CorrectionCoefField(Box)
            ' For example, Tb_bv is read as a magnitude coefficient and Tbv as a colour-index
            ' coefficient.
            Dim Val As Double = If(Field.Name.Contains("_"), TG.MagnitudeCoeff_Get(Field.Name), TG.ColorIndexCoeff_Get(Field.Name))
            Box.Text = Val.ToString
            Field.SetValue(My.Forms.PhotoRT.PM.CorrectionCoef, Val)
        Next
        ' One write covers all 26 values, after every box and field has been set.
        My.Forms.PhotoRT.PM.WriteMemoryToFile(False)
        MsgBox("Transformation coefficients imported: " & TG.Description, MsgBoxStyle.Information, "Phoranso " & Base.ConvertPhoransoProductVersionToAutoUpdaterVersion())
    End Sub

#End Region

#Region "Miscellaneous, settings files and window width"

    ''' <summary>
    ''' Stored and written at once.
    ''' </summary>
    Private Sub Settings_FlipLongitudeSign_CheckedChanged(sender As Object, e As EventArgs) Handles Settings_FlipLongitudeSign.CheckedChanged
        If Not FormLoaded Then Exit Sub
        My.Forms.PhotoRT.PM.MainLevel.FlipLongitudeSign = Settings_FlipLongitudeSign.Checked
        My.Forms.PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    ''' <summary>
    ''' The index is stored before ChangeCursorSize runs, and is then written.
    ''' </summary>
    Private Sub Settings_Misc_CursorSize_CB_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Settings_Misc_CursorSize_CB.SelectedIndexChanged
        If Not FormLoaded Then Exit Sub
        My.Forms.PhotoRT.PM.MainLevel.MouseCursorSize = Settings_Misc_CursorSize_CB.SelectedIndex
        My.Forms.PhotoRT.ChangeCursorSize()
        My.Forms.PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    ''' <summary>
    ''' Stored and written at once, before the main menu is updated.
    ''' </summary>
    Private Sub Settings_SyncFolder_CB_CheckedChanged(sender As Object, e As EventArgs) Handles Settings_SyncFolder_CB.CheckedChanged
        If Not FormLoaded Then Exit Sub
        My.Forms.PhotoRT.PM.MainLevel.SyncFolderOption = Settings_SyncFolder_CB.Checked
        My.Forms.PhotoRT.PM.WriteMemoryToFile(False)
        ' The Synchronize menu item follows this option.
        My.Forms.PhotoRT.UpdateMainMenuItemsVisibility()
    End Sub

    ''' <summary>
    ''' Starts from the nearest existing folder of the stored path. With Multiselect off,
    ''' FileNames(0) is the single chosen folder, and it is stored and written only on OK.
    ''' </summary>
    Private Sub Settings_SyncFolder_Btn_Click(sender As Object, e As EventArgs) Handles Settings_SyncFolder_Btn.Click
        Dim cfd As New CommonOpenFileDialog
        cfd.InitialDirectory = Base.GetExistingParentFolder(My.Forms.PhotoRT.PM.MainLevel.SyncFolderPath)
        cfd.IsFolderPicker = True
        cfd.Title = "Select the ID Cards synchronization folder"
        cfd.Multiselect = False
        If cfd.ShowDialog = CommonFileDialogResult.Ok Then
            Settings_SyncFolder_TB.Text = cfd.FileNames(0)
            My.Forms.PhotoRT.PM.MainLevel.SyncFolderPath = Settings_SyncFolder_TB.Text
            My.Forms.PhotoRT.PM.WriteMemoryToFile(False)
        End If
    End Sub

    ''' <summary>
    ''' Stored and written at once.
    ''' </summary>
    Private Sub Settings_PreserveFitsFileSize_CB_CheckedChanged(sender As Object, e As EventArgs) Handles Settings_PreserveFitsFileSize_CB.CheckedChanged
        If Not FormLoaded Then Exit Sub
        My.Forms.PhotoRT.PM.MainLevel.PreserveFitsFileSize = Settings_PreserveFitsFileSize_CB.Checked
        My.Forms.PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    ''' <summary>
    ''' Stored and written at once; the star count box below is handled separately.
    ''' </summary>
    Private Sub Settings_OptimizeFWHM_CB_CheckedChanged(sender As Object, e As EventArgs) Handles Settings_OptimizeFWHM_CB.CheckedChanged
        If Not FormLoaded Then Exit Sub
        My.Forms.PhotoRT.PM.MainLevel.OptimizeFWHM = Settings_OptimizeFWHM_CB.Checked
        My.Forms.PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    Private Sub Settings_OptimizeFWHM_TB_Leave(sender As Object, e As EventArgs) Handles Settings_OptimizeFWHM_TB.Leave
        If Not FormLoaded Then Exit Sub
        ' Non-numeric text is shown as the 100-star default but not saved.
        If Not IsNumeric(Settings_OptimizeFWHM_TB.Text) Then
            Settings_OptimizeFWHM_TB.Text = "100"
            Exit Sub
        End If
        ' There is no range check. CInt rounds, so "99.5" is stored as 100.
        My.Forms.PhotoRT.PM.MainLevel.OptimizeFWHMmaxStars = CInt(Settings_OptimizeFWHM_TB.Text)
        My.Forms.PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    Private Sub Settings_StarLimitSuggestion_Btn_Click(sender As Object, e As EventArgs) Handles Settings_StarLimitSuggestion_Btn.Click
        ' Keeps a single suggestion window: it is brought forward when the flag says it is
        ' showing, otherwise a new one is built with this form passed in and then initialised.
        If StarLimitSuggestionVisible Then
            SLSuggestionForm.BringToFront()
        Else
            SLSuggestionForm = New StarLimitSuggestionForm(Me)
            SLSuggestionForm.Initialize()
        End If
    End Sub

    Private Sub SaveSettings_Btn_Click(sender As Object, e As EventArgs) Handles SaveSettings_Btn.Click
        ' Delegates entirely to the main form.
        My.Forms.PhotoRT.SaveSettings()
    End Sub

    ''' <summary>
    ''' LoadSettings reinitialises this form while it is open, so the loaded values show here.
    ''' </summary>
    Private Sub LoadSettings_Btn_Click(sender As Object, e As EventArgs) Handles LoadSettings_Btn.Click
        My.Forms.PhotoRT.LoadSettings()
    End Sub

    Private Sub TabControl1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControl1.SelectedIndexChanged, TabControl1.Click
        ' Also handles Click, so clicking the tab that is already selected applies the width
        ' again. The width is set before the FormLoaded check so it also applies during loading,
        ' while the page name is stored only after loading.
        TabControl_SetExpandedWidth()
        If Not FormLoaded Then Exit Sub
        ' Initialize selects the page again by this name.
        My.Forms.PhotoRT.PM.MainLevel.LastSelectedTabPage = TabControl1.SelectedTab.Name
        My.Forms.PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    ''' <summary>
    ''' The correction coefficients and default values pages need a wider window than the others.
    ''' </summary>
    Private Sub TabControl_SetExpandedWidth()
        ' Tab pages are compared by reference. The window takes one of three preset widths, and
        ' the tab control is sized from it.
        If TabControl1.SelectedTab Is Transformation_TP Then
            Me.Width = expandedWidthCorrectionCoefficients
        ElseIf TabControl1.SelectedTab Is DefaultValues_TP Then
            Me.Width = expandedWidthDefaultValues
        Else
            Me.Width = standardWidth
        End If
        TabControl1.Width = Me.Width - Base.SX(20)
    End Sub

#End Region


End Class
