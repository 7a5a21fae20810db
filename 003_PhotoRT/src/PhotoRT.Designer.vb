Partial Class PhotoRT
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New ComponentModel.Container
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(PhotoRT))
        MenuStrip1 = New MenuStrip()
        File_TSMI = New ToolStripMenuItem()
        OpenFile_TSMI = New ToolStripMenuItem()
        SaveFITSFileAsToolStripMenuItem = New ToolStripMenuItem()
        ToolStripSeparator3 = New ToolStripSeparator()
        Settings_TSMI = New ToolStripMenuItem()
        ToolStripSeparator4 = New ToolStripSeparator()
        MRUFileList_TSMI = New ToolStripMenuItem()
        Exit_TSMI = New ToolStripMenuItem()
        Calibration_TSMI = New ToolStripMenuItem()
        ImageMath_TSMI = New ToolStripMenuItem()
        CalibrateFiles_TSMI = New ToolStripMenuItem()
        SplitColorFITSFilesToolStripMenuItem = New ToolStripMenuItem()
        ToolStripSeparator15 = New ToolStripSeparator()
        SettingsToolStripMenuItem2 = New ToolStripMenuItem()
        IDCard_TSMI = New ToolStripMenuItem()
        New_TSMI = New ToolStripMenuItem()
        Open_TSMI = New ToolStripMenuItem()
        EditToolStripMenuItem = New ToolStripMenuItem()
        ToolStripSeparator1 = New ToolStripSeparator()
        IDCardManager2_TSMI = New ToolStripMenuItem()
        ToolStripSeparator5 = New ToolStripSeparator()
        IDCardsFOV_TSMI = New ToolStripMenuItem()
        ToolStripSeparator2 = New ToolStripSeparator()
        SynchronizeIDCardToolStripMenuItem = New ToolStripMenuItem()
        Import_TSMI = New ToolStripMenuItem()
        ImportFromFolder = New ToolStripMenuItem()
        ImportFromZipFile = New ToolStripMenuItem()
        Export_TSMI = New ToolStripMenuItem()
        ExportToFolder = New ToolStripMenuItem()
        ExportToZipFile = New ToolStripMenuItem()
        ToolStripSeparator16 = New ToolStripSeparator()
        SettingsToolStripMenuItem3 = New ToolStripMenuItem()
        PhotometricEngine_TSMI = New ToolStripMenuItem()
        WatchFolderToolStripMenuItem = New ToolStripMenuItem()
        CleanPhotometryMemoryToolStripMenuItem = New ToolStripMenuItem()
        ToolStripSeparator13 = New ToolStripSeparator()
        SettingsToolStripMenuItem1 = New ToolStripMenuItem()
        ReportSettingsToolStripMenuItem = New ToolStripMenuItem()
        Discovery_TSMI = New ToolStripMenuItem()
        BlinkImagesToolStripMenuItem = New ToolStripMenuItem()
        ToolStripSeparator18 = New ToolStripSeparator()
        DetectVariablesToolStripMenuItem = New ToolStripMenuItem()
        DetectTransientsToolStripMenuItem = New ToolStripMenuItem()
        Tools_TSMI = New ToolStripMenuItem()
        ApertureViewer_TSMI = New ToolStripMenuItem()
        FITSHeaderEditorToolStripMenuItem = New ToolStripMenuItem()
        ToolStripSeparator9 = New ToolStripSeparator()
        PlotStoredLightCurvesToolStripMenuItem = New ToolStripMenuItem()
        ToolStripSeparator19 = New ToolStripSeparator()
        OptimalStarApertureFinderToolStripMenuItem = New ToolStripMenuItem()
        AIAssistedToolStripMenuItem = New ToolStripMenuItem()
        ManualToolStripMenuItem = New ToolStripMenuItem()
        ToolStripSeparator17 = New ToolStripSeparator()
        JulianDayCalculator_TSMI = New ToolStripMenuItem()
        EphemerisCalculatorTSMI = New ToolStripMenuItem()
        ToolStripSeparator6 = New ToolStripSeparator()
        AAVSOVSXInfoToolStripMenuItem = New ToolStripMenuItem()
        AAVSOReportsConcatenatorToolStripMenuItem = New ToolStripMenuItem()
        ToolStripSeparator14 = New ToolStripSeparator()
        ImportTorvirenPhotometryDatabase_TSMI = New ToolStripMenuItem()
        DownloadUCAC4CatalogToolStripMenuItem = New ToolStripMenuItem()
        FromGoogleDriveToolStripMenuItem = New ToolStripMenuItem()
        FromFTPServerToolStripMenuItem = New ToolStripMenuItem()
        Window_TSMI = New ToolStripMenuItem()
        CloseAllToolStripMenuItem = New ToolStripMenuItem()
        CloseAlllightCurvesToolStripMenuItem = New ToolStripMenuItem()
        Help_TSMI = New ToolStripMenuItem()
        UserGuidelocalToolStripMenuItem = New ToolStripMenuItem()
        UserGuideinternetToolStripMenuItem = New ToolStripMenuItem()
        ToolStripSeparator7 = New ToolStripSeparator()
        PhotoRTWebsiteToolStripMenuItem = New ToolStripMenuItem()
        RegisterOnlineToolStripMenuItem = New ToolStripMenuItem()
        ShowHWFPToolStripMenuItem = New ToolStripMenuItem()
        ToolStripSeparator8 = New ToolStripSeparator()
        TutorialToolStripMenuItem = New ToolStripMenuItem()
        FromGoogleDriveToolStripMenuItem1 = New ToolStripMenuItem()
        TutorialDownloadTSMU = New ToolStripMenuItem()
        ToolStripSeparator10 = New ToolStripSeparator()
        AboutPhotoRTToolStripMenuItem = New ToolStripMenuItem()
        RightMouseClickPopUp_CMS = New ContextMenuStrip(components)
        RightClick_FullView = New ToolStripMenuItem()
        ToolStripSeparator11 = New ToolStripSeparator()
        RightClick_CopyImageToClipboard = New ToolStripMenuItem()
        RightClick_CopyImageToPngFile = New ToolStripMenuItem()
        ToolStripSeparator12 = New ToolStripSeparator()
        RightClick_Properties = New ToolStripMenuItem()
        RightClick_OpenFitsImage = New ToolStripMenuItem()
        RightClick_OpenAndSolveFitsImage = New ToolStripMenuItem()
        MenuStrip1.SuspendLayout()
        RightMouseClickPopUp_CMS.SuspendLayout()
        SuspendLayout()
        ' 
        ' MenuStrip1
        ' 
        MenuStrip1.Font = New Font("Segoe UI", 9F)
        MenuStrip1.ImageScalingSize = New Size(20, 20)
        MenuStrip1.Items.AddRange(New ToolStripItem() {File_TSMI, Calibration_TSMI, IDCard_TSMI, PhotometricEngine_TSMI, Discovery_TSMI, Tools_TSMI, Window_TSMI, Help_TSMI})
        MenuStrip1.Location = New Point(0, 0)
        MenuStrip1.Name = "MenuStrip1"
        MenuStrip1.Padding = New Padding(5, 2, 0, 2)
        MenuStrip1.Size = New Size(918, 24)
        MenuStrip1.TabIndex = 0
        MenuStrip1.Text = "MainMenu_MS"
        ' 
        ' File_TSMI
        ' 
        File_TSMI.DropDownItems.AddRange(New ToolStripItem() {OpenFile_TSMI, SaveFITSFileAsToolStripMenuItem, ToolStripSeparator3, Settings_TSMI, ToolStripSeparator4, MRUFileList_TSMI, Exit_TSMI})
        File_TSMI.Name = "File_TSMI"
        File_TSMI.Size = New Size(37, 20)
        File_TSMI.Text = "&File"
        ' 
        ' OpenFile_TSMI
        ' 
        OpenFile_TSMI.Name = "OpenFile_TSMI"
        OpenFile_TSMI.Size = New Size(168, 22)
        OpenFile_TSMI.Text = "&Open FITS file..."
        ' 
        ' SaveFITSFileAsToolStripMenuItem
        ' 
        SaveFITSFileAsToolStripMenuItem.Name = "SaveFITSFileAsToolStripMenuItem"
        SaveFITSFileAsToolStripMenuItem.Size = New Size(168, 22)
        SaveFITSFileAsToolStripMenuItem.Text = "S&ave FITS file as ..."
        ' 
        ' ToolStripSeparator3
        ' 
        ToolStripSeparator3.Name = "ToolStripSeparator3"
        ToolStripSeparator3.Size = New Size(165, 6)
        ' 
        ' Settings_TSMI
        ' 
        Settings_TSMI.Name = "Settings_TSMI"
        Settings_TSMI.Size = New Size(168, 22)
        Settings_TSMI.Text = "&Settings..."
        ' 
        ' ToolStripSeparator4
        ' 
        ToolStripSeparator4.Name = "ToolStripSeparator4"
        ToolStripSeparator4.Size = New Size(165, 6)
        ' 
        ' MRUFileList_TSMI
        ' 
        MRUFileList_TSMI.Name = "MRUFileList_TSMI"
        MRUFileList_TSMI.Size = New Size(168, 22)
        MRUFileList_TSMI.Text = "&Recent Files"
        ' 
        ' Exit_TSMI
        ' 
        Exit_TSMI.Name = "Exit_TSMI"
        Exit_TSMI.Size = New Size(168, 22)
        Exit_TSMI.Text = "E&xit"
        ' 
        ' Calibration_TSMI
        ' 
        Calibration_TSMI.DropDownItems.AddRange(New ToolStripItem() {ImageMath_TSMI, CalibrateFiles_TSMI, SplitColorFITSFilesToolStripMenuItem, ToolStripSeparator15, SettingsToolStripMenuItem2})
        Calibration_TSMI.Name = "Calibration_TSMI"
        Calibration_TSMI.Size = New Size(112, 20)
        Calibration_TSMI.Text = "&Image processing"
        ' 
        ' ImageMath_TSMI
        ' 
        ImageMath_TSMI.Name = "ImageMath_TSMI"
        ImageMath_TSMI.Size = New Size(187, 22)
        ImageMath_TSMI.Text = "&Image math..."
        ' 
        ' CalibrateFiles_TSMI
        ' 
        CalibrateFiles_TSMI.Name = "CalibrateFiles_TSMI"
        CalibrateFiles_TSMI.Size = New Size(187, 22)
        CalibrateFiles_TSMI.Text = "&Calibrate files..."
        ' 
        ' SplitColorFITSFilesToolStripMenuItem
        ' 
        SplitColorFITSFilesToolStripMenuItem.Name = "SplitColorFITSFilesToolStripMenuItem"
        SplitColorFITSFilesToolStripMenuItem.Size = New Size(187, 22)
        SplitColorFITSFilesToolStripMenuItem.Text = "Split Color FITS files..."
        ' 
        ' ToolStripSeparator15
        ' 
        ToolStripSeparator15.Name = "ToolStripSeparator15"
        ToolStripSeparator15.Size = New Size(184, 6)
        ' 
        ' SettingsToolStripMenuItem2
        ' 
        SettingsToolStripMenuItem2.Name = "SettingsToolStripMenuItem2"
        SettingsToolStripMenuItem2.Size = New Size(187, 22)
        SettingsToolStripMenuItem2.Text = "Settings..."
        ' 
        ' IDCard_TSMI
        ' 
        IDCard_TSMI.DropDownItems.AddRange(New ToolStripItem() {New_TSMI, Open_TSMI, EditToolStripMenuItem, ToolStripSeparator1, IDCardManager2_TSMI, ToolStripSeparator5, IDCardsFOV_TSMI, ToolStripSeparator2, SynchronizeIDCardToolStripMenuItem, Import_TSMI, Export_TSMI, ToolStripSeparator16, SettingsToolStripMenuItem3})
        IDCard_TSMI.Name = "IDCard_TSMI"
        IDCard_TSMI.Size = New Size(102, 20)
        IDCard_TSMI.Text = "&Variable ID Card"
        ' 
        ' New_TSMI
        ' 
        New_TSMI.Name = "New_TSMI"
        New_TSMI.Size = New Size(206, 22)
        New_TSMI.Text = "&New..."
        ' 
        ' Open_TSMI
        ' 
        Open_TSMI.Name = "Open_TSMI"
        Open_TSMI.Size = New Size(206, 22)
        Open_TSMI.Text = "&Open..."
        ' 
        ' EditToolStripMenuItem
        ' 
        EditToolStripMenuItem.Name = "EditToolStripMenuItem"
        EditToolStripMenuItem.Size = New Size(206, 22)
        EditToolStripMenuItem.Text = "Edit..."
        ' 
        ' ToolStripSeparator1
        ' 
        ToolStripSeparator1.Name = "ToolStripSeparator1"
        ToolStripSeparator1.Size = New Size(203, 6)
        ' 
        ' IDCardManager2_TSMI
        ' 
        IDCardManager2_TSMI.Name = "IDCardManager2_TSMI"
        IDCardManager2_TSMI.Size = New Size(206, 22)
        IDCardManager2_TSMI.Text = "ID Cards &manager..."
        ' 
        ' ToolStripSeparator5
        ' 
        ToolStripSeparator5.Name = "ToolStripSeparator5"
        ToolStripSeparator5.Size = New Size(203, 6)
        ' 
        ' IDCardsFOV_TSMI
        ' 
        IDCardsFOV_TSMI.Name = "IDCardsFOV_TSMI"
        IDCardsFOV_TSMI.Size = New Size(206, 22)
        IDCardsFOV_TSMI.Text = "ID &Cards matching FOV..."
        ' 
        ' ToolStripSeparator2
        ' 
        ToolStripSeparator2.Name = "ToolStripSeparator2"
        ToolStripSeparator2.Size = New Size(203, 6)
        ' 
        ' SynchronizeIDCardToolStripMenuItem
        ' 
        SynchronizeIDCardToolStripMenuItem.Name = "SynchronizeIDCardToolStripMenuItem"
        SynchronizeIDCardToolStripMenuItem.Size = New Size(206, 22)
        SynchronizeIDCardToolStripMenuItem.Text = "Synchronize ID Cards"
        ' 
        ' Import_TSMI
        ' 
        Import_TSMI.DropDownItems.AddRange(New ToolStripItem() {ImportFromFolder, ImportFromZipFile})
        Import_TSMI.Name = "Import_TSMI"
        Import_TSMI.Size = New Size(206, 22)
        Import_TSMI.Text = "&Import ID Cards"
        ' 
        ' ImportFromFolder
        ' 
        ImportFromFolder.Name = "ImportFromFolder"
        ImportFromFolder.Size = New Size(148, 22)
        ImportFromFolder.Text = "From folder..."
        ' 
        ' ImportFromZipFile
        ' 
        ImportFromZipFile.Name = "ImportFromZipFile"
        ImportFromZipFile.Size = New Size(148, 22)
        ImportFromZipFile.Text = "From zip file..."
        ' 
        ' Export_TSMI
        ' 
        Export_TSMI.DropDownItems.AddRange(New ToolStripItem() {ExportToFolder, ExportToZipFile})
        Export_TSMI.Name = "Export_TSMI"
        Export_TSMI.Size = New Size(206, 22)
        Export_TSMI.Text = "&Export ID Cards"
        ' 
        ' ExportToFolder
        ' 
        ExportToFolder.Name = "ExportToFolder"
        ExportToFolder.Size = New Size(133, 22)
        ExportToFolder.Text = "To folder..."
        ' 
        ' ExportToZipFile
        ' 
        ExportToZipFile.Name = "ExportToZipFile"
        ExportToZipFile.Size = New Size(133, 22)
        ExportToZipFile.Text = "To zip file..."
        ' 
        ' ToolStripSeparator16
        ' 
        ToolStripSeparator16.Name = "ToolStripSeparator16"
        ToolStripSeparator16.Size = New Size(203, 6)
        ' 
        ' SettingsToolStripMenuItem3
        ' 
        SettingsToolStripMenuItem3.Name = "SettingsToolStripMenuItem3"
        SettingsToolStripMenuItem3.Size = New Size(206, 22)
        SettingsToolStripMenuItem3.Text = "Settings..."
        ' 
        ' PhotometricEngine_TSMI
        ' 
        PhotometricEngine_TSMI.DropDownItems.AddRange(New ToolStripItem() {WatchFolderToolStripMenuItem, CleanPhotometryMemoryToolStripMenuItem, ToolStripSeparator13, SettingsToolStripMenuItem1, ReportSettingsToolStripMenuItem})
        PhotometricEngine_TSMI.Name = "PhotometricEngine_TSMI"
        PhotometricEngine_TSMI.Size = New Size(82, 20)
        PhotometricEngine_TSMI.Text = "&Photometry"
        PhotometricEngine_TSMI.ToolTipText = "Photometric engine"
        ' 
        ' WatchFolderToolStripMenuItem
        ' 
        WatchFolderToolStripMenuItem.Name = "WatchFolderToolStripMenuItem"
        WatchFolderToolStripMenuItem.Size = New Size(230, 22)
        WatchFolderToolStripMenuItem.Text = "&Photometry..."
        ' 
        ' CleanPhotometryMemoryToolStripMenuItem
        ' 
        CleanPhotometryMemoryToolStripMenuItem.Name = "CleanPhotometryMemoryToolStripMenuItem"
        CleanPhotometryMemoryToolStripMenuItem.Size = New Size(230, 22)
        CleanPhotometryMemoryToolStripMenuItem.Text = "&Clean Photometric memory..."
        ' 
        ' ToolStripSeparator13
        ' 
        ToolStripSeparator13.Name = "ToolStripSeparator13"
        ToolStripSeparator13.Size = New Size(227, 6)
        ' 
        ' SettingsToolStripMenuItem1
        ' 
        SettingsToolStripMenuItem1.Name = "SettingsToolStripMenuItem1"
        SettingsToolStripMenuItem1.Size = New Size(230, 22)
        SettingsToolStripMenuItem1.Text = "Photometry &Settings..."
        ' 
        ' ReportSettingsToolStripMenuItem
        ' 
        ReportSettingsToolStripMenuItem.Name = "ReportSettingsToolStripMenuItem"
        ReportSettingsToolStripMenuItem.Size = New Size(230, 22)
        ReportSettingsToolStripMenuItem.Text = "&Report Settings..."
        ' 
        ' Discovery_TSMI
        ' 
        Discovery_TSMI.DropDownItems.AddRange(New ToolStripItem() {BlinkImagesToolStripMenuItem, ToolStripSeparator18, DetectVariablesToolStripMenuItem, DetectTransientsToolStripMenuItem})
        Discovery_TSMI.Name = "Discovery_TSMI"
        Discovery_TSMI.Size = New Size(70, 20)
        Discovery_TSMI.Text = "&Discovery"
        ' 
        ' BlinkImagesToolStripMenuItem
        ' 
        BlinkImagesToolStripMenuItem.Name = "BlinkImagesToolStripMenuItem"
        BlinkImagesToolStripMenuItem.Size = New Size(281, 22)
        BlinkImagesToolStripMenuItem.Text = "&Blink images..."
        ' 
        ' ToolStripSeparator18
        ' 
        ToolStripSeparator18.Name = "ToolStripSeparator18"
        ToolStripSeparator18.Size = New Size(278, 6)
        ' 
        ' DetectVariablesToolStripMenuItem
        ' 
        DetectVariablesToolStripMenuItem.Name = "DetectVariablesToolStripMenuItem"
        DetectVariablesToolStripMenuItem.Size = New Size(281, 22)
        DetectVariablesToolStripMenuItem.Text = "Detect &Variables (Photometry)..."
        ' 
        ' DetectTransientsToolStripMenuItem
        ' 
        DetectTransientsToolStripMenuItem.Name = "DetectTransientsToolStripMenuItem"
        DetectTransientsToolStripMenuItem.Size = New Size(281, 22)
        DetectTransientsToolStripMenuItem.Text = "Detect &Transients (Image Subtraction)..."
        ' 
        ' Tools_TSMI
        ' 
        Tools_TSMI.DropDownItems.AddRange(New ToolStripItem() {ApertureViewer_TSMI, FITSHeaderEditorToolStripMenuItem, ToolStripSeparator9, PlotStoredLightCurvesToolStripMenuItem, ToolStripSeparator19, OptimalStarApertureFinderToolStripMenuItem, ToolStripSeparator17, JulianDayCalculator_TSMI, EphemerisCalculatorTSMI, ToolStripSeparator6, AAVSOVSXInfoToolStripMenuItem, AAVSOReportsConcatenatorToolStripMenuItem, ToolStripSeparator14, ImportTorvirenPhotometryDatabase_TSMI, DownloadUCAC4CatalogToolStripMenuItem})
        Tools_TSMI.Name = "Tools_TSMI"
        Tools_TSMI.Size = New Size(47, 20)
        Tools_TSMI.Text = "&Tools"
        ' 
        ' ApertureViewer_TSMI
        ' 
        ApertureViewer_TSMI.Name = "ApertureViewer_TSMI"
        ApertureViewer_TSMI.Size = New Size(294, 22)
        ApertureViewer_TSMI.Text = "&Ringset viewer..."
        ' 
        ' FITSHeaderEditorToolStripMenuItem
        ' 
        FITSHeaderEditorToolStripMenuItem.Name = "FITSHeaderEditorToolStripMenuItem"
        FITSHeaderEditorToolStripMenuItem.Size = New Size(294, 22)
        FITSHeaderEditorToolStripMenuItem.Text = "&FITS Header editor..."
        ' 
        ' ToolStripSeparator9
        ' 
        ToolStripSeparator9.Name = "ToolStripSeparator9"
        ToolStripSeparator9.Size = New Size(291, 6)
        ' 
        ' PlotStoredLightCurvesToolStripMenuItem
        ' 
        PlotStoredLightCurvesToolStripMenuItem.Name = "PlotStoredLightCurvesToolStripMenuItem"
        PlotStoredLightCurvesToolStripMenuItem.Size = New Size(294, 22)
        PlotStoredLightCurvesToolStripMenuItem.Text = "&Plot Light curves from Memory..."
        ' 
        ' ToolStripSeparator19
        ' 
        ToolStripSeparator19.Name = "ToolStripSeparator19"
        ToolStripSeparator19.Size = New Size(291, 6)
        ' 
        ' OptimalStarApertureFinderToolStripMenuItem
        ' 
        OptimalStarApertureFinderToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {AIAssistedToolStripMenuItem, ManualToolStripMenuItem})
        OptimalStarApertureFinderToolStripMenuItem.Name = "OptimalStarApertureFinderToolStripMenuItem"
        OptimalStarApertureFinderToolStripMenuItem.Size = New Size(294, 22)
        OptimalStarApertureFinderToolStripMenuItem.Text = "&Optimal Star aperture finder"
        ' 
        ' AIAssistedToolStripMenuItem
        ' 
        AIAssistedToolStripMenuItem.Name = "AIAssistedToolStripMenuItem"
        AIAssistedToolStripMenuItem.Size = New Size(129, 22)
        AIAssistedToolStripMenuItem.Text = "AI assisted"
        ' 
        ' ManualToolStripMenuItem
        ' 
        ManualToolStripMenuItem.Name = "ManualToolStripMenuItem"
        ManualToolStripMenuItem.Size = New Size(129, 22)
        ManualToolStripMenuItem.Text = "Manual"
        ' 
        ' ToolStripSeparator17
        ' 
        ToolStripSeparator17.Name = "ToolStripSeparator17"
        ToolStripSeparator17.Size = New Size(291, 6)
        ' 
        ' JulianDayCalculator_TSMI
        ' 
        JulianDayCalculator_TSMI.Name = "JulianDayCalculator_TSMI"
        JulianDayCalculator_TSMI.Size = New Size(294, 22)
        JulianDayCalculator_TSMI.Text = "&Julian Day calculator..."
        ' 
        ' EphemerisCalculatorTSMI
        ' 
        EphemerisCalculatorTSMI.Name = "EphemerisCalculatorTSMI"
        EphemerisCalculatorTSMI.Size = New Size(294, 22)
        EphemerisCalculatorTSMI.Text = "&Ephemeris calculator..."
        ' 
        ' ToolStripSeparator6
        ' 
        ToolStripSeparator6.Name = "ToolStripSeparator6"
        ToolStripSeparator6.Size = New Size(291, 6)
        ' 
        ' AAVSOVSXInfoToolStripMenuItem
        ' 
        AAVSOVSXInfoToolStripMenuItem.Name = "AAVSOVSXInfoToolStripMenuItem"
        AAVSOVSXInfoToolStripMenuItem.Size = New Size(294, 22)
        AAVSOVSXInfoToolStripMenuItem.Text = "AAVSO &VSX info..."
        ' 
        ' AAVSOReportsConcatenatorToolStripMenuItem
        ' 
        AAVSOReportsConcatenatorToolStripMenuItem.Name = "AAVSOReportsConcatenatorToolStripMenuItem"
        AAVSOReportsConcatenatorToolStripMenuItem.Size = New Size(294, 22)
        AAVSOReportsConcatenatorToolStripMenuItem.Text = "&AAVSO Reports concatenator..."
        ' 
        ' ToolStripSeparator14
        ' 
        ToolStripSeparator14.Name = "ToolStripSeparator14"
        ToolStripSeparator14.Size = New Size(291, 6)
        ' 
        ' ImportTorvirenPhotometryDatabase_TSMI
        ' 
        ImportTorvirenPhotometryDatabase_TSMI.Name = "ImportTorvirenPhotometryDatabase_TSMI"
        ImportTorvirenPhotometryDatabase_TSMI.Size = New Size(294, 22)
        ImportTorvirenPhotometryDatabase_TSMI.Text = "&Import TorvirenPhotometry star sequences..."
        ' 
        ' DownloadUCAC4CatalogToolStripMenuItem
        ' 
        DownloadUCAC4CatalogToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {FromGoogleDriveToolStripMenuItem, FromFTPServerToolStripMenuItem})
        DownloadUCAC4CatalogToolStripMenuItem.Name = "DownloadUCAC4CatalogToolStripMenuItem"
        DownloadUCAC4CatalogToolStripMenuItem.Size = New Size(294, 22)
        DownloadUCAC4CatalogToolStripMenuItem.Text = "Download &UCAC4 catalog"
        ' 
        ' FromGoogleDriveToolStripMenuItem
        ' 
        FromGoogleDriveToolStripMenuItem.Name = "FromGoogleDriveToolStripMenuItem"
        FromGoogleDriveToolStripMenuItem.Size = New Size(182, 22)
        FromGoogleDriveToolStripMenuItem.Text = "From &Google Drive..."
        ' 
        ' FromFTPServerToolStripMenuItem
        ' 
        FromFTPServerToolStripMenuItem.Name = "FromFTPServerToolStripMenuItem"
        FromFTPServerToolStripMenuItem.Size = New Size(182, 22)
        FromFTPServerToolStripMenuItem.Text = "From &FTP Server..."
        ' 
        ' Window_TSMI
        ' 
        Window_TSMI.DropDownItems.AddRange(New ToolStripItem() {CloseAllToolStripMenuItem, CloseAlllightCurvesToolStripMenuItem})
        Window_TSMI.Name = "Window_TSMI"
        Window_TSMI.Size = New Size(63, 20)
        Window_TSMI.Text = "&Window"
        ' 
        ' CloseAllToolStripMenuItem
        ' 
        CloseAllToolStripMenuItem.Name = "CloseAllToolStripMenuItem"
        CloseAllToolStripMenuItem.Size = New Size(185, 22)
        CloseAllToolStripMenuItem.Text = "&Close all"
        ' 
        ' CloseAlllightCurvesToolStripMenuItem
        ' 
        CloseAlllightCurvesToolStripMenuItem.Name = "CloseAlllightCurvesToolStripMenuItem"
        CloseAlllightCurvesToolStripMenuItem.Size = New Size(185, 22)
        CloseAlllightCurvesToolStripMenuItem.Text = "Close all &Light curves"
        ' 
        ' Help_TSMI
        ' 
        Help_TSMI.DropDownItems.AddRange(New ToolStripItem() {UserGuidelocalToolStripMenuItem, UserGuideinternetToolStripMenuItem, ToolStripSeparator7, PhotoRTWebsiteToolStripMenuItem, RegisterOnlineToolStripMenuItem, ShowHWFPToolStripMenuItem, ToolStripSeparator8, TutorialToolStripMenuItem, ToolStripSeparator10, AboutPhotoRTToolStripMenuItem})
        Help_TSMI.Name = "Help_TSMI"
        Help_TSMI.Size = New Size(44, 20)
        Help_TSMI.Text = "&Help"
        ' 
        ' UserGuidelocalToolStripMenuItem
        ' 
        UserGuidelocalToolStripMenuItem.Name = "UserGuidelocalToolStripMenuItem"
        UserGuidelocalToolStripMenuItem.Size = New Size(234, 22)
        UserGuidelocalToolStripMenuItem.Text = "User Guide (&local)..."
        ' 
        ' UserGuideinternetToolStripMenuItem
        ' 
        UserGuideinternetToolStripMenuItem.Name = "UserGuideinternetToolStripMenuItem"
        UserGuideinternetToolStripMenuItem.Size = New Size(234, 22)
        UserGuideinternetToolStripMenuItem.Text = "User Guide (&internet)..."
        ' 
        ' ToolStripSeparator7
        ' 
        ToolStripSeparator7.Name = "ToolStripSeparator7"
        ToolStripSeparator7.Size = New Size(231, 6)
        ' 
        ' PhotoRTWebsiteToolStripMenuItem
        ' 
        PhotoRTWebsiteToolStripMenuItem.Name = "PhotoRTWebsiteToolStripMenuItem"
        PhotoRTWebsiteToolStripMenuItem.Size = New Size(234, 22)
        PhotoRTWebsiteToolStripMenuItem.Text = "&Phoranso website..."
        ' 
        ' RegisterOnlineToolStripMenuItem
        ' 
        RegisterOnlineToolStripMenuItem.Name = "RegisterOnlineToolStripMenuItem"
        RegisterOnlineToolStripMenuItem.Size = New Size(234, 22)
        RegisterOnlineToolStripMenuItem.Text = "&Register online..."
        ' 
        ' ShowHWFPToolStripMenuItem
        ' 
        ShowHWFPToolStripMenuItem.Name = "ShowHWFPToolStripMenuItem"
        ShowHWFPToolStripMenuItem.Size = New Size(234, 22)
        ShowHWFPToolStripMenuItem.Text = "Registration &Key information..."
        ' 
        ' ToolStripSeparator8
        ' 
        ToolStripSeparator8.Name = "ToolStripSeparator8"
        ToolStripSeparator8.Size = New Size(231, 6)
        ' 
        ' TutorialToolStripMenuItem
        ' 
        TutorialToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {FromGoogleDriveToolStripMenuItem1, TutorialDownloadTSMU})
        TutorialToolStripMenuItem.Name = "TutorialToolStripMenuItem"
        TutorialToolStripMenuItem.Size = New Size(234, 22)
        TutorialToolStripMenuItem.Text = "Download &Tutorial"
        TutorialToolStripMenuItem.TextDirection = ToolStripTextDirection.Horizontal
        ' 
        ' FromGoogleDriveToolStripMenuItem1
        ' 
        FromGoogleDriveToolStripMenuItem1.Name = "FromGoogleDriveToolStripMenuItem1"
        FromGoogleDriveToolStripMenuItem1.Size = New Size(182, 22)
        FromGoogleDriveToolStripMenuItem1.Text = "From &Google Drive..."
        ' 
        ' TutorialDownloadTSMU
        ' 
        TutorialDownloadTSMU.Name = "TutorialDownloadTSMU"
        TutorialDownloadTSMU.Size = New Size(182, 22)
        TutorialDownloadTSMU.Text = "From &FTP server..."
        ' 
        ' ToolStripSeparator10
        ' 
        ToolStripSeparator10.Name = "ToolStripSeparator10"
        ToolStripSeparator10.Size = New Size(231, 6)
        ' 
        ' AboutPhotoRTToolStripMenuItem
        ' 
        AboutPhotoRTToolStripMenuItem.Name = "AboutPhotoRTToolStripMenuItem"
        AboutPhotoRTToolStripMenuItem.Size = New Size(234, 22)
        AboutPhotoRTToolStripMenuItem.Text = "&About Phoranso..."
        ' 
        ' RightMouseClickPopUp_CMS
        ' 
        RightMouseClickPopUp_CMS.ImageScalingSize = New Size(24, 24)
        RightMouseClickPopUp_CMS.Items.AddRange(New ToolStripItem() {RightClick_FullView, ToolStripSeparator11, RightClick_CopyImageToClipboard, RightClick_CopyImageToPngFile, ToolStripSeparator12, RightClick_Properties, RightClick_OpenFitsImage, RightClick_OpenAndSolveFitsImage})
        RightMouseClickPopUp_CMS.Name = "RightMouseClickPopUp_CMS"
        RightMouseClickPopUp_CMS.Size = New Size(218, 148)
        ' 
        ' RightClick_FullView
        ' 
        RightClick_FullView.Name = "RightClick_FullView"
        RightClick_FullView.Size = New Size(217, 22)
        RightClick_FullView.Text = "Full view"
        ' 
        ' ToolStripSeparator11
        ' 
        ToolStripSeparator11.Name = "ToolStripSeparator11"
        ToolStripSeparator11.Size = New Size(214, 6)
        ' 
        ' RightClick_CopyImageToClipboard
        ' 
        RightClick_CopyImageToClipboard.Name = "RightClick_CopyImageToClipboard"
        RightClick_CopyImageToClipboard.Size = New Size(217, 22)
        RightClick_CopyImageToClipboard.Text = "Copy image to clipboard"
        ' 
        ' RightClick_CopyImageToPngFile
        ' 
        RightClick_CopyImageToPngFile.Name = "RightClick_CopyImageToPngFile"
        RightClick_CopyImageToPngFile.Size = New Size(217, 22)
        RightClick_CopyImageToPngFile.Text = "Save image to png file..."
        ' 
        ' ToolStripSeparator12
        ' 
        ToolStripSeparator12.Name = "ToolStripSeparator12"
        ToolStripSeparator12.Size = New Size(214, 6)
        ' 
        ' RightClick_Properties
        ' 
        RightClick_Properties.Name = "RightClick_Properties"
        RightClick_Properties.Size = New Size(217, 22)
        RightClick_Properties.Text = "Properties..."
        ' 
        ' RightClick_OpenFitsImage
        ' 
        RightClick_OpenFitsImage.Name = "RightClick_OpenFitsImage"
        RightClick_OpenFitsImage.Size = New Size(217, 22)
        RightClick_OpenFitsImage.Text = "Open FITS image"
        ' 
        ' RightClick_OpenAndSolveFitsImage
        ' 
        RightClick_OpenAndSolveFitsImage.Name = "RightClick_OpenAndSolveFitsImage"
        RightClick_OpenAndSolveFitsImage.Size = New Size(217, 22)
        RightClick_OpenAndSolveFitsImage.Text = "Open and solve FITS image"
        ' 
        ' PhotoRT
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(918, 445)
        Controls.Add(MenuStrip1)
        Icon = CType(resources.GetObject("$this.Icon"), Icon)
        IsMdiContainer = True
        KeyPreview = True
        MainMenuStrip = MenuStrip1
        Name = "PhotoRT"
        Text = ProductName
        MenuStrip1.ResumeLayout(False)
        MenuStrip1.PerformLayout()
        RightMouseClickPopUp_CMS.ResumeLayout(False)
        ResumeLayout(False)
        PerformLayout()
    End Sub

End Class
