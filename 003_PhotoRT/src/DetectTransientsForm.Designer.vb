<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DetectTransientsForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DetectTransientsForm))
        Me.grpOpenAfter = New System.Windows.Forms.GroupBox()
        Me.chkOpenDiff = New System.Windows.Forms.CheckBox()
        Me.chkOpenSignificance = New System.Windows.Forms.CheckBox()
        Me.chkOpenResampRef = New System.Windows.Forms.CheckBox()
        Me.chkOpenResampSci = New System.Windows.Forms.CheckBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.ReferenceImage_TB = New System.Windows.Forms.TextBox()
        Me.ReferenceImage_Btn = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ScienceImage_TB = New System.Windows.Forms.TextBox()
        Me.ScienceImage_Btn = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.lblGain = New System.Windows.Forms.Label()
        Me.NumericUpDown2 = New System.Windows.Forms.NumericUpDown()
        Me.lblReadNoise = New System.Windows.Forms.Label()
        Me.NumericUpDown3 = New System.Windows.Forms.NumericUpDown()
        Me.lblSaturation = New System.Windows.Forms.Label()
        Me.NumericUpDown4 = New System.Windows.Forms.NumericUpDown()
        Me.lblDetectThresh = New System.Windows.Forms.Label()
        Me.NumericUpDown5 = New System.Windows.Forms.NumericUpDown()
        Me.lblStarMask = New System.Windows.Forms.Label()
        Me.NumericUpDown6 = New System.Windows.Forms.NumericUpDown()
        Me.btnProcess = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.lblStageSolve = New System.Windows.Forms.Label()
        Me.lblSep1 = New System.Windows.Forms.Label()
        Me.lblStageResample = New System.Windows.Forms.Label()
        Me.lblSep2 = New System.Windows.Forms.Label()
        Me.lblStageAlign = New System.Windows.Forms.Label()
        Me.lblSep3 = New System.Windows.Forms.Label()
        Me.lblStageSubtract = New System.Windows.Forms.Label()
        Me.lblSep4 = New System.Windows.Forms.Label()
        Me.lblStageDetect = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox()
        Me.dgvCandidates = New System.Windows.Forms.DataGridView()
        Me.colNum = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRaDec = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colX = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colY = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSigma = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFwhm = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colElong = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.lblRegCaption = New System.Windows.Forms.Label()
        Me.lblRegValue = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.grpOpenAfter.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.NumericUpDown2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDown3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDown4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDown5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDown6, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        CType(Me.dgvCandidates, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpOpenAfter
        '
        Me.grpOpenAfter.Controls.Add(Me.chkOpenDiff)
        Me.grpOpenAfter.Controls.Add(Me.chkOpenSignificance)
        Me.grpOpenAfter.Controls.Add(Me.chkOpenResampRef)
        Me.grpOpenAfter.Controls.Add(Me.chkOpenResampSci)
        Me.grpOpenAfter.Location = New System.Drawing.Point(12, 167)
        Me.grpOpenAfter.Margin = New System.Windows.Forms.Padding(0, 0, 0, 9)
        Me.grpOpenAfter.Name = "grpOpenAfter"
        Me.grpOpenAfter.Size = New System.Drawing.Size(276, 101)
        Me.grpOpenAfter.TabIndex = 8
        Me.grpOpenAfter.TabStop = False
        Me.grpOpenAfter.Text = "Open after processing"
        '
        'chkOpenDiff
        '
        Me.chkOpenDiff.AutoSize = True
        Me.chkOpenDiff.Location = New System.Drawing.Point(10, 19)
        Me.chkOpenDiff.Name = "chkOpenDiff"
        Me.chkOpenDiff.Size = New System.Drawing.Size(106, 17)
        Me.chkOpenDiff.TabIndex = 0
        Me.chkOpenDiff.Text = "Difference image"
        '
        'chkOpenSignificance
        '
        Me.chkOpenSignificance.AutoSize = True
        Me.chkOpenSignificance.Checked = True
        Me.chkOpenSignificance.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkOpenSignificance.Location = New System.Drawing.Point(10, 38)
        Me.chkOpenSignificance.Name = "chkOpenSignificance"
        Me.chkOpenSignificance.Size = New System.Drawing.Size(107, 17)
        Me.chkOpenSignificance.TabIndex = 1
        Me.chkOpenSignificance.Text = "Significance map"
        '
        'chkOpenResampRef
        '
        Me.chkOpenResampRef.AutoSize = True
        Me.chkOpenResampRef.Location = New System.Drawing.Point(10, 57)
        Me.chkOpenResampRef.Name = "chkOpenResampRef"
        Me.chkOpenResampRef.Size = New System.Drawing.Size(127, 17)
        Me.chkOpenResampRef.TabIndex = 2
        Me.chkOpenResampRef.Text = "Resampled reference"
        '
        'chkOpenResampSci
        '
        Me.chkOpenResampSci.AutoSize = True
        Me.chkOpenResampSci.Location = New System.Drawing.Point(10, 76)
        Me.chkOpenResampSci.Name = "chkOpenResampSci"
        Me.chkOpenResampSci.Size = New System.Drawing.Size(119, 17)
        Me.chkOpenResampSci.TabIndex = 3
        Me.chkOpenResampSci.Text = "Resampled science"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.ReferenceImage_TB)
        Me.GroupBox4.Controls.Add(Me.ReferenceImage_Btn)
        Me.GroupBox4.Location = New System.Drawing.Point(12, 9)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(276, 54)
        Me.GroupBox4.TabIndex = 70
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Reference image "
        '
        'ReferenceImage_TB
        '
        Me.ReferenceImage_TB.Location = New System.Drawing.Point(10, 18)
        Me.ReferenceImage_TB.Name = "ReferenceImage_TB"
        Me.ReferenceImage_TB.Size = New System.Drawing.Size(206, 20)
        Me.ReferenceImage_TB.TabIndex = 58
        Me.ReferenceImage_TB.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ReferenceImage_Btn
        '
        Me.ReferenceImage_Btn.Location = New System.Drawing.Point(222, 19)
        Me.ReferenceImage_Btn.Name = "ReferenceImage_Btn"
        Me.ReferenceImage_Btn.Size = New System.Drawing.Size(43, 21)
        Me.ReferenceImage_Btn.TabIndex = 57
        Me.ReferenceImage_Btn.Text = "..."
        Me.ReferenceImage_Btn.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.ScienceImage_TB)
        Me.GroupBox1.Controls.Add(Me.ScienceImage_Btn)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 69)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(276, 54)
        Me.GroupBox1.TabIndex = 69
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Science image to subtract"
        '
        'ScienceImage_TB
        '
        Me.ScienceImage_TB.Location = New System.Drawing.Point(10, 19)
        Me.ScienceImage_TB.Name = "ScienceImage_TB"
        Me.ScienceImage_TB.Size = New System.Drawing.Size(206, 20)
        Me.ScienceImage_TB.TabIndex = 60
        Me.ScienceImage_TB.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ScienceImage_Btn
        '
        Me.ScienceImage_Btn.Location = New System.Drawing.Point(222, 18)
        Me.ScienceImage_Btn.Name = "ScienceImage_Btn"
        Me.ScienceImage_Btn.Size = New System.Drawing.Size(43, 21)
        Me.ScienceImage_Btn.TabIndex = 59
        Me.ScienceImage_Btn.Text = "..."
        Me.ScienceImage_Btn.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.NumericUpDown6)
        Me.GroupBox2.Controls.Add(Me.lblStarMask)
        Me.GroupBox2.Controls.Add(Me.NumericUpDown5)
        Me.GroupBox2.Controls.Add(Me.lblDetectThresh)
        Me.GroupBox2.Controls.Add(Me.NumericUpDown4)
        Me.GroupBox2.Controls.Add(Me.lblSaturation)
        Me.GroupBox2.Controls.Add(Me.NumericUpDown3)
        Me.GroupBox2.Controls.Add(Me.lblReadNoise)
        Me.GroupBox2.Controls.Add(Me.NumericUpDown2)
        Me.GroupBox2.Controls.Add(Me.lblGain)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 310)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(0, 0, 0, 9)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(276, 148)
        Me.GroupBox2.TabIndex = 9
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Advanced settings"
        '
        'lblGain
        '
        Me.lblGain.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblGain.AutoSize = True
        Me.lblGain.Location = New System.Drawing.Point(18, 26)
        Me.lblGain.Name = "lblGain"
        Me.lblGain.Size = New System.Drawing.Size(75, 13)
        Me.lblGain.TabIndex = 71
        Me.lblGain.Text = "Gain (e-/ADU)"
        '
        'NumericUpDown2
        '
        Me.NumericUpDown2.Location = New System.Drawing.Point(140, 24)
        Me.NumericUpDown2.Name = "NumericUpDown2"
        Me.NumericUpDown2.Size = New System.Drawing.Size(74, 20)
        Me.NumericUpDown2.TabIndex = 72
        '
        'lblReadNoise
        '
        Me.lblReadNoise.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblReadNoise.AutoSize = True
        Me.lblReadNoise.Location = New System.Drawing.Point(18, 49)
        Me.lblReadNoise.Name = "lblReadNoise"
        Me.lblReadNoise.Size = New System.Drawing.Size(79, 13)
        Me.lblReadNoise.TabIndex = 73
        Me.lblReadNoise.Text = "Read noise (e-)"
        '
        'NumericUpDown3
        '
        Me.NumericUpDown3.Location = New System.Drawing.Point(140, 47)
        Me.NumericUpDown3.Name = "NumericUpDown3"
        Me.NumericUpDown3.Size = New System.Drawing.Size(74, 20)
        Me.NumericUpDown3.TabIndex = 74
        '
        'lblSaturation
        '
        Me.lblSaturation.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblSaturation.AutoSize = True
        Me.lblSaturation.Location = New System.Drawing.Point(18, 72)
        Me.lblSaturation.Name = "lblSaturation"
        Me.lblSaturation.Size = New System.Drawing.Size(87, 13)
        Me.lblSaturation.TabIndex = 75
        Me.lblSaturation.Text = "Saturation (ADU)"
        '
        'NumericUpDown4
        '
        Me.NumericUpDown4.Location = New System.Drawing.Point(140, 70)
        Me.NumericUpDown4.Name = "NumericUpDown4"
        Me.NumericUpDown4.Size = New System.Drawing.Size(74, 20)
        Me.NumericUpDown4.TabIndex = 76
        '
        'lblDetectThresh
        '
        Me.lblDetectThresh.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblDetectThresh.AutoSize = True
        Me.lblDetectThresh.Location = New System.Drawing.Point(18, 95)
        Me.lblDetectThresh.Name = "lblDetectThresh"
        Me.lblDetectThresh.Size = New System.Drawing.Size(107, 13)
        Me.lblDetectThresh.TabIndex = 77
        Me.lblDetectThresh.Text = "Detect thresh (sigma)"
        '
        'NumericUpDown5
        '
        Me.NumericUpDown5.Location = New System.Drawing.Point(140, 93)
        Me.NumericUpDown5.Name = "NumericUpDown5"
        Me.NumericUpDown5.Size = New System.Drawing.Size(74, 20)
        Me.NumericUpDown5.TabIndex = 78
        '
        'lblStarMask
        '
        Me.lblStarMask.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblStarMask.AutoSize = True
        Me.lblStarMask.Location = New System.Drawing.Point(18, 118)
        Me.lblStarMask.Name = "lblStarMask"
        Me.lblStarMask.Size = New System.Drawing.Size(105, 13)
        Me.lblStarMask.TabIndex = 79
        Me.lblStarMask.Text = "Star-mask radius (px)"
        '
        'NumericUpDown6
        '
        Me.NumericUpDown6.Location = New System.Drawing.Point(140, 116)
        Me.NumericUpDown6.Name = "NumericUpDown6"
        Me.NumericUpDown6.Size = New System.Drawing.Size(74, 20)
        Me.NumericUpDown6.TabIndex = 80
        '
        'btnProcess
        '
        Me.btnProcess.Location = New System.Drawing.Point(12, 485)
        Me.btnProcess.Name = "btnProcess"
        Me.btnProcess.Size = New System.Drawing.Size(120, 26)
        Me.btnProcess.TabIndex = 74
        Me.btnProcess.Text = "Process"
        Me.btnProcess.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(177, 485)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(111, 26)
        Me.btnClose.TabIndex = 75
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'lblStageSolve
        '
        Me.lblStageSolve.AutoSize = True
        Me.lblStageSolve.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblStageSolve.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lblStageSolve.Location = New System.Drawing.Point(66, 16)
        Me.lblStageSolve.Margin = New System.Windows.Forms.Padding(0)
        Me.lblStageSolve.Name = "lblStageSolve"
        Me.lblStageSolve.Padding = New System.Windows.Forms.Padding(5, 3, 5, 3)
        Me.lblStageSolve.Size = New System.Drawing.Size(44, 19)
        Me.lblStageSolve.TabIndex = 76
        Me.lblStageSolve.Tag = "Solve"
        Me.lblStageSolve.Text = "Solve"
        '
        'lblSep1
        '
        Me.lblSep1.AutoSize = True
        Me.lblSep1.ForeColor = System.Drawing.Color.Silver
        Me.lblSep1.Location = New System.Drawing.Point(110, 19)
        Me.lblSep1.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.lblSep1.Name = "lblSep1"
        Me.lblSep1.Size = New System.Drawing.Size(13, 13)
        Me.lblSep1.TabIndex = 77
        Me.lblSep1.Text = ">"
        '
        'lblStageResample
        '
        Me.lblStageResample.AutoSize = True
        Me.lblStageResample.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblStageResample.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lblStageResample.Location = New System.Drawing.Point(123, 16)
        Me.lblStageResample.Margin = New System.Windows.Forms.Padding(0)
        Me.lblStageResample.Name = "lblStageResample"
        Me.lblStageResample.Padding = New System.Windows.Forms.Padding(5, 3, 5, 3)
        Me.lblStageResample.Size = New System.Drawing.Size(64, 19)
        Me.lblStageResample.TabIndex = 78
        Me.lblStageResample.Tag = "Resample"
        Me.lblStageResample.Text = "Resample"
        '
        'lblSep2
        '
        Me.lblSep2.AutoSize = True
        Me.lblSep2.ForeColor = System.Drawing.Color.Silver
        Me.lblSep2.Location = New System.Drawing.Point(187, 19)
        Me.lblSep2.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.lblSep2.Name = "lblSep2"
        Me.lblSep2.Size = New System.Drawing.Size(13, 13)
        Me.lblSep2.TabIndex = 79
        Me.lblSep2.Text = ">"
        '
        'lblStageAlign
        '
        Me.lblStageAlign.AutoSize = True
        Me.lblStageAlign.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblStageAlign.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lblStageAlign.Location = New System.Drawing.Point(200, 16)
        Me.lblStageAlign.Margin = New System.Windows.Forms.Padding(0)
        Me.lblStageAlign.Name = "lblStageAlign"
        Me.lblStageAlign.Padding = New System.Windows.Forms.Padding(5, 3, 5, 3)
        Me.lblStageAlign.Size = New System.Drawing.Size(40, 19)
        Me.lblStageAlign.TabIndex = 80
        Me.lblStageAlign.Tag = "Align"
        Me.lblStageAlign.Text = "Align"
        '
        'lblSep3
        '
        Me.lblSep3.AutoSize = True
        Me.lblSep3.ForeColor = System.Drawing.Color.Silver
        Me.lblSep3.Location = New System.Drawing.Point(240, 19)
        Me.lblSep3.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.lblSep3.Name = "lblSep3"
        Me.lblSep3.Size = New System.Drawing.Size(13, 13)
        Me.lblSep3.TabIndex = 81
        Me.lblSep3.Text = ">"
        '
        'lblStageSubtract
        '
        Me.lblStageSubtract.AutoSize = True
        Me.lblStageSubtract.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblStageSubtract.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lblStageSubtract.Location = New System.Drawing.Point(253, 16)
        Me.lblStageSubtract.Margin = New System.Windows.Forms.Padding(0)
        Me.lblStageSubtract.Name = "lblStageSubtract"
        Me.lblStageSubtract.Padding = New System.Windows.Forms.Padding(5, 3, 5, 3)
        Me.lblStageSubtract.Size = New System.Drawing.Size(57, 19)
        Me.lblStageSubtract.TabIndex = 82
        Me.lblStageSubtract.Tag = "Subtract"
        Me.lblStageSubtract.Text = "Subtract"
        '
        'lblSep4
        '
        Me.lblSep4.AutoSize = True
        Me.lblSep4.ForeColor = System.Drawing.Color.Silver
        Me.lblSep4.Location = New System.Drawing.Point(310, 19)
        Me.lblSep4.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.lblSep4.Name = "lblSep4"
        Me.lblSep4.Size = New System.Drawing.Size(13, 13)
        Me.lblSep4.TabIndex = 83
        Me.lblSep4.Text = ">"
        '
        'lblStageDetect
        '
        Me.lblStageDetect.AutoSize = True
        Me.lblStageDetect.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblStageDetect.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lblStageDetect.Location = New System.Drawing.Point(323, 16)
        Me.lblStageDetect.Margin = New System.Windows.Forms.Padding(0)
        Me.lblStageDetect.Name = "lblStageDetect"
        Me.lblStageDetect.Padding = New System.Windows.Forms.Padding(5, 3, 5, 3)
        Me.lblStageDetect.Size = New System.Drawing.Size(49, 19)
        Me.lblStageDetect.TabIndex = 84
        Me.lblStageDetect.Tag = "Detect"
        Me.lblStageDetect.Text = "Detect"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.RichTextBox1)
        Me.GroupBox3.Location = New System.Drawing.Point(300, 129)
        Me.GroupBox3.Margin = New System.Windows.Forms.Padding(0, 0, 0, 9)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(464, 156)
        Me.GroupBox3.TabIndex = 81
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Progress log"
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.Panel3)
        Me.GroupBox5.Controls.Add(Me.Panel2)
        Me.GroupBox5.Controls.Add(Me.Panel1)
        Me.GroupBox5.Controls.Add(Me.ProgressBar1)
        Me.GroupBox5.Controls.Add(Me.lblStageSolve)
        Me.GroupBox5.Controls.Add(Me.lblStageDetect)
        Me.GroupBox5.Controls.Add(Me.lblSep4)
        Me.GroupBox5.Controls.Add(Me.lblSep1)
        Me.GroupBox5.Controls.Add(Me.lblStageSubtract)
        Me.GroupBox5.Controls.Add(Me.lblStageResample)
        Me.GroupBox5.Controls.Add(Me.lblSep3)
        Me.GroupBox5.Controls.Add(Me.lblSep2)
        Me.GroupBox5.Controls.Add(Me.lblStageAlign)
        Me.GroupBox5.Location = New System.Drawing.Point(300, 9)
        Me.GroupBox5.Margin = New System.Windows.Forms.Padding(0, 0, 0, 9)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(464, 114)
        Me.GroupBox5.TabIndex = 82
        Me.GroupBox5.TabStop = False
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.dgvCandidates)
        Me.GroupBox6.Location = New System.Drawing.Point(300, 290)
        Me.GroupBox6.Margin = New System.Windows.Forms.Padding(0, 0, 0, 9)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(464, 221)
        Me.GroupBox6.TabIndex = 82
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Transient candidates"
        '
        'RichTextBox1
        '
        Me.RichTextBox1.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(248, Byte), Integer), CType(CType(246, Byte), Integer))
        Me.RichTextBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.RichTextBox1.Font = New System.Drawing.Font("Consolas", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RichTextBox1.Location = New System.Drawing.Point(6, 19)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.ReadOnly = True
        Me.RichTextBox1.Size = New System.Drawing.Size(452, 131)
        Me.RichTextBox1.TabIndex = 0
        Me.RichTextBox1.Text = ""
        '
        'dgvCandidates
        '
        Me.dgvCandidates.AllowUserToAddRows = False
        Me.dgvCandidates.AllowUserToDeleteRows = False
        Me.dgvCandidates.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvCandidates.BackgroundColor = System.Drawing.Color.White
        Me.dgvCandidates.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colNum, Me.colRaDec, Me.colX, Me.colY, Me.colSigma, Me.colFwhm, Me.colElong})
        Me.dgvCandidates.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvCandidates.Location = New System.Drawing.Point(3, 16)
        Me.dgvCandidates.Name = "dgvCandidates"
        Me.dgvCandidates.ReadOnly = True
        Me.dgvCandidates.RowHeadersVisible = False
        Me.dgvCandidates.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvCandidates.Size = New System.Drawing.Size(458, 202)
        Me.dgvCandidates.TabIndex = 7
        '
        'colNum
        '
        Me.colNum.FillWeight = 25.0!
        Me.colNum.HeaderText = "#"
        Me.colNum.Name = "colNum"
        Me.colNum.ReadOnly = True
        '
        'colRaDec
        '
        Me.colRaDec.FillWeight = 120.0!
        Me.colRaDec.HeaderText = "RA / Dec"
        Me.colRaDec.Name = "colRaDec"
        Me.colRaDec.ReadOnly = True
        '
        'colX
        '
        Me.colX.FillWeight = 55.0!
        Me.colX.HeaderText = "x"
        Me.colX.Name = "colX"
        Me.colX.ReadOnly = True
        '
        'colY
        '
        Me.colY.FillWeight = 55.0!
        Me.colY.HeaderText = "y"
        Me.colY.Name = "colY"
        Me.colY.ReadOnly = True
        '
        'colSigma
        '
        Me.colSigma.FillWeight = 55.0!
        Me.colSigma.HeaderText = "sigma"
        Me.colSigma.Name = "colSigma"
        Me.colSigma.ReadOnly = True
        '
        'colFwhm
        '
        Me.colFwhm.FillWeight = 55.0!
        Me.colFwhm.HeaderText = "FWHM"
        Me.colFwhm.Name = "colFwhm"
        Me.colFwhm.ReadOnly = True
        '
        'colElong
        '
        Me.colElong.FillWeight = 55.0!
        Me.colElong.HeaderText = "elong"
        Me.colElong.Name = "colElong"
        Me.colElong.ReadOnly = True
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(66, 37)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(329, 6)
        Me.ProgressBar1.TabIndex = 85
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.Panel1.Controls.Add(Me.lblRegValue)
        Me.Panel1.Controls.Add(Me.lblRegCaption)
        Me.Panel1.Location = New System.Drawing.Point(61, 58)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(107, 40)
        Me.Panel1.TabIndex = 86
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Location = New System.Drawing.Point(174, 59)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(107, 40)
        Me.Panel2.TabIndex = 87
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.Panel3.Controls.Add(Me.Label3)
        Me.Panel3.Controls.Add(Me.Label4)
        Me.Panel3.Location = New System.Drawing.Point(286, 58)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(107, 40)
        Me.Panel3.TabIndex = 88
        '
        'lblRegCaption
        '
        Me.lblRegCaption.AutoSize = True
        Me.lblRegCaption.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lblRegCaption.Location = New System.Drawing.Point(5, 2)
        Me.lblRegCaption.Name = "lblRegCaption"
        Me.lblRegCaption.Size = New System.Drawing.Size(63, 13)
        Me.lblRegCaption.TabIndex = 1
        Me.lblRegCaption.Text = "Registration"
        '
        'lblRegValue
        '
        Me.lblRegValue.AutoSize = True
        Me.lblRegValue.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblRegValue.Location = New System.Drawing.Point(4, 18)
        Me.lblRegValue.Name = "lblRegValue"
        Me.lblRegValue.Size = New System.Drawing.Size(16, 21)
        Me.lblRegValue.TabIndex = 2
        Me.lblRegValue.Text = "-"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.Location = New System.Drawing.Point(4, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(16, 21)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "-"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.SystemColors.GrayText
        Me.Label2.Location = New System.Drawing.Point(5, 2)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(41, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Frames"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Label3.Location = New System.Drawing.Point(5, 18)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(16, 21)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "-"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.ForeColor = System.Drawing.SystemColors.GrayText
        Me.Label4.Location = New System.Drawing.Point(6, 2)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(60, 13)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Candidates"
        '
        'DetectTransientsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(773, 518)
        Me.Controls.Add(Me.GroupBox6)
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.btnProcess)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.grpOpenAfter)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "DetectTransientsForm"
        Me.Text = "DetectTransientsForm"
        Me.grpOpenAfter.ResumeLayout(False)
        Me.grpOpenAfter.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.NumericUpDown2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDown3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDown4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDown5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDown6, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        CType(Me.dgvCandidates, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grpOpenAfter As GroupBox
    Friend WithEvents chkOpenDiff As CheckBox
    Friend WithEvents chkOpenSignificance As CheckBox
    Friend WithEvents chkOpenResampRef As CheckBox
    Friend WithEvents chkOpenResampSci As CheckBox
    Friend WithEvents GroupBox4 As GroupBox
    Friend WithEvents ReferenceImage_TB As TextBox
    Friend WithEvents ReferenceImage_Btn As Button
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents ScienceImage_TB As TextBox
    Friend WithEvents ScienceImage_Btn As Button
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents lblGain As Label
    Friend WithEvents NumericUpDown2 As NumericUpDown
    Friend WithEvents NumericUpDown3 As NumericUpDown
    Friend WithEvents lblReadNoise As Label
    Friend WithEvents NumericUpDown4 As NumericUpDown
    Friend WithEvents lblSaturation As Label
    Friend WithEvents NumericUpDown5 As NumericUpDown
    Friend WithEvents lblDetectThresh As Label
    Friend WithEvents lblStarMask As Label
    Friend WithEvents NumericUpDown6 As NumericUpDown
    Friend WithEvents btnProcess As Button
    Friend WithEvents btnClose As Button
    Friend WithEvents lblStageSolve As Label
    Friend WithEvents lblSep1 As Label
    Friend WithEvents lblStageResample As Label
    Friend WithEvents lblSep2 As Label
    Friend WithEvents lblStageAlign As Label
    Friend WithEvents lblSep3 As Label
    Friend WithEvents lblStageSubtract As Label
    Friend WithEvents lblSep4 As Label
    Friend WithEvents lblStageDetect As Label
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents GroupBox5 As GroupBox
    Friend WithEvents GroupBox6 As GroupBox
    Friend WithEvents RichTextBox1 As RichTextBox
    Friend WithEvents dgvCandidates As DataGridView
    Friend WithEvents colNum As DataGridViewTextBoxColumn
    Friend WithEvents colRaDec As DataGridViewTextBoxColumn
    Friend WithEvents colX As DataGridViewTextBoxColumn
    Friend WithEvents colY As DataGridViewTextBoxColumn
    Friend WithEvents colSigma As DataGridViewTextBoxColumn
    Friend WithEvents colFwhm As DataGridViewTextBoxColumn
    Friend WithEvents colElong As DataGridViewTextBoxColumn
    Friend WithEvents ProgressBar1 As ProgressBar
    Friend WithEvents Panel3 As Panel
    Friend WithEvents Panel2 As Panel
    Friend WithEvents Panel1 As Panel
    Friend WithEvents lblRegCaption As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents lblRegValue As Label
End Class
