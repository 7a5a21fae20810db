''' <summary>
''' Holds one abort flag that the Abort button sets to True; nothing here resets it, so callers must
''' poll AbortRequested.
''' </summary>
Public Class AUIDprogressForm

    Public Property AbortRequested As Boolean = False
    
    Sub New()
        InitializeComponent()
    End Sub

    Private Sub Abort_Btn_Click(sender As Object, e As EventArgs) Handles Abort_Btn.Click
        Me.AbortRequested = True
    End Sub

End Class
