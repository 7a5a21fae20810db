' Logs exceptions that no other code catches and, where it can, recovers from them. Init must run
' first: it replaces the locally created Logger with the shared PhotoRT.Logger and then registers
' two handlers, one for Windows Forms UI-thread exceptions and one for AppDomain unhandled
' exceptions. Both handlers log the message as an error and then write the log to file.
Imports System.Linq
Imports System.Threading

Public Class CatchUnhandledExceptions
    Dim Logger As New Logger

    Public Sub Init()
        ' Errors go to the main window's log, the PhoransoGlobalLog file that the message names.
        Logger = PhotoRT.Logger
        AddHandlersToCatchAllUnhandledExceptions()
    End Sub

    Private Sub AddHandlersToCatchAllUnhandledExceptions()
        Dim domain As AppDomain = AppDomain.CurrentDomain
        AddHandler Application.ThreadException, AddressOf SchedulerThreadExHandler
        AddHandler domain.UnhandledException, AddressOf CurrentDomain_UnhandledException

    End Sub

    Private Sub SchedulerThreadExHandler(ByVal sender As Object, ByVal args As ThreadExceptionEventArgs)
        Dim errorMessage As String = "Catching unexpected error in Phoranso..." & Chr(13) & Chr(10) & args.Exception.Message & Chr(13) & Chr(10) & args.Exception.StackTrace
        Logger.Log(Logger.LogType.ErrorM, "Fatal error: " + errorMessage, Nothing)
        Logger.Log(Logger.LogType.WriteToFile, "", Nothing)

        '' If any active analysis: restart automatically, without asking the user, everytime an error is generated.
        If errorMessage.Contains("PhotometryForm") Then
            For Each pfm As PhotometryForm In My.Forms.PhotoRT.ListOfPhotometryForms
                ' Only forms whose background worker is idle get their Photometry button clicked;
                ' a busy worker is left running rather than restarted.
                If pfm.mPhotometryBGW.IsBusy Then
                Else
                    pfm.Photometry_Btn.PerformClick()
                End If
            Next
        Else
            ' Because this handler consumes the UI-thread exception, the application keeps running
            ' after the message box closes.
            MsgBox("Phoranso recovered from a fatal error. Please send the PhoransoGlobalLog file " & "from your <Documents>\Phoranso folder to support@photometry.example for further analysis. We apologize for the inconvenience. ", vbCritical, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion())
        End If
    End Sub

    Private Sub CurrentDomain_UnhandledException(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
        Dim ex As Exception = e.ExceptionObject
        Logger.Log(Logger.LogType.ErrorM, "Fatal error: " + ex.Message, Nothing)
        Logger.Log(Logger.LogType.WriteToFile, "", Nothing)

        '' Show the main form again on the thread that owns it
        Dim mainForm As PhotoRT = Application.OpenForms.OfType(Of PhotoRT)().FirstOrDefault()
        ' BeginInvoke needs a created window handle, so the form is shown only when one exists; it
        ' is marshaled to the thread that owns the form.
        If mainForm IsNot Nothing AndAlso mainForm.IsHandleCreated Then
            mainForm.BeginInvoke(New MethodInvoker(AddressOf mainForm.Show))
        End If
    End Sub
End Class
