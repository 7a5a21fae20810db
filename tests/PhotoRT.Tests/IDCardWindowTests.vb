Imports System.IO
Imports System.Reflection
Imports Xunit

''' <summary>
''' The ID card window (new and edit, AAVSO comparison-star selector) and Tools > Import Torviren star
''' sequences, through the windows' own handlers.
''' </summary>
<Collection("Program windows")>
Public Class IDCardWindowTests

    Private Shared ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "PhotoRT.IDCardWindowTests." & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Main.ScaleX = 1 : Main.ScaleY = 1
        ' The program's own feature file: with no network here, its internet test is skipped.
        Directory.CreateDirectory(Folder)
        File.WriteAllText(Path.Combine(Folder, "PhoransoFeatures.json"), "{""SkipInternetTests"": true}")
        Main.FeatureToggleManager = New FeatureToggleManager(Path.Combine(Folder, "PhoransoFeatures.json"))
        ' The folders as the program's start sets them; the cards memory always reads these.
        Main.DocumentsFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Phoranso")
        Main.IDCardsFolder = Path.Combine(Main.DocumentsFolder, "IDCards")
        Directory.CreateDirectory(Path.Combine(Main.IDCardsFolder, "Inactives"))
        Main.mIDCardsMemory = New IDCardsMemory(Main.IDCardsFolder, New Logger)
        Main.mIDCardsMemory.InitializeIDCardsMemory()
    End Sub

    ''' <summary>Runs the handler Name of Window as its control's event does.</summary>
    Private Shared Sub Handler(Window As Object, Name As String, Optional Args As EventArgs = Nothing)
        Window.GetType().GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Window, {Nothing, If(Args, EventArgs.Empty)})
    End Sub

    Private Shared Function Member(Target As Object, Name As String) As Object
        Return Target.GetType().GetField(Name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase).GetValue(Target)
    End Function

    <Fact>
    Public Sub TorvirenImport_OfASequenceFile_CreatesItsCard()
        ' One target record (fields 1-2 names, 3 designation, 4 chart, 6-7 RA/Dec, 18-27 usage of the
        ' comparison lines that follow, 28 comment) and its three comparison records.
        File.Delete(Path.Combine(Main.IDCardsFolder, "SS Cyg.xml"))
        File.Delete(Path.Combine(Main.IDCardsFolder, "V1 Cyg.xml"))
        Main.mIDCardsMemory.InitializeIDCardsMemory()
        Dim Usage As String() = {"R", "CK", "C", "", "", "", "", "", "", ""}
        Dim Target As String = "Target#SS Cyg#SS Cyg#000-BCP-220#X1#x#21 42 42.8#+43 35 09.9" & String.Concat(Enumerable.Repeat("#", 10)) & "#" & String.Join("#", Usage) & "#this is a comment"
        Dim Comp As Func(Of String, String, String, String, String) =
            Function(Name, Label, Ra, V) $"Comparison#{Name}#{Label}#{Ra}#+43 34 30.0#12.5#{V}#11.9#11.6##c####13.0#12.2#11.8#11.7"
        ' Before it, a record whose check star points past its one comparison line: it is dropped, and
        ' its reference star stays out of the card.
        Dim Dropped As String = Target.Replace(String.Join("#", Usage), "R#########CK")
        Dim SeqFile As String = Path.Combine(Folder, "sequences.txt")
        File.WriteAllLines(SeqFile, {Dropped, Comp("000-BCP-304", "140", "21 42 40.0", "14.010"), Target, Comp("000-BCP-301", "119", "21 42 47.0", "11.870"), Comp("000-BCP-302", "124", "21 42 30.0", "12.401"), Comp("000-BCP-303", "130", "21 42 36.0", "13.010"),
            Target.Replace("SS Cyg", "V1 Cyg"), Comp("ATLAS J325.66667+43.57500", "", "21 42 40.0", "12.0"), Comp("ATLAS J325.70833+43.57500", "", "21 42 50.0", "12.0"), Comp("ATLAS J325.62500+43.57500", "", "21 42 30.0", "12.0")})
        Main.PM.LPImportForm.LPExportFilePath = SeqFile
        ClickMenu(Main, "ImportTorvirenPhotometryStarSequences_TSMI_Click")
        Dim Form As TorvirenPhotometryImportForm = CType(Member(Main, "mTorvirenPhotometryImportForm"), TorvirenPhotometryImportForm)
        Using Answer As New ModalAnswerer
            Handler(Form, "Import_Btn_Click")
            Assert.Equal("Successfully created 2 new ID Cards", Answer.Said.Single)
        End Using
        Dim Card As IDCard = Nothing
        ' The second target's reference, check and comparison stars are ATLAS stars (no AAVSO label).
        Assert.True(Main.mIDCardsMemory.IDCardExists("V1 Cyg", Card))
        Assert.Equal("ATLAS J325.66667+43.57500", Card.ListOfRefStars.Single.ID)
        Assert.Equal(325.66667, Card.ListOfRefStars.Single.RAd, 4)
        Assert.Equal("ATLAS J325.70833+43.57500", Card.CheckStar.ID)
        Assert.Equal("ATLAS J325.62500+43.57500", Card.ListOfCompStars.Single.ID)
        Assert.Equal(12.0, Card.ListOfCompStars.Single.V, 3)
        Assert.True(Main.mIDCardsMemory.IDCardExists("SS Cyg", Card))
        Assert.Equal("Imported from TorvirenPhotometry", Card.Comment)
        Assert.Equal("000-BCP-301", Card.ListOfRefStars.Single.ID)
        Assert.Equal("000-BCP-302", Card.CheckStar.ID)
        Assert.Equal(12.401, Card.CheckStar.V, 3)
        Assert.Equal("000-BCP-303", Card.ListOfCompStars.Single.ID)
        Assert.Equal(325.67833, Card.TargetStar.RAd, 3)
    End Sub

    Private Shared ReadOnly VspServer As String = "http://localhost:" & FreePort()
    Private Shared ReadOnly VsxServer As String = "http://localhost:" & FreePort()

    ''' <summary>
    ''' The VSX and VSP stand-ins of stubs/ on free local ports, reached through the program's AAVSO
    ''' server settings; the chart picture goes where the program's start puts it.
    ''' </summary>
    Private Shared Sub UseAAVSOStandIns()
        Static Started As Boolean
        If Not Started Then
            Dim StubFolder As String = Path.GetDirectoryName(GetType(VSX.VsxService).Assembly.Location)
            Call New VSX.VsxService(StubFolder).Start(VsxServer)
            Call New VSP.VspService(StubFolder).Start(VspServer)
            Started = True
        End If
        Main.PM.MainLevel.AAVSOvsxServer = VsxServer
        Main.PM.MainLevel.AAVSOvspServer = VspServer
        Main.AAVSOChartDownloadFile = Path.Combine(Folder, "AAVSOchart.png")
    End Sub

    <Fact>
    Public Sub NewCard_AAVSOLookupChartAndCompStarSelector_SavesTheChosenStars()
        UseAAVSOStandIns()
        File.Delete(Path.Combine(Main.IDCardsFolder, "SS Cyg.xml"))
        Main.mIDCardsMemory.InitializeIDCardsMemory()
        ClickMenu(Main, "NewToolStripMenuItem_Click")
        Dim Card As IDCardForm = Main.mIDCardForm
        Try
            ' AAVSO Lookup resolves the typed name; Load AAVSO chart shows the chart and its sequence.
            Card.StarName_TB.Text = "ss cyg"
            Card.AAVSOChartFOV_TB.Text = "20"
            Card.ActiveControl = Card.AAVSOLookUp_Btn      'the click on it takes the focus (the name box's Leave)
            Handler(Card, "AAVSOLookUp_Btn_Click")
            Assert.Equal("SS Cyg", Card.StarName_TB.Text)
            Assert.Equal("X001F20", Card.AAVSOChartId_TB.Text)
            Handler(Card, "LoadAAVSOChart_Btn_Click")
            Assert.True(Card.ShowingPngFile)
            Assert.Equal(4, Card.ListOfAAVSOCompStars.Count)

            ' The selector lists the chart's stars; a click on a row gives it the chosen role.
            Handler(Card, "ShowAAVSOCompStarSelector_Btn_Click")
            Dim Selector As AAVSOCompStarSelectorForm = Card.mAAVSOCompStarSelectorForm
            Assert.Equal("000-BCP-301", Selector.DGV.Rows(0).Cells(7).Value)
            Dim Pick As Action(Of RadioButton, Integer) = Sub(Role, Row)
                                                              Role.Checked = True
                                                              Handler(Selector, "DGV_RowClicked", New DataGridViewCellEventArgs(0, Row))
                                                          End Sub
            ' Apply without a check star is refused as the program says.
            Pick(Selector.RefStars_RB, 0)
            Using Answer As New ModalAnswerer
                Handler(Selector, "Apply_Btn_Click")
                Assert.Equal("You have to select one Check star", Answer.Said.Single)
            End Using
            Pick(Selector.CheckStar_RB, 1)
            Pick(Selector.CompStars_RB, 2)
            Pick(Selector.CompStars_RB, 3)
            Handler(Selector, "Apply_Btn_Click")
            Assert.Equal("000-BCP-302", Card.CheckStar_TB.Text)

            ' Save ID Card lies in the card's window on the screen, and saves when clicked there as a user
            ' does (the card, taller than the main window here, is first scrolled up to it).
            Application.DoEvents()
            Dim Save As Rectangle = Card.Save_Btn.RectangleToScreen(Card.Save_Btn.ClientRectangle)
            Assert.True(Card.RectangleToScreen(Card.ClientRectangle).Contains(Save), $"Save ID Card at {Save}, outside its window")
            Dim Inside As MdiClient = Main.Controls.OfType(Of MdiClient).Single
            Card.Top -= Math.Max(0, Save.Bottom + 10 - Math.Min(Screen.PrimaryScreen.Bounds.Bottom, Inside.RectangleToScreen(Inside.ClientRectangle).Bottom))
            Save = Card.Save_Btn.RectangleToScreen(Card.Save_Btn.ClientRectangle)
            Xdo($"mousemove {Save.X + Save.Width \ 2} {Save.Y + Save.Height \ 2} click 1")
            Assert.True(WaitFor(Function() File.Exists(Path.Combine(Main.IDCardsFolder, "SS Cyg.xml")), 20))
            Dim Saved As IDCard = IDCardReaderFast.ReadIDCardFromCustomXmlFile_XmlReader(Path.Combine(Main.IDCardsFolder, "SS Cyg.xml"))
            Assert.Equal("X001F20", Saved.ChartID)
            Assert.Equal("UGSS+E", Saved.VariabilityType)
            Assert.Equal("000-BCP-301", Saved.ListOfRefStars.Single.ID)
            Assert.Equal("000-BCP-302", Saved.CheckStar.ID)
            Assert.Equal({"000-BCP-303", "000-BCP-304"}, Saved.ListOfCompStars.Select(Function(s) s.ID).ToArray)
            Assert.Equal(12.401, Saved.ListOfCompStars(1).V, 3)
            Assert.True(Main.mIDCardsMemory.IDCardExists("SS Cyg"))
        Finally
            Card.Close()
        End Try
    End Sub

    <Fact>
    Public Sub EditCard_OnItsAAVSOChart_RestoresItsStars_AndSavesADisabledCompStar()
        UseAAVSOStandIns()
        ' A card made on the AAVSO chart, as the program saves one: its stars carry their chart labels.
        Dim Star As Func(Of String, String, Double, Double, Double, APR.PhotometricStar) =
            Function(Id, Label, RAd, DEd, V) New APR.PhotometricStar With {.ID = Id, .Label = Label, .RAd = RAd, .DEd = DEd, .V = V}
        Dim Made As New IDCard With {.TargetName = "SS Cyg", .ChartID = "X001F20", .Comment = "made"}
        Made.TargetStar.RAd = 325.67834 : Made.TargetStar.DEd = 43.58608
        Made.ListOfRefStars.Add(Star("000-BCP-301", "119", 325.69583, 43.575, 11.87))
        Made.CheckStar = Star("000-BCP-302", "128", 325.6625, 43.6, 12.76)
        Made.ListOfCompStars.Add(Star("000-BCP-303", "135", 325.71667, 43.60833, 13.513))
        Made.ListOfCompStars.Add(Star("000-BCP-304", "124", 325.64167, 43.56667, 12.401))
        Dim CardFile As String = Path.Combine(Main.IDCardsFolder, "SS Cyg.xml")
        Assert.True(New IDCardWriter().SaveIDCardWithPhotometricStars(Made, CardFile))
        Main.mIDCardsMemory.InitializeIDCardsMemory()

        ClickMenu(Main, "EditToolStripMenuItem_Click")
        Dim Card As IDCardForm = Main.ListOfIDCardForms.Last
        Try
            ' Edit finds the card; loading its chart puts its stars back in the window's lists.
            Card.StarName_TB.Text = "SS Cyg"
            Handler(Card, "AAVSOLookUp_Btn_Click")
            Assert.Equal("X001F20", Card.AAVSOChartId_TB.Text)
            Card.AAVSOChartFOV_TB.Text = "20"
            Handler(Card, "LoadAAVSOChart_Btn_Click")
            Assert.Equal({"AUID 000-BCP-301"}, Card.RefStars_CB.Items.Cast(Of String).ToArray)
            Assert.Equal({"AUID 000-BCP-303", "AUID 000-BCP-304"}, Card.CompStars_CB.Items.Cast(Of String).ToArray)
            Assert.Equal("AUID 000-BCP-302", Card.CheckStar_TB.Text)

            ' The star editor of comp star 000-BCP-304 takes a new V magnitude (as its box is left) and
            ' hands the star back on Apply; then the star is taken out of the photometry and saved.
            Card.CompStars_CB.SelectedIndex = 1
            Handler(Card, "CompStar_Edit_PB_Click")
            Dim Editor As IDCardEditStarForm = Application.OpenForms.OfType(Of IDCardEditStarForm).Single
            Editor.RefStarsV_TB.Text = "12.45 (0.02)"
            Handler(Editor, "RefStarsV_TB_Leave")
            Handler(Editor, "Apply_Btn_Click")
            Assert.True(Editor.IsDisposed)
            Application.DoEvents()
            Card.CompStar_Enabled_CB.Checked = False
            Using Answer As New ModalAnswerer
                Handler(Card, "Save_Btn_Click")
                Assert.Equal("ID Card of SS Cyg already exists. Do you want to overwrite it?", Answer.Said.Single)
            End Using
            Dim Edited As IDCard = IDCardReaderFast.ReadIDCardFromCustomXmlFile_XmlReader(CardFile)
            Assert.Equal({"000-BCP-303", "000-BCP-304"}, Edited.ListOfCompStars.Select(Function(s) s.ID).ToArray)
            Assert.Equal({False, True}, Edited.ListOfCompStars.Select(Function(s) s.Disabled).ToArray)
            Assert.Equal(12.45, Edited.ListOfCompStars(1).V, 3)
            Assert.Equal(0.02, Edited.ListOfCompStars(1).Verr, 3)
            Assert.Equal("000-BCP-301", Edited.ListOfRefStars.Single.ID)
            Assert.Equal("000-BCP-302", Edited.CheckStar.ID)
        Finally
            Card.Close()
        End Try
    End Sub

    <Fact>
    Public Sub CloneCard_ForAVariableOfTheSolvedImage_SavesItWithTheCardsStars()
        UseAAVSOStandIns()
        Dim Star As Func(Of String, String, Double, Double, Double, APR.PhotometricStar) =
            Function(Id, Label, RAd, DEd, V) New APR.PhotometricStar With {.ID = Id, .Label = Label, .RAd = RAd, .DEd = DEd, .V = V}
        Dim Made As New IDCard With {.TargetName = "SS Cyg", .ChartID = "X001F20", .Comment = "made"}
        Made.TargetStar.RAd = 325.67834 : Made.TargetStar.DEd = 43.58608
        Made.ListOfRefStars.Add(Star("000-BCP-301", "119", 325.69583, 43.575, 11.87))
        Made.CheckStar = Star("000-BCP-302", "128", 325.6625, 43.6, 12.76)
        Made.ListOfCompStars.Add(Star("000-BCP-303", "135", 325.71667, 43.60833, 13.513))
        Assert.True(New IDCardWriter().SaveIDCardWithPhotometricStars(Made, Path.Combine(Main.IDCardsFolder, "SS Cyg.xml")))
        File.Delete(Path.Combine(Main.IDCardsFolder, "ZTF J214250.0+433530.xml"))
        Main.mIDCardsMemory.InitializeIDCardsMemory()
        ' A 400x400 image of SS Cyg's field, 1.5"/pixel, its WCS in the header.
        Dim Cards As String() = {"SIMPLE  =                    T", "BITPIX  =                    8", "NAXIS   =                    2", "NAXIS1  =                  400", "NAXIS2  =                  400",
                                 "CTYPE1  = 'RA---TAN'", "CTYPE2  = 'DEC--TAN'", "CRVAL1  =            325.67834", "CRVAL2  =             43.58608", "CRPIX1  =                200.5", "CRPIX2  =                200.5",
                                 "CD1_1   =     -0.0004166666667", "CD1_2   =                   0.", "CD2_1   =                   0.", "CD2_2   =      0.0004166666667", "END"}
        Dim Image As String = Path.Combine(Folder, "sscyg.fits")
        File.WriteAllBytes(Image, Text.Encoding.ASCII.GetBytes(String.Concat(Cards.Select(Function(c) c.PadRight(80))).PadRight(2880)).Concat(Enumerable.Range(0, 161280).Select(Function(i) CByte(i Mod 97))).ToArray)

        ClickMenu(Main, "EditToolStripMenuItem_Click")
        Dim Card As IDCardForm = Main.ListOfIDCardForms.Last
        Try
            ' The card with its chart stars, then the image, solved from its header, with the variables of VSX shown.
            Card.StarName_TB.Text = "SS Cyg"
            Handler(Card, "AAVSOLookUp_Btn_Click")
            Card.AAVSOChartFOV_TB.Text = "20"
            Handler(Card, "LoadAAVSOChart_Btn_Click")
            Assert.True(Card.LoadFitsImage(Image, Main.PM))
            Main.PM.MainLevel.SkipSolving = True
            Card.SolveClickInternal()
            Main.PM.MainLevel.VSXMaxMag = 17     'the limit the program's settings start with
            Card.OverlayToolStrip_ShowVarStars_CB.Checked = False
            Card.OverlayToolStrip_ShowVarStars_CB.Checked = True
            ' Asked again (as a second catalog load does), the variables already held count as retrieved.
            Assert.True(Card.RetrieveVSXVarsInFOV())

            ' Clone lists the image's other variables; the chosen one gets a card with SS Cyg's stars.
            Handler(Card, "CloneIDCard_Btn_Click")
            Dim Clone As IDCardCloneForm = Card.IDCardCloneForm
            Assert.Equal({"ZTF J214250.0+433530", "ZTF J214236.5+433455"}, Clone.DGV.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value)).ToArray)
            Clone.DGV.ClearSelection()
            Clone.DGV.Rows(0).Cells(0).Selected = True
            Using Answer As New ModalAnswerer
                Handler(Clone, "SaveClonedIDCards_Btn_Click")
                Assert.Equal("ID Cards saved for selected stars", Answer.Said.Single)
            End Using
            Dim Saved As IDCard = IDCardReaderFast.ReadIDCardFromCustomXmlFile_XmlReader(Path.Combine(Main.IDCardsFolder, "ZTF J214250.0+433530.xml"))
            Assert.Equal(325.70833, Saved.TargetStar.RAd, 3)
            Assert.Equal(43.59167, Saved.TargetStar.DEd, 3)
            Assert.Equal("EW", Saved.VariabilityType)
            Assert.Equal("X001F20", Saved.ChartID)
            Assert.Equal("made", Saved.Comment)
            Assert.Equal("000-BCP-301", Saved.ListOfRefStars.Single.ID)
            Assert.Equal("000-BCP-302", Saved.CheckStar.ID)
            Assert.Equal("000-BCP-303", Saved.ListOfCompStars.Single.ID)
            Assert.True(Main.mIDCardsMemory.IDCardExists("ZTF J214250.0+433530"))
            Assert.True(Clone.IsDisposed)
        Finally
            Card.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Settings_DSSSizeOutOfRange_IsSetBackAndKept()
        ClickMenu(Main, "SettingsToolStripMenuItem3_Click")
        Dim Settings As IDCardSettingsForm = Main.mIDCardSettingsForm
        ' A DSS field above 30 arcmin falls back to 20 (as its box is left); one below 5 becomes 5.
        Settings.Settings_DSSsizeArcmin_TB.Text = "45"
        Handler(Settings, "Settings_DSSsizeArcmin_TB_Leave")
        Assert.Equal("20", Settings.Settings_DSSsizeArcmin_TB.Text)
        Assert.Equal(20, Main.PM.MainLevel.DSSsizeArcmin)
        Settings.Settings_DSSsizeArcmin_TB.Text = "3"
        Handler(Settings, "Settings_DSSsizeArcmin_TB_Leave")
        Assert.Equal(5, Main.PM.MainLevel.DSSsizeArcmin)
        Settings.Close()
        Application.DoEvents()
        Assert.False(Main.mIDCardSettingsFormVisible)
    End Sub

    <Fact>
    Public Sub Settings_DSSSizeTooLongForANumberBox_IsSetBackAndKept()
        ClickMenu(Main, "SettingsToolStripMenuItem3_Click")
        Dim Settings As IDCardSettingsForm = Main.mIDCardSettingsForm
        ' Sizes typed with many digits are above the limits like any other: set back, and kept.
        Settings.Settings_DSSsizeArcmin_TB.Text = "99999999999"
        Handler(Settings, "Settings_DSSsizeArcmin_TB_Leave")
        Assert.Equal("20", Settings.Settings_DSSsizeArcmin_TB.Text)
        Assert.Equal(20, Main.PM.MainLevel.DSSsizeArcmin)
        Settings.Settings_DSSsizePixels_TB.Text = "99999999999"
        Handler(Settings, "Settings_DSSsizePixels_TB_Leave")
        Assert.Equal("1200", Settings.Settings_DSSsizePixels_TB.Text)
        Assert.Equal(1200, Main.PM.MainLevel.DSSsizePixels)
        Settings.Close()
        Application.DoEvents()
    End Sub

    ' Opens a 20x10 8-bit image whose header holds its telescope (the FOCALLEN card given) and camera,
    ' and its Image statistics window; returns the image's window.
    Private Function OpenImageStatistics(FileName As String, FocalLengthCard As String, Optional PixelSize As String = "5.0") As IDCardForm
        Dim Cards As String() = {"SIMPLE  =                    T", "BITPIX  =                    8", "NAXIS   =                    2", "NAXIS1  =                   20", "NAXIS2  =                   10",
                                 FocalLengthCard, "XPIXSZ  = " & PixelSize.PadLeft(20), "YPIXSZ  = " & PixelSize.PadLeft(20), "XBINNING=                    1", "YBINNING=                    1", "END"}
        FileName = Path.Combine(Folder, FileName)
        File.WriteAllBytes(FileName, Text.Encoding.ASCII.GetBytes(String.Concat(Cards.Select(Function(c) c.PadRight(80))).PadRight(2880)).Concat(Enumerable.Range(0, 2880).Select(Function(i) CByte(i Mod 100))).ToArray)
        Main.OpenFITSimage(FileName)
        Dim Viewer As IDCardForm = Main.ListOfIDCardForms.Last
        Viewer.PopUpMenuItemHandler(New ToolStripMenuItem("Image statistics..."))
        Return Viewer
    End Function

    <Fact>
    Public Sub ImageStatistics_GiveThePixelScaleOfTheHeader_AndRecalculateATypedFocalLength()
        Dim Viewer As IDCardForm = OpenImageStatistics("stats.fits", "FOCALLEN=                 1000")
        Dim Stats As IDCardStatsForm = Viewer.IDCardStatsForm
        Assert.Equal("1.03x1.03", Stats.PixelScale_TB.Text)
        Stats.TeleFocalLengthMm_TB.Text = "500"
        Handler(Stats, "Recalculate_Btn_Click")
        Assert.Equal("2.06x2.06", Stats.PixelScale_TB.Text)
        Stats.Close()
        Application.DoEvents()
        Assert.False(Viewer.IDCardStatsFormVisible)
        ' A 3.76 micron pixel keeps its decimals through the shown text: 0.78"/pixel at 1000 mm, 1.55 at
        ' 500 mm after Recalculate (a pixel read back as 4 micron gives 1.65).
        Stats = OpenImageStatistics("stats376.fits", "FOCALLEN=                 1000", "3.76").IDCardStatsForm
        Assert.Equal("3.76x3.76", Stats.CamPixelSizeMicron_TB.Text)
        Assert.Equal("0.78x0.78", Stats.PixelScale_TB.Text)
        Stats.TeleFocalLengthMm_TB.Text = "500"
        Stats.Recalculate_Btn.PerformClick()
        Assert.Equal("1.55x1.55", Stats.PixelScale_TB.Text)
        Stats.Close()
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub ImageStatistics_OfAFocalLengthInInches_GiveThePixelScaleOfItsMillimetres()
        ' FOCALLEN 40 inches is 1016 mm: 5 micron pixels give 1.02"/pixel.
        Dim Stats As IDCardStatsForm = OpenImageStatistics("statsinch.fits", "FOCALLEN=                   40 / [inches] Focal length").IDCardStatsForm
        Assert.Equal("1.02x1.02", Stats.PixelScale_TB.Text)
        Stats.Close()
        Application.DoEvents()
    End Sub
End Class
