' Defines the common base for report writers. Here GenerateReport, WriteHeader and WriteObsLines
' do nothing and return False, so a subclass that does not override one of them reports failure
' for that step. ErrorStatusInLine is the one routine with real logic; subclasses call it to
' decide whether a report line carries an error label and should be left out.
Option Compare Text

Imports System.IO

Public MustInherit Class BaseReport

    ''' <summary>Generates all reports beloning to that particular type</summary>
    Public Overridable Function GenerateReport(ByVal mStarReport As ReportingEngine.TargetStarReport, ByVal ReportType As String, ByVal Logger As Logger, ByVal mGlobalVars As PhotometryForm.VariablesToBePassedToCreateReportsBGW, ByVal mCreateReportsBGW As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs, Optional ByVal NbrReports As Integer = 0) As Boolean

        Return False

    End Function

    ''' <summary>Writes the report header</summary>
    Public Overridable Function WriteHeader(ByVal mStarReport As ReportingEngine.TargetStarReport, ByVal ReportWriter As StreamWriter, ByVal Logger As Logger) As Boolean

        Return False

    End Function

    ''' <summary>Writes observation(s)</summary>
    Public Overridable Function WriteObsLines(ByVal mStarReport As ReportingEngine.TargetStarReport, ByVal ReportWriter As StreamWriter, ByVal Logger As Logger, ByVal mGlobalVars As PhotometryForm.VariablesToBePassedToCreateReportsBGW, ByVal mCreateReportsBGW As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs) As Boolean

        Return False

    End Function

    ''' <summary>Checks whether we have an error label and if so returns true</summary>
    Public Overridable Function ErrorStatusInLine(ByVal mReportLine As ReportingEngine.ReportLineInfo, Optional ByRef ErrorMess As String = "") As Boolean

        Dim ErrorStatus As Boolean
        Dim StartString As String
        Dim SizeStart As Short

        ErrorStatus = False
        ' Any NOK text that is not Nothing counts as an error. The branches below only choose the
        ' label returned in ErrorMess, and text that matches no known label gives an empty
        ' message.
        If Not IsNothing(mReportLine.NOK) Then

            ' Only the first 14 characters are compared, and Option Compare Text makes the
            ' comparison ignore case. For example, "SNR below minimum" is cut to "SNR below mini",
            ' so an NOK of "snr below minimum (3.1)" still matches that label.
            SizeStart = 14
            StartString = Microsoft.VisualBasic.Left(mReportLine.NOK, SizeStart)
            If StartString = Microsoft.VisualBasic.Left("star not detected", SizeStart) Then
                ErrorStatus = True
                ErrorMess = "star not detected"
            ElseIf StartString = Microsoft.VisualBasic.Left("star not found", SizeStart) Then
                ErrorStatus = True
                ErrorMess = "star not found"
            ElseIf StartString = Microsoft.VisualBasic.Left("SNR below minimum", SizeStart) Then
                ErrorStatus = True
                ErrorMess = "SNR below minimum"
            Else
                ErrorStatus = True
                ErrorMess = ""
            End If

        End If

        If ErrorStatus = True Then
            ' A line flagged FainterThan is reported as not in error even when it has an NOK
            ' label, so callers keep it and can write it as an upper limit.
            If mReportLine.FainterThan = True Then Return False

            Return True

        Else

            Return False

        End If

    End Function

End Class
