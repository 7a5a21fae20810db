' Builds the hover cards shown over the image for catalog stars, comparison stars and variable
' stars, and keeps the form's name, coordinate, chart-size and B-V text boxes consistent. Each
' card is one string built by chaining AddLine calls and then shown once through StarToolTip.Show
' at the given point over Image_PB. The callout mode in PhotoRT.PM.MainLevel decides how many rows
' appear, and MagPrecision sets the decimals. The text-box handlers share FormStatus with the rest
' of the form: leaving the name, RA or Dec box moves it to StarIdentificationCompleted only when
' all three are valid, and then UpdateForm runs. Option Compare Text makes the string comparisons
' and Select Case matches here case-insensitive.
Option Compare Text

Imports System.Diagnostics.Eventing
Imports System.Windows.Automation
Imports ScottPlot.Drawing.Colormaps
Imports PhotoRT.Base
Imports PhotoRT.PhotometricCatalogBase
Imports AutoUpdaterDotNET
Imports System.Web
Imports System.Threading.Thread

Imports System.Windows.Forms.DataVisualization.Charting


Partial Public Class IDCardForm
    Inherits System.Windows.Forms.Form


#Region "Tooltips and balloons"

    ''' <summary>
    ''' Builds the catalog-star card. It shows fewer rows in Small callout mode, and rows that depend on
    ''' the catalog for UCAC4 or APASS DR10. Any exception is swallowed, and then no tooltip is
    ''' shown.
    ''' </summary>
    Private Sub ShowCatalogStarToolTipInt(ByVal CatStar As FitsFile.PhoransoStar, ByVal x As Integer, ByVal y As Integer)

        Try

            ' The name carries a leading space, and every Select Case below trims it before
            ' matching. Any source other than APASS DR10 keeps the UCAC4 label and follows the
            ' UCAC4 branches.
            Dim CatalogName As String = " UCAC4"
            If CatStar.PCS.Source = CatalogSource.APASS_DR10 Then
                CatalogName = " APASS DR10"
            End If

            Dim BminusV As Double = CatStar.PCS.Bmag - CatStar.PCS.Vmag
            Dim Precision As Integer = PhotoRT.PM.MainLevel.MagPrecision
            Dim NAME1 As String = ""
            ' RA is stored in degrees, so dividing by 15 gives hours before sexagesimal
            ' formatting, e.g. 150 degrees becomes 10 h. Dec goes through the same formatter
            ' unchanged, because it is already in degrees.
            Dim RA As String = PrettyPrintRA(Base.DelimitRADecStringBySpaces(Base.Hours_Double_To_HHMMSS_String(CatStar.PCS.RAd / 15d, 2)), True, 2)
            Dim DEC As String = PrettyPrintDeg(Base.DelimitRADecStringBySpaces(Base.Hours_Double_To_HHMMSS_String(CatStar.PCS.DEd, 2)), True, 2)

            ' Each band becomes its magnitude at Precision decimals. When the text holds no "--"
            ' missing-value mark, the error follows in parentheses, e.g. "12.345 (0.021)".
            ' String.Contains compares ordinally, so Option Compare Text does not affect this
            ' test.
            Dim Bmag As String = ReplaceNaNWithDashes(AddTrailingZeroesFrac(CatStar.PCS.Bmag, Precision))

            If Not Bmag.Contains("--") Then
                Bmag += " (" + ReplaceNaNWithDashes(AddTrailingZeroesFrac(CatStar.PCS.B_sig, Precision)) + ")"
            End If
            Dim Vmag As String = ReplaceNaNWithDashes(AddTrailingZeroesFrac(CatStar.PCS.Vmag, Precision))
            If Not Vmag.Contains("--") Then
                Vmag += " (" + ReplaceNaNWithDashes(AddTrailingZeroesFrac(CatStar.PCS.V_sig, Precision)) + ")"
            End If
            Dim umag As String = ReplaceNaNWithDashes(AddTrailingZeroesFrac(CatStar.PCS.umag, Precision))
            If Not umag.Contains("--") Then
                umag += " (" + ReplaceNaNWithDashes(AddTrailingZeroesFrac(CatStar.PCS.u_sig, Precision)) + ")"
            End If
            Dim gmag As String = ReplaceNaNWithDashes(AddTrailingZeroesFrac(CatStar.PCS.gmag, Precision))
            If Not gmag.Contains("--") Then
                gmag += " (" + ReplaceNaNWithDashes(AddTrailingZeroesFrac(CatStar.PCS.g_sig, Precision)) + ")"
            End If
            Dim rmag As String = ReplaceNaNWithDashes(AddTrailingZeroesFrac(CatStar.PCS.rmag, Precision))
            If Not rmag.Contains("--") Then
                rmag += " (" + ReplaceNaNWithDashes(AddTrailingZeroesFrac(CatStar.PCS.r_sig, Precision)) + ")"
            End If
            Dim imag As String = ReplaceNaNWithDashes(AddTrailingZeroesFrac(CatStar.PCS.imag, Precision))
            If Not imag.Contains("--") Then
                imag += " (" + ReplaceNaNWithDashes(AddTrailingZeroesFrac(CatStar.PCS.i_sig, Precision)) + ")"
            End If
            Dim Jmag As String = ReplaceNaNWithDashes(AddTrailingZeroesFrac(CatStar.PCS.Jmag, Precision))
            If Not Jmag.Contains("--") Then
                Jmag += " (" + ReplaceNaNWithDashes(AddTrailingZeroesFrac(CatStar.PCS.J_sig, Precision)) + ")"
            End If
            Dim Hmag As String = ReplaceNaNWithDashes(AddTrailingZeroesFrac(CatStar.PCS.Hmag, Precision))
            If Not Hmag.Contains("--") Then
                Hmag += " (" + ReplaceNaNWithDashes(AddTrailingZeroesFrac(CatStar.PCS.H_sig, Precision)) + ")"
            End If
            Dim Kmag As String = ReplaceNaNWithDashes(AddTrailingZeroesFrac(CatStar.PCS.Kmag, Precision))
            If Not Kmag.Contains("--") Then
                Kmag += " (" + ReplaceNaNWithDashes(AddTrailingZeroesFrac(CatStar.PCS.K_sig, Precision)) + ")"
            End If

            ' zmag is filled only in the APASS DR10 branch of the full card. For UCAC4 it stays
            ' empty and is never added.
            Dim zmag As String = ""

            Select Case CatalogName.Trim()
                Case "UCAC4"
                    NAME1 = "UCAC4 " + CatStar.PCS.Id
                    ' The converter runs on the whole "UCAC4 <id>" string, before the 2MASS line
                    ' and the rest of the card are appended to it.
                    NAME1 = UCAC4NameConverter(NAME1)
                    ' The 2MASS id is shown only outside Small callout mode.
                    If (PhotoRT.PM.MainLevel.SelectedCallOutType <> IDCardSettingsForm.CallOutType.Small) Then
                        NAME1 += vbCrLf + "2MASS " + CatStar.PCS.TwoMassId.ToString()
                    End If
                Case "APASS DR10"
                    NAME1 = "APASS DR10  " + CatStar.PCS.Id
            End Select

            ' The dashed line separates the identity lines from the data rows that AddLine appends
            ' after it.
            NAME1 += vbCrLf + "------------------------------------"
            NAME1 = AddLine(NAME1, "J2000.0", RA + "  " + DEC)
            NAME1 = AddLine(NAME1, "B mag", Bmag)
            NAME1 = AddLine(NAME1, "V mag", Vmag)

            ' Small mode stops at the header, position, B, V and B-V, and shows the card here.
            ' None of the full-card rows below are built.
            If PhotoRT.PM.MainLevel.SelectedCallOutType = IDCardSettingsForm.CallOutType.Small Then
                ' The difference is rounded to Precision before formatting. If either band is NaN,
                ' the difference is NaN too and shows as dashes.
                NAME1 = AddLine(NAME1, "B-V", ReplaceNaNWithDashes(AddTrailingZeroesFrac(Math.Round(CatStar.PCS.Bmag - CatStar.PCS.Vmag, Precision), Precision)))
                StarToolTip.Show(NAME1, x, y, Image_PB)
            Else

                ' Full-card order is fixed: R and I (APASS only), u, g, r, i, then J, H, K for
                ' UCAC4 or z for APASS, then B-V and, for APASS, the UCAC4 cross-reference.
                Select Case CatalogName.Trim()

                    Case "UCAC4"

                    Case "APASS DR10"

                        Dim R As String = ReplaceNaNWithDashes(AddTrailingZeroesFrac(CatStar.PCS.BigRmag, Precision))
                        If Not R.Contains("--") Then
                            R += " (" + ReplaceNaNWithDashes(AddTrailingZeroesFrac(CatStar.PCS.BigR_sig, Precision)) + ")"
                        End If
                        Dim I As String = ReplaceNaNWithDashes(AddTrailingZeroesFrac(CatStar.PCS.BigImag, Precision))
                        If Not I.Contains("--") Then
                            I += " (" + ReplaceNaNWithDashes(AddTrailingZeroesFrac(CatStar.PCS.BigI_sig, Precision)) + ")"
                        End If
                        zmag = ReplaceNaNWithDashes(AddTrailingZeroesFrac(CatStar.PCS.zmag, Precision))
                        If Not zmag.Contains("--") Then
                            zmag += " (" + ReplaceNaNWithDashes(AddTrailingZeroesFrac(CatStar.PCS.z_sig, Precision)) + ")"
                        End If

                        NAME1 = AddLine(NAME1, "R mag", R)
                        NAME1 = AddLine(NAME1, "I mag", I)

                End Select

                ' The u row is left out when the u magnitude is exactly zero.
                If CatStar.PCS.umag <> 0D Then
                    NAME1 = AddLine(NAME1, "u mag", umag)
                End If

                NAME1 = AddLine(NAME1, "g mag", gmag)
                NAME1 = AddLine(NAME1, "r mag", rmag)
                NAME1 = AddLine(NAME1, "i mag", imag)
                Select Case CatalogName.Trim()
                    Case "UCAC4"
                        NAME1 = AddLine(NAME1, "J mag", Jmag)
                        NAME1 = AddLine(NAME1, "H mag", Hmag)
                        NAME1 = AddLine(NAME1, "K mag", Kmag)
                    Case "APASS DR10"
                        NAME1 = AddLine(NAME1, "z mag", zmag)
                End Select

                ' B-V is recomputed from the raw magnitudes rather than from the formatted
                ' strings, so a missing band gives dashes instead of a wrong colour.
                NAME1 = AddLine(NAME1, "B-V", ReplaceNaNWithDashes(AddTrailingZeroesFrac(Math.Round(CatStar.PCS.Bmag - CatStar.PCS.Vmag, Precision), Precision)))
                Select Case CatalogName.Trim()
                    Case "UCAC4"
                    Case "APASS DR10"
                        ' The cross-reference is appended as a bare line instead of through
                        ' AddLine, and only when the id is non-empty.
                        If CatStar.UCAC4CrossRefID <> "" Then
                            NAME1 += vbCrLf + "UCAC4 Id: " + CatStar.UCAC4CrossRefID
                        End If
                End Select
                ' Only reached in full mode. The Small branch above has already shown its own
                ' shorter card.
                StarToolTip.Show(NAME1, x, y, Image_PB)
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Builds the comparison-star card. Small callout mode shows B-V, B, V and any valid R and I.
    ''' Otherwise every band present is shown with its error.
    ''' </summary>
    Private Sub ShowAAVSOCompStarToolTip(ByVal CompStar As FitsFile.PhoransoStar, ByVal x As Integer, ByVal y As Integer)

        ' Any failure while building the card is swallowed by the matching Catch, and no tooltip
        ' appears.
        Try

            Dim Precision0 As Integer = PhotoRT.PM.MainLevel.MagPrecision
            ' The header holds the AUID and the label, then a separator, before the position row.
            Dim NAME1 As String = "AUID  " + CompStar.PCS.Id
            NAME1 = AddLine(NAME1, "Label", CompStar.PCS.Label)
            NAME1 += vbCrLf + "-----------------------------------"

            ' Here the colons of the HH:MM:SS text are replaced with spaces directly instead of
            ' through DelimitRADecStringBySpaces. RA is again divided by 15 to turn degrees into
            ' hours.
            Dim RA As String = PrettyPrintRA(Base.Hours_Double_To_HHMMSS_String(CompStar.PCS.RAd / 15.0, 2).Replace(":", " "), True, 2)
            Dim DEC As String = PrettyPrintDeg(Base.Hours_Double_To_HHMMSS_String(CompStar.PCS.DEd, 2).Replace(":", " "), True, 2)

            NAME1 = AddLine(NAME1, "J2000.0", RA + "  " + DEC)

            ' Mags defaults to False and is set only in Small callout mode, so every other mode,
            ' None included, builds the full card with errors.
            Dim Mags As Boolean
            If PhotoRT.PM.MainLevel.SelectedCallOutType = IDCardSettingsForm.CallOutType.Small Then
                Mags = True
            End If

            Dim BigUmag As Double = GetAAVSOmagForBand(CompStar, "U")
            Dim Bmag As Double = GetAAVSOmagForBand(CompStar, "B")
            Dim Vmag As Double = GetAAVSOmagForBand(CompStar, "V")
            Dim BigRmag As Double = GetAAVSOmagForBand(CompStar, "Rc")
            Dim BigImag As Double = GetAAVSOmagForBand(CompStar, "Ic")
            Dim umag As Double = GetAAVSOmagForBand(CompStar, "SU")
            Dim gmag As Double = GetAAVSOmagForBand(CompStar, "SG")
            Dim rmag As Double = GetAAVSOmagForBand(CompStar, "SR")
            Dim imag As Double = GetAAVSOmagForBand(CompStar, "SI")
            Dim zmag As Double = GetAAVSOmagForBand(CompStar, "SZ")

            If Mags Then
                NAME1 = AddLine(NAME1, "B-V", ReplaceNaNWithDashes(AddTrailingZeroesFrac(Math.Round(Bmag - Vmag, Precision0), Precision0)))
                NAME1 = AddLine(NAME1, "B", ReplaceNaNWithDashes(AddTrailingZeroesFrac(Bmag, Precision0)))
                NAME1 = AddLine(NAME1, "V", ReplaceNaNWithDashes(AddTrailingZeroesFrac(Vmag, Precision0)))
                If ((BigRmag <> 0D) AndAlso (Not Double.IsNaN(BigRmag)) AndAlso (Not HugeValue(BigRmag))) Then
                    NAME1 = AddLine(NAME1, "R", ReplaceNaNWithDashes(AddTrailingZeroesFrac(BigRmag, Precision0)))
                End If
                If ((BigImag <> 0D) AndAlso (Not Double.IsNaN(BigImag)) AndAlso (Not HugeValue(BigImag))) Then
                    NAME1 = AddLine(NAME1, "I", ReplaceNaNWithDashes(AddTrailingZeroesFrac(BigImag, Precision0)))
                End If
            Else
                ' Errors are fetched only for the full card, because the short card shows
                ' magnitudes alone.
                Dim BigUmagerr As Double = GetAAVSOmagErrForBand(CompStar, "U")
                Dim Bmagerr As Double = GetAAVSOmagErrForBand(CompStar, "B")
                Dim Vmagerr As Double = GetAAVSOmagErrForBand(CompStar, "V")
                Dim BigRmagerr As Double = GetAAVSOmagErrForBand(CompStar, "Rc")
                Dim BigImagerr As Double = GetAAVSOmagErrForBand(CompStar, "Ic")
                Dim umagerr As Double = GetAAVSOmagErrForBand(CompStar, "SU")
                Dim gmagerr As Double = GetAAVSOmagErrForBand(CompStar, "SG")
                Dim rmagerr As Double = GetAAVSOmagErrForBand(CompStar, "SR")
                Dim imagerr As Double = GetAAVSOmagErrForBand(CompStar, "SI")
                Dim zmagerr As Double = GetAAVSOmagErrForBand(CompStar, "SZ")
                ' Errors that HugeValue flags become NaN, so BuildOneCell prints the magnitude
                ' without a bracketed error.
                If (HugeValue(BigUmagerr)) Then
                    BigUmagerr = Double.NaN
                End If
                If (HugeValue(Bmagerr)) Then
                    Bmagerr = Double.NaN
                End If
                If (HugeValue(Vmagerr)) Then
                    Vmagerr = Double.NaN
                End If
                If (HugeValue(BigRmagerr)) Then
                    BigRmagerr = Double.NaN
                End If
                If (HugeValue(BigImagerr)) Then
                    BigImagerr = Double.NaN
                End If
                If (HugeValue(umagerr)) Then
                    umagerr = Double.NaN
                End If
                If (HugeValue(gmagerr)) Then
                    gmagerr = Double.NaN
                End If
                If (HugeValue(rmagerr)) Then
                    rmagerr = Double.NaN
                End If
                If (HugeValue(imagerr)) Then
                    imagerr = Double.NaN
                End If
                If (HugeValue(zmagerr)) Then
                    zmagerr = Double.NaN
                End If
                ' The B-V error adds the B and V errors in quadrature, e.g. 0.03 and 0.04 give
                ' 0.05. It stays NaN when either error is invalid, and the cell then shows the
                ' colour alone.
                Dim BmVerr As Double = Double.NaN
                If (Not (InvalidDouble(Bmagerr)) AndAlso Not (InvalidDouble(Vmagerr)) AndAlso Not (HugeValue(Bmagerr)) AndAlso Not (HugeValue(Vmagerr))) Then
                    BmVerr = Math.Sqrt(Bmagerr * Bmagerr + Vmagerr * Vmagerr)
                End If
                ' The B-V row is always added, but BuildOneCell returns an empty cell when the
                ' difference is exactly zero, e.g. B = V = 11.2.
                NAME1 = AddLine(NAME1, "B-V", BuildOneCell(Bmag - Vmag, BmVerr))
                If ((BigUmag <> 0D) AndAlso (Not (Double.IsNaN(BigUmag)))) Then
                    NAME1 = AddLine(NAME1, "U", BuildOneCell(BigUmag, BigUmagerr))
                End If
                NAME1 = AddLine(NAME1, "B", BuildOneCell(Bmag, Bmagerr))
                NAME1 = AddLine(NAME1, "V", BuildOneCell(Vmag, Vmagerr))
                If ((BigRmag <> 0D) AndAlso (Not (Double.IsNaN(BigRmag)))) Then
                    NAME1 = AddLine(NAME1, "R", BuildOneCell(BigRmag, BigRmagerr))
                End If
                If ((BigImag <> 0D) AndAlso (Not (Double.IsNaN(BigImag)))) Then
                    NAME1 = AddLine(NAME1, "I", BuildOneCell(BigImag, BigImagerr))
                End If
                If ((umag <> 0D) AndAlso (Not (Double.IsNaN(umag)))) Then
                    NAME1 = AddLine(NAME1, "u", BuildOneCell(umag, umagerr))
                End If
                If ((gmag <> 0D) AndAlso (Not (Double.IsNaN(gmag)))) Then
                    NAME1 = AddLine(NAME1, "g", BuildOneCell(gmag, gmagerr))
                End If
                If ((rmag <> 0D) AndAlso (Not (Double.IsNaN(rmag)))) Then
                    NAME1 = AddLine(NAME1, "r", BuildOneCell(rmag, rmagerr))
                End If
                If ((imag <> 0D) AndAlso (Not (Double.IsNaN(imag)))) Then
                    NAME1 = AddLine(NAME1, "i", BuildOneCell(imag, imagerr))
                End If
                If ((zmag <> 0D) AndAlso (Not (Double.IsNaN(zmag)))) Then
                    NAME1 = AddLine(NAME1, "z", BuildOneCell(zmag, zmagerr))
                End If
            End If

            ' A single Show call serves both branches, because both only append to NAME1.
            StarToolTip.Show(NAME1, x, y, Image_PB)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Returns the magnitude rounded to MagPrecision, followed by the bracketed rounded error when
    ''' InvalidDouble accepts the error, e.g. (12.3456, 0.0213) at precision 3 gives "12.346
    ''' (0.021)". A zero magnitude gives "". If an exception is caught, the function falls through
    ''' and returns Nothing.
    ''' </summary>
    Private Function BuildOneCell(ByVal Mag As Double, ByVal MagErr As Double) As String
        Try
            Dim Precision0 As Integer = PhotoRT.PM.MainLevel.MagPrecision
            If Mag <> 0D Then
                If InvalidDouble(MagErr) Then
                    Return AddTrailingZeroesFrac(Math.Round(Mag, Precision0), Precision0)
                Else
                    Return AddTrailingZeroesFrac(Math.Round(Mag, Precision0), Precision0) + " (" + AddTrailingZeroesFrac(Math.Round(MagErr, Precision0), Precision0) + ")"
                End If
            Else
                Return ""
            End If
        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Maps a band code to its magnitude field. "R"/"Rc" and "I"/"Ic" read the same fields, and
    ''' with Option Compare Text "rc" matches as well. An unknown code returns NaN, which the
    ''' callers' NaN checks drop.
    ''' </summary>
    Private Function GetAAVSOmagForBand(ByVal CompStar As FitsFile.PhoransoStar, ByVal Band As String) As Double

        Select Case Band
            Case "U"
                Return CompStar.PCS.BigUmag
            Case "B"
                Return CompStar.PCS.Bmag
            Case "V"
                Return CompStar.PCS.Vmag
            Case "R", "Rc"
                Return CompStar.PCS.BigRmag
            Case "I", "Ic"
                Return CompStar.PCS.BigImag
            Case "SU"
                Return CompStar.PCS.umag
            Case "SG"
                Return CompStar.PCS.gmag
            Case "SR"
                Return CompStar.PCS.rmag
            Case "SI"
                Return CompStar.PCS.imag
            Case "SZ"
                Return CompStar.PCS.zmag
        End Select

        Return Double.NaN
    End Function

    ''' <summary>
    ''' Uses the same code-to-field mapping as GetAAVSOmagForBand but reads the error fields. An
    ''' unknown code gives NaN, so its cell shows no error.
    ''' </summary>
    Public Function GetAAVSOmagErrForBand(ByVal CompStar As FitsFile.PhoransoStar, ByVal Band As String) As Double

        Select Case Band
            Case "U"
                Return CompStar.PCS.BigU_sig
            Case "B"
                Return CompStar.PCS.B_sig
            Case "V"
                Return CompStar.PCS.V_sig
            Case "R", "Rc"
                Return CompStar.PCS.BigR_sig
            Case "I", "Ic"
                Return CompStar.PCS.BigI_sig
            Case "SU"
                Return CompStar.PCS.u_sig
            Case "SG"
                Return CompStar.PCS.g_sig
            Case "SR"
                Return CompStar.PCS.r_sig
            Case "SI"
                Return CompStar.PCS.i_sig
            Case "SZ"
                Return CompStar.PCS.z_sig
        End Select

        Return Double.NaN
    End Function

    ''' <summary>
    ''' Scans ListOfAAVSOCompStars in order and hands back the first star closer than 6/3600 (6
    ''' arcseconds when the separation is in degrees) through the ByRef argument. The first match
    ''' wins, not the nearest. If nothing matches, or an exception is caught, the result is False
    ''' and the ByRef argument is left unchanged.
    ''' </summary>
    Private Function GetMatchingAAVSOCompStar(ByVal CatStar As FitsFile.PhoransoStar, ByRef mAAVSOCompStar As FitsFile.PhoransoStar) As Boolean
        Try
            For Each AAVSOCompStar As FitsFile.PhoransoStar In ListOfAAVSOCompStars
                Dim Distance As Double = AngularSeparation(CatStar.PCS.RAd, CatStar.PCS.DEd, AAVSOCompStar.PCS.RAd, AAVSOCompStar.PCS.DEd)
                If Distance < 6.0 / 3600.0 Then
                    mAAVSOCompStar = AAVSOCompStar
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
        End Try

    End Function

    Private Sub ShowVariableStarToolTip(ByVal mVSXStar As FitsFile.VSXStar, ByVal x As Integer, ByVal y As Integer)

        Try

            ' No variable-star card is shown while the aperture tool is visible or in
            ' None callout mode.
            If ApertureToolFormVisible = True Then Exit Sub

            If PhotoRT.PM.MainLevel.SelectedCallOutType = IDCardSettingsForm.CallOutType.None Then Exit Sub

            ' A star whose MaxMag text, parsed as a number, exceeds the VSXMaxMag setting gets no
            ' card.
            If ExtractDoubleFromString(mVSXStar.MaxMag) > PhotoRT.PM.MainLevel.VSXMaxMag Then Exit Sub

            Dim VariableStarLabel As String = mVSXStar.Name

            ' An empty AUID still gets a row, filled with dashes, so the card layout stays the
            ' same for every star.
            If mVSXStar.AUID = "" Then
                VariableStarLabel += vbCrLf + "AUID  ---"
            Else
                VariableStarLabel += vbCrLf + "AUID " + mVSXStar.AUID
            End If

            VariableStarLabel += vbCrLf + "-----------------------------------"
            ' VSX coordinates are degrees as well. RA goes to hours through the divide-by-15 step,
            ' the same as on the other cards.
            Dim RA As String = PrettyPrintRA(Base.DelimitRADecStringBySpaces(Base.Hours_Double_To_HHMMSS_String(mVSXStar.RA / 15.0, 2)), True, 2)
            Dim DEC As String = PrettyPrintDeg(Base.DelimitRADecStringBySpaces(Base.Hours_Double_To_HHMMSS_String(mVSXStar.Dec, 2)), True, 2)
            VariableStarLabel = AddLine(VariableStarLabel, "J2000.0", RA + "  " + DEC)

            VariableStarLabel = AddLine(VariableStarLabel, "Var. type", mVSXStar.VariabilityType)
            VariableStarLabel = AddLine(VariableStarLabel, "Mag. range", mVSXStar.MaxMag + " - " + mVSXStar.MinMag)

            ' Non-numeric period text is shown as given with " d". A numeric period above 1 day is
            ' shown in days. Up to 1 day the period is also shown in hours, e.g. "0.25" gives
            ' "0.25 d  (6 h)". An empty period shows "--".
            If mVSXStar.Period <> "" Then
                If Not IsNumeric(mVSXStar.Period) Then
                    VariableStarLabel = AddLine(VariableStarLabel, "Period", mVSXStar.Period + " d")
                ElseIf CDbl(mVSXStar.Period) > 1.0 Then
                    VariableStarLabel = AddLine(VariableStarLabel, "Period", mVSXStar.Period + " d")
                Else
                    VariableStarLabel = AddLine(VariableStarLabel, "Period", mVSXStar.Period + " d  (" + (CDbl(mVSXStar.Period) * 24.0).ToString + " h)")
                End If
            Else
                VariableStarLabel = AddLine(VariableStarLabel, "Period", "--")
            End If

            ' Only the "&lt;" entity is turned back into "<". Other entities are left as they are.
            VariableStarLabel = Replace(VariableStarLabel, "&lt;", "<", 1, -1, Microsoft.VisualBasic.CompareMethod.Text)

            StarToolTip.Show(VariableStarLabel, x, y, Image_PB)
        Catch ex As Exception
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' When FOVFormVisible is set, the existing window is shown and raised. Otherwise a new one is
    ''' created, attached to PhotoRT, and given this form through Initialize before Show runs.
    ''' </summary>
    Public Sub ShowFOVform()
        If (FOVFormVisible) Then
            FOVForm.Show()
            PhotoRT.ExtendedBringToFront(FOVForm)
        Else
            FOVForm = New IDCardFOVForm
            FOVForm.MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
            FOVForm.Initialize(Me)
            FOVForm.Show()
        End If
    End Sub

    ''' <summary>
    ''' Reads the image centre RA and Dec and the NAXIS1 and NAXIS2 sizes from the FITS header, and
    ''' returns False at the first value that cannot be read. It then hands them to
    ''' FindMatchingIDCards, which fills the ByRef list. Its Status text is discarded, and any
    ''' exception also gives False.
    ''' </summary>
    Public Function RetrieveListOfMatchingIDCards(ByVal mSolver As AstrometricSolverBase, ByRef ListOfMatchingIDCards As List(Of IDCard), ByVal ActiveCards As Boolean) As Boolean
        Try
            Dim RAd0 As Double = 0
            If (FitsFile.RAd(RAd0) = False) Then Return False
            Dim DEd0 As Double = 0
            If (FitsFile.DEd(DEd0) = False) Then Return False
            Dim NAXIS1A As Integer = 0
            If (FitsFile.NAXIS1(NAXIS1A) = False) Then Return False
            Dim NAXIS2A As Integer = 0
            If (FitsFile.NAXIS2(NAXIS2A) = False) Then Return False
            Dim Status As String = ""
            If (False = PhotoRT.mIDCardsMemory.FindMatchingIDCards(RAd0, DEd0, NAXIS1A, NAXIS2A, mSolver, ListOfMatchingIDCards, ActiveCards, Status)) Then
                Return False
            End If
            Return True
        Catch
            Return False
        End Try
    End Function


    ''' <summary>
    ''' The name is always copied to PM.IDCard.StarName, even when it is empty or the coordinates
    ''' are invalid. The status advances only when the name, RA and Dec are all valid.
    ''' </summary>
    Private Sub StarName_TB_Leave(sender As Object, e As EventArgs) Handles StarName_TB.Leave

        If (StarName_TB.Text <> "") AndAlso IsValidHMSString(RA_TB.Text) AndAlso (IsValidDMSString(DEC_TB.Text)) Then
            FormStatus = eFormStatus.StarIdentificationCompleted
            UpdateForm()
        End If
        PhotoRT.PM.IDCard.StarName = StarName_TB.Text

    End Sub

    ''' <summary>
    ''' Empty text is left alone. A numeric, non-zero value is stored as its absolute value, e.g.
    ''' "-45" stores 45. Anything else, including "0.4" (CInt rounds it to 0), resets the box to
    ''' "30" and leaves the stored value unchanged.
    ''' </summary>
    Private Sub AAVSOChartFOV_TB_Leave(sender As Object, e As EventArgs) Handles AAVSOChartFOV_TB.Leave
        If (AAVSOChartFOV_TB.Text <> "") Then
            If (IsNumeric(AAVSOChartFOV_TB.Text)) AndAlso CInt(AAVSOChartFOV_TB.Text) <> 0 Then
                PhotoRT.PM.IDCard.AAVSOChartFOV = Math.Abs(CDbl(AAVSOChartFOV_TB.Text))
            Else
                AAVSOChartFOV_TB.Text = "30"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Valid RA text is rewritten in the standard two-decimal form, and invalid text is cleared.
    ''' The status change needs a valid Dec and a non-empty name as well.
    ''' </summary>
    Private Sub RA_TB_TextLeave(sender As Object, e As EventArgs) Handles RA_TB.Leave
        Try
            If IsValidHMSString(RA_TB.Text) Then
                RA_TB.Text = PrettyPrintRA(RA_TB.Text, True, 2)
                If (IsValidDMSString(DEC_TB.Text)) AndAlso (StarName_TB.Text <> "") Then
                    FormStatus = eFormStatus.StarIdentificationCompleted
                    UpdateForm()
                End If
            Else
                RA_TB.Text = ""
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The swap runs only after an AAVSO chart or FITS image has loaded, or after identification is
    ''' complete, and never in edit mode. The sexagesimal text is saved, then shown as decimal
    ''' degrees: the converter's value is multiplied by 15, e.g. 10.5 gives 157.5.
    ''' </summary>
    Private Sub RA_TB_MouseEnter(sender As Object, e As EventArgs) Handles RA_TB.MouseEnter
        Try
            If OpenInEditMode = True Then Exit Sub
            If Not ((FormStatus <> eFormStatus.AAVSOChartLoadCompleted) AndAlso (FormStatus <> eFormStatus.FitsImageLoadCompleted)) OrElse (FormStatus = eFormStatus.StarIdentificationCompleted) Then
                originalRAValue = RA_TB.Text
                RA_TB.Text = CDbl(RAorDECsexagesimalTodegrees(originalRAValue)) * 15
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Restores the saved text under the same status test as MouseEnter. IsSomething skips the
    ''' restore when MouseEnter never stored a value.
    ''' </summary>
    Private Sub RA_TB_MouseLeave(sender As Object, e As EventArgs) Handles RA_TB.MouseLeave
        If OpenInEditMode = True Then Exit Sub
        If IsSomething(originalRAValue) Then
            If Not ((FormStatus <> eFormStatus.AAVSOChartLoadCompleted) AndAlso (FormStatus <> eFormStatus.FitsImageLoadCompleted)) OrElse (FormStatus = eFormStatus.StarIdentificationCompleted) Then RA_TB.Text = originalRAValue
        End If
    End Sub

    Private Sub DEC_TB_Leave(sender As Object, e As EventArgs) Handles DEC_TB.Leave
        Try
            If IsValidDMSString(DEC_TB.Text) Then
                DEC_TB.Text = PrettyPrintDeg(DEC_TB.Text, True, 2)
                If (IsValidHMSString(RA_TB.Text)) AndAlso (StarName_TB.Text <> "") Then
                    FormStatus = eFormStatus.StarIdentificationCompleted
                    UpdateForm()
                End If
            Else
                DEC_TB.Text = ""
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Dec is already in degrees, so the converted value is shown without the factor of 15. If
    ''' conversion throws, the box keeps its text.
    ''' </summary>
    Private Sub DEC_TB_MouseEnter(sender As Object, e As EventArgs) Handles DEC_TB.MouseEnter
        Try
            If OpenInEditMode = True Then Exit Sub
            If Not ((FormStatus <> eFormStatus.AAVSOChartLoadCompleted) AndAlso (FormStatus <> eFormStatus.FitsImageLoadCompleted)) OrElse (FormStatus = eFormStatus.StarIdentificationCompleted) Then
                originalDECValue = DEC_TB.Text
                DEC_TB.Text = RAorDECsexagesimalTodegrees(originalDECValue)
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' The restore mirrors RA_TB_MouseLeave: the same edit-mode exit, status test and guard on the
    ''' saved value.
    ''' </summary>
    Private Sub DEC_TB_MouseLeave(sender As Object, e As EventArgs) Handles DEC_TB.MouseLeave
        If OpenInEditMode = True Then Exit Sub
        If IsSomething(originalDECValue) Then
            If Not ((FormStatus <> eFormStatus.AAVSOChartLoadCompleted) AndAlso (FormStatus <> eFormStatus.FitsImageLoadCompleted)) OrElse (FormStatus = eFormStatus.StarIdentificationCompleted) Then
                DEC_TB.Text = originalDECValue
            End If
        End If
    End Sub

    ''' <summary>
    ''' Any non-numeric B-V entry, including an empty box, becomes "0".
    ''' </summary>
    Private Sub TargetStarBmV_TB_Leave(sender As Object, e As EventArgs) Handles TargetStarBmV_TB.Leave
        If Not IsNumeric(TargetStarBmV_TB.Text) Then TargetStarBmV_TB.Text = "0"
    End Sub


    ''' <summary>
    ''' Each cycle sets the blink flag, repaints, and pumps messages with DoEvents so the repaint
    ''' happens before Sleep blocks the UI thread. The three cycles keep the form busy for about 3
    ''' seconds.
    ''' </summary>
    Private Sub TargetStar_Blink_PB_Click(sender As Object, e As EventArgs) Handles TargetStar_Blink_PB.Click

        For i As Integer = 1 To 3 'blink three times
            TargetStarBlinkingMode = True
            Image_PB_Invalidate()
            Application.DoEvents()
            Sleep(500) '0.5s
            TargetStarBlinkingMode = False
            Image_PB_Invalidate()
            Application.DoEvents()
            Sleep(500) '0.5s
        Next

    End Sub

End Class
