Imports PhotoRT.APR

Public Class FitsViewer
    Inherits IDCardForm

    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

        Catch ex As Exception
            Base.PhoransothrowError(ex, False)
        End Try
    End Sub


    Public Overrides Sub Form_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ForceResize()
    End Sub
    Public Overrides Sub ForceResize()    'Another version of form resize, used here because the form's resize function does not retain the parent.show on the screen

        Try
            ' Initialize sets Initialized only as its last step. Resize events raised while the
            ' form is being built and shown do nothing.
            If Not Initialized Then Return

            Const Pad As Integer = 3
            Dim PadX As Integer = SX(Pad)
            Image_Pnl.Width = Image_PB.Width + Windows.Forms.SystemInformation.VerticalScrollBarWidth + PadX      'this keeps scrollbars in view
            If Image_Pnl.Width > ClientSize.Width Then Image_Pnl.Width = ClientSize.Width
            ' If Width is 600, ClientSize.Width is 584 and the scrollbar is 17 wide, the shift is
            ' 33. With a 500 wide image and PadX at 3, the form may grow to 536 unless
            ' MinimumSize.Width is larger.
            Dim FormToPanelWidthShift As Integer = Width - ClientSize.Width + Windows.Forms.SystemInformation.VerticalScrollBarWidth
            Dim PadY As Integer = SY(Pad)

            Dim Y_BottomPnls As Integer = Legend_Pnl.Height + Zoom_Pnl.Height
            If CatalogsLoaded Then Y_BottomPnls = Y_BottomPnls + Overlay_Pnl.Height

            Image_Pnl.Height = Image_PB.Height + Windows.Forms.SystemInformation.HorizontalScrollBarHeight + PadY
            ' This caps the image panel so that the legend, overlay and zoom panels still fit
            ' under it in the client area.
            If Image_Pnl.Height + Y_BottomPnls + PadY > ClientSize.Height Then Image_Pnl.Height = ClientSize.Height - Y_BottomPnls
            ' The panels stack down from the image panel: legend, then overlay when catalogs are
            ' loaded, then zoom. Image_Pnl.Height must be set before these tops.
            Legend_Pnl.Top = Image_Pnl.Height
            If CatalogsLoaded Then                              'it is the invisible panel that determines active geometry
                Overlay_Pnl.Top = Legend_Pnl.Top + Legend_Pnl.Height
                Zoom_Pnl.Top = Overlay_Pnl.Top + Overlay_Pnl.Height
                Overlay_Pnl.Visible = True
            Else
                Zoom_Pnl.Top = Legend_Pnl.Top + Legend_Pnl.Height
            End If

            Dim FormToPanelHeightShift As Integer = Height - ClientSize.Height + Windows.Forms.SystemInformation.HorizontalScrollBarHeight
            Dim X As Integer = Max(Image_PB.Width + FormToPanelWidthShift + PadX, MinimumSize.Width)
            Dim Y As Integer = Max(Image_PB.Height + Y_BottomPnls + FormToPanelHeightShift + PadY, MinimumSize.Height)
            ' MaximumSize keeps the form from growing past the image plus its panels and chrome.
            ' MinimumSize wins when it is larger.
            MaximumSize = New Size(X, Y)

            PutImageAtCenterOfScrollBars()

            Me.Text = GetTruncatedFormTitle(FormTitle, FormTitleEllipsisLocation)

        Catch
        End Try
    End Sub

    Public Sub mForm_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        ForceResizeEnd()
    End Sub
    Public Overrides Sub ForceResizeEnd()
        Try
            If Not Initialized Then Return

            Dim LowerPanelsHeight As Integer = Legend_Pnl.Height + Zoom_Pnl.Height
            If CatalogsLoaded Then LowerPanelsHeight = LowerPanelsHeight + Overlay_Pnl.Height
            Dim MaxWidthDelta As Integer = Me.ClientSize.Width - Image_PB.Width
            Dim MaxHeightDelta As Integer = Me.ClientSize.Height - Image_PB.Height - LowerPanelsHeight
            ' When the image and lower panels no longer fit in the client area, MaximumSize is
            ' left as it was.
            If MaxWidthDelta < 0 OrElse MaxHeightDelta < 0 Then Exit Sub    'someting wrong
            Dim padX As Integer = SX(6)
            Dim padY As Integer = SY(30)    'this fixed a wayward window size
            ' With a client 700 wide and a 500 wide image, MaxWidthDelta is 200, and SX(200) plus
            ' padX is added to the image width.
            Dim U As Integer = Max(Image_PB.Width + SX(MaxWidthDelta) + padX, MinimumSize.Width)
            Dim V As Integer = Max(Image_PB.Height + LowerPanelsHeight + SY(MaxHeightDelta) + padY, MinimumSize.Height)
            Me.MaximumSize = New Size(U, V)
        Catch
        End Try
    End Sub


    Public Overrides Sub UpdateImage(Optional UpdateFormSizeToo As Boolean = False)

        Try
            Base.WaitCursor(True)

            Me.FitsFile.Scaled = False      'sets FitsFile.ScaledWidth and ScaledHeight, but no longer used
            Me.FitsFile.RefreshFastBitmapContents()     'To fBitmap, which is what we will now display on the PictureBox (also sets FitsFile.ScaledWidth and ScaledHeight)

            'update the correct picture
            Try
                ' On the first call Image_PB.Image is Nothing, and the empty Catch absorbs that.
                Image_PB.Image.Dispose()      'this is important to avoid a huge memory leak (which is too bad because it helps with flicker
            Catch
            End Try
            Image_PB.Image = Me.FitsFile.fBitMap()

            If Me.FitsFile.Rotated Then     'Note: FitsFile.ScaledWidth and ScaledHeight are pre-set by _RefreshFastBitmapContents, but not yet necessarily to the demanded size, only the internally calculated size for FitsFile.fBitMap before rotation
                ' A quarter turn swaps the sides, so an 800 x 600 scaled image needs a 600 x 800
                ' box. PutImageAtCenterOfScrollBars must use the same swap.
                Image_PB.Size = New Size(Me.FitsFile.ScaledHeight, Me.FitsFile.ScaledWidth)
            Else        'no rotation (or 180 degree rotation)
                'sets only after fitsfile.scaled is set to true when new scale calculated. this is important else no rotation will work
                'wrongly set to .Width and .Height as it leaves garbage at the bottom of the screen and image flickers
                Image_PB.Size = New Size(Me.FitsFile.ScaledWidth, Me.FitsFile.ScaledHeight)     'Note: FitsFile.ScaledWidth and ScaledHeight are pre-set by _RefreshFastBitmapContents
            End If
            Image_Pnl.Size = New Size(Image_PB.Width, Image_PB.Height)

            If UpdateFormSizeToo Then
                ForceResize()   'needed for smaller displays among other things
                ForceResizeEnd()
            End If
            PutImageAtCenterOfScrollBars()
            ' The cursor is reset on both the normal and the exception path. Any early Return
            ' added here must reset it too.
            Base.WaitCursor(False)


        Catch ex As Exception
            Base.WaitCursor(False)
        End Try

    End Sub

    Public Overrides Sub PutImageAtCenterOfScrollBars()
        Try
            If Me.FitsFile.Rotated() Then
                Image_Pnl.AutoScrollMinSize = New Size(Me.FitsFile.ScaledHeight, Me.FitsFile.ScaledWidth)
                Image_PB.Size = Image_PB.Size
            Else
                Image_Pnl.AutoScrollMinSize = New Size(Me.FitsFile.ScaledWidth, Me.FitsFile.ScaledHeight)
            End If
            'Put the image at the center of the scroll bars.
            Dim x As Integer = CInt(Image_Pnl.AutoScrollMinSize.Width / 2 - (Image_Pnl.ClientRectangle.Width / 2))
            Dim y As Integer = CInt(Image_Pnl.AutoScrollMinSize.Height / 2 - (Image_Pnl.ClientSize.Height / 2))
            ' With an AutoScrollMinSize 1200 wide and a client 600 wide, x is 300, which puts the
            ' middle of the image in view. AutoScrollPosition is set with positive offsets.
            Image_Pnl.AutoScrollPosition = New Point(x, y)
        Catch
        End Try
    End Sub

    Public Overrides Sub Initialize(Optional HideSolverAndCatalogButtons As Boolean = False, Optional OpenInEditMode As Boolean = False)
        Try
            'Create a unique tag for this child window so that the FitsViewtrs knows if it is already on the screen or not
            Tag = Base.RandomString()

            ' FormStatus must be set before UpdateForm, because UpdatePanelVisibilities and
            ' UpdateFormGeometry change nothing in any other status.
            FormStatus = eFormStatus.FitsViewerMode

            OverlayToolStrip_ShowVarStars_CB.Checked = My.Forms.PhotoRT.PM.IDCard.ShowVarStars
            OverlayToolStrip_BestCompStars_CB.Checked = My.Forms.PhotoRT.PM.IDCard.ShowBestCompStars
            OverlayToolStrip_AAVSOCompStars_CB.Checked = My.Forms.PhotoRT.PM.IDCard.ShowAAVSOCompStars

            UpdateForm()

            MaximizeBox = False

            Me.MdiParent = My.Forms.PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
            Me.Show()

            Solve_TSB.Visible = Not HideSolverAndCatalogButtons 'A lie in this case, needed to prevent problems
            Catalog_TSB.Visible = Solve_TSB.Visible
            Header_TSB.Visible = Solve_TSB.Visible

            Base.ParentChildWindowPlacement(My.Forms.PhotoRT, Me, Base.eWindowPlacementMethod.cTopLeftPlacement)
            PositionFormRelativeToPreviousForm()


            ' Set last, so a failure during setup leaves the resize handlers inactive.
            Initialized = True
        Catch ex As Exception
        End Try

    End Sub


#Region "Update Form Functions"
    Public Overrides Sub UpdateForm()
        'Orverride needed for each major form to update its specific panels and panel visibilities.
        'Done blindly before calling Update form and widows placement, otherwise they'll try to calculate thier size geometry on incorrrect visibility and functionality is screwed
        UpdatePanelVisibilities()
        UpdateFormGeometry()
    End Sub
    Public Overrides Sub UpdatePanelVisibilities()

        'set all toolstrip subpanel visibilities to false, and turn on the visibility of the ones only needed
        'Make only desired toolpanel strip visible (toolstripitem visibilty must be set in the menu editor because toolstrip.clear seems to crash the system
        Select Case FormStatus
            Case eFormStatus.FitsViewerMode
                StarIdentification_GB.Visible = False
                SelectReferenceImage_GB.Visible = False
                Identify_GB.Visible = False
                SolverResults_GB.Visible = False
                Comment_GB.Visible = False

                Status_Pnl.Visible = False
                Buttons_Pnl.Visible = False

                Image_Pnl.Visible = True
                LoadAAVSOChart_Btn.Enabled = False
                Catalog_TSB.Enabled = False

                Legend_Pnl.Visible = True
                Zoom_Pnl.Visible = True
                Overlay_Pnl.Visible = CatalogsLoaded

        End Select

    End Sub
    Public Overrides Sub UpdateFormGeometry()
        'Orverride needed for each major form to update the toolstrip layout and form geometry.
        Select Case FormStatus
            Case eFormStatus.FitsViewerMode
                UpdateGeometry_FitsViewerMode()
        End Select
    End Sub
    Private Sub UpdateGeometry_FitsViewerMode()
        ZoomToolStrip_Init()
        OverlayToolStrip_Init()
        LegendToolStrip_Init()    'normally in PrepareOpticalForegroundForm, but we don ot go there and this needs to be done before we can set geometry

        ZoomToolStrip_SetGeometry()
        OverlayToolStrip_SetGeometry()
        LegendToolStrip_SetGeometry()

        Image_Pnl.Top = 0
        Image_Pnl.Left = 0
        Image_Pnl.Width = SX(560)    'approx because it will grow dynamically anyway
        Image_Pnl.Height = SY(550)

        Legend_Pnl.Top = Image_Pnl.Top + Image_Pnl.Height
        Legend_Pnl.Left = Image_Pnl.Left + SX(2)  'Not sure why I added "+2", but it looks better with it

        Overlay_Pnl.Top = Legend_Pnl.Top + Legend_Pnl.Height
        Overlay_Pnl.Left = Legend_Pnl.Left

        If CatalogsLoaded Then
            Zoom_Pnl.Top = Image_Pnl.Top + Image_Pnl.Height + Legend_Pnl.Height + Overlay_Pnl.Height
            Zoom_Pnl.Left = Image_Pnl.Left
            Zoom_Pnl.Height = Zoom_TS.Height
            Me.Height = Image_Pnl.Height + Legend_Pnl.Height + Overlay_Pnl.Height + Zoom_Pnl.Height
        Else
            Zoom_Pnl.Top = Image_Pnl.Top + Image_Pnl.Height + Legend_Pnl.Height
            Zoom_Pnl.Left = Image_Pnl.Left
            Zoom_Pnl.Height = Zoom_TS.Height
            Me.Height = Image_Pnl.Height + Legend_Pnl.Height + Zoom_Pnl.Height
        End If
        Me.Width = Image_Pnl.Width - SX(10)

        FormBorderStyle = FormBorderStyle.Sizable
        MinimizeBox = True
        MaximizeBox = False

        ' Only the first call adds ExtraHeight and ExtraWidth and records MinWidth and MinHeight.
        ' Later calls can only shrink the form back to those recorded values.
        If FirstTimeMinWidthHeight Then
            Me.Height = Me.Height + ExtraHeight
            Me.Width = Me.Width + ExtraWidth
            Me.MinimumSize = New Size(SX(520), SY(400))
            MinWidth = Me.Width
            MinHeight = Me.Height
            FirstTimeMinWidthHeight = False
        Else                                'so that we don't lose the set minimum size, but we can reset the form size. 
            If Me.Height > MinHeight Then Me.Height = MinHeight
            If Me.Width > MinWidth Then Me.Width = MinWidth
        End If
    End Sub
#End Region

    ''' <summary>
    ''' An exception anywhere before the Paint calls leaves the lists partly filled and nothing is
    ''' drawn. The Catch hides it.
    ''' </summary>
    Public Sub DrawTargetRefCompCheckStars(mPhotometricReducer As PhotometricReduction, mPM As PersistentMemory)

        'Active stars in FitsViewer are usually used as comp stars, or as AAVSO check stars, and in this case they do NOT
        'have to have matching IDCards (indeed, they are most often non-VSX stars), and only needed their magnitude (and their AUID)
        'In this case mPhotometricReducer.mListOfMatchingIDCards can contain stars, usually comp stars, that are no longer
        'required but have not yet been purged from the matching IDCard list. When the AAVSO check stars are displayed, however,
        'we want to know the amnitude of these stars (through their ActiveStar source) which we do home here.

        Try
            'These lists fill the instances Me lists needed by the drawing function and cnotain only one copy of each type of star
            ListOfRegularTargetStars = New List(Of FitsFile.PhoransoStar)
            ' All the lists are rebuilt on every call, so stars from an earlier call are never
            ' kept.
            ListOfRefStars = New List(Of FitsFile.PhoransoStar)
            ListOfCheckStars = New List(Of FitsFile.PhoransoStar)
            ListOfCompStars = New List(Of FitsFile.PhoransoStar)
            ListOfAAVSOCompStars = New List(Of FitsFile.PhoransoStar)

            ' This replaces FitsFile.ListOfVSXStars, which drops any earlier list held by
            ' FitsFile.
            Me.FitsFile.ListOfVSXStars = New List(Of FitsFile.VSXStar)     'This contains the list of drawn target stars, usually from the VSX Name. It also includes Nova candidates

            ' Target entries and VSX name tags are added once per IDCard and are not deduplicated
            ' below. Two IDCards with the same target give two entries.
            For Each IDCard As IDCard In mPhotometricReducer.mListOfMatchingIDCards
                Dim TargetStar As New FitsFile.PhoransoStar
                TargetStar.PCS.RAd = IDCard.TargetStar.RAd
                TargetStar.PCS.DEd = IDCard.TargetStar.DEd
                TargetStar.PCS.Id = IDCard.TargetName
                Dim X As Double
                Dim Y As Double
                mPhotometricReducer.mFitsFile.Solver.RADecDegreesToPixelXY(IDCard.TargetStar.RAd, IDCard.TargetStar.DEd, X, Y)
                TargetStar.X = X    'not really needed because of the false RA and Dec set above, but here they are
                TargetStar.Y = Y
                ListOfRegularTargetStars.Add(TargetStar)

                'The VSX target star name tag will be drawn by the Drawing function in another function when this function calls it.
                Dim TargetVSXStar As New FitsFile.VSXStar
                TargetVSXStar.Name = IDCard.TargetName
                TargetVSXStar.ImageX = X
                TargetVSXStar.ImageY = Y
                TargetVSXStar.MaxMag = IDCard.MaxMag
                Me.FitsFile.ListOfVSXStars.Add(TargetVSXStar)

                'These stars can be RefStars, CheckStars or CompStars. Here we purge out their IDCards as we are ready to assign them to the PhotometricReducer correctly
                'Note: the reference star IDCard is not assigned because it is of no interest in this context
                ' Now with Draw_ThisStar_ThereForm, the RefStat may be assigned to the PhotometricReducer
                For Each RefStar As PhotometricStar In IDCard.ListOfRefStars        'comp stars with "Star_ThereForm.Results.ApertureRadiusPix = 0" should never have entered this, but can still be a reference star, then Results.ApertureRadiusPix should be > 0
                    ' A star with Nothing or empty ApertureResults is never drawn. OrElse keeps
                    ' Count from being read on Nothing.
                    If IsNothing(RefStar.ApertureResults) OrElse RefStar.ApertureResults.Count = 0 Then Continue For    ' This removes forced ref stars
                    Dim T_Star As New FitsFile.PhoransoStar
                    T_Star.PCS.Id = RefStar.ID
                    T_Star.PCS.RAd = RefStar.RAd        'not really needed because of the false RA and Dec set above, but here they are
                    T_Star.PCS.DEd = RefStar.DEd
                    Dim X1 As Double
                    Dim Y1 As Double
                    mPhotometricReducer.mFitsFile.Solver.RADecDegreesToPixelXY(RefStar.RAd, RefStar.DEd, X1, Y1)
                    T_Star.X = X1
                    T_Star.Y = Y1
                    ' A star with a valid AUID is added to ListOfAAVSOCompStars and to its own
                    ' list as the same object. Each list is deduplicated separately below.
                    If IsValidAUID(RefStar.ID) Then
                        T_Star.PCS.Label = RefStar.Label
                        ListOfAAVSOCompStars.Add(T_Star)
                    End If
                    ListOfRefStars.Add(T_Star)
                Next
                For Each CompStar As PhotometricStar In IDCard.ListOfCompStars
                    If IsNothing(CompStar.ApertureResults) OrElse CompStar.ApertureResults.Count = 0 Then Continue For   ' This removes forced comp stars
                    Dim T_Star As New FitsFile.PhoransoStar
                    T_Star.PCS.Id = CompStar.ID
                    T_Star.PCS.RAd = CompStar.RAd
                    T_Star.PCS.DEd = CompStar.DEd
                    Dim X2 As Double
                    Dim Y2 As Double
                    mPhotometricReducer.mFitsFile.Solver.RADecDegreesToPixelXY(CompStar.RAd, CompStar.DEd, X2, Y2)
                    T_Star.X = X2
                    T_Star.Y = Y2
                    If IsValidAUID(CompStar.ID) Then
                        T_Star.PCS.Label = CompStar.Label
                        ListOfAAVSOCompStars.Add(T_Star)
                    End If
                    ListOfCompStars.Add(T_Star)
                Next
                Dim CheckStar As New FitsFile.PhoransoStar
                ' This Continue For comes after the target, ref and comp stars of this IDCard have
                ' been added, so only the check star is skipped. Any code added after the check
                ' star block would also be skipped for forced check stars.
                If IsNothing(IDCard.CheckStar.ApertureResults) OrElse IDCard.CheckStar.ApertureResults.Count = 0 Then Continue For   ' This removes forced check stars
                CheckStar.PCS.Id = IDCard.CheckStar.ID
                CheckStar.PCS.RAd = IDCard.CheckStar.RAd
                CheckStar.PCS.DEd = IDCard.CheckStar.DEd
                Dim X3 As Double
                Dim Y3 As Double
                mPhotometricReducer.mFitsFile.Solver.RADecDegreesToPixelXY(IDCard.CheckStar.RAd, IDCard.CheckStar.DEd, X3, Y3)
                CheckStar.X = X3
                CheckStar.Y = Y3
                If IsValidAUID(IDCard.CheckStar.ID) Then
                    CheckStar.PCS.Label = IDCard.CheckStar.Label
                    ListOfAAVSOCompStars.Add(CheckStar)
                End If
                ListOfCheckStars.Add(CheckStar)

            Next

            'At this point, there are lists of unique member ID's contained in  Me.ListOfRefStars, Me.ListOfCheckStars, Me.ListOfAAVSOCompStars and Me.ListOfCompStars.

            'PhotometricReduction.Matchingard_List may contain multiple IDCards with the same target  variable star name (RS Sgr for example), each of which does not have the AAVSO check or comp stars in them, but they do have
            'different comp/check stars associates with them. The Drawing function needs only one of each star.

            'Changed this to a more efficient method with help from ChatGPT
            'Remove the the multiple entries with the  same star ID members of the lists

            RemoveEntriesWithIdenticalIds(ListOfRefStars)  ' N / A as of yet
            ' Deduplication must finish before the Paint calls, so that each ref, comp, check and
            ' AAVSO star is drawn once.
            RemoveEntriesWithIdenticalIds(ListOfCompStars)  ' NOT needed because PhotometricReduction.Matchingard_List should have no duplicate stars
            RemoveEntriesWithIdenticalIds(ListOfCheckStars)   ' Should be one check star for each IDCard anyway, but there can be many IDCards with the same check star.

            RemoveEntriesWithIdenticalAAVSOIds(ListOfAAVSOCompStars)      ' The same AAVSO comp star should appear over and over again as we enumerate throgh IDCards

            'The program draws the target stars above.
            Paint_DrawRingsAroundSelectedCompStars(mPM)
            Paint_DrawAAVSOCompStarsLabels(mPM)
            Paint_DrawVSXStarsLabels(mPM)


        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Every Id that appears more than once keeps its first entry in list order. Skip(1) marks the
    ''' later entries for removal. For example, Ids A, B, A, C, A become A, B, C.
    ''' </summary>
    Private Sub RemoveEntriesWithIdenticalIds(myList As List(Of FitsFile.PhoransoStar))
        ' Transform the list into a LINQ query that groups entries by ID and keeps the duplicated ones
        Dim uniqueItems = From item In myList
                          Group By item.PCS.Id Into Group
                          Where Group.Count() > 1

        ' Remove the items from the original list
        For Each group In uniqueItems
            ' Skip the first item (the one to keep) and remove the rest
            Dim itemsToRemove = group.Group.Skip(1)
            ' The removal runs once per duplicated Id. An entry leaves the list only if
            ' itemsToRemove.Contains matches it.
            myList.RemoveAll(Function(item) itemsToRemove.Contains(item))
        Next
    End Sub
    ''' <summary>
    ''' This groups by PCS.Id exactly as RemoveEntriesWithIdenticalIds does, not by Label. AAVSO
    ''' entries that share an Id are therefore collapsed to the first one added.
    ''' </summary>
    Private Sub RemoveEntriesWithIdenticalAAVSOIds(myList As List(Of FitsFile.PhoransoStar))
        ' Transform the list into a LINQ query that groups entries by ID and keeps the duplicated ones
        Dim uniqueItems = From item In myList
                          Group By item.PCS.Id Into Group
                          Where Group.Count() > 1

        ' Remove the items from the original list
        For Each group In uniqueItems
            ' Skip the first item (the one to keep) and remove the rest
            Dim itemsToRemove = group.Group.Skip(1)
            myList.RemoveAll(Function(item) itemsToRemove.Contains(item))
        Next
    End Sub

End Class
