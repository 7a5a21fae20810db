' Lists target stars in a selection window, each with its aperture, gap and annulus settings as
' text, and turns the user's choice into TargetStarDescriptor entries for the owning
' PhotometryForm. The caller sets ListOfTargetStars, and ApertureRingset when Initialize is used,
' then calls Initialize or Initialize_From_ListOfTargetStars. Both set ParentPhotometryForm and
' its PhotometrySelectorFormVisible flag, which closing clears again. On OK or double-click,
' OK_Btn_Internal parses each selected entry, appends it to the parent's mSelectedTargetStars and
' calls CreateLightCurveWindows, undoing its own additions if anything throws.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Windows.Forms
Imports System.Text.RegularExpressions
Imports System.Drawing
Imports System.Windows

Public Class PhotometryFormSelectorForm
    ''' <summary>
    ''' Read by both initializers; it must be assigned before either is called.
    ''' </summary>
    Public ListOfTargetStars As List(Of String)
    Public ApertureRingset As LightCurveBroker.ApRingset
    Private ParentPhotometryForm As PhotometryForm

#Region "Form Level Code"
    Private Sub Form_Loading(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Me.StartPosition = FormStartPosition.Manual
            ' Places the window at the primary screen's bottom-right corner while it loads;
            ' Initialize moves it next to the parent right after Show.
            Dim loc As New Drawing.Point(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)
            Me.Location = loc
            Me.MdiParent = PhotoRT
            HandleClickRecursive(Me)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Clicking the form or any nested control raises the window, because every control's Click
    ''' goes to Control_Click.
    ''' </summary>
    Protected Sub HandleClickRecursive(ByVal Container As Control)
        AddHandler Container.Click, AddressOf Control_Click
        For Each ctrl As Control In Container.Controls
            AddHandler ctrl.Click, AddressOf Control_Click
            HandleClickRecursive(ctrl)
        Next
    End Sub
    Private Sub Control_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.BringToFront()
    End Sub
    Private Sub Form_Close(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' All three steps share one Try, so a failure in one skips the steps after it.
        Try
            Base.WaitCursor(False)
            ParentPhotometryForm.PhotometrySelectorFormVisible = False
            Base.CollectMemory()
        Catch ex As Exception
        End Try

    End Sub
    Private Sub Form_Activate(sender As Object, e As EventArgs) Handles MyBase.Activated
        PhotoRT.ExtendedBringToFront(Me)
    End Sub
#End Region

#Region "File/Menu Strip Functions"

    ''' <summary>
    ''' Returns False only if setup before or at Show throws; ListBox_Initialize catches its own
    ''' errors, so a failed fill still returns True.
    ''' </summary>
    Public Function Initialize(ByVal mParentPhotometryForm As PhotometryForm) As Boolean
        Try
            ParentPhotometryForm = mParentPhotometryForm
            ParentPhotometryForm.PhotometrySelectorFormVisible = True
            Me.MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
            Me.Show()
            ParentChildWindowPlacement(mParentPhotometryForm, Me, eWindowPlacementMethod.cTopRightPlacement)

            ListBox_Initialize()

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Each entry reads "name  (aperture - gap - annulus)", for example "V1  (5 - 3 - 10)", with a
    ''' dot as decimal separator in any culture. OK_Btn_Internal parses this format back, so both
    ''' must change together. Entries already in the list are skipped.
    ''' </summary>
    Private Sub ListBox_Initialize()
        Try
            Me.Text = "Select Target stars"
            ListBox1.SelectionMode = SelectionMode.MultiExtended
            SelectAll_Btn.Visible = True

            Dim pixel As Double
            Dim formattedString As String
            For Each targetStar In ListOfTargetStars

                ' UseMultipleRingsets takes precedence over FWHMEnabled. Example: min 4, max 6,
                ' step 1, gap 3, annulus 10 gives "V1  (4 - 3 - 10)", "V1  (5 - 3 - 10)" and "V1
                ' (6 - 3 - 10)".
                If ApertureRingset.UseMultipleRingsets Then
                    For pixel = ApertureRingset.ApertureMinPixels To _
                            ApertureRingset.ApertureMaxPixels Step ApertureRingset.ApertureStepSize

                        formattedString = targetStar & "  (" _
                            & pixel.ToString(CultureInfo.InvariantCulture) & " - " _
                            & ApertureRingset.GapPixels.ToString(CultureInfo.InvariantCulture) & " - " _
                            & ApertureRingset.AnnulusPixels.ToString(CultureInfo.InvariantCulture) & ")"

                        If Not ListBox1.Items.Contains(formattedString) Then _
                                                        ListBox1.Items.Add(formattedString)
                    Next
                ElseIf ApertureRingset.FWHMEnabled Then

                    ' The aperture is written as a factor, for example "V1  (2xFWHM - 3 - 10)",
                    ' which OK_Btn_Internal recognises by the "xFWHM" suffix.
                    formattedString = targetStar & "  (" _
                        & ApertureRingset.FWHMFactor.ToString(CultureInfo.InvariantCulture) & "xFWHM - " _
                        & ApertureRingset.GapPixels.ToString(CultureInfo.InvariantCulture) & " - " _
                        & ApertureRingset.AnnulusPixels.ToString(CultureInfo.InvariantCulture) & ")"

                    If Not ListBox1.Items.Contains(formattedString) Then _
                        ListBox1.Items.Add(formattedString)

                Else

                    formattedString = targetStar & "  (" _
                        & ApertureRingset.AperturePixels.ToString(CultureInfo.InvariantCulture) & " - " _
                        & ApertureRingset.GapPixels.ToString(CultureInfo.InvariantCulture) & " - " _
                        & ApertureRingset.AnnulusPixels.ToString(CultureInfo.InvariantCulture) & ")"

                    If Not ListBox1.Items.Contains(formattedString) Then _
                        ListBox1.Items.Add(formattedString)

                End If
            Next
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Adds the bare names without a settings suffix and with no duplicate check, sorts them, and
    ''' centres the window on the parent rather than placing it top-right.
    ''' </summary>
    Public Sub Initialize_From_ListOfTargetStars(ByVal mParentPhotometryForm As PhotometryForm)
        Try
            ParentPhotometryForm = mParentPhotometryForm
            ParentPhotometryForm.PhotometrySelectorFormVisible = True

            Me.Text = "Select Target stars"
            ListBox1.SelectionMode = SelectionMode.MultiExtended
            SelectAll_Btn.Visible = True
            For Each targetStar In ListOfTargetStars
                ListBox1.Items.Add(targetStar)
            Next

            ListBox1.Sorted = True

            Me.MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
            Me.Show()

            ParentChildWindowPlacement(mParentPhotometryForm, Me, eWindowPlacementMethod.cCenteredPlacement)

        Catch ex As Exception
        End Try
    End Sub

    Private Sub OK_Btn_Click(sender As System.Object, e As System.EventArgs) Handles OK_Btn.Click
        OK_Btn_Internal()
    End Sub

    Private Sub OK_Btn_Internal()
        ' Tracks only the descriptors added in this call, so the Catch removes exactly these from
        ' the parent's list.
        Dim addedStars As New List(Of PhotometryForm.TargetStarDescriptor)
        Try
            ' check for running photometry calculations
            If IsSomething(ParentPhotometryForm.mPhotometryBGW) AndAlso
               ParentPhotometryForm.mPhotometryBGW.IsBusy AndAlso
               ListBox1.SelectedItems.Count > 10 Then
                Dim result = MsgBox("We recommend to limit the amount of light curves to max 10 when Photometry calculations are ongoing. Do you still want to proceed?", MsgBoxStyle.YesNo, "Zentatia " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                If (result = vbNo) Then
                    Return
                End If
            End If

            Dim targetName As String
            Dim starAperture As Double
            Dim gap As Double
            Dim annulus As Double
            Dim fwhmFactor As Double
            For Each item In ListBox1.SelectedItems
                Dim isFwhmVariant = False

                ' Gap and annulus may hold decimals, as the settings' half-pixel steps write them.
                Dim regexMatchingPattern = "^[^\(]+ \(\d+(\.\d+)?xFWHM - \d+(\.\d+)? - \d+(\.\d+)?\)$"
                ' The FWHM format is tested first, because the generic three-field pattern below
                ' would also match it.
                If Regex.IsMatch(item.ToString(), regexMatchingPattern) Then
                    ' The name is the text before the first "(", trimmed, so "V1  (5 - 3 - 10)"
                    ' gives "V1".
                    targetName = item.ToString.Substring(0, item.IndexOf("(")).Trim
                    ' -1 marks that the aperture is given by fwhmFactor rather than in pixels.
                    starAperture = -1
                    isFwhmVariant = True
                Else
                    regexMatchingPattern = "^[^(]+\([^-]+-[^-]+-[^)]+\)$"
                    If Regex.IsMatch(item.ToString(), regexMatchingPattern) Then

                        targetName = item.ToString.Substring(0, item.IndexOf("(")).Trim

                        regexMatchingPattern = "\(\s*(\d+(?:\.\d+)?)\s*-\s*\d+(?:\.\d+)?\s*-\s*\d+(?:\.\d+)?\s*\)"

                        Dim match = Regex.Match(item.ToString(), regexMatchingPattern)
                        ' The captured text is read with a dot as the decimal separator, as the list
                        ' writes it. An empty capture makes the parse throw, which skips all
                        ' remaining items and tells the user.
                        starAperture = Double.Parse(match.Groups(1).Value, CultureInfo.InvariantCulture)
                    End If
                End If

                ' Built from whichever pattern is current: the full-entry FWHM pattern for FWHM
                ' items, otherwise the aperture-capture pattern.
                Dim regexPattern = New Regex(regexMatchingPattern)

                regexMatchingPattern = "\((.*?)\)"

                Dim match2 = regexPattern.Match(item.ToString())
                ' For an FWHM item, group 0 is the whole entry, so this yields for example "(V1
                ' (2xFWHM - 3 - 10))", from which the factor "2" is captured below.
                Dim innerParenthesesString = "(" & match2.Groups(0).Value & ")"

                If isFwhmVariant Then
                    regexMatchingPattern = "(\d+(\.\d+)?)xFWHM"
                    match2 = Regex.Match(innerParenthesesString, regexMatchingPattern)
                    fwhmFactor = Double.Parse(match2.Groups(1).Value, CultureInfo.InvariantCulture)
                End If

                ' Captures the second field. In "V1  (5 - 3 - 10)", "(5 -" is consumed, then "3"
                ' is captured up to the next space or dash.
                regexMatchingPattern = "\(\s*[^-]+-\s*([^-\s]+)\s*-\s*[^-]+\)"
                Dim match1 = Regex.Match(item.ToString(), regexMatchingPattern)
                gap = Double.Parse(match1.Groups(1).Value, CultureInfo.InvariantCulture)

                ' Captures the third field, "10" in the same example, stopping at whitespace or
                ' ")".
                regexMatchingPattern = "\(\s*[^-]+-\s*[^-]+\s*-\s*([^)\s]+)\s*\)"
                match1 = Regex.Match(item.ToString(), regexMatchingPattern)
                annulus = Double.Parse(match1.Groups(1).Value, CultureInfo.InvariantCulture)

                Dim targetStar As New PhotometryForm.TargetStarDescriptor
                With targetStar
                    .TargetName = targetName
                    .StarAperture = starAperture
                    .Gap = gap
                    .Annulus = annulus
                    .FWHMfactor = fwhmFactor
                End With

                ' Appended to the parent's shared list before the windows are created, and
                ' recorded in addedStars for the rollback.
                ParentPhotometryForm.mSelectedTargetStars.Add(targetStar)
                addedStars.Add(targetStar)
            Next

            ' Runs once after all selected items have parsed; if it throws, the Catch also removes
            ' every descriptor added by this call.
            ParentPhotometryForm.CreateLightCurveWindows()

        Catch ex As Exception
            ' Removes each descriptor this call added, leaving entries from earlier selections in
            ' place.
            For Each addedStar In addedStars
                ParentPhotometryForm.mSelectedTargetStars.Remove(addedStar)
            Next
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Zentatia " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
        End Try
    End Sub

    Private Sub SelectAll_Btn_Click(sender As System.Object, e As EventArgs) Handles SelectAll_Btn.Click
        For i = 0 To ListBox1.Items.Count - 1
            ListBox1.SetSelected(i, True)
        Next i
    End Sub

    Private Sub Cancel_Btn_Click(sender As System.Object, e As System.EventArgs) Handles Cancel_Btn.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Double-clicking behaves like OK; OK_Btn_Internal already reports its own errors.
    ''' </summary>
    Private Sub ListBox1_MouseDoubleClick(sender As Object, e As EventArgs) Handles ListBox1.MouseDoubleClick
        Try
            OK_Btn_Internal()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Sort_Btn_Click(sender As System.Object, e As EventArgs) Handles Sort_Btn.Click
        ' Once Sorted is True, the list box sorts its current items and keeps later additions in
        ' order.
        ListBox1.Sorted = True
        ListBox1.Refresh()
    End Sub

#End Region
End Class
