Imports System.IO
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' Excel report of the synthetic field through the Excel stand-in, as Photometry > Report Settings... selects it.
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
            ' A click on the image near the variable (FITS 200,200) hands the pixel to the finder.
            Finder.ComputeOptimalAperture(198, 198)
            ' The centroid (0- or 1-based pixel) is the star's, not the clicked pixel.
            Dim XY = Finder.StarCentroid_Lbl.Text.Split({"X:", "Y:"}, StringSplitOptions.RemoveEmptyEntries).Select(Function(v) Double.Parse(v)).ToArray
            Assert.All(XY, Sub(v) Assert.InRange(v, 199.0, 200.0))
            Finder.Close()
        Finally
            Card.Close()
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            File.Delete(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Phoranso", "IDCards", "SYN_VAR.xml"))
            Directory.Delete(Root, True)
        Catch
        End Try
    End Sub
End Class
