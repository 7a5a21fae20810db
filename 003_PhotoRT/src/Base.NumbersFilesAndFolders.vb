Option Compare Text

Imports System.IO

Partial Public Module Base

#Region "Numbers"

    Public Const JD2000 As Double = 2451545.0                      ' Julian day of the J2000.0 epoch
    Public Const mTrue As Boolean = True
    Public Const mFalse As Boolean = False

    Public Function Max(a As Integer, b As Integer) As Integer
        Return If(a > b, a, b)
    End Function
    Public Function Max(a As Double, b As Double) As Double
        Return Math.Max(a, b)
    End Function
    Public Function Min(a As Integer, b As Integer) As Integer
        Return If(a < b, a, b)
    End Function
    Public Function Min(a As Double, b As Double) As Double
        Return Math.Min(a, b)
    End Function
    Public Function Atan2(y As Double, x As Double) As Double
        Return Math.Atan2(y, x)
    End Function

    ''' <summary>
    ''' Fractional part, with the sign of Value: Frac(2459000.75) = 0.75.
    ''' </summary>
    Public Function Frac(Value As Double) As Double
        Return Value - Math.Truncate(Value)
    End Function
    Public Function Trunc(Value As Double) As Double
        Return Math.Truncate(Value)
    End Function

    Public Function IsEven(Value As Integer) As Boolean
        Return Value Mod 2 = 0
    End Function
    ''' <summary>
    ''' Odd values go up by one: 7 gives 8, 8 stays 8.
    ''' </summary>
    Public Function MakeEven(Value As Integer) As Integer
        Return If(IsEven(Value), Value, Value + 1)
    End Function

    ''' <summary>
    ''' A value that holds no number: NaN or infinite.
    ''' </summary>
    Public Function InvalidDouble(Value As Double) As Boolean
        Return Double.IsNaN(Value) OrElse Double.IsInfinity(Value)
    End Function
    ''' <summary>
    ''' A value so large that it can only be a place holder (e.g. Double.MaxValue or 99.99E100), not a measurement.
    ''' </summary>
    Public Function HugeValue(Value As Double) As Boolean
        Return Math.Abs(Value) >= 1.0E+30
    End Function

    Public Function InBetween(Value As Double, Lower As Double, Upper As Double, Optional Inclusive As Boolean = True) As Boolean
        If Inclusive Then Return Value >= Lower AndAlso Value <= Upper
        Return Value > Lower AndAlso Value < Upper
    End Function

    ''' <summary>
    ''' Rounds to about four significant digits: 12345.678 gives 12346, 12.345678 gives 12.35.
    ''' </summary>
    Public Function SmartRound(Value As Double) As Double
        If InvalidDouble(Value) OrElse Value = 0 Then Return Value
        Return Math.Round(Value, Math.Min(15, Math.Max(0, 3 - CInt(Math.Floor(Math.Log10(Math.Abs(Value)))))))
    End Function

    Public Function DayFractionToSec(DayFraction As Double) As Double
        Return DayFraction * 86400.0
    End Function

    Public Function AverageArray(Values() As Double) As Double
        Return Values.Average()
    End Function
    Public Function MedianArray(Values() As Double) As Double
        Dim Sorted = Values.OrderBy(Function(v) v).ToArray()
        Dim n As Integer = Sorted.Length
        Return If(n Mod 2 = 1, Sorted(n \ 2), (Sorted(n \ 2 - 1) + Sorted(n \ 2)) / 2)
    End Function
    Public Function MedianListDouble(Values As List(Of Double)) As Double
        Return MedianArray(Values.ToArray())
    End Function
    ''' <summary>
    ''' Root mean square of the values: {3, 4} gives 3.54.
    ''' </summary>
    Public Function RMSaverageList(Values As List(Of Double)) As Double
        Return Math.Sqrt(Values.Average(Function(v) v * v))
    End Function

    ''' <summary>
    ''' Inverts the matrix held in indices 0 .. UBound-1 of a square array, so a CD matrix declared
    ''' as M(2, 2) and filled in 0..1 gives its 2 x 2 inverse. The result has the shape of the input.
    ''' </summary>
    Public Function MatrixInvert(M(,) As Double) As Double(,)
        Dim n As Integer = M.GetUpperBound(0)
        Dim Inv = MathNet.Numerics.LinearAlgebra.Matrix(Of Double).Build.Dense(n, n, Function(i, j) M(i, j)).Inverse()
        Dim Result(n, n) As Double
        For i As Integer = 0 To n - 1
            For j As Integer = 0 To n - 1
                Result(i, j) = Inv(i, j)
            Next
        Next
        Return Result
    End Function

#End Region

#Region "Files and folders"
    ' Paths in the program are built with "\", so both separators are accepted here.

    Private ReadOnly PathSeparators As Char() = {"\"c, "/"c}

    Public Function ExtractFileNameFromPath(FullPath As String) As String
        Return FullPath.Substring(FullPath.LastIndexOfAny(PathSeparators) + 1)
    End Function

    ''' <summary>
    ''' The folder of a file, without a trailing separator: "C:\Obs\a.fit" gives "C:\Obs".
    ''' </summary>
    Public Function ExtractPathFromFileName(FullPath As String) As String
        Dim i As Integer = FullPath.LastIndexOfAny(PathSeparators)
        Return If(i < 0, "", FullPath.Substring(0, i))
    End Function

    ''' <summary>
    ''' Drops the extension of the last path part: "C:\Obs.1\a.fit" gives "C:\Obs.1\a".
    ''' </summary>
    Public Function RemoveFileExtension(FileName As String) As String
        Dim i As Integer = FileName.LastIndexOf("."c)
        Return If(i > FileName.LastIndexOfAny(PathSeparators), FileName.Substring(0, i), FileName)
    End Function

    Public Function ReplaceFileExtension(FileName As String, NewExtension As String) As String
        Return RemoveFileExtension(FileName) & NewExtension
    End Function

    ''' <summary>
    ''' The last folder of a folder path: "C:\Obs\Red\" gives "Red".
    ''' </summary>
    Public Function GetEndFolder(FolderPath As String) As String
        Return ExtractFileNameFromPath(FolderPath.TrimEnd(PathSeparators))
    End Function

    Public Function RemoveLastFolder(FolderPath As String) As String
        Return ExtractPathFromFileName(FolderPath.TrimEnd(PathSeparators))
    End Function

    ''' <summary>
    ''' True when the folder that holds the file is named FolderName: ("C:\IDCards\Inactives\RR Lyr.xml", "Inactives").
    ''' </summary>
    Public Function IsLastFolderEqualTo(FilePath As String, FolderName As String) As Boolean
        Return String.Equals(GetEndFolder(ExtractPathFromFileName(FilePath)), FolderName, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Function DoesFolderNameAppearInPath(FolderPath As String, FolderName As String) As Boolean
        Return FolderPath.Split(PathSeparators).Any(Function(p) String.Equals(p, FolderName, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Set by the ID card window before it solves its image: the files made while solving go to the
    ''' Memory folder beside that image.
    ''' </summary>
    Public SkipCalibrationMode As Boolean = False
    Public Sub MemoryFolder_SkipCalibrationMode(Value As Boolean)
        SkipCalibrationMode = Value
    End Sub

    ''' <summary>
    ''' The Memory folder beside an image, where its .wcs and extracted stars files are kept:
    ''' "C:\Obs\a.fit" gives "C:\Obs\Memory".
    ''' </summary>
    Public Function GetMemoryFolderFromFileName(FitsFileName As String) As String
        Return ExtractPathFromFileName(FitsFileName) & "\Memory"
    End Function

    ''' <summary>
    ''' The nearest folder on the path that exists, e.g. for a dialog's start folder; "" when none does.
    ''' </summary>
    Public Function GetExistingParentFolder(aPath As String) As String
        Dim Folder As String = If(aPath, "")
        Do While Folder <> "" AndAlso Not Directory.Exists(Folder)
            Folder = ExtractPathFromFileName(Folder)
        Loop
        Return Folder
    End Function

    ''' <summary>
    ''' Creates ParentFolder\SubFolder (or ParentFolder alone when no SubFolder is given), giving it
    ''' the access rules of its parent folder, and returns its path.
    ''' </summary>
    Public Function CreateSubfolderWithPermissionsOfParentFolder(ParentFolder As String, Optional SubFolder As String = "") As String
        Dim NewFolder As String = If(SubFolder = "", ParentFolder, ParentFolder & "\" & SubFolder)
        Dim di As DirectoryInfo = Directory.CreateDirectory(NewFolder)
        Try
            di.SetAccessControl(di.Parent.GetAccessControl())
        Catch ex As Exception
            ' File systems without access control lists keep their own rules.
        End Try
        Return NewFolder
    End Function

    Public Function FileExists(FilePath As String) As Boolean
        Return File.Exists(FilePath)
    End Function

    Public Sub DeleteFile(FilePath As String)
        Try
            If File.Exists(FilePath) Then File.Delete(FilePath)
        Catch ex As Exception
        End Try
    End Sub

    Public Sub SafeDeleteDir(FolderPath As String)
        Try
            If Directory.Exists(FolderPath) Then Directory.Delete(FolderPath, True)
        Catch ex As Exception
        End Try
    End Sub

    Public Function IsFitsFile(FileName As String) As Boolean
        Dim Ext As String = Path.GetExtension(FileName).ToLowerInvariant()
        Return Ext = ".fit" OrElse Ext = ".fits" OrElse Ext = ".fts"
    End Function

    Public Function ContainsFitsFiles(FolderPath As String) As Boolean
        Return Directory.Exists(FolderPath) AndAlso Directory.EnumerateFiles(FolderPath).Any(Function(f) IsFitsFile(f))
    End Function

    Private ReadOnly InvalidFileNameChars As Char() = {"\"c, "/"c, ":"c, "*"c, "?"c, """"c, "<"c, ">"c, "|"c}

    ''' <summary>
    ''' A name that Windows accepts as a file name: each of \ / : * ? " &lt; &gt; | becomes "_",
    ''' e.g. "V* RR Lyr" gives "V_ RR Lyr".
    ''' </summary>
    Public Function ConvertToValidFileName(Name As String, Optional ShowMessage As Boolean = False) As String
        Dim Result As String = String.Concat(Name.Select(Function(c) If(InvalidFileNameChars.Contains(c) OrElse Char.IsControl(c), "_"c, c)))
        If ShowMessage AndAlso Result <> Name Then MsgBox(Name & " is stored as " & Result, MsgBoxStyle.Information)
        Return Result
    End Function

    ''' <summary>
    ''' True when FileName (a name or a full path) is not empty and holds none of * ? " &lt; &gt; |.
    ''' </summary>
    Public Function IsValidFileName(FileName As String, Optional ShowMessage As Boolean = False) As Boolean
        Dim Valid As Boolean = Not String.IsNullOrWhiteSpace(FileName) AndAlso FileName.IndexOfAny({"*"c, "?"c, """"c, "<"c, ">"c, "|"c}) < 0 AndAlso Not FileName.Any(Function(c) Char.IsControl(c))
        If ShowMessage AndAlso Not Valid Then MsgBox(FileName & " is not a valid file name", MsgBoxStyle.Exclamation)
        Return Valid
    End Function

    ''' <summary>
    ''' The star name an ID card file stands for, from the file's name without extension.
    ''' </summary>
    Public Function ConvertToCorrectedStarName(FileNameWithoutExtension As String) As String
        Return FileNameWithoutExtension.Trim()
    End Function

    ''' <summary>
    ''' Waits a few seconds for a file on a network share to be visible before it is read.
    ''' </summary>
    Public Sub EnsureNetworkFileReady(FilePath As String)
        If FilePath.StartsWith("\\") OrElse FilePath.StartsWith("//") Then WaitForFileSecs(FilePath, 5.0)
    End Sub

    ''' <summary>
    ''' Loads an image from its bytes, so the file is not kept locked while the image is shown.
    ''' </summary>
    Public Function SafeImageFromFile(FilePath As String) As Image
        Using ms As New MemoryStream(File.ReadAllBytes(FilePath)), img As Image = Image.FromStream(ms)
            Return New Bitmap(img)
        End Using
    End Function

    Private ReadOnly CloudStorageFolders As String() = {"OneDrive", "Dropbox", "Google Drive", "GoogleDrive", "iCloudDrive", "iCloud Drive", "Box Sync", "pCloud"}

    Public Function IsFileOnCloudStorage(FilePath As String) As Boolean
        Return CloudStorageFolders.Any(Function(c) DoesFolderNameAppearInPath(FilePath, c))
    End Function

    Public Sub DisplayCloudStorageWarning(FilePath As String)
        If IsFileOnCloudStorage(FilePath) Then
            MsgBox(FilePath & " is in a cloud storage folder." & vbCrLf & "Syncing can lock or hold back the files Phoranso writes beside your images (Memory folder, reports). Work on a local copy when possible.",
                   MsgBoxStyle.Exclamation, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
        End If
    End Sub

    ''' <summary>
    ''' Returns the chosen folder, or Nothing when the user cancels.
    ''' </summary>
    Public Function MyFolderSelector(Title As String) As String
        Using Dialog As New FolderBrowserDialog
            Dialog.Description = Title
            Dialog.SelectedPath = GetExistingParentFolder(PhotoRT.PM.MainLevel.LatestOpenPath)
            If Dialog.ShowDialog() = DialogResult.OK Then Return Dialog.SelectedPath
            Return Nothing
        End Using
    End Function

    ''' <summary>
    ''' Returns the chosen file, or Nothing when the user cancels. An empty filter offers all files.
    ''' </summary>
    Public Function MySaveFileDialog(Title As String, Filter As String) As String
        Using Dialog As New SaveFileDialog
            Dialog.Title = Title
            Dialog.Filter = If(Filter = "", "All files (*.*)|*.*", Filter)
            Dialog.InitialDirectory = GetExistingParentFolder(PhotoRT.PM.MainLevel.LatestOpenPath)
            If Dialog.ShowDialog() = DialogResult.OK Then Return Dialog.FileName
            Return Nothing
        End Using
    End Function

    ''' <summary>
    ''' Full name of a report file in the reports subfolder of the photometry folder, named as the
    ''' AAVSO reports concatenator finds them: "C:\Obs\Reports\RR Lyr AAVSO report.txt" and
    ''' "RR Lyr AAVSO TransCorr.txt", or "RR Lyr AAVSO rpt.txt" and "RR Lyr AAVSO TrCorr.txt" with
    ''' short file names; with multiple ring sets the aperture is added ("... report_Ap4.5.txt").
    ''' The reports subfolder is created when missing.
    ''' </summary>
    Public Function BuildReportFileName(ReportKind As String, ReportType As String, mStarReport As ReportingEngine.TargetStarReport,
                                        mGlobalVars As PhotometryForm.VariablesToBePassedToCreateReportsBGW) As String
        Dim Folder As String = CreateSubfolderWithPermissionsOfParentFolder(mGlobalVars.FoldersTB, mGlobalVars.ReportsSubfolderTB)
        Dim ShortNames As Boolean = mGlobalVars.PM.MainLevel.ShortFileNames
        Dim Kind As String = If(ReportType.EndsWith(" TransCorr"), ReportType.Replace(" TransCorr", If(ShortNames, " TrCorr", " TransCorr")), ReportType & If(ShortNames, " rpt", " report"))
        Dim Name As String = ConvertToValidFileName(mStarReport.TargetName) & " " & Kind
        If mGlobalVars.PM.MainLevel.MultipleRingsetsEnabled Then Name &= "_Ap" & mStarReport.mGlobalReportInfo.Aperture.Pixels.ToString()
        Dim Extension As String = If(ReportKind = "CSV", ".csv", If(ReportKind = "Excel" OrElse ReportKind = "Aperture Radius", ".xlsx", ".txt"))
        Return Folder & "\" & Name & Extension
    End Function

#End Region

End Module
