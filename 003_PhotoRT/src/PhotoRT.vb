#Region "Imports"

Imports System.Globalization
Imports System.Math
Imports System.Runtime.InteropServices
Imports MsgPack.Serialization
Imports Newtonsoft.Json
Imports ScottPlot.Styles
Imports SkiaSharp
Imports System.Security.Cryptography
Imports ScottPlot.Colormaps
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
#End Region

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class PhotoRT
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods with Handles clauses subscribe to these items' events. Assigning a
    ''' new object to one of these fields detaches those handlers from the old item and attaches
    ''' them to the new one. Friend scope exposes every item to any code in the assembly.
    ''' </summary>
    Friend WithEvents RightClick_Properties As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator15 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SettingsToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator16 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SettingsToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ReportSettingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CloseAlllightCurvesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WatchFolderToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AAVSOVSXInfoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator14 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator13 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CleanPhotometryMemoryToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImportFromFolder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImportFromZipFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportToFolder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportToZipFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TutorialToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TutorialDownloadTSMU As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RightClick_OpenFitsImage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RightClick_OpenAndSolveFitsImage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DownloadUCAC4CatalogToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SynchronizeIDCardToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AAVSOReportsConcatenatorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SplitColorFITSFilesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents IDCardManager2_TSMI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FromFTPServerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FromGoogleDriveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FromGoogleDriveToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OptimalStarApertureFinderToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ManualToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AIAssistedToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator17 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PlotStoredLightCurvesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator19 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Discovery_TSMI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DetectTransientsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DetectVariablesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BlinkImagesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator18 As System.Windows.Forms.ToolStripSeparator

#Region "Constants"

    ''' <summary>
    ''' Constants are copied into calling code at compile time, so a change reaches other assemblies
    ''' only after they are rebuilt.
    ''' </summary>
    Public Const ProductName As String = "Phoranso"
    ''' <summary>
    ''' As a Double this loses trailing zeros and formats by culture. A value of 1.130 prints as
    ''' 1.13, and 1.137 prints as "1,137" under a culture that uses a comma as decimal separator.
    ''' Pass CultureInfo.InvariantCulture where a fixed text form is needed.
    ''' </summary>
    Public Const PhoransoProductVersion As Double = 1.137
    ''' <summary>
    ''' These version numbers are text, so an ordinal string comparison would order "2.0.10" before
    ''' "2.0.8". Split and parse the parts before comparing them numerically.
    ''' </summary>
    Public Const WCSAutoSolverVersionNbr As String = "2.0.8"
    Public Const AstrometryNet_ansvr_VersionNbr As String = "0.22"

#End Region

#Region "Members"
    ''' <summary>
    ''' Being a Const, this is shared by the class rather than stored per form instance, even though
    ''' it sits among the instance members.
    ''' </summary>
    Public Const CopyrightStr As String = "Copyright © 2022-2026, ZALVONOR Belgium Observatory"
    ''' <summary>
    ''' Starts as False until some code sets it.
    ''' </summary>
    Public BatchMode As Boolean
    ''' <summary>
    ''' Both scale factors start at 0.0. Multiplying by them before assignment yields 0, and
    ''' dividing by them yields Infinity or NaN rather than raising an exception.
    ''' </summary>
    Public ScaleX As Double
    Public ScaleY As Double
    Public TempDocumentsFolder As String
    ''' <summary>
    ''' Four base crosshair cursors are followed by twenty sized variants, five suffixes for each of
    ''' the same four colours. All stay Nothing until assigned, and Cursor holds an unmanaged handle
    ''' that Dispose releases.
    ''' </summary>
    Public BlackCrosshairCursor As System.Windows.Forms.Cursor
    Public RedCrosshairCursor As System.Windows.Forms.Cursor
    Public GreenCrosshairCursor As System.Windows.Forms.Cursor
    Public BlueCrosshairCursor As System.Windows.Forms.Cursor
    Public BlackCrosshairCursorXS As System.Windows.Forms.Cursor
    Public BlackCrosshairCursorS As System.Windows.Forms.Cursor
    Public BlackCrosshairCursorR As System.Windows.Forms.Cursor
    Public BlackCrosshairCursorL As System.Windows.Forms.Cursor
    Public BlackCrosshairCursorXL As System.Windows.Forms.Cursor
    Public RedCrosshairCursorXS As System.Windows.Forms.Cursor
    Public RedCrosshairCursorS As System.Windows.Forms.Cursor
    Public RedCrosshairCursorR As System.Windows.Forms.Cursor
    Public RedCrosshairCursorL As System.Windows.Forms.Cursor
    Public RedCrosshairCursorXL As System.Windows.Forms.Cursor
    Public GreenCrosshairCursorXS As System.Windows.Forms.Cursor
    Public GreenCrosshairCursorS As System.Windows.Forms.Cursor
    Public GreenCrosshairCursorR As System.Windows.Forms.Cursor
    Public GreenCrosshairCursorL As System.Windows.Forms.Cursor
    Public GreenCrosshairCursorXL As System.Windows.Forms.Cursor
    Public BlueCrosshairCursorXS As System.Windows.Forms.Cursor
    Public BlueCrosshairCursorS As System.Windows.Forms.Cursor
    Public BlueCrosshairCursorR As System.Windows.Forms.Cursor
    Public BlueCrosshairCursorL As System.Windows.Forms.Cursor
    Public BlueCrosshairCursorXL As System.Windows.Forms.Cursor
    ''' <summary>
    ''' Closing a form does not clear the field that references it, so a non-Nothing reference can
    ''' point to a disposed window (Form.IsDisposed tells). The paired flag is the separate record
    ''' of whether the window counts as shown.
    ''' </summary>
    Public JDcalculatorForm As JDcalculatorForm
    Public JDcalculatorFormVisible As Boolean
    Public EphemerisForm As EphemerisCalculatorForm
    Public EphemerisFormVisible As Boolean
    Public MRUFileList As howto_mru_list.MruList
    Public FvForm As FitsViewer
    Public mIDCardForm As IDCardForm
    ''' <summary>
    ''' These position pairs are Integers that default to 0. Until assigned they describe the origin
    ''' of screen coordinates rather than a remembered window position.
    ''' </summary>
    Public IDCardFormPreviousLeft As Integer
    Public IDCardFormPreviousTop As Integer
    Public CalibrateFilesFormPreviousLeft As Integer
    Public CalibrateFilesFormPreviousTop As Integer
    ''' <summary>
    ''' Each settings or tool window from here on keeps the same shape: a reference field and a
    ''' Visible flag, both public and both mutable by any caller.
    ''' </summary>
    Public mGlobalSettingsForm As GlobalSettingsForm
    Public mGlobalSettingsFormVisible As Boolean
    Public mReportsSettingsForm As ReportsSettingsForm
    Public mReportsSettingsFormVisible As Boolean
    Public mPhotometrySettingsForm As PhotometrySettingsForm
    Public mPhotometrySettingsFormVisible As Boolean
    Public mSplitFitsFilesForm As SplitFitsFilesForm
    Public mSplitFitsFilesFormVisible As Boolean
    Public mImageCalibrationSettingsForm As ImageCalibrationSettingsForm
    Public mImageCalibrationSettingsFormVisible As Boolean
    Public mDetectTransientsForm As DetectTransientsForm_Claude
    Public mDetectTransientsFormVisible As Boolean
    Public mFitsBlinkerForm As FitsBlinkerForm
    Public mFitsBlinkerFormVisible As Boolean
    Public mAdjustSubtractionParametersForm As AdjustSubtractionParametersForm
    Public mAdjustSubtractionParametersFormVisible As Boolean
    Public mIDCardSettingsForm As IDCardSettingsForm
    Public mIDCardSettingsFormVisible As Boolean
    Public mSynchronizeIDCardsForm As IDCardSynchronizeForm
    Public mSynchronizeIDCardsFormVisible As Boolean
    Public mTorvirenPhotometryImportForm As TorvirenPhotometryImportForm
    Public mTorvirenPhotometryImportFormVisible As Boolean
    Public mIDCardsImportForm As IDCardImportForm
    Public mIDCardsImportFormVisible As Boolean
    ''' <summary>
    ''' These paths are Nothing until assigned, so string members called on them before assignment
    ''' throw NullReferenceException.
    ''' </summary>
    Public DSSdownloadFile As String
    Public AAVSOChartDownloadFile As String
    Public IDCardsFolder As String
    Public ImageMathForm As ImageMathForm
    Public ImageMathFormVisible As Boolean
    Public CalibrateFilesForm As CalibrateFilesForm
    Public CalibrateFilesFormVisible As Boolean
    ''' <summary>
    ''' Here the flag is declared before its form, unlike the neighbouring pairs. Declaration order
    ''' has no effect on behaviour.
    ''' </summary>
    Public HeaderEditorFormVisible As Boolean
    Public HeaderEditorForm As HeaderEditorForm
    Public AAVSOvsxInfoForm As AAVSOvsxInfoForm
    Public AAVSOvsxInfoFormVisible As Boolean
    Public mSplashScreenIsVisible As Boolean
    Public mSplashScreen As SplashScreen
    Public mAAVSOReportsConcatenatorVisible As Boolean
    Public mAAVSOReportsConcatenator As AAVSOReportsConcatenatorForm
    ''' <summary>
    ''' These tutorial download windows, the ID card memory, the export and manager forms, and the
    ''' two UCAC4 forms have no Visible flag. Any check on them must rely on the reference itself.
    ''' </summary>
    Public mTutorialDownloadForm As TutorialDownloadForm
    Public mTutorialGoogleDriveDownloadForm As TutorialDownloadFromGoogleDriveForm
    Public mIDCardsMemory As IDCardsMemory
    Public IDCardExportForm As IDCardExportForm
    Public PhotometryForm As PhotometryForm
    Public PhotometryFormVisible As Boolean
    Public DiscoverVariablesForm As DiscoverVariablesForm
    Public DiscoverVariablesFormVisible As Boolean
    Public CleanPhotometryMemoryForm As CleanPhotometryMemoryForm
    Public CleanPhotometryMemoryFormVisible As Boolean
    Public NewIDCardManagerForm As NewIDCardManagerForm
    ''' <summary>
    ''' These coordinates mirror the ID card and calibration position pairs and also default to 0.
    ''' </summary>
    Public PhotometryFormPreviousLeft As Integer
    Public PhotometryFormPreviousTop As Integer
    Public UCAC4installationForm As UCAC4DownloadFormNew
    Public UCAC4installationGoogleDriveForm As UCAC4DownloadFromGoogleDriveForm
    ''' <summary>
    ''' Each of these two fields shares its name with its type. Inside this class the bare name
    ''' resolves to the field, and it is Nothing until assigned.
    ''' </summary>
    Public FolderSync As FolderSync
    Public FeatureToggleManager As FeatureToggleManager
#End Region

#Region "Properties"

#End Region

End Class
