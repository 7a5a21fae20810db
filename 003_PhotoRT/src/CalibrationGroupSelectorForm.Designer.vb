<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class CalibrationGroupSelectorForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CalibrationGroupSelectorForm))
        Me.Open_Btn = New System.Windows.Forms.Button()
        Me.CalibrationGroups_LB = New System.Windows.Forms.ListBox()
        Me.Delete_Btn = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Open_Btn
        '
        Me.Open_Btn.Location = New System.Drawing.Point(34, 168)
        Me.Open_Btn.Name = "Open_Btn"
        Me.Open_Btn.Size = New System.Drawing.Size(75, 23)
        Me.Open_Btn.TabIndex = 0
        Me.Open_Btn.Text = "Open"
        Me.Open_Btn.UseVisualStyleBackColor = True
        '
        'CalibrationGroups_LB
        '
        Me.CalibrationGroups_LB.FormattingEnabled = True
        Me.CalibrationGroups_LB.HorizontalScrollbar = True
        Me.CalibrationGroups_LB.Location = New System.Drawing.Point(2, 2)
        Me.CalibrationGroups_LB.Name = "CalibrationGroups_LB"
        Me.CalibrationGroups_LB.Size = New System.Drawing.Size(259, 160)
        Me.CalibrationGroups_LB.TabIndex = 1
        '
        'Delete_Btn
        '
        Me.Delete_Btn.Location = New System.Drawing.Point(149, 168)
        Me.Delete_Btn.Name = "Delete_Btn"
        Me.Delete_Btn.Size = New System.Drawing.Size(75, 23)
        Me.Delete_Btn.TabIndex = 2
        Me.Delete_Btn.Text = "Delete"
        Me.Delete_Btn.UseVisualStyleBackColor = True
        '
        'CalibrationGroupSelectorForm
        '
        Me.AcceptButton = Me.Open_Btn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(263, 195)
        Me.Controls.Add(Me.Delete_Btn)
        Me.Controls.Add(Me.CalibrationGroups_LB)
        Me.Controls.Add(Me.Open_Btn)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CalibrationGroupSelectorForm"
        Me.Text = "Load Calibration group"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Open_Btn As Button
    Friend WithEvents CalibrationGroups_LB As ListBox
    Friend WithEvents Delete_Btn As Button
End Class
