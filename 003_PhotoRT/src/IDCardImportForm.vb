Option Compare Text

''' <summary>
''' This form imports ID Card XML files, and their PNG images, from a folder or a zip file into
''' mIDCardsMemory and the IDCards folder. Duplicates are skipped, overwritten or asked about,
''' depending on the selected option.
''' </summary>
Public Class IDCardImportForm

    ''' <summary>
    ''' This is True only while Initialize fills the controls from memory.
    ''' </summary>
    Private FormLoading As Boolean = False              ' For the form

    Private ImportAborted As Boolean = False            ' Global 
    ''' <summary>
    ''' This mirrors ImportFolder_TB. It holds a folder path or a zip file path, depending on
    ''' ZipFileMode.
    ''' </summary>
    Private ImportFolder As String                      ' Global 

    Private ZipFileMode As Boolean = False              ' Global of the form 

    ' ================================================================================================
    ' ================================================================================================
    ' Form setup and closing
    ' ================================================================================================
    ' ================================================================================================

    ' This handles Form loading functions
    ' -----------------------------------
    Private Sub Form_Loading(sender As Object, e As EventArgs) Handles Me.Load

        Try

            ' The form starts at the bottom-right corner of the primary screen, outside its
            ' visible area. Initialize shows it and then centres it over PhotoRT, so the default
            ' position never shows.
            Me.StartPosition = FormStartPosition.Manual
            Dim oPoint As New Point(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width, System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height)
            Me.Location = oPoint
            Me.MdiParent = PhotoRT

            ' Every control is wired, so a click anywhere on the form brings it to the front.
            HandleClickRecursive(Me)


        Catch ex As Exception
        End Try
    End Sub

    Protected Sub HandleClickRecursive(ByVal Container As Control)
        AddHandler Container.Click, AddressOf Me.Control_Click
        For Each c As Control In Container.Controls
            AddHandler c.Click, AddressOf Me.Control_Click
            HandleClickRecursive(c)                         ' Recursive call
        Next
    End Sub

    Private Sub Control_Click(sender As Object, e As EventArgs)
        Me.BringToFront()                                   ' Make current form the top Z-order form
    End Sub

    ' This handles form closing functions
    ' -----------------------------------
    Private Sub Form_Close(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

        Try

            Base.WaitCursor(False)

            ' Write new memory to file
            PhotoRT.PM.WriteMemoryToFile(False)

            PhotoRT.mIDCardsImportFormVisible = False

            ImportAborted = True

            ' Collect memory
            Base.CollectMemory()
        Catch ex As Exception
        End Try

    End Sub

    ' This handles Form brought to front
    ' ----------------------------------
    Private Sub Form_Activate(sender As Object, e As EventArgs) Handles Me.Activated
        PhotoRT.ExtendedBringToFront(Me)
    End Sub


    ' Form load
    ' ---------
    ' Default mZipFileMode: loads or imports ID Cards from a folder
    ' When zipfilemode is set, loads or imports ID Cards from a zip file
    Public Function Initialize(Optional mZipFileMode As Boolean = False) As Boolean

        Try

            ' Reset so the form can be initialized again after an earlier aborted import.
            ImportAborted = False
            PhotoRT.mIDCardsImportFormVisible = True

            ' Read memory from file
            PhotoRT.PM.ReadMemoryFromFile()

            ' While FormLoading is set, the CheckedChanged and TextChanged handlers return at
            ' once, so filling the controls from memory does not write back to memory or to file.
            FormLoading = True

            ' ##############################
            ' ### ID CARD IMPORT OPTIONS ###
            ' ##############################

            If PhotoRT.PM.IDCardsImportForm.IDCskipCard Then
                ' Skip takes precedence over overwrite. If neither flag is set, Ask is used, so
                ' IDCask itself is not read here.
                Skip_RB.Checked = True
            ElseIf PhotoRT.PM.IDCardsImportForm.IDCoverWriteCard Then
                Overwrite_RB.Checked = True
            Else
                Ask_RB.Checked = True
            End If

            ' ImportFolder holds either the folder path or the zip file path, and this mode
            ' decides which one.
            ZipFileMode = mZipFileMode
            If ZipFileMode Then
                ImportFolder_TB.Text = PhotoRT.PM.IDCardsImportForm.IDCardsZipFilePath

                ImportFolder = ImportFolder_TB.Text
                ImportFolder_Lbl.Text = "Zip file:"
                Me.Text = "Import ID Cards from Zip file"

            Else
                ImportFolder_TB.Text = PhotoRT.PM.IDCardsImportForm.IDCardsImportFolder

                ImportFolder = ImportFolder_TB.Text
                Me.Text = "Import ID Cards from folder"
            End If


            ' Show raises Load the first time. Load places the form and wires the click handlers
            ' before the placement call.
            Me.MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
            Me.Show()
            Base.ParentChildWindowPlacement(PhotoRT, Me, Base.eWindowPlacementMethod.cCenteredPlacement)
            Application.DoEvents()

            ' This is cleared only after DoEvents, so events raised while the form is shown are
            ' still ignored.
            FormLoading = False
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ' ================================================================================================
    ' ================================================================================================
    ' Import functions
    ' ================================================================================================
    ' ================================================================================================

    ' General procedure
    ' -----------------
    Private Sub Import_Btn_Click(sender As Object, e As EventArgs) Handles Import_Btn.Click

        If ZipFileMode Then
            ImportFromZipFile_Btn_Click()
        Else
            ImportFromFolder_Btn_Click()
        End If

    End Sub

    ' Import procedure when selecting a folder
    ' ----------------------------------------
    Private Sub ImportFromFolder_Btn_Click()
        Dim SuccessCounter As Integer

        Try

            If Not Base.IsSomething(ImportFolder) OrElse ImportFolder.Trim = "" Then
                MsgBox("First select folder with ID Cards and PNG images to be imported in Variable Star Database", vbExclamation + vbOKOnly, "Phoranso " + Base.ConvertPhoransoProductVersionToAutoUpdaterVersion)
                Exit Sub
            End If

            ' Now import ID cards from folder.
            SuccessCounter = ImportIDCardsFromFolder(ImportFolder)

            ' -1 means failure, 0 means nothing was imported, and any other value is the number of
            ' imported cards.
            If SuccessCounter = -1 Then
                MsgBox("Import of ID Cards failed", vbExclamation + vbOKOnly, "Phoranso " + Base.ConvertPhoransoProductVersionToAutoUpdaterVersion)
            Else
                If SuccessCounter = 0 Then
                    MsgBox("No new ID Cards added", vbOKOnly, "Phoranso " + Base.ConvertPhoransoProductVersionToAutoUpdaterVersion)
                Else
                    MsgBox("Successfully created " + SuccessCounter.ToString + " new ID Cards", vbOKOnly, "Phoranso " + Base.ConvertPhoransoProductVersionToAutoUpdaterVersion)
                End If
            End If

            ' The form closes after any result. Form_Close then writes the memory to file.
            Me.Close()

        Catch ex As Exception
        End Try
    End Sub

    ' Import procedure when selecting a zip file
    ' ------------------------------------------
    Private Sub ImportFromZipFile_Btn_Click()
        Dim SuccessCounter As Integer

        Try

            If Not Base.IsSomething(ImportFolder) OrElse ImportFolder.Trim = "" Then
                MsgBox("First select zip file with ID Cards to be imported in Variable Star Database", vbExclamation + vbOKOnly, "Phoranso " + Base.ConvertPhoransoProductVersionToAutoUpdaterVersion)
                Exit Sub
            End If

            ' Now import ID cards from zip file.
            SuccessCounter = ImportIDCardsFromZipFile(ImportFolder)

            If SuccessCounter = -1 Then
                MsgBox("Import of ID Cards failed", vbExclamation + vbOKOnly, "Phoranso " + Base.ConvertPhoransoProductVersionToAutoUpdaterVersion)
            Else
                If SuccessCounter = 0 Then
                    MsgBox("No new ID Cards added", vbOKOnly, "Phoranso " + Base.ConvertPhoransoProductVersionToAutoUpdaterVersion)
                Else
                    MsgBox("Successfully created " + SuccessCounter.ToString + " new ID Cards", vbOKOnly, "Phoranso " + Base.ConvertPhoransoProductVersionToAutoUpdaterVersion)
                End If
            End If

            Me.Close()

        Catch ex As Exception
        End Try
    End Sub

    ' ID Card import in a folder
    ' --------------------------
    ' Returns: 
    '           -1: error occured
    '           0: no ID Cards were imported
    '           positive number: number of ID Cards successfully imported
    ' --------------------------
    ' Imports the ID Cards in a folder
    ' Also succesfully imported ID Cards are moved to the IDCards folder
    Private Function ImportIDCardsFromFolder(aFolder As String) As Integer
        Dim SuccessCounter As Integer = 0
        Dim ProcessedCounter As Integer = 0
        Try
            ' The bar's range is the number of XML files. Only XML files step the bar and the
            ' processed counter.
            Dim count As Integer = System.IO.Directory.GetFiles(ImportFolder, "*.xml", IO.SearchOption.AllDirectories).Length
            InitProgressBar(count)

            For Each TheFile As String In System.IO.Directory.GetFiles(ImportFolder, "*.*", IO.SearchOption.AllDirectories)
                Base.WaitCursor(True)

                ' The filter is case-insensitive, so .xml and .XML are both imported. All other
                ' files, including the PNG images, are passed over here and copied along with
                ' their XML file.
                If Not System.IO.Path.GetExtension(TheFile).ToUpper = ".XML" Then Continue For

                ProcessedCounter += 1
                Dim result As Boolean = ImportOneXMLFile(TheFile, SuccessCounter, ProcessedCounter)
                UpdateProgressBar()
                ' The first failing file stops the run and reports -1. Cards imported before it
                ' stay in the database and in the IDCards folder.
                If Not result Then
                    SuccessCounter = -1
                    FinishProgressBar()
                    Exit For
                End If
                If ImportAborted Then Exit For
            Next

            Base.WaitCursor(False)
            FinishProgressBar()

            Return SuccessCounter

        Catch ex As Exception
            Base.WaitCursor(False)
            Return -1
        End Try
    End Function

    ' Imports one XML file
    ' Also succesfully imported ID Cards are moved to the IDCards folder
    Private Function ImportOneXMLFile(TheFile As String, ByRef SuccessCounter As Integer, ByRef ProcessedCounter As Integer) As Boolean
        Try

            ' Files whose last folder is "Inactives" are stored as inactive cards under
            ' IDCards\Inactives. All other files go to the IDCards folder itself.
            If Base.IsLastFolderEqualTo(TheFile, "Inactives") Then

                ' Import cards from inactives folder

                Dim ImportOK As Boolean = True
                Dim IDCardExists As Boolean = False
                ' The star name comes from the file name without its extension. For example,
                ' "...\Inactives\RR Lyr.xml" gives ConvertToCorrectedStarName("RR Lyr").
                Dim CorrectedStarName As String = Base.ConvertToCorrectedStarName(Base.RemoveFileExtension(Base.ExtractFileNameFromPath(TheFile)))
                ' If the existence check throws, the card is treated as new and imported without
                ' asking.
                Try
                    IDCardExists = PhotoRT.mIDCardsMemory.InactiveIDCardExists(CorrectedStarName)
                Catch
                End Try

                If IDCardExists Then
                    ' Skip leaves the existing card untouched and adds nothing.
                    If Skip_RB.Checked Then
                        ImportOK = False
                    ElseIf Ask_RB.Checked Then
                        Base.WaitCursor(False)
                        Dim Answer As MsgBoxResult = MsgBox("ID Card of " + CorrectedStarName + " already exists. Do you want to overwrite it?", vbYesNoCancel, "Phoranso " + Base.ConvertPhoransoProductVersionToAutoUpdaterVersion)
                        ' Answering No returns True at once, so the caller goes on with the next
                        ' file and this card is neither imported nor counted. The later vbNo
                        ' branch is never reached.
                        If Answer = vbNo Then
                            Return True
                        End If
                        ImportOK = True
                        Base.WaitCursor(True)
                        If Answer = vbYes Then
                            ImportOK = True
                        ElseIf Answer = vbNo Then
                            ImportOK = False
                        Else
                            ' Cancel skips this card and sets ImportAborted. The import loops in
                            ' this form then stop.
                            ImportAborted = True
                            ImportOK = False
                        End If

                    Else
                        ' Overwrite imports without asking.
                        ImportOK = True
                    End If
                Else
                    ImportOK = True
                End If

                If ImportOK Then
                    If Not PhotoRT.mIDCardsMemory.AddIDCardFromFolder(TheFile, ImportOK, Nothing) Then
                        MsgBox("Import of ID Card " + CorrectedStarName + " failed", vbOKOnly, "Phoranso " + Base.ConvertPhoransoProductVersionToAutoUpdaterVersion)
                    Else
                        ' If ID Card is inactive, set its state to false, so that it ends up in the Inactive folder
                        PhotoRT.mIDCardsMemory.UpdateIDCardState(CorrectedStarName, False)

                        Dim DestinationXMLfile As String
                        Dim DestinationPNGfile As String

                        ' Copy created XML file to the inactives folder
                        DestinationXMLfile = PhotoRT.IDCardsFolder + "\Inactives\" + Base.ExtractFileNameFromPath(TheFile)
                        ' With overwrite set to True, an existing destination file is replaced.
                        ' The source file stays where it is.
                        System.IO.File.Copy(TheFile, DestinationXMLfile, True)

                        ' Copy png file to the inactives folder if PNG file exists
                        Dim PNGFile As String = Base.ExtractPathFromFileName(TheFile) + "\" + Base.RemoveFileExtension(Base.ExtractFileNameFromPath(TheFile)) + ".png"
                        ' The image must sit next to the XML file with the same base name, for
                        ' example "RR Lyr.xml" and "RR Lyr.png". If there is no image, only the
                        ' XML file is copied.
                        DestinationPNGfile = PhotoRT.IDCardsFolder + "\Inactives\" + Base.RemoveFileExtension(Base.ExtractFileNameFromPath(TheFile)) + ".png"
                        If Base.FileExists(PNGFile) Then
                            System.IO.File.Copy(PNGFile, DestinationPNGfile, True)
                        End If

                        ' Only cards that were added and copied are counted. Skipped cards count
                        ' as processed only.
                        SuccessCounter += 1
                        IDCardsImported_Lbl.Text = "ID Cards imported: " + SuccessCounter.ToString
                        IDCardsImported_Lbl.Refresh()

                    End If
                End If
                ' Show ID card processed counter
                IDCardsProcessed_Lbl.Text = "ID Cards processed: " + ProcessedCounter.ToString
                IDCardsProcessed_Lbl.Refresh()
            Else

                ' Import cards from active folder

                Dim ImportOK As Boolean = True
                Dim IDCardExists As Boolean = False
                Dim CorrectedStarName As String = Base.ConvertToCorrectedStarName(Base.RemoveFileExtension(Base.ExtractFileNameFromPath(TheFile)))
                Try
                    IDCardExists = PhotoRT.mIDCardsMemory.IDCardExists(CorrectedStarName)
                Catch
                End Try

                If IDCardExists Then
                    If Skip_RB.Checked Then
                        ImportOK = False
                    ElseIf Ask_RB.Checked Then
                        Base.WaitCursor(False)
                        Dim Answer As MsgBoxResult = MsgBox("ID Card of " + CorrectedStarName + " already exists. Do you want to overwrite it?", vbYesNoCancel, "Phoranso " + Base.ConvertPhoransoProductVersionToAutoUpdaterVersion)
                        If Answer = vbNo Then
                            Return True
                        End If
                        ImportOK = True
                        Base.WaitCursor(True)
                        If Answer = vbYes Then
                            ImportOK = True
                        ElseIf Answer = vbNo Then
                            ImportOK = False
                        Else
                            ImportAborted = True
                            ImportOK = False
                        End If

                    Else
                        ImportOK = True
                    End If
                Else
                    ImportOK = True
                End If

                If ImportOK Then
                    If Not PhotoRT.mIDCardsMemory.AddIDCardFromFolder(TheFile, ImportOK, Nothing) Then
                        MsgBox("Import of ID Card " + CorrectedStarName + " failed", vbOKOnly, "Phoranso " + Base.ConvertPhoransoProductVersionToAutoUpdaterVersion)
                    Else
                        ' If ID Card is active, set its state to true, so that it ends up in the Active folder (this is the default)
                        PhotoRT.mIDCardsMemory.UpdateIDCardState(CorrectedStarName, True)

                        Dim DestinationXMLfile As String
                        Dim DestinationPNGfile As String

                        ' Copy created XML file to the active folder
                        DestinationXMLfile = PhotoRT.IDCardsFolder + "\" + Base.ExtractFileNameFromPath(TheFile)
                        System.IO.File.Copy(TheFile, DestinationXMLfile, True)

                        ' Copy png file to the active folder if PNG file exists
                        Dim PNGFile As String = Base.ExtractPathFromFileName(TheFile) + "\" + Base.RemoveFileExtension(Base.ExtractFileNameFromPath(TheFile)) + ".png"
                        DestinationPNGfile = PhotoRT.IDCardsFolder + "\" + Base.RemoveFileExtension(Base.ExtractFileNameFromPath(TheFile)) + ".png"
                        If Base.FileExists(PNGFile) Then
                            System.IO.File.Copy(PNGFile, DestinationPNGfile, True)
                        End If

                        SuccessCounter += 1
                        IDCardsImported_Lbl.Text = "ID Cards imported: " + SuccessCounter.ToString
                        IDCardsImported_Lbl.Refresh()

                    End If
                End If
                ' Show ID card processed counter
                IDCardsProcessed_Lbl.Text = "ID Cards processed: " + ProcessedCounter.ToString
                IDCardsProcessed_Lbl.Refresh()
            End If

            ' True lets the caller continue. Any exception, such as a failed file copy, returns
            ' False, and the caller then stops the whole run.
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ' Initializes progress bar
    ' ------------------------
    Public Sub InitProgressBar(MaxCount As Long)
        ' If in batchmode, do not show progress bar
        If PhotoRT.BatchMode Then Exit Sub

        ' The range starts at 1 and Value starts at 1. For example, with 5 files the bar is full
        ' after 4 steps, and PerformStep holds it at Maximum for the fifth.
        Import_PB.Minimum = 1
        Import_PB.Maximum = Math.Max(MaxCount, 1)
        Import_PB.Visible = True
        Import_PB.Step = 1
        Import_PB.ForeColor = Color.LimeGreen       ' For ProgressBarRendererExtender
        Import_PB.Value = 1
    End Sub

    ' Updates progress bar with 1 step
    ' --------------------------------
    Public Sub UpdateProgressBar()
        ' If in batchmode, do not show progress bar
        If PhotoRT.BatchMode Then Exit Sub

        ' Each call advances the bar by Step, which is 1.
        Import_PB.PerformStep()
        Import_PB.Refresh()
    End Sub

    ' Closes, hides the progress bar 
    ' -------------------------------
    Public Sub FinishProgressBar()
        Import_PB.Visible = False
    End Sub

    ' ID Card import in a zip file
    ' ----------------------------
    ' Returns: 
    '           -1: error occured
    '           0: no ID Cards were imported
    '           positive number: number of ID Cards successfully imported
    ' --------------------------
    ' First unzips the file in a temp folder
    ' Then imports the ID Cards in that temp folder
    ' Also succesfully imported ID Cards are moved to the IDCards folder
    Private Function ImportIDCardsFromZipFile(ZipFilePath As String) As Integer
        ' Zip mode shows no progress bar. Only the two counter labels show progress.
        Dim SuccessCounter As Integer = 0
        Dim ProcessedCounter As Integer = 0
        Try

            ' Change to waitcursor
            Base.WaitCursor(True)

            ' Unzip the Idcards found in the zipfile in a temp folder
            Dim TempFolder As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.Guid.NewGuid().ToString())
            ' A new GUID-named folder is empty. ExtractToDirectory throws if a file it extracts
            ' already exists, so repeated imports cannot collide.
            Base.CreateSubfolderWithPermissionsOfParentFolder(TempFolder)
            Try
                System.IO.Compression.ZipFile.ExtractToDirectory(ZipFilePath, TempFolder)

                ' The file list is taken once after extraction and is not re-read during the loop.
                Dim FileList = System.IO.Directory.GetFiles(TempFolder, "*.*", IO.SearchOption.AllDirectories).ToList
                For Each TheFile In FileList
                    ' Change to waitcursor
                    Base.WaitCursor(True)

                    ' The extracted paths keep the archive's folders, so an XML file under an
                    ' "Inactives" folder in the zip takes the inactive path in ImportOneXMLFile.
                    If Not System.IO.Path.GetExtension(TheFile).ToUpper = ".XML" Then Continue For

                    ProcessedCounter += 1
                    If Not ImportOneXMLFile(TheFile, SuccessCounter, ProcessedCounter) Then
                        SuccessCounter = -1
                        Exit For
                    End If
                    If ImportAborted Then Exit For

                Next

                ' Delete the Temp folder and all its contents
                System.IO.Directory.Delete(TempFolder, True)

                ' Change to default cursor
                Base.WaitCursor(False)

                ' The cards are already copied into the IDCards folder, so deleting the temp
                ' folder loses nothing.
                Return SuccessCounter

            Catch ex As Exception
                ' Delete the Temp folder and all its contents
                System.IO.Directory.Delete(TempFolder, True)

                ' Change to default cursor
                Base.WaitCursor(False)

                ' On failure, for example an invalid zip, the partly extracted temp folder is
                ' removed before -1 is returned.
                Return -1
            End Try

        Catch ex As Exception
            ' Change to default cursor
            Base.WaitCursor(False)
            ' This is reached when the temp folder itself could not be created, so there is
            ' nothing to delete.
            Return -1
        End Try
    End Function

    ' ================================================================================================
    ' ================================================================================================
    ' General control structure
    ' ================================================================================================
    ' ================================================================================================

    ' Import from selected folder/file
    ' --------------------------------
    Private Sub ImportFolder_Btn_Click(sender As Object, e As EventArgs) Handles ImportFolder_Btn.Click

        If ZipFileMode Then
            ImportFolder = Base.MyFileSelector(False, "Zip files (*.zip)|*.zip",
                                "Select zip file with ID Cards to be imported in Variable Star Database", False, "")
        Else
            ImportFolder = Base.MyFolderSelector("Select folder with ID Cards and PNG images to be imported in Variable Star Database")
        End If

        ' The box, and through TextChanged the saved path, change only when the selector returned
        ' something.
        If Base.IsSomething(ImportFolder) Then
            ImportFolder_TB.Text = ImportFolder
        Else
            ImportFolder = ImportFolder_TB.Text
        End If
    End Sub

    ' Import from selected folder/file
    ' --------------------------------
    Private Sub ImportFolder_TB_TextChanged(sender As Object, e As EventArgs) Handles ImportFolder_TB.TextChanged

        ' The box is read-only, so this fires when ImportFolder_Btn sets a path or when Initialize
        ' fills it. The Initialize case is ignored.
        If FormLoading Then Exit Sub

        ' Store selected folder (be it in a zip file or a folder on the HDD) in the memory pointer

        If ZipFileMode Then
            PhotoRT.PM.IDCardsImportForm.IDCardsZipFilePath = ImportFolder_TB.Text
        Else
            PhotoRT.PM.IDCardsImportForm.IDCardsImportFolder = ImportFolder_TB.Text
        End If

        ' WRITE THE MEMORY POINTER TO FILE
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    ' Import from selected folder/file
    ' --------------------------------
    Private Sub ImportFolder_TB_LostFocus(sender As Object, e As EventArgs) Handles ImportFolder_TB.Leave

        ' This saves the same path again when focus leaves the box.
        If FormLoading Then Exit Sub

        ' Store selected folder (be it in a zip file or a folder on the HDD) in the memory pointer

        If ZipFileMode Then
            PhotoRT.PM.IDCardsImportForm.IDCardsZipFilePath = ImportFolder_TB.Text
        Else
            PhotoRT.PM.IDCardsImportForm.IDCardsImportFolder = ImportFolder_TB.Text
        End If

        ' WRITE THE MEMORY POINTER TO FILE
        PhotoRT.PM.WriteMemoryToFile(False)

    End Sub

    ''' <summary>
    ''' CheckedChanged also fires when this button is unchecked, and the handler does not look at
    ''' Checked. Only the memory changes here. It reaches the file when the form closes.
    ''' </summary>
    Private Sub Skip_RB_CheckedChanged(sender As Object, e As EventArgs) Handles Skip_RB.CheckedChanged

        If FormLoading Then Exit Sub

        PhotoRT.PM.IDCardsImportForm.IDCskipCard = True
        PhotoRT.PM.IDCardsImportForm.IDCoverWriteCard = False
        PhotoRT.PM.IDCardsImportForm.IDCask = False

    End Sub

    Private Sub Overwrite_RB_CheckedChanged(sender As Object, e As EventArgs) Handles Overwrite_RB.CheckedChanged

        If FormLoading Then Exit Sub

        PhotoRT.PM.IDCardsImportForm.IDCskipCard = False
        PhotoRT.PM.IDCardsImportForm.IDCoverWriteCard = True
        PhotoRT.PM.IDCardsImportForm.IDCask = False

    End Sub

    Private Sub Ask_RB_CheckedChanged(sender As Object, e As EventArgs) Handles Ask_RB.CheckedChanged

        If FormLoading Then Exit Sub

        PhotoRT.PM.IDCardsImportForm.IDCskipCard = False
        PhotoRT.PM.IDCardsImportForm.IDCoverWriteCard = False
        PhotoRT.PM.IDCardsImportForm.IDCask = True
    End Sub
End Class
