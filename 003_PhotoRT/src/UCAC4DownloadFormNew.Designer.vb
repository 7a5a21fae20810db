<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UCAC4DownloadFormNew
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UCAC4DownloadFormNew))
        Me.lblCurrentFile = New System.Windows.Forms.Label()
        Me.Abort_Btn = New System.Windows.Forms.Button()
        Me.OK_Btn = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.pbFileProgress = New System.Windows.Forms.ProgressBar()
        Me.pbOverallProgress = New System.Windows.Forms.ProgressBar()
        Me.SuspendLayout()
        '
        'lblCurrentFile
        '
        Me.lblCurrentFile.AutoSize = True
        Me.lblCurrentFile.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCurrentFile.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.lblCurrentFile.Location = New System.Drawing.Point(12, 55)
        Me.lblCurrentFile.Name = "lblCurrentFile"
        Me.lblCurrentFile.Size = New System.Drawing.Size(10, 13)
        Me.lblCurrentFile.TabIndex = 14
        Me.lblCurrentFile.Text = " "
        '
        'Abort_Btn
        '
        Me.Abort_Btn.DialogResult = System.Windows.Forms.DialogResult.Retry
        Me.Abort_Btn.Location = New System.Drawing.Point(281, 106)
        Me.Abort_Btn.Name = "Abort_Btn"
        Me.Abort_Btn.Size = New System.Drawing.Size(75, 23)
        Me.Abort_Btn.TabIndex = 11
        Me.Abort_Btn.Text = "Abort"
        Me.Abort_Btn.UseVisualStyleBackColor = True
        '
        'OK_Btn
        '
        Me.OK_Btn.Location = New System.Drawing.Point(63, 106)
        Me.OK_Btn.Name = "OK_Btn"
        Me.OK_Btn.Size = New System.Drawing.Size(75, 23)
        Me.OK_Btn.TabIndex = 10
        Me.OK_Btn.Text = "OK"
        Me.OK_Btn.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 32)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(392, 13)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Depending on your Internet bandwidth this may take 15 to 60 minutes to complete"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(402, 13)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Press OK to start the UCAC4 installation. This will download approx. 12.5 GB of d" &
    "ata"
        '
        'pbFileProgress
        '
        Me.pbFileProgress.Location = New System.Drawing.Point(15, 75)
        Me.pbFileProgress.Name = "pbFileProgress"
        Me.pbFileProgress.Size = New System.Drawing.Size(390, 8)
        Me.pbFileProgress.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.pbFileProgress.TabIndex = 19
        Me.pbFileProgress.Visible = False
        '
        'pbOverallProgress
        '
        Me.pbOverallProgress.Location = New System.Drawing.Point(15, 89)
        Me.pbOverallProgress.Name = "pbOverallProgress"
        Me.pbOverallProgress.Size = New System.Drawing.Size(390, 8)
        Me.pbOverallProgress.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.pbOverallProgress.TabIndex = 20
        Me.pbOverallProgress.Visible = False
        '
        'UCAC4DownloadFormNew
        '
        Me.AcceptButton = Me.OK_Btn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Abort_Btn
        Me.ClientSize = New System.Drawing.Size(447, 138)
        Me.Controls.Add(Me.pbOverallProgress)
        Me.Controls.Add(Me.pbFileProgress)
        Me.Controls.Add(Me.lblCurrentFile)
        Me.Controls.Add(Me.Abort_Btn)
        Me.Controls.Add(Me.OK_Btn)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "UCAC4DownloadFormNew"
        Me.Text = "UCAC4 installation"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblCurrentFile As Label
    Friend WithEvents Abort_Btn As Button
    Friend WithEvents OK_Btn As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents pbFileProgress As ProgressBar
    Friend WithEvents pbOverallProgress As ProgressBar
End Class
