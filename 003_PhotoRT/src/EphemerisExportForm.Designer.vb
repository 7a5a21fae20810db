<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EphemerisExportForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EphemerisExportForm))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ExportFileNameSelector_Btn = New System.Windows.Forms.Button()
        Me.ExportFileName_TB = New System.Windows.Forms.TextBox()
        Me.Delimiter_CB = New System.Windows.Forms.ComboBox()
        Me.Export_Btn = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(7, 44)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(55, 13)
        Me.Label1.TabIndex = 29
        Me.Label1.Text = "File name:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(7, 13)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(50, 13)
        Me.Label2.TabIndex = 32
        Me.Label2.Text = "Delimiter:"
        '
        'ExportFileNameSelector_Btn
        '
        Me.ExportFileNameSelector_Btn.Location = New System.Drawing.Point(403, 40)
        Me.ExportFileNameSelector_Btn.Margin = New System.Windows.Forms.Padding(2)
        Me.ExportFileNameSelector_Btn.Name = "ExportFileNameSelector_Btn"
        Me.ExportFileNameSelector_Btn.Size = New System.Drawing.Size(50, 21)
        Me.ExportFileNameSelector_Btn.TabIndex = 31
        Me.ExportFileNameSelector_Btn.Text = "..."
        Me.ExportFileNameSelector_Btn.UseVisualStyleBackColor = True
        '
        'ExportFileName_TB
        '
        Me.ExportFileName_TB.Location = New System.Drawing.Point(71, 42)
        Me.ExportFileName_TB.Margin = New System.Windows.Forms.Padding(2)
        Me.ExportFileName_TB.Name = "ExportFileName_TB"
        Me.ExportFileName_TB.Size = New System.Drawing.Size(316, 20)
        Me.ExportFileName_TB.TabIndex = 30
        '
        'Delimiter_CB
        '
        Me.Delimiter_CB.FormattingEnabled = True
        Me.Delimiter_CB.Items.AddRange(New Object() {"Comma", "Semicolon", "Space", "Tab"})
        Me.Delimiter_CB.Location = New System.Drawing.Point(71, 9)
        Me.Delimiter_CB.Name = "Delimiter_CB"
        Me.Delimiter_CB.Size = New System.Drawing.Size(80, 21)
        Me.Delimiter_CB.TabIndex = 33
        '
        'Export_Btn
        '
        Me.Export_Btn.Location = New System.Drawing.Point(181, 76)
        Me.Export_Btn.Margin = New System.Windows.Forms.Padding(2)
        Me.Export_Btn.Name = "Export_Btn"
        Me.Export_Btn.Size = New System.Drawing.Size(81, 27)
        Me.Export_Btn.TabIndex = 34
        Me.Export_Btn.Text = "Export"
        Me.Export_Btn.UseVisualStyleBackColor = True
        '
        'EphemerisExportForm
        '
        Me.AcceptButton = Me.Export_Btn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(465, 112)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.ExportFileNameSelector_Btn)
        Me.Controls.Add(Me.ExportFileName_TB)
        Me.Controls.Add(Me.Delimiter_CB)
        Me.Controls.Add(Me.Export_Btn)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "EphemerisExportForm"
        Me.Text = "Ephemeris export"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents ExportFileNameSelector_Btn As Button
    Friend WithEvents ExportFileName_TB As TextBox
    Friend WithEvents Delimiter_CB As ComboBox
    Friend WithEvents Export_Btn As Button
End Class
