' Lists the variable stars found in the parent ID card form's image that have no ID card yet, and
' saves new ID cards for the rows the user selects. Initialize must be called first: it stores the
' parent, builds the grid once, then fills it from the parent's VSX star list, filtered by
' amplitude and brightness. The save button reuses one IDCardWriter for every selected row. Each
' card gets that row's name and coordinates, the matching VSX data, and the parent's chart ID,
' comment, catalog and reference, check and comparison star lists. The form clears the parent's
' IDCardCloneFormVisible flag when it closes. Option Compare Text makes the star-name comparison
' in DGV_Populate case-insensitive.
Option Compare Text

Public Class IDCardCloneForm
    ''' <summary>
    ''' Set by Initialize. Nearly every method here reads it, so the form cannot work before
    ''' Initialize has been called.
    ''' </summary>
    Public ParentIDCardForm As IDCardForm

    ''' <summary>
    ''' Guards DGV_Initialize so that handlers, the menu item and the columns are added only once
    ''' for this form.
    ''' </summary>
    Dim DGV_Initialized As Boolean = False
    Dim mClosing As Boolean = mFalse
    Dim DGV_CMS As New ContextMenuStrip
    Dim DGV_CMS_Copy As New ToolStripMenuItem("Copy")
    ''' <summary>
    ''' Number of rows written so far. It is both the next free row index and the row count tested
    ''' when the status message is chosen.
    ''' </summary>
    Dim ListOfMatchingIDCards As New List(Of IDCard)
    Dim DGV_RowCounter As Integer = 0

    ''' <summary>
    ''' The cell last right-clicked, recorded in DGV_CellMouseDown and read by DGV_CopyCell. Both
    ''' start at 0.
    ''' </summary>
    Dim RowSelected, ColSelected As Integer


#Region "Sub and function List"
    '-------------GUI Sub and functions ----- 
    ' Form_Loading(sender As Object, e As EventArgs) Handles MyBase.Load
    ' Form_Close(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
    ' Form_Activate(sender As Object, e As EventArgs) Handles Me.Activated
    ' Form_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
    ' Form_ResizeBegin(sender As Object, e As EventArgs) Handles Me.ResizeBegin
    ' Form_Resize(sender As Object, e As EventArgs) Handles Me.Resize
    '-------------Misc Sub and functions ----- 
    ' Initialize(mParentIDCardForm As IDCardForm)
    ' DGV_CalculateHeight
    ' DGV_CalculateWidth
    ' DGV_Initialize
    ' DGV_Populate
    ' DGV_AddRow
    ' DGV_RowClicked(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) 
    ' DGV_CellMouseEnter
    ' DGV_CellMouseDown
    ' DGV_CellMouseUp
    ' DGV_CopyCell
    ' DGV_CellValueChanged
    ' DGV_CellDirtyChanged
    ' SaveClonedIDCards_Btn_Click
    ' SelectAll_Btn_Click
    ' SelectNone_Btn_Click
    ' Cancel_Btn_Click
#End Region


#Region "GUI Sub and functions"
    ''' <summary>
    ''' Errors raised here are swallowed, so a failure leaves the form loaded but possibly not
    ''' attached to the main window.
    ''' </summary>
    Private Sub Form_Loading(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Me.StartPosition = FormStartPosition.Manual
            Dim loc As System.Drawing.Point
            ' Places the form at the bottom-right corner of the primary screen, outside the
            ' visible area, until ParentChildWindowPlacement moves it next to the parent.
            loc = New Point(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)
            Me.Location = loc
            Me.MdiParent = PhotoRT
            PhotoRT.UpdateMainMenuItemsVisibility()

            'Make all controls become BringToFront() when clicked upon (even MDI Child parent)
            HandleClickRecursive(Me)
        Catch ex As System.Exception
        End Try
    End Sub

    '   Recursive method that attaches an event-handler to the control passed in, and all of it's child controls.
    Protected Sub HandleClickRecursive(ByVal Container As Control)
        ' Attach the event-handler to the control.
        AddHandler Container.Click, AddressOf Control_Click

        ' We've just attached the event-handler to the parent control, 
        ' now we need to cycle around all of it's child controls.
        For Each ctl As Control In Container.Controls
            ' Attach the event-handler to the current
            ' control in the loop.
            AddHandler ctl.Click, AddressOf Control_Click

            ' Make a recursive call to this method
            ' to attach the event-handler to this 
            ' control's child controls.
            HandleClickRecursive(ctl)
        Next ctl
    End Sub

    '   Universal control-handler
    Private Sub Control_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Runs for a click on the form or on any control that HandleClickRecursive reached when
        ' the form loaded.
        Me.BringToFront()
    End Sub

    Private Sub Form_Close(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Resets the cursor and tells the parent the clone window is gone. The parent can then
            ' track whether this window is open.
            WaitCursor(mFalse)
            ParentIDCardForm.IDCardCloneFormVisible = mFalse
            mClosing = mTrue

            CollectMemory()
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs on every activation, so the four buttons are spread out again each time the form gets
    ''' focus.
    ''' </summary>
    Private Sub Form_Activate(sender As Object, e As EventArgs) Handles Me.Activated
        PhotoRT.ExtendedBringToFront(Me)
        Dim mButtonList As New List(Of Button)
        mButtonList.Add(SelectAll_Btn)
        mButtonList.Add(SelectNone_Btn)
        mButtonList.Add(SaveClonedIDCards_Btn)
        mButtonList.Add(Cancel_Btn)
        DistributeButtonsHorizontally(Me, Panel1, mButtonList, SX(100))
    End Sub

    Private Sub Form_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        Try

        Catch ex As System.Exception
        End Try
    End Sub

    Private Sub Form_ResizeBegin(sender As Object, e As EventArgs) Handles Me.ResizeBegin
        Try
            PhotoRT.ExtendedBringToFront(Me)
        Catch ex As System.Exception
        End Try
    End Sub

    Private Sub Form_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        Me.Height = Min(Me.Height, SY(550))    ' Does not work !!

        ' Height of the window frame and caption plus a margin. The grid gets whatever height is
        ' left above Panel1, and Panel1 then starts where the grid ends.
        Dim Temp_I As Integer = SystemInformation.BorderSize.Height + SystemInformation.FrameBorderSize.Height + SystemInformation.CaptionHeight + SY(6)
        DGV.Height = Me.Height - Temp_I - Panel1.Height - SX(10)
        Panel1.Top = DGV.Height

        If (Me.Width > SX(670)) Then Me.Width = SX(670)
        DGV.Width = Me.Width - SX(16)
        Panel1.Width = Me.Width
        Dim noButtons As Int16 = 4

        ' Each button is centred on one of four equal divisions of the panel width. If
        ' Panel1.Width is 670, the centres are at 134, 268, 402 and 536, and each Left is its
        ' centre minus half the button width.
        SelectAll_Btn.Left = Panel1.Width / (noButtons + 1) * 1 - SelectAll_Btn.Width / 2
        SelectNone_Btn.Left = Panel1.Width / (noButtons + 1) * 2 - SelectNone_Btn.Width / 2
        SaveClonedIDCards_Btn.Left = Panel1.Width / (noButtons + 1) * 3 - SaveClonedIDCards_Btn.Width / 2
        Cancel_Btn.Left = Panel1.Width / (noButtons + 1) * 4 - Cancel_Btn.Width / 2
    End Sub
#End Region

#Region "Misc Sub and functions"
    ''' <summary>
    ''' The order matters. The parent's flag is set, the grid is built and the form is shown and
    ''' placed, the rows are filled, and only then are sizes worked out from the resulting form
    ''' height. Any exception ends setup silently.
    ''' </summary>
    Public Sub Initialize(mParentIDCardForm As IDCardForm)
        Try
            Me.MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
            ParentIDCardForm = mParentIDCardForm
            ' Cleared again by Form_Close.
            ParentIDCardForm.IDCardCloneFormVisible = mTrue

            DGV_Initialize()
            DGV_Populate()

            DGV_CalculateHeight()
            DGV_CalculateWidth()
            ' Leaves no row preselected, so saving needs an explicit choice.
            DGV.ClearSelection()
        Catch ex As System.Exception
        End Try
    End Sub

    Private Sub DGV_CalculateHeight()
        Dim Temp_I As Integer = SystemInformation.BorderSize.Height + SystemInformation.FrameBorderSize.Height + SystemInformation.CaptionHeight + SY(6)
        DGV.Height = Me.Height - Temp_I - Panel1.Height - SX(10)

        ' Uses the form's current height as its minimum height, so the window cannot be made
        ' shorter than it is after setup.
        Me.MinimumSize = New System.Drawing.Size(SX(670), Me.Height)
    End Sub

    Private Sub DGV_CalculateWidth()
        Me.Width = SX(700)
        DGV.Width = Me.Width - SX(17)
        Panel1.Width = Me.Width
    End Sub

    ''' <summary>
    ''' Creates the Copy context menu and seven read-only text columns. It then shows the form and
    ''' places it at the parent's top right. The flag is set only at the end, so a failure part-way
    ''' lets a later call try again.
    ''' </summary>
    Private Sub DGV_Initialize()
        Try
            If DGV_Initialized Then Exit Sub
            DGV_CMS.Items.AddRange(New ToolStripItem() {DGV_CMS_Copy})
            AddHandler DGV.CellValueChanged, AddressOf DGV_CellValueChanged
            AddHandler DGV.CurrentCellDirtyStateChanged, AddressOf DGV_CellDirtyChanged
            AddHandler DGV_CMS_Copy.Click, AddressOf DGV_CopyCell

            With DGV
                .ContextMenuStrip = DGV_CMS
                .AllowUserToAddRows = mFalse
                .AllowUserToDeleteRows = mFalse
                .AllowUserToResizeColumns = mTrue
                .AllowUserToResizeRows = mFalse
                .AllowUserToOrderColumns = mFalse
                .MultiSelect = mTrue
                .RowHeadersVisible = mFalse
                .RowsDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                .RowTemplate.Height = SY(DGVRowHeight)
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                .ColumnHeadersVisible = mTrue
                .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
                .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .Columns.Clear()
            End With

            ' Column order is a contract. DGV_AddRow fills cells 0 to 6 in this order, and the
            ' save button reads the name from cell 0, RA from cell 1 and Dec from cell 2.
            DGV.ColumnCount = 7
            Dim m As Integer = 0
            DGV.Columns(m).Name = "Name" : DGV.Columns(m).HeaderText = DGV.Columns(m).Name : DGV.Columns(m).ToolTipText = "Target name" : DGV.Columns(m).Width = 160 : DGV.Columns(m).ReadOnly = mTrue
            m = m + 1
            DGV.Columns(m).Name = "RA" : DGV.Columns(m).HeaderText = "RA" : DGV.Columns(m).ToolTipText = "RA (J2000.0) coordinate of target" : DGV.Columns(m).Width = 80 : DGV.Columns(m).ReadOnly = mTrue
            m = m + 1
            DGV.Columns(m).Name = "Dec" : DGV.Columns(m).HeaderText = "Dec" : DGV.Columns(m).ToolTipText = "Dec (J2000.0) coordinate of target" : DGV.Columns(m).Width = 80 : DGV.Columns(m).ReadOnly = mTrue
            m = m + 1
            DGV.Columns(m).Name = "Type" : DGV.Columns(m).HeaderText = "Type" : DGV.Columns(m).ToolTipText = "Variability type of target" : DGV.Columns(m).Width = 60 : DGV.Columns(m).ReadOnly = mTrue
            m = m + 1
            DGV.Columns(m).Name = "AUID" : DGV.Columns(m).HeaderText = "AUID" : DGV.Columns(m).ToolTipText = "AAVSO unique identifier" : DGV.Columns(m).Width = 80 : DGV.Columns(m).ReadOnly = mTrue
            m = m + 1
            DGV.Columns(m).Name = "MagRange" : DGV.Columns(m).HeaderText = "Mag range" : DGV.Columns(m).ToolTipText = "Magnitude range of target" : DGV.Columns(m).Width = 110 : DGV.Columns(m).ReadOnly = mTrue
            m = m + 1
            DGV.Columns(m).Name = "Period" : DGV.Columns(m).HeaderText = "Period (d)" : DGV.Columns(m).ToolTipText = "Period of target" : DGV.Columns(m).Width = 80 : DGV.Columns(m).ReadOnly = mTrue

            Me.Show()
            ParentChildWindowPlacement(ParentIDCardForm, Me, eWindowPlacementMethod.cTopRightPlacement)
            DGV_Initialized = mTrue
        Catch ex As System.Exception
        End Try
    End Sub


    ''' <summary>
    ''' Fills one row per VSX star of the parent's image that passes every filter. Each Continue For
    ''' below drops a star.
    ''' </summary>
    Private Sub DGV_Populate()
        Try
            Me.Show()
            WaitCursor(mTrue)

            ' StarName_TB holds the star whose card is being cloned. It is also compared against
            ' each VSX name below.
            Me.Text = "Clone ID Card of " + ParentIDCardForm.StarName_TB.Text

            For Each Star As FitsFile.VSXStar In ParentIDCardForm.FitsFile.ListOfVSXStars
                Dim EccentricName As String = Star.Name

                ' Skips the parent's own star. Because of Option Compare Text, "v0123 abc" equals
                ' "V0123 ABC".
                If EccentricName = ParentIDCardForm.StarName_TB.Text Then Continue For
                ' Skips stars that already have an ID card in memory, so a card is never offered
                ' twice.
                If PhotoRT.mIDCardsMemory.IDCardExists(EccentricName) Then Continue For

                ' RA is divided by 15 to turn degrees into hours before formatting, so 150.0
                ' becomes 10 hours. Dec goes through the same sexagesimal formatter without
                ' division.
                Dim RAs As String = PrettyPrintRA(Hours_Double_To_HHMMSS_String(Star.RA / 15.0#, 2), mTrue, 2)
                Dim DEs As String = PrettyPrintDeg(Hours_Double_To_HHMMSS_String(Star.Dec, 2), mTrue, 2)
                Dim VarType As String = Star.VariabilityType
                Dim MinMag As String = Star.MinMag
                ' Turns the HTML entity "&lt;" in VSX magnitude strings back into "<", for example
                ' for limits such as "<15.2".
                MinMag = Replace(MinMag, "&lt;", "<")
                Dim MaxMag As String = Star.MaxMag
                MaxMag = Replace(MaxMag, "&lt;", "<")
                Dim MagRange As String = MaxMag + " - " + MinMag
                Dim AUID As String = Star.AUID
                Dim Amplitude As Double
                Dim AmpStr As String = ""
                ' Drops stars whose amplitude is at or below the configured CloneAmplitude. If the
                ' amplitude cannot be extracted or parsed, this filter is skipped and the star
                ' stays in the list.
                If AAVSO_ExtractMinMaxMagAmplitude(MagRange, MinMag, MaxMag, AmpStr) Then
                    If Double.TryParse(AmpStr, Amplitude) Then
                        If Amplitude <= PhotoRT.PM.MainLevel.CloneAmplitude Then Continue For
                    End If
                End If
                ' Keeps a star only when its brighter magnitude is at or below VSXMaxMag. Written
                ' as Not (x <= limit), so any value for which the comparison is false is dropped.
                If Not (ExtractDoubleFromString(Star.MaxMag) <= PhotoRT.PM.MainLevel.VSXMaxMag) Then Continue For
                Dim Period As String = Star.Period

                DGV_AddRow(EccentricName, RAs, DEs, VarType, AUID, MagRange, Period)
            Next

            ' DGV_RowCounter is now the number of rows added, which chooses the message.
            If (DGV_RowCounter > 0) Then
                PhotoRT.WriteStatus(Me, "The above variable stars are present in your image but have no ID Card yet." + vbCrLf + "Select one or more to create their ID Cards", mFalse, 1)
            Else
                PhotoRT.WriteStatus(Me, "ID Cards already exist for all variable stars present in your image", mFalse, 1)
            End If

            WaitCursor(mFalse)

        Catch ex As System.Exception
            ' Restores the cursor even when the loop fails. Rows added before the failure stay in
            ' the grid.
            WaitCursor(mFalse)
        End Try
    End Sub

    ''' <summary>
    ''' Grows the grid by one row and fills it. The counter advances only after all seven cells are
    ''' set, so if an assignment throws, the next call writes into that same row again.
    ''' </summary>
    Private Sub DGV_AddRow(Name As String, RAs As String, DEs As String, VarType As String, AUIDs As String, MagRange As String, Period As String)
        Try
            DGV.RowCount = DGV_RowCounter + 1
            DGV.Rows(DGV_RowCounter).Cells(0).Value = Name
            DGV.Rows(DGV_RowCounter).Cells(1).Value = RAs
            DGV.Rows(DGV_RowCounter).Cells(2).Value = DEs
            DGV.Rows(DGV_RowCounter).Cells(3).Value = VarType
            DGV.Rows(DGV_RowCounter).Cells(4).Value = AUIDs
            DGV.Rows(DGV_RowCounter).Cells(5).Value = MagRange
            DGV.Rows(DGV_RowCounter).Cells(6).Value = Period
            DGV_RowCounter += 1
        Catch ex As System.Exception
        End Try
    End Sub
    Private Sub DGV_RowClicked(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGV.CellClick

        ' Header clicks report RowIndex -1 and are ignored.
        If e.RowIndex = -1 Then
            Exit Sub  'This line fixed the problem: ...Column(e.ColumnIndex).ValueType is nothing...)
        End If
        Dim iSelectedRow As Int16 = e.RowIndex

    End Sub

    Private Sub DGV_CellMouseEnter(sender As Object, e As DataGridViewCellEventArgs) Handles DGV.CellMouseEnter
        ' Turns off cell tooltips whenever the pointer enters any cell.
        DGV.ShowCellToolTips = mFalse
    End Sub

    Private Sub DGV_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DGV.CellMouseDown
        If e.Button = MouseButtons.Right Then
            ' Right-clicks on headers are ignored, so RowSelected and ColSelected keep the last
            ' data cell clicked.
            If e.RowIndex = -1 Then Exit Sub
            If e.ColumnIndex = -1 Then Exit Sub
            RowSelected = e.RowIndex
            ColSelected = e.ColumnIndex
        End If
    End Sub

    Private Sub DGV_CellMouseUp(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DGV.CellMouseUp
        Try

        Catch ex As Exception
        End Try
    End Sub

    Private Sub DGV_CopyCell(sender As Object, e As EventArgs)
        Try
            ' Copies the cell last right-clicked. If that cell no longer exists or is empty, the
            ' exception is swallowed and the clipboard is left unchanged.
            Clipboard.SetText(DGV.Rows(RowSelected).Cells(ColSelected).Value.ToString())
        Catch ex As Exception
        End Try
    End Sub

    Private Sub DGV_CellValueChanged(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs)
    End Sub

    Private Sub DGV_CellDirtyChanged(sender As Object, e As System.EventArgs)
        ' Commits an edit as soon as the cell becomes dirty, so CellValueChanged fires without
        ' leaving the cell.
        If DGV.IsCurrentCellDirty Then
            DGV.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

    Private Sub SaveClonedIDCards_Btn_Click(sender As Object, e As EventArgs) Handles SaveClonedIDCards_Btn.Click
        Try
            Dim mListOfSelectedRows As New List(Of Integer)

            ' With full-row selection, each selected row adds one selected cell per column. Two
            ' selected rows give 14 cells, which Distinct reduces to two row indexes.
            For i As Integer = 0 To DGV.GetCellCount(DataGridViewElementStates.Selected) - 1
                Dim iRow As Integer = DGV.SelectedCells.Item(i).RowIndex
                mListOfSelectedRows.Add(iRow)
            Next

            mListOfSelectedRows = mListOfSelectedRows.Distinct.ToList

            If mListOfSelectedRows.Count = 0 Then
                MsgBox("You first have to select one or more stars from the list", MsgBoxStyle.Exclamation, "Warning")
                Exit Sub
            End If

            ' One writer serves all rows. Each property it uses is assigned again on every pass,
            ' so nothing from the previous star is left behind.
            Dim IDCardWriter As New IDCardWriter

            Dim Count As Integer = 1
            For Each RowCounter As Integer In mListOfSelectedRows
                PhotoRT.WriteStatus(Me, "Saving ID Card " + Count.ToString + " of " + mListOfSelectedRows.Count.ToString + "...", mFalse, 1)

                IDCardWriter.TargetName = DGV.Rows(RowCounter).Cells(0).Value
                ' Turns the formatted RA and Dec strings from the grid back into degrees. These
                ' are the same values DGV_Populate formatted.
                IDCardWriter.RAd = ConvertSpaceDelimitedRAtoDegrees(DelimitRADecStringBySpaces(DGV.Rows(RowCounter).Cells(1).Value))
                IDCardWriter.DEd = ConvertSpaceDelimitedDECtoDegrees(DelimitRADecStringBySpaces(DGV.Rows(RowCounter).Cells(2).Value))
                IDCardWriter.ChartID = ParentIDCardForm.AAVSOChartId_TB.Text
                IDCardWriter.TargetStarBmV = 0.0
                IDCardWriter.Comment = ParentIDCardForm.Comment_TB.Text
                Dim AUID_Offline As String, OID_Offline As String
                If AAVSO_GetAUIDandOID(IDCardWriter.TargetName, AUID_Offline, OID_Offline) Then IDCardWriter.Designation = AUID_Offline
                ' The VSX data is looked up again by the name in cell 0. The "--" values are used
                ' only when the lookup returns nothing.
                Dim fVSXVar As FitsFile.VSXStar = ParentIDCardForm.FitsFile.FindVSXVar(DGV.Rows(RowCounter).Cells(0).Value)
                If IsSomething(fVSXVar) Then
                    IDCardWriter.VariabilityType = fVSXVar.VariabilityType
                    IDCardWriter.Period = fVSXVar.Period
                    IDCardWriter.MinMag = fVSXVar.MinMag
                    IDCardWriter.MaxMag = fVSXVar.MaxMag
                    IDCardWriter.Designation = fVSXVar.AUID
                Else
                    IDCardWriter.VariabilityType = "--"
                    IDCardWriter.Period = "--"
                    IDCardWriter.MinMag = "--"
                    IDCardWriter.MaxMag = "--"
                    IDCardWriter.Designation = "--"
                End If
                ' Every cloned card gets the parent's reference, check and comparison stars and
                ' its photometric catalog.
                IDCardWriter.ListOfRefStars = ParentIDCardForm.ListOfRefStars
                IDCardWriter.ListOfCheckStars = ParentIDCardForm.ListOfCheckStars
                IDCardWriter.ListOfCompStars = ParentIDCardForm.ListOfCompStars

                IDCardWriter.CatalogName = ParentIDCardForm.FitsFile.PhotometricCatalog.Name
                IDCardWriter.Active = mTrue

                ' A failed save shows a message and the loop carries on with the next row. Count
                ' still advances, so the progress numbers stay in step.
                If Not (IDCardWriter.SaveIDCard(mFalse, IDCardWriter.eOverWriteStatus.NotApplicable)) Then
                    MsgBox("Could not save ID Card of " + IDCardWriter.TargetName, MsgBoxStyle.Exclamation, "Error")
                Else
                    ' Registers the new card in memory so that DGV_Populate will skip this star
                    ' later, and refreshes the card manager if it is open.
                    PhotoRT.mIDCardsMemory.AddIDCard(IDCardWriter.TargetName)
                    If IsSomething(PhotoRT.NewIDCardManagerForm) Then
                        If PhotoRT.NewIDCardManagerForm.Visible Then
                            PhotoRT.NewIDCardManagerForm.UpdateBindings(PhotoRT.mIDCardsMemory.IDCardDict.Values.ToList)
                        End If
                    End If
                    ParentIDCardForm.Refresh()
                    ' The PNG goes into the IDCards folder under DocumentsFolder, named from the
                    ' target name after ConvertToValidFileName.
                    Dim FullPath = PhotoRT.DocumentsFolder + "\IDCards\"
                    ' Save the IDCard image as a PNG file
                    Using bmp As New Bitmap(ParentIDCardForm.Image_PB.Width, ParentIDCardForm.Image_PB.Height)
                    Using g As Graphics = Graphics.FromImage(bmp)
                        ' Renders the parent's picture box as it is after the refresh above, so
                        ' every cloned card saved in this run gets an image of the same view.
                        ParentIDCardForm.Image_PB.DrawToBitmap(bmp, New Rectangle(0, 0, ParentIDCardForm.Image_PB.Width, ParentIDCardForm.Image_PB.Height))
                    End Using
                    Dim ImageFilename = ConvertToValidFileName(IDCardWriter.TargetName, mFalse)
                    ' An exception at any point in the loop goes to the outer Catch. The remaining
                    ' rows are then skipped, a message is shown and the form stays open.
                    bmp.Save(FullPath + ImageFilename + ".png", System.Drawing.Imaging.ImageFormat.Png)
                    End Using

                End If

                Count += 1
            Next

            ParentIDCardForm.Refresh()
            PhotoRT.WriteStatus(Me, " ", mFalse, 1)
            MsgBox("ID Cards saved for selected stars", MsgBoxStyle.OkOnly, "Success")

            ' Closing runs Form_Close, which clears the parent's IDCardCloneFormVisible flag.
            Me.Close()
        Catch ex As Exception
            MsgBox("Could not save all ID Cards of the selected stars: " + ex.Message, MsgBoxStyle.Exclamation, "Error")
        End Try

    End Sub

    Private Sub SelectAll_Btn_Click(sender As Object, e As EventArgs) Handles SelectAll_Btn.Click
        DGV.ClearSelection()
        For i As Integer = 0 To DGV.Rows.Count - 1
            ' Selecting the first cell is enough to select each row here, because the grid uses
            ' full-row selection.
            DGV.Rows(i).Cells(0).Selected = mTrue
        Next
    End Sub

    Private Sub SelectNone_Btn_Click(sender As Object, e As EventArgs) Handles SelectNone_Btn.Click
        DGV.ClearSelection()
    End Sub

    Private Sub Cancel_Btn_Click(sender As Object, e As EventArgs) Handles Cancel_Btn.Click
        Me.Close()
    End Sub
#End Region

End Class
