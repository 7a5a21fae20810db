<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TorvirenPhotometryImportForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TorvirenPhotometryImportForm))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ExportFile_TB = New System.Windows.Forms.TextBox()
        Me.Import_Btn = New System.Windows.Forms.Button()
        Me.LPExportSelector_Btn = New System.Windows.Forms.Button()
        Me.SequencesImported_Lbl = New System.Windows.Forms.Label()
        Me.Skip_RB = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Ask_RB = New System.Windows.Forms.RadioButton()
        Me.Overwrite_RB = New System.Windows.Forms.RadioButton()
        Me.RadioButton4 = New System.Windows.Forms.RadioButton()
        Me.SequencesProcessed_Lbl = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(219, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "TorvirenPhotometry Star Sequences export file:"
        '
        'ExportFile_TB
        '
        Me.ExportFile_TB.Location = New System.Drawing.Point(246, 6)
        Me.ExportFile_TB.Name = "ExportFile_TB"
        Me.ExportFile_TB.ReadOnly = True
        Me.ExportFile_TB.Size = New System.Drawing.Size(264, 20)
        Me.ExportFile_TB.TabIndex = 1
        '
        'Import_Btn
        '
        Me.Import_Btn.Location = New System.Drawing.Point(259, 125)
        Me.Import_Btn.Name = "Import_Btn"
        Me.Import_Btn.Size = New System.Drawing.Size(75, 23)
        Me.Import_Btn.TabIndex = 2
        Me.Import_Btn.Text = "Import"
        Me.Import_Btn.UseVisualStyleBackColor = True
        '
        'LPExportSelector_Btn
        '
        Me.LPExportSelector_Btn.Location = New System.Drawing.Point(516, 4)
        Me.LPExportSelector_Btn.Name = "LPExportSelector_Btn"
        Me.LPExportSelector_Btn.Size = New System.Drawing.Size(42, 23)
        Me.LPExportSelector_Btn.TabIndex = 3
        Me.LPExportSelector_Btn.Text = "..."
        Me.LPExportSelector_Btn.UseVisualStyleBackColor = True
        '
        'SequencesImported_Lbl
        '
        Me.SequencesImported_Lbl.AutoSize = True
        Me.SequencesImported_Lbl.Location = New System.Drawing.Point(256, 79)
        Me.SequencesImported_Lbl.Name = "SequencesImported_Lbl"
        Me.SequencesImported_Lbl.Size = New System.Drawing.Size(116, 13)
        Me.SequencesImported_Lbl.TabIndex = 4
        Me.SequencesImported_Lbl.Text = "Sequences imported: 0"
        '
        'Skip_RB
        '
        Me.Skip_RB.AutoSize = True
        Me.Skip_RB.Location = New System.Drawing.Point(21, 19)
        Me.Skip_RB.Name = "Skip_RB"
        Me.Skip_RB.Size = New System.Drawing.Size(114, 17)
        Me.Skip_RB.TabIndex = 6
        Me.Skip_RB.TabStop = True
        Me.Skip_RB.Text = "Skip LP Sequence"
        Me.Skip_RB.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Ask_RB)
        Me.GroupBox1.Controls.Add(Me.Overwrite_RB)
        Me.GroupBox1.Controls.Add(Me.RadioButton4)
        Me.GroupBox1.Controls.Add(Me.Skip_RB)
        Me.GroupBox1.Location = New System.Drawing.Point(15, 37)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(225, 92)
        Me.GroupBox1.TabIndex = 9
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "If ID Card already exists in Phoranso"
        '
        'Ask_RB
        '
        Me.Ask_RB.AutoSize = True
        Me.Ask_RB.Location = New System.Drawing.Point(20, 65)
        Me.Ask_RB.Name = "Ask_RB"
        Me.Ask_RB.Size = New System.Drawing.Size(46, 17)
        Me.Ask_RB.TabIndex = 9
        Me.Ask_RB.TabStop = True
        Me.Ask_RB.Text = "Ask "
        Me.Ask_RB.UseVisualStyleBackColor = True
        '
        'Overwrite_RB
        '
        Me.Overwrite_RB.AutoSize = True
        Me.Overwrite_RB.Location = New System.Drawing.Point(20, 42)
        Me.Overwrite_RB.Name = "Overwrite_RB"
        Me.Overwrite_RB.Size = New System.Drawing.Size(160, 17)
        Me.Overwrite_RB.TabIndex = 8
        Me.Overwrite_RB.TabStop = True
        Me.Overwrite_RB.Text = "Overwrite with LP Sequence"
        Me.Overwrite_RB.UseVisualStyleBackColor = True
        '
        'RadioButton4
        '
        Me.RadioButton4.AutoSize = True
        Me.RadioButton4.Location = New System.Drawing.Point(21, 42)
        Me.RadioButton4.Name = "RadioButton4"
        Me.RadioButton4.Size = New System.Drawing.Size(160, 17)
        Me.RadioButton4.TabIndex = 7
        Me.RadioButton4.TabStop = True
        Me.RadioButton4.Text = "Overwrite with LP Sequence"
        Me.RadioButton4.UseVisualStyleBackColor = True
        '
        'SequencesProcessed_Lbl
        '
        Me.SequencesProcessed_Lbl.AutoSize = True
        Me.SequencesProcessed_Lbl.Location = New System.Drawing.Point(256, 58)
        Me.SequencesProcessed_Lbl.Name = "SequencesProcessed_Lbl"
        Me.SequencesProcessed_Lbl.Size = New System.Drawing.Size(125, 13)
        Me.SequencesProcessed_Lbl.TabIndex = 10
        Me.SequencesProcessed_Lbl.Text = "Sequences processed: 0"
        '
        'TorvirenPhotometryImportForm
        '
        Me.AcceptButton = Me.Import_Btn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(570, 160)
        Me.Controls.Add(Me.SequencesProcessed_Lbl)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.SequencesImported_Lbl)
        Me.Controls.Add(Me.LPExportSelector_Btn)
        Me.Controls.Add(Me.Import_Btn)
        Me.Controls.Add(Me.ExportFile_TB)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "TorvirenPhotometryImportForm"
        Me.Text = "TorvirenPhotometry Import star sequences"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents ExportFile_TB As TextBox
    Friend WithEvents Import_Btn As Button
    Friend WithEvents LPExportSelector_Btn As Button
    Friend WithEvents SequencesImported_Lbl As Label
    Friend WithEvents Skip_RB As RadioButton
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Ask_RB As RadioButton
    Friend WithEvents Overwrite_RB As RadioButton
    Friend WithEvents RadioButton4 As RadioButton
    Friend WithEvents SequencesProcessed_Lbl As Label
End Class
