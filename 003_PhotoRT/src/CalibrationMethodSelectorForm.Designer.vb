<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CalibrationMethodSelectorForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CalibrationMethodSelectorForm))
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.CustomCalibration_CB = New System.Windows.Forms.ComboBox()
        Me.CustomCalibration_RB = New System.Windows.Forms.RadioButton()
        Me.AdvancedCalibration_RB = New System.Windows.Forms.RadioButton()
        Me.StandardCalibration_RB = New System.Windows.Forms.RadioButton()
        Me.PhotometrySettingsSave_Lbl = New System.Windows.Forms.Label()
        Me.GroupBox5.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.Label10)
        Me.GroupBox5.Controls.Add(Me.Label9)
        Me.GroupBox5.Controls.Add(Me.CustomCalibration_CB)
        Me.GroupBox5.Controls.Add(Me.CustomCalibration_RB)
        Me.GroupBox5.Controls.Add(Me.AdvancedCalibration_RB)
        Me.GroupBox5.Controls.Add(Me.StandardCalibration_RB)
        Me.GroupBox5.Location = New System.Drawing.Point(9, 8)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(440, 96)
        Me.GroupBox5.TabIndex = 61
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
        'PhotometrySettingsSave_Lbl
        '
        Me.PhotometrySettingsSave_Lbl.AutoSize = True
        Me.PhotometrySettingsSave_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PhotometrySettingsSave_Lbl.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.PhotometrySettingsSave_Lbl.Location = New System.Drawing.Point(7, 116)
        Me.PhotometrySettingsSave_Lbl.Name = "PhotometrySettingsSave_Lbl"
        Me.PhotometrySettingsSave_Lbl.Size = New System.Drawing.Size(343, 12)
        Me.PhotometrySettingsSave_Lbl.TabIndex = 69
        Me.PhotometrySettingsSave_Lbl.Text = "Your selection is automatically saved to the current Settings file (PhoransoSetti" &
    "ngs)"
        '
        'CalibrationMethodSelectorForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(460, 133)
        Me.Controls.Add(Me.PhotometrySettingsSave_Lbl)
        Me.Controls.Add(Me.GroupBox5)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CalibrationMethodSelectorForm"
        Me.Text = "Select Calibration method"
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents CustomCalibration_CB As System.Windows.Forms.ComboBox
    Friend WithEvents CustomCalibration_RB As System.Windows.Forms.RadioButton
    Friend WithEvents AdvancedCalibration_RB As System.Windows.Forms.RadioButton
    Friend WithEvents StandardCalibration_RB As System.Windows.Forms.RadioButton
    Friend WithEvents PhotometrySettingsSave_Lbl As Label
End Class
