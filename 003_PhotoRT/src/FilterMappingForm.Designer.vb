Imports System.Windows.Forms


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FilterMappingForm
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
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FilterMappingForm))
		Me.Label1 = New System.Windows.Forms.Label()
		Me.FilterMapping_Clear_TB = New System.Windows.Forms.TextBox()
		Me.Label2 = New System.Windows.Forms.Label()
		Me.TextBox5 = New System.Windows.Forms.TextBox()
		Me.FilterMapping_B_TB = New System.Windows.Forms.TextBox()
		Me.TextBox7 = New System.Windows.Forms.TextBox()
		Me.FilterMapping_V_TB = New System.Windows.Forms.TextBox()
		Me.TextBox9 = New System.Windows.Forms.TextBox()
		Me.FilterMapping_R_TB = New System.Windows.Forms.TextBox()
		Me.TextBox11 = New System.Windows.Forms.TextBox()
		Me.FilterMapping_I_TB = New System.Windows.Forms.TextBox()
		Me.TextBox13 = New System.Windows.Forms.TextBox()
		Me.FilterMapping_SZ_TB = New System.Windows.Forms.TextBox()
		Me.TextBox15 = New System.Windows.Forms.TextBox()
		Me.FilterMapping_SI_TB = New System.Windows.Forms.TextBox()
		Me.TextBox17 = New System.Windows.Forms.TextBox()
		Me.FilterMapping_SR_TB = New System.Windows.Forms.TextBox()
		Me.TextBox19 = New System.Windows.Forms.TextBox()
		Me.FilterMapping_SG_TB = New System.Windows.Forms.TextBox()
		Me.OK_Btn = New System.Windows.Forms.Button()
		Me.FilterMapping_Clear_CB = New System.Windows.Forms.ComboBox()
		Me.TextBox1 = New System.Windows.Forms.TextBox()
		Me.FilterMapping_U_TB = New System.Windows.Forms.TextBox()
		Me.TextBox3 = New System.Windows.Forms.TextBox()
		Me.FilterMapping_SU_TB = New System.Windows.Forms.TextBox()
		Me.SuspendLayout()
		'
		'Label1
		'
		Me.Label1.AutoSize = True
		Me.Label1.Location = New System.Drawing.Point(12, 9)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(116, 13)
		Me.Label1.TabIndex = 0
		Me.Label1.Text = "FILTER keyword value"
		'
		'FilterMapping_Clear_TB
		'
		Me.FilterMapping_Clear_TB.Location = New System.Drawing.Point(15, 35)
		Me.FilterMapping_Clear_TB.Name = "FilterMapping_Clear_TB"
		Me.FilterMapping_Clear_TB.Size = New System.Drawing.Size(100, 20)
		Me.FilterMapping_Clear_TB.TabIndex = 1
		Me.FilterMapping_Clear_TB.Text = "Clear"
		'
		'Label2
		'
		Me.Label2.AutoSize = True
		Me.Label2.Location = New System.Drawing.Point(144, 9)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(58, 13)
		Me.Label2.TabIndex = 2
		Me.Label2.Text = "Color band"
		'
		'TextBox5
		'
		Me.TextBox5.Location = New System.Drawing.Point(147, 88)
		Me.TextBox5.Name = "TextBox5"
		Me.TextBox5.ReadOnly = True
		Me.TextBox5.Size = New System.Drawing.Size(28, 20)
		Me.TextBox5.TabIndex = 7
		Me.TextBox5.Text = "B"
		'
		'FilterMapping_B_TB
		'
		Me.FilterMapping_B_TB.Location = New System.Drawing.Point(15, 88)
		Me.FilterMapping_B_TB.Name = "FilterMapping_B_TB"
		Me.FilterMapping_B_TB.Size = New System.Drawing.Size(100, 20)
		Me.FilterMapping_B_TB.TabIndex = 6
		Me.FilterMapping_B_TB.Text = "B"
		'
		'TextBox7
		'
		Me.TextBox7.Location = New System.Drawing.Point(147, 114)
		Me.TextBox7.Name = "TextBox7"
		Me.TextBox7.ReadOnly = True
		Me.TextBox7.Size = New System.Drawing.Size(28, 20)
		Me.TextBox7.TabIndex = 9
		Me.TextBox7.Text = "V"
		'
		'FilterMapping_V_TB
		'
		Me.FilterMapping_V_TB.Location = New System.Drawing.Point(15, 114)
		Me.FilterMapping_V_TB.Name = "FilterMapping_V_TB"
		Me.FilterMapping_V_TB.Size = New System.Drawing.Size(100, 20)
		Me.FilterMapping_V_TB.TabIndex = 8
		Me.FilterMapping_V_TB.Text = "V"
		'
		'TextBox9
		'
		Me.TextBox9.Location = New System.Drawing.Point(147, 140)
		Me.TextBox9.Name = "TextBox9"
		Me.TextBox9.ReadOnly = True
		Me.TextBox9.Size = New System.Drawing.Size(28, 20)
		Me.TextBox9.TabIndex = 11
		Me.TextBox9.Text = "R"
		'
		'FilterMapping_R_TB
		'
		Me.FilterMapping_R_TB.Location = New System.Drawing.Point(15, 140)
		Me.FilterMapping_R_TB.Name = "FilterMapping_R_TB"
		Me.FilterMapping_R_TB.Size = New System.Drawing.Size(100, 20)
		Me.FilterMapping_R_TB.TabIndex = 10
		Me.FilterMapping_R_TB.Text = "R"
		'
		'TextBox11
		'
		Me.TextBox11.Location = New System.Drawing.Point(147, 166)
		Me.TextBox11.Name = "TextBox11"
		Me.TextBox11.ReadOnly = True
		Me.TextBox11.Size = New System.Drawing.Size(28, 20)
		Me.TextBox11.TabIndex = 13
		Me.TextBox11.Text = "I"
		'
		'FilterMapping_I_TB
		'
		Me.FilterMapping_I_TB.Location = New System.Drawing.Point(15, 166)
		Me.FilterMapping_I_TB.Name = "FilterMapping_I_TB"
		Me.FilterMapping_I_TB.Size = New System.Drawing.Size(100, 20)
		Me.FilterMapping_I_TB.TabIndex = 12
		Me.FilterMapping_I_TB.Text = "I"
		'
		'TextBox13
		'
		Me.TextBox13.Location = New System.Drawing.Point(147, 296)
		Me.TextBox13.Name = "TextBox13"
		Me.TextBox13.ReadOnly = True
		Me.TextBox13.Size = New System.Drawing.Size(28, 20)
		Me.TextBox13.TabIndex = 21
		Me.TextBox13.Text = "SZ"
		'
		'FilterMapping_SZ_TB
		'
		Me.FilterMapping_SZ_TB.Location = New System.Drawing.Point(15, 296)
		Me.FilterMapping_SZ_TB.Name = "FilterMapping_SZ_TB"
		Me.FilterMapping_SZ_TB.Size = New System.Drawing.Size(100, 20)
		Me.FilterMapping_SZ_TB.TabIndex = 20
		Me.FilterMapping_SZ_TB.Text = "SZ"
		'
		'TextBox15
		'
		Me.TextBox15.Location = New System.Drawing.Point(147, 270)
		Me.TextBox15.Name = "TextBox15"
		Me.TextBox15.ReadOnly = True
		Me.TextBox15.Size = New System.Drawing.Size(28, 20)
		Me.TextBox15.TabIndex = 19
		Me.TextBox15.Text = "SI"
		'
		'FilterMapping_SI_TB
		'
		Me.FilterMapping_SI_TB.Location = New System.Drawing.Point(15, 270)
		Me.FilterMapping_SI_TB.Name = "FilterMapping_SI_TB"
		Me.FilterMapping_SI_TB.Size = New System.Drawing.Size(100, 20)
		Me.FilterMapping_SI_TB.TabIndex = 18
		Me.FilterMapping_SI_TB.Text = "SI"
		'
		'TextBox17
		'
		Me.TextBox17.Location = New System.Drawing.Point(147, 244)
		Me.TextBox17.Name = "TextBox17"
		Me.TextBox17.ReadOnly = True
		Me.TextBox17.Size = New System.Drawing.Size(28, 20)
		Me.TextBox17.TabIndex = 17
		Me.TextBox17.Text = "SR"
		'
		'FilterMapping_SR_TB
		'
		Me.FilterMapping_SR_TB.Location = New System.Drawing.Point(15, 244)
		Me.FilterMapping_SR_TB.Name = "FilterMapping_SR_TB"
		Me.FilterMapping_SR_TB.Size = New System.Drawing.Size(100, 20)
		Me.FilterMapping_SR_TB.TabIndex = 16
		Me.FilterMapping_SR_TB.Text = "SR"
		'
		'TextBox19
		'
		Me.TextBox19.Location = New System.Drawing.Point(147, 218)
		Me.TextBox19.Name = "TextBox19"
		Me.TextBox19.ReadOnly = True
		Me.TextBox19.Size = New System.Drawing.Size(28, 20)
		Me.TextBox19.TabIndex = 15
		Me.TextBox19.Text = "SG"
		'
		'FilterMapping_SG_TB
		'
		Me.FilterMapping_SG_TB.Location = New System.Drawing.Point(15, 218)
		Me.FilterMapping_SG_TB.Name = "FilterMapping_SG_TB"
		Me.FilterMapping_SG_TB.Size = New System.Drawing.Size(100, 20)
		Me.FilterMapping_SG_TB.TabIndex = 14
		Me.FilterMapping_SG_TB.Text = "SG"
		'
		'OK_Btn
		'
		Me.OK_Btn.Location = New System.Drawing.Point(68, 329)
		Me.OK_Btn.Name = "OK_Btn"
		Me.OK_Btn.Size = New System.Drawing.Size(75, 23)
		Me.OK_Btn.TabIndex = 22
		Me.OK_Btn.Text = "OK"
		Me.OK_Btn.UseVisualStyleBackColor = True
		'
		'FilterMapping_Clear_CB
		'
		Me.FilterMapping_Clear_CB.DisplayMember = "CV"
		Me.FilterMapping_Clear_CB.FormattingEnabled = True
		Me.FilterMapping_Clear_CB.Items.AddRange(New Object() {"CV", "CR"})
		Me.FilterMapping_Clear_CB.Location = New System.Drawing.Point(147, 34)
		Me.FilterMapping_Clear_CB.Name = "FilterMapping_Clear_CB"
		Me.FilterMapping_Clear_CB.Size = New System.Drawing.Size(48, 21)
		Me.FilterMapping_Clear_CB.TabIndex = 23
		'
		'TextBox1
		'
		Me.TextBox1.Location = New System.Drawing.Point(147, 61)
		Me.TextBox1.Name = "TextBox1"
		Me.TextBox1.ReadOnly = True
		Me.TextBox1.Size = New System.Drawing.Size(28, 20)
		Me.TextBox1.TabIndex = 25
		Me.TextBox1.Text = "U"
		'
		'FilterMapping_U_TB
		'
		Me.FilterMapping_U_TB.Location = New System.Drawing.Point(15, 61)
		Me.FilterMapping_U_TB.Name = "FilterMapping_U_TB"
		Me.FilterMapping_U_TB.Size = New System.Drawing.Size(100, 20)
		Me.FilterMapping_U_TB.TabIndex = 24
		Me.FilterMapping_U_TB.Text = "U"
		'
		'TextBox3
		'
		Me.TextBox3.Location = New System.Drawing.Point(147, 192)
		Me.TextBox3.Name = "TextBox3"
		Me.TextBox3.ReadOnly = True
		Me.TextBox3.Size = New System.Drawing.Size(28, 20)
		Me.TextBox3.TabIndex = 27
		Me.TextBox3.Text = "SU"
		'
		'FilterMapping_SU_TB
		'
		Me.FilterMapping_SU_TB.Location = New System.Drawing.Point(15, 192)
		Me.FilterMapping_SU_TB.Name = "FilterMapping_SU_TB"
		Me.FilterMapping_SU_TB.Size = New System.Drawing.Size(100, 20)
		Me.FilterMapping_SU_TB.TabIndex = 26
		Me.FilterMapping_SU_TB.Text = "SU"
		'
		'FilterMappingForm
		'
		Me.AcceptButton = Me.OK_Btn
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(207, 360)
		Me.Controls.Add(Me.TextBox3)
		Me.Controls.Add(Me.FilterMapping_SU_TB)
		Me.Controls.Add(Me.TextBox1)
		Me.Controls.Add(Me.FilterMapping_U_TB)
		Me.Controls.Add(Me.FilterMapping_Clear_CB)
		Me.Controls.Add(Me.OK_Btn)
		Me.Controls.Add(Me.TextBox13)
		Me.Controls.Add(Me.FilterMapping_SZ_TB)
		Me.Controls.Add(Me.TextBox15)
		Me.Controls.Add(Me.FilterMapping_SI_TB)
		Me.Controls.Add(Me.TextBox17)
		Me.Controls.Add(Me.FilterMapping_SR_TB)
		Me.Controls.Add(Me.TextBox19)
		Me.Controls.Add(Me.FilterMapping_SG_TB)
		Me.Controls.Add(Me.TextBox11)
		Me.Controls.Add(Me.FilterMapping_I_TB)
		Me.Controls.Add(Me.TextBox9)
		Me.Controls.Add(Me.FilterMapping_R_TB)
		Me.Controls.Add(Me.TextBox7)
		Me.Controls.Add(Me.FilterMapping_V_TB)
		Me.Controls.Add(Me.TextBox5)
		Me.Controls.Add(Me.FilterMapping_B_TB)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.FilterMapping_Clear_TB)
		Me.Controls.Add(Me.Label1)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "FilterMappingForm"
		Me.Text = "FILTER mapping"
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents FilterMapping_Clear_TB As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents TextBox5 As TextBox
    Friend WithEvents FilterMapping_B_TB As TextBox
    Friend WithEvents TextBox7 As TextBox
    Friend WithEvents FilterMapping_V_TB As TextBox
    Friend WithEvents TextBox9 As TextBox
    Friend WithEvents FilterMapping_R_TB As TextBox
    Friend WithEvents TextBox11 As TextBox
    Friend WithEvents FilterMapping_I_TB As TextBox
    Friend WithEvents TextBox13 As TextBox
    Friend WithEvents FilterMapping_SZ_TB As TextBox
    Friend WithEvents TextBox15 As TextBox
    Friend WithEvents FilterMapping_SI_TB As TextBox
    Friend WithEvents TextBox17 As TextBox
    Friend WithEvents FilterMapping_SR_TB As TextBox
    Friend WithEvents TextBox19 As TextBox
    Friend WithEvents FilterMapping_SG_TB As TextBox
    Friend WithEvents OK_Btn As Button
    Friend WithEvents FilterMapping_Clear_CB As ComboBox
    Friend WithEvents TextBox1 As TextBox
    Friend WithEvents FilterMapping_U_TB As TextBox
    Friend WithEvents TextBox3 As TextBox
    Friend WithEvents FilterMapping_SU_TB As TextBox
End Class
