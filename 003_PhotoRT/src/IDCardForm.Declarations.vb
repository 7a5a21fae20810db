Imports System.Drawing.Drawing2D
Imports System.IO
Imports Accord.Math.Optimization.Losses
Imports houseOfPhoranso
Imports Phoranso
Imports Phoranso.IDCard
Imports Phoranso.ProjectStarObsLog
Imports Phoranso.VarList
Imports UCAC4Reader.UCAC4


Partial Public Class IDCardForm
    Inherits System.Windows.Forms.Form

#Region "Declarations"

    Dim mClosing As Boolean = False
    Public Initialized As Boolean = False
    Public FitsFile As New FitsFile(False)
    Dim mIDCard As New IDCard
    Private PngFile As New PngFile
    Public ShowingPngFile As Boolean = False
    Public FitsHeaderFormVisible As Boolean = False
    Private WCS As New WCStransform(New WCStransform.iWCSheader, PhotoRT.PM.MainLevel.WcslibSupported)

    'Variable Star Markers
    Private VarStarColor As Color = Color.Yellow
    Private VarStarNoIDColorWhiteBkg As Color = Color.FromArgb(&H40, &H40, &H40)    ' (nearly) Black
    Private VarStarNoIDColorBlackBkg As Color = Color.FromArgb(&HC0, &HC0, &HC0)    ' Light grey
    ''' <summary>
    ''' Brushes.Yellow is a shared system brush and must never be disposed. The two brushes below
    ''' are created by this form, so they are the form's to release.
    ''' </summary>
    Private VarStarBrush As Brush = Brushes.Yellow
    ''' <summary>
    ''' Must stay equal to VarStarNoIDColorWhiteBkg (&amp;H40 is 64), so that the fill and the
    ''' outline of an unidentified marker match.
    ''' </summary>
    Private VarStarNoIDBrushWhiteBkg As Brush = New SolidBrush(Color.FromArgb(64, 64, 64))  ' (nearly) Black
    ''' <summary>
    ''' Must stay equal to VarStarNoIDColorBlackBkg (&amp;HC0 is 192).
    ''' </summary>
    Private VarStarNoIDBrushBlackBkg As Brush = New SolidBrush(Color.FromArgb(192, 192, 192))  ' Light gray


    ' Best Comp Star Markers
    Private BestCompStarColor As Color = Color.LimeGreen

    ' Aperture rings
    Private ApertureRingsColor As Color = Color.White
    Private ApertureRingsLockedColor As Color = Color.LightBlue
    ''' <summary>
    ''' Locked rings differ from normal rings only in colour. Both pens use the same SX(2) width, so
    ''' a ring keeps its size when it changes state.
    ''' </summary>
    Private ApertureRingsPen As Pen = New Pen(ApertureRingsColor, SX(2))
    Private ApertureRingsLockedPen As Pen = New Pen(ApertureRingsLockedColor, SX(2))
    Private PenWidthForTargetRefCheckCompStarRings = SX(2)

    Private FitsImage_VarStarsCircleRadius As Short = SX(12)

    Private FitsImage_VarStarsPen As Pen = New Pen(VarStarColor, SX(2))
    Private FitsImage_VarStarsNoIDPenWhiteBkg As Pen = New Pen(VarStarNoIDColorWhiteBkg, SX(2))
    Private FitsImage_VarStarsNoIDPenBlackBkg As Pen = New Pen(VarStarNoIDColorBlackBkg, SX(2))
    ''' <summary>
    ''' GraphicsUnit.Pixel makes the size 12 pixels, so the text height does not follow the system
    ''' font settings.
    ''' </summary>
    Private FitsImage_VarStarsFont As New Font("Arial", 12, FontStyle.Bold, GraphicsUnit.Pixel) ' 12pt bold Arial.
    Private FitsImage_VarStarsNoIDFont As New Font("Arial", 12, FontStyle.Bold, GraphicsUnit.Pixel) ' 12pt bold Arial.
    Private FitsImage_VarStarsYLocOffset As Integer = SY(20) ' The += this value from the YLoc of each variable star so the varstar ID can be placed away from the marker.


    Private FitsImage_BestCompStarsPen As Pen = New Pen(BestCompStarColor, SX(2))
    Private FitsImage_AAVSOCompStarFont As New Font("Arial", 10, FontStyle.Bold, GraphicsUnit.Pixel) '10px bold Arial.
#Region "OverlayToolStrip Declarations"
    ' hard link overlay toolstrip components to its design annotations
    Private WithEvents ZoomToolStrip_Zoom_CB As New ToolStripComboBox
    Private WithEvents ZoomToolStrip_Contrast_TB As New ToolStripTrackBar
    Private WithEvents ZoomToolStrip_Progress_TB As New ToolStripTextBox  ' used to display % pixelation in SolverThread.ReadFITSheader event handler
    Public WithEvents OverlayToolStrip_ShowVarStars_CB As New ToolStripCheckBoxColoredSquare
    Public WithEvents OverlayToolStrip_BestCompStars_CB As New ToolStripCheckBoxColoredSquare
    Public WithEvents OverlayToolStrip_AAVSOCompStars_CB As New ToolStripCheckBoxColoredSquare ' used to determine if the AAVSO Comp stars need to be displayed.
#End Region
    Public mAAVSOCompStarSelectorFormVisible As Boolean = False       ' Used as form visibility status flag
    Public mStarApertureSelectionOngoing As Boolean = False
    Public CatalogFormVisible As Boolean = False
    Public FormStatus As eFormStatus = eFormStatus.Init
    Private HeightBetweenPanels As Integer = SY(5)
    Private WidthBetweenPanels As Integer = SX(20)
    ''' <summary>
    ''' Height the window frame adds around the client area (border, sizing frame and title bar),
    ''' plus SY(20) of margin. Add it to a wanted client height to get the window height.
    ''' </summary>
    Public ExtraHeight As Integer = System.Windows.Forms.SystemInformation.BorderSize.Height + System.Windows.Forms.SystemInformation.FrameBorderSize.Height + System.Windows.Forms.SystemInformation.CaptionHeight + SY(20)
    ''' <summary>
    ''' Width equivalent of ExtraHeight. There is no title bar to count, but the margin is a much
    ''' larger SX(100).
    ''' </summary>
    Public ExtraWidth As Integer = System.Windows.Forms.SystemInformation.BorderSize.Width + System.Windows.Forms.SystemInformation.FrameBorderSize.Width + SX(100)
    Public CatalogsLoaded As Boolean = False

    Public HideStarInfoCallOut As Boolean = False
    Public StarToolTip As New IntelliToolTip(debugFlag:=False) ' This control is used to provide mouse-hover position updates to the user.
    Private IDCardWriter As New XmWriter
    Dim mCrossHairCursor As New CrossHairCursor(Color.Blue)

    Dim Logger As New Logger


#End Region

    Public AbortButtonClicked As Boolean = False

    Private OpenInEditMode As Boolean = False
    Public OpenedInTransientSearchMode As Boolean = False
    Public TransientCursorSynced As Boolean = False
    Public ErrorMessage As String = "" ' Human readable string describing the first found error within the XML file. Used from many places. This field is dumped to the log file and displayed to the user.

#Region "AAVSO Comp Stars Stuff"
    '   Available AAVSO Comp Stars (in the photometric band chosen by the user) that I 
    ' have loaded in so Phoranso can correctly do magnitude calculations.
    '   THIS IS NOT JUST the AAVSO Comp star list - this is the list of AAVSO Comp Stars
    ' as reported by the SconeFit results processing not the list that is part of the 
    ' Phoranso star pattern knowledge file.
    '   I'm fetching this information from the XML file produced by SconeFit and storing
    ' it here. Phoranso needs to know which available photometric sequence(s) are present
    ' so I can calculate the correct magnitude of the variable star.
    '   Phoranso's pattern knowledge files are different from Scone's pattern knowledge files.
    ' Phoranso's PKF files contain additional AAVSO comp star information so Phoranso can 
    ' more quickly solve the field. Scone doesn't need the extra information. But in the XML 
    ' files that Scone produces, Scone dumps this information in because it is available.
    '   This is the reason you have two different structures that have most of the same fields.
    ' This also means the indicies between these lists will almost always not match up.
    Public ListOfAAVSOCompStars As New List(Of FitsFile.PhoransoStar)              ' All the AAVSO Comp Stars that are present in this FOV (in the correct magnitude band chosen by the user). These stars MIGHT be the best Comp Stars within this field.
    Private ListOfVSXTargetStars As New List(Of FitsFile.VSXStar)               ' The VSX Variable star list - For Transient mode, this will be the transients queried via VSX (one iteration of the app).
#End Region

    Public ListOfRegularTargetStars As New List(Of FitsFile.PhoransoStar) ' This is the list of regular and previously discovered transient target stars
    Public ListOfAAVSOTargetStars As New List(Of FitsFile.PhoransoStar)                   ' This is the same list of target stars, but all of them have been verified to be a target star within the field by VSX information.
    Public ListOfRefStars As New List(Of FitsFile.PhoransoStar)
    Public ListOfCheckStars As New List(Of FitsFile.PhoransoStar)
    Public ListOfCompStars As New List(Of FitsFile.PhoransoStar)
    Private ListOfRefStarsIds As New List(Of String) ' holds E00 or F00 names of available ref stars for resulting ensemble in display
    Private ListOfCompStarsIds As New List(Of String) ' holds E00 or F00 names of available comp stars for resulting ensemble in display

    Private ListOfEditIDCardForms As New List(Of IDCardEditStarForm) ' Holds the ID Card Component Edit Forms for ensemble component tweaking
    Public FirstTimeMinWidthHeight As Boolean = True
    Dim ScaledMinDistanceDegHasBeenCalculated As Boolean = False
    Dim DrawApertureRingsOnly As Boolean = False


    Dim Paint_DrawVSXStarsFirstTimeCall As Boolean = True ' used for debugging.

    Dim TargetStarBlinkingMode As Boolean = False
    Dim RefStarBlinkingMode As Boolean = False
    Dim CheckStarBlinkingMode As Boolean = False
    Dim CompStarBlinkingMode As Boolean = False
    Dim BlinkingRefStarId As String = ""
    Dim BlinkingCompStarId As String = ""
    Dim BlinkingCheckStarId As String = ""
    ''' <summary>
    ''' New Double(10) sets the upper bound, so the array has 11 entries (indices 0 to 10). Index 6
    ''' is 1, the unscaled view. Adding or removing a factor shifts every index after it.
    ''' </summary>
    Dim ZoomFactors As Double() = New Double(10) {0.25, 0.37, 0.5, 0.62, 0.75, 0.87, 1, 1.25, 1.5, 1.75, 2} 'Used in ZoomToolStrip_Zoom_CB
    Private Solve_Sep As New System.Windows.Forms.ToolStripSeparator
    Private UCAC_Sep As New System.Windows.Forms.ToolStripSeparator
    Private Header_Sep As New System.Windows.Forms.ToolStripSeparator
    Private Progress_Sep As New System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Starts at 0, so the first contrast change is measured from 0 rather than from the track
    ''' bar's initial position.
    ''' </summary>
    Private LastContrastTrackBarValue As Double = 0


    ''' <summary>
    ''' InitializeComponent must run before any designer-created control is touched.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub


#Region "Visual Studio Form Designer code"
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base form is always disposed, even if disposing
        ' components throws.
        Try
            ' Components are released only on an explicit Dispose. When called from the finalizer,
            ' disposing is False and other managed objects may already be gone.
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

#End Region


End Class
