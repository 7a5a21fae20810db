' Holds the declarations of the image-math form: its Dispose override, the controls it exposes as
' WithEvents fields, and a few fields for logging, load tracking and folder-batch progress. The
' constructor builds the controls through InitializeComponent, after which the fields refer to
' live controls.
Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ImageMathForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block lets the base form release its window handle even if disposing the
        ' component container throws.
        Try
            ' When disposing is False the call comes from finalization, so managed components are
            ' left alone; components stays Nothing if it was never assigned.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents allows handler methods to attach to these controls with Handles clauses.
    ''' </summary>
    Friend WithEvents TabPage4 As TabPage
    Friend WithEvents Label1 As Label
    Friend WithEvents GroupBox11 As GroupBox
    Friend WithEvents AdvancedFolder_Stack_CB As CheckBox
    Friend WithEvents AdvancedFolder_Normalize_CB As CheckBox
    Friend WithEvents AdvancedFolder_SigmaValue_TB As TextBox
    Friend WithEvents AdvancedFolder_SigmaLabel2_Lbl As Label
    Friend WithEvents AdvancedFolder_SigmaLabel1_Lbl As Label
    Friend WithEvents AdvancedFolder_MathOperator_CB As ComboBox
    Friend WithEvents AdvancedFolder_DestinationFolder_TB As TextBox
    Friend WithEvents AdvancedFolder_DestinationFolder_Btn As Button
    Friend WithEvents Label9 As Label
    Friend WithEvents AdvancedFolder_SourceFolder_TB As TextBox
    Friend WithEvents AdvancedFolder_Calculate_Btn As Button
    Friend WithEvents AdvancedFolder_SourceFolder_Btn As Button
    Friend WithEvents GroupBox12 As GroupBox
    Friend WithEvents Label11 As Label
    Friend WithEvents AdvancedFolder_Grouping_UD As NumericUpDown
    Friend WithEvents AdvancedFolder_Abort_Btn As Button
    Friend WithEvents AdvancedFolder_CombinedFileName_TB As TextBox
    Friend WithEvents Label12 As Label
    Friend WithEvents AdvancedFolder_Derotate_CB As CheckBox
    Friend WithEvents Derotate_CB As CheckBox
    Friend WithEvents RemoveHotPixels_CB As CheckBox
    Friend WithEvents AdvancedFolder_RemoveHotPixels_CB As CheckBox

    Dim Logger As New Logger
    Dim FormIsLoading As Boolean = True

    Dim AdvancedFolder_Aborted As Boolean = False
    ''' <summary>
    ''' No initializer, so the counter starts at zero on each new form.
    ''' </summary>
    Dim AdvancedFolder_FileCounter As Integer

    ''' <summary>
    ''' Until InitializeComponent runs, every control field is Nothing, so it must come first.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
