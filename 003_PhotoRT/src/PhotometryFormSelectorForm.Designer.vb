<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PhotometryFormSelectorForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PhotometryFormSelectorForm))
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.OK_Btn = New System.Windows.Forms.Button()
        Me.Cancel_Btn = New System.Windows.Forms.Button()
        Me.SelectAll_Btn = New System.Windows.Forms.Button()
        Me.Sort_Btn = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'ListBox1
        '
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.Location = New System.Drawing.Point(8, 9)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(297, 147)
        Me.ListBox1.TabIndex = 0
        '
        'OK_Btn
        '
        Me.OK_Btn.Location = New System.Drawing.Point(8, 162)
        Me.OK_Btn.Name = "OK_Btn"
        Me.OK_Btn.Size = New System.Drawing.Size(75, 23)
        Me.OK_Btn.TabIndex = 1
        Me.OK_Btn.Text = "OK"
        Me.OK_Btn.UseVisualStyleBackColor = True
        '
        'Cancel_Btn
        '
        Me.Cancel_Btn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Btn.Location = New System.Drawing.Point(232, 162)
        Me.Cancel_Btn.Name = "Cancel_Btn"
        Me.Cancel_Btn.Size = New System.Drawing.Size(75, 23)
        Me.Cancel_Btn.TabIndex = 4
        Me.Cancel_Btn.Text = "Cancel"
        Me.Cancel_Btn.UseVisualStyleBackColor = True
        '
        'SelectAll_Btn
        '
        Me.SelectAll_Btn.Location = New System.Drawing.Point(89, 162)
        Me.SelectAll_Btn.Name = "SelectAll_Btn"
        Me.SelectAll_Btn.Size = New System.Drawing.Size(65, 23)
        Me.SelectAll_Btn.TabIndex = 5
        Me.SelectAll_Btn.Text = "Select all"
        Me.SelectAll_Btn.UseVisualStyleBackColor = True
        '
        'Sort_Btn
        '
        Me.Sort_Btn.Location = New System.Drawing.Point(160, 162)
        Me.Sort_Btn.Name = "Sort_Btn"
        Me.Sort_Btn.Size = New System.Drawing.Size(66, 23)
        Me.Sort_Btn.TabIndex = 6
        Me.Sort_Btn.Text = "Sort"
        Me.Sort_Btn.UseVisualStyleBackColor = True
        '
        'PhotometryFormSelectorForm
        '
        Me.AcceptButton = Me.OK_Btn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Btn
        Me.ClientSize = New System.Drawing.Size(317, 191)
        Me.Controls.Add(Me.Sort_Btn)
        Me.Controls.Add(Me.SelectAll_Btn)
        Me.Controls.Add(Me.Cancel_Btn)
        Me.Controls.Add(Me.OK_Btn)
        Me.Controls.Add(Me.ListBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = DirectCast(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PhotometryFormSelectorForm"
        Me.Text = "LaunchPadSelectorForm"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents OK_Btn As System.Windows.Forms.Button
    Friend WithEvents Cancel_Btn As System.Windows.Forms.Button
    Friend WithEvents SelectAll_Btn As System.Windows.Forms.Button
    Friend WithEvents Sort_Btn As System.Windows.Forms.Button
End Class
