Option Compare Text

Imports System.Text.RegularExpressions

Partial Public Class NewIDCardManagerForm
    Inherits Form

    ' -- AUTO-SIZE DGV2 to fit all visible columns --
    Public Sub ResizeDGV2ToFitColumns()
        ' Example: visible columns of 100, 80 and 60 plus a 17-pixel scrollbar give a width of
        ' 257. The scrollbar width is always added, whether or not a scrollbar is shown.
        Dim totalWidth As Integer = 0

        ' Sum up widths of all visible columns
        For Each column As DataGridViewColumn In DGV2.Columns
            If column.Visible Then
                totalWidth += column.Width
            End If
        Next

        ' Add width of vertical scrollbar if present (optional)
        totalWidth += SystemInformation.VerticalScrollBarWidth

        ' Set the width of the DataGridView
        DGV2.Width = totalWidth
    End Sub

    Private Sub DGV2_CellFormatting(ByVal sender As Object, ByVal e As DataGridViewCellFormattingEventArgs) Handles DGV2.CellFormatting
        ' Cells are produced here from the bound IDCard by column position (0 to 15), so the
        ' column order in the grid must match these Case numbers.
        Dim card As IDCard
        Try
            ' If the row index does not map to an item in bs, formatting is skipped and the grid
            ' shows its own value.
            card = CType(bs(e.RowIndex), IDCard)
        Catch ex As Exception
            Exit Sub
        End Try
        Try
            Select Case e.ColumnIndex
                Case 0
                    e.Value = card.TargetName
                Case 1
                    Dim strActive As String = "Active"
                    If card.Active = False Then strActive = "Inactive"
                    e.Value = strActive
                Case 2
                    ' RAd is in degrees and is divided by 15 to get hours, so 150° becomes 10 h
                    ' before formatting.
                    Dim strRA As String = PrettyPrintRA(Hours_Double_To_HHMMSS_String(card.TargetStar.RAd / 15, 2), True, 2)
                    e.Value = strRA
                Case 3
                    ' DEd is passed in degrees straight to the same sexagesimal formatter, with no
                    ' conversion.
                    Dim strDec As String = PrettyPrintDeg(Hours_Double_To_HHMMSS_String(card.TargetStar.DEd, 2), True, 2)
                    e.Value = strDec
                Case 4
                    e.Value = mConstellationFinder.FindConstellationName(card.TargetStar.RAd, card.TargetStar.DEd)
                Case 5
                    Dim varType As String = card.VariabilityType
                    e.Value = varType
                Case 6
                    ' Get minmag
                    Dim minmag As String = card.MinMag
                    ' Stored magnitudes may carry an HTML-escaped less-than sign. It is unescaped
                    ' so the range parser sees a plain "<" limit.
                    minmag = Replace(minmag, "&lt;", "<")
                    ' Get maxmag
                    Dim maxmag As String = card.MaxMag
                    maxmag = Replace(maxmag, "&lt;", "<")

                    Dim strMaxmag As String = Nothing
                    Dim strMinmag As String = Nothing
                    ' The two fields are joined back into one range text, for example "11.2 -
                    ' 14.5", because the parser reads a whole range and returns its max, min and
                    ' amplitude parts.
                    Dim minmaxrange As String = maxmag & " - " & minmag
                    If AAVSO_ExtractMinMaxMagAmplitude(minmaxrange, strMaxmag, strMinmag, "") Then
                        e.Value = strMinmag
                    Else
                        e.Value = "--"
                    End If
                Case 7
                    ' Get minmag
                    Dim minmag As String = card.MinMag
                    minmag = Replace(minmag, "&lt;", "<")
                    ' Get maxmag
                    Dim maxmag As String = card.MaxMag
                    maxmag = Replace(maxmag, "&lt;", "<")

                    Dim strMaxmag As String = Nothing
                    Dim strMinmag As String = Nothing
                    Dim minmaxrange As String = maxmag & " - " & minmag
                    If AAVSO_ExtractMinMaxMagAmplitude(minmaxrange, strMaxmag, strMinmag, "") Then
                        e.Value = strMaxmag
                    Else
                        e.Value = "--"
                    End If

                Case 8
                    ' Get minmag
                    Dim minmag As String = card.MinMag
                    minmag = Replace(minmag, "&lt;", "<")
                    ' Get maxmag
                    Dim maxmag As String = card.MaxMag
                    maxmag = Replace(maxmag, "&lt;", "<")

                    Dim strMaxmag As String = Nothing
                    Dim strMinmag As String = Nothing
                    Dim stramplitude As String = Nothing
                    Dim minmaxrange As String = maxmag & " - " & minmag
                    If AAVSO_ExtractMinMaxMagAmplitude(minmaxrange, strMaxmag, strMinmag, stramplitude) Then
                        e.Value = stramplitude
                    Else
                        e.Value = "--"
                    End If

                Case 9
                    e.Value = card.Period
                Case 10
                    e.Value = card.Designation
                Case 11
                    ' Format the Ref Star column as a dropdown.
                    Dim refStarColumn As DataGridViewComboBoxColumn = CType(DGV2.Columns(e.ColumnIndex), DataGridViewComboBoxColumn)
                    Dim refStarCell As DataGridViewComboBoxCell = CType(DGV2.Rows(e.RowIndex).Cells(e.ColumnIndex), DataGridViewComboBoxCell)

                    ' Clear existing items to avoid duplicates.
                    refStarCell.Items.Clear()
                    Dim catName As String = Nothing
                    Dim strID As String = Nothing
                    For Each refStar As APR.PhotometricStar In card.ListOfRefStars
                        ExtractPhotometricCatalogAndID(refStar, catName, strID)
                        strID = catName & " " & UCAC4IdConverter(strID)
                        refStarCell.Items.Add(strID)
                    Next

                    ' Set the default value for the cell if items were added.
                    If refStarCell.Items.Count > 0 Then
                        ' The first reference star becomes the shown value. A value missing from
                        ' Items raises DataError, which DGV2_DataError silences for combo columns.
                        e.Value = refStarCell.Items(0)
                    End If
                Case 12
                    Dim ckCatName As String = Nothing
                    Dim ckStrID As String = Nothing
                    ExtractPhotometricCatalogAndID(card.CheckStar, ckCatName, ckStrID)
                    e.Value = ckCatName & " " & UCAC4IdConverter(ckStrID)
                Case 13
                    ' Format the Comp Stars column as a dropdown.
                    Dim compsColumn As DataGridViewComboBoxColumn = CType(DGV2.Columns(e.ColumnIndex), DataGridViewComboBoxColumn)
                    Dim compsCell As DataGridViewComboBoxCell = CType(DGV2.Rows(e.RowIndex).Cells(e.ColumnIndex), DataGridViewComboBoxCell)

                    ' Clear existing items to avoid duplicates.
                    compsCell.Items.Clear()
                    Dim catName As String = Nothing
                    Dim strID As String = Nothing
                    For Each compStar As APR.PhotometricStar In card.ListOfCompStars
                        ExtractPhotometricCatalogAndID(compStar, catName, strID)
                        strID = catName & " " & UCAC4IdConverter(strID)
                        compsCell.Items.Add(strID)
                    Next

                    ' Set the default value for the cell if items were added.
                    If compsCell.Items.Count > 0 Then
                        e.Value = compsCell.Items(0)
                    End If
                Case 14
                    e.Value = card.CreationDate
                Case 15
                    e.Value = card.Comment
            End Select
        Catch ex As Exception
        End Try
    End Sub

    Private Sub DGV2_ColumnHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DGV2.ColumnHeaderMouseClick
        Try
            ' The flag covers only the one header click that follows a filter-icon hit. It is
            ' cleared here and again on every mouse down.
            If suppressNextHeaderSort Then
                suppressNextHeaderSort = False
                Exit Sub
            End If

            ' Get the clicked column
            Dim column As DataGridViewColumn = DGV2.Columns(e.ColumnIndex)
            Dim columnName As String = column.Name

            ' Reset sort glyphs for all columns
            For Each c As DataGridViewColumn In DGV2.Columns
                c.HeaderCell.SortGlyphDirection = SortOrder.None
            Next

            ' Sort the IDCards based on the clicked column
            Select Case columnName
                ' These names are compared with column.Name, not HeaderText. Under Option Compare
                ' Text the match ignores case.
                Case "Target Star name"
                    SortIDCards(Of String)(Function(c) c.TargetName)
                Case "Status"
                    SortIDCards(Of Boolean)(Function(c) c.Active)
                Case "RA"
                    SortIDCards(Of Double)(Function(c) c.TargetStar.RAd)
                Case "Dec"
                    SortIDCards(Of Double)(Function(c) c.TargetStar.DEd)
                Case "Const"
                    SortIDCards(Of String)(AddressOf GetConstName)
                Case "Type"
                    SortIDCards(Of String)(Function(c) c.VariabilityType)
                Case "Max mag"
                    SortIDCards(Of Double)(AddressOf GetMaxMag)
                Case "Min mag"
                    SortIDCards(Of Double)(AddressOf GetMinMag)
                Case "Amplitude"
                    SortIDCards(Of Double)(AddressOf GetAmplitude)
                Case "Period (d)"
                    SortIDCards(Of Double)(AddressOf GetPeriod)
                Case "AUID"
                    SortIDCards(Of String)(Function(c) c.Designation)
                Case "Ref Stars"
                    SortIDCards(Of String)(Function(c) If(c.ListOfRefStars.Count > 0, c.ListOfRefStars(0).ID, ""))
                Case "Check Star"
                    SortIDCards(Of String)(Function(c) If(c.CheckStar Is Nothing, "", c.CheckStar.ID))
                Case "Comp Stars"
                    ' Cards with no comparison stars sort as an empty string.
                    SortIDCards(Of String)(Function(c) If(c.ListOfCompStars.Count > 0, c.ListOfCompStars(0).ID, ""))
                Case "Creation date"
                    SortIDCards(Of Date)(AddressOf GetParsedDate)
                Case "Comment"
                    SortIDCards(Of String)(Function(c) c.Comment)
                Case Else
                    ' Unknown columns leave every sort glyph cleared and do not flip
                    ' sortAscending.
                    Exit Sub
            End Select

            ' Set the sort glyph for the clicked column
            column.HeaderCell.SortGlyphDirection = If(sortAscending, SortOrder.Ascending, SortOrder.Descending)

            ' Toggle the sort order for next click
            sortAscending = Not sortAscending
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' bs.DataSource must be a List(Of IDCard). The sorted copy replaces mIDCardsInManager, and
    ''' clearing DataSource first forces the grid to rebind to the new list.
    ''' </summary>
    Private Sub SortIDCards(Of TKey)(keySelector As Func(Of IDCard, TKey))
        Dim sortedCards As List(Of IDCard)
        Dim mCards As List(Of IDCard) = bs.DataSource

        ' Sort the list in ascending or descending order
        If sortAscending Then
            ' OrderBy is stable, so cards with equal keys keep their previous relative order.
            sortedCards = mCards.OrderBy(keySelector).ToList()
        Else
            sortedCards = mCards.OrderByDescending(keySelector).ToList()
        End If

        ' Update the IDCards list and refresh the display
        mIDCardsInManager = sortedCards
        bs.DataSource = Nothing
        bs.DataSource = mIDCardsInManager
        DGV2.DataSource = bs
    End Sub

    ''' <summary>
    ''' Sort key taken from the strMinMag output of the range parser. "--", an unparsed range or a
    ''' text that fails the pattern all give Double.MaxValue, so those cards go last when ascending
    ''' and first when descending.
    ''' </summary>
    Private Function GetMaxMag(card As IDCard) As Double
        ' Get minmag
        Dim minmag As String = card.MinMag
        minmag = Replace(minmag, "&lt;", "<")
        ' Get maxmag
        Dim maxmag As String = card.MaxMag
        maxmag = Replace(maxmag, "&lt;", "<")

        Dim minmaxrange As String = maxmag & " - " & minmag
        Dim strMaxMag As String
        Dim strMinMag As String
        If AAVSO_ExtractMinMaxMagAmplitude(minmaxrange, strMaxMag, strMinMag, "") Then
            If strMinMag = "--" Then Return Double.MaxValue
            ' Use regex to match the full format
            Dim match = Regex.Match(strMinMag, "^(-?\d+(?:\.\d+)?)(:?) ([A-Za-z]+[0-9]?|[A-Za-z])$")
            If match.Success Then
                ' Get the magnitude (captured in group 1)
                Return CDbl(match.Groups(1).Value)
            End If
        End If
        Return Double.MaxValue
    End Function

    ''' <summary>
    ''' Sort key taken from the strMaxMag output. Unparsable values map to Double.MaxValue, as in
    ''' GetMaxMag.
    ''' </summary>
    Private Function GetMinMag(card As IDCard) As Double
        ' Get minmag
        Dim minmag As String = card.MinMag
        minmag = Replace(minmag, "&lt;", "<")
        ' Get maxmag
        Dim maxmag As String = card.MaxMag
        maxmag = Replace(maxmag, "&lt;", "<")

        Dim minmaxrange As String = maxmag & " - " & minmag
        Dim strMaxMag As String
        Dim strMinMag As String
        If AAVSO_ExtractMinMaxMagAmplitude(minmaxrange, strMaxMag, strMinMag, "") Then
            If strMaxMag = "--" Then Return Double.MaxValue
            ' Use regex to match the full format
            Dim match = Regex.Match(strMaxMag, "^<?(-?\d+(?:\.\d+)?)(:?) ([A-Za-z]+[0-9]?|[A-Za-z])$")
            If match.Success Then
                ' Get the magnitude (captured in group 1)
                Return CDbl(match.Groups(1).Value)
            End If
        End If
        Return Double.MaxValue
    End Function

    Private Function GetAmplitude(card As IDCard) As Double
        ' Get minmag
        Dim minmag As String = card.MinMag
        minmag = Replace(minmag, "&lt;", "<")
        ' Get maxmag
        Dim maxmag As String = card.MaxMag
        maxmag = Replace(maxmag, "&lt;", "<")

        Dim minmaxrange As String = maxmag & " - " & minmag
        Dim strMaxMag As String
        Dim strMinMag As String
        Dim strAmplitude As String

        If AAVSO_ExtractMinMaxMagAmplitude(minmaxrange, strMaxMag, strMinMag, strAmplitude) Then
            If strAmplitude = "--" Then Return Double.MaxValue
            ' Use regex to capture strings like "1.3" or "1.3:"
            Dim match = Regex.Match(strAmplitude, "^(-?\d+(?:\.\d+)?)(:?)$")
            If match.Success Then
                ' Parse the matched numeric value
                Return CDbl(match.Groups(1).Value)
            End If
        End If
        Return Double.MaxValue
    End Function

    Private Function GetPeriod(card As IDCard) As Double
        Dim strPeriod As String
        Dim dbl As Double

        ' Get the Period property from the card
        strPeriod = card.Period

        ' Attempt to parse the Period into a double
        If Double.TryParse(strPeriod, dbl) Then
            Return dbl
        Else
            ' If the period has no valid number, return a large default value
            Return Double.MaxValue
        End If
    End Function

    Private Function GetParsedDate(card As IDCard) As Date
        Dim parsedDate As Date
        If Date.TryParse(card.CreationDate, parsedDate) Then
            Return parsedDate
        Else
            ' Unparsable dates sort first when ascending.
            Return DateTime.MinValue
        End If
    End Function

    Private Function GetConstName(card As IDCard) As String
        Return mConstellationFinder.FindConstellationName(card.TargetStar.RAd, card.TargetStar.DEd)
    End Function

    Private Sub DGV2_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles DGV2.CellPainting
        ' With filtering off, the grid paints headers itself, including sort glyphs.
        If Not ColumnFilteringEnabled Then Exit Sub

        ' Paint Capability - A Filter symbol for columns that can be filtered
        If e.RowIndex = -1 AndAlso e.ColumnIndex >= 0 Then
            Dim column = DGV2.Columns(e.ColumnIndex)
            ' Paint the cell background
            e.PaintBackground(e.CellBounds, True)

            ' Calculate text position
            Dim headerText As String = column.HeaderText
            Dim textBounds As Rectangle = e.CellBounds
            Dim textSize As Size = TextRenderer.MeasureText(headerText, e.CellStyle.Font)
            ' Text is vertically centred. For example, a 30-pixel cell with 15-pixel text puts the
            ' text at Y + 7.
            Dim textPos As New Point(textBounds.X + 4, textBounds.Y + (textBounds.Height - textSize.Height) \ 2)

            ' Draw the column text
            TextRenderer.DrawText(e.Graphics, headerText, e.CellStyle.Font, textPos, e.CellStyle.ForeColor)

            ' If filtering is allowed, show checkbox symbol
            If filterableColumns.Contains(column.Name) Then

                ' Determine the symbol to draw
                Dim symbol As String
                ' A column shows as checked only while columnFilters holds an entry for it.
                If columnFilters.ContainsKey(column.Name) Then
                    symbol = "☑"  ' Checked
                Else
                    symbol = "☐"  ' Unchecked
                End If

                ' Draw the checkbox symbol next to the text
                Dim iconPos As New Point(textPos.X + textSize.Width + 4, textPos.Y)
                Using boldFont As New Font(e.CellStyle.Font, FontStyle.Bold)
                    TextRenderer.DrawText(e.Graphics, symbol, boldFont, iconPos, Color.DarkRed)
                End Using
            End If ' filterable column

            ' Mark the event as handled
            e.Handled = True
        End If
    End Sub

    Private Sub DGV2_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGV2.CellDoubleClick
        ShowIDCardForRow(e.RowIndex)
    End Sub

    Private Sub ShowIDCardForRow(RowIndex As Integer)
        Try
            If RowIndex >= 0 Then
                Dim card = TryCast(bs(RowIndex), IDCard)
                Dim cardName As String = card.TargetName
                ' The card is opened by TargetName from the global store, not from the grid row.
                ' Names absent from IDCardDict do nothing.
                If PhotoRT.mIDCardsMemory.IDCardDict.ContainsKey(cardName) Then
                    Dim newcard As IDCard = PhotoRT.mIDCardsMemory.IDCardDict(cardName)

                    ' -------------- SHOW INDICATED ID CARD ---------------
                    Dim IDCFrm As New IDCardPngForm
                    ' The form is shown and initialized before the name is set. The search button
                    ' click is what loads the card.
                    IDCFrm.MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
                    IDCFrm.Show()
                    IDCFrm.Initialize()
                    IDCFrm.VarStarName_TB.Text = newcard.TargetName
                    IDCFrm.Search_Btn.PerformClick()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ShowIDCardImageForRow(RowIndex As Integer)
        If RowIndex >= 0 Then
            Dim card = TryCast(bs(RowIndex), IDCard)
            Dim filename As String = card.TargetName
            ' -------------- SHOW INDICATED ID CARD IMAGE ---------------
            Dim filenamex = ConvertToValidFileName(filename, False)
            Dim active As Boolean = card.Active
            Dim filepath As String
            ' Inactive cards are stored in an "Inactives" subfolder under IDCardsFolder.
            If active = True Then
                ' Active
                filepath = PhotoRT.IDCardsFolder & "\" & filenamex & ".png"
            Else
                ' Inactive
                filepath = PhotoRT.IDCardsFolder & "\Inactives\" & filenamex & ".png"
            End If
            Try
                If FileExists(filepath) Then
                    Dim iv As New SimplePngViewer(filepath)
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub DGV2_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles DGV2.CellEndEdit
        Try
            ' Ensure the edited cell is in a valid row and column
            If e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 Then
                ' Access the edited cell
                Dim cell As DataGridViewCell = DGV2.Rows(e.RowIndex).Cells(e.ColumnIndex)

                ' Get the new value from the cell
                Dim newValue As String = Convert.ToString(cell.Value())

                ' Retrieve the IDCard object being edited
                Dim card As IDCard = TryCast(bs(e.RowIndex), IDCard)
                If card Is Nothing Then
                    Exit Sub
                End If

                ' Update the corresponding property of the IDCard object
                Dim columnName As String = DGV2.Columns(e.ColumnIndex).Name

                ' Only the Comment column is written back to the card and saved. Edits to other
                ' columns change nothing on the IDCard.
                Select Case columnName
                    Case "Comment"
                        card.Comment = newValue
                        ' Save the updated IDCard to the database, and rebind once the grid has ended
                        ' the edit: rebound inside it, Enter moved on to a row that was gone and the
                        ' program ended.
                        UpdateIDCardOnFile(card, True)
                        BeginInvoke(New MethodInvoker(Sub() UpdateBindings()))
                End Select
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub DGV2_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DGV2.CellMouseDown
        ' Only handle right clicks on cells, not headers
        If e.Button = MouseButtons.Right AndAlso e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 Then
            Dim row As DataGridViewRow = DGV2.Rows(e.RowIndex)

            ' If not already selected, select it (making a brand new single selection)
            If Not row.Selected Then
                DGV2.ClearSelection()
                row.Selected = True
                DGV2.CurrentCell = DGV2.Rows(e.RowIndex).Cells(e.ColumnIndex)  ' optional: set focus cell
            End If
        End If
    End Sub

    Private Sub DGV2_MouseDown(sender As Object, e As MouseEventArgs) Handles DGV2.MouseDown
        ' By default, allow sorting
        suppressNextHeaderSort = False

        ' Every mouse down first clears the suppression flag, so a stale flag cannot block a later
        ' sort.
        If e.Button <> MouseButtons.Left Then Exit Sub

        ' Use HitTest to determine if the click location is on a column header.
        Dim hti As DataGridView.HitTestInfo = DGV2.HitTest(e.X, e.Y)
        If hti.Type <> DataGridViewHitTestType.ColumnHeader Then Exit Sub

        Dim colIndex As Integer = hti.ColumnIndex
        Dim column = DGV2.Columns(colIndex)

        If Not filterableColumns.Contains(column.Name) Then Exit Sub
        If Not ColumnFilteringEnabled Then Exit Sub

        ' Calculate the header's cell display rectangle
        Dim headerCellRect = DGV2.GetCellDisplayRectangle(colIndex, -1, True)

        ' Measure the header text using TextRenderer (assumed font from header style)
        Dim headerText As String = column.HeaderText
        ' The hit box uses the header default font, while painting uses the cell style font. Both
        ' must give the same text width for the box to line up with the symbol.
        Dim textFont = DGV2.ColumnHeadersDefaultCellStyle.Font
        Dim textSize As Size = TextRenderer.MeasureText(headerText, textFont)

        ' Compute the area where the checkbox symbol is drawn in paint event.
        ' In paint, icon is drawn at a position offset from the text start:
        Dim iconX As Integer = headerCellRect.X + 4 + textSize.Width + 4
        Dim iconY As Integer = headerCellRect.Y + (headerCellRect.Height - textSize.Height) \ 2

        ' The clickable area is 14 pixels wide and as tall as the header text, starting where the
        ' symbol is drawn.
        Dim boxRect As New Rectangle(iconX, iconY, 14, textSize.Height)

        If boxRect.Contains(e.Location) Then
            ' User clicked on the filter icon: mark suppression and show the filter menu.
            suppressNextHeaderSort = True
            ShowFilterMenuForColumn(colIndex)
        End If
    End Sub


    Private Sub DGV2_SelectionChanged(sender As Object, e As EventArgs) Handles DGV2.SelectionChanged
        ' Passes true only when more than one row is selected.
        UpdateMenuStripItems(DGV2.SelectedRows.Count > 1)
    End Sub

    Private Sub DGV2_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles DGV2.DataError
        ' Handle the DataError event
        If TypeOf DGV2.Columns(e.ColumnIndex) Is DataGridViewComboBoxColumn Then
            ' Prevent displaying error messages for ComboBox value mismatches
            e.ThrowException = False
        End If
    End Sub

End Class
