Partial Class PhotometryForm
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PhotometryForm))
        Me.CalibrateImages_CalibrationGroupName_TB = New System.Windows.Forms.TextBox()
        Me.Status_TB = New System.Windows.Forms.TextBox()
        Me.Status_Pnl = New System.Windows.Forms.Panel()
        Me.ImagesToBeProcessed_TB = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.ImagesFailed_TB = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ImagesProcessed_TB = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.CalibrationGroup_Lbl = New System.Windows.Forms.Label()
        Me.SubFolderCalibratedImages_Lbl = New System.Windows.Forms.Label()
        Me.CalibratedFilesFolder_TB = New System.Windows.Forms.TextBox()
        Me.SubFolderCalibrationGroup_Lbl = New System.Windows.Forms.Label()
        Me.FolderWithScienceImages_Lbl = New System.Windows.Forms.Label()
        Me.MasterFilesFolder_TB = New System.Windows.Forms.TextBox()
        Me.LogErrorsOnly_CB = New System.Windows.Forms.CheckBox()
        Me.Progress_GB = New System.Windows.Forms.GroupBox()
        Me.RemainingTime_TB = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.ScienceImagesFolder_TB = New System.Windows.Forms.TextBox()
        Me.ScienceImagesFolder_Btn = New System.Windows.Forms.Button()
        Me.LiveMode_CB = New System.Windows.Forms.CheckBox()
        Me.CalibrateImages_CB = New System.Windows.Forms.CheckBox()
        Me.CleanMemory_CB = New System.Windows.Forms.CheckBox()
        Me.LoadCalibrationGroup_Btn = New System.Windows.Forms.Button()
        Me.ReportsFolder_TB = New System.Windows.Forms.TextBox()
        Me.ReportsSubFolder_Lbl = New System.Windows.Forms.Label()
        Me.InputSet_GB = New System.Windows.Forms.GroupBox()
        Me.OutputResults_GB = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Options_GB = New System.Windows.Forms.GroupBox()
        Me.CalibrationMethod_Btn = New System.Windows.Forms.Button()
        Me.PerfectlyAlignedImages_CB = New System.Windows.Forms.CheckBox()
        Me.ShowFitsImage_CB = New System.Windows.Forms.CheckBox()
        Me.Photometry_Btn = New System.Windows.Forms.Button()
        Me.LogFile_Btn = New System.Windows.Forms.Button()
        Me.ShowLightCurves_Btn = New System.Windows.Forms.Button()
        Me.CreateReports_Btn = New System.Windows.Forms.Button()
        Me.Abort_Btn = New System.Windows.Forms.Button()
        Me.ReportSettings_Btn = New System.Windows.Forms.Button()
        Me.Settings_btn = New System.Windows.Forms.Button()
        Me.Status_Pnl.SuspendLayout()
        Me.Progress_GB.SuspendLayout()
        Me.InputSet_GB.SuspendLayout()
        Me.OutputResults_GB.SuspendLayout()
        Me.Options_GB.SuspendLayout()
        Me.SuspendLayout()
        '
        'CalibrateImages_CalibrationGroupName_TB
        '
        Me.CalibrateImages_CalibrationGroupName_TB.Location = New System.Drawing.Point(222, 45)
        Me.CalibrateImages_CalibrationGroupName_TB.Name = "CalibrateImages_CalibrationGroupName_TB"
        Me.CalibrateImages_CalibrationGroupName_TB.ReadOnly = True
        Me.CalibrateImages_CalibrationGroupName_TB.Size = New System.Drawing.Size(172, 20)
        Me.CalibrateImages_CalibrationGroupName_TB.TabIndex = 48
        '
        'Status_TB
        '
        Me.Status_TB.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Status_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Status_TB.Location = New System.Drawing.Point(1, 17)
        Me.Status_TB.Multiline = True
        Me.Status_TB.Name = "Status_TB"
        Me.Status_TB.ReadOnly = True
        Me.Status_TB.Size = New System.Drawing.Size(682, 70)
        Me.Status_TB.TabIndex = 2
        '
        'Status_Pnl
        '
        Me.Status_Pnl.Controls.Add(Me.Status_TB)
        Me.Status_Pnl.Location = New System.Drawing.Point(9, 309)
        Me.Status_Pnl.Name = "Status_Pnl"
        Me.Status_Pnl.Size = New System.Drawing.Size(686, 76)
        Me.Status_Pnl.TabIndex = 60
        '
        'ImagesToBeProcessed_TB
        '
        Me.ImagesToBeProcessed_TB.Location = New System.Drawing.Point(137, 69)
        Me.ImagesToBeProcessed_TB.Name = "ImagesToBeProcessed_TB"
        Me.ImagesToBeProcessed_TB.ReadOnly = True
        Me.ImagesToBeProcessed_TB.Size = New System.Drawing.Size(58, 20)
        Me.ImagesToBeProcessed_TB.TabIndex = 39
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(10, 70)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(90, 13)
        Me.Label9.TabIndex = 38
        Me.Label9.Text = "To be processed:"
        '
        'ImagesFailed_TB
        '
        Me.ImagesFailed_TB.Location = New System.Drawing.Point(137, 44)
        Me.ImagesFailed_TB.Name = "ImagesFailed_TB"
        Me.ImagesFailed_TB.ReadOnly = True
        Me.ImagesFailed_TB.Size = New System.Drawing.Size(58, 20)
        Me.ImagesFailed_TB.TabIndex = 27
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(10, 46)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(38, 13)
        Me.Label5.TabIndex = 26
        Me.Label5.Text = "Failed:"
        '
        'ImagesProcessed_TB
        '
        Me.ImagesProcessed_TB.Location = New System.Drawing.Point(137, 19)
        Me.ImagesProcessed_TB.Name = "ImagesProcessed_TB"
        Me.ImagesProcessed_TB.ReadOnly = True
        Me.ImagesProcessed_TB.Size = New System.Drawing.Size(58, 20)
        Me.ImagesProcessed_TB.TabIndex = 19
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(10, 22)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(121, 13)
        Me.Label8.TabIndex = 16
        Me.Label8.Text = "Successfully processed:"
        '
        'CalibrationGroup_Lbl
        '
        Me.CalibrationGroup_Lbl.AutoSize = True
        Me.CalibrationGroup_Lbl.Location = New System.Drawing.Point(15, 48)
        Me.CalibrationGroup_Lbl.Name = "CalibrationGroup_Lbl"
        Me.CalibrationGroup_Lbl.Size = New System.Drawing.Size(89, 13)
        Me.CalibrationGroup_Lbl.TabIndex = 58
        Me.CalibrationGroup_Lbl.Text = "Calibration group:"
        '
        'SubFolderCalibratedImages_Lbl
        '
        Me.SubFolderCalibratedImages_Lbl.AutoSize = True
        Me.SubFolderCalibratedImages_Lbl.Location = New System.Drawing.Point(15, 27)
        Me.SubFolderCalibratedImages_Lbl.Name = "SubFolderCalibratedImages_Lbl"
        Me.SubFolderCalibratedImages_Lbl.Size = New System.Drawing.Size(190, 13)
        Me.SubFolderCalibratedImages_Lbl.TabIndex = 52
        Me.SubFolderCalibratedImages_Lbl.Text = "Subfolder for storing Calibrated images:"
        '
        'CalibratedFilesFolder_TB
        '
        Me.CalibratedFilesFolder_TB.Location = New System.Drawing.Point(300, 24)
        Me.CalibratedFilesFolder_TB.Name = "CalibratedFilesFolder_TB"
        Me.CalibratedFilesFolder_TB.Size = New System.Drawing.Size(139, 20)
        Me.CalibratedFilesFolder_TB.TabIndex = 54
        Me.CalibratedFilesFolder_TB.Text = "Calibrated"
        '
        'SubFolderCalibrationGroup_Lbl
        '
        Me.SubFolderCalibrationGroup_Lbl.AutoSize = True
        Me.SubFolderCalibrationGroup_Lbl.Location = New System.Drawing.Point(15, 56)
        Me.SubFolderCalibrationGroup_Lbl.Name = "SubFolderCalibrationGroup_Lbl"
        Me.SubFolderCalibrationGroup_Lbl.Size = New System.Drawing.Size(248, 13)
        Me.SubFolderCalibrationGroup_Lbl.TabIndex = 56
        Me.SubFolderCalibrationGroup_Lbl.Text = "Subfolder for storing used Calibration group images:"
        '
        'FolderWithScienceImages_Lbl
        '
        Me.FolderWithScienceImages_Lbl.AutoSize = True
        Me.FolderWithScienceImages_Lbl.Location = New System.Drawing.Point(15, 22)
        Me.FolderWithScienceImages_Lbl.Name = "FolderWithScienceImages_Lbl"
        Me.FolderWithScienceImages_Lbl.Size = New System.Drawing.Size(190, 13)
        Me.FolderWithScienceImages_Lbl.TabIndex = 57
        Me.FolderWithScienceImages_Lbl.Text = "Folder with (incoming) Science images:"
        '
        'MasterFilesFolder_TB
        '
        Me.MasterFilesFolder_TB.Location = New System.Drawing.Point(300, 53)
        Me.MasterFilesFolder_TB.Name = "MasterFilesFolder_TB"
        Me.MasterFilesFolder_TB.Size = New System.Drawing.Size(139, 20)
        Me.MasterFilesFolder_TB.TabIndex = 55
        Me.MasterFilesFolder_TB.Text = "Masterfiles"
        '
        'LogErrorsOnly_CB
        '
        Me.LogErrorsOnly_CB.AutoSize = True
        Me.LogErrorsOnly_CB.Location = New System.Drawing.Point(455, 76)
        Me.LogErrorsOnly_CB.Name = "LogErrorsOnly_CB"
        Me.LogErrorsOnly_CB.Size = New System.Drawing.Size(95, 17)
        Me.LogErrorsOnly_CB.TabIndex = 37
        Me.LogErrorsOnly_CB.Text = "Log errors only"
        Me.LogErrorsOnly_CB.UseVisualStyleBackColor = True
        '
        'Progress_GB
        '
        Me.Progress_GB.Controls.Add(Me.RemainingTime_TB)
        Me.Progress_GB.Controls.Add(Me.Label10)
        Me.Progress_GB.Controls.Add(Me.ImagesToBeProcessed_TB)
        Me.Progress_GB.Controls.Add(Me.Label9)
        Me.Progress_GB.Controls.Add(Me.ImagesFailed_TB)
        Me.Progress_GB.Controls.Add(Me.Label5)
        Me.Progress_GB.Controls.Add(Me.ImagesProcessed_TB)
        Me.Progress_GB.Controls.Add(Me.Label8)
        Me.Progress_GB.Location = New System.Drawing.Point(483, 85)
        Me.Progress_GB.Name = "Progress_GB"
        Me.Progress_GB.Size = New System.Drawing.Size(212, 127)
        Me.Progress_GB.TabIndex = 62
        Me.Progress_GB.TabStop = False
        Me.Progress_GB.Text = "Photometry progress"
        '
        'RemainingTime_TB
        '
        Me.RemainingTime_TB.Location = New System.Drawing.Point(126, 95)
        Me.RemainingTime_TB.Name = "RemainingTime_TB"
        Me.RemainingTime_TB.ReadOnly = True
        Me.RemainingTime_TB.Size = New System.Drawing.Size(69, 20)
        Me.RemainingTime_TB.TabIndex = 41
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(10, 98)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(82, 13)
        Me.Label10.TabIndex = 40
        Me.Label10.Text = "Remaining time:"
        '
        'ScienceImagesFolder_TB
        '
        Me.ScienceImagesFolder_TB.Location = New System.Drawing.Point(222, 19)
        Me.ScienceImagesFolder_TB.Name = "ScienceImagesFolder_TB"
        Me.ScienceImagesFolder_TB.ReadOnly = True
        Me.ScienceImagesFolder_TB.Size = New System.Drawing.Size(383, 20)
        Me.ScienceImagesFolder_TB.TabIndex = 51
        '
        'ScienceImagesFolder_Btn
        '
        Me.ScienceImagesFolder_Btn.Location = New System.Drawing.Point(612, 18)
        Me.ScienceImagesFolder_Btn.Name = "ScienceImagesFolder_Btn"
        Me.ScienceImagesFolder_Btn.Size = New System.Drawing.Size(43, 21)
        Me.ScienceImagesFolder_Btn.TabIndex = 53
        Me.ScienceImagesFolder_Btn.Text = "..."
        Me.ScienceImagesFolder_Btn.UseVisualStyleBackColor = True
        '
        'LiveMode_CB
        '
        Me.LiveMode_CB.AutoSize = True
        Me.LiveMode_CB.Location = New System.Drawing.Point(16, 19)
        Me.LiveMode_CB.Name = "LiveMode_CB"
        Me.LiveMode_CB.Size = New System.Drawing.Size(75, 17)
        Me.LiveMode_CB.TabIndex = 70
        Me.LiveMode_CB.Text = "Live mode"
        Me.LiveMode_CB.UseVisualStyleBackColor = True
        '
        'CalibrateImages_CB
        '
        Me.CalibrateImages_CB.AutoSize = True
        Me.CalibrateImages_CB.Location = New System.Drawing.Point(455, 19)
        Me.CalibrateImages_CB.Name = "CalibrateImages_CB"
        Me.CalibrateImages_CB.Size = New System.Drawing.Size(145, 17)
        Me.CalibrateImages_CB.TabIndex = 73
        Me.CalibrateImages_CB.Text = "Calibrate Science images"
        Me.CalibrateImages_CB.UseVisualStyleBackColor = True
        '
        'CleanMemory_CB
        '
        Me.CleanMemory_CB.AutoSize = True
        Me.CleanMemory_CB.Location = New System.Drawing.Point(16, 48)
        Me.CleanMemory_CB.Name = "CleanMemory_CB"
        Me.CleanMemory_CB.Size = New System.Drawing.Size(268, 17)
        Me.CleanMemory_CB.TabIndex = 73
        Me.CleanMemory_CB.Text = "Clean Photometric memory after Reports generation"
        Me.CleanMemory_CB.UseVisualStyleBackColor = True
        '
        'LoadCalibrationGroup_Btn
        '
        Me.LoadCalibrationGroup_Btn.Location = New System.Drawing.Point(400, 44)
        Me.LoadCalibrationGroup_Btn.Name = "LoadCalibrationGroup_Btn"
        Me.LoadCalibrationGroup_Btn.Size = New System.Drawing.Size(39, 21)
        Me.LoadCalibrationGroup_Btn.TabIndex = 58
        Me.LoadCalibrationGroup_Btn.Text = "..."
        Me.LoadCalibrationGroup_Btn.UseVisualStyleBackColor = True
        '
        'ReportsFolder_TB
        '
        Me.ReportsFolder_TB.Location = New System.Drawing.Point(300, 82)
        Me.ReportsFolder_TB.Name = "ReportsFolder_TB"
        Me.ReportsFolder_TB.Size = New System.Drawing.Size(139, 20)
        Me.ReportsFolder_TB.TabIndex = 72
        Me.ReportsFolder_TB.Text = "Reports"
        '
        'ReportsSubFolder_Lbl
        '
        Me.ReportsSubFolder_Lbl.AutoSize = True
        Me.ReportsSubFolder_Lbl.Location = New System.Drawing.Point(15, 85)
        Me.ReportsSubFolder_Lbl.Name = "ReportsSubFolder_Lbl"
        Me.ReportsSubFolder_Lbl.Size = New System.Drawing.Size(144, 13)
        Me.ReportsSubFolder_Lbl.TabIndex = 71
        Me.ReportsSubFolder_Lbl.Text = "Subfolder for storing Reports:"
        '
        'InputSet_GB
        '
        Me.InputSet_GB.Controls.Add(Me.FolderWithScienceImages_Lbl)
        Me.InputSet_GB.Controls.Add(Me.ScienceImagesFolder_TB)
        Me.InputSet_GB.Controls.Add(Me.LoadCalibrationGroup_Btn)
        Me.InputSet_GB.Controls.Add(Me.ScienceImagesFolder_Btn)
        Me.InputSet_GB.Controls.Add(Me.CalibrateImages_CalibrationGroupName_TB)
        Me.InputSet_GB.Controls.Add(Me.CalibrationGroup_Lbl)
        Me.InputSet_GB.Location = New System.Drawing.Point(9, 4)
        Me.InputSet_GB.Name = "InputSet_GB"
        Me.InputSet_GB.Size = New System.Drawing.Size(686, 75)
        Me.InputSet_GB.TabIndex = 73
        Me.InputSet_GB.TabStop = False
        Me.InputSet_GB.Text = "Input set"
        '
        'OutputResults_GB
        '
        Me.OutputResults_GB.Controls.Add(Me.Label1)
        Me.OutputResults_GB.Controls.Add(Me.SubFolderCalibratedImages_Lbl)
        Me.OutputResults_GB.Controls.Add(Me.CalibratedFilesFolder_TB)
        Me.OutputResults_GB.Controls.Add(Me.ReportsFolder_TB)
        Me.OutputResults_GB.Controls.Add(Me.SubFolderCalibrationGroup_Lbl)
        Me.OutputResults_GB.Controls.Add(Me.ReportsSubFolder_Lbl)
        Me.OutputResults_GB.Controls.Add(Me.MasterFilesFolder_TB)
        Me.OutputResults_GB.Location = New System.Drawing.Point(9, 85)
        Me.OutputResults_GB.Name = "OutputResults_GB"
        Me.OutputResults_GB.Size = New System.Drawing.Size(452, 127)
        Me.OutputResults_GB.TabIndex = 74
        Me.OutputResults_GB.TabStop = False
        Me.OutputResults_GB.Text = "Output results"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.DodgerBlue
        Me.Label1.Location = New System.Drawing.Point(18, 107)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(400, 12)
        Me.Label1.TabIndex = 73
        Me.Label1.Text = "Subfolder names are reserved for use by Phoranso. Do not use them for storing you" & "r FITS images"
        '
        'Options_GB
        '
        Me.Options_GB.Controls.Add(Me.CalibrationMethod_Btn)
        Me.Options_GB.Controls.Add(Me.PerfectlyAlignedImages_CB)
        Me.Options_GB.Controls.Add(Me.ShowFitsImage_CB)
        Me.Options_GB.Controls.Add(Me.CalibrateImages_CB)
        Me.Options_GB.Controls.Add(Me.LiveMode_CB)
        Me.Options_GB.Controls.Add(Me.CleanMemory_CB)
        Me.Options_GB.Controls.Add(Me.LogErrorsOnly_CB)
        Me.Options_GB.Location = New System.Drawing.Point(9, 218)
        Me.Options_GB.Name = "Options_GB"
        Me.Options_GB.Size = New System.Drawing.Size(686, 100)
        Me.Options_GB.TabIndex = 75
        Me.Options_GB.TabStop = False
        Me.Options_GB.Text = "Options"
        '
        'CalibrationMethod_Btn
        '
        Me.CalibrationMethod_Btn.Location = New System.Drawing.Point(606, 16)
        Me.CalibrationMethod_Btn.Name = "CalibrationMethod_Btn"
        Me.CalibrationMethod_Btn.Size = New System.Drawing.Size(63, 21)
        Me.CalibrationMethod_Btn.TabIndex = 59
        Me.CalibrationMethod_Btn.Text = "Method..."
        Me.CalibrationMethod_Btn.UseVisualStyleBackColor = True
        '
        'PerfectlyAlignedImages_CB
        '
        Me.PerfectlyAlignedImages_CB.AutoSize = True
        Me.PerfectlyAlignedImages_CB.Location = New System.Drawing.Point(16, 76)
        Me.PerfectlyAlignedImages_CB.Name = "PerfectlyAlignedImages_CB"
        Me.PerfectlyAlignedImages_CB.Size = New System.Drawing.Size(140, 17)
        Me.PerfectlyAlignedImages_CB.TabIndex = 76
        Me.PerfectlyAlignedImages_CB.Text = "Perfectly aligned images"
        Me.PerfectlyAlignedImages_CB.UseVisualStyleBackColor = True
        '
        'ShowFitsImage_CB
        '
        Me.ShowFitsImage_CB.AutoSize = True
        Me.ShowFitsImage_CB.Location = New System.Drawing.Point(455, 48)
        Me.ShowFitsImage_CB.Name = "ShowFitsImage_CB"
        Me.ShowFitsImage_CB.Size = New System.Drawing.Size(110, 17)
        Me.ShowFitsImage_CB.TabIndex = 74
        Me.ShowFitsImage_CB.Text = "Show FITS image"
        Me.ShowFitsImage_CB.UseVisualStyleBackColor = True
        '
        'Photometry_Btn
        '
        Me.Photometry_Btn.AutoSize = True
        Me.Photometry_Btn.FlatAppearance.BorderSize = 0
        Me.Photometry_Btn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Photometry_Btn.Image = CType(resources.GetObject("Photometry_Btn.Image"), System.Drawing.Image)
        Me.Photometry_Btn.Location = New System.Drawing.Point(208, 394)
        Me.Photometry_Btn.Name = "Photometry_Btn"
        Me.Photometry_Btn.Size = New System.Drawing.Size(38, 33)
        Me.Photometry_Btn.TabIndex = 82
        Me.Photometry_Btn.UseVisualStyleBackColor = True
        '
        'LogFile_Btn
        '
        Me.LogFile_Btn.AutoSize = True
        Me.LogFile_Btn.FlatAppearance.BorderSize = 0
        Me.LogFile_Btn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LogFile_Btn.Image = CType(resources.GetObject("LogFile_Btn.Image"), System.Drawing.Image)
        Me.LogFile_Btn.Location = New System.Drawing.Point(312, 391)
        Me.LogFile_Btn.Name = "LogFile_Btn"
        Me.LogFile_Btn.Size = New System.Drawing.Size(38, 38)
        Me.LogFile_Btn.TabIndex = 84
        Me.LogFile_Btn.UseVisualStyleBackColor = True
        '
        'ShowLightCurves_Btn
        '
        Me.ShowLightCurves_Btn.AutoSize = True
        Me.ShowLightCurves_Btn.FlatAppearance.BorderSize = 0
        Me.ShowLightCurves_Btn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ShowLightCurves_Btn.Image = CType(resources.GetObject("ShowLightCurves_Btn.Image"), System.Drawing.Image)
        Me.ShowLightCurves_Btn.Location = New System.Drawing.Point(364, 394)
        Me.ShowLightCurves_Btn.Name = "ShowLightCurves_Btn"
        Me.ShowLightCurves_Btn.Size = New System.Drawing.Size(38, 33)
        Me.ShowLightCurves_Btn.TabIndex = 85
        Me.ShowLightCurves_Btn.UseVisualStyleBackColor = True
        '
        'CreateReports_Btn
        '
        Me.CreateReports_Btn.AutoSize = True
        Me.CreateReports_Btn.FlatAppearance.BorderSize = 0
        Me.CreateReports_Btn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CreateReports_Btn.Image = CType(resources.GetObject("CreateReports_Btn.Image"), System.Drawing.Image)
        Me.CreateReports_Btn.Location = New System.Drawing.Point(416, 391)
        Me.CreateReports_Btn.Name = "CreateReports_Btn"
        Me.CreateReports_Btn.Size = New System.Drawing.Size(38, 38)
        Me.CreateReports_Btn.TabIndex = 86
        Me.CreateReports_Btn.UseVisualStyleBackColor = True
        '
        'Abort_Btn
        '
        Me.Abort_Btn.AutoSize = True
        Me.Abort_Btn.FlatAppearance.BorderSize = 0
        Me.Abort_Btn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Abort_Btn.Image = CType(resources.GetObject("Abort_Btn.Image"), System.Drawing.Image)
        Me.Abort_Btn.Location = New System.Drawing.Point(260, 391)
        Me.Abort_Btn.Name = "Abort_Btn"
        Me.Abort_Btn.Size = New System.Drawing.Size(38, 38)
        Me.Abort_Btn.TabIndex = 87
        Me.Abort_Btn.UseVisualStyleBackColor = True
        '
        'ReportSettings_Btn
        '
        Me.ReportSettings_Btn.AutoSize = True
        Me.ReportSettings_Btn.FlatAppearance.BorderSize = 0
        Me.ReportSettings_Btn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ReportSettings_Btn.Image = CType(resources.GetObject("ReportSettings_Btn.Image"), System.Drawing.Image)
        Me.ReportSettings_Btn.Location = New System.Drawing.Point(520, 391)
        Me.ReportSettings_Btn.Name = "ReportSettings_Btn"
        Me.ReportSettings_Btn.Size = New System.Drawing.Size(38, 38)
        Me.ReportSettings_Btn.TabIndex = 88
        Me.ReportSettings_Btn.UseVisualStyleBackColor = True
        Me.ReportSettings_Btn.Visible = False
        '
        'Settings_btn
        '
        Me.Settings_btn.AutoSize = True
        Me.Settings_btn.FlatAppearance.BorderSize = 0
        Me.Settings_btn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Settings_btn.Image = CType(resources.GetObject("Settings_btn.Image"), System.Drawing.Image)
        Me.Settings_btn.Location = New System.Drawing.Point(468, 391)
        Me.Settings_btn.Name = "Settings_btn"
        Me.Settings_btn.Size = New System.Drawing.Size(38, 38)
        Me.Settings_btn.TabIndex = 89
        Me.Settings_btn.UseVisualStyleBackColor = True
        Me.Settings_btn.Visible = False
        '
        'PhotometryForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(704, 435)
        Me.Controls.Add(Me.Settings_btn)
        Me.Controls.Add(Me.ReportSettings_Btn)
        Me.Controls.Add(Me.Abort_Btn)
        Me.Controls.Add(Me.CreateReports_Btn)
        Me.Controls.Add(Me.ShowLightCurves_Btn)
        Me.Controls.Add(Me.LogFile_Btn)
        Me.Controls.Add(Me.Photometry_Btn)
        Me.Controls.Add(Me.Options_GB)
        Me.Controls.Add(Me.OutputResults_GB)
        Me.Controls.Add(Me.InputSet_GB)
        Me.Controls.Add(Me.Status_Pnl)
        Me.Controls.Add(Me.Progress_GB)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PhotometryForm"
        Me.Text = "Photometry"
        Me.Status_Pnl.ResumeLayout(False)
        Me.Status_Pnl.PerformLayout()
        Me.Progress_GB.ResumeLayout(False)
        Me.Progress_GB.PerformLayout()
        Me.InputSet_GB.ResumeLayout(False)
        Me.InputSet_GB.PerformLayout()
        Me.OutputResults_GB.ResumeLayout(False)
        Me.OutputResults_GB.PerformLayout()
        Me.Options_GB.ResumeLayout(False)
        Me.Options_GB.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CalibrateImages_CalibrationGroupName_TB As System.Windows.Forms.TextBox
    Public WithEvents Status_TB As TextBox
    Friend WithEvents Status_Pnl As Panel
    Friend WithEvents ImagesToBeProcessed_TB As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents ImagesFailed_TB As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents ImagesProcessed_TB As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents CalibrationGroup_Lbl As Label
    Friend WithEvents SubFolderCalibratedImages_Lbl As Label
    Friend WithEvents CalibratedFilesFolder_TB As TextBox
End Class
