''' <summary>
''' Modal input box: a prompt, a text box, OK and Cancel. InputText holds the typed text after
''' ShowDialog returns.
''' </summary>
Public Class CustomInputBox
    Inherits Form

    Private Input_TB As New TextBox

    Public ReadOnly Property InputText As String
        Get
            Return Input_TB.Text
        End Get
    End Property

    Public Sub New(ByVal Prompt As String, ByVal Title As String)
        Dim Prompt_Lbl As New Label With {.Text = Prompt, .AutoSize = True, .Location = New Point(12, 12)}
        Dim OK_Btn As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(116, 68)}
        Dim Cancel_Btn As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(197, 68)}
        Input_TB.SetBounds(12, 36, 260, 20)
        Text = Title
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(284, 103)
        AcceptButton = OK_Btn
        CancelButton = Cancel_Btn
        Controls.AddRange({Prompt_Lbl, Input_TB, OK_Btn, Cancel_Btn})
    End Sub

End Class
