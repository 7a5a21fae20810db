<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class IDCardEditStarForm
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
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

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(IDCardEditStarForm))
        Me.RefStarsSU_Lbl = New System.Windows.Forms.Label()
        Me.RefStarsU_Lbl = New System.Windows.Forms.Label()
        Me.RefStarsMagU_Lbl = New System.Windows.Forms.Label()
        Me.RefStarsU_TB = New System.Windows.Forms.TextBox()
        Me.RefStarsSU_TB = New System.Windows.Forms.TextBox()
        Me.RefStarsMagSU_Lbl = New System.Windows.Forms.Label()
        Me.RefStarsSelectedForPhotometry_CB = New System.Windows.Forms.CheckBox()
        Me.RefStarsComment_TB = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.RefStarsSZ_Lbl = New System.Windows.Forms.Label()
        Me.RefStarsSI_Lbl = New System.Windows.Forms.Label()
        Me.RefStarsSR_Lbl = New System.Windows.Forms.Label()
        Me.RefStarsSG_Lbl = New System.Windows.Forms.Label()
        Me.RefStarsI_Lbl = New System.Windows.Forms.Label()
        Me.RefStarsR_Lbl = New System.Windows.Forms.Label()
        Me.RefStarsV_Lbl = New System.Windows.Forms.Label()
        Me.RefStarsB_Lbl = New System.Windows.Forms.Label()
        Me.RefStarsAAVSOLbl_TB = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.RefStarsMagB_Lbl = New System.Windows.Forms.Label()
        Me.RefStarsB_TB = New System.Windows.Forms.TextBox()
        Me.RefStarsMagV_Lbl = New System.Windows.Forms.Label()
        Me.RefStarsSZ_TB = New System.Windows.Forms.TextBox()
        Me.RefStarsV_TB = New System.Windows.Forms.TextBox()
        Me.RefStarsMagSZ_Lbl = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.RefStarsSI_TB = New System.Windows.Forms.TextBox()
        Me.RefStarsCoordinates_TB = New System.Windows.Forms.TextBox()
        Me.RefStarsMagSI_Lbl = New System.Windows.Forms.Label()
        Me.RefStarsSR_TB = New System.Windows.Forms.TextBox()
        Me.RefstarsMagSR_Lbl = New System.Windows.Forms.Label()
        Me.RefStarsMagBmV_Lbl = New System.Windows.Forms.Label()
        Me.RefStarsSG_TB = New System.Windows.Forms.TextBox()
        Me.RefStarsBmV_TB = New System.Windows.Forms.TextBox()
        Me.RefStarsMagSG_Lbl = New System.Windows.Forms.Label()
        Me.RefStarsMagR_Lbl = New System.Windows.Forms.Label()
        Me.RefStarsI_TB = New System.Windows.Forms.TextBox()
        Me.RefStarsR_TB = New System.Windows.Forms.TextBox()
        Me.RefStarsMagI_Lbl = New System.Windows.Forms.Label()
        Me.Apply_Btn = New System.Windows.Forms.Button()
        Me.RefStars_TB = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'RefStarsSU_Lbl
        '
        Me.RefStarsSU_Lbl.AutoSize = True
        Me.RefStarsSU_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsSU_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsSU_Lbl.Location = New System.Drawing.Point(337, 78)
        Me.RefStarsSU_Lbl.Name = "RefStarsSU_Lbl"
        Me.RefStarsSU_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.RefStarsSU_Lbl.TabIndex = 102
        Me.RefStarsSU_Lbl.Text = "APASS DR10"
        '
        'RefStarsU_Lbl
        '
        Me.RefStarsU_Lbl.AutoSize = True
        Me.RefStarsU_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsU_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsU_Lbl.Location = New System.Drawing.Point(129, 79)
        Me.RefStarsU_Lbl.Name = "RefStarsU_Lbl"
        Me.RefStarsU_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.RefStarsU_Lbl.TabIndex = 101
        Me.RefStarsU_Lbl.Text = "APASS DR10"
        '
        'RefStarsMagU_Lbl
        '
        Me.RefStarsMagU_Lbl.AutoSize = True
        Me.RefStarsMagU_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsMagU_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsMagU_Lbl.Location = New System.Drawing.Point(13, 78)
        Me.RefStarsMagU_Lbl.Name = "RefStarsMagU_Lbl"
        Me.RefStarsMagU_Lbl.Size = New System.Drawing.Size(20, 13)
        Me.RefStarsMagU_Lbl.TabIndex = 98
        Me.RefStarsMagU_Lbl.Text = "U:"
        '
        'RefStarsU_TB
        '
        Me.RefStarsU_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsU_TB.Location = New System.Drawing.Point(35, 75)
        Me.RefStarsU_TB.Name = "RefStarsU_TB"
        Me.RefStarsU_TB.Size = New System.Drawing.Size(88, 20)
        Me.RefStarsU_TB.TabIndex = 97
        '
        'RefStarsSU_TB
        '
        Me.RefStarsSU_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsSU_TB.Location = New System.Drawing.Point(243, 74)
        Me.RefStarsSU_TB.Name = "RefStarsSU_TB"
        Me.RefStarsSU_TB.Size = New System.Drawing.Size(88, 20)
        Me.RefStarsSU_TB.TabIndex = 99
        '
        'RefStarsMagSU_Lbl
        '
        Me.RefStarsMagSU_Lbl.AutoSize = True
        Me.RefStarsMagSU_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsMagSU_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsMagSU_Lbl.Location = New System.Drawing.Point(221, 78)
        Me.RefStarsMagSU_Lbl.Name = "RefStarsMagSU_Lbl"
        Me.RefStarsMagSU_Lbl.Size = New System.Drawing.Size(18, 13)
        Me.RefStarsMagSU_Lbl.TabIndex = 100
        Me.RefStarsMagSU_Lbl.Text = "u:"
        '
        'RefStarsSelectedForPhotometry_CB
        '
        Me.RefStarsSelectedForPhotometry_CB.AutoSize = True
        Me.RefStarsSelectedForPhotometry_CB.ForeColor = System.Drawing.Color.Black
        Me.RefStarsSelectedForPhotometry_CB.Location = New System.Drawing.Point(16, 234)
        Me.RefStarsSelectedForPhotometry_CB.Name = "RefStarsSelectedForPhotometry_CB"
        Me.RefStarsSelectedForPhotometry_CB.Size = New System.Drawing.Size(138, 17)
        Me.RefStarsSelectedForPhotometry_CB.TabIndex = 96
        Me.RefStarsSelectedForPhotometry_CB.Text = "Selected for photometry"
        Me.RefStarsSelectedForPhotometry_CB.UseVisualStyleBackColor = True
        '
        'RefStarsComment_TB
        '
        Me.RefStarsComment_TB.Location = New System.Drawing.Point(243, 204)
        Me.RefStarsComment_TB.Name = "RefStarsComment_TB"
        Me.RefStarsComment_TB.Size = New System.Drawing.Size(190, 20)
        Me.RefStarsComment_TB.TabIndex = 95
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label13.Location = New System.Drawing.Point(181, 206)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(57, 13)
        Me.Label13.TabIndex = 94
        Me.Label13.Text = "Comment: "
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label10.Location = New System.Drawing.Point(21, 57)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(37, 9)
        Me.Label10.TabIndex = 69
        Me.Label10.Text = "(J2000.0)"
        '
        'RefStarsSZ_Lbl
        '
        Me.RefStarsSZ_Lbl.AutoSize = True
        Me.RefStarsSZ_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsSZ_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsSZ_Lbl.Location = New System.Drawing.Point(337, 180)
        Me.RefStarsSZ_Lbl.Name = "RefStarsSZ_Lbl"
        Me.RefStarsSZ_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.RefStarsSZ_Lbl.TabIndex = 93
        Me.RefStarsSZ_Lbl.Text = "APASS DR10"
        '
        'RefStarsSI_Lbl
        '
        Me.RefStarsSI_Lbl.AutoSize = True
        Me.RefStarsSI_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsSI_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsSI_Lbl.Location = New System.Drawing.Point(337, 156)
        Me.RefStarsSI_Lbl.Name = "RefStarsSI_Lbl"
        Me.RefStarsSI_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.RefStarsSI_Lbl.TabIndex = 92
        Me.RefStarsSI_Lbl.Text = "APASS DR10"
        '
        'RefStarsSR_Lbl
        '
        Me.RefStarsSR_Lbl.AutoSize = True
        Me.RefStarsSR_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsSR_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsSR_Lbl.Location = New System.Drawing.Point(337, 130)
        Me.RefStarsSR_Lbl.Name = "RefStarsSR_Lbl"
        Me.RefStarsSR_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.RefStarsSR_Lbl.TabIndex = 91
        Me.RefStarsSR_Lbl.Text = "APASS DR10"
        '
        'RefStarsSG_Lbl
        '
        Me.RefStarsSG_Lbl.AutoSize = True
        Me.RefStarsSG_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsSG_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsSG_Lbl.Location = New System.Drawing.Point(337, 104)
        Me.RefStarsSG_Lbl.Name = "RefStarsSG_Lbl"
        Me.RefStarsSG_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.RefStarsSG_Lbl.TabIndex = 90
        Me.RefStarsSG_Lbl.Text = "APASS DR10"
        '
        'RefStarsI_Lbl
        '
        Me.RefStarsI_Lbl.AutoSize = True
        Me.RefStarsI_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsI_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsI_Lbl.Location = New System.Drawing.Point(129, 182)
        Me.RefStarsI_Lbl.Name = "RefStarsI_Lbl"
        Me.RefStarsI_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.RefStarsI_Lbl.TabIndex = 89
        Me.RefStarsI_Lbl.Text = "APASS DR10"
        '
        'RefStarsR_Lbl
        '
        Me.RefStarsR_Lbl.AutoSize = True
        Me.RefStarsR_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsR_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsR_Lbl.Location = New System.Drawing.Point(129, 156)
        Me.RefStarsR_Lbl.Name = "RefStarsR_Lbl"
        Me.RefStarsR_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.RefStarsR_Lbl.TabIndex = 88
        Me.RefStarsR_Lbl.Text = "APASS DR10"
        '
        'RefStarsV_Lbl
        '
        Me.RefStarsV_Lbl.AutoSize = True
        Me.RefStarsV_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsV_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsV_Lbl.Location = New System.Drawing.Point(129, 130)
        Me.RefStarsV_Lbl.Name = "RefStarsV_Lbl"
        Me.RefStarsV_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.RefStarsV_Lbl.TabIndex = 87
        Me.RefStarsV_Lbl.Text = "APASS DR10"
        '
        'RefStarsB_Lbl
        '
        Me.RefStarsB_Lbl.AutoSize = True
        Me.RefStarsB_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsB_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsB_Lbl.Location = New System.Drawing.Point(129, 105)
        Me.RefStarsB_Lbl.Name = "RefStarsB_Lbl"
        Me.RefStarsB_Lbl.Size = New System.Drawing.Size(63, 12)
        Me.RefStarsB_Lbl.TabIndex = 86
        Me.RefStarsB_Lbl.Text = "APASS DR10"
        '
        'RefStarsAAVSOLbl_TB
        '
        Me.RefStarsAAVSOLbl_TB.Location = New System.Drawing.Point(330, 32)
        Me.RefStarsAAVSOLbl_TB.Name = "RefStarsAAVSOLbl_TB"
        Me.RefStarsAAVSOLbl_TB.ReadOnly = True
        Me.RefStarsAAVSOLbl_TB.Size = New System.Drawing.Size(103, 20)
        Me.RefStarsAAVSOLbl_TB.TabIndex = 84
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.ForeColor = System.Drawing.Color.Red
        Me.Label23.Location = New System.Drawing.Point(7, 16)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(47, 13)
        Me.Label23.TabIndex = 61
        Me.Label23.Text = "Name: "
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label26.Location = New System.Drawing.Point(327, 16)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(71, 13)
        Me.Label26.TabIndex = 85
        Me.Label26.Text = "AAVSO label:"
        '
        'RefStarsMagB_Lbl
        '
        Me.RefStarsMagB_Lbl.AutoSize = True
        Me.RefStarsMagB_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsMagB_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsMagB_Lbl.Location = New System.Drawing.Point(13, 104)
        Me.RefStarsMagB_Lbl.Name = "RefStarsMagB_Lbl"
        Me.RefStarsMagB_Lbl.Size = New System.Drawing.Size(19, 13)
        Me.RefStarsMagB_Lbl.TabIndex = 63
        Me.RefStarsMagB_Lbl.Text = "B:"
        '
        'RefStarsB_TB
        '
        Me.RefStarsB_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsB_TB.Location = New System.Drawing.Point(35, 101)
        Me.RefStarsB_TB.Name = "RefStarsB_TB"
        Me.RefStarsB_TB.Size = New System.Drawing.Size(88, 20)
        Me.RefStarsB_TB.TabIndex = 62
        '
        'RefStarsMagV_Lbl
        '
        Me.RefStarsMagV_Lbl.AutoSize = True
        Me.RefStarsMagV_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsMagV_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsMagV_Lbl.Location = New System.Drawing.Point(13, 130)
        Me.RefStarsMagV_Lbl.Name = "RefStarsMagV_Lbl"
        Me.RefStarsMagV_Lbl.Size = New System.Drawing.Size(19, 13)
        Me.RefStarsMagV_Lbl.TabIndex = 65
        Me.RefStarsMagV_Lbl.Text = "V:"
        '
        'RefStarsSZ_TB
        '
        Me.RefStarsSZ_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsSZ_TB.Location = New System.Drawing.Point(243, 176)
        Me.RefStarsSZ_TB.Name = "RefStarsSZ_TB"
        Me.RefStarsSZ_TB.Size = New System.Drawing.Size(88, 20)
        Me.RefStarsSZ_TB.TabIndex = 82
        '
        'RefStarsV_TB
        '
        Me.RefStarsV_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsV_TB.Location = New System.Drawing.Point(35, 126)
        Me.RefStarsV_TB.Name = "RefStarsV_TB"
        Me.RefStarsV_TB.Size = New System.Drawing.Size(88, 20)
        Me.RefStarsV_TB.TabIndex = 64
        '
        'RefStarsMagSZ_Lbl
        '
        Me.RefStarsMagSZ_Lbl.AutoSize = True
        Me.RefStarsMagSZ_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsMagSZ_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsMagSZ_Lbl.Location = New System.Drawing.Point(221, 178)
        Me.RefStarsMagSZ_Lbl.Name = "RefStarsMagSZ_Lbl"
        Me.RefStarsMagSZ_Lbl.Size = New System.Drawing.Size(17, 13)
        Me.RefStarsMagSZ_Lbl.TabIndex = 83
        Me.RefStarsMagSZ_Lbl.Text = "z:"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label12.Location = New System.Drawing.Point(7, 42)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(72, 13)
        Me.Label12.TabIndex = 68
        Me.Label12.Text = "Coordinates : "
        '
        'RefStarsSI_TB
        '
        Me.RefStarsSI_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsSI_TB.Location = New System.Drawing.Point(243, 152)
        Me.RefStarsSI_TB.Name = "RefStarsSI_TB"
        Me.RefStarsSI_TB.Size = New System.Drawing.Size(88, 20)
        Me.RefStarsSI_TB.TabIndex = 80
        '
        'RefStarsCoordinates_TB
        '
        Me.RefStarsCoordinates_TB.Location = New System.Drawing.Point(91, 40)
        Me.RefStarsCoordinates_TB.Name = "RefStarsCoordinates_TB"
        Me.RefStarsCoordinates_TB.ReadOnly = True
        Me.RefStarsCoordinates_TB.Size = New System.Drawing.Size(186, 20)
        Me.RefStarsCoordinates_TB.TabIndex = 67
        '
        'RefStarsMagSI_Lbl
        '
        Me.RefStarsMagSI_Lbl.AutoSize = True
        Me.RefStarsMagSI_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsMagSI_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsMagSI_Lbl.Location = New System.Drawing.Point(221, 153)
        Me.RefStarsMagSI_Lbl.Name = "RefStarsMagSI_Lbl"
        Me.RefStarsMagSI_Lbl.Size = New System.Drawing.Size(14, 13)
        Me.RefStarsMagSI_Lbl.TabIndex = 81
        Me.RefStarsMagSI_Lbl.Text = "i:"
        '
        'RefStarsSR_TB
        '
        Me.RefStarsSR_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsSR_TB.Location = New System.Drawing.Point(243, 126)
        Me.RefStarsSR_TB.Name = "RefStarsSR_TB"
        Me.RefStarsSR_TB.Size = New System.Drawing.Size(88, 20)
        Me.RefStarsSR_TB.TabIndex = 78
        '
        'RefstarsMagSR_Lbl
        '
        Me.RefstarsMagSR_Lbl.AutoSize = True
        Me.RefstarsMagSR_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefstarsMagSR_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefstarsMagSR_Lbl.Location = New System.Drawing.Point(221, 128)
        Me.RefstarsMagSR_Lbl.Name = "RefstarsMagSR_Lbl"
        Me.RefstarsMagSR_Lbl.Size = New System.Drawing.Size(15, 13)
        Me.RefstarsMagSR_Lbl.TabIndex = 79
        Me.RefstarsMagSR_Lbl.Text = "r:"
        '
        'RefStarsMagBmV_Lbl
        '
        Me.RefStarsMagBmV_Lbl.AutoSize = True
        Me.RefStarsMagBmV_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsMagBmV_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsMagBmV_Lbl.Location = New System.Drawing.Point(1, 205)
        Me.RefStarsMagBmV_Lbl.Name = "RefStarsMagBmV_Lbl"
        Me.RefStarsMagBmV_Lbl.Size = New System.Drawing.Size(31, 13)
        Me.RefStarsMagBmV_Lbl.TabIndex = 71
        Me.RefStarsMagBmV_Lbl.Text = "B-V:"
        '
        'RefStarsSG_TB
        '
        Me.RefStarsSG_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsSG_TB.Location = New System.Drawing.Point(243, 100)
        Me.RefStarsSG_TB.Name = "RefStarsSG_TB"
        Me.RefStarsSG_TB.Size = New System.Drawing.Size(88, 20)
        Me.RefStarsSG_TB.TabIndex = 76
        '
        'RefStarsBmV_TB
        '
        Me.RefStarsBmV_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsBmV_TB.Location = New System.Drawing.Point(35, 204)
        Me.RefStarsBmV_TB.Name = "RefStarsBmV_TB"
        Me.RefStarsBmV_TB.ReadOnly = True
        Me.RefStarsBmV_TB.Size = New System.Drawing.Size(88, 20)
        Me.RefStarsBmV_TB.TabIndex = 70
        '
        'RefStarsMagSG_Lbl
        '
        Me.RefStarsMagSG_Lbl.AutoSize = True
        Me.RefStarsMagSG_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsMagSG_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsMagSG_Lbl.Location = New System.Drawing.Point(221, 104)
        Me.RefStarsMagSG_Lbl.Name = "RefStarsMagSG_Lbl"
        Me.RefStarsMagSG_Lbl.Size = New System.Drawing.Size(18, 13)
        Me.RefStarsMagSG_Lbl.TabIndex = 77
        Me.RefStarsMagSG_Lbl.Text = "g:"
        '
        'RefStarsMagR_Lbl
        '
        Me.RefStarsMagR_Lbl.AutoSize = True
        Me.RefStarsMagR_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsMagR_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsMagR_Lbl.Location = New System.Drawing.Point(13, 154)
        Me.RefStarsMagR_Lbl.Name = "RefStarsMagR_Lbl"
        Me.RefStarsMagR_Lbl.Size = New System.Drawing.Size(20, 13)
        Me.RefStarsMagR_Lbl.TabIndex = 73
        Me.RefStarsMagR_Lbl.Text = "R:"
        '
        'RefStarsI_TB
        '
        Me.RefStarsI_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsI_TB.Location = New System.Drawing.Point(35, 178)
        Me.RefStarsI_TB.Name = "RefStarsI_TB"
        Me.RefStarsI_TB.Size = New System.Drawing.Size(88, 20)
        Me.RefStarsI_TB.TabIndex = 74
        '
        'RefStarsR_TB
        '
        Me.RefStarsR_TB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsR_TB.Location = New System.Drawing.Point(35, 152)
        Me.RefStarsR_TB.Name = "RefStarsR_TB"
        Me.RefStarsR_TB.Size = New System.Drawing.Size(88, 20)
        Me.RefStarsR_TB.TabIndex = 72
        '
        'RefStarsMagI_Lbl
        '
        Me.RefStarsMagI_Lbl.AutoSize = True
        Me.RefStarsMagI_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefStarsMagI_Lbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RefStarsMagI_Lbl.Location = New System.Drawing.Point(13, 179)
        Me.RefStarsMagI_Lbl.Name = "RefStarsMagI_Lbl"
        Me.RefStarsMagI_Lbl.Size = New System.Drawing.Size(15, 13)
        Me.RefStarsMagI_Lbl.TabIndex = 75
        Me.RefStarsMagI_Lbl.Text = "I:"
        '
        'Apply_Btn
        '
        Me.Apply_Btn.Location = New System.Drawing.Point(171, 256)
        Me.Apply_Btn.Margin = New System.Windows.Forms.Padding(1)
        Me.Apply_Btn.Name = "Apply_Btn"
        Me.Apply_Btn.Size = New System.Drawing.Size(103, 22)
        Me.Apply_Btn.TabIndex = 104
        Me.Apply_Btn.Text = "Apply"
        Me.Apply_Btn.UseVisualStyleBackColor = True
        '
        'RefStars_TB
        '
        Me.RefStars_TB.Location = New System.Drawing.Point(91, 13)
        Me.RefStars_TB.Margin = New System.Windows.Forms.Padding(1)
        Me.RefStars_TB.Name = "RefStars_TB"
        Me.RefStars_TB.ReadOnly = True
        Me.RefStars_TB.Size = New System.Drawing.Size(186, 20)
        Me.RefStars_TB.TabIndex = 105
        '
        'IDCardEditStarForm
        '
        Me.AcceptButton = Me.Apply_Btn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(447, 285)
        Me.Controls.Add(Me.RefStars_TB)
        Me.Controls.Add(Me.Apply_Btn)
        Me.Controls.Add(Me.RefStarsSU_Lbl)
        Me.Controls.Add(Me.RefStarsU_Lbl)
        Me.Controls.Add(Me.RefStarsMagU_Lbl)
        Me.Controls.Add(Me.RefStarsU_TB)
        Me.Controls.Add(Me.RefStarsSU_TB)
        Me.Controls.Add(Me.RefStarsMagSU_Lbl)
        Me.Controls.Add(Me.RefStarsSelectedForPhotometry_CB)
        Me.Controls.Add(Me.RefStarsComment_TB)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.RefStarsSZ_Lbl)
        Me.Controls.Add(Me.RefStarsSI_Lbl)
        Me.Controls.Add(Me.RefStarsSR_Lbl)
        Me.Controls.Add(Me.RefStarsSG_Lbl)
        Me.Controls.Add(Me.RefStarsI_Lbl)
        Me.Controls.Add(Me.RefStarsR_Lbl)
        Me.Controls.Add(Me.RefStarsV_Lbl)
        Me.Controls.Add(Me.RefStarsB_Lbl)
        Me.Controls.Add(Me.RefStarsAAVSOLbl_TB)
        Me.Controls.Add(Me.Label23)
        Me.Controls.Add(Me.Label26)
        Me.Controls.Add(Me.RefStarsMagB_Lbl)
        Me.Controls.Add(Me.RefStarsB_TB)
        Me.Controls.Add(Me.RefStarsMagV_Lbl)
        Me.Controls.Add(Me.RefStarsSZ_TB)
        Me.Controls.Add(Me.RefStarsV_TB)
        Me.Controls.Add(Me.RefStarsMagSZ_Lbl)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.RefStarsSI_TB)
        Me.Controls.Add(Me.RefStarsCoordinates_TB)
        Me.Controls.Add(Me.RefStarsMagSI_Lbl)
        Me.Controls.Add(Me.RefStarsSR_TB)
        Me.Controls.Add(Me.RefstarsMagSR_Lbl)
        Me.Controls.Add(Me.RefStarsMagBmV_Lbl)
        Me.Controls.Add(Me.RefStarsSG_TB)
        Me.Controls.Add(Me.RefStarsBmV_TB)
        Me.Controls.Add(Me.RefStarsMagSG_Lbl)
        Me.Controls.Add(Me.RefStarsMagR_Lbl)
        Me.Controls.Add(Me.RefStarsI_TB)
        Me.Controls.Add(Me.RefStarsR_TB)
        Me.Controls.Add(Me.RefStarsMagI_Lbl)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "IDCardEditStarForm"
        Me.Text = "Edit"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents RefStarsSU_Lbl As Label
    Friend WithEvents RefStarsU_Lbl As Label
    Friend WithEvents RefStarsMagU_Lbl As Label
    Friend WithEvents RefStarsU_TB As TextBox
    Friend WithEvents RefStarsSU_TB As TextBox
    Friend WithEvents RefStarsMagSU_Lbl As Label
    Friend WithEvents RefStarsSelectedForPhotometry_CB As CheckBox
    Friend WithEvents RefStarsComment_TB As TextBox
    Friend WithEvents Label13 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents RefStarsSZ_Lbl As Label
    Friend WithEvents RefStarsSI_Lbl As Label
    Friend WithEvents RefStarsSR_Lbl As Label
    Friend WithEvents RefStarsSG_Lbl As Label
    Friend WithEvents RefStarsI_Lbl As Label
    Friend WithEvents RefStarsR_Lbl As Label
    Friend WithEvents RefStarsV_Lbl As Label
    Friend WithEvents RefStarsB_Lbl As Label
    Friend WithEvents RefStarsAAVSOLbl_TB As TextBox
    Friend WithEvents Label23 As Label
    Friend WithEvents Label26 As Label
    Friend WithEvents RefStarsMagB_Lbl As Label
    Friend WithEvents RefStarsB_TB As TextBox
    Friend WithEvents RefStarsMagV_Lbl As Label
    Friend WithEvents RefStarsSZ_TB As TextBox
    Friend WithEvents RefStarsV_TB As TextBox
    Friend WithEvents RefStarsMagSZ_Lbl As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents RefStarsSI_TB As TextBox
    Friend WithEvents RefStarsCoordinates_TB As TextBox
    Friend WithEvents RefStarsMagSI_Lbl As Label
    Friend WithEvents RefStarsSR_TB As TextBox
    Friend WithEvents RefstarsMagSR_Lbl As Label
    Friend WithEvents RefStarsMagBmV_Lbl As Label
    Friend WithEvents RefStarsSG_TB As TextBox
    Friend WithEvents RefStarsBmV_TB As TextBox
    Friend WithEvents RefStarsMagSG_Lbl As Label
    Friend WithEvents RefStarsMagR_Lbl As Label
    Friend WithEvents RefStarsI_TB As TextBox
    Friend WithEvents RefStarsR_TB As TextBox
    Friend WithEvents RefStarsMagI_Lbl As Label
    Friend WithEvents Apply_Btn As Button
    Friend WithEvents RefStars_TB As TextBox
End Class
