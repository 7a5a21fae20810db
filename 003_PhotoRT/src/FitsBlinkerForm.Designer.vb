<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FitsBlinkerForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FitsBlinkerForm))
        pnlTop = New Panel()
        grpFile1 = New GroupBox()
        txtPath1 = New TextBox()
        btnBrowse1 = New Button()
        grpFile2 = New GroupBox()
        txtPath2 = New TextBox()
        btnBrowse2 = New Button()
        btnLoad = New Button()
        pnlControls = New Panel()
        Settings_GB = New GroupBox()
        FineAlignment_CB = New CheckBox()
        SaveAligned2_CB = New CheckBox()
        SaveAligned_CB = New CheckBox()
        ImagesAligned_CB = New CheckBox()
        grpBlink = New GroupBox()
        btnStart = New Button()
        btnStop = New Button()
        lblIntervalMs = New Label()
        trkInterval = New TrackBar()
        grpContrast = New GroupBox()
        Label1 = New Label()
        lblContrastVal = New Label()
        trkContrast = New TrackBar()
        btnBgToggle = New Button()
        pnlStatus = New Panel()
        lblStatus = New Label()
        lblCoords = New Label()
        lblHint = New Label()
        picDisplay = New PictureBox()
        RemoveHotpixels_CB = New CheckBox()
        pnlTop.SuspendLayout()
        grpFile1.SuspendLayout()
        grpFile2.SuspendLayout()
        pnlControls.SuspendLayout()
        Settings_GB.SuspendLayout()
        grpBlink.SuspendLayout()
        CType(trkInterval, ComponentModel.ISupportInitialize).BeginInit()
        grpContrast.SuspendLayout()
        CType(trkContrast, ComponentModel.ISupportInitialize).BeginInit()
        pnlStatus.SuspendLayout()
        CType(picDisplay, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' pnlTop
        ' 
        pnlTop.Controls.Add(grpFile1)
        pnlTop.Controls.Add(grpFile2)
        pnlTop.Controls.Add(btnLoad)
        pnlTop.Dock = DockStyle.Top
        pnlTop.Location = New Point(0, 0)
        pnlTop.Name = "pnlTop"
        pnlTop.Padding = New Padding(6, 4, 6, 4)
        pnlTop.Size = New Size(1100, 76)
        pnlTop.TabIndex = 3
        ' 
        ' grpFile1
        ' 
        grpFile1.Controls.Add(txtPath1)
        grpFile1.Controls.Add(btnBrowse1)
        grpFile1.Location = New Point(6, 4)
        grpFile1.Name = "grpFile1"
        grpFile1.Size = New Size(380, 56)
        grpFile1.TabIndex = 0
        grpFile1.TabStop = False
        grpFile1.Text = "Reference image"
        ' 
        ' txtPath1
        ' 
        txtPath1.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        txtPath1.Location = New Point(8, 20)
        txtPath1.Name = "txtPath1"
        txtPath1.Size = New Size(290, 23)
        txtPath1.TabIndex = 0
        txtPath1.TextAlign = HorizontalAlignment.Right
        ' 
        ' btnBrowse1
        ' 
        btnBrowse1.Location = New Point(306, 19)
        btnBrowse1.Name = "btnBrowse1"
        btnBrowse1.Size = New Size(60, 25)
        btnBrowse1.TabIndex = 1
        btnBrowse1.Text = "…"
        ' 
        ' grpFile2
        ' 
        grpFile2.Controls.Add(txtPath2)
        grpFile2.Controls.Add(btnBrowse2)
        grpFile2.Location = New Point(396, 4)
        grpFile2.Name = "grpFile2"
        grpFile2.Size = New Size(380, 56)
        grpFile2.TabIndex = 1
        grpFile2.TabStop = False
        grpFile2.Text = "Science image"
        ' 
        ' txtPath2
        ' 
        txtPath2.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        txtPath2.Location = New Point(8, 20)
        txtPath2.Name = "txtPath2"
        txtPath2.Size = New Size(290, 23)
        txtPath2.TabIndex = 0
        txtPath2.TextAlign = HorizontalAlignment.Right
        ' 
        ' btnBrowse2
        ' 
        btnBrowse2.Location = New Point(306, 19)
        btnBrowse2.Name = "btnBrowse2"
        btnBrowse2.Size = New Size(60, 25)
        btnBrowse2.TabIndex = 1
        btnBrowse2.Text = "…"
        ' 
        ' btnLoad
        ' 
        btnLoad.FlatStyle = FlatStyle.System
        btnLoad.Location = New Point(786, 20)
        btnLoad.Name = "btnLoad"
        btnLoad.Size = New Size(100, 36)
        btnLoad.TabIndex = 2
        btnLoad.Text = "Load images"
        ' 
        ' pnlControls
        ' 
        pnlControls.Controls.Add(Settings_GB)
        pnlControls.Controls.Add(grpBlink)
        pnlControls.Controls.Add(grpContrast)
        pnlControls.Dock = DockStyle.Right
        pnlControls.Location = New Point(940, 76)
        pnlControls.Name = "pnlControls"
        pnlControls.Padding = New Padding(6)
        pnlControls.Size = New Size(160, 598)
        pnlControls.TabIndex = 1
        ' 
        ' Settings_GB
        ' 
        Settings_GB.Controls.Add(RemoveHotpixels_CB)
        Settings_GB.Controls.Add(FineAlignment_CB)
        Settings_GB.Controls.Add(SaveAligned2_CB)
        Settings_GB.Controls.Add(ImagesAligned_CB)
        Settings_GB.Location = New Point(6, 6)
        Settings_GB.Name = "Settings_GB"
        Settings_GB.Size = New Size(142, 126)
        Settings_GB.TabIndex = 5
        Settings_GB.TabStop = False
        ' 
        ' FineAlignment_CB
        ' 
        FineAlignment_CB.AutoSize = True
        FineAlignment_CB.Location = New Point(8, 66)
        FineAlignment_CB.Name = "FineAlignment_CB"
        FineAlignment_CB.Size = New Size(105, 19)
        FineAlignment_CB.TabIndex = 6
        FineAlignment_CB.Text = "Fine alignment"
        FineAlignment_CB.UseVisualStyleBackColor = True
        ' 
        ' SaveAligned2_CB
        ' 
        SaveAligned2_CB.AutoSize = True
        SaveAligned2_CB.Location = New Point(8, 41)
        SaveAligned2_CB.Name = "SaveAligned2_CB"
        SaveAligned2_CB.Size = New Size(128, 19)
        SaveAligned2_CB.TabIndex = 5
        SaveAligned2_CB.Text = "Save aligned image"
        SaveAligned2_CB.UseVisualStyleBackColor = True
        ' 
        ' SaveAligned_CB
        ' 
        SaveAligned_CB.AutoSize = True
        SaveAligned_CB.Location = New Point(8, 41)
        SaveAligned_CB.Name = "SaveAligned_CB"
        SaveAligned_CB.Size = New Size(128, 19)
        SaveAligned_CB.TabIndex = 4
        SaveAligned_CB.Text = "Save aligned image"
        SaveAligned_CB.UseVisualStyleBackColor = True
        ' 
        ' ImagesAligned_CB
        ' 
        ImagesAligned_CB.AutoSize = True
        ImagesAligned_CB.Location = New Point(8, 16)
        ImagesAligned_CB.Name = "ImagesAligned_CB"
        ImagesAligned_CB.Size = New Size(128, 19)
        ImagesAligned_CB.TabIndex = 2
        ImagesAligned_CB.Text = "Images pre-aligned"
        ImagesAligned_CB.UseVisualStyleBackColor = True
        ' 
        ' grpBlink
        ' 
        grpBlink.Controls.Add(btnStart)
        grpBlink.Controls.Add(btnStop)
        grpBlink.Controls.Add(lblIntervalMs)
        grpBlink.Controls.Add(trkInterval)
        grpBlink.Location = New Point(6, 149)
        grpBlink.Name = "grpBlink"
        grpBlink.Size = New Size(142, 170)
        grpBlink.TabIndex = 0
        grpBlink.TabStop = False
        grpBlink.Text = "Blink"
        ' 
        ' btnStart
        ' 
        btnStart.BackColor = Color.ForestGreen
        btnStart.FlatStyle = FlatStyle.Flat
        btnStart.ForeColor = Color.White
        btnStart.Location = New Point(8, 20)
        btnStart.Name = "btnStart"
        btnStart.Size = New Size(122, 30)
        btnStart.TabIndex = 0
        btnStart.Text = "▶  Start"
        btnStart.UseVisualStyleBackColor = False
        ' 
        ' btnStop
        ' 
        btnStop.BackColor = Color.Firebrick
        btnStop.Enabled = False
        btnStop.FlatStyle = FlatStyle.Flat
        btnStop.ForeColor = Color.White
        btnStop.Location = New Point(8, 58)
        btnStop.Name = "btnStop"
        btnStop.Size = New Size(122, 30)
        btnStop.TabIndex = 1
        btnStop.Text = "■  Stop"
        btnStop.UseVisualStyleBackColor = False
        ' 
        ' lblIntervalMs
        ' 
        lblIntervalMs.Location = New Point(8, 96)
        lblIntervalMs.Name = "lblIntervalMs"
        lblIntervalMs.Size = New Size(122, 16)
        lblIntervalMs.TabIndex = 2
        lblIntervalMs.Text = "Interval"
        ' 
        ' trkInterval
        ' 
        trkInterval.Location = New Point(4, 114)
        trkInterval.Minimum = 2
        trkInterval.Name = "trkInterval"
        trkInterval.Size = New Size(130, 45)
        trkInterval.TabIndex = 3
        trkInterval.TickFrequency = 2
        trkInterval.Value = 10
        ' 
        ' grpContrast
        ' 
        grpContrast.Controls.Add(Label1)
        grpContrast.Controls.Add(lblContrastVal)
        grpContrast.Controls.Add(trkContrast)
        grpContrast.Controls.Add(btnBgToggle)
        grpContrast.Location = New Point(6, 336)
        grpContrast.Name = "grpContrast"
        grpContrast.Size = New Size(142, 161)
        grpContrast.TabIndex = 1
        grpContrast.TabStop = False
        ' 
        ' Label1
        ' 
        Label1.Location = New Point(6, 93)
        Label1.Name = "Label1"
        Label1.Size = New Size(124, 16)
        Label1.TabIndex = 3
        Label1.Text = "Toggle background"
        ' 
        ' lblContrastVal
        ' 
        lblContrastVal.Location = New Point(8, 16)
        lblContrastVal.Name = "lblContrastVal"
        lblContrastVal.Size = New Size(124, 16)
        lblContrastVal.TabIndex = 0
        lblContrastVal.Text = "Contrast"
        ' 
        ' trkContrast
        ' 
        trkContrast.LargeChange = 10
        trkContrast.Location = New Point(4, 35)
        trkContrast.Maximum = 100
        trkContrast.Minimum = 1
        trkContrast.Name = "trkContrast"
        trkContrast.Size = New Size(130, 45)
        trkContrast.TabIndex = 1
        trkContrast.TickFrequency = 10
        trkContrast.Value = 15
        ' 
        ' btnBgToggle
        ' 
        btnBgToggle.BackColor = Color.FromArgb(CByte(45), CByte(45), CByte(48))
        btnBgToggle.FlatAppearance.BorderColor = Color.Gray
        btnBgToggle.FlatStyle = FlatStyle.Flat
        btnBgToggle.Location = New Point(11, 121)
        btnBgToggle.Name = "btnBgToggle"
        btnBgToggle.Size = New Size(32, 26)
        btnBgToggle.TabIndex = 2
        btnBgToggle.UseVisualStyleBackColor = False
        ' 
        ' pnlStatus
        ' 
        pnlStatus.BackColor = SystemColors.ControlDark
        pnlStatus.Controls.Add(lblStatus)
        pnlStatus.Controls.Add(lblCoords)
        pnlStatus.Controls.Add(lblHint)
        pnlStatus.Dock = DockStyle.Bottom
        pnlStatus.Location = New Point(0, 674)
        pnlStatus.Name = "pnlStatus"
        pnlStatus.Size = New Size(1100, 26)
        pnlStatus.TabIndex = 2
        ' 
        ' lblStatus
        ' 
        lblStatus.ForeColor = Color.White
        lblStatus.Location = New Point(6, 4)
        lblStatus.Name = "lblStatus"
        lblStatus.Size = New Size(350, 18)
        lblStatus.TabIndex = 0
        lblStatus.Text = "Ready. Load two FITS files to begin."
        ' 
        ' lblCoords
        ' 
        lblCoords.ForeColor = Color.White
        lblCoords.Location = New Point(362, 4)
        lblCoords.Name = "lblCoords"
        lblCoords.Size = New Size(140, 18)
        lblCoords.TabIndex = 1
        ' 
        ' lblHint
        ' 
        lblHint.AutoSize = True
        lblHint.ForeColor = Color.LightGray
        lblHint.Location = New Point(510, 4)
        lblHint.Name = "lblHint"
        lblHint.Size = New Size(265, 15)
        lblHint.TabIndex = 2
        lblHint.Text = "Space = start/stop  |  Scroll = zoom  |  Drag = pan"
        ' 
        ' picDisplay
        ' 
        picDisplay.BackColor = Color.Black
        picDisplay.Dock = DockStyle.Fill
        picDisplay.Location = New Point(0, 76)
        picDisplay.Name = "picDisplay"
        picDisplay.Size = New Size(940, 598)
        picDisplay.TabIndex = 0
        picDisplay.TabStop = False
        ' 
        ' RemoveHotpixels_CB
        ' 
        RemoveHotpixels_CB.AutoSize = True
        RemoveHotpixels_CB.Location = New Point(8, 91)
        RemoveHotpixels_CB.Name = "RemoveHotpixels_CB"
        RemoveHotpixels_CB.Size = New Size(122, 19)
        RemoveHotpixels_CB.TabIndex = 7
        RemoveHotpixels_CB.Text = "Remove hot pixels"
        RemoveHotpixels_CB.UseVisualStyleBackColor = True
        ' 
        ' FitsBlinkerForm
        ' 
        AcceptButton = btnStart
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(1100, 700)
        Controls.Add(picDisplay)
        Controls.Add(pnlControls)
        Controls.Add(pnlStatus)
        Controls.Add(pnlTop)
        Font = New System.Drawing.Font("Segoe UI", 9F)
        Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        MaximizeBox = False
        MinimizeBox = False
        MinimumSize = New Size(800, 500)
        Name = "FitsBlinkerForm"
        Text = "FITS Image Blinker"
        pnlTop.ResumeLayout(False)
        grpFile1.ResumeLayout(False)
        grpFile1.PerformLayout()
        grpFile2.ResumeLayout(False)
        grpFile2.PerformLayout()
        pnlControls.ResumeLayout(False)
        Settings_GB.ResumeLayout(False)
        Settings_GB.PerformLayout()
        grpBlink.ResumeLayout(False)
        grpBlink.PerformLayout()
        CType(trkInterval, ComponentModel.ISupportInitialize).EndInit()
        grpContrast.ResumeLayout(False)
        grpContrast.PerformLayout()
        CType(trkContrast, ComponentModel.ISupportInitialize).EndInit()
        pnlStatus.ResumeLayout(False)
        pnlStatus.PerformLayout()
        CType(picDisplay, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
    End Sub
    Friend WithEvents pnlTop As Panel
    Friend WithEvents grpFile1 As GroupBox
    Friend WithEvents txtPath1 As TextBox
    Friend WithEvents btnBrowse1 As Button
    Friend WithEvents grpFile2 As GroupBox
    Friend WithEvents txtPath2 As TextBox
    Friend WithEvents btnBrowse2 As Button
    Friend WithEvents btnLoad As Button
    Friend WithEvents pnlControls As Panel
    Friend WithEvents grpBlink As GroupBox
    Friend WithEvents btnStart As Button
    Friend WithEvents btnStop As Button
    Friend WithEvents lblIntervalMs As Label
    Friend WithEvents trkInterval As TrackBar
    Friend WithEvents grpContrast As GroupBox
    Friend WithEvents lblContrastVal As Label
    Friend WithEvents trkContrast As TrackBar
    Friend WithEvents btnBgToggle As Button
    Friend WithEvents pnlStatus As Panel
    Friend WithEvents lblStatus As Label
    Friend WithEvents lblCoords As Label
    Friend WithEvents lblHint As Label
    Friend WithEvents picDisplay As PictureBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Settings_GB As GroupBox
    Friend WithEvents SaveAligned_CB As CheckBox
    Friend WithEvents ImagesAligned_CB As CheckBox
    Friend WithEvents FineAlignment_CB As CheckBox
    Friend WithEvents SaveAligned2_CB As CheckBox
    Friend WithEvents RemoveHotpixels_CB As CheckBox
End Class
