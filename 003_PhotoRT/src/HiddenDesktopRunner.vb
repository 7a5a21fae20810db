''' <summary>
''' Runs a console program with no visible window and waits for it to end. A run that outlasts its
''' time limit throws TimeoutException; one the user aborts throws OperationCanceledException. The
''' program is killed in both cases.
''' </summary>
Public Class HiddenDesktopRunner

    Public Shared Sub RunExeHiddenWithTimeout(ExePath As String, Arguments As String, WorkingDirectory As String, TimeoutSecs As Integer)
        RunExeHiddenWithAbortAndTimeout(ExePath, Arguments, WorkingDirectory, TimeoutSecs, 500, False)
    End Sub

    ''' <summary>
    ''' AbortRequested is read every CheckIntervalMs milliseconds; DoEvents lets the Abort button set it.
    ''' </summary>
    Public Shared Sub RunExeHiddenWithAbortAndTimeout(ExePath As String, Arguments As String, WorkingDirectory As String, TimeoutSecs As Integer, CheckIntervalMs As Integer, ByRef AbortRequested As Boolean)
        Dim StartInfo As New ProcessStartInfo(ExePath, Arguments) With {.WorkingDirectory = WorkingDirectory, .UseShellExecute = False, .CreateNoWindow = True, .WindowStyle = ProcessWindowStyle.Hidden}
        Using Proc As Process = Process.Start(StartInfo)
            Dim Deadline As DateTime = DateTime.Now.AddSeconds(TimeoutSecs)
            Do Until Proc.WaitForExit(CheckIntervalMs)
                Application.DoEvents()
                If AbortRequested OrElse DateTime.Now > Deadline Then
                    Proc.Kill()
                    If AbortRequested Then Throw New OperationCanceledException()
                    Throw New TimeoutException()
                End If
            Loop
        End Using
    End Sub

End Class
