Option Compare Text

Partial Public Class IDCardForm
    Inherits System.Windows.Forms.Form


    Private Sub Negative_TSB_Click(sender As Object, e As EventArgs) Handles Negative_TSB.Click
        If ShowingPngFile Then
            PngFile.NegativeImage = Not PngFile.NegativeImage
            ' Mirrored into the IDCard so the negative setting stays with the card.
            My.Forms.PhotoRT.PM.IDCard.NegativeImage = PngFile.NegativeImage
            UpdateImage(False)
        Else
            FitsFile.NegativeImage = Not FitsFile.NegativeImage
            My.Forms.PhotoRT.PM.IDCard.NegativeImage = FitsFile.NegativeImage
            UpdateImage(True)
        End If
        ' Rebuilding the overlay toolbar sets the button colours for the new negative state.
        Call OverlayToolStrip_Init()  'ToolStripButton colors are correctly set in routine
    End Sub

    Private Sub ZoomToolStrip_Contrast_TB_Scroll(sender As Object, e As EventArgs) Handles ZoomToolStrip_Contrast_TB.MouseUp
        ' Trackbar units are hundredths of the contrast factor, e.g. 137 becomes 1.37.
        FitsFile.Contrast = Math.Round(ZoomToolStrip_Contrast_TB.Value / 100.0, 2)
        ' Handles MouseUp rather than Scroll, so the image is redrawn once when the slider is
        ' released. A release at the same rounded value skips the redraw and leaves
        ' ContrastHasChanged untouched.
        If LastContrastTrackBarValue = FitsFile.Contrast Then Exit Sub
        FitsFile.ContrastHasChanged = True
        Call UpdateImage(True)
        ' Recorded only after UpdateImage returns, so a redraw that throws leaves the old value
        ' and the next release retries.
        LastContrastTrackBarValue = FitsFile.Contrast
        My.Forms.PhotoRT.PM.IDCard.ContrastFactor = FitsFile.Contrast
        ZoomToolStrip_Contrast_TB.Text = (FitsFile.Contrast * 100.0).ToString()
    End Sub

    Private Sub Rotate0_TSB_Click(sender As Object, e As EventArgs) Handles Rotate0_TSB.Click
        If ShowingPngFile Then
            PngFile.RotationAngle = 0
        Else
            FitsFile.RotationAngle = 0
        End If
        My.Forms.PhotoRT.PM.IDCard.RotationAngle = 0
        Call UpdateImage(True)
        ' Exactly one rotation button is disabled, the one for the current angle, so it cannot be
        ' clicked again.
        Rotate0_TSB.Enabled = False
        RotateM90_TSB.Enabled = True
        RotateP90_TSB.Enabled = True
        Rotate180_TSB.Enabled = True
    End Sub

    Private Sub RotateM90_TSB_Click(sender As Object, e As EventArgs) Handles RotateM90_TSB.Click
        If ShowingPngFile Then
            PngFile.RotationAngle = -90
        Else
            FitsFile.RotationAngle = -90
        End If
        My.Forms.PhotoRT.PM.IDCard.RotationAngle = -90
        Call UpdateImage(True)
        Rotate0_TSB.Enabled = True
        RotateM90_TSB.Enabled = False
        RotateP90_TSB.Enabled = True
        Rotate180_TSB.Enabled = True
    End Sub

    Private Sub RotateP90_TSB_Click(sender As Object, e As EventArgs) Handles RotateP90_TSB.Click
        If ShowingPngFile Then
            PngFile.RotationAngle = 90
        Else
            FitsFile.RotationAngle = 90
        End If
        My.Forms.PhotoRT.PM.IDCard.RotationAngle = 90
        Call UpdateImage(True)
        Rotate0_TSB.Enabled = True
        RotateM90_TSB.Enabled = True
        RotateP90_TSB.Enabled = False
        Rotate180_TSB.Enabled = True
    End Sub

    Private Sub Rotate180_TSB_Click(sender As Object, e As EventArgs) Handles Rotate180_TSB.Click
        If ShowingPngFile Then
            PngFile.RotationAngle = 180
        Else
            FitsFile.RotationAngle = 180
        End If
        My.Forms.PhotoRT.PM.IDCard.RotationAngle = 180
        Call UpdateImage(True)
        Rotate0_TSB.Enabled = True
        RotateM90_TSB.Enabled = True
        RotateP90_TSB.Enabled = True
        Rotate180_TSB.Enabled = False
    End Sub

    Private Sub Header_TSB_Click(sender As Object, e As EventArgs) Handles Header_TSB.Click
        Call ShowFITSheader()
    End Sub

    ''' <summary>
    ''' At most one header window is kept; an open one is brought to front instead of a new one
    ''' being created. Errors are swallowed.
    ''' </summary>
    Private Sub ShowFITSheader()
        Try
            If FitsHeaderFormVisible Then
                Call My.Forms.PhotoRT.ExtendedBringToFront(mFitsHeaderForm)
                Exit Sub
            End If
            mFitsHeaderForm = New FitsHeaderForm
            Call mFitsHeaderForm.Initialize(Me)
            Call mFitsHeaderForm.ForceResize()
            Call mFitsHeaderForm.BringToFront()

        Catch ex As Exception

        End Try
    End Sub

    Private Sub Solve_TSB_Click(sender As Object, e As EventArgs) Handles Solve_TSB.Click
        Call SolveClickInternal()
    End Sub

    Public Sub SolveClickInternal()
        Try

            ' An already solved image is not solved again; only the results window is shown.
            If FitsFile.AstrometricallySolved Then
                Call ShowSolverResultsForm()
                Exit Sub
            End If

            Call WaitCursor(True)   'Display an hourglass while solving the image

            ' The solver gets the current PM before Solve is called.
            FitsFile.PM = My.Forms.PhotoRT.PM

            Dim Success As Boolean
            Call MemoryFolder_SkipCalibrationMode(True)  'In this case we know for sure that the image loaded in the FitsFile object matches to the folder of the FIT file name.
            'So we can skip image calibration. For images from the IDcard, we ALWAYS create that image fresh inside the IDcard folder. These images are never comparison star
            'candidates etc. and they will never be stored in the memory folder.

            Call ReportProgress("Solving image...")

            'The following takes approx. 60 sec on a laptop with ST7 camera used. FITS image: 16-bit Starlight camera: 1534 x 1024 pixels
            'Scope: F=1020 mm with camera mounted at f=5.1 for a FOV of 0.75° x 0.5°
            Success = FitsFile.Solve(Me)

            'During the solving process, the Abort_TSB button can be clicked, which sets AbortButtonClicked
            'to tell the solver to abort.

            If Success Then
                ' The WCS header is copied from the solver only on success, so a failed solve
                ' leaves the previous WCS untouched.
                WCS.WCSheader = FitsFile.Solver.WCS_header
                Call AdaptSolveIconColor(Success:=True)
                Catalog_TSB.Enabled = True
                Call ShowSolverResultsForm()
                ' A failed repaint is ignored so it cannot turn a successful solve into an error.
                Try
                    Me.Refresh()
                Catch
                End Try
                Call ReportProgress("")   'Clear status line
                ' An open header window is cleared and rebuilt so it reflects the file as it
                ' stands after solving.
                If FitsHeaderFormVisible Then
                    mFitsHeaderForm.Clear()
                    Call mFitsHeaderForm.Initialize(Me)
                End If
            Else
                Call AdaptSolveIconColor(Success:=False)
                Call WaitCursor(False)
                Dim ErrMsg As String = FitsFile.SolveError
                ' An empty error text is replaced, and the u4b subfolder message is reworded for
                ' the user. The two tests cannot both match.
                If FitsFile.SolveError.Trim = "" Then ErrMsg = "no further info available"
                If FitsFile.SolveError.Contains("should be in u4b subfolder") Then ErrMsg = "insufficient number of catalog stars found"
                Call ReportProgress("")
                MsgBox("Solving of FITS file failed: " & ErrMsg, MsgBoxStyle.Exclamation, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
            End If

            ' Abort is disabled on both the success and failure paths; the Catch does the same.
            Abort_TSB.Enabled = False
            Call WaitCursor(False)  'Display empty cursor again

        Catch ex As Exception
            ' Status line, abort button and cursor are restored before the error is reported.
            Call ReportProgress("")   'Clear status line
            Abort_TSB.Enabled = False
            Call WaitCursor(False)    'Restore cursor after being busy
            Call PhoransothrowError(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' At most one results window is kept. It is placed after Show, at the top right of this form.
    ''' </summary>
    Private Sub ShowSolverResultsForm()
        If mSolverResultsFormVisible Then       'Bring to front if already loaded
            Call My.Forms.PhotoRT.ExtendedBringToFront(mSolverResultsForm)
        Else
            mSolverResultsForm = New SolverResultsForm
            Call mSolverResultsForm.Initialize(Me)
            Call mSolverResultsForm.Show()
            Call ParentChildWindowPlacement(Me, mSolverResultsForm, eWindowPlacementMethod.cTopRightPlacement)
        End If
    End Sub

    ''' <summary>
    ''' The button is found by its Name string, so renaming Solve_TSB stops the icon from changing.
    ''' </summary>
    Private Sub AdaptSolveIconColor(ByVal success As Boolean)
        'Change color of the solve icon to green once solving succeeded or keep color orange if solving failed
        Dim TSIcollection As ToolStripItemCollection = Zoom_TS.Items
        If success Then
            For Each TS As ToolStripItem In TSIcollection
                If TS.Name = "Solve_TSB" Then
                    TS.Image = My.Resources.astrometry_green.ToBitmap
                    Exit Sub
                End If
            Next
        Else
            For Each TS As ToolStripItem In TSIcollection
                If TS.Name = "Solve_TSB" Then
                    TS.Image = My.Resources.astrometry
                    Exit For
                End If
            Next
        End If
    End Sub

    Private Sub Abort_TSB_Click(sender As Object, e As EventArgs) Handles Abort_TSB.Click
        ' Only sets the flag; the running solver checks it and stops.
        AbortButtonClicked = True
    End Sub

    Private Sub Catalog_TSB_Click(sender As Object, e As EventArgs) Handles Catalog_TSB.Click
        Call CatalogClickInternal()
        ' The status line is cleared whether catalog loading succeeded or failed.
        Call ReportProgress("")   'Clear status line
    End Sub

    Public Sub CatalogClickInternal()
        Try
            Dim success As Boolean = PlateSolveFitsImageExtractStarsAndLoadCatalogInfo(True)

            If success Then
                ' Loading catalogs goes through plate solving, so a success also marks the solve
                ' icon green.
                Call AdaptSolveIconColor(Success:=True)
                Call AdaptCatalogsIconColor(Success:=True)
                Call ForceResize()                   'Force redraw of IDcard content since we might have shifted PictureBox x-offset in SolverResultsForm depending of the
                'contents of the LocalSky group box in the Solver form. We allow apparent x-offset shift by multiples of 50 pixels
                If mSolverResultsFormVisible Then
                    ' An open results window is refilled so it shows the newly loaded catalog
                    ' data.
                    Call mSolverResultsForm.PopulateSolverResultsGB()
                End If
            Else
                Call AdaptCatalogsIconColor(Success:=False)
            End If

        Catch ex As Exception
            Call PhoransothrowError(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' The button is found by its Name string, so renaming Catalog_TSB stops the icon from
    ''' changing.
    ''' </summary>
    Private Sub AdaptCatalogsIconColor(ByVal success As Boolean)
        'Change color of the accompanying icon to green once catalogs are loaded or keep it orange if loading failed
        Dim TSIcollection As ToolStripItemCollection = Zoom_TS.Items
        If success Then
            For Each TS As ToolStripItem In TSIcollection
                If TS.Name = "Catalog_TSB" Then
                    TS.Image = My.Resources.StarInCircle_green
                    Exit Sub
                End If
            Next
        Else
            For Each TS As ToolStripItem In TSIcollection
                If TS.Name = "Catalog_TSB" Then
                    TS.Image = My.Resources.StarInCircle
                    Exit For
                End If
            Next
        End If
    End Sub

    Public Enum eFormStatus
        Init
        StarIdentificationFailed
        StarIdentificationCompleted
        AAVSOChartLoadStarted
        AAVSOChartLoadCompleted
        FitsImageLoadStarted
        FitsImageLoadCompleted
        ComparisonStarsSelected
        FitsViewerMode
        None
    End Enum

    Public Class AAVSOBand
        Public band As String
        Public mag As Double
        Public bError As Double
    End Class

    ''' <summary>
    ''' Yields the name and then ever shorter word prefixes, longest first, e.g. "RR Lyr A", "RR
    ''' Lyr", "RR". Repeated inner spaces give empty words, so "A  B" yields "A  B", "A " and "A".
    ''' Empty or blank input yields one empty string.
    ''' </summary>
    Private Iterator Function IterateTrimmedNames(ByVal fullName As String) As IEnumerable(Of String)
        Dim subNames = fullName.Trim().Split(" "c).ToList()

        While subNames.Count > 0
            Yield String.Join(" ", subNames)
            subNames.RemoveAt(subNames.Count - 1)
        End While
    End Function

End Class
