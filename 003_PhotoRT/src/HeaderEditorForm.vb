' Lets the user choose a list of FITS files and apply up to five keyword edits to each one, either
' setting a header card's value or deleting the card, and rewrites each header directly on disk.
' Every text box and checkbox is mirrored into PhotoRT.PM.HeaderEditor, so Initialize can restore
' the last entries and Form_Close can persist them. UpdateHeader_Btn_Click walks the files and
' rows and calls ModifyFitsHeaderKeyword once per filled row. ModifyFitsHeaderKeyword reads the
' header up to END, edits the card list with help from ExtractExistingComment and BuildFitsCard,
' and writes the result back either in place or through a temporary copy when the header size
' changes. Option Compare Text makes the `=` and `<>` string tests here case-insensitive,
' including the checks for the END label.
Option Compare Text
Imports PhotoRT.Base
Imports System.IO
Imports System.Text

Public Class HeaderEditorForm
  Private Logger As New Logger
  Private FormToolTip As New ToolTip

  ''' <summary>
  ''' FITS header layout: each card is 80 ASCII characters, and the header is stored in 2880-byte
  ''' blocks, so each block holds 36 cards (36 * 80 = 2880).
  ''' </summary>
  Private Const CardSize As Integer = 80
  Private Const BlockSize As Integer = 2880
  Private Const CardsPerBlock As Integer = 36
  ''' <summary>
  ''' The numeric values are only compared inside this form; UpdateHeader_Btn_Click picks one per
  ''' row from that row's Update checkbox.
  ''' </summary>
  Public Enum FitsHeaderOperation
    UpdateKeyword = 0
    DeleteKeyword = 1
  End Enum
  ''' <summary>
  ''' The form is moved to the far bottom-right corner of the primary screen while loading;
  ''' Initialize later centres it on the main window.
  ''' </summary>
  Private Sub Form_Loading(sender As Object, e As EventArgs) Handles Me.Load
    Try
      StartPosition = FormStartPosition.Manual
      Dim FormTargetPosition As Point = New Point(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)
      Location = FormTargetPosition
      MdiParent = PhotoRT
      PhotoRT.UpdateMainMenuItemsVisibility()
      HandleClickRecursive(Me)
    Catch ex As Exception
    End Try
  End Sub
  ''' <summary>
  ''' Hooks Control_Click to the container and to every nested control, so a click anywhere on the
  ''' form brings it to the front inside the MDI parent.
  ''' </summary>
  Protected Sub HandleClickRecursive(ByVal Container As Control)
    AddHandler Container.Click, AddressOf Control_Click
    For Each child As Control In Container.Controls
      AddHandler child.Click, AddressOf Control_Click
      HandleClickRecursive(child)
    Next
  End Sub
  Private Sub Control_Click(sender As Object, e As EventArgs)
    Me.BringToFront()
  End Sub
  ''' <summary>
  ''' Clears the visibility flag the main window tracks and saves the in-memory settings, including
  ''' the HeaderEditor values mirrored by the handlers below, before the form goes away.
  ''' </summary>
  Private Sub Form_Close(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
    Try
      WaitCursor(False)
      PhotoRT.HeaderEditorFormVisible = False
      PhotoRT.PM.WriteMemoryToFile(False)
      CollectMemory()
    Catch ex As Exception
    End Try
  End Sub

  Private Sub Form_Activate(sender As Object, e As EventArgs) Handles MyBase.Activated
    PhotoRT.ExtendedBringToFront(Me)
  End Sub
  ''' <summary>
  ''' Shows the form as an MDI child and fills the controls from the saved HeaderEditor settings.
  ''' Setting Checked here raises the CheckedChanged handlers, which write the same values straight
  ''' back, so nothing changes. Returns False and logs the error if any step throws.
  ''' </summary>
  Public Function Initialize() As Boolean
    Try
      MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
      Show()
      PhotoRT.HeaderEditorFormVisible = True
      ParentChildWindowPlacement(PhotoRT, Me, eWindowPlacementMethod.cCenteredPlacement)
      Keyword1_TB.Text = PhotoRT.PM.HeaderEditor.Keyword1
      Keyword2_TB.Text = PhotoRT.PM.HeaderEditor.Keyword2
      Keyword3_TB.Text = PhotoRT.PM.HeaderEditor.Keyword3
      Keyword4_TB.Text = PhotoRT.PM.HeaderEditor.Keyword4
      Keyword5_TB.Text = PhotoRT.PM.HeaderEditor.Keyword5
      KeywordValue1_TB.Text = PhotoRT.PM.HeaderEditor.KeywordValue1
      KeywordValue2_TB.Text = PhotoRT.PM.HeaderEditor.KeywordValue2
      KeywordValue3_TB.Text = PhotoRT.PM.HeaderEditor.KeywordValue3
      KeywordValue4_TB.Text = PhotoRT.PM.HeaderEditor.KeywordValue4
      KeywordValue5_TB.Text = PhotoRT.PM.HeaderEditor.KeywordValue5
      KeywordComment1_TB.Text = PhotoRT.PM.HeaderEditor.KeywordComment1
      KeywordComment2_TB.Text = PhotoRT.PM.HeaderEditor.KeywordComment2
      KeywordComment3_TB.Text = PhotoRT.PM.HeaderEditor.KeywordComment3
      KeywordComment4_TB.Text = PhotoRT.PM.HeaderEditor.KeywordComment4
      KeywordComment5_TB.Text = PhotoRT.PM.HeaderEditor.KeywordComment5
      KeywordIsText1_CB.Checked = PhotoRT.PM.HeaderEditor.KeywordIsText1
      KeywordIsText2_CB.Checked = PhotoRT.PM.HeaderEditor.KeywordIsText2
      KeywordIsText3_CB.Checked = PhotoRT.PM.HeaderEditor.KeywordIsText3
      KeywordIsText4_CB.Checked = PhotoRT.PM.HeaderEditor.KeywordIsText4
      KeywordIsText5_CB.Checked = PhotoRT.PM.HeaderEditor.KeywordIsText5
      Update1_CB.Checked = PhotoRT.PM.HeaderEditor.Update1
      Update2_CB.Checked = PhotoRT.PM.HeaderEditor.Update2
      Update3_CB.Checked = PhotoRT.PM.HeaderEditor.Update3
      Update4_CB.Checked = PhotoRT.PM.HeaderEditor.Update4
      Update5_CB.Checked = PhotoRT.PM.HeaderEditor.Update5
      Delete1_CB.Checked = PhotoRT.PM.HeaderEditor.Delete1
      Delete2_CB.Checked = PhotoRT.PM.HeaderEditor.Delete2
      Delete3_CB.Checked = PhotoRT.PM.HeaderEditor.Delete3
      Delete4_CB.Checked = PhotoRT.PM.HeaderEditor.Delete4
      Delete5_CB.Checked = PhotoRT.PM.HeaderEditor.Delete5
      SetupTooltips()
      Return True
    Catch ex As Exception
      Logger.Log(Logger.LogType.ErrorM, "CalibrateFilesForm - Initialize failed: " & ex.Message, Nothing)
      Return False
    End Try
  End Function
  ''' <summary>
  ''' Delays are in milliseconds: a tip appears after 0.4 s, stays for 10 s, and shows even when the
  ''' form is not the active window.
  ''' </summary>
  Private Sub SetupTooltips()
    FormToolTip.AutoPopDelay = 10000
    FormToolTip.InitialDelay = 400
    FormToolTip.ReshowDelay = 200
    FormToolTip.ShowAlways = True
    Dim ttIsText As String = "Check this if the value should be stored as text (e.g. FILTER). Leave unchecked for numbers."
    Dim ttComment As String = "Optional. Leave blank to keep the existing comment for this keyword unchanged. Type a comment here only if you want to replace it."
    FormToolTip.SetToolTip(KeywordIsText_Lbl, ttIsText)
    FormToolTip.SetToolTip(KeywordComment_Lbl, ttComment)
    FormToolTip.SetToolTip(KeywordIsText1_CB, ttIsText)
    FormToolTip.SetToolTip(KeywordIsText2_CB, ttIsText)
    FormToolTip.SetToolTip(KeywordIsText3_CB, ttIsText)
    FormToolTip.SetToolTip(KeywordIsText4_CB, ttIsText)
    FormToolTip.SetToolTip(KeywordIsText5_CB, ttIsText)
    FormToolTip.SetToolTip(KeywordComment1_TB, ttComment)
    FormToolTip.SetToolTip(KeywordComment2_TB, ttComment)
    FormToolTip.SetToolTip(KeywordComment3_TB, ttComment)
    FormToolTip.SetToolTip(KeywordComment4_TB, ttComment)
    FormToolTip.SetToolTip(KeywordComment5_TB, ttComment)
  End Sub
  ''' <summary>
  ''' Applies the five keyword rows to every listed file. A row is skipped when its keyword box is
  ''' blank or only spaces; otherwise its Update checkbox decides between update and delete.
  ''' Afterwards, open windows for the edited files are reloaded.
  ''' </summary>
  Private Sub UpdateHeader_Btn_Click(sender As Object, e As EventArgs) Handles UpdateHeader_Btn.Click
    Try
      If SelectedFiles_LB.Items.Count = 0 Then
        MsgBox("You first have to Add files", MsgBoxStyle.Exclamation, "Error")
        Return
      End If
      ' Copies the list items into an array first, so the loops below work on a fixed snapshot of
      ' the paths.
      Dim SelectedFiles(SelectedFiles_LB.Items.Count - 1) As String
      For n As Integer = 0 To SelectedFiles_LB.Items.Count - 1
        SelectedFiles(n) = SelectedFiles_LB.Items(n)
      Next
      WaitCursor(True)
      Dim Op As FitsHeaderOperation
      Dim OperationSuccess As Boolean = False
      ' OverallSuccess is never reset between files: once any operation fails it stays False for
      ' the rest of the run, and the final message reports failure.
      Dim OverallSuccess As Boolean = True
      Dim ErrorResponse As Boolean = False
      For Each SelectedFile As String In SelectedFiles
        If Keyword1_TB.Text.Trim() <> "" Then
          Op = If(Update1_CB.Checked, FitsHeaderOperation.UpdateKeyword, FitsHeaderOperation.DeleteKeyword)
          OperationSuccess = ModifyFitsHeaderKeyword(SelectedFile, Keyword1_TB.Text, Op, KeywordValue1_TB.Text, KeywordIsText1_CB.Checked, KeywordComment1_TB.Text)
          ' Keeps OverallSuccess False once it has gone False; otherwise it takes this operation's
          ' result.
          OverallSuccess = If(OverallSuccess = False, False, OperationSuccess)
        End If
        If Keyword2_TB.Text.Trim() <> "" Then
          Op = If(Update2_CB.Checked, FitsHeaderOperation.UpdateKeyword, FitsHeaderOperation.DeleteKeyword)
          OperationSuccess = ModifyFitsHeaderKeyword(SelectedFile, Keyword2_TB.Text, Op, KeywordValue2_TB.Text, KeywordIsText2_CB.Checked, KeywordComment2_TB.Text)
          OverallSuccess = If(OverallSuccess = False, False, OperationSuccess)
        End If
        If Keyword3_TB.Text.Trim() <> "" Then
          Op = If(Update3_CB.Checked, FitsHeaderOperation.UpdateKeyword, FitsHeaderOperation.DeleteKeyword)
          OperationSuccess = ModifyFitsHeaderKeyword(SelectedFile, Keyword3_TB.Text, Op, KeywordValue3_TB.Text, KeywordIsText3_CB.Checked, KeywordComment3_TB.Text)
          OverallSuccess = If(OverallSuccess = False, False, OperationSuccess)
        End If
        If Keyword4_TB.Text.Trim() <> "" Then
          Op = If(Update4_CB.Checked, FitsHeaderOperation.UpdateKeyword, FitsHeaderOperation.DeleteKeyword)
          OperationSuccess = ModifyFitsHeaderKeyword(SelectedFile, Keyword4_TB.Text, Op, KeywordValue4_TB.Text, KeywordIsText4_CB.Checked, KeywordComment4_TB.Text)
          OverallSuccess = If(OverallSuccess = False, False, OperationSuccess)
        End If
        If Keyword5_TB.Text.Trim() <> "" Then
          Op = If(Update5_CB.Checked, FitsHeaderOperation.UpdateKeyword, FitsHeaderOperation.DeleteKeyword)
          OperationSuccess = ModifyFitsHeaderKeyword(SelectedFile, Keyword5_TB.Text, Op, KeywordValue5_TB.Text, KeywordIsText5_CB.Checked, KeywordComment5_TB.Text)
          OverallSuccess = If(OverallSuccess = False, False, OperationSuccess)
        End If
        'if operation failed ask to continue with other files
        If (Not OverallSuccess AndAlso SelectedFiles.Count > 1 AndAlso Not ErrorResponse) Then
          ' Asks about continuing only when more than one file is listed, and only once per run,
          ' because ErrorResponse becomes True after the first Yes. Without that flag the sticky
          ' OverallSuccess would raise the prompt again after every remaining file.
          WaitCursor(False)
          Dim ErrorAnswer As MsgBoxResult = MsgBox("One or more operations failed for file " & SelectedFile & vbCrLf & vbCrLf & "Do you want to proceed with the other files?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "FITS Header Edit")
          If ErrorAnswer = MsgBoxResult.No Then
            Exit For
          Else
            ErrorResponse = True
          End If
          WaitCursor(True)
        End If
      Next
      ' Runs even if the user chose No above, so every listed file is reloaded, edited or not,
      ' wherever an IDCardForm currently shows it; an open header view is cleared and rebuilt from
      ' the reloaded data.
      For Each SelectedFile As String In SelectedFiles
        For Each Child As IDCardForm In PhotoRT.ListOfIDCardForms
          If Child.FitsFile.FileName = SelectedFile Then
            Child.FitsFile.LoadFile(SelectedFile, False, "", True, False)
            If Child.FitsHeaderFormVisible = True Then
              Child.mFitsHeaderForm.Clear()
              Child.mFitsHeaderForm.Initialize(Child)
            End If
          End If
        Next
      Next
      WaitCursor(False)
      ' The summary wording depends only on the file count and the sticky OverallSuccess flag, not
      ' on how many files actually failed.
      If OverallSuccess Then
        If SelectedFiles.Count > 1 Then
          MsgBox("FITS Header modifications applied to all files", MsgBoxStyle.OkOnly, "Completed")
        Else
          MsgBox("FITS Header modifications applied", MsgBoxStyle.OkOnly, "Completed")
        End If
      Else
        If SelectedFiles.Count > 1 Then
          MsgBox("FITS Header modifications failed for one or more files", MsgBoxStyle.OkOnly, "Completed")
        Else
          MsgBox("FITS Header modifications failed", MsgBoxStyle.OkOnly, "Completed")
        End If
      End If
    Catch ex As Exception
      WaitCursor(False)
      Logger.Log(Logger.LogType.ErrorM, "HeaderEditorForm - UpdateHeader_Btn_Click failed: " & ex.Message, Nothing)
      MsgBox("Error applying FITS header modifications: " & ex.Message, MsgBoxStyle.Critical, "FITS Header Edit")
    End Try
  End Sub
  ''' <summary>
  ''' Edits one keyword in one file and returns True on success. It also returns True when the
  ''' keyword is missing and the user declines to add it. Every failure shows its own message box,
  ''' so batch callers may show several prompts per file.
  ''' </summary>
  Public Function ModifyFitsHeaderKeyword(FilePath As String, Keyword As String, Operation As FitsHeaderOperation, Optional NewValue As String = Nothing, Optional ValueIsString As Boolean = False, Optional Comment As String = "") As Boolean
    ' The keyword is normalised (trimmed and upper-cased) before the length check, so " filter "
    ' becomes "FILTER" (6 chars) and passes, while "EXPOSURE1" (9 chars) is rejected.
    Keyword = Keyword.Trim().ToUpperInvariant()
    If Keyword.Length > 8 Then
      MsgBox("Keyword '" & Keyword & "' exceeds 8 characters (not supported for standard FITS keywords).", MsgBoxStyle.Exclamation, "FITS Header Edit")
      Return False
    End If
    ' Deleting needs no value, but updating with an empty value is refused before the file is
    ' opened.
    If Operation = FitsHeaderOperation.UpdateKeyword AndAlso String.IsNullOrEmpty(NewValue) Then
      MsgBox("No update value was specified for keyword '" & Keyword & "'.", MsgBoxStyle.Exclamation, "FITS Header Edit")
      Return False
    End If
    'read header and locate END card
    Try
      ' Opened read/write while other processes may still read. The header is edited through this
      ' stream, or copied from it when the size changes.
      Using fs As New FileStream(FilePath, FileMode.Open, FileAccess.ReadWrite, FileShare.Read)
        Dim headerBytes As New List(Of Byte)
        Dim block(BlockSize - 1) As Byte
        Dim endFound As Boolean = False
        ' Reads whole 2880-byte blocks until one holds a card labelled END, so headerBytes ends on
        ' a block boundary and its length equals the offset where the data starts.
        Do While Not endFound
          Dim bytesRead As Integer = fs.Read(block, 0, BlockSize)
          ' A short read is treated as a truncated file, for example a 2000-byte file or a header
          ' whose last block lacks END.
          If bytesRead < BlockSize Then
            MsgBox("Unexpected end of file while reading FITS header (file may be corrupt): " & FilePath, MsgBoxStyle.Critical, "FITS Header Edit")
            Return False
          End If
          headerBytes.AddRange(block)
          For i As Integer = 0 To CardsPerBlock - 1
            Dim cardStart As Integer = i * CardSize
            ' Only the first 8 characters of each card form the label, and trailing spaces are
            ' dropped, so "END     " matches.
            Dim keywordField As String = System.Text.Encoding.ASCII.GetString(block, cardStart, 8).TrimEnd()
            If keywordField = "END" Then
              endFound = True
              Exit For
            End If
          Next
        Loop
        ' headerSize is a multiple of 2880, for example 5760 for a two-block header. This offset
        ' is where the data section begins.
        Dim headerSize As Integer = headerBytes.Count
        Dim dataStartPos As Long = headerSize
        Dim currentHeaderBytes() As Byte = headerBytes.ToArray()
        Dim numCards As Integer = headerSize \ CardSize
        Dim cards As New List(Of String)
        Dim cardEndIndex As Integer = -1
        ' Second pass over the buffered header: keeps every card before END and drops END and the
        ' blank padding after it, which are rebuilt later.
        For i As Integer = 0 To numCards - 1
          Dim cardData As String = System.Text.Encoding.ASCII.GetString(currentHeaderBytes, i * CardSize, CardSize)
          Dim labelPart As String = cardData.Substring(0, 8).TrimEnd()
          If labelPart = "END" Then
            cardEndIndex = i
            Exit For
          Else
            cards.Add(cardData)
          End If
        Next
        ' Reached only if the two passes disagree about END, since the read loop above already
        ' stopped at a block containing it.
        If cardEndIndex = -1 Then
          MsgBox("Could not locate END keyword in FITS header (file may be corrupt): " & FilePath, MsgBoxStyle.Critical, "FITS Header Edit")
          Return False
        End If
        'search for the keyword to update or delete
        Dim KeywordIndex As Integer = -1
        ' Only the first card whose label matches is edited; later cards with the same label, such
        ' as repeated COMMENT or HISTORY cards, stay as they are.
        For i As Integer = 0 To cards.Count - 1
          If cards(i).Substring(0, 8).TrimEnd.Equals(Keyword, StringComparison.OrdinalIgnoreCase) Then
            KeywordIndex = i
            Exit For
          End If
        Next
        ' Delete removes the card outright; update replaces it where it sits, or appends it after
        ' the existing cards so it lands just before END.
        Select Case Operation
          Case FitsHeaderOperation.DeleteKeyword
            ' A missing keyword counts as a failed delete and returns False, unlike the declined
            ' add below.
            If KeywordIndex = -1 Then
              MsgBox("Keyword '" & Keyword & "' was not found in the FITS header. Nothing to delete.", MsgBoxStyle.Information, "FITS Header Edit")
              Return False
            End If
            cards.RemoveAt(KeywordIndex)
          Case FitsHeaderOperation.UpdateKeyword
            'preserve existing comment if no new comment was provided
            Dim EffectiveComment As String = Comment
            ' An empty comment box keeps the comment already on the card; on a brand-new card the
            ' comment stays empty.
            If String.IsNullOrEmpty(Comment) AndAlso KeywordIndex <> -1 Then
              EffectiveComment = ExtractExistingComment(cards(KeywordIndex))
            End If
            If KeywordIndex = -1 Then
              Dim AddNew As MsgBoxResult = MsgBox("Keyword '" & Keyword & "' does not currently exist in file " & FilePath & vbCrLf & vbCrLf & _
                                                  "Do you want to add it as a new keyword?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "FITS Header Edit")
              ' Declining leaves the file untouched and reports success, so the batch continues
              ' without an error prompt.
              If AddNew = MsgBoxResult.No Then Return True
              Dim newCard As String = BuildFitsCard(Keyword, NewValue, ValueIsString, EffectiveComment)
              cards.Add(newCard)
            Else
              Dim updatedCard As String = BuildFitsCard(Keyword, NewValue, ValueIsString, EffectiveComment)
              cards(KeywordIndex) = updatedCard
            End If
        End Select
        'reconstruct header
        Dim blankCard As String = New String(" "c, CardSize)
        ' END is written as a full 80-character card, followed by blank cards until the count
        ' reaches a multiple of 36.
        Dim endCard As String = ("END").PadRight(CardSize)
        Dim updatedCards As New List(Of String)(cards)
        updatedCards.Add(endCard)
        ' Example: 35 kept cards plus END make 36, with no padding and one block. Adding a card
        ' makes 37, which is padded to 72 cards, so the header grows to 5760 bytes.
        Do While updatedCards.Count Mod CardsPerBlock <> 0
          updatedCards.Add(blankCard)
        Loop
        ' Replacing a card in place always keeps the size; adding or deleting changes it only when
        ' the card count crosses a 36-card boundary.
        Dim newHeaderSize As Integer = updatedCards.Count * CardSize
        ' When the size is unchanged, the cards are overwritten from offset 0 and the data section
        ' after the header is never touched.
        If newHeaderSize = headerSize Then
          fs.Position = 0
          For Each card As String In updatedCards
            Dim bytes As Byte() = System.Text.Encoding.ASCII.GetBytes(card)
            fs.Write(bytes, 0, CardSize)
          Next
          fs.Flush()
        Else
          'insertion or deletion requires shifting all subsequent data, write to a temp file then replace
          fs.Position = dataStartPos
          ' The new header and the old data go into a sibling file, which then replaces the
          ' original via delete and move.
          Dim tempFile As String = FilePath & ".tmp_fitsedit"
          Using ts As New FileStream(tempFile, FileMode.Create, FileAccess.Write)
            For Each card As String In updatedCards
              Dim bytes As Byte() = System.Text.Encoding.ASCII.GetBytes(card)
              ts.Write(bytes, 0, CardSize)
            Next
            ' The stream is positioned at dataStartPos, so CopyTo copies everything after the old
            ' header unchanged.
            fs.CopyTo(ts)
          End Using
          ' The source stream must be closed before File.Delete can remove the original file it
          ' still holds open.
          fs.Close()
          File.Delete(FilePath)
          File.Move(tempFile, FilePath)
        End If
      End Using
      ' The case that returns early because the user declined to add the keyword never reaches
      ' this line; it returns True on its own.
      Return True
    Catch ex As Exception
      MsgBox("Error modifying FITS header: " & ex.Message, MsgBoxStyle.Critical, "FITS Header Edit")
      Return False
    End Try
  End Function
  ''' <summary>
  ''' Returns the comment text after the first '/' that lies outside a quoted string, trimmed, or ""
  ''' when the card has no comment.
  ''' </summary>
  Private Function ExtractExistingComment(card As String) As String
    'traverse the card text to locate the comment marker '/'
    Dim commentSeparatorIndex As Integer = -1
    Dim inString As Boolean = False
    ' The scan starts at index 10, after the 8-character label and "= ". Each quote toggles
    ' inString, and a doubled quote toggles twice, so it changes nothing. For "OBJECT  = 'M31 /
    ' core' / target" the slash inside the quotes is skipped and the result is "target".
    For i As Integer = 10 To card.Length - 1
      If card(i) = "'"c Then inString = Not inString
      If card(i) = "/"c AndAlso Not inString Then
        commentSeparatorIndex = i
        Exit For
      End If
    Next
    If commentSeparatorIndex = -1 Then Return ""
    Return card.Substring(commentSeparatorIndex + 1).Trim()
  End Function
  ''' <summary>
  ''' Builds an 80-character card: label, "= ", a 20-character value field, and an optional " /
  ''' comment". Any excess is cut at 80 characters, which shortens a long comment or a long value.
  ''' </summary>
  Private Function BuildFitsCard(Keyword As String, Value As String, ValueIsString As Boolean, Comment As String) As String
    'keyword field (8 chars, left-justified, padded with spaces)
    Dim keywordField As String = Keyword.PadRight(8).Substring(0, 8)
    ' The label is cut or padded to exactly 8 characters, so the "= " always sits in columns 9 and
    ' 10.
    Dim sb As New StringBuilder()
    sb.Append(keywordField).Append("= ")
    Dim valueField As String
    If ValueIsString Then
      'FITS strings must be enclosed in single quotes, internal quotes are doubled
      Dim sanitized As String = Value.Replace("'", "''")
      'FITS string values should occupy at least 8 characters between the quotes
      If sanitized.Length < 8 Then sanitized = sanitized.PadRight(8)
      ' Example: "Red" becomes "'Red     '" (padded to 8 inside the quotes) and is then
      ' left-justified in a 20-character field.
      valueField = ("'" & sanitized & "'").PadRight(20)
    Else
      ' Numeric values are not checked or converted; the text is right-justified, so "1.5" ends at
      ' column 30 of the card.
      valueField = Value.PadLeft(20)
    End If
    sb.Append(valueField)
    ' With no comment, the card is just the label, "= ", and the value, padded with spaces to 80
    ' characters.
    If Not String.IsNullOrEmpty(Comment) Then
      sb.Append(" / ").Append(Comment)
    End If
    Dim card As String = sb.ToString()
    If card.Length > CardSize Then
      card = card.Substring(0, CardSize)
    Else
      card = card.PadRight(CardSize)
    End If
    Return card
  End Function
  Private Sub AddFiles_Btn_Click(sender As Object, e As EventArgs) Handles AddFiles_Btn.Click
    Try
      ' MyFileSelector returns Nothing when nothing is chosen; each returned path is appended to
      ' the list.
      Dim File() As String = MyFileSelector(True, "", "", False, "")
      If IsNothing(File) Then Return
      For Each Item As String In File
        SelectedFiles_LB.Items.Add(Item)
      Next
    Catch ex As Exception
    End Try
  End Sub
  Private Sub RemoveImage_Btn_Click(sender As Object, e As EventArgs) Handles RemoveImage_Btn.Click
    Try
      If SelectedFiles_LB.SelectedItems.Count > 0 Then
        ' Walks the selection backwards, because removing an item also removes it from
        ' SelectedItems and would shift the entries not yet visited.
        For i As Integer = SelectedFiles_LB.SelectedItems.Count - 1 To 0 Step -1
          SelectedFiles_LB.Items.Remove(SelectedFiles_LB.SelectedItems.Item(i))
        Next
      End If
      SelectedFiles_LB.Refresh()
    Catch ex As Exception
      Logger.Log(Logger.LogType.ErrorM, "ImageMathForm - RemoveImage_Btn_Click failed: " & ex.Message, Nothing)
    End Try
  End Sub
  ''' <summary>
  ''' Only the file list is cleared; the keyword rows and saved settings are kept.
  ''' </summary>
  Private Sub ClearList_Btn_Click(sender As Object, e As EventArgs) Handles ClearList_Btn.Click
    SelectedFiles_LB.Items.Clear()
    SelectedFiles_LB.Refresh()
  End Sub

  ''' <summary>
  ''' The CheckedChanged handlers below copy each checkbox into the matching HeaderEditor field as
  ''' soon as it changes.
  ''' </summary>
  Private Sub Update1_CB_CheckedChanged(sender As Object, e As EventArgs) Handles Update1_CB.CheckedChanged
    PhotoRT.PM.HeaderEditor.Update1 = Update1_CB.Checked
  End Sub
  Private Sub Update2_CB_CheckedChanged(sender As Object, e As EventArgs) Handles Update2_CB.CheckedChanged
    PhotoRT.PM.HeaderEditor.Update2 = Update2_CB.Checked
  End Sub
  Private Sub Update3_CB_CheckedChanged(sender As Object, e As EventArgs) Handles Update3_CB.CheckedChanged
    PhotoRT.PM.HeaderEditor.Update3 = Update3_CB.Checked
  End Sub
  Private Sub Update4_CB_CheckedChanged(sender As Object, e As EventArgs) Handles Update4_CB.CheckedChanged
    PhotoRT.PM.HeaderEditor.Update4 = Update4_CB.Checked
  End Sub
  Private Sub Update5_CB_CheckedChanged(sender As Object, e As EventArgs) Handles Update5_CB.CheckedChanged
    PhotoRT.PM.HeaderEditor.Update5 = Update5_CB.Checked
  End Sub

  ''' <summary>
  ''' The Delete checkboxes are saved and restored, but UpdateHeader_Btn_Click chooses the operation
  ''' from the Update checkboxes.
  ''' </summary>
  Private Sub Delete1_CB_CheckedChanged(sender As Object, e As EventArgs) Handles Delete1_CB.CheckedChanged
    PhotoRT.PM.HeaderEditor.Delete1 = Delete1_CB.Checked
  End Sub
  Private Sub Delete2_CB_CheckedChanged(sender As Object, e As EventArgs) Handles Delete2_CB.CheckedChanged
    PhotoRT.PM.HeaderEditor.Delete2 = Delete2_CB.Checked
  End Sub
  Private Sub Delete3_CB_CheckedChanged(sender As Object, e As EventArgs) Handles Delete3_CB.CheckedChanged
    PhotoRT.PM.HeaderEditor.Delete3 = Delete3_CB.Checked
  End Sub
  Private Sub Delete4_CB_CheckedChanged(sender As Object, e As EventArgs) Handles Delete4_CB.CheckedChanged
    PhotoRT.PM.HeaderEditor.Delete4 = Delete4_CB.Checked
  End Sub
  Private Sub Delete5_CB_CheckedChanged(sender As Object, e As EventArgs) Handles Delete5_CB.CheckedChanged
    PhotoRT.PM.HeaderEditor.Delete5 = Delete5_CB.Checked
  End Sub

  ''' <summary>
  ''' The text is upper-cased when focus leaves the box and then saved. ModifyFitsHeaderKeyword
  ''' upper-cases the keyword again, so text typed and applied without leaving the box is still
  ''' normalised.
  ''' </summary>
  Private Sub Keyword1_TB_Leave(sender As Object, e As EventArgs) Handles Keyword1_TB.Leave
    Keyword1_TB.Text = Keyword1_TB.Text.ToUpper
    PhotoRT.PM.HeaderEditor.Keyword1 = Keyword1_TB.Text
  End Sub
  Private Sub Keyword2_TB_Leave(sender As Object, e As EventArgs) Handles Keyword2_TB.Leave
    Keyword2_TB.Text = Keyword2_TB.Text.ToUpper
    PhotoRT.PM.HeaderEditor.Keyword2 = Keyword2_TB.Text
  End Sub
  Private Sub Keyword3_TB_Leave(sender As Object, e As EventArgs) Handles Keyword3_TB.Leave
    Keyword3_TB.Text = Keyword3_TB.Text.ToUpper
    PhotoRT.PM.HeaderEditor.Keyword3 = Keyword3_TB.Text
  End Sub
  Private Sub Keyword4_TB_Leave(sender As Object, e As EventArgs) Handles Keyword4_TB.Leave
    Keyword4_TB.Text = Keyword4_TB.Text.ToUpper
    PhotoRT.PM.HeaderEditor.Keyword4 = Keyword4_TB.Text
  End Sub
  Private Sub Keyword5_TB_Leave(sender As Object, e As EventArgs) Handles Keyword5_TB.Leave
    Keyword5_TB.Text = Keyword5_TB.Text.ToUpper
    PhotoRT.PM.HeaderEditor.Keyword5 = Keyword5_TB.Text
  End Sub

  ''' <summary>
  ''' Values are stored exactly as typed; quoting and padding happen only in BuildFitsCard.
  ''' </summary>
  Private Sub KeywordValue1_TB_Leave(sender As Object, e As EventArgs) Handles KeywordValue1_TB.Leave
    PhotoRT.PM.HeaderEditor.KeywordValue1 = KeywordValue1_TB.Text
  End Sub
  Private Sub KeywordValue2_TB_Leave(sender As Object, e As EventArgs) Handles KeywordValue2_TB.Leave
    PhotoRT.PM.HeaderEditor.KeywordValue2 = KeywordValue2_TB.Text
  End Sub
  Private Sub KeywordValue3_TB_Leave(sender As Object, e As EventArgs) Handles KeywordValue3_TB.Leave
    PhotoRT.PM.HeaderEditor.KeywordValue3 = KeywordValue3_TB.Text
  End Sub
  Private Sub KeywordValue4_TB_Leave(sender As Object, e As EventArgs) Handles KeywordValue4_TB.Leave
    PhotoRT.PM.HeaderEditor.KeywordValue4 = KeywordValue4_TB.Text
  End Sub
  Private Sub KeywordValue5_TB_Leave(sender As Object, e As EventArgs) Handles KeywordValue5_TB.Leave
    PhotoRT.PM.HeaderEditor.KeywordValue5 = KeywordValue5_TB.Text
  End Sub
  ''' <summary>
  ''' A blank comment is saved too, and it later means the card's existing comment is kept.
  ''' </summary>
  Private Sub KeywordComment1_TB_Leave(sender As Object, e As EventArgs) Handles KeywordComment1_TB.Leave
    PhotoRT.PM.HeaderEditor.KeywordComment1 = KeywordComment1_TB.Text
  End Sub
  Private Sub KeywordComment2_TB_Leave(sender As Object, e As EventArgs) Handles KeywordComment2_TB.Leave
    PhotoRT.PM.HeaderEditor.KeywordComment2 = KeywordComment2_TB.Text
  End Sub
  Private Sub KeywordComment3_TB_Leave(sender As Object, e As EventArgs) Handles KeywordComment3_TB.Leave
    PhotoRT.PM.HeaderEditor.KeywordComment3 = KeywordComment3_TB.Text
  End Sub
  Private Sub KeywordComment4_TB_Leave(sender As Object, e As EventArgs) Handles KeywordComment4_TB.Leave
    PhotoRT.PM.HeaderEditor.KeywordComment4 = KeywordComment4_TB.Text
  End Sub
  Private Sub KeywordComment5_TB_Leave(sender As Object, e As EventArgs) Handles KeywordComment5_TB.Leave
    PhotoRT.PM.HeaderEditor.KeywordComment5 = KeywordComment5_TB.Text
  End Sub

  ''' <summary>
  ''' The checked state chooses between quoted text values and right-justified numeric values in
  ''' BuildFitsCard.
  ''' </summary>
  Private Sub KeywordIsText1_CB_CheckedChanged(sender As Object, e As EventArgs) Handles KeywordIsText1_CB.CheckedChanged
    PhotoRT.PM.HeaderEditor.KeywordIsText1 = KeywordIsText1_CB.Checked
  End Sub
  Private Sub KeywordIsText2_CB_CheckedChanged(sender As Object, e As EventArgs) Handles KeywordIsText2_CB.CheckedChanged
    PhotoRT.PM.HeaderEditor.KeywordIsText2 = KeywordIsText2_CB.Checked
  End Sub
  Private Sub KeywordIsText3_CB_CheckedChanged(sender As Object, e As EventArgs) Handles KeywordIsText3_CB.CheckedChanged
    PhotoRT.PM.HeaderEditor.KeywordIsText3 = KeywordIsText3_CB.Checked
  End Sub
  Private Sub KeywordIsText4_CB_CheckedChanged(sender As Object, e As EventArgs) Handles KeywordIsText4_CB.CheckedChanged
    PhotoRT.PM.HeaderEditor.KeywordIsText4 = KeywordIsText4_CB.Checked
  End Sub
  Private Sub KeywordIsText5_CB_CheckedChanged(sender As Object, e As EventArgs) Handles KeywordIsText5_CB.CheckedChanged
    PhotoRT.PM.HeaderEditor.KeywordIsText5 = KeywordIsText5_CB.Checked
  End Sub

End Class
