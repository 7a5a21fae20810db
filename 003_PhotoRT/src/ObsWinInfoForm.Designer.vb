<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ObsWinInfoForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ObsWinInfoForm))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.AvgBrightness_TB = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.VarianceBrightness_TB = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.StdDevBrightness_TB = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.NbrFainterObs_TB = New System.Windows.Forms.TextBox()
        Me.NbrVisibleFainterObs_TB = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.NbrActiveObs_TB = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.NbrVisibleObs_TB = New System.Windows.Forms.TextBox()
        Me.NbrInactiveObs_TB = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.NbrVisibleInactiveObs_TB = New System.Windows.Forms.TextBox()
        Me.TotalObs_TB = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.NbrVisibleActiveObs_TB = New System.Windows.Forms.TextBox()
        Me.VSX_GB = New System.Windows.Forms.GroupBox()
        Me.Period_TB = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.MagRange_TB = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.VarType_TB = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Dec_TB = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.RA_TB = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.startTime_TB = New System.Windows.Forms.TextBox()
        Me.EndTime_TB = New System.Windows.Forms.TextBox()
        Me.TimeSpan_TB = New System.Windows.Forms.TextBox()
        Me.Close_Btn = New System.Windows.Forms.Button()
        Me.ObsWinTitle_TB = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.VSX_GB.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.AvgBrightness_TB)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Controls.Add(Me.VarianceBrightness_TB)
        Me.GroupBox1.Controls.Add(Me.Label11)
        Me.GroupBox1.Controls.Add(Me.StdDevBrightness_TB)
        Me.GroupBox1.Location = New System.Drawing.Point(10, 83)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(371, 44)
        Me.GroupBox1.TabIndex = 35
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Brightness"
        '
        'AvgBrightness_TB
        '
        Me.AvgBrightness_TB.Location = New System.Drawing.Point(45, 16)
        Me.AvgBrightness_TB.Name = "AvgBrightness_TB"
        Me.AvgBrightness_TB.ReadOnly = True
        Me.AvgBrightness_TB.Size = New System.Drawing.Size(59, 20)
        Me.AvgBrightness_TB.TabIndex = 18
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(9, 19)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(29, 13)
        Me.Label9.TabIndex = 17
        Me.Label9.Text = "Avg:"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(122, 19)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(46, 13)
        Me.Label10.TabIndex = 19
        Me.Label10.Text = "StdDev:"
        '
        'VarianceBrightness_TB
        '
        Me.VarianceBrightness_TB.Location = New System.Drawing.Point(291, 16)
        Me.VarianceBrightness_TB.Name = "VarianceBrightness_TB"
        Me.VarianceBrightness_TB.ReadOnly = True
        Me.VarianceBrightness_TB.Size = New System.Drawing.Size(59, 20)
        Me.VarianceBrightness_TB.TabIndex = 22
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(261, 19)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(26, 13)
        Me.Label11.TabIndex = 21
        Me.Label11.Text = "Var:"
        '
        'StdDevBrightness_TB
        '
        Me.StdDevBrightness_TB.Location = New System.Drawing.Point(174, 16)
        Me.StdDevBrightness_TB.Name = "StdDevBrightness_TB"
        Me.StdDevBrightness_TB.ReadOnly = True
        Me.StdDevBrightness_TB.Size = New System.Drawing.Size(59, 20)
        Me.StdDevBrightness_TB.TabIndex = 20
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(9, 19)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(32, 13)
        Me.Label15.TabIndex = 17
        Me.Label15.Text = "Start:"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(141, 19)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(29, 13)
        Me.Label16.TabIndex = 19
        Me.Label16.Text = "End:"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(269, 19)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(35, 13)
        Me.Label17.TabIndex = 21
        Me.Label17.Text = "Span:"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label19)
        Me.GroupBox3.Controls.Add(Me.NbrFainterObs_TB)
        Me.GroupBox3.Controls.Add(Me.NbrVisibleFainterObs_TB)
        Me.GroupBox3.Controls.Add(Me.Label20)
        Me.GroupBox3.Controls.Add(Me.Label6)
        Me.GroupBox3.Controls.Add(Me.NbrActiveObs_TB)
        Me.GroupBox3.Controls.Add(Me.Label7)
        Me.GroupBox3.Controls.Add(Me.NbrVisibleObs_TB)
        Me.GroupBox3.Controls.Add(Me.NbrInactiveObs_TB)
        Me.GroupBox3.Controls.Add(Me.Label14)
        Me.GroupBox3.Controls.Add(Me.Label8)
        Me.GroupBox3.Controls.Add(Me.NbrVisibleInactiveObs_TB)
        Me.GroupBox3.Controls.Add(Me.TotalObs_TB)
        Me.GroupBox3.Controls.Add(Me.Label13)
        Me.GroupBox3.Controls.Add(Me.Label12)
        Me.GroupBox3.Controls.Add(Me.NbrVisibleActiveObs_TB)
        Me.GroupBox3.Location = New System.Drawing.Point(10, 133)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(371, 131)
        Me.GroupBox3.TabIndex = 38
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Observations"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(13, 73)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(68, 13)
        Me.Label19.TabIndex = 30
        Me.Label19.Text = "Fainter< obs:"
        '
        'NbrFainterObs_TB
        '
        Me.NbrFainterObs_TB.Location = New System.Drawing.Point(84, 70)
        Me.NbrFainterObs_TB.Name = "NbrFainterObs_TB"
        Me.NbrFainterObs_TB.ReadOnly = True
        Me.NbrFainterObs_TB.Size = New System.Drawing.Size(59, 20)
        Me.NbrFainterObs_TB.TabIndex = 31
        '
        'NbrVisibleFainterObs_TB
        '
        Me.NbrVisibleFainterObs_TB.Location = New System.Drawing.Point(291, 70)
        Me.NbrVisibleFainterObs_TB.Name = "NbrVisibleFainterObs_TB"
        Me.NbrVisibleFainterObs_TB.ReadOnly = True
        Me.NbrVisibleFainterObs_TB.Size = New System.Drawing.Size(59, 20)
        Me.NbrVisibleFainterObs_TB.TabIndex = 33
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(189, 73)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(98, 13)
        Me.Label20.TabIndex = 32
        Me.Label20.Text = "Visible fainter< obs:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(13, 21)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(60, 13)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "Active obs:"
        '
        'NbrActiveObs_TB
        '
        Me.NbrActiveObs_TB.Location = New System.Drawing.Point(84, 18)
        Me.NbrActiveObs_TB.Name = "NbrActiveObs_TB"
        Me.NbrActiveObs_TB.ReadOnly = True
        Me.NbrActiveObs_TB.Size = New System.Drawing.Size(59, 20)
        Me.NbrActiveObs_TB.TabIndex = 12
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(13, 47)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(68, 13)
        Me.Label7.TabIndex = 13
        Me.Label7.Text = "Inactive obs:"
        '
        'NbrVisibleObs_TB
        '
        Me.NbrVisibleObs_TB.Location = New System.Drawing.Point(291, 96)
        Me.NbrVisibleObs_TB.Name = "NbrVisibleObs_TB"
        Me.NbrVisibleObs_TB.ReadOnly = True
        Me.NbrVisibleObs_TB.Size = New System.Drawing.Size(59, 20)
        Me.NbrVisibleObs_TB.TabIndex = 28
        '
        'NbrInactiveObs_TB
        '
        Me.NbrInactiveObs_TB.Location = New System.Drawing.Point(84, 44)
        Me.NbrInactiveObs_TB.Name = "NbrInactiveObs_TB"
        Me.NbrInactiveObs_TB.ReadOnly = True
        Me.NbrInactiveObs_TB.Size = New System.Drawing.Size(59, 20)
        Me.NbrInactiveObs_TB.TabIndex = 14
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(189, 99)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(86, 13)
        Me.Label14.TabIndex = 27
        Me.Label14.Text = "Total visible obs:"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(13, 99)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(54, 13)
        Me.Label8.TabIndex = 15
        Me.Label8.Text = "Total obs:"
        '
        'NbrVisibleInactiveObs_TB
        '
        Me.NbrVisibleInactiveObs_TB.Location = New System.Drawing.Point(291, 44)
        Me.NbrVisibleInactiveObs_TB.Name = "NbrVisibleInactiveObs_TB"
        Me.NbrVisibleInactiveObs_TB.ReadOnly = True
        Me.NbrVisibleInactiveObs_TB.Size = New System.Drawing.Size(59, 20)
        Me.NbrVisibleInactiveObs_TB.TabIndex = 26
        '
        'TotalObs_TB
        '
        Me.TotalObs_TB.Location = New System.Drawing.Point(84, 96)
        Me.TotalObs_TB.Name = "TotalObs_TB"
        Me.TotalObs_TB.ReadOnly = True
        Me.TotalObs_TB.Size = New System.Drawing.Size(59, 20)
        Me.TotalObs_TB.TabIndex = 16
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(189, 47)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(100, 13)
        Me.Label13.TabIndex = 25
        Me.Label13.Text = "Visible inactive obs:"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(189, 21)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(92, 13)
        Me.Label12.TabIndex = 23
        Me.Label12.Text = "Visible active obs:"
        '
        'NbrVisibleActiveObs_TB
        '
        Me.NbrVisibleActiveObs_TB.Location = New System.Drawing.Point(291, 18)
        Me.NbrVisibleActiveObs_TB.Name = "NbrVisibleActiveObs_TB"
        Me.NbrVisibleActiveObs_TB.ReadOnly = True
        Me.NbrVisibleActiveObs_TB.Size = New System.Drawing.Size(59, 20)
        Me.NbrVisibleActiveObs_TB.TabIndex = 24
        '
        'VSX_GB
        '
        Me.VSX_GB.Controls.Add(Me.Period_TB)
        Me.VSX_GB.Controls.Add(Me.Label21)
        Me.VSX_GB.Controls.Add(Me.MagRange_TB)
        Me.VSX_GB.Controls.Add(Me.Label18)
        Me.VSX_GB.Controls.Add(Me.VarType_TB)
        Me.VSX_GB.Controls.Add(Me.Label4)
        Me.VSX_GB.Controls.Add(Me.Dec_TB)
        Me.VSX_GB.Controls.Add(Me.Label3)
        Me.VSX_GB.Controls.Add(Me.RA_TB)
        Me.VSX_GB.Controls.Add(Me.Label2)
        Me.VSX_GB.Location = New System.Drawing.Point(13, 268)
        Me.VSX_GB.Name = "VSX_GB"
        Me.VSX_GB.Size = New System.Drawing.Size(371, 104)
        Me.VSX_GB.TabIndex = 36
        Me.VSX_GB.TabStop = False
        Me.VSX_GB.Text = "AAVSO VSX info"
        '
        'Period_TB
        '
        Me.Period_TB.Location = New System.Drawing.Point(274, 72)
        Me.Period_TB.Name = "Period_TB"
        Me.Period_TB.ReadOnly = True
        Me.Period_TB.Size = New System.Drawing.Size(86, 20)
        Me.Period_TB.TabIndex = 26
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(205, 75)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(40, 13)
        Me.Label21.TabIndex = 25
        Me.Label21.Text = "Period:"
        '
        'MagRange_TB
        '
        Me.MagRange_TB.Location = New System.Drawing.Point(274, 45)
        Me.MagRange_TB.Name = "MagRange_TB"
        Me.MagRange_TB.ReadOnly = True
        Me.MagRange_TB.Size = New System.Drawing.Size(86, 20)
        Me.MagRange_TB.TabIndex = 24
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(205, 48)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(61, 13)
        Me.Label18.TabIndex = 23
        Me.Label18.Text = "Mag range:"
        '
        'VarType_TB
        '
        Me.VarType_TB.Location = New System.Drawing.Point(274, 18)
        Me.VarType_TB.Name = "VarType_TB"
        Me.VarType_TB.ReadOnly = True
        Me.VarType_TB.Size = New System.Drawing.Size(86, 20)
        Me.VarType_TB.TabIndex = 22
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(205, 21)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(52, 13)
        Me.Label4.TabIndex = 21
        Me.Label4.Text = "Var. type:"
        '
        'Dec_TB
        '
        Me.Dec_TB.Location = New System.Drawing.Point(98, 45)
        Me.Dec_TB.Name = "Dec_TB"
        Me.Dec_TB.ReadOnly = True
        Me.Dec_TB.Size = New System.Drawing.Size(86, 20)
        Me.Dec_TB.TabIndex = 20
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(11, 48)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(80, 13)
        Me.Label3.TabIndex = 19
        Me.Label3.Text = "Dec. (J2000.0):"
        '
        'RA_TB
        '
        Me.RA_TB.Location = New System.Drawing.Point(97, 18)
        Me.RA_TB.Name = "RA_TB"
        Me.RA_TB.ReadOnly = True
        Me.RA_TB.Size = New System.Drawing.Size(86, 20)
        Me.RA_TB.TabIndex = 18
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(10, 21)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(78, 13)
        Me.Label2.TabIndex = 17
        Me.Label2.Text = "R.A. (J2000.0):"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label15)
        Me.GroupBox2.Controls.Add(Me.Label16)
        Me.GroupBox2.Controls.Add(Me.Label17)
        Me.GroupBox2.Controls.Add(Me.startTime_TB)
        Me.GroupBox2.Controls.Add(Me.EndTime_TB)
        Me.GroupBox2.Controls.Add(Me.TimeSpan_TB)
        Me.GroupBox2.Location = New System.Drawing.Point(10, 33)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(371, 44)
        Me.GroupBox2.TabIndex = 37
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Time"
        '
        'startTime_TB
        '
        Me.startTime_TB.Location = New System.Drawing.Point(42, 16)
        Me.startTime_TB.Name = "startTime_TB"
        Me.startTime_TB.ReadOnly = True
        Me.startTime_TB.Size = New System.Drawing.Size(90, 20)
        Me.startTime_TB.TabIndex = 4
        '
        'EndTime_TB
        '
        Me.EndTime_TB.Location = New System.Drawing.Point(170, 16)
        Me.EndTime_TB.Name = "EndTime_TB"
        Me.EndTime_TB.ReadOnly = True
        Me.EndTime_TB.Size = New System.Drawing.Size(90, 20)
        Me.EndTime_TB.TabIndex = 6
        '
        'TimeSpan_TB
        '
        Me.TimeSpan_TB.Location = New System.Drawing.Point(308, 16)
        Me.TimeSpan_TB.Name = "TimeSpan_TB"
        Me.TimeSpan_TB.ReadOnly = True
        Me.TimeSpan_TB.Size = New System.Drawing.Size(57, 20)
        Me.TimeSpan_TB.TabIndex = 8
        '
        'Close_Btn
        '
        Me.Close_Btn.Location = New System.Drawing.Point(157, 380)
        Me.Close_Btn.Name = "Close_Btn"
        Me.Close_Btn.Size = New System.Drawing.Size(75, 23)
        Me.Close_Btn.TabIndex = 34
        Me.Close_Btn.Text = "Close"
        Me.Close_Btn.UseVisualStyleBackColor = True
        '
        'ObsWinTitle_TB
        '
        Me.ObsWinTitle_TB.Location = New System.Drawing.Point(83, 7)
        Me.ObsWinTitle_TB.Name = "ObsWinTitle_TB"
        Me.ObsWinTitle_TB.ReadOnly = True
        Me.ObsWinTitle_TB.Size = New System.Drawing.Size(298, 20)
        Me.ObsWinTitle_TB.TabIndex = 33
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(67, 13)
        Me.Label1.TabIndex = 32
        Me.Label1.Text = "ObsWin title:"
        '
        'ObsWinInfoForm
        '
        Me.AcceptButton = Me.Close_Btn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(395, 410)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.VSX_GB)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.Close_Btn)
        Me.Controls.Add(Me.ObsWinTitle_TB)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ObsWinInfoForm"
        Me.Text = "Info on"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.VSX_GB.ResumeLayout(False)
        Me.VSX_GB.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents AvgBrightness_TB As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents VarianceBrightness_TB As TextBox
    Friend WithEvents Label11 As Label
    Friend WithEvents StdDevBrightness_TB As TextBox
    Friend WithEvents Label15 As Label
    Friend WithEvents Label16 As Label
    Friend WithEvents Label17 As Label
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents Label19 As Label
    Friend WithEvents NbrFainterObs_TB As TextBox
    Friend WithEvents NbrVisibleFainterObs_TB As TextBox
    Friend WithEvents Label20 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents NbrActiveObs_TB As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents NbrVisibleObs_TB As TextBox
    Friend WithEvents NbrInactiveObs_TB As TextBox
    Friend WithEvents Label14 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents NbrVisibleInactiveObs_TB As TextBox
    Friend WithEvents TotalObs_TB As TextBox
    Friend WithEvents Label13 As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents NbrVisibleActiveObs_TB As TextBox
    Friend WithEvents VSX_GB As GroupBox
    Friend WithEvents Period_TB As TextBox
    Friend WithEvents Label21 As Label
    Friend WithEvents MagRange_TB As TextBox
    Friend WithEvents Label18 As Label
    Friend WithEvents VarType_TB As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Dec_TB As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents RA_TB As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents startTime_TB As TextBox
    Friend WithEvents EndTime_TB As TextBox
    Friend WithEvents TimeSpan_TB As TextBox
    Friend WithEvents Close_Btn As Button
    Friend WithEvents ObsWinTitle_TB As TextBox
    Friend WithEvents Label1 As Label
End Class
