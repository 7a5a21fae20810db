<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
<Global.System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726")>
Partial Class IDCardImportForm
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(IDCardImportForm))
        Me.IDCardsImported_Lbl = New System.Windows.Forms.Label()
        Me.ImportFolder_Btn = New System.Windows.Forms.Button()
        Me.Import_Btn = New System.Windows.Forms.Button()
        Me.ImportFolder_TB = New System.Windows.Forms.TextBox()
        Me.ImportFolder_Lbl = New System.Windows.Forms.Label()
        Me.Skip_RB = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Ask_RB = New System.Windows.Forms.RadioButton()
        Me.Overwrite_RB = New System.Windows.Forms.RadioButton()
        Me.RadioButton4 = New System.Windows.Forms.RadioButton()
        Me.IDCardsProcessed_Lbl = New System.Windows.Forms.Label()
        Me.Import_PB = New System.Windows.Forms.ProgressBar()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'IDCardsImported_Lbl
        '
        Me.IDCardsImported_Lbl.AutoSize = True
        Me.IDCardsImported_Lbl.Location = New System.Drawing.Point(256, 79)
        Me.IDCardsImported_Lbl.Name = "IDCardsImported_Lbl"
        Me.IDCardsImported_Lbl.Size = New System.Drawing.Size(103, 13)
        Me.IDCardsImported_Lbl.TabIndex = 15
        Me.IDCardsImported_Lbl.Text = "ID Cards imported: 0"
        '
        'ImportFolder_Btn
        '
        Me.ImportFolder_Btn.Location = New System.Drawing.Point(355, 4)
        Me.ImportFolder_Btn.Name = "ImportFolder_Btn"
        Me.ImportFolder_Btn.Size = New System.Drawing.Size(42, 23)
        Me.ImportFolder_Btn.TabIndex = 14
        Me.ImportFolder_Btn.Text = "..."
        Me.ImportFolder_Btn.UseVisualStyleBackColor = True
        '
        'Import_Btn
        '
        Me.Import_Btn.Location = New System.Drawing.Point(165, 173)
        Me.Import_Btn.Name = "Import_Btn"
        Me.Import_Btn.Size = New System.Drawing.Size(75, 23)
        Me.Import_Btn.TabIndex = 13
        Me.Import_Btn.Text = "Import"
        Me.Import_Btn.UseVisualStyleBackColor = True
        '
        'ImportFolder_TB
        '
        Me.ImportFolder_TB.Location = New System.Drawing.Point(85, 6)
        Me.ImportFolder_TB.Name = "ImportFolder_TB"
        Me.ImportFolder_TB.ReadOnly = True
        Me.ImportFolder_TB.Size = New System.Drawing.Size(264, 20)
        Me.ImportFolder_TB.TabIndex = 12
        '
        'ImportFolder_Lbl
        '
        Me.ImportFolder_Lbl.AutoSize = True
        Me.ImportFolder_Lbl.Location = New System.Drawing.Point(12, 9)
        Me.ImportFolder_Lbl.Name = "ImportFolder_Lbl"
        Me.ImportFolder_Lbl.Size = New System.Drawing.Size(68, 13)
        Me.ImportFolder_Lbl.TabIndex = 11
        Me.ImportFolder_Lbl.Text = "Import folder:"
        '
        'Skip_RB
        '
        Me.Skip_RB.AutoSize = True
        Me.Skip_RB.Location = New System.Drawing.Point(21, 19)
        Me.Skip_RB.Name = "Skip_RB"
        Me.Skip_RB.Size = New System.Drawing.Size(77, 17)
        Me.Skip_RB.TabIndex = 6
        Me.Skip_RB.TabStop = True
        Me.Skip_RB.Text = "Skip import"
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
        Me.GroupBox1.Size = New System.Drawing.Size(225, 115)
        Me.GroupBox1.TabIndex = 16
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
        Me.Overwrite_RB.Size = New System.Drawing.Size(171, 17)
        Me.Overwrite_RB.TabIndex = 8
        Me.Overwrite_RB.TabStop = True
        Me.Overwrite_RB.Text = "Overwrite with imported IDCard"
        Me.Overwrite_RB.UseVisualStyleBackColor = True
        '
        'RadioButton4
        '
        Me.RadioButton4.AutoSize = True
        Me.RadioButton4.Location = New System.Drawing.Point(20, 88)
        Me.RadioButton4.Name = "RadioButton4"
        Me.RadioButton4.Size = New System.Drawing.Size(160, 17)
        Me.RadioButton4.TabIndex = 7
        Me.RadioButton4.TabStop = True
        Me.RadioButton4.Text = "Overwrite with LP Sequence"
        Me.RadioButton4.UseVisualStyleBackColor = True
        '
        'IDCardsProcessed_Lbl
        '
        Me.IDCardsProcessed_Lbl.AutoSize = True
        Me.IDCardsProcessed_Lbl.Location = New System.Drawing.Point(256, 58)
        Me.IDCardsProcessed_Lbl.Name = "IDCardsProcessed_Lbl"
        Me.IDCardsProcessed_Lbl.Size = New System.Drawing.Size(112, 13)
        Me.IDCardsProcessed_Lbl.TabIndex = 17
        Me.IDCardsProcessed_Lbl.Text = "ID Cards processed: 0"
        '
        'Import_PB
        '
        Me.Import_PB.Location = New System.Drawing.Point(15, 158)
        Me.Import_PB.Name = "Import_PB"
        Me.Import_PB.Size = New System.Drawing.Size(377, 8)
        Me.Import_PB.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.Import_PB.TabIndex = 18
        Me.Import_PB.Visible = False
        '
        'IDCardImportForm
        '
        Me.AcceptButton = Me.Import_Btn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(407, 203)
        Me.Controls.Add(Me.Import_PB)
        Me.Controls.Add(Me.IDCardsImported_Lbl)
        Me.Controls.Add(Me.ImportFolder_Btn)
        Me.Controls.Add(Me.Import_Btn)
        Me.Controls.Add(Me.ImportFolder_TB)
        Me.Controls.Add(Me.ImportFolder_Lbl)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.IDCardsProcessed_Lbl)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "IDCardImportForm"
        Me.Text = "Import ID Cards"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents IDCardsImported_Lbl As Windows.Forms.Label
    Friend WithEvents ImportFolder_Btn As Windows.Forms.Button
    Friend WithEvents Import_Btn As Windows.Forms.Button
    Friend WithEvents ImportFolder_TB As Windows.Forms.TextBox
    Friend WithEvents ImportFolder_Lbl As Windows.Forms.Label
    Friend WithEvents Skip_RB As Windows.Forms.RadioButton
    Friend WithEvents GroupBox1 As Windows.Forms.GroupBox
    Friend WithEvents Ask_RB As Windows.Forms.RadioButton
    Friend WithEvents Overwrite_RB As Windows.Forms.RadioButton
    Friend WithEvents RadioButton4 As Windows.Forms.RadioButton
    Friend WithEvents IDCardsProcessed_Lbl As Windows.Forms.Label
    Friend WithEvents Import_PB As System.Windows.Forms.ProgressBar
End Class
