' Runs the ID card grid's row actions and column filters: opening cards and their images,
' activating or deactivating cards, deleting them, editing comments, looking up or requesting
' AUIDs, keyboard shortcuts, and per-column filter popups. Most actions share one pattern: with
' more than one selected row they loop over DGV2.SelectedRows, otherwise they act on
' DGV2.CurrentRow, and then they hand the result to UpdateBindings. Activation keeps each card's
' Active flag matched to where its .xml and .png sit, either the IDCards folder under My Documents
' or its Inactives subfolder, and deletion uses the same flag to find the files. Filtering shares
' the binding source bs, the full list mIDCardsInManager, the columnFilters dictionary and the
' InFilterVariabilityTypeItem_Click flag. Option Compare Text makes every = test and Select Case
' on strings here case-insensitive.
Option Compare Text

Imports AutoUpdaterDotNET
Imports System.Management
Imports MyFITS
Imports System.IO
Imports System.Security.Cryptography
Imports FluentFTP
Imports ScottPlot.Colormaps
Imports SkiaSharp
Imports SkiaSharp.HarfBuzz
Imports ScottPlot.Plottable
Imports ScottPlot.Statistics
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Runtime.CompilerServices
Imports Accord.Math
Imports System.Data.SqlTypes
Imports MsgPack.Serialization

Partial Public Class NewIDCardManagerForm
    Inherits System.Windows.Forms.Form

    '' This is the original list that is used to re-populate the binding source when resetting the filter

    Private Sub ShowIDCardClick()
        ' Show the selected IDCard
        Try
            ' SelectedRows does not come in grid order, so the rows are sorted by Index and the
            ' cards open top to bottom.
            If DGV2.SelectedRows.Count > 1 Then
                For Each row In DGV2.SelectedRows.Cast(Of DataGridViewRow).OrderBy(Function(r) r.Index)
                    ShowIDCardForRow(row.Index)
                Next
            Else
                ' With no current row this line throws, and the empty Catch turns the click into a
                ' no-op.
                ShowIDCardForRow(DGV2.CurrentRow.Index)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ShowIDCardImageClick()
        ' Show the PNG associated with the selected IDCard
        Try
            ' Follows the same selection rules as ShowIDCardClick, including the sort by row index
            ' and the silent no-op when no row is current.
            If DGV2.SelectedRows.Count > 1 Then
                For Each row In DGV2.SelectedRows.Cast(Of DataGridViewRow).OrderBy(Function(r) r.Index)
                    ShowIDCardImageForRow(row.Index)
                Next
            Else
                ShowIDCardImageForRow(DGV2.CurrentRow.Index)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Sets card.Active before it moves the files, so that ActivateIDCardFile can put the flag back
    ''' if the .xml move fails.
    ''' </summary>
    Private Sub ActivateIDCardsClick()
        Try
            Dim ChangesMade As Boolean = False
            If DGV2.SelectedRows.Count > 1 Then
                For Each row As DataGridViewRow In DGV2.SelectedRows
                    Dim card = TryCast(row.DataBoundItem, IDCard)
                    If card IsNot Nothing Then
                        ' Only inactive cards are touched. If every selected card is already
                        ' active, ChangesMade stays False and no rebinding happens.
                        If not card.Active
                            card.Active = True
                            ActivateIDCardFile(card, True)
                            ChangesMade = True
                        End If
                    End If
                Next
            Else
                If DGV2.CurrentRow IsNot Nothing Then
                    Dim card = TryCast(DGV2.CurrentRow.DataBoundItem, IDCard)
                    If card IsNot Nothing Then
                        If not card.Active
                            card.Active = True
                            ActivateIDCardFile(card, True)
                            ChangesMade = True
                        End If
                    End If
                End If
            End If
            If ChangesMade
                UpdateBindings(Nothing)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Unlike activation, this does not check the card's current state. An already inactive card
    ''' still gets a move attempt from the main folder. That move fails because the source is
    ''' missing, and the flag stays False.
    ''' </summary>
    Private Sub DeactivateIDCardsClick()
        Try
            Dim ChangesMade As Boolean = False
            If DGV2.SelectedRows.Count > 1 Then
                For Each row As DataGridViewRow In DGV2.SelectedRows
                    Dim card = TryCast(row.DataBoundItem, IDCard)
                    If card IsNot Nothing Then
                        card.Active = False
                        ActivateIDCardFile(card, False)
                        ' ChangesMade becomes True for every bound card, so any selection that
                        ' holds a card triggers UpdateBindings.
                        ChangesMade = True
                    End If
                Next
            Else
                If DGV2.CurrentRow IsNot Nothing Then
                    Dim card = TryCast(DGV2.CurrentRow.DataBoundItem, IDCard)
                    If card IsNot Nothing Then
                        card.Active = False
                        ActivateIDCardFile(card, False)
                        ChangesMade = True
                    End If
                End If
            End If
            If ChangesMade
                UpdateBindings(Nothing)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Paths come from the Active parameter, not from card.Active. The "Active" variables hold the
    ''' source and the "NotActive" variables hold the destination. Example: TargetName "X" with
    ''' Active=True moves IDCards\Inactives\X.xml to IDCards\X.xml, and the .png follows the same
    ''' route.
    ''' </summary>
    Private Sub ActivateIDCardFile(card As IDCard, Active As Boolean)
        ' Move card's .xml and .png file to where they belong because their activation status changed
        Try
            ' Files to activate status on
            Dim FoldernameActive As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), $"Phoranso\IDCards")
            ' When activating, the files start out in Inactives. When deactivating, they start out
            ' in the main IDCards folder.
            If Active
                FoldernameActive &= "\Inactives"
            End If
            ' The source and the destination both use the same converted target name, so only the
            ' folder differs between them.
            FoldernameActive &= "\" & Base.ConvertToValidFileName(card.TargetName, False)
            Dim PNGfilenameActive As String = $"{FoldernameActive}.png"
            Dim filenameActive As String = $"{FoldernameActive}.xml"

            ' Destination folder, based on the card's current Active state
            Dim FoldernameNotActive As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), $"Phoranso\IDCards")
            If not Active
                FoldernameNotActive &= "\Inactives"
            End If
            FoldernameNotActive &= "\" & Base.ConvertToValidFileName(card.TargetName, False)
            Dim PNGfilenameNotActive As String = $"{FoldernameNotActive}.png"
            Dim filenameNotActive As String = $"{FoldernameNotActive}.xml"

            ' File swap
            Try
                IO.File.Move(filenameActive, filenameNotActive)
            Catch ex As Exception
                If IO.File.Exists(filenameActive) Then card.Active = Not Active
                Exit Sub
            End Try
            ' The .xml moves first. If its move throws (missing source, or File.Move finding an
            ' existing destination), the .png is not moved and, where the .xml stayed in the
            ' source folder, the card's Active flag is restored so it matches where the files are.
            IO.File.Move(PNGfilenameActive, PNGfilenameNotActive)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' With PngFileOnly True, only each card's .png is deleted and the card list is left alone (see
    ''' the exit below). Otherwise both files are deleted and the cards are removed from the bound
    ''' list.
    ''' </summary>
    Private Sub DeleteIDCardsClick(Optional PngFileOnly As Boolean = False)
        Try
            ' Delete selected IDCards from cardsview.xml and their associated .xml AND png file
            Dim listOfCardsToDelete As New List(Of IDCard)
            If DGV2.SelectedRows.Count > 1 Then
                Dim message As String = "You have selected " & DGV2.SelectedRows.Count.ToString & " ID Cards for deletion." & vbNewLine &
                "This operation cannot be undone." & vbNewLine &
                "Do you want to continue?"
                Dim UserResponse As MsgBoxResult = MsgBox(message, MsgBoxStyle.YesNo + MsgBoxStyle.Critical, "Confirm Deletion")
                ' Answering No leaves every file untouched, because nothing has been deleted
                ' before the prompt.
                If UserResponse = MsgBoxResult.No Then Exit Sub

                ' Files are deleted inside this loop, and the cards are collected so they can be
                ' removed from the list in a second pass later.
                For Each row As DataGridViewRow In DGV2.SelectedRows
                    Dim card = TryCast(row.DataBoundItem, IDCard)
                    If card IsNot Nothing Then
                        listOfCardsToDelete.Add(card)
                        DeleteIDCardFile(card, PngFileOnly)
                    End If
                Next
            Else
                If DGV2.CurrentRow IsNot Nothing Then
                    Dim message As String = "You have selected one ID Card for deletion." & vbNewLine &
                    "This operation cannot be undone." & vbNewLine &
                    "Do you want to continue?"
                    Dim UserResponse As MsgBoxResult = MsgBox(message, MsgBoxStyle.YesNo + MsgBoxStyle.Critical, "Confirm Deletion")
                    ' The single-row path also asks for confirmation, and it does so before
                    ' reading the bound card.
                    If UserResponse = MsgBoxResult.No Then Exit Sub
                    Dim card = TryCast(DGV2.CurrentRow.DataBoundItem, IDCard)
                    If card IsNot Nothing Then
                        listOfCardsToDelete.Add(card)
                        DeleteIDCardFile(card, PngFileOnly)
                    End If
                End If
            End If

            ' Cards leave the in-memory list only when the data source is a List(Of IDCard).
            ' Otherwise their files are gone but the list is not changed and UpdateBindings is not
            ' called.
            Dim currentList = TryCast(bs.DataSource, List(Of IDCard))
            If currentList Is Nothing OrElse PngFileOnly Then Exit Sub

            For Each card In listOfCardsToDelete
                currentList.Remove(card) ' Remove the card from the current list
            Next

            ' Update the other reference lists
            UpdateBindings(currentList)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Picks the folder from card.Active. It must therefore be called while the flag still matches
    ''' where the files are; after a flag change without a move, nothing would be found.
    ''' </summary>
    Private Sub DeleteIDCardFile(card As IDCard, Optional PngOnly As Boolean = False)
        ' Deletes the card's .xml file AND the .png file
        Try
            Dim foldername As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), $"Phoranso\IDCards")
            If not card.Active
                foldername &= "\Inactives"
            End If
            foldername &= "\" & Base.ConvertToValidFileName(card.TargetName, False)
            Dim PNGfilename As String = $"{foldername}.png"
            Dim filename As String = $"{foldername}.xml"
            ' File.Exists guards both deletes, so a card whose files are already gone passes
            ' through without error.
            If IO.File.Exists(filename) And not PngOnly Then
                ' Delete the .xml file
                IO.File.Delete(filename)
            End If
            If IO.File.Exists(PNGfilename) Then
                ' Delete the .png file
                IO.File.Delete(PNGfilename)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Asks for the text once and writes the same trimmed value over the existing comment of every
    ''' selected card, saving each card to file.
    ''' </summary>
    Private Sub EnterCommentClick()
        Try
            ' Exits before the prompt when nothing is selected, so the user is not asked for text
            ' that would be discarded.
            If DGV2.SelectedRows.Count = 0 Then Exit Sub
            Dim comment As String = InputBox("Enter comment", $"Phoranso {Base.ConvertPhoransoProductVersionToAutoUpdaterVersion}")
            ' InputBox returns an empty string when cancelled, so Cancel ends up here as well, and
            ' no card is changed.
            If String.IsNullOrWhiteSpace(comment) Then
                MsgBox("No comment provided", MsgBoxStyle.Critical, $"Phoranso {Base.ConvertPhoransoProductVersionToAutoUpdaterVersion}")
                Exit Sub
            End If

            If DGV2.SelectedRows.Count > 1 Then
                For Each row As DataGridViewRow In DGV2.SelectedRows
                    Dim card = TryCast(row.DataBoundItem, IDCard)
                    If card IsNot Nothing Then
                        card.Comment = comment.Trim
                        UpdateIDCardOnFile(card, True)
                    End If
                Next
            Else
                If DGV2.CurrentRow IsNot Nothing Then
                    Dim card = TryCast(DGV2.CurrentRow.DataBoundItem, IDCard)
                    If card IsNot Nothing Then
                        card.Comment = comment.Trim
                        UpdateIDCardOnFile(card, True)
                    End If
                End If
            End If
            UpdateBindings(Nothing)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Adds a space and the trimmed text to the existing comment. For example, "faint" plus "
    ''' recheck " gives "faint recheck". An empty comment gives " recheck", with a leading space.
    ''' </summary>
    Private Sub AppendToCommentClick()
        Try
            If DGV2.SelectedRows.Count = 0 Then Exit Sub
            Dim comment As String = InputBox("Enter comment", $"Phoranso {Base.ConvertPhoransoProductVersionToAutoUpdaterVersion}")
            If String.IsNullOrWhiteSpace(comment) Then
                MsgBox("No comment provided", MsgBoxStyle.Critical, $"Phoranso {Base.ConvertPhoransoProductVersionToAutoUpdaterVersion}")
                Exit Sub
            End If

            If DGV2.SelectedRows.Count > 1 Then
                For Each row As DataGridViewRow In DGV2.SelectedRows
                    Dim card = TryCast(row.DataBoundItem, IDCard)
                    If card IsNot Nothing Then
                        card.Comment &= " " & comment.Trim
                        UpdateIDCardOnFile(card, True)
                    End If
                Next
            Else
                If DGV2.CurrentRow IsNot Nothing Then
                    Dim card = TryCast(DGV2.CurrentRow.DataBoundItem, IDCard)
                    If card IsNot Nothing Then
                        card.Comment &= " " & comment.Trim
                        UpdateIDCardOnFile(card, True)
                    End If
                End If
            End If
            UpdateBindings(Nothing)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Clears the comments of the selected cards at once, with no prompt or confirmation.
    ''' </summary>
    Private Sub DeleteCommentClick()
        Try
            If DGV2.SelectedRows.Count = 0 Then Exit Sub
            If DGV2.SelectedRows.Count > 1 Then
                For Each row As DataGridViewRow In DGV2.SelectedRows
                    Dim card = TryCast(row.DataBoundItem, IDCard)
                    If card IsNot Nothing Then
                        card.Comment = ""
                        UpdateIDCardOnFile(card, True)
                    End If
                Next
            Else
                If DGV2.CurrentRow IsNot Nothing Then
                    Dim card = TryCast(DGV2.CurrentRow.DataBoundItem, IDCard)
                    If card IsNot Nothing Then
                        card.Comment = ""
                        UpdateIDCardOnFile(card, True)
                    End If
                End If
            End If
            UpdateBindings(Nothing)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub UpdateAUIDClick()
        Try
            If DGV2.SelectedRows.Count = 0 Then Exit Sub
            ' Copies the selection to a list, so the count and order stay fixed while DoEvents
            ' runs during the loop.
            Dim listOfCardsToUpdateAUID As List(Of DataGridViewRow) = DGV2.SelectedRows.Cast(Of DataGridViewRow).ToList()
            If listOfCardsToUpdateAUID.Count > 1 Then
                ' Confirm operation
                Dim result As MsgBoxResult = MsgBox("We'll retrieve data from the AAVSO database, which may take a little time", MsgBoxStyle.OkCancel,
                    $"Phoranso {Base.ConvertPhoransoProductVersionToAutoUpdaterVersion}")
                If result = MsgBoxResult.Cancel Then Exit Sub
                Base.WaitCursor(True)
                ' Give the user the opportunity to ABORT !!
                Dim progressForm As New AUIDprogressForm
                progressForm.StartPosition = FormStartPosition.CenterScreen
                progressForm.Show()
                Dim NumberOfCardsToUpdateAUID As Integer = listOfCardsToUpdateAUID.Count
                For iFor = 0 To NumberOfCardsToUpdateAUID - 1
                    ' DoEvents lets the progress form handle its abort button between cards. The
                    ' abort is only checked before each card, so the card already under way
                    ' finishes.
                    Windows.Forms.Application.DoEvents()
                    If progressForm.AbortRequested Then Exit For
                    Dim row = listOfCardsToUpdateAUID.Item(iFor)
                    Dim card = TryCast(row.DataBoundItem, IDCard)
                    If card IsNot Nothing Then
                        Dim statusString As String = $"Processing card {(iFor + 1).ToString} of {NumberOfCardsToUpdateAUID.ToString}"
                        progressForm.Status_Lbl.Text = statusString
                        progressForm.Refresh()

                        ' Update AUID
                        If card.Designation = "" OrElse card.Designation = "--" Then
                            Dim newAUID As String = ""
                            ' The card takes newAUID only when the lookup returns True. A failed
                            ' lookup leaves the designation as it was.
                            If Base.AAVSO_GetUIDChartId(card.TargetName, Nothing, newAUID, Nothing, Nothing, Nothing, Nothing, Nothing, 5, False) Then
                                card.Designation = newAUID
                                UpdateIDCardOnFile(card, True)
                            End If
                        End If
                    End If
                Next
                Base.WaitCursor(False)
                ' On abort, cards updated before the abort are already written to file, but
                ' UpdateBindings is skipped.
                If progressForm.AbortRequested Then
                    progressForm.Close()
                    MsgBox("Aborted", MsgBoxStyle.OkOnly,
                        $"Phoranso {Base.ConvertPhoransoProductVersionToAutoUpdaterVersion}")
                Else
                    UpdateBindings(Nothing)
                    progressForm.Close()
                    MsgBox("Done", MsgBoxStyle.OkOnly,
                        $"Phoranso {Base.ConvertPhoransoProductVersionToAutoUpdaterVersion}")
                End If
            Else
                If DGV2.CurrentRow IsNot Nothing Then
                    Dim card = TryCast(DGV2.CurrentRow.DataBoundItem, IDCard)
                    If card IsNot Nothing Then
                        ' Unlike the multi-row test, a designation that holds only whitespace also
                        ' counts as empty here.
                        If String.IsNullOrWhiteSpace(card.Designation.Trim) OrElse card.Designation = "--" Then
                            Base.WaitCursor(True)
                            Dim newAUID As String = ""
                            If Base.AAVSO_GetUIDChartId(card.TargetName, Nothing, newAUID, Nothing, Nothing, Nothing, Nothing, Nothing, 5, False) Then
                                card.Designation = newAUID
                                UpdateIDCardOnFile(card, False)
                            End If
                            Base.WaitCursor(False)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Makes sure the wait cursor is switched off when any step above throws.
            Base.WaitCursor(False)
        End Try
    End Sub

    ''' <summary>
    ''' Looks up each selected card that has an empty or "--" designation. If the lookup finds an
    ''' OID but no AUID, it opens the AUID request page for that OID, waits, and looks the card up
    ''' again.
    ''' </summary>
    Private Sub RetrieveAUIDClick()

        Try
            If DGV2.SelectedRows.Count = 0 Then Exit Sub

            Dim result As MsgBoxResult = MsgBox("To request AUIDs, you must be logged in to the AAVSO website. Continue?",
                MsgBoxStyle.YesNo, $"Phoranso {Base.ConvertPhoransoProductVersionToAutoUpdaterVersion}")
            ' The login question is asked before any card is checked, and answering No does
            ' nothing.
            If result = MsgBoxResult.No Then Exit Sub

            Dim listOfCardsTorequestAUID As List(Of DataGridViewRow) = DGV2.SelectedRows.Cast(Of DataGridViewRow).ToList()
            If listOfCardsTorequestAUID.Count > 1 Then
                Base.WaitCursor(True)
                ' Give the user the opportunity to ABORT !!
                Dim progressForm As New AUIDprogressForm
                progressForm.StartPosition = FormStartPosition.CenterScreen
                progressForm.Show()
                Dim NumberOfCardsTorequestAUID As Integer = listOfCardsTorequestAUID.Count
                For iFor = 0 To NumberOfCardsTorequestAUID - 1
                    Windows.Forms.Application.DoEvents()
                    If progressForm.AbortRequested Then Exit For
                    Dim row = listOfCardsTorequestAUID.Item(iFor)
                    Dim card = TryCast(row.DataBoundItem, IDCard)
                    If card IsNot Nothing Then
                        Dim statusString As String = $"Processing card {(iFor + 1).ToString} of {NumberOfCardsTorequestAUID.ToString}"
                        progressForm.Status_Lbl.Text = statusString
                        progressForm.Refresh()
                        ' Get AUID
                        If card.Designation = "" OrElse card.Designation = "--" Then
                            Dim tmpOID As String
                            ' The lookup is given the card's TargetName, TargetStar.ID and tmpOID.
                            ' The code reads TargetStar.ID and tmpOID afterwards to decide between
                            ' copying the AUID and opening the request page.
                            Dim Found As Boolean = Base.AAVSO_GetAUIDandOID(card.TargetName, card.TargetStar.ID, tmpOID)
                            If Not Found Then
                                ' Cards the lookup cannot find are skipped, and no request page is
                                ' opened for them.
                                Continue For
                            End If
                            If card.TargetStar.ID <> "" Then
                                card.Designation = card.TargetStar.ID
                                UpdateIDCardOnFile(card, True)
                            End If
                            ' An empty ID after a successful lookup means the object has no AUID
                            ' yet, so the request page is opened with the returned OID.
                            If card.TargetStar.ID = "" Then
                                ' Request AUID
                                Dim URL As String = "https://vsx.aavso.org/index.php?view=detail.requestauid&oid=" & tmpOID
                                Try
                                    Base.WaitCursor(True)
                                    Process.Start(URL)
                                    Base.Wait(5, False)
                                    ' A second lookup after the wait picks up the AUID if the
                                    ' request has already produced one. If it has not, the card
                                    ' keeps its old designation.
                                    Found = Base.AAVSO_GetAUIDandOID(card.TargetName, card.TargetStar.ID, tmpOID)
                                    If Found Then
                                        card.Designation = card.TargetStar.ID
                                        UpdateIDCardOnFile(card, True)
                                    End If
                                    ' Leaving the "Waiting" cursor ON. It will not prevent the user from interacting with the form.
                                    ' Reason: So that when user closes the new card processing progress form, it can set the cursor as it wants w/o interfering with the below code.
                                    Base.WaitCursor(True)
                                Catch ex As Exception

                                End Try
                            End If
                        End If
                    End If
                Next
                ' Clears the wait cursor that was left on inside the loop, once all cards are done
                ' or the run was aborted.
                Base.WaitCursor(False)
                If progressForm.AbortRequested Then
                    progressForm.Close()
                    MsgBox("Aborted", MsgBoxStyle.OkOnly,
                        $"Phoranso {Base.ConvertPhoransoProductVersionToAutoUpdaterVersion}")
                Else
                    UpdateBindings(Nothing)
                    progressForm.Close()
                    MsgBox("Done", MsgBoxStyle.OkOnly,
                        $"Phoranso {Base.ConvertPhoransoProductVersionToAutoUpdaterVersion}")
                End If
            Else
                If DGV2.CurrentRow IsNot Nothing Then
                    Dim card = TryCast(DGV2.CurrentRow.DataBoundItem, IDCard)
                    If card IsNot Nothing Then
                        Dim tmpOID As String
                        ' Cards that already have a real designation end the single-row path
                        ' before any lookup is made.
                        If card.Designation <> "" AndAlso card.Designation <> "--" Then Exit Sub
                        Base.WaitCursor(True)
                        Dim Found As Boolean = Base.AAVSO_GetAUIDandOID(card.TargetName, card.TargetStar.ID, tmpOID)
                        If Not Found Then
                            Base.WaitCursor(False)
                            Exit Sub
                        End If
                        ' The designation is overwritten even when the returned ID is empty, so
                        ' "--" becomes blank in memory. It is written to file only when an ID
                        ' exists.
                        card.Designation = card.TargetStar.ID
                        If card.TargetStar.ID <> "" Then UpdateIDCardOnFile(card, False)
                        If card.TargetStar.ID = "" Then
                            ' Request AUID
                            Dim URL As String = "https://vsx.aavso.org/index.php?view=detail.requestauid&oid=" & tmpOID
                            Try
                                Base.WaitCursor(True)
                                Process.Start(URL)
                                Base.Wait(5, False)
                                Found = Base.AAVSO_GetAUIDandOID(card.TargetName, card.TargetStar.ID, tmpOID)
                                If Found Then
                                    card.Designation = card.TargetStar.ID
                                    UpdateIDCardOnFile(card, False)
                                End If
                            Catch ex As Exception

                            End Try
                        End If
                        ' Turns the wait cursor off on every path after the lookup, whether or not
                        ' a request page was opened.
                        Base.WaitCursor(False)
                    End If
                End If
            End If
        Catch ex As Exception
            Base.WaitCursor(False)
        End Try
    End Sub

    ''' <summary>
    ''' Each key test is a separate If rather than an ElseIf. Setting e.Handled stops the grid's own
    ''' handling; for Enter, that means the current cell does not move down a row.
    ''' </summary>
    Private Sub DGV2_KeyDown(sender As Object, e As KeyEventArgs) Handles DGV2.KeyDown
        If e.KeyCode = Keys.Delete Then
            e.Handled = True
            ' Passes False so the key triggers a full delete of both files and the list entries,
            ' with the same confirmation as the menu.
            DeleteIDCardsClick(False)
            DGV2.Focus() ' under Mono the grid gets no keys after the confirmation box closes
        End If
        If e.Control AndAlso e.KeyCode = Keys.C Then
            e.Handled = True
            CopyIDCardsClick()
        End If
        If e.Control AndAlso e.KeyCode = Keys.V Then
            e.Handled = True
            PasteIDCardsClick()
        End If
        If e.KeyCode = Keys.Enter Then
            e.Handled = True
            ShowIDCardClick()
        End If
    End Sub

    ''' <summary>
    ''' Only sets the flag and repaints. Filters already stored in columnFilters are not reapplied
    ''' here.
    ''' </summary>
    Private Sub filterColumnsEnableItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Enable column filtering
        ColumnFilteringEnabled = True
        Me.Refresh()
    End Sub

    Private Sub filterColumnsDisableItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Disable column filtering
        ColumnFilteringEnabled = False

        ' Reset the filter GUI (so that it'll be invisible)
        ' I do this by setting the data source to nothing and then setting it right back to the original unfiltered list
        bs.DataSource = Nothing
        ' Rebinding to the full list drops any filtered view. The entries in columnFilters are not
        ' cleared by this handler.
        bs.DataSource = mIDCardsInManager

        Me.Refresh()

    End Sub

    Private Sub ShowFilterMenuForColumn(ByVal columnIndex As Integer)
        Try
            Dim col = DGV2.Columns(columnIndex)
            ' The choices come from the full card list, not from the current view, so values
            ' hidden by other filters can still be picked. Values are trimmed, Nothing is dropped
            ' and blanks become "(Blank)". For example, "a ", "a" and "" give "(Blank)" and "a".
            ' LINQ Distinct is case-sensitive, so Option Compare Text does not merge "A" and "a".
            Dim distinctValues = mIDCardsInManager.Select(Function(x) GetFieldValue(x, col.Name)).Where(Function(val) val IsNot Nothing).Select(Function(val) If(val.Trim = "", "(Blank)", val.Trim)).Distinct().OrderBy(Function(v) v.ToString()).ToList()
            ' When the column has no stored filter, the popup starts with every distinct value as
            ' the current selection.
            Dim currentFilter As List(Of String) = If(columnFilters.ContainsKey(col.Name), columnFilters(col.Name), distinctValues)
            Dim popup As New ColumnFilterPopupForm(distinctValues, currentFilter) With {.ColumnName = col.Name}
            AddHandler popup.FilterApplied, AddressOf HandleFilterApplied
            ' Row index -1 returns the header cell's rectangle. Its bottom-left corner is
            ' converted to screen coordinates so the popup opens just under the header.
            Dim headerCellRect As Rectangle = DGV2.GetCellDisplayRectangle(columnIndex, -1, True)
            popup.StartPosition = FormStartPosition.Manual
            popup.Location = DGV2.PointToScreen(New Point(headerCellRect.Left, headerCellRect.Bottom))
            popup.Show()
        Catch ex As Exception
        End Try
    End Sub
    Private Sub HandleFilterApplied(sender As Object, e As FilterAppliedEventArgs)
        Try
            ' The flag marks a one-time variability type filter. That filter narrows whatever is
            ' currently bound in bs and clears the flag, without touching columnFilters.
            If InFilterVariabilityTypeItem_Click Then
                Dim theBindingSource As IEnumerable(Of IDCard) = TryCast(bs.DataSource, IEnumerable(Of IDCard))
                Dim filteredList As List(Of IDCard) = theBindingSource.Where(Function(item) e.SelectedValues.Contains(item.VariabilityType)).ToList()
                UpdateBindings(filteredList)
                InFilterVariabilityTypeItem_Click = False
            Else
                ' Choosing all values removes the column's entry instead of storing a full list,
                ' so that column drops out of ApplyAllFilters.
                If e.IsSelectAll Then
                    columnFilters.Remove(e.ColumnName)
                Else
                    columnFilters(e.ColumnName) = e.SelectedValues
                End If
                ApplyAllFilters()
                ' Invalidate makes the grid repaint once the filtered data is in place.
                DGV2.Invalidate()
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Matches column names without regard to case because of Option Compare Text. Status is shown
    ''' as "Active" or "Inactive", the same strings the filter popup lists. Any other column name
    ''' falls through and returns Nothing, so those columns get no filter values.
    ''' </summary>
    Private Function GetFieldValue(card As IDCard, fieldName As String) As String
        Select Case fieldName
            Case "Status"
                Return If(card.Active, "Active", "Inactive")
            Case "Type"
                Return card.VariabilityType
            Case "Comment"
                Return card.Comment
        End Select
    End Function

End Class
