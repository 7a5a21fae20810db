' Manages the ID card form's lifecycle and layout. On load it hooks a click handler into every
' control so that any click raises the form. On closing it closes its helper forms, releases
' bitmaps, pens and star lists, and unregisters itself from the main window. Layout follows
' FormStatus: UpdateForm first sets which panels are visible, then sets the geometry for that
' status. Once the form is sizable, ForceResize and ForceResizeEnd size the image panel and cap
' MaximumSize at the image plus the surrounding panels. Both do nothing useful until Initialize
' has set Initialized at its very end.
Imports System.ComponentModel
Imports System.Environment
Imports PhotoRT.DeviceIndependentBitmapDLL

Partial Public Class IDCardForm
    Inherits Form

    ''' <summary>
    ''' Sets the start position to the primary screen's width and height, a corner far from the
    ''' visible area, until Initialize places the form. Any exception ends the handler silently, so
    ''' the remaining steps are skipped.
    ''' </summary>
    Private Sub Form_Loading(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            StartPosition = FormStartPosition.Manual
            Dim MyPoint = New Point(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)
            Location = MyPoint
            CreationDateJD = JDNow()
            StarToolTip.ParentIDCardForm = Me
            RefStar_Edit_PB.Visible = True
            CheckStar_Edit_PB.Visible = True
            CompStar_Edit_PB.Visible = True
            MdiParent = PhotoRT
            HandleClickRecursive(Me)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Walks the whole control tree depth-first, so a click anywhere on the form reaches
    ''' Control_Click. The walk runs once at load, so controls added later are not hooked.
    ''' </summary>
    Protected Sub HandleClickRecursive(Container As Control)
        AddHandler Container.Click, AddressOf Control_Click
        For Each c As Control In Container.Controls
            AddHandler c.Click, AddressOf Control_Click
            HandleClickRecursive(c)
        Next
    End Sub

    Private Sub Control_Click(sender As Object, e As EventArgs)
        ' Text is read through late binding at run time, and Contains is case-sensitive. Clicks on
        ' the clone menu item leave the z-order unchanged.
        If sender.text.contains("Clone ID Card") Then
            ' when clicking "Clone ID Card" menu item, the form shall not be brought to front
            Exit Sub
        End If
        BringToFront()
    End Sub

    ''' <summary>
    ''' Teardown order matters here. Dependent windows are closed first, then settings are written,
    ''' then the main window's card list and menu are updated, and only then are resources disposed.
    ''' </summary>
    Private Sub Form_Close(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try

            If mAAVSOCompStarSelectorFormVisible Then mAAVSOCompStarSelectorForm.Close()
            If FitsHeaderFormVisible Then mFitsHeaderForm.Close()
            If ApertureToolFormVisible Then Me.ApertureToolForm.Close()
            If FOVFormVisible Then FOVForm.Close()
            If IDCardCloneFormVisible Then Me.IDCardCloneForm.Close()
            If mStarApertureSelectorFormVisible Then mStarApertureSelectorForm.Close()
            If mAIassistedStarApertureSelectorFormVisible Then mAIassistedStarApertureSelectorForm.Close()
            If mSolverResultsFormVisible Then mSolverResultsForm.Close()
            If IDCardStatsFormVisible Then Me.IDCardStatsForm.Close()
            If StarToolTip.ToolTipIsVisible Then StarToolTip.Hide()

            ' Counts down so the loop still works if closing an edit form removes it from
            ' ListOfEditIDCardForms.
            For i As Int16 = (ListOfEditIDCardForms.Count - 1) To 0 Step -1
                ListOfEditIDCardForms(i).Close()
            Next

            If (PhotoRT.mAdjustSubtractionParametersFormVisible = True) Then
                ' The subtraction parameters form is shared by the main window, so it is closed
                ' only when it belongs to this card.
                If PhotoRT.mAdjustSubtractionParametersForm.SubtractedFits Is Me Then
                    PhotoRT.mAdjustSubtractionParametersForm.Close()
                End If
            End If
            ' Persists the settings before this form's state is torn down.
            PhotoRT.PM.WriteMemoryToFile(False)
            WaitCursor(False)
            ' Tag identifies this card in the main window's list. It must be removed before
            ' UpdateMainMenuItemsVisibility so the menu reflects only the remaining cards.
            PhotoRT.RemoveIDCardFromListOfIDCardForms(Tag)
            PhotoRT.UpdateMainMenuItemsVisibility()
            ' DisposeMyself releases this form's own drawing objects and lists before the base
            ' form is disposed.
            DisposeMyself()

            MyBase.Dispose()

            ' force garbage collection to make sure that the fastbitmaps get disposed
            CollectMemory()

            mClosing = True
            ' Lets pending window messages run so the main window repaints after this form is
            ' gone.
            Application.DoEvents()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' With On Error Resume Next, each release is independent: a failing step, such as an image
    ''' that was never set, just moves on to the next line.
    ''' </summary>
    Private Sub DisposeMyself()
        On Error Resume Next

        FitsImage_VarStarsFont.Dispose()

        FitsImage_VarStarsFont.Dispose()

        FitsFile.Dispose()

        Image_PB.Image.Dispose()
        ' The PNG fast bitmap exists only when a PNG is shown; FITS images are released through
        ' FitsFile.
        If ShowingPngFile Then
            PngFile.mFastBitMap.Dispose()
        End If

        ApertureRingsPen.Dispose()
        ApertureRingsLockedPen.Dispose()

        FitsImage_VarStarsPen.Dispose()
        FitsImage_BestCompStarsPen.Dispose()

        ' Clearing the star lists drops their references along with the form.
        ListOfRefStars.Clear()
        ListOfCompStars.Clear()
        ListOfCheckStars.Clear()

        ListOfRefStarsIds.Clear()
        ListOfCompStarsIds.Clear()

        ListOfVSXTargetStars.Clear()
        ListOfRegularTargetStars.Clear()
        ListOfAAVSOTargetStars.Clear()

        ' Drops the reference that Form_Loading linked back to this form.
        StarToolTip = Nothing

    End Sub

    Private Sub Form_Activate(sender As Object, e As EventArgs) Handles Me.Activated
        PhotoRT.ExtendedBringToFront(Me)
    End Sub

    Public Overridable Sub Form_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ForceResize()
    End Sub

    ''' <summary>
    ''' Recomputes the image panel size and the form's MaximumSize after a size change. Forms with a
    ''' fixed border, as set by UpdateGeometry_Init, only get their title re-truncated.
    ''' </summary>
    Public Overridable Sub ForceResize()
        Dim mMinimumSize As Integer
        Dim mMinimumHeight As Integer
        Dim mHeightBelowImage As Integer
        Dim mTotalFormHeight As Integer
        Dim mTotalFormWidth As Integer
        Dim RightMarginOfImage_Pnl As Integer

        Try

            ' Initialize sets Initialized only at its end, so resize events raised while controls
            ' are still being built are ignored.
            If Not Initialized Then
                Exit Sub
            End If

            If FormBorderStyle = FormBorderStyle.Sizable Then

                ' if user changed form size then adapt other objects in form

                mMinimumSize = SX(3)

                ' adapt size of Image_Pnl that holds Image_PB

                RightMarginOfImage_Pnl = StarIdentification_GB.Left + StarIdentification_GB.Width + WidthBetweenPanels
                ' Example with m = SX(3) and a scroll bar width of 17: for an 800-pixel image the
                ' panel wants 817+m. If the client width is 900 and the right margin is 300, only
                ' 600 fits, so the width becomes 600+m.
                Image_Pnl.Width = Image_PB.Width + SystemInformation.VerticalScrollBarWidth + mMinimumSize
                If Image_Pnl.Width > (ClientSize.Width - RightMarginOfImage_Pnl) Then
                    Image_Pnl.Width = ClientSize.Width - RightMarginOfImage_Pnl + mMinimumSize
                End If

                ' this forces the calculation of the form's Width
                Dim DiffOfWidths As Integer
                ' The non-client width plus a scroll bar width, added to the content width when
                ' MaximumSize is computed below.
                DiffOfWidths = Width - ClientSize.Width + SystemInformation.VerticalScrollBarWidth

                mMinimumHeight = SY(3)

                Dim HeightBelowImageOriginal As Integer
                ' A PNG shows only the zoom panel under the image; a FITS image also shows the
                ' legend and overlay panels.
                If ShowingPngFile Then
                    HeightBelowImageOriginal = Zoom_Pnl.Height
                Else
                    HeightBelowImageOriginal = Legend_Pnl.Height + Overlay_Pnl.Height + Zoom_Pnl.Height
                End If

                Image_Pnl.Height = Image_PB.Height + SystemInformation.HorizontalScrollBarHeight + mMinimumHeight

                mHeightBelowImage = Image_Pnl.Height + HeightBelowImageOriginal + mMinimumHeight
                ' Shrinks the image panel so the panels under it still fit inside the client area;
                ' its scroll bars then reach the rest of the image.
                If mHeightBelowImage > ClientSize.Height Then
                    Image_Pnl.Height = ClientSize.Height - HeightBelowImageOriginal
                End If

                ' the panels below the image on the right hand side

                If ShowingPngFile Then
                    ' Stacks the lower panels directly under the image panel, hiding those a PNG
                    ' does not use.
                    Legend_Pnl.Visible = False
                    Overlay_Pnl.Visible = False
                    Zoom_Pnl.Top = Image_Pnl.Height
                    Header_Sep.Visible = False
                    Header_TSB.Visible = False
                Else
                    Legend_Pnl.Visible = True
                    Legend_Pnl.Top = Image_Pnl.Height
                    Header_Sep.Visible = True
                    Header_TSB.Visible = True
                    Overlay_Pnl.Top = Legend_Pnl.Top + Legend_Pnl.Height
                    Zoom_Pnl.Top = Overlay_Pnl.Top + Overlay_Pnl.Height
                    Overlay_Pnl.Visible = True
                End If

                ' this forces the calculation of the form's Height
                Dim DiffOfHeights As Integer
                DiffOfHeights = Height - ClientSize.Height + SystemInformation.HorizontalScrollBarHeight

                ' The form may never grow beyond what shows the whole image plus its side and
                ' bottom panels. Max keeps this cap from falling below MinimumSize.
                mTotalFormWidth = Max(Image_PB.Width + RightMarginOfImage_Pnl + DiffOfWidths + mMinimumSize, MinimumSize.Width)
                mTotalFormHeight = Max(Image_PB.Height + HeightBelowImageOriginal + DiffOfHeights + mMinimumHeight, MinimumSize.Height)

                MaximumSize = New Size(mTotalFormWidth, mTotalFormHeight)

                ' reposition scroll bars if needed

                If ShowingPngFile Then
                    ' PNG views start at the top-left corner; FITS views are centred on the image.
                    PutScrollBarsAtTopLeft()
                Else
                    PutImageAtCenterOfScrollBars()
                End If

            End If

            ' Truncation depends on the current Width, so the stored title is truncated again
            ' after every resize.
            Text = GetTruncatedFormTitle(FormTitle, FormTitleEllipsisLocation)
            ' Undoes the SuspendLayout in Form_ResizeBegin.
            ResumeLayout()

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Linear scan over the FITS file's VSX list. It returns Nothing when the list is empty, and
    ''' keeps the first star when two separations tie. The large starting MinSep lets any real
    ''' separation win.
    ''' </summary>
    Private Function FindNearestVSXStar(RAd As Double, DEd As Double) As FitsFile.VSXStar
        Dim MinSep As Double
        Dim Sep As Double
        Dim NearestStar As FitsFile.VSXStar = Nothing

        MinSep = 9.99E+101
        For Each VSXStar As FitsFile.VSXStar In FitsFile.ListOfVSXStars
            Sep = AngularSeparation(VSXStar.RA, VSXStar.Dec, RAd, DEd)
            If Sep < MinSep Then
                NearestStar = VSXStar
                MinSep = Sep
            End If
        Next

        Return NearestStar
    End Function

    Private Sub Form_ResizeBegin(sender As Object, e As EventArgs) Handles Me.ResizeBegin
        Try
            ' SuspendLayout is needed for a smoother resize
            SuspendLayout()
            ' The tooltip belongs to a position on the image, so it is hidden while the layout
            ' changes.
            StarToolTip.Hide()
        Catch ex As Exception
        End Try
    End Sub

    Public Sub Form_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        ForceResizeEnd()
    End Sub

    ' this might be called directly without the Form_ResizeEnd event being fired
    Public Overridable Sub ForceResizeEnd()
        ' Unlike ForceResize, this checks slack first: the client area must already hold the image
        ' plus its side and bottom panels before MaximumSize is changed.
        Dim mMaximumSize As Integer
        Dim mMaximumHeight As Integer
        Dim mNeededSpaceUnderImage As Integer
        Dim mNeededSpaceRightOfImage As Integer
        Dim mDiffImagePnlPBWidth As Integer
        Dim mDiffImagePnlPBHeight As Integer
        Dim mTotalFormHeight As Integer
        Dim mTotalFormWidth As Integer

        Try

            ' SuspendLayout was needed for a smoother resize (see ResizeBegin)
            ' the next ResumeLayout() Call undoes the SuspendLayout() that happens automatically
            ' while resizing a window. Thus does not have to be done explicitly

            ' AFAIK ForceResizeEnd is only called after form size changes. Thus check
            ' whether we are bigger than the MinimumSize

            mNeededSpaceRightOfImage = StarIdentification_GB.Left + StarIdentification_GB.Width + WidthBetweenPanels

            If ShowingPngFile Then
                mNeededSpaceUnderImage = Zoom_Pnl.Height
            Else
                mNeededSpaceUnderImage = Legend_Pnl.Height + Overlay_Pnl.Height + Zoom_Pnl.Height
            End If

            ' Slack between the client area and the image plus its surrounding panels. Example:
            ' client width 1000, side space 300 and image width 800 give -100, so MaximumSize
            ' stays as it was.
            mDiffImagePnlPBWidth = ClientSize.Width - mNeededSpaceRightOfImage - Image_PB.Width
            mDiffImagePnlPBHeight = ClientSize.Height - Image_PB.Height - mNeededSpaceUnderImage

            If mDiffImagePnlPBWidth < 0 OrElse mDiffImagePnlPBHeight < 0 Then
                ' The Form is too small.
            Else
                ' The margins allowed beyond the image here are larger than ForceResize's SX(3)
                ' and SY(3).
                mMaximumSize = SX(15)

                mMaximumHeight = SY(40)

                mTotalFormWidth = Max(Image_PB.Width + mNeededSpaceRightOfImage + mMaximumSize, MinimumSize.Width)

                mTotalFormHeight = Max(Image_PB.Height + mNeededSpaceUnderImage + mMaximumHeight, MinimumSize.Height)

                MaximumSize = New Size(mTotalFormWidth, mTotalFormHeight)
            End If

            ' Releases the layout suspended during the user's resize.
            ResumeLayout()
        Catch ex As Exception
        End Try

    End Sub

    Private Sub Form_MouseClick(sender As Object, e As MouseEventArgs) Handles Me.MouseClick
        ' Routes through the main window so it, not just WinForms, decides how the card is raised.
        PhotoRT.ExtendedBringToFront(Me)
    End Sub

    Private Sub Form_LocationChanged(sender As Object, e As EventArgs) Handles Me.ResizeBegin
        ' Raises the card through the main window's helper when a resize begins, alongside
        ' Form_ResizeBegin.
        PhotoRT.ExtendedBringToFront(Me)
    End Sub

    ''' <summary>
    ''' Builds the form for a new or edited card. It sets mode-dependent captions and disabled
    ''' fields, shows and places the form, applies the layout for the current FormStatus, and
    ''' restores overlay choices, chart FOV and star name from stored settings.
    ''' </summary>
    Public Overridable Sub Initialize(Optional HideSolverAndCatalogButtons As Boolean = False,
                                      Optional mOpenInEditMode As Boolean = False)
        ' HideSolverAndCatalogButtons is used for later versions, when FitsFile object is cloned from existing one
        Try

            SuspendLayout()

            ' In edit mode the lookup button doubles as the Edit action, and the chart FOV cannot
            ' be changed.
            If mOpenInEditMode Then
                Text = GetTruncatedFormTitle("Edit Variable ID Card", "Start")
                AAVSOLookUp_Btn.Text = "Edit"
                OpenInEditMode = True
                AAVSOChartFOV_TB.Enabled = False
            Else
                Text = GetTruncatedFormTitle("New Variable ID Card", "Start")
            End If

            Zoom_Pnl.Visible = False

            ' Main_Pnl contains the panels with StarIdentification_GB, Image_Pbn, Legend etc.
            Main_Pnl.Top = 0
            MaximizeBox = False

            AAVSOdesignation_TB.Enabled = False

            MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
            Show()
            ' General MDI placement runs first; the cascading position then overrides Top and
            ' Left.
            ParentChildWindowPlacement(PhotoRT, Me, eWindowPlacementMethod.cTopLeftPlacement)
            PositionFormRelativeToPreviousForm()

            If OpenInEditMode Then
                PhotoRT.WriteStatus(Me, "Enter the Name of the variable star and press the Edit button.", False, 1)
                RA_TB.Enabled = False
                DEC_TB.Enabled = False
                AAVSOChartId_TB.Enabled = False
            Else
                PhotoRT.WriteStatus(Me, "Enter the Name of the variable star and press AAVSO Lookup button. Alternatively, enter Name, RA, DEC and optionally AAVSO chart ID.", False, 1)
            End If

            ' Lays out panels and size for the current FormStatus before the stored values are
            ' filled in.
            UpdateForm()

            OverlayToolStrip_ShowVarStars_CB.Checked = PhotoRT.PM.IDCard.ShowVarStars
            OverlayToolStrip_BestCompStars_CB.Checked = PhotoRT.PM.IDCard.ShowBestCompStars
            OverlayToolStrip_AAVSOCompStars_CB.Checked = PhotoRT.PM.IDCard.ShowAAVSOCompStars

            AAVSOChartFOV_TB.Text = PhotoRT.PM.IDCard.AAVSOChartFOV
            StarName_TB.Text = PhotoRT.PM.IDCard.StarName
            ' Focus goes to the star name, the first field the user fills in.
            StarName_TB.Select()
            ' Setting this last keeps ForceResize idle during all the layout work above.
            Initialized = True
            ResumeLayout()

        Catch ex As Exception

        End Try

    End Sub

    Sub PositionFormRelativeToPreviousForm()

        ' to have each new StarIndentificationForm in a different position depending
        ' from the other StarIndentificationForms. This is needed because otherwise, if
        ' a StarIdentificationForm is created after an existing one has moved to the bottom,
        ' the new form gets finally placed below the lower limit.

        If PhotoRT.ListOfIDCardForms.Count = 0 Then
            ' With no registered cards, the cascade restarts at the top-left corner of the main
            ' window.
            Top = 0
            Left = 0
            PhotoRT.IDCardFormPreviousTop = 0
            PhotoRT.IDCardFormPreviousLeft = 0
        End If

        Top = PhotoRT.IDCardFormPreviousTop
        Left = PhotoRT.IDCardFormPreviousLeft
        ' Each new card starts lower by the form's non-client height, minus the border height and
        ' SY(4), so earlier title bars stay visible.
        PhotoRT.IDCardFormPreviousTop += (Height - ClientSize.Height) - SystemInformation.BorderSize.Height - SY(4)

        ' When the next top would come within SY(100) of the main window's bottom, the cascade
        ' wraps to the top and moves right by SX(50).
        If PhotoRT.IDCardFormPreviousTop > PhotoRT.Height - SY(100) Then
            PhotoRT.IDCardFormPreviousTop = 0
            PhotoRT.IDCardFormPreviousLeft += SX(50)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the displayed bitmap from the PNG or FITS source. The old image is disposed before
    ''' the new one is assigned. With UpdateFormSizeToo, both resize passes run so the limits match
    ''' the new image size.
    ''' </summary>
    Public Overridable Sub UpdateImage(Optional UpdateFormSizeToo As Boolean = False)
        Try

            WaitCursor(True)

            If ShowingPngFile Then
                PngFile.CreateFastBitmapImage()
                Try
                    ' Image may be Nothing on the first call, so the dispose is guarded.
                    Image_PB.Image.Dispose()
                Catch ex As Exception
                End Try
                Image_PB.AutoSize = True
                Image_PB.Anchor = AnchorStyles.Top Or AnchorStyles.Left
                Try
                    ' Only a non-negative offset is reset, so a scrolled position, which shows up
                    ' as a negative Left or Top, is kept.
                    If Not (Image_PB.Left < 0) Then Image_PB.Left = 0
                Catch ex As Exception
                End Try
                Try
                    If Not (Image_PB.Top < 0) Then Image_PB.Top = 0
                Catch ex As Exception
                End Try
                Image_PB.Image = PngFile.mFastBitMap.BaseBitmap
            Else

                ' Clears the scaled flag so the bitmap refresh below starts from the current
                ' scaling state.
                FitsFile.Scaled = False

                ' proceed with creating a new fastbitmap for the image

                FitsFile.RefreshFastBitmapContents()

                Image_PB.Image.Dispose() ' this is important otherwise a Pink Bitmap will be displayed when the window width and heights change

                Image_PB.Image = FitsFile.fBitMap

                ' A rotated image swaps its dimensions. For example, scaled 1200 by 800 and
                ' rotated gives an 800 by 1200 picture box.
                If FitsFile.Rotated Then Image_PB.Size = New Drawing.Size(FitsFile.ScaledHeight, FitsFile.ScaledWidth) Else Image_PB.Size = New Drawing.Size(FitsFile.ScaledWidth, FitsFile.ScaledHeight)
                Image_Pnl.Size = New Drawing.Size(Image_PB.Width, Image_PB.Height)

            End If

            If UpdateFormSizeToo Then
                ' ForceResize sets the panel sizes; ForceResizeEnd then re-checks MaximumSize
                ' against the resulting client area.
                ForceResize()
                ForceResizeEnd()
            End If

            If ShowingPngFile Then
                PutScrollBarsAtTopLeft()
            Else
                PutImageAtCenterOfScrollBars()
            End If

            ' Processes pending messages so the new image is laid out before the overlay strip is
            ' rebuilt.
            Application.DoEvents()

            OverlayToolStrip_Init()

            CollectMemory()

            WaitCursor(False)

        Catch ex As Exception
            ' The wait cursor is restored on failure too.
            WaitCursor(False)
        End Try

    End Sub

    ''' <summary>
    ''' Stores the full title and ellipsis mode so that ForceResize can truncate the title again for
    ''' each new width.
    ''' </summary>
    Public Function GetTruncatedFormTitle(mTitle As String, Optional EllipsisLocation As String = "Start") As String
        ' this ensures that long titles don't push the minimize-maximize-close buttons off the boundary
        ' and therefore closing the window can not be done in full-screen mode, for example
        ' EllipsisLocation can be "Start" or "Center". If not defined, "End" is assumed
        ' Note ... has extra width
        Dim TruncatedTitle As String

        FormTitle = mTitle
        FormTitleEllipsisLocation = EllipsisLocation

        TruncatedTitle = TruncatedFormTitle(mTitle, Width, EllipsisLocation)

        Return TruncatedTitle
    End Function

    Private Sub IDCardForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.Control Then
            ' Ctrl with plus or minus, on either the number pad or the main keyboard, steps the
            ' zoom combo box.
            If e.KeyCode = Keys.Add Or e.KeyCode = Keys.Oemplus Then
                IncreaseScaling()
                e.Handled = True
            End If
            If e.KeyCode = Keys.Subtract Or e.KeyCode = Keys.OemMinus Then
                DecreaseScaling()
                e.Handled = True
            End If
        End If

    End Sub

    Private Sub IncreaseScaling()
        Try
            ' Past the last entry, setting SelectedIndex throws and the exception is swallowed, so
            ' zoom simply stays at its largest step.
            ZoomToolStrip_Zoom_CB.SelectedIndex += 1
        Catch ex As Exception
        End Try
    End Sub

    Private Sub DecreaseScaling()
        Try
            ' Clamped at 0, so the smallest zoom is kept; an unselected box, index -1, also ends
            ' up at 0.
            ZoomToolStrip_Zoom_CB.SelectedIndex = Math.Max(0, ZoomToolStrip_Zoom_CB.SelectedIndex - 1)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Visibility must be set before geometry, because the geometry routines position panels
    ''' relative to each other.
    ''' </summary>
    Public Overridable Sub UpdateForm()
        ' update normal visibility and size attributes of form and panels. Enabling of individual objects is done elsewhere

        UpdatePanelVisibilities()
        UpdateFormGeometry()

    End Sub

    ''' <summary>
    ''' Each status only sets the flags it lists, so all other visibility and read-only states carry
    ''' over from earlier statuses. Statuses not listed change nothing.
    ''' </summary>
    Public Overridable Sub UpdatePanelVisibilities()

        ' update visibility of panels
        Select Case FormStatus
            ' A failed identification returns to the initial layout so the user can enter the star
            ' again.
            Case eFormStatus.Init, eFormStatus.StarIdentificationFailed
                StarIdentification_GB.Enabled = True
                SelectReferenceImage_GB.Visible = False
                Identify_GB.Visible = False
                Comment_GB.Visible = False
                Status_Pnl.Visible = True
                Buttons_Pnl.Visible = False
                Image_Pnl.Visible = False
                Legend_Pnl.Visible = False
                Overlay_Pnl.Visible = False
                Zoom_Pnl.Visible = False
                LoadAAVSOChart_Btn.Enabled = False
                MaximizeBox = False
                Solve_TSB.Visible = False
                Catalog_TSB.Visible = False
                Solve_Sep.Visible = False
                UCAC_Sep.Visible = False
                IdentifyIcons_Pnl.Visible = False
            Case eFormStatus.StarIdentificationCompleted
                SelectReferenceImage_GB.Visible = True
                StarIdentification_GB.Enabled = True
                SelectReferenceImage_GB.Enabled = True
                AAVSOLookUp_Btn.Enabled = True
                ' In edit mode the fields stay editable after the lookup.
                If Not OpenInEditMode Then
                    ' once AAVSOLookUp has been done and this is not OpenInEditMode, disable fields so that they can not be altered accidentaly by user
                    ' if user needs to change fields, he can do so by pressing MainMenu_IdCard_RemoveIDCard_But_KeepData
                    RA_TB.ReadOnly = True
                    DEC_TB.ReadOnly = True
                    AAVSOChartId_TB.ReadOnly = True
                    StarName_TB.ReadOnly = True
                End If
                LoadAAVSOChart_Btn.Enabled = True
            ' Panels that depend on image content are hidden while a chart or image is loading.
            Case eFormStatus.AAVSOChartLoadStarted, eFormStatus.FitsImageLoadStarted
                Zoom_Pnl.Visible = False
                Legend_Pnl.Visible = False
                Overlay_Pnl.Visible = False
                Buttons_Pnl.Visible = False
            ' A chart has no legend or overlay, so those panels stay hidden while the zoom strip
            ' is enabled.
            Case eFormStatus.AAVSOChartLoadCompleted
                Identify_GB.Visible = True
                Comment_GB.Visible = True
                Legend_Pnl.Visible = False
                Overlay_Pnl.Visible = False
                Image_Pnl.Visible = True
                Zoom_Pnl.Visible = True
                Zoom_TS.Enabled = True
                SelectReferenceImage_GB.Enabled = False
                Buttons_Pnl.Visible = False
                RA_TB.ReadOnly = True
                DEC_TB.ReadOnly = True
                AAVSOChartId_TB.ReadOnly = True
                StarName_TB.ReadOnly = True
                AAVSOdesignation_TB.ReadOnly = True
                AAVSOChartFOV_TB.ReadOnly = True

            Case eFormStatus.FitsImageLoadCompleted
                Identify_GB.Visible = True
                Comment_GB.Visible = True
                Image_Pnl.Visible = True
                RA_TB.ReadOnly = True
                DEC_TB.ReadOnly = True
                AAVSOChartId_TB.ReadOnly = True
                StarName_TB.ReadOnly = True
                Zoom_Pnl.Visible = True
                Zoom_TS.Enabled = True
                IdentifyIcons_Pnl.Visible = True
                AAVSODesignation_TB.ReadOnly = True
                AAVSOChartFOV_TB.ReadOnly = True
                Buttons_Pnl.Visible = False
                Legend_Pnl.Visible = True
                Overlay_Pnl.Visible = True
                SelectReferenceImage_GB.Enabled = False
            ' Only the action buttons are added; everything else keeps its state from the
            ' image-loaded status.
            Case eFormStatus.ComparisonStarsSelected
                Buttons_Pnl.Visible = True
        End Select

    End Sub

    ''' <summary>
    ''' The Started statuses share the geometry of their Completed ones. Statuses without a case,
    ''' such as StarIdentificationFailed, keep the current geometry.
    ''' </summary>
    Public Overridable Sub UpdateFormGeometry()

        ' update properties of form and panels
        Select Case FormStatus
            Case eFormStatus.Init
                UpdateGeometry_Init
            Case eFormStatus.StarIdentificationCompleted
                UpdateGeometry_StarIdentificationCompleted
            Case eFormStatus.AAVSOChartLoadStarted, eFormStatus.AAVSOChartLoadCompleted
                UpdateGeometry_AAVSOChartLoadCompleted()
            Case eFormStatus.FitsImageLoadStarted, eFormStatus.FitsImageLoadCompleted
                UpdateGeometry_FitsImageLoadCompleted()
            Case eFormStatus.ComparisonStarsSelected
                UpdateGeometry_ComparisonStarsSelected()
        End Select

    End Sub

    ''' <summary>
    ''' The initial layout is a fixed dialog holding only the identification group with the status
    ''' panel under it. The form size is the sum of those two plus ExtraHeight and ExtraWidth.
    ''' </summary>
    Private Sub UpdateGeometry_Init()

        MinimizeBox = False
        MaximizeBox = False

        ' Position panels and set form's width and height

        SolverResults_GB.Visible = False

        Status_Pnl.Left = StarIdentification_GB.Left
        Status_Pnl.Top = StarIdentification_GB.Top + StarIdentification_GB.Height + HeightBetweenPanels

        Status_Pnl.Width = StarIdentification_GB.Width
        ' The status text box is SX(5) narrower than its panel so it stays inside the panel.
        Status_TB.Width = Status_Pnl.Width - SX(5)

        Height = StarIdentification_GB.Top + StarIdentification_GB.Height + HeightBetweenPanels + Status_Pnl.Height
        Width = StarIdentification_GB.Left + StarIdentification_GB.Width
        FormBorderStyle = FormBorderStyle.FixedDialog
        Height += ExtraHeight
        Width += ExtraWidth

        ' The toolbars are built here, while their panels are still hidden.
        ZoomToolStrip_Init()
        OverlayToolStrip_Init()
        LegendToolStrip_Init()

        ZoomToolStrip_SetGeometry()
        LegendToolStrip_SetGeometry()
        OverlayToolStrip_SetGeometry()

    End Sub

    ''' <summary>
    ''' Stacks the reference image group under the identification group and the status panel under
    ''' that, and sizes the form to the stack. The border style set for Init is left unchanged.
    ''' </summary>
    Private Sub UpdateGeometry_StarIdentificationCompleted()

        SelectReferenceImage_GB.Top = StarIdentification_GB.Top + StarIdentification_GB.Height + HeightBetweenPanels
        Status_Pnl.Top = SelectReferenceImage_GB.Top + SelectReferenceImage_GB.Height + HeightBetweenPanels
        Height = StarIdentification_GB.Top + StarIdentification_GB.Height + HeightBetweenPanels
        Height += SelectReferenceImage_GB.Height + HeightBetweenPanels +
                  Status_Pnl.Height
        Width = StarIdentification_GB.Left + StarIdentification_GB.Width
        MinimizeBox = False
        MaximizeBox = False

        Height += ExtraHeight
        Width += ExtraWidth

    End Sub

End Class
