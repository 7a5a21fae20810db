<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ObsWindowForm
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ObsWindowForm))
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CopyToClipboardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ObsSetPropertiesToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ObsWinPropertiesToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ScrollDown_Btn = New System.Windows.Forms.Button()
        Me.ScrollUp_Btn = New System.Windows.Forms.Button()
        Me.ScrollRight_Btn = New System.Windows.Forms.Button()
        Me.ScrollLeft_Btn = New System.Windows.Forms.Button()
        Me.XAxisTitleLabel = New System.Windows.Forms.Label()
        Me.TitleLabel = New System.Windows.Forms.Label()
        Me.MouseLabel = New System.Windows.Forms.Label()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.FullViewToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ExportToPeransoToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CopyToClipboardToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(170, 26)
        '
        'CopyToClipboardToolStripMenuItem
        '
        Me.CopyToClipboardToolStripMenuItem.Name = "CopyToClipboardToolStripMenuItem"
        Me.CopyToClipboardToolStripMenuItem.Size = New System.Drawing.Size(169, 22)
        Me.CopyToClipboardToolStripMenuItem.Text = "Copy to clipboard"
        '
        'ObsSetPropertiesToolStripButton
        '
        Me.ObsSetPropertiesToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ObsSetPropertiesToolStripButton.Image = CType(resources.GetObject("ObsSetPropertiesToolStripButton.Image"), System.Drawing.Image)
        Me.ObsSetPropertiesToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ObsSetPropertiesToolStripButton.Name = "ObsSetPropertiesToolStripButton"
        Me.ObsSetPropertiesToolStripButton.Size = New System.Drawing.Size(28, 28)
        Me.ObsSetPropertiesToolStripButton.Text = "ToolStripButton8"
        Me.ObsSetPropertiesToolStripButton.ToolTipText = "Light curve properties"
        '
        'ObsWinPropertiesToolStripButton
        '
        Me.ObsWinPropertiesToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ObsWinPropertiesToolStripButton.Image = CType(resources.GetObject("ObsWinPropertiesToolStripButton.Image"), System.Drawing.Image)
        Me.ObsWinPropertiesToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ObsWinPropertiesToolStripButton.Name = "ObsWinPropertiesToolStripButton"
        Me.ObsWinPropertiesToolStripButton.Size = New System.Drawing.Size(28, 28)
        Me.ObsWinPropertiesToolStripButton.Text = "ToolStripButton11"
        Me.ObsWinPropertiesToolStripButton.ToolTipText = "Window properties"
        '
        'ScrollDown_Btn
        '
        Me.ScrollDown_Btn.Image = CType(resources.GetObject("ScrollDown_Btn.Image"), System.Drawing.Image)
        Me.ScrollDown_Btn.Location = New System.Drawing.Point(27, 482)
        Me.ScrollDown_Btn.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ScrollDown_Btn.Name = "ScrollDown_Btn"
        Me.ScrollDown_Btn.Size = New System.Drawing.Size(33, 34)
        Me.ScrollDown_Btn.TabIndex = 18
        Me.ScrollDown_Btn.UseVisualStyleBackColor = True
        Me.ScrollDown_Btn.Visible = False
        '
        'ScrollUp_Btn
        '
        Me.ScrollUp_Btn.Image = CType(resources.GetObject("ScrollUp_Btn.Image"), System.Drawing.Image)
        Me.ScrollUp_Btn.Location = New System.Drawing.Point(27, 54)
        Me.ScrollUp_Btn.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ScrollUp_Btn.Name = "ScrollUp_Btn"
        Me.ScrollUp_Btn.Size = New System.Drawing.Size(33, 34)
        Me.ScrollUp_Btn.TabIndex = 17
        Me.ScrollUp_Btn.UseVisualStyleBackColor = True
        Me.ScrollUp_Btn.Visible = False
        '
        'ScrollRight_Btn
        '
        Me.ScrollRight_Btn.Image = CType(resources.GetObject("ScrollRight_Btn.Image"), System.Drawing.Image)
        Me.ScrollRight_Btn.Location = New System.Drawing.Point(918, 594)
        Me.ScrollRight_Btn.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ScrollRight_Btn.Name = "ScrollRight_Btn"
        Me.ScrollRight_Btn.Size = New System.Drawing.Size(33, 34)
        Me.ScrollRight_Btn.TabIndex = 16
        Me.ScrollRight_Btn.UseVisualStyleBackColor = True
        Me.ScrollRight_Btn.Visible = False
        '
        'ScrollLeft_Btn
        '
        Me.ScrollLeft_Btn.Image = CType(resources.GetObject("ScrollLeft_Btn.Image"), System.Drawing.Image)
        Me.ScrollLeft_Btn.Location = New System.Drawing.Point(66, 599)
        Me.ScrollLeft_Btn.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ScrollLeft_Btn.Name = "ScrollLeft_Btn"
        Me.ScrollLeft_Btn.Size = New System.Drawing.Size(33, 34)
        Me.ScrollLeft_Btn.TabIndex = 15
        Me.ScrollLeft_Btn.UseVisualStyleBackColor = True
        Me.ScrollLeft_Btn.Visible = False
        '
        'XAxisTitleLabel
        '
        Me.XAxisTitleLabel.AutoSize = True
        Me.XAxisTitleLabel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XAxisTitleLabel.ForeColor = System.Drawing.Color.Black
        Me.XAxisTitleLabel.Location = New System.Drawing.Point(317, 612)
        Me.XAxisTitleLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.XAxisTitleLabel.Name = "XAxisTitleLabel"
        Me.XAxisTitleLabel.Size = New System.Drawing.Size(78, 14)
        Me.XAxisTitleLabel.TabIndex = 14
        Me.XAxisTitleLabel.Text = "JD (+2458000)"
        '
        'TitleLabel
        '
        Me.TitleLabel.AutoSize = True
        Me.TitleLabel.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TitleLabel.ForeColor = System.Drawing.Color.Black
        Me.TitleLabel.Location = New System.Drawing.Point(355, -20)
        Me.TitleLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.TitleLabel.Name = "TitleLabel"
        Me.TitleLabel.Size = New System.Drawing.Size(12, 18)
        Me.TitleLabel.TabIndex = 13
        Me.TitleLabel.Text = " "
        Me.TitleLabel.Visible = False
        '
        'MouseLabel
        '
        Me.MouseLabel.AutoSize = True
        Me.MouseLabel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MouseLabel.Location = New System.Drawing.Point(672, 612)
        Me.MouseLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.MouseLabel.Name = "MouseLabel"
        Me.MouseLabel.Size = New System.Drawing.Size(115, 14)
        Me.MouseLabel.TabIndex = 12
        Me.MouseLabel.Text = "[MouseLabel: JD, Mag]"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FullViewToolStripButton, Me.ObsSetPropertiesToolStripButton, Me.ObsWinPropertiesToolStripButton, Me.ExportToPeransoToolStripButton})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Padding = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.ToolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolStrip1.Size = New System.Drawing.Size(1003, 31)
        Me.ToolStrip1.TabIndex = 11
        Me.ToolStrip1.Text = "ToolStrip1"
        Me.ToolStrip1.Visible = False
        '
        'FullViewToolStripButton
        '
        Me.FullViewToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.FullViewToolStripButton.Image = CType(resources.GetObject("FullViewToolStripButton.Image"), System.Drawing.Image)
        Me.FullViewToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.FullViewToolStripButton.Name = "FullViewToolStripButton"
        Me.FullViewToolStripButton.Size = New System.Drawing.Size(28, 28)
        Me.FullViewToolStripButton.Text = "Full view"
        Me.FullViewToolStripButton.ToolTipText = "Full view"
        '
        'ExportToPeransoToolStripButton
        '
        Me.ExportToPeransoToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ExportToPeransoToolStripButton.Image = CType(resources.GetObject("ExportToPeransoToolStripButton.Image"), System.Drawing.Image)
        Me.ExportToPeransoToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ExportToPeransoToolStripButton.Name = "ExportToPeransoToolStripButton"
        Me.ExportToPeransoToolStripButton.Size = New System.Drawing.Size(28, 28)
        Me.ExportToPeransoToolStripButton.Text = "ToolStripButton1"
        Me.ExportToPeransoToolStripButton.ToolTipText = "Export target star lightcurve to Peranso"
        '
        'ObsWindowForm
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(1003, 586)
        Me.Controls.Add(Me.ScrollDown_Btn)
        Me.Controls.Add(Me.ScrollUp_Btn)
        Me.Controls.Add(Me.ScrollRight_Btn)
        Me.Controls.Add(Me.ScrollLeft_Btn)
        Me.Controls.Add(Me.XAxisTitleLabel)
        Me.Controls.Add(Me.TitleLabel)
        Me.Controls.Add(Me.MouseLabel)
        Me.Controls.Add(Me.ToolStrip1)
        Me.ForeColor = System.Drawing.Color.Blue
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "ObsWindowForm"
        Me.Tag = "Lightcurve"
        Me.Text = "ObsWindowForm"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents CopyToClipboardToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ObsSetPropertiesToolStripButton As ToolStripButton
    Friend WithEvents ObsWinPropertiesToolStripButton As ToolStripButton
    Friend WithEvents ScrollDown_Btn As Button
    Friend WithEvents ScrollUp_Btn As Button
    Friend WithEvents ScrollRight_Btn As Button
    Friend WithEvents ScrollLeft_Btn As Button
    Friend WithEvents XAxisTitleLabel As Label
    Friend WithEvents TitleLabel As Label
    Friend WithEvents MouseLabel As Label
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents FullViewToolStripButton As ToolStripButton
    Friend WithEvents ExportToPeransoToolStripButton As ToolStripButton
End Class
