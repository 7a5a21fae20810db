<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HeaderEditorForm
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(HeaderEditorForm))
    Me.GroupBox1 = New System.Windows.Forms.GroupBox()
    Me.SelectedFiles_LB = New System.Windows.Forms.ListBox()
    Me.GroupBox2 = New System.Windows.Forms.GroupBox()
    Me.KeywordIsText_Lbl = New System.Windows.Forms.Label()
    Me.KeywordComment_Lbl = New System.Windows.Forms.Label()
    Me.Panel5 = New System.Windows.Forms.Panel()
    Me.KeywordIsText5_CB = New System.Windows.Forms.CheckBox()
    Me.KeywordComment5_TB = New System.Windows.Forms.TextBox()
    Me.Delete5_CB = New System.Windows.Forms.RadioButton()
    Me.Keyword5_TB = New System.Windows.Forms.TextBox()
    Me.Update5_CB = New System.Windows.Forms.RadioButton()
    Me.KeywordValue5_TB = New System.Windows.Forms.TextBox()
    Me.Label4 = New System.Windows.Forms.Label()
    Me.Panel4 = New System.Windows.Forms.Panel()
    Me.KeywordIsText4_CB = New System.Windows.Forms.CheckBox()
    Me.KeywordComment4_TB = New System.Windows.Forms.TextBox()
    Me.Delete4_CB = New System.Windows.Forms.RadioButton()
    Me.Keyword4_TB = New System.Windows.Forms.TextBox()
    Me.Update4_CB = New System.Windows.Forms.RadioButton()
    Me.KeywordValue4_TB = New System.Windows.Forms.TextBox()
    Me.Label3 = New System.Windows.Forms.Label()
    Me.Panel3 = New System.Windows.Forms.Panel()
    Me.KeywordIsText3_CB = New System.Windows.Forms.CheckBox()
    Me.KeywordComment3_TB = New System.Windows.Forms.TextBox()
    Me.Delete3_CB = New System.Windows.Forms.RadioButton()
    Me.Keyword3_TB = New System.Windows.Forms.TextBox()
    Me.Update3_CB = New System.Windows.Forms.RadioButton()
    Me.KeywordValue3_TB = New System.Windows.Forms.TextBox()
    Me.Label2 = New System.Windows.Forms.Label()
    Me.Panel2 = New System.Windows.Forms.Panel()
    Me.KeywordIsText2_CB = New System.Windows.Forms.CheckBox()
    Me.KeywordComment2_TB = New System.Windows.Forms.TextBox()
    Me.Delete2_CB = New System.Windows.Forms.RadioButton()
    Me.Keyword2_TB = New System.Windows.Forms.TextBox()
    Me.Update2_CB = New System.Windows.Forms.RadioButton()
    Me.KeywordValue2_TB = New System.Windows.Forms.TextBox()
    Me.Label1 = New System.Windows.Forms.Label()
    Me.Panel1 = New System.Windows.Forms.Panel()
    Me.KeywordIsText1_CB = New System.Windows.Forms.CheckBox()
    Me.KeywordComment1_TB = New System.Windows.Forms.TextBox()
    Me.Delete1_CB = New System.Windows.Forms.RadioButton()
    Me.Keyword1_TB = New System.Windows.Forms.TextBox()
    Me.Update1_CB = New System.Windows.Forms.RadioButton()
    Me.KeywordValue1_TB = New System.Windows.Forms.TextBox()
    Me.AddFiles_Btn = New System.Windows.Forms.Button()
    Me.RemoveImage_Btn = New System.Windows.Forms.Button()
    Me.UpdateHeader_Btn = New System.Windows.Forms.Button()
    Me.ClearList_Btn = New System.Windows.Forms.Button()
    Me.GroupBox1.SuspendLayout()
    Me.GroupBox2.SuspendLayout()
    Me.Panel5.SuspendLayout()
    Me.Panel4.SuspendLayout()
    Me.Panel3.SuspendLayout()
    Me.Panel2.SuspendLayout()
    Me.Panel1.SuspendLayout()
    Me.SuspendLayout()
    '
    'GroupBox1
    '
    Me.GroupBox1.Controls.Add(Me.SelectedFiles_LB)
    Me.GroupBox1.Location = New System.Drawing.Point(10, 9)
    Me.GroupBox1.Name = "GroupBox1"
    Me.GroupBox1.Size = New System.Drawing.Size(537, 136)
    Me.GroupBox1.TabIndex = 0
    Me.GroupBox1.TabStop = False
    Me.GroupBox1.Text = "Selected files"
    '
    'SelectedFiles_LB
    '
    Me.SelectedFiles_LB.FormattingEnabled = True
    Me.SelectedFiles_LB.HorizontalScrollbar = True
    Me.SelectedFiles_LB.Location = New System.Drawing.Point(10, 20)
    Me.SelectedFiles_LB.Name = "SelectedFiles_LB"
    Me.SelectedFiles_LB.RightToLeft = System.Windows.Forms.RightToLeft.Yes
    Me.SelectedFiles_LB.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
    Me.SelectedFiles_LB.Size = New System.Drawing.Size(514, 108)
    Me.SelectedFiles_LB.TabIndex = 3
    '
    'GroupBox2
    '
    Me.GroupBox2.Controls.Add(Me.KeywordIsText_Lbl)
    Me.GroupBox2.Controls.Add(Me.KeywordComment_Lbl)
    Me.GroupBox2.Controls.Add(Me.Panel5)
    Me.GroupBox2.Controls.Add(Me.Label4)
    Me.GroupBox2.Controls.Add(Me.Panel4)
    Me.GroupBox2.Controls.Add(Me.Label3)
    Me.GroupBox2.Controls.Add(Me.Panel3)
    Me.GroupBox2.Controls.Add(Me.Label2)
    Me.GroupBox2.Controls.Add(Me.Panel2)
    Me.GroupBox2.Controls.Add(Me.Label1)
    Me.GroupBox2.Controls.Add(Me.Panel1)
    Me.GroupBox2.Location = New System.Drawing.Point(10, 150)
    Me.GroupBox2.Name = "GroupBox2"
    Me.GroupBox2.Size = New System.Drawing.Size(538, 199)
    Me.GroupBox2.TabIndex = 1
    Me.GroupBox2.TabStop = False
    Me.GroupBox2.Text = "Editor"
    '
    'KeywordIsText_Lbl
    '
    Me.KeywordIsText_Lbl.AutoSize = True
    Me.KeywordIsText_Lbl.Location = New System.Drawing.Point(381, 16)
    Me.KeywordIsText_Lbl.Name = "KeywordIsText_Lbl"
    Me.KeywordIsText_Lbl.Size = New System.Drawing.Size(35, 13)
    Me.KeywordIsText_Lbl.TabIndex = 28
    Me.KeywordIsText_Lbl.Text = "Is text"
    '
    'KeywordComment_Lbl
    '
    Me.KeywordComment_Lbl.AutoSize = True
    Me.KeywordComment_Lbl.Location = New System.Drawing.Point(244, 16)
    Me.KeywordComment_Lbl.Name = "KeywordComment_Lbl"
    Me.KeywordComment_Lbl.Size = New System.Drawing.Size(94, 13)
    Me.KeywordComment_Lbl.TabIndex = 27
    Me.KeywordComment_Lbl.Text = "Keyword comment"
    '
    'Panel5
    '
    Me.Panel5.Controls.Add(Me.KeywordIsText5_CB)
    Me.Panel5.Controls.Add(Me.KeywordComment5_TB)
    Me.Panel5.Controls.Add(Me.Delete5_CB)
    Me.Panel5.Controls.Add(Me.Keyword5_TB)
    Me.Panel5.Controls.Add(Me.Update5_CB)
    Me.Panel5.Controls.Add(Me.KeywordValue5_TB)
    Me.Panel5.Location = New System.Drawing.Point(18, 165)
    Me.Panel5.Name = "Panel5"
    Me.Panel5.Size = New System.Drawing.Size(506, 27)
    Me.Panel5.TabIndex = 26
    '
    'KeywordIsText5_CB
    '
    Me.KeywordIsText5_CB.AutoSize = True
    Me.KeywordIsText5_CB.Location = New System.Drawing.Point(376, 5)
    Me.KeywordIsText5_CB.Name = "KeywordIsText5_CB"
    Me.KeywordIsText5_CB.Size = New System.Drawing.Size(15, 14)
    Me.KeywordIsText5_CB.TabIndex = 16
    Me.KeywordIsText5_CB.UseVisualStyleBackColor = True
    '
    'KeywordComment5_TB
    '
    Me.KeywordComment5_TB.Location = New System.Drawing.Point(227, 2)
    Me.KeywordComment5_TB.Name = "KeywordComment5_TB"
    Me.KeywordComment5_TB.Size = New System.Drawing.Size(127, 20)
    Me.KeywordComment5_TB.TabIndex = 16
    '
    'Delete5_CB
    '
    Me.Delete5_CB.AutoSize = True
    Me.Delete5_CB.Location = New System.Drawing.Point(484, 5)
    Me.Delete5_CB.Name = "Delete5_CB"
    Me.Delete5_CB.Size = New System.Drawing.Size(14, 13)
    Me.Delete5_CB.TabIndex = 10
    Me.Delete5_CB.TabStop = True
    Me.Delete5_CB.UseVisualStyleBackColor = True
    '
    'Keyword5_TB
    '
    Me.Keyword5_TB.Location = New System.Drawing.Point(3, 2)
    Me.Keyword5_TB.Name = "Keyword5_TB"
    Me.Keyword5_TB.Size = New System.Drawing.Size(74, 20)
    Me.Keyword5_TB.TabIndex = 7
    '
    'Update5_CB
    '
    Me.Update5_CB.AutoSize = True
    Me.Update5_CB.Location = New System.Drawing.Point(428, 5)
    Me.Update5_CB.Name = "Update5_CB"
    Me.Update5_CB.Size = New System.Drawing.Size(14, 13)
    Me.Update5_CB.TabIndex = 9
    Me.Update5_CB.TabStop = True
    Me.Update5_CB.UseVisualStyleBackColor = True
    '
    'KeywordValue5_TB
    '
    Me.KeywordValue5_TB.Location = New System.Drawing.Point(89, 2)
    Me.KeywordValue5_TB.Name = "KeywordValue5_TB"
    Me.KeywordValue5_TB.Size = New System.Drawing.Size(127, 20)
    Me.KeywordValue5_TB.TabIndex = 8
    '
    'Label4
    '
    Me.Label4.AutoSize = True
    Me.Label4.Location = New System.Drawing.Point(491, 17)
    Me.Label4.Name = "Label4"
    Me.Label4.Size = New System.Drawing.Size(38, 13)
    Me.Label4.TabIndex = 7
    Me.Label4.Text = "Delete"
    '
    'Panel4
    '
    Me.Panel4.Controls.Add(Me.KeywordIsText4_CB)
    Me.Panel4.Controls.Add(Me.KeywordComment4_TB)
    Me.Panel4.Controls.Add(Me.Delete4_CB)
    Me.Panel4.Controls.Add(Me.Keyword4_TB)
    Me.Panel4.Controls.Add(Me.Update4_CB)
    Me.Panel4.Controls.Add(Me.KeywordValue4_TB)
    Me.Panel4.Location = New System.Drawing.Point(18, 132)
    Me.Panel4.Name = "Panel4"
    Me.Panel4.Size = New System.Drawing.Size(506, 27)
    Me.Panel4.TabIndex = 25
    '
    'KeywordIsText4_CB
    '
    Me.KeywordIsText4_CB.AutoSize = True
    Me.KeywordIsText4_CB.Location = New System.Drawing.Point(376, 6)
    Me.KeywordIsText4_CB.Name = "KeywordIsText4_CB"
    Me.KeywordIsText4_CB.Size = New System.Drawing.Size(15, 14)
    Me.KeywordIsText4_CB.TabIndex = 14
    Me.KeywordIsText4_CB.UseVisualStyleBackColor = True
    '
    'KeywordComment4_TB
    '
    Me.KeywordComment4_TB.Location = New System.Drawing.Point(227, 3)
    Me.KeywordComment4_TB.Name = "KeywordComment4_TB"
    Me.KeywordComment4_TB.Size = New System.Drawing.Size(127, 20)
    Me.KeywordComment4_TB.TabIndex = 15
    '
    'Delete4_CB
    '
    Me.Delete4_CB.AutoSize = True
    Me.Delete4_CB.Location = New System.Drawing.Point(484, 6)
    Me.Delete4_CB.Name = "Delete4_CB"
    Me.Delete4_CB.Size = New System.Drawing.Size(14, 13)
    Me.Delete4_CB.TabIndex = 10
    Me.Delete4_CB.TabStop = True
    Me.Delete4_CB.UseVisualStyleBackColor = True
    '
    'Keyword4_TB
    '
    Me.Keyword4_TB.Location = New System.Drawing.Point(3, 3)
    Me.Keyword4_TB.Name = "Keyword4_TB"
    Me.Keyword4_TB.Size = New System.Drawing.Size(74, 20)
    Me.Keyword4_TB.TabIndex = 7
    '
    'Update4_CB
    '
    Me.Update4_CB.AutoSize = True
    Me.Update4_CB.Location = New System.Drawing.Point(428, 6)
    Me.Update4_CB.Name = "Update4_CB"
    Me.Update4_CB.Size = New System.Drawing.Size(14, 13)
    Me.Update4_CB.TabIndex = 9
    Me.Update4_CB.TabStop = True
    Me.Update4_CB.UseVisualStyleBackColor = True
    '
    'KeywordValue4_TB
    '
    Me.KeywordValue4_TB.Location = New System.Drawing.Point(89, 3)
    Me.KeywordValue4_TB.Name = "KeywordValue4_TB"
    Me.KeywordValue4_TB.Size = New System.Drawing.Size(127, 20)
    Me.KeywordValue4_TB.TabIndex = 8
    '
    'Label3
    '
    Me.Label3.AutoSize = True
    Me.Label3.Location = New System.Drawing.Point(423, 16)
    Me.Label3.Name = "Label3"
    Me.Label3.Size = New System.Drawing.Size(66, 13)
    Me.Label3.TabIndex = 5
    Me.Label3.Text = "Add/Update"
    '
    'Panel3
    '
    Me.Panel3.Controls.Add(Me.KeywordIsText3_CB)
    Me.Panel3.Controls.Add(Me.KeywordComment3_TB)
    Me.Panel3.Controls.Add(Me.Delete3_CB)
    Me.Panel3.Controls.Add(Me.Keyword3_TB)
    Me.Panel3.Controls.Add(Me.Update3_CB)
    Me.Panel3.Controls.Add(Me.KeywordValue3_TB)
    Me.Panel3.Location = New System.Drawing.Point(18, 99)
    Me.Panel3.Name = "Panel3"
    Me.Panel3.Size = New System.Drawing.Size(506, 27)
    Me.Panel3.TabIndex = 24
    '
    'KeywordIsText3_CB
    '
    Me.KeywordIsText3_CB.AutoSize = True
    Me.KeywordIsText3_CB.Location = New System.Drawing.Point(376, 6)
    Me.KeywordIsText3_CB.Name = "KeywordIsText3_CB"
    Me.KeywordIsText3_CB.Size = New System.Drawing.Size(15, 14)
    Me.KeywordIsText3_CB.TabIndex = 14
    Me.KeywordIsText3_CB.UseVisualStyleBackColor = True
    '
    'KeywordComment3_TB
    '
    Me.KeywordComment3_TB.Location = New System.Drawing.Point(227, 3)
    Me.KeywordComment3_TB.Name = "KeywordComment3_TB"
    Me.KeywordComment3_TB.Size = New System.Drawing.Size(127, 20)
    Me.KeywordComment3_TB.TabIndex = 14
    '
    'Delete3_CB
    '
    Me.Delete3_CB.AutoSize = True
    Me.Delete3_CB.Location = New System.Drawing.Point(484, 6)
    Me.Delete3_CB.Name = "Delete3_CB"
    Me.Delete3_CB.Size = New System.Drawing.Size(14, 13)
    Me.Delete3_CB.TabIndex = 10
    Me.Delete3_CB.TabStop = True
    Me.Delete3_CB.UseVisualStyleBackColor = True
    '
    'Keyword3_TB
    '
    Me.Keyword3_TB.Location = New System.Drawing.Point(3, 3)
    Me.Keyword3_TB.Name = "Keyword3_TB"
    Me.Keyword3_TB.Size = New System.Drawing.Size(74, 20)
    Me.Keyword3_TB.TabIndex = 7
    '
    'Update3_CB
    '
    Me.Update3_CB.AutoSize = True
    Me.Update3_CB.Location = New System.Drawing.Point(428, 6)
    Me.Update3_CB.Name = "Update3_CB"
    Me.Update3_CB.Size = New System.Drawing.Size(14, 13)
    Me.Update3_CB.TabIndex = 9
    Me.Update3_CB.TabStop = True
    Me.Update3_CB.UseVisualStyleBackColor = True
    '
    'KeywordValue3_TB
    '
    Me.KeywordValue3_TB.Location = New System.Drawing.Point(89, 3)
    Me.KeywordValue3_TB.Name = "KeywordValue3_TB"
    Me.KeywordValue3_TB.Size = New System.Drawing.Size(127, 20)
    Me.KeywordValue3_TB.TabIndex = 8
    '
    'Label2
    '
    Me.Label2.AutoSize = True
    Me.Label2.Location = New System.Drawing.Point(107, 16)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(77, 13)
    Me.Label2.TabIndex = 3
    Me.Label2.Text = "Keyword value"
    '
    'Panel2
    '
    Me.Panel2.Controls.Add(Me.KeywordIsText2_CB)
    Me.Panel2.Controls.Add(Me.KeywordComment2_TB)
    Me.Panel2.Controls.Add(Me.Delete2_CB)
    Me.Panel2.Controls.Add(Me.Keyword2_TB)
    Me.Panel2.Controls.Add(Me.Update2_CB)
    Me.Panel2.Controls.Add(Me.KeywordValue2_TB)
    Me.Panel2.Location = New System.Drawing.Point(18, 66)
    Me.Panel2.Name = "Panel2"
    Me.Panel2.Size = New System.Drawing.Size(506, 27)
    Me.Panel2.TabIndex = 23
    '
    'KeywordIsText2_CB
    '
    Me.KeywordIsText2_CB.AutoSize = True
    Me.KeywordIsText2_CB.Location = New System.Drawing.Point(376, 6)
    Me.KeywordIsText2_CB.Name = "KeywordIsText2_CB"
    Me.KeywordIsText2_CB.Size = New System.Drawing.Size(15, 14)
    Me.KeywordIsText2_CB.TabIndex = 13
    Me.KeywordIsText2_CB.UseVisualStyleBackColor = True
    '
    'KeywordComment2_TB
    '
    Me.KeywordComment2_TB.Location = New System.Drawing.Point(227, 3)
    Me.KeywordComment2_TB.Name = "KeywordComment2_TB"
    Me.KeywordComment2_TB.Size = New System.Drawing.Size(127, 20)
    Me.KeywordComment2_TB.TabIndex = 13
    '
    'Delete2_CB
    '
    Me.Delete2_CB.AutoSize = True
    Me.Delete2_CB.Location = New System.Drawing.Point(484, 6)
    Me.Delete2_CB.Name = "Delete2_CB"
    Me.Delete2_CB.Size = New System.Drawing.Size(14, 13)
    Me.Delete2_CB.TabIndex = 10
    Me.Delete2_CB.TabStop = True
    Me.Delete2_CB.UseVisualStyleBackColor = True
    '
    'Keyword2_TB
    '
    Me.Keyword2_TB.Location = New System.Drawing.Point(3, 3)
    Me.Keyword2_TB.Name = "Keyword2_TB"
    Me.Keyword2_TB.Size = New System.Drawing.Size(74, 20)
    Me.Keyword2_TB.TabIndex = 7
    '
    'Update2_CB
    '
    Me.Update2_CB.AutoSize = True
    Me.Update2_CB.Location = New System.Drawing.Point(428, 6)
    Me.Update2_CB.Name = "Update2_CB"
    Me.Update2_CB.Size = New System.Drawing.Size(14, 13)
    Me.Update2_CB.TabIndex = 9
    Me.Update2_CB.TabStop = True
    Me.Update2_CB.UseVisualStyleBackColor = True
    '
    'KeywordValue2_TB
    '
    Me.KeywordValue2_TB.Location = New System.Drawing.Point(89, 3)
    Me.KeywordValue2_TB.Name = "KeywordValue2_TB"
    Me.KeywordValue2_TB.Size = New System.Drawing.Size(127, 20)
    Me.KeywordValue2_TB.TabIndex = 8
    '
    'Label1
    '
    Me.Label1.AutoSize = True
    Me.Label1.Location = New System.Drawing.Point(21, 16)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(74, 13)
    Me.Label1.TabIndex = 1
    Me.Label1.Text = "FITS Keyword"
    '
    'Panel1
    '
    Me.Panel1.Controls.Add(Me.KeywordIsText1_CB)
    Me.Panel1.Controls.Add(Me.KeywordComment1_TB)
    Me.Panel1.Controls.Add(Me.Delete1_CB)
    Me.Panel1.Controls.Add(Me.Keyword1_TB)
    Me.Panel1.Controls.Add(Me.Update1_CB)
    Me.Panel1.Controls.Add(Me.KeywordValue1_TB)
    Me.Panel1.Location = New System.Drawing.Point(18, 33)
    Me.Panel1.Name = "Panel1"
    Me.Panel1.Size = New System.Drawing.Size(506, 27)
    Me.Panel1.TabIndex = 22
    '
    'KeywordIsText1_CB
    '
    Me.KeywordIsText1_CB.AutoSize = True
    Me.KeywordIsText1_CB.Location = New System.Drawing.Point(376, 6)
    Me.KeywordIsText1_CB.Name = "KeywordIsText1_CB"
    Me.KeywordIsText1_CB.Size = New System.Drawing.Size(15, 14)
    Me.KeywordIsText1_CB.TabIndex = 12
    Me.KeywordIsText1_CB.UseVisualStyleBackColor = True
    '
    'KeywordComment1_TB
    '
    Me.KeywordComment1_TB.Location = New System.Drawing.Point(227, 3)
    Me.KeywordComment1_TB.Name = "KeywordComment1_TB"
    Me.KeywordComment1_TB.Size = New System.Drawing.Size(127, 20)
    Me.KeywordComment1_TB.TabIndex = 11
    '
    'Delete1_CB
    '
    Me.Delete1_CB.AutoSize = True
    Me.Delete1_CB.Location = New System.Drawing.Point(484, 6)
    Me.Delete1_CB.Name = "Delete1_CB"
    Me.Delete1_CB.Size = New System.Drawing.Size(14, 13)
    Me.Delete1_CB.TabIndex = 10
    Me.Delete1_CB.TabStop = True
    Me.Delete1_CB.UseVisualStyleBackColor = True
    '
    'Keyword1_TB
    '
    Me.Keyword1_TB.Location = New System.Drawing.Point(3, 3)
    Me.Keyword1_TB.Name = "Keyword1_TB"
    Me.Keyword1_TB.Size = New System.Drawing.Size(74, 20)
    Me.Keyword1_TB.TabIndex = 7
    '
    'Update1_CB
    '
    Me.Update1_CB.AutoSize = True
    Me.Update1_CB.Location = New System.Drawing.Point(428, 6)
    Me.Update1_CB.Name = "Update1_CB"
    Me.Update1_CB.Size = New System.Drawing.Size(14, 13)
    Me.Update1_CB.TabIndex = 9
    Me.Update1_CB.TabStop = True
    Me.Update1_CB.UseVisualStyleBackColor = True
    '
    'KeywordValue1_TB
    '
    Me.KeywordValue1_TB.Location = New System.Drawing.Point(89, 3)
    Me.KeywordValue1_TB.Name = "KeywordValue1_TB"
    Me.KeywordValue1_TB.Size = New System.Drawing.Size(127, 20)
    Me.KeywordValue1_TB.TabIndex = 8
    '
    'AddFiles_Btn
    '
    Me.AddFiles_Btn.Location = New System.Drawing.Point(28, 357)
    Me.AddFiles_Btn.Name = "AddFiles_Btn"
    Me.AddFiles_Btn.Size = New System.Drawing.Size(77, 23)
    Me.AddFiles_Btn.TabIndex = 18
    Me.AddFiles_Btn.Text = "Add files..."
    Me.AddFiles_Btn.UseVisualStyleBackColor = True
    '
    'RemoveImage_Btn
    '
    Me.RemoveImage_Btn.Location = New System.Drawing.Point(147, 357)
    Me.RemoveImage_Btn.Name = "RemoveImage_Btn"
    Me.RemoveImage_Btn.Size = New System.Drawing.Size(105, 23)
    Me.RemoveImage_Btn.TabIndex = 21
    Me.RemoveImage_Btn.Text = "Remove from list"
    Me.RemoveImage_Btn.UseVisualStyleBackColor = True
    '
    'UpdateHeader_Btn
    '
    Me.UpdateHeader_Btn.Location = New System.Drawing.Point(440, 357)
    Me.UpdateHeader_Btn.Name = "UpdateHeader_Btn"
    Me.UpdateHeader_Btn.Size = New System.Drawing.Size(94, 23)
    Me.UpdateHeader_Btn.TabIndex = 20
    Me.UpdateHeader_Btn.Text = "Apply"
    Me.UpdateHeader_Btn.UseVisualStyleBackColor = True
    '
    'ClearList_Btn
    '
    Me.ClearList_Btn.Location = New System.Drawing.Point(294, 357)
    Me.ClearList_Btn.Name = "ClearList_Btn"
    Me.ClearList_Btn.Size = New System.Drawing.Size(104, 23)
    Me.ClearList_Btn.TabIndex = 22
    Me.ClearList_Btn.Text = "Clear list"
    Me.ClearList_Btn.UseVisualStyleBackColor = True
    '
    'HeaderEditorForm
    '
    Me.AcceptButton = Me.UpdateHeader_Btn
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(559, 388)
    Me.Controls.Add(Me.ClearList_Btn)
    Me.Controls.Add(Me.RemoveImage_Btn)
    Me.Controls.Add(Me.UpdateHeader_Btn)
    Me.Controls.Add(Me.AddFiles_Btn)
    Me.Controls.Add(Me.GroupBox2)
    Me.Controls.Add(Me.GroupBox1)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "HeaderEditorForm"
    Me.Text = "FITS Header editor"
    Me.GroupBox1.ResumeLayout(False)
    Me.GroupBox2.ResumeLayout(False)
    Me.GroupBox2.PerformLayout()
    Me.Panel5.ResumeLayout(False)
    Me.Panel5.PerformLayout()
    Me.Panel4.ResumeLayout(False)
    Me.Panel4.PerformLayout()
    Me.Panel3.ResumeLayout(False)
    Me.Panel3.PerformLayout()
    Me.Panel2.ResumeLayout(False)
    Me.Panel2.PerformLayout()
    Me.Panel1.ResumeLayout(False)
    Me.Panel1.PerformLayout()
    Me.ResumeLayout(False)

  End Sub

  Friend WithEvents GroupBox1 As GroupBox
  Friend WithEvents GroupBox2 As GroupBox
  Friend WithEvents Label4 As Label
  Friend WithEvents Label3 As Label
  Friend WithEvents Label2 As Label
  Friend WithEvents Label1 As Label
  Friend WithEvents SelectedFiles_LB As ListBox
  Friend WithEvents AddFiles_Btn As Button
  Friend WithEvents RemoveImage_Btn As Button
  Friend WithEvents UpdateHeader_Btn As Button
  Friend WithEvents Panel5 As Panel
  Friend WithEvents Delete5_CB As RadioButton
  Friend WithEvents Keyword5_TB As TextBox
  Friend WithEvents Update5_CB As RadioButton
  Friend WithEvents KeywordValue5_TB As TextBox
  Friend WithEvents Panel4 As Panel
  Friend WithEvents Delete4_CB As RadioButton
  Friend WithEvents Keyword4_TB As TextBox
  Friend WithEvents Update4_CB As RadioButton
  Friend WithEvents KeywordValue4_TB As TextBox
  Friend WithEvents Panel3 As Panel
  Friend WithEvents Delete3_CB As RadioButton
  Friend WithEvents Keyword3_TB As TextBox
  Friend WithEvents Update3_CB As RadioButton
  Friend WithEvents KeywordValue3_TB As TextBox
  Friend WithEvents Panel2 As Panel
  Friend WithEvents Delete2_CB As RadioButton
  Friend WithEvents Keyword2_TB As TextBox
  Friend WithEvents Update2_CB As RadioButton
  Friend WithEvents KeywordValue2_TB As TextBox
  Friend WithEvents Panel1 As Panel
  Friend WithEvents Delete1_CB As RadioButton
  Friend WithEvents Keyword1_TB As TextBox
  Friend WithEvents Update1_CB As RadioButton
  Friend WithEvents KeywordValue1_TB As TextBox
  Friend WithEvents ClearList_Btn As Button
  Friend WithEvents KeywordComment_Lbl As Label
  Friend WithEvents KeywordIsText_Lbl As Label
  Friend WithEvents KeywordComment5_TB As TextBox
  Friend WithEvents KeywordComment4_TB As TextBox
  Friend WithEvents KeywordComment3_TB As TextBox
  Friend WithEvents KeywordComment2_TB As TextBox
  Friend WithEvents KeywordIsText1_CB As CheckBox
  Friend WithEvents KeywordComment1_TB As TextBox
  Friend WithEvents KeywordIsText5_CB As CheckBox
  Friend WithEvents KeywordIsText4_CB As CheckBox
  Friend WithEvents KeywordIsText3_CB As CheckBox
  Friend WithEvents KeywordIsText2_CB As CheckBox
End Class
