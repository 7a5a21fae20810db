Partial Class IDCardPngForm
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(IDCardPngForm))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.SaveToTextFile_Btn = New System.Windows.Forms.Button()
        Me.AddImage_Btn = New System.Windows.Forms.Button()
        Me.Search_Btn = New System.Windows.Forms.Button()
        Me.CreationDate_TB = New System.Windows.Forms.TextBox()
        Me.VarStarName_TB = New System.Windows.Forms.TextBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.RefStarsSU_Lbl = New System.Windows.Forms.Label()
        Me.RefStarsU_Lbl = New System.Windows.Forms.Label()
        Me.RefStarsMagU_Lbl = New System.Windows.Forms.Label()
        Me.RefStarsU_TB = New System.Windows.Forms.TextBox()
        Me.RefStarsSU_TB = New System.Windows.Forms.TextBox()
        Me.RefStarsMagSU_Lbl = New System.Windows.Forms.Label()
        Me.RefStarsSelectedForPhotometry_CB = New System.Windows.Forms.CheckBox()
        Me.RefStarsComment_TB = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.RefStarsSZ_Lbl = New System.Windows.Forms.Label()
        Me.RefStarsSI_Lbl = New System.Windows.Forms.Label()
        Me.RefStarsSR_Lbl = New System.Windows.Forms.Label()
        Me.RefStarsSG_Lbl = New System.Windows.Forms.Label()
        Me.RefStarsI_Lbl = New System.Windows.Forms.Label()
        Me.RefStarsR_Lbl = New System.Windows.Forms.Label()
        Me.RefStarsV_Lbl = New System.Windows.Forms.Label()
        Me.RefStarsB_Lbl = New System.Windows.Forms.Label()
        Me.RefStarsAAVSOLbl_TB = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.RefStarsMagB_Lbl = New System.Windows.Forms.Label()
        Me.RefStarsB_TB = New System.Windows.Forms.TextBox()
        Me.RefStarsMagV_Lbl = New System.Windows.Forms.Label()
        Me.RefStarsSZ_TB = New System.Windows.Forms.TextBox()
        Me.RefStarsV_TB = New System.Windows.Forms.TextBox()
        Me.RefStarsMagSZ_Lbl = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.RefStarsSI_TB = New System.Windows.Forms.TextBox()
        Me.RefStarsCoordinates_TB = New System.Windows.Forms.TextBox()
        Me.RefStarsMagSI_Lbl = New System.Windows.Forms.Label()
        Me.RefStars_CB = New System.Windows.Forms.ComboBox()
        Me.RefStarsSR_TB = New System.Windows.Forms.TextBox()
        Me.RefstarsMagSR_Lbl = New System.Windows.Forms.Label()
        Me.RefStarsMagBmV_Lbl = New System.Windows.Forms.Label()
        Me.RefStarsSG_TB = New System.Windows.Forms.TextBox()
        Me.RefStarsBmV_TB = New System.Windows.Forms.TextBox()
        Me.RefStarsMagSG_Lbl = New System.Windows.Forms.Label()
        Me.RefStarsMagR_Lbl = New System.Windows.Forms.Label()
        Me.RefStarsI_TB = New System.Windows.Forms.TextBox()
        Me.RefStarsR_TB = New System.Windows.Forms.TextBox()
        Me.RefStarsMagI_Lbl = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.CheckStarSU_Lbl = New System.Windows.Forms.Label()
        Me.CheckStarU_Lbl = New System.Windows.Forms.Label()
        Me.CheckStarMagU_Lbl = New System.Windows.Forms.Label()
        Me.CheckStarU_TB = New System.Windows.Forms.TextBox()
        Me.CheckStarSU_TB = New System.Windows.Forms.TextBox()
        Me.CheckStarMagSU_Lbl = New System.Windows.Forms.Label()
        Me.CheckStarComment_TB = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label60 = New System.Windows.Forms.Label()
        Me.CheckStarName_TB = New System.Windows.Forms.TextBox()
        Me.CheckStarAAVSOLbl_TB = New System.Windows.Forms.TextBox()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.Label59 = New System.Windows.Forms.Label()
        Me.CheckStarCoordinates_TB = New System.Windows.Forms.TextBox()
        Me.CheckStarSZ_Lbl = New System.Windows.Forms.Label()
        Me.CheckStarSI_Lbl = New System.Windows.Forms.Label()
        Me.CheckStarSR_Lbl = New System.Windows.Forms.Label()
        Me.CheckStarSG_Lbl = New System.Windows.Forms.Label()
        Me.CheckStarI_LbL = New System.Windows.Forms.Label()
        Me.CheckStarR_Lbl = New System.Windows.Forms.Label()
        Me.CheckStarV_Lbl = New System.Windows.Forms.Label()
        Me.CheckStarB_Lbl = New System.Windows.Forms.Label()
        Me.CheckStarMagB_Lbl = New System.Windows.Forms.Label()
        Me.CheckStarB_TB = New System.Windows.Forms.TextBox()
        Me.CheckStarMagV_Lbl = New System.Windows.Forms.Label()
        Me.CheckStarSZ_TB = New System.Windows.Forms.TextBox()
        Me.CheckStarV_TB = New System.Windows.Forms.TextBox()
        Me.CheckStarMagSZ_Lbl = New System.Windows.Forms.Label()
        Me.CheckStarSI_TB = New System.Windows.Forms.TextBox()
        Me.CheckStarMagSI_Lbl = New System.Windows.Forms.Label()
        Me.CheckStarSR_TB = New System.Windows.Forms.TextBox()
        Me.CheckStarMagSR_Lbl = New System.Windows.Forms.Label()
        Me.CheckStarMagBmV_Lbl = New System.Windows.Forms.Label()
        Me.CheckStarSG_TB = New System.Windows.Forms.TextBox()
        Me.CheckStarBmV_TB = New System.Windows.Forms.TextBox()
        Me.CheckStarMagSG_Lbl = New System.Windows.Forms.Label()
        Me.CheckStarMagR_Lbl = New System.Windows.Forms.Label()
        Me.CheckStarI_TB = New System.Windows.Forms.TextBox()
        Me.CheckStarR_TB = New System.Windows.Forms.TextBox()
        Me.CheckStarMagI_Lbl = New System.Windows.Forms.Label()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.CompStarsSU_Lbl = New System.Windows.Forms.Label()
        Me.CompStarsU_Lbl = New System.Windows.Forms.Label()
        Me.CompStarsMagU_Lbl = New System.Windows.Forms.Label()
        Me.CompStarsU_TB = New System.Windows.Forms.TextBox()
        Me.CompStarsSU_TB = New System.Windows.Forms.TextBox()
        Me.CompStarsMagSU_Lbl = New System.Windows.Forms.Label()
        Me.CompStarsSelectedForPhotometry_CB = New System.Windows.Forms.CheckBox()
        Me.CompStarsComment_TB = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.CompStarsSZ_Lbl = New System.Windows.Forms.Label()
        Me.CompStarsSI_Lbl = New System.Windows.Forms.Label()
        Me.CompStarsSR_Lbl = New System.Windows.Forms.Label()
        Me.CompStarsSG_Lbl = New System.Windows.Forms.Label()
        Me.CompStarsI_Lbl = New System.Windows.Forms.Label()
        Me.CompStarsR_Lbl = New System.Windows.Forms.Label()
        Me.CompStarsV_Lbl = New System.Windows.Forms.Label()
        Me.CompStarsB_Lbl = New System.Windows.Forms.Label()
        Me.CompStarsAAVSOLbl_TB = New System.Windows.Forms.TextBox()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.CompStarsMagB_Lbl = New System.Windows.Forms.Label()
        Me.CompStarsB_TB = New System.Windows.Forms.TextBox()
        Me.CompStarsMagV_Lbl = New System.Windows.Forms.Label()
        Me.CompStarsSZ_TB = New System.Windows.Forms.TextBox()
        Me.CompStarsV_TB = New System.Windows.Forms.TextBox()
        Me.CompStarsMagSZ_Lbl = New System.Windows.Forms.Label()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.CompStarsSI_TB = New System.Windows.Forms.TextBox()
        Me.CompStarsCoordinates_TB = New System.Windows.Forms.TextBox()
        Me.CompStarsMagSI_Lbl = New System.Windows.Forms.Label()
        Me.CompStars_CB = New System.Windows.Forms.ComboBox()
        Me.CompStarsSR_TB = New System.Windows.Forms.TextBox()
        Me.CompStarsMagSR_Lbl = New System.Windows.Forms.Label()
        Me.CompStarsMagBmV_Lbl = New System.Windows.Forms.Label()
        Me.CompStarsSG_TB = New System.Windows.Forms.TextBox()
        Me.CompStarsBmV_TB = New System.Windows.Forms.TextBox()
        Me.CompStarsMagSG_Lbl = New System.Windows.Forms.Label()
        Me.CompStarsMagR_Lbl = New System.Windows.Forms.Label()
        Me.CompStarsI_TB = New System.Windows.Forms.TextBox()
        Me.CompStarsR_TB = New System.Windows.Forms.TextBox()
        Me.CompStarsMagI_Lbl = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.StarIdentification_GB = New System.Windows.Forms.GroupBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.TargetStarBmV_TB = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.ActiveIDCard_Lbl = New System.Windows.Forms.Label()
        Me.Comment_TB = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Periodicity_TB = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.MagRange_TB = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.VariabilityType_TB = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.AAVSOChartId_TB = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.AAVSOdesignation_TB = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Coordinates_TB = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.StarName_TB = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.CreatedWith_Lbl = New System.Windows.Forms.Label()
        Me.CreatedWith_TB = New System.Windows.Forms.TextBox()
        Me.CreationDate_Lbl = New System.Windows.Forms.Label()
        Me.Image_Pnl = New System.Windows.Forms.Panel()
        Me.Image_PB = New System.Windows.Forms.PictureBox()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.StarIdentification_GB.SuspendLayout()
        Me.Image_Pnl.SuspendLayout()
        CType(Me.Image_PB, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(14, 2)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(85, 18)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "ID Card of"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.SaveToTextFile_Btn)
        Me.Panel1.Controls.Add(Me.AddImage_Btn)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.Search_Btn)
        Me.Panel1.Controls.Add(Me.CreationDate_TB)
        Me.Panel1.Controls.Add(Me.VarStarName_TB)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Controls.Add(Me.CreatedWith_Lbl)
        Me.Panel1.Controls.Add(Me.CreatedWith_TB)
        Me.Panel1.Controls.Add(Me.CreationDate_Lbl)
        Me.Panel1.Location = New System.Drawing.Point(2, 8)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(485, 604)
        Me.Panel1.TabIndex = 2
        '
        'SaveToTextFile_Btn
        '
        Me.SaveToTextFile_Btn.Location = New System.Drawing.Point(243, 566)
        Me.SaveToTextFile_Btn.Name = "SaveToTextFile_Btn"
        Me.SaveToTextFile_Btn.Size = New System.Drawing.Size(118, 23)
        Me.SaveToTextFile_Btn.TabIndex = 24
        Me.SaveToTextFile_Btn.Text = "Save to text file..."
        Me.SaveToTextFile_Btn.UseVisualStyleBackColor = True
        '
        'AddImage_Btn
        '
        Me.AddImage_Btn.Location = New System.Drawing.Point(104, 566)
        Me.AddImage_Btn.Name = "AddImage_Btn"
        Me.AddImage_Btn.Size = New System.Drawing.Size(109, 23)
        Me.AddImage_Btn.TabIndex = 23
        Me.AddImage_Btn.Text = "Add image..."
        Me.AddImage_Btn.UseVisualStyleBackColor = True
        '
        'Search_Btn
        '
        Me.Search_Btn.Location = New System.Drawing.Point(398, 1)
        Me.Search_Btn.Name = "Search_Btn"
        Me.Search_Btn.Size = New System.Drawing.Size(75, 23)
        Me.Search_Btn.TabIndex = 22
        Me.Search_Btn.Text = "Search"
        Me.Search_Btn.UseVisualStyleBackColor = True
        '
        'CreationDate_TB
        '
        Me.CreationDate_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CreationDate_TB.Location = New System.Drawing.Point(81, 532)
        Me.CreationDate_TB.Name = "CreationDate_TB"
        Me.CreationDate_TB.ReadOnly = True
        Me.CreationDate_TB.Size = New System.Drawing.Size(132, 18)
        Me.CreationDate_TB.TabIndex = 3
        '
        'VarStarName_TB
        '
        Me.VarStarName_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.VarStarName_TB.Location = New System.Drawing.Point(104, 0)
        Me.VarStarName_TB.Name = "VarStarName_TB"
        Me.VarStarName_TB.Size = New System.Drawing.Size(288, 24)
        Me.VarStarName_TB.TabIndex = 21
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.TabControl1)
        Me.Panel2.Controls.Add(Me.StarIdentification_GB)
        Me.Panel2.Location = New System.Drawing.Point(9, 30)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(470, 496)
        Me.Panel2.TabIndex = 3
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Location = New System.Drawing.Point(9, 197)
        Me.TabControl1.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(459, 283)
        Me.TabControl1.TabIndex = 7
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Label16)
        Me.TabPage1.Controls.Add(Me.RefStarsSU_Lbl)
        Me.TabPage1.Controls.Add(Me.RefStarsU_Lbl)
        Me.TabPage1.Controls.Add(Me.RefStarsMagU_Lbl)
        Me.TabPage1.Controls.Add(Me.RefStarsU_TB)
        Me.TabPage1.Controls.Add(Me.RefStarsSU_TB)
        Me.TabPage1.Controls.Add(Me.RefStarsMagSU_Lbl)
        Me.TabPage1.Controls.Add(Me.RefStarsSelectedForPhotometry_CB)
        Me.TabPage1.Controls.Add(Me.RefStarsComment_TB)
        Me.TabPage1.Controls.Add(Me.Label13)
        Me.TabPage1.Controls.Add(Me.Label10)
        Me.TabPage1.Controls.Add(Me.RefStarsSZ_Lbl)
        Me.TabPage1.Controls.Add(Me.RefStarsSI_Lbl)
        Me.TabPage1.Controls.Add(Me.RefStarsSR_Lbl)
        Me.TabPage1.Controls.Add(Me.RefStarsSG_Lbl)
        Me.TabPage1.Controls.Add(Me.RefStarsI_Lbl)
        Me.TabPage1.Controls.Add(Me.RefStarsR_Lbl)
        Me.TabPage1.Controls.Add(Me.RefStarsV_Lbl)
        Me.TabPage1.Controls.Add(Me.RefStarsB_Lbl)
        Me.TabPage1.Controls.Add(Me.RefStarsAAVSOLbl_TB)
        Me.TabPage1.Controls.Add(Me.Label23)
        Me.TabPage1.Controls.Add(Me.Label26)
        Me.TabPage1.Controls.Add(Me.RefStarsMagB_Lbl)
        Me.TabPage1.Controls.Add(Me.RefStarsB_TB)
        Me.TabPage1.Controls.Add(Me.RefStarsMagV_Lbl)
        Me.TabPage1.Controls.Add(Me.RefStarsSZ_TB)
        Me.TabPage1.Controls.Add(Me.RefStarsV_TB)
        Me.TabPage1.Controls.Add(Me.RefStarsMagSZ_Lbl)
        Me.TabPage1.Controls.Add(Me.Label12)
        Me.TabPage1.Controls.Add(Me.RefStarsSI_TB)
        Me.TabPage1.Controls.Add(Me.RefStarsCoordinates_TB)
        Me.TabPage1.Controls.Add(Me.RefStarsMagSI_Lbl)
        Me.TabPage1.Controls.Add(Me.RefStars_CB)
        Me.TabPage1.Controls.Add(Me.RefStarsSR_TB)
        Me.TabPage1.Controls.Add(Me.RefstarsMagSR_Lbl)
        Me.TabPage1.Controls.Add(Me.RefStarsMagBmV_Lbl)
        Me.TabPage1.Controls.Add(Me.RefStarsSG_TB)
        Me.TabPage1.Controls.Add(Me.RefStarsBmV_TB)
        Me.TabPage1.Controls.Add(Me.RefStarsMagSG_Lbl)
        Me.TabPage1.Controls.Add(Me.RefStarsMagR_Lbl)
        Me.TabPage1.Controls.Add(Me.RefStarsI_TB)
        Me.TabPage1.Controls.Add(Me.RefStarsR_TB)
        Me.TabPage1.Controls.Add(Me.RefStarsMagI_Lbl)
        Me.TabPage1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPage1.ForeColor = System.Drawing.Color.Red
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.TabPage1.Size = New System.Drawing.Size(451, 257)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Reference stars"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label16.Location = New System.Drawing.Point(36, 234)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(119, 13)
        Me.Label16.TabIndex = 60
        Me.Label16.Text = "Selected for photometry"
        '
        'RefStarsSU_Lbl
        '
        Me.RefStarsSU_Lbl.AutoSize = True
        Me.RefStarsSU_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsSU_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsSU_Lbl.Location = New System.Drawing.Point(340, 77)
        Me.RefStarsSU_Lbl.Name = "RefStarsSU_Lbl"
        Me.RefStarsSU_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.RefStarsSU_Lbl.TabIndex = 59
        Me.RefStarsSU_Lbl.Text = "APASS DR10"
        '
        'RefStarsU_Lbl
        '
        Me.RefStarsU_Lbl.AutoSize = True
        Me.RefStarsU_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsU_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsU_Lbl.Location = New System.Drawing.Point(132, 78)
        Me.RefStarsU_Lbl.Name = "RefStarsU_Lbl"
        Me.RefStarsU_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.RefStarsU_Lbl.TabIndex = 58
        Me.RefStarsU_Lbl.Text = "APASS DR10"
        '
        'RefStarsMagU_Lbl
        '
        Me.RefStarsMagU_Lbl.AutoSize = True
        Me.RefStarsMagU_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsMagU_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsMagU_Lbl.Location = New System.Drawing.Point(16, 77)
        Me.RefStarsMagU_Lbl.Name = "RefStarsMagU_Lbl"
        Me.RefStarsMagU_Lbl.Size = New System.Drawing.Size(20, 13)
        Me.RefStarsMagU_Lbl.TabIndex = 55
        Me.RefStarsMagU_Lbl.Text = "U:"
        '
        'RefStarsU_TB
        '
        Me.RefStarsU_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsU_TB.Location = New System.Drawing.Point(38, 74)
        Me.RefStarsU_TB.Name = "RefStarsU_TB"
        Me.RefStarsU_TB.ReadOnly = True
        Me.RefStarsU_TB.Size = New System.Drawing.Size(88, 20)
        Me.RefStarsU_TB.TabIndex = 54
        '
        'RefStarsSU_TB
        '
        Me.RefStarsSU_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsSU_TB.Location = New System.Drawing.Point(246, 73)
        Me.RefStarsSU_TB.Name = "RefStarsSU_TB"
        Me.RefStarsSU_TB.ReadOnly = True
        Me.RefStarsSU_TB.Size = New System.Drawing.Size(88, 20)
        Me.RefStarsSU_TB.TabIndex = 56
        '
        'RefStarsMagSU_Lbl
        '
        Me.RefStarsMagSU_Lbl.AutoSize = True
        Me.RefStarsMagSU_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsMagSU_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsMagSU_Lbl.Location = New System.Drawing.Point(224, 76)
        Me.RefStarsMagSU_Lbl.Name = "RefStarsMagSU_Lbl"
        Me.RefStarsMagSU_Lbl.Size = New System.Drawing.Size(18, 13)
        Me.RefStarsMagSU_Lbl.TabIndex = 57
        Me.RefStarsMagSU_Lbl.Text = "u:"
        '
        'RefStarsSelectedForPhotometry_CB
        '
        Me.RefStarsSelectedForPhotometry_CB.AutoSize = True
        Me.RefStarsSelectedForPhotometry_CB.Enabled = False
        Me.RefStarsSelectedForPhotometry_CB.ForeColor = System.Drawing.Color.Black
        Me.RefStarsSelectedForPhotometry_CB.Location = New System.Drawing.Point(19, 233)
        Me.RefStarsSelectedForPhotometry_CB.Name = "RefStarsSelectedForPhotometry_CB"
        Me.RefStarsSelectedForPhotometry_CB.Size = New System.Drawing.Size(15, 14)
        Me.RefStarsSelectedForPhotometry_CB.TabIndex = 53
        Me.RefStarsSelectedForPhotometry_CB.UseVisualStyleBackColor = True
        '
        'RefStarsComment_TB
        '
        Me.RefStarsComment_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsComment_TB.Location = New System.Drawing.Point(246, 202)
        Me.RefStarsComment_TB.Name = "RefStarsComment_TB"
        Me.RefStarsComment_TB.ReadOnly = True
        Me.RefStarsComment_TB.Size = New System.Drawing.Size(190, 18)
        Me.RefStarsComment_TB.TabIndex = 52
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label13.Location = New System.Drawing.Point(184, 205)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(57, 13)
        Me.Label13.TabIndex = 51
        Me.Label13.Text = "Comment: "
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label10.Location = New System.Drawing.Point(24, 56)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(37, 9)
        Me.Label10.TabIndex = 23
        Me.Label10.Text = "(J2000.0)"
        '
        'RefStarsSZ_Lbl
        '
        Me.RefStarsSZ_Lbl.AutoSize = True
        Me.RefStarsSZ_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsSZ_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsSZ_Lbl.Location = New System.Drawing.Point(340, 179)
        Me.RefStarsSZ_Lbl.Name = "RefStarsSZ_Lbl"
        Me.RefStarsSZ_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.RefStarsSZ_Lbl.TabIndex = 50
        Me.RefStarsSZ_Lbl.Text = "APASS DR10"
        '
        'RefStarsSI_Lbl
        '
        Me.RefStarsSI_Lbl.AutoSize = True
        Me.RefStarsSI_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsSI_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsSI_Lbl.Location = New System.Drawing.Point(340, 155)
        Me.RefStarsSI_Lbl.Name = "RefStarsSI_Lbl"
        Me.RefStarsSI_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.RefStarsSI_Lbl.TabIndex = 49
        Me.RefStarsSI_Lbl.Text = "APASS DR10"
        '
        'RefStarsSR_Lbl
        '
        Me.RefStarsSR_Lbl.AutoSize = True
        Me.RefStarsSR_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsSR_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsSR_Lbl.Location = New System.Drawing.Point(340, 129)
        Me.RefStarsSR_Lbl.Name = "RefStarsSR_Lbl"
        Me.RefStarsSR_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.RefStarsSR_Lbl.TabIndex = 48
        Me.RefStarsSR_Lbl.Text = "APASS DR10"
        '
        'RefStarsSG_Lbl
        '
        Me.RefStarsSG_Lbl.AutoSize = True
        Me.RefStarsSG_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsSG_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsSG_Lbl.Location = New System.Drawing.Point(340, 103)
        Me.RefStarsSG_Lbl.Name = "RefStarsSG_Lbl"
        Me.RefStarsSG_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.RefStarsSG_Lbl.TabIndex = 47
        Me.RefStarsSG_Lbl.Text = "APASS DR10"
        '
        'RefStarsI_Lbl
        '
        Me.RefStarsI_Lbl.AutoSize = True
        Me.RefStarsI_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsI_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsI_Lbl.Location = New System.Drawing.Point(132, 180)
        Me.RefStarsI_Lbl.Name = "RefStarsI_Lbl"
        Me.RefStarsI_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.RefStarsI_Lbl.TabIndex = 45
        Me.RefStarsI_Lbl.Text = "APASS DR10"
        '
        'RefStarsR_Lbl
        '
        Me.RefStarsR_Lbl.AutoSize = True
        Me.RefStarsR_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsR_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsR_Lbl.Location = New System.Drawing.Point(132, 155)
        Me.RefStarsR_Lbl.Name = "RefStarsR_Lbl"
        Me.RefStarsR_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.RefStarsR_Lbl.TabIndex = 44
        Me.RefStarsR_Lbl.Text = "APASS DR10"
        '
        'RefStarsV_Lbl
        '
        Me.RefStarsV_Lbl.AutoSize = True
        Me.RefStarsV_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsV_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsV_Lbl.Location = New System.Drawing.Point(132, 129)
        Me.RefStarsV_Lbl.Name = "RefStarsV_Lbl"
        Me.RefStarsV_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.RefStarsV_Lbl.TabIndex = 43
        Me.RefStarsV_Lbl.Text = "APASS DR10"
        '
        'RefStarsB_Lbl
        '
        Me.RefStarsB_Lbl.AutoSize = True
        Me.RefStarsB_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsB_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsB_Lbl.Location = New System.Drawing.Point(132, 104)
        Me.RefStarsB_Lbl.Name = "RefStarsB_Lbl"
        Me.RefStarsB_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.RefStarsB_Lbl.TabIndex = 42
        Me.RefStarsB_Lbl.Text = "APASS DR10"
        '
        'RefStarsAAVSOLbl_TB
        '
        Me.RefStarsAAVSOLbl_TB.Location = New System.Drawing.Point(333, 31)
        Me.RefStarsAAVSOLbl_TB.Name = "RefStarsAAVSOLbl_TB"
        Me.RefStarsAAVSOLbl_TB.ReadOnly = True
        Me.RefStarsAAVSOLbl_TB.Size = New System.Drawing.Size(103, 20)
        Me.RefStarsAAVSOLbl_TB.TabIndex = 40
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.ForeColor = System.Drawing.Color.Red
        Me.Label23.Location = New System.Drawing.Point(10, 15)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(47, 13)
        Me.Label23.TabIndex = 2
        Me.Label23.Text = "Name: "
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label26.Location = New System.Drawing.Point(330, 15)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(71, 13)
        Me.Label26.TabIndex = 41
        Me.Label26.Text = "AAVSO label:"
        '
        'RefStarsMagB_Lbl
        '
        Me.RefStarsMagB_Lbl.AutoSize = True
        Me.RefStarsMagB_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsMagB_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsMagB_Lbl.Location = New System.Drawing.Point(16, 103)
        Me.RefStarsMagB_Lbl.Name = "RefStarsMagB_Lbl"
        Me.RefStarsMagB_Lbl.Size = New System.Drawing.Size(19, 13)
        Me.RefStarsMagB_Lbl.TabIndex = 8
        Me.RefStarsMagB_Lbl.Text = "B:"
        '
        'RefStarsB_TB
        '
        Me.RefStarsB_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsB_TB.Location = New System.Drawing.Point(38, 100)
        Me.RefStarsB_TB.Name = "RefStarsB_TB"
        Me.RefStarsB_TB.ReadOnly = True
        Me.RefStarsB_TB.Size = New System.Drawing.Size(88, 20)
        Me.RefStarsB_TB.TabIndex = 7
        '
        'RefStarsMagV_Lbl
        '
        Me.RefStarsMagV_Lbl.AutoSize = True
        Me.RefStarsMagV_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsMagV_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsMagV_Lbl.Location = New System.Drawing.Point(16, 128)
        Me.RefStarsMagV_Lbl.Name = "RefStarsMagV_Lbl"
        Me.RefStarsMagV_Lbl.Size = New System.Drawing.Size(19, 13)
        Me.RefStarsMagV_Lbl.TabIndex = 10
        Me.RefStarsMagV_Lbl.Text = "V:"
        '
        'RefStarsSZ_TB
        '
        Me.RefStarsSZ_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsSZ_TB.Location = New System.Drawing.Point(246, 175)
        Me.RefStarsSZ_TB.Name = "RefStarsSZ_TB"
        Me.RefStarsSZ_TB.ReadOnly = True
        Me.RefStarsSZ_TB.Size = New System.Drawing.Size(88, 20)
        Me.RefStarsSZ_TB.TabIndex = 36
        '
        'RefStarsV_TB
        '
        Me.RefStarsV_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsV_TB.Location = New System.Drawing.Point(38, 125)
        Me.RefStarsV_TB.Name = "RefStarsV_TB"
        Me.RefStarsV_TB.ReadOnly = True
        Me.RefStarsV_TB.Size = New System.Drawing.Size(88, 20)
        Me.RefStarsV_TB.TabIndex = 9
        '
        'RefStarsMagSZ_Lbl
        '
        Me.RefStarsMagSZ_Lbl.AutoSize = True
        Me.RefStarsMagSZ_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsMagSZ_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsMagSZ_Lbl.Location = New System.Drawing.Point(224, 177)
        Me.RefStarsMagSZ_Lbl.Name = "RefStarsMagSZ_Lbl"
        Me.RefStarsMagSZ_Lbl.Size = New System.Drawing.Size(17, 13)
        Me.RefStarsMagSZ_Lbl.TabIndex = 37
        Me.RefStarsMagSZ_Lbl.Text = "z:"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label12.Location = New System.Drawing.Point(10, 41)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(72, 13)
        Me.Label12.TabIndex = 22
        Me.Label12.Text = "Coordinates : "
        '
        'RefStarsSI_TB
        '
        Me.RefStarsSI_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsSI_TB.Location = New System.Drawing.Point(246, 150)
        Me.RefStarsSI_TB.Name = "RefStarsSI_TB"
        Me.RefStarsSI_TB.ReadOnly = True
        Me.RefStarsSI_TB.Size = New System.Drawing.Size(88, 20)
        Me.RefStarsSI_TB.TabIndex = 34
        '
        'RefStarsCoordinates_TB
        '
        Me.RefStarsCoordinates_TB.Location = New System.Drawing.Point(94, 39)
        Me.RefStarsCoordinates_TB.Name = "RefStarsCoordinates_TB"
        Me.RefStarsCoordinates_TB.ReadOnly = True
        Me.RefStarsCoordinates_TB.Size = New System.Drawing.Size(186, 20)
        Me.RefStarsCoordinates_TB.TabIndex = 21
        '
        'RefStarsMagSI_Lbl
        '
        Me.RefStarsMagSI_Lbl.AutoSize = True
        Me.RefStarsMagSI_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsMagSI_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsMagSI_Lbl.Location = New System.Drawing.Point(224, 152)
        Me.RefStarsMagSI_Lbl.Name = "RefStarsMagSI_Lbl"
        Me.RefStarsMagSI_Lbl.Size = New System.Drawing.Size(14, 13)
        Me.RefStarsMagSI_Lbl.TabIndex = 35
        Me.RefStarsMagSI_Lbl.Text = "i:"
        '
        'RefStars_CB
        '
        Me.RefStars_CB.BackColor = System.Drawing.SystemColors.Control
        Me.RefStars_CB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStars_CB.ForeColor = System.Drawing.Color.Red
        Me.RefStars_CB.FormattingEnabled = True
        Me.RefStars_CB.Location = New System.Drawing.Point(94, 12)
        Me.RefStars_CB.Name = "RefStars_CB"
        Me.RefStars_CB.Size = New System.Drawing.Size(186, 21)
        Me.RefStars_CB.TabIndex = 19
        '
        'RefStarsSR_TB
        '
        Me.RefStarsSR_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsSR_TB.Location = New System.Drawing.Point(246, 125)
        Me.RefStarsSR_TB.Name = "RefStarsSR_TB"
        Me.RefStarsSR_TB.ReadOnly = True
        Me.RefStarsSR_TB.Size = New System.Drawing.Size(88, 20)
        Me.RefStarsSR_TB.TabIndex = 32
        '
        'RefstarsMagSR_Lbl
        '
        Me.RefstarsMagSR_Lbl.AutoSize = True
        Me.RefstarsMagSR_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefstarsMagSR_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefstarsMagSR_Lbl.Location = New System.Drawing.Point(224, 127)
        Me.RefstarsMagSR_Lbl.Name = "RefstarsMagSR_Lbl"
        Me.RefstarsMagSR_Lbl.Size = New System.Drawing.Size(15, 13)
        Me.RefstarsMagSR_Lbl.TabIndex = 33
        Me.RefstarsMagSR_Lbl.Text = "r:"
        '
        'RefStarsMagBmV_Lbl
        '
        Me.RefStarsMagBmV_Lbl.AutoSize = True
        Me.RefStarsMagBmV_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsMagBmV_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsMagBmV_Lbl.Location = New System.Drawing.Point(4, 204)
        Me.RefStarsMagBmV_Lbl.Name = "RefStarsMagBmV_Lbl"
        Me.RefStarsMagBmV_Lbl.Size = New System.Drawing.Size(31, 13)
        Me.RefStarsMagBmV_Lbl.TabIndex = 25
        Me.RefStarsMagBmV_Lbl.Text = "B-V:"
        '
        'RefStarsSG_TB
        '
        Me.RefStarsSG_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsSG_TB.Location = New System.Drawing.Point(246, 99)
        Me.RefStarsSG_TB.Name = "RefStarsSG_TB"
        Me.RefStarsSG_TB.ReadOnly = True
        Me.RefStarsSG_TB.Size = New System.Drawing.Size(88, 20)
        Me.RefStarsSG_TB.TabIndex = 30
        '
        'RefStarsBmV_TB
        '
        Me.RefStarsBmV_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsBmV_TB.Location = New System.Drawing.Point(38, 202)
        Me.RefStarsBmV_TB.Name = "RefStarsBmV_TB"
        Me.RefStarsBmV_TB.ReadOnly = True
        Me.RefStarsBmV_TB.Size = New System.Drawing.Size(88, 20)
        Me.RefStarsBmV_TB.TabIndex = 24
        '
        'RefStarsMagSG_Lbl
        '
        Me.RefStarsMagSG_Lbl.AutoSize = True
        Me.RefStarsMagSG_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsMagSG_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsMagSG_Lbl.Location = New System.Drawing.Point(224, 102)
        Me.RefStarsMagSG_Lbl.Name = "RefStarsMagSG_Lbl"
        Me.RefStarsMagSG_Lbl.Size = New System.Drawing.Size(18, 13)
        Me.RefStarsMagSG_Lbl.TabIndex = 31
        Me.RefStarsMagSG_Lbl.Text = "g:"
        '
        'RefStarsMagR_Lbl
        '
        Me.RefStarsMagR_Lbl.AutoSize = True
        Me.RefStarsMagR_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsMagR_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsMagR_Lbl.Location = New System.Drawing.Point(16, 153)
        Me.RefStarsMagR_Lbl.Name = "RefStarsMagR_Lbl"
        Me.RefStarsMagR_Lbl.Size = New System.Drawing.Size(20, 13)
        Me.RefStarsMagR_Lbl.TabIndex = 27
        Me.RefStarsMagR_Lbl.Text = "R:"
        '
        'RefStarsI_TB
        '
        Me.RefStarsI_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsI_TB.Location = New System.Drawing.Point(38, 176)
        Me.RefStarsI_TB.Name = "RefStarsI_TB"
        Me.RefStarsI_TB.ReadOnly = True
        Me.RefStarsI_TB.Size = New System.Drawing.Size(88, 20)
        Me.RefStarsI_TB.TabIndex = 28
        '
        'RefStarsR_TB
        '
        Me.RefStarsR_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsR_TB.Location = New System.Drawing.Point(38, 151)
        Me.RefStarsR_TB.Name = "RefStarsR_TB"
        Me.RefStarsR_TB.ReadOnly = True
        Me.RefStarsR_TB.Size = New System.Drawing.Size(88, 20)
        Me.RefStarsR_TB.TabIndex = 26
        '
        'RefStarsMagI_Lbl
        '
        Me.RefStarsMagI_Lbl.AutoSize = True
        Me.RefStarsMagI_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsMagI_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsMagI_Lbl.Location = New System.Drawing.Point(16, 178)
        Me.RefStarsMagI_Lbl.Name = "RefStarsMagI_Lbl"
        Me.RefStarsMagI_Lbl.Size = New System.Drawing.Size(15, 13)
        Me.RefStarsMagI_Lbl.TabIndex = 29
        Me.RefStarsMagI_Lbl.Text = "I:"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.CheckStarSU_Lbl)
        Me.TabPage2.Controls.Add(Me.CheckStarU_Lbl)
        Me.TabPage2.Controls.Add(Me.CheckStarMagU_Lbl)
        Me.TabPage2.Controls.Add(Me.CheckStarU_TB)
        Me.TabPage2.Controls.Add(Me.CheckStarSU_TB)
        Me.TabPage2.Controls.Add(Me.CheckStarMagSU_Lbl)
        Me.TabPage2.Controls.Add(Me.CheckStarComment_TB)
        Me.TabPage2.Controls.Add(Me.Label14)
        Me.TabPage2.Controls.Add(Me.Label60)
        Me.TabPage2.Controls.Add(Me.CheckStarName_TB)
        Me.TabPage2.Controls.Add(Me.CheckStarAAVSOLbl_TB)
        Me.TabPage2.Controls.Add(Me.Label51)
        Me.TabPage2.Controls.Add(Me.Label59)
        Me.TabPage2.Controls.Add(Me.CheckStarCoordinates_TB)
        Me.TabPage2.Controls.Add(Me.CheckStarSZ_Lbl)
        Me.TabPage2.Controls.Add(Me.CheckStarSI_Lbl)
        Me.TabPage2.Controls.Add(Me.CheckStarSR_Lbl)
        Me.TabPage2.Controls.Add(Me.CheckStarSG_Lbl)
        Me.TabPage2.Controls.Add(Me.CheckStarI_LbL)
        Me.TabPage2.Controls.Add(Me.CheckStarR_Lbl)
        Me.TabPage2.Controls.Add(Me.CheckStarV_Lbl)
        Me.TabPage2.Controls.Add(Me.CheckStarB_Lbl)
        Me.TabPage2.Controls.Add(Me.CheckStarMagB_Lbl)
        Me.TabPage2.Controls.Add(Me.CheckStarB_TB)
        Me.TabPage2.Controls.Add(Me.CheckStarMagV_Lbl)
        Me.TabPage2.Controls.Add(Me.CheckStarSZ_TB)
        Me.TabPage2.Controls.Add(Me.CheckStarV_TB)
        Me.TabPage2.Controls.Add(Me.CheckStarMagSZ_Lbl)
        Me.TabPage2.Controls.Add(Me.CheckStarSI_TB)
        Me.TabPage2.Controls.Add(Me.CheckStarMagSI_Lbl)
        Me.TabPage2.Controls.Add(Me.CheckStarSR_TB)
        Me.TabPage2.Controls.Add(Me.CheckStarMagSR_Lbl)
        Me.TabPage2.Controls.Add(Me.CheckStarMagBmV_Lbl)
        Me.TabPage2.Controls.Add(Me.CheckStarSG_TB)
        Me.TabPage2.Controls.Add(Me.CheckStarBmV_TB)
        Me.TabPage2.Controls.Add(Me.CheckStarMagSG_Lbl)
        Me.TabPage2.Controls.Add(Me.CheckStarMagR_Lbl)
        Me.TabPage2.Controls.Add(Me.CheckStarI_TB)
        Me.TabPage2.Controls.Add(Me.CheckStarR_TB)
        Me.TabPage2.Controls.Add(Me.CheckStarMagI_Lbl)
        Me.TabPage2.Controls.Add(Me.Label45)
        Me.TabPage2.ForeColor = System.Drawing.Color.DeepSkyBlue
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.TabPage2.Size = New System.Drawing.Size(451, 257)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Check Star"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'CheckStarSU_Lbl
        '
        Me.CheckStarSU_Lbl.AutoSize = True
        Me.CheckStarSU_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckStarSU_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckStarSU_Lbl.Location = New System.Drawing.Point(340, 77)
        Me.CheckStarSU_Lbl.Name = "CheckStarSU_Lbl"
        Me.CheckStarSU_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.CheckStarSU_Lbl.TabIndex = 95
        Me.CheckStarSU_Lbl.Text = "APASS DR10"
        '
        'CheckStarU_Lbl
        '
        Me.CheckStarU_Lbl.AutoSize = True
        Me.CheckStarU_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckStarU_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckStarU_Lbl.Location = New System.Drawing.Point(132, 78)
        Me.CheckStarU_Lbl.Name = "CheckStarU_Lbl"
        Me.CheckStarU_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.CheckStarU_Lbl.TabIndex = 94
        Me.CheckStarU_Lbl.Text = "APASS DR10"
        '
        'CheckStarMagU_Lbl
        '
        Me.CheckStarMagU_Lbl.AutoSize = True
        Me.CheckStarMagU_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckStarMagU_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckStarMagU_Lbl.Location = New System.Drawing.Point(16, 77)
        Me.CheckStarMagU_Lbl.Name = "CheckStarMagU_Lbl"
        Me.CheckStarMagU_Lbl.Size = New System.Drawing.Size(20, 13)
        Me.CheckStarMagU_Lbl.TabIndex = 91
        Me.CheckStarMagU_Lbl.Text = "U:"
        '
        'CheckStarU_TB
        '
        Me.CheckStarU_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckStarU_TB.Location = New System.Drawing.Point(38, 74)
        Me.CheckStarU_TB.Name = "CheckStarU_TB"
        Me.CheckStarU_TB.ReadOnly = True
        Me.CheckStarU_TB.Size = New System.Drawing.Size(88, 20)
        Me.CheckStarU_TB.TabIndex = 90
        '
        'CheckStarSU_TB
        '
        Me.CheckStarSU_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckStarSU_TB.Location = New System.Drawing.Point(246, 73)
        Me.CheckStarSU_TB.Name = "CheckStarSU_TB"
        Me.CheckStarSU_TB.ReadOnly = True
        Me.CheckStarSU_TB.Size = New System.Drawing.Size(88, 20)
        Me.CheckStarSU_TB.TabIndex = 92
        '
        'CheckStarMagSU_Lbl
        '
        Me.CheckStarMagSU_Lbl.AutoSize = True
        Me.CheckStarMagSU_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckStarMagSU_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckStarMagSU_Lbl.Location = New System.Drawing.Point(224, 76)
        Me.CheckStarMagSU_Lbl.Name = "CheckStarMagSU_Lbl"
        Me.CheckStarMagSU_Lbl.Size = New System.Drawing.Size(18, 13)
        Me.CheckStarMagSU_Lbl.TabIndex = 93
        Me.CheckStarMagSU_Lbl.Text = "u:"
        '
        'CheckStarComment_TB
        '
        Me.CheckStarComment_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckStarComment_TB.Location = New System.Drawing.Point(246, 202)
        Me.CheckStarComment_TB.Name = "CheckStarComment_TB"
        Me.CheckStarComment_TB.ReadOnly = True
        Me.CheckStarComment_TB.Size = New System.Drawing.Size(190, 18)
        Me.CheckStarComment_TB.TabIndex = 88
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label14.Location = New System.Drawing.Point(184, 205)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(54, 13)
        Me.Label14.TabIndex = 87
        Me.Label14.Text = "Comment:"
        '
        'Label60
        '
        Me.Label60.AutoSize = True
        Me.Label60.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label60.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label60.Location = New System.Drawing.Point(24, 56)
        Me.Label60.Name = "Label60"
        Me.Label60.Size = New System.Drawing.Size(37, 9)
        Me.Label60.TabIndex = 83
        Me.Label60.Text = "(J2000.0)"
        '
        'CheckStarName_TB
        '
        Me.CheckStarName_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckStarName_TB.ForeColor = System.Drawing.Color.DeepSkyBlue
        Me.CheckStarName_TB.Location = New System.Drawing.Point(94, 12)
        Me.CheckStarName_TB.Name = "CheckStarName_TB"
        Me.CheckStarName_TB.ReadOnly = True
        Me.CheckStarName_TB.Size = New System.Drawing.Size(186, 20)
        Me.CheckStarName_TB.TabIndex = 86
        '
        'CheckStarAAVSOLbl_TB
        '
        Me.CheckStarAAVSOLbl_TB.Location = New System.Drawing.Point(333, 31)
        Me.CheckStarAAVSOLbl_TB.Name = "CheckStarAAVSOLbl_TB"
        Me.CheckStarAAVSOLbl_TB.ReadOnly = True
        Me.CheckStarAAVSOLbl_TB.Size = New System.Drawing.Size(103, 20)
        Me.CheckStarAAVSOLbl_TB.TabIndex = 84
        '
        'Label51
        '
        Me.Label51.AutoSize = True
        Me.Label51.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label51.Location = New System.Drawing.Point(330, 15)
        Me.Label51.Name = "Label51"
        Me.Label51.Size = New System.Drawing.Size(71, 13)
        Me.Label51.TabIndex = 85
        Me.Label51.Text = "AAVSO label:"
        '
        'Label59
        '
        Me.Label59.AutoSize = True
        Me.Label59.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label59.Location = New System.Drawing.Point(10, 41)
        Me.Label59.Name = "Label59"
        Me.Label59.Size = New System.Drawing.Size(72, 13)
        Me.Label59.TabIndex = 82
        Me.Label59.Text = "Coordinates : "
        '
        'CheckStarCoordinates_TB
        '
        Me.CheckStarCoordinates_TB.Location = New System.Drawing.Point(95, 39)
        Me.CheckStarCoordinates_TB.Name = "CheckStarCoordinates_TB"
        Me.CheckStarCoordinates_TB.ReadOnly = True
        Me.CheckStarCoordinates_TB.Size = New System.Drawing.Size(185, 20)
        Me.CheckStarCoordinates_TB.TabIndex = 81
        '
        'CheckStarSZ_Lbl
        '
        Me.CheckStarSZ_Lbl.AutoSize = True
        Me.CheckStarSZ_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckStarSZ_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckStarSZ_Lbl.Location = New System.Drawing.Point(340, 179)
        Me.CheckStarSZ_Lbl.Name = "CheckStarSZ_Lbl"
        Me.CheckStarSZ_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.CheckStarSZ_Lbl.TabIndex = 79
        Me.CheckStarSZ_Lbl.Text = "APASS DR10"
        '
        'CheckStarSI_Lbl
        '
        Me.CheckStarSI_Lbl.AutoSize = True
        Me.CheckStarSI_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckStarSI_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckStarSI_Lbl.Location = New System.Drawing.Point(340, 155)
        Me.CheckStarSI_Lbl.Name = "CheckStarSI_Lbl"
        Me.CheckStarSI_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.CheckStarSI_Lbl.TabIndex = 78
        Me.CheckStarSI_Lbl.Text = "APASS DR10"
        '
        'CheckStarSR_Lbl
        '
        Me.CheckStarSR_Lbl.AutoSize = True
        Me.CheckStarSR_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckStarSR_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckStarSR_Lbl.Location = New System.Drawing.Point(340, 129)
        Me.CheckStarSR_Lbl.Name = "CheckStarSR_Lbl"
        Me.CheckStarSR_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.CheckStarSR_Lbl.TabIndex = 77
        Me.CheckStarSR_Lbl.Text = "APASS DR10"
        '
        'CheckStarSG_Lbl
        '
        Me.CheckStarSG_Lbl.AutoSize = True
        Me.CheckStarSG_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckStarSG_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckStarSG_Lbl.Location = New System.Drawing.Point(340, 103)
        Me.CheckStarSG_Lbl.Name = "CheckStarSG_Lbl"
        Me.CheckStarSG_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.CheckStarSG_Lbl.TabIndex = 76
        Me.CheckStarSG_Lbl.Text = "APASS DR10"
        '
        'CheckStarI_LbL
        '
        Me.CheckStarI_LbL.AutoSize = True
        Me.CheckStarI_LbL.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckStarI_LbL.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckStarI_LbL.Location = New System.Drawing.Point(132, 180)
        Me.CheckStarI_LbL.Name = "CheckStarI_LbL"
        Me.CheckStarI_LbL.Size = New System.Drawing.Size(63, 12)
        Me.CheckStarI_LbL.TabIndex = 75
        Me.CheckStarI_LbL.Text = "APASS DR10"
        '
        'CheckStarR_Lbl
        '
        Me.CheckStarR_Lbl.AutoSize = True
        Me.CheckStarR_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckStarR_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckStarR_Lbl.Location = New System.Drawing.Point(132, 155)
        Me.CheckStarR_Lbl.Name = "CheckStarR_Lbl"
        Me.CheckStarR_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.CheckStarR_Lbl.TabIndex = 74
        Me.CheckStarR_Lbl.Text = "APASS DR10"
        '
        'CheckStarV_Lbl
        '
        Me.CheckStarV_Lbl.AutoSize = True
        Me.CheckStarV_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckStarV_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckStarV_Lbl.Location = New System.Drawing.Point(132, 129)
        Me.CheckStarV_Lbl.Name = "CheckStarV_Lbl"
        Me.CheckStarV_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.CheckStarV_Lbl.TabIndex = 73
        Me.CheckStarV_Lbl.Text = "APASS DR10"
        '
        'CheckStarB_Lbl
        '
        Me.CheckStarB_Lbl.AutoSize = True
        Me.CheckStarB_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckStarB_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckStarB_Lbl.Location = New System.Drawing.Point(132, 104)
        Me.CheckStarB_Lbl.Name = "CheckStarB_Lbl"
        Me.CheckStarB_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.CheckStarB_Lbl.TabIndex = 72
        Me.CheckStarB_Lbl.Text = "APASS DR10"
        '
        'CheckStarMagB_Lbl
        '
        Me.CheckStarMagB_Lbl.AutoSize = True
        Me.CheckStarMagB_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckStarMagB_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckStarMagB_Lbl.Location = New System.Drawing.Point(16, 103)
        Me.CheckStarMagB_Lbl.Name = "CheckStarMagB_Lbl"
        Me.CheckStarMagB_Lbl.Size = New System.Drawing.Size(19, 13)
        Me.CheckStarMagB_Lbl.TabIndex = 55
        Me.CheckStarMagB_Lbl.Text = "B:"
        '
        'CheckStarB_TB
        '
        Me.CheckStarB_TB.Location = New System.Drawing.Point(38, 100)
        Me.CheckStarB_TB.Name = "CheckStarB_TB"
        Me.CheckStarB_TB.ReadOnly = True
        Me.CheckStarB_TB.Size = New System.Drawing.Size(88, 20)
        Me.CheckStarB_TB.TabIndex = 54
        '
        'CheckStarMagV_Lbl
        '
        Me.CheckStarMagV_Lbl.AutoSize = True
        Me.CheckStarMagV_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckStarMagV_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckStarMagV_Lbl.Location = New System.Drawing.Point(16, 128)
        Me.CheckStarMagV_Lbl.Name = "CheckStarMagV_Lbl"
        Me.CheckStarMagV_Lbl.Size = New System.Drawing.Size(19, 13)
        Me.CheckStarMagV_Lbl.TabIndex = 57
        Me.CheckStarMagV_Lbl.Text = "V:"
        '
        'CheckStarSZ_TB
        '
        Me.CheckStarSZ_TB.Location = New System.Drawing.Point(246, 175)
        Me.CheckStarSZ_TB.Name = "CheckStarSZ_TB"
        Me.CheckStarSZ_TB.ReadOnly = True
        Me.CheckStarSZ_TB.Size = New System.Drawing.Size(88, 20)
        Me.CheckStarSZ_TB.TabIndex = 70
        '
        'CheckStarV_TB
        '
        Me.CheckStarV_TB.Location = New System.Drawing.Point(38, 125)
        Me.CheckStarV_TB.Name = "CheckStarV_TB"
        Me.CheckStarV_TB.ReadOnly = True
        Me.CheckStarV_TB.Size = New System.Drawing.Size(88, 20)
        Me.CheckStarV_TB.TabIndex = 56
        '
        'CheckStarMagSZ_Lbl
        '
        Me.CheckStarMagSZ_Lbl.AutoSize = True
        Me.CheckStarMagSZ_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckStarMagSZ_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckStarMagSZ_Lbl.Location = New System.Drawing.Point(224, 177)
        Me.CheckStarMagSZ_Lbl.Name = "CheckStarMagSZ_Lbl"
        Me.CheckStarMagSZ_Lbl.Size = New System.Drawing.Size(17, 13)
        Me.CheckStarMagSZ_Lbl.TabIndex = 71
        Me.CheckStarMagSZ_Lbl.Text = "z:"
        '
        'CheckStarSI_TB
        '
        Me.CheckStarSI_TB.Location = New System.Drawing.Point(246, 150)
        Me.CheckStarSI_TB.Name = "CheckStarSI_TB"
        Me.CheckStarSI_TB.ReadOnly = True
        Me.CheckStarSI_TB.Size = New System.Drawing.Size(88, 20)
        Me.CheckStarSI_TB.TabIndex = 68
        '
        'CheckStarMagSI_Lbl
        '
        Me.CheckStarMagSI_Lbl.AutoSize = True
        Me.CheckStarMagSI_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckStarMagSI_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckStarMagSI_Lbl.Location = New System.Drawing.Point(224, 152)
        Me.CheckStarMagSI_Lbl.Name = "CheckStarMagSI_Lbl"
        Me.CheckStarMagSI_Lbl.Size = New System.Drawing.Size(14, 13)
        Me.CheckStarMagSI_Lbl.TabIndex = 69
        Me.CheckStarMagSI_Lbl.Text = "i:"
        '
        'CheckStarSR_TB
        '
        Me.CheckStarSR_TB.Location = New System.Drawing.Point(246, 125)
        Me.CheckStarSR_TB.Name = "CheckStarSR_TB"
        Me.CheckStarSR_TB.ReadOnly = True
        Me.CheckStarSR_TB.Size = New System.Drawing.Size(88, 20)
        Me.CheckStarSR_TB.TabIndex = 66
        '
        'CheckStarMagSR_Lbl
        '
        Me.CheckStarMagSR_Lbl.AutoSize = True
        Me.CheckStarMagSR_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckStarMagSR_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckStarMagSR_Lbl.Location = New System.Drawing.Point(224, 127)
        Me.CheckStarMagSR_Lbl.Name = "CheckStarMagSR_Lbl"
        Me.CheckStarMagSR_Lbl.Size = New System.Drawing.Size(15, 13)
        Me.CheckStarMagSR_Lbl.TabIndex = 67
        Me.CheckStarMagSR_Lbl.Text = "r:"
        '
        'CheckStarMagBmV_Lbl
        '
        Me.CheckStarMagBmV_Lbl.AutoSize = True
        Me.CheckStarMagBmV_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckStarMagBmV_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckStarMagBmV_Lbl.Location = New System.Drawing.Point(4, 204)
        Me.CheckStarMagBmV_Lbl.Name = "CheckStarMagBmV_Lbl"
        Me.CheckStarMagBmV_Lbl.Size = New System.Drawing.Size(31, 13)
        Me.CheckStarMagBmV_Lbl.TabIndex = 59
        Me.CheckStarMagBmV_Lbl.Text = "B-V:"
        '
        'CheckStarSG_TB
        '
        Me.CheckStarSG_TB.Location = New System.Drawing.Point(246, 99)
        Me.CheckStarSG_TB.Name = "CheckStarSG_TB"
        Me.CheckStarSG_TB.ReadOnly = True
        Me.CheckStarSG_TB.Size = New System.Drawing.Size(88, 20)
        Me.CheckStarSG_TB.TabIndex = 64
        '
        'CheckStarBmV_TB
        '
        Me.CheckStarBmV_TB.Location = New System.Drawing.Point(38, 202)
        Me.CheckStarBmV_TB.Name = "CheckStarBmV_TB"
        Me.CheckStarBmV_TB.ReadOnly = True
        Me.CheckStarBmV_TB.Size = New System.Drawing.Size(88, 20)
        Me.CheckStarBmV_TB.TabIndex = 58
        '
        'CheckStarMagSG_Lbl
        '
        Me.CheckStarMagSG_Lbl.AutoSize = True
        Me.CheckStarMagSG_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckStarMagSG_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckStarMagSG_Lbl.Location = New System.Drawing.Point(224, 102)
        Me.CheckStarMagSG_Lbl.Name = "CheckStarMagSG_Lbl"
        Me.CheckStarMagSG_Lbl.Size = New System.Drawing.Size(18, 13)
        Me.CheckStarMagSG_Lbl.TabIndex = 65
        Me.CheckStarMagSG_Lbl.Text = "g:"
        '
        'CheckStarMagR_Lbl
        '
        Me.CheckStarMagR_Lbl.AutoSize = True
        Me.CheckStarMagR_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckStarMagR_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckStarMagR_Lbl.Location = New System.Drawing.Point(16, 153)
        Me.CheckStarMagR_Lbl.Name = "CheckStarMagR_Lbl"
        Me.CheckStarMagR_Lbl.Size = New System.Drawing.Size(20, 13)
        Me.CheckStarMagR_Lbl.TabIndex = 61
        Me.CheckStarMagR_Lbl.Text = "R:"
        '
        'CheckStarI_TB
        '
        Me.CheckStarI_TB.Location = New System.Drawing.Point(38, 176)
        Me.CheckStarI_TB.Name = "CheckStarI_TB"
        Me.CheckStarI_TB.ReadOnly = True
        Me.CheckStarI_TB.Size = New System.Drawing.Size(88, 20)
        Me.CheckStarI_TB.TabIndex = 62
        '
        'CheckStarR_TB
        '
        Me.CheckStarR_TB.Location = New System.Drawing.Point(38, 151)
        Me.CheckStarR_TB.Name = "CheckStarR_TB"
        Me.CheckStarR_TB.ReadOnly = True
        Me.CheckStarR_TB.Size = New System.Drawing.Size(88, 20)
        Me.CheckStarR_TB.TabIndex = 60
        '
        'CheckStarMagI_Lbl
        '
        Me.CheckStarMagI_Lbl.AutoSize = True
        Me.CheckStarMagI_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckStarMagI_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckStarMagI_Lbl.Location = New System.Drawing.Point(16, 178)
        Me.CheckStarMagI_Lbl.Name = "CheckStarMagI_Lbl"
        Me.CheckStarMagI_Lbl.Size = New System.Drawing.Size(15, 13)
        Me.CheckStarMagI_Lbl.TabIndex = 63
        Me.CheckStarMagI_Lbl.Text = "I:"
        '
        'Label45
        '
        Me.Label45.AutoSize = True
        Me.Label45.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label45.ForeColor = System.Drawing.Color.DeepSkyBlue
        Me.Label45.Location = New System.Drawing.Point(10, 15)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(47, 13)
        Me.Label45.TabIndex = 46
        Me.Label45.Text = "Name: "
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.Label17)
        Me.TabPage3.Controls.Add(Me.CompStarsSU_Lbl)
        Me.TabPage3.Controls.Add(Me.CompStarsU_Lbl)
        Me.TabPage3.Controls.Add(Me.CompStarsMagU_Lbl)
        Me.TabPage3.Controls.Add(Me.CompStarsU_TB)
        Me.TabPage3.Controls.Add(Me.CompStarsSU_TB)
        Me.TabPage3.Controls.Add(Me.CompStarsMagSU_Lbl)
        Me.TabPage3.Controls.Add(Me.CompStarsSelectedForPhotometry_CB)
        Me.TabPage3.Controls.Add(Me.CompStarsComment_TB)
        Me.TabPage3.Controls.Add(Me.Label15)
        Me.TabPage3.Controls.Add(Me.Label20)
        Me.TabPage3.Controls.Add(Me.CompStarsSZ_Lbl)
        Me.TabPage3.Controls.Add(Me.CompStarsSI_Lbl)
        Me.TabPage3.Controls.Add(Me.CompStarsSR_Lbl)
        Me.TabPage3.Controls.Add(Me.CompStarsSG_Lbl)
        Me.TabPage3.Controls.Add(Me.CompStarsI_Lbl)
        Me.TabPage3.Controls.Add(Me.CompStarsR_Lbl)
        Me.TabPage3.Controls.Add(Me.CompStarsV_Lbl)
        Me.TabPage3.Controls.Add(Me.CompStarsB_Lbl)
        Me.TabPage3.Controls.Add(Me.CompStarsAAVSOLbl_TB)
        Me.TabPage3.Controls.Add(Me.Label34)
        Me.TabPage3.Controls.Add(Me.CompStarsMagB_Lbl)
        Me.TabPage3.Controls.Add(Me.CompStarsB_TB)
        Me.TabPage3.Controls.Add(Me.CompStarsMagV_Lbl)
        Me.TabPage3.Controls.Add(Me.CompStarsSZ_TB)
        Me.TabPage3.Controls.Add(Me.CompStarsV_TB)
        Me.TabPage3.Controls.Add(Me.CompStarsMagSZ_Lbl)
        Me.TabPage3.Controls.Add(Me.Label38)
        Me.TabPage3.Controls.Add(Me.CompStarsSI_TB)
        Me.TabPage3.Controls.Add(Me.CompStarsCoordinates_TB)
        Me.TabPage3.Controls.Add(Me.CompStarsMagSI_Lbl)
        Me.TabPage3.Controls.Add(Me.CompStars_CB)
        Me.TabPage3.Controls.Add(Me.CompStarsSR_TB)
        Me.TabPage3.Controls.Add(Me.CompStarsMagSR_Lbl)
        Me.TabPage3.Controls.Add(Me.CompStarsMagBmV_Lbl)
        Me.TabPage3.Controls.Add(Me.CompStarsSG_TB)
        Me.TabPage3.Controls.Add(Me.CompStarsBmV_TB)
        Me.TabPage3.Controls.Add(Me.CompStarsMagSG_Lbl)
        Me.TabPage3.Controls.Add(Me.CompStarsMagR_Lbl)
        Me.TabPage3.Controls.Add(Me.CompStarsI_TB)
        Me.TabPage3.Controls.Add(Me.CompStarsR_TB)
        Me.TabPage3.Controls.Add(Me.CompStarsMagI_Lbl)
        Me.TabPage3.Controls.Add(Me.Label29)
        Me.TabPage3.ForeColor = System.Drawing.Color.DarkOrange
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(451, 257)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Comparison Stars"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label17.Location = New System.Drawing.Point(36, 234)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(119, 13)
        Me.Label17.TabIndex = 98
        Me.Label17.Text = "Selected for photometry"
        '
        'CompStarsSU_Lbl
        '
        Me.CompStarsSU_Lbl.AutoSize = True
        Me.CompStarsSU_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CompStarsSU_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CompStarsSU_Lbl.Location = New System.Drawing.Point(340, 77)
        Me.CompStarsSU_Lbl.Name = "CompStarsSU_Lbl"
        Me.CompStarsSU_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.CompStarsSU_Lbl.TabIndex = 97
        Me.CompStarsSU_Lbl.Text = "APASS DR10"
        '
        'CompStarsU_Lbl
        '
        Me.CompStarsU_Lbl.AutoSize = True
        Me.CompStarsU_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CompStarsU_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CompStarsU_Lbl.Location = New System.Drawing.Point(132, 78)
        Me.CompStarsU_Lbl.Name = "CompStarsU_Lbl"
        Me.CompStarsU_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.CompStarsU_Lbl.TabIndex = 96
        Me.CompStarsU_Lbl.Text = "APASS DR10"
        '
        'CompStarsMagU_Lbl
        '
        Me.CompStarsMagU_Lbl.AutoSize = True
        Me.CompStarsMagU_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CompStarsMagU_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CompStarsMagU_Lbl.Location = New System.Drawing.Point(16, 77)
        Me.CompStarsMagU_Lbl.Name = "CompStarsMagU_Lbl"
        Me.CompStarsMagU_Lbl.Size = New System.Drawing.Size(20, 13)
        Me.CompStarsMagU_Lbl.TabIndex = 93
        Me.CompStarsMagU_Lbl.Text = "U:"
        '
        'CompStarsU_TB
        '
        Me.CompStarsU_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CompStarsU_TB.Location = New System.Drawing.Point(38, 74)
        Me.CompStarsU_TB.Name = "CompStarsU_TB"
        Me.CompStarsU_TB.ReadOnly = True
        Me.CompStarsU_TB.Size = New System.Drawing.Size(88, 20)
        Me.CompStarsU_TB.TabIndex = 92
        '
        'CompStarsSU_TB
        '
        Me.CompStarsSU_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CompStarsSU_TB.Location = New System.Drawing.Point(246, 73)
        Me.CompStarsSU_TB.Name = "CompStarsSU_TB"
        Me.CompStarsSU_TB.ReadOnly = True
        Me.CompStarsSU_TB.Size = New System.Drawing.Size(88, 20)
        Me.CompStarsSU_TB.TabIndex = 94
        '
        'CompStarsMagSU_Lbl
        '
        Me.CompStarsMagSU_Lbl.AutoSize = True
        Me.CompStarsMagSU_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CompStarsMagSU_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CompStarsMagSU_Lbl.Location = New System.Drawing.Point(224, 76)
        Me.CompStarsMagSU_Lbl.Name = "CompStarsMagSU_Lbl"
        Me.CompStarsMagSU_Lbl.Size = New System.Drawing.Size(18, 13)
        Me.CompStarsMagSU_Lbl.TabIndex = 95
        Me.CompStarsMagSU_Lbl.Text = "u:"
        '
        'CompStarsSelectedForPhotometry_CB
        '
        Me.CompStarsSelectedForPhotometry_CB.AutoSize = True
        Me.CompStarsSelectedForPhotometry_CB.Enabled = False
        Me.CompStarsSelectedForPhotometry_CB.ForeColor = System.Drawing.Color.Black
        Me.CompStarsSelectedForPhotometry_CB.Location = New System.Drawing.Point(19, 233)
        Me.CompStarsSelectedForPhotometry_CB.Name = "CompStarsSelectedForPhotometry_CB"
        Me.CompStarsSelectedForPhotometry_CB.Size = New System.Drawing.Size(15, 14)
        Me.CompStarsSelectedForPhotometry_CB.TabIndex = 91
        Me.CompStarsSelectedForPhotometry_CB.UseVisualStyleBackColor = True
        '
        'CompStarsComment_TB
        '
        Me.CompStarsComment_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CompStarsComment_TB.Location = New System.Drawing.Point(246, 202)
        Me.CompStarsComment_TB.Name = "CompStarsComment_TB"
        Me.CompStarsComment_TB.ReadOnly = True
        Me.CompStarsComment_TB.Size = New System.Drawing.Size(190, 18)
        Me.CompStarsComment_TB.TabIndex = 90
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label15.Location = New System.Drawing.Point(184, 205)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(54, 13)
        Me.Label15.TabIndex = 89
        Me.Label15.Text = "Comment:"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label20.Location = New System.Drawing.Point(24, 56)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(37, 9)
        Me.Label20.TabIndex = 58
        Me.Label20.Text = "(J2000.0)"
        '
        'CompStarsSZ_Lbl
        '
        Me.CompStarsSZ_Lbl.AutoSize = True
        Me.CompStarsSZ_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CompStarsSZ_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CompStarsSZ_Lbl.Location = New System.Drawing.Point(340, 179)
        Me.CompStarsSZ_Lbl.Name = "CompStarsSZ_Lbl"
        Me.CompStarsSZ_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.CompStarsSZ_Lbl.TabIndex = 82
        Me.CompStarsSZ_Lbl.Text = "APASS DR10"
        '
        'CompStarsSI_Lbl
        '
        Me.CompStarsSI_Lbl.AutoSize = True
        Me.CompStarsSI_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CompStarsSI_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CompStarsSI_Lbl.Location = New System.Drawing.Point(340, 155)
        Me.CompStarsSI_Lbl.Name = "CompStarsSI_Lbl"
        Me.CompStarsSI_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.CompStarsSI_Lbl.TabIndex = 81
        Me.CompStarsSI_Lbl.Text = "APASS DR10"
        '
        'CompStarsSR_Lbl
        '
        Me.CompStarsSR_Lbl.AutoSize = True
        Me.CompStarsSR_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CompStarsSR_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CompStarsSR_Lbl.Location = New System.Drawing.Point(340, 129)
        Me.CompStarsSR_Lbl.Name = "CompStarsSR_Lbl"
        Me.CompStarsSR_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.CompStarsSR_Lbl.TabIndex = 80
        Me.CompStarsSR_Lbl.Text = "APASS DR10"
        '
        'CompStarsSG_Lbl
        '
        Me.CompStarsSG_Lbl.AutoSize = True
        Me.CompStarsSG_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CompStarsSG_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CompStarsSG_Lbl.Location = New System.Drawing.Point(340, 103)
        Me.CompStarsSG_Lbl.Name = "CompStarsSG_Lbl"
        Me.CompStarsSG_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.CompStarsSG_Lbl.TabIndex = 79
        Me.CompStarsSG_Lbl.Text = "APASS DR10"
        '
        'CompStarsI_Lbl
        '
        Me.CompStarsI_Lbl.AutoSize = True
        Me.CompStarsI_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CompStarsI_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CompStarsI_Lbl.Location = New System.Drawing.Point(132, 180)
        Me.CompStarsI_Lbl.Name = "CompStarsI_Lbl"
        Me.CompStarsI_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.CompStarsI_Lbl.TabIndex = 78
        Me.CompStarsI_Lbl.Text = "APASS DR10"
        '
        'CompStarsR_Lbl
        '
        Me.CompStarsR_Lbl.AutoSize = True
        Me.CompStarsR_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CompStarsR_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CompStarsR_Lbl.Location = New System.Drawing.Point(132, 155)
        Me.CompStarsR_Lbl.Name = "CompStarsR_Lbl"
        Me.CompStarsR_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.CompStarsR_Lbl.TabIndex = 77
        Me.CompStarsR_Lbl.Text = "APASS DR10"
        '
        'CompStarsV_Lbl
        '
        Me.CompStarsV_Lbl.AutoSize = True
        Me.CompStarsV_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CompStarsV_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CompStarsV_Lbl.Location = New System.Drawing.Point(132, 129)
        Me.CompStarsV_Lbl.Name = "CompStarsV_Lbl"
        Me.CompStarsV_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.CompStarsV_Lbl.TabIndex = 76
        Me.CompStarsV_Lbl.Text = "APASS DR10"
        '
        'CompStarsB_Lbl
        '
        Me.CompStarsB_Lbl.AutoSize = True
        Me.CompStarsB_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CompStarsB_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CompStarsB_Lbl.Location = New System.Drawing.Point(132, 104)
        Me.CompStarsB_Lbl.Name = "CompStarsB_Lbl"
        Me.CompStarsB_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.CompStarsB_Lbl.TabIndex = 75
        Me.CompStarsB_Lbl.Text = "APASS DR10"
        '
        'CompStarsAAVSOLbl_TB
        '
        Me.CompStarsAAVSOLbl_TB.Location = New System.Drawing.Point(333, 31)
        Me.CompStarsAAVSOLbl_TB.Name = "CompStarsAAVSOLbl_TB"
        Me.CompStarsAAVSOLbl_TB.ReadOnly = True
        Me.CompStarsAAVSOLbl_TB.Size = New System.Drawing.Size(103, 20)
        Me.CompStarsAAVSOLbl_TB.TabIndex = 73
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label34.Location = New System.Drawing.Point(330, 15)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(71, 13)
        Me.Label34.TabIndex = 74
        Me.Label34.Text = "AAVSO label:"
        '
        'CompStarsMagB_Lbl
        '
        Me.CompStarsMagB_Lbl.AutoSize = True
        Me.CompStarsMagB_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CompStarsMagB_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CompStarsMagB_Lbl.Location = New System.Drawing.Point(16, 103)
        Me.CompStarsMagB_Lbl.Name = "CompStarsMagB_Lbl"
        Me.CompStarsMagB_Lbl.Size = New System.Drawing.Size(19, 13)
        Me.CompStarsMagB_Lbl.TabIndex = 52
        Me.CompStarsMagB_Lbl.Text = "B:"
        '
        'CompStarsB_TB
        '
        Me.CompStarsB_TB.Location = New System.Drawing.Point(38, 100)
        Me.CompStarsB_TB.Name = "CompStarsB_TB"
        Me.CompStarsB_TB.ReadOnly = True
        Me.CompStarsB_TB.Size = New System.Drawing.Size(88, 20)
        Me.CompStarsB_TB.TabIndex = 51
        '
        'CompStarsMagV_Lbl
        '
        Me.CompStarsMagV_Lbl.AutoSize = True
        Me.CompStarsMagV_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CompStarsMagV_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CompStarsMagV_Lbl.Location = New System.Drawing.Point(16, 128)
        Me.CompStarsMagV_Lbl.Name = "CompStarsMagV_Lbl"
        Me.CompStarsMagV_Lbl.Size = New System.Drawing.Size(19, 13)
        Me.CompStarsMagV_Lbl.TabIndex = 54
        Me.CompStarsMagV_Lbl.Text = "V:"
        '
        'CompStarsSZ_TB
        '
        Me.CompStarsSZ_TB.Location = New System.Drawing.Point(246, 175)
        Me.CompStarsSZ_TB.Name = "CompStarsSZ_TB"
        Me.CompStarsSZ_TB.ReadOnly = True
        Me.CompStarsSZ_TB.Size = New System.Drawing.Size(88, 20)
        Me.CompStarsSZ_TB.TabIndex = 71
        '
        'CompStarsV_TB
        '
        Me.CompStarsV_TB.Location = New System.Drawing.Point(38, 125)
        Me.CompStarsV_TB.Name = "CompStarsV_TB"
        Me.CompStarsV_TB.ReadOnly = True
        Me.CompStarsV_TB.Size = New System.Drawing.Size(88, 20)
        Me.CompStarsV_TB.TabIndex = 53
        '
        'CompStarsMagSZ_Lbl
        '
        Me.CompStarsMagSZ_Lbl.AutoSize = True
        Me.CompStarsMagSZ_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CompStarsMagSZ_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CompStarsMagSZ_Lbl.Location = New System.Drawing.Point(224, 177)
        Me.CompStarsMagSZ_Lbl.Name = "CompStarsMagSZ_Lbl"
        Me.CompStarsMagSZ_Lbl.Size = New System.Drawing.Size(17, 13)
        Me.CompStarsMagSZ_Lbl.TabIndex = 72
        Me.CompStarsMagSZ_Lbl.Text = "z:"
        '
        'Label38
        '
        Me.Label38.AutoSize = True
        Me.Label38.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label38.Location = New System.Drawing.Point(10, 41)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(72, 13)
        Me.Label38.TabIndex = 57
        Me.Label38.Text = "Coordinates : "
        '
        'CompStarsSI_TB
        '
        Me.CompStarsSI_TB.Location = New System.Drawing.Point(246, 150)
        Me.CompStarsSI_TB.Name = "CompStarsSI_TB"
        Me.CompStarsSI_TB.ReadOnly = True
        Me.CompStarsSI_TB.Size = New System.Drawing.Size(88, 20)
        Me.CompStarsSI_TB.TabIndex = 69
        '
        'CompStarsCoordinates_TB
        '
        Me.CompStarsCoordinates_TB.Location = New System.Drawing.Point(94, 39)
        Me.CompStarsCoordinates_TB.Name = "CompStarsCoordinates_TB"
        Me.CompStarsCoordinates_TB.ReadOnly = True
        Me.CompStarsCoordinates_TB.Size = New System.Drawing.Size(186, 20)
        Me.CompStarsCoordinates_TB.TabIndex = 56
        '
        'CompStarsMagSI_Lbl
        '
        Me.CompStarsMagSI_Lbl.AutoSize = True
        Me.CompStarsMagSI_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CompStarsMagSI_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CompStarsMagSI_Lbl.Location = New System.Drawing.Point(224, 152)
        Me.CompStarsMagSI_Lbl.Name = "CompStarsMagSI_Lbl"
        Me.CompStarsMagSI_Lbl.Size = New System.Drawing.Size(14, 13)
        Me.CompStarsMagSI_Lbl.TabIndex = 70
        Me.CompStarsMagSI_Lbl.Text = "i:"
        '
        'CompStars_CB
        '
        Me.CompStars_CB.BackColor = System.Drawing.SystemColors.Control
        Me.CompStars_CB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CompStars_CB.ForeColor = System.Drawing.Color.DarkOrange
        Me.CompStars_CB.FormattingEnabled = True
        Me.CompStars_CB.Location = New System.Drawing.Point(94, 12)
        Me.CompStars_CB.Name = "CompStars_CB"
        Me.CompStars_CB.Size = New System.Drawing.Size(186, 21)
        Me.CompStars_CB.TabIndex = 55
        '
        'CompStarsSR_TB
        '
        Me.CompStarsSR_TB.Location = New System.Drawing.Point(246, 125)
        Me.CompStarsSR_TB.Name = "CompStarsSR_TB"
        Me.CompStarsSR_TB.ReadOnly = True
        Me.CompStarsSR_TB.Size = New System.Drawing.Size(88, 20)
        Me.CompStarsSR_TB.TabIndex = 67
        '
        'CompStarsMagSR_Lbl
        '
        Me.CompStarsMagSR_Lbl.AutoSize = True
        Me.CompStarsMagSR_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CompStarsMagSR_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CompStarsMagSR_Lbl.Location = New System.Drawing.Point(224, 127)
        Me.CompStarsMagSR_Lbl.Name = "CompStarsMagSR_Lbl"
        Me.CompStarsMagSR_Lbl.Size = New System.Drawing.Size(15, 13)
        Me.CompStarsMagSR_Lbl.TabIndex = 68
        Me.CompStarsMagSR_Lbl.Text = "r:"
        '
        'CompStarsMagBmV_Lbl
        '
        Me.CompStarsMagBmV_Lbl.AutoSize = True
        Me.CompStarsMagBmV_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CompStarsMagBmV_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CompStarsMagBmV_Lbl.Location = New System.Drawing.Point(4, 204)
        Me.CompStarsMagBmV_Lbl.Name = "CompStarsMagBmV_Lbl"
        Me.CompStarsMagBmV_Lbl.Size = New System.Drawing.Size(31, 13)
        Me.CompStarsMagBmV_Lbl.TabIndex = 60
        Me.CompStarsMagBmV_Lbl.Text = "B-V:"
        '
        'CompStarsSG_TB
        '
        Me.CompStarsSG_TB.Location = New System.Drawing.Point(246, 99)
        Me.CompStarsSG_TB.Name = "CompStarsSG_TB"
        Me.CompStarsSG_TB.ReadOnly = True
        Me.CompStarsSG_TB.Size = New System.Drawing.Size(88, 20)
        Me.CompStarsSG_TB.TabIndex = 65
        '
        'CompStarsBmV_TB
        '
        Me.CompStarsBmV_TB.Location = New System.Drawing.Point(38, 202)
        Me.CompStarsBmV_TB.Name = "CompStarsBmV_TB"
        Me.CompStarsBmV_TB.ReadOnly = True
        Me.CompStarsBmV_TB.Size = New System.Drawing.Size(88, 20)
        Me.CompStarsBmV_TB.TabIndex = 59
        '
        'CompStarsMagSG_Lbl
        '
        Me.CompStarsMagSG_Lbl.AutoSize = True
        Me.CompStarsMagSG_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CompStarsMagSG_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CompStarsMagSG_Lbl.Location = New System.Drawing.Point(224, 102)
        Me.CompStarsMagSG_Lbl.Name = "CompStarsMagSG_Lbl"
        Me.CompStarsMagSG_Lbl.Size = New System.Drawing.Size(18, 13)
        Me.CompStarsMagSG_Lbl.TabIndex = 66
        Me.CompStarsMagSG_Lbl.Text = "g:"
        '
        'CompStarsMagR_Lbl
        '
        Me.CompStarsMagR_Lbl.AutoSize = True
        Me.CompStarsMagR_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CompStarsMagR_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CompStarsMagR_Lbl.Location = New System.Drawing.Point(16, 153)
        Me.CompStarsMagR_Lbl.Name = "CompStarsMagR_Lbl"
        Me.CompStarsMagR_Lbl.Size = New System.Drawing.Size(20, 13)
        Me.CompStarsMagR_Lbl.TabIndex = 62
        Me.CompStarsMagR_Lbl.Text = "R:"
        '
        'CompStarsI_TB
        '
        Me.CompStarsI_TB.Location = New System.Drawing.Point(38, 176)
        Me.CompStarsI_TB.Name = "CompStarsI_TB"
        Me.CompStarsI_TB.ReadOnly = True
        Me.CompStarsI_TB.Size = New System.Drawing.Size(88, 20)
        Me.CompStarsI_TB.TabIndex = 63
        '
        'CompStarsR_TB
        '
        Me.CompStarsR_TB.Location = New System.Drawing.Point(38, 151)
        Me.CompStarsR_TB.Name = "CompStarsR_TB"
        Me.CompStarsR_TB.ReadOnly = True
        Me.CompStarsR_TB.Size = New System.Drawing.Size(88, 20)
        Me.CompStarsR_TB.TabIndex = 61
        '
        'CompStarsMagI_Lbl
        '
        Me.CompStarsMagI_Lbl.AutoSize = True
        Me.CompStarsMagI_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CompStarsMagI_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CompStarsMagI_Lbl.Location = New System.Drawing.Point(16, 178)
        Me.CompStarsMagI_Lbl.Name = "CompStarsMagI_Lbl"
        Me.CompStarsMagI_Lbl.Size = New System.Drawing.Size(15, 13)
        Me.CompStarsMagI_Lbl.TabIndex = 64
        Me.CompStarsMagI_Lbl.Text = "I:"
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label29.ForeColor = System.Drawing.Color.DarkOrange
        Me.Label29.Location = New System.Drawing.Point(10, 15)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(47, 13)
        Me.Label29.TabIndex = 46
        Me.Label29.Text = "Name: "
        '
        'StarIdentification_GB
        '
        Me.StarIdentification_GB.Controls.Add(Me.Label19)
        Me.StarIdentification_GB.Controls.Add(Me.TargetStarBmV_TB)
        Me.StarIdentification_GB.Controls.Add(Me.Label18)
        Me.StarIdentification_GB.Controls.Add(Me.ActiveIDCard_Lbl)
        Me.StarIdentification_GB.Controls.Add(Me.Comment_TB)
        Me.StarIdentification_GB.Controls.Add(Me.Label2)
        Me.StarIdentification_GB.Controls.Add(Me.Periodicity_TB)
        Me.StarIdentification_GB.Controls.Add(Me.Label11)
        Me.StarIdentification_GB.Controls.Add(Me.MagRange_TB)
        Me.StarIdentification_GB.Controls.Add(Me.Label9)
        Me.StarIdentification_GB.Controls.Add(Me.VariabilityType_TB)
        Me.StarIdentification_GB.Controls.Add(Me.Label8)
        Me.StarIdentification_GB.Controls.Add(Me.AAVSOChartId_TB)
        Me.StarIdentification_GB.Controls.Add(Me.Label5)
        Me.StarIdentification_GB.Controls.Add(Me.AAVSOdesignation_TB)
        Me.StarIdentification_GB.Controls.Add(Me.Label4)
        Me.StarIdentification_GB.Controls.Add(Me.Label3)
        Me.StarIdentification_GB.Controls.Add(Me.Coordinates_TB)
        Me.StarIdentification_GB.Controls.Add(Me.Label6)
        Me.StarIdentification_GB.Controls.Add(Me.StarName_TB)
        Me.StarIdentification_GB.Controls.Add(Me.Label7)
        Me.StarIdentification_GB.ForeColor = System.Drawing.Color.DarkViolet
        Me.StarIdentification_GB.Location = New System.Drawing.Point(9, 5)
        Me.StarIdentification_GB.Name = "StarIdentification_GB"
        Me.StarIdentification_GB.Size = New System.Drawing.Size(456, 183)
        Me.StarIdentification_GB.TabIndex = 16
        Me.StarIdentification_GB.TabStop = False
        Me.StarIdentification_GB.Text = "Target Star identification"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label19.Location = New System.Drawing.Point(172, 157)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(202, 13)
        Me.Label19.TabIndex = 24
        Me.Label19.Text = "(used for 2nd Order Extinction corrections)"
        '
        'TargetStarBmV_TB
        '
        Me.TargetStarBmV_TB.Location = New System.Drawing.Point(89, 154)
        Me.TargetStarBmV_TB.Name = "TargetStarBmV_TB"
        Me.TargetStarBmV_TB.ReadOnly = True
        Me.TargetStarBmV_TB.Size = New System.Drawing.Size(74, 20)
        Me.TargetStarBmV_TB.TabIndex = 22
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label18.Location = New System.Drawing.Point(5, 157)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(27, 13)
        Me.Label18.TabIndex = 23
        Me.Label18.Text = "B-V:"
        '
        'ActiveIDCard_Lbl
        '
        Me.ActiveIDCard_Lbl.AutoSize = True
        Me.ActiveIDCard_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ActiveIDCard_Lbl.Location = New System.Drawing.Point(334, 27)
        Me.ActiveIDCard_Lbl.Name = "ActiveIDCard_Lbl"
        Me.ActiveIDCard_Lbl.Size = New System.Drawing.Size(76, 13)
        Me.ActiveIDCard_Lbl.TabIndex = 21
        Me.ActiveIDCard_Lbl.Text = "Active ID Card"
        '
        'Comment_TB
        '
        Me.Comment_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Comment_TB.Location = New System.Drawing.Point(304, 126)
        Me.Comment_TB.Name = "Comment_TB"
        Me.Comment_TB.ReadOnly = True
        Me.Comment_TB.Size = New System.Drawing.Size(136, 18)
        Me.Comment_TB.TabIndex = 19
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(211, 128)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(54, 13)
        Me.Label2.TabIndex = 20
        Me.Label2.Text = "Comment:"
        '
        'Periodicity_TB
        '
        Me.Periodicity_TB.Location = New System.Drawing.Point(89, 126)
        Me.Periodicity_TB.Name = "Periodicity_TB"
        Me.Periodicity_TB.ReadOnly = True
        Me.Periodicity_TB.Size = New System.Drawing.Size(74, 20)
        Me.Periodicity_TB.TabIndex = 17
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label11.Location = New System.Drawing.Point(5, 128)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(73, 13)
        Me.Label11.TabIndex = 18
        Me.Label11.Text = "Periodicity (d):"
        '
        'MagRange_TB
        '
        Me.MagRange_TB.Location = New System.Drawing.Point(304, 100)
        Me.MagRange_TB.Name = "MagRange_TB"
        Me.MagRange_TB.ReadOnly = True
        Me.MagRange_TB.Size = New System.Drawing.Size(106, 20)
        Me.MagRange_TB.TabIndex = 15
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label9.Location = New System.Drawing.Point(211, 102)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(61, 13)
        Me.Label9.TabIndex = 16
        Me.Label9.Text = "Mag range:"
        '
        'VariabilityType_TB
        '
        Me.VariabilityType_TB.Location = New System.Drawing.Point(89, 100)
        Me.VariabilityType_TB.Name = "VariabilityType_TB"
        Me.VariabilityType_TB.ReadOnly = True
        Me.VariabilityType_TB.Size = New System.Drawing.Size(74, 20)
        Me.VariabilityType_TB.TabIndex = 13
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label8.Location = New System.Drawing.Point(5, 102)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(77, 13)
        Me.Label8.TabIndex = 14
        Me.Label8.Text = "Variability type:"
        '
        'AAVSOChartId_TB
        '
        Me.AAVSOChartId_TB.Location = New System.Drawing.Point(304, 76)
        Me.AAVSOChartId_TB.Name = "AAVSOChartId_TB"
        Me.AAVSOChartId_TB.ReadOnly = True
        Me.AAVSOChartId_TB.Size = New System.Drawing.Size(106, 20)
        Me.AAVSOChartId_TB.TabIndex = 9
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(211, 78)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(87, 13)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "AAVSO chart ID:"
        '
        'AAVSOdesignation_TB
        '
        Me.AAVSOdesignation_TB.Location = New System.Drawing.Point(89, 74)
        Me.AAVSOdesignation_TB.Name = "AAVSOdesignation_TB"
        Me.AAVSOdesignation_TB.ReadOnly = True
        Me.AAVSOdesignation_TB.Size = New System.Drawing.Size(106, 20)
        Me.AAVSOdesignation_TB.TabIndex = 7
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(5, 76)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(77, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "AAVSO desig.:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(256, 52)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(51, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "(J2000.0)"
        '
        'Coordinates_TB
        '
        Me.Coordinates_TB.Location = New System.Drawing.Point(89, 49)
        Me.Coordinates_TB.Name = "Coordinates_TB"
        Me.Coordinates_TB.ReadOnly = True
        Me.Coordinates_TB.Size = New System.Drawing.Size(162, 20)
        Me.Coordinates_TB.TabIndex = 3
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label6.Location = New System.Drawing.Point(5, 52)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(72, 13)
        Me.Label6.TabIndex = 4
        Me.Label6.Text = "Coordinates : "
        '
        'StarName_TB
        '
        Me.StarName_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StarName_TB.Location = New System.Drawing.Point(51, 24)
        Me.StarName_TB.Name = "StarName_TB"
        Me.StarName_TB.ReadOnly = True
        Me.StarName_TB.Size = New System.Drawing.Size(153, 20)
        Me.StarName_TB.TabIndex = 1
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.DarkViolet
        Me.Label7.Location = New System.Drawing.Point(5, 27)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(47, 13)
        Me.Label7.TabIndex = 2
        Me.Label7.Text = "Name: "
        '
        'CreatedWith_Lbl
        '
        Me.CreatedWith_Lbl.AutoSize = True
        Me.CreatedWith_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CreatedWith_Lbl.Location = New System.Drawing.Point(241, 535)
        Me.CreatedWith_Lbl.Name = "CreatedWith_Lbl"
        Me.CreatedWith_Lbl.Size = New System.Drawing.Size(61, 12)
        Me.CreatedWith_Lbl.TabIndex = 6
        Me.CreatedWith_Lbl.Text = "Created with:"
        '
        'CreatedWith_TB
        '
        Me.CreatedWith_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CreatedWith_TB.Location = New System.Drawing.Point(305, 532)
        Me.CreatedWith_TB.Name = "CreatedWith_TB"
        Me.CreatedWith_TB.ReadOnly = True
        Me.CreatedWith_TB.Size = New System.Drawing.Size(91, 18)
        Me.CreatedWith_TB.TabIndex = 5
        '
        'CreationDate_Lbl
        '
        Me.CreationDate_Lbl.AutoSize = True
        Me.CreationDate_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CreationDate_Lbl.Location = New System.Drawing.Point(18, 535)
        Me.CreationDate_Lbl.Name = "CreationDate_Lbl"
        Me.CreationDate_Lbl.Size = New System.Drawing.Size(65, 12)
        Me.CreationDate_Lbl.TabIndex = 4
        Me.CreationDate_Lbl.Text = "Creation date: "
        '
        'Image_Pnl
        '
        Me.Image_Pnl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Image_Pnl.AutoScroll = True
        Me.Image_Pnl.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Image_Pnl.BackColor = System.Drawing.SystemColors.Control
        Me.Image_Pnl.Controls.Add(Me.Image_PB)
        Me.Image_Pnl.Location = New System.Drawing.Point(493, 8)
        Me.Image_Pnl.Name = "Image_Pnl"
        Me.Image_Pnl.Size = New System.Drawing.Size(476, 604)
        Me.Image_Pnl.TabIndex = 9
        '
        'Image_PB
        '
        Me.Image_PB.BackColor = System.Drawing.SystemColors.Control
        Me.Image_PB.Location = New System.Drawing.Point(0, 0)
        Me.Image_PB.Name = "Image_PB"
        Me.Image_PB.Size = New System.Drawing.Size(132, 131)
        Me.Image_PB.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.Image_PB.TabIndex = 0
        Me.Image_PB.TabStop = False
        '
        'IDCardPngForm
        '
        Me.AcceptButton = Me.Search_Btn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(982, 621)
        Me.Controls.Add(Me.Image_Pnl)
        Me.Controls.Add(Me.Panel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "IDCardPngForm"
        Me.Text = "Open Variable ID Card"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.StarIdentification_GB.ResumeLayout(False)
        Me.StarIdentification_GB.PerformLayout()
        Me.Image_Pnl.ResumeLayout(False)
        Me.Image_Pnl.PerformLayout()
        CType(Me.Image_PB, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
