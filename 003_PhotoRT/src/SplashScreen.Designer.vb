<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SplashScreen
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
        Me.Registration_Lbl = New System.Windows.Forms.Label()
        Me.Close_Btn = New System.Windows.Forms.Button()
        Me.Copyright_Lbl = New System.Windows.Forms.Label()
        Me.Version_Lbl = New System.Windows.Forms.Label()
        Me.Organization_Lbl = New System.Windows.Forms.Label()
        Me.User_Lbl = New System.Windows.Forms.Label()
        Me.IDCardsLoader_PB = New System.Windows.Forms.ProgressBar()
        Me.IDCardsLoader_Lbl = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Registration_Lbl
        '
        Me.Registration_Lbl.AutoSize = True
        Me.Registration_Lbl.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Registration_Lbl.Font = New System.Drawing.Font("Calibri", 10.1!, System.Drawing.FontStyle.Bold)
        Me.Registration_Lbl.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Registration_Lbl.Location = New System.Drawing.Point(14, 303)
        Me.Registration_Lbl.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Registration_Lbl.Name = "Registration_Lbl"
        Me.Registration_Lbl.Size = New System.Drawing.Size(225, 17)
        Me.Registration_Lbl.TabIndex = 12
        Me.Registration_Lbl.Text = "Registration Key Validity: 25 days left"
        '
        'Close_Btn
        '
        Me.Close_Btn.Location = New System.Drawing.Point(336, 281)
        Me.Close_Btn.Name = "Close_Btn"
        Me.Close_Btn.Size = New System.Drawing.Size(75, 23)
        Me.Close_Btn.TabIndex = 11
        Me.Close_Btn.Text = "Close"
        Me.Close_Btn.UseVisualStyleBackColor = True
        '
        'Copyright_Lbl
        '
        Me.Copyright_Lbl.AutoSize = True
        Me.Copyright_Lbl.Font = New System.Drawing.Font("Calibri", 10.1!, System.Drawing.FontStyle.Bold)
        Me.Copyright_Lbl.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Copyright_Lbl.Location = New System.Drawing.Point(14, 141)
        Me.Copyright_Lbl.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Copyright_Lbl.Name = "Copyright_Lbl"
        Me.Copyright_Lbl.Size = New System.Drawing.Size(303, 17)
        Me.Copyright_Lbl.TabIndex = 10
        Me.Copyright_Lbl.Text = "Copyright (c) 2004-2020, Northfield Skywatch"
        '
        'Version_Lbl
        '
        Me.Version_Lbl.AutoSize = True
        Me.Version_Lbl.Font = New System.Drawing.Font("Calibri", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Version_Lbl.Location = New System.Drawing.Point(112, 117)
        Me.Version_Lbl.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Version_Lbl.Name = "Version_Lbl"
        Me.Version_Lbl.Size = New System.Drawing.Size(33, 18)
        Me.Version_Lbl.TabIndex = 9
        Me.Version_Lbl.Text = "3.00"
        '
        'Organization_Lbl
        '
        Me.Organization_Lbl.AutoSize = True
        Me.Organization_Lbl.Font = New System.Drawing.Font("Calibri", 10.1!, System.Drawing.FontStyle.Bold)
        Me.Organization_Lbl.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Organization_Lbl.Location = New System.Drawing.Point(49, 285)
        Me.Organization_Lbl.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Organization_Lbl.Name = "Organization_Lbl"
        Me.Organization_Lbl.Size = New System.Drawing.Size(241, 17)
        Me.Organization_Lbl.TabIndex = 8
        Me.Organization_Lbl.Text = "Organisation: Northfield Skywatch"
        '
        'User_Lbl
        '
        Me.User_Lbl.AutoSize = True
        Me.User_Lbl.Font = New System.Drawing.Font("Calibri", 10.1!, System.Drawing.FontStyle.Bold)
        Me.User_Lbl.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.User_Lbl.Location = New System.Drawing.Point(49, 270)
        Me.User_Lbl.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.User_Lbl.Name = "User_Lbl"
        Me.User_Lbl.Size = New System.Drawing.Size(229, 17)
        Me.User_Lbl.TabIndex = 7
        Me.User_Lbl.Text = "User:  j.observer@mail.example"
        '
        'IDCardsLoader_PB
        '
        Me.IDCardsLoader_PB.Location = New System.Drawing.Point(315, 309)
        Me.IDCardsLoader_PB.Name = "IDCardsLoader_PB"
        Me.IDCardsLoader_PB.Size = New System.Drawing.Size(100, 4)
        Me.IDCardsLoader_PB.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.IDCardsLoader_PB.TabIndex = 13
        Me.IDCardsLoader_PB.Visible = False
        '
        'IDCardsLoader_Lbl
        '
        Me.IDCardsLoader_Lbl.AutoSize = True
        Me.IDCardsLoader_Lbl.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.IDCardsLoader_Lbl.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.IDCardsLoader_Lbl.Location = New System.Drawing.Point(313, 290)
        Me.IDCardsLoader_Lbl.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.IDCardsLoader_Lbl.Name = "IDCardsLoader_Lbl"
        Me.IDCardsLoader_Lbl.Size = New System.Drawing.Size(98, 14)
        Me.IDCardsLoader_Lbl.TabIndex = 14
        Me.IDCardsLoader_Lbl.Text = "Loading ID Cards..."
        Me.IDCardsLoader_Lbl.Visible = False
        '
        'SplashScreen
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ControlLight
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.ClientSize = New System.Drawing.Size(426, 327)
        Me.Controls.Add(Me.IDCardsLoader_Lbl)
        Me.Controls.Add(Me.IDCardsLoader_PB)
        Me.Controls.Add(Me.Registration_Lbl)
        Me.Controls.Add(Me.Close_Btn)
        Me.Controls.Add(Me.Copyright_Lbl)
        Me.Controls.Add(Me.Version_Lbl)
        Me.Controls.Add(Me.Organization_Lbl)
        Me.Controls.Add(Me.User_Lbl)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SplashScreen"
        Me.Text = "SplashScreen"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Registration_Lbl As System.Windows.Forms.Label
    Friend WithEvents Close_Btn As System.Windows.Forms.Button
    Friend WithEvents Copyright_Lbl As System.Windows.Forms.Label
    Friend WithEvents Version_Lbl As System.Windows.Forms.Label
    Friend WithEvents Organization_Lbl As System.Windows.Forms.Label
    Friend WithEvents User_Lbl As System.Windows.Forms.Label
    Friend WithEvents IDCardsLoader_PB As ProgressBar
    Friend WithEvents IDCardsLoader_Lbl As Label
End Class
