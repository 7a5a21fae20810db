<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ApertureToolForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ApertureToolForm))
        Me.OtherCenter_Lbl = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.SkyAnnulus_UD = New System.Windows.Forms.NumericUpDown()
        Me.Gap_UD = New System.Windows.Forms.NumericUpDown()
        Me.StarAperture_UD = New System.Windows.Forms.NumericUpDown()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.BGNbrPixels_Lbl = New System.Windows.Forms.Label()
        Me.BGNbrStarsInAnnulus_Lbl = New System.Windows.Forms.Label()
        Me.BGStdDev_Lbl = New System.Windows.Forms.Label()
        Me.BGMedian_Lbl = New System.Windows.Forms.Label()
        Me.BGMean_Lbl = New System.Windows.Forms.Label()
        Me.BGMaximum_Lbl = New System.Windows.Forms.Label()
        Me.BGMinimum_Lbl = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.HFD_Lbl = New System.Windows.Forms.Label()
        Me.ExcludeStars_CB = New System.Windows.Forms.CheckBox()
        Me.OtherFlatness_Lbl = New System.Windows.Forms.Label()
        Me.OtherSNR_Lbl = New System.Windows.Forms.Label()
        Me.OtherMaxPixVal_Lbl = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        CType(Me.SkyAnnulus_UD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Gap_UD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StarAperture_UD, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'OtherCenter_Lbl
        '
        Me.OtherCenter_Lbl.AutoSize = True
        Me.OtherCenter_Lbl.Location = New System.Drawing.Point(8, 20)
        Me.OtherCenter_Lbl.Name = "OtherCenter_Lbl"
        Me.OtherCenter_Lbl.Size = New System.Drawing.Size(140, 13)
        Me.OtherCenter_Lbl.TabIndex = 0
        Me.OtherCenter_Lbl.Text = "Aperture center: (1214, 882)"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.SkyAnnulus_UD)
        Me.GroupBox1.Controls.Add(Me.Gap_UD)
        Me.GroupBox1.Controls.Add(Me.StarAperture_UD)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Location = New System.Drawing.Point(10, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(387, 52)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Ringset"
        '
        'SkyAnnulus_UD
        '
        Me.SkyAnnulus_UD.Location = New System.Drawing.Point(314, 20)
        Me.SkyAnnulus_UD.Maximum = New Decimal(New Integer() {45, 0, 0, 0})
        Me.SkyAnnulus_UD.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.SkyAnnulus_UD.Name = "SkyAnnulus_UD"
        Me.SkyAnnulus_UD.Size = New System.Drawing.Size(41, 20)
        Me.SkyAnnulus_UD.TabIndex = 7
        Me.SkyAnnulus_UD.Value = New Decimal(New Integer() {8, 0, 0, 0})
        '
        'Gap_UD
        '
        Me.Gap_UD.Location = New System.Drawing.Point(181, 20)
        Me.Gap_UD.Maximum = New Decimal(New Integer() {45, 0, 0, 0})
        Me.Gap_UD.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.Gap_UD.Name = "Gap_UD"
        Me.Gap_UD.Size = New System.Drawing.Size(41, 20)
        Me.Gap_UD.TabIndex = 6
        Me.Gap_UD.Value = New Decimal(New Integer() {6, 0, 0, 0})
        '
        'StarAperture_UD
        '
        Me.StarAperture_UD.Location = New System.Drawing.Point(86, 20)
        Me.StarAperture_UD.Maximum = New Decimal(New Integer() {45, 0, 0, 0})
        Me.StarAperture_UD.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.StarAperture_UD.Name = "StarAperture_UD"
        Me.StarAperture_UD.Size = New System.Drawing.Size(41, 20)
        Me.StarAperture_UD.TabIndex = 2
        Me.StarAperture_UD.Value = New Decimal(New Integer() {3, 0, 0, 0})
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(246, 22)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(71, 13)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Sky annulus: "
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(152, 22)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(33, 13)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Gap: "
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 22)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(74, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Star aperture: "
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.BGNbrPixels_Lbl)
        Me.GroupBox2.Controls.Add(Me.BGNbrStarsInAnnulus_Lbl)
        Me.GroupBox2.Controls.Add(Me.BGStdDev_Lbl)
        Me.GroupBox2.Controls.Add(Me.BGMedian_Lbl)
        Me.GroupBox2.Controls.Add(Me.BGMean_Lbl)
        Me.GroupBox2.Controls.Add(Me.BGMaximum_Lbl)
        Me.GroupBox2.Controls.Add(Me.BGMinimum_Lbl)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 66)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(189, 154)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Sky background"
        '
        'BGNbrPixels_Lbl
        '
        Me.BGNbrPixels_Lbl.AutoSize = True
        Me.BGNbrPixels_Lbl.Location = New System.Drawing.Point(11, 114)
        Me.BGNbrPixels_Lbl.Name = "BGNbrPixels_Lbl"
        Me.BGNbrPixels_Lbl.Size = New System.Drawing.Size(77, 13)
        Me.BGNbrPixels_Lbl.TabIndex = 6
        Me.BGNbrPixels_Lbl.Text = "Nbr pixels: 400"
        '
        'BGNbrStarsInAnnulus_Lbl
        '
        Me.BGNbrStarsInAnnulus_Lbl.AutoSize = True
        Me.BGNbrStarsInAnnulus_Lbl.Location = New System.Drawing.Point(11, 132)
        Me.BGNbrStarsInAnnulus_Lbl.Name = "BGNbrStarsInAnnulus_Lbl"
        Me.BGNbrStarsInAnnulus_Lbl.Size = New System.Drawing.Size(161, 13)
        Me.BGNbrStarsInAnnulus_Lbl.TabIndex = 5
        Me.BGNbrStarsInAnnulus_Lbl.Text = "Extracted stars in Sky annulus: 8"
        '
        'BGStdDev_Lbl
        '
        Me.BGStdDev_Lbl.AutoSize = True
        Me.BGStdDev_Lbl.Location = New System.Drawing.Point(11, 96)
        Me.BGStdDev_Lbl.Name = "BGStdDev_Lbl"
        Me.BGStdDev_Lbl.Size = New System.Drawing.Size(97, 13)
        Me.BGStdDev_Lbl.TabIndex = 5
        Me.BGStdDev_Lbl.Text = "Standard Dev: 714"
        '
        'BGMedian_Lbl
        '
        Me.BGMedian_Lbl.AutoSize = True
        Me.BGMedian_Lbl.Location = New System.Drawing.Point(11, 77)
        Me.BGMedian_Lbl.Name = "BGMedian_Lbl"
        Me.BGMedian_Lbl.Size = New System.Drawing.Size(78, 13)
        Me.BGMedian_Lbl.TabIndex = 4
        Me.BGMedian_Lbl.Text = "Median: 17222"
        '
        'BGMean_Lbl
        '
        Me.BGMean_Lbl.AutoSize = True
        Me.BGMean_Lbl.Location = New System.Drawing.Point(11, 58)
        Me.BGMean_Lbl.Name = "BGMean_Lbl"
        Me.BGMean_Lbl.Size = New System.Drawing.Size(70, 13)
        Me.BGMean_Lbl.TabIndex = 3
        Me.BGMean_Lbl.Text = "Mean: 17214"
        '
        'BGMaximum_Lbl
        '
        Me.BGMaximum_Lbl.AutoSize = True
        Me.BGMaximum_Lbl.Location = New System.Drawing.Point(11, 39)
        Me.BGMaximum_Lbl.Name = "BGMaximum_Lbl"
        Me.BGMaximum_Lbl.Size = New System.Drawing.Size(87, 13)
        Me.BGMaximum_Lbl.TabIndex = 2
        Me.BGMaximum_Lbl.Text = "Maximum: 18256"
        '
        'BGMinimum_Lbl
        '
        Me.BGMinimum_Lbl.AutoSize = True
        Me.BGMinimum_Lbl.Location = New System.Drawing.Point(11, 20)
        Me.BGMinimum_Lbl.Name = "BGMinimum_Lbl"
        Me.BGMinimum_Lbl.Size = New System.Drawing.Size(84, 13)
        Me.BGMinimum_Lbl.TabIndex = 1
        Me.BGMinimum_Lbl.Text = "Minimum: 16128"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.HFD_Lbl)
        Me.GroupBox3.Controls.Add(Me.ExcludeStars_CB)
        Me.GroupBox3.Controls.Add(Me.OtherFlatness_Lbl)
        Me.GroupBox3.Controls.Add(Me.OtherSNR_Lbl)
        Me.GroupBox3.Controls.Add(Me.OtherMaxPixVal_Lbl)
        Me.GroupBox3.Controls.Add(Me.OtherCenter_Lbl)
        Me.GroupBox3.Location = New System.Drawing.Point(215, 66)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(180, 154)
        Me.GroupBox3.TabIndex = 3
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Aperture ring info"
        '
        'HFD_Lbl
        '
        Me.HFD_Lbl.AutoSize = True
        Me.HFD_Lbl.Location = New System.Drawing.Point(8, 96)
        Me.HFD_Lbl.Name = "HFD_Lbl"
        Me.HFD_Lbl.Size = New System.Drawing.Size(66, 13)
        Me.HFD_Lbl.TabIndex = 5
        Me.HFD_Lbl.Text = "Star HFD: ---"
        '
        'ExcludeStars_CB
        '
        Me.ExcludeStars_CB.AutoSize = True
        Me.ExcludeStars_CB.Location = New System.Drawing.Point(8, 132)
        Me.ExcludeStars_CB.Name = "ExcludeStars_CB"
        Me.ExcludeStars_CB.Size = New System.Drawing.Size(161, 17)
        Me.ExcludeStars_CB.TabIndex = 4
        Me.ExcludeStars_CB.Text = "Exclude stars in Sky annulus"
        Me.ExcludeStars_CB.UseVisualStyleBackColor = True
        '
        'OtherFlatness_Lbl
        '
        Me.OtherFlatness_Lbl.AutoSize = True
        Me.OtherFlatness_Lbl.Location = New System.Drawing.Point(8, 77)
        Me.OtherFlatness_Lbl.Name = "OtherFlatness_Lbl"
        Me.OtherFlatness_Lbl.Size = New System.Drawing.Size(98, 13)
        Me.OtherFlatness_Lbl.TabIndex = 3
        Me.OtherFlatness_Lbl.Text = "Star eccentricity: ---"
        '
        'OtherSNR_Lbl
        '
        Me.OtherSNR_Lbl.AutoSize = True
        Me.OtherSNR_Lbl.Location = New System.Drawing.Point(8, 58)
        Me.OtherSNR_Lbl.Name = "OtherSNR_Lbl"
        Me.OtherSNR_Lbl.Size = New System.Drawing.Size(63, 13)
        Me.OtherSNR_Lbl.TabIndex = 2
        Me.OtherSNR_Lbl.Text = "SNR: 32.45"
        '
        'OtherMaxPixVal_Lbl
        '
        Me.OtherMaxPixVal_Lbl.AutoSize = True
        Me.OtherMaxPixVal_Lbl.Location = New System.Drawing.Point(8, 39)
        Me.OtherMaxPixVal_Lbl.Name = "OtherMaxPixVal_Lbl"
        Me.OtherMaxPixVal_Lbl.Size = New System.Drawing.Size(116, 13)
        Me.OtherMaxPixVal_Lbl.TabIndex = 1
        Me.OtherMaxPixVal_Lbl.Text = "Max pixel value: 18499"
        '
        'ApertureToolForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(406, 226)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ApertureToolForm"
        Me.Text = "ApertureToolForm"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.SkyAnnulus_UD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Gap_UD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StarAperture_UD, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents OtherCenter_Lbl As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents SkyAnnulus_UD As System.Windows.Forms.NumericUpDown
    Friend WithEvents Gap_UD As System.Windows.Forms.NumericUpDown
    Friend WithEvents StarAperture_UD As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents BGStdDev_Lbl As System.Windows.Forms.Label
    Friend WithEvents BGMedian_Lbl As System.Windows.Forms.Label
    Friend WithEvents BGMean_Lbl As System.Windows.Forms.Label
    Friend WithEvents BGMaximum_Lbl As System.Windows.Forms.Label
    Friend WithEvents BGMinimum_Lbl As System.Windows.Forms.Label
    Friend WithEvents ExcludeStars_CB As System.Windows.Forms.CheckBox
    Friend WithEvents OtherFlatness_Lbl As System.Windows.Forms.Label
    Friend WithEvents OtherSNR_Lbl As System.Windows.Forms.Label
    Friend WithEvents OtherMaxPixVal_Lbl As System.Windows.Forms.Label
    Friend WithEvents BGNbrStarsInAnnulus_Lbl As System.Windows.Forms.Label
    Friend WithEvents HFD_Lbl As Label
    Friend WithEvents BGNbrPixels_Lbl As Label
End Class
