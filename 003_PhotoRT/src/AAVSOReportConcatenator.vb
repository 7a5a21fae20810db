' Merges AAVSO report text files into combined report files, in one of two modes fixed by the
' constructor used. In folder mode, ConcatenateReports appends each matching top-level .txt report
' in one folder to AavsoConcatenatedReport.txt and then deletes the merged reports. In root-folder
' mode, every file below the root is gathered recursively and raw and TransCorr reports go to two
' separate combined files. Repeated column-title lines are then removed, the user is told the
' counts, and the owning form is closed. In both modes the first file merged contributes its '#'
' header lines and later files contribute only their data lines.
Option Compare Text

Imports System.IO
Imports System.Windows.Forms

Public Class AAVSOReportConcatenator
    Private ReportsFolder As String
    Private RootFolder As String
    ''' <summary>
    ''' Selects the mode; it is True only through the root-folder constructor.
    ''' </summary>
    Private RootFolderBased As Boolean = False
    ''' <summary>
    ''' Set only by the root-folder constructor, and closed when that mode finishes.
    ''' </summary>
    Private ParentForm As AAVSOReportsConcatenatorForm

    '********************************************************************************************
    '
    ' New() : Called when concatenating all reports below a root folder
    '
    Public Sub New(ByVal RootFolderPath As String, ByVal mParentForm As AAVSOReportsConcatenatorForm)
        RootFolder = RootFolderPath
        RootFolderBased = True
        ParentForm = mParentForm
    End Sub

    '********************************************************************************************
    '
    ' New() : Called when reporting on a Reports folder with no nested folders
    '
    Public Sub New(ByVal mReportsFolder As String)
        ' ParentForm stays Nothing here; the folder path of ConcatenateReports never touches it.
        ReportsFolder = mReportsFolder
        RootFolderBased = False
    End Sub

    '******************************************************************************************
    '
    ' ConcatenateReports()
    '
    Public Sub ConcatenateReports()
        If RootFolderBased Then
            ConcatenateReportsRootFolderBased()
            Exit Sub
        End If

        ' Reports Folder based:

        Dim ConcatNameAndPath As String = "\AavsoConcatenatedReport.txt"

        Dim FirstTime As Boolean = True
        ' File names are matched as full paths with Contains, case-insensitive under Option
        ' Compare Text; raw and TransCorr reports all go into the same combined file in this mode.
        For Each Filename As String In Directory.GetFiles(ReportsFolder, "*.txt", SearchOption.TopDirectoryOnly)
            If Not Filename.Contains("AAVSO report") AndAlso Not Filename.Contains("AAVSO rpt") AndAlso Not Filename.Contains("AAVSO TransCorr") AndAlso Not Filename.Contains("AAVSO TrCorr") Then Continue For
            AAVSOConcat_WriteAAVSOFileToConcatFile(Filename, ReportsFolder & ConcatNameAndPath, FirstTime)
            FirstTime = False
        Next

        ' Delete the extra AAVSO report ASCII files (but not the concatenated file):
        For Each Filename As String In Directory.GetFiles(ReportsFolder, "*.txt", SearchOption.TopDirectoryOnly)
            If Not Filename.Contains("AAVSO report") AndAlso Not Filename.Contains("AAVSO rpt") AndAlso Not Filename.Contains("AAVSO TransCorr") AndAlso Not Filename.Contains("AAVSO TrCorr") Then Continue For
            File.Delete(Filename)
        Next

    End Sub
    Private Sub ConcatenateReportsRootFolderBased()
        ' RootFolder-based reporting:
        Dim ReportFiles As List(Of String) = GetAllFiles(RootFolder)

        Dim ReportCounter As Integer = 0
        Dim TransCorrReportCounter As Integer = 0
        Dim ConcatNameAndPath As String = "\AavsoConcatenatedReport.txt"
        Dim ConcatTransCorrNameAndPath As String = "\AavsoConcatenatedTransCorrReport.txt"

        Dim FirstTime As Boolean = True
        WaitCursor(True)

        ' Each file is merged inside its own Try, so a file that fails is skipped silently and not
        ' counted.
        For Each Filename As String In ReportFiles
            Try
                If Not Filename.Contains("AAVSO report") AndAlso Not Filename.Contains("AAVSO rpt") Then Continue For
                If Not IsAAVSOReportFile(Filename) Then Continue For
                AAVSOConcat_WriteAAVSOFileToConcatFile(Filename, RootFolder & ConcatNameAndPath, FirstTime)
                FirstTime = False
                ReportCounter += 1
            Catch ex As Exception
            End Try
        Next
        ' If nothing was merged and the combined file is missing, the read fails inside
        ' RemoveDuplicateNameLines, which ignores it.
        RemoveDuplicateNameLines(RootFolder & ConcatNameAndPath)

        ' Reset so the TransCorr combined file gets its own header block and, in this mode, is
        ' rewritten rather than appended to.
        FirstTime = True
        For Each Filename As String In ReportFiles
            Try
                If Not Filename.Contains("AAVSO TransCorr") AndAlso Not Filename.Contains("AAVSO TrCorr") Then Continue For
                If Not IsAAVSOReportFile(Filename) Then Continue For
                AAVSOConcat_WriteAAVSOFileToConcatFile(Filename, RootFolder & ConcatTransCorrNameAndPath, FirstTime)
                FirstTime = False
                TransCorrReportCounter += 1
            Catch ex As Exception
            End Try
        Next
        RemoveDuplicateNameLines(RootFolder & ConcatTransCorrNameAndPath)

        WaitCursor(False)

        ' One message is shown when nothing was merged; otherwise one message is shown for each
        ' combined file that received reports.
        If ReportCounter = 0 AndAlso TransCorrReportCounter = 0 Then
            MsgBox("No AAVSO Report files found", vbOKOnly, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
        Else
            If ReportCounter > 0 Then
                MsgBox(ReportCounter.ToString & " AAVSO reports concatenated to file " & RootFolder & ConcatNameAndPath, vbOKOnly, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
            End If
            If TransCorrReportCounter > 0 Then
                MsgBox(TransCorrReportCounter.ToString & " AAVSO TransCorr reports concatenated to file " & RootFolder & ConcatTransCorrNameAndPath, vbOKOnly, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
            End If
        End If
        ParentForm.Close()


    End Sub
    '*********************************************************************************
    '
    ' RemoveDuplicateNameLines()
    '
    Private Sub RemoveDuplicateNameLines(filePath As String)
        ' Keeps only the first line starting with '#NAME' or 'STARID'; StartsWith here is
        ' case-sensitive. Later reports' title lines that do not begin with '#', such as a STARID
        ' line, get past the merge's header skip and are copied as data, so they are removed here.
        ' If reading or writing fails, the file is left unchanged.
        Try
            Dim nameLineFound As Boolean = False
            Dim hasContent As Boolean = False
            Dim uniqueLines As New List(Of String)

            Dim lines As String() = File.ReadAllLines(filePath)

            For Each line As String In lines
                If line.StartsWith("#NAME") OrElse line.StartsWith("STARID") Then
                    If Not nameLineFound Then
                        uniqueLines.Add(line)
                        nameLineFound = True
                    End If
                Else
                    uniqueLines.Add(line)
                End If
            Next

            File.WriteAllLines(filePath, uniqueLines)

        Catch ex As Exception
        End Try
    End Sub

    '**********************************************************************************
    '
    ' GetAllFiles()
    '
    Private Function GetAllFiles(ByVal folderPath As String) As List(Of String)
        Dim FulllistOfFiles As New List(Of String)

        ' A folder that cannot be read is skipped; files from the other folders are still returned.
        Try
            ' Get files in the folder, then in each of its subfolders
            FulllistOfFiles.AddRange(Directory.GetFiles(folderPath, "*.*", SearchOption.TopDirectoryOnly))
        Catch ex As Exception
        End Try
        Try
            ' Recurses into each subfolder, so files are returned depth-first, with a folder's own
            ' files listed before those of its subfolders.
            For Each SubFolder As String In Directory.GetDirectories(folderPath)
                FulllistOfFiles.AddRange(GetAllFiles(SubFolder))
            Next
        Catch ex As Exception
        End Try

        Return FulllistOfFiles
    End Function

    '****************************************************************************************
    '
    ' AAVSOConcat_WriteAAVSOFileToConcatFile()
    '
    Private Sub AAVSOConcat_WriteAAVSOFileToConcatFile(ByVal AAVSOFile As String, _
         ByVal ConcatFile As String, ByVal FirstTime As Boolean)

        ' Copies one report into the combined file. The first report's leading '#' lines are
        ' copied and later reports' are skipped; data lines are then copied up to the next line
        ' starting with '#', and any line containing '#' anywhere is dropped.
        Dim AAVSOStreamReader As StreamReader = My.Computer.FileSystem.OpenTextFileReader(AAVSOFile)
        ' In folder mode the combined file is opened for append, so its content from an earlier run,
        ' whose report files were deleted, is kept and extended. In root-folder mode the report files
        ' stay and are all read again, so the first one merged starts the combined file anew.
        Dim ConcatStreamWriter As StreamWriter = Nothing
        Try
            ' If the writer cannot be opened, the reader is closed before the exception goes to
            ' the caller.
            ConcatStreamWriter = My.Computer.FileSystem.OpenTextFileWriter(ConcatFile, Not (RootFolderBased AndAlso FirstTime))
        Catch
            AAVSOStreamReader.Close()
            Throw
        End Try
        Try

            ' Each line is trimmed before it is tested or written, so copied lines lose leading
            ' and trailing spaces.
            Dim StrLine As String = Trim(AAVSOStreamReader.ReadLine())
            If FirstTime Then
                Do While Left(StrLine, 1) = "#" AndAlso Not AAVSOStreamReader.EndOfStream
                    ConcatStreamWriter.WriteLine(StrLine)
                    StrLine = Trim(AAVSOStreamReader.ReadLine())
                Loop
            Else
                Do While Left(StrLine, 1) = "#" AndAlso Not AAVSOStreamReader.EndOfStream
                    StrLine = Trim(AAVSOStreamReader.ReadLine())
                Loop
            End If

            ' Now write obs line info to the concatenated file:
            Do While Left(StrLine, 1) <> "#" AndAlso Not AAVSOStreamReader.EndOfStream
                If Not StrLine.Contains("#") Then
                    ConcatStreamWriter.WriteLine(StrLine)
                End If

                StrLine = Trim(AAVSOStreamReader.ReadLine())
            Loop
            ' The loops stop as soon as EndOfStream is true, which leaves the file's last line
            ' read but unwritten. E.g. for '#NAME...' followed by 'X,1', the header loop reads
            ' 'X,1' and reaches the end, the data loop never runs, and this test writes 'X,1'. A
            ' last line of two characters or fewer is not written.
            If StrLine.Length > 2 AndAlso Left(StrLine, 1) <> "#" Then ' Don't lose the last obs line
                ConcatStreamWriter.WriteLine(StrLine)
            End If

            ConcatStreamWriter.Close()
            AAVSOStreamReader.Close()

        Catch ex As Exception
            ' Both streams are closed and the exception is rethrown; in root-folder mode the
            ' caller's empty Catch swallows it, and in folder mode it leaves ConcatenateReports.
            ConcatStreamWriter.Close()
            AAVSOStreamReader.Close()
            Throw
        End Try


    End Sub

End Class
'************************* End of AAVSOReportConcatenator Class ***********************
