<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class AUIDprogressForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AUIDprogressForm))
        Me.Abort_Btn = New System.Windows.Forms.Button()
        Me.Status_Lbl = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Abort_Btn
        '
        Me.Abort_Btn.Location = New System.Drawing.Point(112, 68)
        Me.Abort_Btn.Name = "Abort_Btn"
        Me.Abort_Btn.Size = New System.Drawing.Size(75, 23)
        Me.Abort_Btn.TabIndex = 0
        Me.Abort_Btn.Text = "Abort"
        Me.Abort_Btn.UseVisualStyleBackColor = True
        '
        'Status_Lbl
        '
        Me.Status_Lbl.AutoSize = True
        Me.Status_Lbl.Location = New System.Drawing.Point(23, 25)
        Me.Status_Lbl.Name = "Status_Lbl"
        Me.Status_Lbl.Size = New System.Drawing.Size(39, 13)
        Me.Status_Lbl.TabIndex = 1
        Me.Status_Lbl.Text = "Label1"
        '
        'AUIDprogressForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(293, 116)
        Me.Controls.Add(Me.Status_Lbl)
        Me.Controls.Add(Me.Abort_Btn)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AUIDprogressForm"
        Me.Text = "Update AUIDs progress"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Abort_Btn As Button
    Friend WithEvents Status_Lbl As Label
End Class
