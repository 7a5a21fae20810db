''' <summary>
''' Shows a splash or About form as an MDI child of PhotoRT. On load it scales a bitmap resource to
''' the form's size to use as the background, then fills the labels with the version string, the
''' Windows user and domain names, and the registration text from PhotoRT.mySiLP. In about mode it
''' shows a close button and hides the loader bar. Otherwise it sizes a progress bar to the number
''' of entries in PhotoRT.mIDCardsMemory. The shared PhotoRT.mSplashScreenIsVisible flag is set once
''' loading finishes and cleared by mClose.
''' </summary>
Public Class SplashScreen
    ''' <summary>
    ''' Read only in the Load handler, so it must be set before the form is shown.
    ''' </summary>
    Public AboutMode As Boolean = False
    ''' <summary>
    ''' Copied to the progress bar's Step during load, so later changes have no effect on an open
    ''' form.
    ''' </summary>
    Public mStepSize As Integer = 5

    ''' <summary>
    ''' Owned by this form and released in mClose.
    ''' </summary>
    Private newImage As Bitmap
    Private DisplayDuration As Integer = 5

    Private Readonly STR100 As String = "Registration Key Validity: "
    Private Readonly STR101 As String = "User: "
    Private Readonly STR102 As String = "PC: "
    Private Readonly STR103 As String = "About Phoranso"

    ''' <summary>
    ''' Any exception here is swallowed, which leaves the form half set up and the visibility flag
    ''' unset.
    ''' </summary>
    Private Sub Form_Loading(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Try
            Me.MdiParent = PhotoRT
            Close_Btn.Visible = AboutMode

            ' Drawing the resource once into a bitmap of the form's outer size, with high-quality
            ' filtering, gives a background that is already scaled.
            newImage = New Bitmap(Width, Height)

            Dim gr_Dest As Graphics = Graphics.FromImage(newImage)

            gr_Dest.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            gr_Dest.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            gr_Dest.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
            gr_Dest.DrawImage(My.Resources.SplashScreen, New Rectangle(0, 0, Width, Height))
            ' Only the Graphics is disposed here; the bitmap stays alive as the BackgroundImage
            ' until mClose.
            gr_Dest.Dispose()

            BackgroundImage = newImage

            Version_Lbl.BackColor = Color.Transparent
            Copyright_Lbl.BackColor = Color.Transparent
            User_Lbl.BackColor = Color.Transparent
            Organization_Lbl.BackColor = Color.Transparent

            Copyright_Lbl.ForeColor = Color.FromArgb(CInt(&H4D), CInt(&H4D), CInt(&H4D))
            User_Lbl.ForeColor = Color.FromArgb(CInt(&H4D), CInt(&H4D), CInt(&H4D))
            Organization_Lbl.ForeColor = Color.FromArgb(CInt(&H4D), CInt(&H4D), CInt(&H4D))
            Registration_Lbl.ForeColor = Color.FromArgb(CInt(&H4D), CInt(&H4D), CInt(&H4D))
            Version_Lbl.ForeColor = Color.FromArgb(CInt(&H4D), CInt(&H4D), CInt(&H4D))
            Version_Lbl.Text = ConvertPhoransoProductVersionToAutoUpdaterVersion()
            Copyright_Lbl.Text = "Copyright © 2022-2026, Northfield Skywatch"
            User_Lbl.Text = STR101 + System.Environment.UserName
            Organization_Lbl.Text = STR102 + System.Environment.UserDomainName
            Registration_Lbl.Text = STR100 + PhotoRT.mySiLP.Graphics_Text
            ' Repaints this label now instead of waiting for the message loop.
            Registration_Lbl.Refresh()

            If AboutMode Then
                Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
                Me.Text = STR103
                IDCardsLoader_PB.Visible = False
                IDCardsLoader_Lbl.Visible = False
            Else
                ' With zero entries the loader bar and label keep their designer visibility.
                Dim mIDCardsTotal As Int64 = PhotoRT.mIDCardsMemory.Count
                If mIDCardsTotal > 0 Then
                    ' Setting Minimum to 1 also forces the bar's Value up to at least 1.
                    IDCardsLoader_PB.Minimum = 1
                    IDCardsLoader_PB.Maximum = PhotoRT.mIDCardsMemory.Count
                    IDCardsLoader_PB.Visible = True
                    IDCardsLoader_Lbl.Visible = True
                    IDCardsLoader_PB.Step = mStepSize
                    IDCardsLoader_PB.Size = New Size(100, SY(8))
                    IDCardsLoader_PB.ForeColor = Color.LimeGreen
                End If
            End If
            MyBase.Show()

            ' Reached only if every step above succeeded.
            PhotoRT.mSplashScreenIsVisible = True
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Disposes the bitmap first and then the form, and clears the shared flag only after both are
    ''' released.
    ''' </summary>
    Public Sub mClose()
        newImage.Dispose()

        MyBase.Dispose()

        PhotoRT.mSplashScreenIsVisible = False
        CollectMemory()
    End Sub

    ''' <summary>
    ''' The button is visible only in about mode.
    ''' </summary>
    Private Sub Close_Btn_Click(sender As System.Object, e As System.EventArgs) Handles Close_Btn.Click
        mClose()
    End Sub

End Class
