' Shows a list of comparison stars in a grid and lets the user click rows to give each star a
' usage code ("R", "Chk", "C" or empty) through the parent IDCardForm, then checks that choice
' before closing. The parent calls Initialize, which stores the list, builds the grid columns
' once, adds one row per star that passes the optional B-V filter, and then sizes the grid and
' places the panel controls. Each row click or checkbox change refills the grid from the same list
' through DGV_UpdateCells, and each row's color follows that star's Usage. Option Compare Text
' makes every string comparison below case-insensitive, including the usage codes.
Option Compare Text

Public Class AAVSOCompStarSelectorForm
    ''' <summary>
    ''' Set by Initialize. The close handler and Apply_Btn_Click both read it, so Initialize must
    ''' run before the form can close or apply.
    ''' </summary>
    Public ParentIDCardForm As IDCardForm
    ''' <summary>
    ''' Starts True on each Apply click and is set back to False by any failed star check; the form
    ''' closes only while it is still True.
    ''' </summary>
    Public GoodToGo As Boolean = False
    ''' <summary>
    ''' Lets DGV_Initialize build the columns, menu and handlers only once, even though Initialize
    ''' may be called again.
    ''' </summary>
    Dim DGV_Initialized As Boolean = False
    Dim mClosing As Boolean = False
    ''' <summary>
    ''' Holds the caller's list reference. Apply_Btn_Click searches this same list for Usage values,
    ''' so the stars must carry the usage set through the parent.
    ''' </summary>
    Dim mAAVSOCompStarList As List(Of FitsFile.PhoransoStar)

    Sub New()
        InitializeComponent()
    End Sub

#Region "  Form handling code  "
    Private Sub Form_Loading(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            ' Manual start position is what lets the Location below take effect. The form's
            ' top-left corner starts at the primary screen's bottom-right corner until
            ' ParentChildWindowPlacement moves it in DGV_Initialize.
            Me.StartPosition = FormStartPosition.Manual
            Dim ControlPanelLocation As New Point(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)
            Me.Location = ControlPanelLocation
            Me.MdiParent = PhotoRT
            PhotoRT.UpdateMainMenuItemsVisibility()
            ' Wires every control so a click anywhere brings the form to the front.
            HandleClickRecursive(Me)
        Catch ex As Exception
        End Try
    End Sub

    Protected Sub HandleClickRecursive(Container As Control)
        ' Each nested control gets this handler twice, once in its parent's loop and once as
        ' Container in the recursive call. The only effect is a repeated BringToFront.
        AddHandler Container.Click, New EventHandler(AddressOf Control_Click)

        For Each ctrl As Control In Container.Controls
            Debug.Print("ctrl: " & ctrl.Name)
            AddHandler ctrl.Click, New EventHandler(AddressOf Control_Click)
            HandleClickRecursive(ctrl)
        Next
    End Sub


    Private Sub Control_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.BringToFront()
    End Sub

    Private Sub Form_Close(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            WaitCursor(False)
            ' Clears the parent's flag that Initialize set, so the parent can tell this selector
            ' is no longer open.
            ParentIDCardForm.mAAVSOCompStarSelectorFormVisible = False
            mClosing = True
            CollectMemory()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Form_Activate(sender As Object, e As EventArgs) Handles Me.Activated
        PhotoRT.ExtendedBringToFront(Me)
    End Sub

    Private Sub Form_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        Try
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Form_ResizeBegin(sender As Object, e As EventArgs) Handles Me.ResizeBegin
        Try
            PhotoRT.ExtendedBringToFront(Me)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Form_Click(ByVal Sender As Object, ByVal e As EventArgs) Handles MyBase.MouseClick, MyBase.Click
        Try
            PhotoRT.ExtendedBringToFront(Me)
        Catch ex As Exception

        End Try
    End Sub
#End Region

    Public Sub Initialize(mParentIDCardForm As IDCardForm, ByRef tAAVSOCompStarList As List(Of FitsFile.PhoransoStar))
        Try
            ' Must come before the calls below, because DGV_Initialize and DGV_Populate show the
            ' form.
            Me.MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
            ParentIDCardForm = mParentIDCardForm
            ParentIDCardForm.mAAVSOCompStarSelectorFormVisible = True

            mAAVSOCompStarList = tAAVSOCompStarList

            ' Loads the saved settings into the checkboxes. When a value changes, the
            ' CheckedChanged handlers run, store the same value back and refill the grid.
            IntelliFilter_CB.Checked = PhotoRT.PM.IDCard.IntelliFilter
            HideErrorValues_CB.Checked = PhotoRT.PM.IDCard.HideErrorValues

            RefStars_RB.Checked = True
            ' The order matters: columns must exist before rows are added, and DGV_CalculateWidth
            ' sets widths for columns 0 to 7, which replace the widths chosen in DGV_Initialize.
            DGV_Initialize()
            DGV_Populate()
            DGV_CalculateHeight()
            DGV_CalculateWidth()
            SetPanelButtonsLocation()
            DGV.ClearSelection()

        Catch ex As Exception
        End Try

    End Sub

    Private Sub DGV_CalculateHeight()
        ' Subtracts the window borders, the caption bar and a margin of SY(6) from the form
        ' height, so the grid fills the space left between Panel1 and Panel2.
        Dim Temp As Integer = SystemInformation.BorderSize.Height + SystemInformation.FrameBorderSize.Height + SystemInformation.CaptionHeight + SY(6)
        DGV.Height = Me.Height - Panel1.Height - Panel2.Height - Temp
    End Sub


    Private Sub DGV_CalculateWidth()
        ' When error values are shown, each magnitude cell holds text like "12.346 (0.021)", so
        ' band columns 1 to 6 get SX(85) instead of SX(45) and the form grows from SX(445) to
        ' SX(680). Column 0 (Label) and column 7 (AUID) keep the same widths in both layouts.
        If Not PhotoRT.PM.IDCard.HideErrorValues Then
            Me.Size = New Size(SX(680), Me.Height)
            DGV.Size = New Size(SX(660), DGV.Height)
            DGV.Columns(0).MinimumWidth = SX(40)
            DGV.Columns(0).Width = SX(45)
            For Counter As Int16 = 1 To 6
                DGV.Columns(Counter).MinimumWidth = SX(80)
                DGV.Columns(Counter).Width = SX(85)
            Next
            DGV.Columns(7).MinimumWidth = SX(85)
            DGV.Columns(7).Width = SX(130)

        Else
            Me.Size = New Size(SX(445), Me.Height)
            DGV.Size = New Size(SX(425), DGV.Height)
            DGV.Columns(0).MinimumWidth = SX(40)
            DGV.Columns(0).Width = SX(45)
            For Counter As Int16 = 1 To 6
                DGV.Columns(Counter).MinimumWidth = SX(40)
                DGV.Columns(Counter).Width = SX(45)
            Next
            DGV.Columns(7).MinimumWidth = SX(85)
            DGV.Columns(7).Width = SX(130)
        End If
    End Sub


    ''' <summary>
    ''' A right-click menu with a single Copy item. DGV_CellMouseDown records which cell it copies.
    ''' </summary>
    Dim DGV_CMS As New ContextMenuStrip
    Dim DGV_CMS_Copy As New ToolStripMenuItem("Copy")

    Private Sub DGV_Initialize()
        Try
            ' After the first successful run the whole method is skipped, so handlers and menu
            ' items are not added twice.
            If DGV_Initialized Then Exit Sub

            DGV_CMS.Items.AddRange(New ToolStripItem() {DGV_CMS_Copy})
            AddHandler DGV.CellValueChanged, AddressOf DGV_CellValueChanged
            AddHandler DGV.CurrentCellDirtyStateChanged, AddressOf DGV_CellDirtyChanged
            AddHandler DGV_CMS_Copy.Click, AddressOf DGV_CopyCell

            Dim DGV_Column As DataGridViewColumn
            Dim DGV_LabelColumnCell As DataGridViewTextBoxCell
            Dim DGV_BminusVColumnCell As DataGridViewTextBoxCell
            Dim DGV_UColumnCell As DataGridViewTextBoxCell
            Dim DGV_BColumnCell As DataGridViewTextBoxCell
            Dim DGV_VColumnCell As DataGridViewTextBoxCell
            Dim DGV_RColumnCell As DataGridViewTextBoxCell
            Dim DGV_IColumnCell As DataGridViewTextBoxCell
            Dim DGV_AUIDColumnCell As DataGridViewTextBoxCell

            With DGV
                .ContextMenuStrip = DGV_CMS
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .AllowUserToResizeColumns = True
                .AllowUserToResizeRows = False
                .AllowUserToOrderColumns = False
                .MultiSelect = False
                .EditMode = DataGridViewEditMode.EditOnEnter
                .RowHeadersVisible = False
                .RowsDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                .RowTemplate.Height = SY(DGVRowHeight)
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect

                .ColumnHeadersVisible = True
                .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
                .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

                ' Columns are added in a fixed order: 0 Label, 1 B-V, 2 U, 3 B, 4 V, 5 R, 6 I, 7
                ' AUID. DGV_AddRow, DGV_CalculateWidth, SetRowColorAccordingToUsage and
                ' DGV_RowClicked all index cells by these positions.
                .Columns.Clear()

            End With

            '================================================================================
            '==  Label Column
            '==
            DGV_LabelColumnCell = New DataGridViewTextBoxCell
            DGV_Column = New DataGridViewColumn
            DGV_Column.CellTemplate = DGV_LabelColumnCell
            DGV_Column.HeaderText = "Label"
            DGV_Column.ReadOnly = True
            DGV_Column.Width = SX(15)
            DGV.Columns.Add(DGV_Column)
            '================================================================================
            '==  B-V Column
            '==
            DGV_BminusVColumnCell = New DataGridViewTextBoxCell
            DGV_Column = New DataGridViewColumn
            DGV_Column.CellTemplate = DGV_BminusVColumnCell
            DGV_Column.HeaderText = "B-V"
            DGV_Column.ReadOnly = True
            DGV_Column.Width = SX(55)
            DGV_Column.SortMode = DataGridViewColumnSortMode.NotSortable
            DGV.Columns.Add(DGV_Column)
            '================================================================================
            '==  U Column
            '==
            DGV_UColumnCell = New DataGridViewTextBoxCell
            DGV_Column = New DataGridViewColumn
            DGV_Column.CellTemplate = DGV_UColumnCell
            DGV_Column.HeaderText = "U"
            DGV_Column.ReadOnly = True
            DGV_Column.Width = SX(55)
            DGV_Column.SortMode = DataGridViewColumnSortMode.NotSortable
            DGV.Columns.Add(DGV_Column)
            '================================================================================
            '==  B Column
            '==
            DGV_BColumnCell = New DataGridViewTextBoxCell
            DGV_Column = New DataGridViewColumn
            DGV_Column.CellTemplate = DGV_BColumnCell
            DGV_Column.HeaderText = "B"
            DGV_Column.ReadOnly = True
            DGV_Column.Width = SX(55)
            DGV_Column.SortMode = DataGridViewColumnSortMode.NotSortable
            DGV.Columns.Add(DGV_Column)
            '================================================================================
            '==  V Column
            '==
            DGV_VColumnCell = New DataGridViewTextBoxCell
            DGV_Column = New DataGridViewColumn
            DGV_Column.CellTemplate = DGV_VColumnCell
            DGV_Column.HeaderText = "V"
            DGV_Column.ReadOnly = True
            DGV_Column.Width = SX(55)
            DGV_Column.SortMode = DataGridViewColumnSortMode.NotSortable
            DGV.Columns.Add(DGV_Column)
            '================================================================================
            '==  R Column
            '==
            DGV_RColumnCell = New DataGridViewTextBoxCell
            DGV_Column = New DataGridViewColumn
            DGV_Column.CellTemplate = DGV_RColumnCell
            DGV_Column.HeaderText = "R"
            DGV_Column.ReadOnly = True
            DGV_Column.Width = SX(55)
            DGV_Column.SortMode = DataGridViewColumnSortMode.NotSortable
            DGV.Columns.Add(DGV_Column)
            '================================================================================
            '==  I Column
            '==
            DGV_IColumnCell = New DataGridViewTextBoxCell
            DGV_Column = New DataGridViewColumn
            DGV_Column.CellTemplate = DGV_IColumnCell
            DGV_Column.HeaderText = "I"
            DGV_Column.ReadOnly = True
            DGV_Column.Width = SX(55)
            DGV_Column.SortMode = DataGridViewColumnSortMode.NotSortable
            DGV.Columns.Add(DGV_Column)
            '================================================================================
            '==  AUID
            '==
            DGV_AUIDColumnCell = New DataGridViewTextBoxCell
            DGV_Column = New DataGridViewColumn
            DGV_Column.CellTemplate = DGV_AUIDColumnCell
            DGV_Column.HeaderText = "AUID"
            DGV_Column.ReadOnly = True
            DGV_Column.Width = SX(90)
            DGV_Column.SortMode = DataGridViewColumnSortMode.NotSortable
            DGV_Column.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
            DGV.Columns.Add(DGV_Column)

            ' The form is shown before it is placed beside ParentIDCardForm. The flag is set only
            ' after placement succeeds.
            Me.Show()
            ParentChildWindowPlacement(ParentIDCardForm, Me, eWindowPlacementMethod.cTopRightPlacement)
            DGV_Initialized = True
        Catch ex As Exception
        End Try
    End Sub


    Private Sub DGV_Populate()
        Try
            Me.Show()
            WaitCursor(True)
            ' The caption uses the star name currently in the parent's text box, so it is
            ' refreshed on every refill.
            Me.Text = "AAVSO comparison stars for " & ParentIDCardForm.StarName_TB.Text

            ' Rows are written starting at DGV_RowCounter. Callers must reset the counter to 0
            ' first; DGV_UpdateCells does this, and the first call relies on the field's initial
            ' value.
            For Each Star As FitsFile.PhoransoStar In mAAVSOCompStarList
                DGV_AddRow(Star.PCS.Label, Star.PCS.Id, Star.PCS.BigUmag, Star.PCS.BigU_sig, Star.PCS.Bmag, Star.PCS.B_sig, Star.PCS.Vmag, Star.PCS.V_sig, Star.PCS.BigRmag, Star.PCS.BigR_sig, Star.PCS.BigImag, Star.PCS.BigI_sig, Star.Usage)
            Next
            ' If the filter rejected every star, no row reset RowCount, so the rows from the
            ' previous fill are cleared here.
            If DGV_RowCounter = 0 Then DGV.RowCount = 0
            WaitCursor(False)
        Catch ex As Exception
            ' Restores the normal cursor even when filling fails partway through.
            WaitCursor(False)
        End Try
    End Sub

    ''' <summary>
    ''' The index of the next row to write, and also the number of rows shown so far.
    ''' </summary>
    Dim DGV_RowCounter As Int32 = 0
    Public Sub DGV_UpdateCells()
        DGV_RowCounter = 0
        DGV_Populate()
    End Sub

    Private Sub DGV_AddRow(ByVal mLabel As String, auid As String, U As Double, Uerr As Double, B As Double, Berr As Double, V As Double, Verr As Double, R As Double, Rerr As Double, I As Double, Ierr As Double, mUsage As String)
        Try
            Dim BVerr As Double = Double.NaN
            ' Combines the B and V errors in quadrature. For example, Berr 0.03 and Verr 0.04 give
            ' sqrt(0.0009 + 0.0016) = 0.05. If either error is invalid, the result stays NaN.
            If Not InvalidDouble(Berr) AndAlso Not InvalidDouble(Verr) Then BVerr = Math.Sqrt(Berr * Berr + Verr * Verr)
            If PhotoRT.PM.IDCard.IntelliFilter Then
                ' A rejected star returns before any row is created, so the counter does not
                ' advance and the next star takes this slot.
                If Not PassesIntelliFilterTest(B - V, BVerr) Then Exit Sub
            End If
            ' Grows the grid one row at a time. For the first star of a refill, this sets RowCount
            ' to 1, which drops every row left over from the previous fill.
            DGV.RowCount = DGV_RowCounter + 1

            DGV.Rows(DGV_RowCounter).Cells(0).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            DGV.Rows(DGV_RowCounter).Cells(0).Value = mLabel
            DGV.Rows(DGV_RowCounter).Cells(1).Value = BuildOneBandCell(B - V, BVerr)
            DGV.Rows(DGV_RowCounter).Cells(2).Value = BuildOneBandCell(U, Uerr)
            DGV.Rows(DGV_RowCounter).Cells(3).Value = BuildOneBandCell(B, Berr)
            DGV.Rows(DGV_RowCounter).Cells(4).Value = BuildOneBandCell(V, Verr)
            DGV.Rows(DGV_RowCounter).Cells(5).Value = BuildOneBandCell(R, Rerr)
            DGV.Rows(DGV_RowCounter).Cells(6).Value = BuildOneBandCell(I, Ierr)
            DGV.Rows(DGV_RowCounter).Cells(7).Value = auid
            ' The text color shows the usage the star currently has, so a refill after
            ' CompStarSetUsage recolors the row.
            SetRowColorAccordingToUsage(DGV_RowCounter, GetRowColorAccordingToUsage(mUsage))
            DGV_RowCounter += 1
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Accepts only stars with B-V inside 0.3 to 1.0 and with an error that is either unknown or at
    ''' most 0.02. For example, B-V 0.65 with error 0.015 passes, 0.65 with 0.025 fails, and 1.2
    ''' fails whatever its error. A missing B or V stored as 0 produces a B-V far outside the range,
    ''' so that star is dropped.
    ''' </summary>
    Private Function PassesIntelliFilterTest(ByVal BminV As Double, ByVal BminVerr As Double) As Boolean
        If Not InBetween(BminV, 0.3, 1.0, False) Then Return False
        If Not InvalidDouble(BminVerr) AndAlso BminVerr > 0.02 Then Return False
        Return True
    End Function


    Private Function BuildOneBandCell(ByVal Mag As Double, ByVal MagErr As Double) As String
        Try
            If Not PhotoRT.PM.IDCard.HideErrorValues Then       ' Display error values
                ' A magnitude of exactly 0.0 is treated as no value and shown as an empty cell.
                ' This also blanks a B-V that works out to exactly zero.
                If Not Mag = 0.0 Then
                    If InvalidDouble(MagErr) Then
                        Return AddTrailingZeroesFrac(System.Math.Round(Mag, 3), 3)
                    Else
                        ' Both the value and the error are rounded to three decimals. For example,
                        ' 12.34567 with 0.0214 becomes 12.346 and 0.021, each passed to
                        ' AddTrailingZeroesFrac with 3.
                        Return AddTrailingZeroesFrac(System.Math.Round(Mag, 3), 3) & " (" & AddTrailingZeroesFrac(System.Math.Round(MagErr, 3), 3) & ")"
                    End If
                Else
                    Return ""
                End If
            Else                                                ' Don't display error values
                If Not Mag = 0.0 Then
                    Return AddTrailingZeroesFrac(System.Math.Round(Mag, 3), 3)
                Else
                    Return ""
                End If
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Setting the selection colors to white and the usage color stops a selected row from hiding
    ''' its color. The loop covers all eight columns.
    ''' </summary>
    Private Sub SetRowColorAccordingToUsage(ByVal SelectedRow As Int16, ByVal ForeColor As Color)
        For Counter As Int16 = 0 To 7
            DGV.Rows(SelectedRow).Cells(Counter).Style.ForeColor = ForeColor
            DGV.Rows(SelectedRow).Cells(Counter).Style.SelectionBackColor = Color.White
            DGV.Rows(SelectedRow).Cells(Counter).Style.SelectionForeColor = ForeColor
        Next
    End Sub
    Private Function GetRowColorAccordingToUsage(ByVal mUsage As String) As Color
        ' Because of Option Compare Text, "chk" or "r" match as well. An empty or unknown usage
        ' gives black.
        Select Case mUsage
            Case "R"
                Return Color.Red
            Case "Chk"
                Return Color.DeepSkyBlue
            Case "C"
                Return Color.DarkOrange
            Case Else
                Return Color.Black
        End Select
    End Function

    Private Sub DGV_RowClicked(Sender As Object, e As DataGridViewCellEventArgs) Handles DGV.CellClick
        Try
            Dim SelectedRow As Int16
            ' A header click gives RowIndex -1. DGV.Rows(-1) then throws, the Catch block swallows
            ' it, and no usage changes.
            SelectedRow = e.RowIndex
            ' The checked radio button chooses the usage code. The star is identified to the
            ' parent by its AUID in column 7.
            If None_RB.Checked Then
                ParentIDCardForm.CompStarSetUsage(DGV.Rows(SelectedRow).Cells(7).Value, "")
            ElseIf RefStars_RB.Checked Then
                ParentIDCardForm.CompStarSetUsage(DGV.Rows(SelectedRow).Cells(7).Value, "R")
            ElseIf CheckStar_RB.Checked Then
                ParentIDCardForm.CompStarSetUsage(DGV.Rows(SelectedRow).Cells(7).Value, "Chk")
            Else
                ParentIDCardForm.CompStarSetUsage(DGV.Rows(SelectedRow).Cells(7).Value, "C")
            End If
            ' Refilling starts RowCount over at 1, so the scroll position is saved first and
            ' restored afterward to keep the clicked row in view.
            Dim Temp As Integer = DGV.FirstDisplayedScrollingRowIndex
            DGV_UpdateCells()
            DGV.FirstDisplayedScrollingRowIndex = Temp
        Catch ex As Exception
        End Try
    End Sub

    Private Sub DGV_CellMouseEnter(Sender As Object, e As DataGridViewCellEventArgs) Handles DGV.CellMouseEnter
        ' Cell tooltips are turned off each time the mouse enters a cell.
        DGV.ShowCellToolTips = False
    End Sub

    Private Sub DGV_CellMouseDown(Sender As Object, e As DataGridViewCellMouseEventArgs) Handles DGV.CellMouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' Only right-clicks on real cells are recorded. Header clicks keep the earlier
            ' coordinates, which start at row 0, column 0.
            If Not e.RowIndex = -1 AndAlso Not e.ColumnIndex = -1 Then
                RowSelected = e.RowIndex
                ColSelected = e.ColumnIndex
            End If
        End If
    End Sub

    Dim RowSelected As Int32
    Dim ColSelected As Int32

    Private Sub DGV_CopyCell(sender As Object, e As EventArgs)
        Try
            ' An empty cell holds Nothing or "", and Clipboard.SetText throws on either. The Catch
            ' then leaves the clipboard unchanged.
            Clipboard.SetText(DGV.Rows(RowSelected).Cells(ColSelected).Value.ToString)
        Catch ex As Exception

        End Try

    End Sub

    Private Sub DGV_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs)
        ' Subscribed in DGV_Initialize, but it returns at once, so value changes cause no action
        ' here.
        Exit Sub
    End Sub

    Private Sub DGV_CellDirtyChanged(sender As Object, e As EventArgs)
        If DGV.IsCurrentCellDirty Then
            ' Commits a pending edit as soon as the cell becomes dirty, so CellValueChanged fires
            ' without waiting for the cell to lose focus.
            DGV.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

    Private Sub Apply_Btn_Click(sender As Object, e As EventArgs) Handles Apply_Btn.Click
        PhotoRT.ExtendedBringToFront(Me)
        GoodToGo = True
        ' Stars are only checked when the parent reports ShowingPngFile. Otherwise, Apply always
        ' succeeds.
        If ParentIDCardForm.ShowingPngFile Then
            ' Find returns the first star with a matching usage, or Nothing. Only whether each one
            ' exists is checked, so having several stars marked "R" is accepted.
            Dim CheckStar As FitsFile.PhoransoStar = mAAVSOCompStarList.Find(Function(c) c.Usage = "Chk")
            Dim RefStar As FitsFile.PhoransoStar = mAAVSOCompStarList.Find(Function(c) c.Usage = "R")
            If IsNothing(CheckStar) AndAlso IsNothing(RefStar) Then
                GoodToGo = False
                MsgBox("You have to select one Check star and at least one Reference star", MsgBoxStyle.Exclamation, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion)
            ElseIf IsNothing(CheckStar) Then
                GoodToGo = False
                MsgBox("You have to select one Check star", MsgBoxStyle.Exclamation, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion)
            ElseIf IsNothing(RefStar) Then
                GoodToGo = False
                MsgBox("You have to select at least one Reference star" & vbCrLf & "Select more than one for Ensemble photometry", MsgBoxStyle.Exclamation, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion)
            End If
        End If
        If GoodToGo Then
            ' On success the parent rebuilds its comparison star lists, and Close runs Form_Close,
            ' which clears the parent's visibility flag.
            ParentIDCardForm.FillComparisonStarsDropDownLists()
            Me.Close()
        End If
    End Sub


    Private Sub SetPanelButtonsLocation()
        'Move some buttons if needed
        If Not PhotoRT.PM.IDCard.HideErrorValues Then
            Apply_Btn.Location = New Point(SX(102), SY(18))
            IntelliFilter_CB.Location = New Point(SX(300), SY(21))
            HideErrorValues_CB.Location = New Point(SX(480), SY(21))
        Else
            Apply_Btn.Location = New Point(SX(60), SY(18))
            IntelliFilter_CB.Location = New Point(SX(180), SY(21))
            HideErrorValues_CB.Location = New Point(SX(280), SY(21))
        End If
    End Sub
    Private Sub HideErrorValues_CB_CheckedChanged(sender As Object, e As EventArgs) Handles HideErrorValues_CB.CheckedChanged
        Try
            PhotoRT.ExtendedBringToFront(Me)
            ' The setting is stored first because SetPanelButtonsLocation, DGV_CalculateWidth and
            ' BuildOneBandCell all read it rather than the checkbox.
            PhotoRT.PM.IDCard.HideErrorValues = HideErrorValues_CB.Checked
            SetPanelButtonsLocation()
            DGV_CalculateWidth()
            ' A refill is needed because the cell text differs between the two modes.
            DGV_UpdateCells()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub IntelliFilter_CB_CheckedChanged(sender As Object, e As EventArgs) Handles IntelliFilter_CB.CheckedChanged
        Try
            PhotoRT.ExtendedBringToFront(Me)
            ' Only the rows change with this setting, so the grid is refilled without resizing.
            PhotoRT.PM.IDCard.IntelliFilter = IntelliFilter_CB.Checked
            DGV_UpdateCells()
        Catch ex As Exception

        End Try
    End Sub
End Class
