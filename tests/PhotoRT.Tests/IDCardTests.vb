Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports Xunit

''' <summary>
''' Variable ID card jobs through the program's own classes, against the VSX and VSP stand-ins of
''' stubs/ started here on free local ports and reached through the program's AAVSO server settings.
''' </summary>
<Collection("Program windows")>
Public Class IDCardTests

    Private Shared ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "PhotoRT.IDCardTests." & Guid.NewGuid().ToString("N"))
    Private Shared ReadOnly VsxServer As String = "http://localhost:" & FreePort()
    Private Shared ReadOnly VspServer As String = "http://localhost:" & FreePort()
    Private Shared ReadOnly Services As Boolean = StartServices()

    Private Shared Function StartServices() As Boolean
        Dim StubFolder As String = Path.GetDirectoryName(GetType(VSX.VsxService).Assembly.Location)
        Call New VSX.VsxService(StubFolder).Start(VsxServer)
        Call New VSP.VspService(StubFolder).Start(VspServer)
        File.Delete(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Phoranso", "IDCards", "SS Cyg.xml"))
        Return True
    End Function

    Public Sub New()
        Assert.True(Services)
        ' The scale of the windows, as the main window's Load sets it at 96 dpi.
        Main.ScaleX = 1 : Main.ScaleY = 1
        Main.PM.MainLevel.AAVSOvsxServer = VsxServer
        Main.PM.MainLevel.AAVSOvspServer = VspServer
        ' The APASS cache goes to a folder of its own; ID cards load from the user's Documents as at start.
        Main.DocumentsFolder = Folder
        Main.IDCardsFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Phoranso", "IDCards")
        Directory.CreateDirectory(Path.Combine(Main.IDCardsFolder, "Inactives"))
        Main.mIDCardsMemory = New IDCardsMemory(Main.IDCardsFolder, New Logger)
        Main.mIDCardsMemory.InitializeIDCardsMemory()
    End Sub

    ''' <summary>A card of one ref, one check and one comp star, written as the program writes a card it holds.</summary>
    Private Shared Function WriteCard(Name As String, RAd As Double, DEd As Double, CardFolder As String) As IDCard
        Dim Card As New IDCard With {.TargetName = Name, .Comment = "made", .ChartID = "X1", .VariabilityType = "EA", .MaxMag = "10.1 V", .MinMag = "11.3 V", .Period = "1.25"}
        Card.TargetStar.RAd = RAd : Card.TargetStar.DEd = DEd
        Card.ListOfRefStars.Add(New APR.PhotometricStar With {.ID = Name & " R", .RAd = RAd + 0.01, .DEd = DEd, .V = 10.5})
        Card.CheckStar = New APR.PhotometricStar With {.ID = Name & " K", .RAd = RAd, .DEd = DEd + 0.01, .V = 11.5}
        Card.ListOfCompStars.Add(New APR.PhotometricStar With {.ID = Name & " C", .RAd = RAd - 0.01, .DEd = DEd, .V = 12.5})
        Directory.CreateDirectory(CardFolder)
        Assert.True(New IDCardWriter().SaveIDCardWithPhotometricStars(Card, Path.Combine(CardFolder, Name & ".xml")))
        Return Card
    End Function

    Private Shared Function Member(Target As Object, Name As String) As Object
        Return Target.GetType().GetField(Name, BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.IgnoreCase).GetValue(Target)
    End Function

    Private Shared Function MenuItem(Items As ToolStripItemCollection, ParamArray Texts As String()) As ToolStripMenuItem
        Dim Item As ToolStripMenuItem = Items.OfType(Of ToolStripMenuItem).Single(Function(i) i.Text = Texts(0))
        Return If(Texts.Length = 1, Item, MenuItem(Item.DropDownItems, Texts.Skip(1).ToArray))
    End Function

    <Fact>
    Public Sub Manager_ListsSortsDeactivatesFiltersAndDeletesCards()
        For Each Name As String In {"MGR Alpha", "MGR Beta", "MGR Gamma"}
            File.Delete(Path.Combine(Main.IDCardsFolder, "Inactives", Name & ".xml"))
        Next
        WriteCard("MGR Beta", 30, 10, Main.IDCardsFolder)
        WriteCard("MGR Alpha", 20, 10, Main.IDCardsFolder)
        WriteCard("MGR Gamma", 10, 10, Main.IDCardsFolder)
        ' Two cards near the celestial pole, beside RA 0: 0.6 degrees of RA there are 6.3' of sky,
        ' 3.1 degrees 32'.
        WriteCard("FLD Polar In", 0.5, 80, Main.IDCardsFolder)
        WriteCard("FLD Polar Out", 3.0, 80, Main.IDCardsFolder)
        Main.CurrentDataBaseName = "Master"
        Dim Manager As New NewIDCardManagerForm
        Try
            Manager.Initialize()
            Dim Grid As DataGridView = CType(Member(Manager, "_DGV2"), DataGridView)
            Dim Menus As MenuStrip = CType(Member(Manager, "MenuStrip1"), MenuStrip)
            Dim Shown As Func(Of String()) = Function() CType(Member(Manager, "bs"), BindingSource).Cast(Of IDCard).Select(Function(c) c.TargetName).Where(Function(n) n.StartsWith("MGR")).ToArray
            Dim SelectRow As Action(Of String) = Sub(Name) Grid.CurrentCell = Grid.Rows.Cast(Of DataGridViewRow).Single(Function(r) CType(r.DataBoundItem, IDCard).TargetName = Name).Cells(0)
            Assert.Equal({"MGR Alpha", "MGR Beta", "MGR Gamma"}, Shown())
            ' Edit ID Cards drops down over the grid while the window messages are processed: the grid
            ' does not paint itself over and over (the menus never showed).
            Dim Paints As Integer = 0
            AddHandler Grid.Paint, Sub()
                                       Paints += 1
                                       If Paints > 100 Then Throw New InvalidOperationException("The grid paints itself without end")
                                   End Sub
            MenuItem(Menus.Items, "Edit ID Cards").ShowDropDown()
            Application.DoEvents()
            MenuItem(Menus.Items, "Edit ID Cards").HideDropDown()

            ' A click on the RA header sorts by RA.
            Dim HeaderClick As MethodInfo = GetType(NewIDCardManagerForm).GetMethod("DGV2_ColumnHeaderMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance)
            HeaderClick.Invoke(Manager, {Grid, New DataGridViewCellMouseEventArgs(Grid.Columns("RA").Index, -1, 0, 0, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))})
            Assert.Equal({"MGR Gamma", "MGR Alpha", "MGR Beta"}, Shown())

            ' Edit > Deactivate ID Cards on the selected row moves its file to Inactives.
            SelectRow("MGR Alpha")
            MenuItem(Menus.Items, "Edit ID Cards", "Deactivate ID Cards").PerformClick()
            Assert.True(File.Exists(Path.Combine(Main.IDCardsFolder, "Inactives", "MGR Alpha.xml")))
            Assert.False(File.Exists(Path.Combine(Main.IDCardsFolder, "MGR Alpha.xml")))
            MenuItem(Menus.Items, "Filter ID Cards", "Active only").PerformClick()
            Assert.Equal({"MGR Gamma", "MGR Beta"}, Shown())

            ' Edit > Delete > Complete ID Card, confirmed, takes the card off the list and off the disk.
            SelectRow("MGR Beta")
            Using Answer As New ModalAnswerer
                MenuItem(Menus.Items, "Edit ID Cards", "Delete", "Complete ID Card").PerformClick()
                Assert.Contains("Do you want to continue?", Answer.Said.Single)
            End Using
            Assert.False(File.Exists(Path.Combine(Main.IDCardsFolder, "MGR Beta.xml")))
            Assert.Equal({"MGR Gamma"}, Shown())
            Application.DoEvents()
            Assert.Equal(CType(Member(Manager, "bs"), BindingSource).Count, Grid.Rows.Count)
            MenuItem(Menus.Items, "Filter ID Cards", "Clear all filters").PerformClick()
            Assert.Equal({"MGR Alpha", "MGR Gamma"}, Shown())
            Assert.False(CType(Member(Manager, "bs"), BindingSource).Cast(Of IDCard).Single(Function(c) c.TargetName = "MGR Alpha").Active)

            ' Filter > In Field Of View, a field of 30' x 30' centred at RA 359.9, Dec +80, keeps the
            ' cards whose targets lie in it.
            MenuItem(Menus.Items, "Filter ID Cards", "In Field Of View...").PerformClick()
            Dim Field As RaDeForm = CType(Member(Manager, "mLocationForm"), RaDeForm)
            Field.StarName_TB.Text = "359.9;80"
            Field.FOVwidth_TB.Text = "30" : Field.FOVheight_TB.Text = "30" : Field.FOVroll_TB.Text = "0"
            Field.OK_Btn.PerformClick()
            Assert.Equal({"FLD Polar In"}, CType(Member(Manager, "bs"), BindingSource).Cast(Of IDCard).Select(Function(c) c.TargetName).Where(Function(n) n.StartsWith("FLD")).ToArray)
        Finally
            Manager.Close()
        End Try
    End Sub

    ''' <summary>Variable ID Card > ID Cards manager, on the cards MGR Alpha, MGR Beta and MGR Gamma.</summary>
    Private Shared Function OpenManager() As NewIDCardManagerForm
        For Each Name As String In ForgetCards("MGR Alpha", "MGR Beta", "MGR Gamma")
            WriteCard(Name, 10, 10, Main.IDCardsFolder)
        Next
        Main.CurrentDataBaseName = "Master"
        ClickMenu(Main, "IDCardManager_TSMI_Click")
        Application.DoEvents()
        Return Main.NewIDCardManagerForm
    End Function

    <Fact>
    Public Sub Manager_FindBox_TakesATypedName_AndEnterSelectsItsRow()
        Dim Manager As NewIDCardManagerForm = OpenManager()
        Try
            ' Clicked in the middle of the field the menu bar shows for it (180 pixels from its left edge).
            Dim Box As ToolStripTextBox = CType(Member(Manager, "searchTextBox"), ToolStripTextBox)
            Dim Field As Rectangle = Box.Owner.RectangleToScreen(New Rectangle(Box.Bounds.X, Box.Bounds.Y, Base.SX(180), Box.Bounds.Height))
            Xdo($"mousemove {Field.X + Field.Width \ 2} {Field.Y + Field.Height \ 2} click 1")
            Xdo("type ""MGR Gamma""")
            Xdo("key Return")
            Dim Grid As DataGridView = CType(Member(Manager, "_DGV2"), DataGridView)
            Assert.True(WaitFor(Function() CType(Grid.CurrentRow.DataBoundItem, IDCard).TargetName = "MGR Gamma", 10))
        Finally
            Manager.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Manager_DeleteKey_NoKeepsEveryCard_YesRemovesOnlyTheSelectedCard()
        Dim Manager As NewIDCardManagerForm = OpenManager()
        Try
            Dim Grid As DataGridView = CType(Member(Manager, "_DGV2"), DataGridView)
            Dim Rows As Func(Of String()) = Function() Grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CType(r.DataBoundItem, IDCard).TargetName).Where(Function(n) n.StartsWith("MGR")).ToArray
            Dim Files As Func(Of String()) = Function() {"MGR Alpha", "MGR Beta", "MGR Gamma"}.Where(Function(n) File.Exists(Path.Combine(Main.IDCardsFolder, n & ".xml"))).ToArray
            ' MGR Gamma's row clicked and the Delete key pressed, twice: the box answered No, then Yes, by a
            ' click on its button from outside (the box holds the window messages).
            For Each Answer As String In {"No", "Yes"}
                Dim Row As Rectangle = Grid.RectangleToScreen(Grid.GetRowDisplayRectangle(Array.IndexOf(Rows(), "MGR Gamma"), True))
                Xdo($"mousemove {Row.X + 20} {Row.Y + Row.Height \ 2} click 1")
                Using Answering As Process = Process.Start("timeout", $"20 xdotool search --sync --onlyvisible --name ^{Answer}$ mousemove --window %1 4 4 click 1")
                    Xdo("key Delete")
                    Assert.True(WaitFor(Function() Answering.HasExited, 30) AndAlso Answering.ExitCode = 0, $"No box to answer {Answer}")
                End Using
                Application.DoEvents()
                Dim Kept As String() = If(Answer = "No", {"MGR Alpha", "MGR Beta", "MGR Gamma"}, {"MGR Alpha", "MGR Beta"})
                Assert.Equal(Kept, Rows())
                Assert.Equal(Kept, Files())
            Next
            Assert.EndsWith($"Showing {Grid.Rows.Count} ID Cards", Manager.Text)
        Finally
            Manager.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Manager_TwoCardsOfOneName_AreListedAndAnEditedCommentIsSavedWithoutAnError()
        ForgetCards("MGR Twin")
        Dim Manager As NewIDCardManagerForm = OpenManager()
        Try
            ' A new card of MGR Twin is made while a deactivated one of that name stands; Clear all
            ' filters reads the cards again.
            WriteCard("MGR Twin", 15, 10, Path.Combine(Main.IDCardsFolder, "Inactives"))
            WriteCard("MGR Twin", 15, 10, Main.IDCardsFolder)
            MenuItem(CType(Member(Manager, "MenuStrip1"), MenuStrip).Items, "Filter ID Cards", "Clear all filters").PerformClick()
            Dim Grid As DataGridView = CType(Member(Manager, "_DGV2"), DataGridView)
            Dim Twins As DataGridViewRow() = Grid.Rows.Cast(Of DataGridViewRow).Where(Function(r) CType(r.DataBoundItem, IDCard).TargetName = "MGR Twin").ToArray
            Assert.Equal(2, Twins.Length)
            Dim Card As IDCard = Nothing
            Assert.True(Main.mIDCardsMemory.IDCardExists("MGR Twin", Card))
            ' The active card's comment edited as a user does: its row clicked, its Comment cell made
            ' current, F2, the text typed and Enter, which moves down to the inactive card's row.
            Dim Active As DataGridViewRow = Twins.Single(Function(r) CType(r.DataBoundItem, IDCard).Active)
            Dim Row As Rectangle = Grid.RectangleToScreen(Grid.GetRowDisplayRectangle(Active.Index, True))
            Xdo($"mousemove {Row.X + 20} {Row.Y + Row.Height \ 2} click 1")
            Application.DoEvents()
            Grid.CurrentCell = Active.Cells("Comment")
            Using Answer As New ModalAnswerer
                Xdo("key F2")
                Xdo("type checked")
                Assert.True(WaitFor(Function() Grid.EditingControl?.Text = "checked", 10))
                ' Application.DoEvents hands a key to its window without the dialog-key step of the
                ' program's message loop (Application.Run), where the grid takes Enter, so the Enter
                ' key's message is put through that step here, as the loop does.
                Dim EnterKey As Message = Message.Create(Grid.EditingControl.Handle, &H100, New IntPtr(Keys.Enter), IntPtr.Zero)
                Grid.EditingControl.PreProcessControlMessage(EnterKey)
                Assert.Equal(Active.Index + 1, Grid.CurrentCell.RowIndex)
                Application.DoEvents()
                Assert.Empty(Answer.Said)
            End Using
            Assert.Contains("<Comment>checked</Comment>", File.ReadAllText(Path.Combine(Main.IDCardsFolder, "MGR Twin.xml")))
            Assert.True(Main.mIDCardsMemory.IDCardExists("MGR Twin", Card))
            Assert.True(Card.Active)
            Assert.Equal("checked", Card.Comment)
        Finally
            Manager.Close()
            ForgetCards("MGR Twin")
        End Try
    End Sub

    <Fact>
    Public Sub NewCard_FromAAVSOChart_IsSavedAndOpensWithTheSameStars()
        ' The look-up of the New ID card window: the typed name resolves to the chart of its formal name.
        Dim FormalName, Designation, RA, DEC As String
        Dim ChartId As String = ""
        Dim Chart As New List(Of FitsFile.PhoransoStar)
        Assert.True(Base.AAVSO_GetUIDChartId("ss  cyg", FormalName, Designation, ChartId, RA, DEC, Chart, "", 20, False))
        Assert.Equal("SS Cyg", FormalName)
        Assert.Equal("000-BCP-220", Designation)
        ' Loading the chart's comparison stars, as the window does once the chart id is known.
        Assert.True(Base.AAVSO_GetUIDChartId(FormalName, Nothing, Nothing, ChartId, Nothing, Nothing, Chart, "", 0, True))
        Assert.Equal({"000-BCP-301", "000-BCP-302", "000-BCP-303", "000-BCP-304"}, Chart.Select(Function(s) s.PCS.Id).ToArray)
        Assert.Equal(11.87, Chart(0).PCS.Vmag, 3)

        ' Saved as IDCardForm.SaveIDCard_int saves it, then opened through the ID cards memory.
        Dim Writer As New IDCardWriter With {.TargetName = FormalName, .Designation = Designation, .Comment = "first",
            .RAd = Base.ConvertSpaceDelimitedRAtoDegrees(RA.Replace(":", " ")), .DEd = Base.ConvertSpaceDelimitedDECtoDegrees(DEC.Replace(":", " ")),
            .ListOfRefStars = {Chart(0)}.ToList, .ListOfCheckStars = {Chart(1)}.ToList, .ListOfCompStars = {Chart(2), Chart(3)}.ToList}
        Writer.ChartID = ChartId
        Assert.True(Writer.SaveIDCard(False))
        Assert.True(Main.mIDCardsMemory.AddIDCard(FormalName))

        Dim Card As IDCard = Nothing
        Assert.True(Main.mIDCardsMemory.IDCardExists("SS Cyg", Card))
        Assert.Equal(ChartId, Card.ChartID)
        Assert.Equal(325.67834, Card.TargetStar.RAd, 3)
        Assert.Equal(43.58608, Card.TargetStar.DEd, 3)
        Assert.Equal("000-BCP-301", Card.ListOfRefStars.Single.ID)
        Assert.Equal("000-BCP-302", Card.CheckStar.ID)
        Assert.Equal({"000-BCP-303", "000-BCP-304"}, Card.ListOfCompStars.Select(Function(s) s.ID).ToArray)
        Assert.Equal(12.401, Card.ListOfCompStars(1).V, 3)
        Assert.Equal(325.64167, Card.ListOfCompStars(1).RAd, 4)

        ' Edited as the ID cards manager does: the card in memory changes, then its file is written again.
        Assert.True(Main.mIDCardsMemory.UpdateIDCardComment("SS Cyg", "edited"))
        Dim CardFile As String = Path.Combine(Main.IDCardsFolder, "SS Cyg.xml")
        Assert.True(New IDCardWriter().SaveIDCardWithPhotometricStars(Card, CardFile))
        Dim Edited As IDCard = IDCardReaderFast.ReadIDCardFromCustomXmlFile_XmlReader(CardFile)
        Assert.Equal("edited", Edited.Comment)
        Assert.Equal({"000-BCP-303", "000-BCP-304"}, Edited.ListOfCompStars.Select(Function(s) s.ID).ToArray)
        Assert.Equal("000-BCP-302", Edited.CheckStar.ID)

        ' A comparison star of the APASS catalogue with V, r and i, saved with the transformation
        ' "Calculate APASS R I z' mags" (Variable ID card settings): R = V - 1.09 (r - i) - 0.22,
        ' I = R - (r - i) - 0.21, and z = r - 1.72 (R - I) + 0.41.
        Dim Apass As New FitsFile.PhoransoStar With {.RAd = 325.7, .DEd = 43.59}
        Apass.PCS.Id = "APASS 325.70000+43.59000" : Apass.PCS.Source = PhotometricCatalogBase.CatalogSource.APASS_DR10
        Apass.PCS.RAd = 325.7 : Apass.PCS.DEd = 43.59
        Apass.PCS.Vmag = 12.0 : Apass.PCS.rmag = 11.9 : Apass.PCS.imag = 11.6
        Writer.ListOfCompStars.Add(Apass)
        Dim Transformation As Integer = Main.PM.MainLevel.SelectedMagTrans
        Main.PM.MainLevel.SelectedMagTrans = 4
        Try
            Assert.True(Writer.SaveIDCard(False))
        Finally
            Main.PM.MainLevel.SelectedMagTrans = Transformation
        End Try
        Dim Transformed As APR.PhotometricStar = IDCardReaderFast.ReadIDCardFromCustomXmlFile_XmlReader(CardFile).ListOfCompStars.Last
        Assert.Equal("APASS 325.70000+43.59000", Transformed.ID)
        Assert.Equal(11.453, Transformed.R, 3)
        Assert.Equal(10.943, Transformed.I, 3)
        Assert.Equal(11.433, Transformed.SZ, 3)
    End Sub

    ''' <summary>Answers the folder windows the program opens with Folder, from a timer ticking in their message loop.</summary>
    Private NotInheritable Class FolderAnswerer
        Implements IDisposable
        Private WithEvents Ticker As New Timer With {.Interval = 100}
        Private ReadOnly Folder As String
        Public Sub New(Folder As String)
            Me.Folder = Folder
            Ticker.Start()
        End Sub
        Private Sub Ticker_Tick(sender As Object, e As EventArgs) Handles Ticker.Tick
            For Each F As Form In Application.OpenForms.Cast(Of Form).ToList
                Dim Owner As FieldInfo = F.GetType().GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance)
                Dim Dialog As FolderBrowserDialog = If(Owner Is Nothing, Nothing, TryCast(Owner.GetValue(F), FolderBrowserDialog))
                If F.Visible AndAlso Dialog IsNot Nothing Then
                    Dialog.SelectedPath = Folder
                    F.DialogResult = DialogResult.OK
                End If
            Next
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Ticker.Dispose()
        End Sub
    End Class

    ''' <summary>What a card holds, as one line to compare.</summary>
    Private Shared Function Summary(Card As IDCard) As String
        Dim Star As Func(Of APR.PhotometricStar, String) = Function(s) $"{s.ID}@{s.RAd:F5},{s.DEd:F5}:{s.V:F3}"
        Return $"{Card.TargetName}|{Card.Active}|{Card.TargetStar.RAd:F5},{Card.TargetStar.DEd:F5}|{Card.Comment}|{Card.VariabilityType}|{Card.MaxMag}|{Card.MinMag}|{Card.Period}|" &
            String.Join(";", Card.ListOfRefStars.Select(Star)) & "|" & Star(Card.CheckStar) & "|" & String.Join(";", Card.ListOfCompStars.Select(Star))
    End Function

    Private Shared Function ForgetCards(ParamArray Names As String()) As String()
        For Each Name As String In Names
            File.Delete(Path.Combine(Main.IDCardsFolder, Name & ".xml"))
            File.Delete(Path.Combine(Main.IDCardsFolder, "Inactives", Name & ".xml"))
        Next
        Main.mIDCardsMemory.InitializeIDCardsMemory()
        Return Names
    End Function

    Private Shared Sub Click(Button As Button)
        GetType(Button).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Button, {EventArgs.Empty})
    End Sub

    ''' <summary>Variable ID Card > Export ID Cards to folder / to zip file, with Names selected; returns what the program said.</summary>
    Private Shared Function ExportThrough(ToZip As Boolean, Folder As String, Names As String()) As String
        ClickMenu(Main, If(ToZip, "ExportToZipFile_Click", "ExportToFolder_Click"))
        Dim Form As IDCardExportForm = Main.IDCardExportForm
        For Each Name As String In Names
            Form.ListBox1.SetSelected(Form.ListBox1.Items.IndexOf(Name), True)
        Next
        Using Answer As New ModalAnswerer, Choose As New FolderAnswerer(Folder)
            Click(Form.Export_Btn)
            ExportThrough = Answer.Said.Single
        End Using
        ' The window closes after the export; its closing, with the messages that follow, leaves the program running.
        Application.DoEvents()
        Assert.True(Form.IsDisposed)
    End Function

    ''' <summary>Variable ID Card > Import ID Cards from folder / from zip file, on the source last chosen there.</summary>
    Private Shared Function ImportThrough(FromZip As Boolean, Source As String) As String
        If FromZip Then Main.PM.IDCardsImportForm.IDCardsZipFilePath = Source Else Main.PM.IDCardsImportForm.IDCardsImportFolder = Source
        Main.PM.WriteMemoryToFile(False)
        ClickMenu(Main, If(FromZip, "ImportFromZipFile_Click", "ImportFromFolder_Click"))
        Using Answer As New ModalAnswerer
            Click(Main.mIDCardsImportForm.Import_Btn)
            Return Answer.Said.Single
        End Using
    End Function

    <Fact>
    Public Sub ExportToFolderAndZip_ThenImport_GivesTheSameCards()
        Dim Names As String() = ForgetCards("EXP One", "EXP Two")
        WriteCard("EXP One", 100, -20, Main.IDCardsFolder)
        WriteCard("EXP Two", 101, -21, Path.Combine(Main.IDCardsFolder, "Inactives"))
        Main.mIDCardsMemory.InitializeIDCardsMemory()
        Dim Before As String() = Names.Select(Function(n) Summary(Main.mIDCardsMemory.IDCardDict(n))).ToArray
        Assert.EndsWith("|False|", Before(1).Substring(0, Before(1).IndexOf("|", 8) + 1))

        Dim ToFolder As String = Path.Combine(Folder, "Exported")
        Dim ToZip As String = Path.Combine(Folder, "Zipped")
        Directory.CreateDirectory(ToFolder) : Directory.CreateDirectory(ToZip)
        Assert.Equal("2 ID Cards successfully exported", ExportThrough(False, ToFolder, Names))
        Assert.True(File.Exists(Path.Combine(ToFolder, "Inactives", "EXP Two.xml")))
        Assert.Equal("2 ID Cards successfully exported to zip file PhoransoIDCards.zip", ExportThrough(True, ToZip, Names))

        ForgetCards(Names)
        Assert.Equal("Successfully created 2 new ID Cards", ImportThrough(False, ToFolder))
        Assert.Equal(Before, Names.Select(Function(n) Summary(Main.mIDCardsMemory.IDCardDict(n))).ToArray)
        Assert.True(File.Exists(Path.Combine(Main.IDCardsFolder, "Inactives", "EXP Two.xml")))

        ForgetCards(Names)
        Assert.Equal("Successfully created 2 new ID Cards", ImportThrough(True, Path.Combine(ToZip, "PhoransoIDCards.zip")))
        Assert.Equal(Before, Names.Select(Function(n) Summary(Main.mIDCardsMemory.IDCardDict(n))).ToArray)
        ' A second import of the same cards, with Skip chosen, adds none.
        Main.PM.IDCardsImportForm.IDCskipCard = True
        Assert.Equal("No new ID Cards added", ImportThrough(False, ToFolder))
        Main.PM.IDCardsImportForm.IDCskipCard = False
        Main.PM.WriteMemoryToFile(False)
    End Sub

    ' Variable ID Card > Synchronize with SyncFolder, through its Start button; the program says it is done.
    Private Sub SynchronizeWith(SyncFolder As String)
        Main.PM.MainLevel.SyncFolderPath = SyncFolder
        ClickMenu(Main, "SynchronizeIDCardToolStripMenuItem_Click")
        Using Answer As New ModalAnswerer
            Click(Main.mSynchronizeIDCardsForm.Start_Btn)
            Assert.Equal("Variable Star Database has been synchronized with " & SyncFolder, Answer.Said.Single)
        End Using
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub Synchronize_LoadsTheCardsOfTheSyncFolderIntoTheDatabase()
        Dim SyncFolder As String = Path.Combine(Folder, "Sync")
        Dim Cards As IDCard() = {WriteCard("SYN One", 50, 5, SyncFolder), WriteCard("SYN Two", 51, 6, Path.Combine(SyncFolder, "Inactives"))}
        Cards(1).Active = False
        SynchronizeWith(SyncFolder)
        Assert.True(Main.mSynchronizeIDCardsForm.IsDisposed)
        Assert.Equal({"SYN One", "SYN Two"}, Main.mIDCardsMemory.IDCardDict.Keys.OrderBy(Function(k) k).ToArray)
        Assert.Equal(Cards.Select(AddressOf Summary), Main.mIDCardsMemory.IDCardDict.Values.OrderBy(Function(c) c.TargetName).Select(AddressOf Summary))
    End Sub

    <Fact>
    Public Sub Synchronize_OfASyncFolderWithoutInactives_LoadsItsCards()
        Dim SyncFolder As String = Path.Combine(Folder, "SyncActivesOnly")
        Dim Card As IDCard = WriteCard("SYN Alone", 52, 7, SyncFolder)
        SynchronizeWith(SyncFolder)
        Assert.Equal({Summary(Card)}, Main.mIDCardsMemory.IDCardDict.Values.Select(AddressOf Summary))
    End Sub

    <Fact>
    Public Sub Manager_ImportFromFolder_ListsTheImportedCardWithTheOthers()
        Dim Source As String = Path.Combine(Folder, "ManagerImport")
        ForgetCards("IMP One")
        WriteCard("IMP One", 40, 20, Source)
        Main.PM.MainLevel.LatestVariableStarsDatabase = "Master"
        Dim Manager As NewIDCardManagerForm = OpenManager()
        Try
            Dim Menus As MenuStrip = CType(Member(Manager, "MenuStrip1"), MenuStrip)
            Using Answer As New ModalAnswerer, Choose As New FolderAnswerer(Source)
                MenuItem(Menus.Items, "File", "Import ID Cards", "From folder...").PerformClick()
                Assert.Equal("Successfully imported 1 ID Cards in current Variable Star Database", Answer.Said.Single)
            End Using
            Assert.True(File.Exists(Path.Combine(Main.IDCardsFolder, "IMP One.xml")))
            Dim Shown As String() = CType(Member(Manager, "bs"), BindingSource).Cast(Of IDCard).Select(Function(c) c.TargetName).ToArray
            Assert.Subset(New HashSet(Of String)(Shown), New HashSet(Of String)({"IMP One", "MGR Alpha", "MGR Beta", "MGR Gamma"}))
        Finally
            Manager.Close()
        End Try
    End Sub

    <Fact>
    Public Sub CardsMatchingFOV_OfAnImageWithWCS_ListTheCardsWhoseStarsAreInIt_AndSwitchThemOnAndOff()
        ' A 10' field at RA 150, Dec 30 with its WCS in the header; two cards inside it (one inactive), one beside it.
        Dim Image As String = Path.Combine(Folder, "fov.fits")
        Directory.CreateDirectory(Folder)
        SyntheticField.WriteFrame(Image, 12.0, 2460000.5, 1)
        ForgetCards("FOV In", "FOV Asleep", "FOV Beside")
        WriteCard("FOV In", 150.0, 30.0, Main.IDCardsFolder)
        WriteCard("FOV Asleep", 150.02, 30.02, Path.Combine(Main.IDCardsFolder, "Inactives"))
        WriteCard("FOV Beside", 150.2, 30.0, Main.IDCardsFolder)
        Main.mIDCardsMemory.InitializeIDCardsMemory()

        Dim Card As New IDCardForm
        Try
            Card.Initialize(False, False)
            Assert.True(Card.LoadFitsImage(Image, Main.PM))
            ' Solve, with solving skipped where the header holds a WCS.
            Main.PM.MainLevel.SkipSolving = True
            Card.SolveClickInternal()
            Assert.True(Card.FitsFile.AstrometricallySolved)
            Card.ShowFOVform()
            Dim Rows = Card.FOVForm.DGV.Rows.Cast(Of DataGridViewRow).Select(Function(r) $"{r.Cells(0).Value} {r.Cells(1).Value}").Where(Function(r) r.StartsWith("FOV"))
            Assert.Equal({"FOV In Active", "FOV Asleep Inactive"}, Rows.ToArray)

            ' A row selected as a click selects it (the whole row), then Activate / Deactivate: the
            ' card's file moves between the folders and the row and the card memory follow.
            Dim Switch = Sub(Name As String, Button As Button)
                             Card.FOVForm.DGV.ClearSelection()
                             Card.FOVForm.DGV.Rows.Cast(Of DataGridViewRow).Single(Function(r) CStr(r.Cells(0).Value) = Name).Selected = True
                             Click(Button)
                         End Sub
            Switch("FOV Asleep", Card.FOVForm.Activate_Btn)
            Switch("FOV In", Card.FOVForm.Deactivate_Btn)
            Assert.Equal({"FOV In Inactive", "FOV Asleep Active"}, Rows.ToArray)
            Assert.True(File.Exists(Path.Combine(Main.IDCardsFolder, "FOV Asleep.xml")))
            Assert.True(File.Exists(Path.Combine(Main.IDCardsFolder, "Inactives", "FOV In.xml")))
            Assert.Equal({False, True}, {Main.mIDCardsMemory.IDCardDict("FOV In").Active, Main.mIDCardsMemory.IDCardDict("FOV Asleep").Active})
        Finally
            Card.FOVForm?.Close()
            Card.Close()
        End Try
    End Sub

    <Fact>
    Public Sub VSXInfo_GivesCoordinatesAndRange_AndReportsAnUnknownStar()
        Dim RAhours, DEd As Double
        Dim MagRange, VarType, Period As String
        Assert.True(Base.GetCoordFromAAVSO("RR Lyr", RAhours, DEd, MagRange, VarType, Period))
        Assert.Equal(291.36621 / 15, RAhours, 5)
        Assert.Equal(42.78436, DEd, 5)
        Assert.Equal("7.06 V - 8.12 V", MagRange)
        Assert.Equal("RRAB/BL", VarType)
        Assert.Equal("0.56684", Period)

        Assert.False(Base.GetCoordFromAAVSO("XX Nowhere", RAhours, DEd, MagRange, VarType, Period))
        Dim Found As Boolean = True
        Assert.Equal("XX Nowhere", Base.AAVSO_RetrieveFormalVSXName("XX Nowhere", True, Found))
        Assert.False(Found)
    End Sub

    <Fact>
    Public Sub SIMBADLookup_OfANameWithAPlusSign_GivesItsCoordinates()
        ' A stand-in for SIMBAD, reached as the web proxy of the program's client: it knows one
        ' star and reads the query as a web server does, a "+" as a space.
        Dim Proxy As New TcpListener(IPAddress.Loopback, 0)
        Proxy.Start()
        Dim Served = Task.Run(Sub()
                                  Using Client = Proxy.AcceptTcpClient(), Stream = Client.GetStream()
                                      Dim Reader As New StreamReader(Stream)
                                      Dim Ident As String = Reader.ReadLine().Split({"Ident="}, StringSplitOptions.None)(1).Split("&"c)(0)
                                      While Reader.ReadLine() <> "" : End While
                                      Dim Body As String = If(Uri.UnescapeDataString(Ident.Replace("+", " ")) = "BD+42 3338",
                                          "ICRS coord. <TD NOWRAP><TT>" & vbLf & "20 01 30.0 +42 10 00" & vbLf & "</TT>", "No known catalog could be found")
                                      Dim Reply = Text.Encoding.ASCII.GetBytes("HTTP/1.1 200 OK" & vbCrLf & "Content-Type: text/html" & vbCrLf & "Content-Length: " & Body.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf & Body)
                                      Stream.Write(Reply, 0, Reply.Length)
                                  End Using
                              End Sub)
        Dim Before As IWebProxy = WebRequest.DefaultWebProxy
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & CType(Proxy.LocalEndpoint, IPEndPoint).Port, True)
        Try
            Dim RAd, DEd As Double
            Assert.True(Base.SIMBAD_GetCoords("BD+42 3338", RAd, DEd))
            Assert.Equal(300.375, RAd, 5)
            Assert.Equal(42 + 10 / 60, DEd, 5)
        Finally
            WebRequest.DefaultWebProxy = Before
            Proxy.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub AAVSOChart_OfAnUnknownTarget_IsReportedNotFound()
        Dim ErrorMessage As String = ""
        Dim Chart As New List(Of FitsFile.PhoransoStar)
        Assert.False(Base.AAVSO_GetUIDChartId("XX Nowhere", "", "", "", "", "", Chart, ErrorMessage, 20, False))
        Assert.Equal("Target star not found on the AAVSO VSP website", ErrorMessage)
        Assert.Empty(Chart)
    End Sub

    <Fact>
    Public Sub APASSDR10_StarsOfAField_AreFetchedThenServedFromTheCache()
        Dim Stars As List(Of APASS_DR10.DR10Star) = New APASS_DR10().RetrieveAPASS10data(325.6, 325.75, 43.5, 43.65)
        Assert.Equal(4, Stars.Count)
        Dim First As APASS_DR10.DR10Star = Stars.Single(Function(s) s.Name = "APASS 325.69583+43.57500")
        Assert.Equal(11.87, First.Filters.Single(Function(f) f.filterName = "V").Mag, 3)
        ' The same field again comes from the cache file the first call wrote.
        Assert.Single(Directory.GetFiles(Path.Combine(Folder, "APASS_DR10_Cache"), "*.xml"))
        Assert.Equal(4, New APASS_DR10().RetrieveAPASS10data(325.62, 325.7, 43.55, 43.6).Count)
    End Sub
End Class
