' Provides a ringset viewer window that measures one aperture on an image for its parent ID card
' form. Initialize must be called first. It loads the aperture, gap and annulus radii from the
' shared settings and builds the APR measurer. UpdateApertureResults then places the rings at a
' requested point, snapping to a nearby extracted star, and fills the labels with background, SNR,
' eccentricity and HFD values. Edits to the ring sizes or the exclude-stars box are written back
' to the shared settings, the parent form, the measurer and sibling forms, then saved to file.
Option Compare Text

Public Class ApertureToolForm
    ''' <summary>
    ''' Set by Initialize. It is used by the close handler and by every ValueChanged handler, so
    ''' those handlers need Initialize to have run first.
    ''' </summary>
    Public ParentIDCardForm As IDCardForm
    Private MyAPR As APR
    Public MatchingStar As FitsFile.PhoransoStar
    ''' <summary>
    ''' Stays False until Initialize has set up the controls and MyAPR. The ValueChanged handlers
    ''' check it, so filling the up-down controls during setup does not write settings back or save
    ''' them to file.
    ''' </summary>
    Private Initialized As Boolean = False
    Private Logger As New Logger

    Private Sub Form_Loading(sender As Object, e As EventArgs) Handles Me.Load
        Try
            StartPosition = FormStartPosition.Manual

            ' Places the form's top-left corner at the point whose coordinates are the primary
            ' screen's full width and height.
            Dim upperRightCorner As New System.Drawing.Point(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)
            Location = upperRightCorner

            MdiParent = PhotoRT

            PhotoRT.UpdateMainMenuItemsVisibility()

            HandleClickRecursive(Me)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Subscribes Control_Click to the form and, through recursion, to all nested controls present
    ''' when the form loads, so a click anywhere raises the window. Controls added later are not
    ''' covered.
    ''' </summary>
    Protected Sub HandleClickRecursive(Container As Control)
        AddHandler Container.Click, AddressOf Control_Click
        For Each Ctrl As Control In Container.Controls
            AddHandler Ctrl.Click, AddressOf Control_Click
            HandleClickRecursive(Ctrl)
        Next
    End Sub
    Private Sub Control_Click(sender As Object, e As EventArgs)
        BringToFront()
    End Sub

    Private Sub Form_Close(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            WaitCursor(False)
            ' Undoes the flag that Initialize set to True, so the parent card knows the viewer is
            ' gone.
            ParentIDCardForm.ApertureToolFormVisible = False

            CollectMemory()
        Catch ex As Exception
        End Try
    End Sub
    Private Sub Form_Activate(sender As Object, e As EventArgs) Handles Me.Activated
        PhotoRT.ExtendedBringToFront(Me)
    End Sub

    Public Function Initialize(ByVal mParentIDCardForm As IDCardForm, ByVal mFitsFile As FitsFile) As Boolean
        Try
            ' Cleared first so the ValueChanged events raised by the up-down assignments below are
            ' ignored.
            Initialized = False
            ParentIDCardForm = mParentIDCardForm
            ParentIDCardForm.ApertureToolFormVisible = True
            Text = "Ringset viewer of " & ExtractFileNameFromPath(ParentIDCardForm.FitsFile.FileName)

            ' A stored radius of zero is treated as unset and replaced with a default of 3, 6 or
            ' 8. Nonzero saved values are kept.
            If PhotoRT.PM.MainLevel.ApertureRings_Aperture = 0 Then PhotoRT.PM.MainLevel.ApertureRings_Aperture = 3
            If PhotoRT.PM.MainLevel.ApertureRings_Gap = 0 Then PhotoRT.PM.MainLevel.ApertureRings_Gap = 6
            If PhotoRT.PM.MainLevel.ApertureRings_Annulus = 0 Then PhotoRT.PM.MainLevel.ApertureRings_Annulus = 8

            ParentIDCardForm.ApertureRings_Aperture = PhotoRT.PM.MainLevel.ApertureRings_Aperture
            ParentIDCardForm.ApertureRings_Gap = PhotoRT.PM.MainLevel.ApertureRings_Gap
            ParentIDCardForm.ApertureRings_Annulus = PhotoRT.PM.MainLevel.ApertureRings_Annulus

            StarAperture_UD.Value = PhotoRT.PM.MainLevel.ApertureRings_Aperture
            Gap_UD.Value = PhotoRT.PM.MainLevel.ApertureRings_Gap
            SkyAnnulus_UD.Value = PhotoRT.PM.MainLevel.ApertureRings_Annulus

            ' The shared SkyBGMeanChecked setting selects whether the sky background uses the mean
            ' or the median.
            Dim BackgroundType As APR.eBackgroundType
            If PhotoRT.PM.MainLevel.SkyBGMeanChecked = True Then
                BackgroundType = APR.eBackgroundType.Mean
            Else
                BackgroundType = APR.eBackgroundType.Median
            End If

            Dim RS As New APR.RingSet(PhotoRT.PM.MainLevel.ApertureRings_Aperture, PhotoRT.PM.MainLevel.ApertureRings_Gap, PhotoRT.PM.MainLevel.ApertureRings_Annulus, PhotoRT.PM, ParentIDCardForm.FitsFile, True)
            ' The rings start at the image centre. The "/" operator yields a Double, so a 1025 x
            ' 768 header gives (512.5, 384).
            MyAPR = New APR(mFitsFile.HeaderWidth() / 2, mFitsFile.HeaderHeight() / 2, RS, BackgroundType, mFitsFile, PhotoRT.PM)
            EmptyApertureResults()
            ' Set before MyAPR.Init runs, so the Init result becomes the return value while the
            ' handlers are already active.
            Initialized = True
            Return MyAPR.Init(PhotoRT.PM)
        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "RingsetViewerToolForm - Initialize failed: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True unless an exception occurs. Measurement failures are reported only through
    ''' ErrorMessage, and each later failure replaces the earlier message.
    ''' </summary>
    Public Function UpdateApertureResults(ByVal X As Double, ByVal Y As Double, ByRef ErrorMessage As String) As Boolean
        Try
            Dim Distance As Double
            ' This local hides the public MatchingStar field, so the field is not updated by this
            ' method.
            Dim MatchingStar As FitsFile.PhoransoStar
            ParentIDCardForm.FitsFile.FindNearestExtractedStar(X, Y, Distance, MatchingStar)
            Dim StarWasFound As Boolean = False
            ' Snaps only when the nearest extracted star lies within 3 pixels. A click at (100,
            ' 200) with a star at (101.5, 199) is about 1.8 pixels away and moves to (101.5, 199).
            ' A star 4 pixels away leaves the click point and passes Nothing as the star.
            If Distance > 3 Then
                MatchingStar = Nothing
                StarWasFound = False
            Else
                X = MatchingStar.X
                Y = MatchingStar.Y
                StarWasFound = True
            End If

            MyAPR.X0 = X
            MyAPR.Y0 = Y
            ' The exclude-stars option is read from the checkbox on every call. The change handler
            ' stores it in the settings but does not touch MyAPR.
            MyAPR.ExcludeStarsInGapToAnnulusArea = ExcludeStars_CB.Checked
            MyAPR.PhotometryMode = False
            Dim CurrApertureResult As APR.ApertureResult = New APR.ApertureResult
            ' Computes the background first, because IntensityValues is called afterward on the
            ' same CurrApertureResult.
            If MyAPR.BackgroundValues(CurrApertureResult, , , MatchingStar, False) = False Then
                EmptyApertureResults()
                ErrorMessage = MyAPR.ErrorMessage
            End If
            If CurrApertureResult.BackgroundStDev = 0 Then
                ErrorMessage = "background standard deviation is 0. Erroneous value"
            End If
            If MyAPR.IntensityValues(CurrApertureResult, MatchingStar) = False Then
                EmptyApertureResults()
                ErrorMessage = MyAPR.ErrorMessage
            End If

            ' In FITS, BITPIX -32 and -64 mark floating-point pixels, which are shown with 4
            ' decimals. Integer images are shown with 0 decimals.
            Dim BITPIX As Integer = CInt(MyAPR.FitsFile.MyFitsImage.Header.GetKeyValue("BITPIX"))
            Dim DecimalPlaces As Int16 = 0
            If BITPIX = -32 OrElse BITPIX = -64 Then DecimalPlaces = 4
            BGMinimum_Lbl.Text = "Minimum: " & Math.Round(CurrApertureResult.BackgroundMin, DecimalPlaces).ToString
            BGMaximum_Lbl.Text = "Maximum: " & Math.Round(CurrApertureResult.BackgroundMax, DecimalPlaces).ToString
            BGMean_Lbl.Text = "Mean: " & Math.Round(CurrApertureResult.BackgroundMean, DecimalPlaces).ToString
            BGMedian_Lbl.Text = "Median: " & Math.Round(CurrApertureResult.BackgroundMedian, DecimalPlaces).ToString
            BGNbrPixels_Lbl.Text = "Nbr pixels: " & CurrApertureResult.BackgroundCount.ToString
            If InvalidDouble(CurrApertureResult.BackgroundStDev) = True Then
                BGStdDev_Lbl.Text = "Standard Dev: --"
            Else
                BGStdDev_Lbl.Text = "Standard Dev: " & Math.Round(CurrApertureResult.BackgroundStDev, DecimalPlaces).ToString
            End If

            If ExcludeStars_CB.Checked = True Then
                BGNbrStarsInAnnulus_Lbl.Text = "Extracted stars in Sky annulus: " & CurrApertureResult.NbrExtractedStarsInSkyAnnulus.ToString
                BGNbrStarsInAnnulus_Lbl.Visible = True
            Else
                BGNbrStarsInAnnulus_Lbl.Visible = False
            End If

            ' A zero SNR is treated like an invalid one and shown as "--". Bold marks a computed
            ' value.
            If InvalidDouble(CurrApertureResult.SNR) = True OrElse CurrApertureResult.SNR = 0 Then
                OtherSNR_Lbl.Text = "SNR: --"
                OtherSNR_Lbl.Font = New Font(OtherSNR_Lbl.Font, FontStyle.Regular)
            Else
                ' The SNR gets two more decimals than the pixel values: 2 for integer images and 6
                ' for floating-point ones.
                OtherSNR_Lbl.Text = "SNR: " & AddTrailingZeroesFrac(Math.Round(CurrApertureResult.SNR, DecimalPlaces + 2), 2)
                OtherSNR_Lbl.Font = New Font(OtherSNR_Lbl.Font, FontStyle.Bold)
            End If

            If InvalidDouble(CurrApertureResult.Flatness) = True OrElse CurrApertureResult.Flatness = 0 Then
                OtherFlatness_Lbl.Text = "Star eccentricity: --"
                OtherFlatness_Lbl.Font = New Font(OtherFlatness_Lbl.Font, FontStyle.Regular)
            Else
                OtherFlatness_Lbl.Text = "Star eccentricity: " & AddTrailingZeroesFrac(Math.Round(CurrApertureResult.Flatness, 2), 2)
                OtherFlatness_Lbl.Font = New Font(OtherFlatness_Lbl.Font, FontStyle.Bold)
            End If


            ' With a snapped star the centre comes from the star. Otherwise it comes from
            ' CurrApertureResult.X and Y.
            If IsSomething(MatchingStar) Then
                OtherCenter_Lbl.Text = "Aperture center: (" & Math.Round(MatchingStar.X, 0).ToString & ", " & Math.Round(MatchingStar.Y, 0).ToString & ")"
                OtherCenter_Lbl.Font = New Font(OtherCenter_Lbl.Font, FontStyle.Bold)

                ' HFD is looked up only for the solver named ASTAP. For other solvers the label is
                ' hidden.
                If ParentIDCardForm.FitsFile.Solver.Name = "ASTAP" Then
                    Dim MatchedStar As FitsFile.PhoransoStar
                    Dim MatchedStarIndex As Double
                    Dim StarHFD As Double
                    Dim StarExtraValue As Double
                    ' The search uses X and Y after snapping, and it reuses Distance, so the same
                    ' 3-pixel limit applies to the matched star.
                    ParentIDCardForm.FitsFile.FindNearestMatchedStar(X, Y, Distance, MatchedStar, MatchedStarIndex, StarHFD, StarExtraValue)
                    If Distance > 3 Then
                        HFD_Lbl.Text = "HFD: --"
                        HFD_Lbl.Font = New Font(HFD_Lbl.Font, FontStyle.Regular)
                    Else
                        HFD_Lbl.Text = "HFD: " & AddTrailingZeroesFrac(Math.Round(StarHFD, 1), 1)
                        HFD_Lbl.Font = New Font(HFD_Lbl.Font, FontStyle.Bold)
                    End If
                Else
                    ' Nothing in this class sets HFD_Lbl.Visible back to True.
                    HFD_Lbl.Visible = False
                End If
            Else
                OtherCenter_Lbl.Text = "Aperture center: (" & Math.Round(CurrApertureResult.X, 0).ToString & ", " & Math.Round(CurrApertureResult.Y, 0).ToString & ")"
                OtherCenter_Lbl.Font = New Font(OtherCenter_Lbl.Font, FontStyle.Regular)

                HFD_Lbl.Text = "HFD: --"
                HFD_Lbl.Font = New Font(HFD_Lbl.Font, FontStyle.Regular)
            End If

            OtherMaxPixVal_Lbl.Text = "Max pixel value: " & Math.Round(CurrApertureResult.MaxPixelValue, DecimalPlaces).ToString

            Return True
        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "UpdateApertureResults failed: " & ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Resets each result label to its caption with no value. Fonts and visibility are left
    ''' unchanged.
    ''' </summary>
    Private Sub EmptyApertureResults()
        BGMinimum_Lbl.Text = "Minimum: "
        BGMaximum_Lbl.Text = "Maximum: "
        BGMean_Lbl.Text = "Mean: "
        BGMedian_Lbl.Text = "Median: "
        BGStdDev_Lbl.Text = "Standard Dev: "
        BGNbrPixels_Lbl.Text = "Nbr pixels: "
        BGNbrStarsInAnnulus_Lbl.Text = "Extracted stars in Sky annulus: "
        OtherCenter_Lbl.Text = "Aperture center: "
        OtherMaxPixVal_Lbl.Text = "Max pixel value: "
        OtherSNR_Lbl.Text = "SNR: "
        HFD_Lbl.Text = "HFD: "
        OtherFlatness_Lbl.Text = "Star eccentricity: "
    End Sub

    ''' <summary>
    ''' Each ring-size handler passes the new radius to the shared settings, the parent card form
    ''' and MyAPR's ring set. It also updates the photometry settings form if it is open and the
    ''' aperture form through PhotoRT, then saves the settings. The UpdateApertureForm_ call uses
    ''' CInt of the value.
    ''' </summary>
    Private Sub StarAperture_UD_ValueChanged(sender As Object, e As EventArgs) Handles StarAperture_UD.ValueChanged
        Try
            If Initialized = False Then Exit Sub
            PhotoRT.PM.MainLevel.ApertureRings_Aperture = StarAperture_UD.Value
            ParentIDCardForm.ApertureRings_Aperture = PhotoRT.PM.MainLevel.ApertureRings_Aperture
            ' MyAPR gets the new radius here, but nothing is remeasured until
            ' UpdateApertureResults runs again.
            MyAPR.ARingSet.Aperture = PhotoRT.PM.MainLevel.ApertureRings_Aperture

            If PhotoRT.mPhotometrySettingsFormVisible Then PhotoRT.mPhotometrySettingsForm.Settings_StarAperturePix_UD.Value = PhotoRT.PM.MainLevel.ApertureRings_Aperture
            PhotoRT.UpdateApertureForm_StarAperture(CInt(PhotoRT.PM.MainLevel.ApertureRings_Aperture))

            PhotoRT.PM.WriteMemoryToFile(False)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Same propagation as StarAperture_UD_ValueChanged, applied to the gap between the star
    ''' aperture and the sky annulus.
    ''' </summary>
    Private Sub Gap_UD_ValueChanged(sender As Object, e As EventArgs) Handles Gap_UD.ValueChanged
        Try
            If Initialized = False Then Exit Sub
            PhotoRT.PM.MainLevel.ApertureRings_Gap = Gap_UD.Value
            ParentIDCardForm.ApertureRings_Gap = PhotoRT.PM.MainLevel.ApertureRings_Gap
            MyAPR.ARingSet.Gap = PhotoRT.PM.MainLevel.ApertureRings_Gap

            If PhotoRT.mPhotometrySettingsFormVisible Then PhotoRT.mPhotometrySettingsForm.Settings_Gap_UD.Value = PhotoRT.PM.MainLevel.ApertureRings_Gap
            PhotoRT.UpdateApertureForm_Gap(CInt(PhotoRT.PM.MainLevel.ApertureRings_Gap))

            PhotoRT.PM.WriteMemoryToFile(False)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Same propagation as StarAperture_UD_ValueChanged, applied to the sky annulus width.
    ''' </summary>
    Private Sub SkyAnnulus_UD_ValueChanged(sender As Object, e As EventArgs) Handles SkyAnnulus_UD.ValueChanged
        Try
            If Initialized = False Then Exit Sub
            PhotoRT.PM.MainLevel.ApertureRings_Annulus = SkyAnnulus_UD.Value
            ParentIDCardForm.ApertureRings_Annulus = PhotoRT.PM.MainLevel.ApertureRings_Annulus
            MyAPR.ARingSet.Annulus = PhotoRT.PM.MainLevel.ApertureRings_Annulus

            If PhotoRT.mPhotometrySettingsFormVisible Then PhotoRT.mPhotometrySettingsForm.Settings_SkyAnnulus_UD.Value = PhotoRT.PM.MainLevel.ApertureRings_Annulus
            PhotoRT.UpdateApertureForm_SkyAnnulus(CInt(PhotoRT.PM.MainLevel.ApertureRings_Annulus))

            PhotoRT.PM.WriteMemoryToFile(False)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' The flag is stored under PM.IDCard, not MainLevel, and it is not passed to MyAPR here.
    ''' </summary>
    Private Sub ExcludeStars_CB_CheckedChanged(sender As Object, e As EventArgs) Handles ExcludeStars_CB.CheckedChanged
        Try
            If Initialized = False Then Exit Sub
            PhotoRT.PM.IDCard.ExcludeStars = ExcludeStars_CB.Checked

            If PhotoRT.mPhotometrySettingsFormVisible Then PhotoRT.mPhotometrySettingsForm.Settings_ExcludeStars_CB.Checked = PhotoRT.PM.IDCard.ExcludeStars
            PhotoRT.UpdateApertureForm_ExcludeStars(PhotoRT.PM.IDCard.ExcludeStars)

            PhotoRT.PM.WriteMemoryToFile(False)
        Catch ex As Exception
        End Try
    End Sub
End Class
