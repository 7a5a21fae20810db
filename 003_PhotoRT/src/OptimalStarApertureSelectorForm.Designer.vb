<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OptimalStarApertureSelectorForm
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
        Me.SNRpanel = New System.Windows.Forms.Panel()
        Me.CoGpanel = New System.Windows.Forms.Panel()
        Me.StarProfilePanel = New System.Windows.Forms.Panel()
        Me.ApertureRadiusRange_GB = New System.Windows.Forms.GroupBox()
        Me.maxRadius_UD = New System.Windows.Forms.NumericUpDown()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.StarCentroid_Lbl = New System.Windows.Forms.Label()
        Me.Image_PB = New System.Windows.Forms.PictureBox()
        Me.ApertureRadiusRange_GB.SuspendLayout()
        CType(Me.maxRadius_UD, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.Image_PB, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SNRpanel
        '
        Me.SNRpanel.Location = New System.Drawing.Point(8, 117)
        Me.SNRpanel.Name = "SNRpanel"
        Me.SNRpanel.Size = New System.Drawing.Size(382, 371)
        Me.SNRpanel.TabIndex = 2
        '
        'CoGpanel
        '
        Me.CoGpanel.Location = New System.Drawing.Point(406, 117)
        Me.CoGpanel.Name = "CoGpanel"
        Me.CoGpanel.Size = New System.Drawing.Size(382, 371)
        Me.CoGpanel.TabIndex = 3
        '
        'StarProfilePanel
        '
        Me.StarProfilePanel.Location = New System.Drawing.Point(805, 117)
        Me.StarProfilePanel.Name = "StarProfilePanel"
        Me.StarProfilePanel.Size = New System.Drawing.Size(382, 371)
        Me.StarProfilePanel.TabIndex = 4
        '
        'ApertureRadiusRange_GB
        '
        Me.ApertureRadiusRange_GB.Controls.Add(Me.maxRadius_UD)
        Me.ApertureRadiusRange_GB.Controls.Add(Me.Label2)
        Me.ApertureRadiusRange_GB.Location = New System.Drawing.Point(12, 12)
        Me.ApertureRadiusRange_GB.Name = "ApertureRadiusRange_GB"
        Me.ApertureRadiusRange_GB.Size = New System.Drawing.Size(278, 58)
        Me.ApertureRadiusRange_GB.TabIndex = 5
        Me.ApertureRadiusRange_GB.TabStop = False
        Me.ApertureRadiusRange_GB.Text = "Aperture radius range"
        '
        'maxRadius_UD
        '
        Me.maxRadius_UD.DecimalPlaces = 1
        Me.maxRadius_UD.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.maxRadius_UD.Location = New System.Drawing.Point(181, 25)
        Me.maxRadius_UD.Maximum = New Decimal(New Integer() {20, 0, 0, 0})
        Me.maxRadius_UD.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.maxRadius_UD.Name = "maxRadius_UD"
        Me.maxRadius_UD.Size = New System.Drawing.Size(49, 20)
        Me.maxRadius_UD.TabIndex = 6
        Me.maxRadius_UD.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(20, 27)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(238, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Aperture radius range: from 1 to                   pixels"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.StarCentroid_Lbl)
        Me.GroupBox1.Location = New System.Drawing.Point(311, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(137, 58)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Selected star centroid"
        '
        'StarCentroid_Lbl
        '
        Me.StarCentroid_Lbl.AutoSize = True
        Me.StarCentroid_Lbl.Location = New System.Drawing.Point(20, 27)
        Me.StarCentroid_Lbl.Name = "StarCentroid_Lbl"
        Me.StarCentroid_Lbl.Size = New System.Drawing.Size(99, 13)
        Me.StarCentroid_Lbl.TabIndex = 6
        Me.StarCentroid_Lbl.Text = "X: 458.2  Y: 1218.7"
        '
        'Image_PB
        '
        Me.Image_PB.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Image_PB.Location = New System.Drawing.Point(479, 19)
        Me.Image_PB.Name = "Image_PB"
        Me.Image_PB.Size = New System.Drawing.Size(90, 90)
        Me.Image_PB.TabIndex = 8
        Me.Image_PB.TabStop = False
        '
        'OptimalStarApertureSelectorForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1195, 494)
        Me.Controls.Add(Me.Image_PB)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.ApertureRadiusRange_GB)
        Me.Controls.Add(Me.StarProfilePanel)
        Me.Controls.Add(Me.CoGpanel)
        Me.Controls.Add(Me.SNRpanel)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "OptimalStarApertureSelectorForm"
        Me.Text = "Optimal Star aperture finder"
        Me.ApertureRadiusRange_GB.ResumeLayout(False)
        Me.ApertureRadiusRange_GB.PerformLayout()
        CType(Me.maxRadius_UD, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.Image_PB, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SNRpanel As Panel
    Friend WithEvents CoGpanel As Panel
    Friend WithEvents StarProfilePanel As Panel
    Friend WithEvents ApertureRadiusRange_GB As GroupBox
    Friend WithEvents maxRadius_UD As NumericUpDown
    Friend WithEvents Label2 As Label
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents StarCentroid_Lbl As Label
    Friend WithEvents Image_PB As PictureBox
End Class
