Imports System.IO
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' Excel and Aperture Radius reports of the synthetic field through the Excel stand-in, as Photometry > Report
''' Settings... and Photometry Settings... select them; the aperture tools on one frame of the field; the star-limit
''' suggestion of the settings window.
''' </summary>
<Collection("Program windows")>
Public Class ApertureAndExcelTests
    Implements IDisposable

    Private ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "ApertureAndExcelTests_" & Guid.NewGuid.ToString("N"))

    ''' <summary>
    ''' Excel as a user installs it for the stand-in: its App Paths key, which Mono keeps under MONO_REGISTRY_PATH,
    ''' and the report templates built beside the program, copied to the main window's Documents\Phoranso folder:
    ''' here the field's, and for a report made on a worker thread, that thread's own main window's, $HOME/Phoranso.
    ''' </summary>
    Private Sub InstallExcel()
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Root, "registry"))
        Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\excel.exe").Close()
        Assert.True(Global.PhotoRT.Base.IsExcelInstalled())
        For Each Folder In {Main.DocumentsFolder, Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Phoranso")}
            For Each Template In Directory.GetFiles(Path.GetDirectoryName(GetType(Global.PhotoRT.PhotoRT).Assembly.Location), "* template.xlsx")
                File.Copy(Template, Path.Combine(Folder, Path.GetFileName(Template)), True)
            Next
        Next
    End Sub

    <Fact>
    Public Sub ExcelReportHoldsTheVariablesMagnitudes()
        Dim Night = PhotometryTests.PrepareField(Root)
        InstallExcel()
        RunLicenceCheck()
        Main.BatchMode = False
        ClickMenu(Main, "ReportSettingsToolStripMenuItem_Click")
        Main.mReportsSettingsForm.Settings_XLSReport_CB.Checked = True
        Main.BatchMode = True
        Using Answerer As New ModalAnswerer
            Assert.True(New Global.PhotoRT.CommandLineInterpreter().Photometry(New Specialized.NameValueCollection From {{"-SF", Night}, {"-CM", "False"}, {"-V", "False"}}))
        End Using

        ' The stand-in saves the sheet's values beside the workbook; observation rows: file, target, JD, magnitude, ...
        Dim Saved = Directory.GetFiles(Night, "*.values.csv", SearchOption.AllDirectories).Single
        PhotometryTests.AssertFollowsSetMagnitudes(File.ReadAllLines(Saved).Where(Function(l) l.StartsWith("frame")).Select(Function(l) l.Split(","c).Skip(2).ToArray), True)
    End Sub

    <Fact>
    Public Sub ApertureRadiusReportOfAPhotometryWindowRunOnFiveRingsets()
        Dim Night = PhotometryTests.PrepareField(Root)
        InstallExcel()
        RunLicenceCheck()
        Main.BatchMode = False
        ' Photometry > Photometry Settings...: with no aperture mode stored, multiple ringsets show checked; 3 to 7
        ' pixels, step 1: the five ringsets the report needs.
        ClickMenu(Main, "SettingsToolStripMenuItem1_Click")
        Dim Settings = Main.mPhotometrySettingsForm
        Assert.True(Settings.Settings_MultipleRingsets_CB.Checked)
        Settings.Settings_MultipleRingsets_ToPixels_UD.Value = 7
        Settings.Settings_MultipleRingsets_FromPixels_UD.Value = 3
        Settings.Settings_MultipleRingsets_StepSize_UD.Value = 1
        Using Answerer As New ModalAnswerer
            PhotometryTests.RunPhotometryWindow(Night)
        End Using

        ' The stand-in saves the sheet's values beside the workbook: the radii, the combined scatter, the optimal radius.
        Dim Saved = File.ReadAllLines(Directory.GetFiles(Path.Combine(Night, "Reports"), "*Aperture Radius report*.values.csv").Single)
        ' Trial mode: 5 to 7 of the 8 frames.
        Assert.InRange(CInt(Saved.Single(Function(l) l.StartsWith("Aperture Radius results based on")).Split(" "c)(5)), 5, 7)
        Dim Row = Function(Name As String) Saved.Last(Function(l) l.StartsWith(Name & ",")).Split(","c).Skip(1).Where(Function(v) v.Trim <> "").Select(Function(v) Double.Parse(v, Globalization.CultureInfo.InvariantCulture)).ToArray
        Assert.Equal({3.0, 4.0, 5.0, 6.0, 7.0}, Row("Radius"))
        Assert.All(Row("Phoranso Combined stddev"), Sub(v) Assert.InRange(v, 0.0001, 0.05))
        Assert.Contains(Row("Optimal Radius").Single, Row("Radius"))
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

    ' A click on the card's image at (X, Y) in the picture's pixels; returns the finder's centroid (FITS pixels).
    Private Function ClickForCentroid(Card As IDCardForm, X As Integer, Y As Integer) As Double()
        GetType(Control).GetMethod("OnMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Card.Image_PB, {New MouseEventArgs(MouseButtons.Left, 1, X, Y, 0)})
        Return Card.mStarApertureSelectorForm.StarCentroid_Lbl.Text.Split({"X:", "Y:"}, StringSplitOptions.RemoveEmptyEntries).Select(Function(v) Double.Parse(v)).ToArray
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
            ' The centroid (FITS pixels) is the star's, not the clicked pixel.
            Dim XY = ClickForCentroid(Card, At, At)
            Assert.All(XY, Sub(v) Assert.InRange(v, 199.5, 200.5))
            ' The star profile's legend: "FWHM @ w", the full width of the star (a Gaussian of the field's Sigma:
            ' 2.355 x Sigma, about 4.2 pixels), and "= q x FWHM", the optimal radius over that width.
            Dim Legend = CType(CObj(Finder.StarProfilePanel.Controls(0)).Plot.Legend.ManualItems, IEnumerable).Cast(Of Object).Select(Function(i) CStr(i.LabelText)).ToList
            Dim FWHM = Double.Parse(Legend.Single(Function(l) l.StartsWith("FWHM @ ")).Substring(7))
            Assert.InRange(FWHM, 2 * Sigma, 2.8 * Sigma)
            Dim Optimal = Double.Parse(Legend.Single(Function(l) l.StartsWith("Optimal SNR radius @ ")).Substring(21))
            Assert.InRange(Double.Parse(Legend.Single(Function(l) l.StartsWith("= ")).Split(" "c)(1).TrimEnd("x"c)), Optimal / FWHM - 0.15, Optimal / FWHM + 0.15)
            ' A second click measures anew: the cutout shown until then and the zoomed image it was cut
            ' from are released (a released bitmap has no size), and the new cutout shows.
            Dim Shown = Finder.Image_PB.Image
            Dim Zoomed = CType(GetType(Global.PhotoRT.OptimalStarApertureSelectorForm).GetField("mMasterBitmap", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Finder), Bitmap)
            ClickForCentroid(Card, At, At)
            Assert.Throws(Of ArgumentException)(Function() Shown.Width)
            Assert.Throws(Of ArgumentException)(Function() Zoomed.Width)
            Assert.Equal(Finder.Image_PB.Width, Finder.Image_PB.Image.Width)
            Finder.Close()
        Finally
            Card.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ManualApertureFinderKeepsAClickNearTheEdgeWhereItIs()
        Dim Card = OpenCardOnFrame()
        Try
            ClickMenu(Main, "ManualToolStripMenuItem_Click")
            Dim Finder = Card.mStarApertureSelectorForm
            ' A click 10 pixels in from the image's left edge, halfway up, far from every star: no
            ' centroid can be fitted so near the edge, and the clicked pixel stays the centroid.
            Dim XY = ClickForCentroid(Card, CInt(9 * Card.FitsFile.ScaleFactor), CInt(199 * Card.FitsFile.ScaleFactor))
            Assert.InRange(XY(0), 9.0, 11.0)
            Assert.InRange(XY(1), 199.0, 202.0)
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
