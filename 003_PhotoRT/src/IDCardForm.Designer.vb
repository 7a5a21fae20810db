Partial Class IDCardForm
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(IDCardForm))
        Me.Main_Pnl = New System.Windows.Forms.Panel()
        Me.TargetStarBmV_GB = New System.Windows.Forms.GroupBox()
        Me.TargetStarBmV_TB = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Comment_GB = New System.Windows.Forms.GroupBox()
        Me.Comment_TB = New System.Windows.Forms.TextBox()
        Me.Identify_GB = New System.Windows.Forms.GroupBox()
        Me.ShowAAVSOCompStarSelector_Btn = New System.Windows.Forms.Button()
        Me.IdentifyIcons_Pnl = New System.Windows.Forms.Panel()
        Me.CompStar_Edit_PB = New System.Windows.Forms.PictureBox()
        Me.CheckStar_Edit_PB = New System.Windows.Forms.PictureBox()
        Me.RefStar_Edit_PB = New System.Windows.Forms.PictureBox()
        Me.CompStar_Enabled_CB = New System.Windows.Forms.CheckBox()
        Me.RefStar_Enabled_CB = New System.Windows.Forms.CheckBox()
        Me.TargetStar_Delete_PB = New System.Windows.Forms.PictureBox()
        Me.TargetStar_Blink_PB = New System.Windows.Forms.PictureBox()
        Me.CompStar_Delete_PB = New System.Windows.Forms.PictureBox()
        Me.CompStar_Blink_PB = New System.Windows.Forms.PictureBox()
        Me.CheckStar_Delete_PB = New System.Windows.Forms.PictureBox()
        Me.CheckStar_Blink_PB = New System.Windows.Forms.PictureBox()
        Me.RefStar_Delete_PB = New System.Windows.Forms.PictureBox()
        Me.RefStar_Blink_PB = New System.Windows.Forms.PictureBox()
        Me.TargetStar_TB = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.CompStars_CB = New System.Windows.Forms.ComboBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.RefStars_CB = New System.Windows.Forms.ComboBox()
        Me.CheckStar_TB = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.StarIdentification_GB = New System.Windows.Forms.GroupBox()
        Me.AAVSOChartFOV_TB = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.AAVSOChartId_TB = New System.Windows.Forms.TextBox()
        Me.Apply_Btn = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.AAVSOdesignation_TB = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.AAVSOLookUp_Btn = New System.Windows.Forms.Button()
        Me.DEC_TB = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.RA_TB = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.StarName_TB = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SelectReferenceImage_GB = New System.Windows.Forms.GroupBox()
        Me.LoadAAVSOChart_Btn = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.LoadFitsImage_Btn = New System.Windows.Forms.Button()
        Me.LoadDSSimage_Btn = New System.Windows.Forms.Button()
        Me.Image_Pnl = New System.Windows.Forms.Panel()
        Me.Image_PB = New System.Windows.Forms.PictureBox()
        Me.Zoom_Pnl = New System.Windows.Forms.Panel()
        Me.Zoom_TS = New System.Windows.Forms.ToolStrip()
        Me.Rotate0_TSB = New System.Windows.Forms.ToolStripButton()
        Me.RotateP90_TSB = New System.Windows.Forms.ToolStripButton()
        Me.RotateM90_TSB = New System.Windows.Forms.ToolStripButton()
        Me.Rotate180_TSB = New System.Windows.Forms.ToolStripButton()
        Me.Negative_TSB = New System.Windows.Forms.ToolStripButton()
        Me.Header_TSB = New System.Windows.Forms.ToolStripButton()
        Me.Solve_TSB = New System.Windows.Forms.ToolStripButton()
        Me.Catalog_TSB = New System.Windows.Forms.ToolStripButton()
        Me.Abort_TSB = New System.Windows.Forms.ToolStripButton()
        Me.SolverResults_GB = New System.Windows.Forms.GroupBox()
        Me.SolverResults_Residual_Lbl = New System.Windows.Forms.Label()
        Me.SolverResults_PhotomCatalog_Lbl = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.SolverResults_Size_Lbl = New System.Windows.Forms.Label()
        Me.SolverResults_RollAngle_Lbl = New System.Windows.Forms.Label()
        Me.SolverResults_Scale_Lbl = New System.Windows.Forms.Label()
        Me.SolverResults_RA_Lbl = New System.Windows.Forms.Label()
        Me.SolverResults_Dec_Lbl = New System.Windows.Forms.Label()
        Me.SolverResults_MatchedStars_Lbl = New System.Windows.Forms.Label()
        Me.SolverResults_CatalogStars_Lbl = New System.Windows.Forms.Label()
        Me.SolverResults_ExtractedStars_Lbl = New System.Windows.Forms.Label()
        Me.SolverResults_AstromCatalog_Lbl = New System.Windows.Forms.Label()
        Me.SolverResults_Solver_Lbl = New System.Windows.Forms.Label()
        Me.Buttons_Pnl = New System.Windows.Forms.Panel()
        Me.CloneIDCard_Btn = New System.Windows.Forms.Button()
        Me.Save_Btn = New System.Windows.Forms.Button()
        Me.Status_Pnl = New System.Windows.Forms.Panel()
        Me.Status_TB = New System.Windows.Forms.TextBox()
        Me.Overlay_Pnl = New System.Windows.Forms.Panel()
        Me.Overlay_TS = New System.Windows.Forms.ToolStrip()
        Me.Legend_Pnl = New System.Windows.Forms.Panel()
        Me.Legend_TS = New System.Windows.Forms.ToolStrip()
        Me.XY_TSL = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.INT_TSL = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.RADEC_TSL = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.V_TSL = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.BMV_TSL = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.SNR_TSL = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.HFD_TSL = New System.Windows.Forms.ToolStripLabel()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.RightMouseClickPopUp_CMS = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.TargetStar_TSMI = New System.Windows.Forms.ToolStripMenuItem()
        Me.RefStar_TSMI = New System.Windows.Forms.ToolStripMenuItem()
        Me.CheckStar_TSMI = New System.Windows.Forms.ToolStripMenuItem()
        Me.CompStar_TSMI = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.SetAperture_TSMI = New System.Windows.Forms.ToolStripMenuItem()
        Me.SetGap_TSMI = New System.Windows.Forms.ToolStripMenuItem()
        Me.SetAnnulus_TSMI = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.CopyName_TSMI = New System.Windows.Forms.ToolStripMenuItem()
        Me.Main_Pnl.SuspendLayout()
        Me.TargetStarBmV_GB.SuspendLayout()
        Me.Comment_GB.SuspendLayout()
        Me.Identify_GB.SuspendLayout()
        Me.IdentifyIcons_Pnl.SuspendLayout()
        CType(Me.CompStar_Edit_PB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CheckStar_Edit_PB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RefStar_Edit_PB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TargetStar_Delete_PB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TargetStar_Blink_PB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CompStar_Delete_PB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CompStar_Blink_PB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CheckStar_Delete_PB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CheckStar_Blink_PB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RefStar_Delete_PB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RefStar_Blink_PB, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StarIdentification_GB.SuspendLayout()
        Me.SelectReferenceImage_GB.SuspendLayout()
        Me.Image_Pnl.SuspendLayout()
        CType(Me.Image_PB, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Zoom_Pnl.SuspendLayout()
        Me.Zoom_TS.SuspendLayout()
        Me.SolverResults_GB.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.Buttons_Pnl.SuspendLayout()
        Me.Status_Pnl.SuspendLayout()
        Me.Overlay_Pnl.SuspendLayout()
        Me.Legend_Pnl.SuspendLayout()
        Me.Legend_TS.SuspendLayout()
        Me.RightMouseClickPopUp_CMS.SuspendLayout()
        Me.SuspendLayout()
        '
        'Main_Pnl
        '
        Me.Main_Pnl.Controls.Add(Me.TargetStarBmV_GB)
        Me.Main_Pnl.Controls.Add(Me.Comment_GB)
        Me.Main_Pnl.Controls.Add(Me.Identify_GB)
        Me.Main_Pnl.Controls.Add(Me.StarIdentification_GB)
        Me.Main_Pnl.Controls.Add(Me.SelectReferenceImage_GB)
        Me.Main_Pnl.Location = New System.Drawing.Point(0, 0)
        Me.Main_Pnl.Name = "Main_Pnl"
        Me.Main_Pnl.Size = New System.Drawing.Size(368, 518)
        Me.Main_Pnl.TabIndex = 0
        '
        'TargetStarBmV_GB
        '
        Me.TargetStarBmV_GB.Controls.Add(Me.TargetStarBmV_TB)
        Me.TargetStarBmV_GB.Controls.Add(Me.Label16)
        Me.TargetStarBmV_GB.Controls.Add(Me.Label15)
        Me.TargetStarBmV_GB.Location = New System.Drawing.Point(10, 391)
        Me.TargetStarBmV_GB.Name = "TargetStarBmV_GB"
        Me.TargetStarBmV_GB.Size = New System.Drawing.Size(346, 42)
        Me.TargetStarBmV_GB.TabIndex = 46
        Me.TargetStarBmV_GB.TabStop = False
        Me.TargetStarBmV_GB.Text = "Target star color"
        '
        'TargetStarBmV_TB
        '
        Me.TargetStarBmV_TB.Location = New System.Drawing.Point(34, 17)
        Me.TargetStarBmV_TB.Name = "TargetStarBmV_TB"
        Me.TargetStarBmV_TB.Size = New System.Drawing.Size(49, 20)
        Me.TargetStarBmV_TB.TabIndex = 16
        Me.TargetStarBmV_TB.Text = "0"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(88, 20)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(266, 13)
        Me.Label16.TabIndex = 25
        Me.Label16.Text = "(optional: used for 2nd Order Ext correction. Not cloned)"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(5, 20)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(27, 13)
        Me.Label15.TabIndex = 24
        Me.Label15.Text = "B-V:"
        '
        'Comment_GB
        '
        Me.Comment_GB.Controls.Add(Me.Comment_TB)
        Me.Comment_GB.Location = New System.Drawing.Point(10, 439)
        Me.Comment_GB.Name = "Comment_GB"
        Me.Comment_GB.Size = New System.Drawing.Size(346, 68)
        Me.Comment_GB.TabIndex = 47
        Me.Comment_GB.TabStop = False
        Me.Comment_GB.Text = "Comment"
        '
        'Comment_TB
        '
        Me.Comment_TB.AcceptsReturn = True
        Me.Comment_TB.AcceptsTab = True
        Me.Comment_TB.AllowDrop = True
        Me.Comment_TB.Location = New System.Drawing.Point(5, 17)
        Me.Comment_TB.Multiline = True
        Me.Comment_TB.Name = "Comment_TB"
        Me.Comment_TB.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.Comment_TB.Size = New System.Drawing.Size(335, 44)
        Me.Comment_TB.TabIndex = 11
        '
        'Identify_GB
        '
        Me.Identify_GB.Controls.Add(Me.ShowAAVSOCompStarSelector_Btn)
        Me.Identify_GB.Controls.Add(Me.IdentifyIcons_Pnl)
        Me.Identify_GB.Controls.Add(Me.TargetStar_TB)
        Me.Identify_GB.Controls.Add(Me.Label13)
        Me.Identify_GB.Controls.Add(Me.CompStars_CB)
        Me.Identify_GB.Controls.Add(Me.Label11)
        Me.Identify_GB.Controls.Add(Me.RefStars_CB)
        Me.Identify_GB.Controls.Add(Me.CheckStar_TB)
        Me.Identify_GB.Controls.Add(Me.Label9)
        Me.Identify_GB.Controls.Add(Me.Label6)
        Me.Identify_GB.Location = New System.Drawing.Point(10, 237)
        Me.Identify_GB.Name = "Identify_GB"
        Me.Identify_GB.Size = New System.Drawing.Size(346, 149)
        Me.Identify_GB.TabIndex = 46
        Me.Identify_GB.TabStop = False
        Me.Identify_GB.Text = "Target - Reference - Check - Comparison stars"
        '
        'ShowAAVSOCompStarSelector_Btn
        '
        Me.ShowAAVSOCompStarSelector_Btn.Location = New System.Drawing.Point(76, 123)
        Me.ShowAAVSOCompStarSelector_Btn.Name = "ShowAAVSOCompStarSelector_Btn"
        Me.ShowAAVSOCompStarSelector_Btn.Size = New System.Drawing.Size(165, 20)
        Me.ShowAAVSOCompStarSelector_Btn.TabIndex = 21
        Me.ShowAAVSOCompStarSelector_Btn.Text = "Select AAVSO compstars..."
        Me.ShowAAVSOCompStarSelector_Btn.UseVisualStyleBackColor = True
        '
        'IdentifyIcons_Pnl
        '
        Me.IdentifyIcons_Pnl.Controls.Add(Me.CompStar_Edit_PB)
        Me.IdentifyIcons_Pnl.Controls.Add(Me.CheckStar_Edit_PB)
        Me.IdentifyIcons_Pnl.Controls.Add(Me.RefStar_Edit_PB)
        Me.IdentifyIcons_Pnl.Controls.Add(Me.CompStar_Enabled_CB)
        Me.IdentifyIcons_Pnl.Controls.Add(Me.RefStar_Enabled_CB)
        Me.IdentifyIcons_Pnl.Controls.Add(Me.TargetStar_Delete_PB)
        Me.IdentifyIcons_Pnl.Controls.Add(Me.TargetStar_Blink_PB)
        Me.IdentifyIcons_Pnl.Controls.Add(Me.CompStar_Delete_PB)
        Me.IdentifyIcons_Pnl.Controls.Add(Me.CompStar_Blink_PB)
        Me.IdentifyIcons_Pnl.Controls.Add(Me.CheckStar_Delete_PB)
        Me.IdentifyIcons_Pnl.Controls.Add(Me.CheckStar_Blink_PB)
        Me.IdentifyIcons_Pnl.Controls.Add(Me.RefStar_Delete_PB)
        Me.IdentifyIcons_Pnl.Controls.Add(Me.RefStar_Blink_PB)
        Me.IdentifyIcons_Pnl.Location = New System.Drawing.Point(243, 12)
        Me.IdentifyIcons_Pnl.Name = "IdentifyIcons_Pnl"
        Me.IdentifyIcons_Pnl.Size = New System.Drawing.Size(97, 113)
        Me.IdentifyIcons_Pnl.TabIndex = 49
        '
        'CompStar_Edit_PB
        '
        Me.CompStar_Edit_PB.Image = CType(resources.GetObject("CompStar_Edit_PB.Image"), System.Drawing.Image)
        Me.CompStar_Edit_PB.Location = New System.Drawing.Point(47, 84)
        Me.CompStar_Edit_PB.Name = "CompStar_Edit_PB"
        Me.CompStar_Edit_PB.Size = New System.Drawing.Size(16, 16)
        Me.CompStar_Edit_PB.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.CompStar_Edit_PB.TabIndex = 70
        Me.CompStar_Edit_PB.TabStop = False
        Me.ToolTip1.SetToolTip(Me.CompStar_Edit_PB, "Edit")
        '
        'CheckStar_Edit_PB
        '
        Me.CheckStar_Edit_PB.Image = CType(resources.GetObject("CheckStar_Edit_PB.Image"), System.Drawing.Image)
        Me.CheckStar_Edit_PB.Location = New System.Drawing.Point(47, 59)
        Me.CheckStar_Edit_PB.Name = "CheckStar_Edit_PB"
        Me.CheckStar_Edit_PB.Size = New System.Drawing.Size(16, 16)
        Me.CheckStar_Edit_PB.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.CheckStar_Edit_PB.TabIndex = 69
        Me.CheckStar_Edit_PB.TabStop = False
        Me.ToolTip1.SetToolTip(Me.CheckStar_Edit_PB, "Edit")
        '
        'RefStar_Edit_PB
        '
        Me.RefStar_Edit_PB.Image = CType(resources.GetObject("RefStar_Edit_PB.Image"), System.Drawing.Image)
        Me.RefStar_Edit_PB.Location = New System.Drawing.Point(47, 34)
        Me.RefStar_Edit_PB.Name = "RefStar_Edit_PB"
        Me.RefStar_Edit_PB.Size = New System.Drawing.Size(16, 16)
        Me.RefStar_Edit_PB.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.RefStar_Edit_PB.TabIndex = 68
        Me.RefStar_Edit_PB.TabStop = False
        Me.ToolTip1.SetToolTip(Me.RefStar_Edit_PB, "Edit")
        '
        'CompStar_Enabled_CB
        '
        Me.CompStar_Enabled_CB.AutoSize = True
        Me.CompStar_Enabled_CB.Location = New System.Drawing.Point(28, 88)
        Me.CompStar_Enabled_CB.Name = "CompStar_Enabled_CB"
        Me.CompStar_Enabled_CB.Size = New System.Drawing.Size(15, 14)
        Me.CompStar_Enabled_CB.TabIndex = 67
        Me.ToolTip1.SetToolTip(Me.CompStar_Enabled_CB, "Enable/disable for photometry")
        Me.CompStar_Enabled_CB.UseVisualStyleBackColor = True
        '
        'RefStar_Enabled_CB
        '
        Me.RefStar_Enabled_CB.AutoSize = True
        Me.RefStar_Enabled_CB.Location = New System.Drawing.Point(28, 37)
        Me.RefStar_Enabled_CB.Name = "RefStar_Enabled_CB"
        Me.RefStar_Enabled_CB.Size = New System.Drawing.Size(15, 14)
        Me.RefStar_Enabled_CB.TabIndex = 65
        Me.ToolTip1.SetToolTip(Me.RefStar_Enabled_CB, "Enable/disable for photometry")
        Me.RefStar_Enabled_CB.UseVisualStyleBackColor = True
        '
        'TargetStar_Delete_PB
        '
        Me.TargetStar_Delete_PB.Image = CType(resources.GetObject("TargetStar_Delete_PB.Image"), System.Drawing.Image)
        Me.TargetStar_Delete_PB.Location = New System.Drawing.Point(70, 10)
        Me.TargetStar_Delete_PB.Name = "TargetStar_Delete_PB"
        Me.TargetStar_Delete_PB.Size = New System.Drawing.Size(16, 16)
        Me.TargetStar_Delete_PB.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.TargetStar_Delete_PB.TabIndex = 63
        Me.TargetStar_Delete_PB.TabStop = False
        Me.ToolTip1.SetToolTip(Me.TargetStar_Delete_PB, "Delete")
        '
        'TargetStar_Blink_PB
        '
        Me.TargetStar_Blink_PB.Image = CType(resources.GetObject("TargetStar_Blink_PB.Image"), System.Drawing.Image)
        Me.TargetStar_Blink_PB.Location = New System.Drawing.Point(5, 10)
        Me.TargetStar_Blink_PB.Name = "TargetStar_Blink_PB"
        Me.TargetStar_Blink_PB.Size = New System.Drawing.Size(16, 16)
        Me.TargetStar_Blink_PB.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.TargetStar_Blink_PB.TabIndex = 62
        Me.TargetStar_Blink_PB.TabStop = False
        Me.ToolTip1.SetToolTip(Me.TargetStar_Blink_PB, "Blink")
        '
        'CompStar_Delete_PB
        '
        Me.CompStar_Delete_PB.Image = CType(resources.GetObject("CompStar_Delete_PB.Image"), System.Drawing.Image)
        Me.CompStar_Delete_PB.Location = New System.Drawing.Point(70, 85)
        Me.CompStar_Delete_PB.Name = "CompStar_Delete_PB"
        Me.CompStar_Delete_PB.Size = New System.Drawing.Size(16, 16)
        Me.CompStar_Delete_PB.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.CompStar_Delete_PB.TabIndex = 61
        Me.CompStar_Delete_PB.TabStop = False
        Me.ToolTip1.SetToolTip(Me.CompStar_Delete_PB, "Delete")
        '
        'CompStar_Blink_PB
        '
        Me.CompStar_Blink_PB.Image = CType(resources.GetObject("CompStar_Blink_PB.Image"), System.Drawing.Image)
        Me.CompStar_Blink_PB.Location = New System.Drawing.Point(5, 86)
        Me.CompStar_Blink_PB.Name = "CompStar_Blink_PB"
        Me.CompStar_Blink_PB.Size = New System.Drawing.Size(16, 16)
        Me.CompStar_Blink_PB.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.CompStar_Blink_PB.TabIndex = 60
        Me.CompStar_Blink_PB.TabStop = False
        Me.ToolTip1.SetToolTip(Me.CompStar_Blink_PB, "Blink")
        '
        'CheckStar_Delete_PB
        '
        Me.CheckStar_Delete_PB.Image = CType(resources.GetObject("CheckStar_Delete_PB.Image"), System.Drawing.Image)
        Me.CheckStar_Delete_PB.Location = New System.Drawing.Point(70, 60)
        Me.CheckStar_Delete_PB.Name = "CheckStar_Delete_PB"
        Me.CheckStar_Delete_PB.Size = New System.Drawing.Size(16, 16)
        Me.CheckStar_Delete_PB.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.CheckStar_Delete_PB.TabIndex = 59
        Me.CheckStar_Delete_PB.TabStop = False
        Me.ToolTip1.SetToolTip(Me.CheckStar_Delete_PB, "Delete")
        '
        'CheckStar_Blink_PB
        '
        Me.CheckStar_Blink_PB.Image = CType(resources.GetObject("CheckStar_Blink_PB.Image"), System.Drawing.Image)
        Me.CheckStar_Blink_PB.Location = New System.Drawing.Point(5, 60)
        Me.CheckStar_Blink_PB.Name = "CheckStar_Blink_PB"
        Me.CheckStar_Blink_PB.Size = New System.Drawing.Size(16, 16)
        Me.CheckStar_Blink_PB.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.CheckStar_Blink_PB.TabIndex = 58
        Me.CheckStar_Blink_PB.TabStop = False
        Me.ToolTip1.SetToolTip(Me.CheckStar_Blink_PB, "Blink")
        '
        'RefStar_Delete_PB
        '
        Me.RefStar_Delete_PB.Image = CType(resources.GetObject("RefStar_Delete_PB.Image"), System.Drawing.Image)
        Me.RefStar_Delete_PB.Location = New System.Drawing.Point(70, 35)
        Me.RefStar_Delete_PB.Name = "RefStar_Delete_PB"
        Me.RefStar_Delete_PB.Size = New System.Drawing.Size(16, 16)
        Me.RefStar_Delete_PB.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.RefStar_Delete_PB.TabIndex = 57
        Me.RefStar_Delete_PB.TabStop = False
        Me.ToolTip1.SetToolTip(Me.RefStar_Delete_PB, "Delete")
        '
        'RefStar_Blink_PB
        '
        Me.RefStar_Blink_PB.Image = CType(resources.GetObject("RefStar_Blink_PB.Image"), System.Drawing.Image)
        Me.RefStar_Blink_PB.Location = New System.Drawing.Point(5, 35)
        Me.RefStar_Blink_PB.Name = "RefStar_Blink_PB"
        Me.RefStar_Blink_PB.Size = New System.Drawing.Size(16, 16)
        Me.RefStar_Blink_PB.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.RefStar_Blink_PB.TabIndex = 56
        Me.RefStar_Blink_PB.TabStop = False
        Me.ToolTip1.SetToolTip(Me.RefStar_Blink_PB, "Blink")
        '
        'TargetStar_TB
        '
        Me.TargetStar_TB.Location = New System.Drawing.Point(76, 20)
        Me.TargetStar_TB.Name = "TargetStar_TB"
        Me.TargetStar_TB.ReadOnly = True
        Me.TargetStar_TB.Size = New System.Drawing.Size(165, 20)
        Me.TargetStar_TB.TabIndex = 24
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.ForeColor = System.Drawing.Color.DarkViolet
        Me.Label13.Location = New System.Drawing.Point(5, 23)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(68, 13)
        Me.Label13.TabIndex = 23
        Me.Label13.Text = "Target star*: "
        '
        'CompStars_CB
        '
        Me.CompStars_CB.BackColor = System.Drawing.SystemColors.Control
        Me.CompStars_CB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CompStars_CB.FormattingEnabled = True
        Me.CompStars_CB.Location = New System.Drawing.Point(76, 96)
        Me.CompStars_CB.Name = "CompStars_CB"
        Me.CompStars_CB.Size = New System.Drawing.Size(165, 21)
        Me.CompStars_CB.TabIndex = 20
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.ForeColor = System.Drawing.Color.DarkOrange
        Me.Label11.Location = New System.Drawing.Point(5, 100)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(65, 13)
        Me.Label11.TabIndex = 18
        Me.Label11.Text = "Comp stars: "
        '
        'RefStars_CB
        '
        Me.RefStars_CB.BackColor = System.Drawing.SystemColors.Control
        Me.RefStars_CB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.RefStars_CB.FormattingEnabled = True
        Me.RefStars_CB.Location = New System.Drawing.Point(76, 46)
        Me.RefStars_CB.Name = "RefStars_CB"
        Me.RefStars_CB.Size = New System.Drawing.Size(165, 21)
        Me.RefStars_CB.TabIndex = 0
        '
        'CheckStar_TB
        '
        Me.CheckStar_TB.Location = New System.Drawing.Point(76, 71)
        Me.CheckStar_TB.Name = "CheckStar_TB"
        Me.CheckStar_TB.ReadOnly = True
        Me.CheckStar_TB.Size = New System.Drawing.Size(165, 20)
        Me.CheckStar_TB.TabIndex = 14
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.ForeColor = System.Drawing.Color.DeepSkyBlue
        Me.Label9.Location = New System.Drawing.Point(5, 75)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(68, 13)
        Me.Label9.TabIndex = 15
        Me.Label9.Text = "Check star*: "
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.ForeColor = System.Drawing.Color.Red
        Me.Label6.Location = New System.Drawing.Point(5, 49)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(59, 13)
        Me.Label6.TabIndex = 12
        Me.Label6.Text = "Ref stars*: "
        '
        'StarIdentification_GB
        '
        Me.StarIdentification_GB.Controls.Add(Me.AAVSOChartFOV_TB)
        Me.StarIdentification_GB.Controls.Add(Me.Label14)
        Me.StarIdentification_GB.Controls.Add(Me.AAVSOChartId_TB)
        Me.StarIdentification_GB.Controls.Add(Me.Apply_Btn)
        Me.StarIdentification_GB.Controls.Add(Me.Label5)
        Me.StarIdentification_GB.Controls.Add(Me.Label12)
        Me.StarIdentification_GB.Controls.Add(Me.Label10)
        Me.StarIdentification_GB.Controls.Add(Me.AAVSOdesignation_TB)
        Me.StarIdentification_GB.Controls.Add(Me.Label4)
        Me.StarIdentification_GB.Controls.Add(Me.AAVSOLookUp_Btn)
        Me.StarIdentification_GB.Controls.Add(Me.DEC_TB)
        Me.StarIdentification_GB.Controls.Add(Me.Label3)
        Me.StarIdentification_GB.Controls.Add(Me.RA_TB)
        Me.StarIdentification_GB.Controls.Add(Me.Label2)
        Me.StarIdentification_GB.Controls.Add(Me.StarName_TB)
        Me.StarIdentification_GB.Controls.Add(Me.Label1)
        Me.StarIdentification_GB.Location = New System.Drawing.Point(10, 12)
        Me.StarIdentification_GB.Name = "StarIdentification_GB"
        Me.StarIdentification_GB.Size = New System.Drawing.Size(346, 157)
        Me.StarIdentification_GB.TabIndex = 15
        Me.StarIdentification_GB.TabStop = False
        Me.StarIdentification_GB.Text = "Target star Identification"
        '
        'AAVSOChartFOV_TB
        '
        Me.AAVSOChartFOV_TB.Location = New System.Drawing.Point(290, 101)
        Me.AAVSOChartFOV_TB.Name = "AAVSOChartFOV_TB"
        Me.AAVSOChartFOV_TB.Size = New System.Drawing.Size(41, 20)
        Me.AAVSOChartFOV_TB.TabIndex = 15
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(213, 103)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(69, 13)
        Me.Label14.TabIndex = 14
        Me.Label14.Text = "chart FOV ('):"
        '
        'AAVSOChartId_TB
        '
        Me.AAVSOChartId_TB.Location = New System.Drawing.Point(98, 101)
        Me.AAVSOChartId_TB.Name = "AAVSOChartId_TB"
        Me.AAVSOChartId_TB.Size = New System.Drawing.Size(106, 20)
        Me.AAVSOChartId_TB.TabIndex = 9
        '
        'Apply_Btn
        '
        Me.Apply_Btn.Location = New System.Drawing.Point(243, 127)
        Me.Apply_Btn.Name = "Apply_Btn"
        Me.Apply_Btn.Size = New System.Drawing.Size(88, 22)
        Me.Apply_Btn.TabIndex = 13
        Me.Apply_Btn.Text = "Apply"
        Me.Apply_Btn.UseVisualStyleBackColor = True
        Me.Apply_Btn.Visible = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(5, 103)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(87, 13)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "AAVSO chart ID:"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(214, 77)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(38, 13)
        Me.Label12.TabIndex = 12
        Me.Label12.Text = "(d m s)"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(214, 52)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(38, 13)
        Me.Label10.TabIndex = 11
        Me.Label10.Text = "(h m s)"
        '
        'AAVSOdesignation_TB
        '
        Me.AAVSOdesignation_TB.Location = New System.Drawing.Point(98, 127)
        Me.AAVSOdesignation_TB.Name = "AAVSOdesignation_TB"
        Me.AAVSOdesignation_TB.Size = New System.Drawing.Size(106, 20)
        Me.AAVSOdesignation_TB.TabIndex = 7
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(5, 129)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(77, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "AAVSO desig.:"
        '
        'AAVSOLookUp_Btn
        '
        Me.AAVSOLookUp_Btn.Location = New System.Drawing.Point(231, 22)
        Me.AAVSOLookUp_Btn.Name = "AAVSOLookUp_Btn"
        Me.AAVSOLookUp_Btn.Size = New System.Drawing.Size(100, 22)
        Me.AAVSOLookUp_Btn.TabIndex = 1
        Me.AAVSOLookUp_Btn.Text = "AAVSO Lookup"
        Me.AAVSOLookUp_Btn.UseVisualStyleBackColor = True
        '
        'DEC_TB
        '
        Me.DEC_TB.Location = New System.Drawing.Point(98, 75)
        Me.DEC_TB.Name = "DEC_TB"
        Me.DEC_TB.Size = New System.Drawing.Size(106, 20)
        Me.DEC_TB.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(5, 77)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(77, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Dec (J2000.0):"
        '
        'RA_TB
        '
        Me.RA_TB.Location = New System.Drawing.Point(98, 49)
        Me.RA_TB.Name = "RA_TB"
        Me.RA_TB.Size = New System.Drawing.Size(106, 20)
        Me.RA_TB.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(5, 52)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(75, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "RA (J2000.0): "
        '
        'StarName_TB
        '
        Me.StarName_TB.Location = New System.Drawing.Point(51, 24)
        Me.StarName_TB.Name = "StarName_TB"
        Me.StarName_TB.Size = New System.Drawing.Size(153, 20)
        Me.StarName_TB.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(5, 27)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(41, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Name: "
        '
        'SelectReferenceImage_GB
        '
        Me.SelectReferenceImage_GB.Controls.Add(Me.LoadAAVSOChart_Btn)
        Me.SelectReferenceImage_GB.Controls.Add(Me.Label7)
        Me.SelectReferenceImage_GB.Controls.Add(Me.Label8)
        Me.SelectReferenceImage_GB.Controls.Add(Me.LoadFitsImage_Btn)
        Me.SelectReferenceImage_GB.Controls.Add(Me.LoadDSSimage_Btn)
        Me.SelectReferenceImage_GB.Location = New System.Drawing.Point(10, 175)
        Me.SelectReferenceImage_GB.Name = "SelectReferenceImage_GB"
        Me.SelectReferenceImage_GB.Size = New System.Drawing.Size(346, 56)
        Me.SelectReferenceImage_GB.TabIndex = 45
        Me.SelectReferenceImage_GB.TabStop = False
        Me.SelectReferenceImage_GB.Text = "Select reference image"
        '
        'LoadAAVSOChart_Btn
        '
        Me.LoadAAVSOChart_Btn.Location = New System.Drawing.Point(238, 23)
        Me.LoadAAVSOChart_Btn.Name = "LoadAAVSOChart_Btn"
        Me.LoadAAVSOChart_Btn.Size = New System.Drawing.Size(88, 20)
        Me.LoadAAVSOChart_Btn.TabIndex = 14
        Me.LoadAAVSOChart_Btn.Text = "AAVSO chart"
        Me.LoadAAVSOChart_Btn.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(220, 26)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(16, 13)
        Me.Label7.TabIndex = 13
        Me.Label7.Text = "or"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(105, 26)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(16, 13)
        Me.Label8.TabIndex = 11
        Me.Label8.Text = "or"
        '
        'LoadFitsImage_Btn
        '
        Me.LoadFitsImage_Btn.Location = New System.Drawing.Point(126, 23)
        Me.LoadFitsImage_Btn.Name = "LoadFitsImage_Btn"
        Me.LoadFitsImage_Btn.Size = New System.Drawing.Size(88, 20)
        Me.LoadFitsImage_Btn.TabIndex = 12
        Me.LoadFitsImage_Btn.Text = "FITS image"
        Me.LoadFitsImage_Btn.UseVisualStyleBackColor = True
        '
        'LoadDSSimage_Btn
        '
        Me.LoadDSSimage_Btn.Location = New System.Drawing.Point(15, 23)
        Me.LoadDSSimage_Btn.Name = "LoadDSSimage_Btn"
        Me.LoadDSSimage_Btn.Size = New System.Drawing.Size(88, 20)
        Me.LoadDSSimage_Btn.TabIndex = 11
        Me.LoadDSSimage_Btn.Text = "DSS image"
        Me.LoadDSSimage_Btn.UseVisualStyleBackColor = True
        '
        'Image_Pnl
        '
        Me.Image_Pnl.AutoScroll = True
        Me.Image_Pnl.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Image_Pnl.BackColor = System.Drawing.SystemColors.Control
        Me.Image_Pnl.Controls.Add(Me.Image_PB)
        Me.Image_Pnl.Location = New System.Drawing.Point(450, 23)
        Me.Image_Pnl.Name = "Image_Pnl"
        Me.Image_Pnl.Size = New System.Drawing.Size(194, 172)
        Me.Image_Pnl.TabIndex = 8
        '
        'Image_PB
        '
        Me.Image_PB.BackColor = System.Drawing.SystemColors.Control
        Me.Image_PB.Location = New System.Drawing.Point(78, 55)
        Me.Image_PB.Name = "Image_PB"
        Me.Image_PB.Size = New System.Drawing.Size(132, 131)
        Me.Image_PB.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.Image_PB.TabIndex = 0
        Me.Image_PB.TabStop = False
        '
        'Zoom_Pnl
        '
        Me.Zoom_Pnl.Controls.Add(Me.Zoom_TS)
        Me.Zoom_Pnl.Location = New System.Drawing.Point(382, 249)
        Me.Zoom_Pnl.Name = "Zoom_Pnl"
        Me.Zoom_Pnl.Size = New System.Drawing.Size(477, 37)
        Me.Zoom_Pnl.TabIndex = 9
        '
        'Zoom_TS
        '
        Me.Zoom_TS.AutoSize = False
        Me.Zoom_TS.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.Zoom_TS.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.Zoom_TS.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Rotate0_TSB, Me.RotateP90_TSB, Me.RotateM90_TSB, Me.Rotate180_TSB, Me.Negative_TSB, Me.Header_TSB, Me.Solve_TSB, Me.Catalog_TSB, Me.Abort_TSB})
        Me.Zoom_TS.Location = New System.Drawing.Point(0, 0)
        Me.Zoom_TS.Name = "Zoom_TS"
        Me.Zoom_TS.Padding = New System.Windows.Forms.Padding(0, 0, 2, 0)
        Me.Zoom_TS.Size = New System.Drawing.Size(477, 37)
        Me.Zoom_TS.TabIndex = 1
        Me.Zoom_TS.Text = "ToolStrip1"
        '
        'Rotate0_TSB
        '
        Me.Rotate0_TSB.AutoSize = False
        Me.Rotate0_TSB.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Rotate0_TSB.Image = CType(resources.GetObject("Rotate0_TSB.Image"), System.Drawing.Image)
        Me.Rotate0_TSB.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Rotate0_TSB.Name = "Rotate0_TSB"
        Me.Rotate0_TSB.Size = New System.Drawing.Size(28, 28)
        Me.Rotate0_TSB.Text = "ToolStripButton3"
        Me.Rotate0_TSB.ToolTipText = "Rotate 0°"
        '
        'RotateP90_TSB
        '
        Me.RotateP90_TSB.AutoSize = False
        Me.RotateP90_TSB.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.RotateP90_TSB.Image = CType(resources.GetObject("RotateP90_TSB.Image"), System.Drawing.Image)
        Me.RotateP90_TSB.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RotateP90_TSB.Name = "RotateP90_TSB"
        Me.RotateP90_TSB.Size = New System.Drawing.Size(28, 28)
        Me.RotateP90_TSB.Text = "ToolStripButton5"
        Me.RotateP90_TSB.ToolTipText = "Rotate +90°"
        '
        'RotateM90_TSB
        '
        Me.RotateM90_TSB.AutoSize = False
        Me.RotateM90_TSB.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.RotateM90_TSB.Image = CType(resources.GetObject("RotateM90_TSB.Image"), System.Drawing.Image)
        Me.RotateM90_TSB.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RotateM90_TSB.Name = "RotateM90_TSB"
        Me.RotateM90_TSB.Size = New System.Drawing.Size(28, 28)
        Me.RotateM90_TSB.Text = "ToolStripButton4"
        Me.RotateM90_TSB.ToolTipText = "Rotate -90°"
        '
        'Rotate180_TSB
        '
        Me.Rotate180_TSB.AutoSize = False
        Me.Rotate180_TSB.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Rotate180_TSB.Image = CType(resources.GetObject("Rotate180_TSB.Image"), System.Drawing.Image)
        Me.Rotate180_TSB.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Rotate180_TSB.Name = "Rotate180_TSB"
        Me.Rotate180_TSB.Size = New System.Drawing.Size(28, 28)
        Me.Rotate180_TSB.Text = "ToolStripButton6"
        Me.Rotate180_TSB.ToolTipText = "Rotate 180°"
        '
        'Negative_TSB
        '
        Me.Negative_TSB.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Negative_TSB.Image = CType(resources.GetObject("Negative_TSB.Image"), System.Drawing.Image)
        Me.Negative_TSB.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Negative_TSB.Name = "Negative_TSB"
        Me.Negative_TSB.Size = New System.Drawing.Size(28, 34)
        Me.Negative_TSB.Text = "Negative image"
        '
        'Header_TSB
        '
        Me.Header_TSB.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Header_TSB.Image = CType(resources.GetObject("Header_TSB.Image"), System.Drawing.Image)
        Me.Header_TSB.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Header_TSB.Name = "Header_TSB"
        Me.Header_TSB.Size = New System.Drawing.Size(28, 34)
        Me.Header_TSB.Text = "Show FITS Header"
        '
        'Solve_TSB
        '
        Me.Solve_TSB.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Solve_TSB.Image = CType(resources.GetObject("Solve_TSB.Image"), System.Drawing.Image)
        Me.Solve_TSB.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Solve_TSB.Name = "Solve_TSB"
        Me.Solve_TSB.Size = New System.Drawing.Size(28, 34)
        Me.Solve_TSB.Text = "Solve"
        '
        'Catalog_TSB
        '
        Me.Catalog_TSB.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Catalog_TSB.Image = CType(resources.GetObject("Catalog_TSB.Image"), System.Drawing.Image)
        Me.Catalog_TSB.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Catalog_TSB.Name = "Catalog_TSB"
        Me.Catalog_TSB.Size = New System.Drawing.Size(28, 34)
        Me.Catalog_TSB.Text = "Load AAVSO catalogs"
        '
        'Abort_TSB
        '
        Me.Abort_TSB.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Abort_TSB.Enabled = False
        Me.Abort_TSB.Image = CType(resources.GetObject("Abort_TSB.Image"), System.Drawing.Image)
        Me.Abort_TSB.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Abort_TSB.Name = "Abort_TSB"
        Me.Abort_TSB.Size = New System.Drawing.Size(28, 34)
        Me.Abort_TSB.Text = "Abort Blind Solve"
        '
        'SolverResults_GB
        '
        Me.SolverResults_GB.Controls.Add(Me.SolverResults_Residual_Lbl)
        Me.SolverResults_GB.Controls.Add(Me.SolverResults_PhotomCatalog_Lbl)
        Me.SolverResults_GB.Controls.Add(Me.GroupBox2)
        Me.SolverResults_GB.Controls.Add(Me.SolverResults_MatchedStars_Lbl)
        Me.SolverResults_GB.Controls.Add(Me.SolverResults_CatalogStars_Lbl)
        Me.SolverResults_GB.Controls.Add(Me.SolverResults_ExtractedStars_Lbl)
        Me.SolverResults_GB.Controls.Add(Me.SolverResults_AstromCatalog_Lbl)
        Me.SolverResults_GB.Controls.Add(Me.SolverResults_Solver_Lbl)
        Me.SolverResults_GB.Location = New System.Drawing.Point(424, 292)
        Me.SolverResults_GB.Name = "SolverResults_GB"
        Me.SolverResults_GB.Size = New System.Drawing.Size(327, 151)
        Me.SolverResults_GB.TabIndex = 10
        Me.SolverResults_GB.TabStop = False
        Me.SolverResults_GB.Text = "Solver results"
        '
        'SolverResults_Residual_Lbl
        '
        Me.SolverResults_Residual_Lbl.AutoSize = True
        Me.SolverResults_Residual_Lbl.Location = New System.Drawing.Point(4, 130)
        Me.SolverResults_Residual_Lbl.Name = "SolverResults_Residual_Lbl"
        Me.SolverResults_Residual_Lbl.Size = New System.Drawing.Size(152, 13)
        Me.SolverResults_Residual_Lbl.TabIndex = 23
        Me.SolverResults_Residual_Lbl.Text = "Matched stars avg. resid.: 0.4"""
        '
        'SolverResults_PhotomCatalog_Lbl
        '
        Me.SolverResults_PhotomCatalog_Lbl.AutoSize = True
        Me.SolverResults_PhotomCatalog_Lbl.Location = New System.Drawing.Point(4, 58)
        Me.SolverResults_PhotomCatalog_Lbl.Name = "SolverResults_PhotomCatalog_Lbl"
        Me.SolverResults_PhotomCatalog_Lbl.Size = New System.Drawing.Size(125, 13)
        Me.SolverResults_PhotomCatalog_Lbl.TabIndex = 22
        Me.SolverResults_PhotomCatalog_Lbl.Text = "Photom. catalog: UCAC4"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.SolverResults_Size_Lbl)
        Me.GroupBox2.Controls.Add(Me.SolverResults_RollAngle_Lbl)
        Me.GroupBox2.Controls.Add(Me.SolverResults_Scale_Lbl)
        Me.GroupBox2.Controls.Add(Me.SolverResults_RA_Lbl)
        Me.GroupBox2.Controls.Add(Me.SolverResults_Dec_Lbl)
        Me.GroupBox2.Location = New System.Drawing.Point(173, 14)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(149, 119)
        Me.GroupBox2.TabIndex = 21
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Image"
        '
        'SolverResults_Size_Lbl
        '
        Me.SolverResults_Size_Lbl.AutoSize = True
        Me.SolverResults_Size_Lbl.Location = New System.Drawing.Point(6, 57)
        Me.SolverResults_Size_Lbl.Name = "SolverResults_Size_Lbl"
        Me.SolverResults_Size_Lbl.Size = New System.Drawing.Size(78, 13)
        Me.SolverResults_Size_Lbl.TabIndex = 24
        Me.SolverResults_Size_Lbl.Text = "Size: 11.3'x8.7'"
        '
        'SolverResults_RollAngle_Lbl
        '
        Me.SolverResults_RollAngle_Lbl.AutoSize = True
        Me.SolverResults_RollAngle_Lbl.Location = New System.Drawing.Point(6, 95)
        Me.SolverResults_RollAngle_Lbl.Name = "SolverResults_RollAngle_Lbl"
        Me.SolverResults_RollAngle_Lbl.Size = New System.Drawing.Size(85, 13)
        Me.SolverResults_RollAngle_Lbl.TabIndex = 23
        Me.SolverResults_RollAngle_Lbl.Text = "Roll angle: 85.3°"
        '
        'SolverResults_Scale_Lbl
        '
        Me.SolverResults_Scale_Lbl.AutoSize = True
        Me.SolverResults_Scale_Lbl.Location = New System.Drawing.Point(6, 76)
        Me.SolverResults_Scale_Lbl.Name = "SolverResults_Scale_Lbl"
        Me.SolverResults_Scale_Lbl.Size = New System.Drawing.Size(90, 13)
        Me.SolverResults_Scale_Lbl.TabIndex = 22
        Me.SolverResults_Scale_Lbl.Text = "Scale:  0.82 ""/pix"
        '
        'SolverResults_RA_Lbl
        '
        Me.SolverResults_RA_Lbl.AutoSize = True
        Me.SolverResults_RA_Lbl.Location = New System.Drawing.Point(6, 19)
        Me.SolverResults_RA_Lbl.Name = "SolverResults_RA_Lbl"
        Me.SolverResults_RA_Lbl.Size = New System.Drawing.Size(132, 13)
        Me.SolverResults_RA_Lbl.TabIndex = 15
        Me.SolverResults_RA_Lbl.Text = "Center RA: 15h12m44.32s"
        '
        'SolverResults_Dec_Lbl
        '
        Me.SolverResults_Dec_Lbl.AutoSize = True
        Me.SolverResults_Dec_Lbl.Location = New System.Drawing.Point(6, 38)
        Me.SolverResults_Dec_Lbl.Name = "SolverResults_Dec_Lbl"
        Me.SolverResults_Dec_Lbl.Size = New System.Drawing.Size(135, 13)
        Me.SolverResults_Dec_Lbl.TabIndex = 21
        Me.SolverResults_Dec_Lbl.Text = "Center Dec: +55°23'41.17"""
        '
        'SolverResults_MatchedStars_Lbl
        '
        Me.SolverResults_MatchedStars_Lbl.AutoSize = True
        Me.SolverResults_MatchedStars_Lbl.Location = New System.Drawing.Point(4, 112)
        Me.SolverResults_MatchedStars_Lbl.Name = "SolverResults_MatchedStars_Lbl"
        Me.SolverResults_MatchedStars_Lbl.Size = New System.Drawing.Size(161, 13)
        Me.SolverResults_MatchedStars_Lbl.TabIndex = 20
        Me.SolverResults_MatchedStars_Lbl.Text = "Nbr matched UCAC4 stars: 1001"
        '
        'SolverResults_CatalogStars_Lbl
        '
        Me.SolverResults_CatalogStars_Lbl.AutoSize = True
        Me.SolverResults_CatalogStars_Lbl.Location = New System.Drawing.Point(4, 94)
        Me.SolverResults_CatalogStars_Lbl.Name = "SolverResults_CatalogStars_Lbl"
        Me.SolverResults_CatalogStars_Lbl.Size = New System.Drawing.Size(155, 13)
        Me.SolverResults_CatalogStars_Lbl.TabIndex = 19
        Me.SolverResults_CatalogStars_Lbl.Text = "Nbr UCAC4 catalog stars: 1700"
        '
        'SolverResults_ExtractedStars_Lbl
        '
        Me.SolverResults_ExtractedStars_Lbl.AutoSize = True
        Me.SolverResults_ExtractedStars_Lbl.Location = New System.Drawing.Point(4, 76)
        Me.SolverResults_ExtractedStars_Lbl.Name = "SolverResults_ExtractedStars_Lbl"
        Me.SolverResults_ExtractedStars_Lbl.Size = New System.Drawing.Size(126, 13)
        Me.SolverResults_ExtractedStars_Lbl.TabIndex = 18
        Me.SolverResults_ExtractedStars_Lbl.Text = "Nbr extracted stars: 1400"
        '
        'SolverResults_AstromCatalog_Lbl
        '
        Me.SolverResults_AstromCatalog_Lbl.AutoSize = True
        Me.SolverResults_AstromCatalog_Lbl.Location = New System.Drawing.Point(4, 40)
        Me.SolverResults_AstromCatalog_Lbl.Name = "SolverResults_AstromCatalog_Lbl"
        Me.SolverResults_AstromCatalog_Lbl.Size = New System.Drawing.Size(130, 13)
        Me.SolverResults_AstromCatalog_Lbl.TabIndex = 17
        Me.SolverResults_AstromCatalog_Lbl.Text = "Astrom. catalog: USNOA2"
        '
        'SolverResults_Solver_Lbl
        '
        Me.SolverResults_Solver_Lbl.AutoSize = True
        Me.SolverResults_Solver_Lbl.Location = New System.Drawing.Point(4, 22)
        Me.SolverResults_Solver_Lbl.Name = "SolverResults_Solver_Lbl"
        Me.SolverResults_Solver_Lbl.Size = New System.Drawing.Size(82, 13)
        Me.SolverResults_Solver_Lbl.TabIndex = 15
        Me.SolverResults_Solver_Lbl.Text = "Solver: PinPoint"
        '
        'Buttons_Pnl
        '
        Me.Buttons_Pnl.Controls.Add(Me.CloneIDCard_Btn)
        Me.Buttons_Pnl.Controls.Add(Me.Save_Btn)
        Me.Buttons_Pnl.Location = New System.Drawing.Point(14, 525)
        Me.Buttons_Pnl.Name = "Buttons_Pnl"
        Me.Buttons_Pnl.Size = New System.Drawing.Size(351, 29)
        Me.Buttons_Pnl.TabIndex = 11
        '
        'CloneIDCard_Btn
        '
        Me.CloneIDCard_Btn.Location = New System.Drawing.Point(151, 4)
        Me.CloneIDCard_Btn.Name = "CloneIDCard_Btn"
        Me.CloneIDCard_Btn.Size = New System.Drawing.Size(98, 20)
        Me.CloneIDCard_Btn.TabIndex = 1
        Me.CloneIDCard_Btn.Text = "Clone ID Card..."
        Me.CloneIDCard_Btn.UseVisualStyleBackColor = True
        '
        'Save_Btn
        '
        Me.Save_Btn.Location = New System.Drawing.Point(39, 4)
        Me.Save_Btn.Name = "Save_Btn"
        Me.Save_Btn.Size = New System.Drawing.Size(80, 20)
        Me.Save_Btn.TabIndex = 0
        Me.Save_Btn.Text = "Save ID Card"
        Me.Save_Btn.UseVisualStyleBackColor = True
        '
        'Status_Pnl
        '
        Me.Status_Pnl.Controls.Add(Me.Status_TB)
        Me.Status_Pnl.Location = New System.Drawing.Point(10, 561)
        Me.Status_Pnl.Name = "Status_Pnl"
        Me.Status_Pnl.Size = New System.Drawing.Size(351, 40)
        Me.Status_Pnl.TabIndex = 12
        '
        'Status_TB
        '
        Me.Status_TB.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Status_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Status_TB.Location = New System.Drawing.Point(3, 3)
        Me.Status_TB.Multiline = True
        Me.Status_TB.Name = "Status_TB"
        Me.Status_TB.ReadOnly = True
        Me.Status_TB.Size = New System.Drawing.Size(343, 34)
        Me.Status_TB.TabIndex = 2
        '
        'Overlay_Pnl
        '
        Me.Overlay_Pnl.Controls.Add(Me.Overlay_TS)
        Me.Overlay_Pnl.Location = New System.Drawing.Point(373, 499)
        Me.Overlay_Pnl.Name = "Overlay_Pnl"
        Me.Overlay_Pnl.Size = New System.Drawing.Size(413, 24)
        Me.Overlay_Pnl.TabIndex = 13
        '
        'Overlay_TS
        '
        Me.Overlay_TS.AutoSize = False
        Me.Overlay_TS.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.Overlay_TS.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.Overlay_TS.Location = New System.Drawing.Point(0, 0)
        Me.Overlay_TS.Name = "Overlay_TS"
        Me.Overlay_TS.Padding = New System.Windows.Forms.Padding(0, 0, 2, 0)
        Me.Overlay_TS.Size = New System.Drawing.Size(413, 22)
        Me.Overlay_TS.TabIndex = 3
        Me.Overlay_TS.Text = "ToolStrip3"
        '
        'Legend_Pnl
        '
        Me.Legend_Pnl.Controls.Add(Me.Legend_TS)
        Me.Legend_Pnl.Location = New System.Drawing.Point(373, 459)
        Me.Legend_Pnl.Name = "Legend_Pnl"
        Me.Legend_Pnl.Size = New System.Drawing.Size(412, 23)
        Me.Legend_Pnl.TabIndex = 14
        '
        'Legend_TS
        '
        Me.Legend_TS.AutoSize = False
        Me.Legend_TS.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.Legend_TS.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.Legend_TS.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.XY_TSL, Me.ToolStripSeparator7, Me.INT_TSL, Me.ToolStripSeparator8, Me.RADEC_TSL, Me.ToolStripSeparator9, Me.V_TSL, Me.ToolStripSeparator10, Me.BMV_TSL, Me.ToolStripSeparator11, Me.SNR_TSL, Me.ToolStripSeparator3, Me.HFD_TSL})
        Me.Legend_TS.Location = New System.Drawing.Point(0, 0)
        Me.Legend_TS.Name = "Legend_TS"
        Me.Legend_TS.Padding = New System.Windows.Forms.Padding(0, 0, 2, 0)
        Me.Legend_TS.Size = New System.Drawing.Size(412, 22)
        Me.Legend_TS.TabIndex = 1
        Me.Legend_TS.Text = "ToolStrip2"
        '
        'XY_TSL
        '
        Me.XY_TSL.AutoSize = False
        Me.XY_TSL.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.XY_TSL.Name = "XY_TSL"
        Me.XY_TSL.Size = New System.Drawing.Size(24, 22)
        Me.XY_TSL.Text = "X Y"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(6, 22)
        '
        'INT_TSL
        '
        Me.INT_TSL.AutoSize = False
        Me.INT_TSL.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.INT_TSL.Name = "INT_TSL"
        Me.INT_TSL.Size = New System.Drawing.Size(25, 22)
        Me.INT_TSL.Text = "INT"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(6, 22)
        '
        'RADEC_TSL
        '
        Me.RADEC_TSL.AutoSize = False
        Me.RADEC_TSL.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.RADEC_TSL.Name = "RADEC_TSL"
        Me.RADEC_TSL.Size = New System.Drawing.Size(47, 22)
        Me.RADEC_TSL.Text = "RA DEC"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(6, 22)
        '
        'V_TSL
        '
        Me.V_TSL.AutoSize = False
        Me.V_TSL.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.V_TSL.Name = "V_TSL"
        Me.V_TSL.Size = New System.Drawing.Size(15, 22)
        Me.V_TSL.Text = "V"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(6, 22)
        '
        'BMV_TSL
        '
        Me.BMV_TSL.AutoSize = False
        Me.BMV_TSL.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.BMV_TSL.Name = "BMV_TSL"
        Me.BMV_TSL.Size = New System.Drawing.Size(36, 22)
        Me.BMV_TSL.Text = "(B-V)"
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(6, 22)
        '
        'SNR_TSL
        '
        Me.SNR_TSL.AutoSize = False
        Me.SNR_TSL.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.SNR_TSL.Name = "SNR_TSL"
        Me.SNR_TSL.Size = New System.Drawing.Size(29, 22)
        Me.SNR_TSL.Text = "SNR"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 22)
        '
        'HFD_TSL
        '
        Me.HFD_TSL.AutoSize = False
        Me.HFD_TSL.Name = "HFD_TSL"
        Me.HFD_TSL.Size = New System.Drawing.Size(57, 22)
        Me.HFD_TSL.Text = "HFD"
        '
        'RightMouseClickPopUp_CMS
        '
        Me.RightMouseClickPopUp_CMS.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.RightMouseClickPopUp_CMS.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TargetStar_TSMI, Me.RefStar_TSMI, Me.CheckStar_TSMI, Me.CompStar_TSMI, Me.ToolStripSeparator1, Me.SetAperture_TSMI, Me.SetGap_TSMI, Me.SetAnnulus_TSMI, Me.ToolStripSeparator2, Me.CopyName_TSMI})
        Me.RightMouseClickPopUp_CMS.Name = "RightMouseClickPopUp_CMS"
        Me.RightMouseClickPopUp_CMS.Size = New System.Drawing.Size(205, 192)
        '
        'TargetStar_TSMI
        '
        Me.TargetStar_TSMI.Name = "TargetStar_TSMI"
        Me.TargetStar_TSMI.Size = New System.Drawing.Size(204, 22)
        Me.TargetStar_TSMI.Text = "Select as Target star"
        '
        'RefStar_TSMI
        '
        Me.RefStar_TSMI.Name = "RefStar_TSMI"
        Me.RefStar_TSMI.Size = New System.Drawing.Size(204, 22)
        Me.RefStar_TSMI.Text = "Select as Ref star"
        '
        'CheckStar_TSMI
        '
        Me.CheckStar_TSMI.Name = "CheckStar_TSMI"
        Me.CheckStar_TSMI.Size = New System.Drawing.Size(204, 22)
        Me.CheckStar_TSMI.Text = "Select as Check star"
        '
        'CompStar_TSMI
        '
        Me.CompStar_TSMI.Name = "CompStar_TSMI"
        Me.CompStar_TSMI.Size = New System.Drawing.Size(204, 22)
        Me.CompStar_TSMI.Text = "Select as Comp star"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(201, 6)
        '
        'SetAperture_TSMI
        '
        Me.SetAperture_TSMI.Name = "SetAperture_TSMI"
        Me.SetAperture_TSMI.Size = New System.Drawing.Size(204, 22)
        Me.SetAperture_TSMI.Text = "Set Star aperture radius"
        '
        'SetGap_TSMI
        '
        Me.SetGap_TSMI.Name = "SetGap_TSMI"
        Me.SetGap_TSMI.Size = New System.Drawing.Size(204, 22)
        Me.SetGap_TSMI.Text = "Set Gap radius"
        '
        'SetAnnulus_TSMI
        '
        Me.SetAnnulus_TSMI.Name = "SetAnnulus_TSMI"
        Me.SetAnnulus_TSMI.Size = New System.Drawing.Size(204, 22)
        Me.SetAnnulus_TSMI.Text = "Set Sky annulus radius"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(201, 6)
        '
        'CopyName_TSMI
        '
        Me.CopyName_TSMI.Name = "CopyName_TSMI"
        Me.CopyName_TSMI.Size = New System.Drawing.Size(204, 22)
        Me.CopyName_TSMI.Text = "Copy Name to clipboard"
        '
        'IDCardForm
        '
        Me.AcceptButton = Me.AAVSOLookUp_Btn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 609)
        Me.Controls.Add(Me.SolverResults_GB)
        Me.Controls.Add(Me.Legend_Pnl)
        Me.Controls.Add(Me.Overlay_Pnl)
        Me.Controls.Add(Me.Status_Pnl)
        Me.Controls.Add(Me.Buttons_Pnl)
        Me.Controls.Add(Me.Zoom_Pnl)
        Me.Controls.Add(Me.Image_Pnl)
        Me.Controls.Add(Me.Main_Pnl)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Name = "IDCardForm"
        Me.Text = "NewIDCardForm"
        Me.Main_Pnl.ResumeLayout(False)
        Me.TargetStarBmV_GB.ResumeLayout(False)
        Me.TargetStarBmV_GB.PerformLayout()
        Me.Comment_GB.ResumeLayout(False)
        Me.Comment_GB.PerformLayout()
        Me.Identify_GB.ResumeLayout(False)
        Me.Identify_GB.PerformLayout()
        Me.IdentifyIcons_Pnl.ResumeLayout(False)
        Me.IdentifyIcons_Pnl.PerformLayout()
        CType(Me.CompStar_Edit_PB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CheckStar_Edit_PB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RefStar_Edit_PB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TargetStar_Delete_PB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TargetStar_Blink_PB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CompStar_Delete_PB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CompStar_Blink_PB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CheckStar_Delete_PB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CheckStar_Blink_PB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RefStar_Delete_PB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RefStar_Blink_PB, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StarIdentification_GB.ResumeLayout(False)
        Me.StarIdentification_GB.PerformLayout()
        Me.SelectReferenceImage_GB.ResumeLayout(False)
        Me.SelectReferenceImage_GB.PerformLayout()
        Me.Image_Pnl.ResumeLayout(False)
        Me.Image_Pnl.PerformLayout()
        CType(Me.Image_PB, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Zoom_Pnl.ResumeLayout(False)
        Me.Zoom_TS.ResumeLayout(False)
        Me.Zoom_TS.PerformLayout()
        Me.SolverResults_GB.ResumeLayout(False)
        Me.SolverResults_GB.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.Buttons_Pnl.ResumeLayout(False)
        Me.Status_Pnl.ResumeLayout(False)
        Me.Status_Pnl.PerformLayout()
        Me.Overlay_Pnl.ResumeLayout(False)
        Me.Legend_Pnl.ResumeLayout(False)
        Me.Legend_TS.ResumeLayout(False)
        Me.Legend_TS.PerformLayout()
        Me.RightMouseClickPopUp_CMS.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
