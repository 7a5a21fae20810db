<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class IDCardCloneForm
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(IDCardCloneForm))
        Me.DGV = New System.Windows.Forms.DataGridView()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.SelectNone_Btn = New System.Windows.Forms.Button()
        Me.SelectAll_Btn = New System.Windows.Forms.Button()
        Me.Cancel_Btn = New System.Windows.Forms.Button()
        Me.SaveClonedIDCards_Btn = New System.Windows.Forms.Button()
        Me.Status_TB = New System.Windows.Forms.TextBox()
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'DGV
        '
        Me.DGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV.Location = New System.Drawing.Point(1, 0)
        Me.DGV.Name = "DGV"
        Me.DGV.Size = New System.Drawing.Size(625, 224)
        Me.DGV.TabIndex = 0
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Status_TB)
        Me.Panel1.Controls.Add(Me.SelectNone_Btn)
        Me.Panel1.Controls.Add(Me.SelectAll_Btn)
        Me.Panel1.Controls.Add(Me.Cancel_Btn)
        Me.Panel1.Controls.Add(Me.SaveClonedIDCards_Btn)
        Me.Panel1.Location = New System.Drawing.Point(1, 227)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(625, 83)
        Me.Panel1.TabIndex = 1
        '
        'SelectNone_Btn
        '
        Me.SelectNone_Btn.Location = New System.Drawing.Point(175, 53)
        Me.SelectNone_Btn.Name = "SelectNone_Btn"
        Me.SelectNone_Btn.Size = New System.Drawing.Size(79, 23)
        Me.SelectNone_Btn.TabIndex = 3
        Me.SelectNone_Btn.Text = "Select none"
        Me.SelectNone_Btn.UseVisualStyleBackColor = True
        '
        'SelectAll_Btn
        '
        Me.SelectAll_Btn.Location = New System.Drawing.Point(11, 53)
        Me.SelectAll_Btn.Name = "SelectAll_Btn"
        Me.SelectAll_Btn.Size = New System.Drawing.Size(79, 23)
        Me.SelectAll_Btn.TabIndex = 2
        Me.SelectAll_Btn.Text = "Select all"
        Me.SelectAll_Btn.UseVisualStyleBackColor = True
        '
        'Cancel_Btn
        '
        Me.Cancel_Btn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Btn.Location = New System.Drawing.Point(533, 53)
        Me.Cancel_Btn.Name = "Cancel_Btn"
        Me.Cancel_Btn.Size = New System.Drawing.Size(81, 23)
        Me.Cancel_Btn.TabIndex = 1
        Me.Cancel_Btn.Text = "Close"
        Me.Cancel_Btn.UseVisualStyleBackColor = True
        '
        'SaveClonedIDCards_Btn
        '
        Me.SaveClonedIDCards_Btn.Location = New System.Drawing.Point(339, 53)
        Me.SaveClonedIDCards_Btn.Name = "SaveClonedIDCards_Btn"
        Me.SaveClonedIDCards_Btn.Size = New System.Drawing.Size(109, 23)
        Me.SaveClonedIDCards_Btn.TabIndex = 0
        Me.SaveClonedIDCards_Btn.Text = "Save ID Cards"
        Me.SaveClonedIDCards_Btn.UseVisualStyleBackColor = True
        '
        'Status_TB
        '
        Me.Status_TB.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Status_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Status_TB.Location = New System.Drawing.Point(0, 0)
        Me.Status_TB.Multiline = True
        Me.Status_TB.Name = "Status_TB"
        Me.Status_TB.ReadOnly = True
        Me.Status_TB.Size = New System.Drawing.Size(625, 40)
        Me.Status_TB.TabIndex = 3
        '
        'IDCardCloneForm
        '
        Me.AcceptButton = Me.SaveClonedIDCards_Btn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Btn
        Me.ClientSize = New System.Drawing.Size(629, 311)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.DGV)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "IDCardCloneForm"
        Me.Text = "IDCardCloneForm"
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents DGV As DataGridView
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Cancel_Btn As Button
    Friend WithEvents SaveClonedIDCards_Btn As Button
    Friend WithEvents SelectAll_Btn As Button
    Friend WithEvents SelectNone_Btn As Button
    Public WithEvents Status_TB As TextBox
End Class
