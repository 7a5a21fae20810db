<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class AIassistedStarApertureSelectorForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AIassistedStarApertureSelectorForm))
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.FaintImage_PB = New System.Windows.Forms.PictureBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.ModerateImage_PB = New System.Windows.Forms.PictureBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.BrightImage_PB = New System.Windows.Forms.PictureBox()
        Me.Status_TB = New System.Windows.Forms.TextBox()
        Me.Bright_Pnl = New System.Windows.Forms.Panel()
        Me.Faint_Pnl = New System.Windows.Forms.Panel()
        Me.Moderate_Pnl = New System.Windows.Forms.Panel()
        CType(Me.FaintImage_PB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ModerateImage_PB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BrightImage_PB, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(57, 36)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(28, 13)
        Me.Label3.TabIndex = 15
        Me.Label3.Text = "star"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(53, 19)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(35, 13)
        Me.Label4.TabIndex = 14
        Me.Label4.Text = "Faint"
        '
        'FaintImage_PB
        '
        Me.FaintImage_PB.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FaintImage_PB.Location = New System.Drawing.Point(23, 63)
        Me.FaintImage_PB.Name = "FaintImage_PB"
        Me.FaintImage_PB.Size = New System.Drawing.Size(90, 90)
        Me.FaintImage_PB.TabIndex = 13
        Me.FaintImage_PB.TabStop = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(176, 36)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(28, 13)
        Me.Label5.TabIndex = 18
        Me.Label5.Text = "star"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(161, 19)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(60, 13)
        Me.Label6.TabIndex = 17
        Me.Label6.Text = "Moderate"
        '
        'ModerateImage_PB
        '
        Me.ModerateImage_PB.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ModerateImage_PB.Location = New System.Drawing.Point(143, 63)
        Me.ModerateImage_PB.Name = "ModerateImage_PB"
        Me.ModerateImage_PB.Size = New System.Drawing.Size(90, 90)
        Me.ModerateImage_PB.TabIndex = 16
        Me.ModerateImage_PB.TabStop = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(296, 36)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(28, 13)
        Me.Label7.TabIndex = 21
        Me.Label7.Text = "star"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(290, 19)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(40, 13)
        Me.Label8.TabIndex = 20
        Me.Label8.Text = "Bright"
        '
        'BrightImage_PB
        '
        Me.BrightImage_PB.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.BrightImage_PB.Location = New System.Drawing.Point(263, 63)
        Me.BrightImage_PB.Name = "BrightImage_PB"
        Me.BrightImage_PB.Size = New System.Drawing.Size(90, 90)
        Me.BrightImage_PB.TabIndex = 19
        Me.BrightImage_PB.TabStop = False
        '
        'Status_TB
        '
        Me.Status_TB.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Status_TB.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Status_TB.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.Status_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Status_TB.ForeColor = System.Drawing.Color.White
        Me.Status_TB.Location = New System.Drawing.Point(0, 275)
        Me.Status_TB.Multiline = True
        Me.Status_TB.Name = "Status_TB"
        Me.Status_TB.ReadOnly = True
        Me.Status_TB.Size = New System.Drawing.Size(372, 30)
        Me.Status_TB.TabIndex = 29
        '
        'Bright_Pnl
        '
        Me.Bright_Pnl.Location = New System.Drawing.Point(250, 159)
        Me.Bright_Pnl.Name = "Bright_Pnl"
        Me.Bright_Pnl.Size = New System.Drawing.Size(110, 112)
        Me.Bright_Pnl.TabIndex = 29
        '
        'Faint_Pnl
        '
        Me.Faint_Pnl.Location = New System.Drawing.Point(10, 159)
        Me.Faint_Pnl.Name = "Faint_Pnl"
        Me.Faint_Pnl.Size = New System.Drawing.Size(110, 112)
        Me.Faint_Pnl.TabIndex = 36
        '
        'Moderate_Pnl
        '
        Me.Moderate_Pnl.Location = New System.Drawing.Point(130, 159)
        Me.Moderate_Pnl.Name = "Moderate_Pnl"
        Me.Moderate_Pnl.Size = New System.Drawing.Size(110, 112)
        Me.Moderate_Pnl.TabIndex = 37
        '
        'AIassistedStarApertureSelectorForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(372, 306)
        Me.Controls.Add(Me.Status_TB)
        Me.Controls.Add(Me.Moderate_Pnl)
        Me.Controls.Add(Me.Faint_Pnl)
        Me.Controls.Add(Me.Bright_Pnl)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.BrightImage_PB)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.ModerateImage_PB)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.FaintImage_PB)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AIassistedStarApertureSelectorForm"
        Me.Text = "AI assisted Star aperture finder"
        CType(Me.FaintImage_PB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ModerateImage_PB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BrightImage_PB, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents FaintImage_PB As PictureBox
    Friend WithEvents Label5 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents ModerateImage_PB As PictureBox
    Friend WithEvents Label7 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents BrightImage_PB As PictureBox
    Public WithEvents Status_TB As TextBox
    Friend WithEvents Bright_Pnl As Panel
    Friend WithEvents Faint_Pnl As Panel
    Friend WithEvents Moderate_Pnl As Panel
End Class
