' Declares part of a Windows Forms photometry window: the designer-generated Dispose override, the
' controls, and the state fields the form keeps. Dispose releases the designer component container
' and then always hands off to the base form. The fields hold the helper objects the form works
' with, such as the logger, image calibrator, photometric reducer, light curve broker and FITS
' viewer. They also hold two BackgroundWorker instances, along with the image lists, change flags
' and folder paths that go with them.
Imports System.IO
Imports System.Math
Imports System.Net.WebRequestMethods
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions
Imports Accord
Imports Accord.MachineLearning
Imports Accord.Math
Imports PhotoRT.Photometry

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class PhotometryForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base form's Dispose still runs even if disposing the
        ' component container throws.
        Try
            ' The container is released only on an explicit dispose (disposing is True), not from
            ' a finalizer, and it is skipped when no designer components were ever created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents SubFolderCalibrationGroup_Lbl As Label
    Friend WithEvents FolderWithScienceImages_Lbl As Label
    Friend WithEvents MasterFilesFolder_TB As TextBox
    Friend WithEvents LogErrorsOnly_CB As CheckBox
    Friend WithEvents Progress_GB As GroupBox
    Friend WithEvents ScienceImagesFolder_TB As TextBox
    Friend WithEvents ScienceImagesFolder_Btn As Button
    Friend WithEvents RemainingTime_TB As TextBox
    Friend WithEvents Label10 As Label
    Friend WithEvents LiveMode_CB As CheckBox
    Friend WithEvents ReportsFolder_TB As TextBox
    Friend WithEvents ReportsSubFolder_Lbl As Label
    Friend WithEvents LoadCalibrationGroup_Btn As Button
    Friend WithEvents CleanMemory_CB As CheckBox
    Friend WithEvents CalibrateImages_CB As CheckBox
    Friend WithEvents InputSet_GB As GroupBox
    Friend WithEvents OutputResults_GB As GroupBox
    Friend WithEvents Options_GB As GroupBox
    Friend WithEvents Photometry_Btn As Button
    Friend WithEvents LogFile_Btn As Button
    Friend WithEvents ShowLightCurves_Btn As Button
    Friend WithEvents CreateReports_Btn As Button
    Friend WithEvents Abort_Btn As Button
    Friend WithEvents ShowFitsImage_CB As CheckBox
    Friend WithEvents Label1 As Label
    Friend WithEvents PerfectlyAlignedImages_CB As CheckBox
    Friend WithEvents ReportSettings_Btn As Button
    Friend WithEvents Settings_btn As Button
    Friend WithEvents CalibrationMethod_Btn As Button

    Public Logger As Logger
    Private ImageCalibrator As ImageCalibration
    Private FormIsLoading As Boolean
    Private CalibSubFolderName As String
    Public PhotometricReducer As PhotometricReduction
    Public PhotometrySelectorForm As PhotometryFormSelectorForm
    Public PhotometrySelectorFormVisible As Boolean
    Public ObsWinFormPreviousTop As Integer
    Public ObsWinFormPreviousLeft As Integer
    ''' <summary>
    ''' TimeKeeper is created together with the form instance, so it already exists before any event
    ''' handler can use it.
    ''' </summary>
    Private TimeKeeper As New TimeKeeper

    Public LastProcessedSubFolder As String

    Private mFitsViewer As FitsViewer
    Public mLCBroker As LightCurveBroker
    Private mCalibrationMethodSelectorForm As CalibrationMethodSelectorForm
    Public mCalibrationMethodSelectorFormVisible As Boolean

    Private mDiscoverVariables As DetectVariables

    'Photometry background worker
    Friend WithEvents mPhotometryBGW As ComponentModel.BackgroundWorker
    'Photometry background worker related things
    Private mFitsFilePath As String
    Private mGlobalVars As VariablesToBePassedToPhotometryBGW
    ''' <summary>
    ''' These two lists are declared without New, so they stay Nothing until they are assigned and
    ''' must not be read before that; each one has a matching HasChanged flag declared below it.
    ''' </summary>
    Private mListOfSuccessfullyProcessedImages As List(Of ImageDescriptor)
    Private mListOfFailedImages As List(Of ImageDescriptor)
    Private ListOfSuccesfullyProcessedImagesHasChanged As Boolean
    Private ListOfFailedImagesHasChanged As Boolean
    ''' <summary>
    ''' Like the image lists above, these file name lists stay Nothing until they are assigned.
    ''' </summary>
    Private FSWatcherFileList As List(Of String)
    Private FSWatcherProcessedFilesList As List(Of String)

    'CreateReportsWorker
    Private WithEvents mCreateReportsBGW As ComponentModel.BackgroundWorker
    ''' <summary>
    ''' Unlike the other lists, this one is created with the form, so it starts empty rather than
    ''' Nothing.
    ''' </summary>
    Public mSelectedTargetStars As New List(Of TargetStarDescriptor)

    'Calibration group selector form is used to select the calibration group and the from where the light curves will be re-created
    Public CalibrationGroupSelector As CalibrationGroupSelectorForm
    Public CalibrationGroupSelectorVisible As Boolean
    Public CalibrationGroupFolder As String   'This folder is where the calibrated FITS images will be linked from before being processed by the photometry code

End Class
