''' <summary>
''' The UCAC4 Google Drive window, pointed at the tutorial files and the Tutorials folder.
''' </summary>
Public Class TutorialDownloadFromGoogleDriveForm
    Inherits UCAC4DownloadFromGoogleDriveForm

    Private ReadOnly LinkLabel_URL As String = PhotoRT.PM.MainLevel.GoogleDriveServer & "/drive/folders/EXAMPLE_TUTORIAL_FOLDER_ID?usp=sharing"

    Public Shadows Sub Initialize()
        MyBase.Initialize()
        Text = "Download Tutorial from Google Drive"
        rtbInstructions.Text = "1. Click the link below and download all contents into the Documents → Phoranso → Tutorials folder." & Environment.NewLine
        ' The base form's LinkClicked opens the URL held by the link.
        LinkLabel1.Links(0).LinkData = LinkLabel_URL
    End Sub
End Class
