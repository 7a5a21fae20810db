Public Class SimplePngViewer
    Sub New(ThePngFile As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        MdiParent = PhotoRT
        Text = ThePngFile

        Using LoadBitmap As Image = Image.FromFile(ThePngFile)
            ' Copying into a new Bitmap lets disposal release the file.
            SIV.Picture = New Bitmap(LoadBitmap)
        End Using

        Show()

    End Sub
End Class
