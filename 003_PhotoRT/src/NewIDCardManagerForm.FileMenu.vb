Option Compare Text

Imports System.Security.Permissions
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Math
Imports System.Reflection
Imports System.ComponentModel
Imports SkiaSharp
Imports System.IO.Compression
Imports Microsoft.Synchronization

Partial Public Class NewIDCardManagerForm
    Inherits System.Windows.Forms.Form


#Region "File Menu Code"
    Private Sub fileSaveAsItem_Click(sender As Object, e As System.EventArgs)
        Try
            'Lets user save current database with a new (selected) name/location
            'However, it does not delete current database, so that file still exists with its original name, 
            'so -> User has to additionally delete old database in Windows File Explorer manually
            Using sfd As New SaveFileDialog

                sfd.Title = "Save Variable Star Database As"
                sfd.InitialDirectory = variableStarDbFolder
                sfd.Filter = "Variable Star Databases (*.xml)|*.xml"
                sfd.DefaultExt = "xml"
                sfd.OverwritePrompt = True
                If sfd.ShowDialog = System.Windows.Forms.DialogResult.OK Then

                    ' With Option Compare Text this rejects "Master.xml" in any letter case, but
                    ' only in the standard VariableStarDatabases folder. A Master.xml saved
                    ' elsewhere is accepted.
                    If sfd.FileName = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "Phoranso", "VariableStarDatabases") + "\Master.xml" Then
                        MsgBox("The name 'Master' is reserved and cannot be used. Please choose a different name for your database", MsgBoxStyle.Exclamation, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion)
                        Exit Sub
                    End If

                    ' The saved database is only a list of TargetNames. Card contents stay in the
                    ' IDCards folders, and cards with a blank name are dropped from the list.
                    Dim listOfIDCards As List(Of IDCard) = bs.Cast(Of IDCard).ToList
                    Dim listOfIDCardsFileNames As List(Of String) = New List(Of String)
                    For Each anIDCard As IDCard In listOfIDCards
                        If Not String.IsNullOrWhiteSpace(anIDCard.TargetName) Then
                            listOfIDCardsFileNames.Add(anIDCard.TargetName)
                        End If
                    Next
                    Dim xs2 As New XmlSerializer(GetType(List(Of String)))
                    ' FileMode.Create truncates an existing file. The dialog has already asked
                    ' before overwriting.
                    Using fs As New FileStream(sfd.FileName, FileMode.Create)
                        xs2.Serialize(fs, listOfIDCardsFileNames)
                    End Using

                    PhotoRT.CurrentDataBaseName = Path.GetFileNameWithoutExtension(sfd.FileName)
                    UpdateTitle()
                    PhotoRT.PM.MainLevel.LatestVariableStarsDatabase = sfd.FileName
                    MessageBox.Show("Database saved successfully", "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion(), MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ' The MRU entry is stored without its extension. MRUFileSelectedHandler
                    ' appends ".xml" when none is present.
                    MRUFileList.AddFile(Path.Combine(Path.GetDirectoryName(sfd.FileName), Path.GetFileNameWithoutExtension(sfd.FileName)))
                End If
            End Using
        Catch ex As Exception
            MsgBox("Saving the database failed: " + ex.Message, MsgBoxStyle.Exclamation, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion)
        End Try
    End Sub

    Private Sub fileMergeItem_Click(sender As Object, e As System.EventArgs)
        Try
            'Merges a set of ID Cards in a named database with current database
            Using ofd As New OpenFileDialog

                ofd.Title = "Open Variable Star Database to be merged with " + PhotoRT.CurrentDataBaseName
                ofd.InitialDirectory = variableStarDbFolder
                ofd.Filter = "Variable Star Databases (*.xml)|*.xml"
                ofd.DefaultExt = "xml"
                ofd.Multiselect = False
                If ofd.ShowDialog = System.Windows.Forms.DialogResult.OK Then

                    Dim mergedIDCards As List(Of IDCard)
                    Dim listOfIDCardsIncoming As List(Of IDCard) = LoadDatabaseIDCards(ofd.FileName, True)

                    'now add those new ID Cards to existing ID Cards
                    If IsNothing(mergedIDCards) Then
                        ' mergedIDCards is always Nothing at this point, so the merge appends into
                        ' the manager's own list rather than into a copy.
                        mergedIDCards = mIDCardsInManager
                    End If
                    ' The inner count is re-run for each incoming card after the cards before it
                    ' have been appended. A card is added only when no card with the same
                    ' TargetName is already present. Existing cards therefore win over incoming
                    ' ones, and a name repeated in the incoming file is added once. Option Compare
                    ' Text makes the name match case-insensitive.
                    mergedIDCards.AddRange(From n As IDCard In listOfIDCardsIncoming Where (From ic As IDCard In mergedIDCards Where ic.TargetName = n.TargetName).Count = 0)

                    UpdateBindings(mergedIDCards)
                    MessageBox.Show("Databases successfully merged", "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion(), MessageBoxButtons.OK, MessageBoxIcon.Information)

                End If
            End Using
        Catch ex As Exception
            MsgBox("Merging the databases failed: " + ex.Message, MsgBoxStyle.Exclamation, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion)
        End Try
    End Sub

    Private Sub fileImportFromFolderItem_Click(sender As Object, e As System.EventArgs)
        Dim ImportFolder As String = MyFolderSelector("Select folder with ID Cards to be imported in current Variable Star Database")
        fileImportCommon(ImportFolder)
    End Sub

    Private Sub fileImportCommon(ImportFolder As String)
        Try
            'import all ID Cards found in a user-chosen folder into the current database
            Dim FoundIDCardCount As Integer = 0
            Dim TargetStarNameId As Boolean = False
            Dim ExistsInActivesFolder As Boolean

            If IsSomething(ImportFolder) Then
                Dim ImportedIDCardFileNames As New List(Of String)
                'first copy files to current folder

                For Each fileFullPath As String In Directory.GetFiles(ImportFolder, "*.*", SearchOption.AllDirectories)

                    '  -> given name, see if ID Card already exists in Master Variable Star database
                    '  -> If it exists, ask user if he/she wishes to overwrite that file, so that if answer is no, then do nothing 
                    '         with that file and skip to next file in the folder
                    '  -> If it does not exist in either the Actives or Inactives folder, then proceed normally
                    If Not Path.GetExtension(fileFullPath).ToUpper = ".XML" Then
                        Continue For
                    Else
                        ' Reset for every XML file, so a Yes given for an earlier duplicate never
                        ' carries over to the next file.
                        TargetStarNameId = False
                    End If

                    ' The first destination guess comes from the source folder. A file whose last
                    ' folder is "Inactives" goes to the Inactives store. This mirrors the export
                    ' layout, so an exported set re-imports with its active state kept.
                    Dim BelongsInActivesFolder As Boolean = Not IsLastFolderEqualTo(fileFullPath, "Inactives")

                    'find star name
                    '--------------------------------------
                    Dim TargetStarName = ConvertToCorrectedStarName(RemoveFileExtension(ExtractFileNameFromPath(fileFullPath)))
                    '--------------------------------------
                    If IDCardExistsInMaster(TargetStarName, ExistsInActivesFolder) Then
                        ' Asked once per duplicate file. No skips the copy and leaves the file out
                        ' of the import count.
                        Dim user As MsgBoxResult = MsgBox("ID Card of " & TargetStarName & " already exists in your Master Variable Star Database. Do you want to overwrite it?", MsgBoxStyle.YesNo, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion)
                        If user = MsgBoxResult.No Then
                            'skip this file
                            Continue For
                        Else
                            'yes -> user wants to overwrite an existing ID Card
                            '   we thus set a flag to supress any later warnings for overwriting files with the same name
                            TargetStarNameId = True
                        End If
                    End If

                    'see if TargetStarNameId is true; it is, then the ID Card has already been resolved as to whether it represents an Active Star
                    '    given the existing star name and the different ID Card files that exist in the IDCards and Inactives folders
                    Dim BelongsIn As Boolean
                    ' When the card already exists in the master and the user agreed to overwrite,
                    ' its current location wins over the source folder. An Inactive card stays
                    ' Inactive even if the new file comes from an Active folder.
                    If TargetStarNameId Then
                        BelongsIn = ExistsInActivesFolder
                    Else
                        BelongsIn = BelongsInActivesFolder
                    End If
                    'define folders to hold ID Cards
                    Dim FolderActive As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "Phoranso", "IDCards")
                    Dim FolderInactive As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "Phoranso", "IDCards", "Inactives")

                    ' Destination files are named after the corrected star name, not the source
                    ' file name. The PNG below is found by the source name but saved under the
                    ' corrected name, so both files stay paired.
                    Dim ExportFileXML As String = FolderActive + "\" + TargetStarName + ".xml"
                    Dim ExportFileXMLInactive As String = FolderInactive + "\" + TargetStarName + ".xml"

                    'now if ID Card is in Active folder, then put into Active Folder, and vice-versa, for Inactive
                    If BelongsIn = True Then
                        File.Copy(fileFullPath, ExportFileXML, True)
                    Else
                        File.Copy(fileFullPath, ExportFileXMLInactive, True)
                    End If

                    'Now copy matching PNG file
                    Dim PngFileOfIDCard = ExtractPathFromFileName(fileFullPath) + "\" + RemoveFileExtension(ExtractFileNameFromPath(fileFullPath)) + ".png"
                    If My.Computer.FileSystem.FileExists(PngFileOfIDCard) Then
                        Dim ExportFilePng As String = FolderActive + "\" + TargetStarName + ".png"
                        Dim ExportFilePngInactive As String = FolderInactive + "\" + TargetStarName + ".png"

                        If BelongsIn Then
                            'ID Card goes to Active folder
                            File.Copy(PngFileOfIDCard, ExportFilePng, True)
                        Else
                            'ID Card goes to Inactive folder
                            File.Copy(PngFileOfIDCard, ExportFilePngInactive, True)
                        End If
                    End If

                    'final assembly for merging 
                    'add current ID Card to zero, one, or many already imported ID Card file names
                    '--------------------------
                    FoundIDCardCount += 1
                    ' Holds the corrected star name, the same key that is compared against the
                    ' database's TargetName list below.
                    ImportedIDCardFileNames.Add(Path.GetFileNameWithoutExtension(ExportFileXML))  'add to list of imported ID Cards
                Next

                ' Only files actually copied are counted. If the user declines every overwrite,
                ' this reports "No ID Cards found" even though XML files were present.
                If FoundIDCardCount = 0 Then
                    MsgBox("No ID Cards found", MsgBoxStyle.Exclamation, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion)
                    Exit Sub
                Else
                    'Lets prepare to merge 
                    'now add those new ID Cards to existing ID Cards
                    'first we create a presaved version of the original IDCard database in mDatabaseListActivesFilesOrig
                    Dim mDatabaseListActivesFilesOrig As List(Of String) = New List(Of String)  'this list will hold the original set of Active ID Cards of the original Master database (for merging)
                    Dim mDatabaseListActivesFilesNew As List(Of String) = New List(Of String)  'this list will hold the combined set of ID Card names

                    Dim xs As New XmlSerializer(GetType(List(Of String)))

                    Dim OriginalDatabaseFileName As String = PhotoRT.PM.MainLevel.LatestVariableStarsDatabase
                    'Also note that variableStarDatabaseFileName will equal "Master" for the Master Variable Star Database, or else it will have a path and a file name

                    If Not OriginalDatabaseFileName = "Master" Then
                        ' If the name-list file cannot be read, the outer Catch ends the import
                        ' with a message. Files already copied into the IDCards folders remain, and the
                        ' grid is not refreshed.
                        Using fs As New FileStream(OriginalDatabaseFileName, FileMode.Open, FileAccess.Read)
                            mDatabaseListActivesFilesOrig = CType(xs.Deserialize(fs), List(Of String))
                        End Using
                    Else
                        'If user has started a new IDCard Manager session without specifying a master database, or the original was selected, then we merge the listing in the Actives and Inactives folders
                        '-----------------------------------------------------------------------------------
                        mDatabaseListActivesFilesOrig = (From n As IDCard In IDCardReaderFast.LoadAllIDCardsParallel(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "Phoranso", "IDCards")) Select n.TargetName).ToList
                        Dim mListOfinactiveIDCards = (From n As IDCard In IDCardReaderFast.LoadAllIDCardsParallel(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "Phoranso", "IDCards", "Inactives")) Select n.TargetName).ToList
                        mDatabaseListActivesFilesOrig = mDatabaseListActivesFilesOrig.Union(mListOfinactiveIDCards).ToList
                    End If

                    'Now we create a new list of IDCard file names for the combined database
                    'Now we add the new active IDCards to the original list. The original list has original Active IDCards removed, while updated Actives are added and re-added
                    mDatabaseListActivesFilesNew = ImportedIDCardFileNames.Union(mDatabaseListActivesFilesOrig).ToList

                    Dim FolderActive1 As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "Phoranso", "IDCards")
                    Dim mIDCards1 As List(Of IDCard) = IDCardReaderFast.LoadAllIDCardsParallel(FolderActive1)
                    mIDCards1.RemoveAll(Function(card) Not mDatabaseListActivesFilesNew.Any(Function(fileName) String.Equals(fileName, card.TargetName, StringComparison.OrdinalIgnoreCase)))

                    Dim FolderInactive1 As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "Phoranso", "IDCards", "Inactives")
                    Dim mIDCards2 As List(Of IDCard) = IDCardReaderFast.LoadAllIDCardsParallel(FolderInactive1)
                    mIDCards2.RemoveAll(Function(card) Not mDatabaseListActivesFilesNew.Any(Function(fileName) String.Equals(fileName, card.TargetName, StringComparison.OrdinalIgnoreCase)))
                    ' Cards read from the Inactives folder are flagged inactive in memory,
                    ' whatever their files say.
                    mIDCards2.ForEach(Sub(card) card.Active = False)

                    ' The rebuilt list is sorted by TargetName before it is bound.
                    Dim mIDCardsNew As List(Of IDCard) = (From IDCard In mIDCards1.Concat(mIDCards2) Order By IDCard.TargetName).ToList
                    ' Update bindings
                    UpdateBindings(mIDCardsNew)

                    MsgBox("Successfully imported " + FoundIDCardCount.ToString + " ID Cards in current Variable Star Database", vbOKOnly, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion)
                End If
            End If

        Catch ex As Exception
            MsgBox("Import of ID Cards failed: " + ex.Message, vbOKOnly, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion)
        End Try
    End Sub
    ''' <summary>
    ''' The Actives folder is checked first, so a card present in both folders is reported as
    ''' Active. ExistsInActivesFolder is assigned only when True is returned. Callers must not read
    ''' it after a False result.
    ''' </summary>
    Private Function IDCardExistsInMaster(TargetStarName As String, ByRef ExistsInActivesFolder As Boolean) As Boolean
        Dim FolderActive As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "Phoranso", "IDCards")
        Dim FolderInactive As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "Phoranso", "IDCards", "Inactives")

        Dim ExportFileXML As String = FolderActive + "\" + TargetStarName + ".xml"
        Dim ExportFileXMLInactive As String = FolderInactive + "\" + TargetStarName + ".xml"

        If File.Exists(ExportFileXML) Then
            ExistsInActivesFolder = True
            Return True
        ElseIf File.Exists(ExportFileXMLInactive) Then
            ExistsInActivesFolder = False
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub fileImportFromZipFileItem_Click(sender As Object, e As System.EventArgs)
        Try
            'import all ID Cards in a user-chosen zip file into the current database
            Dim ZipIDCardDatabaseFile = MyFileSelector(False, "Zip files (*.zip)|*.zip", "Select zip file with ID Cards to be imported in current Variable Star Database", False, "")
            Dim FoundIDCardCount As Integer = 0
            Dim TargetStarNameId As Boolean = False
            If IsSomething(ZipIDCardDatabaseFile) Then
                ' A GUID-named subfolder of the temp path keeps concurrent or repeated imports
                ' from extracting into the same place.
                Dim TempFolder As String = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString)
                CreateSubfolderWithPermissionsOfParentFolder(TempFolder)

                Try
                    System.IO.Compression.ZipFile.ExtractToDirectory(ZipIDCardDatabaseFile, TempFolder)
                    ' fileImportCommon catches its own exceptions. The Catch below therefore sees
                    ' only extraction failures or a failed cleanup, and a failed import inside the
                    ' folder gives no message here.
                    fileImportCommon(TempFolder)
                    'Lets delete this obnoxious temporary folder
                    Try
                        Directory.Delete(TempFolder, recursive:=True)
                    Catch ex As Exception

                    End Try

                Catch ex As Exception
                    ' If this delete throws, the outer Catch still shows the failure message once.
                    Directory.Delete(TempFolder, recursive:=True)
                    MsgBox("Import of ID Cards failed", vbOKOnly, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion)
                End Try

            End If

        Catch ex As Exception
            MsgBox("Import of ID Cards failed", vbOKOnly, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion)
        End Try
    End Sub

    Private Sub fileExportToFolderItem_Click(sender As Object, e As System.EventArgs)
        Try
            ' With no selected rows, nothing happens and no message is shown.
            If DGV2.SelectedRows.Count = 0 Then
                Exit Sub
            End If
            'export all *SELECTED* ID Cards in current database to a user-chosen folder

            'Prompt user for folder in which to place exported set of ID Cards
            Dim ExportFolder As String = MyFolderSelector("Choose the export folder for the ID Cards")
            If IsSomething(ExportFolder) Then
                Base.WaitCursor(True)

                ' Rows are exported in display order. row.Index is used directly as the position
                ' in bs, so this relies on the grid rows matching the binding source one to one.
                For Each row As DataGridViewRow In DGV2.SelectedRows.Cast(Of DataGridViewRow).OrderBy(Function(r) r.Index)
                    'find IDCard matching this row
                    Dim DescriptiveName As String = ConvertToValidFileName(TryCast(bs.Item(row.Index), IDCard).TargetName, False)
                    ' The Active flag decides both the source folder and the destination
                    ' subfolder. Inactive cards are read from and written to an "Inactives"
                    ' subfolder.
                    If TryCast(bs.Item(row.Index), IDCard).Active Then
                        Dim ExportFolderXML As String = PhotoRT.IDCardsFolder + "\" + DescriptiveName + ".xml"
                        Dim ExportFolderPng As String = PhotoRT.IDCardsFolder + "\" + DescriptiveName + ".png"

                        Dim ExportFileXML As String
                        Dim ExportFilePng As String

                        'export XML file with ID Card
                        ExportFileXML = ExportFolder + "\" + DescriptiveName + ".xml"
                        ' A missing source XML throws here. The Catch resets the cursor and shows
                        ' a message; rows before it stay exported.
                        File.Copy(ExportFolderXML, ExportFileXML, True)

                        'export plate file image file
                        If My.Computer.FileSystem.FileExists(ExportFolderPng) Then
                            ExportFilePng = ExportFolder + "\" + DescriptiveName + ".png"
                            File.Copy(ExportFolderPng, ExportFilePng, True)
                        End If
                    Else
                        'Inactive ID Card
                        Dim ExportFolderXML As String = PhotoRT.IDCardsFolder + "\Inactives\" + DescriptiveName + ".xml"
                        Dim ExportFolderPng As String = PhotoRT.IDCardsFolder + "\Inactives\" + DescriptiveName + ".png"

                        Dim ExportFileXML As String
                        Dim ExportFilePng As String

                        ' The Inactives subfolder is created only when at least one inactive card
                        ' is exported.
                        CreateSubfolderWithPermissionsOfParentFolder(ExportFolder + "\Inactives")

                        'export XML file with ID Card
                        ExportFileXML = ExportFolder + "\Inactives\" + DescriptiveName + ".xml"
                        File.Copy(ExportFolderXML, ExportFileXML, True)

                        'export plate file image file
                        If My.Computer.FileSystem.FileExists(ExportFolderPng) Then
                            ExportFilePng = ExportFolder + "\Inactives\" + DescriptiveName + ".png"
                            File.Copy(ExportFolderPng, ExportFilePng, True)
                        End If
                    End If

                Next
                Base.WaitCursor(False)

                MsgBox("ID Cards successfully exported", vbOKOnly, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion)
            End If
        Catch ex As Exception
            Base.WaitCursor(False)
            MsgBox("Export of ID Cards failed: " + ex.Message, vbOKOnly, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion)
        End Try

    End Sub

    Private Sub fileExportToZipFileItem_Click(sender As Object, e As System.EventArgs)
        'export all *SELECTED* ID Cards in current database to a zip file in a user-chosen folder
        Dim TempFolder As String = Nothing
        Try
            If DGV2.SelectedRows.Count = 0 Then
                Exit Sub
            End If
            'Prompt user for folder in which to place exported set of ID Cards
            Dim ExportFolder As String = MyFolderSelector("Choose the folder to store the exported ID Cards zip file")
            If IsSomething(ExportFolder) Then
                Base.WaitCursor(True)
                TempFolder = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString)
                Base.CreateSubfolderWithPermissionsOfParentFolder(TempFolder)
                For Each row As DataGridViewRow In DGV2.SelectedRows.Cast(Of DataGridViewRow).OrderBy(Function(r) r.Index)
                    'find IDCard matching this row
                    Dim DescriptiveName As String = ConvertToValidFileName(TryCast(bs.Item(row.Index), IDCard).TargetName, False)
                    If TryCast(bs.Item(row.Index), IDCard).Active Then
                        Dim ExportFolderXML As String = PhotoRT.IDCardsFolder + "\" + DescriptiveName + ".xml"
                        Dim ExportFolderPng As String = PhotoRT.IDCardsFolder + "\" + DescriptiveName + ".png"

                        Dim ExportFileXML As String
                        Dim ExportFilePng As String

                        'export XML file with ID Card
                        ExportFileXML = TempFolder + "\" + DescriptiveName + ".xml"
                        File.Copy(ExportFolderXML, ExportFileXML, True)

                        'export plate file image file
                        If My.Computer.FileSystem.FileExists(ExportFolderPng) Then
                            ExportFilePng = TempFolder + "\" + DescriptiveName + ".png"
                            File.Copy(ExportFolderPng, ExportFilePng, True)
                        End If
                    Else
                        'Inactive ID Card
                        Dim ExportFolderXML As String = PhotoRT.IDCardsFolder + "\Inactives\" + DescriptiveName + ".xml"
                        Dim ExportFolderPng As String = PhotoRT.IDCardsFolder + "\Inactives\" + DescriptiveName + ".png"

                        Dim ExportFileXML As String
                        Dim ExportFilePng As String

                        CreateSubfolderWithPermissionsOfParentFolder(TempFolder + "\Inactives")

                        'export XML file with ID Card
                        ExportFileXML = TempFolder + "\Inactives\" + DescriptiveName + ".xml"
                        File.Copy(ExportFolderXML, ExportFileXML, True)

                        'export plate file image file
                        If My.Computer.FileSystem.FileExists(ExportFolderPng) Then
                            ExportFilePng = TempFolder + "\Inactives\" + DescriptiveName + ".png"
                            File.Copy(ExportFolderPng, ExportFilePng, True)
                        End If

                    End If

                Next

                Dim FullPathName As String = "PhoransoIDCards.zip"
                Dim Filename = Path.Combine(ExportFolder, FullPathName)
                ' ZipFile.CreateFromDirectory throws if the destination archive already exists. An
                ' earlier export under the same fixed name must be deleted first.
                If File.Exists(Filename) Then
                    File.Delete(Filename)
                End If

                ' The archive holds the temp folder's contents without the folder itself, keeping
                ' the "Inactives" subfolder. This is the layout that fileImportCommon uses to
                ' restore inactive cards.
                ZipFile.CreateFromDirectory(TempFolder, Filename)
                'Lets delete this obnoxious temporary folder
                Directory.Delete(TempFolder, recursive:=True)
                Base.WaitCursor(False)
                MsgBox("ID Cards successfully exported to zip file PhoransoIDCards.zip", vbOKOnly, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion)
            End If
        Catch ex As Exception
            Base.WaitCursor(False)
            SafeDeleteDir(TempFolder)
            MsgBox("Export of ID Cards failed: " + ex.Message, vbOKOnly, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion)
        End Try

    End Sub

    Private Sub InitMRUManager()
        Try
            'instantiate MRU
            '*********************** 
            MRUFileList = New howto_mru_list.MruList("PhoransoIDCardManager", fileRecentFilesItem, 8)
            AddHandler MRUFileList.FileSelected, AddressOf MRUFileSelectedHandler
            '*********************** 

        Catch ex As Exception

        End Try
    End Sub

    Private Sub MRUFileSelectedHandler(FileName As String)
        Try
            ' The master database appears in the MRU list as a path ending in "Master" with no
            ' extension. It is opened through the master loader rather than as a name-list file.
            If Path.GetFileName(FileName) = "Master" Then
                fileOpenMasterItem_ClickInt()
                Exit Sub
            End If
            If Not Path.HasExtension(FileName) Then
                FileName = FileName & ".xml"
            End If

            LoadDatabaseIDCards(FileName, False)

            AdaptFormWidthToDGVWidth()

            If Not mDatabaseLoadFailed Then
                PhotoRT.PM.MainLevel.LatestVariableStarsDatabase = FileName
                PhotoRT.PM.WriteMemoryToFile(False)
            End If

            'put file at top of list
            MRUFileList.AddFile(FileName)

        Catch ex As Exception

        End Try
    End Sub


    Private Sub fileExitItem_Click(sender As Object, e As System.EventArgs)
        Me.Close()
    End Sub
#End Region

#Region "Edit Menu Code"
    Private Sub editCopyCopyIDCardItem_Click(sender As Object, e As System.EventArgs)
        CopyIDCardsClick()
    End Sub
    Private Sub CopyIDCardsClick()
        'copy selected ID Cards, for pasting into other databases later
        Try
            IDCardsClipboard = New List(Of IDCard)
            ' With exactly one selected row, the current row is copied, not necessarily the
            ' selected one. A missing current row throws, and the Catch leaves the clipboard empty
            ' because it was already reset above.
            If DGV2.SelectedRows.Count > 1 Then
                For Each row As DataGridViewRow In DGV2.SelectedRows
                    Dim rowIndex As Integer = row.Index
                    If rowIndex < 0 Then
                        Continue For
                    End If
                    'find ID Card selected
                    Dim anIDCard As IDCard = TryCast(bs.Item(rowIndex), IDCard)
                    'add to clipboard
                    IDCardsClipboard.Add(anIDCard)
                Next
            Else
                Dim rowIndex As Integer = DGV2.CurrentRow.Index
                If rowIndex < 0 Then
                    Exit Sub
                End If
                'find ID Card selected
                Dim anIDCard As IDCard = TryCast(bs.Item(rowIndex), IDCard)
                'add to clipboard
                IDCardsClipboard.Add(anIDCard)
            End If
            UpdateMenuStripItems(False)
        Catch ex As Exception

        End Try
    End Sub
    Private Sub editCopyRefStarsSelectedItem_Click(sender As Object, e As System.EventArgs)
        Try
            Dim rowIndex As Integer = DGV2.CurrentRow.Index
            ' Requires a grid column named "Ref Stars". Its text is matched against catalog, a
            ' space, then the converted ID.
            Dim RefStarCellValue = DGV2.CurrentRow.Cells("Ref Stars").Value

            If rowIndex < 0 Then
                Exit Sub
            End If
            'find ID Card selected
            Dim anIDCard As IDCard = TryCast(bs.Item(rowIndex), IDCard)
            Dim TargetName As String = anIDCard.TargetName
            'copy star from ID Card at TargetName that is the same photometric star
            'Copy reference star from one ID Card, for pasting into other IDCards
            If PhotoRT.mIDCardsMemory.IDCardDict.ContainsKey(TargetName) Then
                'find ID Card selected
                Dim anIDCardX As IDCard = PhotoRT.mIDCardsMemory.IDCardDict(TargetName)
                Dim PhotometricCatalog As String
                Dim ID As String
                For Each aRefStar In anIDCardX.ListOfRefStars
                    ExtractPhotometricCatalogAndID(aRefStar, PhotometricCatalog, ID)
                    ID = PhotometricCatalog + " " + UCAC4IdConverter(ID)
                    'Get ID of star in Ref Star
                    If RefStarCellValue = ID Then
                        'add to clipboard
                        RefStarsClipboard = New List(Of APR.PhotometricStar)
                        RefStarsClipboard.Add(aRefStar)
                        Exit For
                    End If
                Next
            End If

            UpdateMenuStripItems(False)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub editCopyRefStarsAllItem_Click(sender As Object, e As System.EventArgs)
        Try
            Dim rowIndex As Integer = DGV2.CurrentRow.Index
            If rowIndex < 0 Then
                Exit Sub
            End If
            'find ID Card selected
            Dim anIDCard As IDCard = TryCast(bs.Item(rowIndex), IDCard)
            Dim TargetName As String = anIDCard.TargetName
            'Copy reference star from one ID Card, for pasting into other IDCards
            If PhotoRT.mIDCardsMemory.IDCardDict.ContainsKey(TargetName) Then
                'find ID Card selected
                Dim anIDCardX As IDCard = PhotoRT.mIDCardsMemory.IDCardDict(TargetName)
                'add to clipboard
                RefStarsClipboard = If(anIDCardX.ListOfRefStars Is Nothing, Nothing, anIDCardX.ListOfRefStars.ToList)
            End If
            UpdateMenuStripItems(False)
        Catch ex As Exception

        End Try
    End Sub


    Private Sub editCopyCheckStarItem_Click(sender As Object, e As System.EventArgs)
        Try
            Dim rowIndex As Integer = DGV2.CurrentRow.Index
            If rowIndex < 0 Then
                Exit Sub
            End If
            'find ID Card selected
            Dim anIDCard As IDCard = TryCast(bs.Item(rowIndex), IDCard)
            Dim TargetName As String = anIDCard.TargetName
            'Copy check star from one ID Card, for pasting into other IDCards
            If PhotoRT.mIDCardsMemory.IDCardDict.ContainsKey(TargetName) Then
                'find ID Card selected
                Dim anIDCardX As IDCard = PhotoRT.mIDCardsMemory.IDCardDict(TargetName)
                'add to clipboard
                CheckStarClipboard = anIDCardX.CheckStar
            End If
            UpdateMenuStripItems(False)
        Catch ex As Exception

        End Try
    End Sub

#End Region

End Class
