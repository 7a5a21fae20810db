' Builds the form's menu bar (File, Edit ID Cards, Filter ID Cards, Sort ID Cards and a
' find-target text box) and wires each entry to a click handler. It also opens, creates and saves
' variable star databases, which are XML lists of target names. Opening a database reads every ID
' card from the IDCards folder and its Inactives subfolder under My Documents\Phoranso, keeps the
' cards whose names are listed, and hands the result to UpdateBindings. UpdateMenuStripItems finds
' menu entries by position, so it depends on the exact order in which SetupMenuStrip adds them.
' Save writes to the path that Open stores in PhotoRT.PM.MainLevel.LatestVariableStarsDatabase, so
' it must follow an Open.
Imports System.IO

Partial Public Class NewIDCardManagerForm
    Inherits Form

#Region "MenuStrip"
    ''' <summary>
    ''' Each menu item is created fresh, but all of them are added to the shared MenuStrip1 and
    ''' searchTextBox fields. A second call would therefore append a second set of menus and attach
    ''' the search handlers to the text box again.
    ''' </summary>
    Private Sub SetupMenuStrip()
        ' Create the main menu bar.
        Dim file As New ToolStripMenuItem("File")
        ' Leaf items on the top level get their handler through AddHandler. Submenu entries use
        ' the DropDownItems.Add(text, image, handler) overload, which creates the item and wires
        ' its Click event in one call.
        Dim fileNew = New ToolStripMenuItem("New")
        AddHandler fileNew.Click, New System.EventHandler(AddressOf fileNewItem_Click)
        Dim fileOpen = New ToolStripMenuItem("Open...")
        AddHandler fileOpen.Click, New System.EventHandler(AddressOf fileOpenItem_Click)
        Dim fileOpenMaster = New ToolStripMenuItem("Open Master")
        AddHandler fileOpenMaster.Click, New System.EventHandler(AddressOf fileOpenMasterItem_Click)
        Dim fileSave = New ToolStripMenuItem("Save")
        AddHandler fileSave.Click, New System.EventHandler(AddressOf fileSaveItem_Click)
        Dim fileSaveAs = New ToolStripMenuItem("Save As...")
        AddHandler fileSaveAs.Click, New System.EventHandler(AddressOf fileSaveAsItem_Click)
        Dim fileMerge = New ToolStripMenuItem("Merge...")
        AddHandler fileMerge.Click, New System.EventHandler(AddressOf fileMergeItem_Click)

        ' Import and Export only open submenus. Each of their two children carries its own
        ' handler.
        Dim fileImport As New ToolStripMenuItem("Import ID Cards")
        With fileImport
            .DropDownItems.Add("From folder...", Nothing, New System.EventHandler(AddressOf fileImportFromFolderItem_Click))
            .DropDownItems.Add("From zip file...", Nothing, New System.EventHandler(AddressOf fileImportFromZipFileItem_Click))
        End With
        Dim fileExport As New ToolStripMenuItem("Export ID Cards")
        With fileExport
            .DropDownItems.Add("To folder...", Nothing, New System.EventHandler(AddressOf fileExportToFolderItem_Click))
            .DropDownItems.Add("To zip file...", Nothing, New System.EventHandler(AddressOf fileExportToZipFileItem_Click))
        End With
        Dim fileExit = New ToolStripMenuItem("Exit")
        AddHandler fileExit.Click, New System.EventHandler(AddressOf fileExitItem_Click)

        ' The order of these Add calls is the order shown in the File menu. fileRecentFilesItem is
        ' a form-level field rather than a local of this method.
        file.DropDownItems.Add(fileNew)
        file.DropDownItems.Add(fileOpen)
        file.DropDownItems.Add(fileOpenMaster)
        file.DropDownItems.Add(fileSave)
        file.DropDownItems.Add(fileSaveAs)
        file.DropDownItems.Add(fileMerge)
        file.DropDownItems.Add(New ToolStripSeparator())
        file.DropDownItems.Add(fileImport)
        file.DropDownItems.Add(fileExport)
        file.DropDownItems.Add(New ToolStripSeparator())
        file.DropDownItems.Add(fileRecentFilesItem)
        file.DropDownItems.Add(fileExit)

        ' UpdateMenuStripItems reaches this menu as MenuStrip1.Items(1), and it takes Copy as
        ' drop-down index 0 and Paste as index 1. Reordering the top-level menus or the first two
        ' Edit entries breaks that lookup.
        Dim edit As New ToolStripMenuItem("Edit ID Cards")
        ' The Copy children end up at these indexes: 0 ID Cards, 1 separator, 2 Ref Stars, 3 Check
        ' Star, 4 Comp Stars, 5 separator, 6 Comment. UpdateMenuStripItems toggles indexes 2, 3, 4
        ' and 6, so inserting an item here shifts what it disables.
        Dim editCopy = New ToolStripMenuItem("Copy")
        With editCopy
            .DropDownItems.Add("ID Cards", Nothing, New System.EventHandler(AddressOf editCopyCopyIDCardItem_Click))
            .DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())
            ' The With block scopes this local, so the Paste block below can reuse the name
            ' refStars for its own submenu.
            Dim refStars = New ToolStripMenuItem("Ref Stars")
            refStars.DropDownItems.Add("Selected", Nothing, New System.EventHandler(AddressOf editCopyRefStarsSelectedItem_Click))
            refStars.DropDownItems.Add("All", Nothing, New System.EventHandler(AddressOf editCopyRefStarsAllItem_Click))
            .DropDownItems.Add(refStars)
            .DropDownItems.Add("Check Star", Nothing, New System.EventHandler(AddressOf editCopyCheckStarItem_Click))
            Dim compStars = New ToolStripMenuItem("Comp Stars")
            compStars.DropDownItems.Add("Selected", Nothing, New System.EventHandler(AddressOf editCopyCompStarsSelectedItem_Click))
            compStars.DropDownItems.Add("All", Nothing, New System.EventHandler(AddressOf editCopyCompStarsAllItem_Click))
            .DropDownItems.Add(compStars)
            .DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())
            .DropDownItems.Add("Comment", Nothing, New System.EventHandler(AddressOf editCopyCommentItem_Click))
        End With

        ' Paste uses the same index layout as Copy. UpdateMenuStripItems enables indexes 0, 2, 3,
        ' 4 and 6 separately, each from the matching clipboard field.
        Dim editPaste = New ToolStripMenuItem("Paste")
        With editPaste
            .DropDownItems.Add("ID Cards", Nothing, New System.EventHandler(AddressOf editPasteIDCardsItem_Click))
            .DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())
            Dim refStars = New ToolStripMenuItem("Ref Stars")
            refStars.DropDownItems.Add("Add clipboard Ref Stars", Nothing, New System.EventHandler(AddressOf editPasteAddRefStarsItem_Click))
            refStars.DropDownItems.Add("Replace with clipboard Ref Stars", Nothing, New System.EventHandler(AddressOf editPasteReplaceRefStarsItem_Click))
            .DropDownItems.Add(refStars)
            .DropDownItems.Add("Check Star", Nothing, New System.EventHandler(AddressOf editPasteCheckStarItem_Click))
            Dim compStars = New ToolStripMenuItem("Comp Stars")
            compStars.DropDownItems.Add("Add clipboard Comp Stars", Nothing, New System.EventHandler(AddressOf editPasteAddCompStarsItem_Click))
            compStars.DropDownItems.Add("Replace with clipboard Comp Stars", Nothing, New System.EventHandler(AddressOf editPasteReplaceCompStarsItem_Click))
            .DropDownItems.Add(compStars)
            .DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())
            .DropDownItems.Add("Comment", Nothing, New System.EventHandler(AddressOf editPasteCommentItem_Click))
        End With

        Dim editShow = New ToolStripMenuItem("Show")
        With editShow
            .DropDownItems.Add("ID Card", Nothing, New System.EventHandler(AddressOf editShowIDCardItem_Click))
            .DropDownItems.Add("ID Card image", Nothing, New System.EventHandler(AddressOf editShowIDCardImageItem_Click))
        End With

        ' The first entry removes the whole card. The second removes only the card's image.
        Dim editModifyDelete = New ToolStripMenuItem("Delete")
        With editModifyDelete
            .DropDownItems.Add("Complete ID Card", Nothing, New System.EventHandler(AddressOf editModifyDeleteIDCards_Click))
            .DropDownItems.Add("ID Card image", Nothing, New System.EventHandler(AddressOf editDeleteIDCardImage_Click))
            .DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())
            Dim deleteRefStars = New ToolStripMenuItem("Ref Stars")
            deleteRefStars.DropDownItems.Add("Selected", Nothing, New System.EventHandler(AddressOf editDeleteSelectedRefStar_Click))
            deleteRefStars.DropDownItems.Add("All", Nothing, New System.EventHandler(AddressOf editDeleteAllRefStars_Click))
            .DropDownItems.Add(deleteRefStars)
            .DropDownItems.Add("Check Star", Nothing, New System.EventHandler(AddressOf editDeleteCheckStar_Click))
            Dim deleteCompStars = New ToolStripMenuItem("Comp Stars")
            deleteCompStars.DropDownItems.Add("Selected", Nothing, New System.EventHandler(AddressOf editDeleteSelectedCompStar_Click))
            deleteCompStars.DropDownItems.Add("All", Nothing, New System.EventHandler(AddressOf editDeleteAllCompStars_Click))
            .DropDownItems.Add(deleteCompStars)
            .DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())
            .DropDownItems.Add("Comment", Nothing, New System.EventHandler(AddressOf editCommentDeleteComment_Click))
        End With

        ' These two are leaf items with direct Click handlers. They are placed last in the Edit
        ' menu, after AUID.
        Dim editModifyActivateIDCards = New ToolStripMenuItem("Activate ID Cards")
        Dim editModifyDeactivateIDCards = New ToolStripMenuItem("Deactivate ID Cards")
        AddHandler editModifyActivateIDCards.Click, New System.EventHandler(AddressOf editModifyActivateIDCards_Click)
        AddHandler editModifyDeactivateIDCards.Click, New System.EventHandler(AddressOf editModifyDeactivateIDCards_Click)

        Dim editComment = New ToolStripMenuItem("Comment")
        editComment.DropDownItems.Add("Add comment...", Nothing, New System.EventHandler(AddressOf editCommentEnterComment_Click))
        editComment.DropDownItems.Add("Append To comment...", Nothing, New System.EventHandler(AddressOf editCommentAppendToComment_Click))

        Dim editAUID = New ToolStripMenuItem("AUID")
        editAUID.DropDownItems.Add("Update AUIDs...", Nothing, New System.EventHandler(AddressOf editAUIDUpdate_Click))
        editAUID.DropDownItems.Add("Request AUIDs...", Nothing, New System.EventHandler(AddressOf editAUIDRetrieve_Click))

        edit.DropDownItems.Add(editCopy)
        edit.DropDownItems.Add(editPaste)
        edit.DropDownItems.Add(editShow)
        edit.DropDownItems.Add(editModifyDelete)
        edit.DropDownItems.Add(editComment)
        edit.DropDownItems.Add(editAUID)
        edit.DropDownItems.Add(editModifyActivateIDCards)
        edit.DropDownItems.Add(editModifyDeactivateIDCards)

        ' Separators split the Filter menu into groups: position filters, property filters, active
        ' state, column filtering, and clearing.
        Dim filter = New ToolStripMenuItem("Filter ID Cards")
        filter.DropDownItems.Add("In Field Of View...", Nothing, New System.EventHandler(AddressOf filterFOVItem_Click))
        filter.DropDownItems.Add("Near DeepSky Object...", Nothing, New System.EventHandler(AddressOf filterDeepSkyItem_Click))
        filter.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())

        Dim filterByMagnitude = New ToolStripMenuItem("By Magnitude")
        filterByMagnitude.DropDownItems.Add("Brighter than...", Nothing, New System.EventHandler(AddressOf filterMenuByMagnitudeBrighterThan_Click))
        filterByMagnitude.DropDownItems.Add("Fainter than...", Nothing, New System.EventHandler(AddressOf filterMenuByMagnitudeFainterThan_Click))
        filter.DropDownItems.Add(filterByMagnitude)

        Dim filterByAmplitude = New ToolStripMenuItem("By Amplitude")
        filterByAmplitude.DropDownItems.Add("Smaller than...", Nothing, New System.EventHandler(AddressOf filterMenuByAmplitudeSmallerThan_Click))
        filterByAmplitude.DropDownItems.Add("Larger than...", Nothing, New System.EventHandler(AddressOf filterMenuByAmplitudeLargerThan_Click))
        filter.DropDownItems.Add(filterByAmplitude)
        filter.DropDownItems.Add("By Variability type...", Nothing, New System.EventHandler(AddressOf filterVariabilityTypeItem_Click))
        filter.DropDownItems.Add("By Constellation...", Nothing, New System.EventHandler(AddressOf filterConstellationItem_Click))
        filter.DropDownItems.Add("By Comment...", Nothing, New System.EventHandler(AddressOf filterCommentItem_Click))
        filter.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())
        filter.DropDownItems.Add("Active only", Nothing, New System.EventHandler(AddressOf filterActiveOnlyItem_Click))
        filter.DropDownItems.Add("Inactive only", Nothing, New System.EventHandler(AddressOf filterInActiveOnlyItem_Click))
        filter.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())
        Dim filterColumns = New ToolStripMenuItem("Column filtering")
        filterColumns.DropDownItems.Add("Enable", Nothing, New System.EventHandler(AddressOf filterColumnsEnableItem_Click))
        filterColumns.DropDownItems.Add("Disable", Nothing, New System.EventHandler(AddressOf filterColumnsDisableItem_Click))
        filter.DropDownItems.Add(filterColumns)
        filter.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())
        filter.DropDownItems.Add("Clear all filters", Nothing, New System.EventHandler(AddressOf filterOffItem_Click))

        ' The Sort menu has a single entry.
        Dim sort = New ToolStripMenuItem("Sort ID Cards")
        sort.DropDownItems.Add("By distance from...", Nothing, New System.EventHandler(AddressOf sortDistanceFromItem_Click))

        ' The label is added to the strip just before the text box, so it sits to the box's left.
        Dim SearchLabel = New System.Windows.Forms.ToolStripLabel("Find Target star:")

        ' TextBox For Searching:
        With searchTextBox
            .Name = "SearchTextBox"
            ' With AutoSize left on, the ToolStripTextBox would size itself and ignore the Width
            ' set on the next line.
            .AutoSize = False
            .Width = Base.SX(180)
            .Control.MinimumSize = New Size(.Width, 0) ' Mono lays the box out at its text box's preferred width (0), not at Width
            ' Enter does not search inside the KeyDown event. It queues SearchFunction through
            ' BeginInvoke, so the search runs after this key event has finished. SuppressKeyPress
            ' keeps the Enter key press from reaching the text box.
            AddHandler .KeyDown, Sub(sender, e)
                                     If e.KeyCode = Keys.Enter Then
                                         ' The trimmed text is captured now, so the queued search
                                         ' uses the text as it was when Enter was pressed, even if
                                         ' the box changes before the call runs.
                                         Dim SearchTerm As String = searchTextBox.Text.Trim
                                         ' Owner is the ToolStrip that hosts the box once it has
                                         ' been added to MenuStrip1 below. These handlers can only
                                         ' fire after that, when the box is on screen.
                                         searchTextBox.Owner.BeginInvoke(
                                           DirectCast(Sub()
                                                          SearchFunction(SearchTerm)
                                                      End Sub, MethodInvoker))
                                         e.SuppressKeyPress = True
                                         e.Handled = True
                                     End If
                                 End Sub
            ' Leaving the box also queues a search. Pressing Enter and then moving focus elsewhere
            ' therefore runs SearchFunction twice with the same term.
            AddHandler .Leave, Sub(sender, e)
                                   Dim SearchTerm As String = searchTextBox.Text.Trim
                                   searchTextBox.Owner.BeginInvoke(
                                              DirectCast(Sub()
                                                             SearchFunction(SearchTerm)
                                                         End Sub, MethodInvoker))
                               End Sub

            ' Suggestions come only from searchTextBoxStringCollection, as it stands when the user
            ' types.
            .AutoCompleteMode = AutoCompleteMode.SuggestAppend
            .AutoCompleteSource = AutoCompleteSource.CustomSource
            .AutoCompleteCustomSource = searchTextBoxStringCollection
        End With

        ' File is added first, so Edit lands at Items(1), which is where UpdateMenuStripItems
        ' looks for it.
        MenuStrip1.Items.Add(file)
        MenuStrip1.Items.Add(edit)
        MenuStrip1.Items.Add(filter)
        MenuStrip1.Items.Add(sort)
        MenuStrip1.Items.Add(New ToolStripSeparator())
        MenuStrip1.Items.Add(SearchLabel)
        MenuStrip1.Items.Add(searchTextBox)
        MenuStrip1.Dock = System.Windows.Forms.DockStyle.Top
        ' Setting MainMenuStrip marks this as the form's menu. AllowMerge = False keeps its items
        ' out of any ToolStrip merging. The strip only appears once Controls.Add runs.
        Me.MainMenuStrip = MenuStrip1
        MenuStrip1.AllowMerge = False
        Me.Controls.Add(MenuStrip1)

    End Sub

    ''' <summary>
    ''' Takes Copy and Paste from the Edit menu by index. When MultipleRowsSelected is True, Copy's
    ''' Ref Stars, Check Star, Comp Stars and Comment are disabled and the first entry reads "ID
    ''' Cards"; with the default False they are enabled and it reads "ID Card". The Paste entries
    ''' follow their clipboards regardless of selection. Any exception, such as a cast failing after
    ''' the menu layout changes, is swallowed and leaves the menu as it was.
    ''' </summary>
    Private Sub UpdateMenuStripItems(Optional MultipleRowsSelected As Boolean = False)
        Try
            ' The item is cast straight to ToolStripMenuItem. Index 1 holds Edit only because
            ' SetupMenuStrip adds File first.
            Dim EditItem As ToolStripMenuItem = MenuStrip1.Items(1)
            Dim EditCopyMenu As ToolStripMenuItem = EditItem.DropDownItems(0)
            ' Find out if there's only one row selected. If only one row selected, then enable "Copy single line" (ID Card)
            '   If more than one row selected, then ID Cards should read "ID Cards" instead of "ID Card".
            EditCopyMenu.DropDownItems.Item(2).Enabled = Not MultipleRowsSelected
            ' Indexes 1 and 5 are separators and are never touched. Index 2 and index 4 are the
            ' Ref Stars and Comp Stars submenus, so disabling one blocks both of its children.
            EditCopyMenu.DropDownItems.Item(3).Enabled = Not MultipleRowsSelected
            EditCopyMenu.DropDownItems.Item(4).Enabled = Not MultipleRowsSelected
            EditCopyMenu.DropDownItems.Item(6).Enabled = Not MultipleRowsSelected
            If MultipleRowsSelected Then
                ' SetupMenuStrip labels this entry "ID Cards". Once this method has run with a
                ' single selection, it reads "ID Card".
                EditCopyMenu.DropDownItems.Item(0).Text = "ID Cards"
            Else
                EditCopyMenu.DropDownItems.Item(0).Text = "ID Card"
            End If
            Dim EditPasteMenu As ToolStripMenuItem = EditItem.DropDownItems(1)
            ' Each Paste entry is enabled from Base.IsSomething on its matching clipboard field:
            ' ID cards, Ref Stars, Check Star, Comp Stars and Comment, at indexes 0, 2, 3, 4 and
            ' 6.
            EditPasteMenu.DropDownItems.Item(0).Enabled = Base.IsSomething(IDCardsClipboard)
            EditPasteMenu.DropDownItems.Item(2).Enabled = Base.IsSomething(RefStarsClipboard)
            EditPasteMenu.DropDownItems.Item(3).Enabled = Base.IsSomething(CheckStarClipboard)
            EditPasteMenu.DropDownItems.Item(4).Enabled = Base.IsSomething(CompStarsClipboard)
            EditPasteMenu.DropDownItems.Item(6).Enabled = Base.IsSomething(CommentClipboard)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Clears both the current database name and the stored database path, persists that, then
    ''' drops the loaded cards and rebinds with Nothing. The recent-files list is left as it is.
    ''' </summary>
    Private Sub fileNewItem_Click(sender As Object, e As EventArgs)
        Try
            ' First set database file to nothing:
            PhotoRT.CurrentDataBaseName = ""
            PhotoRT.PM.MainLevel.LatestVariableStarsDatabase = ""
            ' The emptied path is written out straight away, so the stored setting no longer names
            ' the previous database.
            PhotoRT.PM.WriteMemoryToFile(False)
            ' Then update ID Card list
            mIDCardsInManager = Nothing
            UpdateBindings(Nothing)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' The dialog sits in a Using block, so it is disposed whether or not a file is chosen. The
    ''' recent-files entry is added outside the mDatabaseLoadFailed check, so it is recorded even
    ''' when the load reported an invalid file.
    ''' </summary>
    Private Sub fileOpenItem_Click(sender As Object, e As EventArgs)
        Try
            Using openFileDialog1 As New System.Windows.Forms.OpenFileDialog()
                openFileDialog1.Title = "Open Variable Star Database"
                openFileDialog1.InitialDirectory = variableStarDbFolder
                openFileDialog1.Filter = "Variable Star Databases (*.xml)|*.xml"
                openFileDialog1.DefaultExt = "xml"
                openFileDialog1.Multiselect = False
                If (openFileDialog1.ShowDialog() = DialogResult.OK) Then
                    ' No SkipBindings argument is passed, so the loader binds the cards itself and
                    ' returns Nothing. The return value is ignored here.
                    LoadDatabaseIDCards(openFileDialog1.FileName)
                    ' Everytime the form loads, the last column could get stretched to the datagridview's width.
                    '   If so, make sure that it won't get stretched to the actual DGV width, but instead change the form width
                    '   to the DGV width needed to display all columns:
                    AdaptFormWidthToDGVWidth()
                    ' The path is remembered only after the load call returns, and only if that
                    ' load did not report an invalid database.
                    If Not mDatabaseLoadFailed Then
                        PhotoRT.PM.MainLevel.LatestVariableStarsDatabase = openFileDialog1.FileName
                        PhotoRT.PM.WriteMemoryToFile(False)
                    End If
                    ' The entry is the path without its extension: Stars\Mira.xml is recorded as
                    ' Stars\Mira.
                    MRUFileList.AddFile(IO.Path.Combine(IO.Path.GetDirectoryName(openFileDialog1.FileName), IO.Path.GetFileNameWithoutExtension(openFileDialog1.FileName)))
                End If
            End Using
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Reset to False at the start of every LoadDatabaseIDCards call and set True only in its
    ''' Catch. fileOpenItem_Click reads it once the call returns.
    ''' </summary>
    Private mDatabaseLoadFailed As Boolean = False
    ''' <summary>
    ''' Reads the database file as an XML-serialized List(Of String) of target names. It loads all
    ''' cards from the active folder and the Inactives folder, keeps those whose TargetName is
    ''' listed, and returns them merged and sorted by name. For example, a list {"RR Lyr","SS Cyg"}
    ''' with RR Lyr and X Her in the active folder and SS Cyg in Inactives yields RR Lyr (active)
    ''' then SS Cyg (inactive); X Her is dropped. A listed name with no card simply does not appear.
    ''' With SkipBindings the list is returned; otherwise it is bound and Nothing is returned, and
    ''' Nothing is also returned on failure.
    ''' </summary>
    Private Function LoadDatabaseIDCards(FilePath As String, Optional SkipBindings As Boolean = False) As List(Of IDCard)
        Try
            mDatabaseLoadFailed = False
            Dim IDCardCollection As List(Of String)
            Base.WaitCursor(True)
            Dim DeSerializer = New System.Xml.Serialization.XmlSerializer(GetType(List(Of String)))
            Using FS As FileStream = New FileStream(FilePath, FileMode.Open, FileAccess.Read)
                ' Because of the Using block, the stream is closed before any card is read. A file
                ' that is not a serialized string list makes Deserialize throw, which leads to the
                ' "not a valid Phoranso database" message.
                IDCardCollection = DirectCast(DeSerializer.Deserialize(FS), List(Of String))
            End Using
            Dim ActivePath As String = IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Phoranso", "IDCards")
            Dim ActiveIDCards As List(Of IDCard) = IDCardReaderFast.LoadAllIDCardsParallel(ActivePath)
            ' List.Contains is a linear scan, so the cost of this filter grows with the number of
            ' names times the number of cards.
            ActiveIDCards.RemoveAll(Function(x) Not IDCardCollection.Contains(x.TargetName))
            Dim InactivePath As String = IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Phoranso", "IDCards", "Inactives")
            Dim InactiveIDCards As List(Of IDCard) = IDCardReaderFast.LoadAllIDCardsParallel(InactivePath)
            InactiveIDCards.RemoveAll(Function(x) Not IDCardCollection.Contains(x.TargetName))
            ' Set the ID Card.Active flag depending on whether the ID Card is in the Active or in the Inactive path:
            InactiveIDCards.ForEach(Sub(card) card.Active = False)
            Dim JoinedCards = ActiveIDCards.Concat(InactiveIDCards)
            ' Concat does not remove duplicates, so a name present in both folders appears twice,
            ' side by side after sorting.
            Dim IDCardsFromDatabase As List(Of IDCard) = JoinedCards.OrderBy(Function(card) card.TargetName).ToList()
            ' The early return leaves PhotoRT.CurrentDataBaseName and the bound list untouched, so
            ' callers can read a database without switching the grid to it.
            If SkipBindings Then
                Base.WaitCursor(False)
                Return IDCardsFromDatabase
            End If
            PhotoRT.CurrentDataBaseName = IO.Path.GetFileNameWithoutExtension(FilePath)
            UpdateBindings(IDCardsFromDatabase)
            Base.WaitCursor(False)
            Return Nothing
        Catch ex As Exception
            ' This also runs if UpdateBindings throws. The flag then stops fileOpenItem_Click from
            ' storing the path as the latest database.
            mDatabaseLoadFailed = True
            Base.WaitCursor(False)
            MsgBox(FilePath + " is not a valid Phoranso database", MsgBoxStyle.Exclamation,
                   "Phoranso " + Base.ConvertPhoransoProductVersionToAutoUpdaterVersion())
        End Try
    End Function
    ''' <summary>
    ''' Hands off to a parameterless method so the same open-master steps can run without event
    ''' arguments.
    ''' </summary>
    Private Sub fileOpenMasterItem_Click(sender As Object, e As EventArgs)
        fileOpenMasterItem_ClickInt()
    End Sub
    ''' <summary>
    ''' Unlike File &gt; Open, this keeps no failure flag. LoadMasterDatabaseIDCards swallows its
    ''' own errors, so "Master" is stored as the latest database and added to the recent list even
    ''' when loading threw.
    ''' </summary>
    Private Sub fileOpenMasterItem_ClickInt()
        Try
            LoadMasterDatabaseIDCards()
            ' Everytime the form loads, the last column could get stretched to the datagridview's width.
            '   If so, make sure that it won't get stretched to the actual DGV width, but instead change the form width
            '   to the DGV width needed to display all columns:
            AdaptFormWidthToDGVWidth()
            PhotoRT.PM.MainLevel.LatestVariableStarsDatabase = "Master"
            PhotoRT.PM.WriteMemoryToFile(False)
            MRUFileList.AddFile("Master")
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' The master set is every card in both folders with no name filter, marked and sorted the same
    ''' way as in LoadDatabaseIDCards. A failure only restores the cursor, with no message.
    ''' </summary>
    Private Sub LoadMasterDatabaseIDCards()
        Try
            Base.WaitCursor(True)
            Dim ActivePath As String = IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Phoranso", "IDCards")
            Dim ActiveIDCards As List(Of IDCard) = IDCardReaderFast.LoadAllIDCardsParallel(ActivePath)

            Dim InactivePath As String = IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Phoranso", "IDCards", "Inactives")
            Dim InactiveIDCards As List(Of IDCard) = IDCardReaderFast.LoadAllIDCardsParallel(InactivePath)
            ' Set the ID Card.Active flag depending on whether the ID Card is in the Active or in the Inactive path:
            InactiveIDCards.ForEach(Sub(card) card.Active = False)
            Dim JoinedCards = ActiveIDCards.Concat(InactiveIDCards)
            Dim IDCardsFromDatabase As List(Of IDCard) = JoinedCards.OrderBy(Function(card) card.TargetName).ToList()

            PhotoRT.CurrentDataBaseName = "Master"
            UpdateBindings(IDCardsFromDatabase)
            Base.WaitCursor(False)
        Catch ex As Exception
            Base.WaitCursor(False)
        End Try

    End Sub
    ''' <summary>
    ''' Saves only the target names of the items in bs, cast to IDCard, not the cards themselves.
    ''' The cards stay as files in the IDCards folders.
    ''' </summary>
    Private Sub fileSaveItem_Click(sender As Object, e As EventArgs)
        Try
            Base.WaitCursor(True)
            ' Base.Wait(1.1, False) runs before bs is read.
            Base.Wait(1.1, False)
            Dim FilteredIDCards As List(Of IDCard) = bs.Cast(Of IDCard).ToList
            Dim IDCardsToStoreName As List(Of String) = New List(Of String)()
            ' Blank or whitespace names are skipped, while duplicates are kept. For example, three
            ' cards, one with an empty name, write two names.
            For Each card In FilteredIDCards
                If Not String.IsNullOrWhiteSpace(card.TargetName) Then
                    IDCardsToStoreName.Add(card.TargetName)
                End If
            Next
            Dim Serializer As Xml.Serialization.XmlSerializer
            Serializer = New Xml.Serialization.XmlSerializer(GetType(List(Of String)))

            ' FileMode.Create truncates any existing file. The master database has no file of its
            ' own, so nothing is written for it. After File > New the path is empty, so this
            ' throws and the failure is reported below.
            If PhotoRT.PM.MainLevel.LatestVariableStarsDatabase <> "Master" Then
                ' The file's contents become exactly the serialized list built above, replacing
                ' whatever it held before.
                Using FS As FileStream = New FileStream(PhotoRT.PM.MainLevel.LatestVariableStarsDatabase, FileMode.Create)
                    Serializer.Serialize(FS, IDCardsToStoreName)
                End Using
            End If
            ' When the current database is "Master", the method ends here with only the cursor
            ' restored and no message shown.
            Base.WaitCursor(False)
        Catch ex As Exception
            ' The message includes the exception text, such as the error raised when the stored
            ' path is empty.
            Base.WaitCursor(False)
            ' Didn't save
            MsgBox("The database could not be saved: " + ex.Message, MsgBoxStyle.Exclamation,
                   "Phoranso " + Base.ConvertPhoransoProductVersionToAutoUpdaterVersion())
        End Try
    End Sub

#End Region
End Class
