' Draws aperture rings and catalog labels around the image's reference, check, comparison and
' target stars, draws a crosshair cursor, and handles keyboard, wheel and mouse input on the image
' picture box. Paint_DrawRingsAroundSelectedCompStars turns the saved ring settings into
' display-scale diameters, chooses which star groups to draw from the blinking-mode flags, and
' hands each star to Paint_DrawRingsAroundOneCompStar. The "Except" variants leave out the
' blinking star, which MatchingID finds by resolving an ID to RA/Dec through
' RetrievePositionOfStarID and comparing sky separation. The mouse handlers write shared form
' fields (MousePositionX/Y, ApertureRingsX/Y, DrawApertureRingsOnly, TransientCursorSyncedPoint)
' that the paint code reads after each Invalidate. Option Compare Text makes the file's "=" string
' comparisons case-insensitive, but it does not affect String.Contains, which stays ordinal.
Option Compare Text
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes
Imports PhotoRT.PersistentMemory

Partial Public Class IDCardForm
    Inherits System.Windows.Forms.Form






    ''' <summary>
    ''' Draws red rings and a "Catalog ID" label around each reference star except the one whose sky
    ''' position matches StarId. The pen is made per call and disposed after the loop, so callers
    ''' pass only a width.
    ''' </summary>
    Private Sub DrawRingsAroundAllRefStarsExcept(ByVal StarId As String, ByVal PenWidth As Single, ByVal ScaledApertureRings_Aperture As Double, ByVal ScaledApertureRings_Gap As Double, ByVal ScaledApertureRings_Annulus As Double)
        Dim LabelPen As Pen = New Pen(Color.Red, PenWidth)

        For Each RefStar In ListOfRefStars
            ' The match is by position within MatchingID's separation limit, not by string
            ' equality, so the skipped star is found even when the list entry's ID text differs
            ' from StarId.
            If (MatchingID(StarId, RefStar)) Then
                'Comp star to be highlighted.
            Else
                Dim Catalog, ID, Chartid As String
                ExtractPhotometricCatalogAndID_ES(RefStar, Catalog, ID, Chartid)
                ' Only catalog and ID form the label; the chart ID returned by the extraction is
                ' not used here.
                Paint_DrawRingsAroundOneCompStar(RefStar.X, RefStar.Y, LabelPen, ScaledApertureRings_Aperture, ScaledApertureRings_Gap, ScaledApertureRings_Annulus, Catalog & " " & ID)
            End If
        Next
        LabelPen.Dispose()
    End Sub
    ''' <summary>
    ''' Same as the reference-star variant, but over the check-star list with a deep sky blue pen.
    ''' </summary>
    Private Sub DrawRingsAroundAllCheckStarsExcept(ByVal StarId As String, ByVal PenWidth As Single, ByVal ScaledApertureRings_Aperture As Double, ByVal ScaledApertureRings_Gap As Double, ByVal ScaledApertureRings_Annulus As Double)
        Dim LabelPen As Pen = New Pen(Color.DeepSkyBlue, PenWidth)

        For Each CheckStar In ListOfCheckStars
            If (MatchingID(StarId, CheckStar)) Then
                'Comp star to be highlighted.
            Else
                Dim Catalog, ID, Chartid As String
                ExtractPhotometricCatalogAndID_ES(CheckStar, Catalog, ID, Chartid)
                Paint_DrawRingsAroundOneCompStar(CheckStar.X, CheckStar.Y, LabelPen, ScaledApertureRings_Aperture, ScaledApertureRings_Gap, ScaledApertureRings_Annulus, Catalog & " " & ID)
            End If
        Next
        LabelPen.Dispose()
    End Sub
    ''' <summary>
    ''' Same as the reference-star variant, but over the comparison-star list with a dark orange
    ''' pen.
    ''' </summary>
    Private Sub DrawRingsAroundAllCompStarsExcept(ByVal StarId As String, ByVal PenWidth As Single, ByVal ScaledApertureRings_Aperture As Double, ByVal ScaledApertureRings_Gap As Double, ByVal ScaledApertureRings_Annulus As Double)
        Dim LabelPen As Pen = New Pen(Color.DarkOrange, PenWidth)

        For Each CompStar In ListOfCompStars
            If (MatchingID(StarId, CompStar)) Then
                'Comp star to be highlighted.
            Else

                Dim Catalog, ID, Chartid As String
                ExtractPhotometricCatalogAndID_ES(CompStar, Catalog, ID, Chartid)
                Paint_DrawRingsAroundOneCompStar(CompStar.X, CompStar.Y, LabelPen, ScaledApertureRings_Aperture, ScaledApertureRings_Gap, ScaledApertureRings_Annulus, Catalog & " " & ID)
            End If
        Next
        LabelPen.Dispose()
    End Sub
    ''' <summary>
    ''' Resolves an ID string to RA/Dec in degrees by checking whether mID contains each star's
    ''' converted ID, so mID may be a longer text that embeds the ID. The first hit wins. When
    ''' nothing matches, RAd and DEd keep whatever the caller passed in, so MatchingID's freshly
    ''' declared zeros mean "not found".
    ''' </summary>
    Private Sub RetrievePositionOfStarID(ByVal mID As String, ByRef RAd As Double, ByRef DEd As Double)
        If IsNothing(mIDCard) Then
            'Try in order : RefStars, CheckStar, CompStars
            For Each Refstar In ListOfRefStars
                ' Without an ID card, only the FITS file's star lists are searched, in the order
                ' reference, check, comparison.
                If mID.Contains(UCAC4IdConverter(Refstar.PCS.Id)) Then
                    RAd = Refstar.PCS.RAd : DEd = Refstar.PCS.DEd
                    Return
                End If
            Next
            For Each Checkstar In ListOfCheckStars
                If mID.Contains(UCAC4IdConverter(Checkstar.PCS.Id)) Then
                    RAd = Checkstar.PCS.RAd : DEd = Checkstar.PCS.DEd
                    Return
                End If
            Next
            For Each Compstar In ListOfCompStars
                If mID.Contains(UCAC4IdConverter(Compstar.PCS.Id)) Then
                    RAd = Compstar.PCS.RAd : DEd = Compstar.PCS.DEd
                    Return
                End If
            Next
        Else
            'Try in order : RefStars, CompStars, CheckStar
            For Each RefStar In mIDCard.ListOfRefStars
                ' With an ID card, its own stars are tried first (reference, comparison, then its
                ' single check star), and the FITS lists are used only when none of them match.
                If mID.Contains(UCAC4IdConverter(RefStar.ID)) Then
                    RAd = RefStar.RAd : DEd = RefStar.DEd
                    Return
                End If
            Next
            For Each CompStar In mIDCard.ListOfCompStars
                If mID.Contains(UCAC4IdConverter(CompStar.ID)) Then
                    RAd = CompStar.RAd : DEd = CompStar.DEd
                    Return
                End If
            Next
            If mID.Contains(UCAC4IdConverter(mIDCard.CheckStar.ID)) Then
                RAd = mIDCard.CheckStar.RAd : DEd = mIDCard.CheckStar.DEd
            Else
                For Each Refstar In ListOfRefStars
                    If mID.Contains(UCAC4IdConverter(Refstar.PCS.Id)) Then
                        RAd = Refstar.PCS.RAd : DEd = Refstar.PCS.DEd
                        Return
                    End If
                Next
                For Each Checkstar In ListOfCheckStars
                    If mID.Contains(UCAC4IdConverter(Checkstar.PCS.Id)) Then
                        RAd = Checkstar.PCS.RAd : DEd = Checkstar.PCS.DEd
                        Return
                    End If
                Next
                For Each Compstar In ListOfCompStars
                    If mID.Contains(UCAC4IdConverter(Compstar.PCS.Id)) Then
                        RAd = Compstar.PCS.RAd : DEd = Compstar.PCS.DEd
                        Return
                    End If
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns False when the ID resolves to no position, which shows up as both coordinates still
    ''' zero. A resolved position at exactly RA 0, Dec 0 is treated the same way.
    ''' </summary>
    Public Function MatchingID(ByVal StarID As String, ByVal mStar As FitsFile.PhoransoStar) As Boolean
        Dim RAd, DEd As Double
        RetrievePositionOfStarID(StarID, RAd, DEd)
        If (RAd = 0 AndAlso DEd = 0) Then Return False

        Dim SeparationArc = AngularSeparation(mStar.PCS.RAd, mStar.PCS.DEd, RAd, DEd)
        ' The comparison is strict, so a separation of exactly 0.001 does not count as a match.
        Return (SeparationArc < 0.001)  '3.6 arc sec
    End Function
    ''' <summary>
    ''' Entry point for ring painting. Nothing is drawn while a PNG is shown, and any exception is
    ''' swallowed so a failed star does not stop the paint pass.
    ''' </summary>
    Public Sub Paint_DrawRingsAroundSelectedCompStars(ByVal PM As PersistentMemory)
        Try
            If Not ShowingPngFile Then
                Dim ScaledApertureRings_Aperture As Double
                Dim ScaledApertureRings_Gap As Double
                Dim ScaledApertureRings_Annulus As Double
                ' Ring sizes are cumulative radii. For example, aperture 5, gap 3 and annulus 4
                ' give radii 5, 8 and 12, which the doubling below turns into diameters 10, 16 and
                ' 24.
                ScaledApertureRings_Aperture = PM.MainLevel.ApertureRings_Aperture
                ScaledApertureRings_Gap = ScaledApertureRings_Aperture + PM.MainLevel.ApertureRings_Gap
                ScaledApertureRings_Annulus = ScaledApertureRings_Gap + PM.MainLevel.ApertureRings_Annulus
                ScaledApertureRings_Aperture *= 2
                ScaledApertureRings_Gap *= 2
                ScaledApertureRings_Annulus *= 2

                Dim ScaledApertureRingsDiameter_ApertureX, ScaledApertureRingsDiameter_GapX, ScaledApertureRingsDiameter_AnnulusX As Double
                ' Each diameter goes through the same image-to-display mapping as star positions.
                ' Both outputs are written to one variable, so a single scaled length is kept per
                ' ring.
                ConvertNonScaledXYtoXY(ScaledApertureRings_Aperture, ScaledApertureRings_Aperture, ScaledApertureRingsDiameter_ApertureX, ScaledApertureRingsDiameter_ApertureX)
                ConvertNonScaledXYtoXY(ScaledApertureRings_Gap, ScaledApertureRings_Gap, ScaledApertureRingsDiameter_GapX, ScaledApertureRingsDiameter_GapX)
                ConvertNonScaledXYtoXY(ScaledApertureRings_Annulus, ScaledApertureRings_Annulus, ScaledApertureRingsDiameter_AnnulusX, ScaledApertureRingsDiameter_AnnulusX)

                Dim CommonLabelPenWidth As Single = PenWidthForTargetRefCheckCompStarRings
                ' At zoomed-out scales the rings are thinned by one pixel but never below 1: a
                ' width of 2 becomes 1, and a width of 1 stays 1.
                If FitsFile.ScaleFactor <= 0.75 Then
                    CommonLabelPenWidth = Max(1, CommonLabelPenWidth - 1)
                End If
                ' With no blinking mode active, all three groups are drawn. Otherwise only the
                ' first active mode, checked in the order reference, check, comparison, applies.
                ' Its group is drawn last and omits the blinking star so the blink can show it on
                ' and off.
                If (Not RefStarBlinkingMode AndAlso Not CompStarBlinkingMode AndAlso Not CheckStarBlinkingMode) Then
                    DrawRingsAroundAllRefStars(CommonLabelPenWidth, ScaledApertureRingsDiameter_ApertureX, ScaledApertureRingsDiameter_GapX, ScaledApertureRingsDiameter_AnnulusX)
                    DrawRingsAroundAllCheckStars(CommonLabelPenWidth, ScaledApertureRingsDiameter_ApertureX, ScaledApertureRingsDiameter_GapX, ScaledApertureRingsDiameter_AnnulusX)
                    DrawRingsAroundAllCompStars(CommonLabelPenWidth, ScaledApertureRingsDiameter_ApertureX, ScaledApertureRingsDiameter_GapX, ScaledApertureRingsDiameter_AnnulusX)
                Else
                    If (RefStarBlinkingMode) Then
                        DrawRingsAroundAllCheckStars(CommonLabelPenWidth, ScaledApertureRingsDiameter_ApertureX, ScaledApertureRingsDiameter_GapX, ScaledApertureRingsDiameter_AnnulusX)
                        DrawRingsAroundAllCompStars(CommonLabelPenWidth, ScaledApertureRingsDiameter_ApertureX, ScaledApertureRingsDiameter_GapX, ScaledApertureRingsDiameter_AnnulusX)
                        DrawRingsAroundAllRefStarsExcept(BlinkingRefStarId, CommonLabelPenWidth, ScaledApertureRingsDiameter_ApertureX, ScaledApertureRingsDiameter_GapX, ScaledApertureRingsDiameter_AnnulusX)
                    ElseIf (CheckStarBlinkingMode) Then
                        DrawRingsAroundAllRefStars(CommonLabelPenWidth, ScaledApertureRingsDiameter_ApertureX, ScaledApertureRingsDiameter_GapX, ScaledApertureRingsDiameter_AnnulusX)
                        DrawRingsAroundAllCompStars(CommonLabelPenWidth, ScaledApertureRingsDiameter_ApertureX, ScaledApertureRingsDiameter_GapX, ScaledApertureRingsDiameter_AnnulusX)
                        DrawRingsAroundAllCheckStarsExcept(BlinkingCheckStarId, CommonLabelPenWidth, ScaledApertureRingsDiameter_ApertureX, ScaledApertureRingsDiameter_GapX, ScaledApertureRingsDiameter_AnnulusX)
                    ElseIf (CompStarBlinkingMode) Then
                        DrawRingsAroundAllRefStars(CommonLabelPenWidth, ScaledApertureRingsDiameter_ApertureX, ScaledApertureRingsDiameter_GapX, ScaledApertureRingsDiameter_AnnulusX)
                        DrawRingsAroundAllCheckStars(CommonLabelPenWidth, ScaledApertureRingsDiameter_ApertureX, ScaledApertureRingsDiameter_GapX, ScaledApertureRingsDiameter_AnnulusX)
                        DrawRingsAroundAllCompStarsExcept(BlinkingCompStarId, CommonLabelPenWidth, ScaledApertureRingsDiameter_ApertureX, ScaledApertureRingsDiameter_GapX, ScaledApertureRingsDiameter_AnnulusX)
                    End If
                End If


                ' Both magenta pens have the same colour and width; one is used for VSX targets
                ' and the other for regular and AAVSO targets.
                Dim LabelPen As Pen = New Pen(Color.Magenta, CommonLabelPenWidth)
                Dim LabelPen_Targets As Pen = New Pen(Color.Magenta, CommonLabelPenWidth)
                Dim StarLabel As String

                ' This loop runs before StarLabel is assigned, so VSX targets get rings but no
                ' label text. These targets are placed from ImageX/ImageY rather than X/Y.
                For Each VSXTarget In ListOfVSXTargetStars
                    ' When the target-blinking flag is set, every target is left out here in all
                    ' three loops.
                    If (Not TargetStarBlinkingMode) Then
                        Paint_DrawRingsAroundOneCompStar(VSXTarget.ImageX, VSXTarget.ImageY, LabelPen, ScaledApertureRingsDiameter_ApertureX, ScaledApertureRingsDiameter_GapX, ScaledApertureRingsDiameter_AnnulusX, StarLabel)
                    End If
                Next
                For Each RegularTargetStar In ListOfRegularTargetStars
                    If (Not TargetStarBlinkingMode) Then
                        Dim Catalog, ID, RefCatalog As String
                        ExtractPhotometricCatalogAndID_ES(RegularTargetStar, Catalog, ID, RefCatalog)
                        StarLabel = Catalog & " " & ID
                        Paint_DrawRingsAroundOneCompStar(RegularTargetStar.X, RegularTargetStar.Y, LabelPen_Targets, ScaledApertureRingsDiameter_ApertureX, ScaledApertureRingsDiameter_GapX, ScaledApertureRingsDiameter_AnnulusX, StarLabel)
                    End If
                Next
                For Each AAVSOTarget In ListOfAAVSOTargetStars
                    If (Not TargetStarBlinkingMode) Then
                        Dim Catalog, ID, RefCatalog As String
                        ExtractPhotometricCatalogAndID_ES(AAVSOTarget, Catalog, ID, RefCatalog)
                        StarLabel = Catalog & " " & ID
                        Paint_DrawRingsAroundOneCompStar(AAVSOTarget.X, AAVSOTarget.Y, LabelPen_Targets, ScaledApertureRingsDiameter_ApertureX, ScaledApertureRingsDiameter_GapX, ScaledApertureRingsDiameter_AnnulusX, StarLabel)
                    End If
                Next
                LabelPen.Dispose()
                LabelPen_Targets.Dispose()
            End If

        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Draws the aperture, gap and annulus circles centred on one star, then its label. Input is in
    ''' unscaled image pixels, while the diameters must already be at display scale.
    ''' </summary>
    Private Sub Paint_DrawRingsAroundOneCompStar(ByVal ImageX As Double, ByVal ImageY As Double, ByVal mPen As Pen, ByVal ScaledApertureRings_Aperture As Double, ByVal ScaledApertureRings_Gap As Double, ByVal ScaledApertureRings_Annulus As Double, ByVal mLabel As String)
        Try
            ' A position of (0,0) is taken as "no position" and nothing is drawn.
            If (ImageX = 0 AndAlso ImageY = 0) Then Return

            ' The position goes through the two conversions in this order, the same chain the
            ' crosshair uses, so the rings line up with the displayed image.
            ConvertNonScaledXYtoZeroRotationXY(ImageX, ImageY, ImageX, ImageY)
            ConvertNonScaledXYtoXY(ImageX, ImageY, ImageX, ImageY)

            Dim GDI_Rect As Rectangle
            Dim Radius As Double = ScaledApertureRings_Aperture / 2
            ' The bounding box is centred on the star, shifted one pixel up and left, and its
            ' Double values narrow to the Integer Rectangle fields. For example, X 100 and
            ' diameter 10 give a left edge of 100-5-1 = 94 and width 10.
            GDI_Rect = New Rectangle(ImageX - Radius - 1, ImageY - Radius - 1, ScaledApertureRings_Aperture, ScaledApertureRings_Aperture)
            FitsImage_VarStarsGraphics.DrawEllipse(mPen, GDI_Rect)

            Radius = ScaledApertureRings_Gap / 2
            GDI_Rect = New Rectangle(ImageX - Radius - 1, ImageY - Radius - 1, ScaledApertureRings_Gap, ScaledApertureRings_Gap)
            FitsImage_VarStarsGraphics.DrawEllipse(mPen, GDI_Rect)

            Radius = ScaledApertureRings_Annulus / 2
            GDI_Rect = New Rectangle(ImageX - Radius - 1, ImageY - Radius - 1, ScaledApertureRings_Annulus, ScaledApertureRings_Annulus)
            FitsImage_VarStarsGraphics.DrawEllipse(mPen, GDI_Rect)

            ' Rings are still drawn when there is no label.
            If IsNothing(mLabel) OrElse mLabel = "" Then Return

            Dim StringSize As Size
            StringSize = TextRenderer.MeasureText(mLabel, FitsImage_AAVSOCompStarFont)

            Dim gdi_x As Integer = ImageX - 2
            ' The label's left edge sits 2 pixels left of the star, and its top sits 0.6 text
            ' heights below the star centre. For example, a text height of 20 puts it 12 pixels
            ' lower.
            Dim gdi_y As Integer = ImageY + 1.2 * (StringSize.Height / 2)
            ' With a PNG shown, no label is drawn.
            If (ShowingPngFile) Then
            Else
                Dim LabelBrush As Brush
                ' The label colour flips with the negative-image setting so the text contrasts
                ' with the background.
                If FitsFile.NegativeImage Then
                    LabelBrush = Brushes.White
                Else
                    LabelBrush = Brushes.Black
                End If
                FitsImage_VarStarsGraphics.DrawString(mLabel, FitsImage_AAVSOCompStarFont, LabelBrush, New Point(gdi_x, gdi_y))
            End If

        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Draws four crosshair arms from the picture-box edges towards a point, stopping L pixels
    ''' short of it so the star itself is left uncovered. Nothing is drawn when the cursor is
    ''' hidden.
    ''' </summary>
    Private Sub Paint_DrawCrossHairCursor()
        Dim L As Short
        Try
            If Not mCrossHairCursor.Visible Then Return

            ' L is the half-gap around the centre point, passed through SX together with the pen
            ' width.
            L = SX(10)
            Dim StartPoint, EndPoint As Point
            Select Case mCrossHairCursor.CursorType
                ' At the centre of the picture box. The right and bottom arms start at Width-1 and
                ' Height-1.
                Case CrossHairCursor.eCursorType.atCenter
                    '#1
                    StartPoint.X = 0
                    StartPoint.Y = Image_PB.Height / 2
                    EndPoint.X = (Image_PB.Width / 2) - L
                    EndPoint.Y = Image_PB.Height / 2
                    Dim mPenCenter As New Pen(mCrossHairCursor.Color, SX(2))
                    FitsImage_VarStarsGraphics.DrawLine(mPenCenter, StartPoint, EndPoint)

                    '#2
                    StartPoint.X = (Image_PB.Width / 2)
                    StartPoint.Y = 0
                    EndPoint.X = (Image_PB.Width / 2)
                    EndPoint.Y = (Image_PB.Height / 2) - L
                    FitsImage_VarStarsGraphics.DrawLine(mPenCenter, StartPoint, EndPoint)

                    '#3
                    StartPoint.X = (Image_PB.Width - 1)
                    StartPoint.Y = Image_PB.Height / 2
                    EndPoint.X = (Image_PB.Width / 2) + L
                    EndPoint.Y = Image_PB.Height / 2
                    FitsImage_VarStarsGraphics.DrawLine(mPenCenter, StartPoint, EndPoint)

                    '#4
                    StartPoint.X = (Image_PB.Width / 2)
                    StartPoint.Y = (Image_PB.Height - 1)
                    EndPoint.X = (Image_PB.Width / 2)
                    EndPoint.Y = (Image_PB.Height / 2) + L
                    FitsImage_VarStarsGraphics.DrawLine(mPenCenter, StartPoint, EndPoint)
                    mPenCenter.Dispose()
                Case CrossHairCursor.eCursorType.atPosition
                    Dim mX, mY As Double
                    ' At a sky position: the plate solution maps RA/Dec to image pixels, which
                    ' then pass through the same conversion chain as the rings.
                    FitsFile.Solver.RADecDegreesToPixelXY(mCrossHairCursor.RADegrees, mCrossHairCursor.DeclDegrees, mX, mY)
                    ConvertNonScaledXYtoZeroRotationXY(mX, mY, mX, mY)
                    ConvertNonScaledXYtoXY(mX, mY, mX, mY)
                    ' Points outside the picture box draw no crosshair at all rather than clipped
                    ' arms.
                    If (mX > Image_PB.Width OrElse mY > Image_PB.Height) Then Return ' Target outside of Image. Skip
                    If (mX < 0 OrElse mY < 0) Then Return ' Target outside of Image. Skip

                    '#1
                    StartPoint.X = 0
                    StartPoint.Y = mY
                    EndPoint.X = (mX - L)
                    EndPoint.Y = mY
                    Dim mPenCenter As New Pen(mCrossHairCursor.Color, SX(2))
                    FitsImage_VarStarsGraphics.DrawLine(mPenCenter, StartPoint, EndPoint)

                    '#2
                    StartPoint.X = mX
                    StartPoint.Y = 0
                    EndPoint.X = mX
                    EndPoint.Y = (mY - L)
                    FitsImage_VarStarsGraphics.DrawLine(mPenCenter, StartPoint, EndPoint)

                    '#3
                    StartPoint.X = (Image_PB.Width)
                    StartPoint.Y = mY
                    EndPoint.X = (mX + L)
                    EndPoint.Y = mY
                    FitsImage_VarStarsGraphics.DrawLine(mPenCenter, StartPoint, EndPoint)

                    '#4
                    StartPoint.X = mX
                    StartPoint.Y = (Image_PB.Height)
                    EndPoint.X = mX
                    EndPoint.Y = (mY + L)
                    FitsImage_VarStarsGraphics.DrawLine(mPenCenter, StartPoint, EndPoint)
                    mPenCenter.Dispose()
            End Select
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Arrow keys move the mouse pointer by one screen pixel for fine positioning, and the key is
    ''' consumed so no focused control receives it. All other keys go to the base form.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        ' Return True if you processed the key; False to let the system process it.
        Dim curPosition As Point = Cursor.Position
        Select Case keyData
            Case Keys.Up
                Cursor.Position = New Point(curPosition.X, curPosition.Y - 1)
                Return True
            Case Keys.Down
                Cursor.Position = New Point(curPosition.X, curPosition.Y + 1)
                Return True
            Case Keys.Left
                Cursor.Position = New Point(curPosition.X - 1, curPosition.Y)

                Return True
            Case Keys.Right
                Cursor.Position = New Point(curPosition.X + 1, curPosition.Y)

                Return True
            Case Else
                Return MyBase.ProcessCmdKey(msg, keyData)
        End Select
    End Function
    ''' <summary>
    ''' Wheel up moves the zoom combo box one entry forward, clamped to the last ZoomFactors entry.
    ''' Wheel down moves it back, clamped to 0. Changing SelectedIndex raises the combo box's change
    ''' event.
    ''' </summary>
    Private Sub ImagePB_MouseWheel(sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Image_PB.MouseWheel
        Dim eh As HandledMouseEventArgs
        ' WinForms delivers wheel events as HandledMouseEventArgs, which allows Handled to be set.
        eh = CType(e, HandledMouseEventArgs)

        If e.Delta > 0 Then
            ' At a zoom factor of 2.0, wheel up is marked handled and ignored.
            If (PhotoRT.PM.IDCard.ZoomFactor = 2.0) Then eh.Handled = True : Return
            ZoomToolStrip_Zoom_CB.SelectedIndex = Min((ZoomToolStrip_Zoom_CB.SelectedIndex + 1), ZoomFactors.Length - 1)
        Else
            ZoomToolStrip_Zoom_CB.SelectedIndex = Max((ZoomToolStrip_Zoom_CB.SelectedIndex - 1), 0)
        End If
    End Sub
    ''' <summary>
    ''' Nudges a label's top-left point so the text stays inside the picture box. X and Y are
    ''' updated in place.
    ''' </summary>
    Private Sub PositionStringInImage(ByRef X As Integer, ByRef Y As Integer, ByVal Width As Integer, ByVal Height As Integer)

        'Reposition if String extending negative X
        If (X < 0) Then
            ' A single shift right by half the width. A very negative X can stay negative.
            X = X + (Width / 2)
        End If
        'Reposition if String extending beyound Right. X
        While (X + Width > Image_PB.Width)
            ' Steps left by a quarter width until the right edge fits. For example, with a
            ' 500-pixel box, X 480 and width 80, X goes 460, 440, 420, and stops at 420 because
            ' 420+80 = 500 is not greater than 500.
            X = X - (Width / 4)
        End While
        'Reposition if String extending negative Y. 
        If (Y - Height < 0) Then
            ' If the text would start above the top edge, it is moved down by the form's Y offset
            ' plus half its height.
            Y = Y + (FitsImage_VarStarsYLocOffset + Height / 2)
        End If
    End Sub

    ''' <summary>
    ''' Handles clicks on the image. The menu visibility is refreshed first, even when a PNG is
    ''' shown.
    ''' </summary>
    Private Sub ImagePB_LeftMouseUp(sender As Object, e As MouseEventArgs) Handles Image_PB.MouseClick
        Dim XX, YY, DeepX, DeepY As Integer
        Try

            PhotoRT.UpdateMainMenuItemsVisibility()
            If ShowingPngFile Then Exit Sub

            ' A left click acts only during aperture selection. The click is mapped back to
            ' unrotated image pixels for the aperture form, and then falls through to the code
            ' below. Any other left click exits here.
            If e.Button = MouseButtons.Left AndAlso mStarApertureSelectionOngoing Then
                ConvertXYtoScaledXY(e.X, e.Y, XX, YY)
                ConvertXYtoZeroRotationXY(XX, YY, DeepX, DeepY)
                mStarApertureSelectorForm.ComputeOptimalAperture(DeepX, DeepY)
            ElseIf e.Button = MouseButtons.Left Then
                Exit Sub
            End If
            PhotoRT.ExtendedBringToFront(Me)

            If e.Button = MouseButtons.Left Then
                ' Left click: the click point goes through the same conversions and the plate
                ' solution to get RA/Dec, then the nearest catalog star within the image radius is
                ' looked up. A missing star, a star without an ID, or a failed lookup ends the
                ' handler quietly.
                ConvertXYtoScaledXY(e.X, e.Y, XX, YY)
                ConvertXYtoZeroRotationXY(XX, YY, DeepX, DeepY)
                Dim LocRAd, LocDecd As Double
                FitsFile.Solver.PixelXYtoRADecDegrees(DeepX, DeepY, LocRAd, LocDecd)

                Dim mClosestStar As New FitsFile.PhoransoStar
                Try
                    mClosestStar = FitsFile.PhotometricCatalog.FindNearestCatalogStar(LocRAd, LocDecd, FitsFile.ImageCenterRAd, FitsFile.ImageCenterDEd, FitsFile.ImageRadiusd)
                    If IsNothing(mClosestStar) OrElse IsNothing(mClosestStar.PCS.Id) Then
                        Exit Sub
                    End If
                Catch ex As Exception
                    Exit Sub
                End Try

            Else
                ' Any non-left button is passed to the right-click handler.
                ImagePB_RightMouseUp(sender, e)
            End If
        Catch ex As Exception
            PhoransothrowError(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Updates the legend and overlays as the pointer moves. The stored last position filters out
    ''' move events that repeat the same point.
    ''' </summary>
    Private Sub ImagePB_MouseMove(sender As Object, e As MouseEventArgs) Handles Image_PB.MouseMove
        Try
            If ShowingPngFile Then Exit Sub
            If MousePositionX = e.X AndAlso MousePositionY = e.Y Then Exit Sub
            MousePositionX = e.X : MousePositionY = e.Y

            UpdateLegendWhileMouseMoves(sender, e)
            If ApertureToolFormVisible Then

                ' While the aperture tool is visible, the flag and the scaled pointer position
                ' tell the paint code to draw rings at the pointer, and Invalidate triggers that
                ' repaint.
                DrawApertureRingsOnly = True
                ConvertXYtoScaledXY(e.X, e.Y, ApertureRingsX, ApertureRingsY)

                Image_PB_Invalidate()
            Else
                DrawApertureRingsOnly = False
            End If
            If (OpenedInTransientSearchMode) Then
                ' In synced transient mode this form becomes the cursor owner, and each other
                ' transient-mode form gets the same picture-box-relative point. The Else branch
                ' repaints this form itself, because it is the only transient-mode form that
                ' reaches it.
                If (TransientCursorSynced) Then
                    OwnerOfSyncedTransientCursor = Me
                    For Each frm As IDCardForm In My.Application.OpenForms.OfType(Of IDCardForm)()
                        If frm IsNot Me AndAlso frm.OpenedInTransientSearchMode Then
                            frm.UpdateTransientCursorPosition(e.Location)
                        Else
                            If (frm.OpenedInTransientSearchMode) Then frm.Image_PB.Invalidate()
                        End If
                    Next
                Else
                    ' When not synced, only the other transient-mode forms are repainted.
                    For Each frm As IDCardForm In My.Application.OpenForms.OfType(Of IDCardForm)()
                        If frm IsNot Me AndAlso frm.OpenedInTransientSearchMode Then frm.Image_PB.Invalidate()
                    Next
                End If
            End If

        Catch ex As Exception
            PhoransothrowError(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Called by the form that owns the synced cursor. It stores the point for the next paint and
    ''' requests a repaint.
    ''' </summary>
    Public Sub UpdateTransientCursorPosition(ByVal targetPoint As Point)
        TransientCursorSyncedPoint = targetPoint
        Image_PB.Invalidate()
    End Sub
    ''' <summary>
    ''' When the pointer leaves the image, the cursor is reset, every position and photometry status
    ''' label is cleared, and the star tooltip is hidden. Nothing changes while a PNG is shown.
    ''' </summary>
    Private Sub ImagePB_MouseLeaving(sender As Object, e As EventArgs) Handles Image_PB.MouseLeave
        Try
            If ShowingPngFile Then Exit Sub
            Me.Cursor = Cursors.Default
            XY_TSL.Text = "" : RADEC_TSL.Text = "" : INT_TSL.Text = "" : V_TSL.Text = "" : BMV_TSL.Text = "" : SNR_TSL.Text = "" : HFD_TSL.Text = ""
            StarToolTip.Hide()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Handles the Leave event, which fires when focus moves off the picture box, not when the
    ''' pointer leaves it, and hides the star tooltip.
    ''' </summary>
    Private Sub ImagePB_LostFocus(sender As Object, e As EventArgs) Handles Image_PB.Leave
        Try
            StarToolTip.Hide()
        Catch ex As Exception
        End Try
    End Sub
End Class
