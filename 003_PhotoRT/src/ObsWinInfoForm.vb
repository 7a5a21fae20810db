''' <summary>
''' Shows statistics for the observations held by one observation-window form. When the internet
''' check passes, it also shows catalogue data from AAVSO's VSX for the star named in that window's
''' title. Initialize must run first, because Redraw, FillAAVSOVSXInfo and the closing handler all
''' read the parent form it stores. Initialize sets the parent's visibility flag to True after
''' drawing, and closing sets it back to False. Any click on the form or its controls brings it to
''' the front inside the MDI parent.
''' </summary>
Public Class ObsWinInfoForm
    ''' <summary>
    ''' Assigned only in Initialize; every other member reads it through this field.
    ''' </summary>
    Private ParentObsWinForm As ObsWindowForm
    Private Sub Form_Loading(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Manual start position makes the form use the Location assigned below instead of a
        ' default placement.
        StartPosition = FormStartPosition.Manual
        Dim bounds As Drawing.Rectangle = Screen.PrimaryScreen.Bounds
        ' The point is the screen's full width and height, which is the bottom-right corner of the
        ' primary screen.
        Dim upperCornerPoint As New Point(bounds.Width, bounds.Height)


        Location = upperCornerPoint

        'Bind this form to the MDI parent so it just stays within the MDI
        MdiParent = PhotoRT

        ' Add click event to each control to prevent main window taking
        ' focus from control being clicked, such as a TextBox.
        Me.HandleClickRecursive(Me) ' Recursive, to pick up GroupBoxes.
    End Sub
    ''' <summary>
    ''' Walks the whole control tree depth-first, so controls nested inside GroupBoxes or other
    ''' containers also raise Control_Click.
    ''' </summary>
    Protected Sub HandleClickRecursive(ByVal Container As System.Windows.Forms.Control)
        AddHandler Container.Click, AddressOf Control_Click
        For Each C As System.Windows.Forms.Control In Container.Controls
            AddHandler C.Click, AddressOf Control_Click
            '  this is what makes it recursive
            Me.HandleClickRecursive(C)
        Next
    End Sub
    Private Sub Control_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.BringToFront()
    End Sub
    ''' <summary>
    ''' The parent flag is cleared first, so it is reset even if CollectMemory throws.
    ''' </summary>
    Private Sub Form_Close(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ParentObsWinForm.ObsWinInfoFormVisible = False
        Base.CollectMemory()
    End Sub
    Private Sub Form_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseClick
        Me.BringToFront()
    End Sub

    Public Sub Initialize(mParentObsWinForm As ObsWindowForm)
        ' Any exception here is swallowed silently.
        Try
            MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
            ParentObsWinForm = mParentObsWinForm
            Text = "Info on " & ParentObsWinForm.Text

            Call Redraw()
            ' The flag is set only after Redraw returns, so an exception earlier in the Try leaves
            ' it unchanged.
            ParentObsWinForm.ObsWinInfoFormVisible = True
        Catch ex As Exception

        End Try
    End Sub
    Public Sub Redraw()
        Try
            Base.WaitCursor(True)
            Dim ParentObsWin As ObsWindow = ParentObsWinForm.ParentObsWin
            ObsWinTitle_TB.Text = ParentObsWinForm.TitleLabel.Text

            Dim RawSumMagnitudes As Double
            Dim RawSumMagnitudesSquare As Double
            ParentObsWin.SumMagSumMagSquare(RawSumMagnitudes, RawSumMagnitudesSquare)
            Dim NbrObs As Int64 = ParentObsWin.NbrObs()
            Dim NbrActiveObs As Int64 = ParentObsWin.NbrActiveObs()
            ' The mean is sum/N and the variance is E[x²] minus mean². Example: magnitudes 10 and
            ' 12 give sum 22, sum of squares 244 and N 2, so the mean is 11 and the variance is
            ' 122 - 121 = 1.
            Dim AvgBrightness As Double = RawSumMagnitudes / NbrActiveObs
            Dim BrightnessVariance As Double = (RawSumMagnitudesSquare / NbrActiveObs) - AvgBrightness ^ 2
            ' Converts the population variance to a sample estimate by N/(N-1): sqrt(1*2/1) ≈
            ' 1.414 in the example. With one active observation this divides 0 by 0 and gives NaN,
            ' and with none the mean is already NaN, since Double division does not throw.
            Dim StdDevBrightness As Double = Math.Sqrt(BrightnessVariance * NbrActiveObs / (NbrActiveObs - 1))
            NbrActiveObs_TB.Text = NbrActiveObs
            NbrInactiveObs_TB.Text = NbrObs - NbrActiveObs
            NbrFainterObs_TB.Text = ParentObsWin.NbrFainterThanObs()
            TotalObs_TB.Text = NbrObs

            Dim startTime As Double = ParentObsWin.JDActiveMin()
            Dim EndTime As Double = ParentObsWin.JDActiveMax()

            ' Start and end are rounded to 5 decimals for display only; the span is computed from
            ' the unrounded values.
            startTime_TB.Text = Math.Round(startTime, 5)
            EndTime_TB.Text = Math.Round(EndTime, 5)
            TimeSpan_TB.Text = Math.Round(EndTime - startTime, 5)

            StdDevBrightness_TB.Text = Math.Round(StdDevBrightness,
                                        PhotoRT.PM.MainLevel.BrightnessSignificantDigits)
            VarianceBrightness_TB.Text = Math.Round(BrightnessVariance,
                                        PhotoRT.PM.MainLevel.BrightnessSignificantDigits)
            AvgBrightness_TB.Text = Math.Round(AvgBrightness,
                                        PhotoRT.PM.MainLevel.BrightnessSignificantDigits)

            ' All three visible counts use the same four axis limits, so visible inactive =
            ' visible minus visible active stays consistent.
            Dim XMinVal As Double = ParentObsWin.GetXAxisMinOvershootValue()
            Dim XMaxVal As Double = ParentObsWin.GetXAxisMaxOvershootValue()

            Dim YMinVal As Double = ParentObsWin.GetYAxisMinOvershootValue()
            Dim YMaxVal As Double = ParentObsWin.GetYAxisMaxOvershootValue()

            Dim NbrVisibleObs As Int64 = ParentObsWin.NbrVisibleObs(XMinVal, XMaxVal, YMinVal, YMaxVal)
            Dim NbrVisibleFainterThanObs As Int64 = ParentObsWin.NbrVisibleFainterThanObs(XMinVal, XMaxVal, YMinVal, YMaxVal)
            Dim NbrVisibleActiveObs As Int64 = ParentObsWin.NbrVisibleActiveObs(XMinVal, XMaxVal, YMinVal, YMaxVal)

            NbrVisibleObs_TB.Text = NbrVisibleObs
            NbrVisibleActiveObs_TB.Text = NbrVisibleActiveObs
            NbrVisibleInactiveObs_TB.Text = NbrVisibleObs - NbrVisibleActiveObs
            NbrVisibleFainterObs_TB.Text = NbrVisibleFainterThanObs

            ' Moves focus to the Close button rather than leaving it in a text box.
            Close_Btn.Select()
            Base.WaitCursor(False)
        Catch ex As Exception
            ' The cursor is reset on both paths, so a failure never leaves the wait cursor
            ' showing.
            Base.WaitCursor(False)
            Base.PhoransothrowError(ex, False)
        End Try
    End Sub

    Public Sub FillAAVSOVSXInfo()
        Try
            Dim ok As Boolean = False
            If Base.InternetOK() Then
                VSX_GB.Visible = True
            Else
                ' hide the VSX info and shrink the form
                VSX_GB.Visible = False
                ' When offline, the form is shortened and the Close button moved up to fill the
                ' space left by the hidden VSX group.
                Me.Height = Base.SY(331) + Base.SY(30)
                Close_Btn.Top = Base.SY(264) + Base.SY(30)
                Exit Sub
            End If

            Dim TempName As String = ParentObsWinForm.TitleLabel.Text
            ' Everything from the first "(" on is dropped and the rest trimmed, e.g. "R Leo (V)"
            ' gives "R Leo". A title without "(" is used whole.
            Dim CloseParenPos As Int32 = TempName.IndexOf("(")
            If CloseParenPos <> -1 Then TempName = TempName.Substring(0, CloseParenPos).Trim

            Dim ObsWinName As String = TempName
            Dim RA As String, Dec As String
            Dim MagRange As String
            Dim VarType As String
            Dim Period As String
            ok = Base.GetCoordFromAAVSO(ObsWinName, RA, Dec, MagRange, VarType, Period, "", False)

            If ok Then
                ' RA arrives as a string and is converted implicitly. Text that is not numeric
                ' throws, and the empty Catch leaves the fields as they were.
                Dim tempval As Double = RA
                RA_TB.Text = Base.Hours_Double_To_HHMMSS_String(tempval, 2)
                RA_TB.Text = Base.DelimitRADecStringBySpaces(RA_TB.Text)
                RA_TB.Text = Base.PrettyPrintRA(RA_TB.Text, True, 2)
                tempval = Dec
                Dec_TB.Text = Base.Hours_Double_To_HHMMSS_String(tempval, 2)
                Dec_TB.Text = Base.DelimitRADecStringBySpaces(Dec_TB.Text)
                Dec_TB.Text = Base.PrettyPrintDeg(Dec_TB.Text, True, 2)
                MagRange_TB.Text = MagRange
                VarType_TB.Text = VarType
                Period_TB.Text = Period
            Else
                ' A failed lookup fills every VSX field with placeholder text.
                RA_TB.Text = "No VSX entry"
                Dec_TB.Text = "-"
                MagRange_TB.Text = "-"
                VarType_TB.Text = "-"
                Period_TB.Text = "-"
            End If

        Catch ex As Exception

        End Try
    End Sub
#Region "User Interface"
    ''' <summary>
    ''' Close raises FormClosing, which clears the parent's visibility flag.
    ''' </summary>
    Private Sub Close_Btn_Click(sender As Object, e As EventArgs) Handles Close_Btn.Click
        Me.Close()
    End Sub

#End Region
End Class
