Partial Public Class GlobalSettingsForm
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Import and clear modes are tracked separately and both start off, so the form opens in
    ''' neither mode.
    ''' </summary>
    Dim Settings_TransCoeff_InImportMode As Boolean = False
    Dim Settings_TransCoeff_InClearMode As Boolean = False

    'Let form collapse when the Observatory Code stuff is hidden.
    Dim standardWidth As Integer = sx(540) 'width for (425 + 99 + 11 + 5)
    'message bar is 11, right 5
    Dim expandedWidthCorrectionCoefficients As Integer = sx(666) 'width for (533 + 28 + 99 + 1 + 3 + 0 + 2)
    Dim expandedWidthDefaultValues As Integer = sx(708)

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' In the Finally block so the base form is still disposed if disposing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
