Option Compare Text

Imports System.ComponentModel
Imports System.IO
Imports System.Xml
Imports APR.PhotometricStar
Imports System.Reflection
Imports FluentFTP

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class NewIDCardManagerForm
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents DGV1 As DataGridView

    ''' <summary>
    ''' Replaced by whatever list UpdateBindings receives, so binding a subset makes that subset the
    ''' manager list and rebuilds the IDCards memory dictionary from it alone.
    ''' </summary>
    Private mIDCardsInManager As List(Of IDCard)

    Private bs As New BindingSource
    Private WithEvents DGV2 As New DataGridView
    Private MenuStrip1 As New MenuStrip
    Private mLocationForm As RaDeForm
    ' boolean flag for column filtering
    Private ColumnFilteringEnabled As Boolean = False
    ''' <summary>
    ''' Created at the end of IDCardManagerFormMain when missing.
    ''' </summary>
    Private ReadOnly variableStarDbFolder As String = Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Phoranso\VariableStarDatabases")
    Private mConstellationFinder As New ConstellationFinder
    Private MRUFileList As howto_mru_list.MruList
    ' Define column index constants to avoid hard-coding
    Private Const cVariabilityTypeColumn As Integer = 5
    ''' <summary>
    ''' These indexes must match the generated column order; AdjustRefAndCompStarsColWidth indexes
    ''' Columns directly, so a grid with fewer than 14 columns throws there.
    ''' </summary>
    Private Const cRefStarsColumn As Integer = 11
    Private Const cCheckStarColumn As Integer = 12
    Private Const cCompStarsColumn As Integer = 13

    Private searchTextBox As New ToolStripTextBox()
    ' Create an AutoCompleteStringCollection to supply the list of suggestions
    Private searchTextBoxStringCollection As New AutoCompleteStringCollection()

    Private fileRecentFilesItem As New ToolStripMenuItem("Recent databases")

    Private IDCardsClipboard As List(Of IDCard)
    Private RefStarsClipboard As List(Of APR.PhotometricStar)
    Private CheckStarClipboard As APR.PhotometricStar
    Private CompStarsClipboard As List(Of APR.PhotometricStar)
    Private CommentClipboard As String

    Private filterableColumns As New HashSet(Of String) From {"Status", "Type", "Comment"}
    ''' <summary>
    ''' Emptied on every UpdateBindings call, so filters never survive a reload or a saved card.
    ''' </summary>
    Private columnFilters As New Dictionary(Of String, List(Of String))
    Private InFilterVariabilityTypeItem_Click As Boolean = False

    Private WithEvents dgvContextMenu As New ContextMenuStrip
    Private WithEvents menuItemCopyCell As New ToolStripMenuItem("Copy cell")

    Private sortAscending As Boolean = True
    Private suppressNextHeaderSort As Boolean = False

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NewIDCardManagerForm))
        Me.SuspendLayout()
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0F, 13.0F)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "NewIDCardManagerForm"
        Me.Text = "NewIDCardManagerForm"
        Me.ResumeLayout(False)
    End Sub

    Private Sub Form_Loading(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            StartPosition = FormStartPosition.Manual
            Location = New Point(SX(10), SY(10))
            MdiParent = PhotoRT
            PhotoRT.UpdateMainMenuItemsVisibility()
            ' Load fires at Me.Show in IDCardManagerFormMain, after SetupDGV has added DGV2, so
            ' the grid is covered; controls added after Load get no Click handler.
            HandleClickRecursive(Me)
        Catch ex As Exception
        End Try
    End Sub

    Protected Sub HandleClickRecursive(Container As Control)
        ' Add Click event handler to the container
        AddHandler Container.Click, AddressOf Control_Click

        ' Recursively handle each child control
        For Each ctrl As Control In Container.Controls
            ' The child also receives a handler in the recursive call below, so one click runs
            ' Control_Click twice; a second BringToFront changes nothing.
            AddHandler ctrl.Click, AddressOf Control_Click

            ' Recursively apply to child controls
            HandleClickRecursive(ctrl)
        Next
    End Sub

    Private Sub Control_Click(sender As Object, e As EventArgs)
        Me.BringToFront()
    End Sub

    Private Sub Form_Close(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Exceptions are reported but never cancel closing.
        Try
            Base.WaitCursor(False)

            ' Save the IDCardsMemory data
            PhotoRT.mIDCardsMemory.SaveToFile()
            Me.Dispose()
            ' Clears the main form's reference after disposal so it no longer points at this
            ' instance.
            PhotoRT.NewIDCardManagerForm = Nothing

            Application.DoEvents()
            CollectMemory()
        Catch ex As Exception
            MessageBox.Show("Error saving ID Cards memory: " & ex.Message)
        End Try
    End Sub

    Private Sub Form_Activate(sender As Object, e As EventArgs) Handles MyBase.Activated
        PhotoRT.ExtendedBringToFront(Me)
    End Sub

    Private Sub Form_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Me.Invalidate()
        Me.Update()
    End Sub

    Private Sub Form_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        DGV2.Location = New Point(0, MenuStrip1.Height)
        DGV2.Size = New Size(Me.ClientSize.Width, Me.ClientSize.Height - MenuStrip1.Height)
    End Sub

    ' Resize the form and DGV2.
    Private Sub Form_ResizeEnd(sender As Object, e As EventArgs) Handles MyBase.ResizeEnd
        DGV2.Location = New Point(0, MenuStrip1.Height)
        ' Check if horizontal scrollbar is visible
        Dim needsScrollbarCompensation As Boolean = DGV2.Columns.Count > DGV2.DisplayedColumnCount(False)
        Dim extraWidthForScrollbar As Integer = 0
        If needsScrollbarCompensation Then
            extraWidthForScrollbar = SystemInformation.VerticalScrollBarWidth + SX(4) ' needed for some reason so the Divider 2 position is correctly distributed.
        End If
        ' Setting ClientSize raises Resize, which resizes DGV2 as well; each ResizeEnd with hidden
        ' columns adds this width again, bounded by the MaximumSize set in
        ' AdaptFormWidthToDGVWidth.
        Me.ClientSize = New Size(Me.ClientSize.Width + extraWidthForScrollbar, Me.ClientSize.Height)
        DGV2.Size = New Size(Me.ClientSize.Width, Me.ClientSize.Height - MenuStrip1.Height)
    End Sub

    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            ' WS_EX_COMPOSITED paints the form and all child controls bottom to top in one
            ' double-buffered pass, reducing flicker while resizing and scrolling.
            cp.ExStyle = cp.ExStyle Or &H2000000 ' WS_EX_COMPOSITED
            Return cp
        End Get
    End Property

    ''' <summary>
    ''' Must be called after construction; the constructor only runs InitializeComponent, and this
    ''' is what builds and shows the form.
    ''' </summary>
    Public Sub Initialize()
        MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
        IDCardManagerFormMain()
    End Sub

    ' Main method for initializing the ID Card Manager Form
    Private Sub IDCardManagerFormMain()
        Try
            ' Initialize and configure components
            InitMRUManager()
            SetupMenuStrip()
            UpdateMenuStripItems(False)

            ' Set up the DataGridView and context menu
            SetupDGV() ' Call SetupDGV to setup DGV2
            SetupContextMenu()

            ' Update the window title and layout
            UpdateTitle()
            Me.Show()
            Me.PerformLayout()

            ' Enable double buffering for the DataGridView
            EnableDoubleBuffering(DGV2)

            ' Adjust form width to fit the DataGridView contents
            AdaptFormWidthToDGVWidth()

            ' Create variable star database folder if it doesn't exist
            If Not Directory.Exists(variableStarDbFolder) Then
                Directory.CreateDirectory(variableStarDbFolder)
            End If
        Catch ex As Exception
            MessageBox.Show("Error loading ID Card Manager: " & ex.Message)
        End Try
    End Sub

    ' Setup DGV2 and load idcards.
    Private Sub SetupDGV()
        Try
            ' Add DGV2 to the form controls and set its properties
            Me.Controls.Add(DGV2)
            DGV2.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            DGV2.Top = MenuStrip1.Height
            DGV2.Location = New Point(0, MenuStrip1.Height)
            DGV2.Size = New Size(Me.ClientSize.Width, Me.ClientSize.Height - MenuStrip1.Height)

            ' Option Compare Text makes this comparison case-insensitive, so "master" also selects
            ' the master database.
            If PhotoRT.CurrentDataBaseName = "Master" Then
                LoadMasterDatabaseIDCards()
            Else
                LoadDatabaseIDCards(PhotoRT.PM.MainLevel.LatestVariableStarsDatabase, False)
            End If

            ' Set the DataSource and AutoGenerateColumns properties for the DataGridView
            With DGV2
                ' AutoGenerateColumns is still at its default True when DataSource is assigned, so
                ' columns are generated from the bound IDCard properties; turning it off
                ' afterwards keeps those columns and stops later regeneration.
                .DataSource = bs
                .AutoGenerateColumns = False
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
            End With

            ' Configure additional settings and properties for DGV2
            With DGV2
                .EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
                .RowHeadersVisible = False
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False ' the Delete key deletes through DGV2_KeyDown; Mono's grid would also remove rows itself
                .AllowUserToResizeRows = False
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                .EnableHeadersVisualStyles = False
                .ColumnHeadersDefaultCellStyle.SelectionBackColor = .ColumnHeadersDefaultCellStyle.BackColor
                .ColumnHeadersDefaultCellStyle.SelectionForeColor = .ColumnHeadersDefaultCellStyle.ForeColor
                ' Set AutoResizeColumns for DGV2
                .AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCellsExceptHeader)
                ' Enable vertical scroll bar and allow dynamic display based on available data
                .ScrollBars = ScrollBars.Both ' Automatic adjustment based on content and available space
            End With

            ' Call the SetupColumns method to configure DGV2
            SetupColumns()

            ' Calculate the required width of DGV2
            Dim requiredDGVWidth As Integer = DGV2.Width
            ' Calculate the width difference between the form's width and client size
            Dim formWidthDifference As Integer = Width - ClientSize.Width
            ' Adjust the form's width to accommodate DGV2 and maintain the width difference
            Width = requiredDGVWidth + formWidthDifference + SX(4)
            ' This calls the form's own Refresh, which loads the database a second time and
            ' rebinds the grid.
            Me.Refresh()
        Catch ex As Exception
            ' Errors go to debug output and are passed on so initialization stops.
            Debug.Print(ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Updates bindings for either the ID Cards in the manager or a given list.
    ''' </summary>
    ''' <param name="IDCardsList">Optional: the specific list of ID Cards to be updated.</param>
    Public Sub UpdateBindings(Optional IDCardsList As List(Of IDCard) = Nothing)

        ' If no specific list is given, update the bindings for the ID Cards in the manager.
        If IsNothing(IDCardsList) Then
            IDCardsList = mIDCardsInManager
        End If

        ' Reset the bindings for the data source.
        bs.DataSource = Nothing
        ' Assign the data source.
        bs.DataSource = IDCardsList
        ' Update the list of stars for the currently opened ID Card
        mIDCardsInManager = IDCardsList

        ' Update ID Card Memory with the new ID Cards list
        ' Check if IDCardsInManager has been initialized and has items
        If Base.IsSomething(mIDCardsInManager) Then
            ' Rebuild the memory dictionary using each card's TargetName as the key. Of two cards
            ' with one name (e.g. an active one and an inactive one) the first listed is kept.
            PhotoRT.mIDCardsMemory.IDCardDict = mIDCardsInManager.GroupBy(Function(card) card.TargetName).ToDictionary(Function(g) g.Key, Function(g) g.First())
        End If

        '----------------------------------------------------
        ' Generate the string array after checking the collection
        Dim idCardsArray As String() = IDCardsList.Select(Function(card) card.TargetName).ToArray()
        ' Clear existing items in the collection
        searchTextBoxStringCollection.Clear()
        ' Add the new items to the collection
        searchTextBoxStringCollection.AddRange(idCardsArray)
        '----------------------------------------------------

        UpdateTitle()
        ' Clear existing filters whenever DGV2 values may change
        columnFilters.Clear()
    End Sub

    ''' <summary>
    ''' This hides Control.Refresh, so every Me.Refresh() inside this form, including the one at the
    ''' end of SetupDGV, reloads the ID cards from the current database instead of only repainting.
    ''' </summary>
    Public Sub Refresh()
        If PhotoRT.CurrentDataBaseName = "Master" Then
            LoadMasterDatabaseIDCards()
        Else
            LoadDatabaseIDCards(PhotoRT.PM.MainLevel.LatestVariableStarsDatabase, False)
        End If
    End Sub

    ' Function to update and save an ID Card to file
    Private Sub UpdateIDCardOnFile(ByVal card As IDCard, Optional SkipUpdateBindings As Boolean = False)
        ' Any failure, including a failed save, is reported in a message.
        Try
            Dim idCardWriter As New IDCardWriter()
            Dim filePath = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Phoranso\IDCards")

            ' Inactive cards go under IDCards\Inactives, for example
            ' MyDocuments\Phoranso\IDCards\Inactives\<name>.xml; only the path for the current
            ' Active state is written, so a file in the other folder is left as it was.
            If Not card.Active Then
                filePath += "\Inactives"
            End If

            filePath += "\" & Base.ConvertToValidFileName(card.TargetName, False) & ".xml"
            idCardWriter.SaveIDCardWithPhotometricStars(card, filePath)
            ' UpdateBindings rebinds the grid, rebuilds the memory dictionary and search list and
            ' clears column filters; passing True skips all of that.
            If Not SkipUpdateBindings Then
                UpdateBindings()
            End If
        Catch ex As Exception
            MessageBox.Show("Error saving ID Card: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Width = visible column widths + RowHeadersWidth (added even though row headers are hidden) +
    ''' ExtraWidth + scrollbar - SX(22). MaximumSize is cleared first so an earlier cap cannot clamp
    ''' a wider width, then pinned to the new width so the form cannot be made wider by hand.
    ''' </summary>
    Private Sub AdaptFormWidthToDGVWidth()
        ' Set AutoResizeColumns for the DataGridView to ensure proper column width calculations
        DGV2.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

        ' Calculate total column width for the DataGridView
        Dim totalColumnWidthDGV2 As Integer = DGV2.RowHeadersWidth
        For Each column As DataGridViewColumn In DGV2.Columns
            If column.Visible Then
                totalColumnWidthDGV2 += column.Width
            End If
        Next

        ' Adjust width of the reference star and comparison stars columns
        Dim extraWidth As Integer
        ' The column total above was summed with the old widths, so ExtraWidth carries the
        ' difference; resizing before that loop would count the change twice. Example: if SX(120)
        ' is 120 and the columns were 80 and 60 wide, ExtraWidth is 40 + 60 = 100.
        AdjustRefAndCompStarsColWidth(extraWidth)
        ' Check if vertical scrollbar is visible
        Dim needsScrollbarCompensation As Boolean = DGV2.Rows.Count > DGV2.DisplayedRowCount(False)
        ' Calculate extra width needed for vertical scrollbar
        Dim extraWidthForScrollbar As Integer
        ' DisplayedRowCount(False) counts only fully visible rows, so a partly shown last row
        ' already triggers the compensation.
        If needsScrollbarCompensation Then
            extraWidthForScrollbar = SystemInformation.VerticalScrollBarWidth
        Else
            extraWidthForScrollbar = 0
        End If

        ' Reset maximum size before resizing to prevent issues with resizing
        Me.MaximumSize = New Size(0, 0)
        ' Adjust the form width based on the total column width
        Me.Width = totalColumnWidthDGV2 + extraWidth + extraWidthForScrollbar - SX(22)
        ' Set the maximum size back to allow the form to resize after performing the adjustments
        Me.MaximumSize = New Size(Me.Width, Integer.MaxValue)
    End Sub

    ' Adjust ref stars and comp stars column width to 120 if normal size.
    Private Sub AdjustRefAndCompStarsColWidth(ByRef ExtraWidth As Integer)
        ' Temporarily store the initial width of the reference stars and comp stars columns
        Dim actualRefOldWidth As Integer = DGV2.Columns(cRefStarsColumn).Width
        Dim actualCompOldWidth As Integer = DGV2.Columns(cCompStarsColumn).Width

        ' Set ref star and comp stars new widths to 120
        DGV2.Columns(cRefStarsColumn).Width = SX(120)
        ' Comp stars copies the ref stars width so both columns end up equal.
        DGV2.Columns(cCompStarsColumn).Width = DGV2.Columns(cRefStarsColumn).Width

        ' Update extra width required for FormWidth calculation, accounting for changes in ref and comp stars columns widths
        ExtraWidth = SX(120) - actualRefOldWidth + SX(120) - actualCompOldWidth
    End Sub

    Public Sub UpdateTitle()

        ' A blank or whitespace-only name shows <None>; the count is bs.Count, the rows currently
        ' bound.
        If PhotoRT.CurrentDataBaseName.Trim = "" Then
            Me.Text = "Variable Star Database: <None> - Showing " & Me.bs.Count.ToString & " ID Cards"
        Else
            Me.Text = "Variable Star Database: " & PhotoRT.CurrentDataBaseName & " - Showing " & Me.bs.Count.ToString & " ID Cards"
        End If

        PhotoRT.UpdatePhoransoTitle()
    End Sub


    ''' <summary>
    ''' Enables double buffering for the specified DataGridView to reduce flicker.
    ''' </summary>
    ''' <param name="dgv">The DataGridView on which to enable double buffering.</param>
    ''' <remarks>
    ''' Double buffering is a technique used in WinForms to reduce flicker during repaints,
    ''' especially noticeable during scrolling. It's enabled by setting the DoubleBuffered
    ''' property of the control to True.
    ''' </remarks>
    Private Sub EnableDoubleBuffering(dgv As DataGridView)
        Dim dgvType As Type = dgv.GetType()
        ' DoubleBuffered is Protected on Control, so it is reachable only by reflection with
        ' NonPublic; if the lookup returns Nothing the grid stays single-buffered.
        Dim pi As System.Reflection.PropertyInfo = dgvType.GetProperty("DoubleBuffered", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic)
        If pi IsNot Nothing Then
            pi.SetValue(dgv, True, Nothing)
        End If
    End Sub

End Class
