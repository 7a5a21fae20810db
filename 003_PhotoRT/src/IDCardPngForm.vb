' Partial form class, marked as designer-generated, that declares labels, text boxes and a check
' box for reference, check and comparison star entries plus a target B-V entry, and keeps three
' private state fields; the controls are Friend, so other code in the same assembly can reach
' them.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class IDCardPngForm
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods with Handles clauses on these controls be wired automatically
    ''' whenever a control is assigned to the field.
    ''' </summary>
    Friend WithEvents RefStarsU_Lbl As Label
    Friend WithEvents RefStarsMagU_Lbl As Label
    Friend WithEvents RefStarsU_TB As TextBox
    Friend WithEvents RefStarsSU_TB As TextBox
    Friend WithEvents RefStarsMagSU_Lbl As Label
    Friend WithEvents CompStarsSelectedForPhotometry_CB As CheckBox
    Friend WithEvents CheckStarSU_Lbl As Label
    Friend WithEvents CheckStarU_Lbl As Label
    Friend WithEvents CheckStarMagU_Lbl As Label
    Friend WithEvents CheckStarU_TB As TextBox
    Friend WithEvents CheckStarSU_TB As TextBox
    Friend WithEvents CheckStarMagSU_Lbl As Label
    Friend WithEvents CompStarsSU_Lbl As Label
    Friend WithEvents CompStarsU_Lbl As Label
    Friend WithEvents CompStarsMagU_Lbl As Label
    Friend WithEvents CompStarsU_TB As TextBox
    Friend WithEvents CompStarsSU_TB As TextBox
    Friend WithEvents CompStarsMagSU_Lbl As Label
    Friend WithEvents Label16 As Label
    Friend WithEvents Label17 As Label
    Friend WithEvents Label19 As Label
    Friend WithEvents TargetStarBmV_TB As TextBox
    Friend WithEvents Label18 As Label

    ''' <summary>
    ''' Starts as False until code sets it.
    ''' </summary>
    Private FormLoaded As Boolean
    ''' <summary>
    ''' Nothing until an IDCard is assigned.
    ''' </summary>
    Private mIDCard As IDCard
    Private originalCoordValue As String

End Class
