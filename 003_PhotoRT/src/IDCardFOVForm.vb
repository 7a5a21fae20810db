' Lists every ID card whose target falls in the field of view of the parent IDCardForm's solved
' FITS image, one grid row per card, and lets the user activate, deactivate, delete, export or
' request an AUID for the selected cards. Initialize must run first: it sets ParentIDCardForm,
' builds the grid once and then fills it, with active cards placed before inactive ones. Each
' action finds the selected rows, acts on the card's xml and png files and the cards held by
' PhotoRT.mIDCardsMemory, then updates or refills the grid. Option Compare Text makes every string
' "=" in this file ignore case, so a Status of "active" also counts as "Active".
Option Compare Text

Imports PhotoRT.APR

Public Class IDCardFOVForm

    ''' <summary>
    ''' Supplies the FITS file, star name and card lookup used when filling the grid. Its
    ''' FOVFormVisible flag is set while this form is open and cleared when it closes or finds no
    ''' cards.
    ''' </summary>
    Public ParentIDCardForm As IDCardForm

    ''' <summary>
    ''' Guards DGV_Initialize so a second Initialize call does not add the columns, menu items or
    ''' handlers again.
    ''' </summary>
    Private DGV_Initialized As Boolean = False

    Private mClosing As Boolean = False

    Private DGV_CMS As ContextMenuStrip = New ContextMenuStrip
    Private DGV_CMS_Copy As ToolStripMenuItem = New ToolStripMenuItem("Copy")

    ''' <summary>
    ''' Rebuilt on every fill as active cards followed by inactive ones. Rows can be fewer than
    ''' cards, because cards without an AUID/OID lookup or without ref stars get no row.
    ''' </summary>
    Private ListOfMatchingIDCards As List(Of IDCard) = New List(Of IDCard)

    ''' <summary>
    ''' Kept as fields so DGV_Initialize inserts these exact column objects at indexes 9 and 11.
    ''' </summary>
    Dim RefStarsComboCol As DataGridViewComboBoxColumn = New DataGridViewComboBoxColumn
    Dim CompStarsComboCol As DataGridViewComboBoxColumn = New DataGridViewComboBoxColumn

    Private IDCardExportForm As IDCardExportForm

    Private Sub Form_Loading(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.StartPosition = FormStartPosition.Manual
            Dim point As Point = New Point(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)
            ' The form's top-left corner is placed at the primary screen's far corner, which keeps
            ' it out of view until DGV_Initialize places it beside the parent form.
            Me.Location = point

            Me.MdiParent = PhotoRT
            PhotoRT.UpdateMainMenuItemsVisibility()
            HandleClickRecursive(Me)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Clicking any control, at any depth, raises the form, because child controls do not pass
    ''' their clicks on to the form.
    ''' </summary>
    Protected Sub HandleClickRecursive(Container As Control)
        AddHandler Container.Click, AddressOf Control_Click
        For Each ctl As Control In Container.Controls
            AddHandler ctl.Click, AddressOf Control_Click
            HandleClickRecursive(ctl)
        Next
    End Sub

    Private Sub Control_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.BringToFront()
    End Sub

    Private Sub Form_Close(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            WaitCursor(False)
            ' Clears the parent's flag so the parent knows this window is no longer open.
            ParentIDCardForm.FOVFormVisible = False
            mClosing = True
            CollectMemory()
        Catch ex As Exception
            ' Code to handle any exception that occurs within the try block.
        End Try
    End Sub

    Private Sub Form_Activate(sender As Object, e As EventArgs) Handles MyBase.Activated
        PhotoRT.ExtendedBringToFront(Me)
    End Sub

    Private Sub Form_ResizeEnd(sender As Object, e As EventArgs) Handles MyBase.ResizeEnd
        Try
        Catch ex As Exception
            ' Code to handle any exception that occurs within the try block.
        End Try
    End Sub


    Private Sub Form_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Caps the height at SY(550) and the width at SX(1220). The grid fills the space left
        ' after borders, caption and Panel1, and Panel1 sits directly below it.
        Me.Height = Min(Me.Height, SY(550))

        Dim BTHeight As Integer = SystemInformation.BorderSize.Height + SystemInformation.FrameBorderSize.Height + SystemInformation.CaptionHeight + SY(6)

        DGV.Height = Me.Height - BTHeight - Panel1.Height - SX(10)
        Panel1.Top = DGV.Height

        If Me.Width > SX(1220) Then Me.Width = SX(1220)
        DGV.Width = Me.Width - SX(16)
        Panel1.Width = Me.Width

        Dim ListOfButtons As List(Of Button) = New List(Of Button)
        ListOfButtons.Add(Activate_Btn)
        ListOfButtons.Add(Deactivate_Btn)
        ListOfButtons.Add(RequestAUID_Btn)
        ListOfButtons.Add(Delete_Btn)
        ListOfButtons.Add(Export_DDBtn)
        DistributeButtonsHorizontally(Me, Panel1, ListOfButtons, SX(110))
    End Sub

    Private Sub Form_ResizeBegin(sender As Object, e As EventArgs) Handles MyBase.ResizeBegin
        Try
            PhotoRT.ExtendedBringToFront(Me)
        Catch ex As Exception
            ' Code to handle any exception that occurs within the try block.
        End Try
    End Sub


    ''' <summary>
    ''' Order matters: the parent must be set before DGV_Initialize, which places this form relative
    ''' to the parent, and before DGV_Populate, which reads the parent's FITS file. Sizing runs
    ''' last, once rows exist. Any exception stops the sequence silently.
    ''' </summary>
    Public Sub Initialize(ByVal mParentIDCardForm As IDCardForm)
        Try
            ParentIDCardForm = mParentIDCardForm
            ParentIDCardForm.FOVFormVisible = True

            Initialize_Export_DDBTN()

            ' DGV
            DGV_Initialize()
            DGV_Populate()
            DGV_CalculateHeight()
            DGV_CalculateWidth()

            Me.DGV.ClearSelection()

        Catch ex As Exception
            ' Code to handle any exception that occurs within the try block.
        End Try
    End Sub

    ''' <summary>
    ''' Each menu item is bound to a handler by its method name through AddContextMenuItem. Renaming
    ''' either handler leaves its item in the menu with no click action.
    ''' </summary>
    Private Sub Initialize_Export_DDBTN()
        Dim parentMenu As New ContextMenuStrip()
        ' Set the ContextMenuStrip property of the Export_DDBtn object to the parentMenu object
        Export_DDBtn.ContextMenuStrip = parentMenu
        AddContextMenuItem(parentMenu, "To folder...", "Export_ToFolder_Handler")
        AddContextMenuItem(parentMenu, "To zip file...", "Export_ToZipFile_Handler")
    End Sub

    Private Sub Export_ToFolder_Handler(sender As Object, e As EventArgs)
        Try
            IDCardExportForm = New IDCardExportForm
            ParentChildWindowPlacement(Me, IDCardExportForm, eWindowPlacementMethod.cCenteredPlacement)
            ' False asks the export form for a folder export; the zip handler passes True. The
            ' field keeps only the most recently opened export form.
            IDCardExportForm.Initialize(False)
            IDCardExportForm.Show()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Export_ToZipFile_Handler(sender As Object, e As EventArgs)
        Try
            IDCardExportForm = New IDCardExportForm
            ParentChildWindowPlacement(Me, IDCardExportForm, eWindowPlacementMethod.cCenteredPlacement)
            IDCardExportForm.Initialize(True)
            IDCardExportForm.Show()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' GetMethod with NonPublic Or Instance finds only private or protected instance methods, so
    ''' the handlers must stay non-public and non-shared. If no method matches, the item is still
    ''' added but does nothing when clicked.
    ''' </summary>
    Private Sub AddContextMenuItem(parentMenu As ContextMenuStrip, displayText As String, handlerName As String)
        Dim subMenuItem As ToolStripMenuItem
        subMenuItem = New ToolStripMenuItem(displayText, Nothing, Nothing, displayText)
        Dim eventHandler As EventHandler

        ' Find the event handler method by name
        Dim handlerMethod As Reflection.MethodInfo = Me.GetType().GetMethod(handlerName, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        If handlerMethod IsNot Nothing Then
            ' Create a new EventHandler delegate and assign it to the Click event
            eventHandler = New EventHandler(Sub(sender As Object, e As EventArgs) handlerMethod.Invoke(Me, New Object() {sender, e}))
            AddHandler subMenuItem.Click, eventHandler
        End If
        parentMenu.Items.Add(subMenuItem)
    End Sub

    Private Sub DGV_CalculateHeight()
        Dim BTHeight As Integer = SystemInformation.BorderSize.Height + SystemInformation.FrameBorderSize.Height + SystemInformation.CaptionHeight + SY(6)

        DGV.Height = Me.Height - BTHeight - Panel1.Height - SX(10)

        ' Runs before DGV_CalculateWidth, so it uses the form's width at that moment. The current
        ' height becomes the minimum height, so the form can grow but not shrink vertically.
        Me.MinimumSize = New System.Drawing.Size(Me.Width - SX(455), Me.Height)
    End Sub

    Private Sub DGV_CalculateWidth()
        ' When the width is supposed to be automatically calculated based on the datagridview columns' widths, the problem is that the datagridview width
        ' is automatically calculated when items are added to it. As such, there is no known count of all items in the datagridview and no known width
        ' so as to automatically set the width of the containing form to the datagridview width.
        ' As a consequence, the form width is set manually at the beginning and the datagridview width is computed as follows 
        ' Hence, all width calculation in DGV_CalculateWidth is done manually (no auto width setting from datagridview)

        Me.Width = SX(718)
        ' Setting Me.Width also raises Resize, which applies the same grid and panel widths and
        ' lays out the buttons again.
        DGV.Width = Me.Width - SX(16)
        Panel1.Width = Me.Width
    End Sub

    Private Sub DGV_Initialize()
        Try

            If DGV_Initialized Then
                Exit Sub
            End If

            '   Create CMS for DGV
            Dim i As Integer
            DGV_CMS.Items.AddRange(New ToolStripItem() {DGV_CMS_Copy})

            AddHandler DGV.CellValueChanged, AddressOf DGV_CellValueChanged
            AddHandler DGV.CurrentCellDirtyStateChanged, AddressOf DGV_CellDirtyChanged
            AddHandler DGV_CMS_Copy.Click, AddressOf DGV_CopyCell

            With DGV
                .ContextMenuStrip = DGV_CMS
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .AllowUserToResizeColumns = True
                .AllowUserToResizeRows = False
                .AllowUserToOrderColumns = False
                .MultiSelect = True
                ' With EditOnEnter, a single click on a RefStars or CompStars cell opens its
                ' drop-down list.
                .EditMode = DataGridViewEditMode.EditOnEnter
                .RowHeadersVisible = False
                .RowsDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                .RowTemplate.Height = SY(DGVRowHeight)
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                .ColumnHeadersVisible = True
                .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
                .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .Columns.Clear()
            End With

            ' Creates 11 text columns. The two combo columns inserted later raise the count to 13,
            ' giving 0 Name, 1 Status, 2 RA, 3 Dec, 4 Type, 5 MagRange, 6 Period, 7 AUID, 8 OID, 9
            ' RefStars, 10 CheckStar, 11 CompStars and 12 Comment. DGV_AddRow and the button
            ' handlers depend on these fixed indexes.
            DGV.ColumnCount = 11

            i = 0
            DGV.Columns(i).Name = "Name"
            DGV.Columns(i).HeaderText = DGV.Columns(i).Name
            DGV.Columns(i).ToolTipText = "Target name"
            DGV.Columns(i).Width = 160
            DGV.Columns(i).ReadOnly = True
            i = i + 1

            DGV.Columns(i).Name = "Status"
            DGV.Columns(i).HeaderText = DGV.Columns(i).Name
            DGV.Columns(i).ToolTipText = "Active or inactive target"
            DGV.Columns(i).Width = 50
            DGV.Columns(i).ReadOnly = True
            i = i + 1

            DGV.Columns(i).Name = "RA"
            DGV.Columns(i).HeaderText = "RA"
            DGV.Columns(i).ToolTipText = "RA (J2000.0) coordinate of target"
            DGV.Columns(i).Width = 80
            DGV.Columns(i).ReadOnly = True
            i = i + 1

            DGV.Columns(i).Name = "Dec"
            DGV.Columns(i).HeaderText = "Dec"
            DGV.Columns(i).ToolTipText = "Dec (J2000.0) coordinate of target"
            DGV.Columns(i).Width = 80
            DGV.Columns(i).ReadOnly = True
            i = i + 1

            DGV.Columns(i).Name = "Type"
            DGV.Columns(i).HeaderText = "Type"
            DGV.Columns(i).ToolTipText = "Variability type of target"
            DGV.Columns(i).Width = 60
            DGV.Columns(i).ReadOnly = True
            i = i + 1

            DGV.Columns(i).Name = "MagRange"
            DGV.Columns(i).HeaderText = "Mag range"
            DGV.Columns(i).ToolTipText = "Magnitude range of target"
            DGV.Columns(i).Width = 110
            DGV.Columns(i).ReadOnly = True
            i = i + 1

            DGV.Columns(i).Name = "Period"
            DGV.Columns(i).HeaderText = "Period (d)"
            DGV.Columns(i).ToolTipText = "Period of target"
            DGV.Columns(i).Width = 80
            DGV.Columns(i).ReadOnly = True
            i = i + 1

            DGV.Columns(i).Name = "AUID"
            DGV.Columns(i).HeaderText = "AUID"
            DGV.Columns(i).ToolTipText = "AAVSO UID"
            DGV.Columns(i).Width = 80
            DGV.Columns(i).ReadOnly = True
            i = i + 1

            DGV.Columns(i).Name = "OID"
            DGV.Columns(i).HeaderText = "OID"
            DGV.Columns(i).ToolTipText = "AAVSO OID"
            DGV.Columns(i).Width = 80
            DGV.Columns(i).ReadOnly = True
            ' The OID stays hidden but is still read by RequestAUID_Btn_Click to build the
            ' request.
            DGV.Columns(i).Visible = False
            i = i + 1

            RefStarsComboCol.FlatStyle = FlatStyle.Flat
            ' Inserting at index 9 moves the remaining text columns one place right, so the next
            ' text column becomes index 10.
            DGV.Columns.Insert(i, RefStarsComboCol)

            ' Not read-only, so the user can open the list and pick an entry. DGV_CellDirtyChanged
            ' commits the pick immediately.
            DGV.Columns(i).Name = "RefStars"
            DGV.Columns(i).HeaderText = DGV.Columns(i).Name
            DGV.Columns(i).ToolTipText = "RefStars associated with Target Var"
            DGV.Columns(i).Width = 130
            i = i + 1

            DGV.Columns(i).Name = "CheckStar"
            DGV.Columns(i).HeaderText = "CheckStar"
            DGV.Columns(i).ToolTipText = "CheckStar associated with Target Var"
            DGV.Columns(i).Width = 120
            DGV.Columns(i).ReadOnly = True
            i = i + 1

            CompStarsComboCol.FlatStyle = FlatStyle.Flat
            ' Index 11: this pushes the last text column to index 12, which is named Comment
            ' below.
            DGV.Columns.Insert(i, CompStarsComboCol)

            DGV.Columns(i).Name = "CompStars"
            DGV.Columns(i).HeaderText = DGV.Columns(i).Name
            DGV.Columns(i).ToolTipText = "CompStars associated with Target Var"
            DGV.Columns(i).Width = 130
            i = i + 1

            DGV.Columns(i).Name = "Comment"
            DGV.Columns(i).HeaderText = "Comment"
            DGV.Columns(i).ToolTipText = "Comment"
            DGV.Columns(i).Width = 200
            DGV.Columns(i).ReadOnly = True

            Me.Show()
            ParentChildWindowPlacement(ParentIDCardForm, Me, eWindowPlacementMethod.cTopRightPlacement)

            DGV_Initialized = True

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Index of the next row DGV_AddRow writes. It also equals the number of complete rows, so
    ''' DGV_UpdateCells must reset it before refilling.
    ''' </summary>
    Private DGV_RowCounter As Integer = 0

    Private Sub DGV_Populate()
        Try
            Me.Show()
            WaitCursor(True)
            ' The title uses the star name if one was entered, otherwise the FITS file's name.
            If ParentIDCardForm.StarName_TB.Text = "" Then
                Me.Text = "ID Cards in FOV of " & ExtractFileNameFromPath(ParentIDCardForm.FitsFile.FileName)
            Else
                Me.Text = "ID Cards in FOV of " & ParentIDCardForm.StarName_TB.Text
            End If

            Dim ListOfMatchingIDCardsActive As List(Of IDCard) = New List(Of IDCard)
            Dim ListOfMatchingIDCardsInactive As List(Of IDCard) = New List(Of IDCard)
            ' A failure in the active lookup ends the whole fill through the outer Catch. A
            ' failure in the inactive lookup only leaves that list empty.
            ParentIDCardForm.RetrieveListOfMatchingIDCards(ParentIDCardForm.FitsFile.Solver, ListOfMatchingIDCardsActive, True)
            Try
                ParentIDCardForm.RetrieveListOfMatchingIDCards(ParentIDCardForm.FitsFile.Solver, ListOfMatchingIDCardsInactive, False)
            Catch ex1 As Exception
            End Try

            ' Set the 'active' property of inactive list to false. This is essential for the ID Card drawing to know
            ' what color (green or red) border to draw the ID Card with.
            For Each IDCard As IDCard In ListOfMatchingIDCardsInactive
                IDCard.Active = False
            Next

            ' Concat the two lists. Note that it is required to re-initialize the Concat output as a new List(Of IDCard) item because lists .ToList (which returns a list) 
            ' do not create new .ToList elements. .ToList just returns the original List object (in this case, the ListOfMatchingIDCardsActive list). 
            ' This is why changes to the ListOfMatchingIDCards list reflect in the ListOfMatchingIDCardsActive list. As a list can't be a subset of itself, changes are reflected.
            ' As a result, new lists have to be initialized from the .ToList list.

            ListOfMatchingIDCards = ListOfMatchingIDCardsActive.Concat(ListOfMatchingIDCardsInactive).ToList
            ' With no cards at all, the form hides, warns, clears the parent's flag and closes
            ' itself instead of showing an empty grid.
            If ListOfMatchingIDCards.Count = 0 Then
                WaitCursor(False)
                Me.Hide()
                MsgBox("No matching ID Cards found", MsgBoxStyle.Exclamation, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                ParentIDCardForm.FOVFormVisible = False
                Me.Close()
                Exit Sub
            End If

            ' For every matching ID Card, place its information in DGV.

            For Each IDCard As IDCard In ListOfMatchingIDCards
                Dim TargetName As String = IDCard.TargetName
                ' RAd is in degrees and is divided by 15 to give hours, for example 180° becomes
                ' 12 h. DEd is passed to the same formatter undivided, so Dec stays in degrees.
                Dim TargetRA As String = PrettyPrintRA(Hours_Double_To_HHMMSS_String(IDCard.TargetStar.RAd / 15, 2), True, 2)
                Dim TargetDec As String = PrettyPrintDeg(Hours_Double_To_HHMMSS_String(IDCard.TargetStar.DEd, 2), True, 2)
                Dim TargetVarType As String = IDCard.VariabilityType

                Dim TargetMag_Min As String = IDCard.MinMag
                ' Magnitude text can carry an HTML-escaped less-than. For example, "&lt;14.0"
                ' becomes "<14.0".
                TargetMag_Min = Replace(TargetMag_Min, "&lt;", "<")
                Dim TargetMag_Max As String = IDCard.MaxMag
                TargetMag_Max = Replace(TargetMag_Max, "&lt;", "<")
                ' The range is shown as MaxMag first, then MinMag, for example "12.5 - <14.0".
                Dim TargetMag_Range As String = TargetMag_Max & " - " & TargetMag_Min

                Dim TargetPeriod As String = IDCard.Period

                Dim RefStars As List(Of PhotometricStar) = IDCard.ListOfRefStars
                ' The list held here is the card's comp stars despite the variable name. It fills
                ' the CompStars drop-down, while CheckStar_ID fills column 10.
                Dim CheckStar As List(Of PhotometricStar) = IDCard.ListOfCompStars
                Dim CheckStar_ID As String = IDCard.CheckStar.ID
                CheckStar_ID = UCAC4NameConverter(CheckStar_ID)

                Dim IDCardComment As String = IDCard.Comment

                Dim RefStarsStrings As List(Of String) = New List(Of String)
                For Each Star As PhotometricStar In RefStars
                    RefStarsStrings.Add(UCAC4NameConverter(Star.ID))
                Next

                Dim CompStarsStrings As List(Of String) = New List(Of String)
                For Each Star As PhotometricStar In CheckStar
                    CompStarsStrings.Add(UCAC4NameConverter(Star.ID))
                Next

                Dim Status As String = "Active"
                Dim AUID As String
                Dim OID As String
                ' A card whose AUID/OID lookup returns False gets no row, so the row count can be
                ' smaller than ListOfMatchingIDCards.
                If Not AAVSO_GetAUIDandOID(TargetName, AUID, OID) Then
                    Continue For
                End If
                ' "--" marks a target without an AUID. RequestAUID_Btn_Click looks for exactly
                ' this marker to decide which rows to send.
                If AUID = "" Then AUID = "--"
                If Not IDCard.Active Then Status = "Inactive"

                DGV_AddRow(TargetName, Status, TargetRA, TargetDec, TargetVarType, TargetMag_Range, TargetPeriod, AUID, OID, RefStarsStrings, CheckStar_ID, CompStarsStrings, IDCardComment)
            Next
            WaitCursor(False)
        Catch ex As Exception
            WaitCursor(False)
        End Try
    End Sub

    ''' <summary>
    ''' Resetting the counter makes the first DGV_AddRow set RowCount to 1, which drops all earlier
    ''' rows before the grid is rebuilt from fresh lookups.
    ''' </summary>
    Public Sub DGV_UpdateCells()
        DGV_RowCounter = 0
        DGV_Populate()
    End Sub

    Private Sub DGV_AddRow(Name As String, Status As String, RAs As String, DEs As String, VarType As String, MagRange As String, Period As String, AUID As String, OID As String, RefStarsStrings As List(Of String), CheckStarId As String, CompStarsStrings As List(Of String), Comment As String)

        Try
            ' Sets the grid to exactly the rows already written plus this new one. For example,
            ' with the counter at 3 the grid gets 4 rows, and row 3 is filled.
            DGV.RowCount = DGV_RowCounter + 1
            DGV.Rows(DGV_RowCounter).Cells(0).Value = Name
            DGV.Rows(DGV_RowCounter).Cells(1).Value = Status
            DGV.Rows(DGV_RowCounter).Cells(2).Value = RAs
            DGV.Rows(DGV_RowCounter).Cells(3).Value = DEs
            DGV.Rows(DGV_RowCounter).Cells(4).Value = VarType
            DGV.Rows(DGV_RowCounter).Cells(5).Value = MagRange
            DGV.Rows(DGV_RowCounter).Cells(6).Value = Period
            DGV.Rows(DGV_RowCounter).Cells(7).Value = AUID
            DGV.Rows(DGV_RowCounter).Cells(8).Value = OID

            '' initialize listbox and update datagridview combobox with a new instance:
            Dim RefComboBox As New DataGridViewComboBoxCell()
            ' The New cell above is replaced straight away. The cell actually edited is the grid's
            ' own combo cell in column 9.
            RefComboBox = DGV.Rows(DGV_RowCounter).Cells(9)
            ' The value is cleared before the items, so the cell never holds a value from an
            ' earlier fill that is missing from its new item list.
            RefComboBox.Value = Nothing
            RefComboBox.Items.Clear()

            For Each RefStar As String In RefStarsStrings
                RefComboBox.Items.Add(RefStar)
            Next

            ' With no ref stars, Items(0) throws and the outer Catch ends the row early. The
            ' Catch removes the partial row and DGV_RowCounter is not advanced, so the next card
            ' takes its place.
            RefComboBox.Value = RefComboBox.Items(0)
            DGV.Rows(DGV_RowCounter).Cells(10).Value = CheckStarId
            Dim CompComboBox As New DataGridViewComboBoxCell()
            CompComboBox = DGV.Rows(DGV_RowCounter).Cells(11)
            CompComboBox.Value = Nothing
            CompComboBox.Items.Clear()
            For Each CompStar As String In CompStarsStrings
                CompComboBox.Items.Add(CompStar)
            Next
            Try
                ' Unlike the ref stars, an empty comp-star list is tolerated here: the row is kept
                ' and the CompStars cell stays blank.
                CompComboBox.Value = CompComboBox.Items(0)
            Catch exCompCountZero As Exception
            End Try
            DGV.Rows(DGV_RowCounter).Cells(12).Value = Comment
            DGV_RowCounter += 1

        Catch ex As Exception
            DGV.RowCount = DGV_RowCounter
        End Try

    End Sub

    ''' <summary>
    ''' Cell under the last right-click, used by the Copy menu item. Both start at 0 until the first
    ''' right-click on a data cell.
    ''' </summary>
    Dim RowSelected As Integer
    Dim ColSelected As Integer

    Private Sub DGV_CellMouseEnter(sender As Object, e As DataGridViewCellEventArgs) Handles DGV.CellMouseEnter
        DGV.ShowCellToolTips = True
    End Sub

    Private Sub DGV_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DGV.CellMouseDown
        If e.Button = MouseButtons.Right Then
            ' Clicks on header cells (index -1) are ignored, so the previous position is kept.
            If Not e.RowIndex = -1 AndAlso Not e.ColumnIndex = -1 Then

                RowSelected = e.RowIndex
                ColSelected = e.ColumnIndex

            End If
        End If
    End Sub

    Private Sub DGV_CopyCell(sender As Object, e As EventArgs)
        Try
            ' For a combo cell this copies the selected entry. An empty cell makes ToString throw,
            ' and the Catch leaves the clipboard unchanged.
            Clipboard.SetText(DGV.Rows(RowSelected).Cells(ColSelected).Value.ToString)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub DGV_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs)
    End Sub

    Private Sub DGV_CellDirtyChanged(sender As Object, e As EventArgs)
        ' Commits a combo selection as soon as it changes, instead of waiting for the user to
        ' leave the cell.
        If Me.DGV.IsCurrentCellDirty Then
            Me.DGV.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If

    End Sub

    Private Sub Delete_Click(sender As Object, e As EventArgs) Handles Delete_Btn.Click
        Try
            Dim List_Of_DGV_Rows_To_Delete As List(Of Integer) = New List(Of Integer)
            ' With FullRowSelect, each selected row contributes several cells, so Distinct is
            ' needed to get each row index once.
            For i As Integer = 0 To DGV.SelectedCells.Count - 1
                Dim RowIndex As Integer = DGV.SelectedCells(i).RowIndex       'select entire row - row index corresponds to ListOfXXXXXRefs index
                List_Of_DGV_Rows_To_Delete.Add(RowIndex)
            Next
            List_Of_DGV_Rows_To_Delete = List_Of_DGV_Rows_To_Delete.Distinct.ToList

            If List_Of_DGV_Rows_To_Delete.Count = 0 Then
                ' no cells selected from the datagridview. Do nothing.
                Exit Sub
            ElseIf List_Of_DGV_Rows_To_Delete.Count = 1 Then
                Dim Msg As MsgBoxResult = MsgBox(List_Of_DGV_Rows_To_Delete.Count.ToString & " ID Card will be deleted. This operation can not be undone. Do you want to proceed?", MsgBoxStyle.Critical + MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Warning")
                If Msg = MsgBoxResult.No Then Exit Sub
            Else
                Dim Msg As MsgBoxResult = MsgBox(List_Of_DGV_Rows_To_Delete.Count.ToString & " ID Cards will be deleted. This operation can not be undone. Do you want to proceed?", MsgBoxStyle.Critical + MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Warning")
                If Msg = MsgBoxResult.No Then Exit Sub
            End If
            WaitCursor(True)
            For Each RowIndex As Integer In List_Of_DGV_Rows_To_Delete
                Dim TargetName As String = DGV.Rows(RowIndex).Cells(0).Value
                Dim DGV_Status As String = DGV.Rows(RowIndex).Cells(1).Value
                Dim xml_File_Fullpath As String
                Dim png_File_Fullpath As String
                ' Active cards live directly in IDCardsFolder and inactive ones in its Inactives
                ' subfolder. The Status text, compared without regard to case, decides which
                ' folder is used.
                If DGV_Status = "Active" Then
                    xml_File_Fullpath = PhotoRT.IDCardsFolder & "\" & TargetName & ".xml"
                    png_File_Fullpath = PhotoRT.IDCardsFolder & "\" & TargetName & ".png"
                Else
                    xml_File_Fullpath = PhotoRT.IDCardsFolder & "\" & "Inactives" & "\" & TargetName & ".xml"
                    png_File_Fullpath = PhotoRT.IDCardsFolder & "\" & "Inactives" & "\" & TargetName & ".png"
                End If
                Try
                    ' Each file is deleted in its own Try, so a missing xml or png does not stop
                    ' the other deletion or the removal from mIDCardsMemory.
                    My.Computer.FileSystem.DeleteFile(xml_File_Fullpath)
                Catch ex As Exception

                End Try
                Try
                    My.Computer.FileSystem.DeleteFile(png_File_Fullpath)
                Catch ex As Exception

                End Try
                PhotoRT.mIDCardsMemory.DeleteIDCard(TargetName)
            Next
            ' Refills the grid from the card lookups, so deleted cards drop out and row indexes
            ' are renumbered.
            DGV_UpdateCells()
            WaitCursor(False)
        Catch ex As Exception
            WaitCursor(False)
        End Try
    End Sub

    Private Sub Activate_Btn_Click(sender As Object, e As EventArgs) Handles Activate_Btn.Click
        Try
            Dim List_Of_DGV_Rows_To_Switch As List(Of Integer) = New List(Of Integer)
            For i As Integer = 0 To DGV.SelectedCells.Count - 1
                Dim RowIndex As Integer = DGV.SelectedCells(i).RowIndex       'select entire row - row index corresponds to ListOfXXXXXRefs index
                List_Of_DGV_Rows_To_Switch.Add(RowIndex)
            Next
            List_Of_DGV_Rows_To_Switch = List_Of_DGV_Rows_To_Switch.Distinct.ToList
            If List_Of_DGV_Rows_To_Switch.Count = 0 Then
                ' no cells selected from the datagridview. Do nothing.
                Exit Sub
            End If
            WaitCursor(True)
            For Each RowIndex As Integer In List_Of_DGV_Rows_To_Switch
                Dim TargetName As String = DGV.Rows(RowIndex).Cells(0).Value
                Dim DGV_Status As String = DGV.Rows(RowIndex).Cells(1).Value
                ' Rows already Active are skipped, so selecting a mix of active and inactive rows
                ' moves only the inactive ones.
                If DGV_Status = "Active" Then
                    Continue For
                End If
                Dim xml_File_Fullpath_From As String = PhotoRT.IDCardsFolder & "\" & "Inactives" & "\" & TargetName & ".xml"
                Dim xml_File_Fullpath_To As String = PhotoRT.IDCardsFolder & "\" & TargetName & ".xml"
                Dim png_File_Fullpath_From As String = PhotoRT.IDCardsFolder & "\" & "Inactives" & "\" & TargetName & ".png"
                Dim png_File_Fullpath_To As String = PhotoRT.IDCardsFolder & "\" & TargetName & ".png"
                Try
                    ' The Status cell and the stored state change only if the xml move succeeds.
                    ' MoveFile throws if the target already exists or the source is missing.
                    My.Computer.FileSystem.MoveFile(xml_File_Fullpath_From, xml_File_Fullpath_To)
                    DGV.Rows(RowIndex).Cells(1).Value = "Active"
                    PhotoRT.mIDCardsMemory.UpdateIDCardState(TargetName, True)
                Catch ex As Exception
                End Try
                Try
                    ' The png is moved whether or not the xml move succeeded.
                    My.Computer.FileSystem.MoveFile(png_File_Fullpath_From, png_File_Fullpath_To)
                Catch ex As Exception
                End Try
                ' The grid is not repopulated, so ListOfMatchingIDCards keeps its old Active flags.
            Next
            WaitCursor(False)
        Catch ex As Exception
            WaitCursor(False)
        End Try
    End Sub

    Private Sub Deactivate_Btn_Click(sender As Object, e As EventArgs) Handles Deactivate_Btn.Click
        Try
            Dim List_Of_DGV_Rows_To_Switch As List(Of Integer) = New List(Of Integer)
            For i As Integer = 0 To DGV.SelectedCells.Count - 1
                Dim RowIndex As Integer = DGV.SelectedCells(i).RowIndex       'select entire row - row index corresponds to ListOfXXXXXRefs index
                List_Of_DGV_Rows_To_Switch.Add(RowIndex)
            Next
            List_Of_DGV_Rows_To_Switch = List_Of_DGV_Rows_To_Switch.Distinct.ToList
            If List_Of_DGV_Rows_To_Switch.Count = 0 Then
                ' no cells selected from the datagridview. Do nothing.
                Exit Sub
            End If
            WaitCursor(True)
            For Each RowIndex As Integer In List_Of_DGV_Rows_To_Switch
                Dim TargetName As String = DGV.Rows(RowIndex).Cells(0).Value
                Dim DGV_Status As String = DGV.Rows(RowIndex).Cells(1).Value
                ' Mirrors Activate_Btn_Click in reverse: files move from IDCardsFolder into
                ' Inactives, and rows already Inactive are skipped. The grid is again updated cell
                ' by cell rather than refilled.
                If DGV_Status = "Inactive" Then
                    Continue For
                End If
                Dim xml_File_Fullpath_From As String = PhotoRT.IDCardsFolder & "\" & "Inactives" & "\" & TargetName & ".xml"
                Dim xml_File_Fullpath_To As String = PhotoRT.IDCardsFolder & "\" & TargetName & ".xml"
                Dim png_File_Fullpath_From As String = PhotoRT.IDCardsFolder & "\" & "Inactives" & "\" & TargetName & ".png"
                Dim png_File_Fullpath_To As String = PhotoRT.IDCardsFolder & "\" & TargetName & ".png"
                Try
                    ' The Status cell and the stored state change only if this move succeeds.
                    My.Computer.FileSystem.MoveFile(xml_File_Fullpath_To, xml_File_Fullpath_From)
                    DGV.Rows(RowIndex).Cells(1).Value = "Inactive"
                    PhotoRT.mIDCardsMemory.UpdateIDCardState(TargetName, False)
                Catch ex As Exception
                End Try
                Try
                    My.Computer.FileSystem.MoveFile(png_File_Fullpath_To, png_File_Fullpath_From)
                Catch ex As Exception
                End Try
            Next
            WaitCursor(False)
        Catch ex As Exception
            WaitCursor(False)
        End Try
    End Sub

    Private Sub RequestAUID_Btn_Click(sender As Object, e As EventArgs) Handles RequestAUID_Btn.Click
        Try
            Dim List_Of_DGV_Rows_To_Request As List(Of Integer) = New List(Of Integer)
            For i As Integer = 0 To DGV.SelectedCells.Count - 1
                Dim RowIndex As Integer = DGV.SelectedCells(i).RowIndex       'select entire row - row index corresponds to ListOfXXXXXRefs index
                List_Of_DGV_Rows_To_Request.Add(RowIndex)
            Next
            List_Of_DGV_Rows_To_Request = List_Of_DGV_Rows_To_Request.Distinct.ToList
            If List_Of_DGV_Rows_To_Request.Count = 0 Then
                ' no cells selected from the datagridview. Do nothing.
                Exit Sub
            End If
            MsgBox("Phoranso will execute the AUID requests through your web browser. Check your browser for completion status", MsgBoxStyle.OkOnly, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
            WaitCursor(True)
            For Each RowIndex As Integer In List_Of_DGV_Rows_To_Request
                Dim TargetName As String = DGV.Rows(RowIndex).Cells(0).Value
                Dim DGV_AUID As String = DGV.Rows(RowIndex).Cells(7).Value
                ' Only rows showing the "--" marker are sent. Rows that already have an AUID are
                ' skipped.
                If Not DGV_AUID = "--" Then
                    Continue For
                End If
                Dim OID As String = DGV.Rows(RowIndex).Cells(8).Value

                'Main page: https://vsx.aavso.org/ to login and access other authorized APIs
                'Master key Analysis:  https://www.aavso.org/vsx/index.php?view=about.vsxfiles&force=1
                'To drill down to a specific object:  https://vsx.aavso.org/index.php?view=detail.requestauid&oid=2461196
                'To get to an OID from an AUID, I would suggest loading the records into a local database and querying there
                'Generate AUID by VSX interface. Once activity confirmed correct by user, get AUID from vsx.oid webpage. 
                'Currently no other better way in place.

                Dim URL As String = "https://vsx.aavso.org/index.php?view=detail.requestauid&oid=" & OID
                Try
                    ' Process.Start with a URL hands it to the system's default handler, normally
                    ' the web browser, and opens one page per selected OID. A failed launch skips
                    ' only that row.
                    Process.Start(URL)
                Catch ex As Exception
                End Try
            Next
            WaitCursor(False)
            ' This message appears even when every selected row was skipped.
            MsgBox("AUID requests have been sent to your web browser", MsgBoxStyle.OkOnly, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
        Catch ex As Exception
            WaitCursor(False)
        End Try
    End Sub


    Private Sub Close_Btn_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub

End Class
