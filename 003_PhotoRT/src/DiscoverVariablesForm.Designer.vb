<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DiscoverVariablesForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DiscoverVariablesForm))
        Me.FolderWithScienceImages_Lbl = New System.Windows.Forms.Label()
        Me.ScienceImagesFolder_TB = New System.Windows.Forms.TextBox()
        Me.Status_TB = New System.Windows.Forms.TextBox()
        Me.Abort_Btn = New System.Windows.Forms.Button()
        Me.LogFile_Btn = New System.Windows.Forms.Button()
        Me.Discover_Btn = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'FolderWithScienceImages_Lbl
        '
        Me.FolderWithScienceImages_Lbl.AutoSize = True
        Me.FolderWithScienceImages_Lbl.Location = New System.Drawing.Point(40, 45)
        Me.FolderWithScienceImages_Lbl.Margin = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me.FolderWithScienceImages_Lbl.Name = "FolderWithScienceImages_Lbl"
        Me.FolderWithScienceImages_Lbl.Size = New System.Drawing.Size(369, 32)
        Me.FolderWithScienceImages_Lbl.TabIndex = 59
        Me.FolderWithScienceImages_Lbl.Text = "Folder with Science images:"
        '
        'ScienceImagesFolder_TB
        '
        Me.ScienceImagesFolder_TB.Location = New System.Drawing.Point(490, 38)
        Me.ScienceImagesFolder_TB.Margin = New System.Windows.Forms.Padding(8, 7, 8, 7)
        Me.ScienceImagesFolder_TB.Name = "ScienceImagesFolder_TB"
        Me.ScienceImagesFolder_TB.ReadOnly = True
        Me.ScienceImagesFolder_TB.Size = New System.Drawing.Size(1015, 38)
        Me.ScienceImagesFolder_TB.TabIndex = 58
        '
        'Status_TB
        '
        Me.Status_TB.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Status_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Status_TB.Location = New System.Drawing.Point(4, 501)
        Me.Status_TB.Margin = New System.Windows.Forms.Padding(8, 7, 8, 7)
        Me.Status_TB.Multiline = True
        Me.Status_TB.Name = "Status_TB"
        Me.Status_TB.ReadOnly = True
        Me.Status_TB.Size = New System.Drawing.Size(1552, 164)
        Me.Status_TB.TabIndex = 88
        '
        'Abort_Btn
        '
        Me.Abort_Btn.AutoSize = True
        Me.Abort_Btn.FlatAppearance.BorderSize = 0
        Me.Abort_Btn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Abort_Btn.Image = CType(resources.GetObject("Abort_Btn.Image"), System.Drawing.Image)
        Me.Abort_Btn.Location = New System.Drawing.Point(563, 695)
        Me.Abort_Btn.Margin = New System.Windows.Forms.Padding(8, 7, 8, 7)
        Me.Abort_Btn.Name = "Abort_Btn"
        Me.Abort_Btn.Size = New System.Drawing.Size(101, 91)
        Me.Abort_Btn.TabIndex = 91
        Me.Abort_Btn.UseVisualStyleBackColor = True
        '
        'LogFile_Btn
        '
        Me.LogFile_Btn.AutoSize = True
        Me.LogFile_Btn.FlatAppearance.BorderSize = 0
        Me.LogFile_Btn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LogFile_Btn.Image = CType(resources.GetObject("LogFile_Btn.Image"), System.Drawing.Image)
        Me.LogFile_Btn.Location = New System.Drawing.Point(702, 695)
        Me.LogFile_Btn.Margin = New System.Windows.Forms.Padding(8, 7, 8, 7)
        Me.LogFile_Btn.Name = "LogFile_Btn"
        Me.LogFile_Btn.Size = New System.Drawing.Size(101, 91)
        Me.LogFile_Btn.TabIndex = 90
        Me.LogFile_Btn.UseVisualStyleBackColor = True
        '
        'Discover_Btn
        '
        Me.Discover_Btn.AutoSize = True
        Me.Discover_Btn.FlatAppearance.BorderSize = 0
        Me.Discover_Btn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Discover_Btn.Image = CType(resources.GetObject("Discover_Btn.Image"), System.Drawing.Image)
        Me.Discover_Btn.Location = New System.Drawing.Point(425, 703)
        Me.Discover_Btn.Margin = New System.Windows.Forms.Padding(8, 7, 8, 7)
        Me.Discover_Btn.Name = "Discover_Btn"
        Me.Discover_Btn.Size = New System.Drawing.Size(102, 79)
        Me.Discover_Btn.TabIndex = 89
        Me.Discover_Btn.UseVisualStyleBackColor = True
        '
        'DiscoverVariablesForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(16.0!, 31.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1560, 805)
        Me.Controls.Add(Me.Status_TB)
        Me.Controls.Add(Me.Abort_Btn)
        Me.Controls.Add(Me.LogFile_Btn)
        Me.Controls.Add(Me.Discover_Btn)
        Me.Controls.Add(Me.FolderWithScienceImages_Lbl)
        Me.Controls.Add(Me.ScienceImagesFolder_TB)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DiscoverVariablesForm"
        Me.Text = "Discover variables"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents FolderWithScienceImages_Lbl As Label
    Friend WithEvents ScienceImagesFolder_TB As TextBox
    Public WithEvents Status_TB As TextBox
    Friend WithEvents Abort_Btn As Button
    Friend WithEvents LogFile_Btn As Button
    Friend WithEvents Discover_Btn As Button
End Class
