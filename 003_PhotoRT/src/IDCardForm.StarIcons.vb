' Handles the reference, comparison and check stars listed on the ID card form: blinking the
' chosen star on the image, keeping each "enabled" checkbox in step with the selected star's
' Disabled flag, writing checkbox toggles back to the in-memory ID card, opening one edit window
' per star, and deleting the current ID card. Most handlers find the star behind a list entry in
' the same way. For AAVSO comparison stars the entry must contain the star's PCS.Id. For other
' stars the entry must equal either the first two outputs of ExtractPhotometricCatalogAndID_ES
' joined by a space, or "UCAC4 " followed by the third output. Option Compare Text makes those =
' tests case-insensitive, and the empty Catch blocks mean any failure leaves the form unchanged.
Option Compare Text

Imports PhotoRT.FitsFile

Partial Public Class IDCardForm
    Inherits Form

    ''' <summary>
    ''' Alternates RefStarBlinkingMode on and off three times, with 500 ms per state, so the click
    ''' blocks the UI thread for about 3 seconds apart from the DoEvents pumps.
    ''' </summary>
    Private Sub RefStar_Blink_PB_Click(sender As Object, e As EventArgs) _
        Handles RefStar_Blink_PB.Click
        'Blink a ref star 3 times:
        Try
            ' With no entry selected, SelectedItem is Nothing and ToString throws, so the empty
            ' Catch skips the blink entirely.
            BlinkingRefStarId = RefStars_CB.SelectedItem.ToString
            For i = 1 To 3
                RefStarBlinkingMode = True
                Me.Image_PB_Invalidate()
                ' The UI thread is about to sleep, so DoEvents gives the paint queued by
                ' Image_PB_Invalidate a chance to run. Without it, neither state would ever appear
                ' on screen.
                Application.DoEvents()
                Threading.Thread.Sleep(500)
                RefStarBlinkingMode = False
                Me.Image_PB_Invalidate()
                Application.DoEvents()
                Threading.Thread.Sleep(500)
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same blink cycle as the reference star, but the star is named by the check-star text box
    ''' rather than a list selection, and there is no Try block around it.
    ''' </summary>
    Private Sub CheckStar_Blink_PB_Click(sender As Object, e As EventArgs) _
            Handles CheckStar_Blink_PB.Click
        'Blink a check star 3 times:
        BlinkingCheckStarId = CheckStar_TB.Text
        For i = 1 To 3
            CheckStarBlinkingMode = True
            Me.Image_PB_Invalidate()
            Application.DoEvents()
            Threading.Thread.Sleep(500)
            CheckStarBlinkingMode = False
            Me.Image_PB_Invalidate()
            Application.DoEvents()
            Threading.Thread.Sleep(500)
        Next
    End Sub

    ''' <summary>
    ''' Blinks only twice, so the comparison-star blink lasts about 2 seconds instead of 3.
    ''' </summary>
    Private Sub CompStar_Blink_PB_Click(sender As Object, e As EventArgs) _
            Handles CompStar_Blink_PB.Click
        Try
            'Blink a comp star 2 times:
            BlinkingCompStarId = CompStars_CB.SelectedItem.ToString
            For i = 1 To 2
                CompStarBlinkingMode = True
                Me.Image_PB_Invalidate()
                Application.DoEvents()
                Threading.Thread.Sleep(500)
                CompStarBlinkingMode = False
                Me.Image_PB_Invalidate()
                Application.DoEvents()
                Threading.Thread.Sleep(500)
            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Loads RefStar_Enabled_CB from the Disabled flag of the first reference star that matches the
    ''' new selection. Setting Checked here raises RefStar_Enabled_CB_CheckedChanged whenever the
    ''' value actually changes. That handler writes the same Disabled value back, pushes the list to
    ''' mIDCardsMemory and refreshes the save button.
    ''' </summary>
    Private Sub RefStars_CB_SelectedIndexChanged(sender As Object, e As EventArgs) _
        Handles RefStars_CB.SelectedIndexChanged
        Dim s As Object
        Dim Value1 As String
        Dim Value2 As String
        Dim Value3 As String
        Try
            With RefStars_CB
                s = .SelectedItem
                For Each Refstar In ListOfRefStars
                    If IsAAVSOcompStar(Refstar) Then
                        If IsSomething(s) Then

                            ' s is declared As Object, so Contains is resolved at run time on the
                            ' selected item. String.Contains is ordinal, so unlike the = tests it
                            ' is case-sensitive. Because of Exit For, the first star whose Id
                            ' occurs anywhere in the entry wins.
                            If s.Contains(Refstar.PCS.Id) Then
                                RefStar_Enabled_CB.Checked = Not Refstar.Disabled
                                Exit For
                            End If
                        End If
                    Else
                        ExtractPhotometricCatalogAndID_ES(Refstar, Value1, Value2, Value3)
                        ' Suppose the three outputs are "X", "42" and "7-9". Then the entry "X 42"
                        ' matches, and so does "UCAC4 7-9". If s is Nothing, VB treats it as an
                        ' empty string in this comparison, so nothing matches.
                        If s = Value1 & " " & Value2 OrElse s = "UCAC4 " & Value3 Then
                            RefStar_Enabled_CB.Checked = Not Refstar.Disabled
                            Exit For
                        End If
                    End If
                Next
            End With
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The comparison-star twin of the reference handler. Here the AAVSO branch calls Contains on s
    ''' without first checking that a selection exists. If s is Nothing, that call throws and the
    ''' Catch leaves CompStar_Enabled_CB untouched.
    ''' </summary>
    Private Sub CompStars_CB_SelectedIndexChanged(sender As Object, e As EventArgs) _
        Handles CompStars_CB.SelectedIndexChanged
        Dim s As Object
        Dim Value1 As String
        Dim Value2 As String
        Dim Value3 As String
        Try
            With CompStars_CB
                s = .SelectedItem
                For Each Compstar In ListOfCompStars
                    If IsAAVSOcompStar(Compstar) Then
                        If s.Contains(Compstar.PCS.Id) Then
                            CompStar_Enabled_CB.Checked = Not Compstar.Disabled
                            Exit For
                        End If
                    Else
                        ExtractPhotometricCatalogAndID_ES(Compstar, Value1, Value2, Value3)
                        If s = Value1 & " " & Value2 OrElse s = "UCAC4 " & Value3 Then
                            CompStar_Enabled_CB.Checked = Not Compstar.Disabled
                            Exit For

                        End If
                    End If
                Next
            End With
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Moves the checkbox state into the matched reference star's Disabled flag and tells
    ''' UpdateSelectedForPhotometryInEditIDCardForm about it. It then saves the whole reference list
    ''' into mIDCardsMemory, keyed by the target name in TargetStar_TB. This runs even when no star
    ''' matched, so the memory copy and the save button are refreshed either way.
    ''' </summary>
    Private Sub RefStar_Enabled_CB_CheckedChanged(sender As Object, e As EventArgs) _
            Handles RefStar_Enabled_CB.CheckedChanged
        Dim s As Object
        Dim Value1 As String
        Dim Value2 As String
        Dim Value3 As String
        Try
            With RefStars_CB
                s = .SelectedItem
                For Each RefStar In ListOfRefStars
                    If IsAAVSOcompStar(RefStar) Then
                        If s.Contains(RefStar.PCS.Id) Then
                            RefStar.Disabled = Not RefStar_Enabled_CB.Checked
                            UpdateSelectedForPhotometryInEditIDCardForm(RefStar, RefStar.Disabled)
                            Exit For
                        End If
                    Else
                        ExtractPhotometricCatalogAndID_ES(RefStar, Value1, Value2, Value3)
                        If s = Value1 & " " & Value2 OrElse s = "UCAC4 " & Value3 Then
                            RefStar.Disabled = Not RefStar_Enabled_CB.Checked
                            UpdateSelectedForPhotometryInEditIDCardForm(RefStar, RefStar.Disabled)

                            Exit For
                        End If
                    End If
                Next
            End With
            'When we check/uncheck this CheckBox, we update the list of Ref stars
            'of our current IDCard in mIDCardsMemory:
            PhotoRT.mIDCardsMemory.UpdateIDCardPhoransoRefStars(TargetStar_TB.Text, ListOfRefStars)
            ' Runs after the memory update, so the save button's visibility reflects the list that
            ' was just stored.
            UpdateSaveIDCardButtonVisibility()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Performs the same matching as RefStars_CB_SelectedIndexChanged, as a callable method for
    ''' refreshing the checkbox when the list or flags change without a new selection. Changing
    ''' Checked here also raises the CheckedChanged handler.
    ''' </summary>
    Private Sub RefStar_Enabled_CB_Redraw()
        Dim s As Object
        Dim Value1 As String
        Dim Value2 As String
        Dim Value3 As String
        Try
            With RefStars_CB
                s = .SelectedItem
                For Each Refstar In ListOfRefStars
                    If IsAAVSOcompStar(Refstar) Then
                        If s.Contains(Refstar.PCS.Id) Then
                            RefStar_Enabled_CB.Checked = Not Refstar.Disabled
                            Exit For
                        End If
                    Else
                        ExtractPhotometricCatalogAndID_ES(Refstar, Value1, Value2, Value3)
                        If s = Value1 & " " & Value2 OrElse s = "UCAC4 " & Value3 Then
                            RefStar_Enabled_CB.Checked = Not Refstar.Disabled
                            Exit For
                        End If
                    End If
                Next
            End With
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Comparison-star counterpart of RefStar_Enabled_CB_CheckedChanged. It writes the Disabled
    ''' flag, then stores ListOfCompStars in mIDCardsMemory under the current target name.
    ''' </summary>
    Private Sub CompStar_Enabled_CB_CheckedChanged(sender As Object, e As EventArgs) _
            Handles CompStar_Enabled_CB.CheckedChanged
        Dim s As Object
        Dim Value1 As String
        Dim Value2 As String
        Dim Value3 As String
        Try
            With CompStars_CB
                s = .SelectedItem
                For Each CompStar In ListOfCompStars
                    If IsAAVSOcompStar(CompStar) Then
                        If s.Contains(CompStar.PCS.Id) Then
                            CompStar.Disabled = Not CompStar_Enabled_CB.Checked
                            UpdateSelectedForPhotometryInEditIDCardForm(CompStar, CompStar.Disabled)
                            Exit For
                        End If
                    Else
                        ExtractPhotometricCatalogAndID_ES(CompStar, Value1, Value2, Value3)
                        If s = Value1 & " " & Value2 OrElse s = "UCAC4 " & Value3 Then
                            CompStar.Disabled = Not CompStar_Enabled_CB.Checked
                            UpdateSelectedForPhotometryInEditIDCardForm(CompStar, CompStar.Disabled)
                            Exit For
                        End If
                    End If
                Next
            End With
            'When we check/uncheck this CheckBox, we update the list of Comp stars
            'of our current IDCard in mIDCardsMemory:
            PhotoRT.mIDCardsMemory.UpdateIDCardPhoransoCompStars(TargetStar_TB.Text, ListOfCompStars)
            UpdateSaveIDCardButtonVisibility()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Refreshes CompStar_Enabled_CB from the selected comparison star's Disabled flag without user
    ''' input. Any change it makes feeds back through CompStar_Enabled_CB_CheckedChanged.
    ''' </summary>
    Private Sub CompStar_Enabled_CB_Redraw()
        Dim s As Object
        Dim Value1 As String
        Dim Value2 As String
        Dim Value3 As String
        Try
            With CompStars_CB
                s = .SelectedItem
                For Each CompStar In ListOfCompStars
                    If IsAAVSOcompStar(CompStar) Then
                        If s.Contains(CompStar.PCS.Id) Then
                            CompStar_Enabled_CB.Checked = Not CompStar.Disabled
                            Exit For
                        End If
                    Else
                        ExtractPhotometricCatalogAndID_ES(CompStar, Value1, Value2, Value3)
                        If s = Value1 & " " & Value2 OrElse s = "UCAC4 " & Value3 Then
                            CompStar_Enabled_CB.Checked = Not CompStar.Disabled
                            Exit For
                        End If
                    End If
                Next
            End With
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Opens at most one IDCardEditStarForm per star. If ExistsEditIDCardForm finds one already
    ''' open, it is brought forward; otherwise a new form is created with the role "Reference".
    ''' </summary>
    Private Sub RefStar_Edit_PB_Click(sender As Object, e As EventArgs) _
        Handles RefStar_Edit_PB.Click
        Dim s As Object
        Dim Value1 As String
        Dim Value2 As String
        Dim Value3 As String
        Dim IDCardEditStarForm As IDCardEditStarForm
        Dim IsAStarWithOnlyAPhotometricCatalog As IDCardEditStarForm
        Try
            With RefStars_CB
                s = .SelectedItem
                For Each Refstar In ListOfRefStars
                    If IsAAVSOcompStar(Refstar) Then
                        If s.Contains(Refstar.PCS.Id) Then
                            IDCardEditStarForm = ExistsEditIDCardForm(Refstar.PCS.Id)
                            If IsSomething(IDCardEditStarForm) Then
                                'If we already created an IDCardEditStarForm instance for this star:
                                IDCardEditStarForm.BringToFront()
                            Else
                                'If an IDCardEditStarForm instance for this star doesn't exist yet:
                                IsAStarWithOnlyAPhotometricCatalog = New IDCardEditStarForm(Refstar, "Reference")
                                ' The new form is registered in ListOfEditIDCardForms before
                                ' Initialize runs. This lets a later click find it through
                                ' ExistsEditIDCardForm instead of opening a duplicate.
                                ListOfEditIDCardForms.Add(IsAStarWithOnlyAPhotometricCatalog)
                                IsAStarWithOnlyAPhotometricCatalog.Initialize(Me)
                                IsAStarWithOnlyAPhotometricCatalog.BringToFront()
                            End If

                            Exit For
                        End If
                    Else
                        ExtractPhotometricCatalogAndID_ES(Refstar, Value1, Value2, Value3)
                        If s = Value1 & " " & Value2 OrElse s = "UCAC4 " & Value3 Then
                            ' For non-AAVSO reference stars the lookup key is the Id after
                            ' UCAC4IdConverter. The check and comparison handlers look up by the
                            ' raw PCS.Id.
                            IDCardEditStarForm = ExistsEditIDCardForm(UCAC4IdConverter(Refstar.PCS.Id))
                            If IsSomething(IDCardEditStarForm) Then
                                'If we already created an IDCardEditStarForm instance for this star:
                                IDCardEditStarForm.BringToFront()
                            Else
                                'If an IDCardEditStarForm instance for this star doesn't exist yet:
                                IsAStarWithOnlyAPhotometricCatalog = New IDCardEditStarForm(Refstar, "Reference")
                                ListOfEditIDCardForms.Add(IsAStarWithOnlyAPhotometricCatalog)
                                IsAStarWithOnlyAPhotometricCatalog.Initialize(Me)
                                IsAStarWithOnlyAPhotometricCatalog.BringToFront()
                            End If

                            Exit For
                        End If
                    End If
                Next
            End With
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the reference-star edit handler for check stars. It searches ListOfCheckStars and
    ''' passes the role "Check".
    ''' </summary>
    Private Sub CheckStar_Edit_PB_Click(sender As Object, e As EventArgs) Handles CheckStar_Edit_PB.Click
        Dim s As Object
        Dim Value1 As String
        Dim Value2 As String
        Dim Value3 As String
        Dim IDCardEditStarForm As IDCardEditStarForm
        Dim IsAStarWithOnlyAPhotometricCatalog As IDCardEditStarForm
        Try
            ' The check star comes from the free-text box, so the match depends on what is typed
            ' there. An empty box cannot equal any joined catalog string.
            s = CheckStar_TB.Text
            For Each CheckStar In ListOfCheckStars
                If IsAAVSOcompStar(CheckStar) Then
                    If s.Contains(CheckStar.PCS.Id) Then
                        IDCardEditStarForm = ExistsEditIDCardForm(CheckStar.PCS.Id)
                        If IsSomething(IDCardEditStarForm) Then
                            'If we already created an IDCardEditStarForm instance for this star:
                            IDCardEditStarForm.BringToFront()
                        Else
                            'If an IDCardEditStarForm instance for this star doesn't exist yet:
                            IsAStarWithOnlyAPhotometricCatalog = New IDCardEditStarForm(CheckStar, "Check")
                            ListOfEditIDCardForms.Add(IsAStarWithOnlyAPhotometricCatalog)
                            IsAStarWithOnlyAPhotometricCatalog.Initialize(Me)
                            IsAStarWithOnlyAPhotometricCatalog.BringToFront()
                        End If

                        Exit For
                    End If
                Else
                    ExtractPhotometricCatalogAndID_ES(CheckStar, Value1, Value2, Value3)
                    If s = Value1 & " " & Value2 OrElse s = "UCAC4 " & Value3 Then
                        ' The lookup here uses the unconverted PCS.Id, even for non-AAVSO stars.
                        IDCardEditStarForm = ExistsEditIDCardForm(CheckStar.PCS.Id)
                        If IsSomething(IDCardEditStarForm) Then
                            'If we already created an IDCardEditStarForm instance for this star:
                            IDCardEditStarForm.BringToFront()
                        Else
                            'If an IDCardEditStarForm instance for this star doesn't exist yet:
                            IsAStarWithOnlyAPhotometricCatalog = New IDCardEditStarForm(CheckStar, "Check")
                            ListOfEditIDCardForms.Add(IsAStarWithOnlyAPhotometricCatalog)
                            IsAStarWithOnlyAPhotometricCatalog.Initialize(Me)
                            IsAStarWithOnlyAPhotometricCatalog.BringToFront()
                        End If

                        Exit For
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Edit handler for comparison stars, with the role "Comparison". In both branches the
    ''' existing-form lookup uses the raw PCS.Id.
    ''' </summary>
    Private Sub CompStar_Edit_PB_Click(sender As Object, e As EventArgs) _
        Handles CompStar_Edit_PB.Click
        Dim s As Object
        Dim Value1 As String
        Dim Value2 As String
        Dim Value3 As String
        Dim IDCardEditStarForm As IDCardEditStarForm
        Dim IsAStarWithOnlyAPhotometricCatalog As IDCardEditStarForm
        Try
            With CompStars_CB
                s = .SelectedItem
                For Each CompStar In ListOfCompStars
                    If IsAAVSOcompStar(CompStar) Then
                        If s.Contains(CompStar.PCS.Id) Then
                            IDCardEditStarForm = ExistsEditIDCardForm(CompStar.PCS.Id)

                            If IsSomething(IDCardEditStarForm) Then
                                'If we already created an IDCardEditStarForm instance for this star:
                                IDCardEditStarForm.BringToFront()
                            Else
                                'If an IDCardEditStarForm instance for this star doesn't exist yet:

                                IsAStarWithOnlyAPhotometricCatalog = New IDCardEditStarForm(CompStar, "Comparison")
                                ListOfEditIDCardForms.Add(IsAStarWithOnlyAPhotometricCatalog)
                                IsAStarWithOnlyAPhotometricCatalog.Initialize(Me)
                                IsAStarWithOnlyAPhotometricCatalog.BringToFront()
                            End If

                            Exit For
                        End If
                    Else
                        ExtractPhotometricCatalogAndID_ES(CompStar, Value1, Value2, Value3)
                        If s = Value1 & " " & Value2 OrElse s = "UCAC4 " & Value3 Then
                            IDCardEditStarForm = ExistsEditIDCardForm(CompStar.PCS.Id)
                            If IsSomething(IDCardEditStarForm) Then
                                'If we already created an IDCardEditStarForm instance for this star:
                                IDCardEditStarForm.BringToFront()
                            Else
                                'If an IDCardEditStarForm instance for this star doesn't exist yet:
                                IsAStarWithOnlyAPhotometricCatalog = New IDCardEditStarForm(CompStar, "Comparison")
                                ListOfEditIDCardForms.Add(IsAStarWithOnlyAPhotometricCatalog)
                                IsAStarWithOnlyAPhotometricCatalog.Initialize(Me)
                                IsAStarWithOnlyAPhotometricCatalog.BringToFront()
                            End If

                            Exit For
                        End If
                    End If
                Next
            End With
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the ID card named in TargetStar_TB. It empties the three target-star lists,
    ''' refreshes the save button, removes the card's files and memory entry, then repaints and
    ''' clears the name.
    ''' </summary>
    Private Sub TargetStar_Delete_PB_Click(sender As Object, e As EventArgs) Handles TargetStar_Delete_PB.Click
        'The following code is used when we want to delete an IDCard:
        Try
            ListOfVSXTargetStars.Clear()
            ListOfRegularTargetStars.Clear()
            ListOfAAVSOTargetStars.Clear()
            Me.UpdateSaveIDCardButtonVisibility()

            ' Must run before the text box is cleared, because TargetStar_TB.Text is the key used
            ' to fetch mIDCard for deletion.
            PhotoRT.mIDCardsMemory.IDCardExists(Me.TargetStar_TB.Text, mIDCard)
            DeleteIDCardFilesAndMemory(mIDCard)

            Me.Image_PB_Invalidate()
            ' Cleared last so that every earlier step still sees the target name.
            Me.TargetStar_TB.Text = ""
        Catch ex As Exception

        End Try

    End Sub
End Class
