Option Compare Text
Imports System.IO
Imports System.IO.Compression

Public Class aZipArchive
    'This has been implemented as a 'tiny-class', in which the work of creating and opening zip archives is 
    'performed. Please see the MSDN for an explanation of the library, and how to implement.

    'You can create a new zip archive, add files to it, and open it to extract files from it.
    Private ZipArchiveName As String

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Replaces any existing file with an empty archive. Failures are swallowed, so the caller only
    ''' finds out when AddFile returns False.
    ''' </summary>
    Public Sub CreateNew(ByVal ZipArchiveFileName As String)
        ZipArchiveName = ZipArchiveFileName
        Try
            If File.Exists(ZipArchiveName) = True Then File.Delete(ZipArchiveName)
            Using Achrive As ZipArchive = ZipFile.Open(ZipArchiveName, ZipArchiveMode.Create)
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first entry whose name contains "ObsWin", ignoring case. Otherwise, and for an
    ''' empty archive, it returns a name built from the archive path. A missing or corrupt archive
    ''' throws to the caller.
    ''' </summary>
    Public Function ExtractNameOfObsWinFileInArchive(ByVal ZipArchiveFileName As String) As String
        Using Achrive As ZipArchive = ZipFile.OpenRead(ZipArchiveFileName)

            ' Check if the archive contains no files
            If Achrive.Entries.Count = 0 Then
                ' Archive is empty, return a default file name
                Return RemoveFileExtension(ZipArchiveFileName) & "_ObsWins.nper"
            End If

            For Each entry As ZipArchiveEntry In Achrive.Entries
                If InStr(entry.FullName, "ObsWin", CompareMethod.Text) Then
                    Return entry.FullName
                End If
            Next
            Return RemoveFileExtension(ZipArchiveFileName) & "_ObsWins.nper"
        End Using

    End Function

    ''' <summary>
    ''' Only records the path. Nothing checks that the file exists.
    ''' </summary>
    Public Sub OpenExisting(ByVal ZipArchiveFileName As String)
        ZipArchiveName = ZipArchiveFileName
    End Sub

    Public Function AddFile(ByVal FileNamePath As String) As Boolean
        Try
            ' The archive is opened and rewritten on every call. Entries are named by file name
            ' only, so adding two files with the same name from different folders makes duplicate
            ' entries, and ExtractFile takes the first.
            Using Achrive As ZipArchive = ZipFile.Open(ZipArchiveName, ZipArchiveMode.Update)
                Achrive.CreateEntryFromFile(FileNamePath, Path.GetFileName(FileNamePath))
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Sub ExtractFile(ByVal FileNamePath As String)
        ' The entry is written into the folder of FileNamePath and overwrites any existing file.
        ' If no entry matches, nothing is extracted and no error is raised.
        Dim TheDir As String = Path.GetFullPath(Path.GetDirectoryName(FileNamePath))
        If TheDir.EndsWith(Path.DirectorySeparatorChar.ToString(), StringComparison.Ordinal) = False Then TheDir &= Path.DirectorySeparatorChar
        Using Achrive As ZipArchive = ZipFile.OpenRead(ZipArchiveName)
            For Each Entry As ZipArchiveEntry In Achrive.Entries

                'Can either check the full name (entry.FullName) or the file name (Path.GetFilename(entry.FullName)) 
                'comparing with the complete file name (path included), since it is the file name that gets added 
                'to the zip archive.
                If Entry.FullName = Path.GetFileName(FileNamePath) Then
                    Entry.ExtractToFile(Path.Combine(TheDir, Entry.FullName), True)
                    Exit For
                End If
            Next Entry
        End Using
    End Sub

    ''' <summary>
    ''' The parameter hides the field, so this checks the given path, not the archive set by
    ''' CreateNew or OpenExisting. An archive with no entries counts as invalid, including one just
    ''' made by CreateNew.
    ''' </summary>
    Public Function IsValid(ZipArchiveName As String) As Boolean
        Try
            Dim FileCounter As Integer = 0
            Using Achrive As ZipArchive = ZipFile.OpenRead(ZipArchiveName)
                FileCounter = Achrive.Entries.Count()
            End Using
            Return (FileCounter > 0)
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
