' Converts between a UT calendar date and a Julian Date, with the field InternalJD as the single
' stored value. Initialize seeds it from the current time, ToJD_Btn recomputes it from the date
' text boxes through Jd, and JD_TB_Leave parses it from the JD box. FromJD_Btn and the two Display
' routines redraw the date boxes from it, either as hour, minute and second or as a fractional
' day, depending on UseDayFraction_CB. The Leave handlers replace non-numeric or out-of-range
' entries with the matching component of the current UTC time. The form registers as an MDI child
' of PhotoRT and clears PhotoRT's visibility flag when it closes.
Option Explicit On

Public Class JDcalculatorForm

    Private Sub Form_Loading(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Me.StartPosition = FormStartPosition.Manual
            ' Uses the primary screen's width and height as the location, so the form's top-left
            ' corner starts at that screen's bottom-right corner; any failure here is swallowed by
            ' the empty Catch.
            Dim ScreenPosition As New Point(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)
            Me.Location = ScreenPosition
            Me.MdiParent = PhotoRT

            'Join the MDI parent by having clicks on this form bring other MDI children forms to the front when clicked
            HandleClickRecursive(Me)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Walks the whole control tree so that a click on the form or on any nested control brings
    ''' this form to the front; child controls are reached both by the loop and by the recursive
    ''' call on themselves.
    ''' </summary>
    Protected Sub HandleClickRecursive(ByVal Container As Control)
        AddHandler Container.Click, New EventHandler(AddressOf Control_Click)

        For Each ctl As Control In Container.Controls
            AddHandler ctl.Click, New EventHandler(AddressOf Control_Click)
            HandleClickRecursive(ctl)
        Next
    End Sub

    ''' <summary>
    ''' Shared Click handler for every control hooked by HandleClickRecursive.
    ''' </summary>
    Private Sub Control_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.BringToFront()
    End Sub

    ''' <summary>
    ''' Clears PhotoRT's open flag on closing; as elsewhere in this form, exceptions are swallowed.
    ''' </summary>
    Private Sub Form_Close(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            'Set the flag that indicates this form is NOT open
            PhotoRT.JDcalculatorFormVisible = False

            Call CollectMemory()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Form_MouseClick(sender As Object, e As MouseEventArgs) Handles Me.MouseClick
        'bring this form to the front
        Me.BringToFront()
    End Sub

    ''' <summary>
    ''' Holds the JD at full precision; JD_TB only shows a rounded copy, and FromJD_Btn and the
    ''' Display routines read this field rather than the text box.
    ''' </summary>
    Dim InternalJD As Double
    Sub Initialize()
        Try
            Me.MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
            Dim UT As DateTime
            UT = DateTime.Now.ToUniversalTime
            ' Seeds InternalJD from JDNow, while the text boxes below are filled from the separate
            ' DateTime UT read just above.
            InternalJD = JDNow() 'initial JD is right now

            Year_TB.Text = UT.Year
            Month_TB.Text = UT.Month
            Day_TB.Text = UT.Day
            Hour_TB.Text = UT.Hour
            Min_TB.Text = UT.Minute
            Sec_TB.Text = UT.Second

            ' Rounds to PhotoRT.PM.MainLevel.TimeSignificantDigits decimal places for display
            ' only; InternalJD keeps every digit.
            JD_TB.Text = Math.Round(InternalJD, PhotoRT.PM.MainLevel.TimeSignificantDigits)
            ' In HMS mode the boxes already hold the UT values set above, so only the controls are
            ' enabled; in day-fraction mode the boxes are rebuilt from InternalJD.
            If UseDayFraction_CB.Checked Then
                DisplayDateWithDecimals()
            Else
                EnableControlsForHMS()
            End If

            JD_GB.Select()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub TimeNow_Btn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimeNow_Btn.Click
        Initialize()
    End Sub

    ''' <summary>
    ''' Lets other code push a JD into the form; PerformClick runs FromJD_Btn_Click to refresh the
    ''' date boxes, and Button.PerformClick raises Click only when the button can be selected.
    ''' </summary>
    Sub UpdateWithJD(ByVal TheJD As Double)
        Me.InternalJD = TheJD

        JD_TB.Text = Math.Round(InternalJD, PhotoRT.PM.MainLevel.TimeSignificantDigits)

        FromJD_Btn.PerformClick()
    End Sub

    Private Sub ToJD_Btn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToJD_Btn.Click
        ' In day-fraction mode the fraction travels inside the day argument, so a Day_TB value of
        ' 15.5 with zero hour, minute and second stands for day 15 at 12:00; the text values are
        ' converted implicitly when passed to Jd.
        If UseDayFraction_CB.Checked Then
            InternalJD = Jd(Year_TB.Text, Month_TB.Text, Day_TB.Text, 0, 0, 0.0)
            JD_TB.Text = Math.Round(InternalJD, PhotoRT.PM.MainLevel.TimeSignificantDigits)
        Else
            InternalJD = Jd(Year_TB.Text, Month_TB.Text, Day_TB.Text, Hour_TB.Text, Min_TB.Text, Sec_TB.Text)
            JD_TB.Text = Math.Round(InternalJD, PhotoRT.PM.MainLevel.TimeSignificantDigits)
        End If
    End Sub

    ''' <summary>
    ''' Fills every date box from InternalJD and then applies the current display mode, which may
    ''' rewrite the day box and clear the time boxes.
    ''' </summary>
    Private Sub FromJD_Btn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FromJD_Btn.Click
        Try
            Dim UT As DateTime
            UT = DateFromJD(InternalJD)

            Year_TB.Text = UT.Year
            Month_TB.Text = UT.Month
            Day_TB.Text = UT.Day
            Hour_TB.Text = UT.Hour
            Min_TB.Text = UT.Minute
            Sec_TB.Text = UT.Second

            If UseDayFraction_CB.Checked Then
                DisplayDateWithDecimals()
            Else
                DisplayDateWithHMS()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub DisplayDateWithHMS()
        EnableControlsForHMS()

        Dim UT As DateTime
        UT = DateFromJD(InternalJD)

        ' Year and month are rewritten too, so every field shows the stored JD.
        Year_TB.Text = UT.Year
        Month_TB.Text = UT.Month
        Hour_TB.Text = UT.Hour
        Min_TB.Text = UT.Minute
        Sec_TB.Text = UT.Second
        Day_TB.Text = UT.Day
    End Sub

    ''' <summary>
    ''' Packs the time of day into the day box: at 06:30:00 on day 15 the fraction is 6/24 + 30/1440
    ''' = 0.2708333, giving 15.2708333 before rounding to TimeSignificantDigits places. Sub-second
    ''' parts of the DateTime are dropped because only Second is used.
    ''' </summary>
    Private Sub DisplayDateWithDecimals()
        EnableControlsForDecimals()

        Dim UT As DateTime
        UT = DateFromJD(InternalJD)

        Dim TempDayFraction As Double

        TempDayFraction = (UT.Hour / 24.0)
        TempDayFraction += (UT.Minute / 60.0 / 24.0)
        TempDayFraction += (UT.Second / 60.0 / 60.0 / 24.0)
        TempDayFraction += UT.Day

        Year_TB.Text = UT.Year
        Month_TB.Text = UT.Month
        Day_TB.Text = Math.Round(TempDayFraction, PhotoRT.PM.MainLevel.TimeSignificantDigits)
        ' The time boxes are blanked because their value now lives in the day fraction;
        ' EnableControlsForDecimals has already disabled them.
        Hour_TB.Text = ""
        Min_TB.Text = ""
        Sec_TB.Text = ""
    End Sub

    ''' <summary>
    ''' Every label follows Hour_TB.Enabled, so changing the first assignment switches the whole
    ''' hour, minute and second group.
    ''' </summary>
    Private Sub EnableControlsForHMS()
        Me.Hour_TB.Enabled = True
        Me.Hour_Lbl.Enabled = Me.Hour_TB.Enabled
        Me.Hour2_Lbl.Enabled = Me.Hour_TB.Enabled
        Me.Min_TB.Enabled = Me.Hour_TB.Enabled
        Me.Min_Lbl.Enabled = Me.Hour_TB.Enabled
        Me.Min2_Lbl.Enabled = Me.Hour_TB.Enabled
        Me.Sec_TB.Enabled = Me.Hour_TB.Enabled
        Me.Sec_Lbl.Enabled = Me.Hour_TB.Enabled
        Me.Sec2_Lbl.Enabled = Me.Hour_TB.Enabled

        Me.Hour_TB.Enabled = True
        Me.Min_TB.Enabled = True
        Me.Sec_TB.Enabled = True
    End Sub

    Private Sub EnableControlsForDecimals()
        Me.Hour_TB.Enabled = False
        Me.Hour_Lbl.Enabled = Me.Hour_TB.Enabled
        Me.Hour2_Lbl.Enabled = Me.Hour_TB.Enabled
        Me.Min_TB.Enabled = Me.Hour_TB.Enabled
        Me.Min_Lbl.Enabled = Me.Hour_TB.Enabled
        Me.Min2_Lbl.Enabled = Me.Hour_TB.Enabled
        Me.Sec_TB.Enabled = Me.Hour_TB.Enabled
        Me.Sec_Lbl.Enabled = Me.Hour_TB.Enabled
        Me.Sec2_Lbl.Enabled = Me.Hour_TB.Enabled
    End Sub

    ''' <summary>
    ''' Accepts any numeric year from 0 up to but not including 3000, including fractional values;
    ''' anything else becomes the current UTC year.
    ''' </summary>
    Private Sub Year_TB_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Year_TB.Leave
        If Not IsNumeric(Year_TB.Text) Then
            Year_TB.Text = DateTime.Now.ToUniversalTime.Year
        ElseIf (CDbl(Year_TB.Text)) < 0 Then
            Year_TB.Text = DateTime.Now.ToUniversalTime.Year
        ElseIf (CDbl(Year_TB.Text)) >= 3000 Then
            Year_TB.Text = DateTime.Now.ToUniversalTime.Year
        End If
    End Sub

    Private Sub Month_TB_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Month_TB.Leave
        If Not IsNumeric(Month_TB.Text) Then
            Month_TB.Text = DateTime.Now.ToUniversalTime.Month
        ElseIf CDbl(Month_TB.Text) < 1 Then
            Month_TB.Text = DateTime.Now.ToUniversalTime.Month
        ElseIf CDbl(Month_TB.Text) > 12 Then
            Month_TB.Text = DateTime.Now.ToUniversalTime.Month
        End If
    End Sub

    ''' <summary>
    ''' The upper bound is 32 inclusive and fractions pass, so day-fraction entries such as 31.75
    ''' are kept; the number of days in the month is not checked here.
    ''' </summary>
    Private Sub Day_TB_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Day_TB.Leave
        If Not IsNumeric(Day_TB.Text) Then
            Day_TB.Text = DateTime.Now.ToUniversalTime.Day
        ElseIf CDbl(Day_TB.Text) < 1.0 Then
            Day_TB.Text = DateTime.Now.ToUniversalTime.Day
        ElseIf CDbl(Day_TB.Text) > 32.0 Then
            Day_TB.Text = DateTime.Now.ToUniversalTime.Day
        End If
    End Sub

    Private Sub Hour_TB_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Hour_TB.Leave
        If Not IsNumeric(Hour_TB.Text) Then
            Hour_TB.Text = DateTime.Now.ToUniversalTime.Hour
        ElseIf CDbl(Hour_TB.Text) < 0 Then
            Hour_TB.Text = DateTime.Now.ToUniversalTime.Hour
        ElseIf CDbl(Hour_TB.Text) > 23 Then
            Hour_TB.Text = DateTime.Now.ToUniversalTime.Hour
        End If
    End Sub

    Private Sub Min_TB_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Min_TB.Leave
        If Not IsNumeric(Min_TB.Text) Then
            Min_TB.Text = DateTime.Now.ToUniversalTime.Minute
        ElseIf CDbl(Min_TB.Text) < 0 Then
            Min_TB.Text = DateTime.Now.ToUniversalTime.Minute
        ElseIf CDbl(Min_TB.Text) > 59 Then
            Min_TB.Text = DateTime.Now.ToUniversalTime.Minute
        End If
    End Sub

    ''' <summary>
    ''' Accepts 0 through 60 inclusive, so 60 passes this check.
    ''' </summary>
    Private Sub Sec_TB_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Sec_TB.Leave
        If Not IsNumeric(Sec_TB.Text) Then
            Sec_TB.Text = DateTime.Now.ToUniversalTime.Second
        ElseIf CDbl(Sec_TB.Text) < 0.0 Then
            Sec_TB.Text = DateTime.Now.ToUniversalTime.Second
        ElseIf CDbl(Sec_TB.Text) > 60.0 Then
            Sec_TB.Text = DateTime.Now.ToUniversalTime.Second
        End If
    End Sub

    ''' <summary>
    ''' Only values from 1721055.5 through 2816787.5 are kept; anything non-numeric or outside that
    ''' range is replaced by JDNow. The date boxes are not refreshed here, so FromJD_Btn must be
    ''' clicked to show the new JD as a date.
    ''' </summary>
    Private Sub JD_TB_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles JD_TB.Leave
        If Not IsNumeric(JD_TB.Text) Then
            InternalJD = JDNow() 'initial JD is right now
        ElseIf (CDbl(JD_TB.Text) < (1721055.5)) Then
            InternalJD = JDNow() 'initial JD is right now
        ElseIf (CDbl(JD_TB.Text) > (2816787.5)) Then
            InternalJD = JDNow() 'initial JD is right now
        Else
            InternalJD = CDbl(JD_TB.Text)
        End If
        JD_TB.Text = Math.Round(InternalJD, PhotoRT.PM.MainLevel.TimeSignificantDigits)
    End Sub

    ''' <summary>
    ''' Both branches rebuild the boxes from InternalJD, so date edits that have not been applied
    ''' with ToJD_Btn are discarded when the mode is switched.
    ''' </summary>
    Private Sub UseDayFraction_CB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseDayFraction_CB.CheckedChanged
        If UseDayFraction_CB.Checked Then
            DisplayDateWithDecimals()
        Else
            DisplayDateWithHMS()
        End If
    End Sub
End Class
