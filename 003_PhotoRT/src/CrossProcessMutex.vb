Imports System.IO
Imports System.Threading

''' <summary>
''' A lock by name, shared by the threads of this process and by other running copies of the
''' program: a named Mutex for the threads here, and a lock on a file named after it in the temp
''' folder for other processes. Used with Using; the lock is released on Dispose.
''' TimeoutMs -1 waits as long as it takes; when the time runs out a TimeoutException is thrown.
''' </summary>
Public Class CrossProcessMutex
    Implements IDisposable

    Private mMutex As Mutex
    Private mLockFile As FileStream

    Public Sub New(Name As String, Optional TimeoutMs As Integer = -1)
        mMutex = New Mutex(False, Name)
        Try
            If Not mMutex.WaitOne(TimeoutMs) Then
                mMutex.Dispose()
                Throw New TimeoutException("Timeout waiting for lock " & Name)
            End If
        Catch ex As AbandonedMutexException
            ' The last holder ended without releasing: the lock is now ours.
        End Try
        Dim Watch As Stopwatch = Stopwatch.StartNew()
        Try
            mLockFile = New FileStream(Path.Combine(Path.GetTempPath(), Name & ".lock"), FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite)
            Do
                Try
                    mLockFile.Lock(0, 1)
                    Exit Do
                Catch ex As IOException When TimeoutMs < 0 OrElse Watch.ElapsedMilliseconds < TimeoutMs
                    Thread.Sleep(20)
                End Try
            Loop
        Catch
            mLockFile?.Dispose()
            mMutex.ReleaseMutex()
            mMutex.Dispose()
            Throw
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If mMutex Is Nothing Then Exit Sub
        Try
            mLockFile.Unlock(0, 1)
        Catch ex As IOException
        End Try
        mLockFile.Dispose()
        mMutex.ReleaseMutex()
        mMutex.Dispose()
        mMutex = Nothing
    End Sub

End Class
