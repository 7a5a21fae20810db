' Fills a list box with the keys of PhotoRT.mIDCardsMemory.IDCardDict and copies the selected ID
' cards to a place the user picks. Initialize must be called before the form is shown, because it
' sets the export mode and fills the list. The Export button then sends control to either the
' folder export or the zip export. For each selected card, both exports copy its XML file and, if
' there is one, its PNG, from PhotoRT.IDCardsFolder or from its Inactives subfolder. The zip
' export stages these files in a temporary folder and then archives that folder. Closing the form
' writes PhotoRT.PM memory to file and calls CollectMemory.
Imports System.IO
Imports System.IO.Compression
Public Class IDCardExportForm

    'works with IDCardsMemory, to export user-selected ID Card records to either (1) the ID Card folder or (2) an external zip file

    Dim FormLoaded As Boolean = False
    ''' <summary>
    ''' Set only by Initialize and read only by Export_Btn_Click, so it picks the export routine
    ''' that runs.
    ''' </summary>
    Dim ExportModeIsZipFile As Boolean = False

    ''' <summary>
    ''' Makes the form an MDI child, refreshes the main menu items and hooks clicks on every control
    ''' before marking the form as loaded.
    ''' </summary>
    Private Sub Form_Loading(sender As Object, e As EventArgs) Handles MyBase.Load
        MdiParent = PhotoRT
        PhotoRT.UpdateMainMenuItemsVisibility()

        ' Child controls take their own clicks, so each one is hooked to bring the form to the
        ' front, as a click on the form itself would.
        HandleClickRecursive(Me)

        FormLoaded = True
    End Sub
    ''' <summary>
    ''' Walks the control tree depth first, adding Control_Click to the container and then to each
    ''' child before descending into that child.
    ''' </summary>
    Protected Sub HandleClickRecursive(Container As Control)
        AddHandler Container.Click, New System.EventHandler(AddressOf Me.Control_Click)
        For Each c As Control In Container.Controls
            AddHandler c.Click, New System.EventHandler(AddressOf Me.Control_Click)
            HandleClickRecursive(c)
        Next
    End Sub
    Private Sub Control_Click(sender As Object, e As EventArgs)
        BringToFront()
    End Sub
    ''' <summary>
    ''' Runs on FormClosing, so PhotoRT.PM memory is written to file however the form is closed. Any
    ''' exception is caught so the close still goes ahead.
    ''' </summary>
    Private Sub Close_Click(sender As Object, e As EventArgs) Handles Me.FormClosing
        Try
            PhotoRT.PM.WriteMemoryToFile(False)
            CollectMemory()
        Catch ex As Exception

        End Try
    End Sub
    Private Sub Form_MouseClick(sender As Object, e As MouseEventArgs) Handles MyBase.MouseClick
        ' A click, an activation or the start of a resize all route through
        ' PhotoRT.ExtendedBringToFront.
        PhotoRT.ExtendedBringToFront(Me)
    End Sub
    Private Sub Form_Activate(sender As Object, e As EventArgs) Handles MyBase.Activated
        PhotoRT.ExtendedBringToFront(Me)
    End Sub
    Private Sub Form_ResizeBeginChanged(sender As Object, e As EventArgs) Handles MyBase.ResizeBegin
        PhotoRT.ExtendedBringToFront(Me)
    End Sub
    ''' <summary>
    ''' Items are appended, not replaced, so calling this twice on the same form lists each card
    ''' twice.
    ''' </summary>
    Public Sub Initialize(ToZipFile As Boolean)
        'fill the form with the contents of PhotoRT.mIDCardsMemory

        MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
        ExportModeIsZipFile = ToZipFile
        If ExportModeIsZipFile Then
            Me.Text = "Select ID Cards to export to a zip file"
        Else
            Me.Text = "Select ID Cards to export to a folder"
        End If

        For Each Entry In PhotoRT.mIDCardsMemory.IDCardDict
            ' The key's string form is what the export routines later turn into a file name.
            ListBox1.Items.Add(Entry.Key.ToString)
        Next
    End Sub
    Private Sub Export_Btn_Click(sender As Object, e As EventArgs) Handles Export_Btn.Click
        If ExportModeIsZipFile Then
            ExportToZipFile()
        Else
            ExportToFolder()
        End If
    End Sub
    Private Sub ExportToFolder()
        'ask user for an export folder
        'the user selects packets on the form of the IDCardImpExpForm to export
        'this sub copies the selected packets to the export folder

        Try
            ' When IsSomething rejects the selector's result, no files are copied and the form
            ' just closes.
            Dim Folder As String = MyFolderSelector("Choose the export folder for the ID Cards")
            If IsSomething(Folder) Then
                Dim NbrExportedIDCards As Integer = 0
                WaitCursor(True)
                For Each item In ListBox1.SelectedItems
                    ' One base name serves for both files. For example, if it returns "Card1", the
                    ' routine copies IDCardsFolder\Card1.xml and, if present,
                    ' IDCardsFolder\Card1.png.
                    Dim XML_FileNameNoIMG As String = ConvertToValidFileName(item.ToString, False)
                    Dim fileName As String = PhotoRT.IDCardsFolder & "\" & XML_FileNameNoIMG & ".xml"
                    ' Whether the XML file is in the main folder decides if the card is treated as
                    ' active; the PNG is optional either way.
                    If My.Computer.FileSystem.FileExists(fileName) Then
                        Dim NewFilepath As String = Folder & "\" & XML_FileNameNoIMG & ".xml"
                        Try
                            ' Overwrite is True, so exporting into a folder that already holds
                            ' these cards replaces their files.
                            System.IO.File.Copy(fileName, NewFilepath, True)
                            fileName = PhotoRT.IDCardsFolder & "\" & XML_FileNameNoIMG & ".png"
                            If My.Computer.FileSystem.FileExists(fileName) Then
                                NewFilepath = Folder & "\" & XML_FileNameNoIMG & ".png"
                                System.IO.File.Copy(fileName, NewFilepath, True)
                            End If
                            ' The count rises only after the copies succeed. A card whose copy
                            ' throws is dropped by the empty Catch, and the loop goes on with the
                            ' next card.
                            NbrExportedIDCards += 1
                            NbrExportedIDCards_Lbl.Text = "ID Cards exported: " & NbrExportedIDCards.ToString
                            ' Refresh repaints the label now, because the loop keeps the UI thread
                            ' busy until it ends.
                            NbrExportedIDCards_Lbl.Refresh()
                        Catch ex As Exception

                        End Try
                    Else
                        'ID Card must be marked inactive
                        fileName = PhotoRT.IDCardsFolder & "\Inactives\" & XML_FileNameNoIMG & ".xml"
                        ' Inactive cards go into an Inactives subfolder of the destination, so the
                        ' exported layout matches the source folder.
                        CreateSubfolderWithPermissionsOfParentFolder(Folder & "\Inactives")
                        Dim NewFilepath As String = Folder & "\Inactives\" & XML_FileNameNoIMG & ".xml"
                        Try
                            System.IO.File.Copy(fileName, NewFilepath, True)
                            fileName = PhotoRT.IDCardsFolder & "\Inactives\" & XML_FileNameNoIMG & ".png"
                            If My.Computer.FileSystem.FileExists(fileName) Then
                                NewFilepath = Folder & "\Inactives\" & XML_FileNameNoIMG & ".png"
                                System.IO.File.Copy(fileName, NewFilepath, True)
                            End If
                            NbrExportedIDCards += 1
                            NbrExportedIDCards_Lbl.Text = "ID Cards exported: " & NbrExportedIDCards.ToString
                            NbrExportedIDCards_Lbl.Refresh()
                        Catch ex As Exception

                        End Try
                    End If
                Next
                WaitCursor(False)
                ' A count of zero covers both an empty selection and every copy failing.
                If NbrExportedIDCards = 0 Then
                    MsgBox("No ID Cards exported", MsgBoxStyle.Exclamation, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                Else
                    MsgBox(NbrExportedIDCards.ToString & " ID Cards successfully exported", MsgBoxStyle.OkOnly, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                End If

            End If
            ' Reached after a finished export and also after the selector was cancelled; the outer
            ' Catch restores the cursor before closing.
            Me.Close()
        Catch ex As Exception
            WaitCursor(False)
            Me.Close()
        End Try
    End Sub
    Private Sub ExportToZipFile()
        'ask user for an export folder
        'the user selects packets on the form of the IDCardImpExpForm to export
        'this sub copies the selected packets to a temp folder
        'when completed, this routine zips up the files in that temp folder to an export zip file.

        Dim TempFolder As String = Nothing
        Try
            Dim ExportZippedIDCards As String = MyFolderSelector("Choose the folder to store the exported ID Cards zip file")
            If IsSomething(ExportZippedIDCards) Then
                ' A new GUID names the temp folder, so it starts empty and the archive holds
                ' exactly the cards copied in this run.
                TempFolder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString)
                CreateSubfolderWithPermissionsOfParentFolder(TempFolder)

                Dim NbrExportedIDCards As Integer = 0
                WaitCursor(True)
                For Each item In ListBox1.SelectedItems
                    Dim XML_FileNameNoIMG As String = ConvertToValidFileName(item.ToString, False)
                    Dim fileName As String = PhotoRT.IDCardsFolder & "\" & XML_FileNameNoIMG & ".xml"
                    If My.Computer.FileSystem.FileExists(fileName) Then
                        Dim NewFilepath As String = TempFolder & "\" & XML_FileNameNoIMG & ".xml"
                        Try
                            System.IO.File.Copy(fileName, NewFilepath, True)
                            fileName = PhotoRT.IDCardsFolder & "\" & XML_FileNameNoIMG & ".png"
                            If My.Computer.FileSystem.FileExists(fileName) Then
                                NewFilepath = TempFolder & "\" & XML_FileNameNoIMG & ".png"
                                System.IO.File.Copy(fileName, NewFilepath, True)
                            End If
                            NbrExportedIDCards += 1
                            NbrExportedIDCards_Lbl.Text = "ID Cards exported: " & NbrExportedIDCards.ToString
                            NbrExportedIDCards_Lbl.Refresh()
                        Catch ex As Exception

                        End Try
                    Else
                        'ID Card must be marked inactive
                        fileName = PhotoRT.IDCardsFolder & "\Inactives\" & XML_FileNameNoIMG & ".xml"
                        ' Created inside the temp folder, so the archive keeps inactive cards
                        ' under an Inactives entry path.
                        CreateSubfolderWithPermissionsOfParentFolder(TempFolder & "\Inactives")
                        Dim NewFilepath As String = TempFolder & "\Inactives\" & XML_FileNameNoIMG & ".xml"
                        Try
                            System.IO.File.Copy(fileName, NewFilepath, True)
                            fileName = PhotoRT.IDCardsFolder & "\Inactives\" & XML_FileNameNoIMG & ".png"
                            If My.Computer.FileSystem.FileExists(fileName) Then
                                NewFilepath = TempFolder & "\Inactives\" & XML_FileNameNoIMG & ".png"
                                System.IO.File.Copy(fileName, NewFilepath, True)
                            End If
                            NbrExportedIDCards += 1
                            NbrExportedIDCards_Lbl.Text = "ID Cards exported: " & NbrExportedIDCards.ToString
                            NbrExportedIDCards_Lbl.Refresh()
                        Catch ex As Exception

                        End Try
                    End If
                Next
                ' The archive name is fixed, so each export into the same folder replaces the
                ' previous archive.
                Dim ZipFileName As String = "PhoransoIDCards.zip"
                Dim ExportZipFilepath As String = Path.Combine(ExportZippedIDCards, ZipFileName)
                ' The old archive is deleted only when there is something new to write, because
                ' ZipFile.CreateFromDirectory throws if the target file already exists.
                If NbrExportedIDCards > 0 Then
                    If System.IO.File.Exists(ExportZipFilepath) Then
                        System.IO.File.Delete(ExportZipFilepath)
                    End If
                End If

                ' Large exports can take a while to compress. For 150 cards the label reads "ID
                ' Cards exported: 150. Creating zip file...".
                If NbrExportedIDCards > 100 Then
                    NbrExportedIDCards_Lbl.Text &= ". Creating zip file..."
                    NbrExportedIDCards_Lbl.Refresh()
                End If

                ' Skipped when nothing was copied, so no archive with no entries is made.
                If NbrExportedIDCards > 0 Then
                    ' The archive holds the temp folder's contents under relative paths, such as
                    ' Card1.xml and Inactives\Card1.xml, not the folder itself.
                    ZipFile.CreateFromDirectory(TempFolder, ExportZipFilepath)
                End If
                ' Deleted recursively, whether or not an archive was made.
                System.IO.Directory.Delete(TempFolder, True)
                ' Resets the label, removing any "Creating zip file..." suffix added above.
                NbrExportedIDCards_Lbl.Text = "ID Cards exported: " & NbrExportedIDCards.ToString
                NbrExportedIDCards_Lbl.Refresh()
                WaitCursor(False)
                If NbrExportedIDCards = 0 Then
                    MsgBox("No ID Cards exported", MsgBoxStyle.Exclamation, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                Else
                    MsgBox(NbrExportedIDCards.ToString & " ID Cards successfully exported to zip file " & ZipFileName, MsgBoxStyle.OkOnly, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                End If
            End If
            Me.Close()
        Catch ex As Exception
            ' TempFolder is still Nothing here if the failure came before it was assigned. The
            ' user sees the exception message instead of a silent close.
            WaitCursor(False)
            SafeDeleteDir(TempFolder)
            MsgBox("Export to zip file failed: " & ex.Message, MsgBoxStyle.Exclamation, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
            Me.Close()
        End Try
    End Sub
    Private Sub SelectAll_Btn_Click(sender As Object, e As EventArgs) Handles SelectAll_Btn.Click
        ' Selects each index in turn, so Export then acts on every listed card.
        For Indx As Integer = 0 To ListBox1.Items.Count - 1
            ListBox1.SetSelected(Indx, True)
        Next
    End Sub
    Private Sub SelectNone_Btn_Click(sender As Object, e As EventArgs) Handles SelectNone_Btn.Click
        ' Clears the selection item by item, leaving nothing for Export to copy until the user
        ' selects again.
        For Indx As Integer = 0 To ListBox1.Items.Count - 1
            ListBox1.SetSelected(Indx, False)
        Next
    End Sub
End Class
