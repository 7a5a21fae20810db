<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class StarLimitSuggestionForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(StarLimitSuggestionForm))
        Me.UseSuggestion_Btn = New System.Windows.Forms.Button()
        Me.Suggestion_Lbl = New System.Windows.Forms.Label()
        Me.Cancel_Btn = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'UseSuggestion_Btn
        '
        Me.UseSuggestion_Btn.Location = New System.Drawing.Point(78, 45)
        Me.UseSuggestion_Btn.Name = "UseSuggestion_Btn"
        Me.UseSuggestion_Btn.Size = New System.Drawing.Size(100, 24)
        Me.UseSuggestion_Btn.TabIndex = 0
        Me.UseSuggestion_Btn.Text = "Use suggestion"
        Me.UseSuggestion_Btn.UseVisualStyleBackColor = True
        '
        'Suggestion_Lbl
        '
        Me.Suggestion_Lbl.AutoSize = True
        Me.Suggestion_Lbl.Location = New System.Drawing.Point(12, 18)
        Me.Suggestion_Lbl.Name = "Suggestion_Lbl"
        Me.Suggestion_Lbl.Size = New System.Drawing.Size(323, 13)
        Me.Suggestion_Lbl.TabIndex = 1
        Me.Suggestion_Lbl.Text = "Phoranso suggests to use xxx stars based on your PC configuration"
        '
        'Cancel_Btn
        '
        Me.Cancel_Btn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Btn.Location = New System.Drawing.Point(188, 45)
        Me.Cancel_Btn.Name = "Cancel_Btn"
        Me.Cancel_Btn.Size = New System.Drawing.Size(89, 24)
        Me.Cancel_Btn.TabIndex = 2
        Me.Cancel_Btn.Text = "Cancel"
        Me.Cancel_Btn.UseVisualStyleBackColor = True
        '
        'StarLimitSuggestionForm
        '
        Me.AcceptButton = Me.UseSuggestion_Btn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Btn
        Me.ClientSize = New System.Drawing.Size(382, 81)
        Me.Controls.Add(Me.Cancel_Btn)
        Me.Controls.Add(Me.Suggestion_Lbl)
        Me.Controls.Add(Me.UseSuggestion_Btn)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "StarLimitSuggestionForm"
        Me.Text = "Star limit suggestion"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents UseSuggestion_Btn As Button
    Friend WithEvents Suggestion_Lbl As Label
    Friend WithEvents Cancel_Btn As Button
End Class
