<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DetectTransientsForm_Claude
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DetectTransientsForm_Claude))
        Me.scMain = New System.Windows.Forms.SplitContainer()
        Me.flpLeft = New System.Windows.Forms.FlowLayoutPanel()
        Me.lblReference = New System.Windows.Forms.Label()
        Me.pnlReference = New System.Windows.Forms.Panel()
        Me.txtReference = New System.Windows.Forms.TextBox()
        Me.btnBrowseReference = New System.Windows.Forms.Button()
        Me.lblScience = New System.Windows.Forms.Label()
        Me.pnlScience = New System.Windows.Forms.Panel()
        Me.txtScience = New System.Windows.Forms.TextBox()
        Me.btnBrowseScience = New System.Windows.Forms.Button()
        Me.grpOpenAfter = New System.Windows.Forms.GroupBox()
        Me.chkOpenDiff = New System.Windows.Forms.CheckBox()
        Me.chkOpenSignificance = New System.Windows.Forms.CheckBox()
        Me.chkOpenResampRef = New System.Windows.Forms.CheckBox()
        Me.chkOpenResampSci = New System.Windows.Forms.CheckBox()
        Me.btnAdvanced = New System.Windows.Forms.Button()
        Me.pnlAdvanced = New System.Windows.Forms.TableLayoutPanel()
        Me.lblGain = New System.Windows.Forms.Label()
        Me.numGain = New System.Windows.Forms.NumericUpDown()
        Me.lblReadNoise = New System.Windows.Forms.Label()
        Me.numReadNoise = New System.Windows.Forms.NumericUpDown()
        Me.lblSaturation = New System.Windows.Forms.Label()
        Me.numSaturation = New System.Windows.Forms.NumericUpDown()
        Me.lblDetectThresh = New System.Windows.Forms.Label()
        Me.numDetectThresh = New System.Windows.Forms.NumericUpDown()
        Me.lblStarMask = New System.Windows.Forms.Label()
        Me.numStarMask = New System.Windows.Forms.NumericUpDown()
        Me.pnlLeftButtons = New System.Windows.Forms.Panel()
        Me.btnProcess = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.tlpRight = New System.Windows.Forms.TableLayoutPanel()
        Me.flpStages = New System.Windows.Forms.FlowLayoutPanel()
        Me.lblStageSolve = New System.Windows.Forms.Label()
        Me.lblSep1 = New System.Windows.Forms.Label()
        Me.lblStageResample = New System.Windows.Forms.Label()
        Me.lblSep2 = New System.Windows.Forms.Label()
        Me.lblStageAlign = New System.Windows.Forms.Label()
        Me.lblSep3 = New System.Windows.Forms.Label()
        Me.lblStageSubtract = New System.Windows.Forms.Label()
        Me.lblSep4 = New System.Windows.Forms.Label()
        Me.lblStageDetect = New System.Windows.Forms.Label()
        Me.progressBarMain = New System.Windows.Forms.ProgressBar()
        Me.tlpStats = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlStatReg = New System.Windows.Forms.Panel()
        Me.lblRegCaption = New System.Windows.Forms.Label()
        Me.lblRegValue = New System.Windows.Forms.Label()
        Me.pnlStatFrames = New System.Windows.Forms.Panel()
        Me.lblFramesCaption = New System.Windows.Forms.Label()
        Me.lblFramesValue = New System.Windows.Forms.Label()
        Me.pnlStatCand = New System.Windows.Forms.Panel()
        Me.lblCandCaption = New System.Windows.Forms.Label()
        Me.lblCandValue = New System.Windows.Forms.Label()
        Me.lblLogHeader = New System.Windows.Forms.Label()
        Me.rtbLog = New System.Windows.Forms.RichTextBox()
        Me.lblCandHeader = New System.Windows.Forms.Label()
        Me.dgvCandidates = New System.Windows.Forms.DataGridView()
        Me.colNum = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRaDec = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colX = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colY = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSigma = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFwhm = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colElong = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lblRejection = New System.Windows.Forms.Label()
        CType(Me.scMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.scMain.Panel1.SuspendLayout()
        Me.scMain.Panel2.SuspendLayout()
        Me.scMain.SuspendLayout()
        Me.flpLeft.SuspendLayout()
        Me.pnlReference.SuspendLayout()
        Me.pnlScience.SuspendLayout()
        Me.grpOpenAfter.SuspendLayout()
        Me.pnlAdvanced.SuspendLayout()
        CType(Me.numGain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numReadNoise, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numSaturation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numDetectThresh, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numStarMask, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlLeftButtons.SuspendLayout()
        Me.tlpRight.SuspendLayout()
        Me.flpStages.SuspendLayout()
        Me.tlpStats.SuspendLayout()
        Me.pnlStatReg.SuspendLayout()
        Me.pnlStatFrames.SuspendLayout()
        Me.pnlStatCand.SuspendLayout()
        CType(Me.dgvCandidates, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'scMain
        '
        Me.scMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.scMain.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.scMain.Location = New System.Drawing.Point(0, 0)
        Me.scMain.Name = "scMain"
        '
        'scMain.Panel1
        '
        Me.scMain.Panel1.Controls.Add(Me.flpLeft)
        Me.scMain.Panel1.Controls.Add(Me.pnlLeftButtons)
        Me.scMain.Panel1.Padding = New System.Windows.Forms.Padding(10)
        '
        'scMain.Panel2
        '
        Me.scMain.Panel2.Controls.Add(Me.tlpRight)
        Me.scMain.Panel2.Padding = New System.Windows.Forms.Padding(10, 9, 10, 9)
        Me.scMain.Size = New System.Drawing.Size(800, 572)
        Me.scMain.SplitterDistance = 320
        Me.scMain.SplitterWidth = 1
        Me.scMain.TabIndex = 0
        '
        'flpLeft
        '
        Me.flpLeft.AutoScroll = True
        Me.flpLeft.Controls.Add(Me.lblReference)
        Me.flpLeft.Controls.Add(Me.pnlReference)
        Me.flpLeft.Controls.Add(Me.lblScience)
        Me.flpLeft.Controls.Add(Me.pnlScience)
        Me.flpLeft.Controls.Add(Me.grpOpenAfter)
        Me.flpLeft.Controls.Add(Me.btnAdvanced)
        Me.flpLeft.Controls.Add(Me.pnlAdvanced)
        Me.flpLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.flpLeft.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.flpLeft.Location = New System.Drawing.Point(10, 10)
        Me.flpLeft.Name = "flpLeft"
        Me.flpLeft.Size = New System.Drawing.Size(300, 497)
        Me.flpLeft.TabIndex = 0
        Me.flpLeft.WrapContents = False
        '
        'lblReference
        '
        Me.lblReference.AutoSize = True
        Me.lblReference.Location = New System.Drawing.Point(0, 3)
        Me.lblReference.Margin = New System.Windows.Forms.Padding(0, 3, 0, 2)
        Me.lblReference.Name = "lblReference"
        Me.lblReference.Size = New System.Drawing.Size(88, 13)
        Me.lblReference.TabIndex = 0
        Me.lblReference.Text = "Reference image"
        '
        'pnlReference
        '
        Me.pnlReference.Controls.Add(Me.txtReference)
        Me.pnlReference.Controls.Add(Me.btnBrowseReference)
        Me.pnlReference.Location = New System.Drawing.Point(0, 18)
        Me.pnlReference.Margin = New System.Windows.Forms.Padding(0, 0, 0, 7)
        Me.pnlReference.Name = "pnlReference"
        Me.pnlReference.Size = New System.Drawing.Size(247, 26)
        Me.pnlReference.TabIndex = 1
        '
        'txtReference
        '
        Me.txtReference.Location = New System.Drawing.Point(0, 2)
        Me.txtReference.Name = "txtReference"
        Me.txtReference.Size = New System.Drawing.Size(211, 20)
        Me.txtReference.TabIndex = 0
        '
        'btnBrowseReference
        '
        Me.btnBrowseReference.Location = New System.Drawing.Point(216, 1)
        Me.btnBrowseReference.Name = "btnBrowseReference"
        Me.btnBrowseReference.Size = New System.Drawing.Size(29, 22)
        Me.btnBrowseReference.TabIndex = 1
        Me.btnBrowseReference.Text = "..."
        '
        'lblScience
        '
        Me.lblScience.AutoSize = True
        Me.lblScience.Location = New System.Drawing.Point(0, 54)
        Me.lblScience.Margin = New System.Windows.Forms.Padding(0, 3, 0, 2)
        Me.lblScience.Name = "lblScience"
        Me.lblScience.Size = New System.Drawing.Size(130, 13)
        Me.lblScience.TabIndex = 2
        Me.lblScience.Text = "Science image to subtract"
        '
        'pnlScience
        '
        Me.pnlScience.Controls.Add(Me.txtScience)
        Me.pnlScience.Controls.Add(Me.btnBrowseScience)
        Me.pnlScience.Location = New System.Drawing.Point(0, 69)
        Me.pnlScience.Margin = New System.Windows.Forms.Padding(0, 0, 0, 9)
        Me.pnlScience.Name = "pnlScience"
        Me.pnlScience.Size = New System.Drawing.Size(247, 26)
        Me.pnlScience.TabIndex = 3
        '
        'txtScience
        '
        Me.txtScience.Location = New System.Drawing.Point(0, 2)
        Me.txtScience.Name = "txtScience"
        Me.txtScience.Size = New System.Drawing.Size(211, 20)
        Me.txtScience.TabIndex = 0
        '
        'btnBrowseScience
        '
        Me.btnBrowseScience.Location = New System.Drawing.Point(216, 1)
        Me.btnBrowseScience.Name = "btnBrowseScience"
        Me.btnBrowseScience.Size = New System.Drawing.Size(29, 22)
        Me.btnBrowseScience.TabIndex = 1
        Me.btnBrowseScience.Text = "..."
        '
        'grpOpenAfter
        '
        Me.grpOpenAfter.Controls.Add(Me.chkOpenDiff)
        Me.grpOpenAfter.Controls.Add(Me.chkOpenSignificance)
        Me.grpOpenAfter.Controls.Add(Me.chkOpenResampRef)
        Me.grpOpenAfter.Controls.Add(Me.chkOpenResampSci)
        Me.grpOpenAfter.Location = New System.Drawing.Point(0, 104)
        Me.grpOpenAfter.Margin = New System.Windows.Forms.Padding(0, 0, 0, 9)
        Me.grpOpenAfter.Name = "grpOpenAfter"
        Me.grpOpenAfter.Size = New System.Drawing.Size(247, 101)
        Me.grpOpenAfter.TabIndex = 4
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
        'btnAdvanced
        '
        Me.btnAdvanced.FlatAppearance.BorderSize = 0
        Me.btnAdvanced.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAdvanced.Location = New System.Drawing.Point(0, 214)
        Me.btnAdvanced.Margin = New System.Windows.Forms.Padding(0, 0, 0, 3)
        Me.btnAdvanced.Name = "btnAdvanced"
        Me.btnAdvanced.Size = New System.Drawing.Size(247, 23)
        Me.btnAdvanced.TabIndex = 5
        Me.btnAdvanced.Text = "Advanced settings"
        Me.btnAdvanced.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlAdvanced
        '
        Me.pnlAdvanced.ColumnCount = 2
        Me.pnlAdvanced.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.pnlAdvanced.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.pnlAdvanced.Controls.Add(Me.lblGain, 0, 0)
        Me.pnlAdvanced.Controls.Add(Me.numGain, 1, 0)
        Me.pnlAdvanced.Controls.Add(Me.lblReadNoise, 0, 1)
        Me.pnlAdvanced.Controls.Add(Me.numReadNoise, 1, 1)
        Me.pnlAdvanced.Controls.Add(Me.lblSaturation, 0, 2)
        Me.pnlAdvanced.Controls.Add(Me.numSaturation, 1, 2)
        Me.pnlAdvanced.Controls.Add(Me.lblDetectThresh, 0, 3)
        Me.pnlAdvanced.Controls.Add(Me.numDetectThresh, 1, 3)
        Me.pnlAdvanced.Controls.Add(Me.lblStarMask, 0, 4)
        Me.pnlAdvanced.Controls.Add(Me.numStarMask, 1, 4)
        Me.pnlAdvanced.Location = New System.Drawing.Point(3, 243)
        Me.pnlAdvanced.Name = "pnlAdvanced"
        Me.pnlAdvanced.RowCount = 5
        Me.pnlAdvanced.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.pnlAdvanced.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.pnlAdvanced.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.pnlAdvanced.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.pnlAdvanced.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.pnlAdvanced.Size = New System.Drawing.Size(247, 139)
        Me.pnlAdvanced.TabIndex = 6
        Me.pnlAdvanced.Visible = False
        '
        'lblGain
        '
        Me.lblGain.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblGain.AutoSize = True
        Me.lblGain.Location = New System.Drawing.Point(3, 3)
        Me.lblGain.Name = "lblGain"
        Me.lblGain.Size = New System.Drawing.Size(75, 13)
        Me.lblGain.TabIndex = 0
        Me.lblGain.Text = "Gain (e-/ADU)"
        '
        'numGain
        '
        Me.numGain.DecimalPlaces = 3
        Me.numGain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.numGain.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.numGain.Location = New System.Drawing.Point(151, 3)
        Me.numGain.Name = "numGain"
        Me.numGain.Size = New System.Drawing.Size(93, 20)
        Me.numGain.TabIndex = 1
        Me.numGain.Value = New Decimal(New Integer() {78, 0, 0, 131072})
        '
        'lblReadNoise
        '
        Me.lblReadNoise.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblReadNoise.AutoSize = True
        Me.lblReadNoise.Location = New System.Drawing.Point(3, 23)
        Me.lblReadNoise.Name = "lblReadNoise"
        Me.lblReadNoise.Size = New System.Drawing.Size(79, 13)
        Me.lblReadNoise.TabIndex = 2
        Me.lblReadNoise.Text = "Read noise (e-)"
        '
        'numReadNoise
        '
        Me.numReadNoise.DecimalPlaces = 1
        Me.numReadNoise.Dock = System.Windows.Forms.DockStyle.Fill
        Me.numReadNoise.Location = New System.Drawing.Point(151, 23)
        Me.numReadNoise.Name = "numReadNoise"
        Me.numReadNoise.Size = New System.Drawing.Size(93, 20)
        Me.numReadNoise.TabIndex = 3
        Me.numReadNoise.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'lblSaturation
        '
        Me.lblSaturation.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblSaturation.AutoSize = True
        Me.lblSaturation.Location = New System.Drawing.Point(3, 43)
        Me.lblSaturation.Name = "lblSaturation"
        Me.lblSaturation.Size = New System.Drawing.Size(87, 13)
        Me.lblSaturation.TabIndex = 4
        Me.lblSaturation.Text = "Saturation (ADU)"
        '
        'numSaturation
        '
        Me.numSaturation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.numSaturation.Increment = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.numSaturation.Location = New System.Drawing.Point(151, 43)
        Me.numSaturation.Maximum = New Decimal(New Integer() {200000, 0, 0, 0})
        Me.numSaturation.Name = "numSaturation"
        Me.numSaturation.Size = New System.Drawing.Size(93, 20)
        Me.numSaturation.TabIndex = 5
        Me.numSaturation.Value = New Decimal(New Integer() {55000, 0, 0, 0})
        '
        'lblDetectThresh
        '
        Me.lblDetectThresh.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblDetectThresh.AutoSize = True
        Me.lblDetectThresh.Location = New System.Drawing.Point(3, 63)
        Me.lblDetectThresh.Name = "lblDetectThresh"
        Me.lblDetectThresh.Size = New System.Drawing.Size(107, 13)
        Me.lblDetectThresh.TabIndex = 6
        Me.lblDetectThresh.Text = "Detect thresh (sigma)"
        '
        'numDetectThresh
        '
        Me.numDetectThresh.DecimalPlaces = 1
        Me.numDetectThresh.Dock = System.Windows.Forms.DockStyle.Fill
        Me.numDetectThresh.Location = New System.Drawing.Point(151, 63)
        Me.numDetectThresh.Maximum = New Decimal(New Integer() {50, 0, 0, 0})
        Me.numDetectThresh.Name = "numDetectThresh"
        Me.numDetectThresh.Size = New System.Drawing.Size(93, 20)
        Me.numDetectThresh.TabIndex = 7
        Me.numDetectThresh.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'lblStarMask
        '
        Me.lblStarMask.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblStarMask.AutoSize = True
        Me.lblStarMask.Location = New System.Drawing.Point(3, 103)
        Me.lblStarMask.Name = "lblStarMask"
        Me.lblStarMask.Size = New System.Drawing.Size(105, 13)
        Me.lblStarMask.TabIndex = 8
        Me.lblStarMask.Text = "Star-mask radius (px)"
        '
        'numStarMask
        '
        Me.numStarMask.DecimalPlaces = 1
        Me.numStarMask.Dock = System.Windows.Forms.DockStyle.Fill
        Me.numStarMask.Location = New System.Drawing.Point(151, 83)
        Me.numStarMask.Maximum = New Decimal(New Integer() {50, 0, 0, 0})
        Me.numStarMask.Name = "numStarMask"
        Me.numStarMask.Size = New System.Drawing.Size(93, 20)
        Me.numStarMask.TabIndex = 9
        Me.numStarMask.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'pnlLeftButtons
        '
        Me.pnlLeftButtons.Controls.Add(Me.btnProcess)
        Me.pnlLeftButtons.Controls.Add(Me.btnClose)
        Me.pnlLeftButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlLeftButtons.Location = New System.Drawing.Point(10, 507)
        Me.pnlLeftButtons.Name = "pnlLeftButtons"
        Me.pnlLeftButtons.Size = New System.Drawing.Size(300, 55)
        Me.pnlLeftButtons.TabIndex = 1
        '
        'btnProcess
        '
        Me.btnProcess.Location = New System.Drawing.Point(3, 7)
        Me.btnProcess.Name = "btnProcess"
        Me.btnProcess.Size = New System.Drawing.Size(120, 26)
        Me.btnProcess.TabIndex = 0
        Me.btnProcess.Text = "Process"
        Me.btnProcess.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(133, 7)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(111, 26)
        Me.btnClose.TabIndex = 1
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'tlpRight
        '
        Me.tlpRight.ColumnCount = 1
        Me.tlpRight.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 465.0!))
        Me.tlpRight.Controls.Add(Me.flpStages, 0, 0)
        Me.tlpRight.Controls.Add(Me.progressBarMain, 0, 1)
        Me.tlpRight.Controls.Add(Me.tlpStats, 0, 2)
        Me.tlpRight.Controls.Add(Me.lblLogHeader, 0, 3)
        Me.tlpRight.Controls.Add(Me.rtbLog, 0, 4)
        Me.tlpRight.Controls.Add(Me.lblCandHeader, 0, 5)
        Me.tlpRight.Controls.Add(Me.dgvCandidates, 0, 6)
        Me.tlpRight.Controls.Add(Me.lblRejection, 0, 7)
        Me.tlpRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpRight.Location = New System.Drawing.Point(10, 9)
        Me.tlpRight.Name = "tlpRight"
        Me.tlpRight.RowCount = 8
        Me.tlpRight.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpRight.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpRight.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 54.0!))
        Me.tlpRight.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpRight.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 35.0!))
        Me.tlpRight.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpRight.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 65.0!))
        Me.tlpRight.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpRight.Size = New System.Drawing.Size(459, 554)
        Me.tlpRight.TabIndex = 0
        '
        'flpStages
        '
        Me.flpStages.AutoSize = True
        Me.flpStages.Controls.Add(Me.lblStageSolve)
        Me.flpStages.Controls.Add(Me.lblSep1)
        Me.flpStages.Controls.Add(Me.lblStageResample)
        Me.flpStages.Controls.Add(Me.lblSep2)
        Me.flpStages.Controls.Add(Me.lblStageAlign)
        Me.flpStages.Controls.Add(Me.lblSep3)
        Me.flpStages.Controls.Add(Me.lblStageSubtract)
        Me.flpStages.Controls.Add(Me.lblSep4)
        Me.flpStages.Controls.Add(Me.lblStageDetect)
        Me.flpStages.Dock = System.Windows.Forms.DockStyle.Fill
        Me.flpStages.Location = New System.Drawing.Point(3, 3)
        Me.flpStages.Name = "flpStages"
        Me.flpStages.Size = New System.Drawing.Size(459, 19)
        Me.flpStages.TabIndex = 0
        Me.flpStages.WrapContents = False
        '
        'lblStageSolve
        '
        Me.lblStageSolve.AutoSize = True
        Me.lblStageSolve.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblStageSolve.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lblStageSolve.Location = New System.Drawing.Point(0, 0)
        Me.lblStageSolve.Margin = New System.Windows.Forms.Padding(0)
        Me.lblStageSolve.Name = "lblStageSolve"
        Me.lblStageSolve.Padding = New System.Windows.Forms.Padding(5, 3, 5, 3)
        Me.lblStageSolve.Size = New System.Drawing.Size(44, 19)
        Me.lblStageSolve.TabIndex = 0
        Me.lblStageSolve.Tag = "Solve"
        Me.lblStageSolve.Text = "Solve"
        '
        'lblSep1
        '
        Me.lblSep1.AutoSize = True
        Me.lblSep1.ForeColor = System.Drawing.Color.Silver
        Me.lblSep1.Location = New System.Drawing.Point(44, 3)
        Me.lblSep1.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.lblSep1.Name = "lblSep1"
        Me.lblSep1.Size = New System.Drawing.Size(13, 13)
        Me.lblSep1.TabIndex = 1
        Me.lblSep1.Text = ">"
        '
        'lblStageResample
        '
        Me.lblStageResample.AutoSize = True
        Me.lblStageResample.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblStageResample.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lblStageResample.Location = New System.Drawing.Point(57, 0)
        Me.lblStageResample.Margin = New System.Windows.Forms.Padding(0)
        Me.lblStageResample.Name = "lblStageResample"
        Me.lblStageResample.Padding = New System.Windows.Forms.Padding(5, 3, 5, 3)
        Me.lblStageResample.Size = New System.Drawing.Size(64, 19)
        Me.lblStageResample.TabIndex = 2
        Me.lblStageResample.Tag = "Resample"
        Me.lblStageResample.Text = "Resample"
        '
        'lblSep2
        '
        Me.lblSep2.AutoSize = True
        Me.lblSep2.ForeColor = System.Drawing.Color.Silver
        Me.lblSep2.Location = New System.Drawing.Point(121, 3)
        Me.lblSep2.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.lblSep2.Name = "lblSep2"
        Me.lblSep2.Size = New System.Drawing.Size(13, 13)
        Me.lblSep2.TabIndex = 3
        Me.lblSep2.Text = ">"
        '
        'lblStageAlign
        '
        Me.lblStageAlign.AutoSize = True
        Me.lblStageAlign.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblStageAlign.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lblStageAlign.Location = New System.Drawing.Point(134, 0)
        Me.lblStageAlign.Margin = New System.Windows.Forms.Padding(0)
        Me.lblStageAlign.Name = "lblStageAlign"
        Me.lblStageAlign.Padding = New System.Windows.Forms.Padding(5, 3, 5, 3)
        Me.lblStageAlign.Size = New System.Drawing.Size(40, 19)
        Me.lblStageAlign.TabIndex = 4
        Me.lblStageAlign.Tag = "Align"
        Me.lblStageAlign.Text = "Align"
        '
        'lblSep3
        '
        Me.lblSep3.AutoSize = True
        Me.lblSep3.ForeColor = System.Drawing.Color.Silver
        Me.lblSep3.Location = New System.Drawing.Point(174, 3)
        Me.lblSep3.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.lblSep3.Name = "lblSep3"
        Me.lblSep3.Size = New System.Drawing.Size(13, 13)
        Me.lblSep3.TabIndex = 5
        Me.lblSep3.Text = ">"
        '
        'lblStageSubtract
        '
        Me.lblStageSubtract.AutoSize = True
        Me.lblStageSubtract.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblStageSubtract.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lblStageSubtract.Location = New System.Drawing.Point(187, 0)
        Me.lblStageSubtract.Margin = New System.Windows.Forms.Padding(0)
        Me.lblStageSubtract.Name = "lblStageSubtract"
        Me.lblStageSubtract.Padding = New System.Windows.Forms.Padding(5, 3, 5, 3)
        Me.lblStageSubtract.Size = New System.Drawing.Size(57, 19)
        Me.lblStageSubtract.TabIndex = 6
        Me.lblStageSubtract.Tag = "Subtract"
        Me.lblStageSubtract.Text = "Subtract"
        '
        'lblSep4
        '
        Me.lblSep4.AutoSize = True
        Me.lblSep4.ForeColor = System.Drawing.Color.Silver
        Me.lblSep4.Location = New System.Drawing.Point(244, 3)
        Me.lblSep4.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.lblSep4.Name = "lblSep4"
        Me.lblSep4.Size = New System.Drawing.Size(13, 13)
        Me.lblSep4.TabIndex = 7
        Me.lblSep4.Text = ">"
        '
        'lblStageDetect
        '
        Me.lblStageDetect.AutoSize = True
        Me.lblStageDetect.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblStageDetect.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lblStageDetect.Location = New System.Drawing.Point(257, 0)
        Me.lblStageDetect.Margin = New System.Windows.Forms.Padding(0)
        Me.lblStageDetect.Name = "lblStageDetect"
        Me.lblStageDetect.Padding = New System.Windows.Forms.Padding(5, 3, 5, 3)
        Me.lblStageDetect.Size = New System.Drawing.Size(49, 19)
        Me.lblStageDetect.TabIndex = 8
        Me.lblStageDetect.Tag = "Detect"
        Me.lblStageDetect.Text = "Detect"
        '
        'progressBarMain
        '
        Me.progressBarMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.progressBarMain.Location = New System.Drawing.Point(3, 30)
        Me.progressBarMain.Margin = New System.Windows.Forms.Padding(3, 5, 3, 7)
        Me.progressBarMain.Name = "progressBarMain"
        Me.progressBarMain.Size = New System.Drawing.Size(459, 5)
        Me.progressBarMain.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.progressBarMain.TabIndex = 1
        '
        'tlpStats
        '
        Me.tlpStats.ColumnCount = 3
        Me.tlpStats.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33!))
        Me.tlpStats.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33!))
        Me.tlpStats.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.34!))
        Me.tlpStats.Controls.Add(Me.pnlStatReg, 0, 0)
        Me.tlpStats.Controls.Add(Me.pnlStatFrames, 1, 0)
        Me.tlpStats.Controls.Add(Me.pnlStatCand, 2, 0)
        Me.tlpStats.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpStats.Location = New System.Drawing.Point(3, 45)
        Me.tlpStats.Name = "tlpStats"
        Me.tlpStats.RowCount = 1
        Me.tlpStats.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 48.0!))
        Me.tlpStats.Size = New System.Drawing.Size(459, 48)
        Me.tlpStats.TabIndex = 2
        '
        'pnlStatReg
        '
        Me.pnlStatReg.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.pnlStatReg.Controls.Add(Me.lblRegCaption)
        Me.pnlStatReg.Controls.Add(Me.lblRegValue)
        Me.pnlStatReg.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlStatReg.Location = New System.Drawing.Point(3, 3)
        Me.pnlStatReg.Name = "pnlStatReg"
        Me.pnlStatReg.Size = New System.Drawing.Size(146, 42)
        Me.pnlStatReg.TabIndex = 0
        '
        'lblRegCaption
        '
        Me.lblRegCaption.AutoSize = True
        Me.lblRegCaption.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lblRegCaption.Location = New System.Drawing.Point(7, 5)
        Me.lblRegCaption.Name = "lblRegCaption"
        Me.lblRegCaption.Size = New System.Drawing.Size(63, 13)
        Me.lblRegCaption.TabIndex = 0
        Me.lblRegCaption.Text = "Registration"
        '
        'lblRegValue
        '
        Me.lblRegValue.AutoSize = True
        Me.lblRegValue.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblRegValue.Location = New System.Drawing.Point(7, 21)
        Me.lblRegValue.Name = "lblRegValue"
        Me.lblRegValue.Size = New System.Drawing.Size(16, 21)
        Me.lblRegValue.TabIndex = 1
        Me.lblRegValue.Text = "-"
        '
        'pnlStatFrames
        '
        Me.pnlStatFrames.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.pnlStatFrames.Controls.Add(Me.lblFramesCaption)
        Me.pnlStatFrames.Controls.Add(Me.lblFramesValue)
        Me.pnlStatFrames.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlStatFrames.Location = New System.Drawing.Point(155, 3)
        Me.pnlStatFrames.Name = "pnlStatFrames"
        Me.pnlStatFrames.Size = New System.Drawing.Size(146, 42)
        Me.pnlStatFrames.TabIndex = 1
        '
        'lblFramesCaption
        '
        Me.lblFramesCaption.AutoSize = True
        Me.lblFramesCaption.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lblFramesCaption.Location = New System.Drawing.Point(7, 5)
        Me.lblFramesCaption.Name = "lblFramesCaption"
        Me.lblFramesCaption.Size = New System.Drawing.Size(41, 13)
        Me.lblFramesCaption.TabIndex = 0
        Me.lblFramesCaption.Text = "Frames"
        '
        'lblFramesValue
        '
        Me.lblFramesValue.AutoSize = True
        Me.lblFramesValue.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblFramesValue.Location = New System.Drawing.Point(7, 21)
        Me.lblFramesValue.Name = "lblFramesValue"
        Me.lblFramesValue.Size = New System.Drawing.Size(16, 21)
        Me.lblFramesValue.TabIndex = 1
        Me.lblFramesValue.Text = "-"
        '
        'pnlStatCand
        '
        Me.pnlStatCand.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.pnlStatCand.Controls.Add(Me.lblCandCaption)
        Me.pnlStatCand.Controls.Add(Me.lblCandValue)
        Me.pnlStatCand.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlStatCand.Location = New System.Drawing.Point(307, 3)
        Me.pnlStatCand.Name = "pnlStatCand"
        Me.pnlStatCand.Size = New System.Drawing.Size(149, 42)
        Me.pnlStatCand.TabIndex = 2
        '
        'lblCandCaption
        '
        Me.lblCandCaption.AutoSize = True
        Me.lblCandCaption.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lblCandCaption.Location = New System.Drawing.Point(7, 5)
        Me.lblCandCaption.Name = "lblCandCaption"
        Me.lblCandCaption.Size = New System.Drawing.Size(60, 13)
        Me.lblCandCaption.TabIndex = 0
        Me.lblCandCaption.Text = "Candidates"
        '
        'lblCandValue
        '
        Me.lblCandValue.AutoSize = True
        Me.lblCandValue.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblCandValue.Location = New System.Drawing.Point(7, 21)
        Me.lblCandValue.Name = "lblCandValue"
        Me.lblCandValue.Size = New System.Drawing.Size(16, 21)
        Me.lblCandValue.TabIndex = 1
        Me.lblCandValue.Text = "-"
        '
        'lblLogHeader
        '
        Me.lblLogHeader.AutoSize = True
        Me.lblLogHeader.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lblLogHeader.Location = New System.Drawing.Point(3, 99)
        Me.lblLogHeader.Margin = New System.Windows.Forms.Padding(3, 3, 3, 2)
        Me.lblLogHeader.Name = "lblLogHeader"
        Me.lblLogHeader.Size = New System.Drawing.Size(65, 13)
        Me.lblLogHeader.TabIndex = 3
        Me.lblLogHeader.Text = "Progress log"
        '
        'rtbLog
        '
        Me.rtbLog.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(248, Byte), Integer), CType(CType(246, Byte), Integer))
        Me.rtbLog.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.rtbLog.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbLog.Font = New System.Drawing.Font("Consolas", 9.0!)
        Me.rtbLog.Location = New System.Drawing.Point(3, 117)
        Me.rtbLog.Name = "rtbLog"
        Me.rtbLog.ReadOnly = True
        Me.rtbLog.Size = New System.Drawing.Size(459, 134)
        Me.rtbLog.TabIndex = 4
        Me.rtbLog.Text = ""
        Me.rtbLog.WordWrap = False
        '
        'lblCandHeader
        '
        Me.lblCandHeader.AutoSize = True
        Me.lblCandHeader.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lblCandHeader.Location = New System.Drawing.Point(3, 261)
        Me.lblCandHeader.Margin = New System.Windows.Forms.Padding(3, 7, 3, 2)
        Me.lblCandHeader.Name = "lblCandHeader"
        Me.lblCandHeader.Size = New System.Drawing.Size(106, 13)
        Me.lblCandHeader.TabIndex = 5
        Me.lblCandHeader.Text = "Transient candidates"
        '
        'dgvCandidates
        '
        Me.dgvCandidates.AllowUserToAddRows = False
        Me.dgvCandidates.AllowUserToDeleteRows = False
        Me.dgvCandidates.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvCandidates.BackgroundColor = System.Drawing.Color.White
        Me.dgvCandidates.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colNum, Me.colRaDec, Me.colX, Me.colY, Me.colSigma, Me.colFwhm, Me.colElong})
        Me.dgvCandidates.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvCandidates.Location = New System.Drawing.Point(3, 279)
        Me.dgvCandidates.Name = "dgvCandidates"
        Me.dgvCandidates.ReadOnly = True
        Me.dgvCandidates.RowHeadersVisible = False
        Me.dgvCandidates.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvCandidates.Size = New System.Drawing.Size(459, 254)
        Me.dgvCandidates.TabIndex = 6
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
        'lblRejection
        '
        Me.lblRejection.AutoSize = True
        Me.lblRejection.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lblRejection.Location = New System.Drawing.Point(3, 539)
        Me.lblRejection.Margin = New System.Windows.Forms.Padding(3, 3, 3, 2)
        Me.lblRejection.Name = "lblRejection"
        Me.lblRejection.Size = New System.Drawing.Size(0, 13)
        Me.lblRejection.TabIndex = 7
        '
        'DetectTransientsForm_Claude
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 572)
        Me.Controls.Add(Me.scMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(705, 491)
        Me.Name = "DetectTransientsForm_Claude"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Detect transients"
        Me.scMain.Panel1.ResumeLayout(False)
        Me.scMain.Panel2.ResumeLayout(False)
        CType(Me.scMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.scMain.ResumeLayout(False)
        Me.flpLeft.ResumeLayout(False)
        Me.flpLeft.PerformLayout()
        Me.pnlReference.ResumeLayout(False)
        Me.pnlReference.PerformLayout()
        Me.pnlScience.ResumeLayout(False)
        Me.pnlScience.PerformLayout()
        Me.grpOpenAfter.ResumeLayout(False)
        Me.grpOpenAfter.PerformLayout()
        Me.pnlAdvanced.ResumeLayout(False)
        Me.pnlAdvanced.PerformLayout()
        CType(Me.numGain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numReadNoise, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numSaturation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numDetectThresh, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numStarMask, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlLeftButtons.ResumeLayout(False)
        Me.tlpRight.ResumeLayout(False)
        Me.tlpRight.PerformLayout()
        Me.flpStages.ResumeLayout(False)
        Me.flpStages.PerformLayout()
        Me.tlpStats.ResumeLayout(False)
        Me.pnlStatReg.ResumeLayout(False)
        Me.pnlStatReg.PerformLayout()
        Me.pnlStatFrames.ResumeLayout(False)
        Me.pnlStatFrames.PerformLayout()
        Me.pnlStatCand.ResumeLayout(False)
        Me.pnlStatCand.PerformLayout()
        CType(Me.dgvCandidates, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents scMain As System.Windows.Forms.SplitContainer
    Friend WithEvents flpLeft As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents lblReference As System.Windows.Forms.Label
    Friend WithEvents pnlReference As System.Windows.Forms.Panel
    Friend WithEvents txtReference As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowseReference As System.Windows.Forms.Button
    Friend WithEvents lblScience As System.Windows.Forms.Label
    Friend WithEvents pnlScience As System.Windows.Forms.Panel
    Friend WithEvents txtScience As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowseScience As System.Windows.Forms.Button
    Friend WithEvents grpOpenAfter As System.Windows.Forms.GroupBox
    Friend WithEvents chkOpenDiff As System.Windows.Forms.CheckBox
    Friend WithEvents chkOpenSignificance As System.Windows.Forms.CheckBox
    Friend WithEvents chkOpenResampRef As System.Windows.Forms.CheckBox
    Friend WithEvents chkOpenResampSci As System.Windows.Forms.CheckBox
    Friend WithEvents btnAdvanced As System.Windows.Forms.Button
    Friend WithEvents pnlAdvanced As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblGain As System.Windows.Forms.Label
    Friend WithEvents numGain As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblReadNoise As System.Windows.Forms.Label
    Friend WithEvents numReadNoise As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblSaturation As System.Windows.Forms.Label
    Friend WithEvents numSaturation As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblDetectThresh As System.Windows.Forms.Label
    Friend WithEvents numDetectThresh As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblStarMask As System.Windows.Forms.Label
    Friend WithEvents numStarMask As System.Windows.Forms.NumericUpDown
    Friend WithEvents pnlLeftButtons As System.Windows.Forms.Panel
    Friend WithEvents btnProcess As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents tlpRight As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents flpStages As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents lblStageSolve As System.Windows.Forms.Label
    Friend WithEvents lblSep1 As System.Windows.Forms.Label
    Friend WithEvents lblStageResample As System.Windows.Forms.Label
    Friend WithEvents lblSep2 As System.Windows.Forms.Label
    Friend WithEvents lblStageAlign As System.Windows.Forms.Label
    Friend WithEvents lblSep3 As System.Windows.Forms.Label
    Friend WithEvents lblStageSubtract As System.Windows.Forms.Label
    Friend WithEvents lblSep4 As System.Windows.Forms.Label
    Friend WithEvents lblStageDetect As System.Windows.Forms.Label
    Friend WithEvents progressBarMain As System.Windows.Forms.ProgressBar
    Friend WithEvents tlpStats As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pnlStatReg As System.Windows.Forms.Panel
    Friend WithEvents lblRegCaption As System.Windows.Forms.Label
    Friend WithEvents lblRegValue As System.Windows.Forms.Label
    Friend WithEvents pnlStatFrames As System.Windows.Forms.Panel
    Friend WithEvents lblFramesCaption As System.Windows.Forms.Label
    Friend WithEvents lblFramesValue As System.Windows.Forms.Label
    Friend WithEvents pnlStatCand As System.Windows.Forms.Panel
    Friend WithEvents lblCandCaption As System.Windows.Forms.Label
    Friend WithEvents lblCandValue As System.Windows.Forms.Label
    Friend WithEvents lblLogHeader As System.Windows.Forms.Label
    Friend WithEvents rtbLog As System.Windows.Forms.RichTextBox
    Friend WithEvents lblCandHeader As System.Windows.Forms.Label
    Friend WithEvents dgvCandidates As System.Windows.Forms.DataGridView
    Friend WithEvents colNum As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colRaDec As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colX As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colY As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colSigma As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colFwhm As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colElong As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents lblRejection As System.Windows.Forms.Label
End Class
