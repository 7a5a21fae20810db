<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class EphemerisCalculatorForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EphemerisCalculatorForm))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.EraseUsedStarNames_Btn = New System.Windows.Forms.Button()
        Me.UsedStarNames_CB = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.StarName_TB = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.E2_TB = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.EndTime_DTP = New System.Windows.Forms.DateTimePicker()
        Me.StartTime_DTP = New System.Windows.Forms.DateTimePicker()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.DGV = New System.Windows.Forms.DataGridView()
        Me.EndDate_DTP = New System.Windows.Forms.DateTimePicker()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.E_TB = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.StartDate_DTP = New System.Windows.Forms.DateTimePicker()
        Me.Epoch_TB = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Close_Btn = New System.Windows.Forms.Button()
        Me.Export_Btn = New System.Windows.Forms.Button()
        Me.Calc_Btn = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.EraseUsedStarNames_Btn)
        Me.GroupBox1.Controls.Add(Me.UsedStarNames_CB)
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Controls.Add(Me.StarName_TB)
        Me.GroupBox1.Controls.Add(Me.Label11)
        Me.GroupBox1.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(361, 95)
        Me.GroupBox1.TabIndex = 20
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Object name"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(152, 48)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(35, 13)
        Me.Label9.TabIndex = 9
        Me.Label9.Text = "- OR -"
        '
        'EraseUsedStarNames_Btn
        '
        Me.EraseUsedStarNames_Btn.Location = New System.Drawing.Point(269, 21)
        Me.EraseUsedStarNames_Btn.Name = "EraseUsedStarNames_Btn"
        Me.EraseUsedStarNames_Btn.Size = New System.Drawing.Size(82, 23)
        Me.EraseUsedStarNames_Btn.TabIndex = 7
        Me.EraseUsedStarNames_Btn.Text = "Clear"
        Me.EraseUsedStarNames_Btn.UseVisualStyleBackColor = True
        '
        'UsedStarNames_CB
        '
        Me.UsedStarNames_CB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.UsedStarNames_CB.FormattingEnabled = True
        Me.UsedStarNames_CB.Location = New System.Drawing.Point(104, 23)
        Me.UsedStarNames_CB.Name = "UsedStarNames_CB"
        Me.UsedStarNames_CB.Size = New System.Drawing.Size(152, 21)
        Me.UsedStarNames_CB.TabIndex = 8
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(6, 26)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(69, 13)
        Me.Label10.TabIndex = 7
        Me.Label10.Text = "Used names:"
        '
        'StarName_TB
        '
        Me.StarName_TB.Location = New System.Drawing.Point(104, 65)
        Me.StarName_TB.Name = "StarName_TB"
        Me.StarName_TB.Size = New System.Drawing.Size(150, 20)
        Me.StarName_TB.TabIndex = 1
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(6, 68)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(70, 13)
        Me.Label11.TabIndex = 0
        Me.Label11.Text = "Object name:"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(7, 121)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(54, 12)
        Me.Label12.TabIndex = 37
        Me.Label12.Text = "(geocentric)"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(341, 135)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(19, 13)
        Me.Label7.TabIndex = 36
        Me.Label7.Text = "(d)"
        '
        'E2_TB
        '
        Me.E2_TB.Location = New System.Drawing.Point(238, 132)
        Me.E2_TB.Name = "E2_TB"
        Me.E2_TB.Size = New System.Drawing.Size(100, 20)
        Me.E2_TB.TabIndex = 35
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(187, 135)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(49, 13)
        Me.Label8.TabIndex = 34
        Me.Label8.Text = "+ E^2   x"
        '
        'EndTime_DTP
        '
        Me.EndTime_DTP.Format = System.Windows.Forms.DateTimePickerFormat.Time
        Me.EndTime_DTP.Location = New System.Drawing.Point(207, 191)
        Me.EndTime_DTP.Name = "EndTime_DTP"
        Me.EndTime_DTP.ShowUpDown = True
        Me.EndTime_DTP.Size = New System.Drawing.Size(87, 20)
        Me.EndTime_DTP.TabIndex = 33
        '
        'StartTime_DTP
        '
        Me.StartTime_DTP.Format = System.Windows.Forms.DateTimePickerFormat.Time
        Me.StartTime_DTP.Location = New System.Drawing.Point(207, 167)
        Me.StartTime_DTP.Name = "StartTime_DTP"
        Me.StartTime_DTP.ShowUpDown = True
        Me.StartTime_DTP.Size = New System.Drawing.Size(87, 20)
        Me.StartTime_DTP.TabIndex = 32
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(108, 223)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(133, 13)
        Me.Label6.TabIndex = 31
        Me.Label6.Text = "Ephemeris dates and times"
        '
        'DGV
        '
        Me.DGV.BackgroundColor = System.Drawing.SystemColors.Control
        Me.DGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV.Location = New System.Drawing.Point(7, 240)
        Me.DGV.Name = "DGV"
        Me.DGV.RowHeadersWidth = 62
        Me.DGV.Size = New System.Drawing.Size(354, 242)
        Me.DGV.TabIndex = 30
        '
        'EndDate_DTP
        '
        Me.EndDate_DTP.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.EndDate_DTP.Location = New System.Drawing.Point(107, 192)
        Me.EndDate_DTP.Name = "EndDate_DTP"
        Me.EndDate_DTP.Size = New System.Drawing.Size(93, 20)
        Me.EndDate_DTP.TabIndex = 29
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(3, 198)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(96, 13)
        Me.Label5.TabIndex = 28
        Me.Label5.Text = "End date and time:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(3, 173)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(99, 13)
        Me.Label4.TabIndex = 27
        Me.Label4.Text = "Start date and time:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(341, 109)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(19, 13)
        Me.Label3.TabIndex = 26
        Me.Label3.Text = "(d)"
        '
        'E_TB
        '
        Me.E_TB.Location = New System.Drawing.Point(238, 106)
        Me.E_TB.Name = "E_TB"
        Me.E_TB.Size = New System.Drawing.Size(100, 20)
        Me.E_TB.TabIndex = 25
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(198, 109)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(37, 13)
        Me.Label2.TabIndex = 24
        Me.Label2.Text = "+ E   x"
        '
        'StartDate_DTP
        '
        Me.StartDate_DTP.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.StartDate_DTP.Location = New System.Drawing.Point(107, 167)
        Me.StartDate_DTP.Name = "StartDate_DTP"
        Me.StartDate_DTP.Size = New System.Drawing.Size(93, 20)
        Me.StartDate_DTP.TabIndex = 23
        '
        'Epoch_TB
        '
        Me.Epoch_TB.Location = New System.Drawing.Point(67, 106)
        Me.Epoch_TB.Name = "Epoch_TB"
        Me.Epoch_TB.Size = New System.Drawing.Size(125, 20)
        Me.Epoch_TB.TabIndex = 22
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(4, 109)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(63, 13)
        Me.Label1.TabIndex = 21
        Me.Label1.Text = "Epoch (JD):"
        '
        'Close_Btn
        '
        Me.Close_Btn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close_Btn.Location = New System.Drawing.Point(268, 491)
        Me.Close_Btn.Name = "Close_Btn"
        Me.Close_Btn.Size = New System.Drawing.Size(89, 23)
        Me.Close_Btn.TabIndex = 40
        Me.Close_Btn.Text = "Close"
        Me.Close_Btn.UseVisualStyleBackColor = True
        '
        'Export_Btn
        '
        Me.Export_Btn.Location = New System.Drawing.Point(135, 491)
        Me.Export_Btn.Name = "Export_Btn"
        Me.Export_Btn.Size = New System.Drawing.Size(89, 23)
        Me.Export_Btn.TabIndex = 39
        Me.Export_Btn.Text = "Export to file..."
        Me.Export_Btn.UseVisualStyleBackColor = True
        '
        'Calc_Btn
        '
        Me.Calc_Btn.Location = New System.Drawing.Point(9, 491)
        Me.Calc_Btn.Name = "Calc_Btn"
        Me.Calc_Btn.Size = New System.Drawing.Size(89, 23)
        Me.Calc_Btn.TabIndex = 38
        Me.Calc_Btn.Text = "Calculate"
        Me.Calc_Btn.UseVisualStyleBackColor = True
        '
        'EphemerisCalculatorForm
        '
        Me.AcceptButton = Me.Calc_Btn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Close_Btn
        Me.ClientSize = New System.Drawing.Size(368, 520)
        Me.Controls.Add(Me.Close_Btn)
        Me.Controls.Add(Me.Export_Btn)
        Me.Controls.Add(Me.Calc_Btn)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.E2_TB)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.EndTime_DTP)
        Me.Controls.Add(Me.StartTime_DTP)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.DGV)
        Me.Controls.Add(Me.EndDate_DTP)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.E_TB)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.StartDate_DTP)
        Me.Controls.Add(Me.Epoch_TB)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "EphemerisCalculatorForm"
        Me.Text = "Ephemeris calculator"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Label9 As Label
    Friend WithEvents EraseUsedStarNames_Btn As Button
    Friend WithEvents UsedStarNames_CB As ComboBox
    Friend WithEvents Label10 As Label
    Friend WithEvents StarName_TB As TextBox
    Friend WithEvents Label11 As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents E2_TB As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents EndTime_DTP As DateTimePicker
    Friend WithEvents StartTime_DTP As DateTimePicker
    Friend WithEvents Label6 As Label
    Friend WithEvents DGV As DataGridView
    Friend WithEvents EndDate_DTP As DateTimePicker
    Friend WithEvents Label5 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents E_TB As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents StartDate_DTP As DateTimePicker
    Friend WithEvents Epoch_TB As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Close_Btn As Button
    Friend WithEvents Export_Btn As Button
    Friend WithEvents Calc_Btn As Button
End Class
