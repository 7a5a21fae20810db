Option Compare Text

Imports System.IO
Imports System.Windows.Forms.DataVisualization.Charting
Imports UCAC4Reader
Imports MyMath.Statistics
Imports Accord.Math

Partial Public Class IDCardForm
    Inherits System.Windows.Forms.Form


    Private Sub UpdateLegendWhileMouseMoves(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        Try
            If ShowingPngFile Then
                Exit Sub
            End If

            ' The cursor is reset to black on every move because only
            ' UpdateLegendWhileMouseMoves_Full turns it green or red; any position without a star
            ' with usable magnitudes falls back to black.
            Me.Cursor = PhotoRT.BlackCrosshairCursor    ' precondition the cursor every time before fetching the catalog star RA and DEC, or update Legend geometry and contents

            If ApertureToolFormVisible Then  ' Old way of showing mouse coordinates

                Dim ScaledMouseX As Double
                Dim ScaledMouseY As Double

                ConvertXYtoScaledXY(e.X, e.Y, ScaledMouseX, ScaledMouseY) ' Convert the screen X and Y to coordinates of the Zoom and scroll correct x and y of the image

                XY_TSL.Text = Math.Round(ScaledMouseX, 0).ToString & ", " & Math.Round(ScaledMouseY, 0).ToString
                INT_TSL.Text = Base.SmartRound(GetImageValue(ScaledMouseX, ScaledMouseY)).ToString

                Dim ScaledMouseX_ZeroRot As Double
                Dim ScaledMouseY_ZeroRot As Double

                ConvertXYtoZeroRotationXY(ScaledMouseX, ScaledMouseY, ScaledMouseX_ZeroRot, ScaledMouseY_ZeroRot)  ' remove the rotation from the X,Y coordinates - takes care of rotation of the image to north
                UpdateLegendWhileMouseMoves_Partial(ScaledMouseX_ZeroRot, ScaledMouseY_ZeroRot)
            Else    ' New way of showing mouse coordinates
                Dim ScaledMouseX As Double
                Dim ScaledMouseY As Double

                ConvertXYtoScaledXY(e.X, e.Y, ScaledMouseX, ScaledMouseY) ' Convert the screen X and Y to coordinates of the Zoom and scroll correct x and y of the image
                XY_TSL.Text = Math.Round(ScaledMouseX, 0).ToString & ", " & Math.Round(ScaledMouseY, 0).ToString
                INT_TSL.Text = Base.SmartRound(GetImageValue(ScaledMouseX, ScaledMouseY)).ToString

                If FitsFile.AstrometricallySolved Then

                    Dim ScaledMouseX_ZeroRot As Double
                    Dim ScaledMouseY_ZeroRot As Double
                    ConvertXYtoZeroRotationXY(ScaledMouseX, ScaledMouseY, ScaledMouseX_ZeroRot, ScaledMouseY_ZeroRot)  ' remove the rotation from the X,Y coordinates - takes care of rotation of the image to north

                    ' If ShowVarStars is off the search is skipped and this seed of 10000 stays,
                    ' so the test below only passes if the scaled threshold is larger than it.
                    Dim MinDistSqrd As Double = 10000
                    Dim VSXStar As FitsFile.VSXStar
                    If PhotoRT.PM.IDCard.ShowVarStars Then Call FitsFile.FindNearestVariableStar(ScaledMouseX_ZeroRot, ScaledMouseY_ZeroRot, MinDistSqrd, VSXStar)
                    ' Variable stars are checked before matched, catalog and AAVSO stars and take
                    ' precedence over them, with a wider capture factor (1.5) than matched stars
                    ' (1.2).
                    If MinDistSqrd < (ScaledMinDistancePix() * 1.5) Then    ' This mouse is very near a Variable star
                        ShowVariableStarToolTip(VSXStar, e.X, e.Y)
                        Dim CatalogStar As New FitsFile.PhoransoStar
                        CatalogStar.PCS.RAd = VSXStar.RA
                        CatalogStar.PCS.DEd = VSXStar.Dec
                        ' -1 means no measured SNR, FWHM or HFD: the SNR label is blanked and the
                        ' FWHM fitter is tried on the star's X and Y.
                        UpdateLegendWhileMouseMoves_Full(CatalogStar, -1, -1, -1)       ' create the chart legend when the mouse is moving
                    Else        ' if here then mouse is not near a var star

                        ' Reset because FindNearestVariableStar may have lowered the value, which
                        ' would make the matched-star test pass wrongly.
                        MinDistSqrd = 10000

                        Dim CatalogStar As FitsFile.PhoransoStar        ' let's see if the mouse is near a matched star from CSV catalog
                        Dim TotalSNR As Integer
                        Dim StarFWHM As Double
                        Dim StarHFD As Double
                        Call FitsFile.FindNearestMatchedStar(ScaledMouseX_ZeroRot, ScaledMouseY_ZeroRot, MinDistSqrd,
                                                             CatalogStar, TotalSNR, StarFWHM, StarHFD)
                        If MinDistSqrd < (ScaledMinDistancePix() * 1.2) Then ' we are pointing at a Matched star
                            Dim MagnitudeOfStar As Double = CatalogStar.PCS.Vmag
                            ' A V magnitude of 20 or 0, or an invalid one, counts as no usable
                            ' photometry, so only the mouse position is shown and no tooltip.
                            If MagnitudeOfStar <> 20 AndAlso MagnitudeOfStar <> 0 AndAlso Not Base.InvalidDouble(MagnitudeOfStar) Then

                                Dim AavsoCompStar As FitsFile.PhoransoStar
                                ' When an AAVSO comparison star matches the catalog star, its data
                                ' replaces the catalog entry in the legend and tooltip.
                                If GetMatchingAAVSOCompStar(CatalogStar, AavsoCompStar) Then
                                    CatalogStar = AavsoCompStar
                                End If

                                UpdateLegendWhileMouseMoves_Full(CatalogStar, TotalSNR, StarFWHM, StarHFD, ScaledMouseX_ZeroRot, ScaledMouseY_ZeroRot)       ' create the chart legend when the mouse is moving
                                ShowCatalogStarToolTip(CatalogStar, e.X, e.Y)
                            Else
                                UpdateLegendWhileMouseMoves_Partial(ScaledMouseX_ZeroRot, ScaledMouseY_ZeroRot)
                            End If
                        Else        ' If here then neither a Var star nor a Matched star were found - we are pointing at an empty space in the image (or perhaps a Var or Matched star that is too faint to catch in the image. Let's see if we can find a Catalog star then

                            Dim aRA As Double
                            Dim aDec As Double
                            FitsFile.Solver.PixelXYtoRADecDegrees(ScaledMouseX_ZeroRot, ScaledMouseY_ZeroRot, aRA, aDec)

                            Call FitsFile.FindNearestCatalogStar(aRA, aDec, MinDistSqrd, CatalogStar)
                            ' This threshold is in degrees, not pixels, because the catalog search
                            ' is done on RA and Dec.
                            If MinDistSqrd < (ScaledMinDistanceDeg() * 1.5) Then    ' we are in the neighborhood of a Catalog star

                                ' A catalog-only star gets a tooltip, but the legend still shows
                                ' the mouse position in regular font, since there is no measured
                                ' photometry.
                                ShowCatalogStarToolTip(CatalogStar, e.X, e.Y)
                                UpdateLegendWhileMouseMoves_Partial(ScaledMouseX_ZeroRot, ScaledMouseY_ZeroRot)
                            Else    ' we are not near any catalog star - maybe we are near an AAVSO comp star?
                                Dim NearestAAVSOCompStar As New FitsFile.PhoransoStar
                                ' Reset so that the result of the earlier searches cannot satisfy
                                ' the AAVSO comparison star test.
                                MinDistSqrd = 10000
                                If PhotoRT.PM.IDCard.ShowAAVSOCompStars Then NearestAAVSOCompStar = FindNearestAAVSOCompStar(ScaledMouseX_ZeroRot, ScaledMouseY_ZeroRot, MinDistSqrd)
                                If MinDistSqrd < (ScaledMinDistancePix() * 1.2) Then ' we are pointing at an AAVSO comp star

                                    TotalSNR = -1
                                    StarFWHM = -1
                                    StarHFD = -1

                                    Dim AavsoCompat1stArgument As New FitsFile.PhoransoStar
                                    AavsoCompat1stArgument = NearestAAVSOCompStar
                                    UpdateLegendWhileMouseMoves_Full(AavsoCompat1stArgument, TotalSNR, StarFWHM, StarHFD, ScaledMouseX_ZeroRot, ScaledMouseY_ZeroRot)       ' create the chart legend when the mouse is moving
                                    ShowCatalogStarToolTip(AavsoCompat1stArgument, e.X, e.Y)

                                Else
                                    UpdateLegendWhileMouseMoves_Partial(ScaledMouseX_ZeroRot, ScaledMouseY_ZeroRot)
                                    StarToolTip.Hide()
                                End If
                            End If
                        End If
                    End If
                Else
                    StarToolTip.Hide()
                End If
            End If

        Catch ex As Exception
            ' Any failure while the mouse moves leaves the default cursor instead of a possibly
            ' stale coloured crosshair.
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Fills the legend from a star: RA/Dec in bold, SNR, FWHM/HFD, V and B-V, and colours the
    ''' cursor by B-V. Non-positive SNR, FWHM or HFD values mean unknown.
    ''' </summary>
    Private Sub UpdateLegendWhileMouseMoves_Full(ByVal CatalogInfo As FitsFile.PhoransoStar, ByVal SNR As Integer, ByVal hfd As Double,
                                                 ByVal fwhm As Double, Optional ByVal XZeroRot As Double = 0, Optional ByVal YZeroRot As Double = 0)
        Try
            ' RA is held in degrees and shown in hours, e.g. 180 degrees / 15 = 12h. Dec goes
            ' through the same sexagesimal formatter but stays in degrees.
            Dim RA As String = Base.PrettyPrintRA(Base.Hours_Double_To_HHMMSS_String(CatalogInfo.PCS.RAd / 15, 2), True, 0)
            Dim DEC As String = Base.PrettyPrintDeg(Base.Hours_Double_To_HHMMSS_String(CatalogInfo.PCS.DEd, 2), True, 0)
            ' Bold marks a star's catalog position; UpdateLegendWhileMouseMoves_Partial uses
            ' regular font for the raw mouse position.
            RADEC_TSL.Font = New Font(RADEC_TSL.Font, FontStyle.Bold)
            RADEC_TSL.Text = RA & ", " & DEC


            If SNR > 0 Then
                SNR_TSL.Text = "SNR: " & SNR.ToString
            Else
                SNR_TSL.Text = ""
            End If

            ' The fitter runs only when no FWHM was passed in, and its result is used only if
            ' positive; otherwise FWHM is left out of the label.
            If fwhm <= 0 Then
                Dim FWHMfitter As New FWHMfitter(FitsFile)
                Dim fwhm_Fromfitter As Double = FWHMfitter.CalculateFWHM(CatalogInfo.X, CatalogInfo.Y)
                If fwhm_Fromfitter > 0 Then
                    fwhm = fwhm_Fromfitter
                End If
            End If

            If fwhm > 0 AndAlso hfd > 0 Then
                HFD_TSL.Text = "FWHM: " & Base.AddTrailingZeroesFrac(fwhm, 1) & """ | HFD: " & Base.AddTrailingZeroesFrac(hfd, 1) & """"
            ElseIf fwhm <= 0 AndAlso hfd > 0 Then
                HFD_TSL.Text = "HFD: " & Base.AddTrailingZeroesFrac(hfd, 1) & """"
            ElseIf fwhm > 0 AndAlso hfd <= 0 Then
                HFD_TSL.Text = "FWHM: " & Base.AddTrailingZeroesFrac(fwhm, 1) & """"
            Else
                HFD_TSL.Text = ""
            End If

            ' A V magnitude of zero or below is treated as missing and leaves the label empty.
            If CatalogInfo.PCS.Vmag > 0 Then
                V_TSL.Text = "V: " & Base.ReplaceNaNWithDashes(Base.AddTrailingZeroesFrac(CatalogInfo.PCS.Vmag, 3))
            Else
                V_TSL.Text = ""
            End If

            ' B-V needs both magnitudes positive, e.g. B 12.8 and V 12.2 give 0.6.
            If CatalogInfo.PCS.Bmag > 0 AndAlso CatalogInfo.PCS.Vmag > 0 Then
                Dim _BMV_ As Double = CatalogInfo.PCS.Bmag - CatalogInfo.PCS.Vmag
                BMV_TSL.Text = "B-V: " & Base.ReplaceNaNWithDashes(Base.AddTrailingZeroesFrac(_BMV_, 3))

                ' B-V within 0.3 to 1 turns the cursor and label green; anything else, or a
                ' missing B-V, turns them red.
                If Base.InBetween(_BMV_, 0.3, 1, True) Then
                    Me.Cursor = PhotoRT.GreenCrosshairCursor
                    BMV_TSL.ForeColor = Color.Green
                Else
                    Me.Cursor = PhotoRT.RedCrosshairCursor
                    BMV_TSL.ForeColor = Color.Red
                End If

            Else
                BMV_TSL.Text = ""
                Me.Cursor = PhotoRT.RedCrosshairCursor
                BMV_TSL.ForeColor = Color.Red
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Shows only the RA/Dec of the given pixel position. It clears all star fields and resets the
    ''' cursor, so nothing from a previous star stays on screen.
    ''' </summary>
    Private Sub UpdateLegendWhileMouseMoves_Partial(ByVal X As Double, ByVal Y As Double)
        Me.Cursor = PhotoRT.BlackCrosshairCursor    ' precondition the cursor every time before fetching the catalog star RA and DEC, or update Legend geometry and contents

        Dim RA_Double As Double
        Dim DEC_Double As Double
        FitsFile.Solver.PixelXYtoRADecDegrees(X, Y, RA_Double, DEC_Double)

        Dim RA As String = Base.PrettyPrintRA(Base.Hours_Double_To_HHMMSS_String(RA_Double / 15, 2), True, 0)
        Dim DEC As String = Base.PrettyPrintDeg(Base.Hours_Double_To_HHMMSS_String(DEC_Double, 2), True, 0)
        RADEC_TSL.Font = New Font(RADEC_TSL.Font, FontStyle.Regular)
        RADEC_TSL.Text = RA & ", " & DEC
        V_TSL.Text = ""
        BMV_TSL.Text = ""
        SNR_TSL.Text = ""
        HFD_TSL.Text = ""
    End Sub

    ''' <summary>
    ''' The item texts here are the keys that PopUpMenuItemHandler matches on, so a label must be
    ''' changed in both places.
    ''' </summary>
    Private Sub PopUpMenuWithImageOptions()     ' Displays a popup menu for this image
        Try
            mPopUpMenu = New PopUpMenu(Me)

            mPopUpMenu.AddItem("Show FITS Header...", True)
            mPopUpMenu.AddItem("Image statistics...", True)
            mPopUpMenu.AddSeparator()

            mPopUpMenu.AddItemWithSubItems("Optimal Star aperture finder", True)
            mPopUpMenu.AddSubItem("AI assisted", True)
            mPopUpMenu.AddSubItem("Manual", True)
            mPopUpMenu.CompleteAddSubItems()

            mPopUpMenu.AddSeparator()
            mPopUpMenu.AddItemWithSubItems("Copy image to clipboard", True)
            mPopUpMenu.AddSubItem("Image only", True)
            mPopUpMenu.AddSubItem("Entire window", True)
            mPopUpMenu.CompleteAddSubItems()

            If VarStarFound Then mPopUpMenu.AddItem("Copy Name to clipboard", True)

            mPopUpMenu.AddSeparator()

            mPopUpMenu.AddItem("Remove hot pixels", True)
            mPopUpMenu.AddItem("Calibrate image", True)
            mPopUpMenu.AddItem("Solve image", True)
            mPopUpMenu.AddItem("Blind Solve image", True)
            ' The second argument enables the item, so AAVSO catalogs can only be loaded once the
            ' image is solved.
            mPopUpMenu.AddItem("Load AAVSO catalogs", FitsFile.AstrometricallySolved)

            mPopUpMenu.AddSeparator()

            If OpenedInTransientSearchMode Then  ' this is only enabled for opened IDcardfirms that came from Transient Search form
                ' Subtraction settings are offered only when both TDREF and TDWARPED header keys
                ' are non-empty.
                If Me.FitsFile.GetKeyValue("TDREF") <> "" AndAlso Me.FitsFile.GetKeyValue("TDWARPED") <> "" Then mPopUpMenu.AddItem("Adjust subtraction parameters...", True)
                If TransientCursorSynced Then
                    mPopUpMenu.AddItem("Unsync cursor across Transient images", True)
                Else
                    mPopUpMenu.AddItem("Sync cursor across Transient images", True)
                End If
            End If

            mPopUpMenu.AddItemWithSubItems("Crosshair cursor", True)
            mPopUpMenu.AddSubItem("Set at center", True)
            ' Placing the crosshair at a position needs a solved image, since the position is
            ' given as RA/Dec.
            mPopUpMenu.AddSubItem("Set at position...", FitsFile.AstrometricallySolved)
            mPopUpMenu.AddSubItem("Off", True)
            mPopUpMenu.CompleteAddSubItems()
            mPopUpMenu.SelectItem()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Dispatch is by the clicked item's text. Option Compare Text makes these comparisons
    ''' case-insensitive.
    ''' </summary>
    Public Sub PopUpMenuItemHandler(ByVal sender) ' Handles ID popup menu
        Try
            Dim name As Object = sender.text
            If name = "Show FITS Header..." Then
                ShowFITSheader()

            ElseIf name = "Image statistics..." Then
                ShowImageStatistics()

            ElseIf name = "Solve image" Then
                SolveClickInternal()

            ElseIf name = "Blind Solve image" Then
                BlindSolveImage()

            ElseIf name = "Load AAVSO catalogs" Then
                CatalogClickInternal()

            ElseIf name = "Calibrate image" Then            ' this is an exception - idCard usually forbids changing the image but Calibration is allowed as there is a warning box, images cannot calibrate twice at the same time
                IDCalibrateOneImage()

            ElseIf name = "Image only" Then
                CopyImageToClipboard(False)

            ElseIf name = "Entire window" Then
                CopyImageToClipboard(True)

            ElseIf name = "Copy Name to clipboard" Then
                ' Uses SelectedVSXStar; the item is only added when VarStarFound is set.
                Clipboard.SetText(SelectedVSXStar.Name)

            ElseIf name = "Remove hot pixels" Then
                RemoveHotPixelsIdCard()

            ElseIf name = "AI assisted" Then
                OptimalStarApertureSelection(True)

            ElseIf name = "Manual" Then
                OptimalStarApertureSelection(False)

            ElseIf name = "Set at center" Then                  ' this places cross hair cursor in the center of the image
                mCrossHairCursor.CursorType = CrossHairCursor.eCursorType.atCenter
                mCrossHairCursor.Visible = True
                Image_PB_Invalidate()

            ElseIf name = "Set at position..." Then             ' this places cross hair cursor a RA/DEC that we will get from user
                mCrossHairCursor.CursorType = CrossHairCursor.eCursorType.atPosition
                mCrossHairCursor.Visible = True
                mCrossHairCursor.GetPosition(Me)
                Image_PB_Invalidate()

            ElseIf name = "Adjust subtraction parameters..." Then
                AdjustSubtractionParameters()

            ElseIf name = "Sync cursor across Transient images" Then
                ' This form becomes the shared owner of the synced crosshair, and every other form
                ' opened from the transient search is switched into sync mode.
                TransientCursorSynced = True
                OwnerOfSyncedTransientCursor = Me
                ' let's synchronize all the previously opened IDcardForms----so that their mouse cursor is in SyncMode
                For Each aform As IDCardForm In My.Application.OpenForms.OfType(Of IDCardForm)()
                    If aform IsNot Me AndAlso aform.OpenedInTransientSearchMode Then
                        aform.TransientCursorSynced = True
                    End If
                Next

            ElseIf name = "Unsync cursor across Transient images" Then
                ' Unsyncing clears the shared owner and takes every transient-search form out of
                ' sync mode, not just this one.
                TransientCursorSynced = False
                OwnerOfSyncedTransientCursor = Nothing
                ' let's make all the previously opened IDcardForms  un-synchronized from the mouse cursor
                For Each aform As IDCardForm In My.Application.OpenForms.OfType(Of IDCardForm)()
                    If aform IsNot Me AndAlso aform.OpenedInTransientSearchMode Then
                        aform.TransientCursorSynced = False
                        OwnerOfSyncedTransientCursor = Nothing
                    End If
                Next

            ElseIf name = "Off" Then                            ' this turns crosshair cursor off
                mCrossHairCursor.Visible = False
                Image_PB_Invalidate()
            End If

            ' The menu is removed only after a handler returns without an exception.
            mPopUpMenu.Delete()

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Only one subtraction form exists for the whole application; if it is already shown it is
    ''' pointed at this image instead of creating a second one.
    ''' </summary>
    Private Sub AdjustSubtractionParameters()
        Try
            If PhotoRT.mAdjustSubtractionParametersFormVisible Then
                PhotoRT.mAdjustSubtractionParametersForm.SetParentFitsImage(Me)
                PhotoRT.ExtendedBringToFront(PhotoRT.mAdjustSubtractionParametersForm)
            Else
                PhotoRT.mAdjustSubtractionParametersForm = New AdjustSubtractionParametersForm(Me)
                PhotoRT.mAdjustSubtractionParametersForm.Initialize()
                PhotoRT.mAdjustSubtractionParametersForm.Show()
            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub BlindSolveImage()
        Try
            ' erase the coordinates of the image to alleviate meta data corruption, we don't want to beleive the coords are correct 
            ' because the coords can be off by a lot, burying the solving engine in the 'right' catalog on the disk. When the engine is deadlocked
            ' on the wrong catalog, and the image coords are wrong WAY off, it cannot find a solve. Since there is no magic to find the correct field,
            ' the hardware resources are deadlocked pointed to the wrong place.

            FitsFile.MyFitsImage.Header.RemoveKey("OBJCTRA")
            ' Only the RA-type keys are removed; this changes the header of the image in memory.
            FitsFile.MyFitsImage.Header.RemoveKey("RA")
            FitsFile.MyFitsImage.Header.RemoveKey("CRVAL1")

            ' Blind solving is forced on only for this solve, and the user's setting is put back
            ' afterwards.
            Dim StoreBlindSolve As Boolean = PhotoRT.PM.MainLevel.EnableBlindSolving
            PhotoRT.PM.MainLevel.EnableBlindSolving = True
            SolveClickInternal()
            PhotoRT.PM.MainLevel.EnableBlindSolving = StoreBlindSolve

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Calibrates a copy of this image and opens the result as a new image. An active calibration
    ''' group is required, and an image whose CALSTAT is already set is refused.
    ''' </summary>
    Private Sub IDCalibrateOneImage()
        Try

            If PhotoRT.PM.Calibration.ActiveCalibrationGroup = "" Then
                MsgBox("You first have to define a Calibration group, using Image calibration -> Calibrate files", MsgBoxStyle.Exclamation, "Phoranso " & Base.ConvertPhoransoProductVersionToAutoUpdaterVersion)
                Exit Sub
            End If

            Dim ExistingCALSTAT As String
            If Me.FitsFile.CALSTAT(ExistingCALSTAT) AndAlso ExistingCALSTAT <> "" Then
                MsgBox("This image has already been calibrated", MsgBoxStyle.Exclamation, "Phoranso " & Base.ConvertPhoransoProductVersionToAutoUpdaterVersion)
                Exit Sub
            End If

            Base.WaitCursor(True)

            ' get ready some logistics
            Dim FolderPath As String = PhotoRT.DocumentsFolder & "\CalibrationGroups"
            ' The group name is used directly as the file name inside the CalibrationGroups
            ' folder.
            Dim FilePath As String = FolderPath & "\" & PhotoRT.PM.Calibration.ActiveCalibrationGroup
            Dim Deserialized_CalibrateThisList As List(Of ImageCalibration.MasterImageItem)
            Using sr As IO.StreamReader = My.Computer.FileSystem.OpenTextFileReader(FilePath)      ' read the GroupCalibration.xml file to retrieve all the Masters
                Deserialized_CalibrateThisList = Base.Deserialize_ListOf_ImageCalibration_MasterImageItems_FromXMLString(sr.ReadToEnd)
            End Using

            Dim ScienceImageItem As New ImageCalibration.MasterImageItem
            Dim Calibration As New ImageCalibration(Nothing, Nothing)

            CalibrationBase.FillScienceImageItemFields(FitsFile, ScienceImageItem)

            ' let's select three best masters: a dark, a flat and a bias
            Dim SelectedDark As String
            Dim SelectedFlat As String
            Dim SelectedBias As String

            ' Temperature and exposure tolerances limit which masters SelectMasterImages may
            ' choose for this image.
            Dim TempDiffCalibration As Double = PhotoRT.PM.Calibration.TemperatureDifference
            Dim TempExposureCalibration As Double = PhotoRT.PM.Calibration.ExposureDifference
            CalibrationBase.SelectMasterImages(ScienceImageItem, TempDiffCalibration, TempExposureCalibration, Deserialized_CalibrateThisList, SelectedDark, SelectedFlat, SelectedBias,
                                               "", PhotoRT.PM.Calibration.CalibrationMethod, PhotoRT.Logger)

            Dim CalibrateAlFilesFormVariablesToBePassedToBGW As New CalibrateFilesForm.VariablesToBePassedToBGW
            CalibrateAlFilesFormVariablesToBePassedToBGW.PM = PhotoRT.PM
            CalibrateAlFilesFormVariablesToBePassedToBGW.TempDocumentsFolder = PhotoRT.TempDocumentsFolder

            Dim NewCalibratedOutputFITSImage As MyFITS.FITSImage
            CalibrationBase.CalibrateOneImage(FitsFile.MyFitsImage, Nothing, CalibrateAlFilesFormVariablesToBePassedToBGW, SelectedDark, SelectedFlat, SelectedBias, PhotoRT.PM.Calibration.CalibrationMethod, PhotoRT.PM.Calibration.CustomCalibrationMethod, NewCalibratedOutputFITSImage, True, "", Nothing, Nothing)

            PhotoRT.OpenFITSimage(NewCalibratedOutputFITSImage.FullFileName)

            Base.WaitCursor(False)

        Catch ex As Exception
            ' The wait cursor is also cleared on failure so it does not stay stuck.
            Base.WaitCursor(False)
            MsgBox("Calibration could not be completed: " & ex.Message, MsgBoxStyle.Exclamation, "Phoranso " & Base.ConvertPhoransoProductVersionToAutoUpdaterVersion)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike calibration, this changes this form's image in place and then redraws it.
    ''' </summary>
    Private Sub RemoveHotPixelsIdCard()
        Try
            Base.WaitCursor(True)
            FitsFile.MyFitsImage.SetImage(HotPixelRemover.RemoveHotPixels(FitsFile.MyFitsImage.Image), True, True)
            Call ReplaceImageInExistingForm()
            Base.WaitCursor(False)
        Catch ex As Exception
            Base.WaitCursor(False)
        End Try
    End Sub

    ''' <summary>
    ''' Each finder form is reused if it is already visible. The AI-assisted one reruns its analysis
    ''' so it reflects this image.
    ''' </summary>
    Private Sub OptimalStarApertureSelection(ByVal AIassisted As Boolean)
        Try
            If AIassisted Then
                If mAIassistedStarApertureSelectorFormVisible Then
                    mAIassistedStarApertureSelectorForm.BringToFront()
                    mAIassistedStarApertureSelectorForm.PerformAnalysis()   ' if form remained open in the aperture finder mode while it was pressed, then this class performs analysis for the new image and displays it in the aperture finder mode
                Else
                    mAIassistedStarApertureSelectorForm = New AIassistedStarApertureSelectorForm(Me)
                    mAIassistedStarApertureSelectorForm.Initialize()
                    mAIassistedStarApertureSelectorForm.PerformAnalysis()
                End If
            Else
                If mStarApertureSelectorFormVisible Then
                    mStarApertureSelectorForm.BringToFront()
                Else
                    mStarApertureSelectorForm = New OptimalStarApertureSelectorForm(Me)
                    mStarApertureSelectorForm.Initialize()
                End If
            End If
            Exit Sub

        Catch ex As Exception
        End Try
    End Sub

    Private Sub CopyImageToClipboard(ByVal EntireWindow As Boolean)     ' copies imagebox content, salso. copies with labels (EntireWindow=TRUE) 
        Try
            Dim bmp As Bitmap
            If EntireWindow Then    ' copy entire IDcard form to intermediate bitmap
                bmp = Base.ControlToBitmap(Me, False)
            Else    ' copy only Image_pnl contents to intermediate bitmap
                bmp = Base.ControlToBitmap(Image_Pnl, True)
            End If

            ' The True argument keeps the data on the clipboard after the application exits. The
            ' bitmap is disposed only after it has been handed over.
            Clipboard.SetDataObject(bmp, True)      ' put the intermediate bitmap onto clipboard
            bmp.Dispose()
            MsgBox("Copied to Windows Clipboard")   ' notify user
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ReplaceImageInExistingForm()
        Try
            ' Must run before the bitmap is reassigned below, since fBitMap is read right after
            ' it.
            FitsFile.ReplaceImageInExistingFitsFile()   ' referesh FotsFile intstance - this needs to happen - don't remove!!
            Image_PB.Image = FitsFile.fBitMap   ' this forces a refresh - buffer apperantly does not get updated automatically
            Image_PB.Refresh()
            Image_PB_Invalidate()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ShowImageStatistics()
        Try
            ' Only one statistics form is kept per image form; if it is already open it is brought
            ' to front instead.
            If IDCardStatsFormVisible Then
                PhotoRT.ExtendedBringToFront(Me.IDCardStatsForm)
            Else
                Me.IDCardStatsForm = New IDCardStatsForm()
                Dim ImageFOV As New Base.InitializeImageStatisticsParams
                ' FOV values must be filled in before Initialize, which takes them as input.
                RetrieveFOVvalues(ImageFOV)
                Me.IDCardStatsForm.Initialize(Me, ImageFOV)
                Base.ParentChildWindowPlacement(Me, IDCardStatsForm, Base.eWindowPlacementMethod.cTopRightPlacement)
                Me.IDCardStatsForm.BringToFront()
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
