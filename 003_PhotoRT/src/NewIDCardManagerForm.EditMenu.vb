Option Compare Text

Imports PhotoRT.APR

Partial Public Class NewIDCardManagerForm
    Inherits Form

    ''' <summary>
    ''' Copies the single comp star named in the current row's "Comp Stars" cell to the clipboard.
    ''' </summary>
    Private Sub editCopyCompStarsSelectedItem_Click(sender As Object, e As EventArgs)
        ' Any exception ends the action without a message, and the handlers below follow the same
        ' pattern.
        Try
            'sender is MenuItem
            Dim Item As Integer = DGV2.CurrentRow.Index
            ' The clicked cell value is read before the index check and stays fixed while the
            ' card's stars are searched.
            Dim CurrentCompStarClicked As Object = DGV2.CurrentRow.Cells("Comp Stars").Value
            If Item >= 0 Then
                Dim row As IDCard = TryCast(bs(Item), IDCard)
                Dim targetname As String = row.TargetName
                ' The star is taken from the card in the shared IDCardDict, not from the grid row.
                ' If the name is missing, the clipboard is left as it was.
                If My.Forms.PhotoRT.mIDCardsMemory.IDCardDict.ContainsKey(targetname) Then
                    Dim currentIDCard As IDCard = My.Forms.PhotoRT.mIDCardsMemory.IDCardDict(targetname)
                    For Each iterCompStar As PhotometricStar In currentIDCard.ListOfCompStars
                        'get catalog ID
                        Dim mcat As String
                        Dim mid As String
                        ExtractPhotometricCatalogAndID(iterCompStar, mcat, mid)
                        mid = mcat & " " & UCAC4IdConverter(mid)
                        ' With Option Compare Text this object-to-string test ignores letter case.
                        ' Only the first matching comp star is copied, and Exit For ends the
                        ' search.
                        If CurrentCompStarClicked = mid Then
                            ' A fresh one-star list replaces any earlier clipboard content, so a
                            ' later paste adds or replaces with this star alone.
                            CompStarsClipboard = New List(Of PhotometricStar)
                            CompStarsClipboard.Add(iterCompStar)
                            Exit For
                        End If
                    Next
                Else
                    'just leave the clipboard as is!
                End If
                UpdateMenuStripItems(False)
            Else
                'nothing is selected!
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub editCopyCompStarsAllItem_Click(sender As Object, e As EventArgs)
        Try
            Dim Item As Integer = DGV2.CurrentRow.Index
            If Item >= 0 Then
                Dim row As IDCard = TryCast(bs(Item), IDCard)
                Dim targetname As String = row.TargetName
                If My.Forms.PhotoRT.mIDCardsMemory.IDCardDict.ContainsKey(targetname) Then
                    Dim currentIDCard As IDCard = My.Forms.PhotoRT.mIDCardsMemory.IDCardDict(targetname)
                    ' This copies the card's whole comp star list. An empty list is still a
                    ' clipboard, and a replace-paste of it leaves the target cards with no comp
                    ' stars.
                    CompStarsClipboard = If(currentIDCard.ListOfCompStars Is Nothing, Nothing, currentIDCard.ListOfCompStars.ToList)
                Else
                    'just leave the clipboard as is!
                End If
                UpdateMenuStripItems(False)
            Else
                'nothing is selected!
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub editCopyCommentItem_Click(sender As Object, e As EventArgs)
        Try
            Dim Item As Integer = DGV2.CurrentRow.Index
            If Item >= 0 Then
                Dim row As IDCard = TryCast(bs(Item), IDCard)
                Dim targetname As String = row.TargetName
                If My.Forms.PhotoRT.mIDCardsMemory.IDCardDict.ContainsKey(targetname) Then
                    Dim currentIDCard As IDCard = My.Forms.PhotoRT.mIDCardsMemory.IDCardDict(targetname)
                    ' An empty or blank comment is copied, but the comment paste will then do
                    ' nothing.
                    CommentClipboard = currentIDCard.Comment
                Else
                    'just leave the clipboard as is!
                End If
                UpdateMenuStripItems(False)
            Else
                'nothing is selected!
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub editPasteIDCardsItem_Click(sender As Object, e As EventArgs)
        PasteIDCardsClick()
    End Sub
    ''' <summary>
    ''' Adds the copied cards to the manager's list only, and no card on file is written.
    ''' </summary>
    Private Sub PasteIDCardsClick()
        Try
            'needs the entire IDCard to paste onto the BINDING LIST
            'even though the DATA GRID shows only the TARGET NAME filed ONLY
            If IsNothing(IDCardsClipboard) Then
                Return
            End If
            ' Union keeps the listed cards first and then adds the clipboard cards. It drops any
            ' card the list already holds by IDCard's Equals, so pasting the same clipboard twice
            ' adds nothing.
            mIDCardsInManager = mIDCardsInManager.Union(IDCardsClipboard).ToList
            ' Passing Nothing rebinds the grid to the updated manager list.
            UpdateBindings(Nothing)
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Merges the ref star clipboard into each selected card, stamping the stars first.
    ''' </summary>
    Private Sub editPasteAddRefStarsItem_Click(sender As Object, e As EventArgs)
        Try
            If IsNothing(RefStarsClipboard) Then
                Return
            End If
            'change the comment of the ref star from the clipboard!
            For Each iterRefStar As PhotometricStar In RefStarsClipboard
                ' In this custom format "/" and "tt" follow the current culture's date separator
                ' and AM/PM designator. The stamp is written onto the clipboard stars themselves
                ' before any card is touched.
                iterRefStar.Comment = "RefStar added on " + Date.Now().ToString("M/d/yyyy h:mm:ss tt")
            Next

            'CAUTION: check if mltiple rows are selected. 
            'if that is the case, apply changes to all rows selected
            If (DGV2.SelectedRows.Count > 1) Then
                Dim Item As Integer
                ' Rows come in SelectedRows order, which is not sorted by index. The check star
                ' handlers sort by index, but these do not.
                For Each selectedRow As DataGridViewRow In DGV2.SelectedRows
                    Item = selectedRow.Index
                    If (Item >= 0) Then
                        ' The grid row index is used as the BindingSource position, so the grid
                        ' must show rows in the BindingSource's own order.
                        Dim row As IDCard = TryCast(bs(Item), IDCard)
                        'change the IDCard to contain the new ref starts which are merged with the others on the list
                        row.ListOfRefStars = row.ListOfRefStars.Union(RefStarsClipboard).ToList
                        'update the IDCard on file
                        UpdateIDCardOnFile(row, True)
                    End If

                Next
            Else
                'only one row was selected
                Dim Item As Integer = DGV2.CurrentRow.Index
                If Item >= 0 Then
                    ' Union keeps the card's own stars and adds only the clipboard stars not
                    ' already equal to one of them.
                    Dim row As IDCard = TryCast(bs(Item), IDCard)
                    'change the IDCard to contain the new ref starts which are merged with the others on the list
                    row.ListOfRefStars = row.ListOfRefStars.Union(RefStarsClipboard).ToList
                    'update the IDCard on file
                    UpdateIDCardOnFile(row, True)
                End If
            End If
            ' Rebinding once, after every card is written, refreshes the grid with all the edited
            ' cards.
            UpdateBindings(Nothing)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Replaces each selected card's ref stars with the clipboard, stamping the stars first.
    ''' </summary>
    Private Sub editPasteReplaceRefStarsItem_Click(sender As Object, e As EventArgs)
        Try
            If IsNothing(RefStarsClipboard) Then
                Return
            End If
            For Each iterRefStar As PhotometricStar In RefStarsClipboard
                iterRefStar.Comment = "RefStar added on " + Date.Now().ToString("M/d/yyyy h:mm:ss tt")
            Next
            'CAUTION: check if mltiple rows are selected. 
            'if that is the case, apply changes to all rows selected
            If (DGV2.SelectedRows.Count > 1) Then
                Dim Item As Integer
                For Each selectedRow As DataGridViewRow In DGV2.SelectedRows
                    Item = selectedRow.Index
                    If (Item >= 0) Then
                        Dim row As IDCard = TryCast(bs(Item), IDCard)
                        ' Replace discards every ref star the card had, and the clipboard list
                        ' becomes its whole ref star list.
                        row.ListOfRefStars = RefStarsClipboard
                        'update the IDCard on file
                        UpdateIDCardOnFile(row, True)
                    End If

                Next
            Else
                'only one row was selected
                Dim Item As Integer = DGV2.CurrentRow.Index
                If Item >= 0 Then
                    Dim row As IDCard = TryCast(bs(Item), IDCard)
                    row.ListOfRefStars = RefStarsClipboard
                    'update the IDCard on file
                    UpdateIDCardOnFile(row, True)
                End If
            End If
            UpdateBindings(Nothing)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Sets the clipboard check star on each selected card found in IDCardDict.
    ''' </summary>
    Private Sub editPasteCheckStarItem_Click(sender As Object, e As EventArgs)
        Try
            If IsNothing(CheckStarClipboard) Then
                Return
            End If

            'CAUTION: check if mltiple rows are selected. 
            'if that is the case, apply changes to all rows selected
            If (DGV2.SelectedRows.Count > 1) Then
                Dim Item As Integer
                'for mulitple selected rows, paste directly on target
                'on the IDCard on file.
                'we need to do this in order, from top to bottom
                'in case the renaming changes the order.
                'Order the selected rows and then process.
                For Each selectedRow As DataGridViewRow In DGV2.SelectedRows.Cast(Of DataGridViewRow).OrderBy(Function(r) r.Index)
                    Item = selectedRow.Index
                    If (Item >= 0) Then
                        Dim row As IDCard = TryCast(bs(Item), IDCard)
                        Dim targetname As String = row.TargetName
                        ' Check stars and comments go to the card held in the shared IDCardDict,
                        ' looked up by target name. A row whose name is not in the dictionary is
                        ' skipped with no message.
                        If My.Forms.PhotoRT.mIDCardsMemory.IDCardDict.ContainsKey(targetname) Then
                            Dim currentIDCard As IDCard = My.Forms.PhotoRT.mIDCardsMemory.IDCardDict(targetname)
                            ' The stamp is rewritten for each card, just before that card's check
                            ' star is set.
                            CheckStarClipboard.Comment = "CheckStar added on " + Date.Now().ToString("M/d/yyyy h:mm:ss tt")
                            currentIDCard.CheckStar = CheckStarClipboard
                            'update the IDCard on file
                            UpdateIDCardOnFile(currentIDCard, True)
                        End If


                    End If

                Next
            Else
                'only one row was selected
                Dim Item As Integer = DGV2.CurrentRow.Index
                If Item >= 0 Then
                    Dim row As IDCard = TryCast(bs(Item), IDCard)
                    Dim targetname As String = row.TargetName
                    If My.Forms.PhotoRT.mIDCardsMemory.IDCardDict.ContainsKey(targetname) Then
                        Dim currentIDCard As IDCard = My.Forms.PhotoRT.mIDCardsMemory.IDCardDict(targetname)
                        ' The stamp is taken at paste time, not at copy time.
                        CheckStarClipboard.Comment = "CheckStar added on " + Date.Now().ToString("M/d/yyyy h:mm:ss tt")
                        currentIDCard.CheckStar = CheckStarClipboard
                        'update the IDCard on file
                        UpdateIDCardOnFile(currentIDCard, True)
                    End If

                End If
            End If
            UpdateBindings(Nothing)
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Merges the comp star clipboard into each selected card, stamping the stars first.
    ''' </summary>
    Private Sub editPasteAddCompStarsItem_Click(sender As Object, e As EventArgs)
        Try
            If IsNothing(CompStarsClipboard) Then
                Return
            End If
            'change the comment of the comp star from the clipboard!
            For Each iterCompStar As PhotometricStar In CompStarsClipboard
                iterCompStar.Comment = "CompStar added on " + Date.Now().ToString("M/d/yyyy h:mm:ss tt")
            Next

            'CAUTION: check if mltiple rows are selected. 
            'if that is the case, apply changes to all rows selected
            If (DGV2.SelectedRows.Count > 1) Then
                Dim Item As Integer
                For Each selectedRow As DataGridViewRow In DGV2.SelectedRows
                    Item = selectedRow.Index
                    If (Item >= 0) Then
                        ' Union keeps the card's comp stars and adds only the clipboard stars not
                        ' already equal to one of them.
                        Dim row As IDCard = TryCast(bs(Item), IDCard)
                        'change the IDCard to contain the new comp stars which are merged with the others on the list
                        row.ListOfCompStars = row.ListOfCompStars.Union(CompStarsClipboard).ToList
                        'update the IDCard on file
                        UpdateIDCardOnFile(row, True)
                    End If

                Next
            Else
                'only one row was selected
                Dim Item As Integer = DGV2.CurrentRow.Index
                If Item >= 0 Then
                    Dim row As IDCard = TryCast(bs(Item), IDCard)
                    'change the IDCard to contain the new comp stars which are merged with the others on the list
                    row.ListOfCompStars = row.ListOfCompStars.Union(CompStarsClipboard).ToList
                    'update the IDCard on file
                    UpdateIDCardOnFile(row, True)
                End If
            End If
            UpdateBindings(Nothing)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Replaces each selected card's comp stars with the clipboard, stamping the stars first.
    ''' </summary>
    Private Sub editPasteReplaceCompStarsItem_Click(sender As Object, e As EventArgs)
        Try
            If IsNothing(CompStarsClipboard) Then
                Return
            End If
            'change the comment of the comp star from the clipboard!
            For Each iterCompStar As PhotometricStar In CompStarsClipboard
                iterCompStar.Comment = "CompStar added on " + Date.Now().ToString("M/d/yyyy h:mm:ss tt")
            Next
            'CAUTION: check if mltiple rows are selected. 
            'if that is the case, apply changes to all rows selected
            If (DGV2.SelectedRows.Count > 1) Then
                Dim Item As Integer
                For Each selectedRow As DataGridViewRow In DGV2.SelectedRows
                    Item = selectedRow.Index
                    If (Item >= 0) Then
                        Dim row As IDCard = TryCast(bs(Item), IDCard)
                        ' Replace discards every comp star the card had, and the clipboard list
                        ' becomes its whole comp star list.
                        row.ListOfCompStars = CompStarsClipboard
                        'update the IDCard on file
                        UpdateIDCardOnFile(row, True)
                    End If

                Next
            Else
                'only one row was selected
                Dim Item As Integer = DGV2.CurrentRow.Index
                If Item >= 0 Then
                    Dim row As IDCard = TryCast(bs(Item), IDCard)
                    row.ListOfCompStars = CompStarsClipboard
                    'update the IDCard on file
                    UpdateIDCardOnFile(row, True)
                End If
            End If
            UpdateBindings(Nothing)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Overwrites the comment on each selected card found in IDCardDict, and does not append to it.
    ''' </summary>
    Private Sub editPasteCommentItem_Click(sender As Object, e As EventArgs)
        Try
            ' A comment that is empty or only spaces is never pasted. Until a comment has been
            ' copied, CommentClipboard is Nothing, so Trim throws and the Catch ends the action
            ' with no change.
            If CommentClipboard.Trim = "" Then
                Return
            End If
            'CAUTION: check if mltiple rows are selected. 
            'if that is the case, apply changes to all rows selected
            If (DGV2.SelectedRows.Count > 1) Then
                Dim Item As Integer
                For Each selectedRow As DataGridViewRow In DGV2.SelectedRows
                    Item = selectedRow.Index
                    If (Item >= 0) Then
                        Dim row As IDCard = TryCast(bs(Item), IDCard)
                        Dim targetname As String = row.TargetName
                        If My.Forms.PhotoRT.mIDCardsMemory.IDCardDict.ContainsKey(targetname) Then
                            Dim currentIDCard As IDCard = My.Forms.PhotoRT.mIDCardsMemory.IDCardDict(targetname)
                            currentIDCard.Comment = CommentClipboard
                            'update the IDCard on file
                            UpdateIDCardOnFile(currentIDCard, True)
                        End If

                    End If

                Next
            Else
                'only one row was selected
                Dim Item As Integer = DGV2.CurrentRow.Index
                If Item >= 0 Then
                    Dim row As IDCard = TryCast(bs(Item), IDCard)

                    Dim targetname As String = row.TargetName
                    If My.Forms.PhotoRT.mIDCardsMemory.IDCardDict.ContainsKey(targetname) Then
                        Dim currentIDCard As IDCard = My.Forms.PhotoRT.mIDCardsMemory.IDCardDict(targetname)
                        currentIDCard.Comment = CommentClipboard
                        'update the IDCard on file
                        UpdateIDCardOnFile(currentIDCard, True)
                    End If

                End If
            End If
            UpdateBindings(Nothing)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub editShowIDCardItem_Click(sender As Object, e As EventArgs)
        ShowIDCardClick()
    End Sub
    Private Sub editShowIDCardImageItem_Click(sender As Object, e As EventArgs)
        ShowIDCardImageClick()
    End Sub
    Private Sub editModifyActivateIDCards_Click(sender As Object, e As EventArgs)
        ActivateIDCardsClick()
    End Sub
    Private Sub editModifyDeactivateIDCards_Click(sender As Object, e As EventArgs)
        DeactivateIDCardsClick()
    End Sub
    ''' <summary>
    ''' The False flag is what keeps the image folder, while the image delete below passes True.
    ''' </summary>
    Private Sub editModifyDeleteIDCards_Click(sender As Object, e As EventArgs)
        'we want to keep the IDCardimage folder. we only want to remove the idcard registration data.
        DeleteIDCardsClick(False)
    End Sub

    ''' <summary>
    ''' Removes one ref star, named by the current row's "Ref Stars" cell, from one or more cards
    ''' and writes each card to file.
    ''' </summary>
    Private Sub editDeleteSelectedRefStar_Click(sender As Object, e As EventArgs)
        Try


            If DGV2.SelectedRows.Count > 1 Then
                Dim Item As Integer
                For Each selRow As DataGridViewRow In DGV2.SelectedRows
                    'sender is MenuItem
                    Item = selRow.Index
                    If Item >= 0 Then
                        Dim row As IDCard = TryCast(bs(Item), IDCard)


                        ' The star to remove is read from the current row, not from selRow, so one
                        ' star ID taken from the focused card is removed from every selected card.
                        Dim CurrentRefStarClicked As Object = DGV2.CurrentRow.Cells("Ref Stars").Value
                        Dim NewListOfRefStars As New List(Of PhotometricStar)
                        For Each iterRefStar As PhotometricStar In row.ListOfRefStars
                            'get catalog ID
                            Dim mcat As String
                            Dim mid As String
                            ExtractPhotometricCatalogAndID(iterRefStar, mcat, mid)
                            ' The key is the catalog, one space, then the converted ID. It must
                            ' equal the cell text apart from letter case, and every star that
                            ' matches is dropped, not just the first.
                            mid = mcat & " " & UCAC4IdConverter(mid)
                            If CurrentRefStarClicked = mid Then
                                'dont copy to new list
                            Else
                                NewListOfRefStars.Add(iterRefStar)
                                'if the star is different, add it to the list of stars to keep

                            End If
                        Next
                        'replace the list with the new one.
                        row.ListOfRefStars = NewListOfRefStars
                        UpdateIDCardOnFile(row, True)
                    End If
                Next
            Else
                Dim Item As Integer = DGV2.CurrentRow.Index
                If Item >= 0 Then
                    Dim row As IDCard = TryCast(bs(Item), IDCard)

                    Dim CurrentRefStarClicked As Object = DGV2.CurrentRow.Cells("Ref Stars").Value
                    Dim NewListOfRefStars As New List(Of PhotometricStar)
                    For Each iterRefStar As PhotometricStar In row.ListOfRefStars
                        'get catalog ID
                        Dim mcat As String
                        Dim mid As String
                        ExtractPhotometricCatalogAndID(iterRefStar, mcat, mid)
                        mid = mcat & " " & UCAC4IdConverter(mid)
                        If CurrentRefStarClicked = mid Then
                            'dont copy to new list
                        Else
                            NewListOfRefStars.Add(iterRefStar)
                            'if the star is different, add it to the list of stars to keep

                        End If
                    Next
                    'replace the list with the new one.
                    row.ListOfRefStars = NewListOfRefStars
                    UpdateIDCardOnFile(row, True)
                Else
                    'nothing is selected!
                End If
            End If

            'end of one selected row case

            UpdateBindings(Nothing)
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Clears all ref stars on each selected card and writes each card to file.
    ''' </summary>
    Private Sub editDeleteAllRefStars_Click(sender As Object, e As EventArgs)
        Try

            If DGV2.SelectedRows.Count > 1 Then
                Dim Item As Integer
                For Each selRow As DataGridViewRow In DGV2.SelectedRows
                    'sender is MenuItem
                    Item = selRow.Index
                    If Item >= 0 Then
                        Dim row As IDCard = TryCast(bs(Item), IDCard)

                        ' Clearing sets the list to an empty list.
                        row.ListOfRefStars = New List(Of PhotometricStar)
                        UpdateIDCardOnFile(row, True)
                    End If
                Next
            Else
                Dim Item As Integer = DGV2.CurrentRow.Index
                If Item >= 0 Then
                    Dim row As IDCard = TryCast(bs(Item), IDCard)

                    row.ListOfRefStars = New List(Of PhotometricStar)
                    UpdateIDCardOnFile(row, True)
                End If
            End If

            UpdateBindings(Nothing)
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Removes the check star from each selected card found in IDCardDict and writes it to file.
    ''' </summary>
    Private Sub editDeleteCheckStar_Click(sender As Object, e As EventArgs)
        Try
            If DGV2.SelectedRows.Count > 1 Then
                Dim Item As Integer
                ' Rows are sorted by index, in the same order used when pasting a check star.
                For Each selRow As DataGridViewRow In DGV2.SelectedRows.Cast(Of DataGridViewRow).OrderBy(Function(r) r.Index)
                    'sender is MenuItem
                    Item = selRow.Index
                    If Item >= 0 Then
                        Dim row As IDCard = TryCast(bs(Item), IDCard)
                        Dim targetname As String = row.TargetName
                        If My.Forms.PhotoRT.mIDCardsMemory.IDCardDict.ContainsKey(targetname) Then
                            Dim currentIDCard As IDCard = My.Forms.PhotoRT.mIDCardsMemory.IDCardDict(targetname)
                            currentIDCard.CheckStar = Nothing
                            UpdateIDCardOnFile(currentIDCard, True)
                        End If

                    End If
                Next
            Else
                Dim Item As Integer = DGV2.CurrentRow.Index
                If Item >= 0 Then
                    Dim row As IDCard = TryCast(bs(Item), IDCard)
                    Dim targetname As String = row.TargetName
                    If My.Forms.PhotoRT.mIDCardsMemory.IDCardDict.ContainsKey(targetname) Then
                        Dim currentIDCard As IDCard = My.Forms.PhotoRT.mIDCardsMemory.IDCardDict(targetname)
                        currentIDCard.CheckStar = Nothing
                        UpdateIDCardOnFile(currentIDCard, True)
                    End If
                End If
            End If
            UpdateBindings(Nothing)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Removes one comp star, named by the current row's "Comp Stars" cell, from one or more cards
    ''' and writes each card to file.
    ''' </summary>
    Private Sub editDeleteSelectedCompStar_Click(sender As Object, e As EventArgs)

        Try
            If DGV2.SelectedRows.Count > 1 Then

                Dim Item As Integer
                For Each selRow As DataGridViewRow In DGV2.SelectedRows
                    'sender is MenuItem
                    Item = selRow.Index
                    If Item >= 0 Then
                        Dim row As IDCard = TryCast(bs(Item), IDCard)


                        ' As with ref stars, the ID comes from the current row and is removed from
                        ' each selected card.
                        Dim CurrentCompStarClicked As Object = DGV2.CurrentRow.Cells("Comp Stars").Value
                        Dim NewListOfCompStars As New List(Of PhotometricStar)
                        For Each iterCompStar As PhotometricStar In row.ListOfCompStars
                            'get catalog ID
                            Dim mcat As String
                            Dim mid As String
                            ExtractPhotometricCatalogAndID(iterCompStar, mcat, mid)
                            mid = mcat & " " & UCAC4IdConverter(mid)
                            If CurrentCompStarClicked = mid Then
                                'dont copy to new list
                            Else
                                NewListOfCompStars.Add(iterCompStar)
                                'if the star is different, add it to the list of stars to keep

                            End If
                        Next
                        'replace the list with the new one.
                        row.ListOfCompStars = NewListOfCompStars
                        UpdateIDCardOnFile(row, True)
                    End If


                Next
            Else
                Dim Item As Integer = DGV2.CurrentRow.Index
                If Item >= 0 Then
                    Dim row As IDCard = TryCast(bs(Item), IDCard)

                    Dim CurrentCompStarClicked As Object = DGV2.CurrentRow.Cells("Comp Stars").Value
                    Dim NewListOfCompStars As New List(Of PhotometricStar)
                    For Each iterCompStar As PhotometricStar In row.ListOfCompStars
                        'get catalog ID
                        Dim mcat As String
                        Dim mid As String
                        ExtractPhotometricCatalogAndID(iterCompStar, mcat, mid)
                        mid = mcat & " " & UCAC4IdConverter(mid)
                        If CurrentCompStarClicked = mid Then
                            'dont copy to new list
                        Else
                            NewListOfCompStars.Add(iterCompStar)
                            'if the star is different, add it to the list of stars to keep

                        End If
                    Next
                    'replace the list with the new one.
                    row.ListOfCompStars = NewListOfCompStars
                    UpdateIDCardOnFile(row, True)
                Else
                    'nothing is selected!
                End If
            End If

            UpdateBindings(Nothing)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Clears all comp stars on each selected card and writes each card to file.
    ''' </summary>
    Private Sub editDeleteAllCompStars_Click(sender As Object, e As EventArgs)
        Try

            If DGV2.SelectedRows.Count > 1 Then
                Dim Item As Integer
                For Each selRow As DataGridViewRow In DGV2.SelectedRows
                    'sender is MenuItem
                    Item = selRow.Index
                    If Item >= 0 Then
                        Dim row As IDCard = TryCast(bs(Item), IDCard)

                        ' Clearing sets the list to an empty list.
                        row.ListOfCompStars = New List(Of PhotometricStar)
                        UpdateIDCardOnFile(row, True)
                    End If
                Next
            Else
                Dim Item As Integer = DGV2.CurrentRow.Index
                If Item >= 0 Then
                    Dim row As IDCard = TryCast(bs(Item), IDCard)

                    row.ListOfCompStars = New List(Of PhotometricStar)
                    UpdateIDCardOnFile(row, True)
                End If
            End If

            UpdateBindings(Nothing)
        Catch ex As Exception

        End Try

    End Sub
    Private Sub editDeleteIDCardImage_Click(sender As Object, e As EventArgs)
        'now, deleting the IDCardImage will revert the IDCard back to their 
        'original state so that a new image can be added. Moreover, after deleting the image
        'the ID has to be deleted as well as all subsequent lists of stars, check star, etc.
        DeleteIDCardsClick(True)
    End Sub
    Private Sub editCommentEnterComment_Click(sender As Object, e As EventArgs)
        EnterCommentClick()
    End Sub
    Private Sub editCommentAppendToComment_Click(sender As Object, e As EventArgs)
        AppendToCommentClick()
    End Sub
    Private Sub editCommentDeleteComment_Click(sender As Object, e As EventArgs)
        DeleteCommentClick()
    End Sub

    Private Sub editAUIDUpdate_Click(sender As Object, e As EventArgs)
        UpdateAUIDClick()
    End Sub
    Private Sub editAUIDRetrieve_Click(sender As Object, e As EventArgs)
        RetrieveAUIDClick()
    End Sub
End Class
