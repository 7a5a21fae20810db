<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AAVSOReportsConcatenatorForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AAVSOReportsConcatenatorForm))
        Me.Status_Pnl = New System.Windows.Forms.Panel()
        Me.Status_TB = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ScienceImagesFolder_TB = New System.Windows.Forms.TextBox()
        Me.Cancel_Btn = New System.Windows.Forms.Button()
        Me.OK_Btn = New System.Windows.Forms.Button()
        Me.ScienceFolder_Btn = New System.Windows.Forms.Button()
        Me.Status_Pnl.SuspendLayout()
        Me.SuspendLayout()
        '
        'Status_Pnl
        '
        Me.Status_Pnl.Controls.Add(Me.Status_TB)
        Me.Status_Pnl.Location = New System.Drawing.Point(35, 97)
        Me.Status_Pnl.Margin = New System.Windows.Forms.Padding(8, 7, 8, 7)
        Me.Status_Pnl.Name = "Status_Pnl"
        Me.Status_Pnl.Size = New System.Drawing.Size(1155, 139)
        Me.Status_Pnl.TabIndex = 66
        '
        'Status_TB
        '
        Me.Status_TB.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Status_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Status_TB.Location = New System.Drawing.Point(8, 7)
        Me.Status_TB.Margin = New System.Windows.Forms.Padding(8, 7, 8, 7)
        Me.Status_TB.Multiline = True
        Me.Status_TB.Name = "Status_TB"
        Me.Status_TB.ReadOnly = True
        Me.Status_TB.Size = New System.Drawing.Size(1135, 124)
        Me.Status_TB.TabIndex = 2
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(27, 30)
        Me.Label5.Margin = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(431, 32)
        Me.Label5.TabIndex = 65
        Me.Label5.Text = "Folders with AAVSO Report files:"
        '
        'ScienceImagesFolder_TB
        '
        Me.ScienceImagesFolder_TB.Location = New System.Drawing.Point(483, 27)
        Me.ScienceImagesFolder_TB.Margin = New System.Windows.Forms.Padding(8, 7, 8, 7)
        Me.ScienceImagesFolder_TB.Name = "ScienceImagesFolder_TB"
        Me.ScienceImagesFolder_TB.ReadOnly = True
        Me.ScienceImagesFolder_TB.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ScienceImagesFolder_TB.Size = New System.Drawing.Size(610, 38)
        Me.ScienceImagesFolder_TB.TabIndex = 64
        '
        'Cancel_Btn
        '
        Me.Cancel_Btn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Btn.Location = New System.Drawing.Point(734, 277)
        Me.Cancel_Btn.Margin = New System.Windows.Forms.Padding(8, 7, 8, 7)
        Me.Cancel_Btn.Name = "Cancel_Btn"
        Me.Cancel_Btn.Size = New System.Drawing.Size(200, 55)
        Me.Cancel_Btn.TabIndex = 63
        Me.Cancel_Btn.Text = "Cancel"
        Me.Cancel_Btn.UseVisualStyleBackColor = True
        '
        'OK_Btn
        '
        Me.OK_Btn.Location = New System.Drawing.Point(256, 277)
        Me.OK_Btn.Margin = New System.Windows.Forms.Padding(8, 7, 8, 7)
        Me.OK_Btn.Name = "OK_Btn"
        Me.OK_Btn.Size = New System.Drawing.Size(228, 55)
        Me.OK_Btn.TabIndex = 62
        Me.OK_Btn.Text = "Concatenate"
        Me.OK_Btn.UseVisualStyleBackColor = True
        '
        'ScienceFolder_Btn
        '
        Me.ScienceFolder_Btn.Location = New System.Drawing.Point(1110, 20)
        Me.ScienceFolder_Btn.Margin = New System.Windows.Forms.Padding(8, 7, 8, 7)
        Me.ScienceFolder_Btn.Name = "ScienceFolder_Btn"
        Me.ScienceFolder_Btn.Size = New System.Drawing.Size(99, 50)
        Me.ScienceFolder_Btn.TabIndex = 67
        Me.ScienceFolder_Btn.Text = "..."
        Me.ScienceFolder_Btn.UseVisualStyleBackColor = True
        '
        'AAVSOReportsConcatenatorForm
        '
        Me.AcceptButton = Me.OK_Btn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(16.0!, 31.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Btn
        Me.ClientSize = New System.Drawing.Size(1225, 359)
        Me.Controls.Add(Me.ScienceFolder_Btn)
        Me.Controls.Add(Me.Status_Pnl)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.ScienceImagesFolder_TB)
        Me.Controls.Add(Me.Cancel_Btn)
        Me.Controls.Add(Me.OK_Btn)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AAVSOReportsConcatenatorForm"
        Me.Text = "Concatenate AAVSO Report files"
        Me.Status_Pnl.ResumeLayout(False)
        Me.Status_Pnl.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Status_Pnl As Panel
    Public WithEvents Status_TB As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents ScienceImagesFolder_TB As TextBox
    Friend WithEvents Cancel_Btn As Button
    Friend WithEvents OK_Btn As Button
    Friend WithEvents ScienceFolder_Btn As Button
End Class
