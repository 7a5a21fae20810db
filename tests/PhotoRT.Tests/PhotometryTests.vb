Imports Xunit
Imports System.IO
Imports System.Text

''' <summary>
''' One synthetic star field: a 16-bit FITS image a frame, WCS in the header, a variable whose V
''' magnitude is set frame by frame, comparison and check stars, the UCAC4 zone records of the
''' field and the variable's ID card.
''' </summary>
Public Module SyntheticField
    Public Const Width As Integer = 400, Height As Integer = 400
    Public Const CRVAL1 As Double = 150.0, CRVAL2 As Double = 30.0
    Public Const Scale As Double = 1.5 / 3600.0
    Public Const ZeroPoint As Double = 24.0, Sigma As Double = 1.8, Sky As Double = 500.0
    Public Const TargetName As String = "SYN VAR"
    ' x, y (FITS pixels), V; the first star is the variable, then ref, comps, check, field stars.
    Public ReadOnly Stars(,) As Double = {{200, 200, 12.0}, {120, 110, 11.5}, {300, 140, 12.2}, {90, 300, 12.8},
                                          {310, 310, 12.5}, {60, 60, 13.0}, {340, 70, 13.3}, {250, 330, 13.6}}

    Public Sub PixToSky(x As Double, y As Double, ByRef ra As Double, ByRef dec As Double)
        Dim d = Math.PI / 180, xi = -Scale * (x - (Width / 2 + 0.5)) * d, eta = Scale * (y - (Height / 2 + 0.5)) * d
        Dim d0 = CRVAL2 * d
        ra = CRVAL1 + Math.Atan2(xi, Math.Cos(d0) - eta * Math.Sin(d0)) / d
        dec = Math.Asin((Math.Sin(d0) + eta * Math.Cos(d0)) / Math.Sqrt(1 + xi * xi + eta * eta)) / d
    End Sub

    ''' <summary>Writes one frame: the variable at VarMag, observed at JD (start of a 60 s exposure).</summary>
    Public Sub WriteFrame(FileName As String, VarMag As Double, JD As Double, Seed As Integer)
        Dim Rnd As New Random(Seed)
        Dim Img(Width * Height - 1) As Double
        For n = 0 To Stars.GetLength(0) - 1
            Dim Flux = 10 ^ (-0.4 * ((If(n = 0, VarMag, Stars(n, 2))) - ZeroPoint))
            For y = CInt(Stars(n, 1)) - 12 To CInt(Stars(n, 1)) + 12
                For x = CInt(Stars(n, 0)) - 12 To CInt(Stars(n, 0)) + 12
                    Dim r2 = (x - Stars(n, 0)) ^ 2 + (y - Stars(n, 1)) ^ 2
                    Img((y - 1) * Width + x - 1) += Flux / (2 * Math.PI * Sigma ^ 2) * Math.Exp(-r2 / (2 * Sigma ^ 2))
                Next
            Next
        Next
        Dim DateObs = DateTime.FromOADate(JD - 2415018.5)
        Dim Cards As New List(Of String) From {
            Card("SIMPLE", "T"), Card("BITPIX", "16"), Card("NAXIS", "2"), Card("NAXIS1", Width.ToString), Card("NAXIS2", Height.ToString),
            Card("BZERO", "32768"), Card("BSCALE", "1"), Card("OBJECT", "'" & TargetName & "'"),
            Card("DATE-OBS", "'" & DateObs.ToString("yyyy-MM-ddTHH:mm:ss") & "'"), Card("EXPTIME", "60."), Card("EGAIN", "1."), Card("FILTER", "'V'"),
            Card("OBSERVER", "'TEST'"), Card("SITELAT", "45.0"), Card("SITELONG", "5.0"), Card("AIRMASS", "1.2"),
            Card("CTYPE1", "'RA---TAN'"), Card("CTYPE2", "'DEC--TAN'"), Card("CRVAL1", F(CRVAL1)), Card("CRVAL2", F(CRVAL2)),
            Card("CRPIX1", F(Width / 2 + 0.5)), Card("CRPIX2", F(Height / 2 + 0.5)),
            Card("CD1_1", F(-Scale)), Card("CD1_2", "0."), Card("CD2_1", "0."), Card("CD2_2", F(Scale)), "END"}
        Using fs As New FileStream(FileName, FileMode.Create)
            Dim Header As New StringBuilder
            For Each c In Cards : Header.Append(c.PadRight(80)) : Next
            While Header.Length Mod 2880 <> 0 : Header.Append(" "c) : End While
            Dim hb = Encoding.ASCII.GetBytes(Header.ToString)
            fs.Write(hb, 0, hb.Length)
            Dim Data(((Img.Length * 2 + 2879) \ 2880) * 2880 - 1) As Byte
            For i = 0 To Img.Length - 1
                ' Gaussian noise of the sky and of the star light (gain 1).
                Dim v = Sky + Img(i) + Math.Sqrt(Sky + Img(i)) * Math.Sqrt(-2 * Math.Log(1 - Rnd.NextDouble)) * Math.Cos(2 * Math.PI * Rnd.NextDouble)
                Dim s = CShort(Math.Max(0, Math.Min(65535, Math.Round(v))) - 32768)
                Data(2 * i) = CByte((s >> 8) And &HFF) : Data(2 * i + 1) = CByte(s And &HFF)
            Next
            fs.Write(Data, 0, Data.Length)
        End Using
    End Sub

    ''' <summary>Writes the UCAC4 zone files u4b\zNNN around the field, holding the field's stars.</summary>
    Public Sub WriteUCAC4Zones(CatalogFolder As String)
        Dim Folder = Path.Combine(CatalogFolder, "u4b")
        Directory.CreateDirectory(Folder)
        Dim Records As New SortedDictionary(Of Integer, List(Of Byte()))
        For n = 0 To Stars.GetLength(0) - 1
            Dim ra, dec As Double
            PixToSky(Stars(n, 0), Stars(n, 1), ra, dec)
            Dim r(77) As Byte
            BitConverter.GetBytes(CInt(ra * 3600000.0)).CopyTo(r, 0)
            BitConverter.GetBytes(CInt((dec + 90) * 3600000.0)).CopyTo(r, 4)
            Dim mm = CShort(Stars(n, 2) * 1000)
            BitConverter.GetBytes(mm).CopyTo(r, 8) : BitConverter.GetBytes(mm).CopyTo(r, 10)
            BitConverter.GetBytes(CShort((Stars(n, 2) + 0.6) * 1000)).CopyTo(r, 46) ' B (B-V 0.6)
            BitConverter.GetBytes(mm).CopyTo(r, 48) ' V
            r(56) = 3 : r(57) = 3
            Dim Zone = CInt(Math.Floor((dec + 90) / 0.2)) + 1
            If Not Records.ContainsKey(Zone) Then Records(Zone) = New List(Of Byte())
            Records(Zone).Add(r)
        Next
        For Zone = 590 To 612
            Dim L = If(Records.ContainsKey(Zone), Records(Zone).OrderBy(Function(b) BitConverter.ToInt32(b, 0)).ToList, New List(Of Byte()))
            Using fs As New FileStream(Path.Combine(Folder, "z" & Zone.ToString("000")), FileMode.Create)
                For Each b In L : fs.Write(b, 0, b.Length) : Next
            End Using
        Next
    End Sub

    ''' <summary>The variable's ID card (ref star 1, comps 2 and 3, check star 4), written by the program's IDCardWriter.</summary>
    Public Sub WriteIDCard(FileName As String)
        Dim Card As New Global.PhotoRT.IDCard With {.TargetName = TargetName, .Designation = TargetName, .VariabilityType = "EA", .MinMag = "13.0", .MaxMag = "12.0", .Period = "1.0", .Comment = "", .ChartID = "X0000"}
        Card.TargetStar = MakeStar(0, "") : Card.TargetStar.Label = TargetName
        Card.ListOfRefStars.Add(MakeStar(1, "115"))
        Card.ListOfCompStars.Add(MakeStar(2, "122"))
        Card.ListOfCompStars.Add(MakeStar(3, "128"))
        Card.CheckStar = MakeStar(4, "125")
        Call New Global.PhotoRT.IDCardWriter().SaveIDCardWithPhotometricStars(Card, FileName)
    End Sub

    Private Function MakeStar(n As Integer, Label As String) As Global.PhotoRT.APR.PhotometricStar
        Dim s As New Global.PhotoRT.APR.PhotometricStar
        PixToSky(Stars(n, 0), Stars(n, 1), s.RAd, s.DEd)
        s.ID = "000-" & (100000 + n).ToString : s.Label = Label
        s.Origin = Global.PhotoRT.PhotometricCatalogBase.CatalogSource.AUID
        If n > 0 Then s.V = Stars(n, 2) : s.Verr = 0.01 : s.B = Stars(n, 2) + 0.6 : s.Berr = 0.01
        Return s
    End Function

    Private Function Card(Key As String, Value As String) As String
        Return Key.PadRight(8) & "= " & Value.PadLeft(20)
    End Function

    Private Function F(v As Double) As String
        Return v.ToString("0.0##########E+00", Globalization.CultureInfo.InvariantCulture)
    End Function
End Module

''' <summary>
''' Photometry jobs on the synthetic field, through the program's own classes as its menu items
''' and command line join them.
''' </summary>
<Collection("Program windows")>
Public Class PhotometryTests
    Implements IDisposable

    Private ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "PhotometryTests_" & Guid.NewGuid.ToString("N"))
    Friend Shared ReadOnly VarMags() As Double = {12.0, 12.3, 12.6, 12.9, 12.45, 12.15, 12.75, 12.3}
    ''' <summary>What the reports' run says when the licence check left trial mode on.</summary>
    Friend Const TrialNotice As String = "Trial mode restriction: photometric reports will contain a random selection of your observations"

    ''' <summary>Frames, catalogue and ID card of the field; the settings the photometry reads.</summary>
    Friend Shared Function PrepareField(Root As String) As String
        Dim Night = Path.Combine(Root, "night1")
        Directory.CreateDirectory(Night)
        For i = 0 To VarMags.Length - 1
            WriteFrame(Path.Combine(Night, "frame" & (i + 1).ToString("00") & ".fits"), VarMags(i), 2460371.4 + i * 0.01, i + 1)
        Next
        WriteUCAC4Zones(Path.Combine(Root, "ucac4"))
        ' As CLI.Init sets it when the program is started with a command.
        Main.BatchMode = True
        Main.DocumentsFolder = Path.Combine(Root, "Documents")
        Main.TempDocumentsFolder = Path.Combine(Main.DocumentsFolder, "Temp")
        Directory.CreateDirectory(Main.TempDocumentsFolder)
        ' The settings file is written and read back, so unset values take the program's defaults.
        Main.PM.PhoransoSettingsFile = Path.Combine(Main.DocumentsFolder, "PhoransoSettings.xml")
        Main.PM.WriteMemoryToFile(True)
        Main.PM.ReadMemoryFromFile()
        With Main.PM.MainLevel
            .SelectedPhotometricCatalogIndex = 1
            .UCAC4ReferencePath = Path.Combine(Root, "ucac4")
            .AAVSOReport = True : .CSVReport = True : .ExcelReport = False : .ZALVONORReport = False
            .AAVSOReportsMerge = False : .TimeBJD = False : .MultipleRingsetsEnabled = False
        End With
        Dim CardsFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Phoranso", "IDCards")
        ' The folders the program's start creates.
        Directory.CreateDirectory(Path.Combine(CardsFolder, "Inactives"))
        WriteIDCard(Path.Combine(CardsFolder, "SYN_VAR.xml"))
        Main.mIDCardsMemory = New Global.PhotoRT.IDCardsMemory(CardsFolder, New Global.PhotoRT.Logger)
        Main.mIDCardsMemory.InitializeIDCardsMemory()
        Return Night
    End Function

    ''' <summary>Removes what PrepareField wrote: the field's folder and its ID card.</summary>
    Friend Shared Sub RemoveField(Root As String)
        Try
            File.Delete(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Phoranso", "IDCards", "SYN_VAR.xml"))
            Directory.Delete(Root, True)
        Catch
        End Try
    End Sub

    <Fact>
    Public Sub CommandLinePhotometryWritesReportsThatFollowTheVariable()
        Dim Night = PrepareField(Root)
        RunLicenceCheck()
        Dim Params As New Specialized.NameValueCollection From {{"-SF", Night}, {"-CM", "False"}, {"-V", "False"}}
        Using Answerer As New ModalAnswerer
            Assert.True(New Global.PhotoRT.CommandLineInterpreter().Photometry(Params))
            Assert.Equal({TrialNotice}, Answerer.Said)
        End Using

        Dim Reports = Directory.GetFiles(Night, "*", SearchOption.AllDirectories).Where(Function(f) f.Contains("Reports")).ToList
        Assert.Contains(Reports, Function(f) f.EndsWith(".csv"))
        Dim Aavso = Reports.Where(Function(f) File.ReadAllText(f).StartsWith("#TYPE=EXTENDED")).ToList
        Assert.NotEmpty(Aavso)
        ' AAVSO extended lines: NAME,DATE,MAG,MERR,FILT,...
        AssertFollowsSetMagnitudes(File.ReadAllLines(Aavso(0)).Where(Function(l) l.StartsWith(TargetName & ",")).Select(Function(l) l.Split(","c).Skip(1).ToArray), True)
    End Sub

    <Fact>
    Public Sub CSVReportRowsKeepTheHeadersColumnsWhenACompStarIsMissingFromAFrame()
        Dim Night = PrepareField(Root)
        ' Frame 3 without its first comparison star (FITS 300,140): the sky alone there.
        Using fs As New FileStream(Path.Combine(Night, "frame03.fits"), FileMode.Open)
            For y = 140 - 12 To 140 + 12
                For x = 300 - 12 To 300 + 12
                    fs.Position = 2880 + 2 * ((y - 1) * Width + x - 1)
                    Dim s = CShort(Sky - 32768)
                    fs.WriteByte(CByte((s >> 8) And &HFF)) : fs.WriteByte(CByte(s And &HFF))
                Next
            Next
        End Using
        Using Answerer As New ModalAnswerer
            Assert.True(New Global.PhotoRT.CommandLineInterpreter().Photometry(New Specialized.NameValueCollection From {{"-SF", Night}, {"-CM", "False"}, {"-V", "False"}}))
        End Using

        ' Every row has the header's cells; a row: file, target, JD, magnitude, ...
        Dim Csv = File.ReadAllLines(Directory.GetFiles(Night, "*.csv", SearchOption.AllDirectories).Single)
        Dim Cells = Csv(0).Split(","c).Length
        Assert.All(Csv.Skip(1), Sub(l) Assert.Equal(Cells, l.Split(","c).Length))
        ' Frame 3's row: the first comparison star's cell empty, the second one (V 12.8) in its own column.
        Dim Header = Csv(0).Split(","c).ToList, Row3 = Csv.Single(Function(l) l.StartsWith("frame03")).Split(","c)
        Assert.Equal("", Row3(Header.IndexOf("Comp-1 Mag")))
        Assert.InRange(Double.Parse(Row3(Header.IndexOf("Comp-2 Mag")), Globalization.CultureInfo.InvariantCulture), 12.75, 12.85)
        AssertFollowsSetMagnitudes(Csv.Skip(1).Select(Function(l) l.Split(","c).Skip(2).ToArray), False)
    End Sub

    <Fact>
    Public Sub PhotometryWindowRunWritesTheReportsChosenInReportSettings()
        Dim Night = PrepareField(Root)
        RunLicenceCheck()
        Main.BatchMode = False
        Using Answerer As New ModalAnswerer
            ' Photometry > Report Settings...: AAVSO and CSV off, ZALVONOR on; kept in the settings file.
            ClickMenu(Main, "ReportSettingsToolStripMenuItem_Click")
            Dim Settings = Main.mReportsSettingsForm
            Settings.Settings_AAVSOReport_CB.Checked = False
            Settings.Settings_CSVLC_CB.Checked = False
            Settings.Settings_ZALVONORReport_CB.Checked = True
            Dim Kept As New Global.PhotoRT.PersistentMemory With {.PhoransoSettingsFile = Main.PM.PhoransoSettingsFile}
            Kept.ReadMemoryFromFile()
            Assert.False(Kept.MainLevel.AAVSOReport)
            Assert.True(Kept.MainLevel.ZALVONORReport)
            ' Closed, with the window messages that follow, it leaves the program running.
            Settings.Close()
            Application.DoEvents()

            RunPhotometryWindow(Night)
            Assert.Equal({TrialNotice}, Answerer.Said)
        End Using

        Dim Reports = Directory.GetFiles(Path.Combine(Night, "Reports"))
        Assert.DoesNotContain(Reports, Function(f) f.EndsWith("AAVSO report.txt") OrElse f.EndsWith("CSV report.csv"))
        ' ZALVONOR observation lines: JD, the variable's magnitude, its error, ...
        Dim Zalvonor = Reports.Single(Function(f) f.EndsWith("ZALVONOR report.txt"))
        AssertFollowsSetMagnitudes(File.ReadAllLines(Zalvonor).Where(Function(l) l.StartsWith("24603")).Select(Function(l) l.Split(" "c)), True)
    End Sub

    ''' <summary>
    ''' File > Settings: astrometry.net is the solver here, and the frames' WCS header stands. Photometry >
    ''' Photometry...: the folder, the Photometry button, then Create Reports.
    ''' </summary>
    Friend Shared Sub RunPhotometryWindow(Night As String)
        Main.PM.MainLevel.SelectedSolverIndex = 5
        Main.PM.MainLevel.SkipSolving = True
        ClickMenu(Main, "WatchFolderToolStripMenuItem_Click")
        Dim Form = Main.PhotometryForm
        Form.ScienceImagesFolder_TB.Text = Night
        Form.ReportsFolder_TB.Text = "Reports"
        Form.CalibrateImages_CB.Checked = False
        Form.CleanMemory_CB.Checked = False
        Form.Photometry_Btn.PerformClick()
        Assert.True(WaitFor(Function() Form.Photometry_Btn.Enabled, 120))
        Form.CreateReports_Btn.PerformClick()
        Assert.True(WaitFor(Function() Form.CreateReports_Btn.Enabled, 120))
    End Sub

    <Fact>
    Public Sub ReportsInHJDGiveTheHeliocentricTimeOfEachFrame()
        Dim Night = PrepareField(Root)
        Main.PM.MainLevel.TimeJD = False : Main.PM.MainLevel.TimeHJD = True
        Try
            Using Answerer As New ModalAnswerer
                Assert.True(New Global.PhotoRT.CommandLineInterpreter().Photometry(New Specialized.NameValueCollection From {{"-SF", Night}, {"-CM", "False"}, {"-V", "False"}}))
            End Using
        Finally
            ' The next field's settings are written from these.
            Main.PM.MainLevel.TimeJD = True : Main.PM.MainLevel.TimeHJD = False
        End Try
        ' The variable (RA 150, Dec +30) stands near opposition at the end of February 2024: its
        ' light reaches the Earth 0.00514 d (7.4 min) before the Sun, so HJD = JD + 0.00514.
        Dim Csv = File.ReadAllLines(Directory.GetFiles(Night, "*.csv", SearchOption.AllDirectories).Single)
        Dim Column = Csv(0).Split(","c).ToList.IndexOf("HJD MidExp")
        Assert.NotEmpty(Csv.Skip(1))
        For Each Row In Csv.Skip(1).Select(Function(l) l.Split(","c))
            Dim MidExp = 2460371.4 + (CInt(Row(0).Substring(5, 2)) - 1) * 0.01 + 30 / 86400.0
            Assert.InRange(Double.Parse(Row(Column), Globalization.CultureInfo.InvariantCulture) - MidExp, 0.00504, 0.00524)
        Next
    End Sub

    <Fact>
    Public Sub PlotLightCurvesFromMemoryShowsTheVariable()
        Dim Night = PrepareField(Root)
        Dim Params As New Specialized.NameValueCollection From {{"-SF", Night}, {"-CM", "False"}, {"-V", "False"}}
        ' A 6 pixel aperture, wider than the FWHM factor plus the gap.
        Dim Aperture = Main.PM.MainLevel.ApertureRings_Aperture, Out = Console.Out, Said As New StringWriter
        Dim Gap = Main.PM.MainLevel.ApertureRings_Gap, Factor = Main.PM.MainLevel.StarApertureFWHMfactor
        Dim ByPixels = Main.PM.MainLevel.StarAperturePix_RBChecked, ByFWHM = Main.PM.MainLevel.StarApertureFWHM_RBChecked
        Main.PM.MainLevel.ApertureRings_Aperture = 6
        Try
            Assert.True(New Global.PhotoRT.CommandLineInterpreter().Photometry(Params))
            ' A second run over the night takes every frame from the first run's memory.
            Console.SetOut(Said)
            Assert.True(New Global.PhotoRT.CommandLineInterpreter().Photometry(Params))
            Console.SetOut(Out)
            ' A third run with an aperture of 1.5 FWHM and a gap of 2.5 pixels, a half-pixel step of the settings.
            With Main.PM.MainLevel
                .StarAperturePix_RBChecked = False : .StarApertureFWHM_RBChecked = True : .StarApertureFWHMfactor = 1.5 : .ApertureRings_Gap = 2.5
            End With
            Assert.True(New Global.PhotoRT.CommandLineInterpreter().Photometry(Params))
        Finally
            Console.SetOut(Out)
            With Main.PM.MainLevel
                .ApertureRings_Aperture = Aperture : .ApertureRings_Gap = Gap : .StarApertureFWHMfactor = Factor
                .StarAperturePix_RBChecked = ByPixels : .StarApertureFWHM_RBChecked = ByFWHM
            End With
        End Try
        Assert.Equal(VarMags.Length, Said.ToString.Split(CChar(vbLf)).Count(Function(l) l.Contains("photometry succeeded (from memory)")))
        Main.BatchMode = False
        For Each Rings In {" (6 - ", " (1.5xFWHM - 2.5 - "}
            Using Answerer As New ModalAnswerer
                ' Tools > Plot Light curves from Memory...: the memory file of that aperture's run, then the selector's OK.
                Answerer.FileName = Directory.GetFiles(Path.Combine(Night, "Memory"), "*.prt").Single(Function(f) Path.GetFileName(f).Contains("_Af1.5_G2.5_") = Rings.Contains("FWHM"))
                ClickMenu(Main, "PlotStoredLightCurvesToolStripMenuItem_Click")
                Dim Selector = Application.OpenForms.OfType(Of Global.PhotoRT.PhotometryFormSelectorForm).Single
                Selector.SelectAll_Btn.PerformClick()
                Selector.OK_Btn.PerformClick()
                Dim Curve = Application.OpenForms.OfType(Of Global.PhotoRT.ObsWindowForm).Single(Function(f) f.Text.StartsWith("Light curve of " & TargetName & Rings))
                Dim VSet = CType(GetType(Global.PhotoRT.ObsWindow).GetField("TargetStarObsSetV", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(Curve.ParentObsWin), Global.PhotoRT.ObsSet)
                AssertFollowsSetMagnitudes(VSet.obs.Select(Function(o) {o.jd.ToString(Globalization.CultureInfo.InvariantCulture), o.mag.ToString(Globalization.CultureInfo.InvariantCulture)}), False)
                Curve.Close()
                Selector.Cancel_Btn.PerformClick()
            End Using
        Next
    End Sub

    <Fact>
    Public Sub CleanPhotometricMemoryErasesOnlyTheMemoryFolders()
        For Each Night In {"n1", "n2"}
            Directory.CreateDirectory(Path.Combine(Root, Night, "Memory"))
            File.WriteAllText(Path.Combine(Root, Night, "Memory", "frame01.wcs"), "")
            File.WriteAllText(Path.Combine(Root, Night, "frame01.fits"), "")
        Next
        Using Answerer As New ModalAnswerer
            ' Photometry > Clean Photometric memory...: the folder, then OK.
            ClickMenu(Main, "CleanPhotometryMemoryToolStripMenuItem_Click")
            Main.CleanPhotometryMemoryForm.ScienceImagesFolder_TB.Text = Root
            Main.CleanPhotometryMemoryForm.OK_Btn.PerformClick()
            Assert.Equal({"2 Memory folders erased"}, Answerer.Said)
        End Using
        Assert.False(Directory.Exists(Path.Combine(Root, "n1", "Memory")) OrElse Directory.Exists(Path.Combine(Root, "n2", "Memory")))
        Assert.True(File.Exists(Path.Combine(Root, "n1", "frame01.fits")))
    End Sub

    <Fact>
    Public Sub AAVSOReportsConcatenatorJoinsTwoReportsIntoOne()
        Dim Header = "#TYPE=EXTENDED" & vbLf & "#OBSCODE=TST" & vbLf & "#SOFTWARE=PhotoRT" & vbLf & "#DELIM=," & vbLf & "#DATE=JD" & vbLf & "#OBSTYPE=CCD" & vbLf &
                     "#NAME,DATE,MAG,MERR,FILT,TRANS,MTYPE,CNAME,CMAG,KNAME,KMAG,AIRMASS,GROUP,CHART,NOTES" & vbLf
        Directory.CreateDirectory(Path.Combine(Root, "n1"))
        Directory.CreateDirectory(Path.Combine(Root, "n2"))
        File.WriteAllText(Path.Combine(Root, "n1", "SYN VAR AAVSO report.txt"), Header & "SYN VAR,2460371.40035,12.006,0.007,V,NO,STD,ENSEMBLE,na,000-100004,12.510,1.200,na,X0000,na" & vbLf)
        File.WriteAllText(Path.Combine(Root, "n2", "SYN VAR AAVSO report.txt"), Header & "SYN VAR,2460372.40035,12.302,0.008,V,NO,STD,ENSEMBLE,na,000-100004,12.497,1.200,na,X0000,na" & vbLf)
        ' Run twice over the same tree: the second run writes the combined file anew, adding nothing to it.
        For Run = 1 To 2
            Using Answerer As New ModalAnswerer
                ' Tools > AAVSO Reports concatenator...: the root folder, then OK.
                ClickMenu(Main, "AAVSOReportsConcatenatorToolStripMenuItem_Click")
                Main.mAAVSOReportsConcatenator.ScienceImagesFolder_TB.Text = Root
                Main.mAAVSOReportsConcatenator.OK_Btn.PerformClick()
                Assert.Single(Answerer.Said, Function(m) m.StartsWith("2 AAVSO reports concatenated"))
            End Using
        Next
        Dim Joined = File.ReadAllLines(Path.Combine(Root, "AavsoConcatenatedReport.txt"))
        ' One header (one #NAME line), then both observations.
        Assert.True(Global.PhotoRT.Base.IsAAVSOReportFile(Path.Combine(Root, "AavsoConcatenatedReport.txt")))
        Assert.Single(Joined, Function(l) l.StartsWith("#NAME"))
        Assert.Equal({"2460371.40035", "2460372.40035"}, Joined.Where(Function(l) l.StartsWith(TargetName)).Select(Function(l) l.Split(","c)(1)).OrderBy(Function(d) d))
    End Sub

    <Fact>
    Public Sub PhotometrySettingsAreKeptAndTheRingsetRangeStaysOrdered()
        Directory.CreateDirectory(Root)
        Main.PM.PhoransoSettingsFile = Path.Combine(Root, "PhoransoSettings.xml")
        Main.PM.WriteMemoryToTempFile(Main.PM.PhoransoSettingsFile)
        Main.PM.ReadMemoryFromFile()
        Main.PM.MainLevel.StarAperturePix_RBChecked = True
        ' Photometry > Photometry Settings...: from a pixel aperture to multiple ringsets from 8 to 8 pixels; a gap of 9.
        ClickMenu(Main, "SettingsToolStripMenuItem1_Click")
        Dim Settings = Main.mPhotometrySettingsForm
        Settings.Settings_Gap_UD.Value = 9
        Settings.Settings_MultipleRingsets_CB.Checked = True
        Settings.Settings_MultipleRingsets_ToPixels_UD.Value = 8
        Settings.Settings_MultipleRingsets_FromPixels_UD.Value = 8
        ' Multiple ringsets replace the single aperture; "from" stays below "to".
        Assert.False(Settings.Settings_StarAperturePix_RB.Checked OrElse Settings.Settings_StarApertureFWHM_RB.Checked)
        Assert.Equal(7D, Settings.Settings_MultipleRingsets_FromPixels_UD.Value)
        Settings.Close()
        Application.DoEvents()

        Dim Kept As New Global.PhotoRT.PersistentMemory With {.PhoransoSettingsFile = Main.PM.PhoransoSettingsFile}
        Kept.ReadMemoryFromFile()
        Assert.Equal({9.0, 7.0, 8.0}, {Kept.MainLevel.ApertureRings_Gap, Kept.MainLevel.MultipleRingsetsFromPixels, Kept.MainLevel.MultipleRingsetsToPixels})
        Assert.True(Kept.MainLevel.MultipleRingsetsEnabled)
        ClickMenu(Main, "SettingsToolStripMenuItem1_Click")
        Assert.Equal(9D, Main.mPhotometrySettingsForm.Settings_Gap_UD.Value)
        Assert.True(Main.mPhotometrySettingsForm.Settings_MultipleRingsets_CB.Checked)
        ' From multiple ringsets to an FWHM aperture: the FWHM choice stays.
        Main.mPhotometrySettingsForm.Settings_StarApertureFWHM_RB.PerformClick()
        Assert.True(Main.mPhotometrySettingsForm.Settings_StarApertureFWHM_RB.Checked AndAlso Main.PM.MainLevel.StarApertureFWHM_RBChecked)
        Main.mPhotometrySettingsForm.Close()
    End Sub

    ''' <summary>
    ''' The apparent place that the airmass of the reports starts from: theta Persei (J2000 2h44m11.986s
    ''' +49 13' 42.48", moved by its proper motion) on JD 2462088.69 is at 2h46m14.390s +49 21' 07.45"
    ''' (Meeus, Astronomical Algorithms, example 23.a), within 2" in RA and 1" in Dec.
    ''' </summary>
    <Fact>
    Public Sub AirmassPrecessionGivesTheApparentPlaceOfTheStar()
        Dim RAh, DEd As Double
        Assert.True(New Global.PhotoRT.Airmass().Precession(2451545.0, (41.0499417 + 0.0041196) / 15, 49.2284667 - 0.0007177, 2462088.69, RAh, DEd))
        Assert.InRange((RAh * 15 - 41.5599583) * 3600, -2, 2)
        Assert.InRange((DEd - 49.3520694) * 3600, -1, 1)
    End Sub

    ''' <summary>
    ''' Each line (JD, magnitude, ...) gives the magnitude set for its frame, one line a frame: every frame, or in
    ''' trial mode the random 5 to 7 of the 8 frames that the program's trial rule keeps in its reports.
    ''' </summary>
    Friend Shared Sub AssertFollowsSetMagnitudes(Lines As IEnumerable(Of String()), TrialMode As Boolean)
        Dim Frames As New List(Of Integer)
        For Each l In Lines
            Dim JD = Double.Parse(l(0), Globalization.CultureInfo.InvariantCulture)
            Dim Frame = CInt(Math.Round((JD - 2460371.4) / 0.01))
            Assert.InRange(Double.Parse(l(1), Globalization.CultureInfo.InvariantCulture), VarMags(Frame) - 0.05, VarMags(Frame) + 0.05)
            Frames.Add(Frame)
        Next
        Assert.Equal(Frames.Count, Frames.Distinct.Count)
        If TrialMode Then Assert.InRange(Frames.Count, 5, 7) Else Assert.Equal(VarMags.Length, Frames.Count)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        PhotometryTests.RemoveField(Root)
    End Sub
End Class
