Imports System.IO
Imports Xunit

''' <summary>
''' Image processing jobs through the command line as a user types it (CF and CI), on FITS frames
''' written here with values whose right result is worked out by hand.
''' </summary>
Public Class ImageProcessingTests

    Private Shared ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "PhotoRT.ImageProcessingTests." & Guid.NewGuid().ToString("N"))

    ''' <summary>Writes a 16 x 12 frame whose pixel (x, y) is Pixel(x, y).</summary>
    Friend Shared Sub WriteFrame(FileName As String, Pixel As Func(Of Integer, Integer, Double), Optional ImageType As String = "Light Frame", Optional Exposure As Double = 60)
        Directory.CreateDirectory(Path.GetDirectoryName(FileName))
        Dim Data(15, 11) As Double
        For x As Integer = 0 To 15
            For y As Integer = 0 To 11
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
    End Sub
End Class
