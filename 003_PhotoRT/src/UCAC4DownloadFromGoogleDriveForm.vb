Public Class UCAC4DownloadFromGoogleDriveForm
    ''' <summary>
    ''' This is the link target; the clipboard fallback copies the link, so changing it here updates both.
    ''' </summary>
    Private ReadOnly LinkLabel_URL As String = PhotoRT.PM.MainLevel.GoogleDriveServer & "/drive/folders/EXAMPLE_FOLDER_ID?usp=sharing"

    Private Sub Form_Loading(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Set the parent of this form to the main form
        Me.MdiParent = PhotoRT
        PhotoRT.UpdateMainMenuItemsVisibility()
        ' Click handlers are attached once, at Load. Controls added later do not bring the form to
        ' front.
        HandleClickRecursive(Me)
    End Sub
    Protected Sub HandleClickRecursive(ByVal Container As Control)
        AddHandler Container.Click, AddressOf Control_Click
        For Each c As Control In Container.Controls
            AddHandler c.Click, AddressOf Control_Click
            HandleClickRecursive(c)
        Next
    End Sub
    Private Sub Control_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' handle click events on all controls
        Me.BringToFront()
    End Sub

    ''' <summary>
    ''' This handles FormClosing, so it runs on every close path, including Close_Btn and the title
    ''' bar. Any exception is caught so that closing still proceeds.
    ''' </summary>
    Private Sub Close_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.FormClosing
        ' Closes the form

        ' Reset memory use
        Try
            PhotoRT.PM.WriteMemoryToFile(False)
            ' force garbage collection cleanup for this child window
            Base.CollectMemory()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Form_MouseClick(ByVal sender As System.Object, ByVal e As Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        PhotoRT.ExtendedBringToFront(Me)
    End Sub
    Private Sub Form_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        PhotoRT.ExtendedBringToFront(Me)
    End Sub
    Private Sub Form_ResizeBeginChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.ResizeBegin
        PhotoRT.ExtendedBringToFront(Me)
    End Sub
#Disable Warning IDE1006 ' Naming Styles
    Public Sub Initialize()
#Enable Warning IDE1006 ' Naming Styles

        ' Show raises Load, which assigns MdiParent. Placement relative to the main form therefore
        ' happens only after the parent is set.
        ' The parent is set before Show as well: under Mono a window made a child only in its Load
        ' keeps a paint pending that reaches it once it is closed.
        Me.MdiParent = PhotoRT
        MyBase.Show()
        Call LoadRichTextBoxContents()

        ' Add single hyperlink covering the whole label text
        LinkLabel1.Links.Clear()
        ' The link covers the label text from position 0 to its full length. Its LinkData carries
        ' the URL that LinkLabel1_LinkClicked reads back.
        LinkLabel1.Links.Add(0, LinkLabel1.Text.Length, LinkLabel_URL)

        Base.ParentChildWindowPlacement(PhotoRT, Me, Base.eWindowPlacementMethod.cTopLeftPlacement)
    End Sub

#Disable Warning IDE1006 ' Naming Styles
    Private Sub LoadRichTextBoxContents()
#Enable Warning IDE1006 ' Naming Styles

        ' Clearing first keeps repeated calls from appending a second copy of the instructions.
        rtbInstructions.Clear()

        ' bold the first folder name and then un-bold the subsequent comment
        AppendText("1. In your ", False)
        AppendText("Documents → Phoranso ", True)
        AppendText("folder, create a folder named ", False)
        AppendText("UCAC4", True)
        AppendText("." & Environment.NewLine, False)
        AppendText(Environment.NewLine, False)

        AppendText("2. Click the link below and download all contents into that ", False)
        AppendText("UCAC4 ", True)
        AppendText(" folder." & Environment.NewLine, False)
        AppendText(Environment.NewLine, False)

        AppendText("This will download approx. 12.5 GB of data." & Environment.NewLine, False)
        AppendText("Depending on your Internet bandwidth this may take 15 to 60 minutes to complete" & Environment.NewLine, False)

    End Sub
#Disable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' Putting the caret at the end with a zero-length selection makes SelectionFont apply only to
    ''' the text appended next. Each call sets the font again, so a regular segment after a bold one
    ''' is not left bold.
    ''' </summary>
    Private Sub AppendText(ByVal text As String, ByVal bold As Boolean)
#Enable Warning IDE1006 ' Naming Styles
        'Move the caret to the end of the text.
        rtbInstructions.SelectionStart = rtbInstructions.TextLength
        rtbInstructions.SelectionLength = 0

        'Set the current font to bold or regular based on the parameter.
        If bold Then
            rtbInstructions.SelectionFont = New Drawing.Font(rtbInstructions.Font, Drawing.FontStyle.Bold)
        Else
            rtbInstructions.SelectionFont = rtbInstructions.Font
        End If

        'Add the specified text to the RichTextBox.
        rtbInstructions.AppendText(text)
    End Sub
    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Try
            ' Shell execution hands the URL to the default browser, because a URL is not an
            ' executable file.
            Dim targetUrl As String = e.Link.LinkData.ToString()
            Dim psi As New ProcessStartInfo(targetUrl) With {
                    .UseShellExecute = True
                }
            Process.Start(psi)
        Catch ex As Exception
            ' simple fallback: show the URL for manual copy
            MessageBox.Show("Could not open the browser. The link has been copied to the clipboard instead." & Environment.NewLine & ex.Message,
                            "Open link failed", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' The link's own URL is copied: the tutorial's window points the link at its folder.
            Clipboard.SetText(e.Link.LinkData.ToString())
        End Try
    End Sub

    Private Sub Close_Btn_Click(sender As Object, e As EventArgs) Handles Close_Btn.Click
        ' Close raises FormClosing, which runs the cleanup in Close_Click.
        Me.Close()
    End Sub
End Class
