Partial Class GlobalSettingsForm
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GlobalSettingsForm))
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.DefaultValues_TP = New System.Windows.Forms.TabPage()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Settings_MagPrec_UD = New System.Windows.Forms.NumericUpDown()
        Me.Settings_TimePrec_UD = New System.Windows.Forms.NumericUpDown()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Settings_ProductName_Lbl = New System.Windows.Forms.Label()
        Me.GroupBox15 = New System.Windows.Forms.GroupBox()
        Me.Label68 = New System.Windows.Forms.Label()
        Me.Settings_BZERO_TB = New System.Windows.Forms.TextBox()
        Me.Label66 = New System.Windows.Forms.Label()
        Me.Settings_BAYERPAT_TB = New System.Windows.Forms.TextBox()
        Me.Label65 = New System.Windows.Forms.Label()
        Me.Settings_FILTER_TB = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Settings_Blind_ASTAP_ImageHeight_TB = New System.Windows.Forms.TextBox()
        Me.Settings_ASTAP_ImageHeight_Lbl = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.Settings_EGAIN_TB = New System.Windows.Forms.TextBox()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.Settings_BSCALE_TB = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Settings_ArcSecPerPixel_TB = New System.Windows.Forms.TextBox()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.Settings_Notes_TB = New System.Windows.Forms.TextBox()
        Me.Label69 = New System.Windows.Forms.Label()
        Me.Settings_FlipLongitudeSign = New System.Windows.Forms.CheckBox()
        Me.Settings_AAVSOobsCode_TB = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Settings_ObserverName_TB = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Settings_Elevation_TB = New System.Windows.Forms.TextBox()
        Me.Settings_Longitude_TB = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Settings_Latitude_TB = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Catalogs_TP = New System.Windows.Forms.TabPage()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Settings_UCAC4forSolver_RB = New System.Windows.Forms.RadioButton()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Settings_APASSDR10Reference_RB = New System.Windows.Forms.RadioButton()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Settings_UCAC4ReferenceFolder_TB = New System.Windows.Forms.TextBox()
        Me.Settings_ATLASReferenceFolder_Btn = New System.Windows.Forms.Button()
        Me.Settings_ATLASReferenceFolder_TB = New System.Windows.Forms.TextBox()
        Me.Settings_ATLASReference_RB = New System.Windows.Forms.RadioButton()
        Me.Settings_UCAC4Reference_RB = New System.Windows.Forms.RadioButton()
        Me.Settings_UCAC4ReferenceFolder_Btn = New System.Windows.Forms.Button()
        Me.Solver_TP = New System.Windows.Forms.TabPage()
        Me.Settings_SkipSolving_CB = New System.Windows.Forms.CheckBox()
        Me.Settings_BlindSolving_GB = New System.Windows.Forms.GroupBox()
        Me.Settings_NotSupported_Lbl = New System.Windows.Forms.Label()
        Me.Settings_Blind_AstrometryNet_GB = New System.Windows.Forms.GroupBox()
        Me.Label70 = New System.Windows.Forms.Label()
        Me.Settings_Blind_ASTAP_GB = New System.Windows.Forms.GroupBox()
        Me.Settings_Blind_ASTAP_MaxSearchRadius_UD = New System.Windows.Forms.NumericUpDown()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Settings_Blind_ASTAP_Dec_TB = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Settings_Blind_ASTAP_RA_TB = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Settings_Blind_PinPoint_GB = New System.Windows.Forms.GroupBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Settings_EnableBlindSolving_CB = New System.Windows.Forms.CheckBox()
        Me.Version_Lbl = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Settings_Solver_CB = New System.Windows.Forms.ComboBox()
        Me.Settings_SolveSettings_GB = New System.Windows.Forms.GroupBox()
        Me.Settings_CatalogMaxMag = New System.Windows.Forms.TextBox()
        Me.Settings_CatalogMaxMag_Lbl = New System.Windows.Forms.Label()
        Me.Settings_SNR_TB = New System.Windows.Forms.TextBox()
        Me.Settings_MinSNR_Lbl = New System.Windows.Forms.Label()
        Me.Settings_MaxSolveTime2_Lbl = New System.Windows.Forms.Label()
        Me.Settings_SolveTime_TB = New System.Windows.Forms.TextBox()
        Me.Settings_MaxNbrStars_TB = New System.Windows.Forms.TextBox()
        Me.Settings_MaxSolveTime1_Lbl = New System.Windows.Forms.Label()
        Me.Settings_MaxNbrStars_Lbl = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Settings_PhotoRTdecides_CB = New System.Windows.Forms.CheckBox()
        Me.Settings_SearchRadius2_Lbl = New System.Windows.Forms.Label()
        Me.Settings_SearchRadius_UD = New System.Windows.Forms.NumericUpDown()
        Me.Settings_SearchRadius1_Lbl = New System.Windows.Forms.Label()
        Me.Settings_ASTAPexe_TB = New System.Windows.Forms.TextBox()
        Me.Settings_ASTAPFileSel_Btn = New System.Windows.Forms.Button()
        Me.Settings_ASTAPExe_Lbl = New System.Windows.Forms.Label()
        Me.Transformation_TP = New System.Windows.Forms.TabPage()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.Settings_EC_Clear_Btn = New System.Windows.Forms.Button()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.EC_SO_I_TB = New System.Windows.Forms.TextBox()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.EC_SO_R_TB = New System.Windows.Forms.TextBox()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.EC_SO_V_TB = New System.Windows.Forms.TextBox()
        Me.Label56 = New System.Windows.Forms.Label()
        Me.EC_SO_B_TB = New System.Windows.Forms.TextBox()
        Me.Label57 = New System.Windows.Forms.Label()
        Me.EC_SO_U_TB = New System.Windows.Forms.TextBox()
        Me.Label58 = New System.Windows.Forms.Label()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.EC_FO_I_TB = New System.Windows.Forms.TextBox()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.EC_FO_R_TB = New System.Windows.Forms.TextBox()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.EC_FO_V_TB = New System.Windows.Forms.TextBox()
        Me.Label53 = New System.Windows.Forms.Label()
        Me.EC_FO_B_TB = New System.Windows.Forms.TextBox()
        Me.Label54 = New System.Windows.Forms.Label()
        Me.EC_FO_U_TB = New System.Windows.Forms.TextBox()
        Me.Label55 = New System.Windows.Forms.Label()
        Me.Settings_TransCoeff_GB = New System.Windows.Forms.GroupBox()
        Me.Settings_ColorIndexCoef_GB = New System.Windows.Forms.GroupBox()
        Me.TC_Tui_TB = New System.Windows.Forms.TextBox()
        Me.Label59 = New System.Windows.Forms.Label()
        Me.TC_Tur_TB = New System.Windows.Forms.TextBox()
        Me.Label60 = New System.Windows.Forms.Label()
        Me.TC_Tuv_TB = New System.Windows.Forms.TextBox()
        Me.Label61 = New System.Windows.Forms.Label()
        Me.TC_Tvi_TB = New System.Windows.Forms.TextBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.TC_Tri_TB = New System.Windows.Forms.TextBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.TC_Tvr_TB = New System.Windows.Forms.TextBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.TC_Tbi_TB = New System.Windows.Forms.TextBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.TC_Tbr_TB = New System.Windows.Forms.TextBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.TC_Tbv_TB = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.TC_Tub_TB = New System.Windows.Forms.TextBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Settings_MagCoef_GB = New System.Windows.Forms.GroupBox()
        Me.TC_Tu_ui_TB = New System.Windows.Forms.TextBox()
        Me.Label62 = New System.Windows.Forms.Label()
        Me.TC_Tu_ur_TB = New System.Windows.Forms.TextBox()
        Me.Label63 = New System.Windows.Forms.Label()
        Me.TC_Tu_uv_TB = New System.Windows.Forms.TextBox()
        Me.Label64 = New System.Windows.Forms.Label()
        Me.TC_Tr_vi_TB = New System.Windows.Forms.TextBox()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.TC_Ti_vi_TB = New System.Windows.Forms.TextBox()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.TC_Tv_vi_TB = New System.Windows.Forms.TextBox()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.TC_Ti_ri_TB = New System.Windows.Forms.TextBox()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.TC_Tr_ri_TB = New System.Windows.Forms.TextBox()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.TC_Tr_vr_TB = New System.Windows.Forms.TextBox()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.TC_Tv_vr_TB = New System.Windows.Forms.TextBox()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.TC_Tv_bv_TB = New System.Windows.Forms.TextBox()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.TC_Tb_bi_TB = New System.Windows.Forms.TextBox()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.TC_Tb_br_TB = New System.Windows.Forms.TextBox()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.TC_Tb_bv_TB = New System.Windows.Forms.TextBox()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.TC_Tb_ub_TB = New System.Windows.Forms.TextBox()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.TC_Tu_ub_TB = New System.Windows.Forms.TextBox()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.Settings_TC_Clear_Btn = New System.Windows.Forms.Button()
        Me.Settings_TC_ImportTG_Btn = New System.Windows.Forms.Button()
        Me.Miscellaneous_TP = New System.Windows.Forms.TabPage()
        Me.Settings_PreserveFitsFileSize_CB = New System.Windows.Forms.CheckBox()
        Me.Settings_StarLimitSuggestion_Btn = New System.Windows.Forms.Button()
        Me.Label67 = New System.Windows.Forms.Label()
        Me.Settings_OptimizeFWHM_TB = New System.Windows.Forms.TextBox()
        Me.Settings_OptimizeFWHM_CB = New System.Windows.Forms.CheckBox()
        Me.Settings_SyncFolder_CB = New System.Windows.Forms.CheckBox()
        Me.Settings_SyncFolder_TB = New System.Windows.Forms.TextBox()
        Me.Settings_SyncFolder_Btn = New System.Windows.Forms.Button()
        Me.Settings_Misc_CursorSize_CB = New System.Windows.Forms.ComboBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Catalog_FB = New System.Windows.Forms.FolderBrowserDialog()
        Me.SaveSettings_Btn = New System.Windows.Forms.Button()
        Me.LoadSettings_Btn = New System.Windows.Forms.Button()
        Me.TabControl1.SuspendLayout()
        Me.DefaultValues_TP.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.Settings_MagPrec_UD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Settings_TimePrec_UD, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox15.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.Catalogs_TP.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.Solver_TP.SuspendLayout()
        Me.Settings_BlindSolving_GB.SuspendLayout()
        Me.Settings_Blind_AstrometryNet_GB.SuspendLayout()
        Me.Settings_Blind_ASTAP_GB.SuspendLayout()
        CType(Me.Settings_Blind_ASTAP_MaxSearchRadius_UD, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Settings_Blind_PinPoint_GB.SuspendLayout()
        Me.Settings_SolveSettings_GB.SuspendLayout()
        CType(Me.Settings_SearchRadius_UD, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Transformation_TP.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.Settings_TransCoeff_GB.SuspendLayout()
        Me.Settings_ColorIndexCoef_GB.SuspendLayout()
        Me.Settings_MagCoef_GB.SuspendLayout()
        Me.Miscellaneous_TP.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.DefaultValues_TP)
        Me.TabControl1.Controls.Add(Me.Catalogs_TP)
        Me.TabControl1.Controls.Add(Me.Solver_TP)
        Me.TabControl1.Controls.Add(Me.Transformation_TP)
        Me.TabControl1.Controls.Add(Me.Miscellaneous_TP)
        Me.TabControl1.Location = New System.Drawing.Point(0, 1)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(932, 302)
        Me.TabControl1.TabIndex = 0
        '
        'DefaultValues_TP
        '
        Me.DefaultValues_TP.Controls.Add(Me.GroupBox1)
        Me.DefaultValues_TP.Controls.Add(Me.Settings_ProductName_Lbl)
        Me.DefaultValues_TP.Controls.Add(Me.GroupBox15)
        Me.DefaultValues_TP.Controls.Add(Me.Label33)
        Me.DefaultValues_TP.Controls.Add(Me.GroupBox6)
        Me.DefaultValues_TP.Location = New System.Drawing.Point(4, 22)
        Me.DefaultValues_TP.Name = "DefaultValues_TP"
        Me.DefaultValues_TP.Size = New System.Drawing.Size(924, 276)
        Me.DefaultValues_TP.TabIndex = 2
        Me.DefaultValues_TP.Text = "Default values"
        Me.DefaultValues_TP.ToolTipText = "Default values settings"
        Me.DefaultValues_TP.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Settings_MagPrec_UD)
        Me.GroupBox1.Controls.Add(Me.Settings_TimePrec_UD)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Location = New System.Drawing.Point(477, 10)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(208, 74)
        Me.GroupBox1.TabIndex = 56
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Precision"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(123, 48)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(66, 12)
        Me.Label4.TabIndex = 59
        Me.Label4.Text = "decimal places"
        '
        'Settings_MagPrec_UD
        '
        Me.Settings_MagPrec_UD.Location = New System.Drawing.Point(76, 44)
        Me.Settings_MagPrec_UD.Maximum = New Decimal(New Integer() {4, 0, 0, 0})
        Me.Settings_MagPrec_UD.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.Settings_MagPrec_UD.Name = "Settings_MagPrec_UD"
        Me.Settings_MagPrec_UD.Size = New System.Drawing.Size(41, 20)
        Me.Settings_MagPrec_UD.TabIndex = 58
        Me.Settings_MagPrec_UD.Value = New Decimal(New Integer() {3, 0, 0, 0})
        '
        'Settings_TimePrec_UD
        '
        Me.Settings_TimePrec_UD.Location = New System.Drawing.Point(76, 18)
        Me.Settings_TimePrec_UD.Maximum = New Decimal(New Integer() {7, 0, 0, 0})
        Me.Settings_TimePrec_UD.Minimum = New Decimal(New Integer() {4, 0, 0, 0})
        Me.Settings_TimePrec_UD.Name = "Settings_TimePrec_UD"
        Me.Settings_TimePrec_UD.Size = New System.Drawing.Size(41, 20)
        Me.Settings_TimePrec_UD.TabIndex = 57
        Me.Settings_TimePrec_UD.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label3.Location = New System.Drawing.Point(12, 48)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(60, 13)
        Me.Label3.TabIndex = 56
        Me.Label3.Text = "Magnitude:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(123, 22)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(66, 12)
        Me.Label2.TabIndex = 55
        Me.Label2.Text = "decimal places"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label7.Location = New System.Drawing.Point(12, 22)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(33, 13)
        Me.Label7.TabIndex = 2
        Me.Label7.Text = "Time:"
        '
        'Settings_ProductName_Lbl
        '
        Me.Settings_ProductName_Lbl.AutoSize = True
        Me.Settings_ProductName_Lbl.Location = New System.Drawing.Point(17, 248)
        Me.Settings_ProductName_Lbl.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Settings_ProductName_Lbl.Name = "Settings_ProductName_Lbl"
        Me.Settings_ProductName_Lbl.Size = New System.Drawing.Size(354, 13)
        Me.Settings_ProductName_Lbl.TabIndex = 9
        Me.Settings_ProductName_Lbl.Text = "Phoranso uses values in green if no corresponding FITS keyword is found"
        '
        'GroupBox15
        '
        Me.GroupBox15.Controls.Add(Me.Label68)
        Me.GroupBox15.Controls.Add(Me.Settings_BZERO_TB)
        Me.GroupBox15.Controls.Add(Me.Label66)
        Me.GroupBox15.Controls.Add(Me.Settings_BAYERPAT_TB)
        Me.GroupBox15.Controls.Add(Me.Label65)
        Me.GroupBox15.Controls.Add(Me.Settings_FILTER_TB)
        Me.GroupBox15.Controls.Add(Me.Label23)
        Me.GroupBox15.Controls.Add(Me.Settings_Blind_ASTAP_ImageHeight_TB)
        Me.GroupBox15.Controls.Add(Me.Settings_ASTAP_ImageHeight_Lbl)
        Me.GroupBox15.Controls.Add(Me.Label1)
        Me.GroupBox15.Controls.Add(Me.Label37)
        Me.GroupBox15.Controls.Add(Me.Settings_EGAIN_TB)
        Me.GroupBox15.Controls.Add(Me.Label36)
        Me.GroupBox15.Controls.Add(Me.Settings_BSCALE_TB)
        Me.GroupBox15.Controls.Add(Me.Label6)
        Me.GroupBox15.Controls.Add(Me.Settings_ArcSecPerPixel_TB)
        Me.GroupBox15.Location = New System.Drawing.Point(243, 10)
        Me.GroupBox15.Name = "GroupBox15"
        Me.GroupBox15.Size = New System.Drawing.Size(226, 229)
        Me.GroupBox15.TabIndex = 8
        Me.GroupBox15.TabStop = False
        Me.GroupBox15.Text = "Other FITS keywords"
        '
        'Label68
        '
        Me.Label68.AutoSize = True
        Me.Label68.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label68.Location = New System.Drawing.Point(12, 100)
        Me.Label68.Name = "Label68"
        Me.Label68.Size = New System.Drawing.Size(47, 13)
        Me.Label68.TabIndex = 63
        Me.Label68.Text = "BZERO:"
        '
        'Settings_BZERO_TB
        '
        Me.Settings_BZERO_TB.Location = New System.Drawing.Point(100, 97)
        Me.Settings_BZERO_TB.Name = "Settings_BZERO_TB"
        Me.Settings_BZERO_TB.Size = New System.Drawing.Size(41, 20)
        Me.Settings_BZERO_TB.TabIndex = 64
        Me.Settings_BZERO_TB.Text = "0"
        '
        'Label66
        '
        Me.Label66.AutoSize = True
        Me.Label66.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label66.Location = New System.Drawing.Point(12, 180)
        Me.Label66.Name = "Label66"
        Me.Label66.Size = New System.Drawing.Size(67, 13)
        Me.Label66.TabIndex = 61
        Me.Label66.Text = "BAYERPAT:"
        '
        'Settings_BAYERPAT_TB
        '
        Me.Settings_BAYERPAT_TB.Location = New System.Drawing.Point(100, 177)
        Me.Settings_BAYERPAT_TB.Name = "Settings_BAYERPAT_TB"
        Me.Settings_BAYERPAT_TB.Size = New System.Drawing.Size(41, 20)
        Me.Settings_BAYERPAT_TB.TabIndex = 62
        '
        'Label65
        '
        Me.Label65.AutoSize = True
        Me.Label65.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label65.Location = New System.Drawing.Point(12, 152)
        Me.Label65.Name = "Label65"
        Me.Label65.Size = New System.Drawing.Size(47, 13)
        Me.Label65.TabIndex = 59
        Me.Label65.Text = "FILTER:"
        '
        'Settings_FILTER_TB
        '
        Me.Settings_FILTER_TB.Location = New System.Drawing.Point(100, 149)
        Me.Settings_FILTER_TB.Name = "Settings_FILTER_TB"
        Me.Settings_FILTER_TB.Size = New System.Drawing.Size(41, 20)
        Me.Settings_FILTER_TB.TabIndex = 60
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.Location = New System.Drawing.Point(147, 48)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(77, 12)
        Me.Label23.TabIndex = 58
        Me.Label23.Text = "(arcmin - ASTAP)"
        '
        'Settings_Blind_ASTAP_ImageHeight_TB
        '
        Me.Settings_Blind_ASTAP_ImageHeight_TB.Location = New System.Drawing.Point(100, 45)
        Me.Settings_Blind_ASTAP_ImageHeight_TB.Name = "Settings_Blind_ASTAP_ImageHeight_TB"
        Me.Settings_Blind_ASTAP_ImageHeight_TB.Size = New System.Drawing.Size(41, 20)
        Me.Settings_Blind_ASTAP_ImageHeight_TB.TabIndex = 56
        Me.Settings_Blind_ASTAP_ImageHeight_TB.Text = "35"
        '
        'Settings_ASTAP_ImageHeight_Lbl
        '
        Me.Settings_ASTAP_ImageHeight_Lbl.AutoSize = True
        Me.Settings_ASTAP_ImageHeight_Lbl.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Settings_ASTAP_ImageHeight_Lbl.Location = New System.Drawing.Point(12, 48)
        Me.Settings_ASTAP_ImageHeight_Lbl.Name = "Settings_ASTAP_ImageHeight_Lbl"
        Me.Settings_ASTAP_ImageHeight_Lbl.Size = New System.Drawing.Size(71, 13)
        Me.Settings_ASTAP_ImageHeight_Lbl.TabIndex = 57
        Me.Settings_ASTAP_ImageHeight_Lbl.Text = "Image height:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(148, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(61, 12)
        Me.Label1.TabIndex = 55
        Me.Label1.Text = "(arcsec/pixel)"
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label37.Location = New System.Drawing.Point(12, 126)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(43, 13)
        Me.Label37.TabIndex = 6
        Me.Label37.Text = "EGAIN:"
        '
        'Settings_EGAIN_TB
        '
        Me.Settings_EGAIN_TB.Location = New System.Drawing.Point(100, 123)
        Me.Settings_EGAIN_TB.Name = "Settings_EGAIN_TB"
        Me.Settings_EGAIN_TB.Size = New System.Drawing.Size(41, 20)
        Me.Settings_EGAIN_TB.TabIndex = 7
        Me.Settings_EGAIN_TB.Text = "0.6"
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label36.Location = New System.Drawing.Point(12, 74)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(51, 13)
        Me.Label36.TabIndex = 4
        Me.Label36.Text = "BSCALE:"
        '
        'Settings_BSCALE_TB
        '
        Me.Settings_BSCALE_TB.Location = New System.Drawing.Point(100, 71)
        Me.Settings_BSCALE_TB.Name = "Settings_BSCALE_TB"
        Me.Settings_BSCALE_TB.Size = New System.Drawing.Size(41, 20)
        Me.Settings_BSCALE_TB.TabIndex = 5
        Me.Settings_BSCALE_TB.Text = "1"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label6.Location = New System.Drawing.Point(12, 22)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(67, 13)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "Image scale:"
        '
        'Settings_ArcSecPerPixel_TB
        '
        Me.Settings_ArcSecPerPixel_TB.Location = New System.Drawing.Point(100, 19)
        Me.Settings_ArcSecPerPixel_TB.Name = "Settings_ArcSecPerPixel_TB"
        Me.Settings_ArcSecPerPixel_TB.Size = New System.Drawing.Size(41, 20)
        Me.Settings_ArcSecPerPixel_TB.TabIndex = 3
        Me.Settings_ArcSecPerPixel_TB.Text = "0.40"
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Location = New System.Drawing.Point(8, 223)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(0, 13)
        Me.Label33.TabIndex = 5
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.Settings_Notes_TB)
        Me.GroupBox6.Controls.Add(Me.Label69)
        Me.GroupBox6.Controls.Add(Me.Settings_FlipLongitudeSign)
        Me.GroupBox6.Controls.Add(Me.Settings_AAVSOobsCode_TB)
        Me.GroupBox6.Controls.Add(Me.Label20)
        Me.GroupBox6.Controls.Add(Me.Settings_ObserverName_TB)
        Me.GroupBox6.Controls.Add(Me.Label19)
        Me.GroupBox6.Controls.Add(Me.Label18)
        Me.GroupBox6.Controls.Add(Me.Label17)
        Me.GroupBox6.Controls.Add(Me.Label16)
        Me.GroupBox6.Controls.Add(Me.Label15)
        Me.GroupBox6.Controls.Add(Me.Settings_Elevation_TB)
        Me.GroupBox6.Controls.Add(Me.Settings_Longitude_TB)
        Me.GroupBox6.Controls.Add(Me.Label14)
        Me.GroupBox6.Controls.Add(Me.Settings_Latitude_TB)
        Me.GroupBox6.Controls.Add(Me.Label13)
        Me.GroupBox6.Location = New System.Drawing.Point(6, 10)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(231, 229)
        Me.GroupBox6.TabIndex = 4
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Observer"
        '
        'Settings_Notes_TB
        '
        Me.Settings_Notes_TB.Location = New System.Drawing.Point(55, 177)
        Me.Settings_Notes_TB.Name = "Settings_Notes_TB"
        Me.Settings_Notes_TB.Size = New System.Drawing.Size(165, 20)
        Me.Settings_Notes_TB.TabIndex = 56
        '
        'Label69
        '
        Me.Label69.AutoSize = True
        Me.Label69.Location = New System.Drawing.Point(11, 180)
        Me.Label69.Name = "Label69"
        Me.Label69.Size = New System.Drawing.Size(38, 13)
        Me.Label69.TabIndex = 55
        Me.Label69.Text = "Notes:"
        '
        'Settings_FlipLongitudeSign
        '
        Me.Settings_FlipLongitudeSign.AutoSize = True
        Me.Settings_FlipLongitudeSign.Location = New System.Drawing.Point(12, 153)
        Me.Settings_FlipLongitudeSign.Name = "Settings_FlipLongitudeSign"
        Me.Settings_FlipLongitudeSign.Size = New System.Drawing.Size(196, 17)
        Me.Settings_FlipLongitudeSign.TabIndex = 54
        Me.Settings_FlipLongitudeSign.Text = "Flip Longitude sign (East becomes -)"
        Me.Settings_FlipLongitudeSign.UseVisualStyleBackColor = True
        '
        'Settings_AAVSOobsCode_TB
        '
        Me.Settings_AAVSOobsCode_TB.Location = New System.Drawing.Point(110, 45)
        Me.Settings_AAVSOobsCode_TB.Name = "Settings_AAVSOobsCode_TB"
        Me.Settings_AAVSOobsCode_TB.Size = New System.Drawing.Size(47, 20)
        Me.Settings_AAVSOobsCode_TB.TabIndex = 53
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(9, 48)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(90, 13)
        Me.Label20.TabIndex = 52
        Me.Label20.Text = "AAVSO obscode:"
        '
        'Settings_ObserverName_TB
        '
        Me.Settings_ObserverName_TB.Location = New System.Drawing.Point(71, 19)
        Me.Settings_ObserverName_TB.Name = "Settings_ObserverName_TB"
        Me.Settings_ObserverName_TB.Size = New System.Drawing.Size(149, 20)
        Me.Settings_ObserverName_TB.TabIndex = 50
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label19.Location = New System.Drawing.Point(9, 22)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(53, 13)
        Me.Label19.TabIndex = 51
        Me.Label19.Text = "Observer:"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(158, 126)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(21, 13)
        Me.Label18.TabIndex = 49
        Me.Label18.Text = "(m)"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(190, 100)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(30, 13)
        Me.Label17.TabIndex = 48
        Me.Label17.Text = "(° ' "")"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(190, 74)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(30, 13)
        Me.Label16.TabIndex = 47
        Me.Label16.Text = "(° ' "")"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label15.Location = New System.Drawing.Point(9, 126)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(54, 13)
        Me.Label15.TabIndex = 9
        Me.Label15.Text = "Elevation:"
        '
        'Settings_Elevation_TB
        '
        Me.Settings_Elevation_TB.Location = New System.Drawing.Point(110, 123)
        Me.Settings_Elevation_TB.Name = "Settings_Elevation_TB"
        Me.Settings_Elevation_TB.Size = New System.Drawing.Size(42, 20)
        Me.Settings_Elevation_TB.TabIndex = 8
        Me.Settings_Elevation_TB.Text = "90"
        '
        'Settings_Longitude_TB
        '
        Me.Settings_Longitude_TB.Location = New System.Drawing.Point(110, 97)
        Me.Settings_Longitude_TB.Name = "Settings_Longitude_TB"
        Me.Settings_Longitude_TB.Size = New System.Drawing.Size(74, 20)
        Me.Settings_Longitude_TB.TabIndex = 7
        Me.Settings_Longitude_TB.Text = "5 06 00.1"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label14.Location = New System.Drawing.Point(9, 100)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(99, 13)
        Me.Label14.TabIndex = 6
        Me.Label14.Text = "Longitude (East: +):"
        '
        'Settings_Latitude_TB
        '
        Me.Settings_Latitude_TB.Location = New System.Drawing.Point(110, 71)
        Me.Settings_Latitude_TB.Name = "Settings_Latitude_TB"
        Me.Settings_Latitude_TB.Size = New System.Drawing.Size(74, 20)
        Me.Settings_Latitude_TB.TabIndex = 5
        Me.Settings_Latitude_TB.Text = "50 43 10.0"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label13.Location = New System.Drawing.Point(9, 74)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(95, 13)
        Me.Label13.TabIndex = 5
        Me.Label13.Text = "Latitude (North: +):"
        '
        'Catalogs_TP
        '
        Me.Catalogs_TP.Controls.Add(Me.GroupBox4)
        Me.Catalogs_TP.Controls.Add(Me.GroupBox3)
        Me.Catalogs_TP.Location = New System.Drawing.Point(4, 22)
        Me.Catalogs_TP.Name = "Catalogs_TP"
        Me.Catalogs_TP.Size = New System.Drawing.Size(924, 276)
        Me.Catalogs_TP.TabIndex = 3
        Me.Catalogs_TP.Text = "Catalogs"
        Me.Catalogs_TP.ToolTipText = "Catalogs settings"
        Me.Catalogs_TP.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Label28)
        Me.GroupBox4.Controls.Add(Me.Label5)
        Me.GroupBox4.Controls.Add(Me.Settings_UCAC4forSolver_RB)
        Me.GroupBox4.Location = New System.Drawing.Point(8, 164)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(467, 85)
        Me.GroupBox4.TabIndex = 56
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Astrometric catalog"
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label28.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label28.Location = New System.Drawing.Point(6, 61)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(381, 12)
        Me.Label28.TabIndex = 62
        Me.Label28.Text = "WCSAutoSolver uses Gaia DR3 catalog, whose folder location does not need to be pr" &
    "ovided"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label5.Location = New System.Drawing.Point(6, 44)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(376, 12)
        Me.Label5.TabIndex = 61
        Me.Label5.Text = "ASTAP Solver uses D50 (Gaia) catalog, whose folder location does not need to be p" &
    "rovided"
        '
        'Settings_UCAC4forSolver_RB
        '
        Me.Settings_UCAC4forSolver_RB.AutoSize = True
        Me.Settings_UCAC4forSolver_RB.Location = New System.Drawing.Point(6, 22)
        Me.Settings_UCAC4forSolver_RB.Name = "Settings_UCAC4forSolver_RB"
        Me.Settings_UCAC4forSolver_RB.Size = New System.Drawing.Size(191, 17)
        Me.Settings_UCAC4forSolver_RB.TabIndex = 55
        Me.Settings_UCAC4forSolver_RB.TabStop = True
        Me.Settings_UCAC4forSolver_RB.Text = "UCAC4. Folder location: see above"
        Me.Settings_UCAC4forSolver_RB.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Settings_APASSDR10Reference_RB)
        Me.GroupBox3.Controls.Add(Me.Label22)
        Me.GroupBox3.Controls.Add(Me.Settings_UCAC4ReferenceFolder_TB)
        Me.GroupBox3.Controls.Add(Me.Settings_ATLASReferenceFolder_Btn)
        Me.GroupBox3.Controls.Add(Me.Settings_ATLASReferenceFolder_TB)
        Me.GroupBox3.Controls.Add(Me.Settings_ATLASReference_RB)
        Me.GroupBox3.Controls.Add(Me.Settings_UCAC4Reference_RB)
        Me.GroupBox3.Controls.Add(Me.Settings_UCAC4ReferenceFolder_Btn)
        Me.GroupBox3.Location = New System.Drawing.Point(8, 14)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(467, 120)
        Me.GroupBox3.TabIndex = 55
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Photometric catalog"
        '
        'Settings_APASSDR10Reference_RB
        '
        Me.Settings_APASSDR10Reference_RB.AutoSize = True
        Me.Settings_APASSDR10Reference_RB.Location = New System.Drawing.Point(6, 72)
        Me.Settings_APASSDR10Reference_RB.Name = "Settings_APASSDR10Reference_RB"
        Me.Settings_APASSDR10Reference_RB.Size = New System.Drawing.Size(91, 17)
        Me.Settings_APASSDR10Reference_RB.TabIndex = 64
        Me.Settings_APASSDR10Reference_RB.TabStop = True
        Me.Settings_APASSDR10Reference_RB.Text = "APASS DR10"
        Me.Settings_APASSDR10Reference_RB.UseVisualStyleBackColor = True
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label22.Location = New System.Drawing.Point(6, 101)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(241, 12)
        Me.Label22.TabIndex = 63
        Me.Label22.Text = "UCAC4: uses APASS DR6 and 2MASS photometric data"
        '
        'Settings_UCAC4ReferenceFolder_TB
        '
        Me.Settings_UCAC4ReferenceFolder_TB.Location = New System.Drawing.Point(143, 20)
        Me.Settings_UCAC4ReferenceFolder_TB.Name = "Settings_UCAC4ReferenceFolder_TB"
        Me.Settings_UCAC4ReferenceFolder_TB.Size = New System.Drawing.Size(269, 20)
        Me.Settings_UCAC4ReferenceFolder_TB.TabIndex = 48
        '
        'Settings_ATLASReferenceFolder_Btn
        '
        Me.Settings_ATLASReferenceFolder_Btn.Enabled = False
        Me.Settings_ATLASReferenceFolder_Btn.Location = New System.Drawing.Point(418, 43)
        Me.Settings_ATLASReferenceFolder_Btn.Name = "Settings_ATLASReferenceFolder_Btn"
        Me.Settings_ATLASReferenceFolder_Btn.Size = New System.Drawing.Size(38, 25)
        Me.Settings_ATLASReferenceFolder_Btn.TabIndex = 54
        Me.Settings_ATLASReferenceFolder_Btn.Text = "..."
        Me.Settings_ATLASReferenceFolder_Btn.UseVisualStyleBackColor = True
        '
        'Settings_ATLASReferenceFolder_TB
        '
        Me.Settings_ATLASReferenceFolder_TB.Enabled = False
        Me.Settings_ATLASReferenceFolder_TB.Location = New System.Drawing.Point(143, 46)
        Me.Settings_ATLASReferenceFolder_TB.Name = "Settings_ATLASReferenceFolder_TB"
        Me.Settings_ATLASReferenceFolder_TB.Size = New System.Drawing.Size(269, 20)
        Me.Settings_ATLASReferenceFolder_TB.TabIndex = 53
        '
        'Settings_ATLASReference_RB
        '
        Me.Settings_ATLASReference_RB.AutoSize = True
        Me.Settings_ATLASReference_RB.Enabled = False
        Me.Settings_ATLASReference_RB.Location = New System.Drawing.Point(6, 47)
        Me.Settings_ATLASReference_RB.Name = "Settings_ATLASReference_RB"
        Me.Settings_ATLASReference_RB.Size = New System.Drawing.Size(137, 17)
        Me.Settings_ATLASReference_RB.TabIndex = 1
        Me.Settings_ATLASReference_RB.TabStop = True
        Me.Settings_ATLASReference_RB.Text = "ATLAS. Folder location:"
        Me.Settings_ATLASReference_RB.UseVisualStyleBackColor = True
        '
        'Settings_UCAC4Reference_RB
        '
        Me.Settings_UCAC4Reference_RB.AutoSize = True
        Me.Settings_UCAC4Reference_RB.Location = New System.Drawing.Point(6, 21)
        Me.Settings_UCAC4Reference_RB.Name = "Settings_UCAC4Reference_RB"
        Me.Settings_UCAC4Reference_RB.Size = New System.Drawing.Size(138, 17)
        Me.Settings_UCAC4Reference_RB.TabIndex = 0
        Me.Settings_UCAC4Reference_RB.TabStop = True
        Me.Settings_UCAC4Reference_RB.Text = "UCAC4. Folder location:"
        Me.Settings_UCAC4Reference_RB.UseVisualStyleBackColor = True
        '
        'Settings_UCAC4ReferenceFolder_Btn
        '
        Me.Settings_UCAC4ReferenceFolder_Btn.Location = New System.Drawing.Point(418, 17)
        Me.Settings_UCAC4ReferenceFolder_Btn.Name = "Settings_UCAC4ReferenceFolder_Btn"
        Me.Settings_UCAC4ReferenceFolder_Btn.Size = New System.Drawing.Size(38, 25)
        Me.Settings_UCAC4ReferenceFolder_Btn.TabIndex = 49
        Me.Settings_UCAC4ReferenceFolder_Btn.Text = "..."
        Me.Settings_UCAC4ReferenceFolder_Btn.UseVisualStyleBackColor = True
        '
        'Solver_TP
        '
        Me.Solver_TP.Controls.Add(Me.Settings_SkipSolving_CB)
        Me.Solver_TP.Controls.Add(Me.Settings_BlindSolving_GB)
        Me.Solver_TP.Controls.Add(Me.Version_Lbl)
        Me.Solver_TP.Controls.Add(Me.Label8)
        Me.Solver_TP.Controls.Add(Me.Settings_Solver_CB)
        Me.Solver_TP.Controls.Add(Me.Settings_SolveSettings_GB)
        Me.Solver_TP.Controls.Add(Me.Settings_ASTAPexe_TB)
        Me.Solver_TP.Controls.Add(Me.Settings_ASTAPFileSel_Btn)
        Me.Solver_TP.Controls.Add(Me.Settings_ASTAPExe_Lbl)
        Me.Solver_TP.Location = New System.Drawing.Point(4, 22)
        Me.Solver_TP.Name = "Solver_TP"
        Me.Solver_TP.Padding = New System.Windows.Forms.Padding(3)
        Me.Solver_TP.Size = New System.Drawing.Size(924, 276)
        Me.Solver_TP.TabIndex = 1
        Me.Solver_TP.Text = "Astrometric Solver"
        Me.Solver_TP.ToolTipText = "Astrometric Solver settings"
        Me.Solver_TP.UseVisualStyleBackColor = True
        '
        'Settings_SkipSolving_CB
        '
        Me.Settings_SkipSolving_CB.AutoSize = True
        Me.Settings_SkipSolving_CB.Checked = True
        Me.Settings_SkipSolving_CB.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Settings_SkipSolving_CB.Location = New System.Drawing.Point(12, 62)
        Me.Settings_SkipSolving_CB.Name = "Settings_SkipSolving_CB"
        Me.Settings_SkipSolving_CB.Size = New System.Drawing.Size(269, 17)
        Me.Settings_SkipSolving_CB.TabIndex = 76
        Me.Settings_SkipSolving_CB.Text = "Skip Image solving if solving info is present in image"
        Me.Settings_SkipSolving_CB.UseVisualStyleBackColor = True
        '
        'Settings_BlindSolving_GB
        '
        Me.Settings_BlindSolving_GB.Controls.Add(Me.Settings_NotSupported_Lbl)
        Me.Settings_BlindSolving_GB.Controls.Add(Me.Settings_Blind_AstrometryNet_GB)
        Me.Settings_BlindSolving_GB.Controls.Add(Me.Settings_Blind_ASTAP_GB)
        Me.Settings_BlindSolving_GB.Controls.Add(Me.Settings_Blind_PinPoint_GB)
        Me.Settings_BlindSolving_GB.Controls.Add(Me.Settings_EnableBlindSolving_CB)
        Me.Settings_BlindSolving_GB.Location = New System.Drawing.Point(280, 85)
        Me.Settings_BlindSolving_GB.Name = "Settings_BlindSolving_GB"
        Me.Settings_BlindSolving_GB.Size = New System.Drawing.Size(620, 185)
        Me.Settings_BlindSolving_GB.TabIndex = 47
        Me.Settings_BlindSolving_GB.TabStop = False
        Me.Settings_BlindSolving_GB.Text = "Blind solving"
        '
        'Settings_NotSupported_Lbl
        '
        Me.Settings_NotSupported_Lbl.AutoSize = True
        Me.Settings_NotSupported_Lbl.Location = New System.Drawing.Point(81, 29)
        Me.Settings_NotSupported_Lbl.Name = "Settings_NotSupported_Lbl"
        Me.Settings_NotSupported_Lbl.Size = New System.Drawing.Size(74, 13)
        Me.Settings_NotSupported_Lbl.TabIndex = 48
        Me.Settings_NotSupported_Lbl.Text = "Not supported"
        '
        'Settings_Blind_AstrometryNet_GB
        '
        Me.Settings_Blind_AstrometryNet_GB.Controls.Add(Me.Label70)
        Me.Settings_Blind_AstrometryNet_GB.Location = New System.Drawing.Point(212, 45)
        Me.Settings_Blind_AstrometryNet_GB.Name = "Settings_Blind_AstrometryNet_GB"
        Me.Settings_Blind_AstrometryNet_GB.Size = New System.Drawing.Size(180, 128)
        Me.Settings_Blind_AstrometryNet_GB.TabIndex = 50
        Me.Settings_Blind_AstrometryNet_GB.TabStop = False
        Me.Settings_Blind_AstrometryNet_GB.Text = "Astrometry.net"
        '
        'Label70
        '
        Me.Label70.AutoSize = True
        Me.Label70.Location = New System.Drawing.Point(18, 20)
        Me.Label70.Name = "Label70"
        Me.Label70.Size = New System.Drawing.Size(147, 13)
        Me.Label70.TabIndex = 52
        Me.Label70.Text = "No additional settings needed"
        '
        'Settings_Blind_ASTAP_GB
        '
        Me.Settings_Blind_ASTAP_GB.Controls.Add(Me.Settings_Blind_ASTAP_MaxSearchRadius_UD)
        Me.Settings_Blind_ASTAP_GB.Controls.Add(Me.Label21)
        Me.Settings_Blind_ASTAP_GB.Controls.Add(Me.Settings_Blind_ASTAP_Dec_TB)
        Me.Settings_Blind_ASTAP_GB.Controls.Add(Me.Label11)
        Me.Settings_Blind_ASTAP_GB.Controls.Add(Me.Settings_Blind_ASTAP_RA_TB)
        Me.Settings_Blind_ASTAP_GB.Controls.Add(Me.Label10)
        Me.Settings_Blind_ASTAP_GB.Location = New System.Drawing.Point(412, 45)
        Me.Settings_Blind_ASTAP_GB.Name = "Settings_Blind_ASTAP_GB"
        Me.Settings_Blind_ASTAP_GB.Size = New System.Drawing.Size(180, 128)
        Me.Settings_Blind_ASTAP_GB.TabIndex = 49
        Me.Settings_Blind_ASTAP_GB.TabStop = False
        Me.Settings_Blind_ASTAP_GB.Text = "ASTAP"
        '
        'Settings_Blind_ASTAP_MaxSearchRadius_UD
        '
        Me.Settings_Blind_ASTAP_MaxSearchRadius_UD.Location = New System.Drawing.Point(127, 71)
        Me.Settings_Blind_ASTAP_MaxSearchRadius_UD.Maximum = New Decimal(New Integer() {180, 0, 0, 0})
        Me.Settings_Blind_ASTAP_MaxSearchRadius_UD.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.Settings_Blind_ASTAP_MaxSearchRadius_UD.Name = "Settings_Blind_ASTAP_MaxSearchRadius_UD"
        Me.Settings_Blind_ASTAP_MaxSearchRadius_UD.Size = New System.Drawing.Size(46, 20)
        Me.Settings_Blind_ASTAP_MaxSearchRadius_UD.TabIndex = 25
        Me.Settings_Blind_ASTAP_MaxSearchRadius_UD.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(6, 74)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(112, 13)
        Me.Label21.TabIndex = 24
        Me.Label21.Text = "Max. search radius (°):"
        '
        'Settings_Blind_ASTAP_Dec_TB
        '
        Me.Settings_Blind_ASTAP_Dec_TB.Location = New System.Drawing.Point(105, 45)
        Me.Settings_Blind_ASTAP_Dec_TB.Name = "Settings_Blind_ASTAP_Dec_TB"
        Me.Settings_Blind_ASTAP_Dec_TB.Size = New System.Drawing.Size(68, 20)
        Me.Settings_Blind_ASTAP_Dec_TB.TabIndex = 19
        Me.Settings_Blind_ASTAP_Dec_TB.Text = "00° 00' 00"""
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(6, 48)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(95, 13)
        Me.Label11.TabIndex = 20
        Me.Label11.Text = "Approx. Dec (° ' ""):"
        '
        'Settings_Blind_ASTAP_RA_TB
        '
        Me.Settings_Blind_ASTAP_RA_TB.Location = New System.Drawing.Point(105, 20)
        Me.Settings_Blind_ASTAP_RA_TB.Name = "Settings_Blind_ASTAP_RA_TB"
        Me.Settings_Blind_ASTAP_RA_TB.Size = New System.Drawing.Size(68, 20)
        Me.Settings_Blind_ASTAP_RA_TB.TabIndex = 18
        Me.Settings_Blind_ASTAP_RA_TB.Text = "00h 00m 00s"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(6, 23)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(98, 13)
        Me.Label10.TabIndex = 18
        Me.Label10.Text = "Approx. RA (h m s):"
        '
        'Settings_Blind_PinPoint_GB
        '
        Me.Settings_Blind_PinPoint_GB.Controls.Add(Me.Label12)
        Me.Settings_Blind_PinPoint_GB.Location = New System.Drawing.Point(6, 45)
        Me.Settings_Blind_PinPoint_GB.Name = "Settings_Blind_PinPoint_GB"
        Me.Settings_Blind_PinPoint_GB.Size = New System.Drawing.Size(180, 128)
        Me.Settings_Blind_PinPoint_GB.TabIndex = 48
        Me.Settings_Blind_PinPoint_GB.TabStop = False
        Me.Settings_Blind_PinPoint_GB.Text = "PinPoint"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(14, 20)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(147, 13)
        Me.Label12.TabIndex = 51
        Me.Label12.Text = "No additional settings needed"
        '
        'Settings_EnableBlindSolving_CB
        '
        Me.Settings_EnableBlindSolving_CB.AutoSize = True
        Me.Settings_EnableBlindSolving_CB.Checked = True
        Me.Settings_EnableBlindSolving_CB.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Settings_EnableBlindSolving_CB.Location = New System.Drawing.Point(6, 22)
        Me.Settings_EnableBlindSolving_CB.Name = "Settings_EnableBlindSolving_CB"
        Me.Settings_EnableBlindSolving_CB.Size = New System.Drawing.Size(59, 17)
        Me.Settings_EnableBlindSolving_CB.TabIndex = 18
        Me.Settings_EnableBlindSolving_CB.Text = "Enable"
        Me.Settings_EnableBlindSolving_CB.UseVisualStyleBackColor = True
        '
        'Version_Lbl
        '
        Me.Version_Lbl.AutoSize = True
        Me.Version_Lbl.Location = New System.Drawing.Point(237, 13)
        Me.Version_Lbl.Name = "Version_Lbl"
        Me.Version_Lbl.Size = New System.Drawing.Size(48, 13)
        Me.Version_Lbl.TabIndex = 16
        Me.Version_Lbl.Text = "Version: "
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(9, 13)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(83, 13)
        Me.Label8.TabIndex = 46
        Me.Label8.Text = "Selected solver:"
        '
        'Settings_Solver_CB
        '
        Me.Settings_Solver_CB.FormattingEnabled = True
        Me.Settings_Solver_CB.Items.AddRange(New Object() {"ASTAP", "PinPoint 32-bit", "PinPoint 64-bit", "WCSAutoSolver", "PlateSolve3", "Astrometry.net"})
        Me.Settings_Solver_CB.Location = New System.Drawing.Point(96, 9)
        Me.Settings_Solver_CB.Name = "Settings_Solver_CB"
        Me.Settings_Solver_CB.Size = New System.Drawing.Size(135, 21)
        Me.Settings_Solver_CB.TabIndex = 45
        Me.Settings_Solver_CB.Text = "ASTAP"
        '
        'Settings_SolveSettings_GB
        '
        Me.Settings_SolveSettings_GB.Controls.Add(Me.Settings_CatalogMaxMag)
        Me.Settings_SolveSettings_GB.Controls.Add(Me.Settings_CatalogMaxMag_Lbl)
        Me.Settings_SolveSettings_GB.Controls.Add(Me.Settings_SNR_TB)
        Me.Settings_SolveSettings_GB.Controls.Add(Me.Settings_MinSNR_Lbl)
        Me.Settings_SolveSettings_GB.Controls.Add(Me.Settings_MaxSolveTime2_Lbl)
        Me.Settings_SolveSettings_GB.Controls.Add(Me.Settings_SolveTime_TB)
        Me.Settings_SolveSettings_GB.Controls.Add(Me.Settings_MaxNbrStars_TB)
        Me.Settings_SolveSettings_GB.Controls.Add(Me.Settings_MaxSolveTime1_Lbl)
        Me.Settings_SolveSettings_GB.Controls.Add(Me.Settings_MaxNbrStars_Lbl)
        Me.Settings_SolveSettings_GB.Controls.Add(Me.Label9)
        Me.Settings_SolveSettings_GB.Controls.Add(Me.Settings_PhotoRTdecides_CB)
        Me.Settings_SolveSettings_GB.Controls.Add(Me.Settings_SearchRadius2_Lbl)
        Me.Settings_SolveSettings_GB.Controls.Add(Me.Settings_SearchRadius_UD)
        Me.Settings_SolveSettings_GB.Controls.Add(Me.Settings_SearchRadius1_Lbl)
        Me.Settings_SolveSettings_GB.Location = New System.Drawing.Point(9, 85)
        Me.Settings_SolveSettings_GB.Name = "Settings_SolveSettings_GB"
        Me.Settings_SolveSettings_GB.Size = New System.Drawing.Size(259, 185)
        Me.Settings_SolveSettings_GB.TabIndex = 9
        Me.Settings_SolveSettings_GB.TabStop = False
        Me.Settings_SolveSettings_GB.Text = "Solver settings"
        '
        'Settings_CatalogMaxMag
        '
        Me.Settings_CatalogMaxMag.Location = New System.Drawing.Point(185, 159)
        Me.Settings_CatalogMaxMag.Name = "Settings_CatalogMaxMag"
        Me.Settings_CatalogMaxMag.Size = New System.Drawing.Size(39, 20)
        Me.Settings_CatalogMaxMag.TabIndex = 16
        '
        'Settings_CatalogMaxMag_Lbl
        '
        Me.Settings_CatalogMaxMag_Lbl.AutoSize = True
        Me.Settings_CatalogMaxMag_Lbl.Location = New System.Drawing.Point(9, 160)
        Me.Settings_CatalogMaxMag_Lbl.Name = "Settings_CatalogMaxMag_Lbl"
        Me.Settings_CatalogMaxMag_Lbl.Size = New System.Drawing.Size(149, 13)
        Me.Settings_CatalogMaxMag_Lbl.TabIndex = 17
        Me.Settings_CatalogMaxMag_Lbl.Text = "Photometric catalog max mag:"
        '
        'Settings_SNR_TB
        '
        Me.Settings_SNR_TB.Location = New System.Drawing.Point(184, 131)
        Me.Settings_SNR_TB.Name = "Settings_SNR_TB"
        Me.Settings_SNR_TB.Size = New System.Drawing.Size(39, 20)
        Me.Settings_SNR_TB.TabIndex = 14
        '
        'Settings_MinSNR_Lbl
        '
        Me.Settings_MinSNR_Lbl.AutoSize = True
        Me.Settings_MinSNR_Lbl.Location = New System.Drawing.Point(9, 133)
        Me.Settings_MinSNR_Lbl.Name = "Settings_MinSNR_Lbl"
        Me.Settings_MinSNR_Lbl.Size = New System.Drawing.Size(161, 13)
        Me.Settings_MinSNR_Lbl.TabIndex = 15
        Me.Settings_MinSNR_Lbl.Text = "Minimum SNR for star extraction:"
        '
        'Settings_MaxSolveTime2_Lbl
        '
        Me.Settings_MaxSolveTime2_Lbl.AutoSize = True
        Me.Settings_MaxSolveTime2_Lbl.Location = New System.Drawing.Point(135, 82)
        Me.Settings_MaxSolveTime2_Lbl.Name = "Settings_MaxSolveTime2_Lbl"
        Me.Settings_MaxSolveTime2_Lbl.Size = New System.Drawing.Size(24, 13)
        Me.Settings_MaxSolveTime2_Lbl.TabIndex = 13
        Me.Settings_MaxSolveTime2_Lbl.Text = "sec"
        '
        'Settings_SolveTime_TB
        '
        Me.Settings_SolveTime_TB.Location = New System.Drawing.Point(91, 79)
        Me.Settings_SolveTime_TB.Name = "Settings_SolveTime_TB"
        Me.Settings_SolveTime_TB.Size = New System.Drawing.Size(40, 20)
        Me.Settings_SolveTime_TB.TabIndex = 12
        '
        'Settings_MaxNbrStars_TB
        '
        Me.Settings_MaxNbrStars_TB.Location = New System.Drawing.Point(184, 103)
        Me.Settings_MaxNbrStars_TB.Name = "Settings_MaxNbrStars_TB"
        Me.Settings_MaxNbrStars_TB.Size = New System.Drawing.Size(39, 20)
        Me.Settings_MaxNbrStars_TB.TabIndex = 10
        '
        'Settings_MaxSolveTime1_Lbl
        '
        Me.Settings_MaxSolveTime1_Lbl.AutoSize = True
        Me.Settings_MaxSolveTime1_Lbl.Location = New System.Drawing.Point(9, 82)
        Me.Settings_MaxSolveTime1_Lbl.Name = "Settings_MaxSolveTime1_Lbl"
        Me.Settings_MaxSolveTime1_Lbl.Size = New System.Drawing.Size(80, 13)
        Me.Settings_MaxSolveTime1_Lbl.TabIndex = 11
        Me.Settings_MaxSolveTime1_Lbl.Text = "Max solve time:"
        '
        'Settings_MaxNbrStars_Lbl
        '
        Me.Settings_MaxNbrStars_Lbl.AutoSize = True
        Me.Settings_MaxNbrStars_Lbl.Location = New System.Drawing.Point(9, 105)
        Me.Settings_MaxNbrStars_Lbl.Name = "Settings_MaxNbrStars_Lbl"
        Me.Settings_MaxNbrStars_Lbl.Size = New System.Drawing.Size(162, 13)
        Me.Settings_MaxNbrStars_Lbl.TabIndex = 10
        Me.Settings_MaxNbrStars_Lbl.Text = "Max nbr of stars used for solving:"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(118, 36)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(35, 13)
        Me.Label9.TabIndex = 9
        Me.Label9.Text = "- OR -"
        '
        'Settings_PhotoRTdecides_CB
        '
        Me.Settings_PhotoRTdecides_CB.AutoSize = True
        Me.Settings_PhotoRTdecides_CB.Checked = True
        Me.Settings_PhotoRTdecides_CB.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Settings_PhotoRTdecides_CB.Location = New System.Drawing.Point(78, 15)
        Me.Settings_PhotoRTdecides_CB.Name = "Settings_PhotoRTdecides_CB"
        Me.Settings_PhotoRTdecides_CB.Size = New System.Drawing.Size(124, 17)
        Me.Settings_PhotoRTdecides_CB.TabIndex = 8
        Me.Settings_PhotoRTdecides_CB.Text = "Let Phoranso decide"
        Me.Settings_PhotoRTdecides_CB.UseVisualStyleBackColor = True
        '
        'Settings_SearchRadius2_Lbl
        '
        Me.Settings_SearchRadius2_Lbl.AutoSize = True
        Me.Settings_SearchRadius2_Lbl.Location = New System.Drawing.Point(137, 55)
        Me.Settings_SearchRadius2_Lbl.Name = "Settings_SearchRadius2_Lbl"
        Me.Settings_SearchRadius2_Lbl.Size = New System.Drawing.Size(45, 13)
        Me.Settings_SearchRadius2_Lbl.TabIndex = 7
        Me.Settings_SearchRadius2_Lbl.Text = "degrees"
        '
        'Settings_SearchRadius_UD
        '
        Me.Settings_SearchRadius_UD.DecimalPlaces = 1
        Me.Settings_SearchRadius_UD.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.Settings_SearchRadius_UD.Location = New System.Drawing.Point(85, 53)
        Me.Settings_SearchRadius_UD.Maximum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.Settings_SearchRadius_UD.Minimum = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.Settings_SearchRadius_UD.Name = "Settings_SearchRadius_UD"
        Me.Settings_SearchRadius_UD.Size = New System.Drawing.Size(46, 20)
        Me.Settings_SearchRadius_UD.TabIndex = 6
        Me.Settings_SearchRadius_UD.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'Settings_SearchRadius1_Lbl
        '
        Me.Settings_SearchRadius1_Lbl.AutoSize = True
        Me.Settings_SearchRadius1_Lbl.Location = New System.Drawing.Point(9, 55)
        Me.Settings_SearchRadius1_Lbl.Name = "Settings_SearchRadius1_Lbl"
        Me.Settings_SearchRadius1_Lbl.Size = New System.Drawing.Size(75, 13)
        Me.Settings_SearchRadius1_Lbl.TabIndex = 5
        Me.Settings_SearchRadius1_Lbl.Text = "Search radius:"
        '
        'Settings_ASTAPexe_TB
        '
        Me.Settings_ASTAPexe_TB.Location = New System.Drawing.Point(76, 36)
        Me.Settings_ASTAPexe_TB.Name = "Settings_ASTAPexe_TB"
        Me.Settings_ASTAPexe_TB.ReadOnly = True
        Me.Settings_ASTAPexe_TB.Size = New System.Drawing.Size(192, 20)
        Me.Settings_ASTAPexe_TB.TabIndex = 3
        '
        'Settings_ASTAPFileSel_Btn
        '
        Me.Settings_ASTAPFileSel_Btn.Location = New System.Drawing.Point(277, 34)
        Me.Settings_ASTAPFileSel_Btn.Name = "Settings_ASTAPFileSel_Btn"
        Me.Settings_ASTAPFileSel_Btn.Size = New System.Drawing.Size(38, 22)
        Me.Settings_ASTAPFileSel_Btn.TabIndex = 4
        Me.Settings_ASTAPFileSel_Btn.Text = "..."
        Me.Settings_ASTAPFileSel_Btn.UseVisualStyleBackColor = True
        '
        'Settings_ASTAPExe_Lbl
        '
        Me.Settings_ASTAPExe_Lbl.AutoSize = True
        Me.Settings_ASTAPExe_Lbl.Location = New System.Drawing.Point(9, 39)
        Me.Settings_ASTAPExe_Lbl.Name = "Settings_ASTAPExe_Lbl"
        Me.Settings_ASTAPExe_Lbl.Size = New System.Drawing.Size(61, 13)
        Me.Settings_ASTAPExe_Lbl.TabIndex = 2
        Me.Settings_ASTAPExe_Lbl.Text = "Install path:"
        '
        'Transformation_TP
        '
        Me.Transformation_TP.Controls.Add(Me.GroupBox5)
        Me.Transformation_TP.Controls.Add(Me.Settings_TransCoeff_GB)
        Me.Transformation_TP.Location = New System.Drawing.Point(4, 22)
        Me.Transformation_TP.Name = "Transformation_TP"
        Me.Transformation_TP.Size = New System.Drawing.Size(924, 276)
        Me.Transformation_TP.TabIndex = 5
        Me.Transformation_TP.Text = "Correction Coefficients"
        Me.Transformation_TP.UseVisualStyleBackColor = True
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.Settings_EC_Clear_Btn)
        Me.GroupBox5.Controls.Add(Me.GroupBox8)
        Me.GroupBox5.Controls.Add(Me.GroupBox7)
        Me.GroupBox5.Location = New System.Drawing.Point(5, 8)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(200, 226)
        Me.GroupBox5.TabIndex = 69
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Extinction coefficients"
        '
        'Settings_EC_Clear_Btn
        '
        Me.Settings_EC_Clear_Btn.Location = New System.Drawing.Point(78, 189)
        Me.Settings_EC_Clear_Btn.Name = "Settings_EC_Clear_Btn"
        Me.Settings_EC_Clear_Btn.Size = New System.Drawing.Size(46, 23)
        Me.Settings_EC_Clear_Btn.TabIndex = 14
        Me.Settings_EC_Clear_Btn.Text = "Clear"
        Me.Settings_EC_Clear_Btn.UseVisualStyleBackColor = True
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.EC_SO_I_TB)
        Me.GroupBox8.Controls.Add(Me.Label43)
        Me.GroupBox8.Controls.Add(Me.EC_SO_R_TB)
        Me.GroupBox8.Controls.Add(Me.Label50)
        Me.GroupBox8.Controls.Add(Me.EC_SO_V_TB)
        Me.GroupBox8.Controls.Add(Me.Label56)
        Me.GroupBox8.Controls.Add(Me.EC_SO_B_TB)
        Me.GroupBox8.Controls.Add(Me.Label57)
        Me.GroupBox8.Controls.Add(Me.EC_SO_U_TB)
        Me.GroupBox8.Controls.Add(Me.Label58)
        Me.GroupBox8.Location = New System.Drawing.Point(104, 19)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(91, 159)
        Me.GroupBox8.TabIndex = 64
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "Second order"
        '
        'EC_SO_I_TB
        '
        Me.EC_SO_I_TB.Location = New System.Drawing.Point(44, 119)
        Me.EC_SO_I_TB.Name = "EC_SO_I_TB"
        Me.EC_SO_I_TB.Size = New System.Drawing.Size(40, 20)
        Me.EC_SO_I_TB.TabIndex = 63
        '
        'Label43
        '
        Me.Label43.AutoSize = True
        Me.Label43.Location = New System.Drawing.Point(7, 122)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(30, 13)
        Me.Label43.TabIndex = 62
        Me.Label43.Text = "k""_I:"
        '
        'EC_SO_R_TB
        '
        Me.EC_SO_R_TB.Location = New System.Drawing.Point(44, 95)
        Me.EC_SO_R_TB.Name = "EC_SO_R_TB"
        Me.EC_SO_R_TB.Size = New System.Drawing.Size(40, 20)
        Me.EC_SO_R_TB.TabIndex = 61
        '
        'Label50
        '
        Me.Label50.AutoSize = True
        Me.Label50.Location = New System.Drawing.Point(7, 98)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(35, 13)
        Me.Label50.TabIndex = 60
        Me.Label50.Text = "k""_R:"
        '
        'EC_SO_V_TB
        '
        Me.EC_SO_V_TB.Location = New System.Drawing.Point(44, 71)
        Me.EC_SO_V_TB.Name = "EC_SO_V_TB"
        Me.EC_SO_V_TB.Size = New System.Drawing.Size(40, 20)
        Me.EC_SO_V_TB.TabIndex = 59
        '
        'Label56
        '
        Me.Label56.AutoSize = True
        Me.Label56.Location = New System.Drawing.Point(7, 74)
        Me.Label56.Name = "Label56"
        Me.Label56.Size = New System.Drawing.Size(34, 13)
        Me.Label56.TabIndex = 58
        Me.Label56.Text = "k""_V:"
        '
        'EC_SO_B_TB
        '
        Me.EC_SO_B_TB.Location = New System.Drawing.Point(44, 47)
        Me.EC_SO_B_TB.Name = "EC_SO_B_TB"
        Me.EC_SO_B_TB.Size = New System.Drawing.Size(40, 20)
        Me.EC_SO_B_TB.TabIndex = 57
        '
        'Label57
        '
        Me.Label57.AutoSize = True
        Me.Label57.Location = New System.Drawing.Point(7, 50)
        Me.Label57.Name = "Label57"
        Me.Label57.Size = New System.Drawing.Size(34, 13)
        Me.Label57.TabIndex = 56
        Me.Label57.Text = "k""_B:"
        '
        'EC_SO_U_TB
        '
        Me.EC_SO_U_TB.Location = New System.Drawing.Point(44, 23)
        Me.EC_SO_U_TB.Name = "EC_SO_U_TB"
        Me.EC_SO_U_TB.Size = New System.Drawing.Size(40, 20)
        Me.EC_SO_U_TB.TabIndex = 55
        '
        'Label58
        '
        Me.Label58.AutoSize = True
        Me.Label58.Location = New System.Drawing.Point(7, 26)
        Me.Label58.Name = "Label58"
        Me.Label58.Size = New System.Drawing.Size(35, 13)
        Me.Label58.TabIndex = 54
        Me.Label58.Text = "k""_U:"
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.EC_FO_I_TB)
        Me.GroupBox7.Controls.Add(Me.Label51)
        Me.GroupBox7.Controls.Add(Me.EC_FO_R_TB)
        Me.GroupBox7.Controls.Add(Me.Label52)
        Me.GroupBox7.Controls.Add(Me.EC_FO_V_TB)
        Me.GroupBox7.Controls.Add(Me.Label53)
        Me.GroupBox7.Controls.Add(Me.EC_FO_B_TB)
        Me.GroupBox7.Controls.Add(Me.Label54)
        Me.GroupBox7.Controls.Add(Me.EC_FO_U_TB)
        Me.GroupBox7.Controls.Add(Me.Label55)
        Me.GroupBox7.Location = New System.Drawing.Point(7, 19)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(91, 159)
        Me.GroupBox7.TabIndex = 11
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "First order"
        '
        'EC_FO_I_TB
        '
        Me.EC_FO_I_TB.Location = New System.Drawing.Point(41, 119)
        Me.EC_FO_I_TB.Name = "EC_FO_I_TB"
        Me.EC_FO_I_TB.Size = New System.Drawing.Size(40, 20)
        Me.EC_FO_I_TB.TabIndex = 63
        '
        'Label51
        '
        Me.Label51.AutoSize = True
        Me.Label51.Location = New System.Drawing.Point(6, 122)
        Me.Label51.Name = "Label51"
        Me.Label51.Size = New System.Drawing.Size(27, 13)
        Me.Label51.TabIndex = 62
        Me.Label51.Text = "k'_I:"
        '
        'EC_FO_R_TB
        '
        Me.EC_FO_R_TB.Location = New System.Drawing.Point(41, 95)
        Me.EC_FO_R_TB.Name = "EC_FO_R_TB"
        Me.EC_FO_R_TB.Size = New System.Drawing.Size(40, 20)
        Me.EC_FO_R_TB.TabIndex = 61
        '
        'Label52
        '
        Me.Label52.AutoSize = True
        Me.Label52.Location = New System.Drawing.Point(6, 98)
        Me.Label52.Name = "Label52"
        Me.Label52.Size = New System.Drawing.Size(32, 13)
        Me.Label52.TabIndex = 60
        Me.Label52.Text = "k'_R:"
        '
        'EC_FO_V_TB
        '
        Me.EC_FO_V_TB.Location = New System.Drawing.Point(41, 71)
        Me.EC_FO_V_TB.Name = "EC_FO_V_TB"
        Me.EC_FO_V_TB.Size = New System.Drawing.Size(40, 20)
        Me.EC_FO_V_TB.TabIndex = 59
        '
        'Label53
        '
        Me.Label53.AutoSize = True
        Me.Label53.Location = New System.Drawing.Point(6, 74)
        Me.Label53.Name = "Label53"
        Me.Label53.Size = New System.Drawing.Size(31, 13)
        Me.Label53.TabIndex = 58
        Me.Label53.Text = "k'_V:"
        '
        'EC_FO_B_TB
        '
        Me.EC_FO_B_TB.Location = New System.Drawing.Point(41, 47)
        Me.EC_FO_B_TB.Name = "EC_FO_B_TB"
        Me.EC_FO_B_TB.Size = New System.Drawing.Size(40, 20)
        Me.EC_FO_B_TB.TabIndex = 57
        '
        'Label54
        '
        Me.Label54.AutoSize = True
        Me.Label54.Location = New System.Drawing.Point(6, 50)
        Me.Label54.Name = "Label54"
        Me.Label54.Size = New System.Drawing.Size(31, 13)
        Me.Label54.TabIndex = 56
        Me.Label54.Text = "k'_B:"
        '
        'EC_FO_U_TB
        '
        Me.EC_FO_U_TB.Location = New System.Drawing.Point(41, 23)
        Me.EC_FO_U_TB.Name = "EC_FO_U_TB"
        Me.EC_FO_U_TB.Size = New System.Drawing.Size(40, 20)
        Me.EC_FO_U_TB.TabIndex = 55
        '
        'Label55
        '
        Me.Label55.AutoSize = True
        Me.Label55.Location = New System.Drawing.Point(6, 26)
        Me.Label55.Name = "Label55"
        Me.Label55.Size = New System.Drawing.Size(32, 13)
        Me.Label55.TabIndex = 54
        Me.Label55.Text = "k'_U:"
        '
        'Settings_TransCoeff_GB
        '
        Me.Settings_TransCoeff_GB.Controls.Add(Me.Settings_ColorIndexCoef_GB)
        Me.Settings_TransCoeff_GB.Controls.Add(Me.Settings_MagCoef_GB)
        Me.Settings_TransCoeff_GB.Controls.Add(Me.Settings_TC_Clear_Btn)
        Me.Settings_TransCoeff_GB.Controls.Add(Me.Settings_TC_ImportTG_Btn)
        Me.Settings_TransCoeff_GB.Location = New System.Drawing.Point(209, 8)
        Me.Settings_TransCoeff_GB.MaximumSize = New System.Drawing.Size(450, 256)
        Me.Settings_TransCoeff_GB.MinimumSize = New System.Drawing.Size(374, 256)
        Me.Settings_TransCoeff_GB.Name = "Settings_TransCoeff_GB"
        Me.Settings_TransCoeff_GB.Size = New System.Drawing.Size(437, 256)
        Me.Settings_TransCoeff_GB.TabIndex = 68
        Me.Settings_TransCoeff_GB.TabStop = False
        Me.Settings_TransCoeff_GB.Text = "Transformation coefficients"
        '
        'Settings_ColorIndexCoef_GB
        '
        Me.Settings_ColorIndexCoef_GB.Controls.Add(Me.TC_Tui_TB)
        Me.Settings_ColorIndexCoef_GB.Controls.Add(Me.Label59)
        Me.Settings_ColorIndexCoef_GB.Controls.Add(Me.TC_Tur_TB)
        Me.Settings_ColorIndexCoef_GB.Controls.Add(Me.Label60)
        Me.Settings_ColorIndexCoef_GB.Controls.Add(Me.TC_Tuv_TB)
        Me.Settings_ColorIndexCoef_GB.Controls.Add(Me.Label61)
        Me.Settings_ColorIndexCoef_GB.Controls.Add(Me.TC_Tvi_TB)
        Me.Settings_ColorIndexCoef_GB.Controls.Add(Me.Label32)
        Me.Settings_ColorIndexCoef_GB.Controls.Add(Me.TC_Tri_TB)
        Me.Settings_ColorIndexCoef_GB.Controls.Add(Me.Label31)
        Me.Settings_ColorIndexCoef_GB.Controls.Add(Me.TC_Tvr_TB)
        Me.Settings_ColorIndexCoef_GB.Controls.Add(Me.Label30)
        Me.Settings_ColorIndexCoef_GB.Controls.Add(Me.TC_Tbi_TB)
        Me.Settings_ColorIndexCoef_GB.Controls.Add(Me.Label29)
        Me.Settings_ColorIndexCoef_GB.Controls.Add(Me.TC_Tbr_TB)
        Me.Settings_ColorIndexCoef_GB.Controls.Add(Me.Label27)
        Me.Settings_ColorIndexCoef_GB.Controls.Add(Me.TC_Tbv_TB)
        Me.Settings_ColorIndexCoef_GB.Controls.Add(Me.Label26)
        Me.Settings_ColorIndexCoef_GB.Controls.Add(Me.TC_Tub_TB)
        Me.Settings_ColorIndexCoef_GB.Controls.Add(Me.Label25)
        Me.Settings_ColorIndexCoef_GB.Location = New System.Drawing.Point(7, 19)
        Me.Settings_ColorIndexCoef_GB.Name = "Settings_ColorIndexCoef_GB"
        Me.Settings_ColorIndexCoef_GB.Size = New System.Drawing.Size(151, 198)
        Me.Settings_ColorIndexCoef_GB.TabIndex = 11
        Me.Settings_ColorIndexCoef_GB.TabStop = False
        Me.Settings_ColorIndexCoef_GB.Text = "Color index"
        '
        'TC_Tui_TB
        '
        Me.TC_Tui_TB.Location = New System.Drawing.Point(33, 97)
        Me.TC_Tui_TB.Name = "TC_Tui_TB"
        Me.TC_Tui_TB.Size = New System.Drawing.Size(40, 20)
        Me.TC_Tui_TB.TabIndex = 73
        '
        'Label59
        '
        Me.Label59.AutoSize = True
        Me.Label59.Location = New System.Drawing.Point(4, 100)
        Me.Label59.Name = "Label59"
        Me.Label59.Size = New System.Drawing.Size(25, 13)
        Me.Label59.TabIndex = 72
        Me.Label59.Text = "Tui:"
        '
        'TC_Tur_TB
        '
        Me.TC_Tur_TB.Location = New System.Drawing.Point(33, 71)
        Me.TC_Tur_TB.Name = "TC_Tur_TB"
        Me.TC_Tur_TB.Size = New System.Drawing.Size(40, 20)
        Me.TC_Tur_TB.TabIndex = 71
        '
        'Label60
        '
        Me.Label60.AutoSize = True
        Me.Label60.Location = New System.Drawing.Point(4, 74)
        Me.Label60.Name = "Label60"
        Me.Label60.Size = New System.Drawing.Size(26, 13)
        Me.Label60.TabIndex = 70
        Me.Label60.Text = "Tur:"
        '
        'TC_Tuv_TB
        '
        Me.TC_Tuv_TB.Location = New System.Drawing.Point(33, 47)
        Me.TC_Tuv_TB.Name = "TC_Tuv_TB"
        Me.TC_Tuv_TB.Size = New System.Drawing.Size(40, 20)
        Me.TC_Tuv_TB.TabIndex = 69
        '
        'Label61
        '
        Me.Label61.AutoSize = True
        Me.Label61.Location = New System.Drawing.Point(4, 50)
        Me.Label61.Name = "Label61"
        Me.Label61.Size = New System.Drawing.Size(29, 13)
        Me.Label61.TabIndex = 68
        Me.Label61.Text = "Tuv:"
        '
        'TC_Tvi_TB
        '
        Me.TC_Tvi_TB.Location = New System.Drawing.Point(110, 121)
        Me.TC_Tvi_TB.Name = "TC_Tvi_TB"
        Me.TC_Tvi_TB.Size = New System.Drawing.Size(40, 20)
        Me.TC_Tvi_TB.TabIndex = 67
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Location = New System.Drawing.Point(81, 124)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(25, 13)
        Me.Label32.TabIndex = 66
        Me.Label32.Text = "Tvi:"
        '
        'TC_Tri_TB
        '
        Me.TC_Tri_TB.Location = New System.Drawing.Point(110, 146)
        Me.TC_Tri_TB.Name = "TC_Tri_TB"
        Me.TC_Tri_TB.Size = New System.Drawing.Size(40, 20)
        Me.TC_Tri_TB.TabIndex = 65
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(81, 149)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(22, 13)
        Me.Label31.TabIndex = 64
        Me.Label31.Text = "Tri:"
        '
        'TC_Tvr_TB
        '
        Me.TC_Tvr_TB.Location = New System.Drawing.Point(110, 95)
        Me.TC_Tvr_TB.Name = "TC_Tvr_TB"
        Me.TC_Tvr_TB.Size = New System.Drawing.Size(40, 20)
        Me.TC_Tvr_TB.TabIndex = 63
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(81, 98)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(26, 13)
        Me.Label30.TabIndex = 62
        Me.Label30.Text = "Tvr:"
        '
        'TC_Tbi_TB
        '
        Me.TC_Tbi_TB.Location = New System.Drawing.Point(110, 71)
        Me.TC_Tbi_TB.Name = "TC_Tbi_TB"
        Me.TC_Tbi_TB.Size = New System.Drawing.Size(40, 20)
        Me.TC_Tbi_TB.TabIndex = 61
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(81, 74)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(25, 13)
        Me.Label29.TabIndex = 60
        Me.Label29.Text = "Tbi:"
        '
        'TC_Tbr_TB
        '
        Me.TC_Tbr_TB.Location = New System.Drawing.Point(110, 47)
        Me.TC_Tbr_TB.Name = "TC_Tbr_TB"
        Me.TC_Tbr_TB.Size = New System.Drawing.Size(40, 20)
        Me.TC_Tbr_TB.TabIndex = 59
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(81, 50)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(26, 13)
        Me.Label27.TabIndex = 58
        Me.Label27.Text = "Tbr:"
        '
        'TC_Tbv_TB
        '
        Me.TC_Tbv_TB.Location = New System.Drawing.Point(110, 23)
        Me.TC_Tbv_TB.Name = "TC_Tbv_TB"
        Me.TC_Tbv_TB.Size = New System.Drawing.Size(40, 20)
        Me.TC_Tbv_TB.TabIndex = 57
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(81, 26)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(29, 13)
        Me.Label26.TabIndex = 56
        Me.Label26.Text = "Tbv:"
        '
        'TC_Tub_TB
        '
        Me.TC_Tub_TB.Location = New System.Drawing.Point(33, 23)
        Me.TC_Tub_TB.Name = "TC_Tub_TB"
        Me.TC_Tub_TB.Size = New System.Drawing.Size(40, 20)
        Me.TC_Tub_TB.TabIndex = 55
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(4, 26)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(29, 13)
        Me.Label25.TabIndex = 54
        Me.Label25.Text = "Tub:"
        '
        'Settings_MagCoef_GB
        '
        Me.Settings_MagCoef_GB.Controls.Add(Me.TC_Tu_ui_TB)
        Me.Settings_MagCoef_GB.Controls.Add(Me.Label62)
        Me.Settings_MagCoef_GB.Controls.Add(Me.TC_Tu_ur_TB)
        Me.Settings_MagCoef_GB.Controls.Add(Me.Label63)
        Me.Settings_MagCoef_GB.Controls.Add(Me.TC_Tu_uv_TB)
        Me.Settings_MagCoef_GB.Controls.Add(Me.Label64)
        Me.Settings_MagCoef_GB.Controls.Add(Me.TC_Tr_vi_TB)
        Me.Settings_MagCoef_GB.Controls.Add(Me.Label44)
        Me.Settings_MagCoef_GB.Controls.Add(Me.TC_Ti_vi_TB)
        Me.Settings_MagCoef_GB.Controls.Add(Me.Label45)
        Me.Settings_MagCoef_GB.Controls.Add(Me.TC_Tv_vi_TB)
        Me.Settings_MagCoef_GB.Controls.Add(Me.Label46)
        Me.Settings_MagCoef_GB.Controls.Add(Me.TC_Ti_ri_TB)
        Me.Settings_MagCoef_GB.Controls.Add(Me.Label47)
        Me.Settings_MagCoef_GB.Controls.Add(Me.TC_Tr_ri_TB)
        Me.Settings_MagCoef_GB.Controls.Add(Me.Label48)
        Me.Settings_MagCoef_GB.Controls.Add(Me.TC_Tr_vr_TB)
        Me.Settings_MagCoef_GB.Controls.Add(Me.Label49)
        Me.Settings_MagCoef_GB.Controls.Add(Me.TC_Tv_vr_TB)
        Me.Settings_MagCoef_GB.Controls.Add(Me.Label34)
        Me.Settings_MagCoef_GB.Controls.Add(Me.TC_Tv_bv_TB)
        Me.Settings_MagCoef_GB.Controls.Add(Me.Label35)
        Me.Settings_MagCoef_GB.Controls.Add(Me.TC_Tb_bi_TB)
        Me.Settings_MagCoef_GB.Controls.Add(Me.Label38)
        Me.Settings_MagCoef_GB.Controls.Add(Me.TC_Tb_br_TB)
        Me.Settings_MagCoef_GB.Controls.Add(Me.Label39)
        Me.Settings_MagCoef_GB.Controls.Add(Me.TC_Tb_bv_TB)
        Me.Settings_MagCoef_GB.Controls.Add(Me.Label40)
        Me.Settings_MagCoef_GB.Controls.Add(Me.TC_Tb_ub_TB)
        Me.Settings_MagCoef_GB.Controls.Add(Me.Label41)
        Me.Settings_MagCoef_GB.Controls.Add(Me.TC_Tu_ub_TB)
        Me.Settings_MagCoef_GB.Controls.Add(Me.Label42)
        Me.Settings_MagCoef_GB.Location = New System.Drawing.Point(163, 19)
        Me.Settings_MagCoef_GB.Name = "Settings_MagCoef_GB"
        Me.Settings_MagCoef_GB.Size = New System.Drawing.Size(268, 197)
        Me.Settings_MagCoef_GB.TabIndex = 12
        Me.Settings_MagCoef_GB.TabStop = False
        Me.Settings_MagCoef_GB.Text = "Magnitude"
        '
        'TC_Tu_ui_TB
        '
        Me.TC_Tu_ui_TB.Location = New System.Drawing.Point(48, 94)
        Me.TC_Tu_ui_TB.Name = "TC_Tu_ui_TB"
        Me.TC_Tu_ui_TB.Size = New System.Drawing.Size(40, 20)
        Me.TC_Tu_ui_TB.TabIndex = 99
        '
        'Label62
        '
        Me.Label62.AutoSize = True
        Me.Label62.Location = New System.Drawing.Point(5, 97)
        Me.Label62.Name = "Label62"
        Me.Label62.Size = New System.Drawing.Size(37, 13)
        Me.Label62.TabIndex = 98
        Me.Label62.Text = "Tu_ui:"
        '
        'TC_Tu_ur_TB
        '
        Me.TC_Tu_ur_TB.Location = New System.Drawing.Point(48, 70)
        Me.TC_Tu_ur_TB.Name = "TC_Tu_ur_TB"
        Me.TC_Tu_ur_TB.Size = New System.Drawing.Size(40, 20)
        Me.TC_Tu_ur_TB.TabIndex = 97
        '
        'Label63
        '
        Me.Label63.AutoSize = True
        Me.Label63.Location = New System.Drawing.Point(5, 73)
        Me.Label63.Name = "Label63"
        Me.Label63.Size = New System.Drawing.Size(38, 13)
        Me.Label63.TabIndex = 96
        Me.Label63.Text = "Tu_ur:"
        '
        'TC_Tu_uv_TB
        '
        Me.TC_Tu_uv_TB.Location = New System.Drawing.Point(48, 46)
        Me.TC_Tu_uv_TB.Name = "TC_Tu_uv_TB"
        Me.TC_Tu_uv_TB.Size = New System.Drawing.Size(40, 20)
        Me.TC_Tu_uv_TB.TabIndex = 95
        '
        'Label64
        '
        Me.Label64.AutoSize = True
        Me.Label64.Location = New System.Drawing.Point(5, 49)
        Me.Label64.Name = "Label64"
        Me.Label64.Size = New System.Drawing.Size(41, 13)
        Me.Label64.TabIndex = 94
        Me.Label64.Text = "Tu_uv:"
        '
        'TC_Tr_vi_TB
        '
        Me.TC_Tr_vi_TB.Location = New System.Drawing.Point(224, 47)
        Me.TC_Tr_vi_TB.Name = "TC_Tr_vi_TB"
        Me.TC_Tr_vi_TB.Size = New System.Drawing.Size(40, 20)
        Me.TC_Tr_vi_TB.TabIndex = 93
        '
        'Label44
        '
        Me.Label44.AutoSize = True
        Me.Label44.Location = New System.Drawing.Point(183, 50)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(34, 13)
        Me.Label44.TabIndex = 92
        Me.Label44.Text = "Tr_vi:"
        '
        'TC_Ti_vi_TB
        '
        Me.TC_Ti_vi_TB.Location = New System.Drawing.Point(224, 95)
        Me.TC_Ti_vi_TB.Name = "TC_Ti_vi_TB"
        Me.TC_Ti_vi_TB.Size = New System.Drawing.Size(40, 20)
        Me.TC_Ti_vi_TB.TabIndex = 91
        '
        'Label45
        '
        Me.Label45.AutoSize = True
        Me.Label45.Location = New System.Drawing.Point(183, 98)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(33, 13)
        Me.Label45.TabIndex = 90
        Me.Label45.Text = "Ti_vi:"
        '
        'TC_Tv_vi_TB
        '
        Me.TC_Tv_vi_TB.Location = New System.Drawing.Point(137, 167)
        Me.TC_Tv_vi_TB.Name = "TC_Tv_vi_TB"
        Me.TC_Tv_vi_TB.Size = New System.Drawing.Size(40, 20)
        Me.TC_Tv_vi_TB.TabIndex = 89
        '
        'Label46
        '
        Me.Label46.AutoSize = True
        Me.Label46.Location = New System.Drawing.Point(94, 170)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(37, 13)
        Me.Label46.TabIndex = 88
        Me.Label46.Text = "Tv_vi:"
        '
        'TC_Ti_ri_TB
        '
        Me.TC_Ti_ri_TB.Location = New System.Drawing.Point(224, 119)
        Me.TC_Ti_ri_TB.Name = "TC_Ti_ri_TB"
        Me.TC_Ti_ri_TB.Size = New System.Drawing.Size(40, 20)
        Me.TC_Ti_ri_TB.TabIndex = 87
        '
        'Label47
        '
        Me.Label47.AutoSize = True
        Me.Label47.Location = New System.Drawing.Point(183, 122)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(30, 13)
        Me.Label47.TabIndex = 86
        Me.Label47.Text = "Ti_ri:"
        '
        'TC_Tr_ri_TB
        '
        Me.TC_Tr_ri_TB.Location = New System.Drawing.Point(224, 71)
        Me.TC_Tr_ri_TB.Name = "TC_Tr_ri_TB"
        Me.TC_Tr_ri_TB.Size = New System.Drawing.Size(40, 20)
        Me.TC_Tr_ri_TB.TabIndex = 85
        '
        'Label48
        '
        Me.Label48.AutoSize = True
        Me.Label48.Location = New System.Drawing.Point(183, 74)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(31, 13)
        Me.Label48.TabIndex = 84
        Me.Label48.Text = "Tr_ri:"
        '
        'TC_Tr_vr_TB
        '
        Me.TC_Tr_vr_TB.Location = New System.Drawing.Point(224, 23)
        Me.TC_Tr_vr_TB.Name = "TC_Tr_vr_TB"
        Me.TC_Tr_vr_TB.Size = New System.Drawing.Size(40, 20)
        Me.TC_Tr_vr_TB.TabIndex = 83
        '
        'Label49
        '
        Me.Label49.AutoSize = True
        Me.Label49.Location = New System.Drawing.Point(183, 26)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(35, 13)
        Me.Label49.TabIndex = 82
        Me.Label49.Text = "Tr_vr:"
        '
        'TC_Tv_vr_TB
        '
        Me.TC_Tv_vr_TB.Location = New System.Drawing.Point(137, 143)
        Me.TC_Tv_vr_TB.Name = "TC_Tv_vr_TB"
        Me.TC_Tv_vr_TB.Size = New System.Drawing.Size(40, 20)
        Me.TC_Tv_vr_TB.TabIndex = 81
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Location = New System.Drawing.Point(94, 146)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(38, 13)
        Me.Label34.TabIndex = 80
        Me.Label34.Text = "Tv_vr:"
        '
        'TC_Tv_bv_TB
        '
        Me.TC_Tv_bv_TB.Location = New System.Drawing.Point(137, 119)
        Me.TC_Tv_bv_TB.Name = "TC_Tv_bv_TB"
        Me.TC_Tv_bv_TB.Size = New System.Drawing.Size(40, 20)
        Me.TC_Tv_bv_TB.TabIndex = 79
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.Location = New System.Drawing.Point(94, 122)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(41, 13)
        Me.Label35.TabIndex = 78
        Me.Label35.Text = "Tv_bv:"
        '
        'TC_Tb_bi_TB
        '
        Me.TC_Tb_bi_TB.Location = New System.Drawing.Point(137, 95)
        Me.TC_Tb_bi_TB.Name = "TC_Tb_bi_TB"
        Me.TC_Tb_bi_TB.Size = New System.Drawing.Size(40, 20)
        Me.TC_Tb_bi_TB.TabIndex = 77
        '
        'Label38
        '
        Me.Label38.AutoSize = True
        Me.Label38.Location = New System.Drawing.Point(94, 98)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(37, 13)
        Me.Label38.TabIndex = 76
        Me.Label38.Text = "Tb_bi:"
        '
        'TC_Tb_br_TB
        '
        Me.TC_Tb_br_TB.Location = New System.Drawing.Point(137, 71)
        Me.TC_Tb_br_TB.Name = "TC_Tb_br_TB"
        Me.TC_Tb_br_TB.Size = New System.Drawing.Size(40, 20)
        Me.TC_Tb_br_TB.TabIndex = 75
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.Location = New System.Drawing.Point(94, 74)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(38, 13)
        Me.Label39.TabIndex = 74
        Me.Label39.Text = "Tb_br:"
        '
        'TC_Tb_bv_TB
        '
        Me.TC_Tb_bv_TB.Location = New System.Drawing.Point(137, 47)
        Me.TC_Tb_bv_TB.Name = "TC_Tb_bv_TB"
        Me.TC_Tb_bv_TB.Size = New System.Drawing.Size(40, 20)
        Me.TC_Tb_bv_TB.TabIndex = 73
        '
        'Label40
        '
        Me.Label40.AutoSize = True
        Me.Label40.Location = New System.Drawing.Point(94, 50)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(41, 13)
        Me.Label40.TabIndex = 72
        Me.Label40.Text = "Tb_bv:"
        '
        'TC_Tb_ub_TB
        '
        Me.TC_Tb_ub_TB.Location = New System.Drawing.Point(137, 23)
        Me.TC_Tb_ub_TB.Name = "TC_Tb_ub_TB"
        Me.TC_Tb_ub_TB.Size = New System.Drawing.Size(40, 20)
        Me.TC_Tb_ub_TB.TabIndex = 71
        '
        'Label41
        '
        Me.Label41.AutoSize = True
        Me.Label41.Location = New System.Drawing.Point(94, 26)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(41, 13)
        Me.Label41.TabIndex = 70
        Me.Label41.Text = "Tb_ub:"
        '
        'TC_Tu_ub_TB
        '
        Me.TC_Tu_ub_TB.Location = New System.Drawing.Point(48, 22)
        Me.TC_Tu_ub_TB.Name = "TC_Tu_ub_TB"
        Me.TC_Tu_ub_TB.Size = New System.Drawing.Size(40, 20)
        Me.TC_Tu_ub_TB.TabIndex = 69
        '
        'Label42
        '
        Me.Label42.AutoSize = True
        Me.Label42.Location = New System.Drawing.Point(5, 25)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(41, 13)
        Me.Label42.TabIndex = 68
        Me.Label42.Text = "Tu_ub:"
        '
        'Settings_TC_Clear_Btn
        '
        Me.Settings_TC_Clear_Btn.Location = New System.Drawing.Point(330, 224)
        Me.Settings_TC_Clear_Btn.Name = "Settings_TC_Clear_Btn"
        Me.Settings_TC_Clear_Btn.Size = New System.Drawing.Size(46, 23)
        Me.Settings_TC_Clear_Btn.TabIndex = 13
        Me.Settings_TC_Clear_Btn.Text = "Clear"
        Me.Settings_TC_Clear_Btn.UseVisualStyleBackColor = True
        '
        'Settings_TC_ImportTG_Btn
        '
        Me.Settings_TC_ImportTG_Btn.Location = New System.Drawing.Point(40, 224)
        Me.Settings_TC_ImportTG_Btn.Name = "Settings_TC_ImportTG_Btn"
        Me.Settings_TC_ImportTG_Btn.Size = New System.Drawing.Size(232, 23)
        Me.Settings_TC_ImportTG_Btn.TabIndex = 11
        Me.Settings_TC_ImportTG_Btn.Text = "Import AAVSO TG Transform Export file..."
        Me.Settings_TC_ImportTG_Btn.UseVisualStyleBackColor = True
        '
        'Miscellaneous_TP
        '
        Me.Miscellaneous_TP.Controls.Add(Me.Settings_PreserveFitsFileSize_CB)
        Me.Miscellaneous_TP.Controls.Add(Me.Settings_StarLimitSuggestion_Btn)
        Me.Miscellaneous_TP.Controls.Add(Me.Label67)
        Me.Miscellaneous_TP.Controls.Add(Me.Settings_OptimizeFWHM_TB)
        Me.Miscellaneous_TP.Controls.Add(Me.Settings_OptimizeFWHM_CB)
        Me.Miscellaneous_TP.Controls.Add(Me.Settings_SyncFolder_CB)
        Me.Miscellaneous_TP.Controls.Add(Me.Settings_SyncFolder_TB)
        Me.Miscellaneous_TP.Controls.Add(Me.Settings_SyncFolder_Btn)
        Me.Miscellaneous_TP.Controls.Add(Me.Settings_Misc_CursorSize_CB)
        Me.Miscellaneous_TP.Controls.Add(Me.Label24)
        Me.Miscellaneous_TP.Location = New System.Drawing.Point(4, 22)
        Me.Miscellaneous_TP.Name = "Miscellaneous_TP"
        Me.Miscellaneous_TP.Size = New System.Drawing.Size(924, 276)
        Me.Miscellaneous_TP.TabIndex = 4
        Me.Miscellaneous_TP.Text = "Miscellaneous"
        Me.Miscellaneous_TP.UseVisualStyleBackColor = True
        '
        'Settings_PreserveFitsFileSize_CB
        '
        Me.Settings_PreserveFitsFileSize_CB.AutoSize = True
        Me.Settings_PreserveFitsFileSize_CB.Checked = True
        Me.Settings_PreserveFitsFileSize_CB.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Settings_PreserveFitsFileSize_CB.Location = New System.Drawing.Point(11, 102)
        Me.Settings_PreserveFitsFileSize_CB.Name = "Settings_PreserveFitsFileSize_CB"
        Me.Settings_PreserveFitsFileSize_CB.Size = New System.Drawing.Size(131, 17)
        Me.Settings_PreserveFitsFileSize_CB.TabIndex = 58
        Me.Settings_PreserveFitsFileSize_CB.Text = "Preserve FITS file size"
        Me.Settings_PreserveFitsFileSize_CB.UseVisualStyleBackColor = True
        '
        'Settings_StarLimitSuggestion_Btn
        '
        Me.Settings_StarLimitSuggestion_Btn.Location = New System.Drawing.Point(348, 68)
        Me.Settings_StarLimitSuggestion_Btn.Name = "Settings_StarLimitSuggestion_Btn"
        Me.Settings_StarLimitSuggestion_Btn.Size = New System.Drawing.Size(149, 23)
        Me.Settings_StarLimitSuggestion_Btn.TabIndex = 57
        Me.Settings_StarLimitSuggestion_Btn.Text = "Star limit suggestion..."
        Me.Settings_StarLimitSuggestion_Btn.UseVisualStyleBackColor = True
        '
        'Label67
        '
        Me.Label67.AutoSize = True
        Me.Label67.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label67.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label67.Location = New System.Drawing.Point(295, 73)
        Me.Label67.Name = "Label67"
        Me.Label67.Size = New System.Drawing.Size(29, 13)
        Me.Label67.TabIndex = 56
        Me.Label67.Text = "stars"
        '
        'Settings_OptimizeFWHM_TB
        '
        Me.Settings_OptimizeFWHM_TB.Location = New System.Drawing.Point(250, 70)
        Me.Settings_OptimizeFWHM_TB.Name = "Settings_OptimizeFWHM_TB"
        Me.Settings_OptimizeFWHM_TB.Size = New System.Drawing.Size(39, 20)
        Me.Settings_OptimizeFWHM_TB.TabIndex = 54
        Me.Settings_OptimizeFWHM_TB.Text = "150"
        '
        'Settings_OptimizeFWHM_CB
        '
        Me.Settings_OptimizeFWHM_CB.AutoSize = True
        Me.Settings_OptimizeFWHM_CB.Checked = True
        Me.Settings_OptimizeFWHM_CB.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Settings_OptimizeFWHM_CB.Location = New System.Drawing.Point(11, 72)
        Me.Settings_OptimizeFWHM_CB.Name = "Settings_OptimizeFWHM_CB"
        Me.Settings_OptimizeFWHM_CB.Size = New System.Drawing.Size(234, 17)
        Me.Settings_OptimizeFWHM_CB.TabIndex = 53
        Me.Settings_OptimizeFWHM_CB.Text = "Optimize FWHM calculations by using up to "
        Me.Settings_OptimizeFWHM_CB.UseVisualStyleBackColor = True
        '
        'Settings_SyncFolder_CB
        '
        Me.Settings_SyncFolder_CB.AutoSize = True
        Me.Settings_SyncFolder_CB.Checked = True
        Me.Settings_SyncFolder_CB.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Settings_SyncFolder_CB.Location = New System.Drawing.Point(11, 42)
        Me.Settings_SyncFolder_CB.Name = "Settings_SyncFolder_CB"
        Me.Settings_SyncFolder_CB.Size = New System.Drawing.Size(177, 17)
        Me.Settings_SyncFolder_CB.TabIndex = 52
        Me.Settings_SyncFolder_CB.Text = "ID Cards Synchronization folder:"
        Me.Settings_SyncFolder_CB.UseVisualStyleBackColor = True
        '
        'Settings_SyncFolder_TB
        '
        Me.Settings_SyncFolder_TB.Location = New System.Drawing.Point(198, 40)
        Me.Settings_SyncFolder_TB.Name = "Settings_SyncFolder_TB"
        Me.Settings_SyncFolder_TB.Size = New System.Drawing.Size(255, 20)
        Me.Settings_SyncFolder_TB.TabIndex = 50
        '
        'Settings_SyncFolder_Btn
        '
        Me.Settings_SyncFolder_Btn.Location = New System.Drawing.Point(459, 37)
        Me.Settings_SyncFolder_Btn.Name = "Settings_SyncFolder_Btn"
        Me.Settings_SyncFolder_Btn.Size = New System.Drawing.Size(38, 25)
        Me.Settings_SyncFolder_Btn.TabIndex = 51
        Me.Settings_SyncFolder_Btn.Text = "..."
        Me.Settings_SyncFolder_Btn.UseVisualStyleBackColor = True
        '
        'Settings_Misc_CursorSize_CB
        '
        Me.Settings_Misc_CursorSize_CB.FormattingEnabled = True
        Me.Settings_Misc_CursorSize_CB.Items.AddRange(New Object() {"XSmall", "Small", "Medium", "Large", "XLarge"})
        Me.Settings_Misc_CursorSize_CB.Location = New System.Drawing.Point(109, 9)
        Me.Settings_Misc_CursorSize_CB.Name = "Settings_Misc_CursorSize_CB"
        Me.Settings_Misc_CursorSize_CB.Size = New System.Drawing.Size(89, 21)
        Me.Settings_Misc_CursorSize_CB.TabIndex = 1
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(8, 12)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(95, 13)
        Me.Label24.TabIndex = 0
        Me.Label24.Text = "Mouse cursor size:"
        '
        'SaveSettings_Btn
        '
        Me.SaveSettings_Btn.Location = New System.Drawing.Point(276, 309)
        Me.SaveSettings_Btn.Name = "SaveSettings_Btn"
        Me.SaveSettings_Btn.Size = New System.Drawing.Size(115, 23)
        Me.SaveSettings_Btn.TabIndex = 1
        Me.SaveSettings_Btn.Text = "Save settings..."
        Me.SaveSettings_Btn.UseVisualStyleBackColor = True
        '
        'LoadSettings_Btn
        '
        Me.LoadSettings_Btn.Location = New System.Drawing.Point(101, 309)
        Me.LoadSettings_Btn.Name = "LoadSettings_Btn"
        Me.LoadSettings_Btn.Size = New System.Drawing.Size(115, 23)
        Me.LoadSettings_Btn.TabIndex = 2
        Me.LoadSettings_Btn.Text = "Load settings..."
        Me.LoadSettings_Btn.UseVisualStyleBackColor = True
        '
        'GlobalSettingsForm
        '
        Me.AcceptButton = Me.SaveSettings_Btn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(939, 343)
        Me.Controls.Add(Me.LoadSettings_Btn)
        Me.Controls.Add(Me.SaveSettings_Btn)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "GlobalSettingsForm"
        Me.Text = "Settings"
        Me.TabControl1.ResumeLayout(False)
        Me.DefaultValues_TP.ResumeLayout(False)
        Me.DefaultValues_TP.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.Settings_MagPrec_UD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Settings_TimePrec_UD, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox15.ResumeLayout(False)
        Me.GroupBox15.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.Catalogs_TP.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.Solver_TP.ResumeLayout(False)
        Me.Solver_TP.PerformLayout()
        Me.Settings_BlindSolving_GB.ResumeLayout(False)
        Me.Settings_BlindSolving_GB.PerformLayout()
        Me.Settings_Blind_AstrometryNet_GB.ResumeLayout(False)
        Me.Settings_Blind_AstrometryNet_GB.PerformLayout()
        Me.Settings_Blind_ASTAP_GB.ResumeLayout(False)
        Me.Settings_Blind_ASTAP_GB.PerformLayout()
        CType(Me.Settings_Blind_ASTAP_MaxSearchRadius_UD, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Settings_Blind_PinPoint_GB.ResumeLayout(False)
        Me.Settings_Blind_PinPoint_GB.PerformLayout()
        Me.Settings_SolveSettings_GB.ResumeLayout(False)
        Me.Settings_SolveSettings_GB.PerformLayout()
        CType(Me.Settings_SearchRadius_UD, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Transformation_TP.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.Settings_TransCoeff_GB.ResumeLayout(False)
        Me.Settings_ColorIndexCoef_GB.ResumeLayout(False)
        Me.Settings_ColorIndexCoef_GB.PerformLayout()
        Me.Settings_MagCoef_GB.ResumeLayout(False)
        Me.Settings_MagCoef_GB.PerformLayout()
        Me.Miscellaneous_TP.ResumeLayout(False)
        Me.Miscellaneous_TP.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
