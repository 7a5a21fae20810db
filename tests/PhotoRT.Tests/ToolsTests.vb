Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports StarCatalogues
Imports StarCatalogues.UCAC4
Imports Xunit

''' <summary>The program's windows share the main window's state, so these classes run one test at a time.</summary>
<CollectionDefinition("Program windows", DisableParallelization:=True)>
Public Class ProgramWindowsCollection
End Class

''' <summary>The program's main window and its menu handlers, as the menu items reach them.</summary>
Friend Module ProgramWindows

    ''' <summary>
    ''' The program's main window, the one its own code reaches as PhotoRT, shown so that the windows it
    ''' opens inside it show too. Its start (Load) is StartTests' job and is not run here.
    ''' </summary>
    Public ReadOnly Property Main As Global.PhotoRT.PhotoRT
        Get
            Dim Window As Global.PhotoRT.PhotoRT = DefaultInstance
            If Not Window.Visible Then
                Dim Start As MethodInfo = GetType(Global.PhotoRT.PhotoRT).GetMethod("MainForm_Load", BindingFlags.NonPublic Or BindingFlags.Instance)
                GetType(Form).GetEvent("Load").RemoveEventHandler(Window, [Delegate].CreateDelegate(GetType(EventHandler), Window, Start))
                ' An error of the window system, which the program's own start reports as fatal
                ' (CatchUnhandledExceptions), ends the test with it.
                AddHandler Application.ThreadException, Sub(s, e) Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(e.Exception).Throw()
                Window.Show()
            End If
            Return Window
        End Get
    End Property

    ''' <summary>The program's main window as its own code reaches it (PhotoRT) on this thread, not started.</summary>
    Public ReadOnly Property DefaultInstance As Global.PhotoRT.PhotoRT
        Get
            Dim MyProject As Type = GetType(Global.PhotoRT.PhotoRT).Assembly.GetType("PhotoRT.My.MyProject")
            Dim Forms As Object = MyProject.GetProperty("Forms", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
            Return CType(Forms.GetType().GetProperty("PhotoRT").GetValue(Forms), Global.PhotoRT.PhotoRT)
        End Get
    End Property

    ''' <summary>
    ''' The licence check that the program's start runs: with no key it takes its trial path, which turns trial mode
    ''' on (PhotoRT.TM); its trial dialog is closed, as its Continue button does.
    ''' </summary>
    Public Sub RunLicenceCheck()
        Using Answerer As New ModalAnswerer
            Main.mySiLP.Graphics_Start()
        End Using
    End Sub

    ''' <summary>Runs the handler that a menu item of Window's menus is joined to.</summary>
    Public Sub ClickMenu(Window As Form, Handler As String)
        Window.GetType().GetMethod(Handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Window, {Nothing, EventArgs.Empty})
    End Sub

    ''' <summary>Lets the windows work until Done holds (or Seconds pass).</summary>
    Public Function WaitFor(Done As Func(Of Boolean), Seconds As Integer) As Boolean
        Dim Until As Date = Now.AddSeconds(Seconds)
        While Not Done() AndAlso Now < Until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return Done()
    End Function

    ''' <summary>Runs Work once on each pool worker, all of them at once, as the program's pool work spreads over them in time.</summary>
    Public Sub OnEachPoolWorker(Work As Action)
        Dim Workers, Io As Integer
        Threading.ThreadPool.GetMinThreads(Workers, Io)
        Using Ticked As New Threading.CountdownEvent(Workers)
            For k = 1 To Workers
                Threading.ThreadPool.UnsafeQueueUserWorkItem(Sub(State)
                                                                 Work()
                                                                 Ticked.Signal()
                                                                 Ticked.Wait()
                                                             End Sub, Nothing)
            Next
            Ticked.Wait()
        End Using
    End Sub

    ''' <summary>xdotool, a user's mouse and keys on the display the tests run on; returns what it prints.</summary>
    Public Function Xdo(Args As String) As String
        Using P As Process = Process.Start(New ProcessStartInfo("xdotool", Args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
            Xdo = P.StandardOutput.ReadToEnd()
            P.WaitForExit()
        End Using
    End Function

    Private LastFreePort As Integer
    ''' <summary>
    ''' A port free now and other than the one given last: two calls in a row (a test's VSX and VSP
    ''' stand-ins) may be given the same free port by the system.
    ''' </summary>
    Public Function FreePort() As Integer
        Do
            Dim L As New TcpListener(IPAddress.Loopback, 0)
            L.Start()
            FreePort = CType(L.LocalEndpoint, IPEndPoint).Port
            L.Stop()
        Loop While FreePort = LastFreePort
        LastFreePort = FreePort
    End Function

    ''' <summary>Starts stubs/Name/serve.sh on Port with Root and waits until it answers.</summary>
    Public Function StartStandIn(Name As String, Port As Integer, Root As String) As Process
        Dim Dir As String = AppContext.BaseDirectory
        While Not Directory.Exists(Path.Combine(Dir, "stubs", Name))
            Dir = Path.GetDirectoryName(Dir)
        End While
        Dim P As Process = Process.Start(New ProcessStartInfo("/bin/sh", $"""{Path.Combine(Dir, "stubs", Name, "serve.sh")}"" {Port} ""{Root}""") With {.UseShellExecute = False, .RedirectStandardError = True, .RedirectStandardOutput = True})
        P.BeginErrorReadLine() : P.BeginOutputReadLine()
        WaitFor(Function()
                    Try
                        Using C As New TcpClient("127.0.0.1", Port)
                            Return True
                        End Using
                    Catch
                        Return False
                    End Try
                End Function, 20)
        Return P
    End Function

End Module

''' <summary>
''' Answers the modal windows the program opens (message boxes, file dialogs, its own dialog boxes)
''' from a timer that ticks inside their message loop, and keeps what they said.
''' </summary>
Friend NotInheritable Class ModalAnswerer
    Implements IDisposable

    Private WithEvents Ticker As New Timer With {.Interval = 100}
    Public ReadOnly Said As New List(Of String)
    Public FileName As String
    ''' <summary>
    ''' When set, the program's own dialog boxes are answered with their button of this text, as a user
    ''' reads it (spaces and case aside); a box that the button leaves open is closed on the next tick
    ''' and said so. When not set, they are closed.
    ''' </summary>
    Public Answer As String
    Private Answered As Form
    Private FileDialogShown As Form
    Private FileDialogTicks As Integer

    Public Sub New()
        Ticker.Start()
    End Sub

    Private Shared Function Field(Target As Object, Name As String) As Object
        Dim T As Type = Target.GetType()
        While T IsNot Nothing
            Dim F As FieldInfo = T.GetField(Name, BindingFlags.NonPublic Or BindingFlags.Instance)
            If F IsNot Nothing Then Return F.GetValue(Target)
            T = T.BaseType
        End While
        Return Nothing
    End Function

    Private Sub Ticker_Tick(sender As Object, e As EventArgs) Handles Ticker.Tick
        For Each F As Form In Application.OpenForms.Cast(Of Form).ToList
            If Not F.Visible Then Continue For
            If F.GetType().Name = "MessageBoxForm" Then
                Said.Add(CStr(Field(F, "msgbox_text")))
                F.DialogResult = DialogResult.OK
            ElseIf TypeOf Field(F, "owner") Is FileDialog Then
                ' Mono's file dialog makes thumbnails of the folder's images on a thread of its own,
                ' and its Save or Open clicked while that thread runs can deadlock: the dialog is
                ' answered after half a second, as a user would at the earliest.
                If F IsNot FileDialogShown Then FileDialogShown = F : FileDialogTicks = 0
                FileDialogTicks += 1
                If FileDialogTicks < 5 Then Continue For
                Dim D As Object = Field(F, "owner")
                CType(Field(D, "fileNameComboBox"), ComboBox).Text = FileName
                CType(Field(D, "openSaveButton"), Button).PerformClick()
            ElseIf F.GetType() Is GetType(Form) AndAlso F.Modal Then
                If F Is Answered Then
                    Said.Add("left open by " & Answer)
                    F.Close()
                    Continue For
                End If
                Said.Add(String.Join(vbLf, F.Controls.OfType(Of Label).Select(Function(l) l.Text)))
                Dim Button As Button = F.Controls.OfType(Of Button).FirstOrDefault(Function(b) Answer IsNot Nothing AndAlso String.Equals(b.Text.Replace(" ", ""), Answer, StringComparison.OrdinalIgnoreCase))
                If Button Is Nothing Then
                    F.Close()
                Else
                    Answered = F
                    Button.PerformClick()
                End If
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Ticker.Dispose()
    End Sub
End Class

''' <summary>
''' Tools, Window and Help menus and the command line: each job from the main window's own menu
''' handler, on values worked out by hand.
''' </summary>
<Collection("Program windows")>
Public Class ToolsTests

    Private Shared ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "PhotoRT.ToolsTests." & Guid.NewGuid().ToString("N"))

    <Fact>
    Public Sub JulianDayCalculator_DateToJD_AndBack()
        ClickMenu(Main, "JulianDayCalculator_TSMI_Click")
        Dim Calc As JDcalculatorForm = Main.JDcalculatorForm
        Try
            Calc.UseDayFraction_CB.Checked = False
            ' 2024 March 1, 22:00:00 UT: JD 2460370.5 at 0h, plus 22/24 of a day.
            Calc.Year_TB.Text = "2024" : Calc.Month_TB.Text = "3" : Calc.Day_TB.Text = "1"
            Calc.Hour_TB.Text = "22" : Calc.Min_TB.Text = "0" : Calc.Sec_TB.Text = "0"
            Calc.ToJD_Btn.PerformClick()
            Assert.Equal(2460371.416667, CDbl(Calc.JD_TB.Text), 6)

            ' J2000.0 (JD 2451545.0) is 2000 January 1, 12:00 UT; in day fractions the 1st and a half.
            Calc.JD_TB.Text = "2451545.0"
            GetType(Control).GetMethod("OnLeave", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Calc.JD_TB, {EventArgs.Empty})
            Calc.FromJD_Btn.PerformClick()
            Assert.Equal({"2000", "1", "1", "12", "0", "0"}, {Calc.Year_TB.Text, Calc.Month_TB.Text, Calc.Day_TB.Text, Calc.Hour_TB.Text, Calc.Min_TB.Text, Calc.Sec_TB.Text})
            Calc.UseDayFraction_CB.Checked = True
            Assert.Equal(1.5, CDbl(Calc.Day_TB.Text))
        Finally
            Calc.Close()
        End Try
    End Sub

    <Fact>
    Public Sub EphemerisCalculator_ListsTheMinimaInTheRange_AndExportsThem()
        ClickMenu(Main, "EphemerisCalculatorTSMI_Click")
        Dim Ephem As EphemerisCalculatorForm = Main.EphemerisForm
        Try
            ' Epoch 2460000.5, period 0.75 d; 2024-03-01 0h (JD 2460370.5) to 03-04 0h (2460373.5):
            ' cycles 494..497, at 2460371.0, 2460371.75, 2460372.5 and 2460373.25.
            Ephem.StarName_TB.Text = "TEST EA" : Ephem.Epoch_TB.Text = "2460000.5" : Ephem.E_TB.Text = "0.75" : Ephem.E2_TB.Text = "0"
            Ephem.StartDate_DTP.Value = New Date(2024, 3, 1) : Ephem.StartTime_DTP.Value = New Date(2024, 3, 1, 0, 0, 0)
            Ephem.EndDate_DTP.Value = New Date(2024, 3, 4) : Ephem.EndTime_DTP.Value = New Date(2024, 3, 4, 0, 0, 0)
            Ephem.Calc_Btn.PerformClick()
            Dim Listed As String() = Enumerable.Range(0, Ephem.DGV.RowCount).Select(Function(r) CStr(Ephem.DGV.Rows(r).Cells(2).Value)).ToArray
            Assert.Equal({"2460371.000000", "2460371.750000", "2460372.500000", "2460373.250000"}, Listed)

            Dim ExportFile As String = Path.Combine(Folder, "ephemeris.txt")
            Directory.CreateDirectory(Folder)
            Main.PM.ExportForm.ExportFilePath = ExportFile
            Main.PM.ExportForm.ExportSeparator = "Semicolon"
            Ephem.Export_Btn.PerformClick()
            Using Answer As New ModalAnswerer
                Ephem.ExportForm.Export_Btn.PerformClick()
                Assert.Contains("Export to file completed", Answer.Said)
            End Using
            Dim Lines As String() = File.ReadAllLines(ExportFile)
            Assert.Equal(Listed, Lines.Select(Function(l) l.Split(";"c)(2)).ToArray)
            Assert.Equal("12:00:00", Lines(0).Split(";"c)(1))
        Finally
            Ephem.Close()
        End Try
    End Sub

    <Fact>
    Public Sub EphemerisCalculator_ListsOnlyTheMinimaBeforeTheEnd()
        ClickMenu(Main, "EphemerisCalculatorTSMI_Click")
        Dim Ephem As EphemerisCalculatorForm = Main.EphemerisForm
        Try
            ' Epoch 2460000.5, period 0.75 d: 2024-03-01 14h (JD 2460371.083) to 18h (2460371.25) lies
            ' between the minima at 2460371.0 and 2460371.75, so none is listed.
            Ephem.StarName_TB.Text = "TEST EA" : Ephem.Epoch_TB.Text = "2460000.5" : Ephem.E_TB.Text = "0.75" : Ephem.E2_TB.Text = "0"
            Ephem.StartDate_DTP.Value = New Date(2024, 3, 1) : Ephem.StartTime_DTP.Value = New Date(2024, 3, 1, 14, 0, 0)
            Ephem.EndDate_DTP.Value = New Date(2024, 3, 1) : Ephem.EndTime_DTP.Value = New Date(2024, 3, 1, 18, 0, 0)
            Ephem.Calc_Btn.PerformClick()
            Assert.Equal(0, Ephem.DGV.RowCount)

            ' The same period with the epoch at the end, 2024-03-04 0h (JD 2460373.5), counted
            ' back from 03-01 0h (2460370.5): cycles -4..-1.
            Ephem.Epoch_TB.Text = "2460373.5"
            Ephem.StartDate_DTP.Value = New Date(2024, 3, 1) : Ephem.StartTime_DTP.Value = New Date(2024, 3, 1, 0, 0, 0)
            Ephem.EndDate_DTP.Value = New Date(2024, 3, 4) : Ephem.EndTime_DTP.Value = New Date(2024, 3, 4, 0, 0, 0)
            Ephem.Calc_Btn.PerformClick()
            Dim Listed As String() = Enumerable.Range(0, Ephem.DGV.RowCount).Select(Function(r) CStr(Ephem.DGV.Rows(r).Cells(2).Value)).ToArray
            Assert.Equal({"2460370.500000", "2460371.250000", "2460372.000000", "2460372.750000"}, Listed)
        Finally
            Ephem.Close()
        End Try
    End Sub

    <Fact>
    Public Sub EphemerisCalculator_ExportWindowClosedWithoutExporting_OpensAgain()
        ClickMenu(Main, "EphemerisCalculatorTSMI_Click")
        Dim Ephem As EphemerisCalculatorForm = Main.EphemerisForm
        Try
            Ephem.StarName_TB.Text = "TEST EA" : Ephem.Epoch_TB.Text = "2460000.5" : Ephem.E_TB.Text = "0.75" : Ephem.E2_TB.Text = "0"
            Ephem.StartDate_DTP.Value = New Date(2024, 3, 1) : Ephem.StartTime_DTP.Value = New Date(2024, 3, 1, 0, 0, 0)
            Ephem.EndDate_DTP.Value = New Date(2024, 3, 4) : Ephem.EndTime_DTP.Value = New Date(2024, 3, 4, 0, 0, 0)
            Ephem.Calc_Btn.PerformClick()
            Ephem.Export_Btn.PerformClick()
            Dim First As EphemerisExportForm = Ephem.ExportForm
            First.Close()
            Ephem.Export_Btn.PerformClick()
            Assert.NotSame(First, Ephem.ExportForm)
            Assert.True(Ephem.ExportForm.Visible)
            Ephem.ExportForm.Close()
        Finally
            Ephem.Close()
        End Try
    End Sub

    <Fact>
    Public Sub DownloadUCAC4FromGoogleDrive_LinksToTheFolderOfTheSetting()
        Dim Port As Integer = FreePort()
        Dim Server As Process = StartStandIn("GoogleDrive", Port, Nothing)
        Try
            Main.PM.MainLevel.GoogleDriveServer = "http://127.0.0.1:" & Port
            ClickMenu(Main, "DownloadUCAC4Catalog_FromGoogleDriveToolStripMenuItem_Click")
            Dim Link As String = CStr(Main.UCAC4installationGoogleDriveForm.LinkLabel1.Links(0).LinkData)
            Assert.Equal("http://127.0.0.1:" & Port & "/drive/folders/EXAMPLE_FOLDER_ID?usp=sharing", Link)
            ' The folder the link opens lists the catalogue's zone folder.
            Using Web As New WebClient
                Assert.Contains("u4b/", Web.DownloadString(Link.Replace("?", "/?")))
            End Using
        Finally
            Server.Kill()
            Main.UCAC4installationGoogleDriveForm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub DownloadTutorialFromGoogleDrive_PutsTheTutorialsLinkOnTheClipboardWhenNoBrowserOpensIt()
        Main.PM.MainLevel.GoogleDriveServer = "http://127.0.0.1:" & FreePort()
        ClickMenu(Main, "TutorialDownloadFromGoogleDriveTSMU_Click")
        Dim Download As TutorialDownloadFromGoogleDriveForm = Main.mTutorialGoogleDriveDownloadForm
        Try
            ' No browser here (xdg-open): the program says so and copies the link instead.
            Using Answer As New ModalAnswerer
                GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Download.LinkLabel1, {New LinkLabelLinkClickedEventArgs(Download.LinkLabel1.Links(0))})
                Assert.StartsWith("Could not open the browser.", Answer.Said.Single)
            End Using
            Assert.Equal(Main.PM.MainLevel.GoogleDriveServer & "/drive/folders/EXAMPLE_TUTORIAL_FOLDER_ID?usp=sharing", Clipboard.GetText())
        Finally
            Download.Close()
        End Try
    End Sub

    <Fact>
    Public Sub DownloadUCAC4FromFTPServer_InstallsTheCatalogueTheProgramReads()
        ' A mirror that lists a zone file it cannot send (a broken link): the user is told, and the folder is not taken for the catalogue.
        Dim Broken As String = Path.Combine(Path.GetTempPath(), "PhotoRT.UCAC4." & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(Broken, "UCAC4", "u4b")) : Directory.CreateDirectory(Path.Combine(Broken, "UCAC4", "u4i"))
        Process.Start("ln", "-s /nonexistent " & Path.Combine(Broken, "UCAC4", "u4b", "z001")).WaitForExit()
        Dim Port As Integer = FreePort()
        Dim Server As Process = StartStandIn("FTPServer", Port, Broken)
        Try
            Main.PM.MainLevel.DownloadFTPServer = "ftp://127.0.0.1:" & Port
            ClickMenu(Main, "DownloadedUCAC4Catalog_FromFTPServerToolStripMenuItem_Click")
            Using Answer As New ModalAnswerer
                Main.UCAC4installationForm.OK_Btn.PerformClick()
                Assert.True(WaitFor(Function() Main.UCAC4installationForm.IsDisposed, 60))
                Assert.StartsWith("UCAC4 installation incomplete. Files not downloaded (1):", Answer.Said.Single)
            End Using
            Assert.NotEqual(Main.DocumentsFolder & "\UCAC4", Main.PM.MainLevel.UCAC4ReferencePath)
        Finally
            Server.Kill()
        End Try
        Port = FreePort()
        Server = StartStandIn("FTPServer", Port, Nothing)
        Try
            Main.PM.MainLevel.DownloadFTPServer = "ftp://127.0.0.1:" & Port
            ClickMenu(Main, "DownloadedUCAC4Catalog_FromFTPServerToolStripMenuItem_Click")
            Dim Download As UCAC4DownloadFormNew = Main.UCAC4installationForm
            Using Answer As New ModalAnswerer
                Download.OK_Btn.PerformClick()
                Assert.True(WaitFor(Function() Download.IsDisposed, 60))
                Assert.Contains("UCAC4 installation completed on " & Main.DocumentsFolder & "\UCAC4", Answer.Said)
            End Using
            ' The sample zone z451 holds three stars at RA 10.00, 10.01, 10.02 deg just north of the equator.
            Assert.Equal(Main.DocumentsFolder & "\UCAC4", Main.PM.MainLevel.UCAC4ReferencePath)
            Dim Catalogue As New UCAC4Catalogue(Main.PM.MainLevel.UCAC4ReferencePath & "\u4b", Main.DocumentsFolder)
            Assert.Equal(3, Catalogue.GetStarsInRegion(10.01, 0.1, 0.09, 17, 2000).Count)
        Finally
            Server.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub DownloadTutorialFromFTPServer_CopiesTheTutorialsFolder()
        Dim Port As Integer = FreePort()
        Dim Server As Process = StartStandIn("FTPServer", Port, Nothing)
        ' The windows run on a thread of their own, so that a freeze of that thread fails the test after a time limit.
        Dim Failed As Runtime.ExceptionServices.ExceptionDispatchInfo = Nothing
        Dim Window As New Threading.Thread(Sub()
                                               Try
                                                   DownloadTutorialFromFTPServer(Port)
                                               Catch ex As Exception
                                                   Failed = Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex)
                                               End Try
                                           End Sub) With {.IsBackground = True}
        Try
            Window.Start()
            Assert.True(Window.Join(TimeSpan.FromSeconds(90)), "The program stopped responding")
            Failed?.Throw()
        Finally
            Server.Kill()
        End Try
    End Sub

    Private Sub DownloadTutorialFromFTPServer(Port As Integer)
        Try
            Main.PM.MainLevel.DownloadFTPServer = "ftp://127.0.0.1:" & Port
            ' The clock-change check, started as the program's start does; its timer's tick (which makes PhotoRT, a
            ' window, on its pool thread) has run on each pool worker, as the timer spreads its ticks over time (minutes
            ' apart: two ticks on one thread within the clock's millisecond would be a clock change).
            ClockChangeTimerStart(300)
            Dim ClockTimer As Object = GetType(Base).GetField("_ClockChangeTimer", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
            OnEachPoolWorker(Sub()
                                 Threading.Thread.Sleep(10)
                                 ClockTimer.GetType().GetMethod("TimerCallback", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ClockTimer, {Nothing})
                             End Sub)
            ClickMenu(Main, "TutorialDownloadFromFTPServerTSMU_Click")
            Using Answer As New ModalAnswerer
                ClickMenu(Main.mTutorialDownloadForm, "OK_Btn_Click")
                Assert.True(WaitFor(Function() Answer.Said.Count > 0, 60))
                Assert.Equal("Tutorial installation completed on " & Main.DocumentsFolder & "\Tutorials", Answer.Said(0))
            End Using
            Assert.StartsWith("Sample tutorial", File.ReadAllText(Main.DocumentsFolder & "\Tutorials\README.txt"))
        Finally
            Main.mTutorialDownloadForm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub WindowMenu_ClosesLightCurvesFirst_ThenAll()
        Dim LightCurve As New Form With {.Tag = "Lightcurve"}
        Dim Other As New Form
        LightCurve.Show() : Other.Show()
        ClickMenu(Main, "CloseAlllightCurvesToolStripMenuItem_Click")
        Assert.True(LightCurve.IsDisposed)
        Assert.False(Other.IsDisposed)
        ClickMenu(Main, "CloseAllToolStripMenuItem_Click")
        Assert.True(Other.IsDisposed)
    End Sub

    <Fact>
    Public Sub HelpMenu_AboutShowsTheVersion_AndKeyInformationTheTrialState()
        ClickMenu(Main, "AboutToolStripMenuItem_Click")
        Assert.Equal("1.1.3.7", Main.mSplashScreen.Version_Lbl.Text)
        Assert.Equal("Registration Key Validity: unregistered copy", Main.mSplashScreen.Registration_Lbl.Text)
        Main.mSplashScreen.Close_Btn.PerformClick()

        ' Registration key information, closed by its Ok button.
        Using Answer As New ModalAnswerer With {.Answer = "OK"}
            ClickMenu(Main, "ShowLicenseInformationMenuItem_Click")
            ' No key: no version or fingerprint of a key, and the trial's days.
            Assert.DoesNotContain("left open by OK", Answer.Said)
            Assert.Contains("Version                  : invalid", Answer.Said(0))
            Assert.Contains("Registration information : trial will expire in", Answer.Said(0))
        End Using
    End Sub

    <Fact>
    Public Sub CommandLine_HelpVersionAndLoadSettings()
        Dim Help As String = ImageProcessingTests.RunCommandLine("h")
        Assert.Contains("LoadSettings (LS) : Loads Phoranso settings from a Settings file", Help)
        Assert.Contains("-SettingsFile (-SF) : Settings file to be loaded", Help)
        Assert.Equal("1.1.3.7", ImageProcessingTests.RunCommandLine("v").Trim)

        Dim SettingsFile As String = Path.Combine(Folder, "Observatory.xml")
        Directory.CreateDirectory(Folder)
        Main.PM.MainLevel.ObserverName = "Night observer"
        Main.PM.WriteMemoryToTempFile(SettingsFile)
        Main.PM.MainLevel.ObserverName = "Someone else"
        Assert.Contains("Loaded Settingsfile: " & SettingsFile, ImageProcessingTests.RunCommandLine("LS", "-SF", SettingsFile))
        Assert.Equal("Night observer", Main.PM.MainLevel.ObserverName)

        Assert.Contains("Invalid parameter: -XX for command: LS", ImageProcessingTests.RunCommandLine("LS", "-XX", SettingsFile))
    End Sub

End Class
