<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AAVSOvsxInfoForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AAVSOvsxInfoForm))
        Me.VSX_GB = New System.Windows.Forms.GroupBox()
        Me.AAVSOdesignation_TB = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Period_TB = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.MagRange_TB = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.VarType_TB = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Dec_TB = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.RA_TB = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Close_Btn = New System.Windows.Forms.Button()
        Me.AAVSOLookUp_Btn = New System.Windows.Forms.Button()
        Me.StarName_TB = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.VSX_GB.SuspendLayout()
        Me.SuspendLayout()
        '
        'VSX_GB
        '
        Me.VSX_GB.Controls.Add(Me.AAVSOdesignation_TB)
        Me.VSX_GB.Controls.Add(Me.Label6)
        Me.VSX_GB.Controls.Add(Me.Period_TB)
        Me.VSX_GB.Controls.Add(Me.Label21)
        Me.VSX_GB.Controls.Add(Me.MagRange_TB)
        Me.VSX_GB.Controls.Add(Me.Label18)
        Me.VSX_GB.Controls.Add(Me.VarType_TB)
        Me.VSX_GB.Controls.Add(Me.Label4)
        Me.VSX_GB.Controls.Add(Me.Dec_TB)
        Me.VSX_GB.Controls.Add(Me.Label3)
        Me.VSX_GB.Controls.Add(Me.RA_TB)
        Me.VSX_GB.Controls.Add(Me.Label2)
        Me.VSX_GB.Location = New System.Drawing.Point(12, 39)
        Me.VSX_GB.Name = "VSX_GB"
        Me.VSX_GB.Size = New System.Drawing.Size(408, 106)
        Me.VSX_GB.TabIndex = 37
        Me.VSX_GB.TabStop = False
        Me.VSX_GB.Text = "AAVSO VSX info"
        '
        'AAVSOdesignation_TB
        '
        Me.AAVSOdesignation_TB.Location = New System.Drawing.Point(103, 73)
        Me.AAVSOdesignation_TB.Name = "AAVSOdesignation_TB"
        Me.AAVSOdesignation_TB.ReadOnly = True
        Me.AAVSOdesignation_TB.Size = New System.Drawing.Size(95, 20)
        Me.AAVSOdesignation_TB.TabIndex = 27
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(10, 75)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(77, 13)
        Me.Label6.TabIndex = 28
        Me.Label6.Text = "AAVSO desig.:"
        '
        'Period_TB
        '
        Me.Period_TB.Location = New System.Drawing.Point(302, 72)
        Me.Period_TB.Name = "Period_TB"
        Me.Period_TB.ReadOnly = True
        Me.Period_TB.Size = New System.Drawing.Size(86, 20)
        Me.Period_TB.TabIndex = 26
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(233, 75)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(40, 13)
        Me.Label21.TabIndex = 25
        Me.Label21.Text = "Period:"
        '
        'MagRange_TB
        '
        Me.MagRange_TB.Location = New System.Drawing.Point(302, 45)
        Me.MagRange_TB.Name = "MagRange_TB"
        Me.MagRange_TB.ReadOnly = True
        Me.MagRange_TB.Size = New System.Drawing.Size(86, 20)
        Me.MagRange_TB.TabIndex = 24
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(233, 48)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(61, 13)
        Me.Label18.TabIndex = 23
        Me.Label18.Text = "Mag range:"
        '
        'VarType_TB
        '
        Me.VarType_TB.Location = New System.Drawing.Point(302, 18)
        Me.VarType_TB.Name = "VarType_TB"
        Me.VarType_TB.ReadOnly = True
        Me.VarType_TB.Size = New System.Drawing.Size(86, 20)
        Me.VarType_TB.TabIndex = 22
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(233, 21)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(52, 13)
        Me.Label4.TabIndex = 21
        Me.Label4.Text = "Var. type:"
        '
        'Dec_TB
        '
        Me.Dec_TB.Location = New System.Drawing.Point(103, 45)
        Me.Dec_TB.Name = "Dec_TB"
        Me.Dec_TB.ReadOnly = True
        Me.Dec_TB.Size = New System.Drawing.Size(95, 20)
        Me.Dec_TB.TabIndex = 20
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(10, 48)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(80, 13)
        Me.Label3.TabIndex = 19
        Me.Label3.Text = "Dec. (J2000.0):"
        '
        'RA_TB
        '
        Me.RA_TB.Location = New System.Drawing.Point(103, 18)
        Me.RA_TB.Name = "RA_TB"
        Me.RA_TB.ReadOnly = True
        Me.RA_TB.Size = New System.Drawing.Size(95, 20)
        Me.RA_TB.TabIndex = 18
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(10, 21)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(78, 13)
        Me.Label2.TabIndex = 17
        Me.Label2.Text = "R.A. (J2000.0):"
        '
        'Close_Btn
        '
        Me.Close_Btn.Location = New System.Drawing.Point(180, 153)
        Me.Close_Btn.Name = "Close_Btn"
        Me.Close_Btn.Size = New System.Drawing.Size(75, 23)
        Me.Close_Btn.TabIndex = 38
        Me.Close_Btn.Text = "Close"
        Me.Close_Btn.UseVisualStyleBackColor = True
        '
        'AAVSOLookUp_Btn
        '
        Me.AAVSOLookUp_Btn.Location = New System.Drawing.Point(332, 10)
        Me.AAVSOLookUp_Btn.Name = "AAVSOLookUp_Btn"
        Me.AAVSOLookUp_Btn.Size = New System.Drawing.Size(88, 22)
        Me.AAVSOLookUp_Btn.TabIndex = 39
        Me.AAVSOLookUp_Btn.Text = "Lookup"
        Me.AAVSOLookUp_Btn.UseVisualStyleBackColor = True
        '
        'StarName_TB
        '
        Me.StarName_TB.Location = New System.Drawing.Point(118, 12)
        Me.StarName_TB.Name = "StarName_TB"
        Me.StarName_TB.Size = New System.Drawing.Size(208, 20)
        Me.StarName_TB.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 13)
        Me.Label1.TabIndex = 41
        Me.Label1.Text = "Variable star name: "
        '
        'AAVSOvsxInfoForm
        '
        Me.AcceptButton = Me.AAVSOLookUp_Btn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(435, 184)
        Me.Controls.Add(Me.AAVSOLookUp_Btn)
        Me.Controls.Add(Me.StarName_TB)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Close_Btn)
        Me.Controls.Add(Me.VSX_GB)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AAVSOvsxInfoForm"
        Me.Text = "AAVSO VSX info"
        Me.VSX_GB.ResumeLayout(False)
        Me.VSX_GB.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents VSX_GB As System.Windows.Forms.GroupBox
    Friend WithEvents Period_TB As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents MagRange_TB As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents VarType_TB As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Dec_TB As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents RA_TB As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Close_Btn As System.Windows.Forms.Button
    Friend WithEvents AAVSOLookUp_Btn As System.Windows.Forms.Button
    Friend WithEvents StarName_TB As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents AAVSOdesignation_TB As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
End Class
