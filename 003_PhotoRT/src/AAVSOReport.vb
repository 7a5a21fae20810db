' Writes one target star's photometry to a text file in the AAVSO extended format: a block of '#'
' header lines, then one comma-separated observation line per usable measurement. GenerateReport
' opens the file, calls WriteHeader and then WriteObsLines, and closes the writer whichever way it
' exits: a step fails, the background worker is cancelled, or an exception is caught. The
' TransformedMagsReport field is set in GenerateReport from the report type. It steers
' WriteObsLines between transformed and raw magnitudes and sets the TRANS and GROUP columns.
' Option Compare Text makes the '=' and Select Case string tests below case-insensitive, including
' the tests on filter names.
Option Compare Text

Imports System.ComponentModel
Imports System.IO

Public Class AAVSOReport
    Inherits BaseReport

    ''' <summary>
    ''' Separator between the columns of each observation line; it is also written into the #DELIM
    ''' header line, so the file declares its own delimiter.
    ''' </summary>
    Private AAVSODelimiter As String = ","

    ''' <summary>
    ''' Set to True by GenerateReport for the 'AAVSO TransCorr' report type; WriteObsLines reads it
    ''' for the MAG, TRANS, KMAG and GROUP columns and for the DSLR filter renaming.
    ''' </summary>
    Private TransformedMagsReport As Boolean = False

    '********************************************************************************************
    '
    ' GenerateReport()
    '
    Public Overrides Function GenerateReport( _
                ByVal mStarReport As ReportingEngine.TargetStarReport, _
                ByVal ReportType As String, ByVal Logger As Logger, _
                ByVal mGlobalVars As PhotometryForm.VariablesToBePassedToCreateReportsBGW, _
                ByVal mCreateReportsBGW As BackgroundWorker, _
                ByVal e As System.ComponentModel.DoWorkEventArgs, _
                Optional ByVal NbrReports As Integer = 0) As Boolean

        ' Returns True only when the header and the observation lines have both been written; a
        ' failure or a cancellation gives False. The writer starts as Nothing so the Catch block
        ' can try to close it, and if the file never opened, that Close fails inside its own empty
        ' Try and False is still returned.
        Dim ReportWriter As StreamWriter = Nothing
        Try
            WaitCursor(True)

            ' The test is case-insensitive under Option Compare Text; any other report type leaves
            ' the field as it was.
            If ReportType = "AAVSO TransCorr" Then TransformedMagsReport = True

            Dim ReportName As String = Nothing
            ReportName = BuildReportFileName("AAVSO", ReportType, mStarReport, mGlobalVars)

            ' False omits the UTF-8 byte-order mark, so the file begins exactly with
            ' '#TYPE=EXTENDED'.
            Dim encoding As New Text.UTF8Encoding(False)
            ' The False argument overwrites any existing file of the same name instead of
            ' appending to it.
            ReportWriter = My.Computer.FileSystem.OpenTextFileWriter(ReportName, False, encoding)

            If Not WriteHeader(mStarReport, ReportWriter, Logger) Then
                WaitCursor(False)
                ReportWriter.Close()
                Return False
            End If

            ' Cancellation is checked between header and body; Exit Function then returns the
            ' Boolean default, False, after the partial file is closed.
            If mCreateReportsBGW.CancellationPending = True Then
                e.Cancel = True
                WaitCursor(False)
                ReportWriter.Close()
                Exit Function
            End If

            ' WriteObsLines returns False both on an error and when it sees a cancellation
            ' request, in which case it has already set e.Cancel.
            If Not WriteObsLines(mStarReport, ReportWriter, Logger, mGlobalVars, mCreateReportsBGW, e) Then
                WaitCursor(False)
                ReportWriter.Close()
                Return False
            End If

            ReportWriter.Close()

            WaitCursor(False)
            Return True

        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "Unexpected error in AAVSOReport GenerateReport: " & ex.Message, Nothing)
            WaitCursor(False)
            Try
                ReportWriter.Close()
            Catch ex2 As Exception
            End Try
            Return False
        End Try


    End Function

    '********************************************************************************************
    '
    ' WriteHeader()
    '
    Public Overrides Function WriteHeader(ByVal mStarReport As ReportingEngine.TargetStarReport, _
      ByVal ReportWriter As StreamWriter, ByVal Logger As Logger) As Boolean

        ' Writes the header lines in a fixed order and ends with the column-title line. Returns
        ' False, after logging, if any step throws.
        Try
            Dim OutputString As String

            OutputString = "#TYPE=EXTENDED"
            ReportWriter.WriteLine(OutputString)

            OutputString = "#OBSCODE=" & mStarReport.mGlobalReportInfo.Observer.AAVSOInitials
            ReportWriter.WriteLine(OutputString)

            OutputString = "#SOFTWARE=" & mStarReport.mGlobalReportInfo.PhoransoVersion
            ReportWriter.WriteLine(OutputString)

            OutputString = "#DELIM=" & AAVSODelimiter
            ReportWriter.WriteLine(OutputString)

            ' A JDType outside these three writes no #DATE line at all.
            Select Case mStarReport.mGlobalReportInfo.JDType
                Case ReportingEngine.eJDType.JD
                    OutputString = "#DATE=JD"
                    ReportWriter.WriteLine(OutputString)
                Case ReportingEngine.eJDType.HJD
                    OutputString = "#DATE=HJD"
                    ReportWriter.WriteLine(OutputString)
                Case ReportingEngine.eJDType.BJD
                    OutputString = "#DATE=BJD"
                    ReportWriter.WriteLine(OutputString)
            End Select

            ' Bayer-split images are reported with OBSTYPE DSLR, all others as CCD.
            If mStarReport.mGlobalReportInfo.BayerSplitFile Then
                OutputString = "#OBSTYPE=DSLR"
            Else
                OutputString = "#OBSTYPE=CCD"
            End If
            ReportWriter.WriteLine(OutputString)

            OutputString = "#Observer=" & mStarReport.mGlobalReportInfo.Observer.Name
            ReportWriter.WriteLine(OutputString)

            OutputString = "#Observer Latitude=" & _
                    DelimitRADecStringBySpaces(Hours_Double_To_HHMMSS_String(mStarReport.mGlobalReportInfo.Observer.Latitude, 1))
            ReportWriter.WriteLine(OutputString)

            OutputString = "#Observer Longitude=" & _
                    DelimitRADecStringBySpaces(Hours_Double_To_HHMMSS_String(mStarReport.mGlobalReportInfo.Observer.Longitude, 1))
            ReportWriter.WriteLine(OutputString)

            ' Ensemble mode is judged here from the first report line only: more than one
            ' reference magnitude means an ensemble. An empty mReportLines throws on index 0, so
            ' the header step fails and GenerateReport returns False.
            Dim ReportHasEnsemble As Boolean = mStarReport.mReportLines(0).RefsMag.Count > 1

            If ReportHasEnsemble Then
                OutputString = "#Ensemble Comps="
                For Each mPhotometricStar As ReportingEngine.cPhotometricStar In mStarReport.mGlobalReportInfo.RefStars
                    OutputString &= mPhotometricStar.PhotometricCatalogName & " " & _
                                    UCAC4IdConverter(mPhotometricStar.PhotometricCatalogID) & ", "
                Next
                ' Trim drops the trailing space left by the loop, so the last character passed on
                ' is its trailing comma.
                OutputString = StringRemoveLastChar(OutputString.Trim)
                ReportWriter.WriteLine(OutputString)
            End If

            ' WriteObsLines appends its fields in this same column order, with NOTES last.
            OutputString = "#NAME,DATE,MAG,MERR,FILT,TRANS,MTYPE,CNAME,CMAG,KNAME,KMAG,AIRMASS,GROUP,CHART,NOTES"
            ReportWriter.WriteLine(OutputString)

            Return True

        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "Unexpected error in AAVSOReport WriteHeader: " & ex.Message, Nothing)
            WaitCursor(False)
            Return False
        End Try

    End Function

    '********************************************************************************************
    '
    ' WriteObsLines()
    '
    Public Overrides Function WriteObsLines(ByVal mStarReport As ReportingEngine.TargetStarReport, _
        ByVal ReportWriter As StreamWriter, ByVal Logger As Logger, _
        ByVal mGlobalVars As PhotometryForm.VariablesToBePassedToCreateReportsBGW, _
        ByVal mCreateReportsBGW As BackgroundWorker, _
        ByVal e As System.ComponentModel.DoWorkEventArgs) As Boolean
        ' Each observation line is built in OutputLine and written only at the end of the
        ' iteration, so any Continue For drops that measurement entirely and never leaves a
        ' partial line in the file. Returns True even if every line was skipped.
        Try
            Dim OutputLine As String
            Dim ReportHasEnsemble As Boolean
            Dim isMissingData As Boolean = False
            ' Decimal places for DATE and for the magnitude fields come from the user's settings;
            ' the limiting magnitude uses a fixed 2 places and the airmass 3.
            Dim nbrTimeDecimals As Integer = mGlobalVars.PM.MainLevel.TimePrecision
            Dim nbrMagDecimals As Integer = mGlobalVars.PM.MainLevel.MagPrecision

            For Each mReportLineInfo As ReportingEngine.ReportLineInfo In mStarReport.mReportLines
                ' On cancellation e.Cancel is set and Exit Function returns False; GenerateReport
                ' then closes the writer.
                If mCreateReportsBGW.CancellationPending = True Then
                    e.Cancel = True
                    Exit Function
                End If

                If ErrorStatusInLine(mReportLineInfo) Then
                    Continue For
                End If

                ' Unlike the header, which uses the first line, ensemble mode here is decided per
                ' line from that line's own reference count.
                ReportHasEnsemble = mReportLineInfo.RefsMag.Count > 1

                OutputLine = mStarReport.TargetName & AAVSODelimiter

                Select Case mStarReport.mGlobalReportInfo.JDType
                    Case ReportingEngine.eJDType.JD
                        If mReportLineInfo.JDMidExp = 0 Then Continue For
                        ' A zero time for the chosen JD type drops the line; otherwise the time is
                        ' rounded, e.g. 2459000.123456 with 5 decimals becomes 2459000.12346.
                        OutputLine &= AddTrailingZeroesFrac(Math.Round(mReportLineInfo.JDMidExp, nbrTimeDecimals), nbrTimeDecimals) & AAVSODelimiter
                    Case ReportingEngine.eJDType.HJD
                        If mReportLineInfo.HJDMidExp = 0 Then Continue For
                        OutputLine &= AddTrailingZeroesFrac(Math.Round(mReportLineInfo.HJDMidExp, nbrTimeDecimals), nbrTimeDecimals) & AAVSODelimiter
                    Case ReportingEngine.eJDType.BJD
                        If mReportLineInfo.BJDMidExp = 0 Then Continue For
                        OutputLine &= AddTrailingZeroesFrac(Math.Round(mReportLineInfo.BJDMidExp, nbrTimeDecimals), nbrTimeDecimals) & AAVSODelimiter
                End Select

                ' Fainter-than lines report '<' plus the limiting magnitude to two decimals, e.g.
                ' 14.567 becomes '<14.57', with 'na' as MERR.
                If mReportLineInfo.FainterThan Then
                    If InvalidDouble(mReportLineInfo.LimMag) Then Continue For
                    OutputLine &= "<" & AddTrailingZeroesFrac(Math.Round(mReportLineInfo.LimMag, 2), 2) & AAVSODelimiter
                    OutputLine &= "na" & AAVSODelimiter
                Else
                    ' Measured lines are dropped when the error exceeds 1 mag or when the raw
                    ' magnitude or its error is invalid. This holds for transformed reports too,
                    ' which still print the raw TargetMagError as MERR.
                    If mReportLineInfo.TargetMagError > 1 Then Continue For
                    If InvalidDouble(mReportLineInfo.TargetMag) Then Continue For
                    If InvalidDouble(mReportLineInfo.TargetMagError) Then Continue For

                    If TransformedMagsReport Then
                        If InvalidDouble(mReportLineInfo.TargetTrfMag) Then Continue For
                        OutputLine &= AddTrailingZeroesFrac(Math.Round(mReportLineInfo.TargetTrfMag, nbrMagDecimals), nbrMagDecimals) & AAVSODelimiter
                    Else
                        OutputLine &= AddTrailingZeroesFrac(Math.Round(mReportLineInfo.TargetMag, nbrMagDecimals), nbrMagDecimals) & AAVSODelimiter
                    End If
                    OutputLine &= AddTrailingZeroesFrac(Math.Round(mReportLineInfo.TargetMagError, nbrMagDecimals), nbrMagDecimals) & AAVSODelimiter

                End If

                ' For Bayer-split images the filter code is rewritten: raw reports use TR/TG/TB,
                ' and transformed reports turn these back into R/V/B. The change is made on the
                ' report line itself, so the FILT column and the KREFMAG choice below both see the
                ' new code.
                If mStarReport.mGlobalReportInfo.BayerSplitFile Then
                    If Not TransformedMagsReport Then
                        If mReportLineInfo.Filter = "R" Then
                            mReportLineInfo.Filter = "TR"
                        ElseIf mReportLineInfo.Filter = "V" Then
                            mReportLineInfo.Filter = "TG"
                        ElseIf mReportLineInfo.Filter = "B" Then
                            mReportLineInfo.Filter = "TB"
                        End If
                    Else
                        If mReportLineInfo.Filter = "TR" Then
                            mReportLineInfo.Filter = "R"
                        ElseIf mReportLineInfo.Filter = "TG" Then
                            mReportLineInfo.Filter = "V"
                        ElseIf mReportLineInfo.Filter = "TB" Then
                            mReportLineInfo.Filter = "B"
                        End If
                    End If
                End If

                ' 'Clear' is reported as CV; under Option Compare Text, 'clear' or 'CLEAR' also
                ' match.
                If mReportLineInfo.Filter = "Clear" Then mReportLineInfo.Filter = "CV"

                OutputLine &= mReportLineInfo.Filter & AAVSODelimiter
                If TransformedMagsReport Then
                    OutputLine &= "YES" & AAVSODelimiter
                Else
                    OutputLine &= "NO" & AAVSODelimiter
                End If
                OutputLine &= "STD" & AAVSODelimiter

                ' An ensemble reports CNAME 'ENSEMBLE' and CMAG 'na'; otherwise the first
                ' reference star supplies the comparison name and its instrumental magnitude.
                If ReportHasEnsemble Then
                    OutputLine &= "ENSEMBLE" & AAVSODelimiter
                    OutputLine &= "na" & AAVSODelimiter
                Else
                    Dim CompStarID As String = mReportLineInfo.RefsNames(0)
                    If IsValidAUID(CompStarID) Then
                        ' AUIDs lose their first five characters; APASS and UCAC4 names get a
                        ' catalogue prefix and go through GetFirstNcharacters with a limit of 20.
                        OutputLine &= CompStarID.Substring(5) & AAVSODelimiter
                    ElseIf IsValidAPASSDR10id(CompStarID) Then
                        OutputLine &= GetFirstNcharacters(20, "APASS " & CompStarID) & AAVSODelimiter
                    ElseIf IsValidUCAC4id(CompStarID) Then
                        OutputLine &= GetFirstNcharacters(20, "UCAC4 " & UCAC4NameConverter(CompStarID)) & AAVSODelimiter
                    End If
                    ' An empty RefsInstrMag throws on index 0; the Catch turns that into a skipped
                    ' line rather than a failed report.
                    Try
                        If InvalidDouble(mReportLineInfo.RefsInstrMag(0)) Then Continue For
                    Catch ex As Exception
                        Continue For
                    End Try
                    OutputLine &= AddTrailingZeroesFrac(Math.Round(mReportLineInfo.RefsInstrMag(0), nbrMagDecimals), nbrMagDecimals) & AAVSODelimiter
                End If

                If IsValidAUID(mReportLineInfo.CheckName) Then
                    OutputLine &= mReportLineInfo.CheckName.Substring(5) & AAVSODelimiter
                ElseIf IsValidAPASSDR10id(mReportLineInfo.CheckName) Then
                    OutputLine &= GetFirstNcharacters(20, "APASS " & mReportLineInfo.CheckName) & AAVSODelimiter
                ElseIf IsValidUCAC4id(mReportLineInfo.CheckName) Then
                    OutputLine &= GetFirstNcharacters(20, UCAC4NameConverter(mReportLineInfo.CheckName)) & AAVSODelimiter
                End If
                ' An invalid check-star instrumental magnitude drops the line in both modes, even
                ' though ensemble lines print the check star's catalogue-based magnitude instead.
                If InvalidDouble(mReportLineInfo.CheckInstrMag) Then
                    Continue For
                End If

                ' In ensemble mode KMAG is the check star's transformed or raw magnitude,
                ' following the report type; with a single comparison star it is the check star's
                ' instrumental magnitude.
                If ReportHasEnsemble Then
                    If TransformedMagsReport Then
                        OutputLine &= AddTrailingZeroesFrac(Math.Round(mReportLineInfo.CheckTrfMag, nbrMagDecimals), nbrMagDecimals) & AAVSODelimiter
                    Else
                        OutputLine &= AddTrailingZeroesFrac(Math.Round(mReportLineInfo.CheckMag, nbrMagDecimals), nbrMagDecimals) & AAVSODelimiter
                    End If
                Else
                    OutputLine &= AddTrailingZeroesFrac(Math.Round(mReportLineInfo.CheckInstrMag, nbrMagDecimals), nbrMagDecimals) & AAVSODelimiter
                End If

                ' Airmass is rounded to three decimals, e.g. 1.23456 becomes 1.235.
                OutputLine &= AddTrailingZeroesFrac(Math.Round(mReportLineInfo.Airmass, 3), 3) & AAVSODelimiter
                ' GROUP carries the line's group number only in transformed reports; raw reports
                ' write 'na'.
                If TransformedMagsReport Then
                    OutputLine &= mReportLineInfo.Group.ToString & AAVSODelimiter
                Else
                    OutputLine &= "na" & AAVSODelimiter
                End If
                OutputLine &= mReportLineInfo.AAVSOChartID & AAVSODelimiter

                ' The NOTES items are written only when every value they use is valid. In
                ' single-comparison mode this includes all five catalogue magnitudes of the check
                ' star, even though only the one matching the filter is printed.
                isMissingData = InvalidDouble(mReportLineInfo.TargetInstrMag)
                isMissingData = isMissingData OrElse InvalidDouble(mReportLineInfo.RefsInstrMag(0))
                isMissingData = isMissingData OrElse InvalidDouble(mReportLineInfo.RefsMag(0))
                isMissingData = isMissingData OrElse InvalidDouble(mReportLineInfo.RefsMagError(0))

                If Not ReportHasEnsemble Then
                    isMissingData = isMissingData OrElse InvalidDouble(mReportLineInfo.CheckInstrMag)
                    isMissingData = isMissingData OrElse InvalidDouble(mReportLineInfo.CheckFilterMags.U)
                    isMissingData = isMissingData OrElse InvalidDouble(mReportLineInfo.CheckFilterMags.B)
                    isMissingData = isMissingData OrElse InvalidDouble(mReportLineInfo.CheckFilterMags.V)
                    isMissingData = isMissingData OrElse InvalidDouble(mReportLineInfo.CheckFilterMags.R)
                    isMissingData = isMissingData OrElse InvalidDouble(mReportLineInfo.CheckFilterMags.I)
                    isMissingData = isMissingData OrElse InvalidDouble(mReportLineInfo.CheckMagError)

                End If

                ' NOTES starts with '|' right after the CHART delimiter and holds '|KEY=value'
                ' items.
                If Not isMissingData Then
                    OutputLine &= "|" & "VMAGINS=" & AddTrailingZeroesFrac(Math.Round(mReportLineInfo.TargetInstrMag, nbrMagDecimals), nbrMagDecimals)
                    If Not ReportHasEnsemble Then
                        OutputLine &= "|" & "CMAGINS=" & AddTrailingZeroesFrac(Math.Round(mReportLineInfo.RefsInstrMag(0), nbrMagDecimals), nbrMagDecimals)
                        OutputLine &= "|" & "CREFMAG=" & AddTrailingZeroesFrac(Math.Round(mReportLineInfo.RefsMag(0), nbrMagDecimals), nbrMagDecimals)
                        OutputLine &= "|" & "CREFERR=" & AddTrailingZeroesFrac(Math.Round(mReportLineInfo.RefsMagError(0), nbrMagDecimals), nbrMagDecimals)
                    Else
                        ' Ensemble CMAGINS and CREFMAG are plain averages of the valid values, e.g.
                        ' instrumental -8.2 and -8.4 give CMAGINS=-8.3; a reference star missing
                        ' from the frame is left out. No CREFERR is written in ensemble mode.
                        Dim CMagIns As Double = 0, CRefMag As Double = 0
                        For Each d As Double In mReportLineInfo.RefsInstrMag.Where(Function(x) Not InvalidDouble(x))
                            CMagIns += d
                        Next
                        For Each d As Double In mReportLineInfo.RefsMag.Where(Function(x) Not InvalidDouble(x))
                            CRefMag += d
                        Next
                        ' Both counts are at least one here, because isMissingData already
                        ' required element 0 of both lists to be valid, so these divisions are
                        ' never by zero.
                        CMagIns = CMagIns / mReportLineInfo.RefsInstrMag.Where(Function(x) Not InvalidDouble(x)).Count
                        CRefMag = CRefMag / mReportLineInfo.RefsMag.Where(Function(x) Not InvalidDouble(x)).Count

                        OutputLine &= "|" & "CMAGINS=" & AddTrailingZeroesFrac(Math.Round(CMagIns, nbrMagDecimals), nbrMagDecimals)
                        OutputLine &= "|" & "CREFMAG=" & AddTrailingZeroesFrac(Math.Round(CRefMag, nbrMagDecimals), nbrMagDecimals)
                    End If
                    OutputLine &= "|" & "KMAGINS=" & AddTrailingZeroesFrac(Math.Round(mReportLineInfo.CheckInstrMag, nbrMagDecimals), nbrMagDecimals)
                    ' KREFMAG follows the filter code as renamed above. CV and CR use the V and R
                    ' catalogue values, while codes such as TG or TB match no case, so no KREFMAG
                    ' item is written for them.
                    Select Case mReportLineInfo.Filter
                        Case "CV"
                            OutputLine &= "|" & "KREFMAG=" & AddTrailingZeroesFrac(Math.Round(mReportLineInfo.CheckFilterMags.V, nbrMagDecimals), nbrMagDecimals)
                        Case "CR"
                            OutputLine &= "|" & "KREFMAG=" & AddTrailingZeroesFrac(Math.Round(mReportLineInfo.CheckFilterMags.R, nbrMagDecimals), nbrMagDecimals)
                        Case "U"
                            OutputLine &= "|" & "KREFMAG=" & AddTrailingZeroesFrac(Math.Round(mReportLineInfo.CheckFilterMags.U, nbrMagDecimals), nbrMagDecimals)
                        Case "B"
                            OutputLine &= "|" & "KREFMAG=" & AddTrailingZeroesFrac(Math.Round(mReportLineInfo.CheckFilterMags.B, nbrMagDecimals), nbrMagDecimals)
                        Case "V"
                            OutputLine &= "|" & "KREFMAG=" & AddTrailingZeroesFrac(Math.Round(mReportLineInfo.CheckFilterMags.V, nbrMagDecimals), nbrMagDecimals)
                        Case "R"
                            OutputLine &= "|" & "KREFMAG=" & AddTrailingZeroesFrac(Math.Round(mReportLineInfo.CheckFilterMags.R, nbrMagDecimals), nbrMagDecimals)
                        Case "I"
                            OutputLine &= "|" & "KREFMAG=" & AddTrailingZeroesFrac(Math.Round(mReportLineInfo.CheckFilterMags.I, nbrMagDecimals), nbrMagDecimals)
                    End Select
                    OutputLine &= "|" & "KREFERR=" & AddTrailingZeroesFrac(Math.Round(mReportLineInfo.CheckMagError, nbrMagDecimals), nbrMagDecimals)
                End If

                ' A non-empty comment is added to every written line, either after the NOTES items
                ' or as the only NOTES content when those were left out.
                If mStarReport.mGlobalReportInfo.AAVSOComment <> "" Then
                    OutputLine &= "|" & "Comment = " & mStarReport.mGlobalReportInfo.AAVSOComment
                End If

                ReportWriter.WriteLine(OutputLine)

            Next

            Return True

        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "Unexpected error in AAVSOReport WriteObsLines: " & ex.Message, Nothing)
            WaitCursor(False)
            Return False
        End Try

    End Function

End Class
