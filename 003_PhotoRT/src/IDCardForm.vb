Imports System.ComponentModel
Imports Microsoft.VisualBasic.FileIO
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Drawing.Drawing2D
Imports Accord.Statistics

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class IDCardForm
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ' ------ IDCardForm starts initialized
    ' ------ IDCardForm despite being initialized has no loaded FITS and PNG files, so it cannot show graphs or images and has no star settings (RA, Dec etc..)

    ' ------ Either FITS or PNG image files will be loaded, not both.

    Private ImageFileName As String

    ' ------ Form Header is the area with variable star information.
    Public mFitsHeaderForm As FitsHeaderForm
    ' ------ From here on we define those variables, objects or functions that involve only this FORM.
    Private FitsImage_VarStarsGraphics As Graphics

    ' ------ AAVSOCompStarSelectorForm is the graphical user interface that manages the Selection (that is the turning on/off the display) of AAVSO Comp Stars as well as other AAVSO related information.
    Public mAAVSOCompStarSelectorForm As AAVSOCompStarSelectorForm

    ' ------ StarApertureSelectorForm is the graphical user interface that allow a user to visualize and sort the SNR for different Star Apertures, and pick one.
    ' ------ some of the above variables may not be used, but are here to serve as reference to other developers.
    Public mStarApertureSelectorForm As OptimalStarApertureSelectorForm
    Public mStarApertureSelectorFormVisible As Boolean

    ' ------ StarApertureSelectorForm is the graphical user interface that allow a user to visualize and sort the SNR for different Star Apertures, and pick one.
    ' ------ some of the above variables may not be used, but are here to serve as reference to other developers.
    Public mAIassistedStarApertureSelectorForm As AIassistedStarApertureSelectorForm
    Public mAIassistedStarApertureSelectorFormVisible As Boolean

    ' ------ In addition to Initialized description above, IDCardForm can be in other statuses.

    Public MinWidth As Integer
    Public MinHeight As Integer
    Public FormTitle As String
    Public FormTitleEllipsisLocation As String

    Public CreationDateJD As Double

    Public ApertureToolForm As ApertureToolForm
    Public ApertureToolFormVisible As Boolean

    Public IDCardCloneForm As IDCardCloneForm
    Public IDCardCloneFormVisible As Boolean


    Public IDCardStatsForm As IDCardStatsForm
    Public IDCardStatsFormVisible As Boolean

    Public FOVForm As IDCardFOVForm
    Public FOVFormVisible As Boolean

    ''' <summary>
    ''' The three ring sizes default to 0 until set.
    ''' </summary>
    Public ApertureRings_Aperture As Double
    Public ApertureRings_Gap As Double
    Public ApertureRings_Annulus As Double

    Private mSolverResultsForm As SolverResultsForm
    Public mSolverResultsFormVisible As Boolean

    ' ------ When Transient Search mode is ON, once a Source Likeness Image is loaded, IDCardForm will escalate all its windows FORMs to full screen to show as much information as possible.
    ''' <summary>
    ''' Point is a structure, so reading this field yields a copy. Changing X or Y on that copy
    ''' leaves the stored point unchanged.
    ''' </summary>
    Public TransientCursorSyncedPoint As System.Drawing.Point
    ''' <summary>
    ''' Shared, so one value serves every IDCardForm instance, and at most one form can be the owner
    ''' at a time. A form stored here stays referenced until the field is cleared or replaced.
    ''' </summary>
    Public Shared OwnerOfSyncedTransientCursor As IDCardForm


    ' ------ End of Variable and Object declarations

    ' ------ We do not manipulate the starts here, we just have the List of references to those forms.

    Private horizontalScrollbarName As String

    Private ScaledMinDistanceDegCalculated As Double

    Private MousePositionX As Integer
    Private MousePositionY As Integer

    ' ------ When a user wants to create an AutoAperture they need to click the location of the Target Star.
    Private ApertureRingsX As Double
    Private ApertureRingsY As Double


    Private mPopUpMenu As PopUpMenu
    Private VarStarFound As Boolean

    Private CatalogStarFound As Boolean
    Private AAVSOCompStarFound As Boolean

    ''' <summary>
    ''' These star selections are reference fields that are Nothing until a star is chosen. The
    ''' matching Found flags above default to False.
    ''' </summary>
    Private SelectedVSXStar As FitsFile.VSXStar

    Private SelectedCatalogStar As FitsFile.PhoransoStar
    Private SelectedAAVSOCompStar As FitsFile.PhoransoStar

    Private originalRAValue As String
    Private originalDECValue As String

End Class
