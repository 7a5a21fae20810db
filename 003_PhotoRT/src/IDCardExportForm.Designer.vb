<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class IDCardExportForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(IDCardExportForm))
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.Export_Btn = New System.Windows.Forms.Button()
        Me.SelectAll_Btn = New System.Windows.Forms.Button()
        Me.SelectNone_Btn = New System.Windows.Forms.Button()
        Me.NbrExportedIDCards_Lbl = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'ListBox1
        '
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.HorizontalScrollbar = True
        Me.ListBox1.Location = New System.Drawing.Point(-1, 0)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.ListBox1.Size = New System.Drawing.Size(281, 290)
        Me.ListBox1.Sorted = True
        Me.ListBox1.TabIndex = 0
        '
        'Export_Btn
        '
        Me.Export_Btn.Location = New System.Drawing.Point(193, 315)
        Me.Export_Btn.Name = "Export_Btn"
        Me.Export_Btn.Size = New System.Drawing.Size(75, 23)
        Me.Export_Btn.TabIndex = 1
        Me.Export_Btn.Text = "Export..."
        Me.Export_Btn.UseVisualStyleBackColor = True
        '
        'SelectAll_Btn
        '
        Me.SelectAll_Btn.Location = New System.Drawing.Point(11, 315)
        Me.SelectAll_Btn.Name = "SelectAll_Btn"
        Me.SelectAll_Btn.Size = New System.Drawing.Size(75, 23)
        Me.SelectAll_Btn.TabIndex = 2
        Me.SelectAll_Btn.Text = "Select all"
        Me.SelectAll_Btn.UseVisualStyleBackColor = True
        '
        'SelectNone_Btn
        '
        Me.SelectNone_Btn.Location = New System.Drawing.Point(102, 315)
        Me.SelectNone_Btn.Name = "SelectNone_Btn"
        Me.SelectNone_Btn.Size = New System.Drawing.Size(75, 23)
        Me.SelectNone_Btn.TabIndex = 3
        Me.SelectNone_Btn.Text = "Select none"
        Me.SelectNone_Btn.UseVisualStyleBackColor = True
        '
        'NbrExportedIDCards_Lbl
        '
        Me.NbrExportedIDCards_Lbl.AutoSize = True
        Me.NbrExportedIDCards_Lbl.Location = New System.Drawing.Point(12, 296)
        Me.NbrExportedIDCards_Lbl.Name = "NbrExportedIDCards_Lbl"
        Me.NbrExportedIDCards_Lbl.Size = New System.Drawing.Size(104, 13)
        Me.NbrExportedIDCards_Lbl.TabIndex = 4
        Me.NbrExportedIDCards_Lbl.Text = "ID Cards exported: 0"
        '
        'IDCardExportForm
        '
        Me.AcceptButton = Me.Export_Btn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(281, 343)
        Me.Controls.Add(Me.NbrExportedIDCards_Lbl)
        Me.Controls.Add(Me.SelectNone_Btn)
        Me.Controls.Add(Me.SelectAll_Btn)
        Me.Controls.Add(Me.Export_Btn)
        Me.Controls.Add(Me.ListBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "IDCardExportForm"
        Me.Text = "IDCardImpExpForm"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ListBox1 As ListBox
    Friend WithEvents Export_Btn As Button
    Friend WithEvents SelectAll_Btn As Button
    Friend WithEvents SelectNone_Btn As Button
    Friend WithEvents NbrExportedIDCards_Lbl As Label
End Class
