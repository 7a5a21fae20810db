Imports System.IO
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' Excel report of the synthetic field through the Excel stand-in, as Photometry > Report Settings... selects it;
''' the aperture tools on one frame of the field; the star-limit suggestion of the settings window.
''' </summary>
<Collection("Program windows")>
Public Class ApertureAndExcelTests
    Implements IDisposable

    Private ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "ApertureAndExcelTests_" & Guid.NewGuid.ToString("N"))
    Private Const ExcelKey As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\excel.exe"

    <Fact>
    Public Sub ExcelReportHoldsTheVariablesMagnitudes()
        Dim Night = PhotometryTests.PrepareField(Root)
        ' Excel counts as installed when its App Paths key stands; Mono keeps that key under MONO_REGISTRY_PATH.
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Root, "registry"))
        Registry.LocalMachine.CreateSubKey(ExcelKey).Close()
        Try
            Assert.True(Global.PhotoRT.Base.IsExcelInstalled())
            File.WriteAllBytes(Path.Combine(Main.DocumentsFolder, "Excel report template.xlsx"), {})
            Main.BatchMode = False
            ClickMenu(Main, "ReportSettingsToolStripMenuItem_Click")
            Main.mReportsSettingsForm.Settings_XLSReport_CB.Checked = True
            Main.mReportsSettingsForm.Close()
            Main.BatchMode = True
            Assert.True(New Global.PhotoRT.CommandLineInterpreter().Photometry(New Specialized.NameValueCollection From {{"-SF", Night}, {"-CM", "False"}, {"-V", "False"}}))
        Finally
            Registry.LocalMachine.DeleteSubKey(ExcelKey, False)
        End Try

        ' The stand-in saves the sheet's values beside the workbook; observation rows: file, target, JD, magnitude, ...
        Dim Saved = Directory.GetFiles(Night, "*.values.csv", SearchOption.AllDirectories).Single
        Dim Rows = File.ReadAllLines(Saved).Where(Function(l) l.StartsWith("frame")).Select(Function(l) l.Split(","c)).ToList
        Assert.Equal(PhotometryTests.VarMags.Length, Rows.Count)
        For Each r In Rows
            Dim Frame = CInt(Math.Round((Double.Parse(r(2), Globalization.CultureInfo.InvariantCulture) - 2460371.4) / 0.01))
            Assert.InRange(Double.Parse(r(3), Globalization.CultureInfo.InvariantCulture), PhotometryTests.VarMags(Frame) - 0.05, PhotometryTests.VarMags(Frame) + 0.05)
        Next
    End Sub

    ''' <summary>An ID card window on one frame of the field, solved from its header's WCS, as the active window.</summary>
    Private Function OpenCardOnFrame() As Global.PhotoRT.IDCardForm
        Directory.CreateDirectory(Root)
        ' The settings as the program's start reads them: unset values take the program's defaults.
        Main.PM.PhoransoSettingsFile = Path.Combine(Root, "PhoransoSettings.xml")
        Main.PM.WriteMemoryToTempFile(Main.PM.PhoransoSettingsFile)
        Main.PM.ReadMemoryFromFile()
        Dim Image = Path.Combine(Root, "frame.fits")
        WriteFrame(Image, 12.0, 2460371.4, 1)
        Dim Card As New Global.PhotoRT.IDCardForm
        Card.Initialize(False, False)
        Assert.True(Card.LoadFitsImage(Image, Main.PM))
        Main.PM.MainLevel.SkipSolving = True
        Card.SolveClickInternal()
        For Each Results In Application.OpenForms.OfType(Of Global.PhotoRT.SolverResultsForm).ToList : Results.Close() : Next
        Card.Activate()
        Assert.Same(Card, Main.ActiveMdiChild)
        Return Card
    End Function

    <Fact>
    Public Sub ManualApertureFinderFindsTheClickedStarAndItsOptimalRadius()
        Dim Card = OpenCardOnFrame()
        Try
            ClickMenu(Main, "ManualToolStripMenuItem_Click")
            Dim Finder = Card.mStarApertureSelectorForm
            ' A click on the image 2 pixels left of and above the variable, which shows at (199, 199)
            ' from the image's corner (FITS 200,200), hands the pixel to the finder.
            Dim At = CInt(197 * Card.FitsFile.ScaleFactor)
            GetType(Control).GetMethod("OnMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Card.Image_PB, {New MouseEventArgs(MouseButtons.Left, 1, At, At, 0)})
            ' The centroid (FITS pixels) is the star's, not the clicked pixel.
            Dim XY = Finder.StarCentroid_Lbl.Text.Split({"X:", "Y:"}, StringSplitOptions.RemoveEmptyEntries).Select(Function(v) Double.Parse(v)).ToArray
            Assert.All(XY, Sub(v) Assert.InRange(v, 199.5, 200.5))
            Finder.Close()
        Finally
            Card.Close()
        End Try
    End Sub

    <Fact>
    Public Sub AIAssistedApertureFinderShowsABrightFieldStarWithItsOptimalRadius()
        Dim Card = OpenCardOnFrame()
        Try
            ClickMenu(Main, "AIAssistedToolStripMenuItem_Click")
            Dim Finder = Card.mAIassistedStarApertureSelectorForm
            Assert.Equal(" AI computations complete", Finder.Status_TB.Text)
            ' Each bin's panel: optimal radius, sample star, X, Y, max SNR.
            Dim Shown = Function(P As Panel) P.Controls.OfType(Of Label).ToDictionary(Function(l) l.Text.Split(":"c)(0), Function(l) If(l.Text.Contains(":"), Double.Parse(l.Text.Split(":"c)(1)), 0))
            Dim Bright = Shown(Finder.Bright_Pnl), Faint = Shown(Finder.Faint_Pnl)
            Assert.Contains(Enumerable.Range(0, Stars.GetLength(0)), Function(n) Math.Abs(Stars(n, 0) - Bright("X")) <= 1 AndAlso Math.Abs(Stars(n, 1) - Bright("Y")) <= 1)
            Assert.True(Bright("Max SNR") > Faint("Max SNR"))
            Assert.InRange(Bright("Optimal radius"), 1.0, 15.0)
            ' The sample picture is centred on the star (seen in green: the optimal radius is drawn in red).
            Dim Picture = CType(Finder.BrightImage_PB.Image, Bitmap)
            Assert.True((From dx In Enumerable.Range(-5, 11) From dy In Enumerable.Range(-5, 11) Select Picture.GetPixel(Picture.Width \ 2 + dx, Picture.Height \ 2 + dy).G).Max() > 200)
            Finder.Close()
        Finally
            Card.Close()
        End Try
    End Sub

    <Fact>
    Public Sub RingsetViewerMeasuresTheStarUnderThePointer()
        Dim Card = OpenCardOnFrame()
        Try
            ClickMenu(Main, "ApertureViewer_TSMI_Click")
            Dim Viewer = Card.ApertureToolForm
            Assert.True(Card.ApertureToolFormVisible)
            ' The window made large enough to show the image.
            Card.Size = New Size(800, 700)
            ' The pointer 2 pixels off the variable (FITS 200,200): the rings snap to the star.
            Dim At = CInt(198 * Card.FitsFile.ScaleFactor)
            GetType(Control).GetMethod("OnMouseMove", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Card.Image_PB, {New MouseEventArgs(MouseButtons.None, 0, At, At, 0)})
            ' The next paint of the image draws the rings and measures inside them.
            Assert.True(WaitFor(Function() Viewer.OtherCenter_Lbl.Text = "Aperture center: (200, 200)", 10))
            Assert.InRange(Double.Parse(Viewer.BGMedian_Lbl.Text.Split(":"c)(1)), Sky - 5, Sky + 5)
            Assert.True(Double.Parse(Viewer.OtherSNR_Lbl.Text.Split(":"c)(1)) > 50)
            Viewer.Close()
        Finally
            Card.Close()
        End Try
    End Sub

    <Fact>
    Public Sub StarLimitSuggestionIsKeptInTheSettings()
        Directory.CreateDirectory(Root)
        Main.PM.PhoransoSettingsFile = Path.Combine(Root, "PhoransoSettings.xml")
        Main.PM.WriteMemoryToTempFile(Main.PM.PhoransoSettingsFile)
        Dim Settings As Global.PhotoRT.GlobalSettingsForm
        ' With no ASTAP installed the settings window asks for its path: answered.
        Using Answer As New ModalAnswerer
            ClickMenu(Main, "SettingsToolStripMenuItem_Click")
            Settings = Main.mGlobalSettingsForm
        End Using
        Try
            Settings.TabControl1.SelectedTab = Settings.Miscellaneous_TP
            Settings.Settings_StarLimitSuggestion_Btn.PerformClick()
            Dim Suggestion = Application.OpenForms.OfType(Of Global.PhotoRT.StarLimitSuggestionForm).Single
            ' "... suggests to use N stars based on your PC configuration", N from the timed fits, in tens.
            Dim N = CInt(Suggestion.Suggestion_Lbl.Text.Split(" "c)(4))
            Assert.True(N > 0 AndAlso N Mod 10 = 0)
            Suggestion.UseSuggestion_Btn.PerformClick()
            Assert.Equal(N.ToString, Settings.Settings_OptimizeFWHM_TB.Text)
            Dim Kept As New Global.PhotoRT.PersistentMemory With {.PhoransoSettingsFile = Main.PM.PhoransoSettingsFile}
            Kept.ReadMemoryFromFile()
            Assert.Equal(N, Kept.MainLevel.OptimizeFWHMmaxStars)
        Finally
            Settings.Close()
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        PhotometryTests.RemoveField(Root)
    End Sub
End Class
