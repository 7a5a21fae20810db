' Sizes and places the ID card form's panels for three stages (AAVSO chart loaded, FITS image
' loaded, comparison stars chosen), keeps the comparison star lists and combo boxes in step with
' each AAVSO star's Usage code, converts between displayed positions and FITS pixels, and runs the
' plate solve pipeline. The codes "R", "C" and "Chk" written by CompStarSetUsage are read back by
' FillComparisonStarsDropDownLists, which then moves the form to the ComparisonStarsSelected
' status. The scale step (ConvertXYtoScaledXY) and the rotation step are separate, and
' GetImageValue applies only the rotation step, so it expects a position already divided by the
' scale. Option Compare Text makes each = and <> between strings in this file case-insensitive, so
' "chk" matches "Chk".
Option Compare Text

Imports System.Net.Mail
Imports System.Security.Cryptography
Imports Accord.Math
Imports Accord.Statistics
Imports MathNet.Numerics.Statistics
Imports Microsoft.WindowsAPICodePack.Dialogs
Imports Newtonsoft.Json
Imports ScottPlot
Imports ScottPlot.Colormaps
Imports ScottPlot.Drawing
Imports ScottPlot.Plottable

Partial Public Class IDCardForm
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Puts Identify_GB below SelectReferenceImage_GB and the image panel right of
    ''' StarIdentification_GB, with the zoom strip under the image, and sizes the form to fit those
    ''' two panels. The first call adds ExtraHeight and ExtraWidth and records the result as
    ''' MinimumSize, MinWidth and MinHeight. Later calls only cut the size back to those values and
    ''' never enlarge it.
    ''' </summary>
    Private Sub UpdateGeometry_AAVSOChartLoadCompleted()
        Identify_GB.Top = SelectReferenceImage_GB.Top + SelectReferenceImage_GB.Height + HeightBetweenPanels
        ' The gap left between Identify_GB and Comment_GB holds TargetStarBmV_GB plus one spacing
        ' on each side.
        Comment_GB.Top = Identify_GB.Top + Identify_GB.Height + HeightBetweenPanels + TargetStarBmV_GB.Height + HeightBetweenPanels
        Image_Pnl.Top = 0
        Image_Pnl.Left = StarIdentification_GB.Left + StarIdentification_GB.Width + WidthBetweenPanels
        Image_Pnl.Width = SX(360)
        Image_Pnl.Height = SY(580)
        Zoom_Pnl.Top = Image_Pnl.Top + Image_Pnl.Height
        Zoom_Pnl.Left = Image_Pnl.Left
        Zoom_Pnl.Height = Zoom_TS.Height
        Status_Pnl.Top = Comment_GB.Top + Comment_GB.Height + HeightBetweenPanels
        Height = Image_Pnl.Height + Zoom_Pnl.Height
        Width = StarIdentification_GB.Left + StarIdentification_GB.Width + WidthBetweenPanels + Image_Pnl.Width
        FormBorderStyle = FormBorderStyle.Sizable
        MinimizeBox = True
        MaximizeBox = False
        If FirstTimeMinWidthHeight Then
            Height += ExtraHeight
            Width += ExtraWidth
            MinimumSize = New Size(Width, Height)
            MinWidth = Width
            MinHeight = Height
            FirstTimeMinWidthHeight = False
        Else
            If Height > MinHeight Then Height = MinHeight
            If Width > MinWidth Then Width = MinWidth
        End If
    End Sub


    ''' <summary>
    ''' Same layout as the AAVSO chart case, but the image panel is wider and the legend and overlay
    ''' panels sit between the image and the zoom strip. The zoom strip's top is therefore the sum
    ''' of the three heights above it. The form is trimmed by SY(15) and SX(10), and on the first
    ''' call its height gets twice ExtraHeight plus SY(10).
    ''' </summary>
    Private Sub UpdateGeometry_FitsImageLoadCompleted()
        Identify_GB.Top = SelectReferenceImage_GB.Top + SelectReferenceImage_GB.Height + HeightBetweenPanels
        Comment_GB.Top = Identify_GB.Top + Identify_GB.Height + HeightBetweenPanels + TargetStarBmV_GB.Height + HeightBetweenPanels
        Image_Pnl.Top = 0
        Image_Pnl.Left = StarIdentification_GB.Left + StarIdentification_GB.Width + WidthBetweenPanels
        Image_Pnl.Width = SX(560)
        Image_Pnl.Height = SY(580)
        Legend_Pnl.Top = Image_Pnl.Top + Image_Pnl.Height
        Legend_Pnl.Left = Image_Pnl.Left
        Overlay_Pnl.Top = Legend_Pnl.Top + Legend_Pnl.Height
        Overlay_Pnl.Left = Legend_Pnl.Left
        Zoom_Pnl.Top = Image_Pnl.Top + Image_Pnl.Height + Legend_Pnl.Height + Overlay_Pnl.Height
        Zoom_Pnl.Left = Image_Pnl.Left
        Zoom_Pnl.Height = Zoom_TS.Height
        Status_Pnl.Top = Comment_GB.Top + Comment_GB.Height + HeightBetweenPanels
        Height = Image_Pnl.Height + Legend_Pnl.Height + Overlay_Pnl.Height + Zoom_Pnl.Height - SY(15)
        Width = StarIdentification_GB.Left + StarIdentification_GB.Width + WidthBetweenPanels + Image_Pnl.Width - SX(10)
        FormBorderStyle = FormBorderStyle.Sizable
        MinimizeBox = True
        MaximizeBox = False
        ' Initialized stays False while the sizes change and is set back to True only at the end,
        ' so any code that tests it sees the form as not ready in between.
        Initialized = False
        If FirstTimeMinWidthHeight Then
            Height += ExtraHeight * 2 + SY(10)
            Width += ExtraWidth
            MinimumSize = New Size(Width, Height)
            MinWidth = Width
            MinHeight = Height
            FirstTimeMinWidthHeight = False
        Else
            If Height > MinHeight Then Height = MinHeight
            If Width > MinWidth Then Width = MinWidth
        End If
        ' The AAVSO comparison star selector button is hidden once a FITS image is shown.
        ShowAAVSOCompStarSelector_Btn.Visible = False
        Initialized = True
    End Sub


    ''' <summary>
    ''' For a PNG file the buttons go under Comment_GB and the clone button is hidden; otherwise
    ''' they go under SolverResults_GB. The status panel then moves below the buttons.
    ''' </summary>
    Private Sub UpdateGeometry_ComparisonStarsSelected()
        If ShowingPngFile Then
            Buttons_Pnl.Top = Comment_GB.Top + Comment_GB.Height + HeightBetweenPanels
            CloneIDCard_Btn.Visible = False
        Else
            Buttons_Pnl.Top = SolverResults_GB.Top + SolverResults_GB.Height + HeightBetweenPanels
        End If
        Buttons_Pnl.Left = Identify_GB.Left
        Buttons_Pnl.Width = Identify_GB.Width
        Buttons_Pnl.BringToFront()
        Status_Pnl.Top = Buttons_Pnl.Top + Buttons_Pnl.Height + HeightBetweenPanels
        ' Centres Save_Btn in the panel. For example, a panel width of 300 and a button width of
        ' 80 give Left = 150 - 40 = 110.
        Save_Btn.Left = CInt(Buttons_Pnl.Width / 2 - Save_Btn.Width / 2)
        ' Pressing Enter on the form now clicks Save_Btn.
        AcceptButton = Save_Btn
    End Sub

    Public Sub Image_PB_Invalidate()
        Image_PB.Invalidate()
    End Sub

    ''' <summary>
    ''' Sets one star's Usage code, looked up by PCS.Id. For "Chk", the first star already holding
    ''' "Chk" is cleared first, so repeated calls move the check role instead of adding to it. If no
    ''' star has the id, Find returns Nothing, the assignment throws and the Catch hides the error.
    ''' By then a previous check star has already lost its code.
    ''' </summary>
    Public Sub CompStarSetUsage(ByVal mAuid As String, ByVal mUsage As String)
        Try
            Dim ps As FitsFile.PhoransoStar
            If mUsage = "Chk" Then
                ps = ListOfAAVSOCompStars.Find(Function(s As FitsFile.PhoransoStar) s.Usage = "Chk") '3/13
                If IsNothing(ps) = False Then
                    ps.Usage = ""
                End If
            End If
            ps = ListOfAAVSOCompStars.Find(Function(s As FitsFile.PhoransoStar) s.PCS.Id = mAuid)
            ps.Usage = mUsage
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds ListOfRefStars, ListOfCompStars and ListOfCheckStars from the Usage codes and
    ''' re-enables each star that is picked. The ids go into new string lists that are bound to the
    ''' combo boxes. Only the first "Chk" star is taken. An error before the binding leaves the
    ''' combo boxes and FormStatus unchanged.
    ''' </summary>
    Public Sub FillComparisonStarsDropDownLists()
        Try
            Me.Invalidate()
            ListOfRefStars.Clear()
            ListOfCompStars.Clear()
            ListOfCheckStars.Clear()
            Dim RefStars As New List(Of String)
            Dim CompStars As New List(Of String)
            For Each ps As FitsFile.PhoransoStar In (From s In ListOfAAVSOCompStars Where s.Usage = "R")
                ps.Disabled = False
                RefStars.Add(ps.PCS.Id)
                ListOfRefStars.Add(ps)
            Next
            For Each ps As FitsFile.PhoransoStar In (From s In ListOfAAVSOCompStars Where s.Usage = "C")
                ps.Disabled = False
                CompStars.Add(ps.PCS.Id)
                ListOfCompStars.Add(ps)
            Next
            ' This has its own Try so that a missing check star does not stop the combo boxes from
            ' being filled. In that case CheckStar_TB is left empty.
            Try
                CheckStar_TB.Text = ""
                Dim ps As FitsFile.PhoransoStar
                ps = ListOfAAVSOCompStars.Find(Function(s As FitsFile.PhoransoStar) s.Usage = "Chk") '3/13
                CheckStar_TB.Text = ps.PCS.Id
                ps.Disabled = False
                ListOfCheckStars.Add(ps)
            Catch ex As Exception
            End Try
            ' Each call binds fresh lists, which replaces the previous items. FormStatus is set
            ' before UpdateForm, so that call sees the new status.
            RefStars_CB.DataSource = RefStars
            CompStars_CB.DataSource = CompStars
            FormStatus = eFormStatus.ComparisonStarsSelected
            UpdateForm()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Copies the star name into TargetStar_TB and appends a star built from the RA and DEC boxes,
    ''' both converted to degrees. Each call appends another entry. If parsing throws, the name is
    ''' already copied but nothing is appended.
    ''' </summary>
    Private Sub FillTargetStarsBox()
        Try
            TargetStar_TB.Text = StarName_TB.Text
            Dim ps As New FitsFile.PhoransoStar
            ps.RAd = ConvertSpaceDelimitedRAtoDegrees(DelimitRADecStringBySpaces(RA_TB.Text))
            ps.DEd = ConvertSpaceDelimitedDECtoDegrees(DelimitRADecStringBySpaces(DEC_TB.Text))
            ' The same degrees are stored on the star and on its PCS, so code reading either one
            ' gets the same position.
            ps.PCS.RAd = ps.RAd
            ps.PCS.DEd = ps.DEd
            ListOfRegularTargetStars.Add(ps)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Empties the check star box and both combo boxes, and clears the Usage code of every AAVSO
    ''' comparison star. If the selector form is shown, its grid is redrawn so it reflects the
    ''' cleared codes. ListOfRefStars, ListOfCompStars and ListOfCheckStars are left as they were.
    ''' </summary>
    Private Sub ClearComparisonStarsDropDownList()
        Try
            CheckStar_TB.Text = "" '3/10/23
            ' DataSource is set to Nothing first because WinForms throws when Items is changed on
            ' a bound ComboBox.
            RefStars_CB.DataSource = Nothing '3/13/23
            CompStars_CB.DataSource = Nothing '3/13/23
            RefStars_CB.Items.Clear()
            CompStars_CB.Items.Clear()
            For Each ps As FitsFile.PhoransoStar In ListOfAAVSOCompStars
                ps.Usage = ""
            Next
            If mAAVSOCompStarSelectorFormVisible Then
                mAAVSOCompStarSelectorForm.DGV_UpdateCells()
                mAAVSOCompStarSelectorForm.DGV.Refresh()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The smaller the display scale, the larger the pixel radius: 0.25 gives SX(9) and 1.0 gives
    ''' SX(3). Matching is exact, so a scale such as 0.3 or 0.8 hits no case and the function
    ''' returns 0.
    ''' </summary>
    Private Function ScaledMinDistancePix() As Double
        Select Case FitsFile.ScaleFactor
            Case 0.25
                Return SX(9)
            Case 0.37
                Return SX(8)
            Case 0.5
                Return SX(7)
            Case 0.62
                Return SX(6)
            Case 0.75
                Return SX(5)
            Case 0.87
                Return SX(4)
            Case 1.0
                Return SX(3)
            Case Is > 1
                Return SX(2)
        End Select
    End Function

    Private Function ScaledMinDistanceDeg() As Double 'This is the radius of the circle about the mouse targetbox
        If ScaledMinDistanceDegHasBeenCalculated Then
            If ScaledMinDistanceDeg <> Nothing Then
                Return ScaledMinDistanceDeg
            End If
        End If
        ScaledMinDistanceDegHasBeenCalculated = True
        ' Converts the pixel radius to degrees through the arcseconds per pixel. For example, 1.5
        ' arcsec per pixel and a radius of 7 give 10.5 / 3600 = 0.0029167 degrees.
        ScaledMinDistanceDegCalculated = (FitsFile.Solver.ImageScaleArcSec() * ScaledMinDistancePix()) / 60 / 60
        Return ScaledMinDistanceDegCalculated
    End Function

    ''' <summary>
    ''' Maps a position on the scaled display to full-image pixels by dividing by ScaleFactor. For
    ''' example, a ScaleFactor of 0.5 turns (100, 40) into (200, 80).
    ''' </summary>
    Public Sub ConvertXYtoScaledXY(ByVal MouseX As Double, ByVal MouseY As Double, ByRef ImageX As Double, ByRef ImageY As Double)
        ImageX = MouseX * (1 / FitsFile.ScaleFactor)
        ImageY = MouseY * (1 / FitsFile.ScaleFactor)
    End Sub


    ''' <summary>
    ''' The inverse of ConvertXYtoScaledXY: it multiplies by ScaleFactor, so (200, 80) at 0.5 gives
    ''' back (100, 40).
    ''' </summary>
    Private Sub ConvertNonScaledXYtoXY(ByVal MouseX As Double, ByVal MouseY As Double, ByRef ImageX As Double, ByRef ImageY As Double)
        ImageX = MouseX / (1 / FitsFile.ScaleFactor)
        ImageY = MouseY / (1 / FitsFile.ScaleFactor)
    End Sub


    ''' <summary>
    ''' Only 0, 90, 180 and -90 are handled. Any other angle leaves both ByRef outputs untouched. The
    ''' displayed pixels count from 0, the result in FITS pixels from 1, as the extracted stars and the
    ''' WCS count them. At 90, a displayed (x, y) becomes (y + 1, HeaderHeight - x).
    ''' </summary>
    Private Sub ConvertXYtoZeroRotationXY(ByVal ImageX As Double, ByVal ImageY As Double, ByRef XZeroRot As Double, ByRef YZeroRot As Double)
        Select Case FitsFile.RotationAngle
            Case 0
                XZeroRot = ImageX + 1
                YZeroRot = ImageY + 1
            Case 90
                XZeroRot = ImageY + 1
                YZeroRot = FitsFile.HeaderHeight - ImageX
            Case 180
                ' At 180 both axes are mirrored with no added 1. With HeaderWidth 1000, displayed
                ' x 0 becomes 1000 and x 999 becomes 1.
                XZeroRot = FitsFile.HeaderWidth - ImageX
                YZeroRot = FitsFile.HeaderHeight - ImageY
            Case -90
                ' At -90, with HeaderWidth 1000, a displayed (10, 20) becomes (980, 11).
                XZeroRot = FitsFile.HeaderWidth - ImageY
                YZeroRot = ImageX + 1
        End Select
    End Sub


    ''' <summary>
    ''' This undoes ConvertXYtoZeroRotationXY for each handled angle but for the count from 1, which
    ''' the drawings take off (their rings start one pixel up and left). At 90, (a, b) becomes
    ''' (HeaderHeight - b, a). Other angles leave the outputs untouched.
    ''' </summary>
    Private Sub ConvertNonScaledXYtoZeroRotationXY(ByVal ImageX As Double, ByVal ImageY As Double, ByRef XZeroRot As Double, ByRef YZeroRot As Double)
        Select Case FitsFile.RotationAngle
            Case 0
                XZeroRot = ImageX
                YZeroRot = ImageY
            Case 90
                XZeroRot = FitsFile.HeaderHeight - ImageY
                YZeroRot = ImageX
            Case 180
                XZeroRot = FitsFile.HeaderWidth - ImageX
                YZeroRot = FitsFile.HeaderHeight - ImageY
            Case -90
                ' At -90, (a, b) becomes (b, HeaderWidth - a). For example, (980, 11) with
                ' HeaderWidth 1000 gives (11, 20), one off in x from the displayed (10, 20) that
                ' produced it.
                XZeroRot = ImageY
                YZeroRot = FitsFile.HeaderWidth - ImageX
        End Select
    End Sub

    ''' <summary>
    ''' Any failure, such as a position outside the image, returns -1. So does a rotation angle that
    ''' is not handled, because the outputs stay at their initial zero, before the first FITS pixel.
    ''' </summary>
    Public Function GetImageValue(ImageX As Double, ImageY As Double) As Double
        ' Both outputs start at 0, which is what an unhandled rotation angle leaves them at.
        Dim XZeroRotation As Double
        Dim YZeroRotation As Double
        Try
            ConvertXYtoZeroRotationXY(ImageX, ImageY, XZeroRotation, YZeroRotation)
            ' CInt rounds half to even, so 2.5 reads pixel 2 and 3.5 reads pixel 4. The image array
            ' counts from 0, the FITS pixels from 1.
            Return FitsFile.GetImageValueDouble(CInt(XZeroRotation) - 1, CInt(YZeroRotation) - 1)
        Catch ex As Exception
            Return -1
        End Try
    End Function


    ''' <summary>
    ''' Runs the steps in a fixed order, each needing the one before: solve, load extracted stars,
    ''' compute RA/Dec, match catalog stars, then VSX, then AAVSO comparison stars, then optionally
    ''' the ID card. Any failure up to the catalog match writes a status line, restores the cursor,
    ''' shows a message box unless in photometry or batch mode, and returns False. After that point,
    ''' failures are only reported and the function returns True.
    ''' </summary>
    Private Function PlateSolveFitsImageExtractStarsAndLoadCatalogInfo(Optional ByVal LoadIDCardToo As Boolean = False) As Boolean
        Try
            WaitCursor(True)
            My.Forms.PhotoRT.WriteStatus(Me, "Solving FITS file ...", False, 1)
            ' The same PM is passed again to ComputeRaDecOfExtractedStars and
            ' BuildListOfMatchedStars.
            FitsFile.PM = My.Forms.PhotoRT.PM
            MemoryFolder_SkipCalibrationMode(True) 'Set this to true for calibration mode stuff - extract stars etc created files are saved to the hard drive (and not just in memory)
            Dim MySolveGood As Boolean = FitsFile.Solve(Me)
            If MySolveGood Then
                My.Forms.PhotoRT.WriteStatus(Me, "Extracting stars ...", False, 1)
                WaitCursor(True)
                MySolveGood = FitsFile.LoadExtractedStars()
            Else
                ' String.Contains is case-sensitive whatever Option Compare says. A message
                ' "Error: timeout" therefore gets the prefix and becomes "Solver error - Error:
                ' timeout".
                If Not FitsFile.SolveError.Contains("error") Then
                    FitsFile.SolveError = "Solver error - " & FitsFile.SolveError
                End If
                My.Forms.PhotoRT.WriteStatus(Me, FitsFile.SolveError, False, 1)
                WaitCursor(False)
                If Not FitsFile.PhotometryMode Then
                    If Not My.Forms.PhotoRT.BatchMode Then
                        MsgBox(FitsFile.SolveError, MsgBoxStyle.Critical, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                    End If
                End If
                Return False
            End If

            If MySolveGood Then
                My.Forms.PhotoRT.WriteStatus(Me, "Computing coordinates ...", False, 1)
                WaitCursor(True)
                ' DSS images skip the RA/Dec computation, and that step counts as a success.
                If IsDSSimage(FitsFile.FileName) Then
                    MySolveGood = True
                Else
                    MySolveGood = FitsFile.ComputeRaDecOfExtractedStars(My.Forms.PhotoRT.PM)
                End If
            Else
                My.Forms.PhotoRT.WriteStatus(Me, "Star extraction failed", False, 1)
                WaitCursor(False)
                If Not FitsFile.PhotometryMode Then
                    If Not My.Forms.PhotoRT.BatchMode Then
                        MsgBox("Star extraction failed", MsgBoxStyle.Critical, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                    End If
                End If
                Return False
            End If

            If MySolveGood Then
                WaitCursor(True)
                My.Forms.PhotoRT.WriteStatus(Me, "Retrieving catalog info ...", False, 1)
                MySolveGood = FitsFile.BuildListOfMatchedStars(My.Forms.PhotoRT.PM)
            Else
                ' The message includes SolveError only when it is set and not empty. Both branches
                ' then fall through to the Return False below.
                If IsSomething(FitsFile.SolveError) AndAlso FitsFile.SolveError <> "" Then
                    My.Forms.PhotoRT.WriteStatus(Me, "Coordinates calculation failed: " & FitsFile.SolveError, False, 1)
                    WaitCursor(False)
                    If Not FitsFile.PhotometryMode Then
                        If Not My.Forms.PhotoRT.BatchMode Then
                            MsgBox("Coordinates calculation failed: " & FitsFile.SolveError, MsgBoxStyle.Critical, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                        End If
                    End If
                    Return False
                Else
                    My.Forms.PhotoRT.WriteStatus(Me, "Coordinates calculation failed", False, 1)
                    WaitCursor(False)
                    If Not FitsFile.PhotometryMode Then
                        If Not My.Forms.PhotoRT.BatchMode Then
                            MsgBox("Coordinates calculation failed", MsgBoxStyle.Critical, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                        End If
                    End If
                End If
                Return False
            End If


            If MySolveGood Then
                WaitCursor(True)
                My.Forms.PhotoRT.WriteStatus(Me, "Retrieving VSX info ...", False, 1)
                ReportProgress("Retrieving VSX info...")
                MySolveGood = RetrieveVSXVarsInFOV()
            Else
                My.Forms.PhotoRT.WriteStatus(Me, "Catalog info retrieval failed", False, 1)
                WaitCursor(False)
                If Not FitsFile.PhotometryMode Then
                    If Not My.Forms.PhotoRT.BatchMode Then
                        MsgBox(FitsFile.SolveError, MsgBoxStyle.Critical, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                    End If
                End If
                Return False
            End If

            ' A VSX failure does not stop the pipeline; the AAVSO comparison stars are still
            ' loaded.
            If MySolveGood = False Then
                My.Forms.PhotoRT.WriteStatus(Me, "VSX Star info retrieval failed", False, 1)
                WaitCursor(False)
                ReportProgress("")
                If Not FitsFile.PhotometryMode Then
                    If Not My.Forms.PhotoRT.BatchMode Then
                        MsgBox("VSX Star info retrieval failed", MsgBoxStyle.Critical, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                    End If
                End If
            End If

            WaitCursor(True)
            If MySolveGood Then
                My.Forms.PhotoRT.WriteStatus(Me, "VSX Star info retrieved", False, 1)
            End If
            ' The cursor is set again because the VSX failure branch turned it off.
            WaitCursor(True)
            ReportProgress("Load AAVSO comp stars...")
            ' This overwrites MySolveGood, so the VSX result no longer affects anything after this
            ' point.
            MySolveGood = RetrieveAAVSOCompStars()
            If MySolveGood Then
                My.Forms.PhotoRT.WriteStatus(Me, "AAVSO Comparison stars info retrieved", False, 1)
            Else
                My.Forms.PhotoRT.WriteStatus(Me, "AAVSO Comparison stars info retrieval failed", False, 1)
                WaitCursor(False)
                If Not FitsFile.PhotometryMode Then
                    If Not My.Forms.PhotoRT.BatchMode Then
                        MsgBox("AAVSO Comparison stars info retrieval failed", MsgBoxStyle.Critical, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                    End If
                End If
            End If

            ' CatalogsLoaded is set even when the VSX or AAVSO retrieval failed.
            CatalogsLoaded = True

            If LoadIDCardToo Then
                WaitCursor(True)
                ReportProgress("Loading ID Card...")
                My.Forms.PhotoRT.WriteStatus(Me, "Retrieving ID Card ...", False, 1)
                Dim Good = LoadIDCard()
                If Good Then
                    ' The XY positions of the reference, check and comparison stars are computed
                    ' only after the ID card has loaded.
                    CalculateXYCoordsOfRefCheckCompStars()
                End If
                MySolveGood = If(MySolveGood = False, False, Good)
                My.Forms.PhotoRT.WriteStatus(Me, "", False, 1)
                ReportProgress(" ")
                WaitCursor(False)
            End If

            Return True

        Catch ex As Exception
            ' Any exception restores the cursor and returns False, without a status line or
            ' message box.
            WaitCursor(False)
            Return False
        End Try
    End Function


End Class
