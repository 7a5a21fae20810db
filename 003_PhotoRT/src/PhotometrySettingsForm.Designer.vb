<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class PhotometrySettingsForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PhotometrySettingsForm))
        Me.GroupBox12 = New System.Windows.Forms.GroupBox()
        Me.Settings_HighProperMotion_RB = New System.Windows.Forms.RadioButton()
        Me.Settings_PositionAperture_RB = New System.Windows.Forms.RadioButton()
        Me.Settings_AllowFainterThan_RB = New System.Windows.Forms.RadioButton()
        Me.Settings_ExcludeStars_CB = New System.Windows.Forms.CheckBox()
        Me.GroupBox11 = New System.Windows.Forms.GroupBox()
        Me.Settings_EnsembleWMean_RB = New System.Windows.Forms.RadioButton()
        Me.Settings_EnsembleMean_RB = New System.Windows.Forms.RadioButton()
        Me.Settings_EnsembleMaster_RB = New System.Windows.Forms.RadioButton()
        Me.GroupBox10 = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Settings_StarApertureFWHM_Lbl = New System.Windows.Forms.Label()
        Me.Settings_StarApertureFWHM_RB = New System.Windows.Forms.RadioButton()
        Me.Settings_StarAperturePix_RB = New System.Windows.Forms.RadioButton()
        Me.Settings_StarApertureFWHMfactor_TB = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Settings_StarAperturePix_Lbl = New System.Windows.Forms.Label()
        Me.Settings_SkyAnnulus_UD = New System.Windows.Forms.NumericUpDown()
        Me.Settings_Gap_UD = New System.Windows.Forms.NumericUpDown()
        Me.Settings_StarAperturePix_UD = New System.Windows.Forms.NumericUpDown()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.GroupBox14 = New System.Windows.Forms.GroupBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.Settings_Pedestal_CB = New System.Windows.Forms.CheckBox()
        Me.Settings_Pedestal_TB = New System.Windows.Forms.TextBox()
        Me.GroupBox13 = New System.Windows.Forms.GroupBox()
        Me.Settings_SkyBGMean_RB = New System.Windows.Forms.RadioButton()
        Me.Settings_SkyBgMedian_RB = New System.Windows.Forms.RadioButton()
        Me.Settings_MultipleRingsets_GB = New System.Windows.Forms.GroupBox()
        Me.Settings_MultipleRingsets_Pixel2_Lbl = New System.Windows.Forms.Label()
        Me.Settings_MultipleRingsets_StepSize_UD = New System.Windows.Forms.NumericUpDown()
        Me.Settings_MultipleRingsets_Step_Lbl = New System.Windows.Forms.Label()
        Me.Settings_MultipleRingsets_ToPixels_UD = New System.Windows.Forms.NumericUpDown()
        Me.Settings_MultipleRingsets_FromPixels_UD = New System.Windows.Forms.NumericUpDown()
        Me.Settings_MultipleRingsets_To_Lbl = New System.Windows.Forms.Label()
        Me.Settings_MultipleRingsets_Pixels_Lbl = New System.Windows.Forms.Label()
        Me.Settings_MultipleRingsets_CB = New System.Windows.Forms.CheckBox()
        Me.PhotometrySettingsSave_Lbl = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.FilterKeywordMapping_Btn = New System.Windows.Forms.Button()
        Me.Settings_Corrections_GB = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Settings_Transformation_CB = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Settings_Extinction_CB = New System.Windows.Forms.CheckBox()
        Me.LiveModeGB = New System.Windows.Forms.GroupBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Settings_LiveMode_StopTime_DTP = New System.Windows.Forms.DateTimePicker()
        Me.Settings_LiveMode_StopDate_DTP = New System.Windows.Forms.DateTimePicker()
        Me.Settings_WaitDuration_UD = New System.Windows.Forms.NumericUpDown()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.Settings_LiveMode_StopTime_RB = New System.Windows.Forms.RadioButton()
        Me.Settings_LiveMode_Duration_RB = New System.Windows.Forms.RadioButton()
        Me.GroupBox12.SuspendLayout
        Me.GroupBox11.SuspendLayout
        Me.GroupBox10.SuspendLayout
        CType(Me.Settings_SkyAnnulus_UD,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Settings_Gap_UD,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Settings_StarAperturePix_UD,System.ComponentModel.ISupportInitialize).BeginInit
        Me.GroupBox14.SuspendLayout
        Me.GroupBox13.SuspendLayout
        Me.Settings_MultipleRingsets_GB.SuspendLayout
        CType(Me.Settings_MultipleRingsets_StepSize_UD,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Settings_MultipleRingsets_ToPixels_UD,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Settings_MultipleRingsets_FromPixels_UD,System.ComponentModel.ISupportInitialize).BeginInit
        Me.GroupBox2.SuspendLayout
        Me.Settings_Corrections_GB.SuspendLayout
        Me.LiveModeGB.SuspendLayout
        CType(Me.Settings_WaitDuration_UD,System.ComponentModel.ISupportInitialize).BeginInit
        Me.SuspendLayout
        '
        'GroupBox12
        '
        Me.GroupBox12.Controls.Add(Me.Settings_HighProperMotion_RB)
        Me.GroupBox12.Controls.Add(Me.Settings_PositionAperture_RB)
        Me.GroupBox12.Controls.Add(Me.Settings_AllowFainterThan_RB)
        Me.GroupBox12.Controls.Add(Me.Settings_ExcludeStars_CB)
        Me.GroupBox12.Location = New System.Drawing.Point(249, 7)
        Me.GroupBox12.Name = "GroupBox12"
        Me.GroupBox12.Size = New System.Drawing.Size(257, 117)
        Me.GroupBox12.TabIndex = 19
        Me.GroupBox12.TabStop = false
        Me.GroupBox12.Text = "Other parameters"
        '
        'Settings_HighProperMotion_RB
        '
        Me.Settings_HighProperMotion_RB.AutoSize = true
        Me.Settings_HighProperMotion_RB.Location = New System.Drawing.Point(13, 88)
        Me.Settings_HighProperMotion_RB.Name = "Settings_HighProperMotion_RB"
        Me.Settings_HighProperMotion_RB.Size = New System.Drawing.Size(194, 17)
        Me.Settings_HighProperMotion_RB.TabIndex = 17
        Me.Settings_HighProperMotion_RB.TabStop = true
        Me.Settings_HighProperMotion_RB.Text = "Allow high proper motion Target star"
        Me.Settings_HighProperMotion_RB.UseVisualStyleBackColor = true
        '
        'Settings_PositionAperture_RB
        '
        Me.Settings_PositionAperture_RB.AutoSize = true
        Me.Settings_PositionAperture_RB.Location = New System.Drawing.Point(13, 65)
        Me.Settings_PositionAperture_RB.Name = "Settings_PositionAperture_RB"
        Me.Settings_PositionAperture_RB.Size = New System.Drawing.Size(150, 17)
        Me.Settings_PositionAperture_RB.TabIndex = 16
        Me.Settings_PositionAperture_RB.TabStop = true
        Me.Settings_PositionAperture_RB.Text = "Allow very faint Target star"
        Me.Settings_PositionAperture_RB.UseVisualStyleBackColor = true
        '
        'Settings_AllowFainterThan_RB
        '
        Me.Settings_AllowFainterThan_RB.AutoSize = true
        Me.Settings_AllowFainterThan_RB.Location = New System.Drawing.Point(13, 42)
        Me.Settings_AllowFainterThan_RB.Name = "Settings_AllowFainterThan_RB"
        Me.Settings_AllowFainterThan_RB.Size = New System.Drawing.Size(172, 17)
        Me.Settings_AllowFainterThan_RB.TabIndex = 15
        Me.Settings_AllowFainterThan_RB.TabStop = true
        Me.Settings_AllowFainterThan_RB.Text = "Allow Fainter-than observations"
        Me.Settings_AllowFainterThan_RB.UseVisualStyleBackColor = true
        '
        'Settings_ExcludeStars_CB
        '
        Me.Settings_ExcludeStars_CB.AutoSize = true
        Me.Settings_ExcludeStars_CB.Location = New System.Drawing.Point(13, 19)
        Me.Settings_ExcludeStars_CB.Name = "Settings_ExcludeStars_CB"
        Me.Settings_ExcludeStars_CB.Size = New System.Drawing.Size(161, 17)
        Me.Settings_ExcludeStars_CB.TabIndex = 5
        Me.Settings_ExcludeStars_CB.Text = "Exclude stars in Sky annulus"
        Me.Settings_ExcludeStars_CB.UseVisualStyleBackColor = true
        '
        'GroupBox11
        '
        Me.GroupBox11.Controls.Add(Me.Settings_EnsembleWMean_RB)
        Me.GroupBox11.Controls.Add(Me.Settings_EnsembleMean_RB)
        Me.GroupBox11.Controls.Add(Me.Settings_EnsembleMaster_RB)
        Me.GroupBox11.Location = New System.Drawing.Point(250, 130)
        Me.GroupBox11.Name = "GroupBox11"
        Me.GroupBox11.Size = New System.Drawing.Size(110, 104)
        Me.GroupBox11.TabIndex = 18
        Me.GroupBox11.TabStop = false
        Me.GroupBox11.Text = "Ensemble type"
        '
        'Settings_EnsembleWMean_RB
        '
        Me.Settings_EnsembleWMean_RB.AutoSize = true
        Me.Settings_EnsembleWMean_RB.Location = New System.Drawing.Point(7, 73)
        Me.Settings_EnsembleWMean_RB.Name = "Settings_EnsembleWMean_RB"
        Me.Settings_EnsembleWMean_RB.Size = New System.Drawing.Size(100, 17)
        Me.Settings_EnsembleWMean_RB.TabIndex = 14
        Me.Settings_EnsembleWMean_RB.TabStop = true
        Me.Settings_EnsembleWMean_RB.Text = "Weighted mean"
        Me.Settings_EnsembleWMean_RB.UseVisualStyleBackColor = true
        '
        'Settings_EnsembleMean_RB
        '
        Me.Settings_EnsembleMean_RB.AutoSize = true
        Me.Settings_EnsembleMean_RB.Location = New System.Drawing.Point(7, 46)
        Me.Settings_EnsembleMean_RB.Name = "Settings_EnsembleMean_RB"
        Me.Settings_EnsembleMean_RB.Size = New System.Drawing.Size(52, 17)
        Me.Settings_EnsembleMean_RB.TabIndex = 13
        Me.Settings_EnsembleMean_RB.TabStop = true
        Me.Settings_EnsembleMean_RB.Text = "Mean"
        Me.Settings_EnsembleMean_RB.UseVisualStyleBackColor = true
        '
        'Settings_EnsembleMaster_RB
        '
        Me.Settings_EnsembleMaster_RB.AutoSize = true
        Me.Settings_EnsembleMaster_RB.Location = New System.Drawing.Point(7, 19)
        Me.Settings_EnsembleMaster_RB.Name = "Settings_EnsembleMaster_RB"
        Me.Settings_EnsembleMaster_RB.Size = New System.Drawing.Size(77, 17)
        Me.Settings_EnsembleMaster_RB.TabIndex = 12
        Me.Settings_EnsembleMaster_RB.TabStop = true
        Me.Settings_EnsembleMaster_RB.Text = "Master star"
        Me.Settings_EnsembleMaster_RB.UseVisualStyleBackColor = true
        '
        'GroupBox10
        '
        Me.GroupBox10.Controls.Add(Me.Label1)
        Me.GroupBox10.Controls.Add(Me.Settings_StarApertureFWHM_Lbl)
        Me.GroupBox10.Controls.Add(Me.Settings_StarApertureFWHM_RB)
        Me.GroupBox10.Controls.Add(Me.Settings_StarAperturePix_RB)
        Me.GroupBox10.Controls.Add(Me.Settings_StarApertureFWHMfactor_TB)
        Me.GroupBox10.Controls.Add(Me.Label26)
        Me.GroupBox10.Controls.Add(Me.Label25)
        Me.GroupBox10.Controls.Add(Me.Settings_StarAperturePix_Lbl)
        Me.GroupBox10.Controls.Add(Me.Settings_SkyAnnulus_UD)
        Me.GroupBox10.Controls.Add(Me.Settings_Gap_UD)
        Me.GroupBox10.Controls.Add(Me.Settings_StarAperturePix_UD)
        Me.GroupBox10.Controls.Add(Me.Label23)
        Me.GroupBox10.Controls.Add(Me.Label22)
        Me.GroupBox10.Location = New System.Drawing.Point(9, 7)
        Me.GroupBox10.Name = "GroupBox10"
        Me.GroupBox10.Size = New System.Drawing.Size(234, 136)
        Me.GroupBox10.TabIndex = 17
        Me.GroupBox10.TabStop = false
        Me.GroupBox10.Text = "Aperture photometry ringset"
        '
        'Label1
        '
        Me.Label1.AutoSize = true
        Me.Label1.Location = New System.Drawing.Point(6, 36)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(71, 13)
        Me.Label1.TabIndex = 48
        Me.Label1.Text = "Star aperture:"
        '
        'Settings_StarApertureFWHM_Lbl
        '
        Me.Settings_StarApertureFWHM_Lbl.AutoSize = true
        Me.Settings_StarApertureFWHM_Lbl.Location = New System.Drawing.Point(130, 49)
        Me.Settings_StarApertureFWHM_Lbl.Name = "Settings_StarApertureFWHM_Lbl"
        Me.Settings_StarApertureFWHM_Lbl.Size = New System.Drawing.Size(80, 13)
        Me.Settings_StarApertureFWHM_Lbl.TabIndex = 14
        Me.Settings_StarApertureFWHM_Lbl.Text = "x image FWHM"
        '
        'Settings_StarApertureFWHM_RB
        '
        Me.Settings_StarApertureFWHM_RB.AutoSize = true
        Me.Settings_StarApertureFWHM_RB.Location = New System.Drawing.Point(80, 49)
        Me.Settings_StarApertureFWHM_RB.Name = "Settings_StarApertureFWHM_RB"
        Me.Settings_StarApertureFWHM_RB.Size = New System.Drawing.Size(14, 13)
        Me.Settings_StarApertureFWHM_RB.TabIndex = 13
        Me.Settings_StarApertureFWHM_RB.TabStop = true
        Me.Settings_StarApertureFWHM_RB.UseVisualStyleBackColor = true
        '
        'Settings_StarAperturePix_RB
        '
        Me.Settings_StarAperturePix_RB.AutoSize = true
        Me.Settings_StarAperturePix_RB.Location = New System.Drawing.Point(80, 20)
        Me.Settings_StarAperturePix_RB.Name = "Settings_StarAperturePix_RB"
        Me.Settings_StarAperturePix_RB.Size = New System.Drawing.Size(14, 13)
        Me.Settings_StarAperturePix_RB.TabIndex = 12
        Me.Settings_StarAperturePix_RB.TabStop = true
        Me.Settings_StarAperturePix_RB.UseVisualStyleBackColor = true
        '
        'Settings_StarApertureFWHMfactor_TB
        '
        Me.Settings_StarApertureFWHMfactor_TB.Location = New System.Drawing.Point(100, 46)
        Me.Settings_StarApertureFWHMfactor_TB.Name = "Settings_StarApertureFWHMfactor_TB"
        Me.Settings_StarApertureFWHMfactor_TB.Size = New System.Drawing.Size(24, 20)
        Me.Settings_StarApertureFWHMfactor_TB.TabIndex = 4
        Me.Settings_StarApertureFWHMfactor_TB.Text = "1.0"
        '
        'Label26
        '
        Me.Label26.AutoSize = true
        Me.Label26.Location = New System.Drawing.Point(140, 79)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(33, 13)
        Me.Label26.TabIndex = 11
        Me.Label26.Text = "pixels"
        '
        'Label25
        '
        Me.Label25.AutoSize = true
        Me.Label25.Location = New System.Drawing.Point(140, 110)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(33, 13)
        Me.Label25.TabIndex = 10
        Me.Label25.Text = "pixels"
        '
        'Settings_StarAperturePix_Lbl
        '
        Me.Settings_StarAperturePix_Lbl.AutoSize = true
        Me.Settings_StarAperturePix_Lbl.Location = New System.Drawing.Point(153, 20)
        Me.Settings_StarAperturePix_Lbl.Name = "Settings_StarAperturePix_Lbl"
        Me.Settings_StarAperturePix_Lbl.Size = New System.Drawing.Size(33, 13)
        Me.Settings_StarAperturePix_Lbl.TabIndex = 9
        Me.Settings_StarAperturePix_Lbl.Text = "pixels"
        '
        'Settings_SkyAnnulus_UD
        '
        Me.Settings_SkyAnnulus_UD.DecimalPlaces = 1
        Me.Settings_SkyAnnulus_UD.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.Settings_SkyAnnulus_UD.Location = New System.Drawing.Point(83, 108)
        Me.Settings_SkyAnnulus_UD.Maximum = New Decimal(New Integer() {45, 0, 0, 0})
        Me.Settings_SkyAnnulus_UD.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.Settings_SkyAnnulus_UD.Name = "Settings_SkyAnnulus_UD"
        Me.Settings_SkyAnnulus_UD.Size = New System.Drawing.Size(47, 20)
        Me.Settings_SkyAnnulus_UD.TabIndex = 8
        Me.Settings_SkyAnnulus_UD.Value = New Decimal(New Integer() {8, 0, 0, 0})
        '
        'Settings_Gap_UD
        '
        Me.Settings_Gap_UD.DecimalPlaces = 1
        Me.Settings_Gap_UD.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.Settings_Gap_UD.Location = New System.Drawing.Point(83, 77)
        Me.Settings_Gap_UD.Maximum = New Decimal(New Integer() {45, 0, 0, 0})
        Me.Settings_Gap_UD.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.Settings_Gap_UD.Name = "Settings_Gap_UD"
        Me.Settings_Gap_UD.Size = New System.Drawing.Size(47, 20)
        Me.Settings_Gap_UD.TabIndex = 7
        Me.Settings_Gap_UD.Value = New Decimal(New Integer() {6, 0, 0, 0})
        '
        'Settings_StarAperturePix_UD
        '
        Me.Settings_StarAperturePix_UD.DecimalPlaces = 1
        Me.Settings_StarAperturePix_UD.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.Settings_StarAperturePix_UD.Location = New System.Drawing.Point(100, 18)
        Me.Settings_StarAperturePix_UD.Maximum = New Decimal(New Integer() {45, 0, 0, 0})
        Me.Settings_StarAperturePix_UD.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.Settings_StarAperturePix_UD.Name = "Settings_StarAperturePix_UD"
        Me.Settings_StarAperturePix_UD.Size = New System.Drawing.Size(47, 20)
        Me.Settings_StarAperturePix_UD.TabIndex = 3
        Me.Settings_StarAperturePix_UD.Value = New Decimal(New Integer() {3, 0, 0, 0})
        '
        'Label23
        '
        Me.Label23.AutoSize = true
        Me.Label23.Location = New System.Drawing.Point(8, 110)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(68, 13)
        Me.Label23.TabIndex = 2
        Me.Label23.Text = "Sky annulus:"
        '
        'Label22
        '
        Me.Label22.AutoSize = true
        Me.Label22.Location = New System.Drawing.Point(8, 79)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(30, 13)
        Me.Label22.TabIndex = 1
        Me.Label22.Text = "Gap:"
        '
        'GroupBox14
        '
        Me.GroupBox14.Controls.Add(Me.Label31)
        Me.GroupBox14.Controls.Add(Me.Label30)
        Me.GroupBox14.Controls.Add(Me.Settings_Pedestal_CB)
        Me.GroupBox14.Controls.Add(Me.Settings_Pedestal_TB)
        Me.GroupBox14.Location = New System.Drawing.Point(250, 240)
        Me.GroupBox14.Name = "GroupBox14"
        Me.GroupBox14.Size = New System.Drawing.Size(258, 52)
        Me.GroupBox14.TabIndex = 21
        Me.GroupBox14.TabStop = false
        Me.GroupBox14.Text = "Sky brightness calculation "
        '
        'Label31
        '
        Me.Label31.AutoSize = true
        Me.Label31.Font = New System.Drawing.Font("Microsoft Sans Serif", 7!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label31.Location = New System.Drawing.Point(129, 31)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(106, 13)
        Me.Label31.TabIndex = 19
        Me.Label31.Text = "PEDESTAL keyword)"
        '
        'Label30
        '
        Me.Label30.AutoSize = true
        Me.Label30.Font = New System.Drawing.Font("Microsoft Sans Serif", 7!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label30.Location = New System.Drawing.Point(129, 15)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(122, 13)
        Me.Label30.TabIndex = 18
        Me.Label30.Text = "(check to overwrite FITS "
        '
        'Settings_Pedestal_CB
        '
        Me.Settings_Pedestal_CB.AutoSize = true
        Me.Settings_Pedestal_CB.Location = New System.Drawing.Point(9, 21)
        Me.Settings_Pedestal_CB.Name = "Settings_Pedestal_CB"
        Me.Settings_Pedestal_CB.Size = New System.Drawing.Size(70, 17)
        Me.Settings_Pedestal_CB.TabIndex = 4
        Me.Settings_Pedestal_CB.Text = "Pedestal:"
        Me.Settings_Pedestal_CB.UseVisualStyleBackColor = true
        '
        'Settings_Pedestal_TB
        '
        Me.Settings_Pedestal_TB.Location = New System.Drawing.Point(82, 19)
        Me.Settings_Pedestal_TB.Name = "Settings_Pedestal_TB"
        Me.Settings_Pedestal_TB.Size = New System.Drawing.Size(40, 20)
        Me.Settings_Pedestal_TB.TabIndex = 3
        '
        'GroupBox13
        '
        Me.GroupBox13.Controls.Add(Me.Settings_SkyBGMean_RB)
        Me.GroupBox13.Controls.Add(Me.Settings_SkyBgMedian_RB)
        Me.GroupBox13.Location = New System.Drawing.Point(9, 240)
        Me.GroupBox13.Name = "GroupBox13"
        Me.GroupBox13.Size = New System.Drawing.Size(234, 52)
        Me.GroupBox13.TabIndex = 20
        Me.GroupBox13.TabStop = false
        Me.GroupBox13.Text = "Sky background calculation "
        '
        'Settings_SkyBGMean_RB
        '
        Me.Settings_SkyBGMean_RB.AutoSize = true
        Me.Settings_SkyBGMean_RB.Location = New System.Drawing.Point(131, 23)
        Me.Settings_SkyBGMean_RB.Name = "Settings_SkyBGMean_RB"
        Me.Settings_SkyBGMean_RB.Size = New System.Drawing.Size(52, 17)
        Me.Settings_SkyBGMean_RB.TabIndex = 13
        Me.Settings_SkyBGMean_RB.TabStop = true
        Me.Settings_SkyBGMean_RB.Text = "Mean"
        Me.Settings_SkyBGMean_RB.UseVisualStyleBackColor = true
        '
        'Settings_SkyBgMedian_RB
        '
        Me.Settings_SkyBgMedian_RB.AutoSize = true
        Me.Settings_SkyBgMedian_RB.Location = New System.Drawing.Point(8, 23)
        Me.Settings_SkyBgMedian_RB.Name = "Settings_SkyBgMedian_RB"
        Me.Settings_SkyBgMedian_RB.Size = New System.Drawing.Size(60, 17)
        Me.Settings_SkyBgMedian_RB.TabIndex = 12
        Me.Settings_SkyBgMedian_RB.TabStop = true
        Me.Settings_SkyBgMedian_RB.Text = "Median"
        Me.Settings_SkyBgMedian_RB.UseVisualStyleBackColor = true
        '
        'Settings_MultipleRingsets_GB
        '
        Me.Settings_MultipleRingsets_GB.Controls.Add(Me.Settings_MultipleRingsets_Pixel2_Lbl)
        Me.Settings_MultipleRingsets_GB.Controls.Add(Me.Settings_MultipleRingsets_StepSize_UD)
        Me.Settings_MultipleRingsets_GB.Controls.Add(Me.Settings_MultipleRingsets_Step_Lbl)
        Me.Settings_MultipleRingsets_GB.Controls.Add(Me.Settings_MultipleRingsets_ToPixels_UD)
        Me.Settings_MultipleRingsets_GB.Controls.Add(Me.Settings_MultipleRingsets_FromPixels_UD)
        Me.Settings_MultipleRingsets_GB.Controls.Add(Me.Settings_MultipleRingsets_To_Lbl)
        Me.Settings_MultipleRingsets_GB.Controls.Add(Me.Settings_MultipleRingsets_Pixels_Lbl)
        Me.Settings_MultipleRingsets_GB.Controls.Add(Me.Settings_MultipleRingsets_CB)
        Me.Settings_MultipleRingsets_GB.Location = New System.Drawing.Point(9, 157)
        Me.Settings_MultipleRingsets_GB.Name = "Settings_MultipleRingsets_GB"
        Me.Settings_MultipleRingsets_GB.Size = New System.Drawing.Size(234, 77)
        Me.Settings_MultipleRingsets_GB.TabIndex = 24
        Me.Settings_MultipleRingsets_GB.TabStop = false
        Me.Settings_MultipleRingsets_GB.Text = "Multiple ringsets - Star aperture range"
        '
        'Settings_MultipleRingsets_Pixel2_Lbl
        '
        Me.Settings_MultipleRingsets_Pixel2_Lbl.AutoSize = true
        Me.Settings_MultipleRingsets_Pixel2_Lbl.Location = New System.Drawing.Point(108, 52)
        Me.Settings_MultipleRingsets_Pixel2_Lbl.Name = "Settings_MultipleRingsets_Pixel2_Lbl"
        Me.Settings_MultipleRingsets_Pixel2_Lbl.Size = New System.Drawing.Size(33, 13)
        Me.Settings_MultipleRingsets_Pixel2_Lbl.TabIndex = 52
        Me.Settings_MultipleRingsets_Pixel2_Lbl.Text = "pixels"
        '
        'Settings_MultipleRingsets_StepSize_UD
        '
        Me.Settings_MultipleRingsets_StepSize_UD.DecimalPlaces = 1
        Me.Settings_MultipleRingsets_StepSize_UD.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.Settings_MultipleRingsets_StepSize_UD.Location = New System.Drawing.Point(54, 50)
        Me.Settings_MultipleRingsets_StepSize_UD.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.Settings_MultipleRingsets_StepSize_UD.Minimum = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.Settings_MultipleRingsets_StepSize_UD.Name = "Settings_MultipleRingsets_StepSize_UD"
        Me.Settings_MultipleRingsets_StepSize_UD.Size = New System.Drawing.Size(47, 20)
        Me.Settings_MultipleRingsets_StepSize_UD.TabIndex = 51
        Me.Settings_MultipleRingsets_StepSize_UD.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Settings_MultipleRingsets_Step_Lbl
        '
        Me.Settings_MultipleRingsets_Step_Lbl.AutoSize = true
        Me.Settings_MultipleRingsets_Step_Lbl.Location = New System.Drawing.Point(21, 52)
        Me.Settings_MultipleRingsets_Step_Lbl.Name = "Settings_MultipleRingsets_Step_Lbl"
        Me.Settings_MultipleRingsets_Step_Lbl.Size = New System.Drawing.Size(29, 13)
        Me.Settings_MultipleRingsets_Step_Lbl.TabIndex = 50
        Me.Settings_MultipleRingsets_Step_Lbl.Text = "Step"
        '
        'Settings_MultipleRingsets_ToPixels_UD
        '
        Me.Settings_MultipleRingsets_ToPixels_UD.DecimalPlaces = 1
        Me.Settings_MultipleRingsets_ToPixels_UD.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.Settings_MultipleRingsets_ToPixels_UD.Location = New System.Drawing.Point(126, 21)
        Me.Settings_MultipleRingsets_ToPixels_UD.Maximum = New Decimal(New Integer() {45, 0, 0, 0})
        Me.Settings_MultipleRingsets_ToPixels_UD.Minimum = New Decimal(New Integer() {3, 0, 0, 0})
        Me.Settings_MultipleRingsets_ToPixels_UD.Name = "Settings_MultipleRingsets_ToPixels_UD"
        Me.Settings_MultipleRingsets_ToPixels_UD.Size = New System.Drawing.Size(47, 20)
        Me.Settings_MultipleRingsets_ToPixels_UD.TabIndex = 25
        Me.Settings_MultipleRingsets_ToPixels_UD.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'Settings_MultipleRingsets_FromPixels_UD
        '
        Me.Settings_MultipleRingsets_FromPixels_UD.DecimalPlaces = 1
        Me.Settings_MultipleRingsets_FromPixels_UD.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.Settings_MultipleRingsets_FromPixels_UD.Location = New System.Drawing.Point(54, 21)
        Me.Settings_MultipleRingsets_FromPixels_UD.Maximum = New Decimal(New Integer() {44, 0, 0, 0})
        Me.Settings_MultipleRingsets_FromPixels_UD.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.Settings_MultipleRingsets_FromPixels_UD.Name = "Settings_MultipleRingsets_FromPixels_UD"
        Me.Settings_MultipleRingsets_FromPixels_UD.Size = New System.Drawing.Size(47, 20)
        Me.Settings_MultipleRingsets_FromPixels_UD.TabIndex = 48
        Me.Settings_MultipleRingsets_FromPixels_UD.Value = New Decimal(New Integer() {3, 0, 0, 0})
        '
        'Settings_MultipleRingsets_To_Lbl
        '
        Me.Settings_MultipleRingsets_To_Lbl.AutoSize = true
        Me.Settings_MultipleRingsets_To_Lbl.Location = New System.Drawing.Point(108, 23)
        Me.Settings_MultipleRingsets_To_Lbl.Name = "Settings_MultipleRingsets_To_Lbl"
        Me.Settings_MultipleRingsets_To_Lbl.Size = New System.Drawing.Size(16, 13)
        Me.Settings_MultipleRingsets_To_Lbl.TabIndex = 49
        Me.Settings_MultipleRingsets_To_Lbl.Text = "to"
        '
        'Settings_MultipleRingsets_Pixels_Lbl
        '
        Me.Settings_MultipleRingsets_Pixels_Lbl.AutoSize = true
        Me.Settings_MultipleRingsets_Pixels_Lbl.Location = New System.Drawing.Point(181, 23)
        Me.Settings_MultipleRingsets_Pixels_Lbl.Name = "Settings_MultipleRingsets_Pixels_Lbl"
        Me.Settings_MultipleRingsets_Pixels_Lbl.Size = New System.Drawing.Size(33, 13)
        Me.Settings_MultipleRingsets_Pixels_Lbl.TabIndex = 25
        Me.Settings_MultipleRingsets_Pixels_Lbl.Text = "pixels"
        '
        'Settings_MultipleRingsets_CB
        '
        Me.Settings_MultipleRingsets_CB.AutoSize = true
        Me.Settings_MultipleRingsets_CB.Location = New System.Drawing.Point(6, 23)
        Me.Settings_MultipleRingsets_CB.Name = "Settings_MultipleRingsets_CB"
        Me.Settings_MultipleRingsets_CB.Size = New System.Drawing.Size(49, 17)
        Me.Settings_MultipleRingsets_CB.TabIndex = 47
        Me.Settings_MultipleRingsets_CB.Text = "From"
        Me.Settings_MultipleRingsets_CB.UseVisualStyleBackColor = true
        '
        'PhotometrySettingsSave_Lbl
        '
        Me.PhotometrySettingsSave_Lbl.AutoSize = true
        Me.PhotometrySettingsSave_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.PhotometrySettingsSave_Lbl.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.PhotometrySettingsSave_Lbl.Location = New System.Drawing.Point(7, 371)
        Me.PhotometrySettingsSave_Lbl.Name = "PhotometrySettingsSave_Lbl"
        Me.PhotometrySettingsSave_Lbl.Size = New System.Drawing.Size(326, 12)
        Me.PhotometrySettingsSave_Lbl.TabIndex = 68
        Me.PhotometrySettingsSave_Lbl.Text = "Settings are automatically saved to the current Settings file (PhoransoSettings)"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.FilterKeywordMapping_Btn)
        Me.GroupBox2.Location = New System.Drawing.Point(9, 298)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(234, 45)
        Me.GroupBox2.TabIndex = 21
        Me.GroupBox2.TabStop = false
        '
        'FilterKeywordMapping_Btn
        '
        Me.FilterKeywordMapping_Btn.Location = New System.Drawing.Point(33, 13)
        Me.FilterKeywordMapping_Btn.Name = "FilterKeywordMapping_Btn"
        Me.FilterKeywordMapping_Btn.Size = New System.Drawing.Size(165, 23)
        Me.FilterKeywordMapping_Btn.TabIndex = 0
        Me.FilterKeywordMapping_Btn.Text = "FILTER keyword mapping..."
        Me.FilterKeywordMapping_Btn.UseVisualStyleBackColor = true
        '
        'Settings_Corrections_GB
        '
        Me.Settings_Corrections_GB.Controls.Add(Me.Label3)
        Me.Settings_Corrections_GB.Controls.Add(Me.Settings_Transformation_CB)
        Me.Settings_Corrections_GB.Controls.Add(Me.Label2)
        Me.Settings_Corrections_GB.Controls.Add(Me.Settings_Extinction_CB)
        Me.Settings_Corrections_GB.Location = New System.Drawing.Point(387, 130)
        Me.Settings_Corrections_GB.Name = "Settings_Corrections_GB"
        Me.Settings_Corrections_GB.Size = New System.Drawing.Size(119, 104)
        Me.Settings_Corrections_GB.TabIndex = 19
        Me.Settings_Corrections_GB.TabStop = false
        Me.Settings_Corrections_GB.Text = "Apply corrections"
        '
        'Label3
        '
        Me.Label3.AutoSize = true
        Me.Label3.Location = New System.Drawing.Point(35, 80)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(62, 13)
        Me.Label3.TabIndex = 51
        Me.Label3.Text = "Coefficients"
        '
        'Settings_Transformation_CB
        '
        Me.Settings_Transformation_CB.AutoSize = true
        Me.Settings_Transformation_CB.Location = New System.Drawing.Point(16, 60)
        Me.Settings_Transformation_CB.Name = "Settings_Transformation_CB"
        Me.Settings_Transformation_CB.Size = New System.Drawing.Size(96, 17)
        Me.Settings_Transformation_CB.TabIndex = 50
        Me.Settings_Transformation_CB.Text = "Transformation"
        Me.Settings_Transformation_CB.UseVisualStyleBackColor = true
        '
        'Label2
        '
        Me.Label2.AutoSize = true
        Me.Label2.Location = New System.Drawing.Point(35, 39)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(62, 13)
        Me.Label2.TabIndex = 49
        Me.Label2.Text = "Coefficients"
        '
        'Settings_Extinction_CB
        '
        Me.Settings_Extinction_CB.AutoSize = true
        Me.Settings_Extinction_CB.Location = New System.Drawing.Point(16, 19)
        Me.Settings_Extinction_CB.Name = "Settings_Extinction_CB"
        Me.Settings_Extinction_CB.Size = New System.Drawing.Size(72, 17)
        Me.Settings_Extinction_CB.TabIndex = 20
        Me.Settings_Extinction_CB.Text = "Extinction"
        Me.Settings_Extinction_CB.UseVisualStyleBackColor = true
        '
        'LiveModeGB
        '
        Me.LiveModeGB.Controls.Add(Me.Label4)
        Me.LiveModeGB.Controls.Add(Me.Settings_LiveMode_StopTime_DTP)
        Me.LiveModeGB.Controls.Add(Me.Settings_LiveMode_StopDate_DTP)
        Me.LiveModeGB.Controls.Add(Me.Settings_WaitDuration_UD)
        Me.LiveModeGB.Controls.Add(Me.Label7)
        Me.LiveModeGB.Controls.Add(Me.RadioButton1)
        Me.LiveModeGB.Controls.Add(Me.Settings_LiveMode_StopTime_RB)
        Me.LiveModeGB.Controls.Add(Me.Settings_LiveMode_Duration_RB)
        Me.LiveModeGB.Location = New System.Drawing.Point(249, 298)
        Me.LiveModeGB.Name = "LiveModeGB"
        Me.LiveModeGB.Size = New System.Drawing.Size(259, 70)
        Me.LiveModeGB.TabIndex = 19
        Me.LiveModeGB.TabStop = false
        Me.LiveModeGB.Text = "Live mode termination"
        '
        'Label4
        '
        Me.Label4.AutoSize = true
        Me.Label4.Location = New System.Drawing.Point(227, 45)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(22, 13)
        Me.Label4.TabIndex = 72
        Me.Label4.Text = "UT"
        '
        'Settings_LiveMode_StopTime_DTP
        '
        Me.Settings_LiveMode_StopTime_DTP.CustomFormat = "HH:mm:ss"
        Me.Settings_LiveMode_StopTime_DTP.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.Settings_LiveMode_StopTime_DTP.Location = New System.Drawing.Point(147, 41)
        Me.Settings_LiveMode_StopTime_DTP.Name = "Settings_LiveMode_StopTime_DTP"
        Me.Settings_LiveMode_StopTime_DTP.ShowUpDown = true
        Me.Settings_LiveMode_StopTime_DTP.Size = New System.Drawing.Size(74, 20)
        Me.Settings_LiveMode_StopTime_DTP.TabIndex = 71
        '
        'Settings_LiveMode_StopDate_DTP
        '
        Me.Settings_LiveMode_StopDate_DTP.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.Settings_LiveMode_StopDate_DTP.Location = New System.Drawing.Point(48, 41)
        Me.Settings_LiveMode_StopDate_DTP.Name = "Settings_LiveMode_StopDate_DTP"
        Me.Settings_LiveMode_StopDate_DTP.Size = New System.Drawing.Size(96, 20)
        Me.Settings_LiveMode_StopDate_DTP.TabIndex = 70
        '
        'Settings_WaitDuration_UD
        '
        Me.Settings_WaitDuration_UD.Location = New System.Drawing.Point(179, 19)
        Me.Settings_WaitDuration_UD.Maximum = New Decimal(New Integer() {20, 0, 0, 0})
        Me.Settings_WaitDuration_UD.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.Settings_WaitDuration_UD.Name = "Settings_WaitDuration_UD"
        Me.Settings_WaitDuration_UD.Size = New System.Drawing.Size(42, 20)
        Me.Settings_WaitDuration_UD.TabIndex = 69
        Me.Settings_WaitDuration_UD.Value = New Decimal(New Integer() {3, 0, 0, 0})
        '
        'Label7
        '
        Me.Label7.AutoSize = true
        Me.Label7.Location = New System.Drawing.Point(227, 21)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(23, 13)
        Me.Label7.TabIndex = 68
        Me.Label7.Text = "min"
        '
        'RadioButton1
        '
        Me.RadioButton1.AutoSize = true
        Me.RadioButton1.Location = New System.Drawing.Point(7, 73)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(100, 17)
        Me.RadioButton1.TabIndex = 14
        Me.RadioButton1.TabStop = true
        Me.RadioButton1.Text = "Weighted mean"
        Me.RadioButton1.UseVisualStyleBackColor = true
        '
        'Settings_LiveMode_StopTime_RB
        '
        Me.Settings_LiveMode_StopTime_RB.AutoSize = true
        Me.Settings_LiveMode_StopTime_RB.Location = New System.Drawing.Point(7, 41)
        Me.Settings_LiveMode_StopTime_RB.Name = "Settings_LiveMode_StopTime_RB"
        Me.Settings_LiveMode_StopTime_RB.Size = New System.Drawing.Size(39, 17)
        Me.Settings_LiveMode_StopTime_RB.TabIndex = 13
        Me.Settings_LiveMode_StopTime_RB.TabStop = true
        Me.Settings_LiveMode_StopTime_RB.Text = "On"
        Me.Settings_LiveMode_StopTime_RB.UseVisualStyleBackColor = true
        '
        'Settings_LiveMode_Duration_RB
        '
        Me.Settings_LiveMode_Duration_RB.AutoSize = true
        Me.Settings_LiveMode_Duration_RB.Location = New System.Drawing.Point(7, 19)
        Me.Settings_LiveMode_Duration_RB.Name = "Settings_LiveMode_Duration_RB"
        Me.Settings_LiveMode_Duration_RB.Size = New System.Drawing.Size(160, 17)
        Me.Settings_LiveMode_Duration_RB.TabIndex = 12
        Me.Settings_LiveMode_Duration_RB.TabStop = true
        Me.Settings_LiveMode_Duration_RB.Text = "If no new science images for"
        Me.Settings_LiveMode_Duration_RB.UseVisualStyleBackColor = true
        '
        'PhotometrySettingsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(515, 391)
        Me.Controls.Add(Me.LiveModeGB)
        Me.Controls.Add(Me.Settings_Corrections_GB)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.PhotometrySettingsSave_Lbl)
        Me.Controls.Add(Me.Settings_MultipleRingsets_GB)
        Me.Controls.Add(Me.GroupBox14)
        Me.Controls.Add(Me.GroupBox13)
        Me.Controls.Add(Me.GroupBox12)
        Me.Controls.Add(Me.GroupBox11)
        Me.Controls.Add(Me.GroupBox10)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "PhotometrySettingsForm"
        Me.Text = "Photometry settings"
        Me.GroupBox12.ResumeLayout(false)
        Me.GroupBox12.PerformLayout
        Me.GroupBox11.ResumeLayout(false)
        Me.GroupBox11.PerformLayout
        Me.GroupBox10.ResumeLayout(false)
        Me.GroupBox10.PerformLayout
        CType(Me.Settings_SkyAnnulus_UD,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Settings_Gap_UD,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Settings_StarAperturePix_UD,System.ComponentModel.ISupportInitialize).EndInit
        Me.GroupBox14.ResumeLayout(false)
        Me.GroupBox14.PerformLayout
        Me.GroupBox13.ResumeLayout(false)
        Me.GroupBox13.PerformLayout
        Me.Settings_MultipleRingsets_GB.ResumeLayout(false)
        Me.Settings_MultipleRingsets_GB.PerformLayout
        CType(Me.Settings_MultipleRingsets_StepSize_UD,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Settings_MultipleRingsets_ToPixels_UD,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Settings_MultipleRingsets_FromPixels_UD,System.ComponentModel.ISupportInitialize).EndInit
        Me.GroupBox2.ResumeLayout(false)
        Me.Settings_Corrections_GB.ResumeLayout(false)
        Me.Settings_Corrections_GB.PerformLayout
        Me.LiveModeGB.ResumeLayout(false)
        Me.LiveModeGB.PerformLayout
        CType(Me.Settings_WaitDuration_UD,System.ComponentModel.ISupportInitialize).EndInit
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub

    Friend WithEvents GroupBox12 As GroupBox
    Friend WithEvents Settings_ExcludeStars_CB As CheckBox
    Friend WithEvents GroupBox11 As GroupBox
    Friend WithEvents Settings_EnsembleWMean_RB As RadioButton
    Friend WithEvents Settings_EnsembleMean_RB As RadioButton
    Friend WithEvents Settings_EnsembleMaster_RB As RadioButton
    Friend WithEvents GroupBox10 As GroupBox
    Friend WithEvents Settings_StarApertureFWHM_Lbl As Label
    Friend WithEvents Settings_StarApertureFWHM_RB As RadioButton
    Friend WithEvents Settings_StarAperturePix_RB As RadioButton
    Friend WithEvents Settings_StarApertureFWHMfactor_TB As TextBox
    Friend WithEvents Label26 As Label
    Friend WithEvents Label25 As Label
    Friend WithEvents Settings_StarAperturePix_Lbl As Label
    Friend WithEvents Settings_SkyAnnulus_UD As NumericUpDown
    Friend WithEvents Settings_Gap_UD As NumericUpDown
    Friend WithEvents Settings_StarAperturePix_UD As NumericUpDown
    Friend WithEvents Label23 As Label
    Friend WithEvents Label22 As Label
    Friend WithEvents GroupBox14 As GroupBox
    Friend WithEvents Label31 As Label
    Friend WithEvents Label30 As Label
    Friend WithEvents Settings_Pedestal_CB As CheckBox
    Friend WithEvents Settings_Pedestal_TB As TextBox
    Friend WithEvents GroupBox13 As GroupBox
    Friend WithEvents Settings_SkyBGMean_RB As RadioButton
    Friend WithEvents Settings_SkyBgMedian_RB As RadioButton
    Friend WithEvents Settings_MultipleRingsets_GB As GroupBox
    Friend WithEvents Settings_MultipleRingsets_CB As CheckBox
    Friend WithEvents Settings_MultipleRingsets_Pixels_Lbl As Label
    Friend WithEvents Settings_MultipleRingsets_ToPixels_UD As NumericUpDown
    Friend WithEvents Label1 As Label
    Friend WithEvents Settings_MultipleRingsets_FromPixels_UD As NumericUpDown
    Friend WithEvents Settings_MultipleRingsets_To_Lbl As Label
    Friend WithEvents PhotometrySettingsSave_Lbl As Label
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents FilterKeywordMapping_Btn As Button
    Friend WithEvents Settings_Corrections_GB As GroupBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Settings_Transformation_CB As CheckBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Settings_Extinction_CB As CheckBox
    Friend WithEvents Settings_PositionAperture_RB As RadioButton
    Friend WithEvents Settings_AllowFainterThan_RB As RadioButton
    Friend WithEvents Settings_HighProperMotion_RB As RadioButton
    Friend WithEvents Settings_MultipleRingsets_Pixel2_Lbl As Label
    Friend WithEvents Settings_MultipleRingsets_StepSize_UD As NumericUpDown
    Friend WithEvents Settings_MultipleRingsets_Step_Lbl As Label
    Friend WithEvents LiveModeGB As GroupBox
    Friend WithEvents RadioButton1 As RadioButton
    Friend WithEvents Settings_LiveMode_StopTime_RB As RadioButton
    Friend WithEvents Settings_LiveMode_Duration_RB As RadioButton
    Friend WithEvents Label7 As Label
    Friend WithEvents Settings_WaitDuration_UD As NumericUpDown
    Friend WithEvents Label4 As Label
    Friend WithEvents Settings_LiveMode_StopTime_DTP As DateTimePicker
    Friend WithEvents Settings_LiveMode_StopDate_DTP As DateTimePicker
End Class
