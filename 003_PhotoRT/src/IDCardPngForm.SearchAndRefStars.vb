' Shows a stored star ID card inside the PhotoRT MDI window. A name typed into VarStarName_TB is
' looked up in PhotoRT.mIDCardsMemory, with a retry under its AAVSO formal name, and the card
' found is held in mIDCard. Search_Internal then clears every field, fills the identification
' group and the reference, check and comparison star tabs from mIDCard, and shows the card's PNG.
' The reference star combo lists the card's ref stars in list order, and its selection handler
' uses that position to index back into mIDCard.ListOfRefStars when it fills magnitudes, B-V and
' labels. Option Compare Text makes the = and <> name comparisons below case-insensitive.
Option Compare Text
Imports System.ComponentModel
Imports System.IO
Imports APR.PhotometricStar

Partial Public Class IDCardPngForm
    Inherits System.Windows.Forms.Form

    Private Sub Form_Loading(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.MdiParent = PhotoRT
        PhotoRT.UpdateMainMenuItemsVisibility()
        'This loop makes the click landing in any control bring the form to front
        HandleClickRecursive(Me)
        ' FormLoaded is set last, so FormResizeInternal does nothing until the handlers are wired
        ' and the form has loaded.
        FormLoaded = True
    End Sub
    ''' <summary>
    ''' Walks the control tree depth first. It attaches Control_Click to the container and to each
    ''' nested child, so clicks on controls that would not reach the form still raise it.
    ''' </summary>
    Protected Sub HandleClickRecursive(ByVal Container As Control)

        AddHandler Container.Click, AddressOf Control_Click

        For Each ctrl As Control In Container.Controls
            AddHandler ctrl.Click, AddressOf Control_Click
            HandleClickRecursive(ctrl)
        Next

    End Sub
    Private Sub Control_Click(sender As System.Object, e As System.EventArgs)
        'This makes the click landing in any control bring the form to front
        Me.BringToFront()
    End Sub
    'In the form closing event of the concerning form:
    Private Sub Close_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.FormClosing
        ' A failure while saving is caught and not rethrown, so it never stops the form from
        ' closing.
        Try
            PhotoRT.PM.WriteMemoryToFile(False)
            CollectMemory()
        Catch ex As Exception
        End Try
    End Sub
    Overridable Sub Form_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        FormResizeInternal()
    End Sub
    Private Sub FormResizeInternal()
        Try
            ' Resize can fire before Load (for example while the designer code sets the size),
            ' when the limits below would use unsized controls.
            If Not FormLoaded Then Exit Sub
            Dim MaxPossibleHeight, MaxPossibleWidth As Integer
            ' Widest useful window: panel offset plus picture width plus a vertical scrollbar,
            ' plus the border and title width (Width - ClientSize.Width), plus the SX(10) term.
            ' With Left 200, picture 800, scrollbar 17 and border 16, the first four terms give
            ' 1033. Never less than the panel itself.
            MaxPossibleWidth = Image_Pnl.Left + Image_PB.Width + SystemInformation.VerticalScrollBarWidth + (Me.Width - Me.ClientSize.Width) + SX(10)
            MaxPossibleWidth = Max(MaxPossibleWidth, Me.Image_Pnl.Width)
            MaxPossibleHeight = Image_PB.Height + SystemInformation.HorizontalScrollBarHeight + (Me.Height - Me.ClientSize.Height) + SY(16)
            ' The height limit is never below what Panel1 needs. The minimum size below uses the
            ' same Panel1 terms, so the maximum is never smaller than the minimum in height.
            MaxPossibleHeight = Max(MaxPossibleHeight, Me.Panel1.Height + SY(55))
            Me.MaximumSize = New Size(MaxPossibleWidth, MaxPossibleHeight)
            Me.MinimumSize = New Size(Me.Panel1.Width + SX(20), Me.Panel1.Height + SY(55))
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Clicks on the form itself, activation and the start of a resize go through
    ''' PhotoRT.ExtendedBringToFront. Clicks on child controls use the plain BringToFront in
    ''' Control_Click.
    ''' </summary>
    Private Sub Form_MouseClick(sender As Object, e As MouseEventArgs) Handles Me.MouseClick
        PhotoRT.ExtendedBringToFront(Me)
    End Sub

    Private Sub Form_Activate(sender As Object, e As EventArgs) Handles Me.Activated
        PhotoRT.ExtendedBringToFront(Me)
    End Sub

    Private Sub Form_ResizeBeginChanged(sender As Object, e As EventArgs) Handles Me.ResizeBegin
        PhotoRT.ExtendedBringToFront(Me)
    End Sub

    ''' <summary>
    ''' Locks the input groups until a search succeeds. Search_Internal and
    ''' FillStarIdentificationFields re-enable them. The name box is prefilled from
    ''' PM.IDCard.StarName, which Search_Internal saves after a direct hit.
    ''' </summary>
    Public Sub Initialize()
        StarIdentification_GB.Enabled = False
        TabControl1.Enabled = False
        CreationDate_TB.Enabled = False
        CreatedWith_TB.Enabled = False
        VarStarName_TB.Text = PhotoRT.PM.IDCard.StarName
    End Sub

    Private Sub VarStarName_TB_TextChanged(sender As Object, e As EventArgs) Handles VarStarName_TB.TextChanged

    End Sub

    Private Sub Search_Btn_Click(sender As Object, e As EventArgs) Handles Search_Btn.Click
        Search_Internal()
    End Sub

    Private Sub Search_Internal()
        Try

            ' The name is trimmed in place, so blank or whitespace-only input is rejected and the
            ' trimmed text is what gets looked up and used for the file name.
            VarStarName_TB.Text = VarStarName_TB.Text.Trim
            If VarStarName_TB.Text.Trim = "" Then
                MsgBox("You have to enter a valid star name first", vbExclamation + vbOKOnly, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion)
                Exit Sub
            End If
            ' A fresh IDCard per search keeps values of the previous card from surviving. mIDCard
            ' is handed to the lookup and is what every Fill method reads afterwards.
            mIDCard = New IDCard
            WaitCursor(False)
            If PhotoRT.mIDCardsMemory.IDCardExists(VarStarName_TB.Text, mIDCard) = False Then
                Dim NameFound As Boolean = False
                ' Used only when the typed name is not a stored card. The formal name is retried
                ' only if it differs from the typed text, and that comparison ignores case. On
                ' success the text box takes the formal name, so the image lookup uses it too.
                Dim AAVSOFormalName As String = AAVSO_RetrieveFormalVSXName(VarStarName_TB.Text, True, False)
                If AAVSOFormalName <> VarStarName_TB.Text Then
                    If PhotoRT.mIDCardsMemory.IDCardExists(AAVSOFormalName, mIDCard) Then
                        NameFound = True
                        VarStarName_TB.Text = AAVSOFormalName
                    End If
                End If
                If NameFound = False Then
                    MsgBox("ID Card of " & VarStarName_TB.Text & " does not exist", vbExclamation + vbOKOnly, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion)
                    Exit Sub
                End If
            Else
                ' The name is saved to PM memory only when it matched a card directly, not when it
                ' matched through the formal name.
                PhotoRT.PM.IDCard.StarName = VarStarName_TB.Text
                PhotoRT.PM.WriteMemoryToFile(False)
            End If
            ' Clearing first matters because a card without some data would otherwise show values
            ' of the previous card. TargetStarBmV falls back to "0.0".
            ClearAllFields()

            FillStarIdentificationFields()

            TabControl1.Enabled = True
            FillRefStarsFields()
            FillCheckStarFields()
            FillCompStarsFields()
            Dim ValidName As String
            Dim FullName As String
            ValidName = ConvertToValidFileName(VarStarName_TB.Text, False)
            FullName = PhotoRT.IDCardsFolder & "\" & ValidName & ".png"
            ' Image lookup order: IDCardsFolder\<name>.png, then Inactives\<name>.png, then the
            ' Inactives\NoIDCardImage.png placeholder.
            If My.Computer.FileSystem.FileExists(PhotoRT.IDCardsFolder & "\" & ValidName & ".png") = True Then
                ShowPngFile(PhotoRT.IDCardsFolder & "\" & ValidName & ".png")
            ElseIf My.Computer.FileSystem.FileExists(PhotoRT.IDCardsFolder & "\Inactives\" & ValidName & ".png") = True Then
                ShowPngFile(PhotoRT.IDCardsFolder & "\Inactives\" & ValidName & ".png")
            Else
                ShowPngFile(PhotoRT.IDCardsFolder & "\Inactives\NoIDCardImage.png")
            End If
            ' The size limits depend on Image_PB, so they are recomputed once the new image is in
            ' place.
            FormResizeInternal()
        Catch ex As Exception
            WaitCursor(False)
        End Try

    End Sub
    Private Sub ClearAllFields()
        RefStars_CB.Items.Clear()
        RefStars_CB.Text = ""
        RefStarsCoordinates_TB.Text = ""
        RefStarsAAVSOLbl_TB.Text = ""
        RefStarsU_TB.Text = ""
        RefStarsB_TB.Text = ""
        RefStarsV_TB.Text = ""
        RefStarsR_TB.Text = ""
        RefStarsI_TB.Text = ""
        RefStarsSG_TB.Text = ""
        RefStarsSU_TB.Text = ""
        RefStarsSR_TB.Text = ""
        RefStarsSI_TB.Text = ""
        RefStarsSZ_TB.Text = ""
        RefStarsBmV_TB.Text = ""
        RefStarsU_Lbl.Text = ""
        RefStarsB_Lbl.Text = ""
        RefStarsV_Lbl.Text = ""
        RefStarsR_Lbl.Text = ""
        RefStarsI_Lbl.Text = ""
        RefStarsSG_Lbl.Text = ""
        RefStarsSU_Lbl.Text = ""
        RefStarsSR_Lbl.Text = ""
        RefStarsSI_Lbl.Text = ""
        RefStarsSZ_Lbl.Text = ""
        RefStarsComment_TB.Text = ""
        RefStarsSelectedForPhotometry_CB.Checked = False

        CheckStarName_TB.Text = ""
        CheckStarCoordinates_TB.Text = ""
        CheckStarAAVSOLbl_TB.Text = ""
        CheckStarU_TB.Text = ""
        CheckStarB_TB.Text = ""
        CheckStarV_TB.Text = ""
        CheckStarR_TB.Text = ""
        CheckStarI_TB.Text = ""
        CheckStarSG_TB.Text = ""
        CheckStarSU_TB.Text = ""
        CheckStarSR_TB.Text = ""
        CheckStarSI_TB.Text = ""
        CheckStarSZ_TB.Text = ""
        CheckStarBmV_TB.Text = ""
        CheckStarU_Lbl.Text = ""
        CheckStarB_Lbl.Text = ""
        CheckStarV_Lbl.Text = ""
        CheckStarR_Lbl.Text = ""
        CheckStarI_LbL.Text = ""
        CheckStarSG_Lbl.Text = ""
        CheckStarSU_Lbl.Text = ""
        CheckStarSR_Lbl.Text = ""
        CheckStarSI_Lbl.Text = ""
        CheckStarSZ_Lbl.Text = ""
        CheckStarComment_TB.Text = ""

        CompStars_CB.Items.Clear()
        CompStars_CB.Text = ""
        CompStarsCoordinates_TB.Text = ""
        CompStarsAAVSOLbl_TB.Text = ""
        CompStarsU_TB.Text = ""
        CompStarsB_TB.Text = ""
        CompStarsV_TB.Text = ""
        CompStarsR_TB.Text = ""
        CompStarsI_TB.Text = ""
        CompStarsSG_TB.Text = ""
        CompStarsSU_TB.Text = ""
        CompStarsSR_TB.Text = ""
        CompStarsSI_TB.Text = ""
        CompStarsSZ_TB.Text = ""
        CompStarsBmV_TB.Text = ""
        CompStarsU_Lbl.Text = ""
        CompStarsB_Lbl.Text = ""
        CompStarsV_Lbl.Text = ""
        CompStarsR_Lbl.Text = ""
        CompStarsI_Lbl.Text = ""
        CompStarsSG_Lbl.Text = ""
        CompStarsSU_Lbl.Text = ""
        CompStarsSR_Lbl.Text = ""
        CompStarsSI_Lbl.Text = ""
        CompStarsSZ_Lbl.Text = ""
        CompStarsComment_TB.Text = ""
        CompStarsSelectedForPhotometry_CB.Checked = False
        Image_PB.Image = Nothing
        TargetStarBmV_TB.Text = "0.0"

    End Sub
    Private Sub ShowPngFile(ByVal TheFile As String)
        Try
            Dim bm As Bitmap = Nothing
            ' The bitmap is copied out of the stream-backed one, so the copy stays usable after
            ' both Using blocks dispose the stream and release the file.
            Using fs As New FileStream(TheFile, FileMode.Open)
                Using src As New Bitmap(fs)
                    bm = New Bitmap(src)
                End Using
            End Using
            Image_PB.Image = bm

            ' Scrolls to the middle of the picture: half of how far it overflows the panel. A
            ' picture 1000 wide in a 600 wide panel gives x = 200.
            Image_Pnl.AutoScrollPosition = New Point(
    CInt((Image_PB.Width - Image_Pnl.Width) / 2),
    CInt((Image_PB.Height - Image_Pnl.Height) / 2)
)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub FillStarIdentificationFields()
        ' With Resume Next, an assignment that fails is skipped and its field keeps the empty
        ' value set by ClearAllFields, while the following lines still run.
        On Error Resume Next
        Dim MinMagTemp As String
        StarName_TB.Text = mIDCard.TargetName
        AAVSOdesignation_TB.Text = mIDCard.Designation
        AAVSOChartId_TB.Text = mIDCard.ChartID
        StarName_TB.ReadOnly = True
        StarName_TB.ForeColor = Color.DarkViolet
        ' Assigning BackColor explicitly, even to its own value, lets a ReadOnly TextBox show the
        ' DarkViolet ForeColor instead of the grey read-only text.
        StarName_TB.BackColor = StarName_TB.BackColor
        CreatedWith_TB.Text = mIDCard.CreatedWith
        CreationDate_TB.Text = mIDCard.CreationDate
        ActiveIDCard_Lbl.Text = "Active ID Card"
        If mIDCard.Active = False Then
            ActiveIDCard_Lbl.Text = "Inactive ID Card"
        End If


        MinMagTemp = mIDCard.MinMag
        ' MinMag may hold an HTML-escaped "<". Text after the first ";" is kept and a literal "<"
        ' is put in front, so "&lt;15.2" (length 8, ";" at 4) becomes "<15.2".
        If mIDCard.MinMag.Contains("&lt") Then
            MinMagTemp = "<" & Strings.Right(mIDCard.MinMag, mIDCard.MinMag.Length - InStr(mIDCard.MinMag, ";"))
        End If
        ' Shown as "max - min", for example "12.1 - <15.2" once an escaped MinMag has been
        ' converted.
        MagRange_TB.Text = mIDCard.MaxMag & " - " & MinMagTemp

        Periodicity_TB.Text = mIDCard.Period
        Comment_TB.Text = mIDCard.Comment
        VariabilityType_TB.Text = mIDCard.VariabilityType
        TargetStarBmV_TB.Text = mIDCard.TargetStarBmV

        Coordinates_TB.Text = BuildCoordinatesString(mIDCard.TargetStar.RAd, mIDCard.TargetStar.DEd)
        ' Only reached after the card's fields are filled, so the group becomes usable with data
        ' already in it.
        StarIdentification_GB.Enabled = True
        CreatedWith_TB.Enabled = True
        CreationDate_TB.Enabled = True
    End Sub
    Private Sub FillRefStarsFields()

        ' With no ref stars, setting SelectedIndex to 0 below raises an error that Resume Next
        ' skips, so the detail fields stay cleared.
        On Error Resume Next
        Dim ListOfRefStars As List(Of APR.PhotometricStar)
        Dim CatalogName As String
        Dim CatalogID As String

        RefStars_CB.Items.Clear()
        ListOfRefStars = mIDCard.ListOfRefStars
        ' Items are added in list order, which is what lets RefStars_CB_SelectedIndexChanged map a
        ' combo index straight back to ListOfRefStars. Each entry is the catalog name plus the ID
        ' passed through UCAC4IdConverter.
        For Each PhotometricRef As APR.PhotometricStar In ListOfRefStars
            ExtractPhotometricCatalogAndID(PhotometricRef, CatalogName, CatalogID)
            RefStars_CB.Items.Add(CatalogName & " " & UCAC4IdConverter(CatalogID))
        Next
        ' Selecting the first entry raises SelectedIndexChanged, which fills the ref star detail
        ' fields.
        RefStars_CB.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Fills the ref star detail panel for the selected entry. It reads mIDCard.ListOfRefStars at
    ''' the combo's index, so it depends on the combo and the list having the same order.
    ''' </summary>
    Private Sub RefStars_CB_SelectedIndexChanged(sender As Object, e As EventArgs) Handles RefStars_CB.SelectedIndexChanged

        Dim LineOfPhotometricStarProperties As APR.PhotometricStar
        Dim MagFormatString As String
        LineOfPhotometricStarProperties = mIDCard.ListOfRefStars(RefStars_CB.SelectedIndex)
        MagFormatString = BuildMagFormatString(PhotoRT.PM)

        ' A band label is bold when the star's calc flag for that band is False and regular when
        ' it is True. Vcalc = False makes the V label bold. Each band below follows the same
        ' pattern.
        If LineOfPhotometricStarProperties.Ucalc = True Then
            RefStarsMagU_Lbl.Font = New Font(RefStarsMagU_Lbl.Font, FontStyle.Regular)
        Else
            RefStarsMagU_Lbl.Font = New Font(RefStarsMagU_Lbl.Font, FontStyle.Bold)
        End If
        If LineOfPhotometricStarProperties.Bcalc = True Then
            RefStarsMagB_Lbl.Font = New Font(RefStarsMagB_Lbl.Font, FontStyle.Regular)
        Else
            RefStarsMagB_Lbl.Font = New Font(RefStarsMagB_Lbl.Font, FontStyle.Bold)
        End If
        If LineOfPhotometricStarProperties.Vcalc = True Then
            RefStarsMagV_Lbl.Font = New Font(RefStarsMagV_Lbl.Font, FontStyle.Regular)
        Else
            RefStarsMagV_Lbl.Font = New Font(RefStarsMagV_Lbl.Font, FontStyle.Bold)
        End If
        If LineOfPhotometricStarProperties.Rcalc = True Then
            RefStarsMagR_Lbl.Font = New Font(RefStarsMagR_Lbl.Font, FontStyle.Regular)
        Else
            RefStarsMagR_Lbl.Font = New Font(RefStarsMagR_Lbl.Font, FontStyle.Bold)
        End If
        If LineOfPhotometricStarProperties.Icalc = True Then
            RefStarsMagI_Lbl.Font = New Font(RefStarsMagI_Lbl.Font, FontStyle.Regular)
        Else
            RefStarsMagI_Lbl.Font = New Font(RefStarsMagI_Lbl.Font, FontStyle.Bold)
        End If
        If LineOfPhotometricStarProperties.SUcalc = True Then
            RefStarsMagSU_Lbl.Font = New Font(RefStarsMagSU_Lbl.Font, FontStyle.Regular)
        Else
            RefStarsMagSU_Lbl.Font = New Font(RefStarsMagSU_Lbl.Font, FontStyle.Bold)
        End If
        If LineOfPhotometricStarProperties.SGcalc = True Then
            RefStarsMagSG_Lbl.Font = New Font(RefStarsMagSG_Lbl.Font, FontStyle.Regular)
        Else
            RefStarsMagSG_Lbl.Font = New Font(RefStarsMagSG_Lbl.Font, FontStyle.Bold)
        End If
        If LineOfPhotometricStarProperties.SRcalc = True Then
            RefstarsMagSR_Lbl.Font = New Font(RefstarsMagSR_Lbl.Font, FontStyle.Regular)
        Else
            RefstarsMagSR_Lbl.Font = New Font(RefstarsMagSR_Lbl.Font, FontStyle.Bold)
        End If
        If LineOfPhotometricStarProperties.SIcalc = True Then
            RefStarsMagSI_Lbl.Font = New Font(RefStarsMagSI_Lbl.Font, FontStyle.Regular)
        Else
            RefStarsMagSI_Lbl.Font = New Font(RefStarsMagSI_Lbl.Font, FontStyle.Bold)
        End If
        If LineOfPhotometricStarProperties.SZcalc = True Then
            RefStarsMagSZ_Lbl.Font = New Font(RefStarsMagSZ_Lbl.Font, FontStyle.Regular)
        Else
            RefStarsMagSZ_Lbl.Font = New Font(RefStarsMagSZ_Lbl.Font, FontStyle.Bold)
        End If

        RefStarsCoordinates_TB.Text = BuildCoordinatesString(LineOfPhotometricStarProperties.RAd, LineOfPhotometricStarProperties.DEd)
        RefStarsAAVSOLbl_TB.Text = LineOfPhotometricStarProperties.Label
        ' B-V is shown only when both magnitudes are non-zero and the difference is a number. B =
        ' 12.345 and V = 11.800 give 0.545, printed with the format from BuildMagFormatString. A
        ' zero B or V gives "-".
        If LineOfPhotometricStarProperties.B = 0 OrElse LineOfPhotometricStarProperties.V = 0 OrElse Double.IsNaN(LineOfPhotometricStarProperties.B - LineOfPhotometricStarProperties.V) Then
            RefStarsBmV_TB.Text = "-"
        Else
            RefStarsBmV_TB.Text = (LineOfPhotometricStarProperties.B - LineOfPhotometricStarProperties.V).ToString(MagFormatString)

        End If
        ' Each band's text comes from ExtMagCheck, with a band key that matches its text box.
        RefStarsU_TB.Text = ExtMagCheck(LineOfPhotometricStarProperties, "U")
        RefStarsB_TB.Text = ExtMagCheck(LineOfPhotometricStarProperties, "B")
        RefStarsV_TB.Text = ExtMagCheck(LineOfPhotometricStarProperties, "V")
        RefStarsR_TB.Text = ExtMagCheck(LineOfPhotometricStarProperties, "R")
        RefStarsI_TB.Text = ExtMagCheck(LineOfPhotometricStarProperties, "I")
        RefStarsSU_TB.Text = ExtMagCheck(LineOfPhotometricStarProperties, "SU")
        RefStarsSG_TB.Text = ExtMagCheck(LineOfPhotometricStarProperties, "SG")
        RefStarsSR_TB.Text = ExtMagCheck(LineOfPhotometricStarProperties, "SR")
        RefStarsSI_TB.Text = ExtMagCheck(LineOfPhotometricStarProperties, "SI")
        RefStarsSZ_TB.Text = ExtMagCheck(LineOfPhotometricStarProperties, "SZ")
        ' The catalog name from ExtractPhotometricCatalogAndID is written to every band label, so
        ' all bands show the same source catalog for this star.
        Dim CatalogName, CatalogID As String
        ExtractPhotometricCatalogAndID(LineOfPhotometricStarProperties, CatalogName, CatalogID)
        RefStarsU_Lbl.Text = CatalogName
        RefStarsB_Lbl.Text = CatalogName
        RefStarsV_Lbl.Text = CatalogName
        RefStarsR_Lbl.Text = CatalogName
        RefStarsI_Lbl.Text = CatalogName
        RefStarsSU_Lbl.Text = CatalogName
        RefStarsSG_Lbl.Text = CatalogName
        RefStarsSR_Lbl.Text = CatalogName
        RefStarsSI_Lbl.Text = CatalogName
        RefStarsSZ_Lbl.Text = CatalogName
        RefStarsComment_TB.Text = LineOfPhotometricStarProperties.Comment
        ' The box is ticked when the star is not Disabled.
        RefStarsSelectedForPhotometry_CB.Checked = Not LineOfPhotometricStarProperties.Disabled
    End Sub

End Class
