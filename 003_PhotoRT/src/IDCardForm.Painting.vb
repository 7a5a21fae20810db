' Fills the solver-results group box from the loaded FITS file, loads a FITS image into the
' picture box, opens the aperture tool window, and draws star overlays whenever the picture box
' repaints. LoadFitsImage creates and loads FitsFile, which every other routine here then reads.
' The Paint handler stores e.Graphics in FitsImage_VarStarsGraphics before calling the Paint_
' helpers, and those helpers draw only on that field. Star positions are kept in non-scaled image
' coordinates and go through ConvertNonScaledXYtoZeroRotationXY, then ConvertNonScaledXYtoXY,
' before drawing. Option Compare Text makes the = and Select Case string tests below
' case-insensitive, but not Contains or StartsWith.
Option Compare Text

Partial Public Class IDCardForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills the labels row by row from FitsFile.Solver and FitsFile.PhotometricCatalog. Later rows
    ''' read text that earlier rows wrote, so the row order matters.
    ''' </summary>
    Private Sub PopulateSolverResultsGB()
        ' Any failing statement is skipped and the next one runs, so a missing solver or catalog
        ' leaves only that label unchanged and the other rows are still filled.
        On Error Resume Next
        With Me
            'first row
            Dim mSolver As String = .FitsFile.Solver.Name()
            ' Option Compare Text lets this case match any capitalisation of the name. That solver
            ' gets the shorter "Astrometric sol.:" prefix, and every other solver gets the full
            ' "Astrometric solver:" prefix.
            Select Case mSolver
                Case "WCSAutoSolver"
                    .SolverResults_Solver_Lbl.Text = "Astrometric sol.: " &
                                                       "WCSAutoSolver"
                Case Else
                    .SolverResults_Solver_Lbl.Text = "Astrometric solver: " &
                                                     mSolver
            End Select
            ' Strips every "-bit" from the label, so a name ending in "64-bit" shows as "64". This
            ' runs before the exact label comparisons in the second row, so those comparisons see
            ' the stripped text. Contains is case-sensitive.
            If .SolverResults_Solver_Lbl.Text.Contains("-bit") Then
                .SolverResults_Solver_Lbl.Text = ReplaceInStr(.SolverResults_Solver_Lbl.Text, "-bit", "")
            End If
            ' Index 0 presets the UCAC4 text. The second row can then overwrite it. If the index
            ' is not 0 and no second-row case matches, the label keeps whatever text it had
            ' before.
            Dim TempCatIndex As Integer = PhotoRT.PM.MainLevel.SelectedSolverCatalogIndex
            If TempCatIndex = 0 Then .SolverResults_AstromCatalog_Lbl.Text = "Astrometric catalog: UCAC4"
            'second row
            Select Case True
                ' Select Case True takes the first case whose expression is True. Each test
                ' compares the whole label text, and Option Compare Text makes the comparison
                ' case-insensitive.
                Case .SolverResults_Solver_Lbl.Text = "Astrometric solver: ASTAP"
                    .SolverResults_AstromCatalog_Lbl.Text = "Astrom. catalog: D50 (Gaia)"
                ' The comma means either prefix form of the WCSAutoSolver label selects the Gaia
                ' DR3 text.
                Case .SolverResults_Solver_Lbl.Text = "Astrometric solver: WCSAutoSolver",
                    .SolverResults_Solver_Lbl.Text = "Astrometric sol.: WCSAutoSolver"
                    .SolverResults_AstromCatalog_Lbl.Text = "Astrometric catalog: Gaia DR3"
            End Select
            'third row
            Dim PhotomCatalogName As String = .FitsFile.PhotometricCatalog.Name
            ' Any name containing "APASS" is shortened to "APASS". The shortened name is also used
            ' in the catalog-star and matched-star labels below.
            If PhotomCatalogName.Contains("APASS") Then PhotomCatalogName = "APASS"
            .SolverResults_PhotomCatalog_Lbl.Text = "Photometric catalog: " & PhotomCatalogName
            'fourth row
            .SolverResults_ExtractedStars_Lbl.Text = "Nbr extracted stars: " & .FitsFile.ListOfExtractedStars.Count.ToString
            ' A zero count shows as "--" instead of "0". The matched-star count at the next lines
            ' gets the same treatment.
            Dim mTempStr As String = .FitsFile.PhotometricCatalog.ListOfCatalogStars.Count.ToString
            If .FitsFile.PhotometricCatalog.ListOfCatalogStars.Count = 0 Then mTempStr = "--"
            Dim mTempStr2 As String = .FitsFile.NbrMatchedStars.ToString
            If .FitsFile.NbrMatchedStars = 0 Then mTempStr2 = "--"
            .SolverResults_CatalogStars_Lbl.Text = "Nbr " & PhotomCatalogName & " catalog stars: " & mTempStr
            .SolverResults_MatchedStars_Lbl.Text = "Nbr matched " & PhotomCatalogName & " stars: " & mTempStr2
            'fifth row
            .SolverResults_RA_Lbl.Text =
              "Center RA: " &
              PrettyPrintRA(Hours_Double_To_HHMMSS_String(.FitsFile.Solver.CenterRAd, 1), True, 1)
            .SolverResults_Dec_Lbl.Text =
              "Center Dec: " &
              PrettyPrintDeg(Hours_Double_To_HHMMSS_String(.FitsFile.Solver.CenterDEd, 1), True, 1)
            'sixth row
            If InvalidDouble(.FitsFile.Solver.ImageSizeWidthArcMin) OrElse .FitsFile.Solver.ImageSizeWidthArcMin = 0.0# Then
                ' A width that is invalid or exactly 0.0 means the WCS gave no size. The height is
                ' not checked on its own.
                .SolverResults_Size_Lbl.Text = "Size: [not in WCS]"
            Else
                ' Each side is rounded to one decimal before AddTrailingZeroesFrac formats it. For
                ' example, 45.26 by 30.04 arcminutes becomes 45.3 and 30 before formatting, each
                ' followed by an arcminute mark.
                .SolverResults_Size_Lbl.Text = "Size: " &
                                             AddTrailingZeroesFrac(Math.Round(.FitsFile.Solver.ImageSizeWidthArcMin, 1), 1) & "'x" &
                                             AddTrailingZeroesFrac(Math.Round(.FitsFile.Solver.ImageSizeHeightArcMin, 1), 1) & "'"
            End If
            'seventh row
            If InvalidDouble(.FitsFile.Solver.XPixelSizeArcSec) Then
                .SolverResults_Scale_Lbl.Text = "Pixel scale: [not in WCS]"
            Else
                ' The VB literal """x" is a double quote followed by x, used as the arcsecond
                ' mark. For example, 1.234 and 1.236 give Pixel scale: 1.23"x1.24". Only the X
                ' value is checked for validity.
                .SolverResults_Scale_Lbl.Text = "Pixel scale: " & Math.Round(.FitsFile.Solver.XPixelSizeArcSec, 2).ToString & """x"
                .SolverResults_Scale_Lbl.Text &= Math.Round(.FitsFile.Solver.YPixelSizeArcSec, 2).ToString & """"
            End If
            'eighth row
            If InvalidDouble(.FitsFile.Solver.RollAngleDegrees) Then
                .SolverResults_RollAngle_Lbl.Text = "Roll angle: [not in WCS]"
            Else
                ' The roll angle is rounded to one decimal and followed by a degree sign, for
                ' example 12.345 gives "12.3°".
                .SolverResults_RollAngle_Lbl.Text = "Roll angle: " & Math.Round(.FitsFile.Solver.RollAngleDegrees, 1).ToString & "°"
            End If
            'ninth row
            If InvalidDouble(.FitsFile.Solver.MatchedStarsAvgResidual) Then
                ' Without a valid average residual, the group box uses the shorter height and the
                ' ninth-row label is hidden. With one, the height argument is 12 larger (151
                ' against 139) to make room for that row.
                .SolverResults_GB.Height = SY(139)
                .SolverResults_Residual_Lbl.Visible = False
            Else
                .SolverResults_GB.Height = SY(151)
                .SolverResults_Residual_Lbl.Visible = True
                .SolverResults_Residual_Lbl.Text = "Matched stars avg. resid.: " & Math.Round(.FitsFile.Solver.MatchedStarsAvgResidual, 2).ToString & """"
            End If
        End With
    End Sub

    ''' <summary>
    ''' Maps DSScatalogIndex 0 to 4 to a survey name. Any other index falls through to End Function
    ''' without a Return, so the function returns Nothing.
    ''' </summary>
    Private Function GetDSSCatalogName() As String
        Select Case PhotoRT.PM.MainLevel.DSScatalogIndex
            Case 0 : Return "DSS1B"
            Case 1 : Return "DSS1R"
            Case 2 : Return "DSS2B"
            Case 3 : Return "DSS2R"
            Case 4 : Return "DSS2IR"
        End Select
    End Function

    ''' <summary>
    ''' Returns True only when the file loads and its bitmap reaches the picture box. On failure it
    ''' logs, resumes layout, restores the cursor and returns False. It replaces FitsFile, which
    ''' every other routine in this class reads.
    ''' </summary>
    Public Function LoadFitsImage(ByVal mFitsFile As String, ByVal PM As PersistentMemory, Optional ByVal AsFitsViewer As Boolean = False, Optional ByVal ShortTrack As Boolean = False) As Boolean
        'Returns TRUE if successful
        Dim LayoutSuspended As Boolean = False
        Try
            FitsFile = New FitsFile(False)
            ' The new FitsFile takes the ID card's negative, rotation, zoom and contrast settings
            ' before loading, so its bitmap is built with the current display state.
            FitsFile.Init(PM.IDCard.NegativeImage, PM.IDCard.RotationAngle, PM.IDCard.ZoomFactor, PM.IDCard.ContrastFactor)
            FitsFile.MirrorFile = False
            Dim RetVal As Boolean
            PhotoRT.WriteStatus(Me, "Loading FITS file ...", False, 1)
            Me.SuspendLayout()
            ' This flag lets the Catch block call ResumeLayout only when SuspendLayout has already
            ' run, which keeps the two calls paired.
            LayoutSuspended = True
            Dim ErrMsg As String = ""
            ' ErrMsg starts empty and is checked after this call. It is shown to the user only
            ' when it is non-empty.
            RetVal = FitsFile.LoadFile(mFitsFile, True, ErrMsg, True, False)
            If Not RetVal Then
                Logger.Log(Logger.LogType.ErrorM, Base.ExtractFileNameFromPath(mFitsFile) & ": " & "LoadFitsImage exception: loading FITS file failed", Nothing)
                If (Not FitsFile.PhotometryMode) <> 0 Then
                    ' A ShortTrack load never shows a message box. Its failure is only logged, and
                    ' Identify_GB is disabled.
                    If Not ShortTrack Then
                        If ErrMsg <> "" Then MsgBox(ErrMsg, vbExclamation, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                    End If
                End If
                Me.Identify_GB.Enabled = False
                Me.ResumeLayout()
                WaitCursor(False)
                Return False
            End If
            ' A normal load marks the form status, fills the target-stars box and updates the
            ' form. A FITS viewer load only sets the form title from the file name.
            If AsFitsViewer = False Then
                FormStatus = eFormStatus.FitsImageLoadCompleted
                FillTargetStarsBox()
                UpdateForm()
            Else
                'Only called for the FITS viewer
                Me.Text = GetTruncatedFormTitle(mFitsFile, "Start")
            End If
            WaitCursor(True)
            ' On the full path, layout is resumed briefly so the picture box and form repaint. It
            ' is then suspended again so the bitmap swap and resize below happen in one layout
            ' pass.
            If ShortTrack = False Then
                Me.ResumeLayout()
                Image_PB.Refresh()
                Me.Refresh()
                Me.SuspendLayout()
            End If
            ' The picture box gets its own copy of the bitmap, and FitsFile.fBitMap is disposed
            ' right after. Later code must not draw from or read fBitMap.
            Image_PB.Image = New System.Drawing.Bitmap(FitsFile.fBitMap)
            FitsFile.fBitMap.Dispose()
            ' A ShortTrack load keeps the picture box's current bounds and skips ForceResize. Only
            ' a full load sizes it to FitsFile.ScaledWidth by ScaledHeight.
            If ShortTrack = False Then Image_PB.SetBounds(0, 0, FitsFile.ScaledWidth, FitsFile.ScaledHeight)
            WaitCursor(True)
            Image_PB.Refresh()
            If ShortTrack = False Then ForceResize()
            Me.ResumeLayout()
            WaitCursor(False)
            Return True

        Catch Ex As Exception
            ' Any exception ends up here: it is logged, layout is resumed if it was suspended, the
            ' cursor is restored, and False is returned without a message box.
            Logger.Log(Logger.LogType.ErrorM, Base.ExtractFileNameFromPath(mFitsFile) & ": " & "LoadFitsImage exception - loading FITS file failed", Nothing)
            If LayoutSuspended Then Me.ResumeLayout()
            WaitCursor(False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Keeps at most one aperture tool window per form. When ApertureToolFormVisible is True, the
    ''' existing window is brought to the front instead of creating a new one.
    ''' </summary>
    Public Sub ShowApertureViewer()
        Try
            If ApertureToolFormVisible = True Then
                'Viewer already initialized.
                PhotoRT.ExtendedBringToFront(Me.ApertureToolForm)
                Exit Sub
            End If
            ApertureToolForm = New ApertureToolForm
            ' If Initialize returns False, the new window is never shown or placed, and the
            ' routine returns quietly. Any exception is swallowed.
            If ApertureToolForm.Initialize(Me, FitsFile) = False Then Exit Sub
            ApertureToolForm.MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
            ApertureToolForm.Show()
            ' The window is placed at the top right of this form only after Show, once it has been
            ' made an MDI child.
            ParentChildWindowPlacement(Me, ApertureToolForm, eWindowPlacementMethod.cTopRightPlacement)

        Catch Ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Order decides stacking: later overlays are drawn on top of earlier ones. Because the Catch
    ''' block is empty, an exception in one helper skips every helper after it for this paint only.
    ''' </summary>
    Private Sub ImagePB_Paint(sender As Object, e As PaintEventArgs) Handles Image_PB.Paint
        'Called when the picture box is repainted.
        Try
            ' Main-menu visibility is refreshed on every repaint, except when only the aperture
            ' rings are being drawn.
            If DrawApertureRingsOnly = False Then PhotoRT.UpdateMainMenuItemsVisibility()
            ' While a PNG is shown, no overlay is drawn and FitsImage_VarStarsGraphics is not
            ' refreshed.
            If ShowingPngFile = True Then Exit Sub
            ' Every Paint_ helper draws through this field. A Graphics from PaintEventArgs is
            ' valid only during this event, so the helpers must not be called from outside a
            ' paint.
            FitsImage_VarStarsGraphics = e.Graphics
            Paint_DrawBestCompStarsCircles() 'Draws the "best comp stars" circles (ExtractedStar object is
            Paint_DrawBestAAVSOCompStarsCircles() '   required in most other functions here, not AAVSOCompStar though, which is why a different function is needed here
            Paint_DrawRingsAroundSelectedCompStars(PhotoRT.PM) 'Circles around user-selected stars on the image
            Paint_DrawAAVSOCompStarsLabels(PhotoRT.PM) 'A labels above liste AAVSO comp stars, if enabled
            Paint_DrawVSXStarsLabels(PhotoRT.PM) 'Variable star labels - for stars in the VSX catalog (only draws the text)
            Paint_DrawCrossHairCursor() 'Cross hairs where the mouse is 
            If DrawApertureRingsOnly = True Then
                Paint_DrawApertureRings()
            End If
            ' This form draws the synced cursor only when another form owns it. The cross is 20
            ' pixels across, so for a point at (100, 50) it spans X 90 to 110 and Y 40 to 60.
            If TransientCursorSynced = True AndAlso Not (OwnerOfSyncedTransientCursor Is Me) Then
                ' Define a Pen to draw the sight with red lines
                Using sightPen As New Pen(Color.Red, 1.0F)
                    ' Calculate the size of the sight and its position
                    Const sightSize As Integer = 20 ' Adjust the size as necessary
                    Const halfSize As Integer = sightSize \ 2
                    Dim screenX As Integer = TransientCursorSyncedPoint.X
                    Dim screenY As Integer = TransientCursorSyncedPoint.Y

                    ' Draw the horizontal line of the sight
                    e.Graphics.DrawLine(sightPen, screenX - halfSize, screenY, screenX + halfSize, screenY)

                    ' Draw the vertical line of the sight
                    e.Graphics.DrawLine(sightPen, screenX, screenY - halfSize, screenX, screenY + halfSize)
                End Using
            End If
        Catch Ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Draws a circle and a name for each VSX star that passes the name filter, the magnitude limit
    ''' and the on-image checks.
    ''' </summary>
    Public Sub Paint_DrawVSXStarsLabels(ByVal PM As PersistentMemory)
        'Draw the VSX star labels, if enabled.
        Try
            If PM.IDCard.ShowVarStars = True Then
                ' Offset that centres the circle on the star. For example, radius 20 and pen width
                ' 2 give (10 + 1) / 2 + 2 = 7.5, and AdjustOffset raises that to 8.25 when
                ' ScaleFactor is at least 1.
                Dim PenAdj As Double = AdjustOffset((FitsImage_VarStarsCircleRadius / 2 + (FitsImage_VarStarsPen.Width / 2)) / 2 + 2)
                For Each VSXstar As FitsFile.VSXStar In FitsFile.ListOfVSXStars
                    If ExcludeFromDrawing(VSXstar.Name) Then Continue For
                    ' Larger magnitude means fainter. With VSXMaxMag 14, a star whose MaxMag
                    ' parses to 15.2 is skipped.
                    If ExtractDoubleFromString(VSXstar.MaxMag) > PM.MainLevel.VSXMaxMag Then Continue For

                    ' Only the first star whose name equals the target-star text, compared
                    ' case-insensitively, is handled. The flag is cleared at once,
                    ' ListOfVSXTargetStars is reset to hold that star, and the selected-star rings
                    ' are redrawn.
                    If Paint_DrawVSXStarsFirstTimeCall = True AndAlso VSXstar.Name = TargetStar_TB.Text Then
                        'During the first function call, add the VSX target star for the Graph form.
                        Paint_DrawVSXStarsFirstTimeCall = False
                        ListOfVSXTargetStars.Clear()
                        ListOfVSXTargetStars.Add(VSXstar)
                        'Draw a purple circle around this star
                        Paint_DrawRingsAroundSelectedCompStars(PM)
                    End If
                    Dim X As Double = VSXstar.ImageX
                    Dim Y As Double = VSXstar.ImageY
                    ' Converts the stored position into picture-box coordinates, in the same two
                    ' steps used by the other overlays.
                    ConvertNonScaledXYtoZeroRotationXY(X, Y, X, Y)
                    ConvertNonScaledXYtoXY(X, Y, X, Y)
                    ' Stars that land outside the picture box after conversion are skipped, so no
                    ' circle or label is drawn for them.
                    If X > Image_PB.Width OrElse Y > Image_PB.Height Then Continue For
                    If X < 0 OrElse Y < 0 Then Continue For 'Should not happen.
                    ' Rectangle takes Integers, so the Double corner is rounded to whole pixels.
                    Dim r As New Rectangle(X - PenAdj, Y - PenAdj, FitsImage_VarStarsCircleRadius, FitsImage_VarStarsCircleRadius)
                    ' A star that already has an ID card uses the normal pen and font. Any other
                    ' star uses the no-ID pen and brush that suit the background: the
                    ' white-background set on normal images and the black-background set on
                    ' negative ones.
                    Dim varStarExists As Boolean = PhotoRT.mIDCardsMemory.IDCardExists(VSXstar.Name)
                    If varStarExists = True Then
                        FitsImage_VarStarsGraphics.DrawEllipse(FitsImage_VarStarsPen, r)
                    Else
                        If Not FitsFile.NegativeImage Then FitsImage_VarStarsGraphics.DrawEllipse(FitsImage_VarStarsNoIDPenWhiteBkg, r) Else FitsImage_VarStarsGraphics.DrawEllipse(FitsImage_VarStarsNoIDPenBlackBkg, r)
                    End If
                    'Now draw the name near the ellipse
                    Dim size As Size = TextRenderer.MeasureText(VSXstar.Name, FitsImage_VarStarsFont)
                    ' The label is centred horizontally on the star and raised by
                    ' FitsImage_VarStarsYLocOffset. It then goes through PositionStringInImage
                    ' before the Point is built.
                    Dim XP As Integer = X - (size.Width / 2)
                    Dim YP As Integer = Y - FitsImage_VarStarsYLocOffset
                    PositionStringInImage(XP, YP, size.Width, size.Height)
                    Dim loc As New Point(XP, YP)
                    If varStarExists = True Then
                        FitsImage_VarStarsGraphics.DrawString(VSXstar.Name, FitsImage_VarStarsFont, VarStarBrush, loc)
                    Else
                        If Not FitsFile.NegativeImage Then
                            FitsImage_VarStarsGraphics.DrawString(VSXstar.Name, FitsImage_VarStarsNoIDFont, VarStarNoIDBrushWhiteBkg, loc)
                        Else
                            FitsImage_VarStarsGraphics.DrawString(VSXstar.Name, FitsImage_VarStarsNoIDFont, VarStarNoIDBrushBlackBkg, loc)
                        End If
                    End If
                Next
            End If
        Catch Ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the name starts with any comma-separated entry of NameFilter, ignoring
    ''' case and the spaces around each entry. For example, with the filter "GSC, NSV", a star named
    ''' "nsv 123" is excluded. Blank entries are dropped, so an empty filter excludes nothing. Any
    ''' exception also returns False, which means the star is drawn.
    ''' </summary>
    Private Function ExcludeFromDrawing(ByVal StarName As String) As Boolean
        Try
            ' Check if StarName starts with any of the filters
            Dim filters As String = PhotoRT.PM.MainLevel.NameFilter
            Dim filterArray() As String = filters.Split(","c)

            ' Filter out empty strings
            filterArray = filterArray.Where(Function(s) Not String.IsNullOrWhiteSpace(s)).ToArray()

            ' Check if StarName starts with any of the filters
            For Each filterItem As String In filterArray
                If StarName.StartsWith(filterItem.Trim(), StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If
            Next

            Return False ' Return False if StarName doesn't start with any of the filters
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Draws only the label text of each listed AAVSO comp star, to the right of the star and
    ''' vertically centred on it. No circle is drawn here.
    ''' </summary>
    Public Sub Paint_DrawAAVSOCompStarsLabels(ByVal PM As PersistentMemory)
        'Draw the AAVSO comp star labels, if enabled.
        Try
            If ShowingPngFile = True Then Exit Sub

            If PM.IDCard.ShowAAVSOCompStars = True Then
                For Each mStar As FitsFile.PhoransoStar In ListOfAAVSOCompStars
                    Dim tX As Double = mStar.X
                    Dim tY As Double = mStar.Y
                    ConvertNonScaledXYtoZeroRotationXY(tX, tY, tX, tY)
                    ConvertNonScaledXYtoXY(tX, tY, tX, tY)
                    If tX > Image_PB.Width OrElse tY > Image_PB.Height Then Continue For
                    If tX < 0 OrElse tY < 0 Then Continue For 'Should not happen.
                    'Now draw the name near the ellipse
                    Dim size As Size = TextRenderer.MeasureText(mStar.PCS.Label, FitsImage_AAVSOCompStarFont)
                    ' Gap between the star and its label. A ScaleFactor of exactly 2.0 gives 10,
                    ' at least 1.5 gives 7, at least 0.86 gives 5, and anything lower keeps 2. DSS
                    ' images triple the gap, so a scale of 1.0 gives 15.
                    Dim VarStarOffset As Integer = 2
                    If FitsFile.ScaleFactor = 2.0# Then
                        VarStarOffset = 10
                    ElseIf FitsFile.ScaleFactor >= 1.5 Then
                        VarStarOffset = 7
                    ElseIf FitsFile.ScaleFactor >= 0.86 Then
                        VarStarOffset = 5
                    End If
                    If IsDSSimage(FitsFile.FileName) = True Then VarStarOffset *= 3
                    Dim XP As Integer = tX + VarStarOffset
                    Dim YP As Integer = tY - (size.Height / 2)
                    Dim loc As New Point(XP, YP)
                    Dim b As Brush
                    ' White text on negative images and black text otherwise, so the label
                    ' contrasts with the background.
                    If FitsFile.NegativeImage Then b = Brushes.White Else b = Brushes.Black
                    FitsImage_VarStarsGraphics.DrawString(mStar.PCS.Label, FitsImage_AAVSOCompStarFont, b, loc)
                Next
            End If

        Catch Ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Compares non-scaled image coordinates and returns on the first listed star closer than 1.5
    ''' times ScaledMinDistancePix. For example, a minimum distance of 4 gives a 6-pixel threshold.
    ''' </summary>
    Private Function IsAAVSOcompStarListMember(ByVal X As Double, ByVal Y As Double) As Boolean
        'Returns TRUE if the supplied coordinates (or very close to) are a member of the AAVSO comp star list
        'Called by Paint_DrawBestCompStarsCircles()
        Try
            If PhotoRT.PM.IDCard.ShowAAVSOCompStars <> True Then Return False
            For Each T As FitsFile.PhoransoStar In ListOfAAVSOCompStars
                Dim Distance As Double = EuclideanDistance(X, Y, T.X, T.Y)
                If Distance < ScaledMinDistancePix() * 1.5 Then
                    Return True
                End If
            Next
            Return False
        Catch Ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Circles extracted stars whose V magnitude is within the user limits and whose B-V is in the
    ''' 0.3 to 1.0 range passed to InBetween.
    ''' </summary>
    Private Sub Paint_DrawBestCompStarsCircles()
        'Draws "best" comp stars around the image
        'No label is drawn here.
        Try
            If PhotoRT.PM.IDCard.ShowBestCompStars = True Then
                Dim PenAdj As Double = AdjustOffset(((FitsImage_VarStarsCircleRadius / 2) + (FitsImage_BestCompStarsPen.Width / 2)) / 2 + 1.0#)
                For Each S As FitsFile.PhoransoStar In FitsFile.ListOfExtractedStars
                    'assume all listed comp stars are within user-selected mag range
                    If InvalidDouble(S.PCS.Vmag) OrElse InvalidDouble(S.PCS.Bmag) Then Continue For
                    ' A V magnitude of exactly 0 or 20 is skipped along with the invalid values.
                    If S.PCS.Vmag = 0.0# OrElse S.PCS.Vmag = 20.0# Then Continue For
                    If S.PCS.Vmag > PhotoRT.PM.MainLevel.BestCompStarsUpperMagLimit Then Continue For
                    If S.PCS.Vmag < PhotoRT.PM.MainLevel.BestCompStarsLowerMagLimit Then Continue For
                    Dim BminusV As Double = S.PCS.Bmag - S.PCS.Vmag
                    If InBetween(BminusV, 0.3, 1.0#, True) = False Then Continue For
                    'Is it also in the "890" list?
                    If IsAAVSOcompStarListMember(S.X, S.Y) = True Then Continue For
                    Dim X As Double = S.X
                    Dim Y As Double = S.Y
                    ConvertNonScaledXYtoZeroRotationXY(X, Y, X, Y)
                    ConvertNonScaledXYtoXY(X, Y, X, Y)
                    'Exclude stars too close to other VSX variable stars - otherwise it can look weird to see concentric circles
                    Dim NearestVSXStar As FitsFile.VSXStar
                    ' Dist starts at 10000 and is passed to FindNearestVariableStar before the
                    ' test. The star is skipped when the value after the call is within three
                    ' times ScaledMinDistancePix.
                    Dim Dist As Double = 10000.0#
                    FitsFile.FindNearestVariableStar(S.X, S.Y, Dist, NearestVSXStar)
                    If Dist < ScaledMinDistancePix() * 3 Then Continue For
                    ' The extra 1 shifts the circle up and left one pixel more than the VSX
                    ' circles.
                    Dim r As New Rectangle(X - PenAdj - 1, Y - PenAdj - 1, FitsImage_VarStarsCircleRadius, FitsImage_VarStarsCircleRadius)
                    FitsImage_VarStarsGraphics.DrawEllipse(FitsImage_BestCompStarsPen, r)
                Next
            End If

        Catch Ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs only when both AAVSO comp stars and best comp stars are enabled. It applies the same
    ''' magnitude and B-V filters to the AAVSO list, using magnitudes from GetAAVSOmagForBand. There
    ''' are no on-image or nearby-VSX checks.
    ''' </summary>
    Private Sub Paint_DrawBestAAVSOCompStarsCircles()
        'Draws "best" comp stars around the image
        'No label is drawn here.
        Try
            If PhotoRT.PM.IDCard.ShowAAVSOCompStars = True AndAlso PhotoRT.PM.IDCard.ShowBestCompStars = True Then
                Dim PenAdj As Double = AdjustOffset(((FitsImage_VarStarsCircleRadius / 2) + (FitsImage_BestCompStarsPen.Width / 2)) / 2 + 1.0#)

                For Each mStar As FitsFile.PhoransoStar In ListOfAAVSOCompStars

                    Dim MagV As Double = GetAAVSOmagForBand(mStar, "V")
                    Dim MagB As Double = GetAAVSOmagForBand(mStar, "B")
                    'assume all listed comp stars are within user-selected mag range
                    If InvalidDouble(MagV) OrElse InvalidDouble(MagB) Then Continue For
                    If MagV < 0.0# OrElse MagB < 0.0# Then Continue For  'Should never happen.

                    If MagV > PhotoRT.PM.MainLevel.BestCompStarsUpperMagLimit Then Continue For
                    If MagV < PhotoRT.PM.MainLevel.BestCompStarsLowerMagLimit Then Continue For

                    Dim BminusV As Double = MagB - MagV
                    If InBetween(BminusV, 0.3, 1.0#, True) = False Then Continue For

                    Dim X As Double = mStar.X
                    Dim Y As Double = mStar.Y
                    ConvertNonScaledXYtoZeroRotationXY(X, Y, X, Y)
                    ConvertNonScaledXYtoXY(X, Y, X, Y)
                    Dim r As New Rectangle(X - PenAdj - 1, Y - PenAdj - 1, FitsImage_VarStarsCircleRadius, FitsImage_VarStarsCircleRadius)
                    FitsImage_VarStarsGraphics.DrawEllipse(FitsImage_BestCompStarsPen, r)
                Next
            End If

        Catch Ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Adds 0.75 pixel at ScaleFactor 1 or above, and 1.5 below that. For example, an offset of 7.5
    ''' becomes 8.25 at scale 1.0 and 9.0 at scale 0.5.
    ''' </summary>
    Private Function AdjustOffset(ByVal OrigOffset As Double) As Double
        If FitsFile.ScaleFactor >= 1.0# Then
            Return OrigOffset + 0.75
        Else
            Return OrigOffset + 1.5
        End If
    End Function

    ''' <summary>
    ''' Draws three circles centred on the mouse and then refreshes the aperture tool's results. The
    ''' circles have diameters of twice the aperture, twice aperture plus gap, and twice aperture
    ''' plus gap plus annulus. For example, 4, 3 and 5 give 8, 14 and 24 image pixels before
    ''' scaling.
    ''' </summary>
    Private Sub Paint_DrawApertureRings()
        'Draws circles around where the mouse is accurate to the
        '   exact pixel size sent to PhotometryStarEngine() if called.
        'This is not used in PhotometryStarEngine().
        Try
            If ApertureToolFormVisible = False Then Exit Sub
            Dim ScaledApertureRings_Aperture As Double = (ApertureRings_Aperture)
            Dim ScaledApertureRings_Gap As Double = (ApertureRings_Gap)
            Dim ScaledApertureRings_Annulus As Double = (ApertureRings_Annulus)
            Dim Outer As Double = ScaledApertureRings_Aperture + ScaledApertureRings_Gap + ScaledApertureRings_Annulus
            ScaledApertureRings_Aperture *= 2.0#
            ScaledApertureRings_Gap *= 2.0#
            Outer *= 2.0#
            Dim ScaledApertureRings_Aperture_out As Double = 0.0#
            Dim ScaledApertureRings_Gap_out As Double = 0.0#
            Dim ScaledApertureRings_Annulus_out As Double = 0.0#
            Dim Outer_out As Double = 0.0#
            ' Passing the diameter as both X and Y uses the point converter to scale a length.
            ' Only the first output of each call is used.
            ConvertNonScaledXYtoXY(ScaledApertureRings_Aperture, ScaledApertureRings_Aperture, ScaledApertureRings_Aperture_out, ScaledApertureRings_Aperture_out)
            ConvertNonScaledXYtoXY(ScaledApertureRings_Aperture + ScaledApertureRings_Gap, ScaledApertureRings_Aperture + ScaledApertureRings_Gap, ScaledApertureRings_Gap_out, ScaledApertureRings_Gap_out)
            ConvertNonScaledXYtoXY(Outer, Outer, Outer_out, Outer_out)
            Dim VScrollBarHit As Integer = 0
            If Image_Pnl.VerticalScroll.Visible = True Then VScrollBarHit = SystemInformation.VerticalScrollBarWidth
            ' Nothing is drawn when the outer circle would reach past the visible panel edge. The
            ' check takes the scroll offset into account, and the scroll bar width or height when
            ' the bar is visible.
            If MousePositionX <= (Image_Pnl.HorizontalScroll.Value + (Outer_out / 2)) Then Exit Sub
            If MousePositionX >= Image_Pnl.HorizontalScroll.Value + (Image_Pnl.Width - VScrollBarHit) - (Outer_out / 2) Then Exit Sub
            Dim HScrollBarHeight As Integer = 0
            If Image_Pnl.HorizontalScroll.Visible = True Then HScrollBarHeight = SystemInformation.HorizontalScrollBarHeight
            If MousePositionY <= (Image_Pnl.VerticalScroll.Value + (Outer_out / 2)) Then Exit Sub
            If MousePositionY >= Image_Pnl.VerticalScroll.Value + (Image_Pnl.Height - HScrollBarHeight) - (Outer_out / 2) Then Exit Sub

            ' Each rectangle is centred on the mouse: half the diameter plus half the pen width,
            ' with one more pixel.
            Dim PenAdj As Double = (ScaledApertureRings_Aperture_out / 2.0#) + (ApertureRingsPen.Width / 2.0#)
            Dim r As New Rectangle(MousePositionX - PenAdj - 1, MousePositionY - PenAdj - 1, ScaledApertureRings_Aperture_out, ScaledApertureRings_Aperture_out)
            FitsImage_VarStarsGraphics.DrawEllipse(ApertureRingsPen, r)
            PenAdj = (ScaledApertureRings_Gap_out / 2.0#) + (ApertureRingsPen.Width / 2.0#)
            r = New Rectangle(MousePositionX - PenAdj - 1, MousePositionY - PenAdj - 1, ScaledApertureRings_Gap_out, ScaledApertureRings_Gap_out)
            FitsImage_VarStarsGraphics.DrawEllipse(ApertureRingsPen, r)
            PenAdj = (Outer_out / 2.0#) + (ApertureRingsPen.Width / 2.0#)
            r = New Rectangle(MousePositionX - PenAdj - 1, MousePositionY - PenAdj - 1, Outer_out, Outer_out)
            FitsImage_VarStarsGraphics.DrawEllipse(ApertureRingsPen, r)

            Dim X As Double = 0.0#
            Dim Y As Double = 0.0#
            Dim TempStr As String = ""
            ' The results are computed from ApertureRingsX and ApertureRingsY converted to zero
            ' rotation, not from the mouse position. They are refreshed on every paint that draws
            ' the rings.
            ConvertXYtoZeroRotationXY(ApertureRingsX, ApertureRingsY, X, Y)
            ApertureToolForm.UpdateApertureResults(X, Y, TempStr)

        Catch Ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Rings each reference star with a red pen and labels it with its catalog and number. The
    ''' Using block disposes the pen after the loop.
    ''' </summary>
    Private Sub DrawRingsAroundAllRefStars(PenWidth As Single,
                                           ScaledApertureRings_Aperture As Double,
                                           ScaledApertureRings_Gap As Double,
                                           ScaledApertureRings_Annulus As Double)
        Using Gold As New System.Drawing.Pen(Color.Red, PenWidth)
        For Each T As FitsFile.PhoransoStar In ListOfRefStars
            Dim mCatalog As String : Dim mDecimalNumber As String : Dim mLetter As String
            Base.ExtractPhotometricCatalogAndID_ES(T, mCatalog, mDecimalNumber, mLetter)
            Me.Paint_DrawRingsAroundOneCompStar(T.X, T.Y,
                                            Gold,
                                            ScaledApertureRings_Aperture,
                                            ScaledApertureRings_Gap,
                                            ScaledApertureRings_Annulus,
                                            mCatalog & " " & mDecimalNumber)
        Next
        End Using
    End Sub

    ''' <summary>
    ''' Does the same for the check stars with a DeepSkyBlue pen, disposed after the loop.
    ''' </summary>
    Private Sub DrawRingsAroundAllCheckStars(PenWidth As Single,
                                        ScaledApertureRings_Aperture As Double,
                                        ScaledApertureRings_Gap As Double,
                                        ScaledApertureRings_Annulus As Double)
        Using Cyan As New System.Drawing.Pen(Color.DeepSkyBlue, PenWidth)
        For Each T As FitsFile.PhoransoStar In ListOfCheckStars
            Dim mCatalog As String : Dim mDecimalNumber As String : Dim mLetter As String
            Base.ExtractPhotometricCatalogAndID_ES(T, mCatalog, mDecimalNumber, mLetter)
            Me.Paint_DrawRingsAroundOneCompStar(T.X, T.Y,
                Cyan,
                ScaledApertureRings_Aperture,
                ScaledApertureRings_Gap,
                ScaledApertureRings_Annulus,
                mCatalog & " " & mDecimalNumber)
        Next
        End Using
    End Sub

    ''' <summary>
    ''' Does the same for the comp stars with a DarkOrange pen. Each label joins the catalog and
    ''' decimal number with a space.
    ''' </summary>
    Private Sub DrawRingsAroundAllCompStars(PenWidth As Single,
                ScaledApertureRings_Aperture As Double,
                ScaledApertureRings_Gap As Double,
                ScaledApertureRings_Annulus As Double)
        Using SkyBlue As New System.Drawing.Pen(Color.DarkOrange, PenWidth)
        For Each T As FitsFile.PhoransoStar In ListOfCompStars
            Dim mCatalog As String : Dim mDecimalNumber As String : Dim mLetter As String
            Base.ExtractPhotometricCatalogAndID_ES(T, mCatalog, mDecimalNumber, mLetter)
            Me.Paint_DrawRingsAroundOneCompStar(T.X, T.Y,
                                           SkyBlue,
                                           ScaledApertureRings_Aperture,
                                           ScaledApertureRings_Gap,
                                           ScaledApertureRings_Annulus,
                                           mCatalog & " " & mDecimalNumber)
        Next
        End Using
    End Sub

End Class
