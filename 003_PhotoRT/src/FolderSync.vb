Imports Microsoft.Synchronization
Imports Microsoft.Synchronization.Files
Imports System.Threading
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Timers

''' <summary>
''' Copies folderF to folderG one way, once a minute, with each run posted to the UI context and
''' held under a mutex named after the folder pair.
''' </summary>
Public Class FolderSync
    Private folderF As String = ""
    Private folderG As String = ""
    Private WithEvents SyncTimer As Timers.Timer
    Dim orchestrator As New SyncOrchestrator()
    Private timerLock = New Object()
    Private mSyncLock = New Object()
    Private uiSyncContext As SynchronizationContext

    Public Sub New(mfolderF As String, mfolderG As String)
        Try
            folderF = mfolderF
            folderG = mfolderG

            If Not Directory.Exists(folderF) Then
                Directory.CreateDirectory(folderF)
            End If
            If Not Directory.Exists(folderG) Then
                Directory.CreateDirectory(folderG)
            End If
            Dim fileScopeFilter As New FileSyncScopeFilter()
            ' The same filter goes to both providers, so VariableStarDatabase_*.xml files are
            ' never copied in either folder.
            fileScopeFilter.FileNameExcludes.Add("VariableStarDatabase_*.xml")

            Dim options As FileSyncOptions
            options = New FileSyncOptions()
            ' Create providers
            Dim providerF As New FileSyncProvider(Guid.NewGuid(), folderF, fileScopeFilter, options)
            Dim providerG As New FileSyncProvider(Guid.NewGuid(), folderG, fileScopeFilter, options)

            orchestrator.LocalProvider = providerF
            orchestrator.RemoteProvider = providerG
            ' Upload sends changes from the local provider (folderF) to the remote one (folderG);
            ' changes made in folderG are not copied back.
            orchestrator.Direction = SyncDirectionOrder.Upload

            ' Remember the user interface context for cross threading
            uiSyncContext = SynchronizationContext.Current

            ' Build this object on the UI thread: every timer run is posted through the context
            ' captured above.
            SyncTimer = New System.Timers.Timer()
            SyncTimer.Interval = 60000 ' Interval in milliseconds (60,000 ms = 1 minute)

            ' Subscribe to the Elapsed event
            AddHandler SyncTimer.Elapsed, AddressOf SyncTimerElapsed

        Catch ex As Exception
            Throw
        End Try


    End Sub

    Public Sub StartSyncing()
        SyncTimer.Start()
    End Sub

    Public Sub StopSyncing()
        SyncTimer.Stop()
    End Sub
    Private Sub SyncTimerElapsed(sender As Object, e As ElapsedEventArgs)
        SyncLock timerLock
            Try
                ' Elapsed fires on a thread-pool thread; Post queues the run on the captured
                ' context instead of running it here.
                uiSyncContext.Post(AddressOf SynchronizeOnUIThread, Nothing)
            Catch ex As Exception

            End Try

        End SyncLock
    End Sub

    Private Sub SynchronizeOnUIThread(state As Object)

        ' A cross process mutex, named after the folder pair, keeps other instances from syncing the same folders at the same time.
        Using New CrossProcessMutex(BuildFolderPairLockName(folderF, folderG), -1)

            Try
                ' The mutex from the Using above is released only when the block ends, after
                ' Synchronize returns.
                orchestrator.Synchronize()
            Catch ex As Exception

            End Try


        End Using
    End Sub


    ' Hash the path to create a globally unique path name
    ' REF: https://msdn.microsoft.com/en-us/library/system.security.cryptography.sha256.aspx#Examples
    Private Shared Function BuildFolderPairLockName(pathA As String, pathB As String) As String
        ' Convert the input string to a byte array and compute the hash.
        Dim sPath As String = Path.GetFullPath(pathA).TrimEnd(Path.DirectorySeparatorChar).ToUpperInvariant() & "|" & _
            Path.GetFullPath(pathB).TrimEnd(Path.DirectorySeparatorChar).ToUpperInvariant()

        ' Paths are made full, trailing separators trimmed and upper-cased first, so C:\Data\ and
        ' c:\data give the same lock name. The pair order still matters. Only the first 32 hex
        ' characters (128 bits) of the hash are kept.
        Using sha256Hash As SHA256 = SHA256.Create()
            Dim data As Byte() = sha256Hash.ComputeHash(Encoding.UTF8.GetBytes(sPath))

            ' Return the hexadecimal string.
            Return "Phoranso_FolderSync_" & BitConverter.ToString(data).Replace("-", "").Substring(0, 32)
        End Using
    End Function
End Class
