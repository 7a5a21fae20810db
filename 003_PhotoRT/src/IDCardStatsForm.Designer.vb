<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class IDCardStatsForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(IDCardStatsForm))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Image_TB = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Min_TB = New System.Windows.Forms.TextBox()
        Me.Max_TB = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Median_TB = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Mean_TB = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.StdDev_TB = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TeleFocalLengthMm_TB = New System.Windows.Forms.TextBox()
        Me.ImageHeightPixels_TB = New System.Windows.Forms.TextBox()
        Me.ImageWidthPixels_TB = New System.Windows.Forms.TextBox()
        Me.CamPixelSizeMicron_TB = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.ImageSizeArcMin_TB = New System.Windows.Forms.TextBox()
        Me.ImageSizeDegrees_TB = New System.Windows.Forms.TextBox()
        Me.PixelScale_TB = New System.Windows.Forms.TextBox()
        Me.Binning_TB = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Recalculate_Btn = New System.Windows.Forms.Button()
        Me.Reset_Btn = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(22, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(39, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Image:"
        '
        'Image_TB
        '
        Me.Image_TB.Location = New System.Drawing.Point(67, 6)
        Me.Image_TB.Name = "Image_TB"
        Me.Image_TB.ReadOnly = True
        Me.Image_TB.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Image_TB.Size = New System.Drawing.Size(357, 20)
        Me.Image_TB.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(22, 44)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(104, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Minimum pixel value:"
        '
        'Min_TB
        '
        Me.Min_TB.Location = New System.Drawing.Point(132, 41)
        Me.Min_TB.Name = "Min_TB"
        Me.Min_TB.ReadOnly = True
        Me.Min_TB.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Min_TB.Size = New System.Drawing.Size(50, 20)
        Me.Min_TB.TabIndex = 3
        '
        'Max_TB
        '
        Me.Max_TB.Location = New System.Drawing.Point(374, 41)
        Me.Max_TB.Name = "Max_TB"
        Me.Max_TB.ReadOnly = True
        Me.Max_TB.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Max_TB.Size = New System.Drawing.Size(50, 20)
        Me.Max_TB.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(261, 44)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(107, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Maximum pixel value:"
        '
        'Median_TB
        '
        Me.Median_TB.Location = New System.Drawing.Point(73, 72)
        Me.Median_TB.Name = "Median_TB"
        Me.Median_TB.ReadOnly = True
        Me.Median_TB.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Median_TB.Size = New System.Drawing.Size(50, 20)
        Me.Median_TB.TabIndex = 7
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(22, 75)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(45, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Median:"
        '
        'Mean_TB
        '
        Me.Mean_TB.Location = New System.Drawing.Point(216, 72)
        Me.Mean_TB.Name = "Mean_TB"
        Me.Mean_TB.ReadOnly = True
        Me.Mean_TB.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Mean_TB.Size = New System.Drawing.Size(50, 20)
        Me.Mean_TB.TabIndex = 9
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(170, 75)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(37, 13)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Mean:"
        '
        'StdDev_TB
        '
        Me.StdDev_TB.Location = New System.Drawing.Point(374, 72)
        Me.StdDev_TB.Name = "StdDev_TB"
        Me.StdDev_TB.ReadOnly = True
        Me.StdDev_TB.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StdDev_TB.Size = New System.Drawing.Size(50, 20)
        Me.StdDev_TB.TabIndex = 11
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(319, 75)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(49, 13)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "StdDev.:"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Reset_Btn)
        Me.GroupBox1.Controls.Add(Me.Recalculate_Btn)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.GroupBox3)
        Me.GroupBox1.Controls.Add(Me.GroupBox2)
        Me.GroupBox1.Location = New System.Drawing.Point(5, 107)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(437, 147)
        Me.GroupBox1.TabIndex = 12
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "FOV calculator"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Binning_TB)
        Me.GroupBox2.Controls.Add(Me.Label15)
        Me.GroupBox2.Controls.Add(Me.CamPixelSizeMicron_TB)
        Me.GroupBox2.Controls.Add(Me.ImageWidthPixels_TB)
        Me.GroupBox2.Controls.Add(Me.ImageHeightPixels_TB)
        Me.GroupBox2.Controls.Add(Me.TeleFocalLengthMm_TB)
        Me.GroupBox2.Controls.Add(Me.Label11)
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Location = New System.Drawing.Point(6, 12)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(193, 129)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.ImageSizeArcMin_TB)
        Me.GroupBox3.Controls.Add(Me.ImageSizeDegrees_TB)
        Me.GroupBox3.Controls.Add(Me.Label14)
        Me.GroupBox3.Controls.Add(Me.PixelScale_TB)
        Me.GroupBox3.Controls.Add(Me.Label13)
        Me.GroupBox3.Controls.Add(Me.Label12)
        Me.GroupBox3.Location = New System.Drawing.Point(226, 12)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(196, 82)
        Me.GroupBox3.TabIndex = 1
        Me.GroupBox3.TabStop = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(199, 47)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(25, 13)
        Me.Label7.TabIndex = 13
        Me.Label7.Text = "==>"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(11, 16)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(114, 13)
        Me.Label8.TabIndex = 14
        Me.Label8.Text = "Tele. focal length (mm)"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(11, 38)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(111, 13)
        Me.Label9.TabIndex = 15
        Me.Label9.Text = "Camera pixel size (µm)"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(11, 60)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(99, 13)
        Me.Label10.TabIndex = 16
        Me.Label10.Text = "Image width (pixels)"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(11, 82)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(103, 13)
        Me.Label11.TabIndex = 17
        Me.Label11.Text = "Image height (pixels)"
        '
        'TeleFocalLengthMm_TB
        '
        Me.TeleFocalLengthMm_TB.Location = New System.Drawing.Point(131, 13)
        Me.TeleFocalLengthMm_TB.Name = "TeleFocalLengthMm_TB"
        Me.TeleFocalLengthMm_TB.Size = New System.Drawing.Size(46, 20)
        Me.TeleFocalLengthMm_TB.TabIndex = 0
        '
        'ImageHeightPixels_TB
        '
        Me.ImageHeightPixels_TB.Location = New System.Drawing.Point(131, 79)
        Me.ImageHeightPixels_TB.Name = "ImageHeightPixels_TB"
        Me.ImageHeightPixels_TB.Size = New System.Drawing.Size(46, 20)
        Me.ImageHeightPixels_TB.TabIndex = 18
        '
        'ImageWidthPixels_TB
        '
        Me.ImageWidthPixels_TB.Location = New System.Drawing.Point(131, 57)
        Me.ImageWidthPixels_TB.Name = "ImageWidthPixels_TB"
        Me.ImageWidthPixels_TB.Size = New System.Drawing.Size(46, 20)
        Me.ImageWidthPixels_TB.TabIndex = 19
        '
        'CamPixelSizeMicron_TB
        '
        Me.CamPixelSizeMicron_TB.Location = New System.Drawing.Point(131, 35)
        Me.CamPixelSizeMicron_TB.Name = "CamPixelSizeMicron_TB"
        Me.CamPixelSizeMicron_TB.Size = New System.Drawing.Size(46, 20)
        Me.CamPixelSizeMicron_TB.TabIndex = 20
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(6, 15)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(82, 13)
        Me.Label12.TabIndex = 21
        Me.Label12.Text = "Pixel scale (""/p)"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(6, 37)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(97, 13)
        Me.Label13.TabIndex = 22
        Me.Label13.Text = "Image size (arcmin)"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(6, 59)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(104, 13)
        Me.Label14.TabIndex = 23
        Me.Label14.Text = "Image size (degrees)"
        '
        'ImageSizeArcMin_TB
        '
        Me.ImageSizeArcMin_TB.Location = New System.Drawing.Point(115, 34)
        Me.ImageSizeArcMin_TB.Name = "ImageSizeArcMin_TB"
        Me.ImageSizeArcMin_TB.ReadOnly = True
        Me.ImageSizeArcMin_TB.Size = New System.Drawing.Size(75, 20)
        Me.ImageSizeArcMin_TB.TabIndex = 23
        '
        'ImageSizeDegrees_TB
        '
        Me.ImageSizeDegrees_TB.Location = New System.Drawing.Point(115, 56)
        Me.ImageSizeDegrees_TB.Name = "ImageSizeDegrees_TB"
        Me.ImageSizeDegrees_TB.ReadOnly = True
        Me.ImageSizeDegrees_TB.Size = New System.Drawing.Size(75, 20)
        Me.ImageSizeDegrees_TB.TabIndex = 22
        '
        'PixelScale_TB
        '
        Me.PixelScale_TB.Location = New System.Drawing.Point(115, 12)
        Me.PixelScale_TB.Name = "PixelScale_TB"
        Me.PixelScale_TB.ReadOnly = True
        Me.PixelScale_TB.Size = New System.Drawing.Size(75, 20)
        Me.PixelScale_TB.TabIndex = 21
        '
        'Binning_TB
        '
        Me.Binning_TB.Location = New System.Drawing.Point(131, 102)
        Me.Binning_TB.Name = "Binning_TB"
        Me.Binning_TB.Size = New System.Drawing.Size(46, 20)
        Me.Binning_TB.TabIndex = 22
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(11, 105)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(42, 13)
        Me.Label15.TabIndex = 21
        Me.Label15.Text = "Binning"
        '
        'Recalculate_Btn
        '
        Me.Recalculate_Btn.Location = New System.Drawing.Point(336, 107)
        Me.Recalculate_Btn.Name = "Recalculate_Btn"
        Me.Recalculate_Btn.Size = New System.Drawing.Size(75, 23)
        Me.Recalculate_Btn.TabIndex = 14
        Me.Recalculate_Btn.Text = "Recalculate"
        Me.Recalculate_Btn.UseVisualStyleBackColor = True
        '
        'Reset_Btn
        '
        Me.Reset_Btn.Location = New System.Drawing.Point(235, 107)
        Me.Reset_Btn.Name = "Reset_Btn"
        Me.Reset_Btn.Size = New System.Drawing.Size(75, 23)
        Me.Reset_Btn.TabIndex = 15
        Me.Reset_Btn.Text = "Reset"
        Me.Reset_Btn.UseVisualStyleBackColor = True
        '
        'IDCardStatsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(449, 260)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.StdDev_TB)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Mean_TB)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Median_TB)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Max_TB)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Min_TB)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Image_TB)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "IDCardStatsForm"
        Me.Text = "IDCardStatsForm"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents Image_TB As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Min_TB As TextBox
    Friend WithEvents Max_TB As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Median_TB As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Mean_TB As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents StdDev_TB As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents Label7 As Label
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents CamPixelSizeMicron_TB As TextBox
    Friend WithEvents ImageWidthPixels_TB As TextBox
    Friend WithEvents ImageHeightPixels_TB As TextBox
    Friend WithEvents TeleFocalLengthMm_TB As TextBox
    Friend WithEvents Label11 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents Label9 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents ImageSizeArcMin_TB As TextBox
    Friend WithEvents ImageSizeDegrees_TB As TextBox
    Friend WithEvents Label14 As Label
    Friend WithEvents PixelScale_TB As TextBox
    Friend WithEvents Label13 As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents Binning_TB As TextBox
    Friend WithEvents Label15 As Label
    Friend WithEvents Recalculate_Btn As Button
    Friend WithEvents Reset_Btn As Button
End Class
