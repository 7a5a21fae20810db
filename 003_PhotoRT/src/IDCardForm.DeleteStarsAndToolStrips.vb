Option Compare Text

Imports System.Object
Imports System.Math
Imports System.Windows
Imports Microsoft.WindowsAPICodePack.Dialogs
Imports Newtonsoft
Imports Newtonsoft.Json.JsonConvert
Imports System.Runtime.InteropServices
Imports astronomy
Imports ScottPlot.WinForms
Imports Accord.Collections
Imports FitsImageDecomposer

Partial Public Class IDCardForm
    Inherits System.Windows.Forms.Form

    Private Sub RefStar_Delete_PB_Click(sender As System.Object, e As System.EventArgs) Handles RefStar_Delete_PB.Click
        Try
            ' We need to remove this and all AAVSO compstars by the same author as well as UCAC4 stars with same author ID.
            ' However, bare user defined stars must not be removed
            Dim i, n As Short
            Dim StarCatFreeId, StarCat, UCAC4ID As String
            ' The combo box is not rebuilt until below, so its SelectedItem still holds the
            ' removed id and the loop can keep matching against it.
            ListOfRefStarsIds.Remove(RefStars_CB.SelectedItem)  ' Removes the selected ref star
            n = ListOfRefStars.Count - 1
            ' Walk backwards so RemoveAt does not shift entries not yet visited. Exit For stops at
            ' the first match from the end, so at most one star is removed per click.
            For i = n To 0 Step -1      ' Look backwards through the list of refstars for an AAVSO star
                If IsAAVSOcompStar(ListOfRefStars(i)) Then
                    ' AAVSO stars match on "AUID " plus the star's id. Option Compare Text makes
                    ' this comparison case-insensitive.
                    If "AUID " & ListOfRefStars(i).PCS.Id = RefStars_CB.SelectedItem Then
                        Dim mEditStarForm As IDCardEditStarForm = ExistsEditIDCardForm(ListOfRefStars(i).PCS.Id)
                        If IsSomething(mEditStarForm) Then mEditStarForm.Close()
                        ListOfRefStars.RemoveAt(i)
                        Exit For
                    End If
                Else                    ' Extract the catalog name and star catalog ID
                    ExtractPhotometricCatalogAndID_ES(ListOfRefStars(i), StarCat, StarCatFreeId, UCAC4ID)
                    ' Other stars match either on "catalogue id" or on "UCAC4 id", so one combo
                    ' entry can select a star through either name.
                    If StarCat & " " & StarCatFreeId = RefStars_CB.SelectedItem OrElse "UCAC4 " & UCAC4ID = RefStars_CB.SelectedItem Then
                        Dim mEditStarForm As IDCardEditStarForm = ExistsEditIDCardForm(ListOfRefStars(i).PCS.Id)
                        If IsSomething(mEditStarForm) Then mEditStarForm.Close()
                        ListOfRefStars.RemoveAt(i)
                        Exit For
                    End If
                End If
            Next i
            My.Forms.PhotoRT.mIDCardsMemory.UpdateIDCardPhoransoRefStars(TargetStar_TB.Text, ListOfRefStars)
            UpdateIDCardPicture(TargetStar_TB.Text)
            UpdateSaveIDCardButtonVisibility()
            Image_PB_Invalidate()
            ' Update the refence stars combo box
            RefStars_CB.DataSource = Nothing    ' Work-around to cope with dumb-ass bug in Microsoft combobox software. see: http://stackoverflow.com/questions/12201152/combobox-is-not-updating-vb-net
            ' Clear DataSource first: while a ComboBox has a DataSource, changing its Items
            ' collection throws, so the list could not be rebuilt.
            RefStars_CB.Items.Clear()
            For Each StarId In ListOfRefStarsIds
                RefStars_CB.Items.Add(StarId)
            Next
            If ListOfRefStarsIds.Count = 0 Then
                RefStars_CB.Text = String.Empty
            Else
                RefStars_CB.SelectedItem = ListOfRefStarsIds(0)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub CompStar_Delete_PB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CompStar_Delete_PB.Click
        Try
            ' We need to remove this and all AAVSO compstars by the same author as well as UCAC4 stars with same author ID.
            ' However, the bare comp star must not be removed as it is the target star
            Dim i, n As Short
            Dim StarCatFreeId, StarCat, UCAC4ID As String
            ListOfCompStarsIds.Remove(CompStars_CB.SelectedItem)    ' Removes the selected comp star
            n = ListOfCompStars.Count - 1
            For i = n To 0 Step -1      ' Look backwards through the list of compstars for an AAVSO star
                If IsAAVSOcompStar(ListOfCompStars(i)) Then
                    If "AUID " & ListOfCompStars(i).PCS.Id = CompStars_CB.SelectedItem Then
                        Dim mEditStarForm As IDCardEditStarForm = ExistsEditIDCardForm(ListOfCompStars(i).PCS.Id)
                        If IsSomething(mEditStarForm) Then mEditStarForm.Close()
                        ListOfCompStars.RemoveAt(i)
                        Exit For
                    End If
                Else                        ' Extract the catalog name and star catalog ID
                    ExtractPhotometricCatalogAndID_ES(ListOfCompStars(i), StarCat, StarCatFreeId, UCAC4ID)
                    If StarCat & " " & StarCatFreeId = CompStars_CB.SelectedItem OrElse "UCAC4 " & UCAC4ID = CompStars_CB.SelectedItem Then
                        Dim mEditStarForm As IDCardEditStarForm = ExistsEditIDCardForm(ListOfCompStars(i).PCS.Id)
                        If IsSomething(mEditStarForm) Then mEditStarForm.Close()
                        ListOfCompStars.RemoveAt(i)
                        Exit For
                    End If
                End If
            Next i
            My.Forms.PhotoRT.mIDCardsMemory.UpdateIDCardPhoransoCompStars(TargetStar_TB.Text, ListOfCompStars)
            UpdateIDCardPicture(TargetStar_TB.Text)
            UpdateSaveIDCardButtonVisibility()
            Image_PB_Invalidate()
            ' Update the comparison combo box
            CompStars_CB.DataSource = Nothing    ' Work-around to cope with dumb-ass bug in Microsoft combobox software. see: http://stackoverflow.com/questions/12201152/combobox-is-not-updating-vb-net
            CompStars_CB.Items.Clear()
            For Each StarId In ListOfCompStarsIds
                CompStars_CB.Items.Add(StarId)
            Next
            If ListOfCompStarsIds.Count = 0 Then
                CompStars_CB.Text = String.Empty
            Else
                CompStars_CB.SelectedItem = ListOfCompStarsIds(0)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub CheckStar_Delete_PB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckStar_Delete_PB.Click
        Try                 ' Remove the selected check star
            ' With no check star, ListOfCheckStars(0) throws and the empty Catch skips everything,
            ' so the text box and memory stay as they are.
            If IsAAVSOcompStar(ListOfCheckStars(0)) Then
                ' An AAVSO check star's editor is closed only when its AUID matches the text box.
                ' Any other check star's editor is always closed.
                If "AUID " & ListOfCheckStars(0).PCS.Id = CheckStar_TB.Text Then
                    Dim mEditStarForm As IDCardEditStarForm = ExistsEditIDCardForm(ListOfCheckStars(0).PCS.Id)
                    If IsSomething(mEditStarForm) Then mEditStarForm.Close()
                End If
            Else
                Dim mEditStarForm As IDCardEditStarForm = ExistsEditIDCardForm(ListOfCheckStars(0).PCS.Id)
                If IsSomething(mEditStarForm) Then mEditStarForm.Close()
            End If
            ListOfCheckStars.Clear()
            UpdateIDCardPicture(TargetStar_TB.Text)
            ' Nothing clears the check star from the card memory.
            My.Forms.PhotoRT.mIDCardsMemory.UpdateIDCardPhoransoCheckStar(TargetStar_TB.Text, Nothing)
            UpdateSaveIDCardButtonVisibility()
            Image_PB_Invalidate()
            CheckStar_TB.Text = ""
        Catch ex As Exception

        End Try
    End Sub

    ' Search thru all open IDCardEditStarForms and see if one is open for the given star.
    ' If so, the active form is returned.
    Private Function ExistsEditIDCardForm(Id As String) As IDCardEditStarForm
        Try
            For Each EditForm As IDCardEditStarForm In ListOfEditIDCardForms
                ' The first editor with this StarId is returned. Nothing is returned when none is
                ' open.
                If EditForm.StarId = Id Then Return EditForm
            Next
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ' A star has been added to or removed from RefStarsSelectedForPhotometry. Ensure the IDCardEditStarForm takes notice
    Private Sub UpdateSelectedForPhotometryInEditIDCardForm(Star As FitsFile.PhoransoStar, IsDisabled As Boolean)
        Try
            If IsAAVSOcompStar(Star) Then
                Dim mEditStarForm As IDCardEditStarForm = ExistsEditIDCardForm(Star.PCS.Id)
                ' The editor's check box shows the opposite of IsDisabled.
                If IsSomething(mEditStarForm) Then mEditStarForm.RefStarsSelectedForPhotometry_CB.Checked = Not IsDisabled
            Else
                ' Editors for non-AAVSO stars are looked up under UCAC4IdConverter of the id, not
                ' the raw PCS.Id.
                Dim mEditStarForm As IDCardEditStarForm = ExistsEditIDCardForm(UCAC4IdConverter(Star.PCS.Id))
                If IsSomething(mEditStarForm) Then mEditStarForm.RefStarsSelectedForPhotometry_CB.Checked = Not IsDisabled
            End If
        Catch ex As Exception
        End Try
    End Sub

    ' This is called from the IDCardEditStarForm when the "UPDATE MEMORY" button is hit,
    ' indicating that the user wants to update the object in memory with altered atttibutes, RA and Dec etc.
    ' StarType may be "Reference", "Comparison" or "Check"
    Public Sub ApplyEditIDCardChanges(mStar As FitsFile.PhoransoStar, StarType As String)
        Try
            Select Case StarType
                Case "Reference"
                    ' A replaced star is appended, so it moves to the end of the list. If no id
                    ' matches, mStar is not added at all.
                    For rs = ListOfRefStars.Count - 1 To 0 Step -1
                        If ListOfRefStars(rs).PCS.Id = mStar.PCS.Id Then
                            ListOfRefStars.RemoveAt(rs)
                            ListOfRefStars.Add(mStar)
                            Exit For
                        End If
                    Next rs
                    My.Forms.PhotoRT.mIDCardsMemory.UpdateIDCardPhoransoRefStars(TargetStar_TB.Text, ListOfRefStars)
                    RefStar_Enabled_CB_Redraw()
                Case "Comparison"
                    For cs = ListOfCompStars.Count - 1 To 0 Step -1
                        If ListOfCompStars(cs).PCS.Id = mStar.PCS.Id Then
                            ListOfCompStars.RemoveAt(cs)
                            ListOfCompStars.Add(mStar)
                            Exit For
                        End If
                    Next cs
                    My.Forms.PhotoRT.mIDCardsMemory.UpdateIDCardPhoransoCompStars(TargetStar_TB.Text, ListOfCompStars)
                    CompStar_Enabled_CB_Redraw()
                Case "Check"
                    ' The check star is always at index 0. With an empty list RemoveAt throws, the
                    ' exception is swallowed and the card memory is left unchanged.
                    ListOfCheckStars.RemoveAt(0)
                    ListOfCheckStars.Add(mStar)
                    My.Forms.PhotoRT.mIDCardsMemory.UpdateIDCardPhoransoCheckStar(TargetStar_TB.Text, ListOfCheckStars(0))
            End Select
        Catch ex As Exception
        End Try
    End Sub

    ' This is called from the IDCardEditStarForm when the "UPDATE MEMORY AND CLOSE" button is hit
    ' See EditStarForm_Closed for more activity
    Public Sub CloseEditStarForm(mEditStarForm As IDCardEditStarForm)
        ' Clean up and remove from memory all IDCardEditStarForm forms for this star
        Dim i As Integer
        Try
            ' Walk backwards so RemoveAt does not skip the next entry. Every form with this StarId
            ' is dropped from the list, but none is closed here.
            For i = ListOfEditIDCardForms.Count - 1 To 0 Step -1
                If ListOfEditIDCardForms(i).StarId = mEditStarForm.StarId Then
                    ListOfEditIDCardForms.RemoveAt(i)
                End If
            Next i
        Catch ex As Exception
        End Try
    End Sub

    ' Draw the Legend Toolstrip on the screen
    Public Sub LegendToolStrip_Init()
        Legend_Pnl.Height = Legend_TS.Height
        Legend_TS.GripStyle = ToolStripGripStyle.Hidden
    End Sub

    ' Set the Legend strip colors and methods
    Public Sub LegendToolStrip_SetGeometry()
        Legend_Pnl.Width = SX(625)
        Legend_TS.Width = SX(525)
        XY_TSL.Width = SX(55)
        RADEC_TSL.Width = SX(170)
        INT_TSL.Width = SX(40)
        V_TSL.Width = SX(55)
        BMV_TSL.Width = SX(60)
        SNR_TSL.Width = SX(50)
        HFD_TSL.Width = SX(140)
        XY_TSL.Text = ""
        RADEC_TSL.Text = ""
        INT_TSL.Text = ""
        V_TSL.Text = ""
        BMV_TSL.Text = ""
        SNR_TSL.Text = ""
        HFD_TSL.Text = ""
        Legend_TS.BackColor = SystemColors.Control
        Legend_TS.Renderer = New CustomToolStripProfessionalRenderer()
    End Sub

    ' Draw the Overlay Toolstrip on the screen
    Public Sub OverlayToolStrip_Init()
        ' A failing step is skipped and the remaining setup still runs.
        On Error Resume Next
        ' Clear first so repeated calls re-insert the five items at indices 0 to 4 without
        ' duplicates.
        Overlay_TS.Items.Clear()
        Overlay_TS.AutoSize = False
        Overlay_TS.Height = SY(32)
        Overlay_TS.GripStyle = ToolStripGripStyle.Hidden
        OverlayToolStrip_ShowVarStars_CB.Text = "Variable stars"
        OverlayToolStrip_ShowVarStars_CB.SquareColor = VarStarColor
        OverlayToolStrip_ShowVarStars_CB.ToolTipText = "Show/hide variable stars in FOV"
        OverlayToolStrip_ShowVarStars_CB.AutoSize = False
        OverlayToolStrip_BestCompStars_CB.Text = "Advised compstars"
        OverlayToolStrip_BestCompStars_CB.SquareColor = BestCompStarColor
        OverlayToolStrip_BestCompStars_CB.ToolTipText = "Show/hide Advised comparison stars in FOV"
        OverlayToolStrip_BestCompStars_CB.AutoSize = False
        OverlayToolStrip_AAVSOCompStars_CB.Text = "AAVSO compstars"
        ' The AAVSO swatch colour follows FitsFile.NegativeImage: white on a negative image, black
        ' otherwise.
        If FitsFile.NegativeImage Then
            OverlayToolStrip_AAVSOCompStars_CB.SquareColor = Color.White
        Else
            OverlayToolStrip_AAVSOCompStars_CB.SquareColor = Color.Black
        End If
        OverlayToolStrip_AAVSOCompStars_CB.ToolTipText = "Show/hide AAVSO compstar labels in FOV"
        OverlayToolStrip_AAVSOCompStars_CB.AutoSize = False
        ' Copy the size so the AAVSO and advised-star items start out equal. SetGeometry later
        ' sets their widths.
        OverlayToolStrip_AAVSOCompStars_CB.Size = OverlayToolStrip_BestCompStars_CB.Size
        Overlay_TS.BackColor = SystemColors.Control
        Overlay_TS.Items.Insert(0, OverlayToolStrip_ShowVarStars_CB)
        Overlay_TS.Items.Insert(1, New ToolStripSeparator)
        Overlay_TS.Items.Insert(2, OverlayToolStrip_BestCompStars_CB)
        Overlay_TS.Items.Insert(3, New ToolStripSeparator)
        Overlay_TS.Items.Insert(4, OverlayToolStrip_AAVSOCompStars_CB)
        ' The panel height follows the strip height set above.
        Overlay_Pnl.Height = Overlay_TS.Height
    End Sub

    ' Set the Overlay strip colors and methods
    Public Sub OverlayToolStrip_SetGeometry()
        Overlay_Pnl.Width = SX(525)
        Overlay_TS.Width = SX(525)
        OverlayToolStrip_ShowVarStars_CB.Width = SX(125)
        OverlayToolStrip_BestCompStars_CB.Width = SX(160)
        OverlayToolStrip_AAVSOCompStars_CB.Width = SX(110)
        Overlay_TS.BackColor = SystemColors.Control
        Overlay_TS.Renderer = New CustomToolStripProfessionalRenderer()
    End Sub

    ' Show or hide the variable stars overlay
    Private Sub OverlayToolStrip_ShowVarStars_CB_CheckedChanged() Handles OverlayToolStrip_ShowVarStars_CB.CheckedChanged
        Try
            ' Before initialization the change is ignored: the setting is not stored and VSX is
            ' not queried.
            If Not Initialized Then Exit Sub
            My.Forms.PhotoRT.PM.IDCard.ShowVarStars = OverlayToolStrip_ShowVarStars_CB.Checked
            ' Only switching on triggers a query. Switching off just redraws without the overlay.
            If My.Forms.PhotoRT.PM.IDCard.ShowVarStars Then RetrieveVSXVarsInFOV()
            Image_PB_Invalidate()
        Catch ex As Exception
            ' Retrieval may have set the wait cursor, so it is reset on any exception.
            WaitCursor(False)
        End Try
    End Sub

    ' Show or hide the advised comparison stars overlay
    Private Sub OverlayToolStrip_BestCompStars_CB_CheckedChanged() Handles OverlayToolStrip_BestCompStars_CB.CheckedChanged
        Try
            My.Forms.PhotoRT.PM.IDCard.ShowBestCompStars = OverlayToolStrip_BestCompStars_CB.Checked
            Image_PB_Invalidate()
        Catch ex As Exception
            WaitCursor(False)
        End Try
    End Sub

    ' Show or hide the AAVSO comparison stars overlay
    Private Sub OverlayToolStrip_AAVSOCompStars_CB_CheckedChanged() Handles OverlayToolStrip_AAVSOCompStars_CB.CheckedChanged
        Try
            My.Forms.PhotoRT.PM.IDCard.ShowAAVSOCompStars = OverlayToolStrip_AAVSOCompStars_CB.Checked
            If My.Forms.PhotoRT.PM.IDCard.ShowAAVSOCompStars Then
                ' Query at most once per file. RetrieveAAVSOCompStars sets the flag only after a
                ' successful query.
                If Not FitsFile.HasListOfAAVSOcompStarsBeenRetrieved Then
                    RetrieveAAVSOCompStars()
                End If
            End If
            Image_PB_Invalidate()
            ' The status reflects the list after any query, so a failed query also reports none
            ' found.
            If ListOfAAVSOCompStars.Count = 0 Then
                My.Forms.PhotoRT.WriteStatus(Me, "No AAVSO compstars found", False, 1)
            Else
                My.Forms.PhotoRT.WriteStatus(Me, "", False, 1)
            End If
        Catch ex As Exception
            WaitCursor(False)
        End Try
    End Sub

    ' Get a list of Variables in this FOV fro VSX if not already retrieved
    Public Function RetrieveVSXVarsInFOV() As Boolean
        Try
            If Not Initialized Then Return False
            If Not FitsFile.HasListOfVSXStarsBeenRetrieved Then
                Dim VSX_RADeg, VSX_DecDeg As Double
                Dim VSX_ImWidthPix, VSX_ImHeightPix As Integer
                WaitCursor(True)
                Wait(0.5, False)
                My.Forms.PhotoRT.WriteStatus(Me, "Retrieving stars from AAVSO VSX ...", False, 1)
                Dim Cntr As Short = 0 ' There appears to be an error while retrieving VSX stars. The first time after program load we fail but the second try works. Do it three times
                Dim Res As Boolean
                Do
                    Res = FitsFile.RetrieveVSXVarsInFOV(Me)
                    ' Three calls at most: Cntr is 0, 1, 2, and the loop exits after the third
                    ' failure.
                    If Res OrElse Cntr >= 2 Then Exit Do
                    Cntr += 1
                Loop
                If Res Then
                    ' A missing RA, Dec, NAXIS1 or NAXIS2 makes Res False. That skips the
                    ' missing-variables lookup, but the target is still repositioned below and the
                    ' function returns False.
                    If Not FitsFile.RAd(VSX_RADeg) Then Res = False
                    If Not FitsFile.DEd(VSX_DecDeg) Then Res = False
                    If Not FitsFile.NAXIS1(VSX_ImWidthPix) Then Res = False
                    If Not FitsFile.NAXIS2(VSX_ImHeightPix) Then Res = False
                    If Res Then Res = My.Forms.PhotoRT.mIDCardsMemory.RetrieveVarStarsMissingInVSX(FitsFile.ListOfVSXStars, VSX_RADeg, VSX_DecDeg, VSX_ImWidthPix, VSX_ImHeightPix, FitsFile.Solver)
                    ' Is any VSX var star the target star?
                    Dim mVSXStar As FitsFile.VSXStar = FitsFile.ListOfVSXStars.FirstOrDefault(Function(s)
                                                                                                  Return s.Name = TargetStar_TB.Text
                                                                                              End Function)
                    If mVSXStar IsNot Nothing Then
                        mVSXStar.RA = ConvertSpaceDelimitedRAtoDegrees(DelimitRADecStringBySpaces(RA_TB.Text))
                        mVSXStar.Dec = ConvertSpaceDelimitedDECtoDegrees(DelimitRADecStringBySpaces(DEC_TB.Text))
                        FitsFile.Solver.RADecDegreesToPixelXY(mVSXStar.RA, mVSXStar.Dec, mVSXStar.ImageX, mVSXStar.ImageY)
                    End If
                    My.Forms.PhotoRT.WriteStatus(Me, "", False, 1)
                    Image_PB_Invalidate()
                Else
                    My.Forms.PhotoRT.WriteStatus(Me, "Retrieval of variable stars from AAVSO VSX failed", False, 1)
                    WaitCursor(False)
                    Return False
                End If
                WaitCursor(False)
                Return Res
            End If
            Return True
        Catch ex As Exception
            WaitCursor(False)
            Return False
        End Try
    End Function

    ' Get a list of comp stars in this FOV if not already retrieved
    Public Function RetrieveAAVSOCompStars() As Boolean
        Try
            If Not Initialized Then Return False
            ' With the overlay off there is nothing to fetch, and this counts as success.
            If Not My.Forms.PhotoRT.PM.IDCard.ShowAAVSOCompStars Then Return True
            If Not FitsFile.HasListOfAAVSOcompStarsBeenRetrieved Then
                Dim AUID, ChartId, ChartInfo As String
                WaitCursor(True)
                My.Forms.PhotoRT.WriteStatus(Me, "Retrieving AAVSO comparison stars ...", False, 1)
                ' Then find the AAVSO chartid for aavso chart for the target star
                If FitsFile.ImageCenterRAd = -1.0 OrElse FitsFile.ImageCenterDEd = -1.0 Then ' This should never happen but code defensively
                    FitsFile.Solver.GetImageCenterRAdDEdRadiusd(FitsFile.ImageCenterRAd, FitsFile.ImageCenterDEd, FitsFile.ImageRadiusd)
                    FitsFile.ImageRadiusd *= 1.25   ' Get a few more stars at the borders
                End If
                ' The chart query needs a star name, so the VSX star nearest the centre is used.
                ' Without one the function returns True and the retrieved flag stays False, so the
                ' next call tries again.
                Dim mStar As FitsFile.VSXStar = FindNearestVSXStar(FitsFile.ImageCenterRAd, FitsFile.ImageCenterDEd)
                If IsNothing(mStar) Then
                    MsgBox("No AAVSO VSX stars present in image. Can not retrieve AAVSO comparison stars info", MsgBoxStyle.Exclamation, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                    ReportProgress("")
                    Image_PB_Invalidate()
                    Return True
                End If
                Dim Res As Boolean
                ' Clear before querying, so a failed query leaves the list empty and the status
                ' then reads "No AAVSO compstars found".
                ListOfAAVSOCompStars.Clear()
                Dim ErrMsg As String = ""
                Dim Tries As Short = 0
                Dim FOVBox As Double = 0.0      ' Minutes of arc
                ' CDbl throws on non-numeric text, which ends up in the Catch and returns False.
                If AAVSOChartFOV_TB.Text <> "" Then FOVBox = CDbl(AAVSOChartFOV_TB.Text)
                ' The radius in degrees times 60 gives arc minutes. For example, a 0.4° radius
                ' gives 24', which overrides a field value of 20.
                FOVBox = Max(FitsFile.ImageRadiusd * 60.0, FOVBox) ' Get at least all stars in the image
                ' Two calls at most: Tries is 0, then 1.
                Do
                    Res = AAVSO_GetUIDChartId(mStar.Name, AUID, ChartId, ChartInfo, FitsFile.ImageCenterRAd.ToString, FitsFile.ImageCenterDEd.ToString, ListOfAAVSOCompStars, ErrMsg, FOVBox, True)
                    If Res OrElse Tries >= 1 Then Exit Do
                    Tries += 1
                Loop
                If Res Then
                    ComputeXYCoordOfEachAAVSOCompStar()
                    ' The flag is set only on success, so after a failure the next toggle queries
                    ' again.
                    FitsFile.HasListOfAAVSOcompStarsBeenRetrieved = True
                Else
                    ReportProgress("")
                    ' "One or more errors" is the generic AggregateException message. It is
                    ' replaced with a readable one.
                    If ErrMsg.Contains("One or more errors") Then ErrMsg = "Connection to AAVSO server failed"
                    MsgBox(ErrMsg, MsgBoxStyle.Exclamation, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                End If
                WaitCursor(False)
                Image_PB_Invalidate()
                Return Res
            End If
            ' When the list is already held, pixel positions are recomputed on every call without
            ' querying again.
            ReportProgress("")
            ComputeXYCoordOfEachAAVSOCompStar()
            Return True
        Catch ex As Exception
            WaitCursor(False)
            Return False
        End Try
    End Function

    ' Draw the Zoom Toolstrip on the screen
    Public Sub ZoomToolStrip_Init()
        Zoom_TS.BackColor = SystemColors.Control
        Zoom_TS.GripStyle = ToolStripGripStyle.Hidden
        ZoomToolStrip_Zoom_CB.Size = New Size(SX(55), SY(24))
        ZoomToolStrip_Zoom_CB.AutoSize = False
        ZoomToolStrip_Zoom_CB.ToolTipText = "Zoom"
        ' Fill the Zoom menu comboxbox
        Dim j As Integer
        ' Items are added in the same order as ZoomFactors, so SelectedIndex indexes ZoomFactors
        ' directly in the SelectedIndexChanged handler.
        For j = 0 To ZoomFactors.Length - 1
            ZoomToolStrip_Zoom_CB.Items.Add((ZoomFactors(j) * 100.0).ToString & "%")
        Next j
        ' This selects an entry only if the stored factor formats to the same text, e.g. 0.5 gives
        ' "50%". Otherwise nothing is selected.
        ZoomToolStrip_Zoom_CB.SelectedItem = (My.Forms.PhotoRT.PM.IDCard.ZoomFactor * 100.0).ToString & "%"
        Zoom_TS.Items.Insert(0, ZoomToolStrip_Zoom_CB)
        Zoom_TS.Items.Insert(1, New ToolStripSeparator)

        ' The button for the current rotation is disabled. Any other angle disables none.
        Select Case My.Forms.PhotoRT.PM.IDCard.RotationAngle
            Case 0.0
                Rotate0_TSB.Enabled = False
            Case -90.0
                RotateM90_TSB.Enabled = False
            Case 90.0
                RotateP90_TSB.Enabled = False
            Case 180.0
                Rotate180_TSB.Enabled = False
        End Select
        ' Fixed indices: each Insert relies on the items already in front of it. An index beyond
        ' the count throws, and reordering these calls shifts every later position.
        Zoom_TS.Items.Insert(6, New ToolStripSeparator)

        ZoomToolStrip_Contrast_TB.Size = New Size(SX(80), SY(31))
        ZoomToolStrip_Contrast_TB.AutoSize = False
        ZoomToolStrip_Contrast_TB.ToolTipText = "Contrast"
        Zoom_TS.Items.Insert(7, ZoomToolStrip_Contrast_TB)
        Zoom_TS.Items.Insert(8, New ToolStripSeparator)

        Zoom_TS.Items.Insert(10, Header_Sep)
        Zoom_TS.Items.Insert(12, Solve_Sep)
        Zoom_TS.Items.Insert(14, UCAC_Sep)

        ZoomToolStrip_Reset()

        Zoom_TS.Items.Insert(17, Progress_Sep)

        ZoomToolStrip_Progress_TB.Size = New Size(SX(150), SY(31))
        Zoom_TS.Items.Insert(18, ZoomToolStrip_Progress_TB)
        ZoomToolStrip_Progress_TB.BackColor = Me.BackColor
    End Sub

    ' Set zoom/contras toolstrip values based on values in memory
    Private Sub ZoomToolStrip_Reset()
        On Error Resume Next
        ' On Error Resume Next lets an out-of-range contrast leave the control as it was. For
        ' example, a factor of 1.5 gives 150.
        ZoomToolStrip_Contrast_TB.Value = My.Forms.PhotoRT.PM.IDCard.ContrastFactor * 100.0
        Zoom_TS.BackColor = SystemColors.Control
    End Sub

    ' Set the Zoom strip colors and methods
    Public Sub ZoomToolStrip_SetGeometry()
        Zoom_TS.BackColor = SystemColors.Control
        Zoom_TS.Renderer = New CustomToolStripProfessionalRenderer()
        Zoom_Pnl.Width = SX(725)
        Zoom_TS.Width = SX(700)
    End Sub

    ' Report the progress of a long drag marker
    Public Sub ReportProgress(ProgrVal As String)
        Try        ' Tell the user what is going on
            ' Progress text is shown only in SingleFile photometry mode.
            If FitsFile.PhotometryMode <> FitsFile.ePhotometryMode.SingleFile Then Exit Sub
            ZoomToolStrip_Progress_TB.Text = ProgrVal
            ' Refresh repaints at once, so the text appears even while the UI thread stays busy.
            Zoom_TS.Refresh()
        Catch ex As Exception
        End Try
    End Sub

    ' Perform the zoom just selected from the combobox
    Private Sub ZoomToolStrip_Zoom_CB_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZoomToolStrip_Zoom_CB.SelectedIndexChanged
        Try
            ' Setting SelectedItem in ZoomToolStrip_Init raises this event. Until Initialized is
            ' set, no image rebuild happens.
            If Not Initialized Then Exit Sub
            ' SelectedIndex -1 throws here, and the empty Catch leaves the zoom unchanged.
            Dim ScaleFactor As Double = ZoomFactors(ZoomToolStrip_Zoom_CB.SelectedIndex)
            ' Only the image being shown gets the new scale. The other keeps its previous factor.
            If ShowingPngFile Then
                PngFile.ScaleFactor = ScaleFactor
            Else
                FitsFile.ScaleFactor = ScaleFactor
            End If
            My.Forms.PhotoRT.PM.IDCard.ZoomFactor = ScaleFactor
            WaitCursor(True)
            UpdateImage(True)
            CollectMemory()
            WaitCursor(False)
        Catch ex As Exception
        End Try
    End Sub

End Class
