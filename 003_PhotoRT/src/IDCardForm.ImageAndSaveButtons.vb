' Handles the buttons of the ID card form that load an image, pick comparison stars and save the
' card. The image comes from one of three sources: a downloaded AAVSO chart PNG, a local FITS
' file, or a downloaded DSS image. The ShowingPngFile flag decides whether PngFile or FitsFile is
' the active image, and the centering, saving and picture-writing code branches on it.
' ListOfAAVSOCompStars is filled by the AAVSO lookups and read by the selector, by the FITS path
' (which sets pixel positions after plate solving) and by saving. Option Compare Text makes the =
' and <> string comparisons in this file case-insensitive.
Option Compare Text

Imports Microsoft.WindowsAPICodePack.Shell
Imports System.Runtime.InteropServices
Imports SkiaSharp.HarfBuzz
Imports System.ComponentModel
Imports System.IO
Imports System.Math

Partial Public Class IDCardForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Downloads the AAVSO chart for the star in StarName_TB, shows it as the active image and
    ''' fills ListOfAAVSOCompStars with a second lookup that skips the download. Any exception only
    ''' restores the cursor.
    ''' </summary>
    Private Sub LoadAAVSOChart_Btn_Click(sender As Object, e As EventArgs) Handles LoadAAVSOChart_Btn.Click

        Try
            PhotoRT.WriteStatus(Me, "")
            ' The status moves back to a load-started state only while identification is
            ' incomplete, so an already identified star keeps its completed status through the
            ' reload.
            If FormStatus <> eFormStatus.StarIdentificationCompleted Then
                Me.FormStatus = eFormStatus.AAVSOChartLoadStarted
                Me.UpdateForm()
            End If
            Me.ClearComparisonStarsDropDownList()
            ' This exit comes before WaitCursor(True), so there is no cursor to restore.
            If Not InternetOK() Then
                MsgBox("No Internet connection found", MsgBoxStyle.Exclamation, "Cannot download AAVSO chart")
                Exit Sub
            End If
            WaitCursor(True)
            PhotoRT.WriteStatus(Me, "Downloading AAVSO chart of " + StarName_TB.Text + " ...")
            Dim DownloadFile As String = ""
            ' Non-numeric FOV text makes CType throw, and the outer Catch only resets the cursor,
            ' so the click then ends with no message.
            Dim FOV As Integer = CType(AAVSOChartFOV_TB.Text, Integer)
            Dim Count As Int16 = 0
            Dim UID, ChartId, ChartJpeg, ChartPng, Fov1 As String
            Dim Success As Boolean = AAVSO_GetUIDChartId(StarName_TB.Text, UID, ChartId, ChartJpeg, ChartPng, Fov1, ListOfAAVSOCompStars, DownloadFile, FOV, False)
            ' The lookup is retried at most once. Count is 0 before the first call, becomes 1
            ' before the retry, and the loop then ends whatever the result.
            Do Until Success OrElse Count >= 1
                Count += 1
                Success = AAVSO_GetUIDChartId(StarName_TB.Text, UID, ChartId, ChartJpeg, ChartPng, Fov1, ListOfAAVSOCompStars, DownloadFile, FOV, False)
            Loop
            ' Only the outcome of this download decides which branch runs below.
            Success = AAVSO_DownloadChartAsPng(ChartJpeg)
            PhotoRT.WriteStatus(Me, "")
            If Not Success Then
                MsgBox("Could not download AAVSO chart", MsgBoxStyle.Exclamation, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion())
                WaitCursor(False)
            Else
                ' The flag is set before loading so that other routines treat PngFile as the
                ' image. It is cleared again if the load fails.
                ShowingPngFile = True
                ' The same negative, rotation, zoom and contrast settings are applied as on the
                ' DSS path, so both image sources display alike.
                Me.PngFile.Init(PhotoRT.PM.IDCard.NegativeImage, PhotoRT.PM.IDCard.RotationAngle, PhotoRT.PM.IDCard.ZoomFactor, PhotoRT.PM.IDCard.ContrastFactor)
                Success = Me.PngFile.LoadImageFromFile(PhotoRT.AAVSOChartDownloadFile)
                If Not Success Then
                    MsgBox("AAVSO chart download failed", MsgBoxStyle.Exclamation, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion())
                    PhotoRT.WriteStatus(Me, "")
                    ShowingPngFile = False
                    WaitCursor(False)
                    Exit Sub
                End If
                PhotoRT.WriteStatus(Me, "Retrieving AAVSO comparison stars...")
                ' Nothing is passed for the output slots that aren't needed. The compstar list and
                ' DownloadFile still receive the results.
                Success = AAVSO_GetUIDChartId(StarName_TB.Text, Nothing, Nothing, AAVSOChartId_TB.Text, Nothing, Nothing, ListOfAAVSOCompStars,
                                              DownloadFile, 0, True)  'Here we call the routine one more time, but set the Skip_DownLoadChartAsPng to true.
                If Not Success Then
                    Dim Answer As Microsoft.VisualBasic.MsgBoxResult =
                        MsgBox("Could not retrieve AAVSO comparison stars. Continue?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.Critical, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion())
                    ' No closes the whole form. Yes goes on with whatever the list holds, which
                    ' may be empty.
                    If Answer = vbNo Then
                        Me.Close()
                        Exit Sub
                    Else
                        Success = True
                    End If
                End If
                Me.FormStatus = eFormStatus.AAVSOChartLoadCompleted
                Me.FillTargetStarsBox()
                Me.PngFile.CreateFastBitmapImage()
                ' On the first load Image is Nothing, so Dispose throws and the exception is
                ' ignored here.
                Try
                    Me.Image_PB.Image.Dispose()
                Catch ex As Exception
                    'do nothing
                End Try
                ' AutoSize with a top-left anchor lets the PictureBox grow to the bitmap's size
                ' while the panel supplies scrollbars.
                Image_Pnl.AutoScroll = True
                Image_PB.AutoSize = True
                Me.Image_PB.Anchor = AnchorStyles.Top Or AnchorStyles.Left
                Me.Image_PB.Left = 0
                Me.Image_PB.Top = 0
                Me.Image_PB.Image = Me.PngFile.mFastBitMap.BaseBitmap
                WaitCursor(True)
                If ListOfAAVSOCompStars.Count = 0 Then
                    PhotoRT.WriteStatus(Me, "WARNING: there are no AAVSO compstars for " + StarName_TB.Text)
                    ShowAAVSOCompStarSelector_Btn.Enabled = False
                End If
                LoadIDCard()
                PhotoRT.WriteStatus(Me, "Press the 'Select AAVSO compstars' button to start selecting Ref-Check-Comp stars")
                ShowAAVSOCompStarSelector_Btn.Enabled = True
                Me.UpdateForm()
                ' This runs after UpdateForm so the scroll reset applies to the final layout.
                PutScrollBarsAtTopLeft()
                Application.DoEvents()
                WaitCursor(False)
            End If
            WaitCursor(False)
        Catch ex As Exception
            WaitCursor(False)
        End Try
    End Sub

    ''' <summary>
    ''' Resets the image panel's scroll offsets to their minimum, so the top-left corner of the
    ''' image is shown.
    ''' </summary>
    Public Sub PutScrollBarsAtTopLeft()
        Me.Image_Pnl.HorizontalScroll.Value = Me.Image_Pnl.HorizontalScroll.Minimum
        Me.Image_Pnl.VerticalScroll.Value = Me.Image_Pnl.VerticalScroll.Minimum
        Me.Image_Pnl.VerticalScroll.Value = Me.Image_Pnl.VerticalScroll.Minimum
    End Sub

    ''' <summary>
    ''' Scrolls the image panel so that its virtual scroll area is centred in the visible client
    ''' area. Errors are ignored.
    ''' </summary>
    Public Overridable Sub PutImageAtCenterOfScrollBars()
        'Put the XY-center of the image at the XYcenter of the screenpanel. This can work only is some padding is allowed, in other words the
        'screen image panel should have a larger area than the image. If the image is larger than the screen panel, this will throw an exception,
        'which we'll pick up and don't do anything
        Try
            If Me.FormBorderStyle <> System.Windows.Forms.FormBorderStyle.Sizable Then Exit Sub 'This prevents this routine being called when the form is being buildup in Form_Load
            ' For a PNG chart the existing AutoScrollMinSize is kept. Only FITS images recompute
            ' it.
            If ShowingPngFile Then
            Else
                ' When Rotated is set, the scaled height is used as the scroll width and the
                ' scaled width as the height.
                If Me.FitsFile.Rotated Then
                    Me.Image_Pnl.AutoScrollMinSize = New Size(Me.FitsFile.ScaledHeight, Me.FitsFile.ScaledWidth)
                Else
                    Me.Image_Pnl.AutoScrollMinSize = New Size(Me.FitsFile.ScaledWidth, Me.FitsFile.ScaledHeight)
                End If
            End If
            ' Example: a 2000x1500 scroll size in an 800x600 client gives x = 1000 - 400 = 600 and
            ' y = 750 - 300 = 450. The "/" results are Doubles rounded to Integer on assignment.
            Dim x As Integer = (Me.Image_Pnl.AutoScrollMinSize.Width / 2) - (Me.Image_Pnl.ClientRectangle.Width / 2)
            Dim y As Integer = (Me.Image_Pnl.AutoScrollMinSize.Height / 2) - (Me.Image_Pnl.ClientSize.Height / 2)
            Me.Image_Pnl.AutoScrollPosition = New System.Drawing.Point(x, y)
        Catch ex As Exception
            'nothing to do
        End Try
    End Sub

    ''' <summary>
    ''' Opens the compstar selector, or brings it to the front if it is already open. Before
    ''' opening, each AAVSO compstar's Usage is rebuilt from the current Ref, Check and Comp lists.
    ''' </summary>
    Private Sub ShowAAVSOCompStarSelector_Btn_Click(sender As Object, e As EventArgs) Handles ShowAAVSOCompStarSelector_Btn.Click
        PhotoRT.WriteStatus(Me, "")
        ' This check refuses to open the selector with an empty list, even though the button may
        ' be enabled.
        If Me.ListOfAAVSOCompStars.Count = 0 Then
            MsgBox("No AAVSO comparison stars exist for this target. ID Card cannot be created", MsgBoxStyle.Exclamation, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion())
            Exit Sub
        End If
        Buttons_Pnl.Visible = False
        If Me.mAAVSOCompStarSelectorFormVisible Then
            PhotoRT.ExtendedBringToFront(Me.mAAVSOCompStarSelectorForm)
        Else
            Me.mAAVSOCompStarSelectorForm = New AAVSOCompStarSelectorForm
            For Each aavsostar As FitsFile.PhoransoStar In Me.ListOfAAVSOCompStars
                aavsostar.Usage = "" 'Always start the process of choosing ref-chk-comp stars by disabling all aavso stars from being used!!
            Next
            ' Disabled ref and comp stars are not marked. The check star is marked only when
            ' exactly one exists, and its Disabled flag is not tested.
            For Each star As FitsFile.PhoransoStar In Me.ListOfRefStars
                If IsAAVSOcompStar(star) AndAlso Not star.Disabled Then SetUsageOfAAVSOstar(star.PCS.Id, "R")
            Next
            If Me.ListOfCheckStars.Count = 1 AndAlso IsAAVSOcompStar(Me.ListOfCheckStars(0)) Then SetUsageOfAAVSOstar(Me.ListOfCheckStars(0).PCS.Id, "Chk")
            For Each star As FitsFile.PhoransoStar In Me.ListOfCompStars
                If IsAAVSOcompStar(star) AndAlso Not star.Disabled Then SetUsageOfAAVSOstar(star.PCS.Id, "C")
            Next
            ' Initialize is given the list only after every Usage mark has been set.
            Me.mAAVSOCompStarSelectorForm.Initialize(Me, Me.ListOfAAVSOCompStars)
            Me.mAAVSOCompStarSelectorForm.Show()
        End If
    End Sub

    ''' <summary>
    ''' Matches the id exactly. Only the first match in list order gets the usage. With no match, every star
    ''' is left unchanged.
    ''' </summary>
    Private Sub SetUsageOfAAVSOstar(id As String, usage As String)
        For Each aavsostar As FitsFile.PhoransoStar In Me.ListOfAAVSOCompStars
            ' Because of Option Compare Text this comparison ignores case.
            If aavsostar.PCS.Id = id Then
                aavsostar.Usage = usage
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Lets the user pick a FITS file, loads and plate-solves it, then places the solver results
    ''' panel and maps the AAVSO compstars to pixels. Exceptions disable the Identify group.
    ''' </summary>
    Private Sub LoadFitsImage_Btn_Click(sender As Object, e As EventArgs) Handles LoadFitsImage_Btn.Click
        Try
            PhotoRT.WriteStatus(Me, "")
            If FormStatus <> eFormStatus.StarIdentificationCompleted Then
                Me.FormStatus = eFormStatus.FitsImageLoadStarted
                Me.UpdateForm()
            End If
            Me.ClearComparisonStarsDropDownList()
            Me.ShowingPngFile = False
            Me.Image_PB.Image = Nothing
            Me.Image_PB.Refresh()
            PhotoRT.WriteStatus(Me, "Select a FITS file ...")
            Dim LoadFitsImageFile As String = PhotoRT.OpenFitsFileDialog(True)
            PhotoRT.WriteStatus(Me, "")
            ' An empty path from the dialog ends the load and disables identification.
            If LoadFitsImageFile = "" Then
                MsgBox("No FITS file selected", MsgBoxStyle.Information, "Warning")
                Identify_GB.Enabled = False
                WaitCursor(False)
                Exit Sub
            End If
            ' The title holds the star name and full path, shortened in "Mid" mode when it is too
            ' long.
            Me.Text = GetTruncatedFormTitle("Variable ID Card of " + StarName_TB.Text + "  [" + LoadFitsImageFile + "]", "Mid")
            Me.ImageFileName = LoadFitsImageFile
            Dim Success As Boolean = LoadFitsImage(LoadFitsImageFile, PhotoRT.PM, False, False)
            If Success Then
                ' The latest file and folder are recorded only after a successful load.
                PhotoRT.PM.MainLevel.LatestOpenFile = LoadFitsImageFile ' Write to ini-file installed remember the directory where I opened a fits file
                PhotoRT.PM.MainLevel.LatestOpenPath = Path.GetDirectoryName(LoadFitsImageFile)
                ' The flag is set only when the list is non-empty, for example after an AAVSO
                ' chart load in this form.
                If ListOfAAVSOCompStars.Count > 0 Then
                    Me.FitsFile.HasListOfAAVSOcompStarsBeenRetrieved = True
                End If
                Success = PlateSolveFitsImageExtractStarsAndLoadCatalogInfo(True)
                If Success Then
                    PopulateSolverResultsGB()
                    Me.SolverResults_GB.Visible = True
                    Me.SolverResults_GB.Left = Me.SelectReferenceImage_GB.Left
                    ' The solver group is stacked under the comment group and the status panel
                    ' under the solver group, each separated by HeightBetweenPanels.
                    SolverResults_GB.Top = Comment_GB.Top + Comment_GB.Height + HeightBetweenPanels
                    Status_Pnl.Top = SolverResults_GB.Top + SolverResults_GB.Height + HeightBetweenPanels
                    ' This must follow a successful plate solve, because it uses the solver's
                    ' RA/Dec-to-pixel conversion.
                    ComputeXYCoordOfEachAAVSOCompStar()
                    ' An empty check star box means no stars are selected yet, so the user is
                    ' prompted. Otherwise the save button state is refreshed.
                    If CheckStar_TB.Text = "" Then
                        PhotoRT.WriteStatus(Me, "Use the right mouse button to select Target-Ref-Check-Comp stars")
                    Else
                        UpdateSaveIDCardButtonVisibility()
                    End If

                End If
            End If
        Catch ex As Exception
            PhotoRT.WriteStatus(Me, "")
            Identify_GB.Enabled = False
            WaitCursor(False)
        End Try
    End Sub

    ''' <summary>
    ''' Downloads a DSS image at the target's RA/Dec, loads it as a new FitsFile, centres it and
    ''' plate-solves it. The size comes from the DSSsizeArcmin and DSSsizePixels settings.
    ''' </summary>
    Private Sub LoadDSSimage_Btn_Click(sender As Object, e As EventArgs) Handles LoadDSSimage_Btn.Click
        Try
            Me.Image_PB.Image = Nothing
            Me.Image_PB.Refresh()
            ZoomToolStrip_Reset()
            ShowingPngFile = False
            If Not InternetOK() Then
                MsgBox("No Internet connection found", MsgBoxStyle.Exclamation, "Cannot download DSS image")
                Exit Sub
            End If
            ' Despite its name, mag receives the declination in degrees at the next step.
            Dim deg, mag, fov As Double
            Dim pix As Int32
            deg = Math.Round(ConvertSpaceDelimitedRAtoDegrees(DelimitRADecStringBySpaces(RA_TB.Text)), 8)
            mag = Math.Round(ConvertSpaceDelimitedDECtoDegrees(DelimitRADecStringBySpaces(DEC_TB.Text)), 8)
            ' The arcminute setting is converted to degrees, for example 30 arcmin gives 0.5.
            fov = Math.Round(PhotoRT.PM.MainLevel.DSSsizeArcmin / 60, 3)
            pix = PhotoRT.PM.MainLevel.DSSsizePixels
            Dim DSS_image_type As String = GetDSSCatalogName()
            PhotoRT.WriteStatus(Me, "Downloading DSS image of " + StarName_TB.Text + ". This may take a moment...")
            Dim Success As Boolean = DSS_DownloadImage(deg, mag, fov, pix, DSS_image_type, False)
            PhotoRT.WriteStatus(Me, "")
            If Not Success Then
                MsgBox("Could not download DSS image", MsgBoxStyle.Exclamation, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion())
                Identify_GB.Enabled = False
                WaitCursor(False)
            Else
                ' A new FitsFile is built on each download, so nothing from a previous image is
                ' carried over.
                Me.FitsFile = New FitsFile(False)
                Me.FitsFile.Init(PhotoRT.PM.IDCard.NegativeImage, PhotoRT.PM.IDCard.RotationAngle, PhotoRT.PM.IDCard.ZoomFactor, PhotoRT.PM.IDCard.ContrastFactor)
                Me.FitsFile.mirrorFile = False
                Success = Me.FitsFile.LoadFile(PhotoRT.DSSdownloadFile, True, "", True, False)
                If Not Success Then
                    MsgBox("DSS image download failed", MsgBoxStyle.Exclamation, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion())
                    PhotoRT.WriteStatus(Me, "")
                    Identify_GB.Enabled = False
                    WaitCursor(False)
                    Exit Sub
                End If
                Me.FormStatus = eFormStatus.FitsImageLoadCompleted
                UpdateForm()
                Image_PB.Image = Me.FitsFile.fBitMap
                Image_PB.SetBounds(0, 0, Me.FitsFile.ScaledWidth, Me.FitsFile.ScaledHeight)
                PutImageAtCenterOfScrollBars()
                Image_PB.Refresh()
                Application.DoEvents()
                ' Success is True at this point, so the plate solve always runs.
                Success = Success AndAlso PlateSolveFitsImageExtractStarsAndLoadCatalogInfo(True)
                If Success Then
                    ' An empty target box is filled with the star name before the user is prompted
                    ' to select stars.
                    If TargetStar_TB.Text = "" Then
                        TargetStar_TB.Text = StarName_TB.Text
                        PhotoRT.WriteStatus(Me, "Use the right mouse button to select Target-Ref-Check-Comp stars")
                    Else
                        UpdateSaveIDCardButtonVisibility()
                    End If
                End If
                Image_PB_Invalidate()
            End If
        Catch ex As Exception
            PhotoRT.WriteStatus(Me, "")
            Identify_GB.Enabled = False
            WaitCursor(False)
        End Try
    End Sub

    Private Sub Save_Btn_Click(sender As Object, e As EventArgs) Handles Save_Btn.Click
        SaveIDCard_int()
    End Sub

    ''' <summary>
    ''' Builds an IDCardWriter from the form's fields and star lists and saves it. On success it
    ''' records the card, adds the target to the VSX target list (FITS only) and writes the card's
    ''' picture. Silent suppresses the failure box and the success status text, but not the
    ''' unexpected-error box.
    ''' </summary>
    Public Sub SaveIDCard_int(Optional Silent As Boolean = False)
        Try

            Dim IDCard As New IDCardWriter
            IDCard.TargetName = TargetStar_TB.Text
            ' Colons become underscores and the ends are trimmed, so "AB:C " becomes "AB_C".
            IDCard.TargetName = ReplaceInStr(IDCard.TargetName, ":", "_").Trim
            IDCard.RAd = ConvertSpaceDelimitedRAtoDegrees(DelimitRADecStringBySpaces(RA_TB.Text))
            IDCard.DEd = ConvertSpaceDelimitedDECtoDegrees(DelimitRADecStringBySpaces(DEC_TB.Text))
            IDCard.Designation = AAVSOdesignation_TB.Text
            IDCard.ChartID = AAVSOChartId_TB.Text
            ' Non-numeric B-V text throws here and falls to the unexpected-error message, so
            ' nothing is saved.
            IDCard.TargetStarBmV = CType(TargetStarBmV_TB.Text, Double)
            IDCard.Comment = Comment_TB.Text

            'If the target is a VSX variable star, load the min/max mag and the variability type
            Dim VSXstar As FitsFile.VSXStar = FitsFile.FindVSXVar(TargetStar_TB.Text)
            ' The variability data comes from the first source that has it: a VSX match in the
            ' FITS file, then an AAVSO lookup (PNG mode only), otherwise "--" in every field.
            If IsSomething(VSXstar) Then
                IDCard.VariabilityType = VSXstar.VariabilityType
                IDCard.Period = VSXstar.Period
                IDCard.MinMag = VSXstar.MinMag
                IDCard.MaxMag = VSXstar.MaxMag
            ElseIf Me.ShowingPngFile Then
                'If the target is found in the AAVSO chart, load the min/max mag and the variability type
                Dim RAd, DEd As Double
                Dim MinMax, VarType, Period As String
                Dim Success As Boolean = GetCoordFromAAVSO(Me.TargetStar_TB.Text, RAd, DEd, MinMax, VarType, Period, "", False)
                If Success Then
                    IDCard.VariabilityType = VarType
                    IDCard.Period = Period
                    ' MinMax is split on "-", so "8.5 - 12.0" gives MinMag "8.5" and MaxMag
                    ' "12.0". A value with no hyphen keeps the whole value as MinMag and gives
                    ' MaxMag "--".
                    IDCard.MinMag = MinMax.Split("-")(0).Trim
                    If MinMax.Contains("-") Then IDCard.MaxMag = MinMax.Split("-")(1).Trim Else IDCard.MaxMag = "--"
                Else
                    IDCard.VariabilityType = "--"
                    IDCard.Period = "--"
                    IDCard.MinMag = "--"
                    IDCard.MaxMag = "--"
                End If
            Else
                'If the target is NOT recorded in VSX and NOT found in the AAVSO chart, put some dummy values in.
                IDCard.VariabilityType = "--"
                IDCard.Period = "--"
                IDCard.MinMag = "--"
                IDCard.MaxMag = "--"
            End If

            IDCard.ListOfRefStars = ListOfRefStars
            IDCard.ListOfCheckStars = ListOfCheckStars
            IDCard.ListOfCompStars = ListOfCompStars
            ' The catalog name is set only for FITS images. PNG charts have no photometric
            ' catalog.
            If Not Me.ShowingPngFile Then IDCard.CatalogName = Me.FitsFile.PhotometricCatalog.Name
            Dim OverWriteStatus As Global.PhotoRT.IDCardWriter.eOverWriteStatus = Global.PhotoRT.IDCardWriter.eOverWriteStatus.NotApplicable
            If Not IDCard.SaveIDCard(True, OverWriteStatus) Then
                If Not Silent Then MsgBox("Could not save ID Card of " + TargetStar_TB.Text, MsgBoxStyle.Exclamation, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion())
            Else
                Status_Pnl.Visible = True
                If Not Silent Then
                    PhotoRT.WriteStatus(Me, "Variable ID Card of " + ReplaceInStr(TargetStar_TB.Text, ":", "_") + " saved")
                End If
                PhotoRT.mIDCardsMemory.AddIDCard(IDCard.TargetName)
                ' For FITS images the saved target joins ListOfVSXTargetStars with its pixel
                ' position taken from the solver.
                If Not Me.ShowingPngFile Then
                    Dim aVSXstar As New FitsFile.VSXStar
                    aVSXstar.Name = IDCard.TargetName
                    aVSXstar.RA = IDCard.RAd
                    aVSXstar.Dec = IDCard.DEd
                    aVSXstar.Category = "Variable"
                    Dim x, y As Double
                    Me.FitsFile.Solver.RADecDegreesToPixelXY(aVSXstar.RA, aVSXstar.Dec, x, y)
                    aVSXstar.ImageX = x
                    aVSXstar.ImageY = y
                    Me.ListOfVSXTargetStars.Add(aVSXstar)
                End If
                Me.BringToFront()
                ' Pauses half a second after bringing the form to the front, before the picture is
                ' written.
                Wait(0.5, False)
                ' UpdateIDCardPicture converts the name again, so it receives an already converted
                ' file name.
                Dim IDcardName As String = ConvertToValidFileName(TargetStar_TB.Text, False)
                UpdateIDCardPicture(IDcardName)
                If IsSomething(PhotoRT.NewIDCardManagerForm) AndAlso PhotoRT.NewIDCardManagerForm.Visible = True Then PhotoRT.NewIDCardManagerForm.Refresh() 'Allows to see automatically a possible new ID card that has just been saved.
            End If
            Image_PB.Refresh()
        Catch ex As Exception
            MsgBox("Unexpected error in SaveIDCard_int. Please report issue to Jordan Ellis", MsgBoxStyle.Critical, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion())
        End Try
    End Sub

    ''' <summary>
    ''' Writes Documents\IDCards\&lt;name&gt;.png, overwriting any existing file. In PNG mode the
    ''' chart source file is copied. In FITS mode the picture box is rendered to a bitmap, including
    ''' whatever its painting draws. Any error leaves no picture and no message.
    ''' </summary>
    Private Sub UpdateIDCardPicture(mTgtStarName As String)
        Dim bmp As Bitmap
        Dim pngName As String
        Try
            pngName = PhotoRT.DocumentsFolder + "\IDCards\"
            mTgtStarName = ConvertToValidFileName(mTgtStarName, False)
            If ShowingPngFile Then
                File.Copy(Me.PngFile.SourceFile, pngName + mTgtStarName + ".png", True)
            Else
                ' The bitmap takes the picture box's current size, so what is saved follows the
                ' current zoom.
                bmp = New Bitmap(Image_PB.Width, Image_PB.Height)
                Try
                    Using g = Graphics.FromImage(bmp)
                        Image_PB.DrawToBitmap(bmp, New System.Drawing.Rectangle(0, 0, Image_PB.Width, Image_PB.Height))
                    End Using
                    bmp.Save(pngName + mTgtStarName + ".png", System.Drawing.Imaging.ImageFormat.Png)
                Finally
                    bmp.Dispose()
                End Try
            End If
        Catch ex As Exception
            'Nothing to do
        End Try
    End Sub

    ''' <summary>
    ''' Opens the clone form only when the FITS image has VSX stars, or brings the open one to the
    ''' front.
    ''' </summary>
    Private Sub CloneIDCard_Btn_Click(sender As Object, e As EventArgs) Handles CloneIDCard_Btn.Click
        If Me.FitsFile.ListOfVSXStars.Count = 0 Then
            MsgBox("No other variable stars present in your image", MsgBoxStyle.OkOnly, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion())
            Exit Sub
        End If
        If Me.IDCardCloneFormVisible Then
            PhotoRT.ExtendedBringToFront(Me.IDCardCloneForm)
        Else
            Me.IDCardCloneForm = New IDCardCloneForm
            Me.IDCardCloneForm.Initialize(Me)
            Me.IDCardCloneForm.Show()
        End If
    End Sub

    ''' <summary>
    ''' Converts each AAVSO compstar and regular target star from RA/Dec to image X/Y through the
    ''' plate solver, writing the results into the star's X and Y. An exception stops the loop, and
    ''' the remaining stars keep their old coordinates.
    ''' </summary>
    Private Sub ComputeXYCoordOfEachAAVSOCompStar()
        Try
            For Each star As FitsFile.PhoransoStar In Me.ListOfAAVSOCompStars
                Me.FitsFile.Solver.RADecDegreesToPixelXY(star.PCS.RAd, star.PCS.DEd, star.X, star.Y)
            Next
            For Each star As FitsFile.PhoransoStar In Me.ListOfRegularTargetStars
                Me.FitsFile.Solver.RADecDegreesToPixelXY(star.PCS.RAd, star.PCS.DEd, star.X, star.Y)
            Next
        Catch ex As Exception
            'do nothing
        End Try
    End Sub

End Class
