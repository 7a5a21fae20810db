Imports System.IO
Imports System.Reflection
Imports Xunit

''' <summary>
''' Opening, viewing, saving and editing FITS images through the program's own classes, as its File
''' menu, light curve window, header tools and Split window join them, on small star fields written
''' here card by card.
''' </summary>
Public Class FitsImageTests

    Private Shared ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "PhotoRT.FitsImageTests." & Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' Writes a 40 x 30 16-bit image (BZERO 32768) of background 1000 with a star at (10, 12), or
    ''' with NAXIS3 = 3 planes scaled 1, 0.5 and 0.25.
    ''' </summary>
    Private Shared Function WriteStarField(Name As String, Optional Planes As Integer = 1, Optional Extra As String() = Nothing, Optional Mosaic As Func(Of Integer, Integer, Double) = Nothing) As String
        Directory.CreateDirectory(Folder)
        Dim FileName As String = Path.Combine(Folder, Name)
        Dim Cards As New List(Of String) From {"SIMPLE  =                    T", "BITPIX  =                   16",
            "NAXIS   =                    " & If(Planes = 1, "2", "3"), "NAXIS1  =                   40", "NAXIS2  =                   30"}
        If Planes > 1 Then Cards.Add("NAXIS3  =                    " & Planes)
        Cards.AddRange({"BZERO   =                32768", "BSCALE  =                    1", "OBJECT  = 'TEST FIELD'         / synthetic",
                        "EXPTIME =                   60 / seconds", "DATE-OBS= '2024-03-01T22:10:00'", "FILTER  = 'V       '"})
        If Extra IsNot Nothing Then Cards.AddRange(Extra)
        Cards.Add("END")
        Using W As New BinaryWriter(File.Create(FileName))
            For Each Card As String In Cards
                W.Write(Text.Encoding.ASCII.GetBytes(Card.PadRight(80)))
            Next
            W.Write(Text.Encoding.ASCII.GetBytes(New String(" "c, 2880 - Cards.Count * 80)))
            For p As Integer = 0 To Planes - 1
                For y As Integer = 0 To 29
                    For x As Integer = 0 To 39
                        Dim v As Double = (1000 + 5000 * Math.Exp(-((x - 10) ^ 2 + (y - 12) ^ 2) / 4.5)) / (2 ^ p)
                        If Mosaic IsNot Nothing Then v = Mosaic(x, y)
                        Dim Raw As Short = CShort(Math.Round(v) - 32768)
                        W.Write(CByte((Raw >> 8) And &HFF))
                        W.Write(CByte(Raw And &HFF))
                    Next
                Next
            Next
            W.Write(New Byte((2880 - (W.BaseStream.Length Mod 2880)) Mod 2880 - 1) {})
        End Using
        Return FileName
    End Function

    ''' <summary>The recent files list as the main window's start makes it, under File > Recent files.</summary>
    Private Shared Function StartRecentFiles() As ToolStripMenuItem
        GetType(Global.PhotoRT.PhotoRT).GetMethod("InitMRUManager", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Main, Nothing)
        Return CType(GetType(Global.PhotoRT.PhotoRT).GetProperty("MRUFileList_TSMI", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Main), ToolStripMenuItem)
    End Function

    Private Shared Function Load(FileName As String) As FitsFile
        Dim ff As New FitsFile(False) With {.PM = Main.PM}
        Dim ErrMsg As String = ""
        Assert.True(ff.LoadFile(FileName, True, ErrMsg, True, False), ErrMsg)
        Return ff
    End Function

    <Fact>
    Public Sub OpenFitsFile_ThenSaveAs_OpensAgainWithTheSamePixelsAndHeader()
        Dim Source As String = WriteStarField("open16.fits")
        ' File > Open FITS file: the image comes up in a new image window of the main window.
        Main.OpenFITSimage(Source)
        Dim Viewer As IDCardForm = Main.ListOfIDCardForms.Single(Function(f) f.FitsFile.FileName = Source)
        Dim Image As MyFITS.FITSImage = Viewer.FitsFile.MyFitsImage
        Assert.Equal(40, Image.Width)
        Assert.Equal(30, Image.Height)
        Assert.Equal(6000, Image.Image(10, 12), 0)
        Assert.Equal(1000, Image.Median(), 0)

        ' File > Save FITS file as: the active image window's image is written where the dialog points.
        Dim Saved As String = Path.Combine(Folder, "saved16.fits")
        Viewer.Activate()
        StartRecentFiles()
        Using Answer As New ModalAnswerer With {.FileName = Saved}
            ClickMenu(Main, "SaveFITSFileAsToolStripMenuItem_Click")
        End Using
        Assert.Equal(Saved, Viewer.Text)
        Dim Again As FitsFile = Load(Saved)
        Assert.Equal(Image.Image, Again.MyFitsImage.Image)
        Assert.Equal("16", Again.GetKeyValue("BITPIX"))
        Assert.Equal("TEST FIELD", Again.GetKeyValue("OBJECT"))
        Assert.Equal(60, CDbl(Again.GetKeyValue("EXPTIME")))
        Assert.Equal("2024-03-01T22:10:00", Again.GetKeyValue("DATE-OBS"))

        ' A place where no file can be written (a read-only system folder): the user is told so, and
        ' the window keeps the name of the file it was last saved to.
        Using Answer As New ModalAnswerer With {.FileName = "/proc/saved16.fits"}
            ClickMenu(Main, "SaveFITSFileAsToolStripMenuItem_Click")
            Assert.Contains(Answer.Said, Function(s) s.StartsWith("The FITS file could not be saved"))
        End Using
        Assert.Equal(Saved, Viewer.Text)
    End Sub

    <Fact>
    Public Sub FileExit_WithImageWindowsOpen_EndsTheProgramAndNamesItsSettingsFile()
        ' The program as the README starts it, in a process of its own (Exit ends its process), on
        ' the settings a first start leaves, with the Gaia service pointed at this machine.
        Dim Home As String = Path.Combine(Folder, "home"), Documents As String = Path.Combine(Home, "Phoranso")
        Directory.CreateDirectory(Documents)
        File.WriteAllText(Path.Combine(Documents, "PhoransoFeatures.json"), "{""SkipInternetTests"": true}")
        Dim Settings As Global.PhotoRT.PhotoRT = DefaultInstance
        Settings.DocumentsFolder = Documents
        Settings.PM.PhoransoSettingsFile = ""
        Settings.PM.MainLevel.HideScreenResolutionWarning = True
        Settings.PM.MainLevel.HideExcelWarning = True
        Settings.PM.MainLevel.GaiaDR3Server = "http://127.0.0.1:" & FreePort()
        Settings.PM.WriteMemoryToFile(False)
        Dim Image As String = WriteStarField("exit16.fits")

        Dim Start As New ProcessStartInfo("mono", """" & GetType(Global.PhotoRT.PhotoRT).Assembly.Location & """") With {.UseShellExecute = False, .WorkingDirectory = Home, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Start.EnvironmentVariables("HOME") = Home
        Start.EnvironmentVariables("MONO_IOMAP") = "all"
        Using Program As Process = Process.Start(Start)
            Program.BeginOutputReadLine() : Program.BeginErrorReadLine()
            Try
                Dim Shown = Function(Name As String) Xdo("search --onlyvisible --name """ & Name & """") <> ""
                ' The start's questions answered as a user does (trial mode: Continue; OK; No).
                Assert.True(WaitFor(Function()
                                        Xdo("search --onlyvisible --name ""^(Continue|OK|No)$"" mousemove --window %1 4 4 click 1")
                                        Return Shown("^MainMenu_MS$") AndAlso Not Shown("^(Continue|OK|No)$")
                                    End Function, 120))
                ' File (the menu strip's first item), then the item's key.
                Dim FileMenu = Sub(Key As String)
                                   Xdo("search --onlyvisible --name ""^MainMenu_MS$"" mousemove --window %1 20 10 click 1")
                                   Threading.Thread.Sleep(1000)
                                   Xdo("key " & Key)
                               End Sub
                For i As Integer = 1 To 5
                    FileMenu("o")
                    Assert.True(WaitFor(Function() Shown("^Open$"), 30))
                    Xdo("type """ & Image & """")
                    Xdo("key Return")
                    Assert.True(WaitFor(Function() Not Shown("^Open$") AndAlso Xdo("search --onlyvisible --name ""^" & Image & "$""").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Length = i, 30))
                Next
                ' Exit ends the program with the windows open, as it does with none.
                FileMenu("x")
                Assert.True(Program.WaitForExit(20000), "File > Exit did not end the program")
                Assert.Equal(0, Program.ExitCode)
            Finally
                If Not Program.HasExited Then Program.Kill()
            End Try
        End Using
        ' The next start reads the settings file that the Mono registry names.
        Assert.Contains(">" & Home & "\Phoranso\PhoransoSettings.xml<", File.ReadAllText(Path.Combine(Home, ".mono", "registry", "CurrentUser", "phoranso", "values.xml")))
    End Sub

    <Fact>
    Public Sub RecentFiles_ListsTheFilesOpened_AndReopensOne()
        Dim First As String = WriteStarField("first.fits"), Second As String = WriteStarField("second.fits")
        Dim Recent As ToolStripMenuItem = StartRecentFiles()
        For Each Name As String In {First, Second}
            Using Answer As New ModalAnswerer With {.FileName = Name}
                ClickMenu(Main, "OpenFileToolStripMenuItem_Click")
            End Using
        Next
        Assert.Equal({"&1 " & Second, "&2 " & First}, Recent.DropDownItems.Cast(Of ToolStripItem).Select(Function(i) i.Text).ToArray)
        Assert.Equal(2, Main.ListOfIDCardForms.Count)

        Recent.DropDownItems(1).PerformClick()
        Assert.Equal(3, Main.ListOfIDCardForms.Count)
        Assert.Equal(First, Main.ListOfIDCardForms.Last.FitsFile.FileName)
        Assert.Equal("&1 " & First, Recent.DropDownItems(0).Text)
    End Sub

    <Fact>
    Public Sub OpenFitsFile_WithABrokenHeaderValue_OpensTheImageWithTheValueAsWritten()
        Dim Source As String = WriteStarField("broken.fits", Extra:={"GAIN    =                 1.O5 / e-/ADU"})
        Main.OpenFITSimage(Source)
        Dim Viewer As IDCardForm = Main.ListOfIDCardForms.Single(Function(f) f.FitsFile.FileName = Source)
        Assert.Equal(6000, Viewer.FitsFile.MyFitsImage.Image(10, 12), 0)
        Assert.Equal("1.O5", Viewer.FitsFile.GetKeyValue("GAIN"))
    End Sub

    <Fact>
    Public Sub OpenFitsFile_OfAFileThatIsNotFits_IsRefused()
        Directory.CreateDirectory(Folder)
        Dim NotFits As String = Path.Combine(Folder, "notfits.fits")
        File.WriteAllText(NotFits, String.Join(vbLf, Enumerable.Repeat("this is not a FITS file", 200)))
        ' The load the image window makes; on False it shows ErrMsg and opens no image.
        Dim ff As New FitsFile(False) With {.PM = Main.PM}
        Dim ErrMsg As String = ""
        Assert.False(ff.LoadFile(NotFits, True, ErrMsg, True, False))
        Assert.NotEqual("", ErrMsg)
    End Sub

    <Fact>
    Public Sub HeaderEditor_ChangesAndDeletesCards_AndTheHeaderViewShowsThem()
        Dim FileName As String = WriteStarField("edit16.fits", Extra:={"OBSERVER= 'NOBODY  '           / who"})
        Dim Before As Byte() = File.ReadAllBytes(FileName)
        Dim Editor As New HeaderEditorForm
        ' A text card changed keeps its comment; a number card is written right-justified.
        Assert.True(Editor.ModifyFitsHeaderKeyword(FileName, "observer", HeaderEditorForm.FitsHeaderOperation.UpdateKeyword, "J. O'Brien", True))
        Assert.True(Editor.ModifyFitsHeaderKeyword(FileName, "EXPTIME", HeaderEditorForm.FitsHeaderOperation.UpdateKeyword, "120", False, "s"))
        Assert.True(Editor.ModifyFitsHeaderKeyword(FileName, "FILTER", HeaderEditorForm.FitsHeaderOperation.DeleteKeyword))

        Dim After As Byte() = File.ReadAllBytes(FileName)
        Dim Header As String = Text.Encoding.ASCII.GetString(After, 0, 2880)
        Assert.Contains("OBSERVER= 'J. O''Brien'        / who".PadRight(80), Header)
        Assert.Contains("EXPTIME =                  120 / s".PadRight(80), Header)
        Assert.DoesNotContain("FILTER", Header)
        Assert.Equal(Before.Skip(2880), After.Skip(2880))

        ' The FITS header view of the image window lists the cards as the file now holds them, at the
        ' screen scale the main window sets at start.
        Main.ScaleX = 1 : Main.ScaleY = 1
        Main.OpenFITSimage(FileName)
        Dim Viewer As IDCardForm = Main.ListOfIDCardForms.Last
        Dim View As New FitsHeaderForm
        View.Initialize(Viewer)
        Dim Grid As DataGridView = View.Controls.Find("DGV", True).OfType(Of DataGridView).Single
        Dim Rows = Grid.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).ToDictionary(Function(r) CStr(r.Cells(0).Value).Trim, Function(r) CStr(r.Cells(1).Value).Trim)
        Assert.Equal("J. O'Brien", Rows("OBSERVER").Trim("'"c).Replace("''", "'").Trim)
        Assert.Equal("120", Rows("EXPTIME"))
        Assert.False(Rows.ContainsKey("FILTER"))

        ' A click on a row selects it and leaves the clipboard as it was; the right-click menu's Copy and Ctrl+C copy it.
        Dim Row As DataGridViewRow = Grid.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(0).Value).Trim = "OBSERVER")
        Dim Cell As Rectangle = Grid.GetCellDisplayRectangle(1, Row.Index, False)
        Dim LeftClick As New MouseEventArgs(MouseButtons.Left, 1, Cell.X + 5, Cell.Y + Cell.Height \ 2, 0)
        Clipboard.SetText("kept")
        For Each Raise In {"OnMouseDown", "OnClick", "OnMouseUp"}
            GetType(DataGridView).GetMethod(Raise, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Grid, {LeftClick})
        Next
        Assert.Equal({Row.Index}, Grid.SelectedRows.Cast(Of DataGridViewRow).Select(Function(r) r.Index).ToArray)
        Assert.Equal("kept", Clipboard.GetText())
        Grid.ContextMenuStrip.Items(0).PerformClick()
        Assert.StartsWith("OBSERVER", Clipboard.GetText().TrimStart())
        Clipboard.SetText("kept")
        GetType(DataGridView).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Grid, {New KeyEventArgs(Keys.Control Or Keys.C)})
        Assert.StartsWith("OBSERVER", Clipboard.GetText().TrimStart())
    End Sub

    <Fact>
    Public Sub LightCurveWindow_RightClickMenu_FullViewPropertiesAndSaveImageToPng()
        ' The window as the photometry window makes it, at the screen scale the main window sets at start.
        Main.ScaleX = 1 : Main.ScaleY = 1
        Dim Win As ObsWindow = CType(GetType(PhotometryForm).GetMethod("CreateNewObsWindowAndForm", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(New PhotometryForm,
            {"Photometry", New PhotometryForm.TargetStarDescriptor With {.TargetName = "TEST", .StarAperture = 5, .Gap = 3, .Annulus = 5}, True, False}), ObsWindow)
        Dim Form As ObsWindowForm = Win.ObsWinForm
        Dim Obs As New List(Of LightCurveBroker.BrokerItem)
        For i As Integer = 0 To 9
            Dim Item As New LightCurveBroker.BrokerItem With {.TargetStarName = "TEST", .Filter = "V", .JDMidExp = 2460371.4 + i * 0.01,
                .FitsFilePath = Path.Combine(Folder, "obs" & i & ".fits"), .CheckStarId = "CHK"}
            Item.TargetStar.StarMag = 12 + 0.3 * Math.Sin(i)
            Item.TargetStar.StarMagError = 0.02
            Item.CheckStar.StarMag = 11.5
            Obs.Add(Item)
        Next
        Assert.True(Win.DrawLightCurve(Obs))
        Assert.Equal(10, Win.NbrObs)

        ' The main window's right-click menu, opened by a right click on the chart away from the points.
        Dim Menu As ContextMenuStrip = CType(GetType(Global.PhotoRT.PhotoRT).GetProperty("RightMouseClickPopUp_CMS", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Main), ContextMenuStrip)
        Dim Choose = Sub(ItemName As String)
                         GetType(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(GetType(ObsWindowForm).GetProperty("Chart1").GetValue(Form), {New MouseEventArgs(MouseButtons.Right, 1, 3, 3, 0)})
                         Assert.Same(Form, Menu.SourceControl)
                         Menu.Items(ItemName).PerformClick()
                         Menu.Close()
                     End Sub

        ' Full view.
        Win.ZoomArea(2460371.42, 2460371.45, 13, 11)
        Win.ZoomMode = True
        Choose("RightClick_FullView")
        Assert.False(Win.ZoomMode)
        Assert.Equal(Win.XAxisMinOvershootValue, Win.XAxisMinZoomValue)
        Assert.True(Win.XAxisMinZoomValue < 2460371.4 AndAlso Win.XAxisMaxZoomValue > 2460371.49)

        ' Properties.
        Choose("RightClick_Properties")
        Assert.True(Form.ObsWinPropertiesFormVisible)
        Assert.Contains(AllControls(Form.ObsWinPropertiesForm), Function(c) TypeOf c Is LSComboBoxCSharp.LineStyleComboBox AndAlso CType(c, ComboBox).Items.Count = 5)
        Form.ObsWinPropertiesForm.Close()

        ' Save image to png file: the window as shown, its labels and title included. (Under Mono the
        ' chart itself stays empty: Mono's Chart cannot take a ChartArea.)
        Directory.CreateDirectory(Folder)
        Dim Png As String = Path.Combine(Folder, "lightcurve.png")
        Using Answer As New ModalAnswerer With {.FileName = Png}
            Choose("RightClick_CopyImageToPngFile")
            Assert.Contains("Image saved to png file", Answer.Said)
        End Using
        Using Saved As New Bitmap(Png)
            Assert.True(Saved.Width > 100 AndAlso Saved.Height > 100)
            Dim Colours As New HashSet(Of Integer)
            For y As Integer = 1 To Saved.Height - 2
                For x As Integer = 1 To Saved.Width - 2
                    Colours.Add(Saved.GetPixel(x, y).ToArgb)
                Next
            Next
            Assert.True(Colours.Count > 2)
        End Using
        ' A place where no file can be written (a read-only system folder): the user is told so.
        Using Answer As New ModalAnswerer With {.FileName = "/proc/lightcurve.png"}
            Choose("RightClick_CopyImageToPngFile")
            Assert.Contains(Answer.Said, Function(s) s.StartsWith("Image could not be saved to png file"))
        End Using
        Form.Close()
    End Sub

    Private Shared Function AllControls(Parent As Control) As IEnumerable(Of Control)
        Return Parent.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    <Fact>
    Public Sub SplitColorFitsFile_ThreePlanes_GivesOneFilePerChannel()
        Dim Source As String = WriteStarField("rgb.fits", Planes:=3)
        Dim R As String = Path.Combine(Folder, "R"), G As String = Path.Combine(Folder, "G"), B As String = Path.Combine(Folder, "B")
        For Each d In {R, G, B}
            Directory.CreateDirectory(d)
        Next
        ' One file of the Split button's loop.
        Dim Converter As New FitsColorConverter(Source, New ProgressBar)
        Assert.True(Converter.SplitColorFitsFile(R, G, B, "Bayer Binning", Path.Combine(Folder, "SplitLogFile.txt")))
        Dim Peaks As New List(Of Double)
        For Each d In {R, G, B}
            Dim Channel As FitsFile = Load(Directory.GetFiles(d).Single)
            Assert.Equal(40, Channel.MyFitsImage.Width)
            Peaks.Add(Channel.MyFitsImage.Image(10, 12))
        Next
        Assert.Equal({6000.0, 3000.0, 1500.0}, Peaks.ToArray)
        ' The split file is closed: it can be written again (as the header editor does).
        File.Open(Source, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Dispose()
        ' So is a file cut short, whose reading fails.
        Dim Cut As String = Path.Combine(Folder, "cut.fits")
        File.WriteAllBytes(Cut, File.ReadAllBytes(Source).Take(4000).ToArray)
        Assert.False(New FitsColorConverter(Cut, New ProgressBar).SplitColorFitsFile(R, G, B, "Bayer Binning", Path.Combine(Folder, "SplitLogFile.txt")))
        File.Open(Cut, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Dispose()

        ' Four planes are not an RGB file: it fails, is logged and gives no channel files.
        Dim Rgba As String = WriteStarField("rgba.fits", Planes:=4)
        Assert.False(New FitsColorConverter(Rgba, New ProgressBar).SplitColorFitsFile(R, G, B, "Bayer Binning", Path.Combine(Folder, "SplitLogFile.txt")))
        Assert.Contains("Unsupported file format in color FITS file: " & Rgba, File.ReadAllText(Path.Combine(Folder, "SplitLogFile.txt")))
        Assert.All({R, G, B}, Sub(d) Assert.Single(Directory.GetFiles(d)))
    End Sub

    <Fact>
    Public Sub SplitColorFitsFile_BayerMosaic_BinsEachColourSiteOfTheSetPattern()
        ' An RGGB mosaic without BAYERPAT: red sites 4000, green 2000 and 2200, blue 1000; the red of the cell (4, 5) is 9000.
        Dim Source As String = WriteStarField("bayer.fits",
            Mosaic:=Function(x, y) If(x Mod 2 = 0 AndAlso y Mod 2 = 0, If(x = 8 AndAlso y = 10, 9000, 4000), If(x Mod 2 = 1 AndAlso y Mod 2 = 1, 1000, If(y Mod 2 = 0, 2000, 2200))))
        Dim R As String = Path.Combine(Folder, "BR"), G As String = Path.Combine(Folder, "BG"), B As String = Path.Combine(Folder, "BB")
        For Each d In {R, G, B}
            Directory.CreateDirectory(d)
        Next
        Dim Log As String = Path.Combine(Folder, "SplitLogFile.txt")
        ' Without a pattern in the header or in the settings, the file is not taken for a colour one.
        Main.PM.MainLevel.BayerPat = ""
        Assert.False(New FitsColorConverter(Source, New ProgressBar).SplitColorFitsFile(R, G, B, "Bayer Binning", Log))
        Assert.Contains("Not a color FITS file: " & Source, File.ReadAllText(Log))

        Main.PM.MainLevel.BayerPat = "RGGB"
        Assert.True(New FitsColorConverter(Source, New ProgressBar).SplitColorFitsFile(R, G, B, "Bayer Binning", Log))
        Dim Channels As MyFITS.FITSImage() = {R, G, B}.Select(Function(d) Load(Directory.GetFiles(d).Single).MyFitsImage).ToArray
        Assert.All(Channels, Sub(c) Assert.Equal({20, 15}, {c.Width, c.Height}))
        Assert.Equal({9000.0, 2100.0, 1000.0}, Channels.Select(Function(c) c.Image(4, 5)).ToArray)
        Assert.Equal({4000.0, 2100.0, 1000.0}, Channels.Select(Function(c) c.Image(0, 0)).ToArray)

        ' The two full-size methods give each plane its own colour: at the red site (8, 10) its red, the greens' mean
        ' and the blue about it.
        For Each Method In {"Bilinear Demosaicing", "Bayer Spreading"}
            Assert.True(New FitsColorConverter(Source, New ProgressBar).SplitColorFitsFile(R, G, B, Method, Log))
            Channels = {R, G, B}.Select(Function(d) Load(Directory.GetFiles(d).Single).MyFitsImage).ToArray
            Assert.All(Channels, Sub(c) Assert.Equal({40, 30}, {c.Width, c.Height}))
            Assert.Equal({9000.0, 2100.0, 1000.0}, Channels.Select(Function(c) c.Image(8, 10)).ToArray)
        Next
    End Sub

End Class
