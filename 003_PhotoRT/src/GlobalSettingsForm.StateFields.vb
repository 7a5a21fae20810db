' Declares fields for the partial settings form: a load flag, a visibility flag and a
' suggestion-form reference.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class GlobalSettingsForm
    Inherits System.Windows.Forms.Form

    Private FormLoaded As Boolean
    Public StarLimitSuggestionVisible As Boolean
    Dim SLSuggestionForm As StarLimitSuggestionForm
End Class
