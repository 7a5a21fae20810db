' Shows the plate-solving and image-geometry results of one FITS file, taken from the IDCardForm
' passed to Initialize, in a child window of the PhotoRT main form. Initialize must run first: it
' links the parent card, sets that card's mSolverResultsFormVisible flag, which closing clears
' again, and calls PopulateSolverResultsGB, which ends by calling PopulateImageGB. The image-size
' step also writes the solved field size into PhotoRT's settings and saves them. Text comparison
' is set to case-insensitive, so the solver-name checks below match regardless of letter case.
Option Compare Text

Public Class SolverResultsForm

    Public ParentIDCardForm As IDCardForm

    Private mClosing As Boolean = False

    ''' <summary>
    ''' Sexagesimal text saved when the mouse enters a coordinate box, so that leaving the box can
    ''' restore it.
    ''' </summary>
    Private originalRAValue As String
    Private originalDECValue As String

    Private Sub Form_Loading(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Any exception here is swallowed, so the form still loads even if placement or menu
        ' updates fail.
        Try
            ' puts form to the bullet proof bottom right location no matter the screen resolution (!!!)
            Me.StartPosition = FormStartPosition.Manual
            ' The window's top-left corner is set to the primary screen's full width and height.
            Dim point As New Drawing.Point(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)
            Me.Location = point
            Me.MdiParent = PhotoRT

            PhotoRT.UpdateMainMenuItemsVisibility()
            ' Clicking the form or any nested control brings this window to the front.
            HandleClickRecursive(Me)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub HandleClickRecursive(ByVal container As Control)
        ' Each child is passed to this method after its handler is added, so it also gets a second
        ' handler here; a click can call BringToFront more than once.
        AddHandler container.Click, AddressOf Control_Click

        For Each ctrl As Control In container.Controls
            AddHandler ctrl.Click, AddressOf Control_Click
            HandleClickRecursive(ctrl)
        Next
    End Sub
    Private Sub Control_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.BringToFront()
    End Sub
    Private Sub Form_Close(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        CloseForm()
    End Sub

    Private Sub CloseForm()
        Try
            WaitCursor(False)
            ' Tells the parent card that no results window is open any more.
            ParentIDCardForm.mSolverResultsFormVisible = False
            mClosing = True
            CollectMemory()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Close_Btn_Click(sender As Object, e As EventArgs) Handles Close_Btn.Click
        Close()
    End Sub

    Private Sub Form_Activate(sender As Object, e As EventArgs) Handles Me.Activated
        PhotoRT.ExtendedBringToFront(Me)
    End Sub
    ''' <summary>
    ''' Despite the name, this runs on ResizeBegin, which starts when the user drags or resizes the
    ''' window.
    ''' </summary>
    Private Sub Form_LocationChanged(sender As Object, e As EventArgs) Handles Me.ResizeBegin
        PhotoRT.ExtendedBringToFront(Me)
    End Sub

    Public Sub Initialize(ByVal mParentIDCardForm As IDCardForm)
        Try
            Me.MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
            ParentIDCardForm = mParentIDCardForm
            ParentIDCardForm.mSolverResultsFormVisible = True

            ' The caption is cut to fit the form width plus an extra margin.
            Me.Text = TruncatedFormTitle("Solver results of " & ParentIDCardForm.FitsFile.FileName, Me.Width + SX(60), "Start")

            PopulateSolverResultsGB()
        Catch ex As Exception
        End Try
    End Sub

    Public Sub PopulateSolverResultsGB()
        Try
            AstrometricSolver_TB.Text = ParentIDCardForm.FitsFile.Solver.Name()

            ' UCAC4 is only a default: the solver Select below replaces it for the four known
            ' solver names, so it remains only for other solvers.
            Select Case PhotoRT.PM.MainLevel.SelectedSolverCatalogIndex
                Case 0
                    AstrometricCatalog_TB.Text = "UCAC4"
            End Select

            Select Case AstrometricSolver_TB.Text
                Case "ASTAP"
                    AstrometricCatalog_TB.Text = "D50 (Gaia)"
                    NbrOfCatalogStars_Lbl.Text = "Nbr of " & AstrometricCatalog_TB.Text & " catalog stars: "
                Case "WCSAutoSolver"
                    AstrometricCatalog_TB.Text = "Gaia DR3"
                    NbrOfCatalogStars_Lbl.Text = "Nbr of " & AstrometricCatalog_TB.Text & " catalog stars: "
                Case "Astrometry.net"
                    AstrometricCatalog_TB.Text = "Astrometry.net"
                    NbrOfCatalogStars_Lbl.Text = "Nbr of " & AstrometricCatalog_TB.Text & " catalog stars: "
                Case "PlateSolve3"
                    AstrometricCatalog_TB.Text = "UCAC4/Gaia DR2"
                    ' A shorter label wording is used because this catalog name is longer.
                    NbrOfCatalogStars_Lbl.Text = "Nbr of " & AstrometricCatalog_TB.Text & " cat. stars: "
            End Select

            Try
                ' If the photometric catalog cannot be read, the catch shows "--" and resets both
                ' count labels to generic wording, replacing the solver-specific label set above.
                Dim PM_Text = ParentIDCardForm.FitsFile.PhotometricCatalog.Name()

                PhotometricCatalog_TB.Text = PM_Text
                NbrOfMatchedStars_Lbl.Text = "Nbr of matched " & PM_Text & " stars: "
            Catch ex As Exception
                PhotometricCatalog_TB.Text = "--"
                NbrOfCatalogStars_Lbl.Text = "Nbr of catalog stars: "
                NbrOfMatchedStars_Lbl.Text = "Nbr of matched stars: "
            End Try

            ' A zero or negative count means no value, so it is shown as "--".
            If ParentIDCardForm.FitsFile.NbrExtractedStars <= 0 Then
                NbrOfExtractedStars_TB.Text = "--"
            Else
                NbrOfExtractedStars_TB.Text = ParentIDCardForm.FitsFile.NbrExtractedStars.ToString
            End If

            Try
                If ParentIDCardForm.FitsFile.NbrUCAC4catalogStars <= 0 Then
                    NbrOfCatalogStars_TB.Text = "--"
                Else
                    NbrOfCatalogStars_TB.Text = ParentIDCardForm.FitsFile.NbrUCAC4catalogStars.ToString
                End If
            Catch ex As Exception
                NbrOfCatalogStars_TB.Text = "--"
            End Try


            If ParentIDCardForm.FitsFile.NbrMatchedStars <= 0 Then
                NbrOfMatchedStars_TB.Text = "--"
            Else
                NbrOfMatchedStars_TB.Text = ParentIDCardForm.FitsFile.NbrMatchedStars.ToString
            End If

            ' Runs inside this Try, so an exception in the image fields is swallowed and leaves
            ' the remaining fields as they were.
            PopulateImageGB()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub PopulateImageGB()
        ' On Error Resume Next
        CenterRA_TB.Text = PrettyPrintRA(Hours_Double_To_HHMMSS_String(ParentIDCardForm.FitsFile.Solver.CenterRAd, 1), True, 1)
        CenterDec_TB.Text = PrettyPrintDeg(Hours_Double_To_HHMMSS_String(ParentIDCardForm.FitsFile.Solver.CenterDEd, 1), True, 1)

        ' A zero width counts as unsolved. Otherwise both sides are rounded to one decimal, e.g.
        ' 45.27 by 30 gives 45.3 and 30, padded by AddTrailingZeroesFrac and marked with arcminute
        ' primes.
        If InvalidDouble(ParentIDCardForm.FitsFile.Solver.ImageSizeWidthArcMin) OrElse (ParentIDCardForm.FitsFile.Solver.ImageSizeWidthArcMin = 0) Then
            Size_TB.Text = "--"
        Else
            Size_TB.Text = AddTrailingZeroesFrac(Math.Round(ParentIDCardForm.FitsFile.Solver.ImageSizeWidthArcMin, 1), 1) & "'x" & AddTrailingZeroesFrac(Math.Round(ParentIDCardForm.FitsFile.Solver.ImageSizeHeightArcMin, 1), 1) & "'"
            ' update main form info as well
            PhotoRT.PM.MainLevel.ImageWidthArcMin = ParentIDCardForm.FitsFile.Solver.ImageSizeWidthArcMin
            PhotoRT.PM.MainLevel.ImageHeightArcMin = ParentIDCardForm.FitsFile.Solver.ImageSizeHeightArcMin
            ' The solved field size is saved to the settings file every time the results are
            ' shown.
            PhotoRT.PM.WriteMemoryToFile(False)
        End If

        If InvalidDouble(ParentIDCardForm.FitsFile.Solver.XPixelSizeArcSec) Then
            PixelScale_TB.Text = "--"
        Else
            ' Chr(34) is the double quote used as the arcsecond sign, e.g. 1.234 and 1.238 give
            ' 1.23"x1.24".
            PixelScale_TB.Text = Math.Round(ParentIDCardForm.FitsFile.Solver.XPixelSizeArcSec, 2).ToString & Chr(34) & "x"
            PixelScale_TB.Text &= Math.Round(ParentIDCardForm.FitsFile.Solver.YPixelSizeArcSec, 2).ToString & Chr(34)
        End If

        ' The angle comes from the WCS header, except for PlateSolve3, whose own value replaces
        ' it.
        Dim RollAngle As Double = RollAngleDegreesFromWCS(ParentIDCardForm.FitsFile.Solver.WCS_header)
        If ParentIDCardForm.FitsFile.Solver.Name = "PlateSolve3" Then
            RollAngle = ParentIDCardForm.FitsFile.Solver.RollAngleDegrees
        End If

        If InvalidDouble(RollAngle) Then
            RollAngle_TB.Text = "--"
        Else
            ' ChrW(176) is the degree sign.
            RollAngle_TB.Text = Math.Round(RollAngle, 1).ToString & ChrW(176)
        End If

        ' A zero residual is treated as missing, just like an invalid number.
        If InvalidDouble(ParentIDCardForm.FitsFile.Solver.MatchedStarsAvgResidual) OrElse (ParentIDCardForm.FitsFile.Solver.MatchedStarsAvgResidual = 0) Then
            MatchedStarsAvgResidual_TB.Text = "--"
        Else
            MatchedStarsAvgResidual_TB.Text = Math.Round(ParentIDCardForm.FitsFile.Solver.MatchedStarsAvgResidual, 2).ToString & Chr(34)
        End If

        If InvalidDouble(ParentIDCardForm.FitsFile.FWHMarcsec) Then
            FWHM_TB.Text = "--"
            ' The star-count note is cleared so that no stale count stays next to "--".
            FWHMcount_Lbl.Text = ""
        Else
            FWHM_TB.Text = Math.Round(ParentIDCardForm.FitsFile.FWHMarcsec, 2).ToString & Chr(34)
            FWHMcount_Lbl.Text = "(based on " & ParentIDCardForm.FitsFile.FWHMnbrStarsUsed.ToString & " stars)"
        End If

        ' The group caption is only changed, never reset, so it is set once per window.
        If ParentIDCardForm.FitsFile.IsBlindSolved Then
            Solver_GB.Text = "Solver (blind solved)"
        End If
    End Sub

    Private Sub CenterRA_TB_MouseEnter(sender As Object, e As EventArgs) Handles CenterRA_TB.MouseEnter
        Try
            If CenterRA_TB.Text <> "" Then
                originalRAValue = CenterRA_TB.Text
                ' The conversion gives RA in hours, and times 15 turns that into degrees; e.g. 5.5
                ' hours shows as 82.5. The Double is converted implicitly to text.
                CenterRA_TB.Text = RAorDECsexagesimalTodegrees(originalRAValue) * 15
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub CenterRA_TB_MouseLeave(sender As Object, e As EventArgs) Handles CenterRA_TB.MouseLeave
        ' Before any mouse enter the saved value is Nothing, which VB treats as equal to "", so
        ' the box is left alone.
        If originalRAValue <> "" Then
            CenterRA_TB.Text = originalRAValue
        End If
    End Sub


    Private Sub CenterDec_TB_MouseEnter(sender As Object, e As EventArgs) Handles CenterDec_TB.MouseEnter
        Try
            If CenterDec_TB.Text <> "" Then
                originalDECValue = CenterDec_TB.Text
                ' Declination is already in degrees, so there is no times-15 scaling as there is
                ' for RA.
                CenterDec_TB.Text = RAorDECsexagesimalTodegrees(originalDECValue)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub CenterDec_TB_MouseLeave(sender As Object, e As EventArgs) Handles CenterDec_TB.MouseLeave
        If originalDECValue <> "" Then
            CenterDec_TB.Text = originalDECValue
        End If
    End Sub

End Class
