<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class IDCardFOVForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(IDCardFOVForm))
        Me.DGV = New System.Windows.Forms.DataGridView()
        Me.Delete_Btn = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.RequestAUID_Btn = New System.Windows.Forms.Button()
        Me.Activate_Btn = New System.Windows.Forms.Button()
        Me.Deactivate_Btn = New System.Windows.Forms.Button()
        Me.Export_DDBtn = New DropDownButton()
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'DGV
        '
        Me.DGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV.Location = New System.Drawing.Point(1, 1)
        Me.DGV.Name = "DGV"
        Me.DGV.Size = New System.Drawing.Size(1073, 315)
        Me.DGV.TabIndex = 0
        '
        'Delete_Btn
        '
        Me.Delete_Btn.Location = New System.Drawing.Point(485, 13)
        Me.Delete_Btn.Margin = New System.Windows.Forms.Padding(2)
        Me.Delete_Btn.Name = "Delete_Btn"
        Me.Delete_Btn.Size = New System.Drawing.Size(107, 22)
        Me.Delete_Btn.TabIndex = 2
        Me.Delete_Btn.Text = "Delete ID Card"
        Me.Delete_Btn.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Export_DDBtn)
        Me.Panel1.Controls.Add(Me.RequestAUID_Btn)
        Me.Panel1.Controls.Add(Me.Delete_Btn)
        Me.Panel1.Controls.Add(Me.Activate_Btn)
        Me.Panel1.Controls.Add(Me.Deactivate_Btn)
        Me.Panel1.Location = New System.Drawing.Point(1, 317)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1073, 41)
        Me.Panel1.TabIndex = 5
        '
        'RequestAUID_Btn
        '
        Me.RequestAUID_Btn.Location = New System.Drawing.Point(363, 13)
        Me.RequestAUID_Btn.Margin = New System.Windows.Forms.Padding(2)
        Me.RequestAUID_Btn.Name = "RequestAUID_Btn"
        Me.RequestAUID_Btn.Size = New System.Drawing.Size(107, 22)
        Me.RequestAUID_Btn.TabIndex = 7
        Me.RequestAUID_Btn.Text = "Request AUID..."
        Me.RequestAUID_Btn.UseVisualStyleBackColor = True
        '
        'Activate_Btn
        '
        Me.Activate_Btn.Location = New System.Drawing.Point(94, 13)
        Me.Activate_Btn.Margin = New System.Windows.Forms.Padding(2)
        Me.Activate_Btn.Name = "Activate_Btn"
        Me.Activate_Btn.Size = New System.Drawing.Size(107, 22)
        Me.Activate_Btn.TabIndex = 5
        Me.Activate_Btn.Text = "Activate ID Card"
        Me.Activate_Btn.UseVisualStyleBackColor = True
        '
        'Deactivate_Btn
        '
        Me.Deactivate_Btn.Location = New System.Drawing.Point(231, 13)
        Me.Deactivate_Btn.Margin = New System.Windows.Forms.Padding(2)
        Me.Deactivate_Btn.Name = "Deactivate_Btn"
        Me.Deactivate_Btn.Size = New System.Drawing.Size(107, 22)
        Me.Deactivate_Btn.TabIndex = 6
        Me.Deactivate_Btn.Text = "Deactivate ID Card"
        Me.Deactivate_Btn.UseVisualStyleBackColor = True
        '
        'Export_DDBtn
        '
        Me.Export_DDBtn.AutoSize = True
        Me.Export_DDBtn.Location = New System.Drawing.Point(617, 13)
        Me.Export_DDBtn.Name = "Export_DDBtn"
        Me.Export_DDBtn.ShowSplit = True
        Me.Export_DDBtn.Size = New System.Drawing.Size(107, 23)
        Me.Export_DDBtn.TabIndex = 14
        Me.Export_DDBtn.Text = "Export ID Cards"
        Me.Export_DDBtn.UseVisualStyleBackColor = True
        '
        'IDCardFOVForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1076, 359)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.DGV)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "IDCardFOVForm"
        Me.Text = "FOVForm"
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents DGV As DataGridView
    Friend WithEvents Delete_Btn As Button
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Deactivate_Btn As Button
    Friend WithEvents Activate_Btn As Button
    Friend WithEvents RequestAUID_Btn As Button
    Friend WithEvents Export_DDBtn As DropDownButton
End Class
