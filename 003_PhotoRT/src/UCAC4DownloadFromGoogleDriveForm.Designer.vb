<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UCAC4DownloadFromGoogleDriveForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UCAC4DownloadFromGoogleDriveForm))
        Me.rtbInstructions = New System.Windows.Forms.RichTextBox()
        Me.Close_Btn = New System.Windows.Forms.Button()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.SuspendLayout()
        '
        'rtbInstructions
        '
        Me.rtbInstructions.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtbInstructions.DetectUrls = False
        Me.rtbInstructions.Location = New System.Drawing.Point(12, 7)
        Me.rtbInstructions.Name = "rtbInstructions"
        Me.rtbInstructions.ReadOnly = True
        Me.rtbInstructions.Size = New System.Drawing.Size(445, 100)
        Me.rtbInstructions.TabIndex = 0
        Me.rtbInstructions.TabStop = False
        Me.rtbInstructions.Text = ""
        '
        'Close_Btn
        '
        Me.Close_Btn.Location = New System.Drawing.Point(179, 119)
        Me.Close_Btn.Name = "Close_Btn"
        Me.Close_Btn.Size = New System.Drawing.Size(107, 30)
        Me.Close_Btn.TabIndex = 1
        Me.Close_Btn.Text = "Close"
        Me.Close_Btn.UseVisualStyleBackColor = True
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(11, 94)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(88, 13)
        Me.LinkLabel1.TabIndex = 2
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "Google Drive link"
        '
        'UCAC4DownloadFromGoogleDriveForm
        '
        Me.AcceptButton = Me.Close_Btn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(469, 161)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.Close_Btn)
        Me.Controls.Add(Me.rtbInstructions)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "UCAC4DownloadFromGoogleDriveForm"
        Me.Text = "Download UCAC4 Catalog from Google Drive"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents rtbInstructions As RichTextBox
    Friend WithEvents Close_Btn As Button
    Friend WithEvents LinkLabel1 As LinkLabel
End Class
