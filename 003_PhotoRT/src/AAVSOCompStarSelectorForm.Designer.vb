<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AAVSOCompStarSelectorForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AAVSOCompStarSelectorForm))
        Me.DGV = New System.Windows.Forms.DataGridView()
        Me.Apply_Btn = New System.Windows.Forms.Button()
        Me.HideErrorValues_CB = New System.Windows.Forms.CheckBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.IntelliFilter_CB = New System.Windows.Forms.CheckBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.None_RB = New System.Windows.Forms.RadioButton()
        Me.CompStars_RB = New System.Windows.Forms.RadioButton()
        Me.CheckStar_RB = New System.Windows.Forms.RadioButton()
        Me.RefStars_RB = New System.Windows.Forms.RadioButton()
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'DGV
        '
        Me.DGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV.Location = New System.Drawing.Point(2, 38)
        Me.DGV.Name = "DGV"
        Me.DGV.RowTemplate.Height = 25
        Me.DGV.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.DGV.Size = New System.Drawing.Size(567, 167)
        Me.DGV.TabIndex = 0
        '
        'Apply_Btn
        '
        Me.Apply_Btn.Location = New System.Drawing.Point(87, 16)
        Me.Apply_Btn.Name = "Apply_Btn"
        Me.Apply_Btn.Size = New System.Drawing.Size(64, 20)
        Me.Apply_Btn.TabIndex = 1
        Me.Apply_Btn.Text = "Apply"
        Me.Apply_Btn.UseVisualStyleBackColor = True
        '
        'HideErrorValues_CB
        '
        Me.HideErrorValues_CB.AutoSize = True
        Me.HideErrorValues_CB.Location = New System.Drawing.Point(409, 18)
        Me.HideErrorValues_CB.Name = "HideErrorValues_CB"
        Me.HideErrorValues_CB.Size = New System.Drawing.Size(106, 17)
        Me.HideErrorValues_CB.TabIndex = 3
        Me.HideErrorValues_CB.Text = "Hide error values"
        Me.HideErrorValues_CB.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.IntelliFilter_CB)
        Me.Panel1.Controls.Add(Me.HideErrorValues_CB)
        Me.Panel1.Controls.Add(Me.Apply_Btn)
        Me.Panel1.Location = New System.Drawing.Point(0, 205)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(617, 43)
        Me.Panel1.TabIndex = 4
        '
        'IntelliFilter_CB
        '
        Me.IntelliFilter_CB.AutoSize = True
        Me.IntelliFilter_CB.Location = New System.Drawing.Point(261, 18)
        Me.IntelliFilter_CB.Name = "IntelliFilter_CB"
        Me.IntelliFilter_CB.Size = New System.Drawing.Size(72, 17)
        Me.IntelliFilter_CB.TabIndex = 4
        Me.IntelliFilter_CB.Text = "IntelliFilter"
        Me.IntelliFilter_CB.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Label3)
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Controls.Add(Me.None_RB)
        Me.Panel2.Controls.Add(Me.CompStars_RB)
        Me.Panel2.Controls.Add(Me.CheckStar_RB)
        Me.Panel2.Controls.Add(Me.RefStars_RB)
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(617, 41)
        Me.Panel2.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.ForeColor = System.Drawing.Color.DarkOrange
        Me.Label3.Location = New System.Drawing.Point(223, 21)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(34, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "(>= 0)"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.Color.DeepSkyBlue
        Me.Label2.Location = New System.Drawing.Point(141, 21)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(19, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "(1)"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.Color.Red
        Me.Label1.Location = New System.Drawing.Point(52, 21)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(34, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "(>= 1)"
        '
        'None_RB
        '
        Me.None_RB.AutoSize = True
        Me.None_RB.Location = New System.Drawing.Point(284, 3)
        Me.None_RB.Name = "None_RB"
        Me.None_RB.Size = New System.Drawing.Size(51, 17)
        Me.None_RB.TabIndex = 3
        Me.None_RB.TabStop = True
        Me.None_RB.Text = "None"
        Me.None_RB.UseVisualStyleBackColor = True
        '
        'CompStars_RB
        '
        Me.CompStars_RB.AutoSize = True
        Me.CompStars_RB.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.CompStars_RB.ForeColor = System.Drawing.Color.DarkOrange
        Me.CompStars_RB.Location = New System.Drawing.Point(195, 3)
        Me.CompStars_RB.Name = "CompStars_RB"
        Me.CompStars_RB.Size = New System.Drawing.Size(86, 19)
        Me.CompStars_RB.TabIndex = 2
        Me.CompStars_RB.TabStop = True
        Me.CompStars_RB.Text = "Comp stars"
        Me.CompStars_RB.UseVisualStyleBackColor = True
        '
        'CheckStar_RB
        '
        Me.CheckStar_RB.AutoSize = True
        Me.CheckStar_RB.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.CheckStar_RB.ForeColor = System.Drawing.Color.DeepSkyBlue
        Me.CheckStar_RB.Location = New System.Drawing.Point(110, 3)
        Me.CheckStar_RB.Name = "CheckStar_RB"
        Me.CheckStar_RB.Size = New System.Drawing.Size(83, 19)
        Me.CheckStar_RB.TabIndex = 1
        Me.CheckStar_RB.TabStop = True
        Me.CheckStar_RB.Text = "Check star"
        Me.CheckStar_RB.UseVisualStyleBackColor = True
        '
        'RefStars_RB
        '
        Me.RefStars_RB.AutoSize = True
        Me.RefStars_RB.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.RefStars_RB.ForeColor = System.Drawing.Color.Red
        Me.RefStars_RB.Location = New System.Drawing.Point(34, 3)
        Me.RefStars_RB.Name = "RefStars_RB"
        Me.RefStars_RB.Size = New System.Drawing.Size(74, 19)
        Me.RefStars_RB.TabIndex = 0
        Me.RefStars_RB.TabStop = True
        Me.RefStars_RB.Text = "Ref stars"
        Me.RefStars_RB.UseVisualStyleBackColor = True
        '
        'AAVSOCompStarSelectorForm
        '
        Me.AcceptButton = Me.Apply_Btn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(571, 249)
        Me.Controls.Add(Me.DGV)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AAVSOCompStarSelectorForm"
        Me.Text = "AAVSOCompStarSelectorForm"
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DGV As System.Windows.Forms.DataGridView
    Friend WithEvents Apply_Btn As System.Windows.Forms.Button
    Friend WithEvents HideErrorValues_CB As System.Windows.Forms.CheckBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents IntelliFilter_CB As System.Windows.Forms.CheckBox
    Friend WithEvents None_RB As System.Windows.Forms.RadioButton
    Friend WithEvents CompStars_RB As System.Windows.Forms.RadioButton
    Friend WithEvents CheckStar_RB As System.Windows.Forms.RadioButton
    Friend WithEvents RefStars_RB As System.Windows.Forms.RadioButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
