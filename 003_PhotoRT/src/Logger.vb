Option Compare Text

Imports System.IO

''' <summary>
''' The log of a window (main window, photometry, calibration ...) or of a command line session:
''' messages are collected in memory, written to the log file on WriteToFile, and shown in a
''' LoggerForm beside the parent window on ShowForm. In console mode they also go to stdout.
''' </summary>
Public Class Logger

    Public Enum LogType
        ClearScreen
        ErrorM
        ProgressM
        ShowForm
        WriteToFile
    End Enum

    ''' <summary>
    ''' Encloses the system information written at the top of the log file; the log window leaves it out.
    ''' </summary>
    Public ReadOnly mMarker As String = "***!!!SYSINFO!!!***"
    Public ParentForm As Form
    Public LogForm As LoggerForm
    Public LogFormVisible As Boolean = False

    Private mLogFileName As String
    Private mConsoleMode As Boolean
    Private mErrorsOnly As Boolean
    Private ReadOnly mLines As New List(Of String)
    Private mLinesWritten As Integer = 0

    Public Sub Init(LogFileName As String, mParentForm As Form, ConsoleMode As Boolean)
        SyncLock mLines
            mLogFileName = LogFileName
            ParentForm = mParentForm
            mConsoleMode = ConsoleMode
            mLines.Clear()
            mLines.Add(mMarker)
            mLinesWritten = 0
        End SyncLock
    End Sub

    ''' <summary>
    ''' Sender is not used; the callers pass Nothing.
    ''' </summary>
    Public Sub Log(Type As LogType, Message As String, Optional Sender As Object = Nothing)
        Try
            Select Case Type
                Case LogType.ErrorM, LogType.ProgressM
                    Dim Line As String = If(Message = "", "", Now.ToString("yyyy-MM-dd HH:mm:ss") & If(Type = LogType.ErrorM, "  ERROR: ", "  ") & Message)
                    SyncLock mLines
                        mLines.Add(Line)
                    End SyncLock
                    If mConsoleMode Then PrintMessageToStdOut(Line)
                    If LogFormVisible Then RefreshForm()
                Case LogType.WriteToFile
                    WriteToFile()
                Case LogType.ClearScreen
                    SyncLock mLines
                        mLines.Clear()
                        mLinesWritten = 0
                    End SyncLock
                    If LogFormVisible Then LogForm.ClearScreen(mLogFileName) Else If mLogFileName <> "" Then File.WriteAllText(mLogFileName, "")
                Case LogType.ShowForm
                    mErrorsOnly = (Message = "True")
                    If ParentForm Is Nothing Then Exit Sub
                    If LogForm Is Nothing OrElse LogForm.IsDisposed Then
                        LogForm = New LoggerForm()
                        LogForm.Initialize(Me)
                    End If
                    RefreshForm()
                    LogForm.BringToFront()
            End Select
        Catch ex As Exception
            ' Logging never stops the job that logs.
        End Try
    End Sub

    ''' <summary>
    ''' Called when a long job that did not log (e.g. the UCAC4 download) is over: what was logged
    ''' meanwhile is written out and shown.
    ''' </summary>
    Public Sub ResumeExecution()
        Log(LogType.WriteToFile, "")
        If LogFormVisible Then RefreshForm()
    End Sub

    ''' <summary>
    ''' Writes what is left to write and closes the log window.
    ''' </summary>
    Public Sub Terminate()
        Log(LogType.WriteToFile, "")
        If LogForm IsNot Nothing AndAlso Not LogForm.IsDisposed Then LogForm.Close()
        LogFormVisible = False
    End Sub

    Private Sub RefreshForm()
        Dim Lines As List(Of String)
        SyncLock mLines
            Lines = New List(Of String)(mLines)
        End SyncLock
        LogForm.UpdateContents(Lines, mErrorsOnly)
    End Sub

    ''' <summary>
    ''' Appends the lines logged since the last write; the marker line becomes the system
    ''' information block.
    ''' </summary>
    Private Sub WriteToFile()
        If String.IsNullOrEmpty(mLogFileName) Then Exit Sub
        SyncLock mLines
            Using Writer As New StreamWriter(mLogFileName, True)
                For i As Integer = mLinesWritten To mLines.Count - 1
                    If mLines(i) = mMarker Then
                        Writer.WriteLine(mMarker)
                        Writer.WriteLine("Phoranso " & Application.ProductVersion & ", log started " & Now.ToString("yyyy-MM-dd HH:mm:ss"))
                        Writer.WriteLine("OS: " & Environment.OSVersion.ToString & If(Environment.Is64BitProcess, ", 64-bit", ", 32-bit") & ", " & Environment.ProcessorCount.ToString & " processors")
                        Writer.WriteLine(mMarker)
                    Else
                        Writer.WriteLine(mLines(i))
                    End If
                Next
            End Using
            mLinesWritten = mLines.Count
        End SyncLock
    End Sub

End Class
