' Two integer-backed enumerations nested in PhotometryForm: the first has two members and the
' second nine, each numbered upward from 1 with no zero member.
Partial Public Class PhotometryForm
    Inherits System.Windows.Forms.Form

    Public Enum CreateReportsRecipient As Integer
        Status_TB = 1
        Message_MSB = 2
    End Enum

    Public Enum PhotometryRecipient As Integer
        Status_TB = 1
        StatusAppend_TB = 2
        Progress_GB = 3
        FailureWindow = 4
        LCBroker = 5
        FitsWindow = 6
        GenerateReports = 7
        EnableAbortBtn = 8
        DVBroker = 9
    End Enum

End Class
