Imports Xunit
Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' Discovery menu jobs (blink images, detect variables, detect transients) from the main window's
''' own menu handlers, on frames of the synthetic field: the variable changes from frame to frame,
''' and a new star appears in the science frame of the transient search.
''' </summary>
<Collection("Program windows")>
Public Class DiscoveryTests
    Implements IDisposable

    Private ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "DiscoveryTests_" & Guid.NewGuid.ToString("N"))

    ''' <summary>Adds a star of magnitude Mag at FITS pixel (X, Y) to a frame written by SyntheticField.WriteFrame.</summary>
    Private Shared Sub AddStar(FileName As String, X As Double, Y As Double, Mag As Double)
        Dim Bytes = File.ReadAllBytes(FileName)
        Dim Flux = 10 ^ (-0.4 * (Mag - SyntheticField.ZeroPoint))
        For py = CInt(Y) - 12 To CInt(Y) + 12
            For px = CInt(X) - 12 To CInt(X) + 12
                Dim k = 2880 + 2 * ((py - 1) * SyntheticField.Width + px - 1)
                Dim v = CInt(CShort(Bytes(k)) << 8 Or Bytes(k + 1)) + 32768
                v += CInt(Flux / (2 * Math.PI * SyntheticField.Sigma ^ 2) * Math.Exp(-((px - X) ^ 2 + (py - Y) ^ 2) / (2 * SyntheticField.Sigma ^ 2)))
                Dim s = CShort(Math.Min(v, 65535) - 32768)
                Bytes(k) = CByte((s >> 8) And &HFF) : Bytes(k + 1) = CByte(s And &HFF)
            Next
        Next
        File.WriteAllBytes(FileName, Bytes)
    End Sub

    <DllImport("libX11")>
    Private Shared Function XOpenDisplay(Name As IntPtr) As IntPtr
    End Function
    <DllImport("libX11")>
    Private Shared Function XDefaultRootWindow(Display As IntPtr) As IntPtr
    End Function
    <DllImport("libX11")>
    Private Shared Function XTranslateCoordinates(Display As IntPtr, Source As IntPtr, Destination As IntPtr, X As Integer, Y As Integer, ByRef DestinationX As Integer, ByRef DestinationY As Integer, ByRef Child As IntPtr) As Boolean
    End Function
    <DllImport("libX11")>
    Private Shared Function XCloseDisplay(Display As IntPtr) As Integer
    End Function

    ''' <summary>The control that a user's click on Target, 6 pixels in from its corner, reaches: the X server's window on top there.</summary>
    Private Shared Function ControlOnTopOf(Target As Control) As Control
        Application.DoEvents()
        Dim Display = XOpenDisplay(IntPtr.Zero), Root = XDefaultRootWindow(Display), Window = Root, Child As IntPtr, X, Y As Integer
        Try
            XTranslateCoordinates(Display, Target.Handle, Root, 6, 6, X, Y, Child)
            Child = Root
            While Child <> IntPtr.Zero
                Window = Child
                XTranslateCoordinates(Display, Root, Window, X, Y, 0, 0, Child)
            End While
        Finally
            XCloseDisplay(Display)
        End Try
        Return Control.FromChildHandle(Window)
    End Function

    ''' <summary>Settings in a file of the test's own; astrometry.net is the solver here, and the frames' WCS header stands.</summary>
    Private Function PrepareSettings() As Global.PhotoRT.PhotoRT
        Main.BatchMode = False
        Main.DocumentsFolder = Path.Combine(Root, "Documents")
        Main.TempDocumentsFolder = Path.Combine(Main.DocumentsFolder, "Temp")
        Directory.CreateDirectory(Main.TempDocumentsFolder)
        Main.PM.PhoransoSettingsFile = Path.Combine(Main.DocumentsFolder, "PhoransoSettings.xml")
        Main.PM.WriteMemoryToFile(True)
        Main.PM.ReadMemoryFromFile()
        Main.PM.MainLevel.SelectedSolverIndex = 5
        Main.PM.MainLevel.SkipSolving = True
        Return Main
    End Function

    <Fact>
    Public Sub BlinkImages_AlignsTheShiftedFrameOnTheReferenceAndBlinksThem()
        PrepareSettings()
        Directory.CreateDirectory(Root)
        Dim Ref = Path.Combine(Root, "ref.fits"), Sci = Path.Combine(Root, "sci.fits")
        SyntheticField.WriteFrame(Ref, 12.0, 2460371.4, 1)
        SyntheticField.WriteFrame(Sci, 12.8, 2460371.5, 2)
        ' Field stars enough for the matching of star triangles.
        Dim Rnd As New Random(7)
        For n = 1 To 30
            Dim x = 30 + 340 * Rnd.NextDouble, y = 30 + 340 * Rnd.NextDouble, m = 12.5 + 2 * Rnd.NextDouble
            AddStar(Ref, x, y, m)
            AddStar(Sci, x, y, m)
        Next
        ' The science frame's pixels moved by (+7, -4): its stars lie off the reference's.
        Dim Bytes = File.ReadAllBytes(Sci), Shifted = CType(Bytes.Clone, Byte())
        For y = 1 To SyntheticField.Height
            For x = 1 To SyntheticField.Width
                Dim From = 2880 + 2 * ((Math.Min(Math.Max(y + 4, 1), SyntheticField.Height) - 1) * SyntheticField.Width + Math.Min(Math.Max(x - 7, 1), SyntheticField.Width) - 1)
                Shifted(2880 + 2 * ((y - 1) * SyntheticField.Width + x - 1)) = Bytes(From)
                Shifted(2881 + 2 * ((y - 1) * SyntheticField.Width + x - 1)) = Bytes(From + 1)
            Next
        Next
        File.WriteAllBytes(Sci, Shifted)

        ' The main window as large as the screen, so that the blinker shows whole.
        Main.Size = Screen.PrimaryScreen.WorkingArea.Size
        Using Answerer As New ModalAnswerer
            ClickMenu(Main, "BlinkImagesToolStripMenuItem_Click")
            Dim Blinker = Main.mFitsBlinkerForm
            Try
                Blinker.txtPath1.Text = Ref
                Blinker.txtPath2.Text = Sci
                Blinker.ImagesAligned_CB.Checked = False
                ' "Save aligned image" clicked where the user sees it.
                Dim Box = ControlOnTopOf(Blinker.SaveAligned2_CB)
                GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Box, {EventArgs.Empty})
                Blinker.btnLoad.PerformClick()
                Blinker.btnStart.PerformClick()
                ' The first tick aligns the frames; then the two are shown in turn.
                Dim Seen As New HashSet(Of String)
                Assert.True(WaitFor(Function()
                                        Seen.Add(Blinker.lblStatus.Text)
                                        Return Seen.Contains("Showing: ref.fits  [blinking]") AndAlso Seen.Contains("Showing: sci.fits  [blinking]")
                                    End Function, 120))
                Blinker.btnStop.PerformClick()
                Assert.Empty(Answerer.Said)

                ' The aligned science frame has the variable (at 200, 200) where the reference has it.
                Dim Aligned As New FITSImage(Path.Combine(Root, "sci_aligned.fits"))
                Dim Original As New FITSImage(Sci)
                Assert.True(Aligned.Image(199, 199) > Original.Image(199, 199) + 1000)
                Assert.True(Aligned.Image(199, 199) > Aligned.Image(192, 203) + 1000)
            Finally
                Blinker.Close()
            End Try
        End Using
    End Sub

    ' Runs Discovery > Detect variables over frames of the synthetic field (the variable at VarMags), with
    ' the variable's ID card as the template of ref and comparison stars; Said gets what the program said.
    ' Returns the log's star lines: "<id>  RA <ra>  Dec <dec>  mean mag <m>  Stetson L <L>  (<n> images)".
    Private Function RunDetectVariables(VarMags As Double(), Said As List(Of String)) As List(Of String)
        Dim Night = Path.Combine(Root, "night")
        Directory.CreateDirectory(Night)
        For i = 0 To VarMags.Length - 1
            SyntheticField.WriteFrame(Path.Combine(Night, "frame" & i & ".fits"), VarMags(i), 2460371.4 + i * 0.01, i + 1)
        Next
        SyntheticField.WriteUCAC4Zones(Path.Combine(Root, "ucac4"))
        Main.PM.MainLevel.SelectedPhotometricCatalogIndex = 1
        Main.PM.MainLevel.UCAC4ReferencePath = Path.Combine(Root, "ucac4")
        Dim CardsFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Phoranso", "IDCards")
        Directory.CreateDirectory(Path.Combine(CardsFolder, "Inactives"))
        SyntheticField.WriteIDCard(Path.Combine(CardsFolder, "SYN_VAR_DV.xml"))
        Main.mIDCardsMemory = New IDCardsMemory(CardsFolder, New Logger)
        Main.mIDCardsMemory.InitializeIDCardsMemory()

        Using Answerer As New ModalAnswerer
            ClickMenu(Main, "DiscoverVariablesToolStripMenuItem_Click")
            Dim Discover = Main.DiscoverVariablesForm
            Try
                Discover.ScienceImagesFolder_TB.Text = Night
                Discover.Discover_Btn.PerformClick()
                Assert.True(WaitFor(Function() Discover.Discover_Btn.Enabled, 600))
                Said.AddRange(Answerer.Said)
            Finally
                Discover.Close()
                File.Delete(Path.Combine(CardsFolder, "SYN_VAR_DV.xml"))
            End Try
        End Using
        Return File.ReadAllLines(Directory.GetFiles(Night, "PhoransoPhotometryLog_*").Single).Where(Function(l) l.Contains("Stetson L")).ToList
    End Function

    <Fact>
    Public Sub DetectVariables_RanksTheVariableFirstAndTheConstantStarsLow()
        PrepareSettings()
        Dim Said As New List(Of String)
        Dim Lines = RunDetectVariables({12.0, 12.3, 12.6, 12.9, 12.45}, Said)
        ' The catalogue check asks, in this mode, whether to go on with fewer advised comparison
        ' stars (the answer goes on); nothing else is said.
        Assert.All(Said, Sub(m) Assert.StartsWith("Too few CompStars", m))

        ' The log lists the stars, most variable first.
        Dim Field = Function(Line As String, Name As String) Double.Parse(Line.Substring(Line.IndexOf(Name) + Name.Length + 1).Split(" "c)(0), Globalization.CultureInfo.InvariantCulture)
        Assert.True(Lines.Count >= SyntheticField.Stars.GetLength(0) - 1, String.Join(vbLf, Lines))
        Dim RA, Dec As Double
        SyntheticField.PixToSky(SyntheticField.Stars(0, 0), SyntheticField.Stars(0, 1), RA, Dec)
        Assert.InRange(Field(Lines(0), "RA"), RA - 0.0003, RA + 0.0003)
        Assert.InRange(Field(Lines(0), "Dec"), Dec - 0.0003, Dec + 0.0003)
        Assert.True(Field(Lines(0), "Stetson L") > 5, Lines(0))
        Assert.All(Lines.Skip(1), Sub(l) Assert.True(Field(l, "Stetson L") < 2, l))
    End Sub

    <Fact>
    Public Sub DetectVariables_OnThreeRingsetsMeasuresEachStarOnceAnImageAndRingset()
        PrepareSettings()
        ' Photometry settings: multiple ringsets, 4 to 6 pixels in steps of 1.
        Main.PM.MainLevel.MultipleRingsetsEnabled = True
        Main.PM.MainLevel.MultipleRingsetsFromPixels = 4
        Main.PM.MainLevel.MultipleRingsetsToPixels = 6
        Main.PM.MainLevel.MultipleRingsetsStepSize = 1
        Dim Lines = RunDetectVariables({12.0, 12.3, 12.6}, New List(Of String))
        ' The variable, first, measured 3 images x 3 ringsets.
        Assert.NotEmpty(Lines)
        Assert.EndsWith("(9 images)", Lines(0))
    End Sub

    <Fact>
    Public Sub DetectTransients_FindsTheNewStarAtItsPosition()
        PrepareSettings()
        Dim Folder = Path.Combine(Root, "transients")
        Directory.CreateDirectory(Folder)
        Dim Ref = Path.Combine(Folder, "reference.fits"), Sci = Path.Combine(Folder, "science.fits")
        Const NewX As Double = 150, NewY As Double = 260
        SyntheticField.WriteFrame(Ref, 12.0, 2460371.4, 1)
        SyntheticField.WriteFrame(Sci, 12.0, 2460372.4, 2)
        AddStar(Sci, NewX, NewY, 13.0)

        Using Answerer As New ModalAnswerer
            ClickMenu(Main, "DetectTransientsToolStripMenuItem_Click")
            Dim Detect = Main.mDetectTransientsForm
            Try
                Detect.txtReference.Text = Ref
                Detect.txtScience.Text = Sci
                Detect.chkOpenSignificance.Checked = False
                Detect.btnProcess.PerformClick()
                Assert.True(WaitFor(Function() Detect.btnProcess.Text = "Process", 300))
                Assert.Empty(Answerer.Said)

                Assert.Contains("Done.", Detect.rtbLog.Text)
                Dim Rows = Detect.dgvCandidates.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).ToList
                Assert.True(Rows.Count = 1, Detect.rtbLog.Text)
                Dim Value = Function(Column As String) Double.Parse(CStr(Rows(0).Cells(Column).Value), Globalization.CultureInfo.InvariantCulture)
                Assert.InRange(Value("colX"), NewX - 1, NewX + 1)
                Assert.InRange(Value("colY"), NewY - 1, NewY + 1)
                Assert.True(Value("colSigma") > 10)
                Dim RA, Dec As Double
                SyntheticField.PixToSky(NewX, NewY, RA, Dec)
                Dim RaDec = CStr(Rows(0).Cells("colRaDec").Value).Split(" "c).Select(Function(v) Double.Parse(v, Globalization.CultureInfo.InvariantCulture)).ToArray
                Assert.InRange(RaDec(0), RA - 0.0003, RA + 0.0003)
                Assert.InRange(RaDec(1), Dec - 0.0003, Dec + 0.0003)
            Finally
                Detect.btnClose.PerformClick()
            End Try
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Directory.Delete(Root, True)
        Catch
        End Try
    End Sub
End Class
