<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class SolverResultsForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SolverResultsForm))
        Me.Solver_GB = New System.Windows.Forms.GroupBox()
        Me.MatchedStarsAvgResidual_TB = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.NbrOfMatchedStars_TB = New System.Windows.Forms.TextBox()
        Me.NbrOfMatchedStars_Lbl = New System.Windows.Forms.Label()
        Me.NbrOfCatalogStars_TB = New System.Windows.Forms.TextBox()
        Me.NbrOfCatalogStars_Lbl = New System.Windows.Forms.Label()
        Me.NbrOfExtractedStars_TB = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.PhotometricCatalog_TB = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.AstrometricCatalog_TB = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.AstrometricSolver_TB = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.FWHMcount_Lbl = New System.Windows.Forms.Label()
        Me.FWHM_TB = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.RollAngle_TB = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.PixelScale_TB = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Size_TB = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.CenterDec_TB = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.CenterRA_TB = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Close_Btn = New System.Windows.Forms.Button()
        Me.Solver_GB.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Solver_GB
        '
        Me.Solver_GB.Controls.Add(Me.MatchedStarsAvgResidual_TB)
        Me.Solver_GB.Controls.Add(Me.Label7)
        Me.Solver_GB.Controls.Add(Me.NbrOfMatchedStars_TB)
        Me.Solver_GB.Controls.Add(Me.NbrOfMatchedStars_Lbl)
        Me.Solver_GB.Controls.Add(Me.NbrOfCatalogStars_TB)
        Me.Solver_GB.Controls.Add(Me.NbrOfCatalogStars_Lbl)
        Me.Solver_GB.Controls.Add(Me.NbrOfExtractedStars_TB)
        Me.Solver_GB.Controls.Add(Me.Label4)
        Me.Solver_GB.Controls.Add(Me.PhotometricCatalog_TB)
        Me.Solver_GB.Controls.Add(Me.Label3)
        Me.Solver_GB.Controls.Add(Me.AstrometricCatalog_TB)
        Me.Solver_GB.Controls.Add(Me.Label2)
        Me.Solver_GB.Controls.Add(Me.AstrometricSolver_TB)
        Me.Solver_GB.Controls.Add(Me.Label1)
        Me.Solver_GB.Location = New System.Drawing.Point(8, 8)
        Me.Solver_GB.Name = "Solver_GB"
        Me.Solver_GB.Size = New System.Drawing.Size(252, 199)
        Me.Solver_GB.TabIndex = 0
        Me.Solver_GB.TabStop = False
        Me.Solver_GB.Text = "Solver"
        '
        'MatchedStarsAvgResidual_TB
        '
        Me.MatchedStarsAvgResidual_TB.Location = New System.Drawing.Point(186, 168)
        Me.MatchedStarsAvgResidual_TB.Name = "MatchedStarsAvgResidual_TB"
        Me.MatchedStarsAvgResidual_TB.ReadOnly = True
        Me.MatchedStarsAvgResidual_TB.Size = New System.Drawing.Size(48, 20)
        Me.MatchedStarsAvgResidual_TB.TabIndex = 15
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(6, 171)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(140, 13)
        Me.Label7.TabIndex = 14
        Me.Label7.Text = "Matched stars avg. residual:"
        '
        'NbrOfMatchedStars_TB
        '
        Me.NbrOfMatchedStars_TB.Location = New System.Drawing.Point(186, 143)
        Me.NbrOfMatchedStars_TB.Name = "NbrOfMatchedStars_TB"
        Me.NbrOfMatchedStars_TB.ReadOnly = True
        Me.NbrOfMatchedStars_TB.Size = New System.Drawing.Size(48, 20)
        Me.NbrOfMatchedStars_TB.TabIndex = 13
        '
        'NbrOfMatchedStars_Lbl
        '
        Me.NbrOfMatchedStars_Lbl.AutoSize = True
        Me.NbrOfMatchedStars_Lbl.Location = New System.Drawing.Point(6, 146)
        Me.NbrOfMatchedStars_Lbl.Name = "NbrOfMatchedStars_Lbl"
        Me.NbrOfMatchedStars_Lbl.Size = New System.Drawing.Size(146, 13)
        Me.NbrOfMatchedStars_Lbl.TabIndex = 12
        Me.NbrOfMatchedStars_Lbl.Text = "Nbr of matched UCAC4 stars:"
        '
        'NbrOfCatalogStars_TB
        '
        Me.NbrOfCatalogStars_TB.Location = New System.Drawing.Point(186, 118)
        Me.NbrOfCatalogStars_TB.Name = "NbrOfCatalogStars_TB"
        Me.NbrOfCatalogStars_TB.ReadOnly = True
        Me.NbrOfCatalogStars_TB.Size = New System.Drawing.Size(48, 20)
        Me.NbrOfCatalogStars_TB.TabIndex = 11
        '
        'NbrOfCatalogStars_Lbl
        '
        Me.NbrOfCatalogStars_Lbl.AutoSize = True
        Me.NbrOfCatalogStars_Lbl.Location = New System.Drawing.Point(6, 121)
        Me.NbrOfCatalogStars_Lbl.Name = "NbrOfCatalogStars_Lbl"
        Me.NbrOfCatalogStars_Lbl.Size = New System.Drawing.Size(140, 13)
        Me.NbrOfCatalogStars_Lbl.TabIndex = 10
        Me.NbrOfCatalogStars_Lbl.Text = "Nbr of UCAC4 catalog stars:"
        '
        'NbrOfExtractedStars_TB
        '
        Me.NbrOfExtractedStars_TB.Location = New System.Drawing.Point(186, 93)
        Me.NbrOfExtractedStars_TB.Name = "NbrOfExtractedStars_TB"
        Me.NbrOfExtractedStars_TB.ReadOnly = True
        Me.NbrOfExtractedStars_TB.Size = New System.Drawing.Size(48, 20)
        Me.NbrOfExtractedStars_TB.TabIndex = 9
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 96)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(111, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Nbr of extracted stars:"
        '
        'PhotometricCatalog_TB
        '
        Me.PhotometricCatalog_TB.Location = New System.Drawing.Point(140, 68)
        Me.PhotometricCatalog_TB.Name = "PhotometricCatalog_TB"
        Me.PhotometricCatalog_TB.ReadOnly = True
        Me.PhotometricCatalog_TB.Size = New System.Drawing.Size(94, 20)
        Me.PhotometricCatalog_TB.TabIndex = 7
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 71)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(104, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Photometric catalog:"
        '
        'AstrometricCatalog_TB
        '
        Me.AstrometricCatalog_TB.Location = New System.Drawing.Point(140, 43)
        Me.AstrometricCatalog_TB.Name = "AstrometricCatalog_TB"
        Me.AstrometricCatalog_TB.ReadOnly = True
        Me.AstrometricCatalog_TB.Size = New System.Drawing.Size(94, 20)
        Me.AstrometricCatalog_TB.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 46)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Astrometric catalog:"
        '
        'AstrometricSolver_TB
        '
        Me.AstrometricSolver_TB.Location = New System.Drawing.Point(110, 18)
        Me.AstrometricSolver_TB.Name = "AstrometricSolver_TB"
        Me.AstrometricSolver_TB.ReadOnly = True
        Me.AstrometricSolver_TB.Size = New System.Drawing.Size(124, 20)
        Me.AstrometricSolver_TB.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 21)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(69, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Solver name:"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.FWHMcount_Lbl)
        Me.GroupBox2.Controls.Add(Me.FWHM_TB)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.RollAngle_TB)
        Me.GroupBox2.Controls.Add(Me.Label12)
        Me.GroupBox2.Controls.Add(Me.PixelScale_TB)
        Me.GroupBox2.Controls.Add(Me.Label11)
        Me.GroupBox2.Controls.Add(Me.Size_TB)
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Controls.Add(Me.CenterDec_TB)
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Controls.Add(Me.CenterRA_TB)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Location = New System.Drawing.Point(276, 8)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(190, 199)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Image"
        '
        'FWHMcount_Lbl
        '
        Me.FWHMcount_Lbl.AutoSize = True
        Me.FWHMcount_Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FWHMcount_Lbl.Location = New System.Drawing.Point(85, 166)
        Me.FWHMcount_Lbl.Name = "FWHMcount_Lbl"
        Me.FWHMcount_Lbl.Size = New System.Drawing.Size(103, 12)
        Me.FWHMcount_Lbl.TabIndex = 29
        Me.FWHMcount_Lbl.Text = "(based on max 20 stars)"
        '
        'FWHM_TB
        '
        Me.FWHM_TB.Location = New System.Drawing.Point(88, 143)
        Me.FWHM_TB.Name = "FWHM_TB"
        Me.FWHM_TB.ReadOnly = True
        Me.FWHM_TB.Size = New System.Drawing.Size(54, 20)
        Me.FWHM_TB.TabIndex = 27
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 146)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(69, 13)
        Me.Label5.TabIndex = 26
        Me.Label5.Text = "Avg. FWHM:"
        '
        'RollAngle_TB
        '
        Me.RollAngle_TB.Location = New System.Drawing.Point(88, 118)
        Me.RollAngle_TB.Name = "RollAngle_TB"
        Me.RollAngle_TB.ReadOnly = True
        Me.RollAngle_TB.Size = New System.Drawing.Size(87, 20)
        Me.RollAngle_TB.TabIndex = 25
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(6, 121)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(57, 13)
        Me.Label12.TabIndex = 24
        Me.Label12.Text = "Roll angle:"
        '
        'PixelScale_TB
        '
        Me.PixelScale_TB.Location = New System.Drawing.Point(88, 93)
        Me.PixelScale_TB.Name = "PixelScale_TB"
        Me.PixelScale_TB.ReadOnly = True
        Me.PixelScale_TB.Size = New System.Drawing.Size(87, 20)
        Me.PixelScale_TB.TabIndex = 23
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(6, 96)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(60, 13)
        Me.Label11.TabIndex = 22
        Me.Label11.Text = "Pixel scale:"
        '
        'Size_TB
        '
        Me.Size_TB.Location = New System.Drawing.Point(88, 68)
        Me.Size_TB.Name = "Size_TB"
        Me.Size_TB.ReadOnly = True
        Me.Size_TB.Size = New System.Drawing.Size(87, 20)
        Me.Size_TB.TabIndex = 21
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(6, 71)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(30, 13)
        Me.Label10.TabIndex = 20
        Me.Label10.Text = "Size:"
        '
        'CenterDec_TB
        '
        Me.CenterDec_TB.Location = New System.Drawing.Point(88, 43)
        Me.CenterDec_TB.Name = "CenterDec_TB"
        Me.CenterDec_TB.ReadOnly = True
        Me.CenterDec_TB.Size = New System.Drawing.Size(87, 20)
        Me.CenterDec_TB.TabIndex = 19
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(6, 46)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(64, 13)
        Me.Label9.TabIndex = 18
        Me.Label9.Text = "Center Dec:"
        '
        'CenterRA_TB
        '
        Me.CenterRA_TB.Location = New System.Drawing.Point(88, 18)
        Me.CenterRA_TB.Name = "CenterRA_TB"
        Me.CenterRA_TB.ReadOnly = True
        Me.CenterRA_TB.Size = New System.Drawing.Size(87, 20)
        Me.CenterRA_TB.TabIndex = 17
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(6, 21)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(59, 13)
        Me.Label8.TabIndex = 16
        Me.Label8.Text = "Center RA:"
        '
        'Close_Btn
        '
        Me.Close_Btn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close_Btn.Location = New System.Drawing.Point(204, 218)
        Me.Close_Btn.Name = "Close_Btn"
        Me.Close_Btn.Size = New System.Drawing.Size(75, 23)
        Me.Close_Btn.TabIndex = 2
        Me.Close_Btn.Text = "Close"
        Me.Close_Btn.UseVisualStyleBackColor = True
        '
        'SolverResultsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Close_Btn
        Me.ClientSize = New System.Drawing.Size(479, 248)
        Me.Controls.Add(Me.Close_Btn)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.Solver_GB)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SolverResultsForm"
        Me.Text = "Solver results for"
        Me.Solver_GB.ResumeLayout(False)
        Me.Solver_GB.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Solver_GB As GroupBox
    Friend WithEvents MatchedStarsAvgResidual_TB As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents NbrOfMatchedStars_TB As TextBox
    Friend WithEvents NbrOfMatchedStars_Lbl As Label
    Friend WithEvents NbrOfCatalogStars_TB As TextBox
    Friend WithEvents NbrOfCatalogStars_Lbl As Label
    Friend WithEvents NbrOfExtractedStars_TB As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents PhotometricCatalog_TB As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents AstrometricCatalog_TB As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents AstrometricSolver_TB As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents RollAngle_TB As TextBox
    Friend WithEvents Label12 As Label
    Friend WithEvents PixelScale_TB As TextBox
    Friend WithEvents Label11 As Label
    Friend WithEvents Size_TB As TextBox
    Friend WithEvents Label10 As Label
    Friend WithEvents CenterDec_TB As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents CenterRA_TB As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents Close_Btn As Button
    Friend WithEvents Label5 As Label
    Friend WithEvents FWHM_TB As TextBox
    Friend WithEvents FWHMcount_Lbl As Label
End Class
