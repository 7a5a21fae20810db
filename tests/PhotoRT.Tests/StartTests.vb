Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading
Imports Xunit

''' <summary>
''' The program's start: the main window runs its own Load, as Sub Main's Application.Run does, on
''' a settings folder as a second start finds it. Runs alone: while it runs, the process's command
''' line is that of a program started without parameters.
''' </summary>
<Collection("Start")>
Public Class StartTests

    ''' <summary>Mono's own record of the command line that Environment.GetCommandLineArgs returns.</summary>
    <DllImport("__Internal")>
    Private Shared Function mono_runtime_set_main_args(argc As Integer, argv As String()) As Integer
    End Function

    ''' <summary>
    ''' Answers the windows that wait for a click during the start, as a user does, and notes each
    ''' one as "caption: buttons".
    ''' </summary>
    Private Shared Sub AnswerStartupMessages(Main As Form, Answered As List(Of String))
        For Each Box As Form In Application.OpenForms.Cast(Of Form).ToList
            If Box Is Main OrElse TypeOf Box Is Global.PhotoRT.SplashScreen OrElse Not Box.Visible Then Continue For
            Dim Buttons As List(Of Button) = Box.Controls.OfType(Of Button).ToList
            Dim Answer As Button = Buttons.FirstOrDefault(Function(b) b.Text = "Continue" OrElse b.Text = "OK" OrElse b.Text = "No")
            If Answer Is Nothing Then Continue For
            Answered.Add(Box.Text & ": " & String.Join(" ", Buttons.Select(Function(b) b.Text)))
            Answer.PerformClick()
        Next
    End Sub

    <Fact>
    Public Sub Start_MainWindowLoadsOnTheSettingsOfTheFirstStartAndBuildsItsMenu()
        Dim Documents As String = Path.Combine(Path.GetTempPath(), "PhotoRT.StartTests." & Guid.NewGuid().ToString("N"), "Phoranso")
        Dim Answered As New List(Of String)
        Dim MenuTexts As New List(Of String)
        Dim Title As String = ""
        Dim Failure As Exception = Nothing

        Dim UI As New Thread(
            Sub()
                Try
                    Dim Main As Global.PhotoRT.PhotoRT = Global.PhotoRT.My.MyProject.Forms.PhotoRT
                    Main.DocumentsFolder = Documents
                    ' What the first start wrote after its questions: don't warn about the screen
                    ' or about Excel again.
                    Directory.CreateDirectory(Documents)
                    Main.PM.MainLevel.HideScreenResolutionWarning = True
                    Main.PM.MainLevel.HideExcelWarning = True
                    Main.PM.WriteMemoryToFile(False)
                    ' The first start's exit names its settings file for the next start, which
                    ' otherwise reads the file another session named last (the LS command does).
                    Base.SetEnvVarStr("Phoranso_Latest_SettingsFilePath", Main.PhoransoSettingsFile)

                    Dim Clicker As New System.Windows.Forms.Timer With {.Interval = 250}
                    AddHandler Clicker.Tick, Sub() AnswerStartupMessages(Main, Answered)
                    Clicker.Start()
                    Main.Show()
                    Clicker.Stop()

                    Title = Main.Text
                    MenuTexts.AddRange(Main.MenuStrip1.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text.Replace("&", "")))
                    ' Closing the main window ends the process (ExitPhoranso); it is only hidden.
                    Main.Hide()
                Catch ex As Exception
                    Failure = ex
                End Try
            End Sub)
        ' With parameters the start is a command line session (CLI.Init), which ends the process.
        Dim TestHostArgs As String() = Environment.GetCommandLineArgs()
        Dim LatestSettingsFile As String = Base.GetEnvVarStr("Phoranso_Latest_SettingsFilePath")
        mono_runtime_set_main_args(1, {GetType(Global.PhotoRT.PhotoRT).Assembly.Location})
        UI.SetApartmentState(ApartmentState.STA)
        UI.Start()
        Dim Finished As Boolean = UI.Join(TimeSpan.FromMinutes(3))
        mono_runtime_set_main_args(TestHostArgs.Length, TestHostArgs)
        Base.SetEnvVarStr("Phoranso_Latest_SettingsFilePath", If(LatestSettingsFile, ""))
        Assert.True(Finished, "the start did not finish; answered: " & String.Join(" | ", Answered))
        Assert.Null(Failure)

        Assert.Equal({"File", "Image processing", "Variable ID Card", "Photometry", "Discovery", "Tools", "Window", "Help"}, MenuTexts)
        ' No key: the licence check takes its trial path, and says so in the title.
        Assert.Contains("** TRIAL VERSION **", Title)
        Assert.Contains(Answered, Function(a) a.StartsWith("Phoranso trial mode warning") AndAlso a.EndsWith("Continue"))
        ' The settings of the first start were read back: neither question comes again.
        Assert.DoesNotContain(Answered, Function(a) a.StartsWith("Screen Resolution Warning") OrElse a.Contains("Yes No"))
        ' The start made its folders in the settings folder it was given.
        Assert.True(Directory.Exists(Path.Combine(Documents, "IDCards", "Inactives")))
    End Sub

    <Fact>
    Public Sub Start_WithTheDebugLogOn_WritesTheSystemHeaderAndLaterLines()
        ' The start's debug log (DebugLog_Init in the main window's Load), switched on by a Log.txt in
        ' the settings folder, as a user does for support. Here there is no Windows processor key.
        Dim Folder As String = CStr(GetType(Global.PhotoRT.PhotoRT).Assembly.GetType("PhotoRT.DebugLogger").GetField("BaseFolder", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing))
        Directory.CreateDirectory(Folder)
        Dim Switch As String = Path.Combine(Folder, "Log.txt")
        File.WriteAllText(Switch, "")
        Try
            DebugLogger.DebugLog_Init()
            DebugLogger.DebugLog_Add("StartTests", "after the header")
            Dim Log As String = File.ReadAllText(DebugLogger.GetDebugLogFilePath())
            Assert.Contains("Operating system: ", Log)
            Assert.Contains("Phoranso version: ", Log)
            Assert.Contains("> StartTests: after the header", Log)
        Finally
            File.Delete(Switch)
        End Try
    End Sub

End Class

<CollectionDefinition("Start", DisableParallelization:=True)>
Public Class StartCollection
End Class
