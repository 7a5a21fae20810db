' Computes a table of predicted event times for a named object between a start and an end
' date/time, using an epoch, a period E and an optional quadratic term E2. The table is shown in a
' grid and kept in TransitEpochs for an export form. Initialize must run first: it restores the
' pickers and the object list from PhotoRT.PM.EphemerisCalculatorForm, then builds the grid and
' shows the form. Calc_Btn_Click finds the first and end cycle numbers, fills rows through
' DGV_AddRow, records the object and writes persistent memory. ApplyPMSettings and the combo box
' handler share the ApplyPMSettingsOngoing flag so that rebinding the list does not overwrite the
' chosen object.
Option Compare Text
Imports System.Globalization
Imports System.Math

Public Class EphemerisCalculatorForm
#Disable Warning IDE1006
    ''' <summary>
    ''' While True, the Leave validators of the text boxes return at once.
    ''' </summary>
    Dim FormIsLoading As Boolean = False
#Enable Warning IDE1006
    ''' <summary>
    ''' TransitEpochs keeps one more slot than there are rows: after n rows, indices 0 to n-1 hold
    ''' epochs and index n is spare.
    ''' </summary>
    Dim DGV_Initialized As Boolean = False : Public TransitEpochs(1) As Double
    Public ExportForm As EphemerisExportForm : Public ExportFormVisible As Boolean = False
    ''' <summary>
    ''' Index of the next row to fill, and so also the number of rows filled since the last
    ''' calculation.
    ''' </summary>
    Dim DGV_RowCounter As Integer = 0
    ''' <summary>
    ''' Set while ApplyPMSettings rebinds the combo box, so that
    ''' UsedStarNames_CB_SelectedIndexChanged ignores the events this raises.
    ''' </summary>
    Dim ApplyPMSettingsOngoing As Boolean
    Private Sub Form_Loading(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' The window's top-left corner is placed at the primary screen's bottom-right corner.
            Me.StartPosition = FormStartPosition.Manual : Dim Location As Point = New Point(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height) : Me.Location = Location
            ' The following lines make sure that when the Form is clicked upon the Form will come to the front
            Me.MdiParent = PhotoRT : HandleClickRecursive(Me)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Walks the whole control tree, so a click on any nested control raises the form.
    ''' </summary>
    Protected Sub HandleClickRecursive(ByVal Container As Control)
        ' Each '.Control' of the Form links to Control_Click regarding '.Click' event
        AddHandler Container.Click, AddressOf Control_Click
        For Each ctrl As Control In Container.Controls
            AddHandler ctrl.Click, AddressOf Control_Click
            Call HandleClickRecursive(ctrl)
        Next
    End Sub
    Private Sub Control_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.BringToFront()
    End Sub
    ''' <summary>
    ''' Clears the visibility flag in PhotoRT and resets the wait cursor, even if closing happens
    ''' during a calculation.
    ''' </summary>
    Private Sub Form_Close(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            Call WaitCursor(False)
            PhotoRT.EphemerisFormVisible = False
            Call CollectMemory()
        Catch ex As Exception
        End Try
    End Sub
    Private Sub Form_Activate(ByVal sender As Object, e As EventArgs) Handles Me.Activated
        PhotoRT.ExtendedBringToFront(Me)
    End Sub
    ''' <summary>
    ''' Because of On Error Resume Next, a stored date string that fails to parse leaves that picker
    ''' at its current value and the rest of the setup still runs.
    ''' </summary>
    Public Function Initialize() As Boolean
        On Error Resume Next
        Me.MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
        FormIsLoading = True
        With StartDate_DTP : .Format = DateTimePickerFormat.Custom : .CustomFormat = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern : End With
        With StartTime_DTP : .Format = DateTimePickerFormat.Time : .ShowUpDown = True : End With
        With EndDate_DTP : .Format = DateTimePickerFormat.Custom : .CustomFormat = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern : End With
        With EndTime_DTP : .Format = DateTimePickerFormat.Time : .ShowUpDown = True : End With
        ' An empty stored string keeps the picker's default. Each assignment raises that picker's
        ' ValueChanged handler, which writes the value back to persistent memory in the same
        ' ToString form that Convert.ToDateTime reads here.
        If PhotoRT.PM.EphemerisCalculatorForm.StartDate.Length > 0 Then StartDate_DTP.Value = Convert.ToDateTime(PhotoRT.PM.EphemerisCalculatorForm.StartDate)
        If PhotoRT.PM.EphemerisCalculatorForm.StartTime.Length > 0 Then StartTime_DTP.Value = Convert.ToDateTime(PhotoRT.PM.EphemerisCalculatorForm.StartTime)
        If PhotoRT.PM.EphemerisCalculatorForm.EndDate.Length > 0 Then EndDate_DTP.Value = Convert.ToDateTime(PhotoRT.PM.EphemerisCalculatorForm.EndDate)
        If PhotoRT.PM.EphemerisCalculatorForm.EndTime.Length > 0 Then EndTime_DTP.Value = Convert.ToDateTime(PhotoRT.PM.EphemerisCalculatorForm.EndTime)
        FormIsLoading = False
        Export_Btn.Enabled = False
        Call ApplyPMSettings()
        ' DGV_Initialize also shows the form, so the grid is built and visible by the time
        ' Initialize returns.
        DGV.Select() : DGV_Initialize()
    End Function
    Private Sub DGV_Initialize()
        Try
            ' Guards against adding the event handlers twice and rebuilding the columns on a later
            ' call.
            If DGV_Initialized = True Then Exit Sub
            AddHandler Me.DGV.CellValueChanged, AddressOf Me.DGV_CellValueChanged
            AddHandler Me.DGV.CurrentCellDirtyStateChanged, AddressOf Me.DGV_CellDirtyChanged
            With DGV : .AllowUserToAddRows = False : .AllowUserToDeleteRows = False : .AllowUserToResizeColumns = True : .AllowUserToResizeRows = False : .AllowUserToOrderColumns = False
                .MultiSelect = False : .EditMode = DataGridViewEditMode.EditOnEnter : .RowHeadersVisible = False : .RowsDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .RowTemplate.Height = SY(DGVRowHeight) : .SelectionMode = DataGridViewSelectionMode.CellSelect : .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize : .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            End With : DGV.Columns.Clear()
            Dim C1 As DataGridViewTextBoxCell = New DataGridViewTextBoxCell : Dim T1 As DataGridViewColumn = New DataGridViewColumn
            T1.CellTemplate = C1 : T1.HeaderText = "Date (UTC)" : T1.ReadOnly = True : DGV.Columns.Add(T1)
            Dim C2 As DataGridViewTextBoxCell = New DataGridViewTextBoxCell : Dim T2 As DataGridViewColumn = New DataGridViewColumn
            T2.CellTemplate = C2 : T2.HeaderText = "Time" : T2.ReadOnly = True : DGV.Columns.Add(T2)
            Dim C3 As DataGridViewTextBoxCell = New DataGridViewTextBoxCell : Dim T3 As DataGridViewColumn = New DataGridViewColumn
            T3.CellTemplate = C3 : T3.HeaderText = "(geocentric) JD" : T3.ReadOnly = True : DGV.Columns.Add(T3)
            ' DGV_Initialized is set only after every step above has succeeded.
            Me.Show() : Application.DoEvents() : DGV_Initialized = True
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Appends one row with the UTC date, the time of day and the JD rounded to
    ''' TimeSignificantDigits and padded with trailing zeroes. It also stores the unrounded JD in
    ''' TransitEpochs.
    ''' </summary>
    Private Sub DGV_AddRow(EpochJD As Double)
        Try
            Dim Digs As Integer = PhotoRT.PM.MainLevel.TimeSignificantDigits : Dim D As DateTime = DateFromJD(EpochJD)
            DGV.RowCount = DGV_RowCounter + 1 : DGV.Rows.Item(DGV_RowCounter).Cells(0).Value = D.Date.ToShortDateString
            DGV.Rows.Item(DGV_RowCounter).Cells(1).Value = D.TimeOfDay : DGV.Rows.Item(DGV_RowCounter).Cells(2).Value = AddTrailingZeroesFrac(Round(EpochJD, Digs), Digs)
            ' Making the new row current keeps the most recent epoch in view while rows are added.
            DGV.CurrentCell = DGV.Rows.Item(DGV_RowCounter).Cells(0) : TransitEpochs(DGV_RowCounter) = EpochJD
            ' The array grows by one for each row, so the next call's index is always within
            ' bounds.
            DGV_RowCounter += 1 : ReDim Preserve TransitEpochs(DGV_RowCounter)
        Catch ex As Exception
        End Try
    End Sub
    Private Sub Calc_Btn_Click(sender As Object, z As EventArgs) Handles Calc_Btn.Click
        Try
            ' Missing name, epoch or E ends the click silently, with no message.
            If StarName_TB.Text.Length = 0 OrElse Epoch_TB.Text.Length = 0 OrElse E_TB.Text.Length = 0 Then Exit Sub
            If E2_TB.Text.Length = 0 Then E2_TB.Text = "0"
            ' The date comes from one picker and the time of day from the other.
            Dim DT As DateTime : DT = StartDate_DTP.Value.Date + StartTime_DTP.Value.TimeOfDay
            Dim StartJD As Double = Jd(DT.Year, DT.Month, DT.Day, DT.Hour, DT.Minute, DT.Second)
            Dim DT2 As DateTime : DT2 = EndDate_DTP.Value.Date + EndTime_DTP.Value.TimeOfDay
            Dim EndJD As Double = Jd(DT2.Year, DT2.Month, DT2.Day, DT2.Hour, DT2.Minute, DT2.Second)
            Dim P0 As Double = CDbl(Epoch_TB.Text)
            ' A value that fails to parse throws, and the Catch below shows the exception's
            ' message. The parse uses the current culture's separators.
            Dim Amp As Double = Convert.ToDouble(Decimal.Parse(E_TB.Text.Trim, NumberStyles.AllowLeadingWhite Or NumberStyles.AllowTrailingWhite Or NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint Or NumberStyles.AllowExponent Or NumberStyles.AllowTrailingSign Or NumberStyles.AllowThousands))
            Dim Amp2 As Double = Convert.ToDouble(Decimal.Parse(E2_TB.Text, NumberStyles.AllowDecimalPoint Or NumberStyles.AllowExponent Or NumberStyles.AllowTrailingWhite Or NumberStyles.AllowLeadingSign Or NumberStyles.AllowTrailingSign Or NumberStyles.AllowThousands Or NumberStyles.AllowLeadingWhite))
            If StartJD > EndJD Then MsgBox("Start Date/Time must be earlier than End Date/Time", MsgBoxStyle.Critical, "Error") : Exit Sub
            ' A positive E is what makes the stepping loops below advance toward the target.
            If Amp <= 0 Then MsgBox("E value must be > 0", MsgBoxStyle.Critical, "Error") : Exit Sub
            Call WaitCursor(True) : DGV.Rows.Clear() : DGV.RowCount = 0 : DGV_RowCounter = 0
            ' Event time for cycle n is P0 + n*E + n²*E2 when n ≥ 0 and P0 - |n|*E - n²*E2 when n
            ' < 0.
            Dim Cycle As Long = 0, TransitOCCjd As Double = P0 ' Cycle = # of orbits from Epoch.
            ' Stepping back until the time is at or before StartJD, then forward until it is at or
            ' after StartJD, gives the first cycle not earlier than the start. Example with P0 =
            ' 2450000, E = 1, E2 = 0, StartJD = 2449997.5: back to cycle -3 (2449997), then
            ' forward to -2 (2449998), so StartCycle = -2.
            If P0 > StartJD Then
                While TransitOCCjd > StartJD : Cycle -= 1 : TransitOCCjd = P0 - Abs(Cycle) * Amp - (Cycle * Cycle) * Amp2 : End While
            End If
            While TransitOCCjd < StartJD : Cycle += 1 : TransitOCCjd = P0 + Cycle * Amp + (Cycle * Cycle) * Amp2 : End While
            ' TransitOCCjd is reset to P0 and Cycle to 0, so the end search starts again from
            ' the epoch.
            Dim StartCycle As Integer = Cycle : TransitOCCjd = P0 : Cycle = 0
            If P0 > EndJD Then
                While TransitOCCjd > EndJD : Cycle -= 1 : TransitOCCjd = P0 - Abs(Cycle) * Amp - (Cycle * Cycle) * Amp2 : End While
            End If
            ' EndCycle is the first cycle at or after EndJD. Continuing the example with EndJD =
            ' 2450002.5 gives cycle 3 (2450003).
            While TransitOCCjd < EndJD : Cycle += 1 : TransitOCCjd = P0 + Cycle * Amp + (Cycle * Cycle) * Amp2 : End While
            ' In the example, HowManyRows = |-2 - 3| = 5.
            Dim EndCycle As Integer = Cycle : Dim HowManyRows As Long = Abs(StartCycle - EndCycle)
            ' Above 1000 rows the user is asked first. Answering No leaves the grid already
            ' cleared above.
            If HowManyRows > 1000 Then
                Dim MsgButtonPressed As MsgBoxResult = MsgBox("Your ephemeris contains >1000 data. Showing them in the Ephemeris table may take quite some time. Do you really want to proceed?", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, "Warning")
                If MsgButtonPressed = MsgBoxResult.No Then Call WaitCursor(False) : Exit Sub ' No was pressed
            End If
            ' EndCycle is excluded, so only events strictly before EndJD are listed. In the
            ' example, cycles -2 to 2 give 2449998 to 2450002.
            For Cycle = StartCycle To EndCycle - 1
                Dim C As Int64 = Cycle
                If Cycle >= 0 Then TransitOCCjd = P0 + C * Amp + (C * C) * Amp2 Else TransitOCCjd = P0 - Abs(C) * Amp - (C * C) * Amp2
                Call DGV_AddRow(TransitOCCjd)
            Next
            ' The texts are converted to Double on the call, because the parameters are Double.
            ' The call also re-runs ApplyPMSettings, which refreshes the object list and the
            ' fields.
            Export_Btn.Enabled = True : Call AddStarNameToUsedStarNames(StarName_TB.Text, Epoch_TB.Text, E_TB.Text, E2_TB.Text)
            PhotoRT.PM.WriteMemoryToFile(False) : Call WaitCursor(False)
        Catch ex As Exception
            Call WaitCursor(False)
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error")
        End Try
    End Sub
    ''' <summary>
    ''' Only one export form is opened here: while ExportFormVisible is True, the existing form is
    ''' brought to the front instead.
    ''' </summary>
    Private Sub Export_Btn_Click(sender As Object, e As EventArgs) Handles Export_Btn.Click
        Try
            If ExportFormVisible = True Then
                ExportForm.BringToFront() : Exit Sub
            End If
            ExportForm = New EphemerisExportForm : ExportForm.InitializeForEphemerisCalculator(Me) : ExportForm.Show()
            Call ParentChildWindowPlacement(Me, ExportForm, eWindowPlacementMethod.cTopRightPlacement)
        Catch ex As Exception
        End Try
    End Sub
    Private Sub Close_Btn_Click(sender As Object, e As EventArgs) Handles Close_Btn.Click
        Me.Close()
    End Sub
    Private Sub EraseUsedStarNames_Btn_Click(sender As Object, e As EventArgs) Handles EraseUsedStarNames_Btn.Click
        Dim MsgButtonPressed As MsgBoxResult = MsgBox("Are you sure you want to clear all Used Object names? This operation can not be undone.", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, "Warning")
        If MsgButtonPressed = MsgBoxResult.No Then Exit Sub ' No was pressed
        ' The DataSource is detached before the stored list is cleared, then bound to the new
        ' empty name list.
        UsedStarNames_CB.DataSource = Nothing : UsedStarNames_CB.DataBindings.Clear()
        PhotoRT.PM.EphemerisCalculatorForm.UsedObjects.Clear() : UsedStarNames_CB.DataSource = ListOfNamesFromPersistentMemory()
    End Sub
    ''' <summary>
    ''' Replaces any entry with the same name by removing it and appending a new one, so each name
    ''' keeps only its latest epoch, E and E2.
    ''' </summary>
    Private Sub AddStarNameToUsedStarNames(StarName As String, Epoch As Double, E As Double, E2 As Double)
        Dim StarNameF As String = StarName
        Try
            Dim newStation As PersistentMemory.EphemObject = New PersistentMemory.EphemObject : newStation.Name = StarNameF : newStation.Epoch = Epoch : newStation.E = E : newStation.E2 = E2
            ' The "=" comparison is case-insensitive under Option Compare Text, like the other
            ' name comparisons in this file.
            Dim index As Integer = PhotoRT.PM.EphemerisCalculatorForm.UsedObjects.FindIndex(Function(x) StarNameF = x.Name)  ' Search for identical StarName in PM List
            If index <> -1 Then PhotoRT.PM.EphemerisCalculatorForm.UsedObjects.RemoveAt(index)   ' Remove identical entry in List. 
            PhotoRT.PM.EphemerisCalculatorForm.UsedObjects.Add(newStation) ' Add new StarName in List.
            PhotoRT.PM.EphemerisCalculatorForm.ObjectName = StarNameF : Call ApplyPMSettings()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Names come in the order of UsedObjects, which ApplyPMSettings sorts.
    ''' </summary>
    Public Function ListOfNamesFromPersistentMemory() As List(Of String)
        Dim Result As List(Of String) = New List(Of String) : For Each S As PersistentMemory.EphemObject In PhotoRT.PM.EphemerisCalculatorForm.UsedObjects : Result.Add(S.Name) : Next : Return Result
    End Function
    Private Sub UsedStarNames_CB_SelectedIndexChanged(sender As Object, e As EventArgs) Handles UsedStarNames_CB.SelectedIndexChanged
        Try
            ' Without this guard, rebinding the DataSource in ApplyPMSettings would replace
            ' ObjectName with the list's first name.
            If ApplyPMSettingsOngoing = True Then Exit Sub
            PhotoRT.PM.EphemerisCalculatorForm.ObjectName = UsedStarNames_CB.SelectedValue : StarName_TB.Text = PhotoRT.PM.EphemerisCalculatorForm.ObjectName
            For Each OB As PersistentMemory.EphemObject In PhotoRT.PM.EphemerisCalculatorForm.UsedObjects
                ' The first object whose name matches fills epoch, E and E2. With no match, the
                ' three fields keep their old text.
                If OB.Name = StarName_TB.Text Then Epoch_TB.Text = OB.Epoch : E_TB.Text = OB.E : E2_TB.Text = OB.E2 : Exit Sub
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' StarName_TB is set before the combo box is rebound, so the loop below can match the stored
    ''' ObjectName. On Error Resume Next lets a failing step skip ahead, so the flag is still
    ''' cleared at the end.
    ''' </summary>
    Private Sub ApplyPMSettings()
        On Error Resume Next
        ApplyPMSettingsOngoing = True
        StarName_TB.Text = PhotoRT.PM.EphemerisCalculatorForm.ObjectName
        ' Distinct and Sort use the equality and ordering that PersistentMemory.EphemObject itself
        ' defines.
        PhotoRT.PM.EphemerisCalculatorForm.UsedObjects = PhotoRT.PM.EphemerisCalculatorForm.UsedObjects.Distinct.ToList : PhotoRT.PM.EphemerisCalculatorForm.UsedObjects.Sort()
        UsedStarNames_CB.DataSource = ListOfNamesFromPersistentMemory()
        For Each OB As PersistentMemory.EphemObject In PhotoRT.PM.EphemerisCalculatorForm.UsedObjects
            If OB.Name = StarName_TB.Text Then Epoch_TB.Text = OB.Epoch : E_TB.Text = OB.E : E2_TB.Text = OB.E2 : Exit For
        Next
        ApplyPMSettingsOngoing = False
    End Sub
    Private Sub Epoch_TB_Leave(sender As Object, e As EventArgs) Handles Epoch_TB.Leave
        If FormIsLoading = True Then Exit Sub
        ' Text that is not numeric is cleared. CDbl then throws on the empty text, and the Catch
        ' clears it again, so any invalid epoch ends up blank.
        If Not IsNumeric(Epoch_TB.Text) Then Epoch_TB.Text = ""
        Try : If Not IsValidJD(CDbl(Epoch_TB.Text)) Then Epoch_TB.Text = ""
        Catch ex As Exception : Epoch_TB.Text = "" : End Try
    End Sub
    Private Sub Epoch_MouseDown(sender As Object, e As EventArgs) Handles Epoch_TB.MouseDown
        Me.BringToFront()
    End Sub
    Private Sub E_MouseDown(sender As Object, e As EventArgs) Handles E_TB.MouseDown
        Me.BringToFront()
    End Sub
    Private Sub E_TB_Leave(sender As Object, e As EventArgs) Handles E_TB.Leave
        If FormIsLoading = True Then Exit Sub
        ' A cleared E makes Calc_Btn_Click return without a message.
        If Not IsNumeric(E_TB.Text) Then E_TB.Text = ""
    End Sub
    Private Sub StarName_TB_Leave(sender As Object, e As EventArgs) Handles StarName_TB.Leave
    End Sub
    Private Sub StarName_TB_MouseDown(sender As Object, e As EventArgs) Handles StarName_TB.MouseDown
        Me.BringToFront()
    End Sub

    Private Sub E2_MouseDown(sender As Object, e As EventArgs) Handles E2_TB.MouseDown
        Me.BringToFront()
    End Sub

    Private Sub E2_TB_Leave(sender As Object, e As EventArgs) Handles E2_TB.Leave
        If FormIsLoading = True Then Exit Sub
        ' Invalid E2 text becomes "0", not blank, matching the default that Calc_Btn_Click
        ' applies.
        If Not IsNumeric(E2_TB.Text) Then E2_TB.Text = "0"
    End Sub

    ''' <summary>
    ''' Each picker stores its own value as a culture-formatted string, which Initialize reads back
    ''' on the next start.
    ''' </summary>
    Private Sub StartDate_DTP_ValueChanged(sender As Object, e As EventArgs) Handles StartDate_DTP.ValueChanged
        PhotoRT.PM.EphemerisCalculatorForm.StartDate = StartDate_DTP.Value.ToString
    End Sub

    Private Sub StartTime_DTP_ValueChanged(sender As Object, e As EventArgs) Handles StartTime_DTP.ValueChanged
        PhotoRT.PM.EphemerisCalculatorForm.StartTime = StartTime_DTP.Value.ToString
    End Sub

    Private Sub EndDate_DTP_ValueChanged(sender As Object, e As EventArgs) Handles EndDate_DTP.ValueChanged
        PhotoRT.PM.EphemerisCalculatorForm.EndDate = EndDate_DTP.Value.ToString
    End Sub

    Private Sub EndTime_DTP_ValueChanged(sender As Object, e As EventArgs) Handles EndTime_DTP.ValueChanged
        PhotoRT.PM.EphemerisCalculatorForm.EndTime = EndTime_DTP.Value.ToString
    End Sub

    Private Sub DGV_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs)
    End Sub

    ''' <summary>
    ''' Committing as soon as the cell becomes dirty raises CellValueChanged without waiting for the
    ''' user to leave the cell.
    ''' </summary>
    Private Sub DGV_CellDirtyChanged(ByVal sender As Object, ByVal e As EventArgs)
        If Me.DGV.IsCurrentCellDirty Then Me.DGV.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub
End Class
