' Turns each line of a target-star photometry report into one row of an Excel worksheet, then
' writes all rows with a single range assignment starting at the shared Row position.
' WriteObservations_Contents runs inside a BackgroundWorker DoWork handler and builds each row as
' a list of formatted values: file, target, time, target magnitude and error, star magnitudes,
' filter, status, image figures, instrumental magnitudes and magnitude errors. It marks each row
' OK or NOK from a running problem message. It also refills class-level value lists with per-line
' numbers, recording Double.NaN where a value is invalid. After the bulk write, FormatColumnRange
' applies a number format to every column that held a valid value, and PlotRangeStartRow and
' PlotRangeEndRow bracket the rows written.
Option Compare Text
Option Explicit On
Imports Microsoft.Office.Interop
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.ComponentModel


Partial Public Class ExcelReport
    Inherits BaseReport

    'these are for the untransformed columns of the transform=true report

    ''' <summary>
    ''' writes the single line contents in mStarReport. 
    ''' </summary>
    ''' <remarks></remarks>
    Private Function WriteObservations_Contents(ByVal mStarReport As ReportingEngine.TargetStarReport,
                                                ByVal mCreateReportsBGW As BackgroundWorker,
                                                ByVal e As System.ComponentModel.DoWorkEventArgs) As Boolean

        ' Column number of the status cell. It stays 0 until the first line has been laid out, and
        ' the problem message goes in the column after it.
        Dim StatusColumn As Int16

        ' Cancellation (Exit Try) and any exception both leave without reaching Return True, so
        ' the caller then gets False.
        Try
            ' Read only at the SNRb column, to learn which ensemble option is selected.
            Dim args As PhotometryForm.VariablesToBePassedToCreateReportsBGW = e.Argument

            ' Each format string is used twice: FormatValue uses it for the cell text, and
            ' FormatColumnRange later applies the same string as the column's NumberFormat.
            Dim JDFormatString As String = Base.BuildTimeFormatString(mGlobalVars.PM)
            Dim DoubleFormatString As String = Base.BuildMagFormatString(mGlobalVars.PM)
            Dim SNRFormatString As String = Base.BuildFormatString(1)
            Dim FWHMFormatString As String = Base.BuildFormatString(2)
            Dim AirmassFormatString As String = Base.BuildFormatString(3)
            Dim MagErrFormatString As String = Base.BuildFormatString(4)

            ' Each set gathers 1-based column numbers that received at least one valid value, and
            ' the HashSet keeps a column once even though every line adds it again. The names
            ' group columns by number format rather than content; for example, exposure time lands
            ' in SNRColumns and sky brightness in EccentricityColumns.
            Dim ApertureColumns As New HashSet(Of Short)
            Dim SNRColumns As New HashSet(Of Short)
            Dim EccentricityColumns As New HashSet(Of Short)
            Dim FWHMColumns As New HashSet(Of Short)
            Dim AirmassColumns As New HashSet(Of Short)
            Dim MagErrColumns As New HashSet(Of Short)

            ' The first sheet row of this report, used as the top of the bulk write and of every
            ' column format range.
            PlotRangeStartRow = Row


            'saving the data in a List before copying into EXCEL makes it a lot faster
            Dim DataList As New List(Of Object())

            ' Clearing these class-level lists first means that after the call they hold only this
            ' report's values. Entries are appended in line order, and per-star entries are (star
            ' index, value) pairs.
            TargetMagErrValues.Clear()
            RefMagValues.Clear()
            CheckMagValues.Clear()
            CompMagValues.Clear()
            MasterSNRValues.Clear()
            RefInstrMagValues.Clear()
            RefInstrMagErrValues.Clear()
            CheckInstrMagValues.Clear()
            CheckInstrMagErrValues.Clear()
            CompInstrMagValues.Clear()
            CompInstrMagErrValues.Clear()

            UntrfRefMagValues.Clear()
            UntrfCheckMagValues.Clear()
            UntrfCompMagValues.Clear()

            ' One iteration builds one complete row in LineContents and advances Row by one.
            For Each L As ReportingEngine.ReportLineInfo In mStarReport.mReportLines


                ' check for cancellation whenever you can in this BGW.DoWork subroutine
                If mCreateReportsBGW.CancellationPending Then
                    ' Exit Try jumps past the Catch to the end of the function, so nothing is
                    ' written to the sheet and the value lists stay partly filled.
                    e.Cancel = True
                    Exit Try
                    '
                End If

                ' Any assignment to BadRow makes the row NOK, and when several problems occur the
                ' last message written wins.
                Dim BadRow As String = ""
                Dim LineContents As New List(Of Object)

                'STATUS

                If ErrorStatusInLine(L, BadRow) AndAlso StatusColumn > 0 Then
                    ' Runs only from the second line on, because StatusColumn is set during the
                    ' first line's layout. ErrorStatusInLine is still evaluated for every line,
                    ' since it comes first in the AndAlso.
                    WS.Cells(Row, StatusColumn).Value = "NOK"
                End If
                'FILE
                LineContents.Add(Path.GetFileName(L.FitsFileName))

                'TARGET
                LineContents.Add(mStarReport.TargetName)

                'JD
                Select Case mStarReport.mGlobalReportInfo.JDType
                    ' If JDType matched none of these cases, no time column would be added and
                    ' every later column would shift one place left.
                    Case ReportingEngine.eJDType.JD
                        LineContents.Add(FormatValue(L.JDMidExp, JDFormatString))
                    Case ReportingEngine.eJDType.HJD
                        LineContents.Add(FormatValue(L.HJDMidExp, JDFormatString))
                    Case ReportingEngine.eJDType.BJD
                        LineContents.Add(FormatValue(L.BJDMidExp, JDFormatString))
                End Select
                ' Column 3 holds the time, and the FWHMColumns loop formats it with
                ' JDFormatString.
                FWHMColumns.Add(3)

                ' A fainter-than line shows the limiting magnitude as an upper bound with "na" as
                ' its error, so it still fills exactly the two columns 4 and 5.
                If L.FainterThan Then 'fainter - target
                    If Base.InvalidDouble(L.LimMag) Then
                        BadRow = "Limiting mag calculation failed"
                        LineContents.Add("Invalid")
                    Else
                        ' For example, 14.567 is rounded to 14.57 before the padding and the "<"
                        ' prefix.
                        LineContents.Add("<" & Base.AddTrailingZeroesFrac(System.Math.Round(L.LimMag, 2), 2))
                    End If
                    LineContents.Add("na")
                Else
                    If Base.InvalidDouble(L.TargetMag) Then
                        BadRow = "Invalid Target Mag"
                        LineContents.Add("Invalid")
                        LineContents.Add("Invalid")
                    Else
                        ' A transformed report needs both the raw and the transformed target
                        ' magnitude to be valid.
                        If TransformedMagsReport AndAlso Base.InvalidDouble(L.TargetTrfMag) Then
                            BadRow = "Transformation Correction not possible"
                            LineContents.Add("Invalid")
                            LineContents.Add("Invalid")
                        Else
                            If TransformedMagsReport Then

                                LineContents.Add(FormatValue(L.TargetTrfMag, DoubleFormatString))
                            Else
                                LineContents.Add(FormatValue(L.TargetMag, DoubleFormatString))
                            End If
                            ' NaN > 1.0 is False, so a NaN error falls through to the
                            ' InvalidDouble test. A finite error such as 1.3 is rejected here,
                            ' while exactly 1.0 passes.
                            If L.TargetMagError > 1.0 Then
                                BadRow = "Target MagErr >= 1.0"
                                LineContents.Add("Invalid")
                                TargetMagErrValues.Add(Double.NaN)
                            ElseIf Base.InvalidDouble(L.TargetMagError) Then
                                BadRow = "Invalid Target MagErr"
                                LineContents.Add("Invalid")
                                TargetMagErrValues.Add(Double.NaN)
                            Else
                                LineContents.Add(FormatValue(L.TargetMagError, DoubleFormatString))
                                TargetMagErrValues.Add(L.TargetMagError)
                            End If
                        End If
                    End If
                End If
                ' Columns 4 and 5 are formatted as magnitudes even when a fainter-than line has
                ' put text in them.
                ApertureColumns.Add(4)
                ApertureColumns.Add(5)



                ' Five fixed columns come first, so star columns start at 6. After each field
                ' GlobalCol equals LineContents.Count + 1, which keeps the format sets aligned
                ' with the row.
                Dim GlobalCol As Int16 = 6
                '----STARS
                'REFSTARS
                Dim IR As Int16 = 0
                For Each star As ReportingEngine.cPhotometricStar In mStarReport.mGlobalReportInfo.RefStars

                    IR += 1
                    ' An index past the end of RefsMag lands in this Catch, which writes "Invalid"
                    ' but appends no RefMagValues entry.
                    Try
                        If Base.InvalidDouble(L.RefsMag(IR - 1)) Then
                            BadRow = "Invalid RefStar Mag"
                            LineContents.Add("Invalid")
                            RefMagValues.Add((IR - 1, Double.NaN))

                        Else
                            If TransformedMagsReport AndAlso Base.InvalidDouble(L.RefsTrfMag(IR - 1)) Then
                                BadRow = "Transformation Correction not possible"
                                LineContents.Add("Invalid")
                                RefMagValues.Add((IR - 1, Double.NaN))
                            Else
                                If TransformedMagsReport Then
                                    LineContents.Add(FormatValue(L.RefsTrfMag(IR - 1), DoubleFormatString))
                                    RefMagValues.Add((IR - 1, L.RefsTrfMag(IR - 1)))
                                    ApertureColumns.Add(GlobalCol)
                                Else
                                    LineContents.Add(FormatValue(L.RefsMag(IR - 1), DoubleFormatString))
                                    RefMagValues.Add((IR - 1, L.RefsMag(IR - 1)))
                                    ApertureColumns.Add(GlobalCol)
                                End If
                            End If
                        End If

                    Catch ex As Exception
                        BadRow = "Invalid RefStar Mag"
                        LineContents.Add("Invalid")
                    End Try
                    GlobalCol += 1
                Next

                'CHECKSTAR
                If Base.InvalidDouble(L.CheckMag) Then
                    BadRow = "Invalid CheckStar Mag"
                    LineContents.Add("Invalid")
                Else
                    ' As with the target, a transformed report requires a valid transformed check
                    ' magnitude as well as the raw one.
                    If TransformedMagsReport AndAlso Base.InvalidDouble(L.CheckTrfMag) Then
                        BadRow = "Transformation Correction not possible"
                        LineContents.Add("Invalid")
                        CheckMagValues.Add(Double.NaN)
                    Else
                        If TransformedMagsReport Then
                            LineContents.Add(FormatValue(L.CheckTrfMag, DoubleFormatString))
                            CheckMagValues.Add(L.CheckTrfMag)
                            ApertureColumns.Add(GlobalCol)
                        Else
                            LineContents.Add(FormatValue(L.CheckMag, DoubleFormatString))
                            CheckMagValues.Add(L.CheckMag)
                            ApertureColumns.Add(GlobalCol)
                        End If
                    End If
                End If

                GlobalCol += 1
                'COMPSTARS
                Dim IC As Int16 = 0
                For Each star As ReportingEngine.cPhotometricStar In mStarReport.mGlobalReportInfo.CompStars
                    IC += 1

                    ' The bounds and Nothing tests come first, so when IC - 1 is past the end of
                    ' CompsMag, OrElse stops before CompsMag is indexed. An invalid comparison
                    ' magnitude does not set BadRow.
                    If Not (IC - 1 < L.CompsMag.Count AndAlso Not IsNothing(L.CompsMag(IC - 1))) OrElse Base.InvalidDouble(L.CompsMag(IC - 1)) Then
                        LineContents.Add("Invalid")
                        CompMagValues.Add((IC - 1, Double.NaN))
                    Else
                        If TransformedMagsReport AndAlso Base.InvalidDouble(L.CompsTrfMag(IC - 1)) Then
                            BadRow = "Transformation Correction not possible"
                            LineContents.Add("Invalid")
                            CompMagValues.Add((IC - 1, Double.NaN))
                        Else
                            If TransformedMagsReport Then
                                LineContents.Add(FormatValue(L.CompsTrfMag(IC - 1), DoubleFormatString))
                                CompMagValues.Add((IC - 1, L.CompsTrfMag(IC - 1)))
                                ApertureColumns.Add(GlobalCol)
                            Else
                                LineContents.Add(FormatValue(L.CompsMag(IC - 1), DoubleFormatString))
                                CompMagValues.Add((IC - 1, L.CompsMag(IC - 1)))
                                ApertureColumns.Add(GlobalCol)
                            End If
                        End If
                    End If
                    GlobalCol += 1
                Next

                ' The line object's Filter is changed in place. With BayerSplitFile set and an
                ' untransformed report, R, V and B become TR, TG and TB; a name that is already
                ' mapped matches none of these, so repeated calls leave it unchanged.
                If mStarReport.mGlobalReportInfo.BayerSplitFile AndAlso Not TransformedMagsReport Then
                    If L.Filter = "R" Then
                        L.Filter = "TR"
                    ElseIf L.Filter = "V" Then
                        L.Filter = "TG"
                    ElseIf L.Filter = "B" Then
                        L.Filter = "TB"
                    End If
                End If

                ' Option Compare Text makes these comparisons case-insensitive, so "clear" or "r"
                ' also match.
                If L.Filter = "Clear" Then L.Filter = "CV"
                LineContents.Add(L.Filter)
                GlobalCol += 1

                'APTYPE
                LineContents.Add("")
                ' The empty APTYPE slot is later overwritten with OK or NOK, and the empty scale
                ' slot after it receives the BadRow message.
                StatusColumn = GlobalCol
                GlobalCol += 1
                'SCALE ARCSEC/PIX
                LineContents.Add("")
                GlobalCol += 1
                'XC
                LineContents.Add(Math.Round(L.TargetPosX, 0))
                GlobalCol += 1
                'YC
                LineContents.Add(Math.Round(L.TargetPosY, 0))
                GlobalCol += 1
                'SNRe
                If Base.InvalidDouble(L.TargetSNR) Then
                    BadRow = "Invalid SNR value"
                    LineContents.Add("invalid")
                Else
                    LineContents.Add(FormatValue(L.TargetSNR, SNRFormatString))
                    SNRColumns.Add(GlobalCol)
                End If
                GlobalCol += 1
                'SNRb
                If Base.InvalidDouble(L.MasterSNR) Then
                    ' When an ensemble mean or weighted mean is selected, a missing master SNR is
                    ' expected: the cell is labelled, BadRow is left alone, and NaN is still
                    ' recorded.
                    If args.PM.MainLevel.EnsembleWMeanRBChecked Then
                        LineContents.Add("Ensemble WMean")
                        MasterSNRValues.Add(Double.NaN)
                    ElseIf args.PM.MainLevel.EnsembleMeanRBChecked Then
                        LineContents.Add("Ensemble Mean")
                        MasterSNRValues.Add(Double.NaN)
                    Else
                        BadRow = "Invalid Master SNR value"
                        LineContents.Add("Invalid")
                        MasterSNRValues.Add(Double.NaN)
                    End If
                Else
                    LineContents.Add(FormatValue(L.MasterSNR, SNRFormatString))
                    MasterSNRValues.Add(L.MasterSNR)
                    SNRColumns.Add(GlobalCol)
                End If
                GlobalCol += 1
                'ZeroPointError
                If Base.InvalidDouble(L.ZeroPointError) Then
                    BadRow = "Invalid Zero Point Error value"
                    LineContents.Add("Invalid")
                Else
                    LineContents.Add(FormatValue(L.ZeroPointError, MagErrFormatString))
                    MagErrColumns.Add(GlobalCol)
                End If
                GlobalCol += 1
                'ECC
                If Base.InvalidDouble(L.Flatness) Then
                    BadRow = "Invalid Eccentricity value"
                    LineContents.Add("Invalid")
                Else
                    LineContents.Add(FormatValue(L.Flatness, FWHMFormatString))
                    EccentricityColumns.Add(GlobalCol)
                End If
                GlobalCol += 1
                'FWHM
                Dim FWHMe As Double = 0.0

                If Base.InvalidDouble(L.FWHM) Then
                    BadRow = "Invalid FWHM value"
                    LineContents.Add("Invalid")

                ElseIf L.FWHM = 0.0 Then
                    LineContents.Add("na")
                Else
                    LineContents.Add(FormatValue(L.FWHM, FWHMFormatString))
                    EccentricityColumns.Add(GlobalCol)
                    FWHMe = L.FWHM
                End If
                GlobalCol += 1
                'Ste
                If mStarReport.mGlobalReportInfo.Aperture.Pixels = -1.0 Then
                    If Not FWHMe = 0.0 Then
                        LineContents.Add(FormatValue(L.FWHM * mStarReport.mGlobalReportInfo.ApertureFWHMfactor / mStarReport.mGlobalReportInfo.ImageScaleArcSecPix, FWHMFormatString))
                        EccentricityColumns.Add(GlobalCol)
                    Else
                        BadRow = "Invalid Star aperture value"
                        LineContents.Add("Invalid")
                    End If
                Else
                    If Base.InvalidDouble(mStarReport.mGlobalReportInfo.Aperture.Pixels) Then
                        BadRow = "Invalid Star aperture value"
                        LineContents.Add("Invalid")
                    Else
                        LineContents.Add(FormatValue(mStarReport.mGlobalReportInfo.Aperture.Pixels, FWHMFormatString))
                        EccentricityColumns.Add(GlobalCol)
                    End If
                End If
                GlobalCol += 1

                'AIRMASS
                If Base.InvalidDouble(L.Airmass) Then
                    BadRow = "Invalid Airmass value"
                    LineContents.Add("Invalid")
                Else
                    LineContents.Add(FormatValue(L.Airmass, AirmassFormatString))
                    AirmassColumns.Add(GlobalCol)
                End If
                GlobalCol += 1
                'EXPOSURE TIME
                If Base.InvalidDouble(L.ExpTime) Then
                    BadRow = "Invalid Exposure time value"
                    LineContents.Add("Invalid")
                Else
                    LineContents.Add(FormatValue(L.ExpTime, SNRFormatString))
                    SNRColumns.Add(GlobalCol)
                End If
                GlobalCol += 1
                'SKY BRIGHTNESS
                If Base.InvalidDouble(L.SkyBrightness) Then
                    BadRow = "Invalid Sky brightness value"
                    LineContents.Add("Invalid")
                Else
                    LineContents.Add(FormatValue(L.SkyBrightness, FWHMFormatString))
                    EccentricityColumns.Add(GlobalCol)
                End If
                GlobalCol += 1
                'LIMMAG
                If Base.InvalidDouble(L.LimMag) Then
                    BadRow = "Invalid Limiting mag value"
                    LineContents.Add("Invalid")
                Else
                    LineContents.Add(FormatValue(L.LimMag, FWHMFormatString))
                    EccentricityColumns.Add(GlobalCol)
                End If
                GlobalCol += 1

                '-----TARGET INSTRMAG
                If Base.InvalidDouble(L.TargetInstrMag) Then
                    BadRow = "Invalid TargetStar Instr mag"
                    LineContents.Add("Invalid")
                Else
                    LineContents.Add(FormatValue(L.TargetInstrMag, DoubleFormatString))
                    ApertureColumns.Add(GlobalCol)
                End If
                GlobalCol += 1
                '-----REFSTAR INSTRMAG
                IR = 0
                For Each star As ReportingEngine.cPhotometricStar In mStarReport.mGlobalReportInfo.RefStars
                    IR += 1
                    ' This loop's Catch appends NaN, so RefInstrMagValues gets one entry per
                    ' reference star for every line.
                    Try
                        If Base.InvalidDouble(L.RefsInstrMag(IR - 1)) Then
                            BadRow = "Invalid RefStar Instr mag"
                            LineContents.Add("Invalid")
                            RefInstrMagValues.Add((IR - 1, Double.NaN))
                        Else
                            LineContents.Add(FormatValue(L.RefsInstrMag(IR - 1), DoubleFormatString))
                            RefInstrMagValues.Add((IR - 1, L.RefsInstrMag(IR - 1)))
                            ApertureColumns.Add(GlobalCol)
                        End If
                    Catch ex As Exception
                        BadRow = "Invalid RefStar Instr mag"
                        LineContents.Add("Invalid")
                        RefInstrMagValues.Add((IR - 1, Double.NaN))
                    End Try
                    GlobalCol += 1
                Next

                '------CHECKSTAR INSTRMAG
                If Base.InvalidDouble(L.CheckInstrMag) Then
                    BadRow = "Invalid CheckStar Instr mag"
                    LineContents.Add("Invalid")
                    CheckInstrMagValues.Add(Double.NaN)
                Else
                    LineContents.Add(FormatValue(L.CheckInstrMag, DoubleFormatString))
                    CheckInstrMagValues.Add(L.CheckInstrMag)
                    ApertureColumns.Add(GlobalCol)
                End If
                GlobalCol += 1

                '-------COMPSTRS INSTRMAG
                IC = 0
                For Each star As ReportingEngine.cPhotometricStar In mStarReport.mGlobalReportInfo.CompStars
                    IC += 1
                    ' The bounds test uses the count and entry of CompsMag but reads
                    ' CompsInstrMag. If CompsInstrMag were shorter, the read would throw to the
                    ' outer Catch and abort the whole report.
                    If Not (IC - 1 < L.CompsMag.Count AndAlso Not IsNothing(L.CompsMag(IC - 1))) OrElse Base.InvalidDouble(L.CompsInstrMag(IC - 1)) Then
                        LineContents.Add("Invalid")
                        CompInstrMagValues.Add((IC - 1, Double.NaN))
                    Else
                        LineContents.Add(FormatValue(L.CompsInstrMag(IC - 1), DoubleFormatString))
                        CompInstrMagValues.Add((IC - 1, L.CompsInstrMag(IC - 1)))
                        ApertureColumns.Add(GlobalCol)
                    End If
                    GlobalCol += 1
                Next

                ' Only problems recorded up to this point decide the status; BadRow assignments in
                ' the sections below do not reach the row.
                If BadRow = "" Then
                    LineContents.Item(StatusColumn - 1) = "OK"
                Else
                    LineContents.Item(StatusColumn - 1) = "NOK"
                    LineContents.Item(StatusColumn) = BadRow
                End If

                ' These extra columns (group, then the untransformed target, reference, check and
                ' comparison magnitudes) appear only in transformed reports, so the error columns
                ' that follow sit further right.
                If TransformedMagsReport Then
                    LineContents.Add(L.Group)

                    '-------Untransformed Tgt Mag
                    GlobalCol += 1

                    LineContents.Add(FormatValue(L.TargetMag, DoubleFormatString))
                    ApertureColumns.Add(GlobalCol)
                    GlobalCol += 1

                    '-------Untransformed RefStars Mag
                    For i = 0 To mStarReport.mGlobalReportInfo.RefStars.Count - 1
                        ' Testing the count first keeps a short RefsMag from being indexed out of
                        ' range.
                        If i >= L.RefsMag.Count OrElse Base.InvalidDouble(L.RefsMag(i)) Then
                            BadRow = "Invalid RefStar Mag"
                            LineContents.Add("Invalid")
                            UntrfRefMagValues.Add((i, Double.NaN))
                        Else
                            LineContents.Add(FormatValue(L.RefsMag(i), DoubleFormatString))
                            UntrfRefMagValues.Add((i, L.RefsMag(i)))
                            ApertureColumns.Add(GlobalCol)
                        End If
                        GlobalCol += 1
                    Next

                    '-------Untransformed CheckStar Mag
                    If Base.InvalidDouble(L.CheckMag) Then
                        BadRow = "Invalid CheckStar Mag"
                        LineContents.Add("Invalid")
                        UntrfCheckMagValues.Add(Double.NaN)
                    Else
                        LineContents.Add(FormatValue(L.CheckMag, DoubleFormatString))
                        UntrfCheckMagValues.Add(L.CheckMag)
                        ApertureColumns.Add(GlobalCol)
                    End If
                    GlobalCol += 1
                    '-------Untransformed CompStars Mag
                    For i = 0 To mStarReport.mGlobalReportInfo.CompStars.Count - 1
                        If i >= L.CompsMag.Count OrElse Base.InvalidDouble(L.CompsMag(i)) Then
                            BadRow = "Invalid CompStar Mag"
                            LineContents.Add("Invalid")
                            UntrfCompMagValues.Add((i, Double.NaN))
                        Else
                            LineContents.Add(FormatValue(L.CompsMag(i), DoubleFormatString))
                            UntrfCompMagValues.Add((i, L.CompsMag(i)))
                            ApertureColumns.Add(GlobalCol)
                        End If
                        GlobalCol += 1
                    Next
                End If
                '-------RefsMagErr
                For i As Integer = 0 To mStarReport.mGlobalReportInfo.RefStars.Count - 1
                    If i >= L.RefsMagError.Count OrElse Base.InvalidDouble(L.RefsMagError(i)) Then
                        BadRow = "Invalid RefStar MagErr"
                        LineContents.Add("Invalid")
                        RefInstrMagErrValues.Add((i, Double.NaN))
                    Else
                        LineContents.Add(FormatValue(L.RefsMagError(i), DoubleFormatString))
                        RefInstrMagErrValues.Add((i, L.RefsMagError(i)))
                        ApertureColumns.Add(GlobalCol)
                    End If
                    GlobalCol += 1
                Next
                '-------CheckMagErr
                If Base.InvalidDouble(L.CheckMagError) Then
                    BadRow = "Invalid CheckStar MagErr"
                    LineContents.Add("Invalid")
                    CheckInstrMagErrValues.Add(Double.NaN)
                Else
                    LineContents.Add(FormatValue(L.CheckMagError, DoubleFormatString))
                    CheckInstrMagErrValues.Add(L.CheckMagError)
                    ApertureColumns.Add(GlobalCol)
                End If
                GlobalCol += 1
                '-------CompsMagErr
                For i As Integer = 0 To mStarReport.mGlobalReportInfo.CompStars.Count - 1
                    If i >= L.CompsMagError.Count OrElse Base.InvalidDouble(L.CompsMagError(i)) Then
                        BadRow = "Invalid CompStar MagErr"
                        LineContents.Add("Invalid")
                        CompInstrMagErrValues.Add((i, Double.NaN))
                    Else
                        LineContents.Add(FormatValue(L.CompsMagError(i), DoubleFormatString))
                        CompInstrMagErrValues.Add((i, L.CompsMagError(i)))
                        ApertureColumns.Add(GlobalCol)
                    End If
                    GlobalCol += 1
                Next

                ' Row tracks the next free sheet row, so after the loop it is one past the last
                ' data row.
                Row += 1
                ' READY!
                DataList.Add(LineContents.ToArray)
            Next
            ' POST DATA VIA VBA OBJECT ARRAY TRICK http://stackoverflow.com/questions/6154418/how-to-write-array-to-excel-range

            Dim Nrows As Integer = DataList.Count
            ' Every row has the same length, because the star lists come from mGlobalReportInfo
            ' and each field adds exactly one value. With no report lines, Item(0) throws, the
            ' Catch swallows it and nothing is written.
            Dim Ncols As Integer = DataList.Item(0).Length

            ' A zero-based two-dimensional Object array can be assigned to Range.Value in one
            ' interop call, which is far faster than writing cell by cell.
            Dim LineArray(Nrows - 1, Ncols - 1) As Object
            For iRow As Integer = 0 To Nrows - 1
                For iCol As Integer = 0 To Ncols - 1
                    LineArray(iRow, iCol) = DataList.Item(iRow)(iCol)
                Next
            Next
            ' For example, a start row of 10 with 3 lines covers rows 10 to 12 and columns 1 to
            ' Ncols.
            Dim r As Excel.Range = WS.Range(WS.Cells(PlotRangeStartRow, 1), WS.Cells(PlotRangeStartRow + DataList.Count - 1, Ncols))

            ' This overwrites every cell in the block, including any status cells written directly
            ' during the loop.
            r.Value = LineArray
            Base.ReleaseComObject(r)


            'MAKE COLUMNS APPROPIATELY FORMATTED-------------
            For Each c As Int16 In FWHMColumns
                ' Each column is formatted once. If a column appeared in more than one set, the
                ' format applied by the later loop would win.
                FormatColumnRange(c, PlotRangeStartRow, PlotRangeStartRow + DataList.Count - 1, JDFormatString)
            Next
            For Each c As Int16 In ApertureColumns
                FormatColumnRange(c, PlotRangeStartRow, PlotRangeStartRow + DataList.Count - 1, DoubleFormatString)
            Next
            For Each c As Int16 In SNRColumns
                FormatColumnRange(c, PlotRangeStartRow, PlotRangeStartRow + DataList.Count - 1, SNRFormatString)
            Next
            For Each c As Int16 In EccentricityColumns
                FormatColumnRange(c, PlotRangeStartRow, PlotRangeStartRow + DataList.Count - 1, FWHMFormatString)
            Next
            For Each c As Int16 In AirmassColumns
                FormatColumnRange(c, PlotRangeStartRow, PlotRangeStartRow + DataList.Count - 1, AirmassFormatString)
            Next

            For Each c As Int16 In MagErrColumns
                FormatColumnRange(c, PlotRangeStartRow, PlotRangeStartRow + DataList.Count - 1, MagErrFormatString)
            Next


            ' Widens the column that holds the BadRow message.
            WS.Columns(StatusColumn + 1).ColumnWidth = 16

            ' This is one past the last written row, for example 13 when rows 10 to 12 were
            ' written.
            PlotRangeEndRow = Row
            Return True

        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Builds the range from its two corner cells and sets NumberFormat on the whole block at once.
    ''' </summary>
    Private Sub FormatColumnRange(ByVal Col As Int16, ByVal FirstRow As Integer, ByVal LastRow As Integer, ByVal FormatString As String)
        Dim c1 As Excel.Range = WS.Cells(FirstRow, Col)
        Dim c2 As Excel.Range = WS.Cells(LastRow, Col)
        Dim rr As Excel.Range = WS.Range(c1, c2)
        rr.NumberFormat = FormatString
        ' Each interop object is held in a variable so that it can be passed to
        ' Base.ReleaseComObject, the range before the two cells it was built from.
        Base.ReleaseComObject(rr)
        Base.ReleaseComObject(c2)
        Base.ReleaseComObject(c1)
    End Sub


End Class
