' Filters, sorts and searches the ID card grid, and builds its columns and right-click copy menu.
' Most menu filters take the list the binding source currently holds, keep the cards that pass a
' test, and hand the result to UpdateBindings. ApplyAllFilters instead starts from the full
' mIDCardsInManager list and applies every entry in columnFilters. filterOffItem_Click clears
' those filters and reloads the cards from storage. Option Compare Text makes every "=" string
' comparison in this file case-insensitive, so the comment, constellation and "Master" checks
' ignore case.
Option Compare Text

Imports System.IO

Partial Public Class NewIDCardManagerForm
    Inherits Form

    ''' <summary>
    ''' Starts from the full mIDCardsInManager list, not the grid's current contents, and keeps a
    ''' card only if it passes every entry in columnFilters. An empty columnFilters keeps every
    ''' card. Keys other than "Type", "Comment" and "Status" reject nothing. For example,
    ''' columnFilters("Status") holding only "Active" drops each card whose Active is False, because
    ''' "Inactive" is not in that set.
    ''' </summary>
    Private Sub ApplyAllFilters()
        Try
            Dim FilteredList = mIDCardsInManager.Where(
                Function(card)
                    For Each kvp In columnFilters
                        ' The value is read for every key, including "Status", which ignores it
                        ' and tests card.Active instead.
                        Dim val = GetFieldValue(card, kvp.Key)
                        Dim cellValueString As String = If(val Is Nothing, "", val.ToString().Trim())
                        ' Maps an empty or whitespace-only field to the "(Blank)" token, so a
                        ' filter set that lists "(Blank)" can keep cards with no value in that
                        ' column.
                        Dim displayString As String = If(cellValueString = "", "(Blank)", cellValueString)

                        Select Case kvp.Key
                            Case "Type", "Comment"
                                If Not kvp.Value.Contains(displayString) Then Return False
                            Case "Status"
                                Dim statusString = If(card.Active, "Active", "Inactive")
                                If Not kvp.Value.Contains(statusString) Then Return False
                        End Select
                    Next
                    Return True
                End Function).ToList()

            UpdateBindings(FilteredList)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Show is non-modal, so this handler returns at once and filters nothing itself. The filtering
    ''' happens later, once the location form has gathered its input.
    ''' </summary>
    Private Sub filterFOVItem_Click(sender As Object, e As EventArgs)
        Try
            mLocationForm = New RaDeForm
            mLocationForm.Initialize(Me, True, False)  'the Bool values indicate wheher this form is to filter for a FOV or to sort by distance from a position
            mLocationForm.Show()
            ' Positioning runs after Show, so the child form is placed once its window exists.
            ParentChildWindowPlacement(Me, mLocationForm, eWindowPlacementMethod.cCenteredPlacement)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Differs from filterFOVItem_Click only in the third argument passed to Initialize.
    ''' </summary>
    Private Sub filterDeepSkyItem_Click(sender As Object, e As EventArgs)
        Try
            mLocationForm = New RaDeForm
            mLocationForm.Initialize(Me, True, True)  'the Bool values indicate wheher this form is to filter for a FOV or to sort by distance from a position
            mLocationForm.Show()
            ParentChildWindowPlacement(Me, mLocationForm, eWindowPlacementMethod.cCenteredPlacement)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Takes the centre from RaDePosition_StarName as two numbers separated by one space; "83.82
    ''' -5.39" gives RA 83.82 and DE -5.39. CDbl parses with the current culture. Two spaces in a
    ''' row produce an empty second token, CDbl throws, and the Catch ends the method before the
    ''' grid changes.
    ''' </summary>
    Public Sub ID_Cards_in_FOV_int()
        Try
            Dim lRadec As String() = My.Forms.PhotoRT.PM.IDCard.RaDePosition_StarName.Split(" "c)
            Dim lRA = CDbl(lRadec(0))
            Dim lDE = CDbl(lRadec(1))
            Dim lfovWidth = My.Forms.PhotoRT.PM.IDCard.RaDePosition_FOVwidth
            Dim lfovHeight = My.Forms.PhotoRT.PM.IDCard.RaDePosition_FOVheight
            Dim lfovRoll = My.Forms.PhotoRT.PM.IDCard.RaDePosition_FOVroll
            ' Filters the list the binding source currently holds. If that source is not a
            ' sequence of IDCard, the method does nothing.
            Dim sourceList = TryCast(bs.DataSource, IEnumerable(Of IDCard))
            If sourceList Is Nothing Then Exit Sub
            Dim filteredList = (From card In sourceList
                                Where IsStarInFOV(card.TargetStar.RAd, card.TargetStar.DEd, lRA, lDE, lfovWidth, lfovHeight, lfovRoll)).ToList()
            UpdateBindings(filteredList)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Keeps cards whose brightest magnitude is strictly below the entry, since a smaller magnitude
    ''' is brighter. Entering 10 keeps a card with max mag 9.5 and drops one at exactly 10.0. Cancel
    ''' exits without a message, while blank or non-numeric input is refused with one.
    ''' </summary>
    Private Sub filterMenuByMagnitudeBrighterThan_Click(sender As Object, e As EventArgs)
        Try
            Dim sourceList = TryCast(bs.DataSource, IEnumerable(Of IDCard))
            If sourceList Is Nothing Then Exit Sub

            Dim lMaxMag As Double
            Dim lstrMag As String
            Dim custInputBox As New CustomInputBox("Show stars brighter than mag", "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion)
            Dim dialresult As DialogResult = custInputBox.ShowDialog()
            If dialresult = DialogResult.OK Then lstrMag = custInputBox.InputText Else Exit Sub
            ' The whitespace test runs first, so only non-blank text reaches TryParse, which reads
            ' the number in the current culture.
            If String.IsNullOrWhiteSpace(lstrMag) OrElse Not Double.TryParse(lstrMag, lMaxMag) Then
                MsgBox("No valid magnitude provided", vbCritical, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion)
                Exit Sub
            End If
            Dim filteredList = (From card In sourceList
                                Where GetMaxMag(card) < lMaxMag).ToList()
            UpdateBindings(filteredList)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Keeps cards whose faintest magnitude is strictly greater than the entry. Entering 12 keeps a
    ''' card with min mag 12.5 and drops one at 12.0.
    ''' </summary>
    Private Sub filterMenuByMagnitudeFainterThan_Click(sender As Object, e As EventArgs)
        Try
            Dim sourceList = TryCast(bs.DataSource, IEnumerable(Of IDCard))
            If sourceList Is Nothing Then Exit Sub
            Dim lMinMag As Double
            Dim lstrMag As String
            Dim custInputBox As New CustomInputBox("Show stars fainter than mag", "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion)
            Dim dialresult As DialogResult = custInputBox.ShowDialog()
            If dialresult = DialogResult.OK Then lstrMag = custInputBox.InputText Else Exit Sub
            If String.IsNullOrWhiteSpace(lstrMag) OrElse Not Double.TryParse(lstrMag, lMinMag) Then
                MsgBox("No valid magnitude provided", vbCritical, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion)
                Exit Sub
            End If
            Dim filteredList = (From card In sourceList
                                Where GetMinMag(card) > lMinMag).ToList()
            UpdateBindings(filteredList)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Keeps cards whose amplitude is strictly below the entry; a card equal to the limit is
    ''' dropped. Input is validated the same way as in the magnitude filters.
    ''' </summary>
    Private Sub filterMenuByAmplitudeSmallerThan_Click(sender As Object, e As EventArgs)
        Try
            Dim sourceList = TryCast(bs.DataSource, IEnumerable(Of IDCard))
            If sourceList Is Nothing Then Exit Sub
            Dim lMaxAmp As Double
            Dim lstrAmp As String
            Dim custInputBox As New CustomInputBox("Maximum amplitude", "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion)
            Dim dialresult As DialogResult = custInputBox.ShowDialog()
            If dialresult = DialogResult.OK Then lstrAmp = custInputBox.InputText Else Exit Sub
            If String.IsNullOrWhiteSpace(lstrAmp) OrElse Not Double.TryParse(lstrAmp, lMaxAmp) Then
                MsgBox("No valid amplitude provided", vbCritical, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion)
                Exit Sub
            End If
            Dim filteredList = (From card In sourceList
                                Where GetAmplitude(card) < lMaxAmp).ToList()
            UpdateBindings(filteredList)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Keeps cards whose amplitude is strictly above the entry. Entering 1.5 keeps 2.0 and drops
    ''' 1.5.
    ''' </summary>
    Private Sub filterMenuByAmplitudeLargerThan_Click(sender As Object, e As EventArgs)
        Try
            Dim sourceList = TryCast(bs.DataSource, IEnumerable(Of IDCard))
            If sourceList Is Nothing Then Exit Sub
            Dim lMinAmp As Double
            Dim lstrAmp As String
            Dim custInputBox As New CustomInputBox("Minimum amplitude", "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion)
            Dim dialresult As DialogResult = custInputBox.ShowDialog()
            If dialresult = DialogResult.OK Then lstrAmp = custInputBox.InputText Else Exit Sub
            If String.IsNullOrWhiteSpace(lstrAmp) OrElse Not Double.TryParse(lstrAmp, lMinAmp) Then
                MsgBox("No valid amplitude provided", vbCritical, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion)
                Exit Sub
            End If
            Dim filteredList = (From card In sourceList
                                Where GetAmplitude(card) > lMinAmp).ToList()
            UpdateBindings(filteredList)
        Catch ex As Exception
        End Try
    End Sub
    Private Sub filterVariabilityTypeItem_Click(sender As Object, e As EventArgs)
        Try
            Dim sourceList = TryCast(bs.DataSource, IEnumerable(Of IDCard))
            If sourceList Is Nothing Then Exit Sub
            ' The flag is True only while ShowFilterMenuForColumn runs from here, so code that
            ' reads it can tell this menu entry apart from other callers.
            InFilterVariabilityTypeItem_Click = True
            ' Index 5 is the "Type" column, going by the order in which SetupColumns adds columns.
            ' Reordering those columns changes what this opens.
            ShowFilterMenuForColumn(5)
            InFilterVariabilityTypeItem_Click = False
        Catch ex As Exception
        End Try
    End Sub
    Private Sub filterCommentItem_Click(sender As Object, e As EventArgs)
        Try
            Dim lstrComm As String
            Dim sourceList = TryCast(bs.DataSource, IEnumerable(Of IDCard))
            If sourceList Is Nothing Then Exit Sub
            ' The VB InputBox returns an empty string on Cancel, so cancelling also shows the "No
            ' comment provided" message.
            lstrComm = InputBox("Enter comment", "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion)
            If String.IsNullOrWhiteSpace(lstrComm) Then
                MsgBox("No comment provided", vbCritical, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion)
                Exit Sub
            End If
            ' A whole-value match, made case-insensitive by Option Compare Text. The entry is not
            ' trimmed, so "check later" matches "Check Later" but not "check later soon" or "
            ' check later".
            Dim filteredList = (From card In sourceList
                                Where card.Comment = lstrComm).ToList()
            UpdateBindings(filteredList)
        Catch ex As Exception
        End Try
    End Sub
    Private Sub filterConstellationItem_Click(sender As Object, e As EventArgs)
        Try
            Dim lstrConstAbbrev As String
            Dim sourceList = TryCast(bs.DataSource, IEnumerable(Of IDCard))
            If sourceList Is Nothing Then Exit Sub
            Dim custInputBox As New CustomInputBox("Constellation abbrev(3 letters)", "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion)
            Dim dialresult As DialogResult = custInputBox.ShowDialog()
            If dialresult = DialogResult.OK Then lstrConstAbbrev = custInputBox.InputText Else Exit Sub
            ' Only the length is checked, so any three characters pass. The later comparison
            ' ignores case, so "ori" and "ORI" match the same cards.
            If String.IsNullOrWhiteSpace(lstrConstAbbrev) OrElse lstrConstAbbrev.Length <> 3 Then
                MsgBox("Invalid constellation abbrevation provided. Must be 3 letters", vbCritical, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion)
                Exit Sub
            End If
            Dim filteredList = (From card In sourceList
                                Where GetConstName(card) = lstrConstAbbrev).ToList()
            UpdateBindings(filteredList)
        Catch ex As Exception
        End Try
    End Sub
    Private Sub filterActiveOnlyItem_Click(sender As Object, e As EventArgs)
        Try
            Dim sourceList = TryCast(bs.DataSource, IEnumerable(Of IDCard))
            If sourceList Is Nothing Then Exit Sub
            ' Narrows whatever the binding source currently holds, so it can be applied on top of
            ' an earlier menu filter's result.
            Dim filteredList = (From card In sourceList
                                Where card.Active).ToList()
            UpdateBindings(filteredList)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub filterInActiveOnlyItem_Click(sender As Object, e As EventArgs)
        Try
            Dim sourceList = TryCast(bs.DataSource, IEnumerable(Of IDCard))
            If sourceList Is Nothing Then Exit Sub
            Dim filteredList = (From card In sourceList
                                Where Not card.Active).ToList()
            UpdateBindings(filteredList)
        Catch ex As Exception
        End Try
    End Sub
    Private Sub filterOffItem_Click(sender As Object, e As EventArgs)
        Try
            ' Clears the column filters so that a later ApplyAllFilters call starts from nothing.
            columnFilters.Clear()
            'finally restore our source list to our original list
            If My.Forms.PhotoRT.CurrentDataBaseName = "Master" Then LoadMasterDatabaseIDCards() Else LoadDatabaseIDCards(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "Phoranso\VariableStarDatabases", My.Forms.PhotoRT.CurrentDataBaseName & ".xml"), False)
            ' Sets the data source directly instead of going through UpdateBindings, and orders
            ' the cards by TargetName.
            bs.DataSource = mIDCardsInManager.OrderBy(Function(card) card.TargetName).ToList 'the order by is important
            Refresh()
            UpdateTitle()
        Catch ex As Exception
        End Try
    End Sub
    Private Sub sortDistanceFromItem_Click(sender As Object, e As EventArgs)
        Try
            mLocationForm = New RaDeForm
            mLocationForm.Initialize(Me, False, False)  'the Bool values indicate wheher this form is to filter for a FOV or to sort by distance from a position
            mLocationForm.Show()
            ParentChildWindowPlacement(Me, mLocationForm, eWindowPlacementMethod.cCenteredPlacement)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Parses the reference position the same way as ID_Cards_in_FOV_int. It then orders the
    ''' current list by angular separation from that position, nearest first. OrderBy is stable, so
    ''' cards at equal distance keep their existing order.
    ''' </summary>
    Public Sub SortByDistanceFrom_Int()
        Try
            Dim lRadec As String() = My.Forms.PhotoRT.PM.IDCard.RaDePosition_StarName.Split(" "c)
            Dim lRA = CDbl(lRadec(0))
            Dim lDE = CDbl(lRadec(1))
            Dim sourceList = TryCast(bs.DataSource, IEnumerable(Of IDCard))
            If sourceList Is Nothing Then Exit Sub
            Dim sortedList = sourceList.OrderBy(Function(card)
                                                    ' This is the key selector function
                                                    Return AngularSeparation(lRA, lDE, card.TargetStar.RAd, card.TargetStar.DEd)
                                                End Function).ToList()
            UpdateBindings(sortedList)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Scans the binding source in order and jumps to the first card whose TargetName equals the
    ''' text, ignoring case. StringComparison.OrdinalIgnoreCase makes that match independent of
    ''' Option Compare Text. Partial names never match.
    ''' </summary>
    Private Sub SearchFunction(ByVal searchText As String)
        Try
            If searchText.Trim() = "" Then
                MsgBox("Enter a Target star name in the search field", vbCritical, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion)
                Exit Sub
            End If
            For i As Integer = 0 To bs.Count - 1
                Dim card As IDCard = TryCast(bs(i), IDCard)
                If card IsNot Nothing AndAlso String.Equals(card.TargetName, searchText, StringComparison.OrdinalIgnoreCase) Then
                    ' This assumes binding-source index i is grid row i. If the grid has fewer
                    ' rows, nothing is selected, but the method still exits without the "not
                    ' present" message.
                    If i < DGV2.Rows.Count Then
                        DGV2.FirstDisplayedScrollingRowIndex = i
                        DGV2.ClearSelection()
                        DGV2.Rows(i).Selected = True
                        ' Setting CurrentCell to column 0 moves keyboard focus to the found row,
                        ' which the copy command reads.
                        DGV2.CurrentCell = DGV2.Rows(i).Cells(0)
                    End If
                    Exit Sub
                End If
            Next
            MsgBox("Target star not present in ID Cards Manager", vbCritical, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion)
        Catch ex As Exception
        End Try
    End Sub
    Private Sub SetupContextMenu()
        dgvContextMenu.Items.AddRange(New ToolStripItem() {menuItemCopyCell})
    End Sub
    Private Sub DGV2_CellMouseUp(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DGV2.CellMouseUp
        ' Reacts only to right clicks on data cells; header clicks report a row or column index of
        ' -1.
        If e.Button <> MouseButtons.Right Then Return
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
        ' Show/hide the menu item based on selection count
        menuItemCopyCell.Visible = (DGV2.SelectedRows.Count = 1)
        ' Cursor.Position is in screen coordinates, which is what this Show overload expects.
        dgvContextMenu.Show(Cursor.Position)
    End Sub
    Private Sub menuItemCopyCell_Click(sender As Object, e As EventArgs) Handles menuItemCopyCell.Click
        CopyCellClick()
    End Sub
    ''' <summary>
    ''' Copies the current cell's displayed text rather than its raw value. Clipboard.SetText throws
    ''' on an empty or Nothing string; the Catch absorbs that, and nothing is copied.
    ''' </summary>
    Private Sub CopyCellClick()
        Try
            If DGV2.CurrentCell IsNot Nothing Then
                Clipboard.SetText(DGV2.CurrentCell.FormattedValue?.ToString())
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Column order fixes the indices used elsewhere, such as 5 for "Type". The Name values double
    ''' as the keys that columnFilters and ApplyAllFilters test, such as "Status", "Type" and
    ''' "Comment". Programmatic sort mode means a header click does not sort by itself; code
    ''' handling the click must do the sorting.
    ''' </summary>
    Private Sub SetupColumns()
        Dim col0 As New DataGridViewTextBoxColumn()
        col0.HeaderText = "Target Star name"
        col0.Name = "Target Star name" ' Should match DataPropertyName
        col0.SortMode = DataGridViewColumnSortMode.Programmatic ' Enable click-to-sort
        col0.ReadOnly = True
        DGV2.Columns.Add(col0)
        Dim col01 As New DataGridViewTextBoxColumn()
        col01.HeaderText = "Status"
        col01.Name = "Status" ' Should match DataPropertyName
        col01.SortMode = DataGridViewColumnSortMode.Programmatic ' Enable click-to-sort
        col01.ReadOnly = True
        DGV2.Columns.Add(col01)
        Dim col1 As New DataGridViewTextBoxColumn()
        col1.HeaderText = "RA"
        col1.Name = "RA" ' Should match DataPropertyName
        col1.SortMode = DataGridViewColumnSortMode.Programmatic ' Enable click-to-sort
        col1.ReadOnly = True
        DGV2.Columns.Add(col1)
        Dim col2 As New DataGridViewTextBoxColumn()
        col2.HeaderText = "Dec"
        col2.Name = "Dec" ' Should match DataPropertyName
        col2.SortMode = DataGridViewColumnSortMode.Programmatic ' Enable click-to-sort
        col2.ReadOnly = True
        DGV2.Columns.Add(col2)
        Dim col3 As New DataGridViewTextBoxColumn()
        col3.HeaderText = "Const"
        col3.Name = "Const" ' Should match DataPropertyName
        col3.SortMode = DataGridViewColumnSortMode.Programmatic ' Enable click-to-sort
        col3.ReadOnly = True
        DGV2.Columns.Add(col3)
        Dim ColCustomVarType As New DataGridViewTextBoxColumn()
        ColCustomVarType.HeaderText = "Type"
        ColCustomVarType.Name = "Type" ' Should match DataPropertyName
        ColCustomVarType.SortMode = DataGridViewColumnSortMode.Programmatic ' Enable click-to-sort
        ColCustomVarType.ReadOnly = True
        DGV2.Columns.Add(ColCustomVarType)
        Dim col5 As New DataGridViewTextBoxColumn()
        col5.HeaderText = "Max mag"
        col5.Name = "Max mag" ' Should match DataPropertyName
        col5.SortMode = DataGridViewColumnSortMode.Programmatic ' Enable click-to-sort
        col5.ReadOnly = True
        DGV2.Columns.Add(col5)
        Dim col6 As New DataGridViewTextBoxColumn()
        col6.HeaderText = "Min mag"
        col6.Name = "Min mag" ' Should match DataPropertyName
        col6.SortMode = DataGridViewColumnSortMode.Programmatic ' Enable click-to-sort
        col6.ReadOnly = True
        DGV2.Columns.Add(col6)
        Dim col7 As New DataGridViewTextBoxColumn()
        col7.HeaderText = "Amplitude"
        col7.Name = "Amplitude" ' Should match DataPropertyName
        col7.SortMode = DataGridViewColumnSortMode.Programmatic ' Enable click-to-sort
        col7.ReadOnly = True
        DGV2.Columns.Add(col7)
        Dim col7a As New DataGridViewTextBoxColumn()
        col7a.HeaderText = "Period (d)"
        col7a.Name = "Period (d)" ' Should match DataPropertyName
        col7a.SortMode = DataGridViewColumnSortMode.Programmatic ' Enable click-to-sort
        col7a.ReadOnly = True
        DGV2.Columns.Add(col7a)
        ' Unlike the columns before it, AUID is not set ReadOnly, so its cells can be edited in
        ' the grid.
        Dim col8 As New DataGridViewTextBoxColumn()
        col8.HeaderText = "AUID"
        col8.Name = "AUID" ' Should match DataPropertyName
        col8.SortMode = DataGridViewColumnSortMode.Programmatic ' Enable click-to-sort
        DGV2.Columns.Add(col8)
        ' --- Set common column width ---
        Dim commonWidth As Integer = SX(150)            ' Common width for the ref, check and comp star columns.
        ' The drop-down button appears only on the current cell, which keeps the other rows
        ' looking like plain text. With AutoSizeMode None, the fixed width is not overridden by
        ' the grid's autosizing.
        Dim col9 As New DataGridViewComboBoxColumn()
        col9.HeaderText = "Ref Stars"
        col9.Name = "Ref Stars"
        col9.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
        col9.DisplayStyleForCurrentCellOnly = True
        col9.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        col9.Width = commonWidth
        col9.SortMode = DataGridViewColumnSortMode.Programmatic ' Enable click-to-sort
        DGV2.Columns.Add(col9)
        Dim col10 As New DataGridViewTextBoxColumn()
        col10.HeaderText = "Check Star"
        col10.Name = "Check Star"
        col10.SortMode = DataGridViewColumnSortMode.Programmatic ' Enable click-to-sort
        col10.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        col10.Width = commonWidth
        col10.ReadOnly = True
        DGV2.Columns.Add(col10)
        Dim col11 As New DataGridViewComboBoxColumn()
        col11.HeaderText = "Comp Stars"
        col11.Name = "Comp Stars"
        col11.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
        col11.DisplayStyleForCurrentCellOnly = True
        col11.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        col11.Width = commonWidth
        col11.SortMode = DataGridViewColumnSortMode.Programmatic ' Enable click-to-sort
        DGV2.Columns.Add(col11)
        Dim col12 As New DataGridViewTextBoxColumn()
        col12.HeaderText = "Creation date"
        col12.Name = "Creation date"
        col12.SortMode = DataGridViewColumnSortMode.Programmatic ' Enable click-to-sort
        col12.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        col12.Width = SX(130)
        col12.ReadOnly = True
        DGV2.Columns.Add(col12)
        ' Comment is left editable. Its fixed width is kept because auto-sizing is switched off
        ' for this column.
        Dim col13 As New DataGridViewTextBoxColumn()
        col13.HeaderText = "Comment"
        col13.Name = "Comment"
        col13.SortMode = DataGridViewColumnSortMode.Programmatic ' Enable click-to-sort
        col13.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        col13.Width = SX(240)
        DGV2.Columns.Add(col13)
        ' Runs after every column has been added, so the resize takes all columns into account.
        ResizeDGV2ToFitColumns()
    End Sub
End Class
