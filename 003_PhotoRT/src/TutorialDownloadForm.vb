Option Compare Text

Imports System.Threading
Imports FluentFTP

''' <summary>
''' Downloads the Tutorials folder of the FTP server that serves the UCAC4 installation into the
''' Tutorials folder of the documents folder.
''' </summary>
Public Class TutorialDownloadForm
    Inherits Form

    Private cts As CancellationTokenSource
    Private ftpServer As New Uri(PhotoRT.PM.MainLevel.DownloadFTPServer)
    Private username As String = "mirroruser@mirroruser"
    Private password As String = "YOUR_FTP_PASSWORD"
    Private localBase As String = PhotoRT.DocumentsFolder + "\Tutorials"

    Private lblCurrentFile As New Label With {.Location = New Point(12, 12), .AutoSize = True, .Text = "Press OK to download the tutorial files into " + localBase}
    Private pbOverallProgress As New ProgressBar With {.Location = New Point(12, 40), .Width = 400}
    Private WithEvents OK_Btn As New Button With {.Location = New Point(12, 72), .Text = "OK"}
    Private WithEvents Abort_Btn As New Button With {.Location = New Point(100, 72), .Text = "Abort", .Enabled = False}

    Public Sub New()
        Text = "Tutorial download"
        ClientSize = New Size(424, 108)
        Controls.AddRange({lblCurrentFile, pbOverallProgress, OK_Btn, Abort_Btn})
    End Sub

    Private Async Sub OK_Btn_Click(sender As Object, e As EventArgs) Handles OK_Btn.Click
        OK_Btn.Enabled = False
        Abort_Btn.Enabled = True
        cts = New CancellationTokenSource()
        ' Progress reports come back on this (UI) thread.
        Dim Progress As New Progress(Of FtpProgress)(Sub(p)
                                                         lblCurrentFile.Text = "Downloading: " + IO.Path.GetFileName(p.LocalPath)
                                                         pbOverallProgress.Value = Math.Min(100, CInt(100 * (p.FileIndex + 1) / Math.Max(1, p.FileCount)))
                                                     End Sub)
        Try
            Using client As New AsyncFtpClient(ftpServer.Host, username, password, ftpServer.Port)
                Await client.Connect(cts.Token)
                Await client.DownloadDirectory(localBase, "/Tutorials", FtpFolderSyncMode.Update, FtpLocalExists.Overwrite, FtpVerify.None, Nothing, Progress, cts.Token)
            End Using
            MessageBox.Show(Me, "Tutorial installation completed on " + localBase, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion(), MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As OperationCanceledException
            MessageBox.Show(Me, "Download aborted by user", "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion(), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Catch ex As Exception
            MessageBox.Show("Error downloading the tutorial: " & ex.Message)
        End Try
        OK_Btn.Enabled = True
        Abort_Btn.Enabled = False
    End Sub

    Private Sub Abort_Btn_Click(sender As Object, e As EventArgs) Handles Abort_Btn.Click
        cts?.Cancel()
    End Sub

End Class
