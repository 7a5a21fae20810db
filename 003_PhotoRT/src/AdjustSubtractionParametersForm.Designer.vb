<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AdjustSubtractionParametersForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AdjustSubtractionParametersForm))
        Me.Apply_Btn = New System.Windows.Forms.Button()
        Me.KernelRadius_TB = New System.Windows.Forms.TrackBar()
        Me.KernelRadius_Lbl = New System.Windows.Forms.Label()
        Me.BackgroundOrder_Lbl = New System.Windows.Forms.Label()
        Me.BackgroundOrder_TB = New System.Windows.Forms.TrackBar()
        Me.SpatialOrder_Lbl = New System.Windows.Forms.Label()
        Me.SpatialOrder_TB = New System.Windows.Forms.TrackBar()
        Me.KernelRadius_UD = New System.Windows.Forms.NumericUpDown()
        Me.BackgroundOrder_UD = New System.Windows.Forms.NumericUpDown()
        Me.SpatialOrder_UD = New System.Windows.Forms.NumericUpDown()
        CType(Me.KernelRadius_TB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BackgroundOrder_TB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpatialOrder_TB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.KernelRadius_UD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BackgroundOrder_UD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpatialOrder_UD, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Apply_Btn
        '
        Me.Apply_Btn.Location = New System.Drawing.Point(91, 137)
        Me.Apply_Btn.Name = "Apply_Btn"
        Me.Apply_Btn.Size = New System.Drawing.Size(96, 27)
        Me.Apply_Btn.TabIndex = 0
        Me.Apply_Btn.Text = "Apply"
        Me.Apply_Btn.UseVisualStyleBackColor = True
        '
        'KernelRadius_TB
        '
        Me.KernelRadius_TB.Location = New System.Drawing.Point(116, 5)
        Me.KernelRadius_TB.Maximum = 15
        Me.KernelRadius_TB.Minimum = 2
        Me.KernelRadius_TB.Name = "KernelRadius_TB"
        Me.KernelRadius_TB.Size = New System.Drawing.Size(104, 45)
        Me.KernelRadius_TB.TabIndex = 1
        Me.KernelRadius_TB.Value = 11
        '
        'KernelRadius_Lbl
        '
        Me.KernelRadius_Lbl.AutoSize = True
        Me.KernelRadius_Lbl.Location = New System.Drawing.Point(6, 9)
        Me.KernelRadius_Lbl.Name = "KernelRadius_Lbl"
        Me.KernelRadius_Lbl.Size = New System.Drawing.Size(68, 13)
        Me.KernelRadius_Lbl.TabIndex = 2
        Me.KernelRadius_Lbl.Text = "Kernel radius"
        '
        'BackgroundOrder_Lbl
        '
        Me.BackgroundOrder_Lbl.AutoSize = True
        Me.BackgroundOrder_Lbl.Location = New System.Drawing.Point(6, 56)
        Me.BackgroundOrder_Lbl.Name = "BackgroundOrder_Lbl"
        Me.BackgroundOrder_Lbl.Size = New System.Drawing.Size(92, 13)
        Me.BackgroundOrder_Lbl.TabIndex = 4
        Me.BackgroundOrder_Lbl.Text = "Background order"
        '
        'BackgroundOrder_TB
        '
        Me.BackgroundOrder_TB.Location = New System.Drawing.Point(116, 50)
        Me.BackgroundOrder_TB.Maximum = 3
        Me.BackgroundOrder_TB.Name = "BackgroundOrder_TB"
        Me.BackgroundOrder_TB.Size = New System.Drawing.Size(104, 45)
        Me.BackgroundOrder_TB.TabIndex = 3
        Me.BackgroundOrder_TB.Value = 1
        '
        'SpatialOrder_Lbl
        '
        Me.SpatialOrder_Lbl.AutoSize = True
        Me.SpatialOrder_Lbl.Location = New System.Drawing.Point(6, 103)
        Me.SpatialOrder_Lbl.Name = "SpatialOrder_Lbl"
        Me.SpatialOrder_Lbl.Size = New System.Drawing.Size(109, 13)
        Me.SpatialOrder_Lbl.TabIndex = 6
        Me.SpatialOrder_Lbl.Text = "Spatial variation order"
        '
        'SpatialOrder_TB
        '
        Me.SpatialOrder_TB.Location = New System.Drawing.Point(116, 95)
        Me.SpatialOrder_TB.Maximum = 3
        Me.SpatialOrder_TB.Name = "SpatialOrder_TB"
        Me.SpatialOrder_TB.Size = New System.Drawing.Size(104, 45)
        Me.SpatialOrder_TB.TabIndex = 5
        Me.SpatialOrder_TB.Value = 2
        '
        'KernelRadius_UD
        '
        Me.KernelRadius_UD.Location = New System.Drawing.Point(226, 7)
        Me.KernelRadius_UD.Maximum = New Decimal(New Integer() {15, 0, 0, 0})
        Me.KernelRadius_UD.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.KernelRadius_UD.Name = "KernelRadius_UD"
        Me.KernelRadius_UD.Size = New System.Drawing.Size(41, 20)
        Me.KernelRadius_UD.TabIndex = 66
        Me.KernelRadius_UD.Value = New Decimal(New Integer() {11, 0, 0, 0})
        '
        'BackgroundOrder_UD
        '
        Me.BackgroundOrder_UD.Location = New System.Drawing.Point(226, 54)
        Me.BackgroundOrder_UD.Maximum = New Decimal(New Integer() {3, 0, 0, 0})
        Me.BackgroundOrder_UD.Name = "BackgroundOrder_UD"
        Me.BackgroundOrder_UD.Size = New System.Drawing.Size(41, 20)
        Me.BackgroundOrder_UD.TabIndex = 73
        Me.BackgroundOrder_UD.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'SpatialOrder_UD
        '
        Me.SpatialOrder_UD.Location = New System.Drawing.Point(226, 96)
        Me.SpatialOrder_UD.Maximum = New Decimal(New Integer() {3, 0, 0, 0})
        Me.SpatialOrder_UD.Name = "SpatialOrder_UD"
        Me.SpatialOrder_UD.Size = New System.Drawing.Size(41, 20)
        Me.SpatialOrder_UD.TabIndex = 71
        Me.SpatialOrder_UD.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'AdjustSubtractionParametersForm
        '
        Me.AcceptButton = Me.Apply_Btn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(293, 175)
        Me.Controls.Add(Me.BackgroundOrder_UD)
        Me.Controls.Add(Me.SpatialOrder_UD)
        Me.Controls.Add(Me.KernelRadius_UD)
        Me.Controls.Add(Me.Apply_Btn)
        Me.Controls.Add(Me.SpatialOrder_Lbl)
        Me.Controls.Add(Me.SpatialOrder_TB)
        Me.Controls.Add(Me.BackgroundOrder_Lbl)
        Me.Controls.Add(Me.BackgroundOrder_TB)
        Me.Controls.Add(Me.KernelRadius_Lbl)
        Me.Controls.Add(Me.KernelRadius_TB)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AdjustSubtractionParametersForm"
        Me.Text = "Adjust Subtraction Parameters"
        CType(Me.KernelRadius_TB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BackgroundOrder_TB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpatialOrder_TB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.KernelRadius_UD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BackgroundOrder_UD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpatialOrder_UD, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Apply_Btn As Button
    Friend WithEvents KernelRadius_TB As TrackBar
    Friend WithEvents KernelRadius_Lbl As Label
    Friend WithEvents BackgroundOrder_Lbl As Label
    Friend WithEvents BackgroundOrder_TB As TrackBar
    Friend WithEvents SpatialOrder_Lbl As Label
    Friend WithEvents SpatialOrder_TB As TrackBar
    Friend WithEvents KernelRadius_UD As NumericUpDown
    Friend WithEvents BackgroundOrder_UD As NumericUpDown
    Friend WithEvents SpatialOrder_UD As NumericUpDown
End Class
