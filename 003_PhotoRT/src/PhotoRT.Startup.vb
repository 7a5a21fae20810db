' Starts up the main MDI window and its supporting state. MainForm_Load runs a fixed sequence:
' environment checks, logging, folder preparation, settings loading, window placement, the splash,
' catalog and screen checks, then the update check; in batch mode it hands the command line to CLI
' and exits. CreateFolders prepares the documents folder tree before IDCardsMemory is built on it,
' and LoadSettingsFromPM runs before window geometry and cursor size are read from PM.MainLevel.
' Option Compare Text makes VB's = and <> on strings case-insensitive here, while .NET calls such
' as Contains, StartsWith and EndsWith keep their own case-sensitive rules.
Option Compare Text

Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports AutoUpdaterDotNET


Partial Public Class PhotoRT
    Inherits System.Windows.Forms.Form


    '======================================================
    '
    '   MAIN FORM
    '
    '======================================================

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' End stops the process at once, so nothing below runs and no closing handler gets a
        ' chance to execute on a 32-bit system.
        If Not Environment.Is64BitOperatingSystem Then
            MsgBox("Phoranso requires 64-bit Windows. It cannot run on 32-bit Windows. The application will now shut down", MsgBoxStyle.Critical, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
            End
        End If

        '   early settings
        PM.MainLevel.RunsOnMac = IsRunningOnMac()
        ' These calls run before DebugLog_Init, so they happen before any DebugLog_Add entry can
        ' be written.
        PM.MainLevel.WcslibSupported = IsWcslibSupported()
        CheckIfElevationRequired()
        CheckIfDebugLogFileIsNeeded()

        DebugLog_Init()
        DebugLog_Add(GMN("MainForm_Load"), "in")

        CLI.Init()

        '   init simulator
        mySiLP.RunSimulator()

        ' Created before the culture switch below, so construction runs under the user's own
        ' culture settings.
        FeatureToggleManager = New FeatureToggleManager(DocumentsFolder + "\PhoransoFeatures.json")

        ' Only a warning: startup continues without a connection.
        If Not InternetOK() Then
            MsgBox("Phoranso requires an active Internet connection to function. " &
               "Your internet connection seems to be down",
               MsgBoxStyle.Exclamation, "Phoranso " &
               ConvertPhoransoProductVersionToAutoUpdaterVersion()
              )
        End If

        ' Both the thread culture and the application culture are forced to en-US, so number
        ' parsing and formatting that follows uses a dot as decimal separator whatever the user's
        ' regional settings are.
        Thread.CurrentThread.CurrentCulture = CultureInfo.CreateSpecificCulture("en-US")
        Application.CurrentCulture = New CultureInfo("en-US")
        Me.IsMdiContainer = True

        UnhandledExceptionsCatcher.Init()
        Randomize()
        CreateFolders()

        LoadSettingsFromPM()
        ClockChangeTimerStart(300)
        HandleClickRecursive(Me)

        '   setup form scaling
        Dim g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
        ' Graphics.FromHwnd(IntPtr.Zero) measures the desktop, so a 120 DPI display gives ScaleX =
        ' 1.25 and a 144 DPI display gives 1.5; the Graphics object is disposed right after
        ' reading.
        ScaleX = g.DpiX / 96
        ScaleY = g.DpiY / 96
        g.Dispose()

        ' In batch mode there is no visible window, so cursors, the recent-files menu and window
        ' placement are skipped.
        If Not BatchMode Then
            LoadCursors()
            CM.Init()
            InitMRUManager()

            '   make sure this is within screen bounds
            Dim xLoc As Integer = Max(PM.Geometry.Left, 0)
            Dim yLoc As Integer = Max(PM.Geometry.Top, 0)
            ' Negative stored positions are raised to 0 by Max, and positions beyond the primary
            ' screen reset to 0; for example Left = 3000 on a 1920-wide screen gives x = 0.
            If xLoc > Screen.PrimaryScreen.Bounds.Width Then xLoc = 0
            If yLoc > Screen.PrimaryScreen.Bounds.Height Then yLoc = 0
            Me.Location = New Point(xLoc, yLoc)

            '   force minimum size
            Dim w As Integer = Min(Max(818, PM.Geometry.Width), Screen.PrimaryScreen.Bounds.Width)
            Dim h As Integer = Min(Max(583, PM.Geometry.Height), Screen.PrimaryScreen.Bounds.Height)
            Me.Size = New Size(w, h)

            Me.WindowState = PM.Geometry.WindowState
        End If

        mySiLP.Graphics_Start()
        ShowSplashScreen()

        UpdatePhoransoTitle()
        mIDCardsMemory.LoadFromSplashScreen()

        ' AndAlso means the second site is probed only when the first check reports the site as
        ' down, and the warning appears only when both fail.
        If Not GaiaDR3WebSiteIsUp() AndAlso Not WebSiteIsUp("https://gea.esac.esa.int", 3) Then
            MsgBox("The Gaia DR3 website required for WCSAutoSolver appears to be inaccessible. Make sure to use another solver",
                MsgBoxStyle.Exclamation, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion()
            )
        End If

        ' Runs before the WriteMemoryToFile call below, so a HideScreenResolutionWarning value
        ' chosen in the dialog is already set when that write happens.
        CheckScreenResolution()
        CheckPresenceMandatorySoftware()

        UpdateMainMenuItemsVisibility()

        DoOneTimeAdjustments()

        PM.MainLevel.RunPlateSolve3Visible = FeatureToggleManager.IsFeatureEnabled("RunPlateSolve3Visible")
        PM.WriteMemoryToFile(False)

        '   check for updates
        ShowUpdaterInfo()

        ' The same toggle is queried once per control; all three follow the single "Discovery"
        ' feature.
        DetectVariablesToolStripMenuItem.Visible = FeatureToggleManager.IsFeatureEnabled("Discovery")
        DetectTransientsToolStripMenuItem.Visible = FeatureToggleManager.IsFeatureEnabled("Discovery")
        ToolStripSeparator18.Visible = FeatureToggleManager.IsFeatureEnabled("Discovery")

        ' A failed check is only logged; startup goes on.
        If Not CheckCorrectOperationOfKDTree() Then
            DebugLog_Add("issue with KDTree DLL", "")
        End If

        DebugStuff()
        DebugLog_Add(GMN("MainForm_Load"), "out")

        ' In batch mode the command line (element 0 being the executable path) is executed only
        ' after the full startup above, then the application exits without waiting for user input.
        If BatchMode Then
            CLI.ParseAndExecute(Environment.GetCommandLineArgs(), True)
            ExitPhoranso()
        End If
    End Sub


    ''' <summary>
    ''' Walks the whole control tree so a click on any control raises Control_Click; controls added
    ''' after this call are not wired.
    ''' </summary>
    Protected Sub HandleClickRecursive(Container As Control)
        AddHandler Container.Click, AddressOf Control_Click

        For Each ctrl As Control In Container.Controls
            AddHandler ctrl.Click, AddressOf Control_Click
            HandleClickRecursive(ctrl)
        Next
    End Sub

    Private Sub Control_Click(sender As Object, e As EventArgs)
        ' Not for the menu bar: under Mono, raising the window covers the menu that the click opened.
        If TypeOf sender Is MenuStrip Then Exit Sub
        ' BringToFront is called on the form itself, not on the clicked control.
        BringToFront()
    End Sub

    Private Sub Phoranso_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' F11 toggles between maximized and normal; a minimized window also goes to normal through
        ' the Else branch.
        If e.KeyCode = Keys.F11 Then
            If WindowState = FormWindowState.Normal Then
                WindowState = FormWindowState.Maximized
            Else
                WindowState = FormWindowState.Normal
            End If
        End If
    End Sub

    Private Sub CreateFolders()
        ' The documents folder must exist before Logger.Init, since the global log file is created
        ' inside it.
        If Not FileIO.FileSystem.DirectoryExists(DocumentsFolder) Then FileIO.FileSystem.CreateDirectory(DocumentsFolder)
        Logger.Init(DocumentsFolder + LogFileName("\PhoransoGlobalLog_"), Me, False)

        ' RandomString gives each session its own download file names inside the documents folder.
        DSSdownloadFile = DocumentsFolder & "\DSS610530" & RandomString() & ".fit"
        AAVSOChartDownloadFile = DocumentsFolder & "\AAVSOchart" & RandomString() & ".png"

        IDCardsFolder = DocumentsFolder & "\IDCards"
        TempDocumentsFolder = DocumentsFolder & "\Temp"

        ' Errors such as a missing folder are ignored. Only the subfolders of Temp are removed
        ' here; the folders are created below if missing.
        Try
            For Each subDir As String In Directory.GetDirectories(Path.Combine(FileIO.SpecialDirectories.MyDocuments, ProductName, "Temp"))
                Directory.Delete(subDir, True)
            Next
        Catch ex As Exception
        End Try

        CreateSubfolderWithPermissionsOfParentFolder(DocumentsFolder, "IDCards")
        CreateSubfolderWithPermissionsOfParentFolder(DocumentsFolder, "Temp")
        CreateSubfolderWithPermissionsOfParentFolder(DocumentsFolder & "\IDCards", "Inactives")
        CreateSubfolderWithPermissionsOfParentFolder(DocumentsFolder, "Tutorials")
        CreateSubfolderWithPermissionsOfParentFolder(DocumentsFolder & "\Tutorials", "CalbirationGroupFiles")
        CreateSubfolderWithPermissionsOfParentFolder(DocumentsFolder & "\Tutorials", "FS CMi 20230329")

        '   delete everything in temp subfolder; do not delete the temp subfolder itself! Cloud storage can't handle it
        Try
            ' Only files directly in Temp are removed here; its subfolders were handled by the
            ' earlier loop.
            Dim files As String() = Directory.GetFiles(TempDocumentsFolder, "*.*", SearchOption.TopDirectoryOnly)
            For Each tempFile As String In files
                File.Delete(tempFile)
            Next
        Catch ex As Exception
        End Try

        '   delete any older version IdCard database (this system is no longer used)
        Try
            Dim DbFile As String = DocumentsFolder & "\IDCards\" & "VariableStarDatabase_" & "1002" & ".xml"
            If File.Exists(DbFile) Then File.Delete(DbFile)
        Catch ex As Exception
        End Try

        ' Built only after the IDCards folders exist, because it receives IDCardsFolder.
        mIDCardsMemory = New IDCardsMemory(IDCardsFolder, Logger)

        ' Runs after the download names above are chosen, but before any download has created
        ' those files.
        CleanUpDocumentsFolder()
    End Sub

    ''' <summary>
    ''' String.IsNullOrEmpty on the file text means only zero-length logs are removed; a file
    ''' holding just whitespace is kept. ReadAllText is outside the Try, so a read failure goes to
    ''' the caller.
    ''' </summary>
    Private Sub CleanEmptyPhoransoGlobalLogFiles()
        '   delete any empty PhoransoGlobalLog_xxxx.txt file; possibility!
        Dim AllFiles As String() = Directory.GetFiles(DocumentsFolder, "*.txt")
        For Each mFile As String In AllFiles
            If mFile.Contains("PhoransoGlobalLog_") Then
                If String.IsNullOrEmpty(File.ReadAllText(mFile)) Then
                    Try
                        File.Delete(mFile)
                    Catch ex As Exception
                    End Try
                End If
            End If
        Next
    End Sub

    Private Sub DoOneTimeAdjustments()

        '   fix incorrect APASS_DR10 files cache for certified phoranso versions between 1.43 and 1.52 included
        Try
            ' Runs on every start whose version lies in this range, not only once.
            If InBetween(PhoransoProductVersion, 1.043, 1.053, False) Then

                Dim Directory As String = DocumentsFolder & "\APASS_DR10_Cache" & "\"
                Dim AllFiles As String() = System.IO.Directory.GetFiles(Directory)
                For Each AFile As String In AllFiles
                    Dim DeleteFile As Boolean = False
                    ' The Using block closes the reader before File.Delete; an open handle would
                    ' make the delete fail on Windows.
                    Using sr As IO.StreamReader = New IO.StreamReader(AFile)
                        Dim line As String = sr.ReadLine()
                        ' Only the first line is checked; an empty file gives a null or empty line
                        ' and is kept. Any exception ends the whole loop silently, leaving later
                        ' files untouched.
                        If Not String.IsNullOrEmpty(line) AndAlso line.TrimStart.StartsWith("<?xml") Then DeleteFile = True
                    End Using
                    If DeleteFile Then File.Delete(AFile)
                Next

            End If
        Catch ex As Exception
        End Try

    End Sub

    Public Sub LoadSettingsFromPM()
        PhoransoSettingsFile = GetEnvVarStr("Phoranso_Latest_SettingsFilePath")

        ' With String, = Nothing is also True for "", so an empty environment variable falls back
        ' to the default path just as a missing one does.
        If PhoransoSettingsFile = Nothing OrElse Not FileIO.FileSystem.FileExists(PhoransoSettingsFile) Then
            PhoransoSettingsFile = DocumentsFolder & "\PhoransoSettings.xml"
        End If

        PM.PhoransoSettingsFile = PhoransoSettingsFile
        PM.ReadMemoryFromFile()

        Dim mName As String = RemoveFileExtension(ExtractFileNameFromPath(PM.PhoransoSettingsFile))
        ' Option Compare Text makes this comparison case-insensitive, so "phoransosettings.xml"
        ' also gives the plain product title. UpdatePhoransoTitle later overwrites this text
        ' outside batch mode.
        If mName = "PhoransoSettings" Then
            Text = ProductName
        Else
            Text = "Phoranso  (" & mName & ")"
        End If
    End Sub

    Private Sub LoadCursors()
        ' On Error Resume Next lets a failing resource skip just that cursor and leave its field
        ' unset; the remaining cursors are still built.
        On Error Resume Next

        BlackCrosshairCursorXS = New Cursor(IconFromResourceBmp(My.Resources.BlackCrosshair, 20, 20).Handle)
        BlackCrosshairCursorS = New Cursor(IconFromResourceBmp(My.Resources.BlackCrosshair, 30, 30).Handle)
        BlackCrosshairCursorR = New Cursor(IconFromResourceBmp(My.Resources.BlackCrosshair, 40, 40).Handle)
        BlackCrosshairCursorL = New Cursor(IconFromResourceBmp(My.Resources.BlackCrosshair, 50, 50).Handle)
        BlackCrosshairCursorXL = New Cursor(IconFromResourceBmp(My.Resources.BlackCrosshair, 60, 60).Handle)

        RedCrosshairCursorXS = New Cursor(IconFromResourceBmp(My.Resources.RedCrosshair2, 20, 20).Handle)
        RedCrosshairCursorS = New Cursor(IconFromResourceBmp(My.Resources.RedCrosshair2, 30, 30).Handle)
        RedCrosshairCursorR = New Cursor(IconFromResourceBmp(My.Resources.RedCrosshair2, 40, 40).Handle)
        RedCrosshairCursorL = New Cursor(IconFromResourceBmp(My.Resources.RedCrosshair2, 50, 50).Handle)
        RedCrosshairCursorXL = New Cursor(IconFromResourceBmp(My.Resources.RedCrosshair2, 60, 60).Handle)

        GreenCrosshairCursorXS = New Cursor(IconFromResourceBmp(My.Resources.GreenCrosshair2, 20, 20).Handle)
        GreenCrosshairCursorS = New Cursor(IconFromResourceBmp(My.Resources.GreenCrosshair2, 30, 30).Handle)
        GreenCrosshairCursorR = New Cursor(IconFromResourceBmp(My.Resources.GreenCrosshair2, 40, 40).Handle)
        GreenCrosshairCursorL = New Cursor(IconFromResourceBmp(My.Resources.GreenCrosshair2, 50, 50).Handle)
        GreenCrosshairCursorXL = New Cursor(IconFromResourceBmp(My.Resources.GreenCrosshair2, 60, 60).Handle)

        BlueCrosshairCursorXS = New Cursor(IconFromResourceBmp(My.Resources.BlueCrosshair2, 20, 20).Handle)
        BlueCrosshairCursorS = New Cursor(IconFromResourceBmp(My.Resources.BlueCrosshair2, 30, 30).Handle)
        BlueCrosshairCursorR = New Cursor(IconFromResourceBmp(My.Resources.BlueCrosshair2, 40, 40).Handle)
        BlueCrosshairCursorL = New Cursor(IconFromResourceBmp(My.Resources.BlueCrosshair2, 50, 50).Handle)
        BlueCrosshairCursorXL = New Cursor(IconFromResourceBmp(My.Resources.BlueCrosshair2, 60, 60).Handle)

        ' Applies the current size setting right away, so the active cursors are valid once
        ' loading ends.
        ChangeCursorSize()
    End Sub

    ''' <summary>
    ''' Only swaps references among the prebuilt cursors, so it can be called again after the size
    ''' setting changes. For example, 3 selects the 50x50 set. A value outside 0 to 4 matches no
    ''' Case and leaves the current cursors unchanged, which on the first call means they stay
    ''' unset.
    ''' </summary>
    Public Sub ChangeCursorSize()
        Select Case PM.MainLevel.MouseCursorSize
            Case 0
                BlackCrosshairCursor = BlackCrosshairCursorXS
                RedCrosshairCursor = RedCrosshairCursorXS
                BlueCrosshairCursor = BlueCrosshairCursorXS
                GreenCrosshairCursor = GreenCrosshairCursorXS
            Case 1
                BlackCrosshairCursor = BlackCrosshairCursorS
                RedCrosshairCursor = RedCrosshairCursorS
                BlueCrosshairCursor = BlueCrosshairCursorS
                GreenCrosshairCursor = GreenCrosshairCursorS
            Case 2
                BlackCrosshairCursor = BlackCrosshairCursorR
                RedCrosshairCursor = RedCrosshairCursorR
                BlueCrosshairCursor = BlueCrosshairCursorR
                GreenCrosshairCursor = GreenCrosshairCursorR
            Case 3
                BlackCrosshairCursor = BlackCrosshairCursorL
                RedCrosshairCursor = RedCrosshairCursorL
                BlueCrosshairCursor = BlueCrosshairCursorL
                GreenCrosshairCursor = GreenCrosshairCursorL
            Case 4
                BlackCrosshairCursor = BlackCrosshairCursorXL
                RedCrosshairCursor = RedCrosshairCursorXL
                BlueCrosshairCursor = BlueCrosshairCursorXL
                GreenCrosshairCursor = GreenCrosshairCursorXL
        End Select
    End Sub

    Private Sub ShowSplashScreen()
        Try
            If BatchMode Then Exit Sub

            If mSplashScreenIsVisible Then
                mSplashScreen.BringToFront()
            Else
                mSplashScreen = New SplashScreen
                mSplashScreen.StartPosition = FormStartPosition.Manual
                Dim mPoint As New Point
                ' With a form 1000x600 at Top 0 and a 400x300 splash, x = 500 - 200 = 300 and y =
                ' 0 + 300 - 250 = 50. Dividing the height by 1.2 instead of 2 places it above
                ' center; CType rounds the result to Integer.
                mPoint = New Point(CType(Me.Width / 2 - mSplashScreen.Width / 2, Integer), CType(Me.Top + Me.Height / 2 - mSplashScreen.Height / 1.2, Integer))
                mSplashScreen.Location = mPoint
                mSplashScreen.AboutMode = False
                ' Set before Show as well: a parent set only in the splash's Load leaves Mono a second, top-level window.
                mSplashScreen.MdiParent = Me
                mSplashScreen.Show()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub UpdatePhoransoTitle()
        Try
            If BatchMode Then Exit Sub

            Dim titleText = "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion()
            Dim settingsName = RemoveFileExtension(ExtractFileNameFromPath(PM.PhoransoSettingsFile))
            ' A settings file "Night.xml" adds " (Night)"; an empty name adds nothing.
            If settingsName.Trim.Length > 0 Then settingsName = " (" & settingsName & ")"
            titleText = titleText & settingsName
            If TM Then titleText = titleText & " ** TRIAL VERSION **"

            ' Trim is called directly, so the database name must not be Nothing; otherwise the
            ' exception is swallowed and the title keeps its previous text.
            If CurrentDataBaseName.Trim = "" Then
                Me.Text = titleText & " - Variable Star Database: <None>"
            Else
                Me.Text = titleText & " - Variable Star Database " & CurrentDataBaseName
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ShowUpdaterInfo()
        Try
            If BatchMode Then Exit Sub
            If LE Then Exit Sub

            ' The thread culture is saved and restored around the updater call. The inner Try
            ' ensures the restore still runs when the version string or the updater start throws.
            Dim OldCulture As CultureInfo = Thread.CurrentThread.CurrentCulture

            Try
                Thread.CurrentThread.CurrentCulture = CultureInfo.CreateSpecificCulture("en-EN")

                ' InstalledVersion must parse as a System.Version string, so the product version
                ' is converted into that dotted form first.
                AutoUpdater.InstalledVersion = New Version(ConvertPhoransoProductVersionToAutoUpdaterVersion)
                AutoUpdater.Start(PM.MainLevel.AutoUpdateXML)
            Catch
            End Try

            Thread.CurrentThread.CurrentCulture = OldCulture
        Catch ex As Exception
        End Try
    End Sub

    Private Sub CleanUpDocumentsFolder()
        Try
            '   delete AAVSOchartxxx.png, DSSxxx.fit and *.csv. Don't use *.* because of potential AAVSO/DSS files present that are yet in use
            Dim AllFiles As String() = Directory.GetFiles(DocumentsFolder)
            For Each mFile As String In AllFiles
                If ExtractFileNameFromPath(mFile).StartsWith("AAVSO") AndAlso ExtractFileNameFromPath(mFile).EndsWith(".png") Then File.Delete(mFile)
            Next
            AllFiles = Directory.GetFiles(DocumentsFolder)
            For Each mFile As String In AllFiles
                ' Any name starting with "DSS" is removed regardless of extension, including the
                ' .csv files.
                If ExtractFileNameFromPath(mFile).StartsWith("DSS") Then File.Delete(mFile)
            Next
            AllFiles = Directory.GetFiles(DocumentsFolder)
            For Each mFile As String In AllFiles
                If ExtractFileNameFromPath(mFile).StartsWith("DSS") AndAlso ExtractFileNameFromPath(mFile).EndsWith(".csv") Then File.Delete(mFile)
            Next
        Catch ex As Exception
        End Try
    End Sub

    Private Sub MainForm_Close(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Also reached from MainForm_Load in batch mode, so exit happens either on close or right
        ' after batch execution.
        ExitPhoranso()
    End Sub

    ''' <summary>
    ''' Returns False when the UCAC4 catalog is missing or fails its test; the spreadsheet check
    ''' below never changes the result, and MainForm_Load ignores the return value.
    ''' </summary>
    Public Function CheckPresenceMandatorySoftware() As Boolean
        CheckPresenceMandatorySoftware = True
        Dim mResult As String

        If Not IsUCAC4Installed() Then
            If BatchMode Then
                '   nop - cases handle themselves
            Else
                MsgBox("Phoranso requires the (free) UCAC4 catalog." & vbCrLf & vbCrLf &
                   "Install it via Tools -> Download UCAC4 catalog." & vbCrLf & vbCrLf &
                   "Or, if already installed, set its location in File -> Settings -> Catalogs (use the '...' button)." & vbCrLf & vbCrLf &
                   "Phoranso will not function properly without it.",
                   MsgBoxStyle.Exclamation, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion()
                )
            End If
            CheckPresenceMandatorySoftware = False
        Else
            '   check if UCAC4 is correctly installed
            If Not UCAC4baseTest(PM, mResult) Then
                If BatchMode Then
                    System.Console.WriteLine("Incorrect UCAC4 catalog. Please re-install using Phoranso's Help -> Tutorial menu ")
                Else
                    ' note: be strict: either "xxx access failed" or "Incorrect ..." or we have a missing( outdated with PhoransoInstallerVersion?) error; this is helpful to trace potential problems in the field
                    If mResult <> Nothing AndAlso mResult.Contains("access failed") Then
                        mResult = mResult & " Please contact us for Technical Support"
                    ElseIf mResult = Nothing Then
                        mResult = "Incorrect UCAC4 catalog. Please contact us for Technical Support"
                    End If
                    MsgBox(mResult, MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                End If
                CheckPresenceMandatorySoftware = False
            End If
        End If

        If Not PM.MainLevel.HideExcelWarning Then
            If Not IsExcelInstalled() Then
                If BatchMode Then
                    System.Console.WriteLine("To produce Microsoft Excel reports with Phoranso, you first have to install Microsoft Office")
                Else
                    Dim mResponse = MsgBox("To produce Microsoft Excel reports with Phoranso, you first have to install Microsoft Office. Do you want to see this message again?",
                       MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                    ' Only a No answer sets HideExcelWarning and writes it out. Batch mode never
                    ' sets the flag, so the console message repeats on every run.
                    If mResponse = MsgBoxResult.Yes Then
                        ' no-op
                    Else
                        PM.MainLevel.HideExcelWarning = True
                        PM.WriteMemoryToFile(False)
                    End If
                End If
            End If
        End If
    End Function

    Public Sub CheckScreenResolution()
        If PM.MainLevel.HideScreenResolutionWarning Then Exit Sub

        Dim myScreen As Screen = Screen.PrimaryScreen
        Dim dpix As Integer = GetDPI(myScreen, "X")
        Dim dpiy As Integer = GetDPI(myScreen, "Y")

        ' The warning appears when the primary screen is under 1920x1080 or either DPI axis
        ' differs from 96; for example 2560x1440 at 144 DPI warns because of the DPI alone.
        If myScreen.Bounds.Width < 1920 OrElse myScreen.Bounds.Height < 1080 OrElse dpix <> 96 OrElse dpiy <> 96 Then
            ' The flag is reassigned from the dialog each time it is shown, so an unchecked box
            ' leaves it False and the warning returns next start. The Short casts require screen
            ' sizes up to 32767.
            PM.MainLevel.HideScreenResolutionWarning = CBool(ShowScreenResolutionMessageBox(
                CShort(myScreen.Bounds.Width),
                CShort(myScreen.Bounds.Height),
                CShort(dpix), CShort(dpiy)))
        End If
    End Sub

    Private Function ShowScreenResolutionMessageBox(BoundsW As Short, BoundsH As Short, dpiX As Short, dpiY As Short) As DialogResult
        Using mForm As New Form()
            ' Message text
            Dim messageText As String = "To optimize Phoranso performance, adjust the DPI scaling of your monitor. This adjustment only needs to be done once," & vbCrLf &
                                    "and Phoranso will remember these settings for all future runs. It won't affect other software on your system. You can" & vbCrLf &
                                    "find detailed steps for adjusting DPI scaling in the Phoranso user guide. Click on the link below."

            ' Dynamically adjust the form width based on the text length
            Dim formWidth As Integer = SX(550)
            ' The message is fixed text whose length is above 190, so the wider size is the one
            ' used.
            If messageText.Length > 190 Then formWidth = SX(770)

            ' Set form properties
            mForm.Text = "Screen Resolution Warning"
            mForm.Size = New Size(formWidth, SY(190)) ' Dynamic width, fixed height
            mForm.FormBorderStyle = FormBorderStyle.FixedDialog
            mForm.StartPosition = FormStartPosition.CenterScreen
            ' With no control box, the dialog closes through the OK button, whose DialogResult
            ' ends ShowDialog.
            mForm.ControlBox = False

            ' Create the label for the message
            Dim label As New Label()
            label.Text = messageText
            label.AutoSize = True
            label.Location = New Point(10, 10) ' Position label within the form

            ' Create a LinkLabel for the URL
            Dim linkLabel As New LinkLabel()
            linkLabel.Text = "https://www.astrosoftware.example/Phoranso/UserGuideHTML/html/Screenrenderingissues.html"
            linkLabel.AutoSize = True
            linkLabel.LinkBehavior = LinkBehavior.HoverUnderline ' Underline effect on hover
            linkLabel.Location = New Point(10, label.Bottom + 20) ' Position it below the message
            mForm.Controls.Add(label)
            mForm.Controls.Add(linkLabel)

            ' Add the LinkClicked event handler to open the URL in the default browser
            AddHandler linkLabel.LinkClicked, Sub(sender As Object, e As LinkLabelLinkClickedEventArgs)
                                                  Process.Start("https://www.astrosoftware.example/Phoranso/UserGuideHTML/html/Screenrenderingissues.html")
                                              End Sub

            ' Create and add a checkbox for the "Do not show this warning again" option
            Dim checkBox As New CheckBox()
            checkBox.Text = "Do not show this warning again"
            checkBox.AutoSize = True
            checkBox.Location = New Point(10, linkLabel.Bottom + 10)
            mForm.Controls.Add(checkBox)

            ' Add the OK button to close the form
            Dim okButton As New Button()
            okButton.Text = "OK"
            okButton.DialogResult = DialogResult.OK
            ' formWidth / 2 sets the button's left edge at the middle, so the button sits slightly
            ' right of center.
            okButton.Location = New Point(CInt(formWidth / 2), checkBox.Bottom + 10) ' Center the button horizontally
            mForm.Controls.Add(okButton)

            ' Show the form as a modal dialog
            mForm.ShowDialog()

            ' Return the state of the checkbox (True if "Do not show again" is checked)
            Return CType(CInt(checkBox.Checked), DialogResult)
        End Using
    End Function

    Public Function IsUCAC4Installed() As Boolean
        Try

            '   folder leading to the catalogs must exist
            If Not Directory.Exists(PM.MainLevel.UCAC4ReferencePath) Then
                Return False
            End If

            '   look everywhere starting from UCAC4 reference folder for the folders "u4b" (reference catalog) and at least one "u4ixxx" (density files) folder 
            Dim directories As New List(Of String)(Directory.EnumerateDirectories(PM.MainLevel.UCAC4ReferencePath, "*", SearchOption.AllDirectories))
            Dim u4bFolderFound As Boolean = False
            Dim u4iFolderFound As Boolean = False
            For Each folder As String In directories
                If folder.Contains("u4b") Then u4bFolderFound = True
                If folder.Contains("u4i") Then u4iFolderFound = True
            Next
            Return u4bFolderFound AndAlso u4iFolderFound
        Catch ex As Exception
            ' Any enumeration failure, such as an inaccessible subfolder, reports the catalog as
            ' not installed.
            Return False
        End Try
    End Function

    Private Sub InitMRUManager()
        Try
            ' Failure to build the list is swallowed, leaving MRUFileList unset; the handler below
            ' would then never be attached.
            MRUFileList = New howto_mru_list.MruList(ProductName, MRUFileList_TSMI, 8)
            AddHandler MRUFileList.FileSelected, AddressOf MRUFileSelectedHandler
        Catch ex As Exception
        End Try
    End Sub

    Private Sub MRUFileSelectedHandler(ByVal FileName As String)
        Try
            DisplayCloudStorageWarning(FileName)
            ' LatestOpenFile is updated before the open attempt. If OpenFITSimage throws, AddFile
            ' is skipped and the error is swallowed, so a failed file is not promoted in the list.
            PM.MainLevel.LatestOpenFile = FileName
            OpenFITSimage(PM.MainLevel.LatestOpenFile)
            MRUFileList.AddFile(FileName)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' WriteStatus and WriteStatusAppend differ only in the append flag passed to WriteStatusInt;
    ''' both do nothing in batch mode.
    ''' </summary>
    Public Sub WriteStatus(mForm As Object, mText As String, Optional ErrorState As Boolean = False, Optional PaneToUse As Integer = 1)
        If BatchMode Then Exit Sub
        WriteStatusInt(mForm, mText, False, ErrorState, PaneToUse)
    End Sub
    Public Sub WriteStatusAppend(mForm As Object, mText As String, Optional ErrorState As Boolean = False, Optional PaneToUse As Integer = 1)
        If BatchMode Then Exit Sub
        WriteStatusInt(mForm, mText, True, ErrorState, PaneToUse)
    End Sub

    ''' <summary>
    ''' The counterpart of WriteStatus: it prints only in batch mode, so a caller can issue both
    ''' calls and the one matching the mode takes effect.
    ''' </summary>
    Public Sub BatchModeWriteStatus(mText As String)
        If Not BatchMode Then Exit Sub
        PrintMessageToStdOut(mText)
    End Sub

End Class
