<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ObsSetPropertiesForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ObsSetPropertiesForm))
        Me.EditFields_TP = New System.Windows.Forms.TabPage()
        Me.EditFields_GB = New System.Windows.Forms.GroupBox()
        Me.StarName_TB = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.DotSize_UD = New System.Windows.Forms.NumericUpDown()
        Me.BrightErrColor_Lbl = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.BrightnessColor_Lbl = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.MagAvg_TB = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.MagMax_TB = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.MagMin_TB = New System.Windows.Forms.TextBox()
        Me.OK_Btn = New System.Windows.Forms.Button()
        Me.InfoFields_TP = New System.Windows.Forms.TabPage()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TimeSpan_TB = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TimeMax_TB = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TimeMin_TB = New System.Windows.Forms.TextBox()
        Me.Close_Btn = New System.Windows.Forms.Button()
        Me.ObsSetProperties_TP = New System.Windows.Forms.TabControl()
        Me.Apply_Btn = New System.Windows.Forms.Button()
        Me.TotalObs_TB = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.EditFields_TP.SuspendLayout()
        Me.EditFields_GB.SuspendLayout()
        CType(Me.DotSize_UD, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.InfoFields_TP.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.ObsSetProperties_TP.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'EditFields_TP
        '
        Me.EditFields_TP.Controls.Add(Me.EditFields_GB)
        Me.EditFields_TP.Location = New System.Drawing.Point(4, 22)
        Me.EditFields_TP.Name = "EditFields_TP"
        Me.EditFields_TP.Padding = New System.Windows.Forms.Padding(3)
        Me.EditFields_TP.Size = New System.Drawing.Size(352, 174)
        Me.EditFields_TP.TabIndex = 0
        Me.EditFields_TP.Text = "Edit Target star properties"
        Me.EditFields_TP.UseVisualStyleBackColor = True
        '
        'EditFields_GB
        '
        Me.EditFields_GB.Controls.Add(Me.StarName_TB)
        Me.EditFields_GB.Controls.Add(Me.Label1)
        Me.EditFields_GB.Controls.Add(Me.DotSize_UD)
        Me.EditFields_GB.Controls.Add(Me.BrightErrColor_Lbl)
        Me.EditFields_GB.Controls.Add(Me.Label21)
        Me.EditFields_GB.Controls.Add(Me.BrightnessColor_Lbl)
        Me.EditFields_GB.Location = New System.Drawing.Point(18, 6)
        Me.EditFields_GB.Name = "EditFields_GB"
        Me.EditFields_GB.Size = New System.Drawing.Size(307, 137)
        Me.EditFields_GB.TabIndex = 0
        Me.EditFields_GB.TabStop = False
        '
        'StarName_TB
        '
        Me.StarName_TB.Location = New System.Drawing.Point(114, 18)
        Me.StarName_TB.Margin = New System.Windows.Forms.Padding(2)
        Me.StarName_TB.Name = "StarName_TB"
        Me.StarName_TB.Size = New System.Drawing.Size(182, 20)
        Me.StarName_TB.TabIndex = 20
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(14, 20)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(90, 13)
        Me.Label1.TabIndex = 19
        Me.Label1.Text = "Target star name:"
        '
        'DotSize_UD
        '
        Me.DotSize_UD.Location = New System.Drawing.Point(114, 77)
        Me.DotSize_UD.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.DotSize_UD.Minimum = New Decimal(New Integer() {3, 0, 0, 0})
        Me.DotSize_UD.Name = "DotSize_UD"
        Me.DotSize_UD.Size = New System.Drawing.Size(41, 20)
        Me.DotSize_UD.TabIndex = 18
        Me.DotSize_UD.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'BrightErrColor_Lbl
        '
        Me.BrightErrColor_Lbl.AutoSize = True
        Me.BrightErrColor_Lbl.Location = New System.Drawing.Point(14, 108)
        Me.BrightErrColor_Lbl.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BrightErrColor_Lbl.Name = "BrightErrColor_Lbl"
        Me.BrightErrColor_Lbl.Size = New System.Drawing.Size(90, 13)
        Me.BrightErrColor_Lbl.TabIndex = 14
        Me.BrightErrColor_Lbl.Text = "Bright.-error color:"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(14, 79)
        Me.Label21.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(64, 13)
        Me.Label21.TabIndex = 12
        Me.Label21.Text = "Marker size:"
        '
        'BrightnessColor_Lbl
        '
        Me.BrightnessColor_Lbl.AutoSize = True
        Me.BrightnessColor_Lbl.Location = New System.Drawing.Point(14, 50)
        Me.BrightnessColor_Lbl.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BrightnessColor_Lbl.Name = "BrightnessColor_Lbl"
        Me.BrightnessColor_Lbl.Size = New System.Drawing.Size(69, 13)
        Me.BrightnessColor_Lbl.TabIndex = 10
        Me.BrightnessColor_Lbl.Text = "Marker color:"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.MagAvg_TB)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.MagMax_TB)
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Controls.Add(Me.MagMin_TB)
        Me.GroupBox2.Location = New System.Drawing.Point(212, 6)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(134, 102)
        Me.GroupBox2.TabIndex = 12
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Brightness"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(14, 73)
        Me.Label7.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(29, 13)
        Me.Label7.TabIndex = 10
        Me.Label7.Text = "Avg:"
        '
        'MagAvg_TB
        '
        Me.MagAvg_TB.Location = New System.Drawing.Point(49, 70)
        Me.MagAvg_TB.Margin = New System.Windows.Forms.Padding(2)
        Me.MagAvg_TB.Name = "MagAvg_TB"
        Me.MagAvg_TB.ReadOnly = True
        Me.MagAvg_TB.Size = New System.Drawing.Size(67, 20)
        Me.MagAvg_TB.TabIndex = 11
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(14, 49)
        Me.Label8.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(30, 13)
        Me.Label8.TabIndex = 8
        Me.Label8.Text = "Max:"
        '
        'MagMax_TB
        '
        Me.MagMax_TB.Location = New System.Drawing.Point(49, 46)
        Me.MagMax_TB.Margin = New System.Windows.Forms.Padding(2)
        Me.MagMax_TB.Name = "MagMax_TB"
        Me.MagMax_TB.ReadOnly = True
        Me.MagMax_TB.Size = New System.Drawing.Size(67, 20)
        Me.MagMax_TB.TabIndex = 9
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(14, 25)
        Me.Label9.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(27, 13)
        Me.Label9.TabIndex = 6
        Me.Label9.Text = "Min:"
        '
        'MagMin_TB
        '
        Me.MagMin_TB.Location = New System.Drawing.Point(49, 22)
        Me.MagMin_TB.Margin = New System.Windows.Forms.Padding(2)
        Me.MagMin_TB.Name = "MagMin_TB"
        Me.MagMin_TB.ReadOnly = True
        Me.MagMin_TB.Size = New System.Drawing.Size(67, 20)
        Me.MagMin_TB.TabIndex = 7
        '
        'OK_Btn
        '
        Me.OK_Btn.Location = New System.Drawing.Point(36, 213)
        Me.OK_Btn.Margin = New System.Windows.Forms.Padding(2)
        Me.OK_Btn.Name = "OK_Btn"
        Me.OK_Btn.Size = New System.Drawing.Size(72, 24)
        Me.OK_Btn.TabIndex = 16
        Me.OK_Btn.Text = "OK"
        Me.OK_Btn.UseVisualStyleBackColor = True
        '
        'InfoFields_TP
        '
        Me.InfoFields_TP.Controls.Add(Me.GroupBox3)
        Me.InfoFields_TP.Controls.Add(Me.GroupBox2)
        Me.InfoFields_TP.Controls.Add(Me.GroupBox1)
        Me.InfoFields_TP.Location = New System.Drawing.Point(4, 22)
        Me.InfoFields_TP.Name = "InfoFields_TP"
        Me.InfoFields_TP.Padding = New System.Windows.Forms.Padding(3)
        Me.InfoFields_TP.Size = New System.Drawing.Size(352, 174)
        Me.InfoFields_TP.TabIndex = 1
        Me.InfoFields_TP.Text = "Target star information"
        Me.InfoFields_TP.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.TimeSpan_TB)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.TimeMax_TB)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.TimeMin_TB)
        Me.GroupBox1.Location = New System.Drawing.Point(6, 6)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(162, 102)
        Me.GroupBox1.TabIndex = 9
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Time"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(14, 73)
        Me.Label6.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(35, 13)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "Span:"
        '
        'TimeSpan_TB
        '
        Me.TimeSpan_TB.Location = New System.Drawing.Point(49, 70)
        Me.TimeSpan_TB.Margin = New System.Windows.Forms.Padding(2)
        Me.TimeSpan_TB.Name = "TimeSpan_TB"
        Me.TimeSpan_TB.ReadOnly = True
        Me.TimeSpan_TB.Size = New System.Drawing.Size(94, 20)
        Me.TimeSpan_TB.TabIndex = 11
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(14, 49)
        Me.Label5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(30, 13)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Max:"
        '
        'TimeMax_TB
        '
        Me.TimeMax_TB.Location = New System.Drawing.Point(49, 46)
        Me.TimeMax_TB.Margin = New System.Windows.Forms.Padding(2)
        Me.TimeMax_TB.Name = "TimeMax_TB"
        Me.TimeMax_TB.ReadOnly = True
        Me.TimeMax_TB.Size = New System.Drawing.Size(94, 20)
        Me.TimeMax_TB.TabIndex = 9
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(14, 25)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(27, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Min:"
        '
        'TimeMin_TB
        '
        Me.TimeMin_TB.Location = New System.Drawing.Point(49, 22)
        Me.TimeMin_TB.Margin = New System.Windows.Forms.Padding(2)
        Me.TimeMin_TB.Name = "TimeMin_TB"
        Me.TimeMin_TB.ReadOnly = True
        Me.TimeMin_TB.Size = New System.Drawing.Size(94, 20)
        Me.TimeMin_TB.TabIndex = 7
        '
        'Close_Btn
        '
        Me.Close_Btn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close_Btn.Location = New System.Drawing.Point(258, 213)
        Me.Close_Btn.Margin = New System.Windows.Forms.Padding(2)
        Me.Close_Btn.Name = "Close_Btn"
        Me.Close_Btn.Size = New System.Drawing.Size(72, 24)
        Me.Close_Btn.TabIndex = 14
        Me.Close_Btn.Text = "Cancel"
        Me.Close_Btn.UseVisualStyleBackColor = True
        '
        'ObsSetProperties_TP
        '
        Me.ObsSetProperties_TP.Controls.Add(Me.EditFields_TP)
        Me.ObsSetProperties_TP.Controls.Add(Me.InfoFields_TP)
        Me.ObsSetProperties_TP.Location = New System.Drawing.Point(4, 3)
        Me.ObsSetProperties_TP.Name = "ObsSetProperties_TP"
        Me.ObsSetProperties_TP.SelectedIndex = 0
        Me.ObsSetProperties_TP.Size = New System.Drawing.Size(360, 200)
        Me.ObsSetProperties_TP.TabIndex = 15
        '
        'Apply_Btn
        '
        Me.Apply_Btn.Location = New System.Drawing.Point(147, 213)
        Me.Apply_Btn.Margin = New System.Windows.Forms.Padding(2)
        Me.Apply_Btn.Name = "Apply_Btn"
        Me.Apply_Btn.Size = New System.Drawing.Size(72, 24)
        Me.Apply_Btn.TabIndex = 17
        Me.Apply_Btn.Text = "Apply"
        Me.Apply_Btn.UseVisualStyleBackColor = True
        '
        'TotalObs_TB
        '
        Me.TotalObs_TB.Location = New System.Drawing.Point(84, 20)
        Me.TotalObs_TB.Name = "TotalObs_TB"
        Me.TotalObs_TB.ReadOnly = True
        Me.TotalObs_TB.Size = New System.Drawing.Size(59, 20)
        Me.TotalObs_TB.TabIndex = 16
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(13, 23)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(54, 13)
        Me.Label13.TabIndex = 15
        Me.Label13.Text = "Total obs:"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label13)
        Me.GroupBox3.Controls.Add(Me.TotalObs_TB)
        Me.GroupBox3.Location = New System.Drawing.Point(6, 114)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(340, 52)
        Me.GroupBox3.TabIndex = 32
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Target star observations"
        '
        'ObsSetPropertiesForm
        '
        Me.AcceptButton = Me.OK_Btn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Close_Btn
        Me.ClientSize = New System.Drawing.Size(366, 247)
        Me.Controls.Add(Me.OK_Btn)
        Me.Controls.Add(Me.Close_Btn)
        Me.Controls.Add(Me.ObsSetProperties_TP)
        Me.Controls.Add(Me.Apply_Btn)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ObsSetPropertiesForm"
        Me.Text = "ObsSetPropertiesForm"
        Me.EditFields_TP.ResumeLayout(False)
        Me.EditFields_GB.ResumeLayout(False)
        Me.EditFields_GB.PerformLayout()
        CType(Me.DotSize_UD, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.InfoFields_TP.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ObsSetProperties_TP.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents EditFields_TP As TabPage
    Friend WithEvents EditFields_GB As GroupBox
    Friend WithEvents StarName_TB As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents DotSize_UD As NumericUpDown
    Friend WithEvents BrightErrColor_Lbl As Label
    Friend WithEvents Label21 As Label
    Friend WithEvents BrightnessColor_Lbl As Label
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents Label7 As Label
    Friend WithEvents MagAvg_TB As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents MagMax_TB As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents MagMin_TB As TextBox
    Friend WithEvents OK_Btn As Button
    Friend WithEvents InfoFields_TP As TabPage
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Label6 As Label
    Friend WithEvents TimeSpan_TB As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents TimeMax_TB As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents TimeMin_TB As TextBox
    Friend WithEvents Close_Btn As Button
    Friend WithEvents ObsSetProperties_TP As TabControl
    Friend WithEvents Apply_Btn As Button
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents Label13 As Label
    Friend WithEvents TotalObs_TB As TextBox
End Class
