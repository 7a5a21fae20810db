' Shows the header cards of the parent IDCardForm's FITS file as read-only Key, Value and Comment
' rows in an MDI child window, and lets them be copied to the clipboard. Initialize is the entry
' point: it sets the MDI parent and the parent link and marks the parent's FitsHeaderFormVisible
' flag. It then builds the grid once through DGV_Initialize, which also shows and places the
' window, and fills it through DGV_Populate. Closing clears that flag again and sets mClosing,
' which stops a fill still under way. The mouse handlers record the grid's selection in
' selectedRowsBeforeRightClick, and a left click selects those rows again.
Imports System.Text
Imports MyFITS
Public Class FitsHeaderForm
    Public ParentIDCardForm As IDCardForm
    Private DGV_Initialized As Boolean = False
    Private mClosing As Boolean = False

    Private DGV_CMS As ContextMenuStrip = New ContextMenuStrip
    Private DGV_CMS_Copy As ToolStripMenuItem = New ToolStripMenuItem("Copy")


    Private WithEvents customContextMenuStrip As New ContextMenuStrip
    ''' <summary>
    ''' Index of the next row DGV_AddRow fills; it has to match the grid's row count, which is why
    ''' Clear resets it together with the rows.
    ''' </summary>
    Private DGV_RowCounter As Integer = 0
    ''' <summary>
    ''' RowSelected and ColSelected hold the data cell under the last right mouse press, and
    ''' DGV_CopyCell reads them.
    ''' </summary>
    Private RowSelected As Integer
    Private ColSelected As Integer

    Private selectedRowsBeforeRightClick As New List(Of DataGridViewRow)


#Region "Form Stuff"
    Private Sub Form_Loading(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Me.StartPosition = FormStartPosition.Manual
            ' Starts at a point as far right and down as the primary screen is wide and tall,
            ' outside the view, until DGV_Initialize places the window beside its parent.
            Dim newLocation As Point = New Point(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)
            Me.Location = newLocation

            Me.MdiParent = PhotoRT
            PhotoRT.UpdateMainMenuItemsVisibility()
            ' Hooks the form and every control nested in it, so a click anywhere brings this
            ' window to the front.
            HandleClickRecursive(Me)

        Catch : End Try
    End Sub
    Protected Sub HandleClickRecursive(Container As Control)
        AddHandler Container.Click, AddressOf Control_Click
        For Each ctrl As Control In Container.Controls
            AddHandler ctrl.Click, AddressOf Control_Click
            HandleClickRecursive(ctrl)
        Next
    End Sub
    Private Sub Control_Click(sender As Object, e As EventArgs)
        Me.BringToFront()
    End Sub
    Private Sub Form_Close(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Resets the cursor in case DGV_Populate is still running; mClosing makes its loop
            ' stop at the next card.
            WaitCursor(False)
            ParentIDCardForm.FitsHeaderFormVisible = False
            mClosing = True
            CollectMemory()
        Catch : End Try
    End Sub

    Private Sub Form_Activate(sender As Object, e As EventArgs) Handles MyBase.Activated
        PhotoRT.ExtendedBringToFront(Me)
    End Sub
    ''' <summary>
    ''' Handles ResizeBegin, raised when the user starts to move or resize the window.
    ''' </summary>
    Private Sub Form_LocationChanged(sender As Object, e As EventArgs) Handles Me.ResizeBegin
        PhotoRT.ExtendedBringToFront(Me)
    End Sub
    Private Sub Form_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ForceResize()
    End Sub
    Public Sub ForceResize()
        Try
            ' Both sums reduce to the client size: Height - (Height - ClientSize.Height) is
            ' ClientSize.Height, so the grid fills the area inside the borders and caption.
            DGV.Height = Me.Height - (Me.Height - Me.ClientSize.Height)
            DGV.Width = Me.Width - (Me.Width - Me.ClientSize.Width)
            Me.MinimumSize = New Size(SX(327), SY(461))
            Me.Text = TruncatedFormTitle("FITS Header of " & ParentIDCardForm.FitsFile.FileName, Me.Width + SX(60), "Start")
        Catch : End Try
    End Sub

    Public Sub Initialize(mParentIDCardForm As IDCardForm)
        Try
            Me.MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
            ' ParentIDCardForm must be set before the title, DGV_Initialize and DGV_Populate,
            ' which all read it; any exception is swallowed, and the form stays as far as it got.
            ParentIDCardForm = mParentIDCardForm
            ParentIDCardForm.FitsHeaderFormVisible = True
            Me.Text = TruncatedFormTitle("FITS Header of " & ParentIDCardForm.FitsFile.FileName, Me.Width + SX(60), "Start")
            DGV_Initialize()
            DGV_Populate()


        Catch : End Try
    End Sub
    Public Sub Clear()
        DGV.Rows.Clear()
        DGV_RowCounter = 0
    End Sub
#End Region

#Region "Data Grid View"
    Private Sub DGV_Initialize()
        Try
            ' The flag is set only at the end, after the form is shown and placed, so later calls
            ' skip the whole setup.
            If DGV_Initialized Then Exit Sub
            DGV_CMS.Items.AddRange({DGV_CMS_Copy})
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
                .ColumnHeadersDefaultCellStyle.SelectionBackColor = Color.FromKnownColor(KnownColor.Control)
                .MultiSelect = True
                .EditMode = DataGridViewEditMode.EditOnEnter
                .RowHeadersVisible = False
                .RowsDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                .RowTemplate.Height = SY(DGVRowHeight)
                ' FullRowSelect with MultiSelect lets several whole rows be selected for the copy
                ' handlers.
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
                .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                .Columns.Clear()
            End With

            Dim Option1 As New ToolStripMenuItem("Copy")
            AddHandler Option1.Click, AddressOf CustomOption1_Click
            customContextMenuStrip.Items.Add(Option1)

            ' This replaces DGV_CMS assigned above, so the grid's right-click Copy runs
            ' CustomOption1_Click and copies whole selected rows.
            DGV.ContextMenuStrip = customContextMenuStrip

            'Key
            Dim StretchColumn_txt As New DataGridViewTextBoxCell
            ' A plain DataGridViewColumn has no cell template of its own, so each column gets a
            ' text-box template before it is added.
            Dim DGVC As New DataGridViewColumn
            DGVC.CellTemplate = StretchColumn_txt
            DGVC.HeaderText = "Key"
            DGVC.ReadOnly = True
            DGVC.Width = SX(85)
            ' Key keeps its fixed width; Value and Comment inherit the grid's Fill mode and share
            ' the remaining width, with Comment never going below its minimum.
            DGVC.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DGVC.SortMode = DataGridViewColumnSortMode.Automatic
            DGV.Columns.Add(DGVC)

            'Value
            Dim ValueColumn_txt As New DataGridViewTextBoxCell
            DGVC = New DataGridViewColumn
            DGVC.CellTemplate = ValueColumn_txt
            DGVC.HeaderText = "Value"
            DGVC.ReadOnly = True
            DGVC.Width = SX(120)
            DGVC.SortMode = DataGridViewColumnSortMode.NotSortable
            DGV.Columns.Add(DGVC)

            'Comment
            Dim CommentColumn_txt As New DataGridViewTextBoxCell
            DGVC = New DataGridViewColumn
            DGVC.CellTemplate = CommentColumn_txt
            DGVC.HeaderText = "Comment"
            DGVC.ReadOnly = True
            DGVC.MinimumWidth = SX(70)
            DGVC.SortMode = DataGridViewColumnSortMode.NotSortable
            DGV.Columns.Add(DGVC)


            Me.Show()

            ' The grid height is the form height minus border, frame, caption and a small margin;
            ' later resizes recompute it in ForceResize.
            DGV.Height = Me.Height - SystemInformation.BorderSize.Height - SystemInformation.FrameBorderSize.Height - SystemInformation.CaptionHeight - SY(6)
            ParentChildWindowPlacement(ParentIDCardForm, Me, eWindowPlacementMethod.cTopRightPlacement)

            DGV_Initialized = True
        Catch : End Try
    End Sub
    Private Sub DGV_Populate()
        Try
            Me.Show()
            WaitCursor(True)

            Dim mDataRowCounter As Integer = 0

            Dim mHeader As MyFITS.FITSHeader = ParentIDCardForm.FitsFile.MyFitsImage.Header
            Dim cell As DataGridViewCell

            ' Stops one short of Length, so the header's final entry is not listed.
            For i As Integer = 0 To mHeader.Length - 2

                Dim mKeyName As String = mHeader.GetKeyName(i)
                Dim mKeyValue As String = mHeader.GetKeyValue(i)
                Dim mKeyComment As String = mHeader.GetKeyComment(i)
                ' Cards are classed by their comment text, whatever their key. Text containing
                ' HISTORY, checked first, or else COMMENT becomes a row with that word as key and
                ' the rest of the text, trimmed, as value. The match is case-sensitive.
                If mKeyComment.Contains("HISTORY") Then
                    DGV_AddRow("HISTORY", ReplaceInStr(mKeyComment, "HISTORY", "").Trim, "")
                ElseIf mKeyComment.Contains("COMMENT") Then
                    DGV_AddRow("COMMENT", ReplaceInStr(mKeyComment, "COMMENT", "").Trim, "")
                Else
                    DGV_AddRow(mKeyName, mKeyValue, mKeyComment)
                End If

                ' Form_Close sets mClosing, and the fill then ends at this card without scrolling
                ' back to the top.
                If mClosing Then
                    WaitCursor(False)
                    Exit Sub
                End If
            Next

            'Force scroll back to top
            cell = DGV.Rows(0).Cells(0)
            ' DGV_AddRow makes each new row current, which leaves the view at the bottom; making
            ' row 0 current scrolls back. With no rows, Rows(0) throws and the Catch only resets
            ' the cursor.
            DGV.CurrentCell = cell
            WaitCursor(False)
        Catch ex As Exception
            WaitCursor(False)
        End Try
    End Sub

    Private Sub DGV_AddRow(mKey As String, mValue As String, mComment As String)
        Try
            ' Growing RowCount by one adds the row whose index is DGV_RowCounter; setting
            ' CurrentCell keeps the newest row in view while the grid fills.
            DGV.RowCount = DGV_RowCounter + 1
            DGV.Rows(DGV_RowCounter).Cells(0).Value = mKey
            DGV.Rows(DGV_RowCounter).Cells(1).Value = mValue
            DGV.Rows(DGV_RowCounter).Cells(2).Value = mComment
            DGV.CurrentCell = DGV.Rows(DGV_RowCounter).Cells(0)
            DGV_RowCounter += 1
        Catch ex As Exception
            PhoransothrowError(ex, False)
        End Try
    End Sub

    Private Sub DGV_CellMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DGV.CellMouseDown
        ' Only data cells are recorded: an index of -1 means the column header row or the
        ' row-header column.
        If e.Button = Windows.Forms.MouseButtons.Right AndAlso e.RowIndex <> -1 AndAlso Not e.ColumnIndex = -1 Then
            Me.RowSelected = e.RowIndex
            Me.ColSelected = e.ColumnIndex
        End If
    End Sub

    Private Sub DGV_CopyCell(sender As Object, e As EventArgs)
        Try
            ' Copies the cell recorded by the last right press; an empty cell makes ToString
            ' throw, and nothing is copied.
            Clipboard.SetText(DGV.Rows(Me.RowSelected).Cells(Me.ColSelected).Value.ToString)
        Catch : End Try
    End Sub

    Private Sub DGV_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs)
    End Sub

    'Copy Selected Rows To Clipboard
    Private Sub CopySelectedRowsToClipboard()
        Try
            ' Get the selected rows
            Dim sb As New Text.StringBuilder()

            ' Each selected row becomes its cell values, each followed by a tab, then a line
            ' break. For example, NAXIS, 2 and its comment give NAXIS, tab, 2, tab, comment, tab.
            ' Clipboard.SetText rejects an empty string, so with no rows selected the Catch leaves
            ' the clipboard unchanged.
            For Each row As DataGridViewRow In DGV.SelectedRows
                For Each cell As DataGridViewCell In row.Cells
                    sb.Append(cell.Value)
                    sb.Append(vbTab) ' Add a tab character between cells for proper formatting
                Next
                sb.AppendLine() ' Add a new line to separate rows
            Next

            Clipboard.SetText(sb.ToString())
        Catch : End Try
    End Sub
    'Copy option from right click menu
    Private Sub CustomOption1_Click(sender As Object, e As EventArgs)
        ' The selection is recorded here, but the copy itself reads DGV.SelectedRows directly.
        selectedRowsBeforeRightClick.Clear()
        For Each selectedRow As DataGridViewRow In DGV.SelectedRows
            selectedRowsBeforeRightClick.Add(selectedRow)
        Next

        CopySelectedRowsToClipboard()
    End Sub
    'For issue
    'https://stackoverflow.com/questions/5658693/datagridview-and-context-menu-strip-deselects-row-when-clicked
    Private Sub DataGridView1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DGV.MouseUp
        If e.Button = MouseButtons.Right Then
            ' Records the selection as it stands when the right button is released.
            selectedRowsBeforeRightClick.Clear()
            For Each selectedRow As DataGridViewRow In DGV.SelectedRows
                selectedRowsBeforeRightClick.Add(selectedRow)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Every left click on the grid re-applies the captured selection. Copying is left to the
    ''' right-click menu and Ctrl+C.
    ''' </summary>
    Private Sub CopyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DGV.Click
        ' The list is refilled from the current selection first, so the rows selected again are
        ' those selected when the click arrived.
        selectedRowsBeforeRightClick.Clear()
        For Each selectedRow As DataGridViewRow In DGV.SelectedRows
            selectedRowsBeforeRightClick.Add(selectedRow)
        Next

        DGV.ClearSelection()

        For Each rowToSelect As DataGridViewRow In selectedRowsBeforeRightClick
            rowToSelect.Selected = True
        Next
    End Sub
    'Copy option from keyboard
    Private Sub DataGridView1_KeyDown(sender As Object, e As KeyEventArgs) Handles DGV.KeyDown
        If e.Control AndAlso e.KeyCode = Keys.C Then
            e.Handled = True ' To prevent the default copy behavior
            CopySelectedRowsToClipboard()
        End If
    End Sub
    'Fix for being able to select off of dropdown selection by one click
    Private Sub DGV_CellDirtyChanged(sender As Object, e As EventArgs)
        ' Commits the edit as soon as the cell turns dirty, so CellValueChanged fires without the
        ' cell having to lose focus.
        If DGV.IsCurrentCellDirty Then DGV.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub
#End Region

End Class
