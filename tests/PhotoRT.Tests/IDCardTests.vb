Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports Xunit

''' <summary>
''' Variable ID card jobs through the program's own classes, against the VSX and VSP stand-ins of
''' stubs/ started here on free local ports and reached through the program's AAVSO server settings.
''' </summary>
Public Class IDCardTests
    Implements IDisposable

    Private Shared ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "PhotoRT.IDCardTests." & Guid.NewGuid().ToString("N"))
    Private Shared ReadOnly VsxServer As String = "http://localhost:" & FreePort()
    Private Shared ReadOnly VspServer As String = "http://localhost:" & FreePort()
    Private Shared ReadOnly Services As Boolean = StartServices()
    ''' <summary>The program always has its main window open; its web calls ask that window for the UI thread.</summary>
    Private ReadOnly OpenWindow As New Form With {.ShowInTaskbar = False}

    ''' <summary>The program's main window as its own code reaches it (PhotoRT) on this thread.</summary>
    Private Shared ReadOnly Property Main As Global.PhotoRT.PhotoRT
        Get
            Dim MyProject As Type = GetType(Global.PhotoRT.PhotoRT).Assembly.GetType("PhotoRT.My.MyProject")
            Dim Forms As Object = MyProject.GetProperty("Forms", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
            Return CType(Forms.GetType().GetProperty("PhotoRT").GetValue(Forms), Global.PhotoRT.PhotoRT)
        End Get
    End Property

    Private Shared Function FreePort() As Integer
        Dim L As New TcpListener(IPAddress.Loopback, 0)
        L.Start()
        FreePort = CType(L.LocalEndpoint, IPEndPoint).Port
        L.Stop()
    End Function

    Private Shared Function StartServices() As Boolean
        Dim StubFolder As String = Path.GetDirectoryName(GetType(VSX.VsxService).Assembly.Location)
        Call New VSX.VsxService(StubFolder).Start(VsxServer)
        Call New VSP.VspService(StubFolder).Start(VspServer)
        File.Delete(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Phoranso", "IDCards", "SS Cyg.xml"))
        Return True
    End Function

    Public Sub New()
        Assert.True(Services)
        OpenWindow.Show()
        Main.PM.MainLevel.AAVSOvsxServer = VsxServer
        Main.PM.MainLevel.AAVSOvspServer = VspServer
        ' The APASS cache goes to a folder of its own; ID cards load from the user's Documents as at start.
        Main.DocumentsFolder = Folder
        Main.IDCardsFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Phoranso", "IDCards")
        Directory.CreateDirectory(Path.Combine(Main.IDCardsFolder, "Inactives"))
        Main.mIDCardsMemory = New IDCardsMemory(Main.IDCardsFolder, New Logger)
        Main.mIDCardsMemory.InitializeIDCardsMemory()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        OpenWindow.Close()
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
