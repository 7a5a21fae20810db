' Builds master Bias, Dark and normalized Flat images from a user-picked file list, and runs a
' background calibration of a science-image folder against a saved calibration group. Master
' entries live in DGVitems and are mirrored row by row into the grid, so list index and row index
' must stay aligned; groups are saved to and loaded from XML files in CalibrationGroupFolder.
' Settings flow between the controls and PhotoRT.PM, and FormIsLoading stops the change handlers
' from writing back while values are pushed into controls. Calibration runs on mBGW, which sends
' status text and progress-bar commands back through ReportProgress, using a Recipient value in
' place of a percentage. Option Compare Text makes the string tests below case-insensitive, so
' "median" would still match "Median".
Option Compare Text
Imports MyFITS
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Text
Imports Microsoft.WindowsAPICodePack.Dialogs
Public Class CalibrateFilesForm
    ''' <summary>
    ''' Each calibration group is one file in this folder, named exactly as the group name with no
    ''' extension; Initialize creates the folder before any group is loaded.
    ''' </summary>
    Public CalibrationGroupFolder As String = PhotoRT.DocumentsFolder & "\CalibrationGroups"
    ''' <summary>
    ''' When CalibrationGroupSelectorVisible is True, the load buttons reshow this existing selector
    ''' instead of building a new one, and closing this form closes it too.
    ''' </summary>
    Public CalibrationGroupSelector As CalibrationGroupSelectorForm
    Public CalibrationGroupSelectorVisible As Boolean = False
    ''' <summary>
    ''' Guards DGV_Initialize so the dirty-state handler and the eight columns are added only once
    ''' per form.
    ''' </summary>
    Private DGV_Initialized As Boolean = False
    ''' <summary>
    ''' Created in BGW_DoWork for each run; Abort_Btn_Click sets its Abort flag, so it must exist
    ''' before the Abort button can be used.
    ''' </summary>
    Private ImageCalibrator As ImageCalibration
    Private Aborted As Boolean
    Public Logger As Logger
    ''' <summary>
    ''' While True, every CheckedChanged, SelectedIndexChanged and Leave handler returns at once, so
    ''' assigning control values in code neither rewrites PM nor changes the layout.
    ''' </summary>
    Private FormIsLoading As Boolean = True
    ''' <summary>
    ''' Backing list for the grid: row i shows DGVitems(i), and DGV_CellMouseDown and
    ''' RemoveMasterImage_Btn_Click index this list with grid row indexes.
    ''' </summary>
    Private DGVitems As New List(Of ImageCalibration.MasterImageItem)
    ''' <summary>
    ''' Index of the next row DGV_AddRow will create; it must be reset to 0 together with
    ''' DGV.Rows.Clear before a rebuild.
    ''' </summary>
    Private DGV_RowCounter As Integer = 0
    ''' <summary>
    ''' The three per-type counters number the Abbreviation cells, e.g. the second Dark added
    ''' becomes "&lt;Master Dark 2&gt;"; DGV_Repopulate resets them to 0.
    ''' </summary>
    Private BiasImageCounter As Integer = 0
    Private DarkImageCounter As Integer = 0
    Private FlatImageCounter As Integer = 0
    ''' <summary>
    ''' Row and column of the last left click on a data cell, kept so the header click can restore
    ''' the current cell.
    ''' </summary>
    Private RowSelected As Integer
    Private ColSelected As Integer

    ''' <summary>
    ''' These values travel as the ProgressPercentage argument of ReportProgress, not as
    ''' percentages; BGW_ProgressChanged switches on them to decide which control receives the text
    ''' in UserState.
    ''' </summary>
    Public Enum Recipient
        Status2_TB = 1
        Status2Append_TB = 2
        ProgressBar_PB = 3
        ShowLogFileButton = 4
    End Enum

    ''' <summary>
    ''' Moves the form's top-left to the bottom-right corner of the primary screen, so it appears
    ''' off-screen until Initialize places it with ParentChildWindowPlacement and
    ''' PositionFormRelativeToPreviousForm.
    ''' </summary>
    Private Sub Form_Loading(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Me.StartPosition = FormStartPosition.Manual
            Dim FormPosition As New Point() With {.X = Screen.PrimaryScreen.Bounds.Width, _
                                                  .Y = Screen.PrimaryScreen.Bounds.Height}
            Me.Location = FormPosition


            Me.MdiParent = PhotoRT
            ' Runs during Show inside Initialize, where FormIsLoading is already True, so
            ' LogErrorsOnly_CB_CheckedChanged returns early and does not touch the Logger.
            LogErrorsOnly_CB.Checked = PhotoRT.PM.Calibration.LogErrorsOnly
            mBGW.WorkerSupportsCancellation = True
            mBGW.WorkerReportsProgress = True ' always True
            PhotoRT.UpdateMainMenuItemsVisibility()
            ' Hooks every control on the form so a click anywhere raises the form above other MDI
            ' children.
            HandleClickRecursive(Me)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Adds Control_Click to the container and walks its Controls collection recursively, so nested
    ''' panels, tab pages and their children are all covered.
    ''' </summary>
    Protected Sub HandleClickRecursive(ByVal Container As Control)
        AddHandler Container.Click, AddressOf Control_Click

        For Each ctl As Control In Container.Controls
            AddHandler ctl.Click, AddressOf Control_Click
            HandleClickRecursive(ctl)
        Next ctl
    End Sub
    Private Sub Control_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.BringToFront()
    End Sub
    ''' <summary>
    ''' Control values are copied to PM, and PM is then written to file.
    ''' </summary>
    Private Sub Form_Close(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closes the group selector first, then copies the folder boxes, method choice, Solve
        ' checkbox and open tab into PM, and only then writes PM to disk.
        Try
            If CalibrationGroupSelectorVisible Then
                CalibrationGroupSelector.Close()
            End If
            PhotoRT.PM.Calibration.ScienceImagesFolder = RawImagesFolder_TB.Text
            PhotoRT.PM.Calibration.CalibratedImagesSubfolder = CalibratedFilesFolder_TB.Text
            PhotoRT.PM.Calibration.MasterFilesSubfolder = MasterFilesFolder_TB.Text
            ' Neither Standard nor Advanced checked means Custom, the same mapping PopulateGlobals
            ' uses for the worker.
            If StandardCalibration_RB.Checked Then
                PhotoRT.PM.Calibration.CalibrationMethod = PersistentMemory.eCalibrationMethod.cStandard
            ElseIf AdvancedCalibration_RB.Checked Then
                PhotoRT.PM.Calibration.CalibrationMethod = PersistentMemory.eCalibrationMethod.cAdvanced
            Else
                PhotoRT.PM.Calibration.CalibrationMethod = PersistentMemory.eCalibrationMethod.cCustom
            End If
            ' The combo index is stored directly as the custom-method value, so item order in
            ' CustomCalibration_CB must match the numeric values UpdateCalibrationMethodFields
            ' reads back.
            PhotoRT.PM.Calibration.CustomCalibrationMethod = CustomCalibration_CB.SelectedIndex
            PhotoRT.PM.Calibration.SolveDuringCalibration = SolveDuringCalibration_CB.Checked
            PhotoRT.PM.Calibration.LastOpenTabIndex = TabControl1.SelectedIndex
            ' Kept in its own Try because Logger stays Nothing until a calibration has started;
            ' without it, a missing Logger would skip the PM write below.
            Try
                mBGW.CancelAsync()
                Me.Logger.Terminate()
            Catch ex As Exception
            End Try
            PhotoRT.CalibrateFilesFormVisible = False
            PhotoRT.PM.WriteMemoryToFile(False)
            Base.CollectMemory()
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Extends activation so the form comes to the front inside the MDI parent.
    ''' </summary>
    Private Sub Form_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        PhotoRT.ExtendedBringToFront(Me)
    End Sub

    ''' <summary>
    ''' Sets up and shows the form and returns True on success; on any exception it logs through
    ''' whichever Logger exists and returns False. FormIsLoading is raised first so the control
    ''' assignments below do not fire their handlers, and lowered just before MasterBias_RB is
    ''' checked so that handler does run.
    ''' </summary>
    Public Function Initialize() As Boolean
        Try
            FormIsLoading = True
            Me.MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
            ' Reloads PM from disk before any of its values are read, so the form shows the
            ' persisted settings rather than whatever is in memory.
            PhotoRT.PM.ReadMemoryFromFile()
            TabControl1.SelectedIndex = PhotoRT.PM.Calibration.LastOpenTabIndex
            Me.Show()
            PhotoRT.CalibrateFilesFormVisible = True
            ' Placement order matters: ParentChildWindowPlacement positions the form first, then
            ' PositionFormRelativeToPreviousForm overrides Top and Left with the cascade offset.
            Base.ParentChildWindowPlacement(PhotoRT, Me, Base.eWindowPlacementMethod.cTopLeftPlacement)
            PositionFormRelativeToPreviousForm()
            ' Must precede LoadCalibrationGroupContents: the grid needs its columns before rows
            ' are added, and DGV_Initialize clears DGVitems, which would wipe a group loaded
            ' earlier.
            DGV_Initialize()
            Base.CreateSubfolderWithPermissionsOfParentFolder(CalibrationGroupFolder)
            ' An empty ActiveCalibrationGroup means no group was ever saved or loaded; a name
            ' whose file is gone fails silently inside LoadCalibrationGroupContents.
            If PhotoRT.PM.Calibration.ActiveCalibrationGroup <> "" Then
                LoadCalibrationGroupContents(PhotoRT.PM.Calibration.ActiveCalibrationGroup)
            End If

            RawImagesFolder_TB.Text = PhotoRT.PM.Calibration.ScienceImagesFolder
            CalibratedFilesFolder_TB.Text = PhotoRT.PM.Calibration.CalibratedImagesSubfolder
            MasterFilesFolder_TB.Text = PhotoRT.PM.Calibration.MasterFilesSubfolder
            UpdateCalibrationMethodFields()

            SolveDuringCalibration_CB.Checked = PhotoRT.PM.Calibration.SolveDuringCalibration
            RemainingTime_TB.Text = "--"
            MasterBiasFrameForFlat_CB.Checked = PhotoRT.PM.Calibration.MasterBiasForFlatCB
            MasterDarkFrameForFlat_CB.Checked = PhotoRT.PM.Calibration.MasterDarkForFlatCB

            PhotoRT.WriteStatus(Me, "Add master images to your Calibration group. Then give the group a name and use Save Calibration group" & vbCrLf & _
                                "to save it for later usage. Use Load Calibration group to open an existing Calibration group", False, 1)
            PhotoRT.WriteStatus(Me, "Select the folder which contains your Science images first. If your Master Dark exposure times do not match with" & vbCrLf & _
                                "your Science images, click 'Scale Master Dark image during calibration' to make them match (advised)", False, 2)

            ' Assigned while FormIsLoading is still True, so MathMethod_CB_SelectedIndexChanged
            ' neither toggles the sigma controls nor stores StandardMathOperator at this point.
            MathMethod_CB.SelectedIndex = 1 ' Median
            Abort_Btn.Enabled = False
            ShowLogFile_Btn.Enabled = False
            FormIsLoading = False
            ' A RadioButton raises CheckedChanged only when its value actually changes, so if
            ' MasterBias_RB already starts checked, the layout set by its handler is not applied
            ' here.
            MasterBias_RB.Checked = True ' triggers the sequence which updates boxes / buttons on the form initially
            Return True
        Catch ex As Exception
            ' Logger may still be Nothing this early, so the application-wide PhotoRT.Logger is
            ' used to record the failure.
            If IsNothing(Me.Logger) Then
                Me.Logger = PhotoRT.Logger
            End If
            Me.Logger.Log(Logger.LogType.ErrorM, "CalibrateFilesForm - Initialize failed: " & ex.Message, Nothing)
            FormIsLoading = False
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Pushes the stored calibration method into the radio buttons and the custom-method combo.
    ''' FormIsLoading is saved and restored rather than simply cleared, so a call made during
    ''' Initialize leaves it True and a later call leaves it False; either way the radio and combo
    ''' handlers stay silent and do not write PM back.
    ''' </summary>
    Public Sub UpdateCalibrationMethodFields()
        Dim RestoreFormLoadingState As Boolean = FormIsLoading
        FormIsLoading = True
        ' Selects the combo item whose index equals the stored CustomCalibrationMethod value.
        CustomCalibration_CB.SelectedIndex = PhotoRT.PM.Calibration.CustomCalibrationMethod
        Select Case PhotoRT.PM.Calibration.CalibrationMethod
            Case PersistentMemory.eCalibrationMethod.cStandard
                StandardCalibration_RB.Checked = True
            Case PersistentMemory.eCalibrationMethod.cAdvanced
                AdvancedCalibration_RB.Checked = True
            Case PersistentMemory.eCalibrationMethod.cCustom
                CustomCalibration_RB.Checked = True
        End Select
        FormIsLoading = RestoreFormLoadingState
    End Sub
    ''' <summary>
    ''' Cascades successive instances: each is placed at the stored previous position, which then
    ''' moves down by the non-client height less one border and SY(4). Example: Height 600,
    ''' ClientSize.Height 561, border 1 and SY(4)=4 step the next form 34 pixels lower. When the
    ''' next top would pass PhotoRT.Height minus SY(100), it wraps to 0 and shifts right by SX(50).
    ''' </summary>
    Public Sub PositionFormRelativeToPreviousForm()
        ' With no forms registered in ListOfCalibrateFilesForms the cascade restarts at the
        ' parent's top-left corner.
        If PhotoRT.ListOfCalibrateFilesForms.Count = 0 Then
            Me.Top = 0
            Me.Left = 0
            PhotoRT.CalibrateFilesFormPreviousTop = 0
            PhotoRT.CalibrateFilesFormPreviousLeft = 0
        End If
        Me.Top = PhotoRT.CalibrateFilesFormPreviousTop
        Me.Left = PhotoRT.CalibrateFilesFormPreviousLeft
        PhotoRT.CalibrateFilesFormPreviousTop += Me.Height - Me.ClientSize.Height - System.Windows.Forms.SystemInformation.BorderSize.Height - Base.SY(4)
        If PhotoRT.CalibrateFilesFormPreviousTop > PhotoRT.Height - Base.SY(100) Then
            PhotoRT.CalibrateFilesFormPreviousTop = 0
            PhotoRT.CalibrateFilesFormPreviousLeft += Base.SX(50)
        End If
    End Sub


    ''' <summary>
    ''' Configures the grid and builds eight columns: index 0 is the editable checkbox, and 1 to 7
    ''' are read-only text for Abbreviation, Type, Filter, Exposure, Binning, Temp and Size, the
    ''' cell indexes DGV_AddRow writes to.
    ''' </summary>
    Private Sub DGV_Initialize()
        Try
            If DGV_Initialized Then Return
            ' Commits a checkbox edit the moment it becomes dirty, so a tick is stored in the cell
            ' at once instead of only when the current cell moves.
            AddHandler DGV.CurrentCellDirtyStateChanged, AddressOf DGV_CellDirtyChanged
            With DGV
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .AllowUserToResizeColumns = True
                .AllowUserToResizeRows = False
                .AllowUserToOrderColumns = False
                .MultiSelect = True
                .EditMode = DataGridViewEditMode.EditOnEnter
                .RowHeadersVisible = False ' hides the leftmost column
                .RowsDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                .RowTemplate.Height = Base.SY(DGVRowHeight)
                ' Full-row selection together with MultiSelect lets RemoveMasterImage_Btn_Click
                ' remove several entries through SelectedRows.
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
                .ColumnHeadersDefaultCellStyle.SelectionBackColor = .ColumnHeadersDefaultCellStyle.BackColor
                .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                .Columns.Clear()
            End With

            ' first column ("Selected") is special
            Dim cb As New DataGridViewCheckBoxCell
            ' Column 0 holds each item's Selected flag; width is fixed and Fill mode does not
            ' resize it, because AutoSizeMode is None.
            Dim NewColumn As New DataGridViewColumn
            NewColumn.CellTemplate = cb
            NewColumn.HeaderText = ""
            NewColumn.ReadOnly = False
            NewColumn.Width = Base.SX(22)
            NewColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            NewColumn.SortMode = DataGridViewColumnSortMode.NotSortable
            DGV.Columns.Add(NewColumn)

            ' Abbreviation is fixed-width like column 0; the remaining columns share the leftover
            ' width through the grid's Fill mode, each with a minimum.
            Dim TextColumn As New DataGridViewTextBoxCell
            NewColumn = New DataGridViewColumn
            NewColumn.CellTemplate = TextColumn
            NewColumn.HeaderText = "Abbreviation"
            NewColumn.ReadOnly = True
            NewColumn.Width = Base.SX(100)
            NewColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DGV.Columns.Add(NewColumn)
            Dim TextColumn2 As New DataGridViewTextBoxCell
            NewColumn = New DataGridViewColumn
            NewColumn.CellTemplate = TextColumn2
            NewColumn.HeaderText = "Type"
            NewColumn.ReadOnly = True
            NewColumn.MinimumWidth = Base.SX(30)
            DGV.Columns.Add(NewColumn)

            Dim TextColumn3 As New DataGridViewTextBoxCell
            NewColumn = New DataGridViewColumn
            NewColumn.CellTemplate = TextColumn2
            NewColumn.HeaderText = "Filter"
            NewColumn.ReadOnly = True
            NewColumn.MinimumWidth = Base.SX(30)
            NewColumn.SortMode = DataGridViewColumnSortMode.NotSortable
            DGV.Columns.Add(NewColumn)

            Dim TextColumn4 As New DataGridViewTextBoxCell
            NewColumn = New DataGridViewColumn
            NewColumn.CellTemplate = TextColumn2
            NewColumn.HeaderText = "Exposure"
            NewColumn.ReadOnly = True
            NewColumn.MinimumWidth = Base.SX(45)
            NewColumn.SortMode = DataGridViewColumnSortMode.NotSortable
            DGV.Columns.Add(NewColumn)

            Dim TextColumn5 As New DataGridViewTextBoxCell
            NewColumn = New DataGridViewColumn
            NewColumn.CellTemplate = TextColumn2
            NewColumn.HeaderText = "Binning"
            NewColumn.ReadOnly = True
            NewColumn.MinimumWidth = Base.SX(45)
            NewColumn.SortMode = DataGridViewColumnSortMode.NotSortable
            DGV.Columns.Add(NewColumn)

            Dim TextColumn6 As New DataGridViewTextBoxCell
            NewColumn = New DataGridViewColumn
            NewColumn.CellTemplate = TextColumn2
            NewColumn.HeaderText = "Temp"
            NewColumn.ReadOnly = True
            NewColumn.MinimumWidth = Base.SX(45)
            NewColumn.SortMode = DataGridViewColumnSortMode.NotSortable
            DGV.Columns.Add(NewColumn)

            Dim TextColumn7 As New DataGridViewTextBoxCell
            NewColumn = New DataGridViewColumn
            NewColumn.CellTemplate = TextColumn2
            NewColumn.HeaderText = "Size"
            NewColumn.ReadOnly = True
            NewColumn.MinimumWidth = Base.SX(45)
            NewColumn.SortMode = DataGridViewColumnSortMode.NotSortable
            DGV.Columns.Add(NewColumn)
            ' Empties the backing list so grid and list start in step with zero rows.
            DGVitems.Clear()
            Me.Show()
            ' Set last, so if anything above throws the flag stays False and the next call
            ' rebuilds the grid.
            DGV_Initialized = True
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Adds a row for each DGVitems entry, offering to drop entries whose files no longer exist.
    ''' The list is reversed and walked from the end, which visits items in their original order
    ''' while RemoveAt only shifts indexes already visited; a second Reverse restores the order.
    ''' Example: [A,B,C] becomes [C,B,A]; rows are added for A, B, C; removing B leaves [C,A], which
    ''' reverses back to [A,C], matching the rows.
    ''' </summary>
    Private Sub DGV_Populate()
        Try
            Me.Show()
            DGVitems.Reverse()
            For ii As Integer = DGVitems.Count - 1 To 0 Step -1
                If Not My.Computer.FileSystem.FileExists(DGVitems(ii).FileName) Then
                    Dim MsgBoxResult As MsgBoxResult = _
                    MsgBox("The " & DGVitems(ii).FileType & " file " & DGVitems(ii).FileName & " no longer exists. " & _
                           "Remove it from this Calibration Group?", vbYesNo + vbQuestion + vbCritical, "Zentatia " & Base.ConvertPhoransoProductVersionToAutoUpdaterVersion)
                    ' Choosing No keeps the entry and shows its row even though the file is
                    ' missing.
                    If MsgBoxResult = MsgBoxResult.Yes Then
                        DGVitems.RemoveAt(ii)
                    Else
                        DGV_AddRow(DGVitems(ii))
                    End If
                Else
                    DGV_AddRow(DGVitems(ii))
                End If
            Next ii
            DGVitems.Reverse()

            ' Puts the current cell on the first row; with an empty list Rows(0) throws and the
            ' empty Catch ends the method.
            DGV.CurrentCell = DGV.Rows(0).Cells(0)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Grows RowCount by one and fills row DGV_RowCounter, so callers must clear the rows and reset
    ''' the counter before a rebuild. FileType is matched after ToUpper and Trim, so " dark" still
    ''' counts as a Dark; a non-empty unrecognised type only leaves the Abbreviation cell blank. A
    ''' FileType of Nothing throws at ToUpper and ends in the Catch, which shows the IMAGETYP
    ''' message.
    ''' </summary>
    Private Sub DGV_AddRow(ByVal mDGVItem As ImageCalibration.MasterImageItem)
        Try
            ' Adds a Row to the DGV and populates the cells with mDGVItem's data
            DGV.RowCount = DGV_RowCounter + 1
            DGV.Rows(DGV_RowCounter).Cells(0).Value = mDGVItem.Selected
            Select Case mDGVItem.FileType.ToUpper.Trim
                Case "Bias".ToUpper
                    BiasImageCounter += 1
                    DGV.Rows(DGV_RowCounter).Cells(1).Value = "<Master Bias " & (BiasImageCounter).ToString & ">"
                Case "Dark".ToUpper
                    DarkImageCounter += 1
                    DGV.Rows(DGV_RowCounter).Cells(1).Value = "<Master Dark " & (DarkImageCounter).ToString & ">"
                Case "Flat".ToUpper
                    FlatImageCounter += 1
                    DGV.Rows(DGV_RowCounter).Cells(1).Value = "<Master Flat " & (FlatImageCounter).ToString & ">"
            End Select
            DGV.Rows(DGV_RowCounter).Cells(2).Value = mDGVItem.FileType.ToUpper
            DGV.Rows(DGV_RowCounter).Cells(3).Value = mDGVItem.Filter
            ' Example: an exposure of 29.996 rounds to 30 and shows as "30 sec"; a temperature of
            ' -10.004 shows as "-10 °".
            DGV.Rows(DGV_RowCounter).Cells(4).Value = Math.Round(mDGVItem.Exposure, 2).ToString & " sec"
            DGV.Rows(DGV_RowCounter).Cells(5).Value = mDGVItem.Binning
            DGV.Rows(DGV_RowCounter).Cells(6).Value = Math.Round(mDGVItem.Temperature, 2).ToString & " °"
            DGV.Rows(DGV_RowCounter).Cells(7).Value = mDGVItem.FileSize
            ' Each new row becomes current, so after a full population the last row added is
            ' current until DGV_Populate moves to row 0.
            DGV.CurrentCell = DGV.Rows(DGV_RowCounter).Cells(0)
            DGV_RowCounter += 1
        Catch ex As Exception
            MsgBox("File " & mDGVItem.FileName & " has invalid IMAGETYP (should be Bias, Dark or Flat)", MsgBoxStyle.Exclamation, "Zentatia " & Base.ConvertPhoransoProductVersionToAutoUpdaterVersion)
            Base.PhoransothrowError(ex, False)
        End Try
    End Sub
    ''' <summary>
    ''' A left click on a data row shows that entry's file name and, in column 0, flips its Selected
    ''' flag in DGVitems; the checkbox cell itself changes through grid editing and the dirty-state
    ''' commit. A left click on the column 0 header (row -1) inverts every entry and writes the
    ''' flags into the cells.
    ''' </summary>
    Private Sub DGV_CellMouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DGV.CellMouseDown
        Try
            If e.Button = Windows.Forms.MouseButtons.Left AndAlso e.RowIndex <> -1 Then
                ' Cell is selected: show its file name and move the checkmark if it's in column 0
                RowSelected = e.RowIndex
                ColSelected = e.ColumnIndex
                FullFileName_TB.Text = DGVitems(RowSelected).FileName
                If e.Button = Windows.Forms.MouseButtons.Left AndAlso ColSelected = 0 Then
                    DGVitems(RowSelected).Selected = Not DGVitems(RowSelected).Selected
                End If
            ElseIf e.Button = Windows.Forms.MouseButtons.Left AndAlso e.ColumnIndex = 0 Then
                For mRowCount As Integer = 0 To DGV_RowCounter - 1 Step 1
                    DGVitems(mRowCount).Selected = Not DGVitems(mRowCount).Selected
                    DGV.Rows(mRowCount).Cells(0).Value = DGVitems(mRowCount).Selected
                Next mRowCount
                ' Moving the current cell off RowSelected and back ends the edit started by
                ' EditOnEnter, so the current row's checkbox shows the value written above; with a
                ' single row Rows(1) throws and the Catch ends the handler after the inversion.
                If RowSelected = 0 Then
                    DGV.CurrentCell = DGV.Rows(1).Cells(0)
                Else
                    DGV.CurrentCell = DGV.Rows(0).Cells(0)
                End If
                DGV.CurrentCell = DGV.Rows(RowSelected).Cells(0)
            End If
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Commits an edit as soon as the current cell becomes dirty, which for the checkbox column
    ''' means on the click itself.
    ''' </summary>
    Private Sub DGV_CellDirtyChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If DGV.IsCurrentCellDirty Then
            DGV.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub
    ''' <summary>
    ''' Resets the per-type abbreviation counters and the row counter, then rebuilds every row from
    ''' DGVitems; an empty list makes DGVitems(0) throw, leaving the grid empty and the file-name
    ''' box unchanged.
    ''' </summary>
    Private Sub DGV_Repopulate()
        ' clears the DataGrid and the underlying DGVitems, then repopulates it
        Try
            BiasImageCounter = 0
            DarkImageCounter = 0
            FlatImageCounter = 0
            DGV.Rows.Clear()
            DGV_RowCounter = 0
            DGV_Populate()
            FullFileName_TB.Text = DGVitems(0).FileName
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Appends every picked path to the source list without filtering duplicates; a cancelled
    ''' selector returns Nothing and nothing is added.
    ''' </summary>
    Private Sub AddFiles_Btn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddFiles_Btn.Click
        Try
            Dim mFileArray() As String

            mFileArray = Base.MyFileSelector(True, "", "", True, "")
            If IsNothing(mFileArray) Then Return
            For Each mFile As String In mFileArray
                SelectedFiles_LB.Items.Add(mFile)
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Clears only the source list, leaving the master-frame boxes and the grid unchanged.
    ''' </summary>
    Private Sub ClearList_Btn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ClearList_Btn.Click
        SelectedFiles_LB.Items.Clear()
        SelectedFiles_LB.Refresh()
    End Sub

    ''' <summary>
    ''' Combines the listed frames into one master file. It needs at least two files, picks the
    ''' master type from the radio buttons, has FileCompatibilityChecker validate the set and supply
    ''' mean exposure, mean CCD temperature and filter, then stacks with the chosen method. Flats
    ''' are first corrected by optional Master Bias and exposure-scaled Master Dark, normalized one
    ''' by one, and only then stacked. The result is written beside the first listed file and
    ''' opened.
    ''' </summary>
    Private Sub CreateMasterImage_Btn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CreateMasterImage_Btn.Click
        Try
            Dim MasterFileType As String ' Bias, Dark or Flat
            Dim MasterDarkFrameFN As String
            If SelectedFiles_LB.Items.Count < 2 Then
                MsgBox("You have to add at least 2 images before creating a Master image", MsgBoxStyle.Exclamation, "Zentatia " & Base.ConvertPhoransoProductVersionToAutoUpdaterVersion)
                Return
            End If
            If MasterBias_RB.Checked Then
                MasterFileType = "MasterBias"
            ElseIf MasterDark_RB.Checked Then
                MasterFileType = "MasterDark"
            Else
                MasterFileType = "MasterFlat_Normalized"
                MasterDarkFrameFN = MasterDarkFrame_TB.Text
            End If
            ' The flat-only checks stop before any file is read when a ticked correction frame has
            ' no file chosen; Bias is checked before Dark.
            If MasterFlat_RB.Checked Then
                If MasterBiasFrameForFlat_CB.Checked AndAlso MasterBiasFrame_TB.Text = "" Then
                    MsgBox("No Master Bias image present. Can not create a Master Flat", MsgBoxStyle.Exclamation, "Zentatia " & Base.ConvertPhoransoProductVersionToAutoUpdaterVersion)
                    Return
                ElseIf MasterDarkFrameForFlat_CB.Checked AndAlso MasterDarkFrame_TB.Text = "" Then
                    MsgBox("No Master Dark image present. Can not create a Master Flat", MsgBoxStyle.Exclamation, "Zentatia " & Base.ConvertPhoransoProductVersionToAutoUpdaterVersion)
                    Return
                End If
            End If
            ' Copies the list to an array so the rest of the method and the checker work on a
            ' fixed set even if the list box changes.
            Dim ImagesCopied(SelectedFiles_LB.Items.Count - 1) As String
            Base.WaitCursor(True)
            SelectedFiles_LB.Items.CopyTo(ImagesCopied, 0)
            PhotoRT.WriteStatus(Me, "Checking images compatibility...", False, CalibrateFilesForm.Recipient.ProgressBar_PB)
            Dim FileChecker As New FileCompatibilityChecker(ImagesCopied, Me)
            FileChecker.MasterFileType = MasterFileType
            FileChecker.MasterDarkFrameFileName = MasterDarkFrameFN
            ' The -1 and empty starting values are replaced by CheckCompatibility; they are later
            ' written into the Dark and Flat headers and file names.
            Dim MeanExposureTime As Double = -1
            Dim MeanCCDTemp As Double = -1
            Dim Filter As String = ""
            If Not FileChecker.CheckCompatibility(MeanExposureTime, MeanCCDTemp, Filter, MasterDarkFrameForFlat_CB.Checked) Then
                PhotoRT.WriteStatus(Me, "Calibration failed", False, CalibrateFilesForm.Recipient.ProgressBar_PB)
                MsgBox(FileChecker.FailReason, MsgBoxStyle.Exclamation, "Error")
                Base.WaitCursor(False)
                Return
            End If
            ' Create a filename for the Master image which is based on the filename of the FIRST image being added
            Dim MasterFileName As String = Base.ExtractPathFromFileName(ImagesCopied(0)) & "\"
            MasterFileName &= MasterFileType
            ' SelectedItem is an Object compared with strings under Option Compare Text; if
            ' nothing matches, the name gets no extension at all.
            Select Case MathMethod_CB.SelectedItem
                Case "Mean"
                    MasterFileName &= "_Mean.fit"
                Case "Median"
                    MasterFileName &= "_Median.fit"
                Case "Sigma Mean"
                    MasterFileName &= "_SigmaMean.fit"
            End Select

            Base.WaitCursor(True)
            PhotoRT.WriteStatus(Me, "Calibrating files (may take a while)...", False, CalibrateFilesForm.Recipient.ProgressBar_PB)
            Dim FITSImageSet As New MyFITS.FITSImageSet
            ' Bias and Dark frames go straight into the set; Flats are loaded one at a time in the
            ' loop below so each can be corrected and normalized before being added.
            If Not MasterFlat_RB.Checked Then
                FITSImageSet.Load(ImagesCopied, Nothing, True, True)
            End If

            If MasterFlat_RB.Checked Then
                Dim MasterBiasFrame As FITSImage
                Dim MasterDarkFrameMyFITS As FitsFile
                Dim ScaledMasterDarkFrame As FITSImage
                If MasterBiasFrameForFlat_CB.Checked Then
                    ' Flat correction with Master Bias
                    MasterBiasFrame = New FITSImage(MasterBiasFrame_TB.Text, Nothing, True, True, False, True)
                End If
                ' The Dark used for flats is formed once before the loop, bias-subtracted when a
                ' Master Bias is ticked, and held in an in-memory image that is never written to
                ' disk.
                If MasterDarkFrameForFlat_CB.Checked Then
                    Dim MasterDarkFrame As New FITSImage(MasterDarkFrame_TB.Text, Nothing, True, True, False, True)
                    MasterDarkFrameMyFITS = New FitsFile(MasterDarkFrame, PhotoRT.PM, FitsFile.ePhotometryMode.SingleFile)
                    ScaledMasterDarkFrame = New FITSImage(MasterFileName, True)
                    If MasterBiasFrameForFlat_CB.Checked Then
                        ScaledMasterDarkFrame.SetImage(MasterDarkFrame - MasterBiasFrame, False, True)
                    Else
                        ScaledMasterDarkFrame.SetImage(MasterDarkFrame.Image, False, True)
                    End If
                End If
                For Each mFileName As String In ImagesCopied
                    Dim FlatFrame As New FITSImage(mFileName, Nothing, True, True, True, True)
                    Dim FlatFrameMyFITS As New FitsFile(FlatFrame, PhotoRT.PM, FitsFile.ePhotometryMode.SingleFile)
                    If MasterBiasFrameForFlat_CB.Checked Then
                        PhotoRT.WriteStatus(Me, "Subtracting master bias from flat image...", False, CalibrateFilesForm.Recipient.ProgressBar_PB)
                        FlatFrame.SetImage(FlatFrame - MasterBiasFrame, False, True)
                    End If
                    ' mratio is Master Dark exposure over flat exposure, and dividing the dark by
                    ' it scales it to the flat's exposure. Example: a 60 s dark and 2 s flats give
                    ' mratio 30, so the dark is divided by 30 before subtraction.
                    Dim mratio As Double = 1
                    If MasterDarkFrameForFlat_CB.Checked Then
                        Dim FlatFrameImageExposure As Double
                        FlatFrameMyFITS.Exposure(FlatFrameImageExposure)
                        Dim MasterDarkFrameExposure As Double
                        MasterDarkFrameMyFITS.Exposure(MasterDarkFrameExposure)
                        mratio = MasterDarkFrameExposure / FlatFrameImageExposure
                        PhotoRT.WriteStatus(Me, "Scaling master dark image...", False, CalibrateFilesForm.Recipient.ProgressBar_PB)
                        Dim FlatDarkFrame As New FITSImage(MasterFileName, True)
                        FlatDarkFrame.SetImage(ScaledMasterDarkFrame / mratio, False, True)
                        PhotoRT.WriteStatus(Me, "Subtracting scaled master dark from flat image...", False, CalibrateFilesForm.Recipient.ProgressBar_PB)
                        FlatFrame.SetImage(FlatFrame - FlatDarkFrame, True, True)
                    End If
                    ' Each flat is divided by its own mean, median or sigma-clipped mean, using
                    ' the same choice as the stacking method, so every flat is centred near 1
                    ' before stacking.
                    PhotoRT.WriteStatus(Me, "Normalizing flat image " & mFileName & "...", False, CalibrateFilesForm.Recipient.ProgressBar_PB)
                    Select Case MathMethod_CB.SelectedItem
                        Case "Mean"
                            FlatFrame.SetImage(FlatFrame / FlatFrame.Mean, False, True)
                        Case "Median"
                            FlatFrame.SetImage(FlatFrame / FlatFrame.Median(), False, True)
                        Case "Sigma Mean"
                            Dim mSigma As Double = Base.Sigma_Clipped_Mean(FlatFrame.Image, CDbl(SigmaValue_TB.Text))
                            FlatFrame.SetImage(FlatFrame / mSigma, False, True)
                    End Select
                    FITSImageSet.Add(FlatFrame)
                    ' Only the FitsFile wrapper is disposed; the FITSImage stays in FITSImageSet
                    ' for stacking.
                    FlatFrameMyFITS.Dispose()
                Next
            End If

            Dim mIm As MyFITS.FITSImage
            PhotoRT.WriteStatus(Me, "Creating master image...", False, CalibrateFilesForm.Recipient.ProgressBar_PB)
            ' The master image is created under the provisional name; the final name with suffixes
            ' is passed to the writer separately.
            mIm = New FITSImage(MasterFileName, True)
            Select Case MathMethod_CB.SelectedItem
                Case "Mean"
                    mIm.SetImage(FITSImageSet.Mean(True, False).Image, True, True)
                Case "Median"
                    mIm.SetImage(FITSImageSet.Median(True, False, Nothing).Image, True, True)
                Case "Sigma Mean"
                    mIm.SetImage(FITSImageSet.MeanClipped(True, CDbl(SigmaValue_TB.Text), False).Image, True, True)
            End Select
            ' BITPIX is read from the first frame in the set before GatherHeaders; Bias and Dark
            ' masters are written with this depth, while flats pass 0 to the writer instead.
            Dim OriginalBITPIX As Integer = CInt(FITSImageSet(0).Header.GetKeyValue("BITPIX"))

            ' After merging the source headers, software, history, and for Darks the average
            ' temperature and exposure are added, so the history line records the method and how
            ' many files were stacked.
            FITSImageSet.GatherHeaders(mIm)
            mIm.Header.SetKey("PHOTOMSW", "Zentatia " & Base.ConvertPhoransoProductVersionToAutoUpdaterVersion, True, -1)
            mIm.Header.AddKey("HISTORY", " ", "Calibration image: " & MasterFileType, -1)
            mIm.Header.AddKey("HISTORY", " ", CStr(MathMethod_CB.SelectedItem + " of " + SelectedFiles_LB.Items.Count.ToString + " images"), -1)
            If MasterDark_RB.Checked Then
                mIm.Header.AddKey("CCD-TEMP", CStr(MeanCCDTemp), "Average CCD-TEMP from Dark images", -1)
                mIm.Header.AddKey("EXPTIME", CStr(MeanExposureTime), "Average Exposure time from Dark images", -1)
            End If
            Dim MasterFilePath As String = System.IO.Path.GetDirectoryName(MasterFileName)
            Dim MasterFileExtension As String = System.IO.Path.GetExtension(MasterFileName)
            Dim MasterFileNameNoExtension As String = System.IO.Path.GetFileNameWithoutExtension(MasterFileName)
            If MasterDark_RB.Checked Then
                ' Suffix example: mean exposure 60.004 and mean temperature -9.996 give
                ' MasterDark_Median_60s_-10d; flats get only the temperature suffix.
                MasterFileNameNoExtension &= "_" & Math.Round(MeanExposureTime, 2).ToString & "s_" & Math.Round(MeanCCDTemp, 2).ToString & "d"
            ElseIf MasterFlat_RB.Checked Then
                MasterFileNameNoExtension &= "_" & Math.Round(MeanCCDTemp, 2).ToString & "d"
            End If
            ' If that name is taken, a random number from 1 to 9999 is appended, e.g.
            ' MasterDark_Median_60s_-10d_4711.fit.
            If System.IO.File.Exists(MasterFilePath & "\" & MasterFileNameNoExtension & MasterFileExtension) Then
                Dim RandomGenerator As New Random
                MasterFileNameNoExtension &= "_" & RandomGenerator.Next(1, 10000).ToString
            End If
            MasterFileName = MasterFilePath & "\" & MasterFileNameNoExtension & MasterFileExtension
            If MasterFlat_RB.Checked Then
                mIm.Header.AddKey("CCD-TEMP", CStr(MeanCCDTemp), "Average CCD-TEMP from Flat images", -1)
                mIm.Header.AddKey("FILTER", Filter, "FILTER from Flat images", -1)
                Base.FitsImage_WriteImage(PhotoRT.PM, mIm, 0, MasterFileName)
            Else
                Base.FitsImage_WriteImage(PhotoRT.PM, mIm, OriginalBITPIX, MasterFileName)
            End If
            PhotoRT.OpenFITSimage(MasterFileName)
            PhotoRT.WriteStatus(Me, "Calibration finished", False, CalibrateFilesForm.Recipient.ProgressBar_PB)
            Me.BringToFront()
            Base.WaitCursor(False)

        Catch ex As Exception
            ' Any exception in the whole sequence lands here, reports the abort, shows the message
            ' and restores the normal cursor.
            PhotoRT.WriteStatus(Me, "Calibrating files aborted", False, CalibrateFilesForm.Recipient.ProgressBar_PB)
            MsgBox("Fatal error: " & ex.Message, MsgBoxStyle.Exclamation, "Zentatia " & Base.ConvertPhoransoProductVersionToAutoUpdaterVersion)
            Base.WaitCursor(False)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the highlighted files, walking backwards because each Remove shrinks SelectedItems.
    ''' </summary>
    Private Sub RemoveImage_Btn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RemoveImage_Btn.Click
        Try
            If SelectedFiles_LB.SelectedItems.Count > 0 Then
                For ii As Integer = SelectedFiles_LB.SelectedItems.Count - 1 To 0 Step -1
                    SelectedFiles_LB.Items.Remove(SelectedFiles_LB.SelectedItems(ii))
                Next
            End If
            SelectedFiles_LB.Refresh()
        Catch ex As Exception
            Me.Logger.Log(Logger.LogType.ErrorM, "ImageMathForm - RemoveImage_Btn_Click failed: " & ex.Message, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' An empty result from the selector leaves the current path; exceptions from the selector or
    ''' the string conversion are ignored.
    ''' </summary>
    Private Sub MasterDarkFrameAdd_Btn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MasterDarkFrameAdd_Btn.Click
        Try
            Dim mFileName As String = CStr(Base.MyFileSelector(False, "", "", True, ""))
            If mFileName <> "" Then
                MasterDarkFrame_TB.Text = mFileName
            End If
        Catch ex As Exception
            ' do nothing
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the Master Dark picker, feeding the bias path used for flat correction.
    ''' </summary>
    Private Sub MasterBiasFrameAdd_Btn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MasterBiasFrameAdd_Btn.Click
        Try
            Dim mFileName As String = CStr(Base.MyFileSelector(False, "", "", True, ""))
            If mFileName <> "" Then
                MasterBiasFrame_TB.Text = mFileName
            End If
        Catch ex As Exception
            'do nothing
        End Try
    End Sub
    ''' <summary>
    ''' Bias and Dark masters need no correction frames, so the flat-only controls are hidden and
    ''' the file list gets the taller 160-unit height. The handler does not test Checked, so it also
    ''' runs when this button is being unchecked.
    ''' </summary>
    Private Sub MasterBias_RB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MasterBias_RB.CheckedChanged
        If FormIsLoading Then Return
        PhotoRT.WriteStatus(Me, "Add your individual Bias frames using Add files. Select a Combination method (Median is advised)" & vbCrLf & _
                            "and press Create Master image", False, 3)
        SelectedFiles_LB.Height = Base.SY(160)
        MasterDarkFrameForFlat_CB.Visible = False
        MasterDarkFrame_TB.Visible = False
        MasterDarkFrameAdd_Btn.Visible = False
        MasterBiasFrameForFlat_CB.Visible = False
        MasterBiasFrame_TB.Visible = False
        MasterBiasFrameAdd_Btn.Visible = False
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    Private Sub MasterDark_RB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MasterDark_RB.CheckedChanged
        If FormIsLoading Then Return
        PhotoRT.WriteStatus(Me, "Add your individual Dark frames using Add files. Select a Combination method (Median is advised)" & vbCrLf & _
                            "and press Create Master image", False, 3)
        SelectedFiles_LB.Height = Base.SY(160)
        MasterDarkFrameForFlat_CB.Visible = False
        MasterDarkFrame_TB.Visible = False
        MasterDarkFrameAdd_Btn.Visible = False
        MasterBiasFrameForFlat_CB.Visible = False
        MasterBiasFrame_TB.Visible = False
        MasterBiasFrameAdd_Btn.Visible = False
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    ''' <summary>
    ''' Shows the correction-frame controls and shortens the file list to 108 units to make room for
    ''' them.
    ''' </summary>
    Private Sub MasterFlat_RB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MasterFlat_RB.CheckedChanged
        If FormIsLoading Then Return
        PhotoRT.WriteStatus(Me, "Add your individual Flat frames (same filter) using Add files. Also add a matching Master Bias and Master Dark frame." & vbCrLf & _
                            "Select a Combination method (Median is advised) and press Create Master image to create a Normalized Master Flat", False, 3)
        SelectedFiles_LB.Height = Base.SY(108)
        MasterDarkFrameForFlat_CB.Visible = True
        MasterDarkFrame_TB.Visible = True
        MasterDarkFrameAdd_Btn.Visible = True
        MasterBiasFrameForFlat_CB.Visible = True
        MasterBiasFrame_TB.Visible = True
        MasterBiasFrameAdd_Btn.Visible = True
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    ''' <summary>
    ''' The sigma label and box are enabled only for Sigma Mean, the one method that reads
    ''' SigmaValue_TB; the chosen index is stored as StandardMathOperator.
    ''' </summary>
    Private Sub MathMethod_CB_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MathMethod_CB.SelectedIndexChanged
        If FormIsLoading Then Return
        Select Case MathMethod_CB.SelectedItem
            Case "Mean"
                Sigma1_Lbl.Enabled = False
                Sigma2_Lbl.Enabled = False
                SigmaValue_TB.Enabled = False
            Case "Median"
                Sigma1_Lbl.Enabled = False
                Sigma2_Lbl.Enabled = False
                SigmaValue_TB.Enabled = False
            Case "Sigma Mean"
                Sigma1_Lbl.Enabled = True
                Sigma2_Lbl.Enabled = True
                SigmaValue_TB.Enabled = True
        End Select
        PhotoRT.PM.Calibration.StandardMathOperator = MathMethod_CB.SelectedIndex
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    ''' <summary>
    ''' Persists the choice made here; Initialize restores it while FormIsLoading is True, so
    ''' restoring does not write PM again.
    ''' </summary>
    Private Sub MasterBiasFrame_CB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MasterBiasFrameForFlat_CB.CheckedChanged
        If FormIsLoading Then Return
        PhotoRT.PM.Calibration.MasterBiasForFlatCB = MasterBiasFrameForFlat_CB.Checked
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    Private Sub MasterDarkFrame_CB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MasterDarkFrameForFlat_CB.CheckedChanged
        If FormIsLoading Then Return
        PhotoRT.PM.Calibration.MasterDarkForFlatCB = MasterDarkFrameForFlat_CB.Checked
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    ''' <summary>
    ''' Reads each picked file's header into a new MasterImageItem, ticked by default, appends it to
    ''' DGVitems and rebuilds the grid from scratch. Type, exposure, filter, binning and temperature
    ''' come from the header through the FitsFile wrapper; a file that fails to read aborts the
    ''' remaining files through the empty Catch.
    ''' </summary>
    Private Sub AddMasterImages_Btn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddMasterImages_Btn.Click
        Try
            Dim DGVItem As ImageCalibration.MasterImageItem
            Dim mFITS As FITSImage
            Dim mFITSmyFITS As FitsFile
            Dim mFileArray() As String

            mFileArray = Base.MyFileSelector(True, "", "", True, "")
            If IsNothing(mFileArray) Then Return
            For Each mFile As String In mFileArray
                mFITS = New FITSImage(mFile, Nothing, True, False, False, True)
                mFITSmyFITS = New FitsFile(mFITS, PhotoRT.PM, FitsFile.ePhotometryMode.SingleFile)

                DGVItem = New ImageCalibration.MasterImageItem
                DGVItem.Selected = True
                DGVItem.FileName = mFile
                mFITSmyFITS.ImageType(DGVItem.FileType)
                mFITSmyFITS.Exposure(DGVItem.Exposure)
                mFITSmyFITS.Filter(DGVItem.Filter)
                mFITSmyFITS.Binning(DGVItem.Binning)
                mFITSmyFITS.Temperature(DGVItem.Temperature)
                ' Size text is header width by height, e.g. "3326 x 2504".
                DGVItem.FileSize = mFITSmyFITS.HeaderWidth.ToString & " x " & mFITSmyFITS.HeaderHeight.ToString
                DGVitems.Add(DGVItem)
            Next
            ' The grid is rebuilt rather than extended, so the missing-file check in DGV_Populate
            ' also runs over entries added earlier.
            DGV.Rows.Clear()
            DGV_RowCounter = 0
            DGV_Populate()
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Removes the highlighted rows from DGVitems and rebuilds the grid. Indexes are taken in
    ''' descending order so each RemoveAt leaves the lower ones valid. Example: rows 1 and 3 of
    ''' [A,B,C,D] remove D, then B, leaving [A,C].
    ''' </summary>
    Private Sub RemoveMasterImage_Btn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RemoveMasterImage_Btn.Click
        Try
            Dim selectedRows As List(Of DataGridViewRow) = DGV.SelectedRows().Cast(Of DataGridViewRow)().ToList()
            Dim indexExcludeHeader As List(Of Integer) = (From r In selectedRows Select r.Index).OrderByDescending(Function(i) i).ToList()
            For Each i As Integer In indexExcludeHeader
                If i >= 0 AndAlso i < DGVitems.Count Then
                    DGVitems.RemoveAt(i)  ' remove from list first
                End If
            Next
            DGV_Repopulate()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Saves the whole DGVitems list, ticked and unticked entries alike, as XML under the group
    ''' name, then makes it the active group. At least one entry must be ticked, and overwriting an
    ''' existing group needs confirmation.
    ''' </summary>
    Private Sub SaveCalibrationGroup_Btn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveCalibrationGroup_Btn.Click
        Try
            If CalibrationGroupName_TB.Text.Trim = "" Then
                MsgBox("You have to enter a Calibration group name before you can save it", _
                                     MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Warning")
                Return
            End If
            Dim NoneSelected As Boolean = True
            For Each mDGVitem As ImageCalibration.MasterImageItem In DGVitems
                If mDGVitem.Selected Then
                    NoneSelected = False
                    Exit For
                End If
            Next
            If NoneSelected = True Then
                MsgBox("You have to tick at least one Master item in the leftmost column before you can save a Calibration group", _
                                     MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Warning")
                Return
            End If
            Dim CalibGroupFileName As String = CalibrationGroupFolder & "\" & CalibrationGroupName_TB.Text
            If My.Computer.FileSystem.FileExists(CalibGroupFileName) Then
                Dim MsgBoxResult As MsgBoxResult = MsgBox("A Calibration group with that name already exists. Do you want to overwrite it?", _
                                     MsgBoxStyle.YesNo + MsgBoxStyle.Critical + MsgBoxStyle.Question, "Warning")
                If MsgBoxResult = MsgBoxResult.No Then Return
            End If
            ' The named cross-process mutex makes concurrent saves from other running instances
            ' wait their turn before the file is opened.
            Using Mutex As New CrossProcessMutex("Zentatia_CalibrateFilesForm_SaveCalibGroup", -1)
                ' UTF-8 with the byte-order mark turned off; the False argument to
                ' OpenTextFileWriter overwrites rather than appends.
                Dim enc As New System.Text.UTF8Encoding(False)
                Using myString As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(CalibGroupFileName, False, enc)
                    myString.WriteLine(Base.Serialize_ListOf_ImageCalibration_MasterImageItems_ToXMLString(DGVitems))
                End Using
            End Using
            PhotoRT.PM.Calibration.ActiveCalibrationGroup = CalibrationGroupName_TB.Text.Trim
            PhotoRT.PM.WriteMemoryToFile(False)
            MsgBox("Calibration group contents saved to " & CalibrationGroupName_TB.Text, MsgBoxStyle.OkOnly, "Zentatia " & Base.ConvertPhoransoProductVersionToAutoUpdaterVersion)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Reuses the open group selector, moving it to this form's top-right and bringing it forward,
    ''' or creates and initializes a new one bound to this form.
    ''' </summary>
    Private Sub LoadCalibrationGroup_Btn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LoadCalibrationGroup_Btn.Click
        Try
            If CalibrationGroupSelectorVisible Then
                CalibrationGroupSelector.Show()
                Base.ParentChildWindowPlacement(Me, CalibrationGroupSelector, Base.eWindowPlacementMethod.cTopRightPlacement)
                PhotoRT.ExtendedBringToFront(CalibrationGroupSelector)
            Else
                CalibrationGroupSelector = New CalibrationGroupSelectorForm
                CalibrationGroupSelector.Initialize(Me)
                CalibrationGroupSelector.Show()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Replaces DGVitems with the deserialized contents of the named group file, rebuilds the grid
    ''' and records the group as active in both name boxes and in PM. A missing or unreadable file
    ''' ends in the empty Catch after DGVitems has been cleared, and neither the name boxes nor PM
    ''' change.
    ''' </summary>
    Public Sub LoadCalibrationGroupContents(ByVal CalibGroupName As String)
        Try
            Dim CalibGroupFileName As String = CalibrationGroupFolder & "\" & CalibGroupName
            DGVitems.Clear()
            Using Mutex As New CrossProcessMutex("Zentatia_CalibrateFilesForm_LoadCalibGroupContents", -1)
                Using myString As StreamReader = My.Computer.FileSystem.OpenTextFileReader(CalibGroupFileName)
                    DGVitems = Base.Deserialize_ListOf_ImageCalibration_MasterImageItems_FromXMLString(myString.ReadToEnd)
                End Using
            End Using
            DGV_Repopulate()
            CalibrationGroupName_TB.Text = CalibGroupName
            CalibrateImages_CalibrationGroupName_TB.Text = CalibGroupName
            PhotoRT.PM.Calibration.ActiveCalibrationGroup = CalibGroupName
            PhotoRT.PM.WriteMemoryToFile(False)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' A name that is not a valid file name inside CalibrationGroupFolder blanks both name boxes,
    ''' so Calibrate_Btn_Click will refuse to start until a valid group is chosen.
    ''' </summary>
    Private Sub CalibrationGroupName_TB_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles CalibrationGroupName_TB.Leave
        If FormIsLoading Then Return
        If Not Base.IsValidFileName(CalibrationGroupFolder & "\" & CalibrationGroupName_TB.Text, False) Then
            CalibrationGroupName_TB.Text = ""
            CalibrateImages_CalibrationGroupName_TB.Text = ""
            Return
        Else
            CalibrateImages_CalibrationGroupName_TB.Text = CalibrationGroupName_TB.Text
        End If
    End Sub

    ''' <summary>
    ''' WithEvents keeps the Handles clauses attached when RunWorkerCompleted replaces this worker
    ''' with a new instance.
    ''' </summary>
    Public WithEvents mBGW As New System.ComponentModel.BackgroundWorker
    ''' <summary>
    ''' Runs on the worker thread and reads only the snapshot passed in as the argument, not the
    ''' form's controls; the worker and its DoWork args are handed to CalibrateImages so it can
    ''' report progress and observe cancellation.
    ''' </summary>
    Private Sub BGW_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles mBGW.DoWork
        Dim mVariablesToBePassedToBGW As VariablesToBePassedToBGW = CType(e.Argument, VariablesToBePassedToBGW)
        ImageCalibrator = New ImageCalibration(mVariablesToBePassedToBGW.RawImagesFolderTBText, Me.Logger)
        ImageCalibrator.CalibratedFilesFolderName = mVariablesToBePassedToBGW.CalibratedFilesFolderName
        ImageCalibrator.MasterFilesFolderName = mVariablesToBePassedToBGW.MasterFilesFolderName
        ImageCalibrator.ParentCalibrateFilesForm = mVariablesToBePassedToBGW.ParentCalibrateFilesForm
        ImageCalibrator.SolveDuringCalibration = mVariablesToBePassedToBGW.SolveDuringCalibration
        mBGW.WorkerSupportsCancellation = True
        mBGW.WorkerReportsProgress = True
        ImageCalibrator.CalibrateImages(CType(sender, System.ComponentModel.BackgroundWorker), e, True, Nothing, False)
    End Sub
    ''' <summary>
    ''' Runs on the UI thread after each run: disposes the finished worker and installs a fresh one
    ''' with cancellation and progress reporting enabled, then re-enables Calibrate and disables
    ''' Abort.
    ''' </summary>
    Private Sub BGW_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles mBGW.RunWorkerCompleted
        mBGW.CancelAsync()
        Try
            While mBGW.IsBusy
            End While
            mBGW.Dispose()
        Catch ex As Exception
        End Try
        mBGW = Nothing
        If e.Cancelled = True Then
            BgwReportProgress(Recipient.Status2_TB, "Aborted by user")
        End If
        Calibrate_Btn.Enabled = True
        Abort_Btn.Enabled = False
        mBGW = New System.ComponentModel.BackgroundWorker
        mBGW.WorkerSupportsCancellation = True
        mBGW.WorkerReportsProgress = True
    End Sub
    ''' <summary>
    ''' Forwards a message to the UI thread; the Recipient value becomes ProgressPercentage and the
    ''' text becomes UserState. Exceptions from ReportProgress are swallowed.
    ''' </summary>
    Public Sub BgwReportProgress(ByVal mRecipient As Recipient, ByVal str1 As String)
        Try
            mBGW.ReportProgress(mRecipient, str1)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Runs on the UI thread. ProgressBar_PB messages carry a small text protocol keyed on their
    ''' first four letters: "Init N" sets up N steps, "Upda R T" steps the bar with R remaining
    ''' images and a median T seconds per image, and anything starting "Fini" hides the bar.
    ''' Example: "Update 12 3.5" splits into three parts and calls UpdateProgressBar(12, 3.5).
    ''' </summary>
    Private Sub BGW_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles mBGW.ProgressChanged
        Try
            Select Case e.ProgressPercentage
                Case Recipient.Status2_TB
                    PhotoRT.WriteStatus(Me, CStr(e.UserState), False, 2)
                Case Recipient.Status2Append_TB
                    PhotoRT.WriteStatusAppend(Me, CStr(e.UserState), False, 2)
                Case Recipient.ProgressBar_PB
                    Dim part As String = Strings.Left(CStr(e.UserState), 4)
                    Select Case part
                        Case "Init"
                            Dim mParts() As String = e.UserState.Split(" ")
                            InitProgressBar(CInt(mParts(1)))
                        Case "Upda"
                            Dim mParts() As String = e.UserState.Split(" ")
                            UpdateProgressBar(CInt(mParts(1)), CDbl(mParts(2)))
                        Case "Fini"
                            FinishProgressBar()
                    End Select
                Case Recipient.ShowLogFileButton
                    ShowLogFile_Btn.Enabled = True

            End Select
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Same behaviour as LoadCalibrationGroup_Btn_Click, wired to the button on the second tab.
    ''' </summary>
    Private Sub CF_LoadCalibrationGroup_Btn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CF_LoadCalibrationGroup_Btn.Click
        ' solely added for use on TabPage2
        Try
            If CalibrationGroupSelectorVisible Then
                CalibrationGroupSelector.Show()
                Base.ParentChildWindowPlacement(Me, CalibrationGroupSelector, Base.eWindowPlacementMethod.cTopRightPlacement)
                PhotoRT.ExtendedBringToFront(CalibrationGroupSelector)
            Else
                CalibrationGroupSelector = New CalibrationGroupSelectorForm
                CalibrationGroupSelector.Initialize(Me)
                CalibrationGroupSelector.Show()
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Checks that a group is named, the raw folder is given and exists, and both subfolder names
    ''' are filled, then starts the run. The Logger is created only once per form, in the first
    ''' run's raw-images folder, so later runs keep writing to that same log file.
    ''' </summary>
    Private Sub Calibrate_Btn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Calibrate_Btn.Click
        Try
            RemainingTime_TB.Text = ""
            RemainingTime_TB.Refresh()
            ' Both boxes must be non-empty; CalibrationGroupName_TB_Leave blanks them together
            ' when the name is invalid.
            If CalibrationGroupName_TB.Text.Trim = "" OrElse CalibrateImages_CalibrationGroupName_TB.Text = "" Then
                MsgBox("You first have to select a valid Calibration group", MsgBoxStyle.Exclamation, "Zentatia " & Base.ConvertPhoransoProductVersionToAutoUpdaterVersion)
                Exit Sub
            End If
            If RawImagesFolder_TB.Text.Trim = "" Then
                MsgBox("You first have to select the folder with your raw images", MsgBoxStyle.Exclamation, "Zentatia " & Base.ConvertPhoransoProductVersionToAutoUpdaterVersion)
                Exit Sub
            End If
            If Not My.Computer.FileSystem.DirectoryExists(RawImagesFolder_TB.Text) Then
                MsgBox("Folder " & RawImagesFolder_TB.Text & " does not exist", MsgBoxStyle.Exclamation, "Zentatia " & Base.ConvertPhoransoProductVersionToAutoUpdaterVersion)
                Exit Sub
            End If
            If CalibratedFilesFolder_TB.Text.Trim = "" Then
                MsgBox("You first have to enter the name of the subfolder that will be created to store your calibrated images", MsgBoxStyle.Exclamation, "Zentatia " & Base.ConvertPhoransoProductVersionToAutoUpdaterVersion)
                Exit Sub
            End If
            If MasterFilesFolder_TB.Text.Trim = "" Then
                MsgBox("You first have to enter the name of the subfolder that will be created to store your used Calibration group images", MsgBoxStyle.Exclamation, "Zentatia " & Base.ConvertPhoransoProductVersionToAutoUpdaterVersion)
                Exit Sub
            End If
            If IsNothing(Me.Logger) Then
                Me.Logger = New Logger
                Me.Logger.Init(RawImagesFolder_TB.Text & Base.LogFileName("\ZentatiaPhotometryLog_"), Me, False)
            End If
            Calibrate_Btn_Internal()
        Catch ex As Exception
            Me.Logger.Log(Logger.LogType.ErrorM, "Unexpected error in Calibrate_Btn_Click: " & ex.Message, Nothing)
            Calibrate_Btn.Enabled = True
            Abort_Btn.Enabled = False
        End Try
    End Sub

    ''' <summary>
    ''' Snapshot of the form state taken on the UI thread, so the background work does not read
    ''' controls; BGW_DoWork reads the folders, parent form and Solve flag from it.
    ''' </summary>
    Public Class VariablesToBePassedToBGW
        Public RawImagesFolderTBText As String
        Public CalibratedFilesFolderName As String
        Public MasterFilesFolderName As String
        Public ParentCalibrateFilesForm As New CalibrateFilesForm
        Public SolveDuringCalibration As Boolean
        Public CalibrationGroupName As String
        Public PM As New PersistentMemory
        Public CalibrationMethod As PersistentMemory.eCalibrationMethod
        Public CustomCalibrationMethod As PersistentMemory.eCustomCalibrationMethod
        Public CalibrationGroupFolder As String
        Public TempDocumentsFolder As String
        Public BatchMode As Boolean
        Public PhotometryMode As FitsFile.ePhotometryMode
    End Class
    ''' <summary>
    ''' Copies the current control values and PhotoRT settings into the snapshot; folder names are
    ''' trimmed, and the calibration method follows the same radio-to-enum mapping as Form_Close.
    ''' </summary>
    Public Sub PopulateGlobals(ByRef mVarsToBePassedToBGW As VariablesToBePassedToBGW)
        mVarsToBePassedToBGW.RawImagesFolderTBText = RawImagesFolder_TB.Text.Trim
        mVarsToBePassedToBGW.CalibratedFilesFolderName = CalibratedFilesFolder_TB.Text.Trim
        mVarsToBePassedToBGW.MasterFilesFolderName = MasterFilesFolder_TB.Text.Trim
        mVarsToBePassedToBGW.ParentCalibrateFilesForm = Me
        mVarsToBePassedToBGW.SolveDuringCalibration = SolveDuringCalibration_CB.Checked
        mVarsToBePassedToBGW.CalibrationGroupName = CalibrationGroupName_TB.Text
        mVarsToBePassedToBGW.PM = PhotoRT.PM
        If StandardCalibration_RB.Checked Then
            mVarsToBePassedToBGW.CalibrationMethod = PersistentMemory.eCalibrationMethod.cStandard
        ElseIf AdvancedCalibration_RB.Checked Then
            mVarsToBePassedToBGW.CalibrationMethod = PersistentMemory.eCalibrationMethod.cAdvanced
        Else
            mVarsToBePassedToBGW.CalibrationMethod = PersistentMemory.eCalibrationMethod.cCustom
        End If
        mVarsToBePassedToBGW.CustomCalibrationMethod = CustomCalibration_CB.SelectedIndex
        mVarsToBePassedToBGW.CalibrationGroupFolder = PhotoRT.DocumentsFolder & "\CalibrationGroups"
        mVarsToBePassedToBGW.TempDocumentsFolder = PhotoRT.TempDocumentsFolder
        mVarsToBePassedToBGW.BatchMode = PhotoRT.BatchMode
        mVarsToBePassedToBGW.PhotometryMode = PhotoRT.PhotometryMode
    End Sub
    ''' <summary>
    ''' Button states flip before RunWorkerAsync; disabling Calibrate keeps a second click from
    ''' starting the worker while it is busy, which RunWorkerAsync would reject.
    ''' </summary>
    Private Sub Calibrate_Btn_Internal()
        Abort_Btn.Enabled = True
        Calibrate_Btn.Enabled = False
        Aborted = False
        Dim mVariablesToBePassedToBGW As New VariablesToBePassedToBGW
        PopulateGlobals(mVariablesToBePassedToBGW)
        mBGW.RunWorkerAsync(mVariablesToBePassedToBGW)
    End Sub

    ''' <summary>
    ''' Stops a run from the UI: ImageCalibrator.Abort is set for the calibration loop and
    ''' CancelAsync is requested, while the buttons, the remaining-time box and the progress bar
    ''' reset at once without waiting for the worker. The log is written to file last, so the abort
    ''' entries are included.
    ''' </summary>
    Private Sub Abort_Btn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Abort_Btn.Click
        BgwReportProgress(Recipient.Status2_TB, "Calibration aborted by user")
        Me.Logger.Log(Logger.LogType.ProgressM, "Aborted by user", Nothing)
        ImageCalibrator.Abort = True
        InitProgressBar(1)
        RemainingTime_TB.Text = "--"
        RemainingTime_TB.Refresh()
        Abort_Btn.Enabled = False
        Calibrate_Btn.Enabled = True
        Aborted = True
        mBGW.CancelAsync()
        Me.Logger.Log(Logger.LogType.WriteToFile, "", Nothing)
    End Sub

    ''' <summary>
    ''' Stores the choice and passes it to the Logger's form; without a Logger the call throws and
    ''' the Catch ignores it.
    ''' </summary>
    Private Sub LogErrorsOnly_CB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LogErrorsOnly_CB.CheckedChanged
        If FormIsLoading Then Return
        Try
            PhotoRT.PM.Calibration.LogErrorsOnly = LogErrorsOnly_CB.Checked
            Me.Logger.Log(Logger.LogType.ShowForm, LogErrorsOnly_CB.Checked.ToString, Nothing)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Sets up a bar whose value runs from 1 to MaxCount in steps of one; it is left untouched in
    ''' batch mode, and a MaxCount above the Int32 range makes CInt throw.
    ''' </summary>
    Public Sub InitProgressBar(ByVal MaxCount As Int64)
        If PhotoRT.BatchMode Then Return
        Calibrate_PB.Minimum = 1
        Calibrate_PB.Maximum = CInt(MaxCount)
        Calibrate_PB.Visible = True
        Calibrate_PB.Step = 1
        Calibrate_PB.ForeColor = Color.LimeGreen
        Calibrate_PB.Size = New Size(Calibrate_PB.Width, Base.SY(8))
        Calibrate_PB.Value = 1
    End Sub
    ''' <summary>
    ''' Advances the bar by one step and shows the estimated remaining time as dd:hh:mm:ss. A median
    ''' of 0 or -1 means no timing yet and shows "---". Example: 12 images at 3.5 s give 42 s, shown
    ''' as "00:00:00:42". The Int64 conversion rounds, so 3 images at 0.1 s give 0 and show "---",
    ''' while 7 at 0.1 s round to 1 s.
    ''' </summary>
    Public Sub UpdateProgressBar(ByVal RemainingImages As Int64, ByVal TimeKeeperPhotometryMedian As Double)
        If PhotoRT.BatchMode Then Return
        Calibrate_PB.PerformStep()
        Calibrate_PB.Refresh()
        ' Update estimated remaining time
        If TimeKeeperPhotometryMedian = 0 OrElse TimeKeeperPhotometryMedian = -1 Then
            RemainingTime_TB.Text = "---"
        Else
            Dim RemainingSeconds As Int64 = CType(RemainingImages * TimeKeeperPhotometryMedian, Int64)
            If RemainingImages > 0 AndAlso RemainingSeconds = 0 Then
                RemainingTime_TB.Text = "---"
            Else
                Dim t As TimeSpan = TimeSpan.FromSeconds(RemainingSeconds)
                ' Each part is padded only to two digits, so a run of 100 days or more shows three
                ' day digits.
                Dim days As String = t.Days.ToString
                If days.Length = 1 Then
                    days = "0" & days
                End If
                Dim hours As String = t.Hours.ToString
                If hours.Length = 1 Then
                    hours = "0" & hours
                End If
                Dim minutes As String = t.Minutes.ToString
                If minutes.Length = 1 Then
                    minutes = "0" & minutes
                End If
                Dim seconds As String = t.Seconds.ToString
                If seconds.Length = 1 Then
                    seconds = "0" & seconds
                End If
                RemainingTime_TB.Text = days & ":" & hours & ":" & minutes & ":" & seconds
            End If
            RemainingTime_TB.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Only hides the bar; InitProgressBar makes it visible again for the next run.
    ''' </summary>
    Public Sub FinishProgressBar()
        Calibrate_PB.Visible = False
    End Sub

    ''' <summary>
    ''' Opens a folder picker starting from the nearest existing parent of the last-used path, warns
    ''' when the chosen folder looks like cloud storage, and stores the choice as the new last-used
    ''' path.
    ''' </summary>
    Private Sub RawImagesFolder_Btn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RawImagesFolder_Btn.Click
        Dim cfd As New CommonOpenFileDialog
        cfd.InitialDirectory = Base.GetExistingParentFolder(PhotoRT.PM.MainLevel.LatestOpenPathCalibrateFiles)
        cfd.IsFolderPicker = True
        cfd.Title = "Select folder where your science FITS images are stored"
        cfd.Multiselect = False
        If cfd.ShowDialog = CommonFileDialogResult.Ok Then
            Base.DisplayCloudStorageWarning(cfd.FileNames(0))
            RawImagesFolder_TB.Text = cfd.FileNames(0)
            PhotoRT.PM.MainLevel.LatestOpenPathCalibrateFiles = RawImagesFolder_TB.Text
            PhotoRT.PM.WriteMemoryToFile(False)
        End If
    End Sub


    ''' <summary>
    ''' Each of the three method radios stores its method in PM, saves it, and refreshes every
    ''' visible CalibrationMethodSelectorForm so they show the same choice.
    ''' </summary>
    Private Sub StandardCalibration_RB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles StandardCalibration_RB.CheckedChanged
        If FormIsLoading Then Return
        PhotoRT.PM.Calibration.CalibrationMethod = PersistentMemory.eCalibrationMethod.cStandard
        PhotoRT.PM.WriteMemoryToFile(False)
        UpdateVisibleCalibrationMethodSelectorForms()
    End Sub

    Private Sub AdvancedCalibration_RB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles AdvancedCalibration_RB.CheckedChanged
        If FormIsLoading Then Return
        PhotoRT.PM.Calibration.CalibrationMethod = PersistentMemory.eCalibrationMethod.cAdvanced
        PhotoRT.PM.WriteMemoryToFile(False)
        UpdateVisibleCalibrationMethodSelectorForms()
    End Sub

    Private Sub CustomCalibration_RB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CustomCalibration_RB.CheckedChanged
        If FormIsLoading Then Return
        PhotoRT.PM.Calibration.CalibrationMethod = PersistentMemory.eCalibrationMethod.cCustom
        PhotoRT.PM.WriteMemoryToFile(False)
        UpdateVisibleCalibrationMethodSelectorForms()
    End Sub

    ''' <summary>
    ''' Choosing a custom method also forces the Custom radio and method: index 0 stores
    ''' cFlatCorrectionOnly and index 1 stores the raw value 2; any other index changes nothing
    ''' before the save. Checking the Custom radio here runs its handler too, so PM is written and
    ''' the selector forms are refreshed twice.
    ''' </summary>
    Private Sub CustomCalibration_CB_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CustomCalibration_CB.SelectedIndexChanged
        If FormIsLoading Then Return
        Select Case CustomCalibration_CB.SelectedIndex
            Case 0
                PhotoRT.PM.Calibration.CustomCalibrationMethod = PersistentMemory.eCustomCalibrationMethod.cFlatCorrectionOnly
                CustomCalibration_RB.Checked = True
                PhotoRT.PM.Calibration.CalibrationMethod = PersistentMemory.eCalibrationMethod.cCustom
            Case 1
                PhotoRT.PM.Calibration.CustomCalibrationMethod = 2 ' future method
                CustomCalibration_RB.Checked = True
                PhotoRT.PM.Calibration.CalibrationMethod = PersistentMemory.eCalibrationMethod.cCustom
        End Select
        PhotoRT.PM.WriteMemoryToFile(False)
        UpdateVisibleCalibrationMethodSelectorForms()
    End Sub
    ''' <summary>
    ''' Asks each visible CalibrationMethodSelectorForm to reload its fields from PM; any exception
    ''' stops the refresh silently.
    ''' </summary>
    Private Sub UpdateVisibleCalibrationMethodSelectorForms()
        Try
            Dim ListOfVisibleCalibrationMethodSelectorForms As New List(Of CalibrationMethodSelectorForm)
            ListOfVisibleCalibrationMethodSelectorForms = Base.GetVisibleFormsOfType(Of CalibrationMethodSelectorForm)()
            For Each CMSF As CalibrationMethodSelectorForm In ListOfVisibleCalibrationMethodSelectorForms
                CMSF.UpdateCalibrationMethodFields()
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Writes the log to disk before showing it, so the viewer includes the latest entries.
    ''' </summary>
    Private Sub ShowLogFile_Btn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShowLogFile_Btn.Click
        Try
            Me.Logger.Log(Logger.LogType.WriteToFile, "", Nothing)
            Me.Logger.Log(Logger.LogType.ShowForm, LogErrorsOnly_CB.Checked.ToString, Nothing)
        Catch ex As Exception
        End Try
    End Sub
End Class
