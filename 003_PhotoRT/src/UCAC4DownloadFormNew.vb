' Downloads the UCAC4 files from an FTP server into a folder under the documents folder, shown in
' a child window of the main window. Initialize sets up the window and the local root folder. The
' OK button creates a cancellation source and starts DownloadAllAsync on the thread pool.
' DownloadAllAsync lists three remote directories, then fetches each file with up to three
' attempts, using GetFileSize for the expected length and GetLocalPathFromRemote for the save
' location. Controls are touched only through Invoke, and Abort or closing the window cancels the
' shared token.
Option Compare Text

Imports System.IO
Imports System.Net
Imports System.Threading

Public Class UCAC4DownloadFormNew
    ''' <summary>
    ''' Created anew by each OK click and cancelled by Abort and by closing; it is Nothing until the
    ''' first run, which is why those calls use ?.
    ''' </summary>
    Private cts As CancellationTokenSource
    ''' <summary>
    ''' Read once when the form is created; every request URI starts with it, and DownloadAllAsync
    ''' trims a trailing slash from it while GetFileSize appends paths as they are.
    ''' </summary>
    Private ftpServer As String = PhotoRT.PM.MainLevel.DownloadFTPServer
    Private username As String = "mirroruser@mirroruser"
    Private password As String = "YOUR_FTP_PASSWORD"
    ''' <summary>
    ''' Root of the local copy: remote paths below the top remote folder are mirrored under it, and
    ''' a fully successful run stores it as the reference path.
    ''' </summary>
    Private localBase As String = PhotoRT.DocumentsFolder + "\UCAC4"

    Private Sub Form_Loading(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Set the parent form of this window to our mother ship
        Me.MdiParent = PhotoRT
        PhotoRT.UpdateMainMenuItemsVisibility()

        ' Set these up so that any clicks on the forms control, set it's focus back to forefront
        Call HandleClickRecursive(Me)

    End Sub

    ''' <summary>
    ''' Attaches Control_Click to the container and, by recursing, to nested controls, so a click on
    ''' any control inside raises this window; such clicks would not otherwise reach the form's own
    ''' MouseClick handler.
    ''' </summary>
    Protected Sub HandleClickRecursive(Container As Control)

        AddHandler Container.Click, New EventHandler(AddressOf Control_Click)
        For Each ctrl As Control In Container.Controls
            AddHandler ctrl.Click, New EventHandler(AddressOf Control_Click)
            HandleClickRecursive(ctrl)
        Next

    End Sub

    Private Sub Control_Click(sender As Object, e As EventArgs)

        BringToFront()

    End Sub

    ''' <summary>
    ''' Runs on FormClosing, including the Close at the end of a run. Cancelling the token makes a
    ''' running download stop at its next check or read, and settings are saved. Exceptions are
    ''' caught and ignored, so a failure here does not stop the window from closing.
    ''' </summary>
    Private Sub Close_Click(sender As Object, e As EventArgs) Handles MyBase.FormClosing

        Try
            cts?.Cancel()
            PhotoRT.PM.WriteMemoryToFile(False)

            Call CollectMemory()

        Catch ex As Exception

        End Try

    End Sub

    Private Sub Form_MouseClick(sender As Object, e As Windows.Forms.MouseEventArgs) Handles Me.MouseClick

        ' This little routine bring this window to therefront when the user clicks on it.
        PhotoRT.ExtendedBringToFront(Me)

    End Sub

    Private Sub Form_Activate(sender As Object, e As EventArgs) Handles MyBase.Activated

        ' This little routine bring this window to therefront when the user clicks on it.
        PhotoRT.ExtendedBringToFront(Me)

    End Sub

    Private Sub Form_ResizeBeginChanged(sender As Object, e As EventArgs) Handles Me.ResizeBegin

        PhotoRT.ExtendedBringToFront(Me)

    End Sub


    '========================================================================================================
    '==
    '==   These are the entry point into this code module
    '==
    '========================================================================================================
    ' ------------------------------------------------------------------------------------------
    ' %%PURPOSE: Construct the default form framework
    ' ___PARAMETER LINEAGE
    '  >> None
    '  << None
    ' ____RETURNS: None
    ' ------------------------------------------------------------------------------------------
    Public Sub Initialize()

        ' The window opens as a child of the main window (as Load sets it again): under Mono a window
        ' made a child only in its Load keeps a paint pending that reaches it once it is closed.
        Me.MdiParent = PhotoRT
        Me.Show()

        ' Both bars start hidden at 0 of 100 and become visible only when OK is pressed.
        pbFileProgress.Minimum = 0
        pbFileProgress.Maximum = 100
        pbFileProgress.Value = 0
        pbFileProgress.Visible = False
        pbFileProgress.ForeColor = Color.LimeGreen

        pbOverallProgress.Minimum = 0
        pbOverallProgress.Maximum = 100
        pbOverallProgress.Value = 0
        pbOverallProgress.Visible = False
        pbOverallProgress.ForeColor = Color.LimeGreen

        lblCurrentFile.Text = ""
        lblCurrentFile.Visible = True

        ' Creating the root here means a top-level remote file already has a folder to be saved
        ' into.
        If Not Directory.Exists(localBase) Then
            Call CreateSubfolderWithPermissionsOfParentFolder(localBase)
        End If

        Call ParentChildWindowPlacement(PhotoRT, Me, eWindowPlacementMethod.cTopLeftPlacement)

    End Sub
    ''' <summary>
    ''' Only one run at a time: OK stays disabled until DownloadAllAsync re-enables it, either after
    ''' a listing failure or in its final report. A fresh source is needed because a cancelled one
    ''' stays cancelled. Task.Run starts the Async Sub and returns at once, so this handler never
    ''' waits for the download.
    ''' </summary>
    Private Sub OK_Btn_Click(sender As Object, e As EventArgs) Handles OK_Btn.Click

        OK_Btn.Enabled = False
        Abort_Btn.Enabled = True
        pbFileProgress.Value = 0
        pbOverallProgress.Value = 0

        pbFileProgress.Visible = True
        pbOverallProgress.Visible = True

        cts = New CancellationTokenSource()

        Task.Run(Sub() DownloadAllAsync(cts.Token))

    End Sub

    Private Sub Abort_Btn_Click(sender As Object, e As EventArgs) Handles Abort_Btn.Click

        cts?.Cancel()

    End Sub

    ''' <summary>
    ''' Returns the remote size by listing the folder that should hold the name and reading the size
    ''' column of the first line containing it. Four-character names starting with z are looked up
    ''' in u4b, the index file in u4i, and all else at the top level. Any failure, including a size
    ''' that does not parse, gives -1. If no matching line has 9 or more fields, the function ends
    ''' without a Return and yields 0, the Long default.
    ''' </summary>
    Private Function GetFileSize(FileName As String) As Long

        Dim Request As FtpWebRequest

        If FileName.StartsWith("z") AndAlso FileName.Length = 4 Then
            ' z001 etc
            Request = DirectCast(WebRequest.Create(ftpServer & "/UCAC4/u4b/"), FtpWebRequest)
        ElseIf FileName = "u4index.unf" Then
            ' index file in u4i
            Request = DirectCast(WebRequest.Create(ftpServer & "/UCAC4/u4i/"), FtpWebRequest)
        Else
            ' Just treat as top-level
            Request = DirectCast(WebRequest.Create(ftpServer & "/UCAC4/"), FtpWebRequest)
        End If

        Request.Method = WebRequestMethods.Ftp.ListDirectoryDetails
        Request.Credentials = New NetworkCredential(username, password)
        Request.UseBinary = True
        Request.UsePassive = True
        Request.KeepAlive = False
        ' 300000 ms is five minutes, both for getting a response and for each read.
        Request.Timeout = 300000
        Request.ReadWriteTimeout = 300000

        Try
            Using response As FtpWebResponse = DirectCast(Request.GetResponse(), FtpWebResponse)
                Using reader As New StreamReader(response.GetResponseStream())

                    While Not reader.EndOfStream

                        Dim line As String = reader.ReadLine()
                        If String.IsNullOrWhiteSpace(line) Then Continue While

                        ' Contains matches substrings, so the first line whose text includes the
                        ' name is used.
                        If line.Contains(FileName) Then
                            ' A Unix-style line splits into permissions, link count, owner, group,
                            ' size, three date and time fields, and the name, which gives at least
                            ' 9 tokens with the size at index 4.
                            Dim tokens = line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)

                            If tokens.Length >= 9 Then
                                ' Typically, the 5th token (index 4) is the size in bytes
                                Return Long.Parse(tokens(4))
                            End If

                        End If

                    End While

                End Using
            End Using
        Catch ex As Exception
            Return -1
        End Try

    End Function

    Private Function GetLocalPathFromRemote(localBase As String, remotePath As String) As String

        ' remotePath is a path like "/UCAC4/u4b/z001"

        ' 1) Strip leading '/' if any
        Dim trimmedPath = remotePath.TrimStart("/"c)

        ' 2) Remove the very first segment (the remote root folder)
        Dim parts = trimmedPath.Split({"/"c}, StringSplitOptions.RemoveEmptyEntries)

        ' Dropping the first segment maps the remote root folder onto localBase itself.
        Dim skipFirst = Linq.Enumerable.Skip(parts, 1).ToArray()
        Dim finalRelativePath As String

        If skipFirst.Length = 0 Then
            ' No subdirectory left, so use the root of localBase
            finalRelativePath = String.Empty
        Else
            finalRelativePath = Path.Combine(skipFirst)
        End If

        ' Combine with the localBase folder
        Dim localFullPath = If(String.IsNullOrEmpty(finalRelativePath),
                           localBase,
                           Path.Combine(localBase, finalRelativePath))

        ' Ensure the subdirectory exists (for .bin files or others)
        Dim dirName = Path.GetDirectoryName(localFullPath)
        ' Only the parent folder is created here; the file itself is made later by File.Open in
        ' the download loop.
        If Not String.IsNullOrEmpty(dirName) AndAlso Not Directory.Exists(dirName) Then
            Directory.CreateDirectory(dirName)
        End If

        Return localFullPath

    End Function

    ''' <summary>
    ''' Runs on a thread-pool thread, so every control change goes through Invoke. The whole list is
    ''' gathered before any download starts. The method ends by reporting the outcome and closing
    ''' the window, except after a listing failure, where it re-enables OK and returns without
    ''' downloading anything.
    ''' </summary>
    Private Async Sub DownloadAllAsync(token As CancellationToken)

        Dim Success As Boolean
        ' Attempt number for the current file, reset to 0 per file and capped at 3 by the retry
        ' loop.
        Dim MaxRetries As Integer
        Dim download_cancelled_by_user As Boolean = False
        Dim failedFiles As New List(Of String)
        Dim lastError As String = ""
        Dim overallBytesDownloaded As Long

        ' Step A: Collect the list of all files first.
        Dim DirectoriesToList As String() = {"/UCAC4/", "/UCAC4/u4b/", "/UCAC4/u4i/"}
        ' Each entry pairs the listing directory plus the name, such as /UCAC4/u4b/z001, with the
        ' bare name.
        Dim allFiles As New List(Of (RemotePath As String, FileName As String))

        Dim FileProgressIsMarquee As Boolean

        Try

            ' An error in any of the three listings abandons the whole run, so a partial file list
            ' is never downloaded.
            For Each dir As String In DirectoriesToList

                ' Trimming both sides leaves exactly one slash between server and directory,
                ' whether or not the server setting ends in one.
                Dim uri = String.Concat(ftpServer.TrimEnd("/"c), "/", dir.TrimStart("/"c))
                Dim request As FtpWebRequest = DirectCast(WebRequest.Create(uri), FtpWebRequest)

                request.Method = WebRequestMethods.Ftp.ListDirectoryDetails
                request.Credentials = New NetworkCredential(username, password)
                request.UseBinary = True
                request.UsePassive = True
                request.KeepAlive = False
                request.Timeout = 300000
                request.ReadWriteTimeout = 300000

                Using response As FtpWebResponse = DirectCast(request.GetResponse(), FtpWebResponse)
                    Using reader As New StreamReader(response.GetResponseStream())
                        Do While Not reader.EndOfStream
                            Dim line = reader.ReadLine()
                            If String.IsNullOrWhiteSpace(line) Then Continue Do

                            ' Skip directories
                            If line(0) = "d"c Then
                                Continue Do
                            End If

                            ' Split and handle spaces if filename contains spaces
                            Dim tokens = line.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                            ' The first 8 tokens are the fixed columns, and joining the rest keeps
                            ' names that contain spaces. Runs of several spaces collapse to one.
                            Dim fileName = String.Join(" ", Linq.Enumerable.Skip(tokens, 8))
                            allFiles.Add((dir + fileName, fileName))
                        Loop
                    End Using
                End Using

            Next

        Catch ex As Exception
            Invoke(Sub()
                       MessageBox.Show("Error listing FTP files: " & ex.Message)
                       OK_Btn.Enabled = True
                       Abort_Btn.Enabled = False
                   End Sub)
            Exit Sub
        End Try

        overallBytesDownloaded = 0
        FileProgressIsMarquee = False

        ' Loop over each file
        For Each fileData In allFiles

            Dim fileSize As Long

            ' Checked between files; within a file, the read loop checks the token as well.
            If token.IsCancellationRequested Then
                download_cancelled_by_user = True
                Exit For
            End If

            ' Under Option Compare Text these names match in any letter case. Entries named u4b,
            ' u4i or speedtest are never fetched, which also covers the subfolders when a listing
            ' does not mark them with d.
            If Not (fileData.FileName = "speedtest" OrElse fileData.FileName = "u4b" OrElse fileData.FileName = "u4i") Then

                ' ------------------------------------------------------------------
                ' 1. Show a marquee file progress bar from "z001" up to "z900"
                ' ------------------------------------------------------------------
                If fileData.FileName = "z001" Then
                    FileProgressIsMarquee = True
                    Invoke(Sub()
                               pbFileProgress.Style = ProgressBarStyle.Marquee

                           End Sub)
                End If

                If fileData.FileName = "z900" Then
                    FileProgressIsMarquee = False

                    Invoke(Sub()
                               pbFileProgress.Style = ProgressBarStyle.Continuous
                               pbFileProgress.Value = 100
                           End Sub)
                End If

                ' 2) Determine local path from remote path
                Dim savePath = GetLocalPathFromRemote(localBase, fileData.RemotePath)

                Invoke(Sub() lblCurrentFile.Text = "Downloading: " + fileData.FileName)

                ' ------------------------------------------------------------------
                ' 2. Reset the per-file progress bar
                ' ------------------------------------------------------------------
                If Not FileProgressIsMarquee Then
                    Invoke(Sub() pbFileProgress.Value = 0)
                End If

                MaxRetries = 0
                Success = False

                ' Looked up once per file, before any attempt, so a failed lookup is not retried.
                ' A result of 0 or less leaves the file bar untouched while data arrives.
                fileSize = GetFileSize(fileData.FileName)

                ' Allows up to three attempts. For example, two failures and then a success leave
                ' MaxRetries at 3 and Success True, while three failures leave Success False and
                ' add the file to failedFiles.
                While (Not Success) AndAlso (MaxRetries < 3)

                    MaxRetries += 1

                    Try

                        ' --------------------------------------------------------------------------------
                        ' Start the download of the current file
                        ' --------------------------------------------------------------------------------
                        Dim request2 As FtpWebRequest = DirectCast(WebRequest.Create(
                            String.Concat(
                            ftpServer.TrimEnd("/"c),
                            "/",
                            fileData.RemotePath.TrimStart("/"c))), FtpWebRequest)

                        request2.Method = WebRequestMethods.Ftp.DownloadFile
                        request2.Credentials = New NetworkCredential(username, password)
                        request2.UseBinary = True
                        request2.UsePassive = True
                        request2.KeepAlive = False
                        request2.Timeout = 300000
                        request2.ReadWriteTimeout = 300000

                        Using fr As FtpWebResponse = DirectCast(Await request2.GetResponseAsync(), FtpWebResponse)

                            Using s As Stream = fr.GetResponseStream()

                                ' FileMode.Create truncates any existing file, so every attempt
                                ' starts from an empty file.
                                Using fs2 As FileStream = File.Open(savePath, FileMode.Create)

                                    ' 4,194,304-byte buffer, so each read and each progress update
                                    ' covers at most that much.
                                    Dim buffer As Byte() = New Byte(&H400000 - 1) {}
                                    Dim bytesRead As Integer
                                    Dim fileBytesDownloaded As Long = 0

                                    ' ------------------------------------------------------------------
                                    ' 3. Read chunk by chunk, update file progress and overall progress
                                    ' ------------------------------------------------------------------
                                    Do
                                        If token.IsCancellationRequested Then

                                            ' If a user hits cancel, stop everything
                                            Throw New OperationCanceledException()

                                        End If

                                        ' Passing the token lets Abort interrupt a read that is
                                        ' waiting for data; both this and the check above surface
                                        ' as OperationCanceledException.
                                        bytesRead = Await s.ReadAsync(buffer, 0, buffer.Length, token)

                                        If bytesRead > 0 Then

                                            Await fs2.WriteAsync(buffer, 0, bytesRead, token)

                                            fileBytesDownloaded += bytesRead
                                            overallBytesDownloaded += bytesRead

                                            ' Invoke waits for the UI thread, so each chunk's
                                            ' progress is drawn before the next read starts.
                                            Invoke(Sub()

                                                       If fileSize > 0 Then
                                                           ' Percent complete for this single file
                                                           Dim filePercent = CInt((fileBytesDownloaded / CDbl(fileSize)) * 100)
                                                           If Not FileProgressIsMarquee Then
                                                               pbFileProgress.Value = Math.Min(100, filePercent)
                                                           End If
                                                       End If

                                                       ' Percent complete across all files (so far)
                                                       Dim overallPercent = CInt((overallBytesDownloaded / (12800L * 1024L * 1024L)) * 100)
                                                       pbOverallProgress.Value = Math.Min(100, overallPercent)

                                                   End Sub)

                                        End If

                                    Loop While bytesRead > 0
                                End Using
                            End Using
                        End Using

                        ' Reached only once a read returns 0, meaning the server has ended the
                        ' stream.
                        Success = True

                    Catch op As OperationCanceledException
                        ' The user pressed Abort
                        download_cancelled_by_user = True
                        ' A cancelled file is never left half-written. Exit While skips the
                        ' remaining attempts, and the outer loop stops at its token check before
                        ' the next file.
                        If File.Exists(savePath) Then File.Delete(savePath)
                        Exit While

                    Catch ex As Exception
                        ' Clean up a partial file if it exists
                        If File.Exists(savePath) Then File.Delete(savePath)
                        lastError = ex.Message
                        ' Blocks this pool thread for one second between attempts; the partial
                        ' file was already deleted, so the retry starts clean.
                        Thread.Sleep(1000)
                    End Try
                End While

                If Not Success AndAlso Not download_cancelled_by_user Then
                    ' Only the error from the last attempt is recorded for a failed file.
                    failedFiles.Add(fileData.FileName & ": " & lastError)
                End If

            End If

        Next

        ' Done / Cancelled
        ' All files are downloaded or the user decided to skip any remaining files
        Try
        ' Invoke throws if the window was disposed during the run, for example after being closed
        ' from its title bar. The filter swallows only that case and lets any other exception
        ' through.
        Invoke(Sub()

                   ' A cancelled or partly failed run leaves the previous reference path and the
                   ' saved settings as they were.
                   If Not download_cancelled_by_user AndAlso failedFiles.Count = 0 Then
                   ' Update's the MainLevel's UCAC4 reference path
                   PhotoRT.PM.MainLevel.UCAC4ReferencePath = localBase
                   ' This runs only for completed runs, so the reference path is recorded
                   ' only when every file arrived.
                   PhotoRT.PM.WriteMemoryToFile(False)

                   ' Upadte the UCAC4 Reference file location textbox, if it is visible
                   If PhotoRT.mGlobalSettingsFormVisible Then
                       PhotoRT.mGlobalSettingsForm.Settings_UCAC4ReferenceFolder_TB.Text = localBase
                   End If
                   End If

                   ' Called on every path that reaches this report, before any message box
                   ' appears.
                   PhotoRT.Logger.ResumeExecution()

                   If download_cancelled_by_user Then

                       MessageBox.Show(Me, "Download aborted by user",
                                       "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion(),
                                       MessageBoxButtons.OK,
                                       MessageBoxIcon.Warning)
                   ElseIf failedFiles.Count > 0 Then

                       ' Lists at most the first 10 failures, while the count in the text covers
                       ' all of them.
                       MessageBox.Show(Me, "UCAC4 installation incomplete. Files not downloaded (" & failedFiles.Count & "):" & Environment.NewLine & String.Join(Environment.NewLine, Linq.Enumerable.Take(failedFiles, 10)),
                                       "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion(),
                                       MessageBoxButtons.OK,
                                       MessageBoxIcon.Error)
                   Else

                       MessageBox.Show(Me, "UCAC4 installation completed on " + localBase,
                                       "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion(),
                                       MessageBoxButtons.OK,
                                       MessageBoxIcon.Information)
                   End If

                   ' Buttons are reset before Close so the window is left in its idle state if
                   ' closing is stopped.
                   OK_Btn.Enabled = True
                   Abort_Btn.Enabled = False

                   ' Close raises FormClosing, which writes the settings file, and then disposes
                   ' the form.
                   Me.Close()

               End Sub)
        Catch ex As Exception When IsDisposed
        End Try

    End Sub

End Class
