<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DetectTransientsForm_old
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DetectTransientsForm_old))
        Me.ReferenceImage_Btn = New System.Windows.Forms.Button()
        Me.ReferenceImage_TB = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ScienceImage_TB = New System.Windows.Forms.TextBox()
        Me.ScienceImage_Btn = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.OpenScienceImage_CB = New System.Windows.Forms.CheckBox()
        Me.OpenWarpedImage_CB = New System.Windows.Forms.CheckBox()
        Me.OpenReferenceImage_CB = New System.Windows.Forms.CheckBox()
        Me.OpenSubtractedImage_CB = New System.Windows.Forms.CheckBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.SaturationLimit_UD = New System.Windows.Forms.NumericUpDown()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.BackgroundOrder_UD = New System.Windows.Forms.NumericUpDown()
        Me.BackgroundOrder_Lbl = New System.Windows.Forms.Label()
        Me.SpatialOrder_UD = New System.Windows.Forms.NumericUpDown()
        Me.KernelRadius_UD = New System.Windows.Forms.NumericUpDown()
        Me.SpatialVariationOrder_Lbl = New System.Windows.Forms.Label()
        Me.KernelRadius_Lbl = New System.Windows.Forms.Label()
        Me.ProcessSimple_Btn = New System.Windows.Forms.Button()
        Me.Cancel_Btn = New System.Windows.Forms.Button()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Status_TB = New System.Windows.Forms.TextBox()
        Me.DetectTransients_TC = New System.Windows.Forms.TabControl()
        Me.Simple_TP = New System.Windows.Forms.TabPage()
        Me.Advanced_TP = New System.Windows.Forms.TabPage()
        Me.CloseImageSet_Btn = New System.Windows.Forms.Button()
        Me.OpenImageSet_Btn = New System.Windows.Forms.Button()
        Me.Status2_TB = New System.Windows.Forms.TextBox()
        Me.CancelAdvanced_Btn = New System.Windows.Forms.Button()
        Me.ProcessAdvanced_Btn = New System.Windows.Forms.Button()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.ProcessedImagesFolder_TB = New System.Windows.Forms.TextBox()
        Me.ProcessedImagesFolder_Btn = New System.Windows.Forms.Button()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.ScienceImagesFolder_TB = New System.Windows.Forms.TextBox()
        Me.ScienceImagesFolder_Btn = New System.Windows.Forms.Button()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.ReferenceImagesFolder_TB = New System.Windows.Forms.TextBox()
        Me.ReferenceImagesFolder_Btn = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.SaturationLimit_UD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BackgroundOrder_UD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpatialOrder_UD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.KernelRadius_UD, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox4.SuspendLayout()
        Me.DetectTransients_TC.SuspendLayout()
        Me.Simple_TP.SuspendLayout()
        Me.Advanced_TP.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.SuspendLayout()
        '
        'ReferenceImage_Btn
        '
        Me.ReferenceImage_Btn.Location = New System.Drawing.Point(423, 18)
        Me.ReferenceImage_Btn.Name = "ReferenceImage_Btn"
        Me.ReferenceImage_Btn.Size = New System.Drawing.Size(43, 21)
        Me.ReferenceImage_Btn.TabIndex = 57
        Me.ReferenceImage_Btn.Text = "..."
        Me.ReferenceImage_Btn.UseVisualStyleBackColor = True
        '
        'ReferenceImage_TB
        '
        Me.ReferenceImage_TB.Location = New System.Drawing.Point(21, 19)
        Me.ReferenceImage_TB.Name = "ReferenceImage_TB"
        Me.ReferenceImage_TB.Size = New System.Drawing.Size(383, 20)
        Me.ReferenceImage_TB.TabIndex = 58
        Me.ReferenceImage_TB.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.ScienceImage_TB)
        Me.GroupBox1.Controls.Add(Me.ScienceImage_Btn)
        Me.GroupBox1.Location = New System.Drawing.Point(6, 74)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(486, 54)
        Me.GroupBox1.TabIndex = 63
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Science image to subtract"
        '
        'ScienceImage_TB
        '
        Me.ScienceImage_TB.Location = New System.Drawing.Point(21, 19)
        Me.ScienceImage_TB.Name = "ScienceImage_TB"
        Me.ScienceImage_TB.Size = New System.Drawing.Size(383, 20)
        Me.ScienceImage_TB.TabIndex = 60
        Me.ScienceImage_TB.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ScienceImage_Btn
        '
        Me.ScienceImage_Btn.Location = New System.Drawing.Point(423, 18)
        Me.ScienceImage_Btn.Name = "ScienceImage_Btn"
        Me.ScienceImage_Btn.Size = New System.Drawing.Size(43, 21)
        Me.ScienceImage_Btn.TabIndex = 59
        Me.ScienceImage_Btn.Text = "..."
        Me.ScienceImage_Btn.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.OpenScienceImage_CB)
        Me.GroupBox2.Controls.Add(Me.OpenWarpedImage_CB)
        Me.GroupBox2.Controls.Add(Me.OpenReferenceImage_CB)
        Me.GroupBox2.Controls.Add(Me.OpenSubtractedImage_CB)
        Me.GroupBox2.Location = New System.Drawing.Point(248, 142)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(244, 120)
        Me.GroupBox2.TabIndex = 64
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "After processing, automatically open: "
        '
        'OpenScienceImage_CB
        '
        Me.OpenScienceImage_CB.AutoSize = True
        Me.OpenScienceImage_CB.Location = New System.Drawing.Point(11, 45)
        Me.OpenScienceImage_CB.Name = "OpenScienceImage_CB"
        Me.OpenScienceImage_CB.Size = New System.Drawing.Size(96, 17)
        Me.OpenScienceImage_CB.TabIndex = 71
        Me.OpenScienceImage_CB.Text = "Science image"
        Me.OpenScienceImage_CB.UseVisualStyleBackColor = True
        '
        'OpenWarpedImage_CB
        '
        Me.OpenWarpedImage_CB.AutoSize = True
        Me.OpenWarpedImage_CB.Location = New System.Drawing.Point(11, 68)
        Me.OpenWarpedImage_CB.Name = "OpenWarpedImage_CB"
        Me.OpenWarpedImage_CB.Size = New System.Drawing.Size(135, 17)
        Me.OpenWarpedImage_CB.TabIndex = 70
        Me.OpenWarpedImage_CB.Text = "Warped science image"
        Me.OpenWarpedImage_CB.UseVisualStyleBackColor = True
        '
        'OpenReferenceImage_CB
        '
        Me.OpenReferenceImage_CB.AutoSize = True
        Me.OpenReferenceImage_CB.Location = New System.Drawing.Point(11, 22)
        Me.OpenReferenceImage_CB.Name = "OpenReferenceImage_CB"
        Me.OpenReferenceImage_CB.Size = New System.Drawing.Size(107, 17)
        Me.OpenReferenceImage_CB.TabIndex = 69
        Me.OpenReferenceImage_CB.Text = "Reference image"
        Me.OpenReferenceImage_CB.UseVisualStyleBackColor = True
        '
        'OpenSubtractedImage_CB
        '
        Me.OpenSubtractedImage_CB.AutoSize = True
        Me.OpenSubtractedImage_CB.Location = New System.Drawing.Point(11, 91)
        Me.OpenSubtractedImage_CB.Name = "OpenSubtractedImage_CB"
        Me.OpenSubtractedImage_CB.Size = New System.Drawing.Size(109, 17)
        Me.OpenSubtractedImage_CB.TabIndex = 68
        Me.OpenSubtractedImage_CB.Text = "Subtracted image"
        Me.OpenSubtractedImage_CB.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.SaturationLimit_UD)
        Me.GroupBox3.Controls.Add(Me.Label1)
        Me.GroupBox3.Controls.Add(Me.BackgroundOrder_UD)
        Me.GroupBox3.Controls.Add(Me.BackgroundOrder_Lbl)
        Me.GroupBox3.Controls.Add(Me.SpatialOrder_UD)
        Me.GroupBox3.Controls.Add(Me.KernelRadius_UD)
        Me.GroupBox3.Controls.Add(Me.SpatialVariationOrder_Lbl)
        Me.GroupBox3.Controls.Add(Me.KernelRadius_Lbl)
        Me.GroupBox3.Location = New System.Drawing.Point(6, 142)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(227, 120)
        Me.GroupBox3.TabIndex = 65
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Subtraction parameters"
        '
        'SaturationLimit_UD
        '
        Me.SaturationLimit_UD.Increment = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.SaturationLimit_UD.Location = New System.Drawing.Point(132, 90)
        Me.SaturationLimit_UD.Maximum = New Decimal(New Integer() {500000, 0, 0, 0})
        Me.SaturationLimit_UD.Name = "SaturationLimit_UD"
        Me.SaturationLimit_UD.Size = New System.Drawing.Size(72, 20)
        Me.SaturationLimit_UD.TabIndex = 72
        Me.SaturationLimit_UD.Value = New Decimal(New Integer() {40000, 0, 0, 0})
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 92)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(110, 13)
        Me.Label1.TabIndex = 71
        Me.Label1.Text = "Saturation limit (ADU):"
        '
        'BackgroundOrder_UD
        '
        Me.BackgroundOrder_UD.Location = New System.Drawing.Point(163, 44)
        Me.BackgroundOrder_UD.Maximum = New Decimal(New Integer() {3, 0, 0, 0})
        Me.BackgroundOrder_UD.Name = "BackgroundOrder_UD"
        Me.BackgroundOrder_UD.Size = New System.Drawing.Size(41, 20)
        Me.BackgroundOrder_UD.TabIndex = 70
        Me.BackgroundOrder_UD.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'BackgroundOrder_Lbl
        '
        Me.BackgroundOrder_Lbl.AutoSize = True
        Me.BackgroundOrder_Lbl.Location = New System.Drawing.Point(16, 46)
        Me.BackgroundOrder_Lbl.Name = "BackgroundOrder_Lbl"
        Me.BackgroundOrder_Lbl.Size = New System.Drawing.Size(95, 13)
        Me.BackgroundOrder_Lbl.TabIndex = 69
        Me.BackgroundOrder_Lbl.Text = "Background order:"
        '
        'SpatialOrder_UD
        '
        Me.SpatialOrder_UD.Location = New System.Drawing.Point(163, 67)
        Me.SpatialOrder_UD.Maximum = New Decimal(New Integer() {3, 0, 0, 0})
        Me.SpatialOrder_UD.Name = "SpatialOrder_UD"
        Me.SpatialOrder_UD.Size = New System.Drawing.Size(41, 20)
        Me.SpatialOrder_UD.TabIndex = 66
        Me.SpatialOrder_UD.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'KernelRadius_UD
        '
        Me.KernelRadius_UD.Location = New System.Drawing.Point(163, 21)
        Me.KernelRadius_UD.Maximum = New Decimal(New Integer() {15, 0, 0, 0})
        Me.KernelRadius_UD.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.KernelRadius_UD.Name = "KernelRadius_UD"
        Me.KernelRadius_UD.Size = New System.Drawing.Size(41, 20)
        Me.KernelRadius_UD.TabIndex = 65
        Me.KernelRadius_UD.Value = New Decimal(New Integer() {11, 0, 0, 0})
        '
        'SpatialVariationOrder_Lbl
        '
        Me.SpatialVariationOrder_Lbl.AutoSize = True
        Me.SpatialVariationOrder_Lbl.Location = New System.Drawing.Point(16, 69)
        Me.SpatialVariationOrder_Lbl.Name = "SpatialVariationOrder_Lbl"
        Me.SpatialVariationOrder_Lbl.Size = New System.Drawing.Size(112, 13)
        Me.SpatialVariationOrder_Lbl.TabIndex = 64
        Me.SpatialVariationOrder_Lbl.Text = "Spatial variation order:"
        '
        'KernelRadius_Lbl
        '
        Me.KernelRadius_Lbl.AutoSize = True
        Me.KernelRadius_Lbl.Location = New System.Drawing.Point(16, 23)
        Me.KernelRadius_Lbl.Name = "KernelRadius_Lbl"
        Me.KernelRadius_Lbl.Size = New System.Drawing.Size(71, 13)
        Me.KernelRadius_Lbl.TabIndex = 63
        Me.KernelRadius_Lbl.Text = "Kernel radius:"
        '
        'ProcessSimple_Btn
        '
        Me.ProcessSimple_Btn.Location = New System.Drawing.Point(86, 270)
        Me.ProcessSimple_Btn.Name = "ProcessSimple_Btn"
        Me.ProcessSimple_Btn.Size = New System.Drawing.Size(115, 31)
        Me.ProcessSimple_Btn.TabIndex = 66
        Me.ProcessSimple_Btn.Text = "Process"
        Me.ProcessSimple_Btn.UseVisualStyleBackColor = True
        '
        'Cancel_Btn
        '
        Me.Cancel_Btn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Btn.Location = New System.Drawing.Point(284, 270)
        Me.Cancel_Btn.Name = "Cancel_Btn"
        Me.Cancel_Btn.Size = New System.Drawing.Size(115, 31)
        Me.Cancel_Btn.TabIndex = 67
        Me.Cancel_Btn.Text = "Cancel"
        Me.Cancel_Btn.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.ReferenceImage_TB)
        Me.GroupBox4.Controls.Add(Me.ReferenceImage_Btn)
        Me.GroupBox4.Location = New System.Drawing.Point(6, 6)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(486, 54)
        Me.GroupBox4.TabIndex = 68
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Reference image "
        '
        'Status_TB
        '
        Me.Status_TB.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Status_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Status_TB.Location = New System.Drawing.Point(6, 310)
        Me.Status_TB.Multiline = True
        Me.Status_TB.Name = "Status_TB"
        Me.Status_TB.ReadOnly = True
        Me.Status_TB.Size = New System.Drawing.Size(486, 34)
        Me.Status_TB.TabIndex = 69
        '
        'DetectTransients_TC
        '
        Me.DetectTransients_TC.Controls.Add(Me.Simple_TP)
        Me.DetectTransients_TC.Controls.Add(Me.Advanced_TP)
        Me.DetectTransients_TC.Location = New System.Drawing.Point(3, 3)
        Me.DetectTransients_TC.Name = "DetectTransients_TC"
        Me.DetectTransients_TC.SelectedIndex = 0
        Me.DetectTransients_TC.Size = New System.Drawing.Size(512, 379)
        Me.DetectTransients_TC.TabIndex = 70
        '
        'Simple_TP
        '
        Me.Simple_TP.Controls.Add(Me.Status_TB)
        Me.Simple_TP.Controls.Add(Me.GroupBox4)
        Me.Simple_TP.Controls.Add(Me.GroupBox1)
        Me.Simple_TP.Controls.Add(Me.Cancel_Btn)
        Me.Simple_TP.Controls.Add(Me.GroupBox2)
        Me.Simple_TP.Controls.Add(Me.ProcessSimple_Btn)
        Me.Simple_TP.Controls.Add(Me.GroupBox3)
        Me.Simple_TP.Location = New System.Drawing.Point(4, 22)
        Me.Simple_TP.Name = "Simple_TP"
        Me.Simple_TP.Padding = New System.Windows.Forms.Padding(3)
        Me.Simple_TP.Size = New System.Drawing.Size(504, 353)
        Me.Simple_TP.TabIndex = 0
        Me.Simple_TP.Text = "Simple"
        Me.Simple_TP.UseVisualStyleBackColor = True
        '
        'Advanced_TP
        '
        Me.Advanced_TP.Controls.Add(Me.CloseImageSet_Btn)
        Me.Advanced_TP.Controls.Add(Me.OpenImageSet_Btn)
        Me.Advanced_TP.Controls.Add(Me.Status2_TB)
        Me.Advanced_TP.Controls.Add(Me.CancelAdvanced_Btn)
        Me.Advanced_TP.Controls.Add(Me.ProcessAdvanced_Btn)
        Me.Advanced_TP.Controls.Add(Me.GroupBox7)
        Me.Advanced_TP.Controls.Add(Me.GroupBox6)
        Me.Advanced_TP.Controls.Add(Me.GroupBox5)
        Me.Advanced_TP.Location = New System.Drawing.Point(4, 22)
        Me.Advanced_TP.Name = "Advanced_TP"
        Me.Advanced_TP.Padding = New System.Windows.Forms.Padding(3)
        Me.Advanced_TP.Size = New System.Drawing.Size(504, 353)
        Me.Advanced_TP.TabIndex = 1
        Me.Advanced_TP.Text = "Advanced"
        Me.Advanced_TP.UseVisualStyleBackColor = True
        '
        'CloseImageSet_Btn
        '
        Me.CloseImageSet_Btn.Location = New System.Drawing.Point(257, 248)
        Me.CloseImageSet_Btn.Name = "CloseImageSet_Btn"
        Me.CloseImageSet_Btn.Size = New System.Drawing.Size(100, 31)
        Me.CloseImageSet_Btn.TabIndex = 76
        Me.CloseImageSet_Btn.Text = "Close image set"
        Me.CloseImageSet_Btn.UseVisualStyleBackColor = True
        '
        'OpenImageSet_Btn
        '
        Me.OpenImageSet_Btn.Location = New System.Drawing.Point(142, 248)
        Me.OpenImageSet_Btn.Name = "OpenImageSet_Btn"
        Me.OpenImageSet_Btn.Size = New System.Drawing.Size(100, 31)
        Me.OpenImageSet_Btn.TabIndex = 75
        Me.OpenImageSet_Btn.Text = "Open image set"
        Me.OpenImageSet_Btn.UseVisualStyleBackColor = True
        '
        'Status2_TB
        '
        Me.Status2_TB.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Status2_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Status2_TB.Location = New System.Drawing.Point(9, 298)
        Me.Status2_TB.Multiline = True
        Me.Status2_TB.Name = "Status2_TB"
        Me.Status2_TB.ReadOnly = True
        Me.Status2_TB.Size = New System.Drawing.Size(486, 34)
        Me.Status2_TB.TabIndex = 74
        '
        'CancelAdvanced_Btn
        '
        Me.CancelAdvanced_Btn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelAdvanced_Btn.Location = New System.Drawing.Point(372, 248)
        Me.CancelAdvanced_Btn.Name = "CancelAdvanced_Btn"
        Me.CancelAdvanced_Btn.Size = New System.Drawing.Size(100, 31)
        Me.CancelAdvanced_Btn.TabIndex = 73
        Me.CancelAdvanced_Btn.Text = "Cancel"
        Me.CancelAdvanced_Btn.UseVisualStyleBackColor = True
        '
        'ProcessAdvanced_Btn
        '
        Me.ProcessAdvanced_Btn.Location = New System.Drawing.Point(27, 248)
        Me.ProcessAdvanced_Btn.Name = "ProcessAdvanced_Btn"
        Me.ProcessAdvanced_Btn.Size = New System.Drawing.Size(100, 31)
        Me.ProcessAdvanced_Btn.TabIndex = 72
        Me.ProcessAdvanced_Btn.Text = "Process"
        Me.ProcessAdvanced_Btn.UseVisualStyleBackColor = True
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.ProcessedImagesFolder_TB)
        Me.GroupBox7.Controls.Add(Me.ProcessedImagesFolder_Btn)
        Me.GroupBox7.Location = New System.Drawing.Point(6, 174)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(486, 54)
        Me.GroupBox7.TabIndex = 71
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Processed images folder "
        '
        'ProcessedImagesFolder_TB
        '
        Me.ProcessedImagesFolder_TB.Location = New System.Drawing.Point(21, 19)
        Me.ProcessedImagesFolder_TB.Name = "ProcessedImagesFolder_TB"
        Me.ProcessedImagesFolder_TB.Size = New System.Drawing.Size(383, 20)
        Me.ProcessedImagesFolder_TB.TabIndex = 58
        Me.ProcessedImagesFolder_TB.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ProcessedImagesFolder_Btn
        '
        Me.ProcessedImagesFolder_Btn.Location = New System.Drawing.Point(423, 18)
        Me.ProcessedImagesFolder_Btn.Name = "ProcessedImagesFolder_Btn"
        Me.ProcessedImagesFolder_Btn.Size = New System.Drawing.Size(43, 21)
        Me.ProcessedImagesFolder_Btn.TabIndex = 57
        Me.ProcessedImagesFolder_Btn.Text = "..."
        Me.ProcessedImagesFolder_Btn.UseVisualStyleBackColor = True
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.ScienceImagesFolder_TB)
        Me.GroupBox6.Controls.Add(Me.ScienceImagesFolder_Btn)
        Me.GroupBox6.Location = New System.Drawing.Point(6, 94)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(486, 54)
        Me.GroupBox6.TabIndex = 70
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Science images folder "
        '
        'ScienceImagesFolder_TB
        '
        Me.ScienceImagesFolder_TB.Location = New System.Drawing.Point(21, 19)
        Me.ScienceImagesFolder_TB.Name = "ScienceImagesFolder_TB"
        Me.ScienceImagesFolder_TB.Size = New System.Drawing.Size(383, 20)
        Me.ScienceImagesFolder_TB.TabIndex = 58
        Me.ScienceImagesFolder_TB.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ScienceImagesFolder_Btn
        '
        Me.ScienceImagesFolder_Btn.Location = New System.Drawing.Point(423, 18)
        Me.ScienceImagesFolder_Btn.Name = "ScienceImagesFolder_Btn"
        Me.ScienceImagesFolder_Btn.Size = New System.Drawing.Size(43, 21)
        Me.ScienceImagesFolder_Btn.TabIndex = 57
        Me.ScienceImagesFolder_Btn.Text = "..."
        Me.ScienceImagesFolder_Btn.UseVisualStyleBackColor = True
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.ReferenceImagesFolder_TB)
        Me.GroupBox5.Controls.Add(Me.ReferenceImagesFolder_Btn)
        Me.GroupBox5.Location = New System.Drawing.Point(6, 16)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(486, 54)
        Me.GroupBox5.TabIndex = 69
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Reference images folder "
        '
        'ReferenceImagesFolder_TB
        '
        Me.ReferenceImagesFolder_TB.Location = New System.Drawing.Point(21, 19)
        Me.ReferenceImagesFolder_TB.Name = "ReferenceImagesFolder_TB"
        Me.ReferenceImagesFolder_TB.Size = New System.Drawing.Size(383, 20)
        Me.ReferenceImagesFolder_TB.TabIndex = 58
        Me.ReferenceImagesFolder_TB.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ReferenceImagesFolder_Btn
        '
        Me.ReferenceImagesFolder_Btn.Location = New System.Drawing.Point(423, 18)
        Me.ReferenceImagesFolder_Btn.Name = "ReferenceImagesFolder_Btn"
        Me.ReferenceImagesFolder_Btn.Size = New System.Drawing.Size(43, 21)
        Me.ReferenceImagesFolder_Btn.TabIndex = 57
        Me.ReferenceImagesFolder_Btn.Text = "..."
        Me.ReferenceImagesFolder_Btn.UseVisualStyleBackColor = True
        '
        'DetectTransientsForm
        '
        Me.AcceptButton = Me.ProcessSimple_Btn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Btn
        Me.ClientSize = New System.Drawing.Size(520, 385)
        Me.Controls.Add(Me.DetectTransients_TC)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DetectTransientsForm"
        Me.Text = "Detect Transients"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        CType(Me.SaturationLimit_UD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BackgroundOrder_UD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpatialOrder_UD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.KernelRadius_UD, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.DetectTransients_TC.ResumeLayout(False)
        Me.Simple_TP.ResumeLayout(False)
        Me.Simple_TP.PerformLayout()
        Me.Advanced_TP.ResumeLayout(False)
        Me.Advanced_TP.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ReferenceImage_Btn As Button
    Friend WithEvents ReferenceImage_TB As TextBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents ProcessSimple_Btn As Button
    Friend WithEvents Cancel_Btn As Button
    Friend WithEvents KernelRadius_Lbl As Label
    Friend WithEvents SpatialOrder_UD As NumericUpDown
    Friend WithEvents KernelRadius_UD As NumericUpDown
    Friend WithEvents SpatialVariationOrder_Lbl As Label
    Friend WithEvents OpenSubtractedImage_CB As CheckBox
    Friend WithEvents GroupBox4 As GroupBox
    Public WithEvents Status_TB As TextBox
    Friend WithEvents BackgroundOrder_UD As NumericUpDown
    Friend WithEvents BackgroundOrder_Lbl As Label
    Friend WithEvents DetectTransients_TC As TabControl
    Friend WithEvents Simple_TP As TabPage
    Friend WithEvents Advanced_TP As TabPage
    Friend WithEvents ScienceImage_TB As TextBox
    Friend WithEvents ScienceImage_Btn As Button
    Friend WithEvents OpenScienceImage_CB As CheckBox
    Friend WithEvents OpenWarpedImage_CB As CheckBox
    Friend WithEvents OpenReferenceImage_CB As CheckBox
    Friend WithEvents GroupBox5 As GroupBox
    Friend WithEvents ReferenceImagesFolder_TB As TextBox
    Friend WithEvents ReferenceImagesFolder_Btn As Button
    Friend WithEvents OpenImageSet_Btn As Button
    Public WithEvents Status2_TB As TextBox
    Friend WithEvents CancelAdvanced_Btn As Button
    Friend WithEvents ProcessAdvanced_Btn As Button
    Friend WithEvents GroupBox7 As GroupBox
    Friend WithEvents ProcessedImagesFolder_TB As TextBox
    Friend WithEvents ProcessedImagesFolder_Btn As Button
    Friend WithEvents GroupBox6 As GroupBox
    Friend WithEvents ScienceImagesFolder_TB As TextBox
    Friend WithEvents ScienceImagesFolder_Btn As Button
    Friend WithEvents CloseImageSet_Btn As Button
    Friend WithEvents SaturationLimit_UD As NumericUpDown
    Friend WithEvents Label1 As Label
End Class
