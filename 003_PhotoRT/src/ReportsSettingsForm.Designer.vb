<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ReportsSettingsForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ReportsSettingsForm))
        Me.Settings_AAVSOComment_TB = New System.Windows.Forms.TextBox()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.Settings_ZALVONORHeader_TB = New System.Windows.Forms.RichTextBox()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.StarTooFaint_Lbl = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Settings_RejectSNR_TB = New System.Windows.Forms.TextBox()
        Me.Settings_RejectADU_TB = New System.Windows.Forms.TextBox()
        Me.Settings_RejectFlatness_TB = New System.Windows.Forms.TextBox()
        Me.Settings_RejectSNR_CB = New System.Windows.Forms.CheckBox()
        Me.Settings_RejectADU_CB = New System.Windows.Forms.CheckBox()
        Me.Settings_RejectFlatness_CB = New System.Windows.Forms.CheckBox()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.Settings_ShortFileNames_CB = New System.Windows.Forms.CheckBox()
        Me.Settings_SortPerFilter_CB = New System.Windows.Forms.CheckBox()
        Me.Settings_AAVSOReportsMerge_CB = New System.Windows.Forms.CheckBox()
        Me.Settings_CSVLC_CB = New System.Windows.Forms.CheckBox()
        Me.Settings_XLSReport_CB = New System.Windows.Forms.CheckBox()
        Me.Settings_ZALVONORReport_CB = New System.Windows.Forms.CheckBox()
        Me.Settings_AAVSOReport_CB = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Settings_Time_BJD_RB = New System.Windows.Forms.RadioButton()
        Me.Settings_Time_HJD_RB = New System.Windows.Forms.RadioButton()
        Me.Settings_Time_JD_RB = New System.Windows.Forms.RadioButton()
        Me.Settings_Time_LeapSec_TB = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ReportSettingsSave_Lbl = New System.Windows.Forms.Label()
        Me.AAVSO_GB = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Settings_MRReportsOptimalRadius_CB = New System.Windows.Forms.CheckBox()
        Me.GroupBox9.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.AAVSO_GB.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Settings_AAVSOComment_TB
        '
        Me.Settings_AAVSOComment_TB.Location = New System.Drawing.Point(6, 19)
        Me.Settings_AAVSOComment_TB.Name = "Settings_AAVSOComment_TB"
        Me.Settings_AAVSOComment_TB.Size = New System.Drawing.Size(284, 20)
        Me.Settings_AAVSOComment_TB.TabIndex = 13
        '
        'GroupBox9
        '
        Me.GroupBox9.Controls.Add(Me.Settings_ZALVONORHeader_TB)
        Me.GroupBox9.Location = New System.Drawing.Point(360, 7)
        Me.GroupBox9.Margin = New System.Windows.Forms.Padding(2)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupBox9.Size = New System.Drawing.Size(296, 249)
        Me.GroupBox9.TabIndex = 11
        Me.GroupBox9.TabStop = False
        Me.GroupBox9.Text = "ZALVONOR header"
        '
        'Settings_ZALVONORHeader_TB
        '
        Me.Settings_ZALVONORHeader_TB.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Settings_ZALVONORHeader_TB.Location = New System.Drawing.Point(5, 21)
        Me.Settings_ZALVONORHeader_TB.Name = "Settings_ZALVONORHeader_TB"
        Me.Settings_ZALVONORHeader_TB.Size = New System.Drawing.Size(285, 215)
        Me.Settings_ZALVONORHeader_TB.TabIndex = 7
        Me.Settings_ZALVONORHeader_TB.Text = ""
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.StarTooFaint_Lbl)
        Me.GroupBox8.Controls.Add(Me.Label27)
        Me.GroupBox8.Controls.Add(Me.Label24)
        Me.GroupBox8.Controls.Add(Me.Settings_RejectSNR_TB)
        Me.GroupBox8.Controls.Add(Me.Settings_RejectADU_TB)
        Me.GroupBox8.Controls.Add(Me.Settings_RejectFlatness_TB)
        Me.GroupBox8.Controls.Add(Me.Settings_RejectSNR_CB)
        Me.GroupBox8.Controls.Add(Me.Settings_RejectADU_CB)
        Me.GroupBox8.Controls.Add(Me.Settings_RejectFlatness_CB)
        Me.GroupBox8.Location = New System.Drawing.Point(8, 165)
        Me.GroupBox8.Margin = New System.Windows.Forms.Padding(2)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupBox8.Size = New System.Drawing.Size(347, 91)
        Me.GroupBox8.TabIndex = 10
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "Reject observations if star's"
        '
        'StarTooFaint_Lbl
        '
        Me.StarTooFaint_Lbl.AutoSize = True
        Me.StarTooFaint_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StarTooFaint_Lbl.Location = New System.Drawing.Point(135, 65)
        Me.StarTooFaint_Lbl.Name = "StarTooFaint_Lbl"
        Me.StarTooFaint_Lbl.Size = New System.Drawing.Size(71, 13)
        Me.StarTooFaint_Lbl.TabIndex = 13
        Me.StarTooFaint_Lbl.Text = "(star too faint)"
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label27.Location = New System.Drawing.Point(135, 42)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(77, 13)
        Me.Label27.TabIndex = 12
        Me.Label27.Text = "(star saturated)"
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.Location = New System.Drawing.Point(132, 19)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(175, 13)
        Me.Label24.TabIndex = 9
        Me.Label24.Text = "(0=circular; extremely elongated = 1)"
        '
        'Settings_RejectSNR_TB
        '
        Me.Settings_RejectSNR_TB.Location = New System.Drawing.Point(71, 61)
        Me.Settings_RejectSNR_TB.Name = "Settings_RejectSNR_TB"
        Me.Settings_RejectSNR_TB.Size = New System.Drawing.Size(24, 20)
        Me.Settings_RejectSNR_TB.TabIndex = 11
        Me.Settings_RejectSNR_TB.Text = "3"
        '
        'Settings_RejectADU_TB
        '
        Me.Settings_RejectADU_TB.Location = New System.Drawing.Point(71, 38)
        Me.Settings_RejectADU_TB.Name = "Settings_RejectADU_TB"
        Me.Settings_RejectADU_TB.Size = New System.Drawing.Size(44, 20)
        Me.Settings_RejectADU_TB.TabIndex = 10
        '
        'Settings_RejectFlatness_TB
        '
        Me.Settings_RejectFlatness_TB.Location = New System.Drawing.Point(106, 15)
        Me.Settings_RejectFlatness_TB.Name = "Settings_RejectFlatness_TB"
        Me.Settings_RejectFlatness_TB.Size = New System.Drawing.Size(24, 20)
        Me.Settings_RejectFlatness_TB.TabIndex = 9
        '
        'Settings_RejectSNR_CB
        '
        Me.Settings_RejectSNR_CB.AutoSize = True
        Me.Settings_RejectSNR_CB.Location = New System.Drawing.Point(13, 63)
        Me.Settings_RejectSNR_CB.Margin = New System.Windows.Forms.Padding(2)
        Me.Settings_RejectSNR_CB.Name = "Settings_RejectSNR_CB"
        Me.Settings_RejectSNR_CB.Size = New System.Drawing.Size(58, 17)
        Me.Settings_RejectSNR_CB.TabIndex = 3
        Me.Settings_RejectSNR_CB.Text = "SNR <"
        Me.Settings_RejectSNR_CB.UseVisualStyleBackColor = True
        '
        'Settings_RejectADU_CB
        '
        Me.Settings_RejectADU_CB.AutoSize = True
        Me.Settings_RejectADU_CB.Location = New System.Drawing.Point(13, 40)
        Me.Settings_RejectADU_CB.Margin = New System.Windows.Forms.Padding(2)
        Me.Settings_RejectADU_CB.Name = "Settings_RejectADU_CB"
        Me.Settings_RejectADU_CB.Size = New System.Drawing.Size(58, 17)
        Me.Settings_RejectADU_CB.TabIndex = 2
        Me.Settings_RejectADU_CB.Text = "ADU >"
        Me.Settings_RejectADU_CB.UseVisualStyleBackColor = True
        '
        'Settings_RejectFlatness_CB
        '
        Me.Settings_RejectFlatness_CB.AutoSize = True
        Me.Settings_RejectFlatness_CB.Location = New System.Drawing.Point(13, 17)
        Me.Settings_RejectFlatness_CB.Margin = New System.Windows.Forms.Padding(2)
        Me.Settings_RejectFlatness_CB.Name = "Settings_RejectFlatness_CB"
        Me.Settings_RejectFlatness_CB.Size = New System.Drawing.Size(90, 17)
        Me.Settings_RejectFlatness_CB.TabIndex = 1
        Me.Settings_RejectFlatness_CB.Text = "Eccentricity >"
        Me.Settings_RejectFlatness_CB.UseVisualStyleBackColor = True
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.Settings_ShortFileNames_CB)
        Me.GroupBox7.Controls.Add(Me.Settings_SortPerFilter_CB)
        Me.GroupBox7.Controls.Add(Me.Settings_AAVSOReportsMerge_CB)
        Me.GroupBox7.Controls.Add(Me.Settings_CSVLC_CB)
        Me.GroupBox7.Controls.Add(Me.Settings_XLSReport_CB)
        Me.GroupBox7.Controls.Add(Me.Settings_ZALVONORReport_CB)
        Me.GroupBox7.Controls.Add(Me.Settings_AAVSOReport_CB)
        Me.GroupBox7.Location = New System.Drawing.Point(8, 7)
        Me.GroupBox7.Margin = New System.Windows.Forms.Padding(2)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupBox7.Size = New System.Drawing.Size(347, 87)
        Me.GroupBox7.TabIndex = 9
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Reporting format"
        '
        'Settings_ShortFileNames_CB
        '
        Me.Settings_ShortFileNames_CB.AutoSize = True
        Me.Settings_ShortFileNames_CB.Checked = True
        Me.Settings_ShortFileNames_CB.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Settings_ShortFileNames_CB.Location = New System.Drawing.Point(182, 61)
        Me.Settings_ShortFileNames_CB.Name = "Settings_ShortFileNames_CB"
        Me.Settings_ShortFileNames_CB.Size = New System.Drawing.Size(151, 17)
        Me.Settings_ShortFileNames_CB.TabIndex = 59
        Me.Settings_ShortFileNames_CB.Text = "Use short report file names"
        Me.Settings_ShortFileNames_CB.UseVisualStyleBackColor = True
        '
        'Settings_SortPerFilter_CB
        '
        Me.Settings_SortPerFilter_CB.AutoSize = True
        Me.Settings_SortPerFilter_CB.Location = New System.Drawing.Point(13, 61)
        Me.Settings_SortPerFilter_CB.Margin = New System.Windows.Forms.Padding(2)
        Me.Settings_SortPerFilter_CB.Name = "Settings_SortPerFilter_CB"
        Me.Settings_SortPerFilter_CB.Size = New System.Drawing.Size(147, 17)
        Me.Settings_SortPerFilter_CB.TabIndex = 6
        Me.Settings_SortPerFilter_CB.Text = "Sort observations by Filter"
        Me.Settings_SortPerFilter_CB.UseVisualStyleBackColor = True
        '
        'Settings_AAVSOReportsMerge_CB
        '
        Me.Settings_AAVSOReportsMerge_CB.AutoSize = True
        Me.Settings_AAVSOReportsMerge_CB.Location = New System.Drawing.Point(13, 40)
        Me.Settings_AAVSOReportsMerge_CB.Margin = New System.Windows.Forms.Padding(2)
        Me.Settings_AAVSOReportsMerge_CB.Name = "Settings_AAVSOReportsMerge_CB"
        Me.Settings_AAVSOReportsMerge_CB.Size = New System.Drawing.Size(254, 17)
        Me.Settings_AAVSOReportsMerge_CB.TabIndex = 5
        Me.Settings_AAVSOReportsMerge_CB.Text = "Concatenate all AAVSO Reports into a single file"
        Me.Settings_AAVSOReportsMerge_CB.UseVisualStyleBackColor = True
        '
        'Settings_CSVLC_CB
        '
        Me.Settings_CSVLC_CB.AutoSize = True
        Me.Settings_CSVLC_CB.Location = New System.Drawing.Point(259, 19)
        Me.Settings_CSVLC_CB.Margin = New System.Windows.Forms.Padding(2)
        Me.Settings_CSVLC_CB.Name = "Settings_CSVLC_CB"
        Me.Settings_CSVLC_CB.Size = New System.Drawing.Size(47, 17)
        Me.Settings_CSVLC_CB.TabIndex = 4
        Me.Settings_CSVLC_CB.Text = "CSV"
        Me.Settings_CSVLC_CB.UseVisualStyleBackColor = True
        '
        'Settings_XLSReport_CB
        '
        Me.Settings_XLSReport_CB.AutoSize = True
        Me.Settings_XLSReport_CB.Location = New System.Drawing.Point(182, 19)
        Me.Settings_XLSReport_CB.Margin = New System.Windows.Forms.Padding(2)
        Me.Settings_XLSReport_CB.Name = "Settings_XLSReport_CB"
        Me.Settings_XLSReport_CB.Size = New System.Drawing.Size(52, 17)
        Me.Settings_XLSReport_CB.TabIndex = 3
        Me.Settings_XLSReport_CB.Text = "Excel"
        Me.Settings_XLSReport_CB.UseVisualStyleBackColor = True
        '
        'Settings_ZALVONORReport_CB
        '
        Me.Settings_ZALVONORReport_CB.AutoSize = True
        Me.Settings_ZALVONORReport_CB.Location = New System.Drawing.Point(105, 19)
        Me.Settings_ZALVONORReport_CB.Margin = New System.Windows.Forms.Padding(2)
        Me.Settings_ZALVONORReport_CB.Name = "Settings_ZALVONORReport_CB"
        Me.Settings_ZALVONORReport_CB.Size = New System.Drawing.Size(47, 17)
        Me.Settings_ZALVONORReport_CB.TabIndex = 2
        Me.Settings_ZALVONORReport_CB.Text = "ZALVONOR"
        Me.Settings_ZALVONORReport_CB.UseVisualStyleBackColor = True
        '
        'Settings_AAVSOReport_CB
        '
        Me.Settings_AAVSOReport_CB.AutoSize = True
        Me.Settings_AAVSOReport_CB.Location = New System.Drawing.Point(13, 19)
        Me.Settings_AAVSOReport_CB.Margin = New System.Windows.Forms.Padding(2)
        Me.Settings_AAVSOReport_CB.Name = "Settings_AAVSOReport_CB"
        Me.Settings_AAVSOReport_CB.Size = New System.Drawing.Size(62, 17)
        Me.Settings_AAVSOReport_CB.TabIndex = 1
        Me.Settings_AAVSOReport_CB.Text = "AAVSO"
        Me.Settings_AAVSOReport_CB.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Settings_Time_BJD_RB)
        Me.GroupBox1.Controls.Add(Me.Settings_Time_HJD_RB)
        Me.GroupBox1.Controls.Add(Me.Settings_Time_JD_RB)
        Me.GroupBox1.Controls.Add(Me.Settings_Time_LeapSec_TB)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 98)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(2)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupBox1.Size = New System.Drawing.Size(347, 62)
        Me.GroupBox1.TabIndex = 10
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Time format"
        '
        'Settings_Time_BJD_RB
        '
        Me.Settings_Time_BJD_RB.AutoSize = True
        Me.Settings_Time_BJD_RB.Location = New System.Drawing.Point(182, 18)
        Me.Settings_Time_BJD_RB.Name = "Settings_Time_BJD_RB"
        Me.Settings_Time_BJD_RB.Size = New System.Drawing.Size(65, 17)
        Me.Settings_Time_BJD_RB.TabIndex = 18
        Me.Settings_Time_BJD_RB.TabStop = True
        Me.Settings_Time_BJD_RB.Text = "BJD_TT"
        Me.Settings_Time_BJD_RB.UseVisualStyleBackColor = True
        '
        'Settings_Time_HJD_RB
        '
        Me.Settings_Time_HJD_RB.AutoSize = True
        Me.Settings_Time_HJD_RB.Location = New System.Drawing.Point(105, 18)
        Me.Settings_Time_HJD_RB.Name = "Settings_Time_HJD_RB"
        Me.Settings_Time_HJD_RB.Size = New System.Drawing.Size(46, 17)
        Me.Settings_Time_HJD_RB.TabIndex = 17
        Me.Settings_Time_HJD_RB.TabStop = True
        Me.Settings_Time_HJD_RB.Text = "HJD"
        Me.Settings_Time_HJD_RB.UseVisualStyleBackColor = True
        '
        'Settings_Time_JD_RB
        '
        Me.Settings_Time_JD_RB.AutoSize = True
        Me.Settings_Time_JD_RB.Location = New System.Drawing.Point(13, 18)
        Me.Settings_Time_JD_RB.Name = "Settings_Time_JD_RB"
        Me.Settings_Time_JD_RB.Size = New System.Drawing.Size(38, 17)
        Me.Settings_Time_JD_RB.TabIndex = 16
        Me.Settings_Time_JD_RB.TabStop = True
        Me.Settings_Time_JD_RB.Text = "JD"
        Me.Settings_Time_JD_RB.UseVisualStyleBackColor = True
        '
        'Settings_Time_LeapSec_TB
        '
        Me.Settings_Time_LeapSec_TB.Location = New System.Drawing.Point(314, 35)
        Me.Settings_Time_LeapSec_TB.Name = "Settings_Time_LeapSec_TB"
        Me.Settings_Time_LeapSec_TB.Size = New System.Drawing.Size(25, 20)
        Me.Settings_Time_LeapSec_TB.TabIndex = 14
        Me.Settings_Time_LeapSec_TB.Text = "37"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(199, 38)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(109, 13)
        Me.Label1.TabIndex = 13
        Me.Label1.Text = "Leap sec since 1972:"
        '
        'ReportSettingsSave_Lbl
        '
        Me.ReportSettingsSave_Lbl.AutoSize = True
        Me.ReportSettingsSave_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ReportSettingsSave_Lbl.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.ReportSettingsSave_Lbl.Location = New System.Drawing.Point(6, 325)
        Me.ReportSettingsSave_Lbl.Name = "ReportSettingsSave_Lbl"
        Me.ReportSettingsSave_Lbl.Size = New System.Drawing.Size(326, 12)
        Me.ReportSettingsSave_Lbl.TabIndex = 69
        Me.ReportSettingsSave_Lbl.Text = "Settings are automatically saved to the current Settings file (PhoransoSettings)"
        '
        'AAVSO_GB
        '
        Me.AAVSO_GB.Controls.Add(Me.Settings_AAVSOComment_TB)
        Me.AAVSO_GB.Location = New System.Drawing.Point(360, 261)
        Me.AAVSO_GB.Name = "AAVSO_GB"
        Me.AAVSO_GB.Size = New System.Drawing.Size(296, 52)
        Me.AAVSO_GB.TabIndex = 70
        Me.AAVSO_GB.TabStop = False
        Me.AAVSO_GB.Text = "AAVSO report - comment added to each line"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Settings_MRReportsOptimalRadius_CB)
        Me.GroupBox2.Location = New System.Drawing.Point(8, 261)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(346, 52)
        Me.GroupBox2.TabIndex = 71
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Multiple Ringsets"
        '
        'Settings_MRReportsOptimalRadius_CB
        '
        Me.Settings_MRReportsOptimalRadius_CB.AutoSize = True
        Me.Settings_MRReportsOptimalRadius_CB.Location = New System.Drawing.Point(13, 21)
        Me.Settings_MRReportsOptimalRadius_CB.Margin = New System.Windows.Forms.Padding(2)
        Me.Settings_MRReportsOptimalRadius_CB.Name = "Settings_MRReportsOptimalRadius_CB"
        Me.Settings_MRReportsOptimalRadius_CB.Size = New System.Drawing.Size(229, 17)
        Me.Settings_MRReportsOptimalRadius_CB.TabIndex = 60
        Me.Settings_MRReportsOptimalRadius_CB.Text = "Only generate reports for the Optimal radius"
        Me.Settings_MRReportsOptimalRadius_CB.UseVisualStyleBackColor = True
        '
        'ReportsSettingsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(661, 342)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.AAVSO_GB)
        Me.Controls.Add(Me.ReportSettingsSave_Lbl)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox9)
        Me.Controls.Add(Me.GroupBox8)
        Me.Controls.Add(Me.GroupBox7)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ReportsSettingsForm"
        Me.Text = "Reports settings"
        Me.GroupBox9.ResumeLayout(False)
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.AAVSO_GB.ResumeLayout(False)
        Me.AAVSO_GB.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Settings_AAVSOComment_TB As TextBox
    Friend WithEvents GroupBox9 As GroupBox
    Friend WithEvents Settings_ZALVONORHeader_TB As RichTextBox
    Friend WithEvents GroupBox8 As GroupBox
    Friend WithEvents Label27 As Label
    Friend WithEvents Label24 As Label
    Friend WithEvents Settings_RejectSNR_TB As TextBox
    Friend WithEvents Settings_RejectADU_TB As TextBox
    Friend WithEvents Settings_RejectFlatness_TB As TextBox
    Friend WithEvents Settings_RejectSNR_CB As CheckBox
    Friend WithEvents Settings_RejectADU_CB As CheckBox
    Friend WithEvents Settings_RejectFlatness_CB As CheckBox
    Friend WithEvents GroupBox7 As GroupBox
    Friend WithEvents Settings_CSVLC_CB As CheckBox
    Friend WithEvents Settings_XLSReport_CB As CheckBox
    Friend WithEvents Settings_ZALVONORReport_CB As CheckBox
    Friend WithEvents Settings_AAVSOReport_CB As CheckBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Settings_Time_LeapSec_TB As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Settings_Time_BJD_RB As RadioButton
    Friend WithEvents Settings_Time_HJD_RB As RadioButton
    Friend WithEvents Settings_Time_JD_RB As RadioButton
    Friend WithEvents StarTooFaint_Lbl As Label
    Friend WithEvents ReportSettingsSave_Lbl As Label
    Friend WithEvents Settings_AAVSOReportsMerge_CB As CheckBox
    Friend WithEvents Settings_SortPerFilter_CB As CheckBox
    Friend WithEvents Settings_ShortFileNames_CB As CheckBox
    Friend WithEvents AAVSO_GB As GroupBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents Settings_MRReportsOptimalRadius_CB As CheckBox
End Class
