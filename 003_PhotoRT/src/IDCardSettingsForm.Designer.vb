<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class IDCardSettingsForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(IDCardSettingsForm))
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.Settings_CallOutNone_RB = New System.Windows.Forms.RadioButton()
        Me.Settings_CallOutRegular_RB = New System.Windows.Forms.RadioButton()
        Me.Settings_CallOutSmall_RB = New System.Windows.Forms.RadioButton()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Settings_BestCompStarsLowerMagLimit_TB = New System.Windows.Forms.TextBox()
        Me.Settings_VarStarsLimitingMag_CB = New System.Windows.Forms.CheckBox()
        Me.Settings_BestCompStarsUpperMagLimit_TB = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Settings_VSXMaxMag_TB = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Settings_DSSSelector_CB = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Settings_DSSsizePixels_TB = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Settings_DSSsizeArcmin_TB = New System.Windows.Forms.TextBox()
        Me.SettingsSave_Lbl = New System.Windows.Forms.Label()
        Me.IDCardSettingsSave_Lbl = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Settings_NameFilter_TB = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Settings_Amplitude_TB = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.IDCardSettingsSave2_Lbl = New System.Windows.Forms.Label()
        Me.SettingsSave2_Lbl = New System.Windows.Forms.Label()
        Me.MagTrans_None_RB = New System.Windows.Forms.RadioButton()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.MagTrans_APASS_RB = New System.Windows.Forms.RadioButton()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.MagTrans_griz_RB = New System.Windows.Forms.RadioButton()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.MagTrans_BVRI_RB = New System.Windows.Forms.RadioButton()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.Settings_CallOutNone_RB)
        Me.GroupBox5.Controls.Add(Me.Settings_CallOutRegular_RB)
        Me.GroupBox5.Controls.Add(Me.Settings_CallOutSmall_RB)
        Me.GroupBox5.Location = New System.Drawing.Point(6, 202)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(249, 91)
        Me.GroupBox5.TabIndex = 55
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Star callout (pop-up)"
        '
        'Settings_CallOutNone_RB
        '
        Me.Settings_CallOutNone_RB.AutoSize = True
        Me.Settings_CallOutNone_RB.Location = New System.Drawing.Point(17, 68)
        Me.Settings_CallOutNone_RB.Name = "Settings_CallOutNone_RB"
        Me.Settings_CallOutNone_RB.Size = New System.Drawing.Size(47, 17)
        Me.Settings_CallOutNone_RB.TabIndex = 3
        Me.Settings_CallOutNone_RB.TabStop = True
        Me.Settings_CallOutNone_RB.Text = "Hide"
        Me.Settings_CallOutNone_RB.UseVisualStyleBackColor = True
        '
        'Settings_CallOutRegular_RB
        '
        Me.Settings_CallOutRegular_RB.AutoSize = True
        Me.Settings_CallOutRegular_RB.Location = New System.Drawing.Point(17, 45)
        Me.Settings_CallOutRegular_RB.Name = "Settings_CallOutRegular_RB"
        Me.Settings_CallOutRegular_RB.Size = New System.Drawing.Size(121, 17)
        Me.Settings_CallOutRegular_RB.TabIndex = 2
        Me.Settings_CallOutRegular_RB.TabStop = True
        Me.Settings_CallOutRegular_RB.Text = "Show regular callout"
        Me.Settings_CallOutRegular_RB.UseVisualStyleBackColor = True
        '
        'Settings_CallOutSmall_RB
        '
        Me.Settings_CallOutSmall_RB.AutoSize = True
        Me.Settings_CallOutSmall_RB.Location = New System.Drawing.Point(17, 21)
        Me.Settings_CallOutSmall_RB.Name = "Settings_CallOutSmall_RB"
        Me.Settings_CallOutSmall_RB.Size = New System.Drawing.Size(112, 17)
        Me.Settings_CallOutSmall_RB.TabIndex = 1
        Me.Settings_CallOutSmall_RB.TabStop = True
        Me.Settings_CallOutSmall_RB.Text = "Show small callout"
        Me.Settings_CallOutSmall_RB.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Controls.Add(Me.Settings_BestCompStarsLowerMagLimit_TB)
        Me.GroupBox2.Controls.Add(Me.Settings_VarStarsLimitingMag_CB)
        Me.GroupBox2.Controls.Add(Me.Settings_BestCompStarsUpperMagLimit_TB)
        Me.GroupBox2.Controls.Add(Me.Label11)
        Me.GroupBox2.Controls.Add(Me.Settings_VSXMaxMag_TB)
        Me.GroupBox2.Location = New System.Drawing.Point(6, 104)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(249, 92)
        Me.GroupBox2.TabIndex = 54
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "AAVSO VSX and Compstars overlays"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(9, 67)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(170, 13)
        Me.Label10.TabIndex = 73
        Me.Label10.Text = "Advised compstars lower mag limit:"
        '
        'Settings_BestCompStarsLowerMagLimit_TB
        '
        Me.Settings_BestCompStarsLowerMagLimit_TB.Location = New System.Drawing.Point(193, 64)
        Me.Settings_BestCompStarsLowerMagLimit_TB.Name = "Settings_BestCompStarsLowerMagLimit_TB"
        Me.Settings_BestCompStarsLowerMagLimit_TB.Size = New System.Drawing.Size(29, 20)
        Me.Settings_BestCompStarsLowerMagLimit_TB.TabIndex = 72
        Me.Settings_BestCompStarsLowerMagLimit_TB.Text = "8"
        '
        'Settings_VarStarsLimitingMag_CB
        '
        Me.Settings_VarStarsLimitingMag_CB.AutoSize = True
        Me.Settings_VarStarsLimitingMag_CB.Location = New System.Drawing.Point(12, 20)
        Me.Settings_VarStarsLimitingMag_CB.Name = "Settings_VarStarsLimitingMag_CB"
        Me.Settings_VarStarsLimitingMag_CB.Size = New System.Drawing.Size(127, 17)
        Me.Settings_VarStarsLimitingMag_CB.TabIndex = 71
        Me.Settings_VarStarsLimitingMag_CB.Text = "Var stars limiting mag:"
        Me.Settings_VarStarsLimitingMag_CB.UseVisualStyleBackColor = True
        '
        'Settings_BestCompStarsUpperMagLimit_TB
        '
        Me.Settings_BestCompStarsUpperMagLimit_TB.Location = New System.Drawing.Point(193, 41)
        Me.Settings_BestCompStarsUpperMagLimit_TB.Name = "Settings_BestCompStarsUpperMagLimit_TB"
        Me.Settings_BestCompStarsUpperMagLimit_TB.Size = New System.Drawing.Size(29, 20)
        Me.Settings_BestCompStarsUpperMagLimit_TB.TabIndex = 53
        Me.Settings_BestCompStarsUpperMagLimit_TB.Text = "15"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(9, 43)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(172, 13)
        Me.Label11.TabIndex = 51
        Me.Label11.Text = "Advised compstars upper mag limit:"
        '
        'Settings_VSXMaxMag_TB
        '
        Me.Settings_VSXMaxMag_TB.Location = New System.Drawing.Point(193, 18)
        Me.Settings_VSXMaxMag_TB.Name = "Settings_VSXMaxMag_TB"
        Me.Settings_VSXMaxMag_TB.Size = New System.Drawing.Size(29, 20)
        Me.Settings_VSXMaxMag_TB.TabIndex = 50
        Me.Settings_VSXMaxMag_TB.Text = "17"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.Settings_DSSSelector_CB)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.Settings_DSSsizePixels_TB)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Settings_DSSsizeArcmin_TB)
        Me.GroupBox1.Location = New System.Drawing.Point(6, 6)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(249, 95)
        Me.GroupBox1.TabIndex = 53
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "DSS images"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(9, 20)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(90, 13)
        Me.Label7.TabIndex = 44
        Me.Label7.Text = "Selected catalog:"
        '
        'Settings_DSSSelector_CB
        '
        Me.Settings_DSSSelector_CB.FormattingEnabled = True
        Me.Settings_DSSSelector_CB.Items.AddRange(New Object() {"DSS1 Blue", "DSS1 Red", "DSS2 Blue", "DSS2 Red", "DSS2 IR"})
        Me.Settings_DSSSelector_CB.Location = New System.Drawing.Point(100, 17)
        Me.Settings_DSSSelector_CB.Name = "Settings_DSSSelector_CB"
        Me.Settings_DSSSelector_CB.Size = New System.Drawing.Size(91, 21)
        Me.Settings_DSSSelector_CB.TabIndex = 0
        Me.Settings_DSSSelector_CB.Text = "DSS2 Red"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(137, 70)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(33, 13)
        Me.Label3.TabIndex = 49
        Me.Label3.Text = "pixels"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 45)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(60, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Image size:"
        '
        'Settings_DSSsizePixels_TB
        '
        Me.Settings_DSSsizePixels_TB.Location = New System.Drawing.Point(100, 67)
        Me.Settings_DSSsizePixels_TB.Name = "Settings_DSSsizePixels_TB"
        Me.Settings_DSSsizePixels_TB.Size = New System.Drawing.Size(31, 20)
        Me.Settings_DSSsizePixels_TB.TabIndex = 48
        Me.Settings_DSSsizePixels_TB.Text = "1200"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(9, 69)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(87, 13)
        Me.Label4.TabIndex = 47
        Me.Label4.Text = "Image resolution:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(137, 45)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(38, 13)
        Me.Label2.TabIndex = 46
        Me.Label2.Text = "arcmin"
        '
        'Settings_DSSsizeArcmin_TB
        '
        Me.Settings_DSSsizeArcmin_TB.Location = New System.Drawing.Point(100, 42)
        Me.Settings_DSSsizeArcmin_TB.Name = "Settings_DSSsizeArcmin_TB"
        Me.Settings_DSSsizeArcmin_TB.Size = New System.Drawing.Size(31, 20)
        Me.Settings_DSSsizeArcmin_TB.TabIndex = 1
        Me.Settings_DSSsizeArcmin_TB.Text = "20"
        '
        'SettingsSave_Lbl
        '
        Me.SettingsSave_Lbl.AutoSize = True
        Me.SettingsSave_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SettingsSave_Lbl.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.SettingsSave_Lbl.Location = New System.Drawing.Point(4, 419)
        Me.SettingsSave_Lbl.Name = "SettingsSave_Lbl"
        Me.SettingsSave_Lbl.Size = New System.Drawing.Size(197, 12)
        Me.SettingsSave_Lbl.TabIndex = 68
        Me.SettingsSave_Lbl.Text = "Settings are automatically saved to the current "
        '
        'IDCardSettingsSave_Lbl
        '
        Me.IDCardSettingsSave_Lbl.AutoSize = True
        Me.IDCardSettingsSave_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.IDCardSettingsSave_Lbl.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.IDCardSettingsSave_Lbl.Location = New System.Drawing.Point(4, 434)
        Me.IDCardSettingsSave_Lbl.Name = "IDCardSettingsSave_Lbl"
        Me.IDCardSettingsSave_Lbl.Size = New System.Drawing.Size(134, 12)
        Me.IDCardSettingsSave_Lbl.TabIndex = 69
        Me.IDCardSettingsSave_Lbl.Text = "Settings file (PhoransoSettings)"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Location = New System.Drawing.Point(2, 3)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(269, 476)
        Me.TabControl1.TabIndex = 70
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.GroupBox4)
        Me.TabPage2.Controls.Add(Me.GroupBox3)
        Me.TabPage2.Controls.Add(Me.GroupBox1)
        Me.TabPage2.Controls.Add(Me.IDCardSettingsSave_Lbl)
        Me.TabPage2.Controls.Add(Me.SettingsSave_Lbl)
        Me.TabPage2.Controls.Add(Me.GroupBox5)
        Me.TabPage2.Controls.Add(Me.GroupBox2)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(261, 450)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "ID Card"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Label12)
        Me.GroupBox4.Controls.Add(Me.Settings_NameFilter_TB)
        Me.GroupBox4.Controls.Add(Me.Label21)
        Me.GroupBox4.Location = New System.Drawing.Point(6, 352)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(249, 62)
        Me.GroupBox4.TabIndex = 56
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Star name display filter"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label12.Location = New System.Drawing.Point(132, 41)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(100, 12)
        Me.Label12.TabIndex = 70
        Me.Label12.Text = "Separate with commas"
        '
        'Settings_NameFilter_TB
        '
        Me.Settings_NameFilter_TB.Location = New System.Drawing.Point(125, 18)
        Me.Settings_NameFilter_TB.Name = "Settings_NameFilter_TB"
        Me.Settings_NameFilter_TB.Size = New System.Drawing.Size(114, 20)
        Me.Settings_NameFilter_TB.TabIndex = 50
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(9, 21)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(106, 13)
        Me.Label21.TabIndex = 50
        Me.Label21.Text = "Hide stars containing"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label22)
        Me.GroupBox3.Controls.Add(Me.Settings_Amplitude_TB)
        Me.GroupBox3.Controls.Add(Me.Label23)
        Me.GroupBox3.Location = New System.Drawing.Point(6, 296)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(249, 53)
        Me.GroupBox3.TabIndex = 55
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Clone ID Cards - Amplitude filter"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(212, 21)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(27, 13)
        Me.Label22.TabIndex = 51
        Me.Label22.Text = "mag"
        '
        'Settings_Amplitude_TB
        '
        Me.Settings_Amplitude_TB.Location = New System.Drawing.Point(179, 18)
        Me.Settings_Amplitude_TB.Name = "Settings_Amplitude_TB"
        Me.Settings_Amplitude_TB.Size = New System.Drawing.Size(29, 20)
        Me.Settings_Amplitude_TB.TabIndex = 50
        Me.Settings_Amplitude_TB.Text = "0"
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(9, 21)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(163, 13)
        Me.Label23.TabIndex = 50
        Me.Label23.Text = "Skip cloning if star's amplitude <="
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.IDCardSettingsSave2_Lbl)
        Me.TabPage1.Controls.Add(Me.SettingsSave2_Lbl)
        Me.TabPage1.Controls.Add(Me.MagTrans_None_RB)
        Me.TabPage1.Controls.Add(Me.Panel3)
        Me.TabPage1.Controls.Add(Me.Panel2)
        Me.TabPage1.Controls.Add(Me.Panel1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(261, 450)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Magnitude transformations"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'IDCardSettingsSave2_Lbl
        '
        Me.IDCardSettingsSave2_Lbl.AutoSize = True
        Me.IDCardSettingsSave2_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.IDCardSettingsSave2_Lbl.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.IDCardSettingsSave2_Lbl.Location = New System.Drawing.Point(6, 410)
        Me.IDCardSettingsSave2_Lbl.Name = "IDCardSettingsSave2_Lbl"
        Me.IDCardSettingsSave2_Lbl.Size = New System.Drawing.Size(134, 12)
        Me.IDCardSettingsSave2_Lbl.TabIndex = 71
        Me.IDCardSettingsSave2_Lbl.Text = "Settings file (PhoransoSettings)"
        '
        'SettingsSave2_Lbl
        '
        Me.SettingsSave2_Lbl.AutoSize = True
        Me.SettingsSave2_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SettingsSave2_Lbl.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.SettingsSave2_Lbl.Location = New System.Drawing.Point(6, 395)
        Me.SettingsSave2_Lbl.Name = "SettingsSave2_Lbl"
        Me.SettingsSave2_Lbl.Size = New System.Drawing.Size(197, 12)
        Me.SettingsSave2_Lbl.TabIndex = 70
        Me.SettingsSave2_Lbl.Text = "Settings are automatically saved to the current "
        '
        'MagTrans_None_RB
        '
        Me.MagTrans_None_RB.AutoSize = True
        Me.MagTrans_None_RB.Checked = True
        Me.MagTrans_None_RB.Location = New System.Drawing.Point(25, 8)
        Me.MagTrans_None_RB.Name = "MagTrans_None_RB"
        Me.MagTrans_None_RB.Size = New System.Drawing.Size(54, 17)
        Me.MagTrans_None_RB.TabIndex = 5
        Me.MagTrans_None_RB.TabStop = True
        Me.MagTrans_None_RB.Text = " None"
        Me.MagTrans_None_RB.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.Label17)
        Me.Panel3.Controls.Add(Me.Label18)
        Me.Panel3.Controls.Add(Me.MagTrans_APASS_RB)
        Me.Panel3.Controls.Add(Me.Label19)
        Me.Panel3.Controls.Add(Me.Label20)
        Me.Panel3.Location = New System.Drawing.Point(17, 267)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(222, 91)
        Me.Panel3.TabIndex = 6
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(28, 46)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(77, 13)
        Me.Label17.TabIndex = 4
        Me.Label17.Text = "Sloan r' i' mags"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(28, 65)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(95, 13)
        Me.Label18.TabIndex = 3
        Me.Label18.Text = "R I z' <== V r' i'"
        '
        'MagTrans_APASS_RB
        '
        Me.MagTrans_APASS_RB.AutoSize = True
        Me.MagTrans_APASS_RB.Location = New System.Drawing.Point(8, 8)
        Me.MagTrans_APASS_RB.Name = "MagTrans_APASS_RB"
        Me.MagTrans_APASS_RB.Size = New System.Drawing.Size(14, 13)
        Me.MagTrans_APASS_RB.TabIndex = 2
        Me.MagTrans_APASS_RB.TabStop = True
        Me.MagTrans_APASS_RB.UseVisualStyleBackColor = True
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(28, 27)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(101, 13)
        Me.Label19.TabIndex = 2
        Me.Label19.Text = "from Johnson V and"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(28, 8)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(144, 13)
        Me.Label20.TabIndex = 1
        Me.Label20.Text = "Calculate APASS R I z' mags"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Label8)
        Me.Panel2.Controls.Add(Me.Label9)
        Me.Panel2.Controls.Add(Me.MagTrans_griz_RB)
        Me.Panel2.Controls.Add(Me.Label13)
        Me.Panel2.Controls.Add(Me.Label14)
        Me.Panel2.Location = New System.Drawing.Point(17, 156)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(222, 91)
        Me.Panel2.TabIndex = 5
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(28, 46)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(89, 13)
        Me.Label8.TabIndex = 4
        Me.Label8.Text = "Cousins R I mags"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(28, 65)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(148, 13)
        Me.Label9.TabIndex = 3
        Me.Label9.Text = "U B V R I ==> u' g' r' i' z'"
        '
        'MagTrans_griz_RB
        '
        Me.MagTrans_griz_RB.AutoSize = True
        Me.MagTrans_griz_RB.Location = New System.Drawing.Point(8, 8)
        Me.MagTrans_griz_RB.Name = "MagTrans_griz_RB"
        Me.MagTrans_griz_RB.Size = New System.Drawing.Size(14, 13)
        Me.MagTrans_griz_RB.TabIndex = 2
        Me.MagTrans_griz_RB.TabStop = True
        Me.MagTrans_griz_RB.UseVisualStyleBackColor = True
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(28, 27)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(122, 13)
        Me.Label13.TabIndex = 2
        Me.Label13.Text = "from Johnson U B V and"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(28, 8)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(156, 13)
        Me.Label14.TabIndex = 1
        Me.Label14.Text = "Calculate Sloan u' g' r' i' z' mags"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label16)
        Me.Panel1.Controls.Add(Me.Label15)
        Me.Panel1.Controls.Add(Me.MagTrans_BVRI_RB)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Location = New System.Drawing.Point(17, 45)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(222, 91)
        Me.Panel1.TabIndex = 1
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(28, 46)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(99, 13)
        Me.Label16.TabIndex = 4
        Me.Label16.Text = "Sloan u' g' r' i' mags"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(28, 65)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(135, 13)
        Me.Label15.TabIndex = 3
        Me.Label15.Text = "U B V R I <== u' g' r' i'"
        '
        'MagTrans_BVRI_RB
        '
        Me.MagTrans_BVRI_RB.AutoSize = True
        Me.MagTrans_BVRI_RB.Location = New System.Drawing.Point(8, 8)
        Me.MagTrans_BVRI_RB.Name = "MagTrans_BVRI_RB"
        Me.MagTrans_BVRI_RB.Size = New System.Drawing.Size(14, 13)
        Me.MagTrans_BVRI_RB.TabIndex = 2
        Me.MagTrans_BVRI_RB.TabStop = True
        Me.MagTrans_BVRI_RB.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(28, 27)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(112, 13)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "Cousins R I mags from"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(28, 8)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(146, 13)
        Me.Label5.TabIndex = 1
        Me.Label5.Text = "Calculate Johnson U B V and"
        '
        'IDCardSettingsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(269, 481)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "IDCardSettingsForm"
        Me.Text = "Variable ID Card settings"
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GroupBox5 As GroupBox
    Friend WithEvents Settings_CallOutNone_RB As RadioButton
    Friend WithEvents Settings_CallOutRegular_RB As RadioButton
    Friend WithEvents Settings_CallOutSmall_RB As RadioButton
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents Settings_BestCompStarsUpperMagLimit_TB As TextBox
    Friend WithEvents Label11 As Label
    Friend WithEvents Settings_VSXMaxMag_TB As TextBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Label7 As Label
    Friend WithEvents Settings_DSSSelector_CB As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents Settings_DSSsizePixels_TB As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Settings_DSSsizeArcmin_TB As TextBox
    Friend WithEvents SettingsSave_Lbl As Label
    Friend WithEvents IDCardSettingsSave_Lbl As Label
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Label6 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents MagTrans_BVRI_RB As RadioButton
    Friend WithEvents Panel2 As Panel
    Friend WithEvents Label8 As Label
    Friend WithEvents Label9 As Label
    Friend WithEvents MagTrans_griz_RB As RadioButton
    Friend WithEvents Label13 As Label
    Friend WithEvents Label14 As Label
    Friend WithEvents Label16 As Label
    Friend WithEvents Label15 As Label
    Friend WithEvents Panel3 As Panel
    Friend WithEvents Label17 As Label
    Friend WithEvents Label18 As Label
    Friend WithEvents MagTrans_APASS_RB As RadioButton
    Friend WithEvents Label19 As Label
    Friend WithEvents Label20 As Label
    Friend WithEvents MagTrans_None_RB As RadioButton
    Friend WithEvents IDCardSettingsSave2_Lbl As Label
    Friend WithEvents SettingsSave2_Lbl As Label
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents Label22 As Label
    Friend WithEvents Settings_Amplitude_TB As TextBox
    Friend WithEvents Label23 As Label
    Friend WithEvents GroupBox4 As GroupBox
    Friend WithEvents Settings_NameFilter_TB As TextBox
    Friend WithEvents Label21 As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents Settings_VarStarsLimitingMag_CB As CheckBox
    Friend WithEvents Label10 As Label
    Friend WithEvents Settings_BestCompStarsLowerMagLimit_TB As TextBox
End Class
