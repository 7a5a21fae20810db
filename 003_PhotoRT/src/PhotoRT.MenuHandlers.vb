' Menu handlers for the main MDI window, which open, reuse or close the program's tool windows.
' Most handlers follow one pattern: when a visibility flag or stored field shows that a tool
' window is already up, it is brought to the front; otherwise a new form is built, given its
' Initialize call and sometimes shown. ID card, calibration and photometry windows are registered
' in shared lists, so the broadcast helpers here can reach every open card, for example to push
' aperture settings into their aperture tools. Top-level menu clicks refresh which items are
' visible before their drop-downs open. The stored light-curve handler reads a photometric memory
' file into a temporary reporting engine and passes its reports to a light-curve broker and a
' selector window.
Option Compare Text

Imports CSharpFITS
Imports System.Array
Imports System.IO
Imports System.Text.RegularExpressions

Imports System.Drawing.Imaging
Imports System.Math
Imports System.Net.Http
Imports System.Net.NetworkInformation
Imports System.Security.Cryptography
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Runtime.InteropServices

Imports System.Collections.Concurrent
Imports Accord.MachineLearning


Imports System.Windows.Forms
Imports AutoUpdaterDotNET
Imports Newtonsoft.Json
Imports ScottPlot.Drawing.Colormaps
Imports SkiaSharp
Imports Accord.Statistics.Kernels
Imports System.Linq
Imports Phoranso.ClassLibrary
Imports ScottPlot
Imports ScottPlot.Drawing
Imports Color = System.Drawing.Color
Imports ScottPlot.Styles

Partial Public Class PhotoRT
    Inherits Form

#Region "Misc Form Menus"


    ''' <summary>  Bring to front ImageMath form if open, else create a new one.
    '''  </summary>
    Private Sub ImageMath_TSMI_Click(sender As Object, e As EventArgs) Handles ImageMath_TSMI.Click
        ' Reuses the existing window while its visibility flag is set. Otherwise a fresh form
        ' replaces the stored reference. Show is not called here, unlike several handlers below.
        If ImageMathFormVisible Then
            ExtendedBringToFront(ImageMathForm)
        Else
            ImageMathForm = New ImageMathForm
            ImageMathForm.Initialize()
        End If
    End Sub

    ''' <summary>
    ''' There is no single-instance check, so each click opens another calibration window, and each
    ''' one is recorded in the shared list.
    ''' </summary>
    Private Sub CalibrateFiles_TSMI_Click(sender As Object, e As EventArgs) Handles CalibrateFiles_TSMI.Click
        CalibrateFilesForm = New CalibrateFilesForm
        ' Registration happens before Initialize, so the form is already listed if Initialize
        ' fails.
        AddCalibrateFilesFormToListOfCalibrateFilesForms(CalibrateFilesForm)
        CalibrateFilesForm.Initialize()
    End Sub

    ''' <summary>
    ''' Public, so other forms can register calibration windows they create. Nothing here removes
    ''' entries.
    ''' </summary>
    Public Sub AddCalibrateFilesFormToListOfCalibrateFilesForms(ByVal NewCalFilesForm As CalibrateFilesForm)
        Me.ListOfCalibrateFilesForms.Add(NewCalFilesForm)
    End Sub


#End Region
#Region "ImageCalibration Settings"

    Private Sub SettingsToolStripMenuItem2_Click(sender As Object, e As EventArgs) Handles SettingsToolStripMenuItem2.Click
        ' Holds the caught exception. The user only sees its message, in a box titled with the
        ' product name and the converted version string.
        Dim e2 As Exception
        Try
            ' While the settings window is flagged visible, no second instance is created.
            If mImageCalibrationSettingsFormVisible Then
                ' Form is visible, bring to front
                ExtendedBringToFront(mImageCalibrationSettingsForm)
                Exit Sub
            End If
            'Settings form is not visible
            mImageCalibrationSettingsForm = New ImageCalibrationSettingsForm
            mImageCalibrationSettingsForm.Initialize()
            mImageCalibrationSettingsForm.Show()

        Catch ex As Exception
            e2 = ex
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Phoranso " & Base.ConvertPhoransoProductVersionToAutoUpdaterVersion())
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the visibility of the calibration menu's items each time the top-level menu is
    ''' clicked, before its drop-down is used.
    ''' </summary>
    Private Sub ImageCalibrationMenu_Click(sender As Object, e As EventArgs) Handles Calibration_TSMI.Click
        UpdateMainMenuItemsVisibility()
    End Sub


#End Region
#Region "IDCard"
#Region "Create a new IDCard"
    ''' <summary>
    ''' A blank card uses Initialize(False, False). It is registered only after Initialize returns,
    ''' so a card whose Initialize throws never enters the list.
    ''' </summary>
    Private Sub NewToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles New_TSMI.Click
        mIDCardForm = New IDCardForm
        mIDCardForm.Initialize(False, False)
        AddIDCardToListOfIDCardForms(mIDCardForm)
    End Sub

#End Region
#Region "Open an existing IDCard"
    ''' <summary>
    ''' Opening an existing card uses IDCardPngForm, not IDCardForm, and does not add it to
    ''' ListOfIDCardForms. The invalidate and aperture broadcast helpers below therefore skip it.
    ''' </summary>
    Private Sub OpenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Open_TSMI.Click
        Dim e2 As Exception
        Try
            Dim IDcardForm1 As New IDCardPngForm
            IDcardForm1.MdiParent = Me ' before Show: Mono rebuilds a window made a child in its Load
            ' Show comes before Initialize here, which is the reverse of the blinker window's
            ' order.
            IDcardForm1.Show()
            IDcardForm1.Initialize()

        Catch ex As Exception
            e2 = ex
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Phoranso " & Base.ConvertPhoransoProductVersionToAutoUpdaterVersion())
        End Try
    End Sub

    ''' <summary>
    ''' The edit path differs from the new-card path only in the second Initialize flag being True.
    ''' Errors are caught with no message to the user.
    ''' </summary>
    Private Sub EditToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EditToolStripMenuItem.Click
        Dim e2 As Exception
        Try
            Dim EditIDcard As New IDCardForm
            EditIDcard.Initialize(False, True)
            AddIDCardToListOfIDCardForms(EditIDcard)

        Catch ex As Exception
            e2 = ex
        End Try
    End Sub

    Private Sub IDCardManager_TSMI_Click(sender As Object, e As EventArgs) Handles IDCardManager2_TSMI.Click
        Dim e2 As Exception
        Try
            ' This checks the stored field rather than a visibility flag. Once the manager has
            ' been created, later clicks bring that instance forward instead of building another.
            If IsSomething(Me.NewIDCardManagerForm) Then
                ExtendedBringToFront(Me.NewIDCardManagerForm)
                Exit Sub
            End If
            Me.NewIDCardManagerForm = New NewIDCardManagerForm
            ' The window is placed at the main window's top left before Initialize runs.
            ParentChildWindowPlacement(Me, Me.NewIDCardManagerForm, eWindowPlacementMethod.cTopLeftPlacement)
            Me.NewIDCardManagerForm.Initialize()
        Catch ex As Exception
            e2 = ex
        End Try
    End Sub

    Private Sub ImportFromFolder_Click(sender As Object, e As EventArgs) Handles ImportFromFolder.Click
        Dim e2 As Exception
        Try
            ' Folder import and zip import share one field and one flag, so only one import window
            ' exists, whichever source opened it.
            If mIDCardsImportFormVisible Then
                ' Menu is active
                ExtendedBringToFront(mIDCardsImportForm)
                Exit Sub
            End If
            'Import form is not visible
            mIDCardsImportForm = New IDCardImportForm
            ' False selects the folder source. This path has no explicit Show, while the zip path
            ' calls Show.
            mIDCardsImportForm.Initialize(False)
        Catch ex As Exception
            e2 = ex
        End Try
    End Sub

    Private Sub ImportFromZipFile_Click(sender As Object, e As EventArgs) Handles ImportFromZipFile.Click
        Dim e2 As Exception
        Try
            If mIDCardsImportFormVisible Then
                ' Menu is active
                ExtendedBringToFront(mIDCardsImportForm)
                Exit Sub
            End If
            'Import form is not visible
            mIDCardsImportForm = New IDCardImportForm
            ' True selects the zip source. Unlike the folder path, failures here are reported in a
            ' message box.
            mIDCardsImportForm.Initialize(True)
            mIDCardsImportForm.Show()
        Catch ex As Exception
            e2 = ex
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Phoranso " & Base.ConvertPhoransoProductVersionToAutoUpdaterVersion())
        End Try
    End Sub

    Private Sub ExportToFolder_Click(sender As Object, e As EventArgs) Handles ExportToFolder.Click
        Dim e2 As Exception
        Try
            ' Each click replaces the stored export form with a new one, centred on the main
            ' window. Folder and zip differ only in the Initialize flag.
            IDCardExportForm = New IDCardExportForm
            ParentChildWindowPlacement(Me, IDCardExportForm, eWindowPlacementMethod.cCenteredPlacement)
            IDCardExportForm.Initialize(False)
            IDCardExportForm.Show()

        Catch ex As Exception
            e2 = ex
        End Try
    End Sub

    Private Sub ExportToZipFile_Click(sender As Object, e As EventArgs) Handles ExportToZipFile.Click
        Dim e2 As Exception
        Try
            ' Same sequence as the folder export, with True passed to Initialize for the zip
            ' variant.
            IDCardExportForm = New IDCardExportForm
            ParentChildWindowPlacement(Me, IDCardExportForm, eWindowPlacementMethod.cCenteredPlacement)
            IDCardExportForm.Initialize(True)
            IDCardExportForm.Show()

        Catch ex As Exception
            e2 = ex
        End Try
    End Sub

#End Region
#Region "Keeping track of ID Cards"

    ''' <summary>
    ''' Every IDCardForm created by the new and edit handlers passes through here. The list feeds
    ''' the invalidate, removal and aperture broadcast helpers.
    ''' </summary>
    Public Sub AddIDCardToListOfIDCardForms(ByVal NewIDCard As IDCardForm)
        Me.ListOfIDCardForms.Add(NewIDCard)
    End Sub

#End Region
#Region "Show FOV form for IDCard of current active IDCard form"

    Private Sub IDCardsFOV_TSMI_Click(sender As Object, e As EventArgs) Handles IDCardsFOV_TSMI.Click
        Dim e2 As Exception
        Try
            ' The active MDI child must be an IDCardForm. A different form type, or no active
            ' child, raises an exception that the catch swallows silently.
            CType(ActiveMdiChild, IDCardForm).ShowFOVform()

        Catch ex As Exception
            e2 = ex
        End Try
    End Sub
#End Region
#End Region
#Region "IDCard Synchronization"
    Private Sub SynchronizeIDCardToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SynchronizeIDCardToolStripMenuItem.Click
        Dim e2 As Exception
        Try
            If mSynchronizeIDCardsFormVisible Then
                ' Menu is active
                ExtendedBringToFront(mSynchronizeIDCardsForm)
                Exit Sub
            End If
            'synchronize form is not visible
            'Instantiate a new synchronization form
            mSynchronizeIDCardsForm = New IDCardSynchronizeForm
            ' The sync window starts from the sync folder path held in the main settings.
            mSynchronizeIDCardsForm.Initialize(PM.MainLevel.SyncFolderPath)
            mSynchronizeIDCardsForm.Show()
            Exit Sub

        Catch ex As Exception
            e2 = ex
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Phoranso " & Base.ConvertPhoransoProductVersionToAutoUpdaterVersion())
        End Try
    End Sub

#End Region
#Region "IDCard Settings"
    Public Sub InvalidateAllVariableIDCards()
        ' Invalidate Image_PB in all variable ID cards
        For Each IDcardForm1 As IDCardForm In ListOfIDCardForms
            IDcardForm1.Image_PB_Invalidate()
        Next
    End Sub

    Public Sub RemoveIDCardFromListOfIDCardForms(ByVal UniqueTag As String)
        ' Search list of ID cards for ID card with Tag = UniqueTag
        Dim LastIndex As Short = CShort(ListOfIDCardForms.Count - 1)
        ' The loop walks backwards so that RemoveAt does not shift entries still to be visited.
        ' Every card whose tag matches is removed, not only the first.
        For ItemIndex As Short = LastIndex To 0 Step -1
            ' Tag is an Object compared late-bound with a String. Under Option Compare Text the
            ' match ignores case, so "Card1" matches "card1".
            If ListOfIDCardForms(ItemIndex).Tag = UniqueTag Then
                ' Found desired card
                ListOfIDCardForms.RemoveAt(ItemIndex)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Pushes a new star aperture into each registered card's aperture tool, skipping cards whose
    ''' tool is not visible. Setting a NumericUpDown Value outside its Minimum and Maximum throws
    ''' ArgumentOutOfRangeException, which is not caught here.
    ''' </summary>
    Public Sub UpdateApertureForm_StarAperture(ByVal NewVal As Integer)
        For Each IDCardForm1 As IDCardForm In ListOfIDCardForms
            If IDCardForm1.ApertureToolFormVisible Then
                IDCardForm1.ApertureToolForm.StarAperture_UD.Value = NewVal
            End If
        Next
    End Sub
    ''' <summary>
    ''' Same broadcast for the gap control, with the same range rule.
    ''' </summary>
    Public Sub UpdateApertureForm_Gap(ByVal NewVal As Integer)
        For Each IDCardForm1 As IDCardForm In ListOfIDCardForms
            If IDCardForm1.ApertureToolFormVisible Then
                IDCardForm1.ApertureToolForm.Gap_UD.Value = NewVal
            End If
        Next
    End Sub
    ''' <summary>
    ''' Same broadcast for the sky annulus control, with the same range rule.
    ''' </summary>
    Public Sub UpdateApertureForm_SkyAnnulus(ByVal NewVal As Integer)
        For Each IDCardForm1 As IDCardForm In ListOfIDCardForms
            If IDCardForm1.ApertureToolFormVisible Then
                IDCardForm1.ApertureToolForm.SkyAnnulus_UD.Value = NewVal
            End If
        Next
    End Sub
    ''' <summary>
    ''' Sets the exclude-stars checkbox on each visible aperture tool. Changing Checked raises that
    ''' box's CheckedChanged event.
    ''' </summary>
    Public Sub UpdateApertureForm_ExcludeStars(ByVal NewVal As Boolean)
        For Each IDCardForm1 As IDCardForm In ListOfIDCardForms
            If IDCardForm1.ApertureToolFormVisible Then
                IDCardForm1.ApertureToolForm.ExcludeStars_CB.Checked = NewVal
            End If
        Next
    End Sub


    ''' <summary>
    ''' Single-instance settings window, following the same flag check as the other settings
    ''' handlers.
    ''' </summary>
    Private Sub SettingsToolStripMenuItem3_Click(sender As Object, e As EventArgs) Handles SettingsToolStripMenuItem3.Click
        Dim e2 As Exception
        Try
            If mIDCardSettingsFormVisible Then
                ' Menu is active
                ExtendedBringToFront(mIDCardSettingsForm)
                Exit Sub
            End If
            'settings form is not visible
            mIDCardSettingsForm = New IDCardSettingsForm
            mIDCardSettingsForm.Initialize()
            mIDCardSettingsForm.Show()
            Exit Sub
        Catch ex As Exception
            e2 = ex
        End Try
    End Sub

#End Region
#Region "VariableIDCard"
    ''' <summary>
    ''' Refreshes the ID card menu's item visibility when it is clicked.
    ''' </summary>
    Private Sub VariableIDCardMenu_Click(sender As Object, e As EventArgs) Handles IDCard_TSMI.Click
        UpdateMainMenuItemsVisibility()
    End Sub


    ''' <summary>
    ''' Each click creates another photometry window and adds it to ListOfPhotometryForms.
    ''' Me.PhotometryForm always points to the most recent one, which is the one the memory-cleaning
    ''' handler uses for placement.
    ''' </summary>
    Private Sub WatchFolderToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles WatchFolderToolStripMenuItem.Click
        Me.PhotometryForm = New PhotometryForm
        ListOfPhotometryForms.Add(Me.PhotometryForm)
        Me.PhotometryForm.Initialize()
    End Sub

    Private Sub CleanPhotometryMemoryToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CleanPhotometryMemoryToolStripMenuItem.Click
        Dim e2 As Exception
        Try
            ' This reuse path calls plain BringToFront rather than ExtendedBringToFront.
            If CleanPhotometryMemoryFormVisible Then
                ' Menu is active
                Me.CleanPhotometryMemoryForm.BringToFront()
                Exit Sub
            End If
            ' Create new instance of form
            Me.CleanPhotometryMemoryForm = New CleanPhotometryMemoryForm
            ' Initialize runs before placement here, which is the reverse of the ID card manager's
            ' order.
            Me.CleanPhotometryMemoryForm.Initialize()
            ' With no photometry window yet, the cleaner is centred on the main window. Otherwise
            ' it goes to the top right of the latest photometry window.
            If IsNothing(Me.PhotometryForm) Then
                ParentChildWindowPlacement(Me, Me.CleanPhotometryMemoryForm, eWindowPlacementMethod.cCenteredPlacement)
            Else
                ParentChildWindowPlacement(Me.PhotometryForm, Me.CleanPhotometryMemoryForm, eWindowPlacementMethod.cTopRightPlacement)
            End If
            Me.CleanPhotometryMemoryForm.Show()
            Exit Sub

        Catch ex As Exception
            e2 = ex
        End Try
    End Sub

#Region "Photometry Settings"
    Private Sub SettingsToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles SettingsToolStripMenuItem1.Click
        Dim e2 As Exception
        Try
            ' Single-instance photometry settings window.
            If mPhotometrySettingsFormVisible Then
                ' Menu is active
                ExtendedBringToFront(mPhotometrySettingsForm)
                Exit Sub
            End If
            'settings form is not visible
            mPhotometrySettingsForm = New PhotometrySettingsForm
            mPhotometrySettingsForm.Initialize()
            mPhotometrySettingsForm.Show()
            Exit Sub
        Catch ex As Exception
            e2 = ex
        End Try
    End Sub

#End Region
#Region "Reports Settings"
    Private Sub ReportSettingsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ReportSettingsToolStripMenuItem.Click
        Dim e2 As Exception
        Try
            ' Single-instance report settings window.
            If mReportsSettingsFormVisible Then
                ' Menu is active
                ExtendedBringToFront(mReportsSettingsForm)
                Exit Sub
            End If
            'settings form is not visible
            mReportsSettingsForm = New ReportsSettingsForm
            mReportsSettingsForm.Initialize()
            mReportsSettingsForm.Show()
            Exit Sub
        Catch ex As Exception
            e2 = ex
        End Try
    End Sub

#End Region
#End Region
#Region "Photometry"
    ''' <summary>
    ''' Refreshes the photometry menu's item visibility when it is clicked.
    ''' </summary>
    Private Sub PhotometryMenu_Click(sender As Object, e As EventArgs) Handles PhotometricEngine_TSMI.Click
        UpdateMainMenuItemsVisibility()
    End Sub

#Region "Blinking of Images"

    Private Sub BlinkImagesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles BlinkImagesToolStripMenuItem.Click
        If mFitsBlinkerFormVisible Then
            ' Menu is active
            ExtendedBringToFront(mFitsBlinkerForm)
        Else
            mFitsBlinkerForm = New FitsBlinkerForm
            mFitsBlinkerForm.MdiParent = Me ' before Show: Mono rebuilds a window made a child in its Load
            ' Initialize runs after MdiParent is set and before Show.
            mFitsBlinkerForm.Initialize()
            mFitsBlinkerForm.Show()
        End If
    End Sub

#End Region

    ''' <summary>Bring to front Detect Transients form if open, else create a new one.
    ''' </summary>
    Private Sub DetectTransientsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DetectTransientsToolStripMenuItem.Click
        If mDetectTransientsFormVisible Then
            ' Menu is active
            ExtendedBringToFront(mDetectTransientsForm)
        Else
            ' The transient detector gets no Initialize call. Setting MdiParent and calling Show
            ' is all the setup done here.
            mDetectTransientsForm = New DetectTransientsForm_Claude
            mDetectTransientsForm.MdiParent = Me ' before Show: Mono rebuilds a window made a child in its Load
            mDetectTransientsForm.Show()
        End If
    End Sub
#End Region
#Region "Star Aperture Operations"

    Private Sub ApertureViewer_TSMI_Click(sender As Object, e As EventArgs) Handles ApertureViewer_TSMI.Click
        ' There is no Try here. If the active child is not an IDCardForm, or there is none, the
        ' exception escapes this handler.
        Dim CurrentIDCard As IDCardForm = CType(ActiveMdiChild, IDCardForm)
        CurrentIDCard.ShowApertureViewer()
    End Sub

#End Region
#Region "Light Curve generator"
#Region "Variable or New object detection"
    Private Sub DiscoverVariablesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DetectVariablesToolStripMenuItem.Click
        ' Each click replaces the stored discovery form with a new instance. Any earlier window is
        ' not closed.
        Me.DiscoverVariablesForm = New DiscoverVariablesForm
        Me.DiscoverVariablesForm.Initialize()

    End Sub


#End Region

#End Region
#Region "Concatenation Tools"
    Private Sub ImportTorvirenPhotometryStarSequences_TSMI_Click(sender As Object, e As EventArgs) Handles ImportTorvirenPhotometryDatabase_TSMI.Click
        Dim e2 As Exception
        Try
            ' Single-instance import window for the photometry database.
            If mTorvirenPhotometryImportFormVisible Then
                ' Menu is active
                ExtendedBringToFront(mTorvirenPhotometryImportForm)
                Exit Sub
            End If
            'Torviren Photometry Database settings form is not visible
            mTorvirenPhotometryImportForm = New TorvirenPhotometryImportForm
            mTorvirenPhotometryImportForm.Initialize()
            mTorvirenPhotometryImportForm.Show()
            Exit Sub
        Catch ex As Exception
            e2 = ex
        End Try
    End Sub
#End Region

    Private Sub DownloadedUCAC4Catalog_FromFTPServerToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FromFTPServerToolStripMenuItem.Click
        ' Each of the two catalogue download entries builds a new form on every click. Neither
        ' checks for an open instance.
        UCAC4installationForm = New UCAC4DownloadFormNew
        UCAC4installationForm.Initialize()
    End Sub

    Private Sub DownloadUCAC4Catalog_FromGoogleDriveToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FromGoogleDriveToolStripMenuItem.Click
        UCAC4installationGoogleDriveForm = New UCAC4DownloadFromGoogleDriveForm
        UCAC4installationGoogleDriveForm.Initialize()
    End Sub

#Region "Other Menu Items"


    Private Sub PlotStoredLightCurvesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PlotStoredLightCurvesToolStripMenuItem.Click
        Try
            ' Only photometric memory files are offered, starting in the last folder opened.
            Dim MemoryFileBrowseFileDialogBox As New OpenFileDialog()
            With MemoryFileBrowseFileDialogBox
                .Filter = "Phoranso Photometric Memory (*.prt)|*.prt"
                .Title = "Select Photometric Memory File"
                .InitialDirectory = PM.MainLevel.LatestOpenPath
            End With
            ' Cancelling the dialog leaves everything unchanged, including the saved folder.
            If MemoryFileBrowseFileDialogBox.ShowDialog() = DialogResult.OK Then
                Dim PathName = MemoryFileBrowseFileDialogBox.FileName()
                ' A temporary engine is used so that reading a file does not touch any live
                ' photometry window's reports.
                Dim TempReportingEngine As New ReportingEngine(Logger)
                ' The wait cursor is cleared on the empty-list exit, on the success path and in
                ' the catch.
                WaitCursor(True)
                TempReportingEngine.ReadReportingEngineMemoryContentsFromFile(PathName)
                ' generate list of target stars

                Dim TempStarList As New List(Of String)
                Dim TempTargetStarList As New List(Of PhotometryForm.TargetStarDescriptor)
                Dim TempLSBroker As New LightCurveBroker
                ' One label and one descriptor are made per stored report, so one target measured
                ' with several apertures yields several entries.
                For Each LocalReport As ReportingEngine.TargetStarReport In TempReportingEngine.mListOfAllReports
                    Dim TempStarNameWithAperture As String = LocalReport.TargetName & " ("
                    ' An aperture of -1.0 pixels marks a size scaled by FWHM. For target T with
                    ' factor 2.5, gap 3 and annulus 5, the label is "T (2.5xFWHM - 3 - 5)". A
                    ' fixed 8-pixel aperture gives "T (8 - 3 - 5)".
                    If LocalReport.mGlobalReportInfo.Aperture.Pixels = -1.0 Then
                        TempStarNameWithAperture += LocalReport.mGlobalReportInfo.ApertureFWHMfactor.ToString(Globalization.CultureInfo.InvariantCulture) & "xFWHM"
                    Else
                        TempStarNameWithAperture += LocalReport.mGlobalReportInfo.Aperture.Pixels.ToString(Globalization.CultureInfo.InvariantCulture)
                    End If
                    ' The label is closed as "(aperture - gap - annulus)", with a dot as decimal
                    ' separator in any culture, as the selector reads it. Identical labels from
                    ' different reports collapse into one entry in the Distinct step below.
                    TempStarNameWithAperture += " - " & LocalReport.mGlobalReportInfo.Gap.Pixels.ToString(Globalization.CultureInfo.InvariantCulture) & " - " & LocalReport.mGlobalReportInfo.SkyAnnulus.Pixels.ToString(Globalization.CultureInfo.InvariantCulture) & ")"
                    TempStarList.Add(TempStarNameWithAperture)
                    ' The descriptor holds the same numbers as the label, with the raw -1.0 kept
                    ' as the aperture when the FWHM factor applies.
                    Dim TempTargetDescriptor As New PhotometryForm.TargetStarDescriptor
                    TempTargetDescriptor.TargetName = LocalReport.TargetName
                    TempTargetDescriptor.StarAperture = LocalReport.mGlobalReportInfo.Aperture.Pixels
                    TempTargetDescriptor.FWHMfactor = LocalReport.mGlobalReportInfo.ApertureFWHMfactor
                    TempTargetDescriptor.Gap = LocalReport.mGlobalReportInfo.Gap.Pixels
                    TempTargetDescriptor.Annulus = LocalReport.mGlobalReportInfo.SkyAnnulus.Pixels
                    TempTargetStarList.Add(TempTargetDescriptor)
                Next

                ' Distinct on strings uses the default ordinal comparer. Option Compare Text does
                ' not apply, so labels differing only in case both stay.
                TempStarList = TempStarList.Distinct.ToList
                ' Whether duplicate descriptors collapse depends on how TargetStarDescriptor
                ' defines equality. After Distinct, the two lists need not line up index for
                ' index.
                TempTargetStarList = TempTargetStarList.Distinct.ToList
                WaitCursor(False)
                ' An empty report list stops here, before any form is built.
                If TempStarList.Count = 0 Then
                    MsgBox("No Target stars found in " & PathName, MsgBoxStyle.Exclamation, "Phoranso " & Base.ConvertPhoransoProductVersionToAutoUpdaterVersion())
                    Exit Sub
                End If
                ' This PhotometryForm only hosts the broker for the selector. It is not added to
                ' ListOfPhotometryForms and not stored in Me.PhotometryForm.
                Dim PhotometryFormToBeUsedToPlot As New PhotometryForm
                Dim SelectorForm As New PhotometryFormSelectorForm
                PhotometryFormToBeUsedToPlot.PhotometrySelectorForm = SelectorForm
                SelectorForm.ListOfTargetStars = TempStarList
                ' The broker takes its observations from all reports before it is attached. The
                ' selector is initialized last, so it sees both its star list and a filled broker.
                TempLSBroker.ExtractObsFromListOfAllReports(TempReportingEngine.mListOfAllReports)
                PhotometryFormToBeUsedToPlot.mLCBroker = TempLSBroker
                SelectorForm.Initialize_From_ListOfTargetStars(PhotometryFormToBeUsedToPlot)
                ' Save latest open path
                PM.MainLevel.LatestOpenPath = System.IO.Path.GetDirectoryName(PathName)
                PM.WriteMemoryToFile(False)
            End If
        Catch e2 As Exception
            ' Clears the wait cursor that may still be on when the read or setup fails.
            WaitCursor(False)
            MsgBox(e2.Message, MsgBoxStyle.Exclamation, "Phoranso " & Base.ConvertPhoransoProductVersionToAutoUpdaterVersion())
        End Try

    End Sub

    Private Sub JulianDayCalculator_TSMI_Click(sender As Object, e As EventArgs) Handles JulianDayCalculator_TSMI.Click
        Dim e2 As Exception
        Try
            If JDcalculatorFormVisible Then
                ' Menu is active
                JDcalculatorForm.BringToFront()
                Exit Sub
            End If
            'Julian Day Calculator form is not visible
            JDcalculatorForm = New JDcalculatorForm
            ' This handler sets the visibility flag itself, before Initialize, so a second click
            ' during setup reuses this instance.
            JDcalculatorFormVisible = True
            JDcalculatorForm.Initialize()
            JDcalculatorForm.Show()
            ' The window is positioned after Show, using SX and SY with 50.
            JDcalculatorForm.Left = SX(50)
            JDcalculatorForm.Top = SY(50)
            Exit Sub

        Catch ex As Exception
            e2 = ex
            ' When setup fails and the window is not on screen, the flag is cleared so the next
            ' click can try again.
            If JDcalculatorForm Is Nothing OrElse Not JDcalculatorForm.Visible Then JDcalculatorFormVisible = False
        End Try
    End Sub


    Private Sub EphemerisCalculatorTSMI_Click(sender As Object, e As EventArgs) Handles EphemerisCalculatorTSMI.Click
        Dim e2 As Exception
        Try
            If EphemerisFormVisible Then
                ' Menu is active
                EphemerisForm.BringToFront()
                Exit Sub
            End If
            'Ephemeris Calculator form is not visible
            EphemerisForm = New EphemerisCalculatorForm
            ' Same flag handling as the Julian day calculator, with the window positioned using SX
            ' and SY with 100.
            EphemerisFormVisible = True
            EphemerisForm.Initialize()
            EphemerisForm.Show()
            EphemerisForm.Left = SX(100)
            EphemerisForm.Top = SY(100)

            Exit Sub

        Catch ex As Exception
            e2 = ex
            ' Clears the flag after a failure unless the window is already visible.
            If EphemerisForm Is Nothing OrElse Not EphemerisForm.Visible Then EphemerisFormVisible = False
        End Try
    End Sub

    Private Sub FITSHeaderEditorToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FITSHeaderEditorToolStripMenuItem.Click
        Dim e2 As Exception
        Try
            ' Single-instance header editor. There is no Show call here.
            If HeaderEditorFormVisible Then
                ' Menu is active
                HeaderEditorForm.BringToFront()
                Exit Sub
            End If
            'Header editor form is not visible
            HeaderEditorForm = New HeaderEditorForm
            HeaderEditorForm.Initialize()
        Catch ex As Exception
            e2 = ex
        End Try
    End Sub

    Private Sub AAVSOVSXInfoToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AAVSOVSXInfoToolStripMenuItem.Click
        Dim e2 As Exception
        Try
            ' Single-instance variable star info window. As with the header editor, there is no
            ' Show call.
            If AAVSOvsxInfoFormVisible Then
                ' Menu is active
                AAVSOvsxInfoForm.BringToFront()
                Exit Sub
            End If
            'VSX info form is not visible
            AAVSOvsxInfoForm = New AAVSOvsxInfoForm
            AAVSOvsxInfoForm.Initialize()
        Catch ex As Exception
            e2 = ex
        End Try
    End Sub

#End Region


    Private Sub AIAssistedToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AIAssistedToolStripMenuItem.Click
        Dim e2 As Exception
        Try
            ' The selector belongs to the active ID card, not to the main window. The card's own
            ' flag and field decide reuse.
            Dim CurrentIDCard As IDCardForm = CType(ActiveMdiChild, IDCardForm)
            ' Reusing an open selector also runs PerformAnalysis again, so each click refreshes
            ' the analysis.
            If CurrentIDCard.mAIassistedStarApertureSelectorFormVisible Then
                ' Menu is active
                CurrentIDCard.mAIassistedStarApertureSelectorForm.BringToFront()
                CurrentIDCard.mAIassistedStarApertureSelectorForm.PerformAnalysis()
                Exit Sub
            End If
            'Selector form is not visible
            CurrentIDCard.mAIassistedStarApertureSelectorForm = New AIassistedStarApertureSelectorForm(CurrentIDCard)
            CurrentIDCard.mAIassistedStarApertureSelectorForm.Initialize()
            CurrentIDCard.mAIassistedStarApertureSelectorForm.PerformAnalysis()
        Catch ex As Exception
            e2 = ex
        End Try
    End Sub

    Private Sub ManualToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ManualToolStripMenuItem.Click
        Dim e2 As Exception
        Try
            Dim CurrentIDCard As IDCardForm = CType(ActiveMdiChild, IDCardForm)
            ' The manual selector is also per card. Unlike the assisted one, reusing it runs no
            ' new analysis.
            If CurrentIDCard.mStarApertureSelectorFormVisible Then
                ' Menu is active
                CurrentIDCard.mStarApertureSelectorForm.BringToFront()
                Exit Sub
            End If
            'Selector form is not visible
            CurrentIDCard.mStarApertureSelectorForm = New OptimalStarApertureSelectorForm(CurrentIDCard)
            CurrentIDCard.mStarApertureSelectorForm.Initialize()
        Catch ex As Exception
            e2 = ex
        End Try
    End Sub

#Region "Utilities"
#Region "Tools Menu"

    ''' <summary>
    ''' Refreshes the tools menu's item visibility when it is clicked.
    ''' </summary>
    Private Sub ToolsMenu_Click(sender As Object, e As EventArgs) Handles Tools_TSMI.Click
        UpdateMainMenuItemsVisibility()
    End Sub

#End Region
#Region "Closing IDcards windows"

    Private Sub CloseAllToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CloseAllToolStripMenuItem.Click
        ' Find all the forms open (except this parent)
        Dim FormsToClose As List(Of Form) = My.Application.OpenForms.Cast(Of Form)().Except(New Form() {Me}).ToList

        ' Close all the open forms
        FormsToClose.ForEach(Sub(openForm) openForm.Close())

        ' Reset IDcard forms left-top
        IDCardFormPreviousLeft = 0
        ' Both stored card positions are reset to 0 once the windows are closed.
        IDCardFormPreviousTop = 0
    End Sub

    Private Sub CloseAlllightCurvesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CloseAlllightCurvesToolStripMenuItem.Click
        ' Find all the forms open (except this parent)
        Dim FormsToClose As List(Of Form) = My.Application.OpenForms.Cast(Of Form)().Except(New Form() {Me}).ToList

        ' Close lightcurves forms
        FormsToClose.ForEach(Sub(openForm)
                                 ' The tag test ignores case under Option Compare Text. A form
                                 ' whose Tag is Nothing compares as an empty string, so it stays
                                 ' open.
                                 If openForm.Tag = "Lightcurve" Then openForm.Close()
                             End Sub)

    End Sub

#End Region

    ''' <summary>
    ''' Refreshes the window menu's item visibility when it is clicked.
    ''' </summary>
    Private Sub WindowMenu_Click(sender As Object, e As EventArgs) Handles Window_TSMI.Click
        UpdateMainMenuItemsVisibility()
    End Sub

#End Region
#Region "Help"
#Region "About"
    Private Sub AboutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AboutPhotoRTToolStripMenuItem.Click
        Dim e2 As Exception
        Try
            ' The about view reuses the splash screen window in about mode.
            If mSplashScreenIsVisible Then
                ' Form is visible, bring to front
                mSplashScreen.BringToFront()
                Exit Sub
            End If
            ' Splash screen is not visible
            mSplashScreen = New SplashScreen

            ' Manual start position is needed so that the Location set below is honoured instead
            ' of the default placement.
            mSplashScreen.StartPosition = FormStartPosition.Manual
            ' The window is centred horizontally on the main window's width. Vertically it sits
            ' above centre, by the splash height divided by 1.2. With Left 0, Width 1200, Top 100, Height
            ' 800 and a 400x300 splash: X = 0 + 600 - 200 = 400 and Y = 100 + 400 - 250 = 250.
            Dim t As New Point(CInt(Me.Left + Me.Width / 2 - mSplashScreen.Width / 2), CInt(Me.Top + Me.Height / 2 - mSplashScreen.Height / 1.2))
            mSplashScreen.Location = t
            ' About mode is set before Show so the form starts in that mode.
            mSplashScreen.AboutMode = True
            ' Set before Show as well, as in ShowSplashScreen.
            mSplashScreen.MdiParent = Me
            mSplashScreen.Show()

        Catch ex As Exception
            e2 = ex
        End Try
    End Sub



#End Region
#Region "AAVSO Report Concatenator"
    Private Sub AAVSOReportsConcatenatorToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AAVSOReportsConcatenatorToolStripMenuItem.Click
        Dim e2 As Exception
        Try
            ' Single-instance report concatenator, reused through plain BringToFront.
            If mAAVSOReportsConcatenatorVisible Then
                ' Form is visible, bring to front
                mAAVSOReportsConcatenator.BringToFront()
                Exit Sub
            End If
            mAAVSOReportsConcatenator = New AAVSOReportsConcatenatorForm
            mAAVSOReportsConcatenator.Initialize()
            mAAVSOReportsConcatenator.Show()
        Catch ex As Exception
            e2 = ex
        End Try
    End Sub

#End Region
#Region "Color FITS files splitter"
    Private Sub SplitColorFITSFilesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SplitColorFITSFilesToolStripMenuItem.Click
        Dim e2 As Exception
        Try
            ' Single-instance colour file splitter.
            If mSplitFitsFilesFormVisible Then
                ' Menu is active
                mSplitFitsFilesForm.BringToFront()
                Exit Sub
            End If
            'SplitFitsFiles form is not visible
            mSplitFitsFilesForm = New SplitFitsFilesForm
            mSplitFitsFilesForm.Initialize()
            mSplitFitsFilesForm.Show()
            Exit Sub
        Catch ex As Exception
            e2 = ex
        End Try

    End Sub


#End Region

    Private Sub UserGuidelocalToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UserGuidelocalToolStripMenuItem.Click
        Try
            ' Opens the local help file from the application's startup folder, built with a
            ' backslash separator. Any failure, such as a missing file, is ignored.
            System.Windows.Forms.Help.ShowHelp(Me, System.Windows.Forms.Application.StartupPath & "\Phoranso User Guide.chm")

        Catch ex As Exception

        End Try

    End Sub


    Private Sub UserGuideinternetToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UserGuideinternetToolStripMenuItem.Click
        Try
            ' Opens the online guide under the site address from the settings. Process.Start on a
            ' URL hands it to the system's default handler, and errors are ignored.
            System.Diagnostics.Process.Start(PM.MainLevel.PhoransoWebsite & "/UserGuideHTML/html/Phoranso User Guide.html")

        Catch ex As Exception

        End Try
    End Sub


    Private Sub PhoransoWebsiteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PhotoRTWebsiteToolStripMenuItem.Click
        Try
            ' Opens the intro anchor of the same site, ignoring errors.
            System.Diagnostics.Process.Start(PM.MainLevel.PhoransoWebsite & "/#intro")

        Catch ex As Exception

        End Try
    End Sub

    Private Sub RegisterOnlineToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RegisterOnlineToolStripMenuItem.Click
        Try
            ' Opens the purchase anchor of the same site, ignoring errors.
            System.Diagnostics.Process.Start(PM.MainLevel.PhoransoWebsite & "/#purchase")

        Catch ex As Exception

        End Try
    End Sub

    Private Sub ShowLicenseInformationMenuItem_Click(sender As Object, e As EventArgs) Handles ShowHWFPToolStripMenuItem.Click


        ' The three strings start as Nothing and are passed to Graphics_Info. The lines below then
        ' show them as version, hardware fingerprint and registration text.
        Dim PhoransoVersion As String = Nothing
        Dim HWFPinString As String = Nothing
        Dim licenseString As String = Nothing
        mySiLP.Graphics_Info(PhoransoVersion, HWFPinString, licenseString)
        Dim s As String = " Version information for " & Chr(34) & "Phoranso"
        ' sa(2) declares three elements, indexes 0 to 2, one per information line.
        Dim sa(2) As String
        sa(0) = "Version                  : " & PhoransoVersion
        sa(1) = "Hardware fingerprint     : " & HWFPinString
        sa(2) = "Registration information : " & licenseString
        ' A single OK button is offered.
        Dim sbuttons(0) As String
        sbuttons(0) = "OK"
        ' EraseForm runs before ShowMyDialogBox, which then shows the caption, the three lines,
        ' the button and an information icon.
        mySiLP.EraseForm()
        mySiLP.ShowMyDialogBox(s, sa, sbuttons, MessageBoxIcon.Information, "License information")

    End Sub

#End Region


End Class
