<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class IDCardSynchronizeForm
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(IDCardSynchronizeForm))
    Me.Label1 = New System.Windows.Forms.Label()
    Me.Start_Btn = New System.Windows.Forms.Button()
    Me.Label2 = New System.Windows.Forms.Label()
    Me.LocatedAt_Lbl = New System.Windows.Forms.Label()
    Me.Cancel_Btn = New System.Windows.Forms.Button()
    Me.IDCardsLoader_PB = New System.Windows.Forms.ProgressBar()
    Me.SuspendLayout()
    '
    'Label1
    '
    Me.Label1.AutoSize = true
    Me.Label1.Location = New System.Drawing.Point(12, 9)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(375, 13)
    Me.Label1.TabIndex = 0
    Me.Label1.Text = "Click the Start button to update your Variable Star Database. Upon completion"
    '
    'Start_Btn
    '
    Me.Start_Btn.Location = New System.Drawing.Point(51, 81)
    Me.Start_Btn.Name = "Start_Btn"
    Me.Start_Btn.Size = New System.Drawing.Size(75, 23)
    Me.Start_Btn.TabIndex = 1
    Me.Start_Btn.Text = "Start"
    Me.Start_Btn.UseVisualStyleBackColor = true
    '
    'Label2
    '
    Me.Label2.AutoSize = true
    Me.Label2.Location = New System.Drawing.Point(12, 26)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(345, 13)
    Me.Label2.TabIndex = 2
    Me.Label2.Text = "it will contain all ID Cards present in the ID Cards Synchronization folder,"
    '
    'LocatedAt_Lbl
    '
    Me.LocatedAt_Lbl.AutoSize = true
    Me.LocatedAt_Lbl.Location = New System.Drawing.Point(12, 43)
    Me.LocatedAt_Lbl.Name = "LocatedAt_Lbl"
    Me.LocatedAt_Lbl.Size = New System.Drawing.Size(60, 13)
    Me.LocatedAt_Lbl.TabIndex = 3
    Me.LocatedAt_Lbl.Text = "located at: "
    '
    'Cancel_Btn
    '
    Me.Cancel_Btn.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.Cancel_Btn.Location = New System.Drawing.Point(276, 81)
    Me.Cancel_Btn.Name = "Cancel_Btn"
    Me.Cancel_Btn.Size = New System.Drawing.Size(75, 23)
    Me.Cancel_Btn.TabIndex = 4
    Me.Cancel_Btn.Text = "Cancel"
    Me.Cancel_Btn.UseVisualStyleBackColor = true
    '
    'IDCardsLoader_PB
    '
    Me.IDCardsLoader_PB.Location = New System.Drawing.Point(51, 65)
    Me.IDCardsLoader_PB.Name = "IDCardsLoader_PB"
    Me.IDCardsLoader_PB.Size = New System.Drawing.Size(300, 10)
    Me.IDCardsLoader_PB.Style = System.Windows.Forms.ProgressBarStyle.Continuous
    Me.IDCardsLoader_PB.TabIndex = 15
    Me.IDCardsLoader_PB.Visible = false
    '
    'IDCardSynchronizeForm
    '
    Me.AcceptButton = Me.Start_Btn
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.CancelButton = Me.Cancel_Btn
    Me.ClientSize = New System.Drawing.Size(420, 113)
    Me.Controls.Add(Me.IDCardsLoader_PB)
    Me.Controls.Add(Me.Cancel_Btn)
    Me.Controls.Add(Me.LocatedAt_Lbl)
    Me.Controls.Add(Me.Label2)
    Me.Controls.Add(Me.Start_Btn)
    Me.Controls.Add(Me.Label1)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
    Me.MaximizeBox = false
    Me.MinimizeBox = false
    Me.Name = "IDCardSynchronizeForm"
    Me.Text = "Synchronize ID Cards"
    Me.ResumeLayout(false)
    Me.PerformLayout

End Sub
    Friend WithEvents Label1 As Label
    Friend WithEvents Start_Btn As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents LocatedAt_Lbl As Label
    Friend WithEvents Cancel_Btn As Button
    Friend WithEvents IDCardsLoader_PB As ProgressBar
End Class
