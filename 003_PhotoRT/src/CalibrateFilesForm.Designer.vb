<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CalibrateFilesForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CalibrateFilesForm))
        Me.Calibrate_PB = New System.Windows.Forms.ProgressBar()
        Me.SolveDuringCalibration_CB = New System.Windows.Forms.CheckBox()
        Me.RawImagesFolder_Btn = New System.Windows.Forms.Button()
        Me.RawImagesFolder_TB = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.MasterFilesFolder_TB = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CalibratedFilesFolder_TB = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Status2_TB = New System.Windows.Forms.TextBox()
        Me.Calibrate_Btn = New System.Windows.Forms.Button()
        Me.Abort_Btn = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.Status3_TB = New System.Windows.Forms.TextBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.MasterDarkFrameForFlat_CB = New System.Windows.Forms.CheckBox()
        Me.MasterBiasFrameForFlat_CB = New System.Windows.Forms.CheckBox()
        Me.SigmaValue_TB = New System.Windows.Forms.TextBox()
        Me.Sigma2_Lbl = New System.Windows.Forms.Label()
        Me.Sigma1_Lbl = New System.Windows.Forms.Label()
        Me.MasterBiasFrameAdd_Btn = New System.Windows.Forms.Button()
        Me.MasterBiasFrame_TB = New System.Windows.Forms.TextBox()
        Me.MasterDarkFrameAdd_Btn = New System.Windows.Forms.Button()
        Me.MasterDarkFrame_TB = New System.Windows.Forms.TextBox()
        Me.RemoveImage_Btn = New System.Windows.Forms.Button()
        Me.CreateMasterImage_Btn = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.MathMethod_CB = New System.Windows.Forms.ComboBox()
        Me.ClearList_Btn = New System.Windows.Forms.Button()
        Me.AddFiles_Btn = New System.Windows.Forms.Button()
        Me.SelectedFiles_LB = New System.Windows.Forms.ListBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.MasterFlat_RB = New System.Windows.Forms.RadioButton()
        Me.MasterDark_RB = New System.Windows.Forms.RadioButton()
        Me.MasterBias_RB = New System.Windows.Forms.RadioButton()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.FullFileName_TB = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.RemoveMasterImage_Btn = New System.Windows.Forms.Button()
        Me.DGV = New System.Windows.Forms.DataGridView()
        Me.SaveCalibrationGroup_Btn = New System.Windows.Forms.Button()
        Me.Status_TB = New System.Windows.Forms.TextBox()
        Me.LoadCalibrationGroup_Btn = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CalibrationGroupName_TB = New System.Windows.Forms.TextBox()
        Me.AddMasterImages_Btn = New System.Windows.Forms.Button()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.CustomCalibration_CB = New System.Windows.Forms.ComboBox()
        Me.CustomCalibration_RB = New System.Windows.Forms.RadioButton()
        Me.AdvancedCalibration_RB = New System.Windows.Forms.RadioButton()
        Me.StandardCalibration_RB = New System.Windows.Forms.RadioButton()
        Me.CF_LoadCalibrationGroup_Btn = New System.Windows.Forms.Button()
        Me.LogErrorsOnly_CB = New System.Windows.Forms.CheckBox()
        Me.ShowLogFile_Btn = New System.Windows.Forms.Button()
        Me.RemainingTime_TB = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.CalibrateImages_CalibrationGroupName_TB = New System.Windows.Forms.TextBox()
        Me.TabControl1.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.SuspendLayout()
        '
        'Calibrate_PB
        '
        Me.Calibrate_PB.Location = New System.Drawing.Point(8, 271)
        Me.Calibrate_PB.Name = "Calibrate_PB"
        Me.Calibrate_PB.Size = New System.Drawing.Size(574, 8)
        Me.Calibrate_PB.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.Calibrate_PB.TabIndex = 17
        Me.Calibrate_PB.Visible = False
        '
        'SolveDuringCalibration_CB
        '
        Me.SolveDuringCalibration_CB.AutoSize = True
        Me.SolveDuringCalibration_CB.Location = New System.Drawing.Point(164, 287)
        Me.SolveDuringCalibration_CB.Name = "SolveDuringCalibration_CB"
        Me.SolveDuringCalibration_CB.Size = New System.Drawing.Size(222, 17)
        Me.SolveDuringCalibration_CB.TabIndex = 15
        Me.SolveDuringCalibration_CB.Text = "Solve Calibrated images during calibration"
        Me.SolveDuringCalibration_CB.UseVisualStyleBackColor = True
        '
        'RawImagesFolder_Btn
        '
        Me.RawImagesFolder_Btn.Location = New System.Drawing.Point(539, 17)
        Me.RawImagesFolder_Btn.Name = "RawImagesFolder_Btn"
        Me.RawImagesFolder_Btn.Size = New System.Drawing.Size(39, 21)
        Me.RawImagesFolder_Btn.TabIndex = 11
        Me.RawImagesFolder_Btn.Text = "..."
        Me.RawImagesFolder_Btn.UseVisualStyleBackColor = True
        '
        'RawImagesFolder_TB
        '
        Me.RawImagesFolder_TB.Location = New System.Drawing.Point(164, 18)
        Me.RawImagesFolder_TB.Name = "RawImagesFolder_TB"
        Me.RawImagesFolder_TB.ReadOnly = True
        Me.RawImagesFolder_TB.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RawImagesFolder_TB.Size = New System.Drawing.Size(366, 20)
        Me.RawImagesFolder_TB.TabIndex = 11
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(18, 21)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(139, 13)
        Me.Label4.TabIndex = 14
        Me.Label4.Text = "Folder with Science images:"
        '
        'MasterFilesFolder_TB
        '
        Me.MasterFilesFolder_TB.Location = New System.Drawing.Point(394, 103)
        Me.MasterFilesFolder_TB.Name = "MasterFilesFolder_TB"
        Me.MasterFilesFolder_TB.Size = New System.Drawing.Size(136, 20)
        Me.MasterFilesFolder_TB.TabIndex = 12
        Me.MasterFilesFolder_TB.Text = "Masterfiles"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(18, 106)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(332, 13)
        Me.Label3.TabIndex = 13
        Me.Label3.Text = "Subfolder to be created for storing the used Calibration group images:"
        '
        'CalibratedFilesFolder_TB
        '
        Me.CalibratedFilesFolder_TB.Location = New System.Drawing.Point(394, 74)
        Me.CalibratedFilesFolder_TB.Name = "CalibratedFilesFolder_TB"
        Me.CalibratedFilesFolder_TB.Size = New System.Drawing.Size(136, 20)
        Me.CalibratedFilesFolder_TB.TabIndex = 11
        Me.CalibratedFilesFolder_TB.Text = "Calibrated"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(18, 77)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(274, 13)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "Subfolder to be created for storing the Calibrated images:"
        '
        'Status2_TB
        '
        Me.Status2_TB.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Status2_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Status2_TB.Location = New System.Drawing.Point(8, 229)
        Me.Status2_TB.Multiline = True
        Me.Status2_TB.Name = "Status2_TB"
        Me.Status2_TB.ReadOnly = True
        Me.Status2_TB.Size = New System.Drawing.Size(574, 36)
        Me.Status2_TB.TabIndex = 11
        '
        'Calibrate_Btn
        '
        Me.Calibrate_Btn.Location = New System.Drawing.Point(113, 319)
        Me.Calibrate_Btn.Name = "Calibrate_Btn"
        Me.Calibrate_Btn.Size = New System.Drawing.Size(104, 24)
        Me.Calibrate_Btn.TabIndex = 11
        Me.Calibrate_Btn.Text = "Calibrate"
        Me.Calibrate_Btn.UseVisualStyleBackColor = True
        '
        'Abort_Btn
        '
        Me.Abort_Btn.Location = New System.Drawing.Point(365, 319)
        Me.Abort_Btn.Name = "Abort_Btn"
        Me.Abort_Btn.Size = New System.Drawing.Size(104, 24)
        Me.Abort_Btn.TabIndex = 12
        Me.Abort_Btn.Text = "Abort"
        Me.Abort_Btn.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(3, 4)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(604, 375)
        Me.TabControl1.TabIndex = 13
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.Status3_TB)
        Me.TabPage3.Controls.Add(Me.GroupBox4)
        Me.TabPage3.Controls.Add(Me.GroupBox3)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(596, 349)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Master images creation"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'Status3_TB
        '
        Me.Status3_TB.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Status3_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Status3_TB.Location = New System.Drawing.Point(11, 302)
        Me.Status3_TB.Multiline = True
        Me.Status3_TB.Name = "Status3_TB"
        Me.Status3_TB.ReadOnly = True
        Me.Status3_TB.Size = New System.Drawing.Size(574, 34)
        Me.Status3_TB.TabIndex = 25
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.MasterDarkFrameForFlat_CB)
        Me.GroupBox4.Controls.Add(Me.MasterBiasFrameForFlat_CB)
        Me.GroupBox4.Controls.Add(Me.SigmaValue_TB)
        Me.GroupBox4.Controls.Add(Me.Sigma2_Lbl)
        Me.GroupBox4.Controls.Add(Me.Sigma1_Lbl)
        Me.GroupBox4.Controls.Add(Me.MasterBiasFrameAdd_Btn)
        Me.GroupBox4.Controls.Add(Me.MasterBiasFrame_TB)
        Me.GroupBox4.Controls.Add(Me.MasterDarkFrameAdd_Btn)
        Me.GroupBox4.Controls.Add(Me.MasterDarkFrame_TB)
        Me.GroupBox4.Controls.Add(Me.RemoveImage_Btn)
        Me.GroupBox4.Controls.Add(Me.CreateMasterImage_Btn)
        Me.GroupBox4.Controls.Add(Me.Label8)
        Me.GroupBox4.Controls.Add(Me.MathMethod_CB)
        Me.GroupBox4.Controls.Add(Me.ClearList_Btn)
        Me.GroupBox4.Controls.Add(Me.AddFiles_Btn)
        Me.GroupBox4.Controls.Add(Me.SelectedFiles_LB)
        Me.GroupBox4.Location = New System.Drawing.Point(11, 65)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(574, 219)
        Me.GroupBox4.TabIndex = 4
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Selected files"
        '
        'MasterDarkFrameForFlat_CB
        '
        Me.MasterDarkFrameForFlat_CB.AutoSize = True
        Me.MasterDarkFrameForFlat_CB.Location = New System.Drawing.Point(16, 161)
        Me.MasterDarkFrameForFlat_CB.Margin = New System.Windows.Forms.Padding(1)
        Me.MasterDarkFrameForFlat_CB.Name = "MasterDarkFrameForFlat_CB"
        Me.MasterDarkFrameForFlat_CB.Size = New System.Drawing.Size(116, 17)
        Me.MasterDarkFrameForFlat_CB.TabIndex = 28
        Me.MasterDarkFrameForFlat_CB.Text = "Master Dark frame:"
        Me.MasterDarkFrameForFlat_CB.UseVisualStyleBackColor = True
        '
        'MasterBiasFrameForFlat_CB
        '
        Me.MasterBiasFrameForFlat_CB.AutoSize = True
        Me.MasterBiasFrameForFlat_CB.Location = New System.Drawing.Point(16, 135)
        Me.MasterBiasFrameForFlat_CB.Margin = New System.Windows.Forms.Padding(1)
        Me.MasterBiasFrameForFlat_CB.Name = "MasterBiasFrameForFlat_CB"
        Me.MasterBiasFrameForFlat_CB.Size = New System.Drawing.Size(113, 17)
        Me.MasterBiasFrameForFlat_CB.TabIndex = 27
        Me.MasterBiasFrameForFlat_CB.Text = "Master Bias frame:"
        Me.MasterBiasFrameForFlat_CB.UseVisualStyleBackColor = True
        '
        'SigmaValue_TB
        '
        Me.SigmaValue_TB.Location = New System.Drawing.Point(489, 99)
        Me.SigmaValue_TB.Name = "SigmaValue_TB"
        Me.SigmaValue_TB.Size = New System.Drawing.Size(66, 20)
        Me.SigmaValue_TB.TabIndex = 24
        Me.SigmaValue_TB.Text = "3.0"
        '
        'Sigma2_Lbl
        '
        Me.Sigma2_Lbl.AutoSize = True
        Me.Sigma2_Lbl.Location = New System.Drawing.Point(447, 110)
        Me.Sigma2_Lbl.Name = "Sigma2_Lbl"
        Me.Sigma2_Lbl.Size = New System.Drawing.Size(36, 13)
        Me.Sigma2_Lbl.TabIndex = 26
        Me.Sigma2_Lbl.Text = "value:"
        '
        'Sigma1_Lbl
        '
        Me.Sigma1_Lbl.AutoSize = True
        Me.Sigma1_Lbl.Location = New System.Drawing.Point(447, 96)
        Me.Sigma1_Lbl.Name = "Sigma1_Lbl"
        Me.Sigma1_Lbl.Size = New System.Drawing.Size(36, 13)
        Me.Sigma1_Lbl.TabIndex = 25
        Me.Sigma1_Lbl.Text = "Sigma"
        '
        'MasterBiasFrameAdd_Btn
        '
        Me.MasterBiasFrameAdd_Btn.Location = New System.Drawing.Point(434, 131)
        Me.MasterBiasFrameAdd_Btn.Name = "MasterBiasFrameAdd_Btn"
        Me.MasterBiasFrameAdd_Btn.Size = New System.Drawing.Size(49, 23)
        Me.MasterBiasFrameAdd_Btn.TabIndex = 23
        Me.MasterBiasFrameAdd_Btn.Text = "Add..."
        Me.MasterBiasFrameAdd_Btn.UseVisualStyleBackColor = True
        '
        'MasterBiasFrame_TB
        '
        Me.MasterBiasFrame_TB.Location = New System.Drawing.Point(133, 133)
        Me.MasterBiasFrame_TB.Name = "MasterBiasFrame_TB"
        Me.MasterBiasFrame_TB.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.MasterBiasFrame_TB.Size = New System.Drawing.Size(295, 20)
        Me.MasterBiasFrame_TB.TabIndex = 21
        '
        'MasterDarkFrameAdd_Btn
        '
        Me.MasterDarkFrameAdd_Btn.Location = New System.Drawing.Point(434, 157)
        Me.MasterDarkFrameAdd_Btn.Name = "MasterDarkFrameAdd_Btn"
        Me.MasterDarkFrameAdd_Btn.Size = New System.Drawing.Size(49, 23)
        Me.MasterDarkFrameAdd_Btn.TabIndex = 20
        Me.MasterDarkFrameAdd_Btn.Text = "Add..."
        Me.MasterDarkFrameAdd_Btn.UseVisualStyleBackColor = True
        '
        'MasterDarkFrame_TB
        '
        Me.MasterDarkFrame_TB.Location = New System.Drawing.Point(133, 159)
        Me.MasterDarkFrame_TB.Name = "MasterDarkFrame_TB"
        Me.MasterDarkFrame_TB.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.MasterDarkFrame_TB.Size = New System.Drawing.Size(295, 20)
        Me.MasterDarkFrame_TB.TabIndex = 18
        '
        'RemoveImage_Btn
        '
        Me.RemoveImage_Btn.Location = New System.Drawing.Point(140, 188)
        Me.RemoveImage_Btn.Name = "RemoveImage_Btn"
        Me.RemoveImage_Btn.Size = New System.Drawing.Size(138, 23)
        Me.RemoveImage_Btn.TabIndex = 17
        Me.RemoveImage_Btn.Text = "Remove from list"
        Me.RemoveImage_Btn.UseVisualStyleBackColor = True
        '
        'CreateMasterImage_Btn
        '
        Me.CreateMasterImage_Btn.Location = New System.Drawing.Point(434, 188)
        Me.CreateMasterImage_Btn.Name = "CreateMasterImage_Btn"
        Me.CreateMasterImage_Btn.Size = New System.Drawing.Size(119, 23)
        Me.CreateMasterImage_Btn.TabIndex = 16
        Me.CreateMasterImage_Btn.Text = "Create Master image"
        Me.CreateMasterImage_Btn.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(447, 54)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(106, 13)
        Me.Label8.TabIndex = 0
        Me.Label8.Text = "Combination method:"
        '
        'MathMethod_CB
        '
        Me.MathMethod_CB.FormattingEnabled = True
        Me.MathMethod_CB.Items.AddRange(New Object() {"Mean", "Median", "Sigma Mean"})
        Me.MathMethod_CB.Location = New System.Drawing.Point(450, 72)
        Me.MathMethod_CB.Name = "MathMethod_CB"
        Me.MathMethod_CB.Size = New System.Drawing.Size(105, 21)
        Me.MathMethod_CB.TabIndex = 12
        '
        'ClearList_Btn
        '
        Me.ClearList_Btn.Location = New System.Drawing.Point(287, 188)
        Me.ClearList_Btn.Name = "ClearList_Btn"
        Me.ClearList_Btn.Size = New System.Drawing.Size(138, 23)
        Me.ClearList_Btn.TabIndex = 10
        Me.ClearList_Btn.Text = "Clear list"
        Me.ClearList_Btn.UseVisualStyleBackColor = True
        '
        'AddFiles_Btn
        '
        Me.AddFiles_Btn.Location = New System.Drawing.Point(16, 188)
        Me.AddFiles_Btn.Name = "AddFiles_Btn"
        Me.AddFiles_Btn.Size = New System.Drawing.Size(115, 23)
        Me.AddFiles_Btn.TabIndex = 9
        Me.AddFiles_Btn.Text = "Add files..."
        Me.AddFiles_Btn.UseVisualStyleBackColor = True
        '
        'SelectedFiles_LB
        '
        Me.SelectedFiles_LB.FormattingEnabled = True
        Me.SelectedFiles_LB.HorizontalScrollbar = True
        Me.SelectedFiles_LB.Location = New System.Drawing.Point(16, 19)
        Me.SelectedFiles_LB.Name = "SelectedFiles_LB"
        Me.SelectedFiles_LB.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.SelectedFiles_LB.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.SelectedFiles_LB.Size = New System.Drawing.Size(413, 108)
        Me.SelectedFiles_LB.TabIndex = 2
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.MasterFlat_RB)
        Me.GroupBox3.Controls.Add(Me.MasterDark_RB)
        Me.GroupBox3.Controls.Add(Me.MasterBias_RB)
        Me.GroupBox3.Location = New System.Drawing.Point(11, 8)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(574, 40)
        Me.GroupBox3.TabIndex = 2
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Type "
        '
        'MasterFlat_RB
        '
        Me.MasterFlat_RB.AutoSize = True
        Me.MasterFlat_RB.Location = New System.Drawing.Point(434, 17)
        Me.MasterFlat_RB.Name = "MasterFlat_RB"
        Me.MasterFlat_RB.Size = New System.Drawing.Size(77, 17)
        Me.MasterFlat_RB.TabIndex = 3
        Me.MasterFlat_RB.TabStop = True
        Me.MasterFlat_RB.Text = "Master Flat"
        Me.MasterFlat_RB.UseVisualStyleBackColor = True
        '
        'MasterDark_RB
        '
        Me.MasterDark_RB.AutoSize = True
        Me.MasterDark_RB.Location = New System.Drawing.Point(244, 17)
        Me.MasterDark_RB.Name = "MasterDark_RB"
        Me.MasterDark_RB.Size = New System.Drawing.Size(83, 17)
        Me.MasterDark_RB.TabIndex = 2
        Me.MasterDark_RB.TabStop = True
        Me.MasterDark_RB.Text = "Master Dark"
        Me.MasterDark_RB.UseVisualStyleBackColor = True
        '
        'MasterBias_RB
        '
        Me.MasterBias_RB.AutoSize = True
        Me.MasterBias_RB.Location = New System.Drawing.Point(57, 17)
        Me.MasterBias_RB.Name = "MasterBias_RB"
        Me.MasterBias_RB.Size = New System.Drawing.Size(80, 17)
        Me.MasterBias_RB.TabIndex = 1
        Me.MasterBias_RB.TabStop = True
        Me.MasterBias_RB.Text = "Master Bias"
        Me.MasterBias_RB.UseVisualStyleBackColor = True
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.FullFileName_TB)
        Me.TabPage1.Controls.Add(Me.Label5)
        Me.TabPage1.Controls.Add(Me.RemoveMasterImage_Btn)
        Me.TabPage1.Controls.Add(Me.DGV)
        Me.TabPage1.Controls.Add(Me.SaveCalibrationGroup_Btn)
        Me.TabPage1.Controls.Add(Me.Status_TB)
        Me.TabPage1.Controls.Add(Me.LoadCalibrationGroup_Btn)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.CalibrationGroupName_TB)
        Me.TabPage1.Controls.Add(Me.AddMasterImages_Btn)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(596, 349)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Calibration group selection"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'FullFileName_TB
        '
        Me.FullFileName_TB.Location = New System.Drawing.Point(85, 241)
        Me.FullFileName_TB.Name = "FullFileName_TB"
        Me.FullFileName_TB.ReadOnly = True
        Me.FullFileName_TB.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.FullFileName_TB.Size = New System.Drawing.Size(494, 20)
        Me.FullFileName_TB.TabIndex = 27
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(8, 244)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(71, 13)
        Me.Label5.TabIndex = 28
        Me.Label5.Text = "Full file name:"
        '
        'RemoveMasterImage_Btn
        '
        Me.RemoveMasterImage_Btn.Location = New System.Drawing.Point(139, 271)
        Me.RemoveMasterImage_Btn.Name = "RemoveMasterImage_Btn"
        Me.RemoveMasterImage_Btn.Size = New System.Drawing.Size(135, 21)
        Me.RemoveMasterImage_Btn.TabIndex = 26
        Me.RemoveMasterImage_Btn.Text = "Remove master image"
        Me.RemoveMasterImage_Btn.UseVisualStyleBackColor = True
        '
        'DGV
        '
        Me.DGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV.Location = New System.Drawing.Point(6, 34)
        Me.DGV.Name = "DGV"
        Me.DGV.RowHeadersWidth = 102
        Me.DGV.Size = New System.Drawing.Size(573, 196)
        Me.DGV.TabIndex = 25
        '
        'SaveCalibrationGroup_Btn
        '
        Me.SaveCalibrationGroup_Btn.Location = New System.Drawing.Point(430, 271)
        Me.SaveCalibrationGroup_Btn.Name = "SaveCalibrationGroup_Btn"
        Me.SaveCalibrationGroup_Btn.Size = New System.Drawing.Size(148, 21)
        Me.SaveCalibrationGroup_Btn.TabIndex = 23
        Me.SaveCalibrationGroup_Btn.Text = "Save Calibration group"
        Me.SaveCalibrationGroup_Btn.UseVisualStyleBackColor = True
        '
        'Status_TB
        '
        Me.Status_TB.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Status_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Status_TB.Location = New System.Drawing.Point(6, 304)
        Me.Status_TB.Multiline = True
        Me.Status_TB.Name = "Status_TB"
        Me.Status_TB.ReadOnly = True
        Me.Status_TB.Size = New System.Drawing.Size(574, 34)
        Me.Status_TB.TabIndex = 24
        '
        'LoadCalibrationGroup_Btn
        '
        Me.LoadCalibrationGroup_Btn.Location = New System.Drawing.Point(278, 271)
        Me.LoadCalibrationGroup_Btn.Name = "LoadCalibrationGroup_Btn"
        Me.LoadCalibrationGroup_Btn.Size = New System.Drawing.Size(148, 21)
        Me.LoadCalibrationGroup_Btn.TabIndex = 22
        Me.LoadCalibrationGroup_Btn.Text = "Load Calibration group..."
        Me.LoadCalibrationGroup_Btn.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(59, 11)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(118, 13)
        Me.Label1.TabIndex = 20
        Me.Label1.Text = "Calibration group name:"
        '
        'CalibrationGroupName_TB
        '
        Me.CalibrationGroupName_TB.Location = New System.Drawing.Point(187, 8)
        Me.CalibrationGroupName_TB.Name = "CalibrationGroupName_TB"
        Me.CalibrationGroupName_TB.Size = New System.Drawing.Size(209, 20)
        Me.CalibrationGroupName_TB.TabIndex = 19
        '
        'AddMasterImages_Btn
        '
        Me.AddMasterImages_Btn.Location = New System.Drawing.Point(6, 271)
        Me.AddMasterImages_Btn.Name = "AddMasterImages_Btn"
        Me.AddMasterImages_Btn.Size = New System.Drawing.Size(129, 21)
        Me.AddMasterImages_Btn.TabIndex = 21
        Me.AddMasterImages_Btn.Text = "Add master images..."
        Me.AddMasterImages_Btn.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.GroupBox5)
        Me.TabPage2.Controls.Add(Me.CF_LoadCalibrationGroup_Btn)
        Me.TabPage2.Controls.Add(Me.LogErrorsOnly_CB)
        Me.TabPage2.Controls.Add(Me.ShowLogFile_Btn)
        Me.TabPage2.Controls.Add(Me.RemainingTime_TB)
        Me.TabPage2.Controls.Add(Me.Label7)
        Me.TabPage2.Controls.Add(Me.Label6)
        Me.TabPage2.Controls.Add(Me.CalibrateImages_CalibrationGroupName_TB)
        Me.TabPage2.Controls.Add(Me.Calibrate_PB)
        Me.TabPage2.Controls.Add(Me.Abort_Btn)
        Me.TabPage2.Controls.Add(Me.Calibrate_Btn)
        Me.TabPage2.Controls.Add(Me.RawImagesFolder_TB)
        Me.TabPage2.Controls.Add(Me.Status2_TB)
        Me.TabPage2.Controls.Add(Me.SolveDuringCalibration_CB)
        Me.TabPage2.Controls.Add(Me.Label2)
        Me.TabPage2.Controls.Add(Me.RawImagesFolder_Btn)
        Me.TabPage2.Controls.Add(Me.CalibratedFilesFolder_TB)
        Me.TabPage2.Controls.Add(Me.Label3)
        Me.TabPage2.Controls.Add(Me.Label4)
        Me.TabPage2.Controls.Add(Me.MasterFilesFolder_TB)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(596, 349)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Calibrate files"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.Label10)
        Me.GroupBox5.Controls.Add(Me.Label9)
        Me.GroupBox5.Controls.Add(Me.CustomCalibration_CB)
        Me.GroupBox5.Controls.Add(Me.CustomCalibration_RB)
        Me.GroupBox5.Controls.Add(Me.AdvancedCalibration_RB)
        Me.GroupBox5.Controls.Add(Me.StandardCalibration_RB)
        Me.GroupBox5.Location = New System.Drawing.Point(8, 129)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(574, 94)
        Me.GroupBox5.TabIndex = 60
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Calibration method"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(90, 44)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(328, 13)
        Me.Label10.TabIndex = 15
        Me.Label10.Text = "(Apply Master Bias, Scaled Master Dark and Master Flat corrections)"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(90, 21)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(231, 13)
        Me.Label9.TabIndex = 14
        Me.Label9.Text = "(Apply Master Dark and Master Flat corrections)"
        '
        'CustomCalibration_CB
        '
        Me.CustomCalibration_CB.FormattingEnabled = True
        Me.CustomCalibration_CB.Items.AddRange(New Object() {"Apply Master Flat corrections only"})
        Me.CustomCalibration_CB.Location = New System.Drawing.Point(93, 64)
        Me.CustomCalibration_CB.Name = "CustomCalibration_CB"
        Me.CustomCalibration_CB.Size = New System.Drawing.Size(318, 21)
        Me.CustomCalibration_CB.TabIndex = 13
        '
        'CustomCalibration_RB
        '
        Me.CustomCalibration_RB.AutoSize = True
        Me.CustomCalibration_RB.Location = New System.Drawing.Point(16, 65)
        Me.CustomCalibration_RB.Name = "CustomCalibration_RB"
        Me.CustomCalibration_RB.Size = New System.Drawing.Size(60, 17)
        Me.CustomCalibration_RB.TabIndex = 5
        Me.CustomCalibration_RB.TabStop = True
        Me.CustomCalibration_RB.Text = "Custom"
        Me.CustomCalibration_RB.UseVisualStyleBackColor = True
        '
        'AdvancedCalibration_RB
        '
        Me.AdvancedCalibration_RB.AutoSize = True
        Me.AdvancedCalibration_RB.Location = New System.Drawing.Point(16, 42)
        Me.AdvancedCalibration_RB.Name = "AdvancedCalibration_RB"
        Me.AdvancedCalibration_RB.Size = New System.Drawing.Size(74, 17)
        Me.AdvancedCalibration_RB.TabIndex = 4
        Me.AdvancedCalibration_RB.TabStop = True
        Me.AdvancedCalibration_RB.Text = "Advanced"
        Me.AdvancedCalibration_RB.UseVisualStyleBackColor = True
        '
        'StandardCalibration_RB
        '
        Me.StandardCalibration_RB.AutoSize = True
        Me.StandardCalibration_RB.Location = New System.Drawing.Point(16, 19)
        Me.StandardCalibration_RB.Name = "StandardCalibration_RB"
        Me.StandardCalibration_RB.Size = New System.Drawing.Size(68, 17)
        Me.StandardCalibration_RB.TabIndex = 3
        Me.StandardCalibration_RB.TabStop = True
        Me.StandardCalibration_RB.Text = "Standard"
        Me.StandardCalibration_RB.UseVisualStyleBackColor = True
        '
        'CF_LoadCalibrationGroup_Btn
        '
        Me.CF_LoadCalibrationGroup_Btn.Location = New System.Drawing.Point(539, 45)
        Me.CF_LoadCalibrationGroup_Btn.Name = "CF_LoadCalibrationGroup_Btn"
        Me.CF_LoadCalibrationGroup_Btn.Size = New System.Drawing.Size(39, 21)
        Me.CF_LoadCalibrationGroup_Btn.TabIndex = 59
        Me.CF_LoadCalibrationGroup_Btn.Text = "..."
        Me.CF_LoadCalibrationGroup_Btn.UseVisualStyleBackColor = True
        '
        'LogErrorsOnly_CB
        '
        Me.LogErrorsOnly_CB.AutoSize = True
        Me.LogErrorsOnly_CB.Location = New System.Drawing.Point(21, 287)
        Me.LogErrorsOnly_CB.Name = "LogErrorsOnly_CB"
        Me.LogErrorsOnly_CB.Size = New System.Drawing.Size(95, 17)
        Me.LogErrorsOnly_CB.TabIndex = 28
        Me.LogErrorsOnly_CB.Text = "Log errors only"
        Me.LogErrorsOnly_CB.UseVisualStyleBackColor = True
        '
        'ShowLogFile_Btn
        '
        Me.ShowLogFile_Btn.Location = New System.Drawing.Point(239, 319)
        Me.ShowLogFile_Btn.Name = "ShowLogFile_Btn"
        Me.ShowLogFile_Btn.Size = New System.Drawing.Size(104, 24)
        Me.ShowLogFile_Btn.TabIndex = 27
        Me.ShowLogFile_Btn.Text = "Show Log file..."
        Me.ShowLogFile_Btn.UseVisualStyleBackColor = True
        '
        'RemainingTime_TB
        '
        Me.RemainingTime_TB.Location = New System.Drawing.Point(513, 285)
        Me.RemainingTime_TB.Name = "RemainingTime_TB"
        Me.RemainingTime_TB.ReadOnly = True
        Me.RemainingTime_TB.Size = New System.Drawing.Size(69, 20)
        Me.RemainingTime_TB.TabIndex = 24
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(425, 287)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(82, 13)
        Me.Label7.TabIndex = 23
        Me.Label7.Text = "Remaining time:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(18, 48)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(89, 13)
        Me.Label6.TabIndex = 18
        Me.Label6.Text = "Calibration group:"
        '
        'CalibrateImages_CalibrationGroupName_TB
        '
        Me.CalibrateImages_CalibrationGroupName_TB.Location = New System.Drawing.Point(394, 45)
        Me.CalibrateImages_CalibrationGroupName_TB.Name = "CalibrateImages_CalibrationGroupName_TB"
        Me.CalibrateImages_CalibrationGroupName_TB.ReadOnly = True
        Me.CalibrateImages_CalibrationGroupName_TB.Size = New System.Drawing.Size(136, 20)
        Me.CalibrateImages_CalibrationGroupName_TB.TabIndex = 19
        '
        'CalibrateFilesForm
        '
        Me.AcceptButton = Me.Calibrate_Btn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(604, 382)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CalibrateFilesForm"
        Me.Text = "Calibrate files"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents AddMasterImages_Btn As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CalibrationGroupName_TB As System.Windows.Forms.TextBox
    Friend WithEvents SaveCalibrationGroup_Btn As System.Windows.Forms.Button
    Friend WithEvents LoadCalibrationGroup_Btn As System.Windows.Forms.Button
    Public WithEvents Status_TB As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Public WithEvents Status2_TB As System.Windows.Forms.TextBox
    Friend WithEvents RawImagesFolder_Btn As System.Windows.Forms.Button
    Friend WithEvents RawImagesFolder_TB As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents MasterFilesFolder_TB As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents CalibratedFilesFolder_TB As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Calibrate_Btn As System.Windows.Forms.Button
    Friend WithEvents Abort_Btn As System.Windows.Forms.Button
    Friend WithEvents SolveDuringCalibration_CB As System.Windows.Forms.CheckBox
    Friend WithEvents Calibrate_PB As System.Windows.Forms.ProgressBar
    Friend WithEvents FullFileName_TB As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents RemoveMasterImage_Btn As System.Windows.Forms.Button
    Friend WithEvents DGV As System.Windows.Forms.DataGridView
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents CalibrateImages_CalibrationGroupName_TB As System.Windows.Forms.TextBox
    Friend WithEvents RemainingTime_TB As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents MasterFlat_RB As System.Windows.Forms.RadioButton
    Friend WithEvents MasterDark_RB As System.Windows.Forms.RadioButton
    Friend WithEvents MasterBias_RB As System.Windows.Forms.RadioButton
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents SelectedFiles_LB As System.Windows.Forms.ListBox
    Friend WithEvents AddFiles_Btn As System.Windows.Forms.Button
    Friend WithEvents ClearList_Btn As System.Windows.Forms.Button
    Friend WithEvents CreateMasterImage_Btn As System.Windows.Forms.Button
    Friend WithEvents MathMethod_CB As System.Windows.Forms.ComboBox
    Public WithEvents Status3_TB As System.Windows.Forms.TextBox
    Friend WithEvents RemoveImage_Btn As System.Windows.Forms.Button
    Friend WithEvents MasterDarkFrameAdd_Btn As System.Windows.Forms.Button
    Friend WithEvents MasterDarkFrame_TB As System.Windows.Forms.TextBox
    Friend WithEvents MasterBiasFrameAdd_Btn As System.Windows.Forms.Button
    Friend WithEvents MasterBiasFrame_TB As System.Windows.Forms.TextBox
    Friend WithEvents ShowLogFile_Btn As System.Windows.Forms.Button
    Friend WithEvents LogErrorsOnly_CB As System.Windows.Forms.CheckBox
    Friend WithEvents SigmaValue_TB As System.Windows.Forms.TextBox
    Friend WithEvents Sigma2_Lbl As System.Windows.Forms.Label
    Friend WithEvents Sigma1_Lbl As System.Windows.Forms.Label
    Friend WithEvents CF_LoadCalibrationGroup_Btn As System.Windows.Forms.Button
    Friend WithEvents MasterBiasFrameForFlat_CB As System.Windows.Forms.CheckBox
    Friend WithEvents MasterDarkFrameForFlat_CB As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents CustomCalibration_RB As System.Windows.Forms.RadioButton
    Friend WithEvents AdvancedCalibration_RB As System.Windows.Forms.RadioButton
    Friend WithEvents StandardCalibration_RB As System.Windows.Forms.RadioButton
    Friend WithEvents CustomCalibration_CB As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
End Class
