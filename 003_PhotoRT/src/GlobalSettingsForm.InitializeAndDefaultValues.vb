Option Explicit On
Option Infer Off
Option Strict On

Imports System.Math
Imports PhotoRT.Base

Partial Public Class GlobalSettingsForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Declared WithEvents so that Handles clauses elsewhere in the partial class can bind to their
    ''' events.
    ''' </summary>
    Friend WithEvents TC_Tu_ui_TB As System.Windows.Forms.TextBox
    Friend WithEvents Label62 As System.Windows.Forms.Label
    Friend WithEvents TC_Tu_ur_TB As System.Windows.Forms.TextBox
    Friend WithEvents Label63 As System.Windows.Forms.Label
    Friend WithEvents TC_Tu_uv_TB As System.Windows.Forms.TextBox
    Friend WithEvents Label64 As System.Windows.Forms.Label
    Friend WithEvents Label65 As System.Windows.Forms.Label
    Friend WithEvents Settings_FILTER_TB As System.Windows.Forms.TextBox
    Friend WithEvents Settings_OptimizeFWHM_CB As System.Windows.Forms.CheckBox
    Friend WithEvents Label67 As System.Windows.Forms.Label
    Friend WithEvents Settings_OptimizeFWHM_TB As System.Windows.Forms.TextBox
    Friend WithEvents Settings_StarLimitSuggestion_Btn As System.Windows.Forms.Button
    Friend WithEvents Label66 As System.Windows.Forms.Label
    Friend WithEvents Settings_BAYERPAT_TB As System.Windows.Forms.TextBox
    Friend WithEvents Settings_SkipSolving_CB As System.Windows.Forms.CheckBox
    Friend WithEvents Settings_PreserveFitsFileSize_CB As System.Windows.Forms.CheckBox
    Friend WithEvents Label68 As System.Windows.Forms.Label
    Friend WithEvents Settings_BZERO_TB As System.Windows.Forms.TextBox
    Friend WithEvents Settings_Notes_TB As System.Windows.Forms.TextBox
    Friend WithEvents Label69 As System.Windows.Forms.Label
    Friend WithEvents Label70 As System.Windows.Forms.Label

    ''' <summary>
    ''' Sets the open flag and refreshes the main menu, then wires click-to-front on the control
    ''' tree, so only controls that exist when Load runs get that handler.
    ''' </summary>
    Private Sub Form_Loading(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.MdiParent = PhotoRT
        FormLoaded = True
        PhotoRT.mGlobalSettingsFormVisible = True
        PhotoRT.UpdateMainMenuItemsVisibility()
        HandleClickRecursive(Me)
    End Sub

    ''' <summary>
    ''' Walks the control tree depth-first, so nested panels and group boxes also get Control_Click,
    ''' not just the form's direct children.
    ''' </summary>
    Protected Sub HandleClickRecursive(ByVal Container As Control)
        AddHandler Container.Click, AddressOf Control_Click

        For Each ctl As Control In Container.Controls
            AddHandler ctl.Click, AddressOf Control_Click
            HandleClickRecursive(ctl)
        Next ctl
    End Sub

    Private Sub Control_Click(sender As Object, e As EventArgs)
        Me.BringToFront()
    End Sub

    ''' <summary>
    ''' Saves the settings one last time; any exception is caught and dropped, and Cancel is never
    ''' set, so the form still closes.
    ''' </summary>
    Private Sub Form_Close(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            PhotoRT.PM.WriteMemoryToFile(False)
            PhotoRT.mGlobalSettingsFormVisible = False
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Form_Activate(sender As Object, e As EventArgs) Handles Me.Activated
        PhotoRT.ExtendedBringToFront(Me)
    End Sub

    Private Sub Form_ResizeBeginChanged(sender As Object, e As EventArgs) Handles Me.ResizeBegin
        PhotoRT.ExtendedBringToFront(Me)
    End Sub

    ''' <summary>
    ''' On Error Resume Next lets the fill go on past a failing step, such as a stored index outside
    ''' a combo box's items or a NumericUpDown value outside its Minimum..Maximum. FormLoaded stays
    ''' False until the end so the Leave handlers do nothing meanwhile.
    ''' </summary>
    Public Sub Initialize()
        On Error Resume Next
        ' Mono rebuilds a window that is made an MDI child in its Load handler, so this must run
        ' before Show.
        Me.MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
        SetSize()
        FormLoaded = False

        ' If the stored page lookup finds nothing, SelectedTab is Nothing and the first tab is
        ' used instead.
        TabControl1.SelectedTab = TabControl1.TabPages(PhotoRT.PM.MainLevel.LastSelectedTabPage)
        If IsNothing(TabControl1.SelectedTab) Then
            TabControl1.SelectedIndex = 0
        End If

        'global
        Select Case PhotoRT.PM.MainLevel.SelectedPhotometricCatalogIndex
            ' Indexes 0, 1 and 2 choose ATLAS, UCAC4 and APASS DR10; any other value leaves the
            ' radio buttons as they were.
            Case 0
                Settings_ATLASReference_RB.Checked = True
            Case 1
                Settings_UCAC4Reference_RB.Checked = True
            Case 2
                Settings_APASSDR10Reference_RB.Checked = True
        End Select
        Settings_UCAC4ReferenceFolder_TB.Text = PhotoRT.PM.MainLevel.UCAC4ReferencePath
        Settings_ATLASReferenceFolder_TB.Text = PhotoRT.PM.MainLevel.ATLASReferencePath
        Select Case PhotoRT.PM.MainLevel.SelectedSolverCatalogIndex
            Case 0
                Settings_UCAC4forSolver_RB.Checked = True
        End Select
        Settings_Solver_CB.SelectedIndex = PhotoRT.PM.MainLevel.SelectedSolverIndex
        Settings_ASTAPexe_TB.Text = PhotoRT.PM.MainLevel.ASTAPinstallPath
        ' This runs after the Select Case above, so UseAPASSDR10 decides the APASS button's state
        ' last.
        Settings_APASSDR10Reference_RB.Checked = PhotoRT.PM.MainLevel.UseAPASSDR10
        SetSolverVersionNbr()
        Settings_PhotoRTdecides_CB.Checked = PhotoRT.PM.MainLevel.PhotoRTdecides
        Settings_SearchRadius_UD.Value = CDec(PhotoRT.PM.MainLevel.SearchRadius)
        Settings_SolveTime_TB.Text = CStr(PhotoRT.PM.MainLevel.MaxSolveTime)
        Settings_MaxNbrStars_TB.Text = CStr(PhotoRT.PM.MainLevel.MaxNbrStars)
        Settings_SNR_TB.Text = CStr(PhotoRT.PM.MainLevel.SNRforStarDetection)
        Settings_CatalogMaxMag.Text = CStr(PhotoRT.PM.MainLevel.CatalogMaxMag)
        ExtinctionCoefficients_Initialize()
        TransformationCoefficients_Initialize()
        Settings_Misc_CursorSize_CB.SelectedIndex = PhotoRT.PM.MainLevel.MouseCursorSize
        Settings_SyncFolder_TB.Text = PhotoRT.PM.MainLevel.SyncFolderPath
        Settings_SyncFolder_CB.Checked = PhotoRT.PM.MainLevel.SyncFolderOption
        Settings_PreserveFitsFileSize_CB.Checked = PhotoRT.PM.MainLevel.PreserveFitsFileSize
        Settings_OptimizeFWHM_CB.Checked = PhotoRT.PM.MainLevel.OptimizeFWHM
        Settings_OptimizeFWHM_TB.Text = CStr(PhotoRT.PM.MainLevel.OptimizeFWHMmaxStars)

        Settings_ObserverName_TB.Text = PhotoRT.PM.MainLevel.ObserverName
        Settings_Notes_TB.Text = PhotoRT.PM.MainLevel.Notes
        Settings_AAVSOobsCode_TB.Text = PhotoRT.PM.MainLevel.AAVSOObsCode
        ' Latitude and longitude are stored as decimal degrees and shown in sexagesimal form with
        ' one decimal on the seconds.
        Settings_Latitude_TB.Text = PrettyPrintDeg(Hours_Double_To_HHMMSS_String(PhotoRT.PM.MainLevel.ObserverLatitude, 1), True, 1)
        Settings_Longitude_TB.Text = PrettyPrintDeg(Hours_Double_To_HHMMSS_String(PhotoRT.PM.MainLevel.ObserverLongitude, 1), True, 1)
        Settings_FlipLongitudeSign.Checked = PhotoRT.PM.MainLevel.FlipLongitudeSign

        Settings_Elevation_TB.Text = CStr(PhotoRT.PM.MainLevel.ObserverElevation)
        Settings_ArcSecPerPixel_TB.Text = CStr(PhotoRT.PM.MainLevel.ArcSecPerPixel)
        ' A non-positive BScale is corrected in the stored settings themselves, not only in the
        ' text box, matching the BSCALE Leave rule.
        If PhotoRT.PM.MainLevel.BScale <= 0.0 Then PhotoRT.PM.MainLevel.BScale = 1.0
        Settings_BSCALE_TB.Text = CStr(PhotoRT.PM.MainLevel.BScale)
        Settings_BZERO_TB.Text = CStr(PhotoRT.PM.MainLevel.BZero)
        ' A non-positive gain is likewise replaced in the stored settings by 0.6.
        If PhotoRT.PM.MainLevel.Egain <= 0.0 Then PhotoRT.PM.MainLevel.Egain = 0.6
        Settings_EGAIN_TB.Text = CStr(PhotoRT.PM.MainLevel.Egain)
        Settings_FILTER_TB.Text = PhotoRT.PM.MainLevel.Filter
        Settings_BAYERPAT_TB.Text = PhotoRT.PM.MainLevel.BayerPat

        Settings_TimePrec_UD.Value = CDec(PhotoRT.PM.MainLevel.TimePrecision)
        Settings_MagPrec_UD.Value = CDec(PhotoRT.PM.MainLevel.MagPrecision)

        ' Solver fields are reset first, and the per-solver layout is applied only when the user
        ' picks the solver; blind-solve and skip flags are then loaded before enablement is worked
        ' out from them.
        Settings_AstrometricSolver_SetFields(False)
        If Not Settings_PhotoRTdecides_CB.Checked Then Settings_AstrometricSolver_SetFieldsAsFunctionOfSelectedSolver()
        Settings_EnableBlindSolving_CB.Checked = PhotoRT.PM.MainLevel.EnableBlindSolving
        Settings_SkipSolving_CB.Checked = PhotoRT.PM.MainLevel.SkipSolving
        SetSolverFieldsEnablement()
        Settings_AstrometricSolver_SetBlindField()
        ' RA is stored in degrees and divided by 15 to get hours, e.g. 180 degrees shows as 12 h
        ' 00 m 00 s.
        Settings_Blind_ASTAP_RA_TB.Text = PrettyPrintRA(Hours_Double_To_HHMMSS_String((PhotoRT.PM.MainLevel.Blind_ASTAP_ApproxRADegrees / 15.0), 1), False, 0)
        Settings_Blind_ASTAP_Dec_TB.Text = PrettyPrintDeg(Hours_Double_To_HHMMSS_String(PhotoRT.PM.MainLevel.Blind_ASTAP_ApproxDecDegrees, 0), False, 0)
        Settings_Blind_ASTAP_ImageHeight_TB.Text = CStr(PhotoRT.PM.MainLevel.Blind_ASTAP_ImageHeightArcMin)
        Settings_Blind_ASTAP_MaxSearchRadius_UD.Value = CDec(PhotoRT.PM.MainLevel.Blind_ASTAP_MaxSearchRadiusDegrees)
        Settings_Blind_ASTAP_GB.Enabled = PhotoRT.PM.MainLevel.EnableBlindSolving
        Settings_Blind_PinPoint_GB.Enabled = PhotoRT.PM.MainLevel.EnableBlindSolving
        Settings_Blind_AstrometryNet_GB.Enabled = PhotoRT.PM.MainLevel.EnableBlindSolving
        ' From here on, focus leaving a field saves its value.
        FormLoaded = True

        PhotoRT.ExtendedBringToFront(Me)
        TabControl_SetExpandedWidth()
    End Sub

    ''' <summary>
    ''' SX scales design pixels to the screen; with no scaling the form is 540 wide, the tab control
    ''' 520 and the blind-solving group 210.
    ''' </summary>
    Public Sub SetSize()
        Me.Width = SX(540)
        TabControl1.Width = Me.Width - SX(20)
        Settings_BlindSolving_GB.Width = Me.Width - SX(330)
    End Sub

    ''' <summary>
    ''' A non-numeric entry is reset to 0.4 on screen only and nothing is stored. Values above 25
    ''' become 1.0, not 25, and values below 0.1 are raised to 0.1, so "30" stores 1.0 and "0.05"
    ''' stores 0.1.
    ''' </summary>
    Private Sub Settings_ArcSecPerPixel_TB_Leave(sender As Object, e As EventArgs) Handles Settings_ArcSecPerPixel_TB.Leave
        If Not FormLoaded Then Exit Sub
        If Not IsNumeric(Settings_ArcSecPerPixel_TB.Text) Then
            Settings_ArcSecPerPixel_TB.Text = "0.4"
            Exit Sub
        End If
        If CDbl(Settings_ArcSecPerPixel_TB.Text) > 25.0 Then Settings_ArcSecPerPixel_TB.Text = "1.0"
        If CDbl(Settings_ArcSecPerPixel_TB.Text) < 0.1 Then Settings_ArcSecPerPixel_TB.Text = "0.1"

        PhotoRT.PM.MainLevel.ArcSecPerPixel = CDbl(Settings_ArcSecPerPixel_TB.Text)
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    ''' <summary>
    ''' Free text is stored exactly as typed, empty included.
    ''' </summary>
    Private Sub Settings_ObserverName_TB_Leave(sender As Object, e As EventArgs) Handles Settings_ObserverName_TB.Leave
        If Not FormLoaded Then Exit Sub
        PhotoRT.PM.MainLevel.ObserverName = Settings_ObserverName_TB.Text
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    ''' <summary>
    ''' Notes are saved verbatim with no length or content check.
    ''' </summary>
    Private Sub Settings_Notes_TB_Leave(sender As Object, e As EventArgs) Handles Settings_Notes_TB.Leave
        If Not FormLoaded Then Exit Sub
        PhotoRT.PM.MainLevel.Notes = Settings_Notes_TB.Text
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    ''' <summary>
    ''' The observer code is stored without any format check.
    ''' </summary>
    Private Sub Settings_AAVSOobsCode_TB_Leave(sender As Object, e As EventArgs) Handles Settings_AAVSOobsCode_TB.Leave
        If Not FormLoaded Then Exit Sub
        PhotoRT.PM.MainLevel.AAVSOObsCode = Settings_AAVSOobsCode_TB.Text
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    ''' <summary>
    ''' Unlike the numeric handlers, an invalid entry is replaced by a fixed default and that
    ''' default is stored too. A valid entry is first reformatted, then split on spaces and turned
    ''' into decimal degrees.
    ''' </summary>
    Private Sub Settings_Latitude_TB_Leave(sender As Object, e As EventArgs) Handles Settings_Latitude_TB.Leave
        If Not FormLoaded Then Exit Sub
        If Not IsValidDMSString(Settings_Latitude_TB.Text) Then
            Settings_Latitude_TB.Text = "50 43 10.0"
        Else
            Settings_Latitude_TB.Text = PrettyPrintDeg(Settings_Latitude_TB.Text, False, 0)
        End If
        PhotoRT.PM.MainLevel.ObserverLatitude = ConvertSpaceDelimitedDECtoDegrees(DelimitRADecStringBySpaces(Settings_Latitude_TB.Text))
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    ''' <summary>
    ''' Same flow as latitude: an invalid entry falls back to a fixed default that is saved as well.
    ''' </summary>
    Private Sub Settings_Longitude_TB_Leave(sender As Object, e As EventArgs) Handles Settings_Longitude_TB.Leave
        If Not FormLoaded Then Exit Sub
        If Not IsValidDMSString(Settings_Longitude_TB.Text) Then
            Settings_Longitude_TB.Text = "5 06 00.1"
        Else
            Settings_Longitude_TB.Text = PrettyPrintDeg(Settings_Longitude_TB.Text, False, 0)
        End If
        PhotoRT.PM.MainLevel.ObserverLongitude = ConvertSpaceDelimitedDECtoDegrees(DelimitRADecStringBySpaces(Settings_Longitude_TB.Text))
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    ''' <summary>
    ''' Non-numeric input is reset to 0 without being stored. CInt rounds to the nearest integer
    ''' with ties to even, so "12.6" stores 13 and "12.5" stores 12.
    ''' </summary>
    Private Sub Settings_Elevation_TB_Leave(sender As Object, e As EventArgs) Handles Settings_Elevation_TB.Leave
        If Not FormLoaded Then Exit Sub
        If Not IsNumeric(Settings_Elevation_TB.Text) Then
            Settings_Elevation_TB.Text = "0"
            Exit Sub
        End If
        PhotoRT.PM.MainLevel.ObserverElevation = CInt(Settings_Elevation_TB.Text)
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    ''' <summary>
    ''' Zero or negative scales are refused and shown as 1 without being stored, so the stored
    ''' BScale stays positive.
    ''' </summary>
    Private Sub Settings_BSCALE_TB_Leave(sender As Object, e As EventArgs) Handles Settings_BSCALE_TB.Leave
        If Not FormLoaded Then Exit Sub
        If Not IsNumeric(Settings_BSCALE_TB.Text) Then
            Settings_BSCALE_TB.Text = "1"
            Exit Sub
        End If
        If CDbl(Settings_BSCALE_TB.Text) <= 0.0 Then
            Settings_BSCALE_TB.Text = "1"
            Exit Sub
        End If

        PhotoRT.PM.MainLevel.BScale = CDbl(Settings_BSCALE_TB.Text)
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    ''' <summary>
    ''' Any numeric offset is accepted, negative or zero included; only non-numeric text is reset to
    ''' 0 without saving.
    ''' </summary>
    Private Sub Settings_BZERO_TB_Leave(sender As Object, e As EventArgs) Handles Settings_BZERO_TB.Leave
        If Not FormLoaded Then Exit Sub
        If Not IsNumeric(Settings_BZERO_TB.Text) Then
            Settings_BZERO_TB.Text = "0"
            Exit Sub
        End If

        PhotoRT.PM.MainLevel.BZero = CDbl(Settings_BZERO_TB.Text)
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub
End Class
