<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SplitFitsFilesForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SplitFitsFilesForm))
        Me.Split_SourceFolder_TB = New System.Windows.Forms.TextBox()
        Me.Split_SourceFolder_Btn = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Split_DestinationFolderTR_TB = New System.Windows.Forms.TextBox()
        Me.Split_DestinationFolderTR_Btn = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Split_DestinationFolderTG_TB = New System.Windows.Forms.TextBox()
        Me.Split_DestinationFolderTG_Btn = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Split_DestinationFolderTB_TB = New System.Windows.Forms.TextBox()
        Me.Split_DestinationFolderTB_Btn = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Split_PB = New System.Windows.Forms.ProgressBar()
        Me.Abort_Btn = New System.Windows.Forms.Button()
        Me.Split_Btn = New System.Windows.Forms.Button()
        Me.SplitMinor_PB = New System.Windows.Forms.ProgressBar()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.BayerSpreading_RB = New System.Windows.Forms.RadioButton()
        Me.BilinearDemosaicing_RB = New System.Windows.Forms.RadioButton()
        Me.BayerBinning_RB = New System.Windows.Forms.RadioButton()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Split_SourceFolder_TB
        '
        Me.Split_SourceFolder_TB.Location = New System.Drawing.Point(227, 15)
        Me.Split_SourceFolder_TB.Name = "Split_SourceFolder_TB"
        Me.Split_SourceFolder_TB.Size = New System.Drawing.Size(278, 20)
        Me.Split_SourceFolder_TB.TabIndex = 57
        '
        'Split_SourceFolder_Btn
        '
        Me.Split_SourceFolder_Btn.Location = New System.Drawing.Point(512, 14)
        Me.Split_SourceFolder_Btn.Name = "Split_SourceFolder_Btn"
        Me.Split_SourceFolder_Btn.Size = New System.Drawing.Size(43, 21)
        Me.Split_SourceFolder_Btn.TabIndex = 58
        Me.Split_SourceFolder_Btn.Text = "..."
        Me.Split_SourceFolder_Btn.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(184, 13)
        Me.Label1.TabIndex = 56
        Me.Label1.Text = "Source folder with Color FITS images:"
        '
        'Split_DestinationFolderTR_TB
        '
        Me.Split_DestinationFolderTR_TB.Location = New System.Drawing.Point(227, 42)
        Me.Split_DestinationFolderTR_TB.Name = "Split_DestinationFolderTR_TB"
        Me.Split_DestinationFolderTR_TB.Size = New System.Drawing.Size(278, 20)
        Me.Split_DestinationFolderTR_TB.TabIndex = 60
        '
        'Split_DestinationFolderTR_Btn
        '
        Me.Split_DestinationFolderTR_Btn.Location = New System.Drawing.Point(512, 41)
        Me.Split_DestinationFolderTR_Btn.Name = "Split_DestinationFolderTR_Btn"
        Me.Split_DestinationFolderTR_Btn.Size = New System.Drawing.Size(43, 21)
        Me.Split_DestinationFolderTR_Btn.TabIndex = 61
        Me.Split_DestinationFolderTR_Btn.Text = "..."
        Me.Split_DestinationFolderTR_Btn.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 45)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(187, 13)
        Me.Label2.TabIndex = 59
        Me.Label2.Text = "Destination folder for TR FITS images:"
        '
        'Split_DestinationFolderTG_TB
        '
        Me.Split_DestinationFolderTG_TB.Location = New System.Drawing.Point(227, 69)
        Me.Split_DestinationFolderTG_TB.Name = "Split_DestinationFolderTG_TB"
        Me.Split_DestinationFolderTG_TB.Size = New System.Drawing.Size(278, 20)
        Me.Split_DestinationFolderTG_TB.TabIndex = 63
        '
        'Split_DestinationFolderTG_Btn
        '
        Me.Split_DestinationFolderTG_Btn.Location = New System.Drawing.Point(512, 68)
        Me.Split_DestinationFolderTG_Btn.Name = "Split_DestinationFolderTG_Btn"
        Me.Split_DestinationFolderTG_Btn.Size = New System.Drawing.Size(43, 21)
        Me.Split_DestinationFolderTG_Btn.TabIndex = 64
        Me.Split_DestinationFolderTG_Btn.Text = "..."
        Me.Split_DestinationFolderTG_Btn.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 72)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(187, 13)
        Me.Label3.TabIndex = 62
        Me.Label3.Text = "Destination folder for TG FITS images:"
        '
        'Split_DestinationFolderTB_TB
        '
        Me.Split_DestinationFolderTB_TB.Location = New System.Drawing.Point(227, 97)
        Me.Split_DestinationFolderTB_TB.Name = "Split_DestinationFolderTB_TB"
        Me.Split_DestinationFolderTB_TB.Size = New System.Drawing.Size(278, 20)
        Me.Split_DestinationFolderTB_TB.TabIndex = 66
        '
        'Split_DestinationFolderTB_Btn
        '
        Me.Split_DestinationFolderTB_Btn.Location = New System.Drawing.Point(512, 96)
        Me.Split_DestinationFolderTB_Btn.Name = "Split_DestinationFolderTB_Btn"
        Me.Split_DestinationFolderTB_Btn.Size = New System.Drawing.Size(43, 21)
        Me.Split_DestinationFolderTB_Btn.TabIndex = 67
        Me.Split_DestinationFolderTB_Btn.Text = "..."
        Me.Split_DestinationFolderTB_Btn.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 100)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(186, 13)
        Me.Label4.TabIndex = 65
        Me.Label4.Text = "Destination folder for TB FITS images:"
        '
        'Split_PB
        '
        Me.Split_PB.Location = New System.Drawing.Point(3, 188)
        Me.Split_PB.Name = "Split_PB"
        Me.Split_PB.Size = New System.Drawing.Size(574, 8)
        Me.Split_PB.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.Split_PB.TabIndex = 70
        Me.Split_PB.Visible = False
        '
        'Abort_Btn
        '
        Me.Abort_Btn.Location = New System.Drawing.Point(360, 204)
        Me.Abort_Btn.Name = "Abort_Btn"
        Me.Abort_Btn.Size = New System.Drawing.Size(104, 24)
        Me.Abort_Btn.TabIndex = 69
        Me.Abort_Btn.Text = "Abort"
        Me.Abort_Btn.UseVisualStyleBackColor = True
        '
        'Split_Btn
        '
        Me.Split_Btn.Location = New System.Drawing.Point(108, 204)
        Me.Split_Btn.Name = "Split_Btn"
        Me.Split_Btn.Size = New System.Drawing.Size(104, 24)
        Me.Split_Btn.TabIndex = 68
        Me.Split_Btn.Text = "Split"
        Me.Split_Btn.UseVisualStyleBackColor = True
        '
        'SplitMinor_PB
        '
        Me.SplitMinor_PB.Location = New System.Drawing.Point(5, 176)
        Me.SplitMinor_PB.Name = "SplitMinor_PB"
        Me.SplitMinor_PB.Size = New System.Drawing.Size(574, 8)
        Me.SplitMinor_PB.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.SplitMinor_PB.TabIndex = 71
        Me.SplitMinor_PB.Visible = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.BayerSpreading_RB)
        Me.GroupBox1.Controls.Add(Me.BilinearDemosaicing_RB)
        Me.GroupBox1.Controls.Add(Me.BayerBinning_RB)
        Me.GroupBox1.Location = New System.Drawing.Point(15, 126)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(540, 44)
        Me.GroupBox1.TabIndex = 72
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Bayer channel extractor method"
        '
        'BayerSpreading_RB
        '
        Me.BayerSpreading_RB.AutoSize = True
        Me.BayerSpreading_RB.Location = New System.Drawing.Point(212, 19)
        Me.BayerSpreading_RB.Name = "BayerSpreading_RB"
        Me.BayerSpreading_RB.Size = New System.Drawing.Size(101, 17)
        Me.BayerSpreading_RB.TabIndex = 2
        Me.BayerSpreading_RB.TabStop = True
        Me.BayerSpreading_RB.Text = "Bayer spreading"
        Me.BayerSpreading_RB.UseVisualStyleBackColor = True
        '
        'BilinearDemosaicing_RB
        '
        Me.BilinearDemosaicing_RB.AutoSize = True
        Me.BilinearDemosaicing_RB.Location = New System.Drawing.Point(396, 19)
        Me.BilinearDemosaicing_RB.Name = "BilinearDemosaicing_RB"
        Me.BilinearDemosaicing_RB.Size = New System.Drawing.Size(121, 17)
        Me.BilinearDemosaicing_RB.TabIndex = 1
        Me.BilinearDemosaicing_RB.TabStop = True
        Me.BilinearDemosaicing_RB.Text = "Bilinear demosaicing"
        Me.BilinearDemosaicing_RB.UseVisualStyleBackColor = True
        '
        'BayerBinning_RB
        '
        Me.BayerBinning_RB.AutoSize = True
        Me.BayerBinning_RB.Location = New System.Drawing.Point(29, 19)
        Me.BayerBinning_RB.Name = "BayerBinning_RB"
        Me.BayerBinning_RB.Size = New System.Drawing.Size(89, 17)
        Me.BayerBinning_RB.TabIndex = 0
        Me.BayerBinning_RB.TabStop = True
        Me.BayerBinning_RB.Text = "Bayer binning"
        Me.BayerBinning_RB.UseVisualStyleBackColor = True
        '
        'SplitFitsFilesForm
        '
        Me.AcceptButton = Me.Split_Btn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(584, 233)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.SplitMinor_PB)
        Me.Controls.Add(Me.Split_PB)
        Me.Controls.Add(Me.Abort_Btn)
        Me.Controls.Add(Me.Split_Btn)
        Me.Controls.Add(Me.Split_DestinationFolderTB_TB)
        Me.Controls.Add(Me.Split_DestinationFolderTB_Btn)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Split_DestinationFolderTG_TB)
        Me.Controls.Add(Me.Split_DestinationFolderTG_Btn)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Split_DestinationFolderTR_TB)
        Me.Controls.Add(Me.Split_DestinationFolderTR_Btn)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Split_SourceFolder_TB)
        Me.Controls.Add(Me.Split_SourceFolder_Btn)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SplitFitsFilesForm"
        Me.Text = "Split True Color and Bayer Pattern FITS images in 3 channels"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Split_SourceFolder_TB As System.Windows.Forms.TextBox
    Friend WithEvents Split_SourceFolder_Btn As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Split_DestinationFolderTR_TB As System.Windows.Forms.TextBox
    Friend WithEvents Split_DestinationFolderTR_Btn As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Split_DestinationFolderTG_TB As System.Windows.Forms.TextBox
    Friend WithEvents Split_DestinationFolderTG_Btn As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Split_DestinationFolderTB_TB As System.Windows.Forms.TextBox
    Friend WithEvents Split_DestinationFolderTB_Btn As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Split_PB As System.Windows.Forms.ProgressBar
    Friend WithEvents Abort_Btn As System.Windows.Forms.Button
    Friend WithEvents Split_Btn As System.Windows.Forms.Button
    Friend WithEvents SplitMinor_PB As System.Windows.Forms.ProgressBar
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents BilinearDemosaicing_RB As System.Windows.Forms.RadioButton
    Friend WithEvents BayerBinning_RB As System.Windows.Forms.RadioButton
    Friend WithEvents BayerSpreading_RB As System.Windows.Forms.RadioButton
End Class
