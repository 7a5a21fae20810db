<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RaDeForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RaDeForm))
        Me.Position_Lbl = New System.Windows.Forms.Label()
        Me.StarName_TB = New System.Windows.Forms.TextBox()
        Me.OK_Btn = New System.Windows.Forms.Button()
        Me.FOVwidth_TB = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.FOVheight_TB = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.FOVroll_TB = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.FOV_GB = New System.Windows.Forms.GroupBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.FOV_GB.SuspendLayout()
        Me.SuspendLayout()
        '
        'Position_Lbl
        '
        Me.Position_Lbl.AutoSize = True
        Me.Position_Lbl.Location = New System.Drawing.Point(12, 14)
        Me.Position_Lbl.Name = "Position_Lbl"
        Me.Position_Lbl.Size = New System.Drawing.Size(47, 13)
        Me.Position_Lbl.TabIndex = 0
        Me.Position_Lbl.Text = "Position:"
        '
        'StarName_TB
        '
        Me.StarName_TB.Location = New System.Drawing.Point(65, 11)
        Me.StarName_TB.Name = "StarName_TB"
        Me.StarName_TB.Size = New System.Drawing.Size(143, 20)
        Me.StarName_TB.TabIndex = 1
        '
        'OK_Btn
        '
        Me.OK_Btn.Location = New System.Drawing.Point(133, 128)
        Me.OK_Btn.Name = "OK_Btn"
        Me.OK_Btn.Size = New System.Drawing.Size(75, 23)
        Me.OK_Btn.TabIndex = 2
        Me.OK_Btn.Text = "OK"
        Me.OK_Btn.UseVisualStyleBackColor = True
        '
        'FOVwidth_TB
        '
        Me.FOVwidth_TB.Location = New System.Drawing.Point(49, 23)
        Me.FOVwidth_TB.Name = "FOVwidth_TB"
        Me.FOVwidth_TB.Size = New System.Drawing.Size(40, 20)
        Me.FOVwidth_TB.TabIndex = 35
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 26)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 13)
        Me.Label1.TabIndex = 34
        Me.Label1.Text = "Width:"
        '
        'FOVheight_TB
        '
        Me.FOVheight_TB.Location = New System.Drawing.Point(137, 23)
        Me.FOVheight_TB.Name = "FOVheight_TB"
        Me.FOVheight_TB.Size = New System.Drawing.Size(40, 20)
        Me.FOVheight_TB.TabIndex = 37
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(92, 26)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(41, 13)
        Me.Label4.TabIndex = 36
        Me.Label4.Text = "Height:"
        '
        'FOVroll_TB
        '
        Me.FOVroll_TB.Location = New System.Drawing.Point(246, 23)
        Me.FOVroll_TB.Name = "FOVroll_TB"
        Me.FOVroll_TB.Size = New System.Drawing.Size(48, 20)
        Me.FOVroll_TB.TabIndex = 39
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(184, 26)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(57, 13)
        Me.Label5.TabIndex = 38
        Me.Label5.Text = "Roll angle:"
        '
        'FOV_GB
        '
        Me.FOV_GB.Controls.Add(Me.Label9)
        Me.FOV_GB.Controls.Add(Me.Label8)
        Me.FOV_GB.Controls.Add(Me.Label7)
        Me.FOV_GB.Controls.Add(Me.Label1)
        Me.FOV_GB.Controls.Add(Me.FOVroll_TB)
        Me.FOV_GB.Controls.Add(Me.FOVwidth_TB)
        Me.FOV_GB.Controls.Add(Me.Label5)
        Me.FOV_GB.Controls.Add(Me.Label4)
        Me.FOV_GB.Controls.Add(Me.FOVheight_TB)
        Me.FOV_GB.Location = New System.Drawing.Point(15, 53)
        Me.FOV_GB.Name = "FOV_GB"
        Me.FOV_GB.Size = New System.Drawing.Size(300, 60)
        Me.FOV_GB.TabIndex = 40
        Me.FOV_GB.TabStop = False
        Me.FOV_GB.Text = "FOV"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(185, 39)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(44, 12)
        Me.Label9.TabIndex = 43
        Me.Label9.Text = "(degrees)"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(94, 39)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(39, 12)
        Me.Label8.TabIndex = 42
        Me.Label8.Text = "(arcmin)"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(9, 39)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(39, 12)
        Me.Label7.TabIndex = 41
        Me.Label7.Text = "(arcmin)"
        '
        'RaDeForm
        '
        Me.AcceptButton = Me.OK_Btn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(325, 159)
        Me.Controls.Add(Me.FOV_GB)
        Me.Controls.Add(Me.OK_Btn)
        Me.Controls.Add(Me.StarName_TB)
        Me.Controls.Add(Me.Position_Lbl)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RaDeForm"
        Me.Text = "Enter position"
        Me.FOV_GB.ResumeLayout(False)
        Me.FOV_GB.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Position_Lbl As Label
    Friend WithEvents StarName_TB As TextBox
    Friend WithEvents OK_Btn As Button
    Friend WithEvents FOVwidth_TB As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents FOVheight_TB As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents FOVroll_TB As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents FOV_GB As GroupBox
    Friend WithEvents Label9 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents Label7 As Label
End Class
