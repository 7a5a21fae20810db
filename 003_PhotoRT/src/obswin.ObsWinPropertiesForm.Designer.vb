<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ObsWinPropertiesForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ObsWinPropertiesForm))
        Me.SaveAsDefault_Btn = New System.Windows.Forms.Button()
        Me.LoadDefault_Btn = New System.Windows.Forms.Button()
        Me.Cancel_Btn = New System.Windows.Forms.Button()
        Me.Apply_Btn = New System.Windows.Forms.Button()
        Me.OK_Btn = New System.Windows.Forms.Button()
        Me.GridTab = New System.Windows.Forms.TabPage()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Tics_LengthY_UD = New System.Windows.Forms.NumericUpDown()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Tics_LengthX_UD = New System.Windows.Forms.NumericUpDown()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TicsFormat_GB = New System.Windows.Forms.GroupBox()
        Me.Tics_Color_Lbl = New System.Windows.Forms.Label()
        Me.TicsFormat_Style_Lbl = New System.Windows.Forms.Label()
        Me.Tics_Size_UD = New System.Windows.Forms.NumericUpDown()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.AxesTab = New System.Windows.Forms.TabPage()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.YAxisScale_ReverseY_CB = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.YAxisScale_Max_TB = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.YAxisScale_Min_TB = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.XAxisScale_Max_TB = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.XAxisScale_Min_TB = New System.Windows.Forms.TextBox()
        Me.FormTab = New System.Windows.Forms.TabPage()
        Me.Blue_Lbl = New System.Windows.Forms.Label()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.ObservationInfoCallOut_CB = New System.Windows.Forms.CheckBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Toolbar_Show_CB = New System.Windows.Forms.CheckBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Style_Color_Btn = New System.Windows.Forms.Button()
        Me.Style_Own_RB = New System.Windows.Forms.RadioButton()
        Me.Style_Classic_RB = New System.Windows.Forms.RadioButton()
        Me.Style_Windows_RB = New System.Windows.Forms.RadioButton()
        Me.Legend_GB = New System.Windows.Forms.GroupBox()
        Me.Legend_MouseLabel_Font_Btn = New System.Windows.Forms.Button()
        Me.Legend_Title_Font_Btn = New System.Windows.Forms.Button()
        Me.Legend_YAxis_Font_Btn = New System.Windows.Forms.Button()
        Me.Legend_XAxis_Font_Btn = New System.Windows.Forms.Button()
        Me.Legend_Title_TB = New System.Windows.Forms.TextBox()
        Me.Legend_YAxis_TB = New System.Windows.Forms.TextBox()
        Me.Legend_XAxis_TB = New System.Windows.Forms.TextBox()
        Me.Legend_MouseCoordVisible_CB = New System.Windows.Forms.CheckBox()
        Me.Legend_Title_CB = New System.Windows.Forms.CheckBox()
        Me.Legend_YAxis_CB = New System.Windows.Forms.CheckBox()
        Me.Legend_XAxis_CB = New System.Windows.Forms.CheckBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.GridTab.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        CType(Me.Tics_LengthY_UD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Tics_LengthX_UD, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TicsFormat_GB.SuspendLayout()
        CType(Me.Tics_Size_UD, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.AxesTab.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.FormTab.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.Legend_GB.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'SaveAsDefault_Btn
        '
        Me.SaveAsDefault_Btn.Location = New System.Drawing.Point(193, 256)
        Me.SaveAsDefault_Btn.Margin = New System.Windows.Forms.Padding(2)
        Me.SaveAsDefault_Btn.Name = "SaveAsDefault_Btn"
        Me.SaveAsDefault_Btn.Size = New System.Drawing.Size(92, 23)
        Me.SaveAsDefault_Btn.TabIndex = 10
        Me.SaveAsDefault_Btn.Text = "Save as default"
        Me.SaveAsDefault_Btn.UseVisualStyleBackColor = True
        '
        'LoadDefault_Btn
        '
        Me.LoadDefault_Btn.Location = New System.Drawing.Point(294, 256)
        Me.LoadDefault_Btn.Margin = New System.Windows.Forms.Padding(2)
        Me.LoadDefault_Btn.Name = "LoadDefault_Btn"
        Me.LoadDefault_Btn.Size = New System.Drawing.Size(89, 23)
        Me.LoadDefault_Btn.TabIndex = 11
        Me.LoadDefault_Btn.Text = "Load default"
        Me.LoadDefault_Btn.UseVisualStyleBackColor = True
        '
        'Cancel_Btn
        '
        Me.Cancel_Btn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Btn.Location = New System.Drawing.Point(392, 256)
        Me.Cancel_Btn.Margin = New System.Windows.Forms.Padding(2)
        Me.Cancel_Btn.Name = "Cancel_Btn"
        Me.Cancel_Btn.Size = New System.Drawing.Size(89, 23)
        Me.Cancel_Btn.TabIndex = 9
        Me.Cancel_Btn.Text = "Cancel"
        Me.Cancel_Btn.UseVisualStyleBackColor = True
        '
        'Apply_Btn
        '
        Me.Apply_Btn.Location = New System.Drawing.Point(99, 256)
        Me.Apply_Btn.Margin = New System.Windows.Forms.Padding(2)
        Me.Apply_Btn.Name = "Apply_Btn"
        Me.Apply_Btn.Size = New System.Drawing.Size(85, 23)
        Me.Apply_Btn.TabIndex = 8
        Me.Apply_Btn.Text = "Apply"
        Me.Apply_Btn.UseVisualStyleBackColor = True
        '
        'OK_Btn
        '
        Me.OK_Btn.Location = New System.Drawing.Point(5, 256)
        Me.OK_Btn.Margin = New System.Windows.Forms.Padding(2)
        Me.OK_Btn.Name = "OK_Btn"
        Me.OK_Btn.Size = New System.Drawing.Size(85, 23)
        Me.OK_Btn.TabIndex = 7
        Me.OK_Btn.Text = "OK"
        Me.OK_Btn.UseVisualStyleBackColor = True
        '
        'GridTab
        '
        Me.GridTab.Controls.Add(Me.GroupBox7)
        Me.GridTab.Controls.Add(Me.TicsFormat_GB)
        Me.GridTab.Location = New System.Drawing.Point(4, 22)
        Me.GridTab.Name = "GridTab"
        Me.GridTab.Padding = New System.Windows.Forms.Padding(3)
        Me.GridTab.Size = New System.Drawing.Size(475, 223)
        Me.GridTab.TabIndex = 1
        Me.GridTab.Text = "Grid"
        Me.GridTab.UseVisualStyleBackColor = True
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.Label11)
        Me.GroupBox7.Controls.Add(Me.Label9)
        Me.GroupBox7.Controls.Add(Me.Tics_LengthY_UD)
        Me.GroupBox7.Controls.Add(Me.Label8)
        Me.GroupBox7.Controls.Add(Me.Tics_LengthX_UD)
        Me.GroupBox7.Controls.Add(Me.Label10)
        Me.GroupBox7.Location = New System.Drawing.Point(10, 120)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(449, 71)
        Me.GroupBox7.TabIndex = 7
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Tics length"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(335, 30)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(15, 13)
        Me.Label11.TabIndex = 8
        Me.Label11.Text = "%"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(118, 30)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(15, 13)
        Me.Label9.TabIndex = 7
        Me.Label9.Text = "%"
        '
        'Tics_LengthY_UD
        '
        Me.Tics_LengthY_UD.Location = New System.Drawing.Point(283, 28)
        Me.Tics_LengthY_UD.Maximum = New Decimal(New Integer() {50, 0, 0, 0})
        Me.Tics_LengthY_UD.Name = "Tics_LengthY_UD"
        Me.Tics_LengthY_UD.Size = New System.Drawing.Size(46, 20)
        Me.Tics_LengthY_UD.TabIndex = 6
        Me.Tics_LengthY_UD.Value = New Decimal(New Integer() {50, 0, 0, 0})
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(238, 30)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(39, 13)
        Me.Label8.TabIndex = 5
        Me.Label8.Text = "Y Axis:"
        '
        'Tics_LengthX_UD
        '
        Me.Tics_LengthX_UD.Location = New System.Drawing.Point(66, 28)
        Me.Tics_LengthX_UD.Maximum = New Decimal(New Integer() {50, 0, 0, 0})
        Me.Tics_LengthX_UD.Name = "Tics_LengthX_UD"
        Me.Tics_LengthX_UD.Size = New System.Drawing.Size(46, 20)
        Me.Tics_LengthX_UD.TabIndex = 4
        Me.Tics_LengthX_UD.Value = New Decimal(New Integer() {50, 0, 0, 0})
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(21, 30)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(39, 13)
        Me.Label10.TabIndex = 0
        Me.Label10.Text = "X Axis:"
        '
        'TicsFormat_GB
        '
        Me.TicsFormat_GB.Controls.Add(Me.Tics_Color_Lbl)
        Me.TicsFormat_GB.Controls.Add(Me.TicsFormat_Style_Lbl)
        Me.TicsFormat_GB.Controls.Add(Me.Tics_Size_UD)
        Me.TicsFormat_GB.Controls.Add(Me.Label5)
        Me.TicsFormat_GB.Location = New System.Drawing.Point(10, 13)
        Me.TicsFormat_GB.Name = "TicsFormat_GB"
        Me.TicsFormat_GB.Size = New System.Drawing.Size(449, 83)
        Me.TicsFormat_GB.TabIndex = 3
        Me.TicsFormat_GB.TabStop = False
        Me.TicsFormat_GB.Text = "Tics format"
        '
        'Tics_Color_Lbl
        '
        Me.Tics_Color_Lbl.AutoSize = True
        Me.Tics_Color_Lbl.Location = New System.Drawing.Point(238, 25)
        Me.Tics_Color_Lbl.Name = "Tics_Color_Lbl"
        Me.Tics_Color_Lbl.Size = New System.Drawing.Size(34, 13)
        Me.Tics_Color_Lbl.TabIndex = 6
        Me.Tics_Color_Lbl.Text = "Color:"
        '
        'TicsFormat_Style_Lbl
        '
        Me.TicsFormat_Style_Lbl.AutoSize = True
        Me.TicsFormat_Style_Lbl.Location = New System.Drawing.Point(21, 55)
        Me.TicsFormat_Style_Lbl.Name = "TicsFormat_Style_Lbl"
        Me.TicsFormat_Style_Lbl.Size = New System.Drawing.Size(33, 13)
        Me.TicsFormat_Style_Lbl.TabIndex = 5
        Me.TicsFormat_Style_Lbl.Text = "Style:"
        '
        'Tics_Size_UD
        '
        Me.Tics_Size_UD.Location = New System.Drawing.Point(66, 23)
        Me.Tics_Size_UD.Maximum = New Decimal(New Integer() {3, 0, 0, 0})
        Me.Tics_Size_UD.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.Tics_Size_UD.Name = "Tics_Size_UD"
        Me.Tics_Size_UD.Size = New System.Drawing.Size(36, 20)
        Me.Tics_Size_UD.TabIndex = 4
        Me.Tics_Size_UD.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(21, 25)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(30, 13)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Size:"
        '
        'AxesTab
        '
        Me.AxesTab.Controls.Add(Me.Label6)
        Me.AxesTab.Controls.Add(Me.GroupBox5)
        Me.AxesTab.Controls.Add(Me.GroupBox1)
        Me.AxesTab.Location = New System.Drawing.Point(4, 22)
        Me.AxesTab.Name = "AxesTab"
        Me.AxesTab.Size = New System.Drawing.Size(475, 223)
        Me.AxesTab.TabIndex = 2
        Me.AxesTab.Text = "Axes"
        Me.AxesTab.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.Label6.Location = New System.Drawing.Point(265, 104)
        Me.Label6.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(196, 13)
        Me.Label6.TabIndex = 21
        Me.Label6.Text = "Blue fields: not part of ""Save as default"""
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.YAxisScale_ReverseY_CB)
        Me.GroupBox5.Controls.Add(Me.Label3)
        Me.GroupBox5.Controls.Add(Me.YAxisScale_Max_TB)
        Me.GroupBox5.Controls.Add(Me.Label4)
        Me.GroupBox5.Controls.Add(Me.YAxisScale_Min_TB)
        Me.GroupBox5.Location = New System.Drawing.Point(10, 119)
        Me.GroupBox5.Margin = New System.Windows.Forms.Padding(2)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupBox5.Size = New System.Drawing.Size(446, 91)
        Me.GroupBox5.TabIndex = 5
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Y Axis scale"
        '
        'YAxisScale_ReverseY_CB
        '
        Me.YAxisScale_ReverseY_CB.AutoSize = True
        Me.YAxisScale_ReverseY_CB.Location = New System.Drawing.Point(300, 41)
        Me.YAxisScale_ReverseY_CB.Margin = New System.Windows.Forms.Padding(2)
        Me.YAxisScale_ReverseY_CB.Name = "YAxisScale_ReverseY_CB"
        Me.YAxisScale_ReverseY_CB.Size = New System.Drawing.Size(127, 17)
        Me.YAxisScale_ReverseY_CB.TabIndex = 3
        Me.YAxisScale_ReverseY_CB.Text = "Draw Y Axis reversed"
        Me.YAxisScale_ReverseY_CB.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(20, 58)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(54, 13)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Maximum:"
        '
        'YAxisScale_Max_TB
        '
        Me.YAxisScale_Max_TB.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.YAxisScale_Max_TB.Location = New System.Drawing.Point(75, 56)
        Me.YAxisScale_Max_TB.Margin = New System.Windows.Forms.Padding(2)
        Me.YAxisScale_Max_TB.Name = "YAxisScale_Max_TB"
        Me.YAxisScale_Max_TB.Size = New System.Drawing.Size(82, 20)
        Me.YAxisScale_Max_TB.TabIndex = 4
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(20, 28)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(51, 13)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "Minimum:"
        '
        'YAxisScale_Min_TB
        '
        Me.YAxisScale_Min_TB.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.YAxisScale_Min_TB.Location = New System.Drawing.Point(75, 26)
        Me.YAxisScale_Min_TB.Margin = New System.Windows.Forms.Padding(2)
        Me.YAxisScale_Min_TB.Name = "YAxisScale_Min_TB"
        Me.YAxisScale_Min_TB.Size = New System.Drawing.Size(82, 20)
        Me.YAxisScale_Min_TB.TabIndex = 2
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.XAxisScale_Max_TB)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.XAxisScale_Min_TB)
        Me.GroupBox1.Location = New System.Drawing.Point(10, 11)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(2)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupBox1.Size = New System.Drawing.Size(446, 91)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "X Axis scale"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(20, 58)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(54, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Maximum:"
        '
        'XAxisScale_Max_TB
        '
        Me.XAxisScale_Max_TB.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.XAxisScale_Max_TB.Location = New System.Drawing.Point(75, 56)
        Me.XAxisScale_Max_TB.Margin = New System.Windows.Forms.Padding(2)
        Me.XAxisScale_Max_TB.Name = "XAxisScale_Max_TB"
        Me.XAxisScale_Max_TB.Size = New System.Drawing.Size(127, 20)
        Me.XAxisScale_Max_TB.TabIndex = 4
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(20, 28)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(51, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Minimum:"
        '
        'XAxisScale_Min_TB
        '
        Me.XAxisScale_Min_TB.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.XAxisScale_Min_TB.Location = New System.Drawing.Point(75, 26)
        Me.XAxisScale_Min_TB.Margin = New System.Windows.Forms.Padding(2)
        Me.XAxisScale_Min_TB.Name = "XAxisScale_Min_TB"
        Me.XAxisScale_Min_TB.Size = New System.Drawing.Size(127, 20)
        Me.XAxisScale_Min_TB.TabIndex = 2
        '
        'FormTab
        '
        Me.FormTab.Controls.Add(Me.Blue_Lbl)
        Me.FormTab.Controls.Add(Me.GroupBox4)
        Me.FormTab.Controls.Add(Me.GroupBox3)
        Me.FormTab.Controls.Add(Me.GroupBox2)
        Me.FormTab.Controls.Add(Me.Legend_GB)
        Me.FormTab.Location = New System.Drawing.Point(4, 22)
        Me.FormTab.Name = "FormTab"
        Me.FormTab.Padding = New System.Windows.Forms.Padding(3)
        Me.FormTab.Size = New System.Drawing.Size(475, 223)
        Me.FormTab.TabIndex = 0
        Me.FormTab.Text = "Form"
        Me.FormTab.UseVisualStyleBackColor = True
        '
        'Blue_Lbl
        '
        Me.Blue_Lbl.AutoSize = True
        Me.Blue_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Blue_Lbl.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.Blue_Lbl.Location = New System.Drawing.Point(273, 148)
        Me.Blue_Lbl.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Blue_Lbl.Name = "Blue_Lbl"
        Me.Blue_Lbl.Size = New System.Drawing.Size(196, 13)
        Me.Blue_Lbl.TabIndex = 20
        Me.Blue_Lbl.Text = "Blue fields: not part of ""Save as default"""
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.ObservationInfoCallOut_CB)
        Me.GroupBox4.Location = New System.Drawing.Point(6, 166)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(461, 49)
        Me.GroupBox4.TabIndex = 10
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Observations"
        '
        'ObservationInfoCallOut_CB
        '
        Me.ObservationInfoCallOut_CB.AutoSize = True
        Me.ObservationInfoCallOut_CB.Location = New System.Drawing.Point(10, 21)
        Me.ObservationInfoCallOut_CB.Name = "ObservationInfoCallOut_CB"
        Me.ObservationInfoCallOut_CB.Size = New System.Drawing.Size(160, 17)
        Me.ObservationInfoCallOut_CB.TabIndex = 2
        Me.ObservationInfoCallOut_CB.Text = "Hide observation info callout"
        Me.ObservationInfoCallOut_CB.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Toolbar_Show_CB)
        Me.GroupBox3.Location = New System.Drawing.Point(289, 100)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(178, 45)
        Me.GroupBox3.TabIndex = 6
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Toolbar"
        '
        'Toolbar_Show_CB
        '
        Me.Toolbar_Show_CB.AutoSize = True
        Me.Toolbar_Show_CB.Location = New System.Drawing.Point(19, 19)
        Me.Toolbar_Show_CB.Name = "Toolbar_Show_CB"
        Me.Toolbar_Show_CB.Size = New System.Drawing.Size(53, 17)
        Me.Toolbar_Show_CB.TabIndex = 5
        Me.Toolbar_Show_CB.Text = "Show"
        Me.Toolbar_Show_CB.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Style_Color_Btn)
        Me.GroupBox2.Controls.Add(Me.Style_Own_RB)
        Me.GroupBox2.Controls.Add(Me.Style_Classic_RB)
        Me.GroupBox2.Controls.Add(Me.Style_Windows_RB)
        Me.GroupBox2.Location = New System.Drawing.Point(289, 6)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(178, 89)
        Me.GroupBox2.TabIndex = 5
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Style"
        '
        'Style_Color_Btn
        '
        Me.Style_Color_Btn.Location = New System.Drawing.Point(99, 61)
        Me.Style_Color_Btn.Margin = New System.Windows.Forms.Padding(2)
        Me.Style_Color_Btn.Name = "Style_Color_Btn"
        Me.Style_Color_Btn.Size = New System.Drawing.Size(60, 20)
        Me.Style_Color_Btn.TabIndex = 12
        Me.Style_Color_Btn.Text = "Color ..."
        Me.Style_Color_Btn.UseVisualStyleBackColor = True
        '
        'Style_Own_RB
        '
        Me.Style_Own_RB.AutoSize = True
        Me.Style_Own_RB.Location = New System.Drawing.Point(19, 62)
        Me.Style_Own_RB.Name = "Style_Own_RB"
        Me.Style_Own_RB.Size = New System.Drawing.Size(71, 17)
        Me.Style_Own_RB.TabIndex = 2
        Me.Style_Own_RB.TabStop = True
        Me.Style_Own_RB.Text = "User style"
        Me.Style_Own_RB.UseVisualStyleBackColor = True
        '
        'Style_Classic_RB
        '
        Me.Style_Classic_RB.AutoSize = True
        Me.Style_Classic_RB.Location = New System.Drawing.Point(19, 40)
        Me.Style_Classic_RB.Name = "Style_Classic_RB"
        Me.Style_Classic_RB.Size = New System.Drawing.Size(82, 17)
        Me.Style_Classic_RB.TabIndex = 1
        Me.Style_Classic_RB.TabStop = True
        Me.Style_Classic_RB.Text = "Classic style"
        Me.Style_Classic_RB.UseVisualStyleBackColor = True
        '
        'Style_Windows_RB
        '
        Me.Style_Windows_RB.AutoSize = True
        Me.Style_Windows_RB.Location = New System.Drawing.Point(19, 18)
        Me.Style_Windows_RB.Name = "Style_Windows_RB"
        Me.Style_Windows_RB.Size = New System.Drawing.Size(93, 17)
        Me.Style_Windows_RB.TabIndex = 0
        Me.Style_Windows_RB.TabStop = True
        Me.Style_Windows_RB.Text = "Windows style"
        Me.Style_Windows_RB.UseVisualStyleBackColor = True
        '
        'Legend_GB
        '
        Me.Legend_GB.Controls.Add(Me.Legend_MouseLabel_Font_Btn)
        Me.Legend_GB.Controls.Add(Me.Legend_Title_Font_Btn)
        Me.Legend_GB.Controls.Add(Me.Legend_YAxis_Font_Btn)
        Me.Legend_GB.Controls.Add(Me.Legend_XAxis_Font_Btn)
        Me.Legend_GB.Controls.Add(Me.Legend_Title_TB)
        Me.Legend_GB.Controls.Add(Me.Legend_YAxis_TB)
        Me.Legend_GB.Controls.Add(Me.Legend_XAxis_TB)
        Me.Legend_GB.Controls.Add(Me.Legend_MouseCoordVisible_CB)
        Me.Legend_GB.Controls.Add(Me.Legend_Title_CB)
        Me.Legend_GB.Controls.Add(Me.Legend_YAxis_CB)
        Me.Legend_GB.Controls.Add(Me.Legend_XAxis_CB)
        Me.Legend_GB.Location = New System.Drawing.Point(6, 6)
        Me.Legend_GB.Name = "Legend_GB"
        Me.Legend_GB.Size = New System.Drawing.Size(277, 139)
        Me.Legend_GB.TabIndex = 0
        Me.Legend_GB.TabStop = False
        Me.Legend_GB.Text = "Legend"
        '
        'Legend_MouseLabel_Font_Btn
        '
        Me.Legend_MouseLabel_Font_Btn.Location = New System.Drawing.Point(168, 107)
        Me.Legend_MouseLabel_Font_Btn.Margin = New System.Windows.Forms.Padding(2)
        Me.Legend_MouseLabel_Font_Btn.Name = "Legend_MouseLabel_Font_Btn"
        Me.Legend_MouseLabel_Font_Btn.Size = New System.Drawing.Size(48, 20)
        Me.Legend_MouseLabel_Font_Btn.TabIndex = 12
        Me.Legend_MouseLabel_Font_Btn.Text = "Font ..."
        Me.Legend_MouseLabel_Font_Btn.UseVisualStyleBackColor = True
        '
        'Legend_Title_Font_Btn
        '
        Me.Legend_Title_Font_Btn.Location = New System.Drawing.Point(223, 78)
        Me.Legend_Title_Font_Btn.Margin = New System.Windows.Forms.Padding(2)
        Me.Legend_Title_Font_Btn.Name = "Legend_Title_Font_Btn"
        Me.Legend_Title_Font_Btn.Size = New System.Drawing.Size(48, 20)
        Me.Legend_Title_Font_Btn.TabIndex = 11
        Me.Legend_Title_Font_Btn.Text = "Font ..."
        Me.Legend_Title_Font_Btn.UseVisualStyleBackColor = True
        '
        'Legend_YAxis_Font_Btn
        '
        Me.Legend_YAxis_Font_Btn.Location = New System.Drawing.Point(168, 47)
        Me.Legend_YAxis_Font_Btn.Margin = New System.Windows.Forms.Padding(2)
        Me.Legend_YAxis_Font_Btn.Name = "Legend_YAxis_Font_Btn"
        Me.Legend_YAxis_Font_Btn.Size = New System.Drawing.Size(48, 20)
        Me.Legend_YAxis_Font_Btn.TabIndex = 10
        Me.Legend_YAxis_Font_Btn.Text = "Font ..."
        Me.Legend_YAxis_Font_Btn.UseVisualStyleBackColor = True
        '
        'Legend_XAxis_Font_Btn
        '
        Me.Legend_XAxis_Font_Btn.Location = New System.Drawing.Point(168, 18)
        Me.Legend_XAxis_Font_Btn.Margin = New System.Windows.Forms.Padding(2)
        Me.Legend_XAxis_Font_Btn.Name = "Legend_XAxis_Font_Btn"
        Me.Legend_XAxis_Font_Btn.Size = New System.Drawing.Size(48, 20)
        Me.Legend_XAxis_Font_Btn.TabIndex = 4
        Me.Legend_XAxis_Font_Btn.Text = "Font ..."
        Me.Legend_XAxis_Font_Btn.UseVisualStyleBackColor = True
        '
        'Legend_Title_TB
        '
        Me.Legend_Title_TB.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.Legend_Title_TB.Location = New System.Drawing.Point(74, 78)
        Me.Legend_Title_TB.Name = "Legend_Title_TB"
        Me.Legend_Title_TB.Size = New System.Drawing.Size(142, 20)
        Me.Legend_Title_TB.TabIndex = 9
        '
        'Legend_YAxis_TB
        '
        Me.Legend_YAxis_TB.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.Legend_YAxis_TB.Location = New System.Drawing.Point(74, 49)
        Me.Legend_YAxis_TB.Name = "Legend_YAxis_TB"
        Me.Legend_YAxis_TB.Size = New System.Drawing.Size(84, 20)
        Me.Legend_YAxis_TB.TabIndex = 8
        '
        'Legend_XAxis_TB
        '
        Me.Legend_XAxis_TB.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.Legend_XAxis_TB.Location = New System.Drawing.Point(74, 19)
        Me.Legend_XAxis_TB.Name = "Legend_XAxis_TB"
        Me.Legend_XAxis_TB.Size = New System.Drawing.Size(84, 20)
        Me.Legend_XAxis_TB.TabIndex = 7
        '
        'Legend_MouseCoordVisible_CB
        '
        Me.Legend_MouseCoordVisible_CB.AutoSize = True
        Me.Legend_MouseCoordVisible_CB.Location = New System.Drawing.Point(10, 109)
        Me.Legend_MouseCoordVisible_CB.Name = "Legend_MouseCoordVisible_CB"
        Me.Legend_MouseCoordVisible_CB.Size = New System.Drawing.Size(148, 17)
        Me.Legend_MouseCoordVisible_CB.TabIndex = 4
        Me.Legend_MouseCoordVisible_CB.Text = "Mouse coordinates visible"
        Me.Legend_MouseCoordVisible_CB.UseVisualStyleBackColor = True
        '
        'Legend_Title_CB
        '
        Me.Legend_Title_CB.AutoSize = True
        Me.Legend_Title_CB.Location = New System.Drawing.Point(10, 79)
        Me.Legend_Title_CB.Name = "Legend_Title_CB"
        Me.Legend_Title_CB.Size = New System.Drawing.Size(49, 17)
        Me.Legend_Title_CB.TabIndex = 3
        Me.Legend_Title_CB.Text = "Title:"
        Me.Legend_Title_CB.UseVisualStyleBackColor = True
        '
        'Legend_YAxis_CB
        '
        Me.Legend_YAxis_CB.AutoSize = True
        Me.Legend_YAxis_CB.Location = New System.Drawing.Point(10, 50)
        Me.Legend_YAxis_CB.Name = "Legend_YAxis_CB"
        Me.Legend_YAxis_CB.Size = New System.Drawing.Size(58, 17)
        Me.Legend_YAxis_CB.TabIndex = 2
        Me.Legend_YAxis_CB.Text = "Y Axis:"
        Me.Legend_YAxis_CB.UseVisualStyleBackColor = True
        '
        'Legend_XAxis_CB
        '
        Me.Legend_XAxis_CB.AutoSize = True
        Me.Legend_XAxis_CB.Location = New System.Drawing.Point(10, 21)
        Me.Legend_XAxis_CB.Name = "Legend_XAxis_CB"
        Me.Legend_XAxis_CB.Size = New System.Drawing.Size(58, 17)
        Me.Legend_XAxis_CB.TabIndex = 1
        Me.Legend_XAxis_CB.Text = "X Axis:"
        Me.Legend_XAxis_CB.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.FormTab)
        Me.TabControl1.Controls.Add(Me.AxesTab)
        Me.TabControl1.Controls.Add(Me.GridTab)
        Me.TabControl1.Location = New System.Drawing.Point(3, 2)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(483, 249)
        Me.TabControl1.TabIndex = 6
        '
        'ObsWinPropertiesForm
        '
        Me.AcceptButton = Me.OK_Btn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Btn
        Me.ClientSize = New System.Drawing.Size(488, 286)
        Me.Controls.Add(Me.SaveAsDefault_Btn)
        Me.Controls.Add(Me.LoadDefault_Btn)
        Me.Controls.Add(Me.Cancel_Btn)
        Me.Controls.Add(Me.Apply_Btn)
        Me.Controls.Add(Me.OK_Btn)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ObsWinPropertiesForm"
        Me.Text = "Properties of ObsWin #"
        Me.GridTab.ResumeLayout(False)
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        CType(Me.Tics_LengthY_UD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Tics_LengthX_UD, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TicsFormat_GB.ResumeLayout(False)
        Me.TicsFormat_GB.PerformLayout()
        CType(Me.Tics_Size_UD, System.ComponentModel.ISupportInitialize).EndInit()
        Me.AxesTab.ResumeLayout(False)
        Me.AxesTab.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.FormTab.ResumeLayout(False)
        Me.FormTab.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.Legend_GB.ResumeLayout(False)
        Me.Legend_GB.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SaveAsDefault_Btn As System.Windows.Forms.Button
    Friend WithEvents LoadDefault_Btn As System.Windows.Forms.Button
    Friend WithEvents Cancel_Btn As System.Windows.Forms.Button
    Friend WithEvents Apply_Btn As System.Windows.Forms.Button
    Friend WithEvents OK_Btn As System.Windows.Forms.Button
    Friend WithEvents GridTab As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Tics_LengthY_UD As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Tics_LengthX_UD As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents TicsFormat_GB As System.Windows.Forms.GroupBox
    Friend WithEvents Tics_Color_Lbl As System.Windows.Forms.Label
    Friend WithEvents TicsFormat_Style_Lbl As System.Windows.Forms.Label
    Friend WithEvents Tics_Size_UD As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents AxesTab As System.Windows.Forms.TabPage
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents YAxisScale_ReverseY_CB As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents YAxisScale_Max_TB As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents YAxisScale_Min_TB As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents XAxisScale_Max_TB As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents XAxisScale_Min_TB As System.Windows.Forms.TextBox
    Friend WithEvents FormTab As System.Windows.Forms.TabPage
    Friend WithEvents Blue_Lbl As System.Windows.Forms.Label
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents ObservationInfoCallOut_CB As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Toolbar_Show_CB As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Style_Color_Btn As System.Windows.Forms.Button
    Friend WithEvents Style_Own_RB As System.Windows.Forms.RadioButton
    Friend WithEvents Style_Classic_RB As System.Windows.Forms.RadioButton
    Friend WithEvents Style_Windows_RB As System.Windows.Forms.RadioButton
    Friend WithEvents Legend_GB As System.Windows.Forms.GroupBox
    Friend WithEvents Legend_MouseLabel_Font_Btn As System.Windows.Forms.Button
    Friend WithEvents Legend_Title_Font_Btn As System.Windows.Forms.Button
    Friend WithEvents Legend_YAxis_Font_Btn As System.Windows.Forms.Button
    Friend WithEvents Legend_XAxis_Font_Btn As System.Windows.Forms.Button
    Friend WithEvents Legend_Title_TB As System.Windows.Forms.TextBox
    Friend WithEvents Legend_YAxis_TB As System.Windows.Forms.TextBox
    Friend WithEvents Legend_XAxis_TB As System.Windows.Forms.TextBox
    Friend WithEvents Legend_MouseCoordVisible_CB As System.Windows.Forms.CheckBox
    Friend WithEvents Legend_Title_CB As System.Windows.Forms.CheckBox
    Friend WithEvents Legend_YAxis_CB As System.Windows.Forms.CheckBox
    Friend WithEvents Legend_XAxis_CB As System.Windows.Forms.CheckBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
End Class
