Partial Class ImageMathForm
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ImageMathForm))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.RemoveHotPixels_CB = New System.Windows.Forms.CheckBox()
        Me.Derotate_CB = New System.Windows.Forms.CheckBox()
        Me.Stack_CB = New System.Windows.Forms.CheckBox()
        Me.Normalize_CB = New System.Windows.Forms.CheckBox()
        Me.SigmaValue_TB = New System.Windows.Forms.TextBox()
        Me.Sigma2_Lbl = New System.Windows.Forms.Label()
        Me.Sigma1_Lbl = New System.Windows.Forms.Label()
        Me.Calculate_Btn = New System.Windows.Forms.Button()
        Me.MathMethod_CB = New System.Windows.Forms.ComboBox()
        Me.SelectedFiles_LB = New System.Windows.Forms.ListBox()
        Me.AddOpenImages_Btn = New System.Windows.Forms.Button()
        Me.SelectedFiles_Lbl = New System.Windows.Forms.Label()
        Me.Status_TB = New System.Windows.Forms.TextBox()
        Me.RemoveImage_Btn = New System.Windows.Forms.Button()
        Me.AddFiles_Btn = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.Image_Calculate_Btn = New System.Windows.Forms.Button()
        Me.Scalar_Lbl = New System.Windows.Forms.Label()
        Me.Image_Scalar_TB = New System.Windows.Forms.TextBox()
        Me.Image_MathOperator_CB = New System.Windows.Forms.ComboBox()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.Image_AddFile_Btn = New System.Windows.Forms.Button()
        Me.Image_AddOpenImage_Btn = New System.Windows.Forms.Button()
        Me.Image_TB = New System.Windows.Forms.TextBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Images_Calculate_Btn = New System.Windows.Forms.Button()
        Me.Images_MathOperator_CB = New System.Windows.Forms.ComboBox()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.Image2_AddFile_Btn = New System.Windows.Forms.Button()
        Me.Image2_AddOpenImage_Btn = New System.Windows.Forms.Button()
        Me.Image2_TB = New System.Windows.Forms.TextBox()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.Image1_AddFile_Btn = New System.Windows.Forms.Button()
        Me.Image1_AddOpenImage_Btn = New System.Windows.Forms.Button()
        Me.Image1_TB = New System.Windows.Forms.TextBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.AdvancedFolder_CombinedFileName_TB = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.AdvancedFolder_Abort_Btn = New System.Windows.Forms.Button()
        Me.Status3_TB = New System.Windows.Forms.TextBox()
        Me.GroupBox12 = New System.Windows.Forms.GroupBox()
        Me.AdvancedFolder_Grouping_UD = New System.Windows.Forms.NumericUpDown()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.AdvancedFolder_Calculate_Btn = New System.Windows.Forms.Button()
        Me.GroupBox11 = New System.Windows.Forms.GroupBox()
        Me.AdvancedFolder_RemoveHotPixels_CB = New System.Windows.Forms.CheckBox()
        Me.AdvancedFolder_Derotate_CB = New System.Windows.Forms.CheckBox()
        Me.AdvancedFolder_Stack_CB = New System.Windows.Forms.CheckBox()
        Me.AdvancedFolder_Normalize_CB = New System.Windows.Forms.CheckBox()
        Me.AdvancedFolder_SigmaValue_TB = New System.Windows.Forms.TextBox()
        Me.AdvancedFolder_SigmaLabel2_Lbl = New System.Windows.Forms.Label()
        Me.AdvancedFolder_SigmaLabel1_Lbl = New System.Windows.Forms.Label()
        Me.AdvancedFolder_MathOperator_CB = New System.Windows.Forms.ComboBox()
        Me.AdvancedFolder_DestinationFolder_TB = New System.Windows.Forms.TextBox()
        Me.AdvancedFolder_DestinationFolder_Btn = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.AdvancedFolder_SourceFolder_TB = New System.Windows.Forms.TextBox()
        Me.AdvancedFolder_SourceFolder_Btn = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.Binning_SelectedFiles_LB = New System.Windows.Forms.ListBox()
        Me.Binning_AddFiles_Btn = New System.Windows.Forms.Button()
        Me.GroupBox10 = New System.Windows.Forms.GroupBox()
        Me.BinningAverage_RB = New System.Windows.Forms.RadioButton()
        Me.BinningSum_RB = New System.Windows.Forms.RadioButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Binning_Calculate_Btn = New System.Windows.Forms.Button()
        Me.BinningMethod_CB = New System.Windows.Forms.ComboBox()
        Me.Binning_RemoveImage_Btn = New System.Windows.Forms.Button()
        Me.Binning_AddOpenImages_Btn = New System.Windows.Forms.Button()
        Me.Status2_TB = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.GroupBox12.SuspendLayout()
        CType(Me.AdvancedFolder_Grouping_UD, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox11.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.GroupBox10.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.RemoveHotPixels_CB)
        Me.GroupBox1.Controls.Add(Me.Derotate_CB)
        Me.GroupBox1.Controls.Add(Me.Stack_CB)
        Me.GroupBox1.Controls.Add(Me.Normalize_CB)
        Me.GroupBox1.Controls.Add(Me.SigmaValue_TB)
        Me.GroupBox1.Controls.Add(Me.Sigma2_Lbl)
        Me.GroupBox1.Controls.Add(Me.Sigma1_Lbl)
        Me.GroupBox1.Controls.Add(Me.Calculate_Btn)
        Me.GroupBox1.Controls.Add(Me.MathMethod_CB)
        Me.GroupBox1.Location = New System.Drawing.Point(9, 69)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(138, 192)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Math operator"
        '
        'RemoveHotPixels_CB
        '
        Me.RemoveHotPixels_CB.AutoSize = True
        Me.RemoveHotPixels_CB.Location = New System.Drawing.Point(14, 135)
        Me.RemoveHotPixels_CB.Name = "RemoveHotPixels_CB"
        Me.RemoveHotPixels_CB.Size = New System.Drawing.Size(113, 17)
        Me.RemoveHotPixels_CB.TabIndex = 14
        Me.RemoveHotPixels_CB.Text = "Remove hot pixels"
        Me.RemoveHotPixels_CB.UseVisualStyleBackColor = True
        '
        'Derotate_CB
        '
        Me.Derotate_CB.AutoSize = True
        Me.Derotate_CB.Location = New System.Drawing.Point(14, 99)
        Me.Derotate_CB.Name = "Derotate_CB"
        Me.Derotate_CB.Size = New System.Drawing.Size(67, 17)
        Me.Derotate_CB.TabIndex = 13
        Me.Derotate_CB.Text = "Derotate"
        Me.Derotate_CB.UseVisualStyleBackColor = True
        '
        'Stack_CB
        '
        Me.Stack_CB.AutoSize = True
        Me.Stack_CB.Location = New System.Drawing.Point(14, 117)
        Me.Stack_CB.Name = "Stack_CB"
        Me.Stack_CB.Size = New System.Drawing.Size(54, 17)
        Me.Stack_CB.TabIndex = 12
        Me.Stack_CB.Text = "Stack"
        Me.Stack_CB.UseVisualStyleBackColor = True
        '
        'Normalize_CB
        '
        Me.Normalize_CB.AutoSize = True
        Me.Normalize_CB.Location = New System.Drawing.Point(14, 81)
        Me.Normalize_CB.Name = "Normalize_CB"
        Me.Normalize_CB.Size = New System.Drawing.Size(72, 17)
        Me.Normalize_CB.TabIndex = 9
        Me.Normalize_CB.Text = "Normalize"
        Me.Normalize_CB.UseVisualStyleBackColor = True
        '
        'SigmaValue_TB
        '
        Me.SigmaValue_TB.Location = New System.Drawing.Point(53, 49)
        Me.SigmaValue_TB.Name = "SigmaValue_TB"
        Me.SigmaValue_TB.Size = New System.Drawing.Size(66, 20)
        Me.SigmaValue_TB.TabIndex = 9
        Me.SigmaValue_TB.Text = "3.0"
        '
        'Sigma2_Lbl
        '
        Me.Sigma2_Lbl.AutoSize = True
        Me.Sigma2_Lbl.Location = New System.Drawing.Point(11, 60)
        Me.Sigma2_Lbl.Name = "Sigma2_Lbl"
        Me.Sigma2_Lbl.Size = New System.Drawing.Size(36, 13)
        Me.Sigma2_Lbl.TabIndex = 11
        Me.Sigma2_Lbl.Text = "value:"
        '
        'Sigma1_Lbl
        '
        Me.Sigma1_Lbl.AutoSize = True
        Me.Sigma1_Lbl.Location = New System.Drawing.Point(11, 46)
        Me.Sigma1_Lbl.Name = "Sigma1_Lbl"
        Me.Sigma1_Lbl.Size = New System.Drawing.Size(36, 13)
        Me.Sigma1_Lbl.TabIndex = 10
        Me.Sigma1_Lbl.Text = "Sigma"
        '
        'Calculate_Btn
        '
        Me.Calculate_Btn.Location = New System.Drawing.Point(14, 163)
        Me.Calculate_Btn.Name = "Calculate_Btn"
        Me.Calculate_Btn.Size = New System.Drawing.Size(105, 23)
        Me.Calculate_Btn.TabIndex = 4
        Me.Calculate_Btn.Text = "Calculate"
        Me.Calculate_Btn.UseVisualStyleBackColor = True
        '
        'MathMethod_CB
        '
        Me.MathMethod_CB.FormattingEnabled = True
        Me.MathMethod_CB.Items.AddRange(New Object() {"Sum", "Mean", "Median", "Sigma Mean"})
        Me.MathMethod_CB.Location = New System.Drawing.Point(14, 19)
        Me.MathMethod_CB.Name = "MathMethod_CB"
        Me.MathMethod_CB.Size = New System.Drawing.Size(105, 21)
        Me.MathMethod_CB.TabIndex = 4
        '
        'SelectedFiles_LB
        '
        Me.SelectedFiles_LB.FormattingEnabled = True
        Me.SelectedFiles_LB.HorizontalScrollbar = True
        Me.SelectedFiles_LB.Location = New System.Drawing.Point(156, 23)
        Me.SelectedFiles_LB.Name = "SelectedFiles_LB"
        Me.SelectedFiles_LB.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.SelectedFiles_LB.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.SelectedFiles_LB.Size = New System.Drawing.Size(319, 264)
        Me.SelectedFiles_LB.TabIndex = 1
        '
        'AddOpenImages_Btn
        '
        Me.AddOpenImages_Btn.Location = New System.Drawing.Point(20, 37)
        Me.AddOpenImages_Btn.Name = "AddOpenImages_Btn"
        Me.AddOpenImages_Btn.Size = New System.Drawing.Size(115, 23)
        Me.AddOpenImages_Btn.TabIndex = 3
        Me.AddOpenImages_Btn.Text = "Add open images..."
        Me.AddOpenImages_Btn.UseVisualStyleBackColor = True
        '
        'SelectedFiles_Lbl
        '
        Me.SelectedFiles_Lbl.AutoSize = True
        Me.SelectedFiles_Lbl.Location = New System.Drawing.Point(277, 6)
        Me.SelectedFiles_Lbl.Name = "SelectedFiles_Lbl"
        Me.SelectedFiles_Lbl.Size = New System.Drawing.Size(85, 13)
        Me.SelectedFiles_Lbl.TabIndex = 6
        Me.SelectedFiles_Lbl.Text = "Selected images"
        '
        'Status_TB
        '
        Me.Status_TB.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Status_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Status_TB.Location = New System.Drawing.Point(4, 294)
        Me.Status_TB.Multiline = True
        Me.Status_TB.Name = "Status_TB"
        Me.Status_TB.ReadOnly = True
        Me.Status_TB.Size = New System.Drawing.Size(471, 34)
        Me.Status_TB.TabIndex = 7
        '
        'RemoveImage_Btn
        '
        Me.RemoveImage_Btn.Location = New System.Drawing.Point(9, 267)
        Me.RemoveImage_Btn.Name = "RemoveImage_Btn"
        Me.RemoveImage_Btn.Size = New System.Drawing.Size(138, 21)
        Me.RemoveImage_Btn.TabIndex = 5
        Me.RemoveImage_Btn.Text = "Remove from list"
        Me.RemoveImage_Btn.UseVisualStyleBackColor = True
        '
        'AddFiles_Btn
        '
        Me.AddFiles_Btn.Location = New System.Drawing.Point(20, 9)
        Me.AddFiles_Btn.Name = "AddFiles_Btn"
        Me.AddFiles_Btn.Size = New System.Drawing.Size(115, 23)
        Me.AddFiles_Btn.TabIndex = 8
        Me.AddFiles_Btn.Text = "Add files..."
        Me.AddFiles_Btn.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Location = New System.Drawing.Point(2, 6)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(487, 359)
        Me.TabControl1.TabIndex = 9
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.GroupBox6)
        Me.TabPage1.Controls.Add(Me.GroupBox2)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(479, 333)
        Me.TabPage1.TabIndex = 1
        Me.TabPage1.Text = "Standard"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.Image_Calculate_Btn)
        Me.GroupBox6.Controls.Add(Me.Scalar_Lbl)
        Me.GroupBox6.Controls.Add(Me.Image_Scalar_TB)
        Me.GroupBox6.Controls.Add(Me.Image_MathOperator_CB)
        Me.GroupBox6.Controls.Add(Me.GroupBox9)
        Me.GroupBox6.Location = New System.Drawing.Point(3, 6)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(467, 135)
        Me.GroupBox6.TabIndex = 3
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Involving 1 image"
        '
        'Image_Calculate_Btn
        '
        Me.Image_Calculate_Btn.Location = New System.Drawing.Point(186, 106)
        Me.Image_Calculate_Btn.Name = "Image_Calculate_Btn"
        Me.Image_Calculate_Btn.Size = New System.Drawing.Size(105, 23)
        Me.Image_Calculate_Btn.TabIndex = 14
        Me.Image_Calculate_Btn.Text = "Calculate"
        Me.Image_Calculate_Btn.UseVisualStyleBackColor = True
        '
        'Scalar_Lbl
        '
        Me.Scalar_Lbl.AutoSize = True
        Me.Scalar_Lbl.Location = New System.Drawing.Point(395, 33)
        Me.Scalar_Lbl.Name = "Scalar_Lbl"
        Me.Scalar_Lbl.Size = New System.Drawing.Size(37, 13)
        Me.Scalar_Lbl.TabIndex = 16
        Me.Scalar_Lbl.Text = "Scalar"
        '
        'Image_Scalar_TB
        '
        Me.Image_Scalar_TB.Location = New System.Drawing.Point(379, 50)
        Me.Image_Scalar_TB.Name = "Image_Scalar_TB"
        Me.Image_Scalar_TB.Size = New System.Drawing.Size(70, 20)
        Me.Image_Scalar_TB.TabIndex = 15
        '
        'Image_MathOperator_CB
        '
        Me.Image_MathOperator_CB.FormattingEnabled = True
        Me.Image_MathOperator_CB.Items.AddRange(New Object() {"Add scalar", "Subtract scalar", "Multiply by scalar", "Divide by scalar", "Remove hot pixels"})
        Me.Image_MathOperator_CB.Location = New System.Drawing.Point(224, 50)
        Me.Image_MathOperator_CB.Name = "Image_MathOperator_CB"
        Me.Image_MathOperator_CB.Size = New System.Drawing.Size(143, 21)
        Me.Image_MathOperator_CB.TabIndex = 14
        '
        'GroupBox9
        '
        Me.GroupBox9.Controls.Add(Me.Image_AddFile_Btn)
        Me.GroupBox9.Controls.Add(Me.Image_AddOpenImage_Btn)
        Me.GroupBox9.Controls.Add(Me.Image_TB)
        Me.GroupBox9.Location = New System.Drawing.Point(4, 17)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Size = New System.Drawing.Size(205, 83)
        Me.GroupBox9.TabIndex = 11
        Me.GroupBox9.TabStop = False
        Me.GroupBox9.Text = "Image"
        '
        'Image_AddFile_Btn
        '
        Me.Image_AddFile_Btn.Location = New System.Drawing.Point(6, 45)
        Me.Image_AddFile_Btn.Name = "Image_AddFile_Btn"
        Me.Image_AddFile_Btn.Size = New System.Drawing.Size(73, 23)
        Me.Image_AddFile_Btn.TabIndex = 10
        Me.Image_AddFile_Btn.Text = "Add file..."
        Me.Image_AddFile_Btn.UseVisualStyleBackColor = True
        '
        'Image_AddOpenImage_Btn
        '
        Me.Image_AddOpenImage_Btn.Location = New System.Drawing.Point(85, 45)
        Me.Image_AddOpenImage_Btn.Name = "Image_AddOpenImage_Btn"
        Me.Image_AddOpenImage_Btn.Size = New System.Drawing.Size(115, 23)
        Me.Image_AddOpenImage_Btn.TabIndex = 9
        Me.Image_AddOpenImage_Btn.Text = "Add open image..."
        Me.Image_AddOpenImage_Btn.UseVisualStyleBackColor = True
        '
        'Image_TB
        '
        Me.Image_TB.Location = New System.Drawing.Point(6, 19)
        Me.Image_TB.Name = "Image_TB"
        Me.Image_TB.ReadOnly = True
        Me.Image_TB.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Image_TB.Size = New System.Drawing.Size(194, 20)
        Me.Image_TB.TabIndex = 5
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Images_Calculate_Btn)
        Me.GroupBox2.Controls.Add(Me.Images_MathOperator_CB)
        Me.GroupBox2.Controls.Add(Me.GroupBox8)
        Me.GroupBox2.Controls.Add(Me.GroupBox7)
        Me.GroupBox2.Controls.Add(Me.GroupBox4)
        Me.GroupBox2.Controls.Add(Me.GroupBox3)
        Me.GroupBox2.Location = New System.Drawing.Point(3, 158)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(467, 135)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Involving 2 images"
        '
        'Images_Calculate_Btn
        '
        Me.Images_Calculate_Btn.Location = New System.Drawing.Point(186, 106)
        Me.Images_Calculate_Btn.Name = "Images_Calculate_Btn"
        Me.Images_Calculate_Btn.Size = New System.Drawing.Size(105, 23)
        Me.Images_Calculate_Btn.TabIndex = 13
        Me.Images_Calculate_Btn.Text = "Calculate"
        Me.Images_Calculate_Btn.UseVisualStyleBackColor = True
        '
        'Images_MathOperator_CB
        '
        Me.Images_MathOperator_CB.FormattingEnabled = True
        Me.Images_MathOperator_CB.Items.AddRange(New Object() {"+", "-", "*", "/"})
        Me.Images_MathOperator_CB.Location = New System.Drawing.Point(213, 55)
        Me.Images_MathOperator_CB.Name = "Images_MathOperator_CB"
        Me.Images_MathOperator_CB.Size = New System.Drawing.Size(41, 21)
        Me.Images_MathOperator_CB.TabIndex = 12
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.Image2_AddFile_Btn)
        Me.GroupBox8.Controls.Add(Me.Image2_AddOpenImage_Btn)
        Me.GroupBox8.Controls.Add(Me.Image2_TB)
        Me.GroupBox8.Location = New System.Drawing.Point(258, 19)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(205, 83)
        Me.GroupBox8.TabIndex = 11
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "Image 2"
        '
        'Image2_AddFile_Btn
        '
        Me.Image2_AddFile_Btn.Location = New System.Drawing.Point(6, 45)
        Me.Image2_AddFile_Btn.Name = "Image2_AddFile_Btn"
        Me.Image2_AddFile_Btn.Size = New System.Drawing.Size(73, 23)
        Me.Image2_AddFile_Btn.TabIndex = 10
        Me.Image2_AddFile_Btn.Text = "Add file..."
        Me.Image2_AddFile_Btn.UseVisualStyleBackColor = True
        '
        'Image2_AddOpenImage_Btn
        '
        Me.Image2_AddOpenImage_Btn.Location = New System.Drawing.Point(85, 45)
        Me.Image2_AddOpenImage_Btn.Name = "Image2_AddOpenImage_Btn"
        Me.Image2_AddOpenImage_Btn.Size = New System.Drawing.Size(115, 23)
        Me.Image2_AddOpenImage_Btn.TabIndex = 9
        Me.Image2_AddOpenImage_Btn.Text = "Add open image..."
        Me.Image2_AddOpenImage_Btn.UseVisualStyleBackColor = True
        '
        'Image2_TB
        '
        Me.Image2_TB.Location = New System.Drawing.Point(6, 19)
        Me.Image2_TB.Name = "Image2_TB"
        Me.Image2_TB.ReadOnly = True
        Me.Image2_TB.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Image2_TB.Size = New System.Drawing.Size(194, 20)
        Me.Image2_TB.TabIndex = 5
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.Image1_AddFile_Btn)
        Me.GroupBox7.Controls.Add(Me.Image1_AddOpenImage_Btn)
        Me.GroupBox7.Controls.Add(Me.Image1_TB)
        Me.GroupBox7.Location = New System.Drawing.Point(4, 19)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(205, 83)
        Me.GroupBox7.TabIndex = 4
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Image 1"
        '
        'Image1_AddFile_Btn
        '
        Me.Image1_AddFile_Btn.Location = New System.Drawing.Point(6, 45)
        Me.Image1_AddFile_Btn.Name = "Image1_AddFile_Btn"
        Me.Image1_AddFile_Btn.Size = New System.Drawing.Size(73, 23)
        Me.Image1_AddFile_Btn.TabIndex = 10
        Me.Image1_AddFile_Btn.Text = "Add file..."
        Me.Image1_AddFile_Btn.UseVisualStyleBackColor = True
        '
        'Image1_AddOpenImage_Btn
        '
        Me.Image1_AddOpenImage_Btn.Location = New System.Drawing.Point(85, 45)
        Me.Image1_AddOpenImage_Btn.Name = "Image1_AddOpenImage_Btn"
        Me.Image1_AddOpenImage_Btn.Size = New System.Drawing.Size(115, 23)
        Me.Image1_AddOpenImage_Btn.TabIndex = 9
        Me.Image1_AddOpenImage_Btn.Text = "Add open image..."
        Me.Image1_AddOpenImage_Btn.UseVisualStyleBackColor = True
        '
        'Image1_TB
        '
        Me.Image1_TB.Location = New System.Drawing.Point(6, 19)
        Me.Image1_TB.Name = "Image1_TB"
        Me.Image1_TB.ReadOnly = True
        Me.Image1_TB.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Image1_TB.Size = New System.Drawing.Size(194, 20)
        Me.Image1_TB.TabIndex = 5
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.GroupBox5)
        Me.GroupBox4.Controls.Add(Me.Label7)
        Me.GroupBox4.Controls.Add(Me.Label8)
        Me.GroupBox4.Location = New System.Drawing.Point(0, 152)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(454, 128)
        Me.GroupBox4.TabIndex = 4
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Involving 2 images"
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.Label5)
        Me.GroupBox5.Controls.Add(Me.Label6)
        Me.GroupBox5.Location = New System.Drawing.Point(0, 152)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(454, 120)
        Me.GroupBox5.TabIndex = 3
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Involving 1 image"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(31, 39)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(401, 13)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Here comes logic to add/subtract/multiply/divide images and apply other operations"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(51, 94)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(304, 13)
        Me.Label6.TabIndex = 1
        Me.Label6.Text = "Add constant to pixel, multiply pixels by constant, normalize, etc"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(31, 39)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(401, 13)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "Here comes logic to add/subtract/multiply/divide images and apply other operations"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(51, 94)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(304, 13)
        Me.Label8.TabIndex = 1
        Me.Label8.Text = "Add constant to pixel, multiply pixels by constant, normalize, etc"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label3)
        Me.GroupBox3.Controls.Add(Me.Label4)
        Me.GroupBox3.Location = New System.Drawing.Point(0, 152)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(454, 120)
        Me.GroupBox3.TabIndex = 3
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Involving 1 image"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(31, 39)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(401, 13)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Here comes logic to add/subtract/multiply/divide images and apply other operations"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(51, 94)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(304, 13)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "Add constant to pixel, multiply pixels by constant, normalize, etc"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.SelectedFiles_LB)
        Me.TabPage2.Controls.Add(Me.AddFiles_Btn)
        Me.TabPage2.Controls.Add(Me.GroupBox1)
        Me.TabPage2.Controls.Add(Me.RemoveImage_Btn)
        Me.TabPage2.Controls.Add(Me.AddOpenImages_Btn)
        Me.TabPage2.Controls.Add(Me.Status_TB)
        Me.TabPage2.Controls.Add(Me.SelectedFiles_Lbl)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(479, 333)
        Me.TabPage2.TabIndex = 0
        Me.TabPage2.Text = "Advanced"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.AdvancedFolder_CombinedFileName_TB)
        Me.TabPage4.Controls.Add(Me.Label12)
        Me.TabPage4.Controls.Add(Me.AdvancedFolder_Abort_Btn)
        Me.TabPage4.Controls.Add(Me.Status3_TB)
        Me.TabPage4.Controls.Add(Me.GroupBox12)
        Me.TabPage4.Controls.Add(Me.AdvancedFolder_Calculate_Btn)
        Me.TabPage4.Controls.Add(Me.GroupBox11)
        Me.TabPage4.Controls.Add(Me.AdvancedFolder_DestinationFolder_TB)
        Me.TabPage4.Controls.Add(Me.AdvancedFolder_DestinationFolder_Btn)
        Me.TabPage4.Controls.Add(Me.Label9)
        Me.TabPage4.Controls.Add(Me.AdvancedFolder_SourceFolder_TB)
        Me.TabPage4.Controls.Add(Me.AdvancedFolder_SourceFolder_Btn)
        Me.TabPage4.Controls.Add(Me.Label1)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(479, 333)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Advanced - Folder"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'AdvancedFolder_CombinedFileName_TB
        '
        Me.AdvancedFolder_CombinedFileName_TB.Location = New System.Drawing.Point(143, 71)
        Me.AdvancedFolder_CombinedFileName_TB.Name = "AdvancedFolder_CombinedFileName_TB"
        Me.AdvancedFolder_CombinedFileName_TB.Size = New System.Drawing.Size(244, 20)
        Me.AdvancedFolder_CombinedFileName_TB.TabIndex = 64
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(10, 74)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(127, 13)
        Me.Label12.TabIndex = 63
        Me.Label12.Text = "Combined filename prefix:"
        '
        'AdvancedFolder_Abort_Btn
        '
        Me.AdvancedFolder_Abort_Btn.Location = New System.Drawing.Point(266, 236)
        Me.AdvancedFolder_Abort_Btn.Name = "AdvancedFolder_Abort_Btn"
        Me.AdvancedFolder_Abort_Btn.Size = New System.Drawing.Size(105, 23)
        Me.AdvancedFolder_Abort_Btn.TabIndex = 62
        Me.AdvancedFolder_Abort_Btn.Text = "Abort"
        Me.AdvancedFolder_Abort_Btn.UseVisualStyleBackColor = True
        '
        'Status3_TB
        '
        Me.Status3_TB.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Status3_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Status3_TB.Location = New System.Drawing.Point(12, 265)
        Me.Status3_TB.Multiline = True
        Me.Status3_TB.Name = "Status3_TB"
        Me.Status3_TB.ReadOnly = True
        Me.Status3_TB.Size = New System.Drawing.Size(455, 34)
        Me.Status3_TB.TabIndex = 61
        '
        'GroupBox12
        '
        Me.GroupBox12.Controls.Add(Me.AdvancedFolder_Grouping_UD)
        Me.GroupBox12.Controls.Add(Me.Label11)
        Me.GroupBox12.Location = New System.Drawing.Point(13, 184)
        Me.GroupBox12.Name = "GroupBox12"
        Me.GroupBox12.Size = New System.Drawing.Size(454, 46)
        Me.GroupBox12.TabIndex = 60
        Me.GroupBox12.TabStop = False
        Me.GroupBox12.Text = "Grouping"
        '
        'AdvancedFolder_Grouping_UD
        '
        Me.AdvancedFolder_Grouping_UD.Location = New System.Drawing.Point(139, 18)
        Me.AdvancedFolder_Grouping_UD.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.AdvancedFolder_Grouping_UD.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.AdvancedFolder_Grouping_UD.Name = "AdvancedFolder_Grouping_UD"
        Me.AdvancedFolder_Grouping_UD.Size = New System.Drawing.Size(46, 20)
        Me.AdvancedFolder_Grouping_UD.TabIndex = 2
        Me.AdvancedFolder_Grouping_UD.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(16, 20)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(117, 13)
        Me.Label11.TabIndex = 1
        Me.Label11.Text = "Nbr of images to group:"
        '
        'AdvancedFolder_Calculate_Btn
        '
        Me.AdvancedFolder_Calculate_Btn.Location = New System.Drawing.Point(93, 236)
        Me.AdvancedFolder_Calculate_Btn.Name = "AdvancedFolder_Calculate_Btn"
        Me.AdvancedFolder_Calculate_Btn.Size = New System.Drawing.Size(105, 23)
        Me.AdvancedFolder_Calculate_Btn.TabIndex = 4
        Me.AdvancedFolder_Calculate_Btn.Text = "Calculate"
        Me.AdvancedFolder_Calculate_Btn.UseVisualStyleBackColor = True
        '
        'GroupBox11
        '
        Me.GroupBox11.Controls.Add(Me.AdvancedFolder_RemoveHotPixels_CB)
        Me.GroupBox11.Controls.Add(Me.AdvancedFolder_Derotate_CB)
        Me.GroupBox11.Controls.Add(Me.AdvancedFolder_Stack_CB)
        Me.GroupBox11.Controls.Add(Me.AdvancedFolder_Normalize_CB)
        Me.GroupBox11.Controls.Add(Me.AdvancedFolder_SigmaValue_TB)
        Me.GroupBox11.Controls.Add(Me.AdvancedFolder_SigmaLabel2_Lbl)
        Me.GroupBox11.Controls.Add(Me.AdvancedFolder_SigmaLabel1_Lbl)
        Me.GroupBox11.Controls.Add(Me.AdvancedFolder_MathOperator_CB)
        Me.GroupBox11.Location = New System.Drawing.Point(13, 99)
        Me.GroupBox11.Name = "GroupBox11"
        Me.GroupBox11.Size = New System.Drawing.Size(454, 77)
        Me.GroupBox11.TabIndex = 59
        Me.GroupBox11.TabStop = False
        Me.GroupBox11.Text = "Math operator"
        '
        'AdvancedFolder_RemoveHotPixels_CB
        '
        Me.AdvancedFolder_RemoveHotPixels_CB.AutoSize = True
        Me.AdvancedFolder_RemoveHotPixels_CB.Location = New System.Drawing.Point(310, 42)
        Me.AdvancedFolder_RemoveHotPixels_CB.Name = "AdvancedFolder_RemoveHotPixels_CB"
        Me.AdvancedFolder_RemoveHotPixels_CB.Size = New System.Drawing.Size(113, 17)
        Me.AdvancedFolder_RemoveHotPixels_CB.TabIndex = 14
        Me.AdvancedFolder_RemoveHotPixels_CB.Text = "Remove hot pixels"
        Me.AdvancedFolder_RemoveHotPixels_CB.UseVisualStyleBackColor = True
        '
        'AdvancedFolder_Derotate_CB
        '
        Me.AdvancedFolder_Derotate_CB.AutoSize = True
        Me.AdvancedFolder_Derotate_CB.Location = New System.Drawing.Point(211, 42)
        Me.AdvancedFolder_Derotate_CB.Name = "AdvancedFolder_Derotate_CB"
        Me.AdvancedFolder_Derotate_CB.Size = New System.Drawing.Size(67, 17)
        Me.AdvancedFolder_Derotate_CB.TabIndex = 13
        Me.AdvancedFolder_Derotate_CB.Text = "Derotate"
        Me.AdvancedFolder_Derotate_CB.UseVisualStyleBackColor = True
        '
        'AdvancedFolder_Stack_CB
        '
        Me.AdvancedFolder_Stack_CB.AutoSize = True
        Me.AdvancedFolder_Stack_CB.Location = New System.Drawing.Point(310, 17)
        Me.AdvancedFolder_Stack_CB.Name = "AdvancedFolder_Stack_CB"
        Me.AdvancedFolder_Stack_CB.Size = New System.Drawing.Size(54, 17)
        Me.AdvancedFolder_Stack_CB.TabIndex = 12
        Me.AdvancedFolder_Stack_CB.Text = "Stack"
        Me.AdvancedFolder_Stack_CB.UseVisualStyleBackColor = True
        '
        'AdvancedFolder_Normalize_CB
        '
        Me.AdvancedFolder_Normalize_CB.AutoSize = True
        Me.AdvancedFolder_Normalize_CB.Location = New System.Drawing.Point(211, 17)
        Me.AdvancedFolder_Normalize_CB.Name = "AdvancedFolder_Normalize_CB"
        Me.AdvancedFolder_Normalize_CB.Size = New System.Drawing.Size(72, 17)
        Me.AdvancedFolder_Normalize_CB.TabIndex = 9
        Me.AdvancedFolder_Normalize_CB.Text = "Normalize"
        Me.AdvancedFolder_Normalize_CB.UseVisualStyleBackColor = True
        '
        'AdvancedFolder_SigmaValue_TB
        '
        Me.AdvancedFolder_SigmaValue_TB.Location = New System.Drawing.Point(86, 47)
        Me.AdvancedFolder_SigmaValue_TB.Name = "AdvancedFolder_SigmaValue_TB"
        Me.AdvancedFolder_SigmaValue_TB.Size = New System.Drawing.Size(66, 20)
        Me.AdvancedFolder_SigmaValue_TB.TabIndex = 9
        Me.AdvancedFolder_SigmaValue_TB.Text = "3.0"
        '
        'AdvancedFolder_SigmaLabel2_Lbl
        '
        Me.AdvancedFolder_SigmaLabel2_Lbl.AutoSize = True
        Me.AdvancedFolder_SigmaLabel2_Lbl.Location = New System.Drawing.Point(44, 50)
        Me.AdvancedFolder_SigmaLabel2_Lbl.Name = "AdvancedFolder_SigmaLabel2_Lbl"
        Me.AdvancedFolder_SigmaLabel2_Lbl.Size = New System.Drawing.Size(36, 13)
        Me.AdvancedFolder_SigmaLabel2_Lbl.TabIndex = 11
        Me.AdvancedFolder_SigmaLabel2_Lbl.Text = "value:"
        '
        'AdvancedFolder_SigmaLabel1_Lbl
        '
        Me.AdvancedFolder_SigmaLabel1_Lbl.AutoSize = True
        Me.AdvancedFolder_SigmaLabel1_Lbl.Location = New System.Drawing.Point(11, 50)
        Me.AdvancedFolder_SigmaLabel1_Lbl.Name = "AdvancedFolder_SigmaLabel1_Lbl"
        Me.AdvancedFolder_SigmaLabel1_Lbl.Size = New System.Drawing.Size(36, 13)
        Me.AdvancedFolder_SigmaLabel1_Lbl.TabIndex = 10
        Me.AdvancedFolder_SigmaLabel1_Lbl.Text = "Sigma"
        '
        'AdvancedFolder_MathOperator_CB
        '
        Me.AdvancedFolder_MathOperator_CB.FormattingEnabled = True
        Me.AdvancedFolder_MathOperator_CB.Items.AddRange(New Object() {"Sum", "Mean", "Median", "Sigma Mean"})
        Me.AdvancedFolder_MathOperator_CB.Location = New System.Drawing.Point(14, 19)
        Me.AdvancedFolder_MathOperator_CB.Name = "AdvancedFolder_MathOperator_CB"
        Me.AdvancedFolder_MathOperator_CB.Size = New System.Drawing.Size(105, 21)
        Me.AdvancedFolder_MathOperator_CB.TabIndex = 4
        '
        'AdvancedFolder_DestinationFolder_TB
        '
        Me.AdvancedFolder_DestinationFolder_TB.Location = New System.Drawing.Point(109, 42)
        Me.AdvancedFolder_DestinationFolder_TB.Name = "AdvancedFolder_DestinationFolder_TB"
        Me.AdvancedFolder_DestinationFolder_TB.ReadOnly = True
        Me.AdvancedFolder_DestinationFolder_TB.Size = New System.Drawing.Size(278, 20)
        Me.AdvancedFolder_DestinationFolder_TB.TabIndex = 57
        '
        'AdvancedFolder_DestinationFolder_Btn
        '
        Me.AdvancedFolder_DestinationFolder_Btn.Location = New System.Drawing.Point(394, 41)
        Me.AdvancedFolder_DestinationFolder_Btn.Name = "AdvancedFolder_DestinationFolder_Btn"
        Me.AdvancedFolder_DestinationFolder_Btn.Size = New System.Drawing.Size(43, 21)
        Me.AdvancedFolder_DestinationFolder_Btn.TabIndex = 58
        Me.AdvancedFolder_DestinationFolder_Btn.Text = "..."
        Me.AdvancedFolder_DestinationFolder_Btn.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(10, 45)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(92, 13)
        Me.Label9.TabIndex = 56
        Me.Label9.Text = "Destination folder:"
        '
        'AdvancedFolder_SourceFolder_TB
        '
        Me.AdvancedFolder_SourceFolder_TB.Location = New System.Drawing.Point(109, 12)
        Me.AdvancedFolder_SourceFolder_TB.Name = "AdvancedFolder_SourceFolder_TB"
        Me.AdvancedFolder_SourceFolder_TB.ReadOnly = True
        Me.AdvancedFolder_SourceFolder_TB.Size = New System.Drawing.Size(278, 20)
        Me.AdvancedFolder_SourceFolder_TB.TabIndex = 54
        '
        'AdvancedFolder_SourceFolder_Btn
        '
        Me.AdvancedFolder_SourceFolder_Btn.Location = New System.Drawing.Point(394, 11)
        Me.AdvancedFolder_SourceFolder_Btn.Name = "AdvancedFolder_SourceFolder_Btn"
        Me.AdvancedFolder_SourceFolder_Btn.Size = New System.Drawing.Size(43, 21)
        Me.AdvancedFolder_SourceFolder_Btn.TabIndex = 55
        Me.AdvancedFolder_SourceFolder_Btn.Text = "..."
        Me.AdvancedFolder_SourceFolder_Btn.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(73, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Source folder:"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.Binning_SelectedFiles_LB)
        Me.TabPage3.Controls.Add(Me.Binning_AddFiles_Btn)
        Me.TabPage3.Controls.Add(Me.GroupBox10)
        Me.TabPage3.Controls.Add(Me.Binning_RemoveImage_Btn)
        Me.TabPage3.Controls.Add(Me.Binning_AddOpenImages_Btn)
        Me.TabPage3.Controls.Add(Me.Status2_TB)
        Me.TabPage3.Controls.Add(Me.Label10)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(479, 333)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Binning"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'Binning_SelectedFiles_LB
        '
        Me.Binning_SelectedFiles_LB.FormattingEnabled = True
        Me.Binning_SelectedFiles_LB.HorizontalScrollbar = True
        Me.Binning_SelectedFiles_LB.Location = New System.Drawing.Point(156, 23)
        Me.Binning_SelectedFiles_LB.Name = "Binning_SelectedFiles_LB"
        Me.Binning_SelectedFiles_LB.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Binning_SelectedFiles_LB.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.Binning_SelectedFiles_LB.Size = New System.Drawing.Size(319, 238)
        Me.Binning_SelectedFiles_LB.TabIndex = 10
        '
        'Binning_AddFiles_Btn
        '
        Me.Binning_AddFiles_Btn.Location = New System.Drawing.Point(20, 9)
        Me.Binning_AddFiles_Btn.Name = "Binning_AddFiles_Btn"
        Me.Binning_AddFiles_Btn.Size = New System.Drawing.Size(115, 23)
        Me.Binning_AddFiles_Btn.TabIndex = 15
        Me.Binning_AddFiles_Btn.Text = "Add files..."
        Me.Binning_AddFiles_Btn.UseVisualStyleBackColor = True
        '
        'GroupBox10
        '
        Me.GroupBox10.Controls.Add(Me.BinningAverage_RB)
        Me.GroupBox10.Controls.Add(Me.BinningSum_RB)
        Me.GroupBox10.Controls.Add(Me.Label2)
        Me.GroupBox10.Controls.Add(Me.Binning_Calculate_Btn)
        Me.GroupBox10.Controls.Add(Me.BinningMethod_CB)
        Me.GroupBox10.Location = New System.Drawing.Point(9, 83)
        Me.GroupBox10.Name = "GroupBox10"
        Me.GroupBox10.Size = New System.Drawing.Size(138, 151)
        Me.GroupBox10.TabIndex = 9
        Me.GroupBox10.TabStop = False
        Me.GroupBox10.Text = "Binning operator"
        '
        'BinningAverage_RB
        '
        Me.BinningAverage_RB.AutoSize = True
        Me.BinningAverage_RB.Location = New System.Drawing.Point(26, 88)
        Me.BinningAverage_RB.Name = "BinningAverage_RB"
        Me.BinningAverage_RB.Size = New System.Drawing.Size(52, 17)
        Me.BinningAverage_RB.TabIndex = 17
        Me.BinningAverage_RB.TabStop = True
        Me.BinningAverage_RB.Text = "Mean"
        Me.BinningAverage_RB.UseVisualStyleBackColor = True
        '
        'BinningSum_RB
        '
        Me.BinningSum_RB.AutoSize = True
        Me.BinningSum_RB.Location = New System.Drawing.Point(26, 67)
        Me.BinningSum_RB.Name = "BinningSum_RB"
        Me.BinningSum_RB.Size = New System.Drawing.Size(46, 17)
        Me.BinningSum_RB.TabIndex = 16
        Me.BinningSum_RB.TabStop = True
        Me.BinningSum_RB.Text = "Sum"
        Me.BinningSum_RB.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(8, 51)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(92, 13)
        Me.Label2.TabIndex = 16
        Me.Label2.Text = "Pixel combination:"
        '
        'Binning_Calculate_Btn
        '
        Me.Binning_Calculate_Btn.Location = New System.Drawing.Point(11, 122)
        Me.Binning_Calculate_Btn.Name = "Binning_Calculate_Btn"
        Me.Binning_Calculate_Btn.Size = New System.Drawing.Size(105, 23)
        Me.Binning_Calculate_Btn.TabIndex = 4
        Me.Binning_Calculate_Btn.Text = "Calculate"
        Me.Binning_Calculate_Btn.UseVisualStyleBackColor = True
        '
        'BinningMethod_CB
        '
        Me.BinningMethod_CB.FormattingEnabled = True
        Me.BinningMethod_CB.Items.AddRange(New Object() {"2x2", "3x3", "4x4"})
        Me.BinningMethod_CB.Location = New System.Drawing.Point(11, 23)
        Me.BinningMethod_CB.Name = "BinningMethod_CB"
        Me.BinningMethod_CB.Size = New System.Drawing.Size(105, 21)
        Me.BinningMethod_CB.TabIndex = 4
        '
        'Binning_RemoveImage_Btn
        '
        Me.Binning_RemoveImage_Btn.Location = New System.Drawing.Point(9, 240)
        Me.Binning_RemoveImage_Btn.Name = "Binning_RemoveImage_Btn"
        Me.Binning_RemoveImage_Btn.Size = New System.Drawing.Size(138, 21)
        Me.Binning_RemoveImage_Btn.TabIndex = 12
        Me.Binning_RemoveImage_Btn.Text = "Remove from list"
        Me.Binning_RemoveImage_Btn.UseVisualStyleBackColor = True
        '
        'Binning_AddOpenImages_Btn
        '
        Me.Binning_AddOpenImages_Btn.Location = New System.Drawing.Point(20, 37)
        Me.Binning_AddOpenImages_Btn.Name = "Binning_AddOpenImages_Btn"
        Me.Binning_AddOpenImages_Btn.Size = New System.Drawing.Size(115, 23)
        Me.Binning_AddOpenImages_Btn.TabIndex = 11
        Me.Binning_AddOpenImages_Btn.Text = "Add open images..."
        Me.Binning_AddOpenImages_Btn.UseVisualStyleBackColor = True
        '
        'Status2_TB
        '
        Me.Status2_TB.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Status2_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Status2_TB.Location = New System.Drawing.Point(4, 266)
        Me.Status2_TB.Multiline = True
        Me.Status2_TB.Name = "Status2_TB"
        Me.Status2_TB.ReadOnly = True
        Me.Status2_TB.Size = New System.Drawing.Size(471, 34)
        Me.Status2_TB.TabIndex = 14
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(277, 6)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(85, 13)
        Me.Label10.TabIndex = 13
        Me.Label10.Text = "Selected images"
        '
        'ImageMathForm
        '
        Me.AcceptButton = Me.Calculate_Btn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(485, 368)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ImageMathForm"
        Me.Text = "Image math"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.GroupBox9.ResumeLayout(False)
        Me.GroupBox9.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        Me.GroupBox12.ResumeLayout(False)
        Me.GroupBox12.PerformLayout()
        CType(Me.AdvancedFolder_Grouping_UD, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox11.ResumeLayout(False)
        Me.GroupBox11.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.GroupBox10.ResumeLayout(False)
        Me.GroupBox10.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
