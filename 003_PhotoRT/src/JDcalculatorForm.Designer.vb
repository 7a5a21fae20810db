<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class JDcalculatorForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(JDcalculatorForm))
        Me.Sec2_Lbl = New System.Windows.Forms.Label()
        Me.Min2_Lbl = New System.Windows.Forms.Label()
        Me.Hour2_Lbl = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Sec_TB = New System.Windows.Forms.TextBox()
        Me.Min_TB = New System.Windows.Forms.TextBox()
        Me.Hour_TB = New System.Windows.Forms.TextBox()
        Me.Day_TB = New System.Windows.Forms.TextBox()
        Me.Month_TB = New System.Windows.Forms.TextBox()
        Me.UseDayFraction_CB = New System.Windows.Forms.CheckBox()
        Me.TimeNow_Btn = New System.Windows.Forms.Button()
        Me.JD_TB = New System.Windows.Forms.TextBox()
        Me.JD_GB = New System.Windows.Forms.GroupBox()
        Me.Sec_Lbl = New System.Windows.Forms.Label()
        Me.Min_Lbl = New System.Windows.Forms.Label()
        Me.Hour_Lbl = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Year = New System.Windows.Forms.Label()
        Me.Year_TB = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.FromJD_Btn = New System.Windows.Forms.Button()
        Me.ToJD_Btn = New System.Windows.Forms.Button()
        Me.JD_GB.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Sec2_Lbl
        '
        Me.Sec2_Lbl.AutoSize = True
        Me.Sec2_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Sec2_Lbl.Location = New System.Drawing.Point(279, 61)
        Me.Sec2_Lbl.Name = "Sec2_Lbl"
        Me.Sec2_Lbl.Size = New System.Drawing.Size(35, 12)
        Me.Sec2_Lbl.TabIndex = 18
        Me.Sec2_Lbl.Text = "(Ss.ss)"
        '
        'Min2_Lbl
        '
        Me.Min2_Lbl.AutoSize = True
        Me.Min2_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Min2_Lbl.Location = New System.Drawing.Point(238, 61)
        Me.Min2_Lbl.Name = "Min2_Lbl"
        Me.Min2_Lbl.Size = New System.Drawing.Size(27, 12)
        Me.Min2_Lbl.TabIndex = 17
        Me.Min2_Lbl.Text = "(mm)"
        '
        'Hour2_Lbl
        '
        Me.Hour2_Lbl.AutoSize = True
        Me.Hour2_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Hour2_Lbl.Location = New System.Drawing.Point(202, 61)
        Me.Hour2_Lbl.Name = "Hour2_Lbl"
        Me.Hour2_Lbl.Size = New System.Drawing.Size(21, 12)
        Me.Hour2_Lbl.TabIndex = 16
        Me.Hour2_Lbl.Text = "(hh)"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(114, 61)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(70, 12)
        Me.Label9.TabIndex = 15
        Me.Label9.Text = "(DD) or (DD.dd)"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(80, 61)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(29, 12)
        Me.Label10.TabIndex = 14
        Me.Label10.Text = "(MM)"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(24, 61)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(31, 12)
        Me.Label11.TabIndex = 13
        Me.Label11.Text = "(YYYY)"
        '
        'Sec_TB
        '
        Me.Sec_TB.Location = New System.Drawing.Point(274, 40)
        Me.Sec_TB.Name = "Sec_TB"
        Me.Sec_TB.Size = New System.Drawing.Size(45, 20)
        Me.Sec_TB.TabIndex = 12
        '
        'Min_TB
        '
        Me.Min_TB.Location = New System.Drawing.Point(237, 40)
        Me.Min_TB.Name = "Min_TB"
        Me.Min_TB.Size = New System.Drawing.Size(29, 20)
        Me.Min_TB.TabIndex = 11
        '
        'Hour_TB
        '
        Me.Hour_TB.Location = New System.Drawing.Point(197, 40)
        Me.Hour_TB.Name = "Hour_TB"
        Me.Hour_TB.Size = New System.Drawing.Size(29, 20)
        Me.Hour_TB.TabIndex = 10
        '
        'Day_TB
        '
        Me.Day_TB.Location = New System.Drawing.Point(127, 40)
        Me.Day_TB.Name = "Day_TB"
        Me.Day_TB.Size = New System.Drawing.Size(46, 20)
        Me.Day_TB.TabIndex = 9
        '
        'Month_TB
        '
        Me.Month_TB.Location = New System.Drawing.Point(80, 40)
        Me.Month_TB.Name = "Month_TB"
        Me.Month_TB.Size = New System.Drawing.Size(29, 20)
        Me.Month_TB.TabIndex = 8
        '
        'UseDayFraction_CB
        '
        Me.UseDayFraction_CB.AutoSize = True
        Me.UseDayFraction_CB.ForeColor = System.Drawing.SystemColors.ControlText
        Me.UseDayFraction_CB.Location = New System.Drawing.Point(206, 108)
        Me.UseDayFraction_CB.Name = "UseDayFraction_CB"
        Me.UseDayFraction_CB.Size = New System.Drawing.Size(133, 17)
        Me.UseDayFraction_CB.TabIndex = 12
        Me.UseDayFraction_CB.Text = "use day fraction format"
        Me.UseDayFraction_CB.UseVisualStyleBackColor = True
        '
        'TimeNow_Btn
        '
        Me.TimeNow_Btn.Location = New System.Drawing.Point(224, 143)
        Me.TimeNow_Btn.Name = "TimeNow_Btn"
        Me.TimeNow_Btn.Size = New System.Drawing.Size(97, 23)
        Me.TimeNow_Btn.TabIndex = 11
        Me.TimeNow_Btn.Text = "Time Now (UT)"
        Me.TimeNow_Btn.UseVisualStyleBackColor = True
        '
        'JD_TB
        '
        Me.JD_TB.Location = New System.Drawing.Point(82, 22)
        Me.JD_TB.Name = "JD_TB"
        Me.JD_TB.Size = New System.Drawing.Size(144, 20)
        Me.JD_TB.TabIndex = 19
        '
        'JD_GB
        '
        Me.JD_GB.Controls.Add(Me.JD_TB)
        Me.JD_GB.Location = New System.Drawing.Point(9, 182)
        Me.JD_GB.Name = "JD_GB"
        Me.JD_GB.Size = New System.Drawing.Size(330, 58)
        Me.JD_GB.TabIndex = 10
        Me.JD_GB.TabStop = False
        Me.JD_GB.Text = "Geocentric Julian date"
        '
        'Sec_Lbl
        '
        Me.Sec_Lbl.AutoSize = True
        Me.Sec_Lbl.Location = New System.Drawing.Point(286, 24)
        Me.Sec_Lbl.Name = "Sec_Lbl"
        Me.Sec_Lbl.Size = New System.Drawing.Size(26, 13)
        Me.Sec_Lbl.TabIndex = 7
        Me.Sec_Lbl.Text = "Sec"
        '
        'Min_Lbl
        '
        Me.Min_Lbl.AutoSize = True
        Me.Min_Lbl.Location = New System.Drawing.Point(242, 24)
        Me.Min_Lbl.Name = "Min_Lbl"
        Me.Min_Lbl.Size = New System.Drawing.Size(24, 13)
        Me.Min_Lbl.TabIndex = 6
        Me.Min_Lbl.Text = "Min"
        '
        'Hour_Lbl
        '
        Me.Hour_Lbl.AutoSize = True
        Me.Hour_Lbl.Location = New System.Drawing.Point(196, 24)
        Me.Hour_Lbl.Name = "Hour_Lbl"
        Me.Hour_Lbl.Size = New System.Drawing.Size(30, 13)
        Me.Hour_Lbl.TabIndex = 5
        Me.Hour_Lbl.Text = "Hour"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(130, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(26, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Day"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(77, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(37, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Month"
        '
        'Year
        '
        Me.Year.AutoSize = True
        Me.Year.Location = New System.Drawing.Point(25, 24)
        Me.Year.Name = "Year"
        Me.Year.Size = New System.Drawing.Size(29, 13)
        Me.Year.TabIndex = 2
        Me.Year.Text = "Year"
        '
        'Year_TB
        '
        Me.Year_TB.Location = New System.Drawing.Point(19, 40)
        Me.Year_TB.Name = "Year_TB"
        Me.Year_TB.Size = New System.Drawing.Size(47, 20)
        Me.Year_TB.TabIndex = 3
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Sec2_Lbl)
        Me.GroupBox1.Controls.Add(Me.Min2_Lbl)
        Me.GroupBox1.Controls.Add(Me.Hour2_Lbl)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Controls.Add(Me.Label11)
        Me.GroupBox1.Controls.Add(Me.Sec_TB)
        Me.GroupBox1.Controls.Add(Me.Min_TB)
        Me.GroupBox1.Controls.Add(Me.Hour_TB)
        Me.GroupBox1.Controls.Add(Me.Day_TB)
        Me.GroupBox1.Controls.Add(Me.Month_TB)
        Me.GroupBox1.Controls.Add(Me.Sec_Lbl)
        Me.GroupBox1.Controls.Add(Me.Min_Lbl)
        Me.GroupBox1.Controls.Add(Me.Hour_Lbl)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Year_TB)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.Year)
        Me.GroupBox1.Location = New System.Drawing.Point(9, 9)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(330, 96)
        Me.GroupBox1.TabIndex = 9
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Calendar date"
        '
        'FromJD_Btn
        '
        Me.FromJD_Btn.Image = My.Resources.Resources.up_arrow
        Me.FromJD_Btn.Location = New System.Drawing.Point(148, 128)
        Me.FromJD_Btn.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.FromJD_Btn.Name = "FromJD_Btn"
        Me.FromJD_Btn.Size = New System.Drawing.Size(45, 42)
        Me.FromJD_Btn.TabIndex = 15
        Me.FromJD_Btn.UseVisualStyleBackColor = True
        '
        'ToJD_Btn
        '
        Me.ToJD_Btn.Image = My.Resources.Resources.down_arrow
        Me.ToJD_Btn.Location = New System.Drawing.Point(84, 128)
        Me.ToJD_Btn.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.ToJD_Btn.Name = "ToJD_Btn"
        Me.ToJD_Btn.Size = New System.Drawing.Size(45, 42)
        Me.ToJD_Btn.TabIndex = 16
        Me.ToJD_Btn.UseVisualStyleBackColor = True
        '
        'JDcalculatorForm
        '
        Me.AcceptButton = Me.TimeNow_Btn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(351, 251)
        Me.Controls.Add(Me.ToJD_Btn)
        Me.Controls.Add(Me.FromJD_Btn)
        Me.Controls.Add(Me.UseDayFraction_CB)
        Me.Controls.Add(Me.TimeNow_Btn)
        Me.Controls.Add(Me.JD_GB)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "JDcalculatorForm"
        Me.Text = "Julian Day calculator"
        Me.JD_GB.ResumeLayout(False)
        Me.JD_GB.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Sec2_Lbl As System.Windows.Forms.Label
    Friend WithEvents Min2_Lbl As System.Windows.Forms.Label
    Friend WithEvents Hour2_Lbl As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Sec_TB As System.Windows.Forms.TextBox
    Friend WithEvents Min_TB As System.Windows.Forms.TextBox
    Friend WithEvents Hour_TB As System.Windows.Forms.TextBox
    Friend WithEvents Day_TB As System.Windows.Forms.TextBox
    Friend WithEvents Month_TB As System.Windows.Forms.TextBox
    Friend WithEvents UseDayFraction_CB As System.Windows.Forms.CheckBox
    Friend WithEvents TimeNow_Btn As System.Windows.Forms.Button
    Friend WithEvents JD_TB As System.Windows.Forms.TextBox
    Friend WithEvents JD_GB As System.Windows.Forms.GroupBox
    Friend WithEvents Sec_Lbl As System.Windows.Forms.Label
    Friend WithEvents Min_Lbl As System.Windows.Forms.Label
    Friend WithEvents Hour_Lbl As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Year As System.Windows.Forms.Label
    Friend WithEvents Year_TB As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents FromJD_Btn As System.Windows.Forms.Button
    Friend WithEvents ToJD_Btn As System.Windows.Forms.Button
End Class
