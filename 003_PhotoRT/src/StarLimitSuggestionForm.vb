Public Class StarLimitSuggestionForm

    Private ParentSettingsForm As GlobalSettingsForm

    Private StarLimit As Integer

    Private Sub Form_Loading(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            Me.StartPosition = FormStartPosition.Manual
            Dim Ps As Point
            ' The primary screen's bottom-right corner lies outside the visible area. Initialize
            ' places the form beside the settings form after Show.
            Ps = New Point(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)
            Me.Location = Ps
            Me.MdiParent = PhotoRT
            ' Set here and cleared in Close_int; keep the two in step.
            ParentSettingsForm.StarLimitSuggestionVisible = True
            PhotoRT.UpdateMainMenuItemsVisibility()
            'Registering click events for this window so that it stays in the forefront (could probably also be accomplished through the form stack)
            HandleClickRecursive(Me)
        Catch ex As Exception
        End Try
    End Sub

    'Recursive procedure to register click events for all child-elements as well
    Protected Sub HandleClickRecursive(ByVal Container As Control)
        AddHandler Container.Click, AddressOf Me.Control_Click
        For Each Ctl As Control In Container.Controls
            AddHandler Ctl.Click, AddressOf Me.Control_Click
            ' Recurses so clicks on controls nested at any depth also bring the form to front.
            HandleClickRecursive(Ctl)
        Next Ctl
    End Sub

    'React on click on children to bring parent to front
    Private Sub Control_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.BringToFront()
    End Sub

    'Gets called when the window is closing
    Private Sub Form_Close(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
        Close_int()
    End Sub

    Private Sub Close_int()
        Try
            WaitCursor(False)
            ParentSettingsForm.StarLimitSuggestionVisible = False
            CollectMemory()
        Catch ex As Exception
        End Try
    End Sub

    'Gets executed when the child-form is "activated", i.e., if the user brings it back to the foreground
    Private Sub Form_Activate(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Activated
        PhotoRT.ExtendedBringToFront(Me)
    End Sub

    Public Function Initialize() As Boolean
        Try
            Me.MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
            Me.Show()
            ParentChildWindowPlacement(ParentSettingsForm, Me, eWindowPlacementMethod.cTopRightPlacement)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Sub New(mParentSettingsForm As GlobalSettingsForm)
        MyBase.New()

        'Initialize form objects
        InitializeComponent()
        ParentSettingsForm = mParentSettingsForm

        ' The benchmark runs synchronously and blocks the UI. Each of the 50 runs lasts at least
        ' 500 ms, so it takes roughly 25 s divided by the core count (about 3 s on 8 cores).
        WaitCursor(True)
        StarLimit = CalculateStarLimit()
        WaitCursor(False)

        Suggestion_Lbl.Text = "Phoranso suggests to use " + StarLimit.ToString + " stars based on your PC configuration"

    End Sub

    Private Sub UseSuggestion_Btn_Click(sender As Object, e As EventArgs) Handles UseSuggestion_Btn.Click
        ParentSettingsForm.Settings_OptimizeFWHM_TB.Text = StarLimit.ToString
        ' Updates the textbox, the in-memory setting and the saved file so all three agree.
        PhotoRT.PM.MainLevel.OptimizeFWHMmaxStars = StarLimit
        PhotoRT.PM.WriteMemoryToFile(False)
        Close()
    End Sub

    Private Sub Cancel_Btn_Click(sender As Object, e As EventArgs) Handles Cancel_Btn.Click
        Close()
    End Sub

    Private Function CalculateStarLimit() As Integer
        Dim Counters As New Concurrent.ConcurrentBag(Of Integer)
        Dim Options As ParallelOptions = New ParallelOptions With {.MaxDegreeOfParallelism = Environment.ProcessorCount()}

        ' Each of the 50 runs counts how many complete fits fit into 500 ms.
        Parallel.For(1, 51, Options, Sub(i)
                                        Dim Counter As Integer = 0
                                        Dim sw As New Stopwatch
                                        sw.Start()
                                        Do
                                            FWHMfakeCall()
                                            Counter += 1
                                        Loop Until sw.Elapsed.TotalMilliseconds >= 500
                                        sw.Stop()
                                        Counters.Add(Counter)
                                    End Sub)

        ' Both the Integer conversion and Math.Round round halves to even. Example: an average of
        ' 90 gives 135, then 13.5 rounds to 14, giving 140.
        Dim AvgCounts As Integer = Counters.Average * 1.5
        Return Math.Round(AvgCounts / 10) * 10 'round to full 10th
    End Function

    'Runs as fake call to find out how many calls we can run in a time window of 500 msec
    Private Function FWHMfakeCall()
        Dim k As Integer = 20
        Dim FWHM As Double = 4
        Dim ExpPowerOrig As Integer = 3
        Dim maxVal As Integer = 1430

        Dim xCenter As Double = k \ 2
        Dim yCenter As Double = k \ 2

        Dim FakeArray2D(0 To k - 1, 0 To k - 1) As Double
        Dim rn As New Random

        For i As Integer = 0 To k - 1
            For j As Integer = 0 To k - 1
                Dim r As Double = Math.Sqrt((i - xCenter) ^ 2 + (j - yCenter) ^ 2)
                ' Profile peak of 1430 at the centre plus noise from 1 to 100 (the upper bound of
                ' Next is exclusive).
                Dim z As Double = maxVal * ((1 + (r / FWHM) ^ 2) ^ (-ExpPowerOrig)) + rn.Next(1, 101)
                FakeArray2D(i, j) = z
            Next
        Next

        Dim m As Integer = k
        Dim n As Integer = k

        ' The first three parameters are fixed, so only the last three are fitted. Each is limited
        ' to 0 to 15 (k * 3 / 4 with k = 20).
        Dim p As Double() = New Double() {xCenter, yCenter, maxVal, 2.5, 2.2, 1.5}

        ' Parameter structure: 4th element is setting a parameter as fixed over the run
        Dim parinfo As MPFitLib.mp_par() = New MPFitLib.mp_par(5) {}
        parinfo(0) = New MPFitLib.mp_par()
        parinfo(0).isFixed = 1

        parinfo(1) = New MPFitLib.mp_par()
        parinfo(1).isFixed = 1

        parinfo(2) = New MPFitLib.mp_par()
        parinfo(2).isFixed = 1

        parinfo(3) = New MPFitLib.mp_par()
        parinfo(3).limited(0) = 1
        parinfo(3).limited(1) = 1
        parinfo(3).limits(0) = 0
        parinfo(3).limits(1) = k * 3 / 4

        parinfo(4) = New MPFitLib.mp_par()
        parinfo(4).limited(0) = 1
        parinfo(4).limited(1) = 1
        parinfo(4).limits(0) = 0
        parinfo(4).limits(1) = k * 3 / 4

        parinfo(5) = New MPFitLib.mp_par()
        parinfo(5).limited(0) = 1
        parinfo(5).limited(1) = 1
        parinfo(5).limits(0) = 0
        parinfo(5).limits(1) = k * 3 / 4

        Dim cust As New CustomUserVariable With {.Rows = m, .Cols = n, .Data = FakeArray2D}
        ' Call the fitter
        Dim result As New MPFitLib.mp_result(p.Length)
        ' 400 residual points, one per pixel of the 20 x 20 array. The fit result is not used;
        ' only the time spent counts.
        Dim status As Integer = MPFitLib.MPFit.Solve(AddressOf FWHMfitter.MoffatFunc_anisotropic, m * n, p.Length, p, parinfo, Nothing, cust, result, Nothing)

        status = status
    End Function

End Class
