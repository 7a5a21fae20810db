Imports System.IO
Imports Xunit

''' <summary>
''' Image processing jobs through the command line as a user types it (CF and CI), on FITS frames
''' written here with values whose right result is worked out by hand.
''' </summary>
Public Class ImageProcessingTests

    Private Shared ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "PhotoRT.ImageProcessingTests." & Guid.NewGuid().ToString("N"))

    ''' <summary>Writes a Width x Height frame (16 x 12 unless told) whose pixel (x, y) is Pixel(x, y).</summary>
    Friend Shared Sub WriteFrame(FileName As String, Pixel As Func(Of Integer, Integer, Double), Optional ImageType As String = "Light Frame", Optional Exposure As Double = 60, Optional Width As Integer = 16, Optional Height As Integer = 12)
        Directory.CreateDirectory(Path.GetDirectoryName(FileName))
        Dim Data(Width - 1, Height - 1) As Double
        For x As Integer = 0 To Width - 1
            For y As Integer = 0 To Height - 1
                Data(x, y) = Pixel(x, y)
            Next
        Next
        Dim F As New FITSImage(FileName, True)
        F.SetImage(Data, True, True)
        F.Header.SetKey("IMAGETYP", ImageType, True, -1)
        F.Header.SetKey("EXPTIME", Exposure.ToString(Globalization.CultureInfo.InvariantCulture), True, -1)
        F.Header.SetKey("FILTER", "V", True, -1)
        F.Header.SetKey("CCD-TEMP", "-10", True, -1)
        F.Header.SetKey("XBINNING", "1", True, -1)
        F.Header.SetKey("YBINNING", "1", True, -1)
        F.Header.SetKey("DATE-OBS", "2024-03-01T22:00:00", True, -1)
        F.WriteImage(FileName, TypeCode.Single, True)
    End Sub

    Friend Shared Function RunCommandLine(ParamArray Args As String()) As String
        Dim CLI As New CommandLineInterpreter
        CLI.Init()
        Dim Output As New StringWriter
        Dim StdOut As TextWriter = Console.Out
        Console.SetOut(Output)
        Try
            CLI.ParseAndExecute({"PhotoRT.exe"}.Concat(Args).ToArray, True)
        Finally
            Console.SetOut(StdOut)
        End Try
        Return Output.ToString
    End Function

    <Fact>
    Public Sub CombineImages_MeanOfEachGroupOfTwo()
        Dim Source As String = Path.Combine(Folder, "ci")
        Dim Destination As String = Path.Combine(Folder, "ci_out")
        For i As Integer = 0 To 3
            Dim Level As Integer = 100 * (i + 1)
            WriteFrame(Path.Combine(Source, "img" & i & ".fit"), Function(x, y) Level + x + 20 * y)
        Next

        Dim Output As String = RunCommandLine("CI", "-SF", Source, "-DF", Destination, "-MO", "Mean", "-IG", "2")

        Assert.Contains("Combine images command completed", Output)
        Dim Combined As String() = Directory.GetFiles(Destination, "*.fit").OrderBy(Function(f) f).ToArray
        Assert.Equal(2, Combined.Length)
        ' Mean of frames 1 and 2: 150 + x + 20 y; of frames 3 and 4: 350 + x + 20 y.
        Dim First As New FITSImage(Combined(0))
        Dim Second As New FITSImage(Combined(1))
        Assert.Equal(150 + 5 + 20 * 7, First.Image(5, 7), 3)
        Assert.Equal(350 + 5 + 20 * 7, Second.Image(5, 7), 3)
    End Sub

    <Fact>
    Public Sub CombineImages_SigmaClipping_AsTheHelpNamesIt_LeavesOutTheOutlyingFrame()
        ' Four frames near 100 and one of 1000: at 1.5 sigma the 1000 is clipped (the mean would be 280).
        Dim Source As String = Path.Combine(Folder, "sigma")
        Dim Destination As String = Path.Combine(Folder, "sigma_out")
        Dim Levels As Integer() = {100, 101, 1000, 99, 100}
        For i As Integer = 0 To 4
            Dim Level As Integer = Levels(i)
            WriteFrame(Path.Combine(Source, "img" & i & ".fit"), Function(x, y) Level + x + 20 * y)
        Next

        Dim Output As String = RunCommandLine("CI", "-SF", Source, "-DF", Destination, "-MO", "SigmaClipping", "-SV", "1.5", "-IG", "5")

        Assert.Contains("Combine images command completed", Output)
        Dim Combined As New FITSImage(Directory.GetFiles(Destination, "*SigmaMean*.fit").Single)
        Assert.Equal(100 + 5 + 20 * 7, Combined.Image(5, 7), 3)
    End Sub

    <Fact>
    Public Sub CombineImages_WithoutGroupSize_IsRefused()
        Dim Output As String = RunCommandLine("CI", "-SF", Folder, "-DF", Folder, "-MO", "Mean")
        Assert.Contains("Mandatory parameter: -NbrImagesToGroup not found for command: CI", Output)
        Assert.DoesNotContain("Combining images", Output)
    End Sub

    <Fact>
    Public Sub CalibrateFiles_LightMinusDarkOverNormalisedFlat()
        Dim Raw As String = Path.Combine(Folder, "raw")
        Dim Masters As String = Path.Combine(Folder, "masters")
        ' Dark 110 (bias 100 + 10 of dark current); flat 2000 on the left half, 3000 on the right
        ' (mean 2500, so 0.8 and 1.2 once normalised); light = dark + 400 * flat response.
        WriteFrame(Path.Combine(Masters, "MasterDark.fit"), Function(x, y) 110, "Dark Frame")
        WriteFrame(Path.Combine(Masters, "MasterFlat.fit"), Function(x, y) If(x < 8, 2000, 3000), "Flat Field", 2)
        WriteFrame(Path.Combine(Raw, "light1.fit"), Function(x, y) 110 + 400 * If(x < 8, 0.8, 1.2))

        ' The calibration group as the Calibrate files window saves it.
        Dim Items As New List(Of ImageCalibration.MasterImageItem)
        For Each Master As String In Directory.GetFiles(Masters)
            Dim Item As New ImageCalibration.MasterImageItem With {.Selected = True, .FileName = Master}
            Dim MasterFile As New FitsFile(New FITSImage(Master), New PersistentMemory, FitsFile.ePhotometryMode.SingleFile)
            MasterFile.ImageType(Item.FileType)
            MasterFile.Exposure(Item.Exposure)
            MasterFile.Filter(Item.Filter)
            MasterFile.Binning(Item.Binning)
            MasterFile.Temperature(Item.Temperature)
            Item.FileSize = MasterFile.HeaderWidth.ToString & " x " & MasterFile.HeaderHeight.ToString
            Items.Add(Item)
        Next
        Dim GroupFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Phoranso", "CalibrationGroups")
        Directory.CreateDirectory(GroupFolder)
        File.WriteAllText(Path.Combine(GroupFolder, "TestGroup"), Base.Serialize_ListOf_ImageCalibration_MasterImageItems_ToXMLString(Items))

        Dim Output As String = RunCommandLine("CF", "-SF", Raw, "-CG", "TestGroup", "-CD", "Standard")

        Assert.Contains("Calibrate files command completed", Output)
        Dim Calibrated As New FITSImage(Path.Combine(Raw, "Calibrated", "light1.fit"))
        Assert.Equal(400, Calibrated.Image(2, 3), 2)
        Assert.Equal(400, Calibrated.Image(12, 3), 2)

        ' A calibration group that is not there: the command fails and says why.
        Output = RunCommandLine("CF", "-SF", Raw, "-CG", "NoSuchGroup", "-CD", "Standard")
        Assert.Contains("ERROR: ", Output)
        Assert.Contains("NoSuchGroup", Output)
        Assert.DoesNotContain("Calibrate files command completed", Output)
    End Sub
End Class

''' <summary>
''' Image processing > Image math... and Calibrate files...: the windows the main menu's own handlers open,
''' worked through their buttons' handlers on frames whose right result is worked out by hand.
''' </summary>
<Collection("Program windows")>
Public Class ImageProcessingWindowTests

    Private Shared ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "PhotoRT.ImageProcessingWindowTests." & Guid.NewGuid().ToString("N"))

    Public Sub New()
        ' The screen scale as the program's start sets it: the windows size their grid columns by it.
        Main.ScaleX = 1 : Main.ScaleY = 1
        ' The recent files list, as the program's start makes it: the file dialogs add to it.
        If Main.MRUFileList Is Nothing Then Main.GetType().GetMethod("InitMRUManager", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Main, Nothing)
        ' The folders as the program's start sets them; single results are written to the Temp one.
        Main.DocumentsFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Phoranso")
        Main.TempDocumentsFolder = Path.Combine(Main.DocumentsFolder, "Temp")
        Directory.CreateDirectory(Main.TempDocumentsFolder)
    End Sub

    ''' <summary>Runs the handler Name of Window as its control's event does.</summary>
    Private Shared Sub Handler(Window As Object, Name As String)
        Window.GetType().GetMethod(Name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Window, {Nothing, EventArgs.Empty})
    End Sub

    Private Shared Function OpenImageMath() As ImageMathForm
        ClickMenu(Main, "ImageMath_TSMI_Click")
        ' The window opens whole, in one window of its name on the screen.
        Application.DoEvents()
        Assert.Single(Xdo("search --onlyvisible --name ""^Image math$""").Split(ChrW(10)).Where(Function(l) l <> ""))
        Return Main.ImageMathForm
    End Function

    <Fact>
    Public Sub ImageMath_MedianOfTheAddedFiles()
        ' Frames of 100, 400 and 110 plus a gradient: the median keeps the 110 one (the mean would give 203.3).
        Dim Levels As Integer() = {100, 400, 110}
        Dim Files As New List(Of String)
        For i As Integer = 0 To 2
            Dim Level As Integer = Levels(i)
            Files.Add(Path.Combine(Folder, "median", "img" & i & ".fit"))
            ImageProcessingTests.WriteFrame(Files(i), Function(x, y) Level + x + 20 * y)
        Next
        Dim Window As ImageMathForm = OpenImageMath()
        Try
            Using Answer As New ModalAnswerer
                For Each FileName As String In Files
                    Answer.FileName = FileName
                    Handler(Window, "AddFiles_Btn_Click")
                Next
            End Using
            Assert.Equal(Files, Window.SelectedFiles_LB.Items.Cast(Of String))
            Window.MathMethod_CB.SelectedItem = "Median"
            Window.Normalize_CB.Checked = False
            Window.Stack_CB.Checked = False
            Handler(Window, "Calculate_Btn_Click")

            Dim ResultFile As String = Path.Combine(Folder, "median", "MathImage_Median.fit")
            Dim Result As New FITSImage(ResultFile)
            Assert.Equal(110 + 5 + 20 * 7, Result.Image(5, 7), 3)
            Assert.Equal(110 + 15 + 20 * 11, Result.Image(15, 11), 3)
            Assert.Contains("Median of 3 images", File.ReadAllText(ResultFile))
        Finally
            Window.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ImageMath_EmptyOrMismatchedSelection_IsRefused()
        Dim Small As String = Path.Combine(Folder, "mismatch", "small.fit")
        Dim Large As String = Path.Combine(Folder, "mismatch", "large.fit")
        ImageProcessingTests.WriteFrame(Small, Function(x, y) 100)
        ImageProcessingTests.WriteFrame(Large, Function(x, y) 100, Width:=20)
        Dim Window As ImageMathForm = OpenImageMath()
        Try
            Using Answer As New ModalAnswerer
                Handler(Window, "Calculate_Btn_Click")
                Window.SelectedFiles_LB.Items.Add(Small)
                Handler(Window, "Calculate_Btn_Click")
                Window.SelectedFiles_LB.Items.Add(Large)
                Handler(Window, "Calculate_Btn_Click")
                Assert.Equal("You first have to Add files or Add open images, before you can start a calculation", Answer.Said(0))
                Assert.Equal("You have to add at least 2 files or images before you can start a calculation", Answer.Said(1))
                Assert.StartsWith("Image sizes are not identical", Answer.Said(2))
                Assert.Equal(3, Answer.Said.Count)
            End Using
            Assert.Empty(Directory.GetFiles(Path.Combine(Folder, "mismatch"), "MathImage*"))
        Finally
            Window.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ImageMath_NormalizedMean_ScalesEachFileToItsOwnMean()
        ' Two flats of the same response (0.8 left, 1.2 right; mean 1) at levels 1000 and 2000: normalised,
        ' both are the response itself, so their mean is too (unnormalised it would be 1500 times it).
        Dim Files As String() = {Path.Combine(Folder, "normalize", "flat1.fit"), Path.Combine(Folder, "normalize", "flat2.fit")}
        ImageProcessingTests.WriteFrame(Files(0), Function(x, y) 1000 * If(x < 8, 0.8, 1.2))
        ImageProcessingTests.WriteFrame(Files(1), Function(x, y) 2000 * If(x < 8, 0.8, 1.2))
        Dim Window As ImageMathForm = OpenImageMath()
        Try
            Window.SelectedFiles_LB.Items.AddRange(Files)
            Window.MathMethod_CB.SelectedItem = "Mean"
            Window.Normalize_CB.Checked = True
            Window.Stack_CB.Checked = False
            Handler(Window, "Calculate_Btn_Click")

            Dim Result As New FITSImage(Path.Combine(Folder, "normalize", "MathImage_Mean_Normalized.fit"))
            Assert.Equal(0.8, Result.Image(3, 4), 5)
            Assert.Equal(1.2, Result.Image(12, 4), 5)
        Finally
            Window.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ImageMath_StackedMean_PutsTheStarsOfShiftedFramesOnTheFirstFrames()
        ' Six stars (x, y, flux) on a sky of 500, in three frames shifted by (0, 0), (5, -4) and (-4, 6) pixels.
        ' Aligned on the first frame, each star's mean sits where the first frame has it, with its flux;
        ' unaligned, only a third of it would be there.
        Dim Stars As Double(,) = {{15, 12, 20000}, {45, 10, 15000}, {30, 25, 12000}, {10, 36, 9000}, {52, 38, 18000}, {38, 40, 7000}}
        Dim Shifts As Integer(,) = {{0, 0}, {5, -4}, {-4, 6}}
        Dim Files As New List(Of String)
        For f As Integer = 0 To 2
            Dim dx As Integer = Shifts(f, 0), dy As Integer = Shifts(f, 1), Seed As Integer = f
            Files.Add(Path.Combine(Folder, "stack", "img" & f & ".fit"))
            ImageProcessingTests.WriteFrame(Files(f), Function(x, y) 500 + ((x * 7919 + y * 104729 + Seed * 31) Mod 13) - 6 + Enumerable.Range(0, 6).Sum(Function(s) Stars(s, 2) / (2 * Math.PI * 2.25) * Math.Exp(-((x - Stars(s, 0) - dx) ^ 2 + (y - Stars(s, 1) - dy) ^ 2) / 4.5)), Width:=64, Height:=52)
        Next
        Dim Window As ImageMathForm = OpenImageMath()
        Try
            Window.SelectedFiles_LB.Items.AddRange(Files.ToArray)
            Window.MathMethod_CB.SelectedItem = "Mean"
            Window.Normalize_CB.Checked = False
            Window.RemoveHotPixels_CB.Checked = False
            Window.Stack_CB.Checked = True
            Window.Derotate_CB.Checked = False
            Handler(Window, "Calculate_Btn_Click")

            Dim Result As New FITSImage(Path.Combine(Folder, "stack", "StackImage_Mean.fit"))
            For s As Integer = 0 To 5
                Dim Flux As Double = 0, Fx As Double = 0, Fy As Double = 0
                For x As Integer = CInt(Stars(s, 0)) - 3 To CInt(Stars(s, 0)) + 3
                    For y As Integer = CInt(Stars(s, 1)) - 3 To CInt(Stars(s, 1)) + 3
                        Dim Value As Double = Result.Image(x, y) - 500
                        Flux += Value : Fx += Value * x : Fy += Value * y
                    Next
                Next
                ' A 7 x 7 box holds 96.5 % of a star of sigma 1.5.
                Assert.InRange(Flux / (0.965 * Stars(s, 2)), 0.98, 1.02)
                Assert.InRange(Fx / Flux, Stars(s, 0) - 0.1, Stars(s, 0) + 0.1)
                Assert.InRange(Fy / Flux, Stars(s, 1) - 0.1, Stars(s, 1) + 0.1)
            Next
        Finally
            Window.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ImageMath_SubtractingABrighterImage_ShiftsTheResultUpToZero()
        ' 100 + 10 x minus 150 is -50 at x = 0: the whole difference is raised by 50, to 10 x.
        Dim Image1 As String = Path.Combine(Folder, "subtract", "a.fit")
        Dim Image2 As String = Path.Combine(Folder, "subtract", "b.fit")
        ImageProcessingTests.WriteFrame(Image1, Function(x, y) 100 + 10 * x)
        ImageProcessingTests.WriteFrame(Image2, Function(x, y) 150)
        Dim Window As ImageMathForm = OpenImageMath()
        Try
            Window.Image1_TB.Text = Image1
            Window.Image2_TB.Text = Image2
            Window.Images_MathOperator_CB.SelectedItem = "-"
            Handler(Window, "Images_Calculate_Btn_Click")

            Dim Result As New FITSImage(Path.Combine(Main.TempDocumentsFolder, "Math_Subtract.fit"))
            Assert.Equal(0, Result.Image(0, 3), 5)
            Assert.Equal(50, Result.Image(5, 3), 5)
            Assert.Equal(150, Result.Image(15, 3), 5)
            Assert.Equal(60, CDbl(Result.Header.GetKeyValue("EXPTIME")))
        Finally
            Window.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ImageMath_FolderInGroupsOfTwo_SumsEachGroup_AndTheRest()
        ' Five frames of 10, 20, .. 50 plus a gradient, 60 s each: groups 1+2, 3+4 and 5 alone.
        Dim Source As String = Path.Combine(Folder, "groups")
        Dim Destination As String = Path.Combine(Folder, "groups_out")
        For i As Integer = 0 To 4
            Dim Level As Integer = 10 * (i + 1)
            ImageProcessingTests.WriteFrame(Path.Combine(Source, "img" & i & ".fit"), Function(x, y) Level + x + 20 * y)
        Next
        Main.PM.Calibration.AdvancedFolderSource = Source
        Dim Window As ImageMathForm = OpenImageMath()
        Try
            Window.AdvancedFolder_DestinationFolder_TB.Text = Destination
            Window.AdvancedFolder_CombinedFileName_TB.Text = "night"
            ' Normalize checked under Mean, then Sum (which only disables the box): Sum normalizes
            ' nothing, so the files get plain Sum names.
            Window.AdvancedFolder_MathOperator_CB.SelectedItem = "Mean"
            Window.AdvancedFolder_Normalize_CB.Checked = True
            Window.AdvancedFolder_MathOperator_CB.SelectedItem = "Sum"
            Window.AdvancedFolder_Stack_CB.Checked = False
            Window.AdvancedFolder_RemoveHotPixels_CB.Checked = False
            Window.AdvancedFolder_Grouping_UD.Value = 2
            Handler(Window, "AdvancedFolder_Calculate_Btn_Click")

            Assert.Equal({"night_Image_Sum_0001.fit", "night_Image_Sum_0002.fit", "night_Image_Sum_0003.fit"}, Directory.GetFiles(Destination).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
            Dim Pixel As Integer = 5 + 20 * 7
            Dim Expected As Double()() = {New Double() {10 + 20 + 2 * Pixel, 120}, New Double() {30 + 40 + 2 * Pixel, 120}, New Double() {50 + Pixel, 60}}
            For g As Integer = 0 To 2
                Dim Result As New FITSImage(Path.Combine(Destination, "night_Image_Sum_000" & (g + 1) & ".fit"))
                Assert.Equal(Expected(g)(0), Result.Image(5, 7), 3)
                Assert.Equal(Expected(g)(1), CDbl(Result.Header.GetKeyValue("EXPOSURE")))
            Next
        Finally
            Window.AdvancedFolder_Normalize_CB.Checked = False
            Window.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ImageMath_ScalarOnAFileThatIsNotFits_SaysWhy()
        ' A text file picked as the image: the math cannot read it, and the user is told so.
        Dim NotFits As String = Path.Combine(Folder, "scalar", "notes.fit")
        Directory.CreateDirectory(Path.GetDirectoryName(NotFits))
        File.WriteAllText(NotFits, "observing notes")
        Dim Window As ImageMathForm = OpenImageMath()
        Try
            Window.Image_TB.Text = NotFits
            Window.Image_Scalar_TB.Text = "2"
            Window.Image_MathOperator_CB.SelectedItem = "Add scalar"
            Using Answer As New ModalAnswerer
                Handler(Window, "Image_Calculate_Btn_Click")
                Assert.StartsWith("Image math failed", Answer.Said.Single)
            End Using
        Finally
            Window.Close()
        End Try
    End Sub

    <Fact>
    Public Sub CalibrateFiles_MasterFlat_FromFlatsLessBiasAndScaledDark()
        ' Bias 100; 60 s dark 700 (10 a second); 2 s flats of 1000 and 2000 times the response (0.8 left,
        ' 1.2 right) plus bias and 20 of dark. Less bias and the dark scaled to 2 s, each flat divided by its
        ' mean is the response, for the second flat as for the first.
        Dim Masters As String = Path.Combine(Folder, "masters")
        Dim Bias As String = Path.Combine(Masters, "MasterBias.fit")
        Dim Dark As String = Path.Combine(Masters, "MasterDark.fit")
        ImageProcessingTests.WriteFrame(Bias, Function(x, y) 100, "Bias Frame", 0)
        ImageProcessingTests.WriteFrame(Dark, Function(x, y) 700, "Dark Frame", 60)
        Dim Flats As String() = {Path.Combine(Folder, "flats", "flat1.fit"), Path.Combine(Folder, "flats", "flat2.fit")}
        ImageProcessingTests.WriteFrame(Flats(0), Function(x, y) 120 + 1000 * If(x < 8, 0.8, 1.2), "Flat Field", 2)
        ImageProcessingTests.WriteFrame(Flats(1), Function(x, y) 120 + 2000 * If(x < 8, 0.8, 1.2), "Flat Field", 2)

        ClickMenu(Main, "CalibrateFiles_TSMI_Click")
        Dim Window As CalibrateFilesForm = Main.CalibrateFilesForm
        Try
            Window.MasterFlat_RB.Checked = True
            Window.MasterBiasFrameForFlat_CB.Checked = True
            Window.MasterDarkFrameForFlat_CB.Checked = True
            Window.MasterBiasFrame_TB.Text = Bias
            Window.MasterDarkFrame_TB.Text = Dark
            Window.SelectedFiles_LB.Items.AddRange(Flats)
            Window.MathMethod_CB.SelectedItem = "Mean"
            Using Answer As New ModalAnswerer
                Handler(Window, "CreateMasterImage_Btn_Click")
                Assert.Empty(Answer.Said)
            End Using

            Dim Master As New FITSImage(Directory.GetFiles(Path.Combine(Folder, "flats"), "MasterFlat_Normalized_Mean*.fit").Single)
            Assert.Equal(0.8, Master.Image(3, 4), 4)
            Assert.Equal(1.2, Master.Image(12, 4), 4)
            Assert.Equal("V", Master.Header.GetKeyValue("FILTER"))
        Finally
            Window.Close()
        End Try
    End Sub

    <Fact>
    Public Sub CalibrateFiles_AdvancedMethod_ScalesTheDarkToTheLightsExposure()
        ' Bias 100, 60 s dark 700 (10 a second), flat 2000 left and 3000 right (0.8 and 1.2 once normalised);
        ' a 120 s light of bias + 1200 of dark + 400 times the flat response: less bias and twice
        ' (dark - bias), over the flat, 400 everywhere.
        Dim Masters As String = Path.Combine(Folder, "adv_masters")
        ImageProcessingTests.WriteFrame(Path.Combine(Masters, "MasterBias.fit"), Function(x, y) 100, "Bias Frame", 0)
        ImageProcessingTests.WriteFrame(Path.Combine(Masters, "MasterDark.fit"), Function(x, y) 700, "Dark Frame", 60)
        ImageProcessingTests.WriteFrame(Path.Combine(Masters, "MasterFlat.fit"), Function(x, y) If(x < 8, 2000, 3000), "Flat Field", 2)
        Dim Raw As String = Path.Combine(Folder, "adv_raw")
        ImageProcessingTests.WriteFrame(Path.Combine(Raw, "light1.fit"), Function(x, y) 1300 + 400 * If(x < 8, 0.8, 1.2), Exposure:=120)

        ClickMenu(Main, "CalibrateFiles_TSMI_Click")
        Dim Window As CalibrateFilesForm = Main.CalibrateFilesForm
        Try
            ' The group: its masters added, named and saved, then loaded through the group selector.
            Using Answer As New ModalAnswerer
                For Each Master As String In Directory.GetFiles(Masters).OrderBy(Function(f) f)
                    Answer.FileName = Master
                    Handler(Window, "AddMasterImages_Btn_Click")
                Next
                Window.CalibrationGroupName_TB.Text = "AdvancedGroup"
                Handler(Window, "SaveCalibrationGroup_Btn_Click")
                Assert.Equal("Calibration group contents saved to AdvancedGroup", Answer.Said.Single)
            End Using
            Handler(Window, "CF_LoadCalibrationGroup_Btn_Click")
            Dim Selector As CalibrationGroupSelectorForm = Window.CalibrationGroupSelector
            Selector.CalibrationGroups_LB.SelectedItem = "AdvancedGroup"
            Handler(Selector, "Open_Btn_Click")
            Assert.Equal("AdvancedGroup", Window.CalibrateImages_CalibrationGroupName_TB.Text)

            Window.RawImagesFolder_TB.Text = Raw
            Window.CalibratedFilesFolder_TB.Text = "Calibrated"
            Window.MasterFilesFolder_TB.Text = "Masterfiles"
            Window.AdvancedCalibration_RB.Checked = True
            Handler(Window, "Calibrate_Btn_Click")
            Assert.True(WaitFor(Function() Window.Calibrate_Btn.Enabled, 60))

            Dim Calibrated As New FITSImage(Path.Combine(Raw, "Calibrated", "light1.fit"))
            Assert.Equal(400, Calibrated.Image(2, 3), 2)
            Assert.Equal(400, Calibrated.Image(12, 3), 2)
            Assert.Equal("BDF", Calibrated.Header.GetKeyValue("CALSTAT"))
        Finally
            Window.Close()
        End Try
    End Sub

    <Fact>
    Public Sub CalibrateFiles_AMissingMaster_FailsTheImage_WithoutASolvingError()
        ' The group's master dark has gone, and the user keeps it in the group when asked: the light's
        ' calibration fails, and with solving on, that failure is all the log says of it (no solving was tried).
        Dim Masters As String = Path.Combine(Folder, "gone_masters")
        Dim Dark As String = Path.Combine(Masters, "MasterDark.fit")
        ImageProcessingTests.WriteFrame(Dark, Function(x, y) 110, "Dark Frame")
        ImageProcessingTests.WriteFrame(Path.Combine(Masters, "MasterFlat.fit"), Function(x, y) If(x < 8, 2000, 3000), "Flat Field", 2)
        Dim Raw As String = Path.Combine(Folder, "gone_raw")
        ImageProcessingTests.WriteFrame(Path.Combine(Raw, "light1.fit"), Function(x, y) 110 + 400 * If(x < 8, 0.8, 1.2))

        ClickMenu(Main, "CalibrateFiles_TSMI_Click")
        Dim Window As CalibrateFilesForm = Main.CalibrateFilesForm
        Try
            Using Answer As New ModalAnswerer
                For Each Master As String In Directory.GetFiles(Masters).OrderBy(Function(f) f)
                    Answer.FileName = Master
                    Handler(Window, "AddMasterImages_Btn_Click")
                Next
                Window.CalibrationGroupName_TB.Text = "GoneGroup"
                Handler(Window, "SaveCalibrationGroup_Btn_Click")
            End Using
            File.Delete(Dark)
            Using Answer As New ModalAnswerer With {.Answer = "No"}
                Handler(Window, "CF_LoadCalibrationGroup_Btn_Click")
                Dim Selector As CalibrationGroupSelectorForm = Window.CalibrationGroupSelector
                Selector.CalibrationGroups_LB.SelectedItem = "GoneGroup"
                Handler(Selector, "Open_Btn_Click")
                Assert.Contains("no longer exists", Answer.Said.Single)

                Window.RawImagesFolder_TB.Text = Raw
                Window.CalibratedFilesFolder_TB.Text = "Calibrated"
                Window.MasterFilesFolder_TB.Text = "Masterfiles"
                Window.StandardCalibration_RB.Checked = True
                Window.SolveDuringCalibration_CB.Checked = True
                Handler(Window, "Calibrate_Btn_Click")
                Assert.True(WaitFor(Function() Window.Calibrate_Btn.Enabled, 60))
                Handler(Window, "ShowLogFile_Btn_Click")
            End Using

            Dim Log As String = File.ReadAllText(Directory.GetFiles(Raw, "ZentatiaPhotometryLog_*").Single)
            Assert.Contains("light1.fit: calibration failed", Log)
            Assert.DoesNotContain("solving failed", Log)
        Finally
            Window.SolveDuringCalibration_CB.Checked = False
            Window.Close()
            ' The dark back in place, so that the next window loading this group finds it.
            ImageProcessingTests.WriteFrame(Dark, Function(x, y) 110, "Dark Frame")
        End Try
    End Sub

    <Fact>
    Public Sub CalibrationSettings_KeepANumber_AndRefuseText()
        Dim Leave As Action(Of TextBox, String) = Sub(Box, Text)
                                                      Box.Text = Text
                                                      GetType(Control).GetMethod("OnLeave", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Box, {EventArgs.Empty})
                                                  End Sub
        Main.PM.Calibration.ExposureDifference = 3
        ClickMenu(Main, "SettingsToolStripMenuItem2_Click")
        Dim Window As ImageCalibrationSettingsForm = Main.mImageCalibrationSettingsForm
        Try
            Assert.Equal("3", Window.Settings_ExposureTolerance_TB.Text)
            Leave(Window.Settings_TemperatureTolerance_TB, "4")
            Leave(Window.Settings_ExposureTolerance_TB, "abc")
            Assert.Equal(4, Main.PM.Calibration.TemperatureDifference)
            ' The text is put back to the window's default; the setting keeps what it held.
            Assert.Equal("2", Window.Settings_ExposureTolerance_TB.Text)
            Assert.Equal(3, Main.PM.Calibration.ExposureDifference)
        Finally
            Window.Close()
        End Try
    End Sub
End Class
