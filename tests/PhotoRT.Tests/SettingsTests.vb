Imports System.IO
Imports System.Reflection
Imports Xunit

''' <summary>
''' File > Settings...: the settings window opened by the main menu's own handler, edited through its
''' boxes' Leave events and buttons, on the program's settings.
''' </summary>
<Collection("Program windows")>
Public Class SettingsTests

    Private Shared ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "PhotoRT.SettingsTests." & Guid.NewGuid().ToString("N"))

    Private Shared Function OpenSettingsWindow() As GlobalSettingsForm
        Dim Main As Global.PhotoRT.PhotoRT = ProgramWindows.Main
        ' With no ASTAP installed the window asks for its path: answered.
        Using Answer As New ModalAnswerer
            ProgramWindows.ClickMenu(Main, "SettingsToolStripMenuItem_Click")
        End Using
        Return Main.mGlobalSettingsForm
    End Function

    ''' <summary>Types Text into Box and leaves it, as a user does.</summary>
    Private Shared Sub Enter(Box As TextBox, Text As String)
        Box.Text = Text
        GetType(Control).GetMethod("OnLeave", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Box, {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub SaveSettings_ThenLoadSettings_BringsTheSavedValuesBackIntoTheWindow()
        Dim Main As Global.PhotoRT.PhotoRT = ProgramWindows.Main
        Dim Window As GlobalSettingsForm = OpenSettingsWindow()
        Try
            Enter(Window.TC_Tbv_TB, "0.123")
            Enter(Window.EC_SO_V_TB, "-0.031")
            Window.Settings_Misc_CursorSize_CB.SelectedIndex = 2
            Assert.Equal(0.123, Main.PM.CorrectionCoef.Tbv)
            Assert.Equal(-0.031, Main.PM.CorrectionCoef.EC_SO_V)
            Assert.Equal(2, Main.PM.MainLevel.MouseCursorSize)

            Dim SettingsFile As String = Path.Combine(Folder, "Night1.xml")
            Directory.CreateDirectory(Folder)
            Using Answer As New ModalAnswerer With {.FileName = SettingsFile}
                Window.SaveSettings_Btn.PerformClick()
            End Using
            Dim Saved As String = File.ReadAllText(SettingsFile)
            Assert.Contains("<Tbv>0.123</Tbv>", Saved)
            Assert.Contains("<MouseCursorSize>2</MouseCursorSize>", Saved)

            ' Values changed in memory only are replaced by the file's on loading.
            Main.PM.CorrectionCoef.Tbv = 0.9
            Main.PM.MainLevel.MouseCursorSize = 0
            Window.TC_Tbv_TB.Text = "0.9"
            Using Answer As New ModalAnswerer With {.FileName = SettingsFile}
                Window.LoadSettings_Btn.PerformClick()
            End Using
            Assert.Equal("0.123", Window.TC_Tbv_TB.Text)
            Assert.Equal("-0.031", Window.EC_SO_V_TB.Text)
            Assert.Equal(2, Window.Settings_Misc_CursorSize_CB.SelectedIndex)
            Assert.Equal(0.123, Main.PM.CorrectionCoef.Tbv)
        Finally
            Window.Close()
        End Try
    End Sub

    <Fact>
    Public Sub PlateSolve3Path_LeavingItsBox_KeepsTheASTAPPath()
        Dim Main As Global.PhotoRT.PhotoRT = ProgramWindows.Main
        Dim Window As GlobalSettingsForm = OpenSettingsWindow()
        Dim Solver As Integer = Main.PM.MainLevel.SelectedSolverIndex
        Dim ASTAPPath As String = Main.PM.MainLevel.ASTAPinstallPath
        Dim PlateSolve3Path As String = Main.PM.MainLevel.PlateSolve3installPath
        ' A solver that is not installed is said so in a message box: answered.
        Dim Answer As New ModalAnswerer
        Try
            Main.PM.MainLevel.ASTAPinstallPath = "C:\ASTAP\astap.exe"
            Main.PM.MainLevel.PlateSolve3installPath = "C:\PlateSolve3\PlateSolve3.exe"
            ' PlateSolve3 (4) shares the path box with ASTAP (0) and shows its own path in it.
            Window.Settings_Solver_CB.SelectedIndex = 4
            Assert.Equal("C:\PlateSolve3\PlateSolve3.exe", Window.Settings_ASTAPexe_TB.Text)
            Enter(Window.Settings_ASTAPexe_TB, "C:\PlateSolve3\PlateSolve3.81.exe")
            Assert.Equal("C:\ASTAP\astap.exe", Main.PM.MainLevel.ASTAPinstallPath)
            Assert.Equal("C:\PlateSolve3\PlateSolve3.81.exe", Main.PM.MainLevel.PlateSolve3installPath)
        Finally
            Main.PM.MainLevel.ASTAPinstallPath = ASTAPPath
            Main.PM.MainLevel.PlateSolve3installPath = PlateSolve3Path
            Window.Settings_Solver_CB.SelectedIndex = Solver
            Window.Close()
            Answer.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub NonNumericCoefficient_IsRefused_AndTheStoredValueKept()
        Dim Main As Global.PhotoRT.PhotoRT = ProgramWindows.Main
        Dim Window As GlobalSettingsForm = OpenSettingsWindow()
        Try
            Enter(Window.TC_Tri_TB, "0.25")
            Enter(Window.EC_FO_B_TB, "0.3")
            Enter(Window.TC_Tri_TB, "abc")
            Enter(Window.EC_FO_B_TB, "x1")
            Assert.Equal("0.0", Window.TC_Tri_TB.Text)
            Assert.Equal("0.0", Window.EC_FO_B_TB.Text)
            Assert.Equal(0.25, Main.PM.CorrectionCoef.Tri)
            Assert.Equal(0.3, Main.PM.CorrectionCoef.EC_FO_B)
        Finally
            Window.Close()
        End Try
    End Sub

End Class
