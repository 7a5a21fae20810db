' Fills the check-star and comp-star panels of the ID card form from mIDCard. It also formats band
' magnitudes for display, copies a PNG into the ID card folder, exports the card as a plain-text
' report, and shows decimal degrees in the coordinate boxes while the pointer is over them.
' FillCompStarsFields loads the combobox in the same order as mIDCard.ListOfCompStars, and the
' selection handler uses the combobox index to pick the star back out of that list. ExtMagCheck is
' the one magnitude formatter, shared by both panels and the text export. The hover handlers share
' the originalCoordValue field to restore the text they replaced. Option Compare Text makes the =,
' <> and Select Case string comparisons in this file case-insensitive, including band names, the
' XML node name and file paths.
Option Compare Text

Imports System.ComponentModel
Imports System.IO
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Runtime.InteropServices.Marshal
Imports System.Xml
Imports PhotoRT.APR.Helpers
Imports SkiaSharp
Imports System.Net.Http
Imports System.Runtime.InteropServices
Imports UCAC4Reader.UCAC4
Imports System.Text

Partial Public Class IDCardPngForm
    Inherits Form

    Private Sub FillCheckStarFields()
        ' With On Error Resume Next, a statement that fails is skipped and filling carries on with
        ' the next one. A star with missing data can therefore leave some boxes holding their
        ' previous contents instead of stopping the method.
        On Error Resume Next
        Dim Origin, ID As String
        ' Splits the check star's identity into its catalogue origin and its ID. Origin is reused
        ' below as the source caption beside every band box.
        ExtractPhotometricCatalogAndID(mIDCard.CheckStar, Origin, ID)
        CheckStarName_TB.Text = Origin & " " & UCAC4IdConverter(ID)
        CheckStarName_TB.ReadOnly = True ' Once a target is created the star name cannot be modified
        CheckStarName_TB.ForeColor = Color.DeepSkyBlue
        CheckStarName_TB.BackColor = CheckStarName_TB.BackColor ' The background must be stated, otherwise it goes to white for some reason
        ' RAd and DEd are stored in degrees; BuildCoordinatesString turns them into the text shown
        ' in the box.
        CheckStarCoordinates_TB.Text = BuildCoordinatesString(mIDCard.CheckStar.RAd, mIDCard.CheckStar.DEd)

        CheckStarAAVSOLbl_TB.Text = mIDCard.CheckStar.Label
        ' B-V is shown as "-" when either magnitude is exactly zero or the difference is NaN (a
        ' NaN in either operand gives NaN). Otherwise it is rounded to three decimals, e.g.
        ' B=12.3456 and V=11.8 give 0.5456, shown as 0.546.
        If mIDCard.CheckStar.B = 0 Or mIDCard.CheckStar.V = 0 Or Double.IsNaN(mIDCard.CheckStar.B - mIDCard.CheckStar.V) Then
            CheckStarBmV_TB.Text = "-"
        Else
            CheckStarBmV_TB.Text = Math.Round(mIDCard.CheckStar.B - mIDCard.CheckStar.V, 3).ToString
        End If
        ' Each band caption is drawn regular when the star's matching calc flag is True and bold
        ' when it is False. The new Font is built from the label's current font, so only the style
        ' changes. The same pattern repeats for all ten bands.
        If mIDCard.CheckStar.Ucalc Then
            CheckStarMagU_Lbl.Font = New Font(CheckStarMagU_Lbl.Font, FontStyle.Regular)
        Else
            CheckStarMagU_Lbl.Font = New Font(CheckStarMagU_Lbl.Font, FontStyle.Bold)
        End If
        If mIDCard.CheckStar.Bcalc Then
            CheckStarMagB_Lbl.Font = New Font(CheckStarMagB_Lbl.Font, FontStyle.Regular)
        Else
            CheckStarMagB_Lbl.Font = New Font(CheckStarMagB_Lbl.Font, FontStyle.Bold)
        End If
        If mIDCard.CheckStar.Vcalc Then
            CheckStarMagV_Lbl.Font = New Font(CheckStarMagV_Lbl.Font, FontStyle.Regular)
        Else
            CheckStarMagV_Lbl.Font = New Font(CheckStarMagV_Lbl.Font, FontStyle.Bold)
        End If
        If mIDCard.CheckStar.Rcalc Then
            CheckStarMagR_Lbl.Font = New Font(CheckStarMagR_Lbl.Font, FontStyle.Regular)
        Else
            CheckStarMagR_Lbl.Font = New Font(CheckStarMagR_Lbl.Font, FontStyle.Bold)
        End If
        If mIDCard.CheckStar.Icalc Then
            CheckStarMagI_Lbl.Font = New Font(CheckStarMagI_Lbl.Font, FontStyle.Regular)
        Else
            CheckStarMagI_Lbl.Font = New Font(CheckStarMagI_Lbl.Font, FontStyle.Bold)
        End If
        If mIDCard.CheckStar.SUcalc Then
            CheckStarMagSU_Lbl.Font = New Font(CheckStarMagSU_Lbl.Font, FontStyle.Regular)
        Else
            CheckStarMagSU_Lbl.Font = New Font(CheckStarMagSU_Lbl.Font, FontStyle.Bold)
        End If
        If mIDCard.CheckStar.SGcalc Then
            CheckStarMagSG_Lbl.Font = New Font(CheckStarMagSG_Lbl.Font, FontStyle.Regular)
        Else
            CheckStarMagSG_Lbl.Font = New Font(CheckStarMagSG_Lbl.Font, FontStyle.Bold)
        End If
        If mIDCard.CheckStar.SRcalc Then
            CheckStarMagSR_Lbl.Font = New Font(CheckStarMagSR_Lbl.Font, FontStyle.Regular)
        Else
            CheckStarMagSR_Lbl.Font = New Font(CheckStarMagSR_Lbl.Font, FontStyle.Bold)
        End If
        If mIDCard.CheckStar.SIcalc Then
            CheckStarMagSI_Lbl.Font = New Font(CheckStarMagSI_Lbl.Font, FontStyle.Regular)
        Else
            CheckStarMagSI_Lbl.Font = New Font(CheckStarMagSI_Lbl.Font, FontStyle.Bold)
        End If
        If mIDCard.CheckStar.SZcalc Then
            CheckStarMagSZ_Lbl.Font = New Font(CheckStarMagSZ_Lbl.Font, FontStyle.Regular)
        Else
            CheckStarMagSZ_Lbl.Font = New Font(CheckStarMagSZ_Lbl.Font, FontStyle.Bold)
        End If
        ' ExtMagCheck supplies each magnitude text: "-" for a missing or non-positive value,
        ' otherwise the value, with its error in parentheses when one is stored.
        CheckStarU_TB.Text = ExtMagCheck(mIDCard.CheckStar, "U")
        CheckStarB_TB.Text = ExtMagCheck(mIDCard.CheckStar, "B")
        CheckStarV_TB.Text = ExtMagCheck(mIDCard.CheckStar, "V")
        CheckStarR_TB.Text = ExtMagCheck(mIDCard.CheckStar, "R")
        CheckStarI_TB.Text = ExtMagCheck(mIDCard.CheckStar, "I")
        CheckStarSU_TB.Text = ExtMagCheck(mIDCard.CheckStar, "SU")
        CheckStarSG_TB.Text = ExtMagCheck(mIDCard.CheckStar, "SG")
        CheckStarSR_TB.Text = ExtMagCheck(mIDCard.CheckStar, "SR")
        CheckStarSI_TB.Text = ExtMagCheck(mIDCard.CheckStar, "SI")
        CheckStarSZ_TB.Text = ExtMagCheck(mIDCard.CheckStar, "SZ")
        ' Every band caption gets the same catalogue origin, because a single Origin is extracted
        ' per star.
        CheckStarU_Lbl.Text = Origin
        CheckStarB_Lbl.Text = Origin
        CheckStarV_Lbl.Text = Origin
        CheckStarR_Lbl.Text = Origin
        CheckStarI_LbL.Text = Origin
        CheckStarSU_Lbl.Text = Origin
        CheckStarSG_Lbl.Text = Origin
        CheckStarSR_Lbl.Text = Origin
        CheckStarSI_Lbl.Text = Origin
        CheckStarSZ_Lbl.Text = Origin

        CheckStarComment_TB.Text = mIDCard.CheckStar.Comment
    End Sub

    ''' <summary>
    ''' Rebuilds the comp-star combobox with one entry per star, in list order, so entry n
    ''' corresponds to ListOfCompStars(n). The selection handler depends on that one-to-one mapping.
    ''' </summary>
    Private Sub FillCompStarsFields()
        ' Fill in the comp stars combobox
        On Error Resume Next
        CompStars_CB.Items.Clear()
        Dim Origin, ID As String
        For Each S As APR.PhotometricStar In mIDCard.ListOfCompStars
            ExtractPhotometricCatalogAndID(S, Origin, ID)
            ' The entry text is only a display label (origin plus converted ID). Lookups use the
            ' index, never this text.
            CompStars_CB.Items.Add(Origin & " " & UCAC4IdConverter(ID))
        Next
        ' Fill in the comp stars fields
        CompStars_CB.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Shows the details of the comp star at the combobox's selected index. There is no error trap
    ''' here, so the index must be a valid position in ListOfCompStars. The combobox and the list
    ''' must therefore keep the same order and length.
    ''' </summary>
    Private Sub CompStars_CB_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CompStars_CB.SelectedIndexChanged
        Dim mStar As APR.PhotometricStar = mIDCard.ListOfCompStars(CompStars_CB.SelectedIndex)
        CompStarsCoordinates_TB.Text = BuildCoordinatesString(mStar.RAd, mStar.DEd)
        CompStarsAAVSOLbl_TB.Text = mStar.Label
        ' Same B-V rule as the check star: "-" on a zero magnitude or a NaN difference, otherwise
        ' rounded to three decimals.
        If mStar.B = 0 Or mStar.V = 0 Or Double.IsNaN(mStar.B - mStar.V) Then
            CompStarsBmV_TB.Text = "-"
        Else
            CompStarsBmV_TB.Text = Math.Round(mStar.B - mStar.V, 3).ToString
        End If
        ' As in the check-star panel, a caption is bold when the band's calc flag is False.
        If mStar.Ucalc Then
            CompStarsMagU_Lbl.Font = New Font(CompStarsMagU_Lbl.Font, FontStyle.Regular)
        Else
            CompStarsMagU_Lbl.Font = New Font(CompStarsMagU_Lbl.Font, FontStyle.Bold)
        End If
        If mStar.Bcalc Then
            CompStarsMagB_Lbl.Font = New Font(CompStarsMagB_Lbl.Font, FontStyle.Regular)
        Else
            CompStarsMagB_Lbl.Font = New Font(CompStarsMagB_Lbl.Font, FontStyle.Bold)
        End If
        If mStar.Vcalc Then
            CompStarsMagV_Lbl.Font = New Font(CompStarsMagV_Lbl.Font, FontStyle.Regular)
        Else
            CompStarsMagV_Lbl.Font = New Font(CompStarsMagV_Lbl.Font, FontStyle.Bold)
        End If
        If mStar.Rcalc Then
            CompStarsMagR_Lbl.Font = New Font(CompStarsMagR_Lbl.Font, FontStyle.Regular)
        Else
            CompStarsMagR_Lbl.Font = New Font(CompStarsMagR_Lbl.Font, FontStyle.Bold)
        End If
        If mStar.Icalc Then
            CompStarsMagI_Lbl.Font = New Font(CompStarsMagI_Lbl.Font, FontStyle.Regular)
        Else
            CompStarsMagI_Lbl.Font = New Font(CompStarsMagI_Lbl.Font, FontStyle.Bold)
        End If
        If mStar.SUcalc Then
            CompStarsMagSU_Lbl.Font = New Font(CompStarsMagSU_Lbl.Font, FontStyle.Regular)
        Else
            CompStarsMagSU_Lbl.Font = New Font(CompStarsMagSU_Lbl.Font, FontStyle.Bold)
        End If
        If mStar.SGcalc Then
            CompStarsMagSG_Lbl.Font = New Font(CompStarsMagSG_Lbl.Font, FontStyle.Regular)
        Else
            CompStarsMagSG_Lbl.Font = New Font(CompStarsMagSG_Lbl.Font, FontStyle.Bold)
        End If
        If mStar.SRcalc Then
            CompStarsMagSR_Lbl.Font = New Font(CompStarsMagSR_Lbl.Font, FontStyle.Regular)
        Else
            CompStarsMagSR_Lbl.Font = New Font(CompStarsMagSR_Lbl.Font, FontStyle.Bold)
        End If
        If mStar.SIcalc Then
            CompStarsMagSI_Lbl.Font = New Font(CompStarsMagSI_Lbl.Font, FontStyle.Regular)
        Else
            CompStarsMagSI_Lbl.Font = New Font(CompStarsMagSI_Lbl.Font, FontStyle.Bold)
        End If
        If mStar.SZcalc Then
            CompStarsMagSZ_Lbl.Font = New Font(CompStarsMagSZ_Lbl.Font, FontStyle.Regular)
        Else
            CompStarsMagSZ_Lbl.Font = New Font(CompStarsMagSZ_Lbl.Font, FontStyle.Bold)
        End If
        CompStarsU_TB.Text = ExtMagCheck(mStar, "U")
        CompStarsB_TB.Text = ExtMagCheck(mStar, "B")
        CompStarsV_TB.Text = ExtMagCheck(mStar, "V")
        CompStarsR_TB.Text = ExtMagCheck(mStar, "R")
        CompStarsI_TB.Text = ExtMagCheck(mStar, "I")
        CompStarsSU_TB.Text = ExtMagCheck(mStar, "SU")
        CompStarsSG_TB.Text = ExtMagCheck(mStar, "SG")
        CompStarsSR_TB.Text = ExtMagCheck(mStar, "SR")
        CompStarsSI_TB.Text = ExtMagCheck(mStar, "SI")
        CompStarsSZ_TB.Text = ExtMagCheck(mStar, "SZ")
        ' Origin and ID are extracted again here because this handler can run on its own each time
        ' the user picks another star.
        Dim Origin, ID As String
        ExtractPhotometricCatalogAndID(mStar, Origin, ID)
        CompStarsU_Lbl.Text = Origin
        CompStarsB_Lbl.Text = Origin
        CompStarsV_Lbl.Text = Origin
        CompStarsR_Lbl.Text = Origin
        CompStarsI_Lbl.Text = Origin
        CompStarsSU_Lbl.Text = Origin
        CompStarsSG_Lbl.Text = Origin
        CompStarsSR_Lbl.Text = Origin
        CompStarsSI_Lbl.Text = Origin
        CompStarsSZ_Lbl.Text = Origin

        CompStarsComment_TB.Text = mStar.Comment
        ' The checkbox is the inverse of Disabled: a star that is not disabled shows as selected
        ' for photometry.
        CompStarsSelectedForPhotometry_CB.Checked = Not mStar.Disabled
    End Sub

    ''' <summary>
    ''' Returns the display text for one band of mStar. It gives "-" when the value is NaN, zero or
    ''' negative, and the bare value when the error is exactly 0. Otherwise it gives "value
    ''' (error)". If mFormat were a three-decimal pattern such as 0.000, V=11.23456 with Verr=0.0123
    ''' would give "11.235 (0.012)". Band names match case-insensitively, and an unrecognised name
    ''' returns Nothing.
    ''' </summary>
    Private Function ExtMagCheck(mStar As APR.PhotometricStar, Band As String) As String
        ' Checks if any contents are in the magnitude field. The PhotometricStar class
        ' actually uses NaN to indicate "invalid", which is what we interpret as
        ' "unknown" (or "not present")
        Dim mFormat As String = BuildMagFormatString(PhotoRT.PM)

        Select Case Band
            Case "U"
                ' The IsNaN test is needed because NaN <= 0 is False, so a NaN would otherwise
                ' reach the formatting branch.
                If Double.IsNaN(mStar.U) OrElse mStar.U <= 0 Then
                    Return "-"
                Else
                    ' An error of exactly zero counts as "no error stored" and is left out, rather
                    ' than printed as a zero in parentheses.
                    If mStar.Uerr <> 0.0 Then
                        Return mStar.U.ToString(mFormat) + " (" + mStar.Uerr.ToString(mFormat) + ")"
                    Else
                        Return mStar.U.ToString(mFormat)
                    End If
                End If
            Case "B"
                If Double.IsNaN(mStar.B) OrElse mStar.B <= 0 Then
                    Return "-"
                Else
                    If mStar.Berr <> 0.0 Then
                        Return mStar.B.ToString(mFormat) + " (" + mStar.Berr.ToString(mFormat) + ")"
                    Else
                        Return mStar.B.ToString(mFormat)
                    End If
                End If
            Case "V"
                If Double.IsNaN(mStar.V) OrElse mStar.V <= 0 Then
                    Return "-"
                Else
                    If mStar.Verr <> 0.0 Then
                        Return mStar.V.ToString(mFormat) + " (" + mStar.Verr.ToString(mFormat) + ")"
                    Else
                        Return mStar.V.ToString(mFormat)
                    End If
                End If
            Case "R"
                If Double.IsNaN(mStar.R) OrElse mStar.R <= 0 Then
                    Return "-"
                Else
                    If mStar.Rerr <> 0.0 Then
                        Return mStar.R.ToString(mFormat) + " (" + mStar.Rerr.ToString(mFormat) + ")"
                    Else
                        Return mStar.R.ToString(mFormat)
                    End If
                End If
            Case "I"
                If Double.IsNaN(mStar.I) OrElse mStar.I <= 0 Then
                    Return "-"
                Else
                    If mStar.Ierr <> 0.0 Then
                        Return mStar.I.ToString(mFormat) + " (" + mStar.Ierr.ToString(mFormat) + ")"
                    Else
                        Return mStar.I.ToString(mFormat)
                    End If
                End If
            Case "SU"
                If Double.IsNaN(mStar.SU) OrElse mStar.SU <= 0 Then
                    Return "-"
                Else
                    If mStar.SUerr <> 0.0 Then
                        Return mStar.SU.ToString(mFormat) + " (" + mStar.SUerr.ToString(mFormat) + ")"
                    Else
                        Return mStar.SU.ToString(mFormat)
                    End If
                End If
            Case "SG"
                If Double.IsNaN(mStar.SG) OrElse mStar.SG <= 0 Then
                    Return "-"
                Else
                    If mStar.SGerr <> 0.0 Then
                        Return mStar.SG.ToString(mFormat) + " (" + mStar.SGerr.ToString(mFormat) + ")"
                    Else
                        Return mStar.SG.ToString(mFormat)
                    End If
                End If
            Case "SR"
                If Double.IsNaN(mStar.SR) OrElse mStar.SR <= 0 Then
                    Return "-"
                Else
                    If mStar.SRerr <> 0.0 Then
                        Return mStar.SR.ToString(mFormat) + " (" + mStar.SRerr.ToString(mFormat) + ")"
                    Else
                        Return mStar.SR.ToString(mFormat)
                    End If
                End If
            Case "SI"
                If Double.IsNaN(mStar.SI) OrElse mStar.SI <= 0 Then
                    Return "-"
                Else
                    If mStar.SIerr <> 0.0 Then
                        Return mStar.SI.ToString(mFormat) + " (" + mStar.SIerr.ToString(mFormat) + ")"
                    Else
                        Return mStar.SI.ToString(mFormat)
                    End If
                End If
            Case "SZ"
                If Double.IsNaN(mStar.SZ) OrElse mStar.SZ <= 0 Then
                    Return "-"
                Else
                    If mStar.SZerr <> 0.0 Then
                        Return mStar.SZ.ToString(mFormat) + " (" + mStar.SZerr.ToString(mFormat) + ")"
                    Else
                        Return mStar.SZ.ToString(mFormat)
                    End If
                End If
            ' Any other band yields Nothing, which displays as an empty box when assigned to a
            ' Text property.
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Copies a user-chosen PNG into the ID card folder and names it after the star name box.
    ''' </summary>
    Private Sub AddImage_Btn_Click(sender As Object, e As EventArgs) Handles AddImage_Btn.Click
        ' Any exception ends the handler and its message is shown.
        Try
            Dim imgFilter As String = "Png files (*.png)|*.png"
            Dim SourceFile As String = CStr(MyFileSelector(False, imgFilter, "", False, ""))
            ' When the selector returns nothing usable, the handler ends without any message.
            If IsSomething(SourceFile) Then
                ' The target is IDCardsFolder\, then Inactives\ when the card is not active, then
                ' the star name plus .png. For example, a name box holding XYZ on an inactive card
                ' gives IDCardsFolder\Inactives\XYZ.png.
                Dim TargetFile As String = PhotoRT.IDCardsFolder & "\"
                If Not mIDCard.Active Then TargetFile += "Inactives\"
                TargetFile += StarName_TB.Text & ".png"
                ' Under Option Compare Text this path comparison ignores case. Choosing the stored
                ' file itself skips both the copy and the preview, but the success message below
                ' still appears.
                If SourceFile <> TargetFile Then
                    ' The True argument overwrites an existing image for the same star. The
                    ' preview then shows the source file, whose content now matches the copy.
                    System.IO.File.Copy(SourceFile, TargetFile, True)
                    ShowPngFile(SourceFile)
                End If
                MsgBox("Image successfully stored", vbOKOnly, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion)
            End If
        Catch ex As Exception
            MsgBox(ex.Message, vbOKOnly, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion)
        End Try
    End Sub

    ''' <summary>
    ''' Writes a text report of the ID card: target-star info read from the card's XML file, star
    ''' counts, each ref star, the check star, each comp star, and finally creation data.
    ''' </summary>
    Private Sub SaveToTextFile_Click(sender As Object, e As EventArgs) Handles SaveToTextFile_Btn.Click
        Try
            Dim targetFile As String = MySaveFileDialog("Save ID Card contents to text file", "")
            If IsSomething(targetFile) Then
                Dim sourceFile As String = mIDCard.FilePath
                Dim doc As XmlDocument = New XmlDocument()
                ' With XmlResolver set to Nothing before Load, external resources referenced by
                ' the file, such as a DTD, are not fetched while parsing.
                doc.XmlResolver = Nothing
                doc.Load(sourceFile)

                Dim outputString As New StringBuilder()
                ' Only top-level children named AAVSOinfo are written, each followed by its direct
                ' children as "name: inner text" lines indented three spaces. Other top-level
                ' nodes are ignored.
                For Each node As XmlNode In doc.DocumentElement.ChildNodes
                    If node.Name = "AAVSOinfo" Then
                        outputString.AppendLine(String.Format("{0}:", node.Name))
                        For Each child As XmlNode In node.ChildNodes
                            outputString.AppendLine(String.Format("   {0}: {1}", child.Name, child.InnerText))
                        Next child
                        outputString.AppendLine()
                    End If
                Next node

                outputString.AppendLine("Calibration stars info:")
                outputString.AppendLine("   Number of RefStars: " & mIDCard.ListOfRefStars.Count.ToString)
                ' The check-star count is written as a constant 1, since the card holds a single
                ' CheckStar.
                outputString.AppendLine("   Number of CheckStars: 1")
                outputString.AppendLine("   Number of CompStars: " & mIDCard.ListOfCompStars.Count.ToString)
                outputString.AppendLine()

                ' c numbers the ref stars from 1 and is reset to 1 before the comp stars. mFormat,
                ' Origin and ID are reused across all three sections.
                Dim c As Integer = 1
                Dim mFormat As String = BuildMagFormatString(PhotoRT.PM)
                Dim Origin, ID As String
                For Each S As APR.PhotometricStar In mIDCard.ListOfRefStars
                    outputString.AppendLine("RefStar-" & c.ToString & ":")
                    ExtractPhotometricCatalogAndID(S, Origin, ID)
                    outputString.AppendLine("   Origin: " & Origin)
                    outputString.AppendLine("   ID: " & ID)
                    If IsSomething(S.Label) Then outputString.AppendLine("   AAVSO label: " & S.Label)
                    ' RAd is in degrees, and dividing by 15 converts it to hours before
                    ' sexagesimal formatting: 150 degrees becomes 10 hours. The decimal degrees
                    ' are printed first, followed by the sexagesimal form in brackets.
                    outputString.AppendLine("   RA: " & S.RAd.ToString & " [" & PrettyPrintRA(Hours_Double_To_HHMMSS_String(S.RAd / 15, 2), True, 2) & "]")
                    ' DEd is passed in degrees unchanged, so the same helper yields degrees,
                    ' minutes and seconds rather than hours.
                    outputString.AppendLine("   DEC: " & S.DEd.ToString & " [" & PrettyPrintDeg(Hours_Double_To_HHMMSS_String(S.DEd, 2), True, 2) & "]")
                    outputString.AppendLine("   Selected for photometry: " & (Not S.Disabled).ToString)
                    ' A band line is written only when its value is non-zero. A NaN or negative
                    ' value still passes this test and prints as "-" from ExtMagCheck.
                    If S.U <> 0 Then outputString.AppendLine("   U: " & ExtMagCheck(S, "U"))
                    If S.B <> 0 Then outputString.AppendLine("   B: " & ExtMagCheck(S, "B"))
                    If S.V <> 0 Then outputString.AppendLine("   V: " & ExtMagCheck(S, "V"))
                    If S.R <> 0 Then outputString.AppendLine("   R: " & ExtMagCheck(S, "R"))
                    If S.I <> 0 Then outputString.AppendLine("   I: " & ExtMagCheck(S, "I"))
                    If S.SU <> 0 Then outputString.AppendLine("   SU: " & ExtMagCheck(S, "SU"))
                    If S.SG <> 0 Then outputString.AppendLine("   SG: " & ExtMagCheck(S, "SG"))
                    If S.SR <> 0 Then outputString.AppendLine("   SR: " & ExtMagCheck(S, "SR"))
                    If S.SI <> 0 Then outputString.AppendLine("   SI: " & ExtMagCheck(S, "SI"))
                    If S.SZ <> 0 Then outputString.AppendLine("   SZ: " & ExtMagCheck(S, "SZ"))
                    ' In the report, B-V uses the magnitude format string rather than the panel's
                    ' three-decimal rounding, so the report and the form can show different
                    ' digits.
                    If S.B <> 0 AndAlso S.V <> 0 AndAlso Not Double.IsNaN(S.B - S.V) Then outputString.AppendLine("   B-V: " & (S.B - S.V).ToString(mFormat))
                    outputString.AppendLine()
                    c += 1
                Next
                ' The check-star block has the same layout as a ref star, except that it has no
                ' "Selected for photometry" line.
                outputString.AppendLine("CheckStar-1:")
                ExtractPhotometricCatalogAndID(mIDCard.CheckStar, Origin, ID)
                outputString.AppendLine("   Origin: " & Origin)
                outputString.AppendLine("   ID: " & ID)
                If IsSomething(mIDCard.CheckStar.Label) Then outputString.AppendLine("   AAVSO label: " & mIDCard.CheckStar.Label)
                outputString.AppendLine("   RA: " & mIDCard.CheckStar.RAd.ToString & " [" & PrettyPrintRA(Hours_Double_To_HHMMSS_String(mIDCard.CheckStar.RAd / 15, 2), True, 2) & "]")
                outputString.AppendLine("   DEC: " & mIDCard.CheckStar.DEd.ToString & " [" & PrettyPrintDeg(Hours_Double_To_HHMMSS_String(mIDCard.CheckStar.DEd, 2), True, 2) & "]")
                If mIDCard.CheckStar.U <> 0 Then outputString.AppendLine("   U: " & ExtMagCheck(mIDCard.CheckStar, "U"))
                If mIDCard.CheckStar.B <> 0 Then outputString.AppendLine("   B: " & ExtMagCheck(mIDCard.CheckStar, "B"))
                If mIDCard.CheckStar.V <> 0 Then outputString.AppendLine("   V: " & ExtMagCheck(mIDCard.CheckStar, "V"))
                If mIDCard.CheckStar.R <> 0 Then outputString.AppendLine("   R: " & ExtMagCheck(mIDCard.CheckStar, "R"))
                If mIDCard.CheckStar.I <> 0 Then outputString.AppendLine("   I: " & ExtMagCheck(mIDCard.CheckStar, "I"))
                If mIDCard.CheckStar.SU <> 0 Then outputString.AppendLine("   SU: " & ExtMagCheck(mIDCard.CheckStar, "SU"))
                If mIDCard.CheckStar.SG <> 0 Then outputString.AppendLine("   SG: " & ExtMagCheck(mIDCard.CheckStar, "SG"))
                If mIDCard.CheckStar.SR <> 0 Then outputString.AppendLine("   SR: " & ExtMagCheck(mIDCard.CheckStar, "SR"))
                If mIDCard.CheckStar.SI <> 0 Then outputString.AppendLine("   SI: " & ExtMagCheck(mIDCard.CheckStar, "SI"))
                If mIDCard.CheckStar.SZ <> 0 Then outputString.AppendLine("   SZ: " & ExtMagCheck(mIDCard.CheckStar, "SZ"))
                If mIDCard.CheckStar.B <> 0 AndAlso mIDCard.CheckStar.V <> 0 AndAlso Not Double.IsNaN(mIDCard.CheckStar.B - mIDCard.CheckStar.V) Then outputString.AppendLine("   B-V: " & (mIDCard.CheckStar.B - mIDCard.CheckStar.V).ToString(mFormat))
                outputString.AppendLine()
                c = 1
                ' Comp stars repeat the ref-star layout with their own numbering.
                For Each S As APR.PhotometricStar In mIDCard.ListOfCompStars
                    outputString.AppendLine("CompStar-" & c.ToString & ":")
                    ExtractPhotometricCatalogAndID(S, Origin, ID)
                    outputString.AppendLine("   Origin: " & Origin)
                    outputString.AppendLine("   ID: " & ID)
                    If IsSomething(S.Label) Then outputString.AppendLine("   AAVSO label: " & S.Label)
                    outputString.AppendLine("   RA: " & S.RAd.ToString & " [" & PrettyPrintRA(Hours_Double_To_HHMMSS_String(S.RAd / 15, 2), True, 2) & "]")
                    outputString.AppendLine("   DEC: " & S.DEd.ToString & " [" & PrettyPrintDeg(Hours_Double_To_HHMMSS_String(S.DEd, 2), True, 2) & "]")
                    outputString.AppendLine("   Selected for photometry: " & (Not S.Disabled).ToString)
                    If S.U <> 0 Then outputString.AppendLine("   U: " & ExtMagCheck(S, "U"))
                    If S.B <> 0 Then outputString.AppendLine("   B: " & ExtMagCheck(S, "B"))
                    If S.V <> 0 Then outputString.AppendLine("   V: " & ExtMagCheck(S, "V"))
                    If S.R <> 0 Then outputString.AppendLine("   R: " & ExtMagCheck(S, "R"))
                    If S.I <> 0 Then outputString.AppendLine("   I: " & ExtMagCheck(S, "I"))
                    If S.SU <> 0 Then outputString.AppendLine("   SU: " & ExtMagCheck(S, "SU"))
                    If S.SG <> 0 Then outputString.AppendLine("   SG: " & ExtMagCheck(S, "SG"))
                    If S.SR <> 0 Then outputString.AppendLine("   SR: " & ExtMagCheck(S, "SR"))
                    If S.SI <> 0 Then outputString.AppendLine("   SI: " & ExtMagCheck(S, "SI"))
                    If S.SZ <> 0 Then outputString.AppendLine("   SZ: " & ExtMagCheck(S, "SZ"))
                    If S.B <> 0 AndAlso S.V <> 0 AndAlso Not Double.IsNaN(S.B - S.V) Then outputString.AppendLine("   B-V: " & (S.B - S.V).ToString(mFormat))
                    outputString.AppendLine()
                    c += 1
                Next

                ' Creation date and tool come from the loaded card object, not from the XML read
                ' above.
                outputString.AppendLine("Creation date: " & mIDCard.CreationDate.ToString)
                outputString.AppendLine("Created with : " & mIDCard.CreatedWith)

                Dim sourceText As String = outputString.ToString
                ' Renames the AAVSOinfo heading to "Target star". The replacement runs over the
                ' whole text, so it also affects that word anywhere it appears in a value.
                sourceText = ReplaceInStr(sourceText, "AAVSOinfo", "Target star")
                ' WriteAllText creates the chosen file or overwrites it if it exists.
                IO.File.WriteAllText(targetFile, sourceText)
                ' The confirmation shows the target path with its extension removed.
                MsgBox("ID Card successfully saved to file " & RemoveFileExtension(targetFile), vbOKOnly, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion)
            End If
        Catch ex As Exception
            MsgBox(ex.Message, vbOKOnly, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion)
        End Try
    End Sub

    ''' <summary>
    ''' While the pointer is over the box, its text is saved in originalCoordValue and replaced by
    ''' the decimal-degree form. MouseLeave puts the saved text back. One field serves all four
    ''' boxes because only one box can be under the pointer at a time.
    ''' </summary>
    Private Sub Coordinates_TB_MouseEnter(sender As Object, e As EventArgs) Handles Coordinates_TB.MouseEnter
        originalCoordValue = Coordinates_TB.Text
        Coordinates_TB.Text = RAandDECsexagesimalTodegrees(originalCoordValue)
    End Sub

    Private Sub Coordinates_TB_MouseLeave(sender As Object, e As EventArgs) Handles Coordinates_TB.MouseLeave
        ' Restores the sexagesimal text, which replaces anything typed while the pointer was over
        ' the box.
        Coordinates_TB.Text = originalCoordValue
    End Sub

    ''' <summary>
    ''' Same swap for the ref-star coordinates, sharing the same saved field.
    ''' </summary>
    Private Sub RefStarsCoordinates_TB_MouseEnter(sender As Object, e As EventArgs) Handles RefStarsCoordinates_TB.MouseEnter
        originalCoordValue = RefStarsCoordinates_TB.Text
        RefStarsCoordinates_TB.Text = RAandDECsexagesimalTodegrees(originalCoordValue)
    End Sub

    Private Sub RefStarsCoordinates_TB_MouseLeave(sender As Object, e As EventArgs) Handles RefStarsCoordinates_TB.MouseLeave
        RefStarsCoordinates_TB.Text = originalCoordValue
    End Sub

    ''' <summary>
    ''' Same swap for the check-star coordinates.
    ''' </summary>
    Private Sub CheckStarCoordinates_TB_MouseEnter(sender As Object, e As EventArgs) Handles CheckStarCoordinates_TB.MouseEnter
        originalCoordValue = CheckStarCoordinates_TB.Text
        CheckStarCoordinates_TB.Text = RAandDECsexagesimalTodegrees(originalCoordValue)
    End Sub

    Private Sub CheckStarCoordinates_TB_MouseLeave(sender As Object, e As EventArgs) Handles CheckStarCoordinates_TB.MouseLeave
        CheckStarCoordinates_TB.Text = originalCoordValue
    End Sub

    ''' <summary>
    ''' Same swap for the comp-star coordinates of the currently selected star.
    ''' </summary>
    Private Sub CompStarsCoordinates_TB_MouseEnter(sender As Object, e As EventArgs) Handles CompStarsCoordinates_TB.MouseEnter
        originalCoordValue = CompStarsCoordinates_TB.Text
        CompStarsCoordinates_TB.Text = RAandDECsexagesimalTodegrees(originalCoordValue)
    End Sub

    ''' <summary>
    ''' Restores the text saved by the matching MouseEnter. It relies on Enter and Leave arriving in
    ''' pairs for this box.
    ''' </summary>
    Private Sub CompStarsCoordinates_TB_MouseLeave(sender As Object, e As EventArgs) Handles CompStarsCoordinates_TB.MouseLeave
        CompStarsCoordinates_TB.Text = originalCoordValue
    End Sub

End Class
