<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ImageCalibrationSettingsForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ImageCalibrationSettingsForm))
        Me.Label41 = New System.Windows.Forms.Label()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.Settings_ExposureTolerance_TB = New System.Windows.Forms.TextBox()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.Settings_TemperatureTolerance_TB = New System.Windows.Forms.TextBox()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.SettingsSave_Lbl = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label41
        '
        Me.Label41.AutoSize = True
        Me.Label41.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label41.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label41.Location = New System.Drawing.Point(22, 69)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(326, 12)
        Me.Label41.TabIndex = 66
        Me.Label41.Text = "(Enter -1 to accept any exposure difference. Ignored when scaling dark frames)"
        '
        'Label42
        '
        Me.Label42.AutoSize = True
        Me.Label42.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label42.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label42.Location = New System.Drawing.Point(408, 54)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(24, 13)
        Me.Label42.TabIndex = 65
        Me.Label42.Text = "sec"
        '
        'Settings_ExposureTolerance_TB
        '
        Me.Settings_ExposureTolerance_TB.Location = New System.Drawing.Point(360, 51)
        Me.Settings_ExposureTolerance_TB.Name = "Settings_ExposureTolerance_TB"
        Me.Settings_ExposureTolerance_TB.Size = New System.Drawing.Size(40, 20)
        Me.Settings_ExposureTolerance_TB.TabIndex = 63
        Me.Settings_ExposureTolerance_TB.Text = "2"
        '
        'Label43
        '
        Me.Label43.AutoSize = True
        Me.Label43.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label43.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label43.Location = New System.Drawing.Point(21, 54)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(319, 13)
        Me.Label43.TabIndex = 64
        Me.Label43.Text = "Max Exposure duration difference to consider images as matching:"
        '
        'Label40
        '
        Me.Label40.AutoSize = True
        Me.Label40.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label40.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label40.Location = New System.Drawing.Point(22, 34)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(195, 12)
        Me.Label40.TabIndex = 62
        Me.Label40.Text = "(Enter -1 to accept any temperature difference)"
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label39.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label39.Location = New System.Drawing.Point(408, 19)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(11, 13)
        Me.Label39.TabIndex = 61
        Me.Label39.Text = "°"
        '
        'Settings_TemperatureTolerance_TB
        '
        Me.Settings_TemperatureTolerance_TB.Location = New System.Drawing.Point(360, 16)
        Me.Settings_TemperatureTolerance_TB.Name = "Settings_TemperatureTolerance_TB"
        Me.Settings_TemperatureTolerance_TB.Size = New System.Drawing.Size(40, 20)
        Me.Settings_TemperatureTolerance_TB.TabIndex = 20
        Me.Settings_TemperatureTolerance_TB.Text = "1.5"
        '
        'Label38
        '
        Me.Label38.AutoSize = True
        Me.Label38.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label38.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label38.Location = New System.Drawing.Point(21, 19)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(294, 13)
        Me.Label38.TabIndex = 60
        Me.Label38.Text = "Max Temperature difference to consider images as matching:"
        '
        'SettingsSave_Lbl
        '
        Me.SettingsSave_Lbl.AutoSize = True
        Me.SettingsSave_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SettingsSave_Lbl.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.SettingsSave_Lbl.Location = New System.Drawing.Point(21, 104)
        Me.SettingsSave_Lbl.Name = "SettingsSave_Lbl"
        Me.SettingsSave_Lbl.Size = New System.Drawing.Size(326, 12)
        Me.SettingsSave_Lbl.TabIndex = 67
        Me.SettingsSave_Lbl.Text = "Settings are automatically saved to the current Settings file (PhoransoSettings)"
        '
        'ImageCalibrationSettingsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(445, 136)
        Me.Controls.Add(Me.SettingsSave_Lbl)
        Me.Controls.Add(Me.Label41)
        Me.Controls.Add(Me.Label42)
        Me.Controls.Add(Me.Label38)
        Me.Controls.Add(Me.Settings_ExposureTolerance_TB)
        Me.Controls.Add(Me.Settings_TemperatureTolerance_TB)
        Me.Controls.Add(Me.Label43)
        Me.Controls.Add(Me.Label39)
        Me.Controls.Add(Me.Label40)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ImageCalibrationSettingsForm"
        Me.Text = "Image processing settings"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label41 As Label
    Friend WithEvents Label42 As Label
    Friend WithEvents Settings_ExposureTolerance_TB As TextBox
    Friend WithEvents Label43 As Label
    Friend WithEvents Label40 As Label
    Friend WithEvents Label39 As Label
    Friend WithEvents Settings_TemperatureTolerance_TB As TextBox
    Friend WithEvents Label38 As Label
    Friend WithEvents SettingsSave_Lbl As Label
End Class
