Option Compare Text
Imports System.Globalization

''' <summary>
''' Holds the user settings in one object per section and moves them to and from an XML file. Each
''' section has a ReadMemory_/WriteMemory_ pair that must use the same element and attribute names.
''' A name changed on only one side makes that value load as missing.
''' </summary>
Public Class PersistentMemory

    ''' <summary>
    ''' Path of the settings file. When empty or pointing to a missing file, it is replaced by the
    ''' documents-folder default on load and on a non-forced save.
    ''' </summary>
    Public PhoransoSettingsFile As String
    ''' <summary>
    ''' Section objects are created once with the instance. Loading fills their fields in place, so
    ''' references taken earlier stay current; only EphemerisCalculatorForm.UsedObjects is swapped
    ''' for a new list.
    ''' </summary>
    Public MainLevel As New cMainLevel
    ''' <summary>
    ''' Each section object below is filled by one ReadMemory_ routine and saved by one WriteMemory_
    ''' routine. CorrectionCoef is the exception on the file side, because it spans two XML
    ''' elements. LPImportForm is the other, because its element carries a name unrelated to the
    ''' field.
    ''' </summary>
    Public Geometry As New cGeometry
    Public CorrectionCoef As New cCorrectionCoef
    Public IDCard As New cIDCard
    Public Calibration As New cCalibration
    Public PhotometryForm As New cPhotometryForm
    Public HeaderEditor As New cHeaderEditor
    ''' <summary>
    ''' This is the one section whose list field receives a new object on load. Code that cached
    ''' EphemerisCalculatorForm.UsedObjects before a load keeps looking at the old list afterwards.
    ''' </summary>
    Public EphemerisCalculatorForm As New cEphemerisCalculatorForm
    Public ExportForm As New cExportForm
    ''' <summary>
    ''' LPImportForm is read from and written to an element whose name is not LPImportForm. Only the
    ''' element string used in its two routines has to match; this field name plays no part in the
    ''' file.
    ''' </summary>
    Public LPImportForm As New cLPImportForm
    Public IDCardsImportForm As New cIDCardsImportForm
    Public SplitFitsFilesForm As New cSplitFitsFilesForm
    Public DetectTransientsForm As New cDetectTransientsForm
    Public FitsBlinkerForm As New cFitsBlinkerForm

    ''' <summary>
    ''' One reader and one writer are shared by the file and temp-file methods. Each use rebinds
    ''' them, through LoadConnect or Initialize, to the path at hand.
    ''' </summary>
    Private SettingsWriter As New XmWriter
    ''' <summary>
    ''' The reader holds its connection from LoadConnect to LoadDisconnect. The section routines
    ''' never open or close a connection themselves. They rely on one already being open when the
    ''' public method calls them.
    ''' </summary>
    Private SettingsReader As New XmReader

    ''' <summary>
    ''' Loads every section from the settings file into the existing section objects.
    ''' </summary>
    Public Sub ReadMemoryFromFile()
        ' Every exception is swallowed and the caller gets no sign of failure. Sections loaded
        ' before the failure keep their new values, and later sections keep their old ones.
        ' Values are parsed under en-US, matching the writer, and the caller's culture is restored.
        Dim PreviousCulture As CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' The Try also covers the culture switch and taking the lock. The Finally therefore
        ' restores the saved culture in every outcome, including an exception before any section
        ' is read.
        Try
            ' The switch comes before the lock and before LoadConnect, so every CDbl, CInt and
            ' CDate in the section routines parses under en-US. Under a comma-decimal culture, a
            ' stored 1.5 would not be read as one and a half.
            Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.CreateSpecificCulture("en-US")
            ' The read, write and temp-file methods all take this same named lock, so they
            ' exclude one another across processes and threads.
            Using mutex As New CrossProcessMutex("Phoranso_PM_ReadMemoryFromFile", -1)
                ' The field itself is changed here, so a later non-forced write also targets the
                ' fallback file.
                If PhoransoSettingsFile = vbNullString OrElse Not FileIO.FileSystem.FileExists(PhoransoSettingsFile) Then
                    ' The = vbNullString test is true for both Nothing and an empty string, since
                    ' VB string equality treats them alike. The fallback path is not itself
                    ' checked for existence before LoadConnect runs.
                    PhoransoSettingsFile = (PhotoRT.DocumentsFolder + "\PhoransoSettings.xml")
                End If
                ' LoadConnect binds the shared reader to this path. If it throws, control jumps to
                ' the empty Catch, no section is touched, and LoadDisconnect is not called.
                SettingsReader.LoadConnect(PhoransoSettingsFile)
                ' Sections are loaded in the same order the write methods save them.
                ReadMemory_MainLevel()
                ' Each section routine traps its own errors with On Error Resume Next. A missing
                ' or malformed element in one section therefore does not stop the sections after
                ' it from loading.
                ReadMemory_Geometry()
                ReadMemory_CorrectionCoef()
                ReadMemory_IDCard()
                ReadMemory_Calibration()
                ReadMemory_PhotometryForm()
                ReadMemory_HeaderEditor()
                ' Unlike the other section reads, which assign into existing objects, this call
                ' replaces EphemerisCalculatorForm.UsedObjects when the stored list deserialises.
                ReadMemory_EphemerisCalculatorForm()
                ReadMemory_ExportForm()
                ' This routine fills LPImportForm. Its routine name and its element name both
                ' differ from the field it fills.
                ReadMemory_TorvirenPhotometryImportForm()
                ReadMemory_IDCardsImportForm()
                ReadMemory_SplitFitsFilesForm()
                ReadMemory_DetectTransientsForm()
                ReadMemory_FitsBlinkerForm()
                ' This is reached whenever LoadConnect succeeded, because no section routine lets
                ' an exception escape. If this call throws, every section has already been loaded.
                SettingsReader.LoadDisconnect()
            End Using
        Catch ex As Exception

        Finally
            ' This runs whether or not an exception was swallowed, so the caller's own culture is
            ' back in place after any outcome.
            Threading.Thread.CurrentThread.CurrentCulture = PreviousCulture
        End Try
    End Sub
    ''' <summary>
    ''' Loads every section from TempFile instead of the settings file. PhoransoSettingsFile is
    ''' neither consulted nor changed.
    ''' </summary>
    Public Sub ReadMemoryFromTempFile(TempFile As String)
        ' Unlike ReadMemoryFromFile, this method does not switch the culture, so CDbl, CInt and
        ' CDate parse under whatever culture the calling thread holds. That culture is en-US if a
        ' write method already ran on this thread, because those methods leave en-US set. Failures
        ' are swallowed in the same way, and a partial load is kept.
        Try
            ' Shares the lock name of the main read, so it excludes every other settings read
            ' or write.
            Using mutex As New CrossProcessMutex("Phoranso_PM_ReadMemoryFromFile", -1)
                ' TempFile is used as given, with no existence check or fallback.
                SettingsReader.LoadConnect(TempFile)
                ' The same fourteen section routines run in the same order as in
                ' ReadMemoryFromFile. A file written by WriteMemoryToTempFile therefore loads back
                ' section by section.
                ReadMemory_MainLevel()
                ReadMemory_Geometry()
                ReadMemory_CorrectionCoef()
                ReadMemory_IDCard()
                ReadMemory_Calibration()
                ReadMemory_PhotometryForm()
                ReadMemory_HeaderEditor()
                ReadMemory_EphemerisCalculatorForm()
                ReadMemory_ExportForm()
                ReadMemory_TorvirenPhotometryImportForm()
                ReadMemory_IDCardsImportForm()
                ReadMemory_SplitFitsFilesForm()
                ReadMemory_DetectTransientsForm()
                ReadMemory_FitsBlinkerForm()
                ' This is skipped when LoadConnect throws, because the jump goes straight to the
                ' Catch.
                SettingsReader.LoadDisconnect()
            End Using
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Saves every section to the settings file. Forced takes the path from the environment instead
    ''' of checking the current one.
    ''' </summary>
    Public Sub WriteMemoryToFile(Optional ByVal Forced As Boolean = False)
        ' Everything, including the culture switch and the choice of path, sits inside the Try.
        ' Any failure ends in the message below rather than reaching the caller as an exception.
        Try
            ' Numbers and dates are written with en-US formatting, with "." as the decimal
            ' separator, whatever the user's locale. The culture is not restored, so this thread
            ' stays en-US after the method returns. The reads parse with CDbl and CDate under the
            ' thread's current culture, so values round-trip when that culture formats numbers the
            ' same way.
            Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.CreateSpecificCulture("en-US")
            ' Shares the lock name of the read and temp-file methods, so it excludes every other
            ' settings read or write.
            Using mutex As New CrossProcessMutex("Phoranso_PM_ReadMemoryFromFile", -1)
                ' When not Forced, an empty path or a file that does not exist falls back to
                ' PhoransoSettings.xml in the documents folder.
                If Not Forced Then
                    ' This runs only on a non-forced save. A path that exists is kept, so the save
                    ' goes back to the file last loaded or set by the caller.
                    If PhoransoSettingsFile = vbNullString OrElse Not FileIO.FileSystem.FileExists(PhoransoSettingsFile) Then
                        ' The field itself is overwritten, so later reads also use this fallback
                        ' file.
                        PhoransoSettingsFile = (PhotoRT.DocumentsFolder + "\PhoransoSettings.xml")
                    End If
                End If
                ' Forced takes the path from the Phoranso_Latest_SettingsFilePath environment
                ' variable and uses it without any existence check or fallback.
                If Forced Then
                    ' This replaces whatever path the field held, even one that exists. The field
                    ' keeps the new path afterwards. A later read starts from it, and so does a
                    ' non-forced save if that path exists.
                    PhoransoSettingsFile = Base.GetEnvVarStr("Phoranso_Latest_SettingsFilePath")
                End If
                ' Copies the path actually being written to the module-level
                ' PhotoRT.PhoransoSettingsFile, so other code refers to the same file.
                PhotoRT.PhoransoSettingsFile = PhoransoSettingsFile
                ' Initialize with the path comes before SaveConnect. Each WriteMemory_ call
                ' between SaveConnect and SaveDisconnect adds its own element or elements.
                SettingsWriter.Initialize(PhoransoSettingsFile)
                SettingsWriter.SaveConnect()
                ' Same section order as the reads. Each routine opens its element with SaveElement
                ' and closes it with StopElement.
                WriteMemory_MainLevel()
                ' Each WriteMemory_ routine uses On Error Resume Next. A failing attribute in one
                ' section therefore does not stop the later sections from being written.
                WriteMemory_Geometry()
                WriteMemory_CorrectionCoef()
                WriteMemory_IDCard()
                WriteMemory_Calibration()
                WriteMemory_PhotometryForm()
                WriteMemory_HeaderEditor()
                ' The UsedObjects list is turned into one XML string here and stored as the value
                ' of a single attribute inside this element.
                WriteMemory_EphemerisCalculatorForm()
                WriteMemory_ExportForm()
                WriteMemory_TorvirenPhotometryImportForm()
                WriteMemory_IDCardsImportForm()
                WriteMemory_SplitFitsFilesForm()
                WriteMemory_DetectTransientsForm()
                WriteMemory_FitsBlinkerForm()
                ' This is not reached when Initialize or SaveConnect throws; the Catch then
                ' reports the error. Because the section routines trap their own errors, this call
                ' is the other place a failure can divert to the Catch.
                SettingsWriter.SaveDisconnect()
            End Using
        Catch ex As Exception
            ' In batch mode nothing is shown and the failure passes without any sign. The path in
            ' the message is the one held after the fallback or environment step, if that step ran
            ' before the failure.
            If Not PhotoRT.BatchMode Then MsgBox("The settings could not be saved to " & PhoransoSettingsFile & ": " & ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub
    ''' <summary>
    ''' Saves every section to TempFile. Neither PhoransoSettingsFile nor
    ''' PhotoRT.PhoransoSettingsFile changes.
    ''' </summary>
    Public Sub WriteMemoryToTempFile(TempFile As String)
        ' Failures here are swallowed without a message, even outside batch mode, so a caller
        ' cannot tell whether the temp file was written.
        Try
            ' Like WriteMemoryToFile, this leaves the thread in en-US after returning.
            Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.CreateSpecificCulture("en-US")
            ' Shares the lock name of the main read and write, so it excludes every other
            ' settings read or write.
            Using mutex As New CrossProcessMutex("Phoranso_PM_ReadMemoryFromFile", -1)
                ' TempFile is used exactly as given. Unlike the non-forced main save, no fallback
                ' or existence check applies.
                SettingsWriter.Initialize(TempFile)
                SettingsWriter.SaveConnect()
                WriteMemory_MainLevel()
                WriteMemory_Geometry()
                WriteMemory_CorrectionCoef()
                WriteMemory_IDCard()
                WriteMemory_Calibration()
                WriteMemory_PhotometryForm()
                WriteMemory_HeaderEditor()
                WriteMemory_EphemerisCalculatorForm()
                WriteMemory_ExportForm()
                WriteMemory_TorvirenPhotometryImportForm()
                WriteMemory_IDCardsImportForm()
                WriteMemory_SplitFitsFilesForm()
                WriteMemory_DetectTransientsForm()
                WriteMemory_FitsBlinkerForm()
                ' As in the main write, this is skipped when Initialize or SaveConnect throws.
                SettingsWriter.SaveDisconnect()
            End Using
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Fills MainLevel from the MainLevel element and applies each fallback right after its read,
    ''' so the next statement already sees the defaulted value. Each fallback test must come after
    ''' its read. On Error Resume Next moves on to the test even when the read failed, and the test
    ''' then sees the old or zero value.
    ''' </summary>
    Private Sub ReadMemory_MainLevel()
        ' On Error Resume Next skips each failing statement on its own. A missing or unparsable
        ' attribute makes CDbl, CInt, CBool or CDate throw, so only that assignment is dropped.
        ' The field then keeps its earlier value: the type default on a fresh instance, or
        ' whatever a previous load left there. Every "= 0 Then default" check below depends on
        ' this, so a default only appears while the field still holds 0.
        On Error Resume Next
        ' Several attribute names differ from the fields they fill, for example OrdinalValue,
        ' LatestVariableStarDatabase, BestCompStarsLimMag, SelectedReferenceCatalog,
        ' SelectedSolverCatalog, SelectedSolver, SolvePhotoRTdecides, SolveSearchRadius,
        ' SolveMaxSolveTime, SolveMaxNbrStars and HighProperMotion. Existing files use these
        ' names, so renaming one makes it load as missing.
        SettingsReader.LoadElement("MainLevel")
        ' String fields take the result of LoadAttribute directly, with no conversion. Nothing
        ' here can fail in a conversion, and whatever LoadAttribute returns for an absent
        ' attribute is stored unchanged.
        MainLevel.LatestOpenFile = SettingsReader.LoadAttribute("LatestOpenFile")
        MainLevel.LatestOpenFileCalibrateFiles = SettingsReader.LoadAttribute("LatestOpenFileCalibrateFiles")
        MainLevel.LatestOpenPath = SettingsReader.LoadAttribute("LatestOpenPath")
        MainLevel.LatestOpenPathCalibrateFiles = SettingsReader.LoadAttribute("LatestOpenPathCalibrateFiles")
        MainLevel.LastSelectedTabPage = SettingsReader.LoadAttribute("LastSelectedTabPage")
        MainLevel.LatestVariableStarsDatabase = SettingsReader.LoadAttribute("LatestVariableStarDatabase")
        ' OrdinalValue holds the Julian Date minus 2450000. A value above 1000000 is taken to be
        ' scaled by 100000 and is divided down first. For example, 954312345 becomes 9543.12345,
        ' and after the offset below either form gives JD 2459543.12345. The write side must keep
        ' the same offset.
        MainLevel.LastClockTimeJD = CDbl(SettingsReader.LoadAttribute("OrdinalValue"))
        ' This local is declared here but used only for the solver catalog index further down.
        Dim SolverCatalogIndexStr As String
        ' A plain offset value only crosses this threshold once the JD passes 3450000, so the two
        ' stored forms stay apart for dates near the offset. The test uses >, so a value of
        ' exactly 1000000 is not divided.
        If MainLevel.LastClockTimeJD > 1000000 Then
            MainLevel.LastClockTimeJD /= 100000
        End If
        ' The offset is added even when OrdinalValue is missing or unreadable. A fresh instance
        ' still holds 0 at that point, so it loads as JD 2450000.
        MainLevel.LastClockTimeJD += 2450000
        ' CBool accepts True or False text in any letter case. It also accepts numeric text, where
        ' any non-zero number gives True. Other text throws, and the old value stays.
        MainLevel.HideScreenResolutionWarning = CBool(SettingsReader.LoadAttribute("HideScreenResolutionWarning"))
        MainLevel.HideExcelWarning = CBool(SettingsReader.LoadAttribute("HideExcelWarning"))
        ' The file uses DSSCatalogIndex with a capital C for the DSScatalogIndex field. Only the
        ' attribute string has to match the writer.
        MainLevel.DSScatalogIndex = CInt(SettingsReader.LoadAttribute("DSSCatalogIndex"))
        ' The loaded value and the fallback 3 are passed to Base.SetDefaultValueInt, and its
        ' result replaces the field. Unlike the inline = 0 tests elsewhere, what counts as unset
        ' is decided inside that helper.
        MainLevel.DSScatalogIndex = Base.SetDefaultValueInt(MainLevel.DSScatalogIndex, 3)
        ' The two DSS sizes get their own fallbacks, 15 and 2000, through the same helper and the
        ' same read-then-replace pattern.
        MainLevel.DSSsizeArcmin = CInt(SettingsReader.LoadAttribute("DSSsizeArcmin"))
        MainLevel.DSSsizeArcmin = Base.SetDefaultValueInt(MainLevel.DSSsizeArcmin, 15)
        MainLevel.DSSsizePixels = CInt(SettingsReader.LoadAttribute("DSSsizePixels"))
        MainLevel.DSSsizePixels = Base.SetDefaultValueInt(MainLevel.DSSsizePixels, 2000)
        ' VSXMaxMag is a Double read with CDbl, so a stored 12.5 keeps its fraction. The CInt
        ' fields nearby would round it.
        MainLevel.VSXMaxMag = CDbl(SettingsReader.LoadAttribute("VSXMaxMag"))
        ' Zero doubles as "not stored", so a saved 0 comes back as 17 and a limit of 0 cannot be
        ' kept. The same holds for every "= 0 Then" default in this routine.
        If MainLevel.VSXMaxMag = 0 Then
            MainLevel.VSXMaxMag = 17
        End If
        ' This flag has no fallback. On a fresh instance with the attribute missing, it holds
        ' False.
        MainLevel.VarStarsLimitingMag = CBool(SettingsReader.LoadAttribute("VarStarsLimitingMag"))
        ' The upper limit is stored under BestCompStarsLimMag. The lower limit below uses its own
        ' full name.
        MainLevel.BestCompStarsUpperMagLimit = CDbl(SettingsReader.LoadAttribute("BestCompStarsLimMag"))
        If MainLevel.BestCompStarsUpperMagLimit = 0 Then
            MainLevel.BestCompStarsUpperMagLimit = 16
        End If
        ' The lower limit has no fallback, so a stored 0 loads as 0 here, unlike the upper limit.
        MainLevel.BestCompStarsLowerMagLimit = CDbl(SettingsReader.LoadAttribute("BestCompStarsLowerMagLimit"))
        ' CloneAmplitude has no fallback. A missing value leaves 0 on a fresh instance.
        MainLevel.CloneAmplitude = CDbl(SettingsReader.LoadAttribute("CloneAmplitude"))
        MainLevel.NameFilter = SettingsReader.LoadAttribute("NameFilter")
        ' SetDefaultValueInt receives 0 as the fallback here, the same as the Integer type
        ' default.
        MainLevel.SelectedCallOutType = CInt(SettingsReader.LoadAttribute("SelectedCallOutType"))
        MainLevel.SelectedCallOutType = Base.SetDefaultValueInt(MainLevel.SelectedCallOutType, 0)
        ' Here 0 means unset and becomes 1, so a stored 0 cannot survive a load. A stored 2 loads
        ' as 2.
        MainLevel.SelectedMagTrans = CInt(SettingsReader.LoadAttribute("SelectedMagTrans"))
        If MainLevel.SelectedMagTrans = 0 Then
            MainLevel.SelectedMagTrans = 1
        End If
        ' The attribute SelectedReferenceCatalog fills SelectedPhotometricCatalogIndex, with the
        ' fallback 1 passed through SetDefaultValueInt.
        MainLevel.SelectedPhotometricCatalogIndex = CInt(SettingsReader.LoadAttribute("SelectedReferenceCatalog"))
        MainLevel.SelectedPhotometricCatalogIndex = Base.SetDefaultValueInt(MainLevel.SelectedPhotometricCatalogIndex, 1)
        ' No fallback is applied to the two reference paths. Whatever text is stored loads as it
        ' is.
        MainLevel.UCAC4ReferencePath = SettingsReader.LoadAttribute("UCAC4ReferencePath")
        MainLevel.ATLASReferencePath = SettingsReader.LoadAttribute("ATLASReferencePath")
        ' Each server address follows the same pattern: read it, then replace empty text with a
        ' built-in value. That value equals the field's initialiser in cMainLevel, so a blanked
        ' entry in the file loads as that value rather than as empty text.
        MainLevel.AAVSOvsxServer = SettingsReader.LoadAttribute("AAVSOvsxServer")
        If MainLevel.AAVSOvsxServer = "" Then MainLevel.AAVSOvsxServer = "https://vsx.aavso.org"
        MainLevel.AAVSOvspServer = SettingsReader.LoadAttribute("AAVSOvspServer")
        If MainLevel.AAVSOvspServer = "" Then MainLevel.AAVSOvspServer = "https://app.aavso.org"
        MainLevel.AutoUpdateXML = SettingsReader.LoadAttribute("AutoUpdateXML")
        ' The same constant initialises the field in cMainLevel, so the fresh value and the load
        ' fallback come from one source.
        If MainLevel.AutoUpdateXML = "" Then MainLevel.AutoUpdateXML = Phoranso_AutoUpdateXML
        MainLevel.DownloadFTPServer = SettingsReader.LoadAttribute("DownloadFTPServer")
        If MainLevel.DownloadFTPServer = "" Then MainLevel.DownloadFTPServer = "ftp://ftp.catalog-mirror.example"
        MainLevel.GoogleDriveServer = SettingsReader.LoadAttribute("GoogleDriveServer")
        If MainLevel.GoogleDriveServer = "" Then MainLevel.GoogleDriveServer = "https://drive.google.com"
        MainLevel.GaiaDR3Server = SettingsReader.LoadAttribute("GaiaDR3Server")
        If MainLevel.GaiaDR3Server = "" Then MainLevel.GaiaDR3Server = Base.GaiaDR3germanMirrorURL
        MainLevel.SkyViewServer = SettingsReader.LoadAttribute("SkyViewServer")
        If MainLevel.SkyViewServer = "" Then MainLevel.SkyViewServer = "https://skyview.gsfc.nasa.gov"
        MainLevel.PhoransoWebsite = SettingsReader.LoadAttribute("PhoransoWebsite")
        If MainLevel.PhoransoWebsite = "" Then MainLevel.PhoransoWebsite = Phoranso_Base_URL
        ' The value is read into a local string first, so the empty case can be rewritten before
        ' any numeric conversion.
        SolverCatalogIndexStr = SettingsReader.LoadAttribute("SelectedSolverCatalog")
        ' Mapping empty text to "0" makes a missing attribute reset the index to 0. Otherwise the
        ' failed conversion would keep whatever index the field already held. Non-numeric text
        ' still fails CInt and keeps the old index.
        If SolverCatalogIndexStr = "" Then
            SolverCatalogIndexStr = "0"
        End If
        ' CInt rounds half to even, so a stored 2.5 loads as 2 and a stored 3.5 loads as 4.
        MainLevel.SelectedSolverCatalogIndex = CInt(SolverCatalogIndexStr)
        ' The fallback 0 goes through the helper, after the empty-to-"0" mapping above.
        MainLevel.SelectedSolverCatalogIndex = Base.SetDefaultValueInt(MainLevel.SelectedSolverCatalogIndex, 0)
        ' UseAPASSDR10 has no fallback. On a fresh instance with the attribute missing, it keeps
        ' False.
        MainLevel.UseAPASSDR10 = CBool(SettingsReader.LoadAttribute("UseAPASSDR10"))
        ' The attribute is SelectedSolver; the field name adds Index. The fallback 0 goes through
        ' the helper.
        MainLevel.SelectedSolverIndex = CInt(SettingsReader.LoadAttribute("SelectedSolver"))
        MainLevel.SelectedSolverIndex = Base.SetDefaultValueInt(MainLevel.SelectedSolverIndex, 0)
        ' The version is held as text, not as a number, so there is no conversion and no fallback.
        MainLevel.SelectedSolverVersionNbr = SettingsReader.LoadAttribute("SelectedSolverVersionNbr")
        MainLevel.ASTAPinstallPath = SettingsReader.LoadAttribute("ASTAPinstallPath")
        MainLevel.PlateSolve3installPath = SettingsReader.LoadAttribute("PlateSolve3installPath")
        MainLevel.AddSolverResults = CBool(SettingsReader.LoadAttribute("AddSolverResults"))
        ' This value is stored as SolvePhotoRTdecides. The Solve prefix on it and on SearchRadius,
        ' MaxSolveTime and MaxNbrStars below exists only in the attribute names.
        MainLevel.PhotoRTdecides = CBool(SettingsReader.LoadAttribute("SolvePhotoRTdecides"))
        ' The solver numbers below have no fallback. A missing or 0 value stays 0 on a fresh
        ' instance.
        MainLevel.SearchRadius = CDbl(SettingsReader.LoadAttribute("SolveSearchRadius"))
        MainLevel.MaxSolveTime = CInt(SettingsReader.LoadAttribute("SolveMaxSolveTime"))
        MainLevel.MaxNbrStars = CInt(SettingsReader.LoadAttribute("SolveMaxNbrStars"))
        ' SNRforStarDetection and CatalogMaxMag are Doubles without fallbacks.
        MainLevel.SNRforStarDetection = CDbl(SettingsReader.LoadAttribute("SNRforStarDetection"))
        MainLevel.CatalogMaxMag = CDbl(SettingsReader.LoadAttribute("CatalogMaxMag"))
        ' These are two independent flags. Nothing here prevents EnableBlindSolving and
        ' SkipSolving from both being True after a load.
        MainLevel.EnableBlindSolving = CBool(SettingsReader.LoadAttribute("EnableBlindSolving"))
        MainLevel.SkipSolving = CBool(SettingsReader.LoadAttribute("SkipSolving"))
        ' There is no fallback, so 0 degrees is kept as a stored value. Only the image height and
        ' the search radius below treat 0 as unset.
        MainLevel.Blind_ASTAP_ApproxRADegrees = CDbl(SettingsReader.LoadAttribute("Blind_ASTAP_ApproxRADegrees"))
        MainLevel.Blind_ASTAP_ApproxDecDegrees = CDbl(SettingsReader.LoadAttribute("Blind_ASTAP_ApproxDecDegrees"))
        ' The image height falls back to 35 when it is 0 or unreadable.
        MainLevel.Blind_ASTAP_ImageHeightArcMin = CDbl(SettingsReader.LoadAttribute("Blind_ASTAP_ImageHeightArcMin"))
        If MainLevel.Blind_ASTAP_ImageHeightArcMin = 0 Then
            MainLevel.Blind_ASTAP_ImageHeightArcMin = 35
        End If
        ' This is an Integer read with CInt, unlike the Double blind-solve values above it. It
        ' falls back to 10 when 0.
        MainLevel.Blind_ASTAP_MaxSearchRadiusDegrees = CInt(SettingsReader.LoadAttribute("Blind_ASTAP_MaxSearchRadiusDegrees"))
        If MainLevel.Blind_ASTAP_MaxSearchRadiusDegrees = 0 Then
            MainLevel.Blind_ASTAP_MaxSearchRadiusDegrees = 10
        End If
        ' The observer name and code are stored as given, with no fallback.
        MainLevel.ObserverName = SettingsReader.LoadAttribute("ObserverName")
        MainLevel.AAVSOObsCode = SettingsReader.LoadAttribute("AAVSOObsCode")
        ' Latitude and longitude keep a stored 0, since neither has a fallback. FlipLongitudeSign
        ' is read as its own flag and is not applied to the longitude here.
        MainLevel.ObserverLatitude = CDbl(SettingsReader.LoadAttribute("ObserverLatitude"))
        MainLevel.ObserverLongitude = CDbl(SettingsReader.LoadAttribute("ObserverLongitude"))
        MainLevel.FlipLongitudeSign = CBool(SettingsReader.LoadAttribute("FlipLongitudeSign"))
        ' Elevation has no fallback, so 0 is kept as read.
        MainLevel.ObserverElevation = CDbl(SettingsReader.LoadAttribute("ObserverElevation"))
        MainLevel.Notes = SettingsReader.LoadAttribute("Notes")
        ' ArcSecPerPixel falls back to 1.5 when 0 or unreadable.
        MainLevel.ArcSecPerPixel = CDbl(SettingsReader.LoadAttribute("ArcSecPerPixel"))
        If MainLevel.ArcSecPerPixel = 0 Then
            MainLevel.ArcSecPerPixel = 1.5
        End If
        ' The attribute names are Bscale and Bzero, while the fields are spelled BScale and BZero.
        ' These two and Egain have no fallback, so missing values load as 0 on a fresh instance.
        MainLevel.BScale = CDbl(SettingsReader.LoadAttribute("Bscale"))
        MainLevel.BZero = CDbl(SettingsReader.LoadAttribute("Bzero"))
        MainLevel.Egain = CDbl(SettingsReader.LoadAttribute("Egain"))
        MainLevel.Filter = SettingsReader.LoadAttribute("Filter")
        MainLevel.BayerPat = SettingsReader.LoadAttribute("BayerPat")
        ' Both precisions are read before either is defaulted. Each test looks only at its own
        ' field, so the order of the two tests does not matter. The fallbacks are 5 and 3.
        MainLevel.TimePrecision = CInt(SettingsReader.LoadAttribute("TimePrecision"))
        MainLevel.MagPrecision = CInt(SettingsReader.LoadAttribute("MagPrecision"))
        If MainLevel.TimePrecision = 0 Then
            MainLevel.TimePrecision = 5
        End If
        If MainLevel.MagPrecision = 0 Then
            MainLevel.MagPrecision = 3
        End If
        ' Width and height are both read before the shared test below looks at the width.
        MainLevel.ImageWidthArcMin = CDbl(SettingsReader.LoadAttribute("ImageWidthArcMin"))
        MainLevel.ImageHeightArcMin = CDbl(SettingsReader.LoadAttribute("ImageHeightArcMin"))
        ' Only the width is tested. When it is 0, both width and height become 60, replacing any
        ' stored height.
        If MainLevel.ImageWidthArcMin = 0 Then
            ' A stored width of 0 with a height of 40 loads as 60 by 60. A width of 50 with a
            ' height of 0 keeps the height at 0.
            MainLevel.ImageWidthArcMin = 60
            MainLevel.ImageHeightArcMin = 60
        End If
        ' MouseCursorSize falls back to 2 when 0.
        MainLevel.MouseCursorSize = CInt(SettingsReader.LoadAttribute("MouseCursorSize"))
        If MainLevel.MouseCursorSize = 0 Then
            MainLevel.MouseCursorSize = 2
        End If
        ' SyncFolderOption and SyncFolderPath are independent. The path loads even when the option
        ' is False.
        MainLevel.SyncFolderOption = CBool(SettingsReader.LoadAttribute("SyncFolderOption"))
        MainLevel.SyncFolderPath = SettingsReader.LoadAttribute("SyncFolderPath")
        MainLevel.PreserveFitsFileSize = CBool(SettingsReader.LoadAttribute("PreserveFitsFileSize"))
        MainLevel.OptimizeFWHM = CBool(SettingsReader.LoadAttribute("OptimizeFWHM"))
        ' The count is read before the OptimizeFWHM test below, which needs both values.
        MainLevel.OptimizeFWHMmaxStars = CInt(SettingsReader.LoadAttribute("OptimizeFWHMmaxStars"))
        ' The 100-star default applies only while OptimizeFWHM is on. With it off, a count of 0 is
        ' kept and saved as 0.
        If MainLevel.OptimizeFWHM AndAlso MainLevel.OptimizeFWHMmaxStars = 0 Then
            MainLevel.OptimizeFWHMmaxStars = 100
        End If
        ' The report, merge and sort flags that follow have no fallbacks. A missing flag keeps
        ' False on a fresh instance.
        MainLevel.ShortFileNames = CBool(SettingsReader.LoadAttribute("ShortFileNames"))
        MainLevel.AAVSOComment = SettingsReader.LoadAttribute("AAVSOComment")
        MainLevel.AAVSOReportsMerge = CBool(SettingsReader.LoadAttribute("AAVSOReportsMerge"))
        MainLevel.SortPerFilter = CBool(SettingsReader.LoadAttribute("SortPerFilter"))
        MainLevel.ZALVONORHeader = SettingsReader.LoadAttribute("ZALVONORHeader")
        MainLevel.AAVSOReport = CBool(SettingsReader.LoadAttribute("AAVSOReport"))
        MainLevel.ZALVONORReport = CBool(SettingsReader.LoadAttribute("ZALVONORReport"))
        MainLevel.ExcelReport = CBool(SettingsReader.LoadAttribute("ExcelReport"))
        MainLevel.CSVReport = CBool(SettingsReader.LoadAttribute("CSVReport"))
        ' Each reject flag has its own threshold, read separately below with no fallback. A
        ' threshold loads even while its flag is False.
        MainLevel.RejectFlatness = CBool(SettingsReader.LoadAttribute("RejectFlatness"))
        MainLevel.RejectADU = CBool(SettingsReader.LoadAttribute("RejectADU"))
        MainLevel.RejectSNR = CBool(SettingsReader.LoadAttribute("RejectSNR"))
        MainLevel.RejectFlatnessValue = CDbl(SettingsReader.LoadAttribute("RejectFlatnessValue"))
        MainLevel.RejectADUValue = CDbl(SettingsReader.LoadAttribute("RejectADUValue"))
        MainLevel.RejectSNRValue = CDbl(SettingsReader.LoadAttribute("RejectSNRValue"))
        ' The three time-system flags are read independently before the check below.
        MainLevel.TimeJD = CBool(SettingsReader.LoadAttribute("TimeJD"))
        MainLevel.TimeHJD = CBool(SettingsReader.LoadAttribute("TimeHJD"))
        MainLevel.TimeBJD = CBool(SettingsReader.LoadAttribute("TimeBJD"))
        ' Ensures at least one time system is selected, defaulting to JD. Nothing here prevents
        ' more than one of the three flags being true.
        If Not MainLevel.TimeJD AndAlso Not MainLevel.TimeHJD AndAlso Not MainLevel.TimeBJD Then
            ' Only TimeJD is set here. For example, stored flags of False, False and False load as
            ' True, False and False.
            MainLevel.TimeJD = True
        End If
        ' LeapSecs has no fallback, so 0 is kept as a stored count.
        MainLevel.LeapSecs = CInt(SettingsReader.LoadAttribute("LeapSecs"))
        MainLevel.MultipleRingsetsReportsOptimalRadiusOnly = CBool(SettingsReader.LoadAttribute("MultipleRingsetsReportsOptimalRadiusOnly"))
        ' All three ring sizes are read first, and then each 0 is replaced on its own by the tests
        ' below.
        MainLevel.ApertureRings_Aperture = CDbl(SettingsReader.LoadAttribute("ApertureRings_Aperture"))
        MainLevel.ApertureRings_Gap = CDbl(SettingsReader.LoadAttribute("ApertureRings_Gap"))
        MainLevel.ApertureRings_Annulus = CDbl(SettingsReader.LoadAttribute("ApertureRings_Annulus"))
        ' Each ring size falls back on its own. Stored values of 6, 0 and 0 load as 6, 5 and 7.
        If MainLevel.ApertureRings_Aperture = 0 Then
            MainLevel.ApertureRings_Aperture = 4
        End If
        If MainLevel.ApertureRings_Gap = 0 Then
            MainLevel.ApertureRings_Gap = 5
        End If
        If MainLevel.ApertureRings_Annulus = 0 Then
            MainLevel.ApertureRings_Annulus = 7
        End If
        ' These radio-button flags load independently. Nothing here forces exactly one flag in a
        ' group to be True, so a file with both StarAperture flags False loads that way.
        MainLevel.StarAperturePix_RBChecked = CBool(SettingsReader.LoadAttribute("StarAperturePix_RBChecked"))
        MainLevel.StarApertureFWHM_RBChecked = CBool(SettingsReader.LoadAttribute("StarApertureFWHM_RBChecked"))
        MainLevel.EnsembleMasterRBChecked = CBool(SettingsReader.LoadAttribute("EnsembleMasterRBChecked"))
        MainLevel.EnsembleMeanRBChecked = CBool(SettingsReader.LoadAttribute("EnsembleMeanRBChecked"))
        MainLevel.EnsembleWMeanRBChecked = CBool(SettingsReader.LoadAttribute("EnsembleWMeanRBChecked"))
        MainLevel.AllowFainterThan = CBool(SettingsReader.LoadAttribute("AllowFainterThan"))
        MainLevel.PositionApertureOnCoordinates = CBool(SettingsReader.LoadAttribute("PositionApertureOnCoordinates"))
        MainLevel.HighProperMotionTargetStar = CBool(SettingsReader.LoadAttribute("HighProperMotion"))
        ' The FWHM factor has no fallback, so it stays 0 on a fresh instance when missing.
        MainLevel.StarApertureFWHMfactor = CDbl(SettingsReader.LoadAttribute("StarApertureFWHMfactor"))
        ' The ringset range is stored as From, To and Step values. Only the step gets a fallback,
        ' and nothing here checks that From is below To.
        MainLevel.MultipleRingsetsEnabled = CBool(SettingsReader.LoadAttribute("MultipleRingsetsEnabled"))
        MainLevel.MultipleRingsetsFromPixels = CDbl(SettingsReader.LoadAttribute("MultipleRingsetsFromPixels"))
        MainLevel.MultipleRingsetsToPixels = CDbl(SettingsReader.LoadAttribute("MultipleRingsetsToPixels"))
        MainLevel.MultipleRingsetsStepSize = CDbl(SettingsReader.LoadAttribute("MultipleRingsetsStepSize"))
        ' A stored 0 step loads as 1. Negative steps pass through unchanged.
        If MainLevel.MultipleRingsetsStepSize = 0 Then
            MainLevel.MultipleRingsetsStepSize = 1
        End If
        ' This is set on every load regardless of the file, and it is neither read nor written. A
        ' False set during the session is therefore undone by the next load.
        MainLevel.HighestAccuracyPhotometry = True
        ' WaitDuration has no fallback, so 0 loads as 0.
        MainLevel.WaitDuration = CInt(SettingsReader.LoadAttribute("WaitDuration"))
        ' The stop-time and duration checkboxes load independently; either, both or neither may be
        ' True.
        MainLevel.LiveModeStopTimeChecked = CBool(SettingsReader.LoadAttribute("LiveModeStopTimeChecked"))
        MainLevel.LiveModeDurationChecked = CBool(SettingsReader.LoadAttribute("LiveModeDurationChecked"))
        ' CDate parses the text with the thread's current culture, while the writer stores this
        ' DateTime under en-US.
        MainLevel.LiveModeStopDateTime = CDate(SettingsReader.LoadAttribute("LiveModeStopDateTime"))
        MainLevel.ApplyExtinctionCorrection = CBool(SettingsReader.LoadAttribute("ApplyExtinctionCorrection"))
        MainLevel.ApplyTransformationCorrection = CBool(SettingsReader.LoadAttribute("ApplyTransformationCorrection"))
        MainLevel.RunPlateSolve3Visible = CBool(SettingsReader.LoadAttribute("RunPlateSolve3Visible"))
        ' The mean and median background flags are not checked against each other.
        MainLevel.SkyBGMeanChecked = CBool(SettingsReader.LoadAttribute("SkyBGMeanChecked"))
        MainLevel.SkyBGMedianChecked = CBool(SettingsReader.LoadAttribute("SkyBGMedianChecked"))
        ' Pedestal and PedestalChecked are separate values. The pedestal number loads even when
        ' the flag is False.
        MainLevel.Pedestal = CInt(SettingsReader.LoadAttribute("Pedestal"))
        MainLevel.PedestalChecked = CBool(SettingsReader.LoadAttribute("PedestalChecked"))
        ' This is the last attribute of the MainLevel element. The write side ends with the same
        ' attribute just before StopElement.
        MainLevel.ExportObsFilePath = SettingsReader.LoadAttribute("ExportObsFilePath")
    End Sub
    ''' <summary>
    ''' Writes every persisted MainLevel field into one MainLevel element. HighestAccuracyPhotometry
    ''' and the session-only fields of cMainLevel are not written.
    ''' </summary>
    Private Sub WriteMemory_MainLevel()
        ' Resume Next skips only a failing SaveAttribute. That attribute is left out, and the rest
        ' of the element, including StopElement, is still written.
        On Error Resume Next
        ' Every attribute written between this call and StopElement belongs to the MainLevel
        ' element.
        SettingsWriter.SaveElement("MainLevel")
        ' Each name string here must equal the one passed to LoadAttribute for the same field in
        ' ReadMemory_MainLevel. A mismatch makes the value load as missing.
        SettingsWriter.SaveAttribute("LatestOpenFile", MainLevel.LatestOpenFile)
        SettingsWriter.SaveAttribute("LatestOpenFileCalibrateFiles", MainLevel.LatestOpenFileCalibrateFiles)
        SettingsWriter.SaveAttribute("LatestOpenPath", MainLevel.LatestOpenPath)
        SettingsWriter.SaveAttribute("LatestOpenPathCalibrateFiles", MainLevel.LatestOpenPathCalibrateFiles)
        SettingsWriter.SaveAttribute("LastSelectedTabPage", MainLevel.LastSelectedTabPage)
        SettingsWriter.SaveAttribute("LatestVariableStarDatabase", MainLevel.LatestVariableStarsDatabase)
        ' Stored as the JD minus 2450000, rounded to 5 decimals (1e-5 day is about 0.864 s) and
        ' turned into text under en-US. For example, JD 2459543.123456 is written as 9543.12346.
        SettingsWriter.SaveAttribute("OrdinalValue", Math.Round(MainLevel.LastClockTimeJD - 2450000, 5).ToString())
        ' Booleans, Integers and Doubles are passed as typed values. Any turning of them into text
        ' happens under the en-US culture that both public write methods set first.
        SettingsWriter.SaveAttribute("HideScreenResolutionWarning", MainLevel.HideScreenResolutionWarning)
        SettingsWriter.SaveAttribute("HideExcelWarning", MainLevel.HideExcelWarning)
        ' The attribute is DSSCatalogIndex, spelled as the read side expects, not as the field is
        ' spelled.
        SettingsWriter.SaveAttribute("DSSCatalogIndex", MainLevel.DSScatalogIndex)
        SettingsWriter.SaveAttribute("DSSsizeArcmin", MainLevel.DSSsizeArcmin)
        SettingsWriter.SaveAttribute("DSSsizePixels", MainLevel.DSSsizePixels)
        SettingsWriter.SaveAttribute("VSXMaxMag", MainLevel.VSXMaxMag)
        SettingsWriter.SaveAttribute("VarStarsLimitingMag", MainLevel.VarStarsLimitingMag)
        ' The upper limit is written under BestCompStarsLimMag, matching the read.
        SettingsWriter.SaveAttribute("BestCompStarsLimMag", MainLevel.BestCompStarsUpperMagLimit)
        SettingsWriter.SaveAttribute("BestCompStarsLowerMagLimit", MainLevel.BestCompStarsLowerMagLimit)
        SettingsWriter.SaveAttribute("CloneAmplitude", MainLevel.CloneAmplitude)
        SettingsWriter.SaveAttribute("NameFilter", MainLevel.NameFilter)
        SettingsWriter.SaveAttribute("SelectedCallOutType", MainLevel.SelectedCallOutType)
        SettingsWriter.SaveAttribute("SelectedMagTrans", MainLevel.SelectedMagTrans)
        SettingsWriter.SaveAttribute("SelectedReferenceCatalog", MainLevel.SelectedPhotometricCatalogIndex)
        SettingsWriter.SaveAttribute("UCAC4ReferencePath", MainLevel.UCAC4ReferencePath)
        SettingsWriter.SaveAttribute("ATLASReferencePath", MainLevel.ATLASReferencePath)
        SettingsWriter.SaveAttribute("AAVSOvsxServer", MainLevel.AAVSOvsxServer)
        SettingsWriter.SaveAttribute("AAVSOvspServer", MainLevel.AAVSOvspServer)
        SettingsWriter.SaveAttribute("AutoUpdateXML", MainLevel.AutoUpdateXML)
        SettingsWriter.SaveAttribute("DownloadFTPServer", MainLevel.DownloadFTPServer)
        SettingsWriter.SaveAttribute("GoogleDriveServer", MainLevel.GoogleDriveServer)
        SettingsWriter.SaveAttribute("GaiaDR3Server", MainLevel.GaiaDR3Server)
        SettingsWriter.SaveAttribute("SkyViewServer", MainLevel.SkyViewServer)
        SettingsWriter.SaveAttribute("PhoransoWebsite", MainLevel.PhoransoWebsite)
        ' This is written as a number. The read turns an empty value into 0 before CInt.
        SettingsWriter.SaveAttribute("SelectedSolverCatalog", MainLevel.SelectedSolverCatalogIndex)
        SettingsWriter.SaveAttribute("UseAPASSDR10", MainLevel.UseAPASSDR10)
        SettingsWriter.SaveAttribute("SelectedSolver", MainLevel.SelectedSolverIndex)
        SettingsWriter.SaveAttribute("SelectedSolverVersionNbr", MainLevel.SelectedSolverVersionNbr)
        SettingsWriter.SaveAttribute("ASTAPinstallPath", MainLevel.ASTAPinstallPath)
        SettingsWriter.SaveAttribute("PlateSolve3installPath", MainLevel.PlateSolve3installPath)
        SettingsWriter.SaveAttribute("AddSolverResults", MainLevel.AddSolverResults)
        ' The four Solve-prefixed names from here on are the ones the read looks up.
        SettingsWriter.SaveAttribute("SolvePhotoRTdecides", MainLevel.PhotoRTdecides)
        SettingsWriter.SaveAttribute("SolveSearchRadius", MainLevel.SearchRadius)
        SettingsWriter.SaveAttribute("SolveMaxSolveTime", MainLevel.MaxSolveTime)
        SettingsWriter.SaveAttribute("SolveMaxNbrStars", MainLevel.MaxNbrStars)
        SettingsWriter.SaveAttribute("SNRforStarDetection", MainLevel.SNRforStarDetection)
        SettingsWriter.SaveAttribute("CatalogMaxMag", MainLevel.CatalogMaxMag)
        SettingsWriter.SaveAttribute("EnableBlindSolving", MainLevel.EnableBlindSolving)
        SettingsWriter.SaveAttribute("SkipSolving", MainLevel.SkipSolving)
        SettingsWriter.SaveAttribute("Blind_ASTAP_ApproxRADegrees", MainLevel.Blind_ASTAP_ApproxRADegrees)
        SettingsWriter.SaveAttribute("Blind_ASTAP_ApproxDecDegrees", MainLevel.Blind_ASTAP_ApproxDecDegrees)
        SettingsWriter.SaveAttribute("Blind_ASTAP_ImageHeightArcMin", MainLevel.Blind_ASTAP_ImageHeightArcMin)
        SettingsWriter.SaveAttribute("Blind_ASTAP_MaxSearchRadiusDegrees", MainLevel.Blind_ASTAP_MaxSearchRadiusDegrees)
        SettingsWriter.SaveAttribute("ObserverName", MainLevel.ObserverName)
        SettingsWriter.SaveAttribute("AAVSOObsCode", MainLevel.AAVSOObsCode)
        ' Latitude and longitude are written as held. FlipLongitudeSign is written separately and
        ' not applied.
        SettingsWriter.SaveAttribute("ObserverLatitude", MainLevel.ObserverLatitude)
        SettingsWriter.SaveAttribute("ObserverLongitude", MainLevel.ObserverLongitude)
        SettingsWriter.SaveAttribute("FlipLongitudeSign", MainLevel.FlipLongitudeSign)
        SettingsWriter.SaveAttribute("ObserverElevation", MainLevel.ObserverElevation)
        SettingsWriter.SaveAttribute("Notes", MainLevel.Notes)
        SettingsWriter.SaveAttribute("ArcSecPerPixel", MainLevel.ArcSecPerPixel)
        SettingsWriter.SaveAttribute("Bscale", MainLevel.BScale)
        SettingsWriter.SaveAttribute("Bzero", MainLevel.BZero)
        SettingsWriter.SaveAttribute("Egain", MainLevel.Egain)
        SettingsWriter.SaveAttribute("Filter", MainLevel.Filter)
        SettingsWriter.SaveAttribute("BayerPat", MainLevel.BayerPat)
        SettingsWriter.SaveAttribute("TimePrecision", MainLevel.TimePrecision)
        SettingsWriter.SaveAttribute("MagPrecision", MainLevel.MagPrecision)
        ' Both sizes are written even when the width is 0. The read then resets both to 60.
        SettingsWriter.SaveAttribute("ImageWidthArcMin", MainLevel.ImageWidthArcMin)
        SettingsWriter.SaveAttribute("ImageHeightArcMin", MainLevel.ImageHeightArcMin)
        SettingsWriter.SaveAttribute("MouseCursorSize", MainLevel.MouseCursorSize)
        SettingsWriter.SaveAttribute("SyncFolderOption", MainLevel.SyncFolderOption)
        SettingsWriter.SaveAttribute("SyncFolderPath", MainLevel.SyncFolderPath)
        SettingsWriter.SaveAttribute("PreserveFitsFileSize", MainLevel.PreserveFitsFileSize)
        SettingsWriter.SaveAttribute("OptimizeFWHM", MainLevel.OptimizeFWHM)
        ' The count is written even when 0. The read raises 0 to 100 only while OptimizeFWHM is
        ' True.
        SettingsWriter.SaveAttribute("OptimizeFWHMmaxStars", MainLevel.OptimizeFWHMmaxStars)
        SettingsWriter.SaveAttribute("ShortFileNames", MainLevel.ShortFileNames)
        SettingsWriter.SaveAttribute("AAVSOComment", MainLevel.AAVSOComment)
        SettingsWriter.SaveAttribute("AAVSOReportsMerge", MainLevel.AAVSOReportsMerge)
        SettingsWriter.SaveAttribute("SortPerFilter", MainLevel.SortPerFilter)
        SettingsWriter.SaveAttribute("ZALVONORHeader", MainLevel.ZALVONORHeader)
        SettingsWriter.SaveAttribute("AAVSOReport", MainLevel.AAVSOReport)
        SettingsWriter.SaveAttribute("ZALVONORReport", MainLevel.ZALVONORReport)
        SettingsWriter.SaveAttribute("ExcelReport", MainLevel.ExcelReport)
        SettingsWriter.SaveAttribute("CSVReport", MainLevel.CSVReport)
        SettingsWriter.SaveAttribute("RejectFlatness", MainLevel.RejectFlatness)
        SettingsWriter.SaveAttribute("RejectADU", MainLevel.RejectADU)
        SettingsWriter.SaveAttribute("RejectSNR", MainLevel.RejectSNR)
        SettingsWriter.SaveAttribute("RejectFlatnessValue", MainLevel.RejectFlatnessValue)
        SettingsWriter.SaveAttribute("RejectADUValue", MainLevel.RejectADUValue)
        SettingsWriter.SaveAttribute("RejectSNRValue", MainLevel.RejectSNRValue)
        ' All three time flags are written as they are, including a state where more than one is
        ' True.
        SettingsWriter.SaveAttribute("TimeJD", MainLevel.TimeJD)
        SettingsWriter.SaveAttribute("TimeHJD", MainLevel.TimeHJD)
        SettingsWriter.SaveAttribute("TimeBJD", MainLevel.TimeBJD)
        SettingsWriter.SaveAttribute("LeapSecs", MainLevel.LeapSecs)
        SettingsWriter.SaveAttribute("MultipleRingsetsReportsOptimalRadiusOnly", MainLevel.MultipleRingsetsReportsOptimalRadiusOnly)
        SettingsWriter.SaveAttribute("ApertureRings_Aperture", MainLevel.ApertureRings_Aperture)
        SettingsWriter.SaveAttribute("ApertureRings_Gap", MainLevel.ApertureRings_Gap)
        SettingsWriter.SaveAttribute("ApertureRings_Annulus", MainLevel.ApertureRings_Annulus)
        SettingsWriter.SaveAttribute("StarAperturePix_RBChecked", MainLevel.StarAperturePix_RBChecked)
        SettingsWriter.SaveAttribute("StarApertureFWHM_RBChecked", MainLevel.StarApertureFWHM_RBChecked)
        SettingsWriter.SaveAttribute("EnsembleMasterRBChecked", MainLevel.EnsembleMasterRBChecked)
        SettingsWriter.SaveAttribute("EnsembleMeanRBChecked", MainLevel.EnsembleMeanRBChecked)
        SettingsWriter.SaveAttribute("EnsembleWMeanRBChecked", MainLevel.EnsembleWMeanRBChecked)
        SettingsWriter.SaveAttribute("AllowFainterThan", MainLevel.AllowFainterThan)
        SettingsWriter.SaveAttribute("PositionApertureOnCoordinates", MainLevel.PositionApertureOnCoordinates)
        SettingsWriter.SaveAttribute("HighProperMotion", MainLevel.HighProperMotionTargetStar)
        SettingsWriter.SaveAttribute("StarApertureFWHMfactor", MainLevel.StarApertureFWHMfactor)
        SettingsWriter.SaveAttribute("MultipleRingsetsEnabled", MainLevel.MultipleRingsetsEnabled)
        SettingsWriter.SaveAttribute("MultipleRingsetsFromPixels", MainLevel.MultipleRingsetsFromPixels)
        SettingsWriter.SaveAttribute("MultipleRingsetsToPixels", MainLevel.MultipleRingsetsToPixels)
        ' A step of 0 is written as 0 and comes back as 1 on the next load.
        SettingsWriter.SaveAttribute("MultipleRingsetsStepSize", MainLevel.MultipleRingsetsStepSize)
        SettingsWriter.SaveAttribute("WaitDuration", MainLevel.WaitDuration)
        SettingsWriter.SaveAttribute("LiveModeStopTimeChecked", MainLevel.LiveModeStopTimeChecked)
        SettingsWriter.SaveAttribute("LiveModeDurationChecked", MainLevel.LiveModeDurationChecked)
        ' The text form this DateTime takes in the file is what CDate has to parse on the next
        ' load.
        SettingsWriter.SaveAttribute("LiveModeStopDateTime", MainLevel.LiveModeStopDateTime)
        SettingsWriter.SaveAttribute("ApplyExtinctionCorrection", MainLevel.ApplyExtinctionCorrection)
        SettingsWriter.SaveAttribute("ApplyTransformationCorrection", MainLevel.ApplyTransformationCorrection)
        SettingsWriter.SaveAttribute("RunPlateSolve3Visible", MainLevel.RunPlateSolve3Visible)
        SettingsWriter.SaveAttribute("SkyBGMeanChecked", MainLevel.SkyBGMeanChecked)
        SettingsWriter.SaveAttribute("SkyBGMedianChecked", MainLevel.SkyBGMedianChecked)
        SettingsWriter.SaveAttribute("Pedestal", MainLevel.Pedestal)
        SettingsWriter.SaveAttribute("PedestalChecked", MainLevel.PedestalChecked)
        SettingsWriter.SaveAttribute("ExportObsFilePath", MainLevel.ExportObsFilePath)
        ' This closes MainLevel. HighestAccuracyPhotometry was never written, so its True value
        ' comes only from the read.
        SettingsWriter.StopElement()
    End Sub
    ''' <summary>
    ''' Reads two elements in turn. The second LoadElement switches where the lookups go, so the EC
    ''' values must be read before it and the T values after it.
    ''' </summary>
    Private Sub ReadMemory_CorrectionCoef()
        On Error Resume Next
        ' The section object is CorrectionCoef, but the file uses two elements,
        ' ExtinctionCoefficients and TransformationCoefficients; there is no CorrectionCoef
        ' element. A missing coefficient keeps its earlier value, which is 0 on a fresh instance.
        SettingsReader.LoadElement("ExtinctionCoefficients")
        ' No value in this section is treated as unset. A stored 0 loads like any other
        ' coefficient.
        CorrectionCoef.EC_FO_U = CDbl(SettingsReader.LoadAttribute("EC_FO_U"))
        CorrectionCoef.EC_FO_B = CDbl(SettingsReader.LoadAttribute("EC_FO_B"))
        CorrectionCoef.EC_FO_V = CDbl(SettingsReader.LoadAttribute("EC_FO_V"))
        CorrectionCoef.EC_FO_R = CDbl(SettingsReader.LoadAttribute("EC_FO_R"))
        CorrectionCoef.EC_FO_I = CDbl(SettingsReader.LoadAttribute("EC_FO_I"))
        CorrectionCoef.EC_SO_U = CDbl(SettingsReader.LoadAttribute("EC_SO_U"))
        CorrectionCoef.EC_SO_B = CDbl(SettingsReader.LoadAttribute("EC_SO_B"))
        CorrectionCoef.EC_SO_V = CDbl(SettingsReader.LoadAttribute("EC_SO_V"))
        CorrectionCoef.EC_SO_R = CDbl(SettingsReader.LoadAttribute("EC_SO_R"))
        CorrectionCoef.EC_SO_I = CDbl(SettingsReader.LoadAttribute("EC_SO_I"))
        ' The coefficients after this call are looked up in the TransformationCoefficients
        ' element, which the writer closes and opens separately from the extinction one.
        SettingsReader.LoadElement("TransformationCoefficients")
        ' Ten coefficients with a plain suffix come first, then sixteen written in the underscore
        ' form. Each name here must match its SaveAttribute in WriteMemory_CorrectionCoef.
        CorrectionCoef.Tub = CDbl(SettingsReader.LoadAttribute("Tub"))
        CorrectionCoef.Tuv = CDbl(SettingsReader.LoadAttribute("Tuv"))
        CorrectionCoef.Tur = CDbl(SettingsReader.LoadAttribute("Tur"))
        CorrectionCoef.Tui = CDbl(SettingsReader.LoadAttribute("Tui"))
        CorrectionCoef.Tbv = CDbl(SettingsReader.LoadAttribute("Tbv"))
        CorrectionCoef.Tbr = CDbl(SettingsReader.LoadAttribute("Tbr"))
        CorrectionCoef.Tbi = CDbl(SettingsReader.LoadAttribute("Tbi"))
        CorrectionCoef.Tvr = CDbl(SettingsReader.LoadAttribute("Tvr"))
        CorrectionCoef.Tri = CDbl(SettingsReader.LoadAttribute("Tri"))
        CorrectionCoef.Tvi = CDbl(SettingsReader.LoadAttribute("Tvi"))
        ' Adding a coefficient needs a field in cCorrectionCoef, one line here and one line in the
        ' writer, all using the same attribute string.
        CorrectionCoef.Tu_ub = CDbl(SettingsReader.LoadAttribute("Tu_ub"))
        CorrectionCoef.Tu_uv = CDbl(SettingsReader.LoadAttribute("Tu_uv"))
        CorrectionCoef.Tu_ur = CDbl(SettingsReader.LoadAttribute("Tu_ur"))
        CorrectionCoef.Tu_ui = CDbl(SettingsReader.LoadAttribute("Tu_ui"))
        CorrectionCoef.Tb_ub = CDbl(SettingsReader.LoadAttribute("Tb_ub"))
        CorrectionCoef.Tb_bv = CDbl(SettingsReader.LoadAttribute("Tb_bv"))
        CorrectionCoef.Tb_br = CDbl(SettingsReader.LoadAttribute("Tb_br"))
        CorrectionCoef.Tb_bi = CDbl(SettingsReader.LoadAttribute("Tb_bi"))
        CorrectionCoef.Tv_bv = CDbl(SettingsReader.LoadAttribute("Tv_bv"))
        CorrectionCoef.Tv_vr = CDbl(SettingsReader.LoadAttribute("Tv_vr"))
        CorrectionCoef.Tr_vr = CDbl(SettingsReader.LoadAttribute("Tr_vr"))
        CorrectionCoef.Tr_ri = CDbl(SettingsReader.LoadAttribute("Tr_ri"))
        CorrectionCoef.Ti_ri = CDbl(SettingsReader.LoadAttribute("Ti_ri"))
        CorrectionCoef.Tv_vi = CDbl(SettingsReader.LoadAttribute("Tv_vi"))
        CorrectionCoef.Ti_vi = CDbl(SettingsReader.LoadAttribute("Ti_vi"))
        CorrectionCoef.Tr_vi = CDbl(SettingsReader.LoadAttribute("Tr_vi"))
    End Sub
    ''' <summary>
    ''' Writes all 36 coefficients, 10 extinction and 26 transformation. Each one is stored under
    ''' the same name its read uses.
    ''' </summary>
    Private Sub WriteMemory_CorrectionCoef()
        On Error Resume Next
        ' Two sibling elements, each closed by its own StopElement, matching the two LoadElement
        ' calls on the read side.
        SettingsWriter.SaveElement("ExtinctionCoefficients")
        SettingsWriter.SaveAttribute("EC_FO_U", CorrectionCoef.EC_FO_U)
        SettingsWriter.SaveAttribute("EC_FO_B", CorrectionCoef.EC_FO_B)
        SettingsWriter.SaveAttribute("EC_FO_V", CorrectionCoef.EC_FO_V)
        SettingsWriter.SaveAttribute("EC_FO_R", CorrectionCoef.EC_FO_R)
        SettingsWriter.SaveAttribute("EC_FO_I", CorrectionCoef.EC_FO_I)
        SettingsWriter.SaveAttribute("EC_SO_U", CorrectionCoef.EC_SO_U)
        SettingsWriter.SaveAttribute("EC_SO_B", CorrectionCoef.EC_SO_B)
        SettingsWriter.SaveAttribute("EC_SO_V", CorrectionCoef.EC_SO_V)
        SettingsWriter.SaveAttribute("EC_SO_R", CorrectionCoef.EC_SO_R)
        SettingsWriter.SaveAttribute("EC_SO_I", CorrectionCoef.EC_SO_I)
        ' Closing the extinction element here, before the next SaveElement, is what makes the two
        ' coefficient elements siblings rather than nested.
        SettingsWriter.StopElement()
        SettingsWriter.SaveElement("TransformationCoefficients")
        SettingsWriter.SaveAttribute("Tub", CorrectionCoef.Tub)
        SettingsWriter.SaveAttribute("Tuv", CorrectionCoef.Tuv)
        SettingsWriter.SaveAttribute("Tur", CorrectionCoef.Tur)
        SettingsWriter.SaveAttribute("Tui", CorrectionCoef.Tui)
        SettingsWriter.SaveAttribute("Tbv", CorrectionCoef.Tbv)
        SettingsWriter.SaveAttribute("Tbr", CorrectionCoef.Tbr)
        SettingsWriter.SaveAttribute("Tbi", CorrectionCoef.Tbi)
        SettingsWriter.SaveAttribute("Tvr", CorrectionCoef.Tvr)
        SettingsWriter.SaveAttribute("Tri", CorrectionCoef.Tri)
        SettingsWriter.SaveAttribute("Tvi", CorrectionCoef.Tvi)
        SettingsWriter.SaveAttribute("Tu_ub", CorrectionCoef.Tu_ub)
        SettingsWriter.SaveAttribute("Tu_uv", CorrectionCoef.Tu_uv)
        SettingsWriter.SaveAttribute("Tu_ur", CorrectionCoef.Tu_ur)
        SettingsWriter.SaveAttribute("Tu_ui", CorrectionCoef.Tu_ui)
        SettingsWriter.SaveAttribute("Tb_ub", CorrectionCoef.Tb_ub)
        SettingsWriter.SaveAttribute("Tb_bv", CorrectionCoef.Tb_bv)
        SettingsWriter.SaveAttribute("Tb_br", CorrectionCoef.Tb_br)
        SettingsWriter.SaveAttribute("Tb_bi", CorrectionCoef.Tb_bi)
        SettingsWriter.SaveAttribute("Tv_bv", CorrectionCoef.Tv_bv)
        SettingsWriter.SaveAttribute("Tv_vr", CorrectionCoef.Tv_vr)
        SettingsWriter.SaveAttribute("Tr_vr", CorrectionCoef.Tr_vr)
        SettingsWriter.SaveAttribute("Tr_ri", CorrectionCoef.Tr_ri)
        SettingsWriter.SaveAttribute("Ti_ri", CorrectionCoef.Ti_ri)
        SettingsWriter.SaveAttribute("Tv_vi", CorrectionCoef.Tv_vi)
        SettingsWriter.SaveAttribute("Ti_vi", CorrectionCoef.Ti_vi)
        SettingsWriter.SaveAttribute("Tr_vi", CorrectionCoef.Tr_vi)
        ' This closes the transformation element. The next section follows as another sibling
        ' element.
        SettingsWriter.StopElement()
    End Sub
    ''' <summary>
    ''' Reads the main window bounds and state. No fallback is applied, so a fresh instance with no
    ''' Geometry element keeps 0 for all four bounds and the Normal state.
    ''' </summary>
    Private Sub ReadMemory_Geometry()
        On Error Resume Next
        SettingsReader.LoadElement("Geometry")
        ' CShort throws on non-numeric text or values outside -32768..32767. The throw is skipped,
        ' so that coordinate keeps its previous value, which is 0 on a fresh instance.
        Geometry.Top = CShort(SettingsReader.LoadAttribute("Top"))
        Geometry.Left = CShort(SettingsReader.LoadAttribute("Left"))
        ' Width and Height have no minimum. A stored 0 loads as 0.
        Geometry.Width = CShort(SettingsReader.LoadAttribute("Width"))
        Geometry.Height = CShort(SettingsReader.LoadAttribute("Height"))
        ' CType to FormWindowState does not check the number, so any integer is accepted. A
        ' missing attribute leaves the previous state, which is Normal (0) on a fresh instance.
        Geometry.WindowState = CType(CInt(SettingsReader.LoadAttribute("WindowState")), FormWindowState)
    End Sub
    ''' <summary>
    ''' The Short bounds and the enum are passed straight through, and each is read back with a
    ''' numeric conversion.
    ''' </summary>
    Private Sub WriteMemory_Geometry()
        On Error Resume Next
        SettingsWriter.SaveElement("Geometry")
        SettingsWriter.SaveAttribute("Top", Geometry.Top)
        SettingsWriter.SaveAttribute("Left", Geometry.Left)
        SettingsWriter.SaveAttribute("Width", Geometry.Width)
        SettingsWriter.SaveAttribute("Height", Geometry.Height)
        ' The read side converts this attribute with CInt before casting, so it expects the
        ' number, not the member name.
        SettingsWriter.SaveAttribute("WindowState", Geometry.WindowState)
        SettingsWriter.StopElement()
    End Sub
    ''' <summary>
    ''' Apart from AAVSOChartFOV, which falls back to 30 when 0 or missing, every IDCard value keeps
    ''' its earlier one when its attribute is missing.
    ''' </summary>
    Private Sub ReadMemory_IDCard()
        ' The flags come first, then the view settings. None of the flags has a fallback, so a
        ' missing flag keeps False on a fresh instance.
        On Error Resume Next
        SettingsReader.LoadElement("IDCard")
        IDCard.IntelliFilter = CBool(SettingsReader.LoadAttribute("IntelliFilter"))
        IDCard.HideErrorValues = CBool(SettingsReader.LoadAttribute("HideErrorValues"))
        IDCard.ShowVarStars = CBool(SettingsReader.LoadAttribute("ShowVarStars"))
        IDCard.ShowBestCompStars = CBool(SettingsReader.LoadAttribute("ShowBestCompStars"))
        IDCard.ShowAAVSOCompStars = CBool(SettingsReader.LoadAttribute("ShowAAVSOCompStars"))
        IDCard.ExcludeStars = CBool(SettingsReader.LoadAttribute("ExcludeStars"))
        ' ZoomFactor and ContrastFactor have no fallback, so a missing value leaves 0 on a fresh
        ' instance. RotationAngle behaves the same way.
        IDCard.ZoomFactor = CDbl(SettingsReader.LoadAttribute("ZoomFactor"))
        IDCard.ContrastFactor = CDbl(SettingsReader.LoadAttribute("ContrastFactor"))
        IDCard.RotationAngle = CDbl(SettingsReader.LoadAttribute("RotationAngle"))
        IDCard.NegativeImage = CBool(SettingsReader.LoadAttribute("NegativeImage"))
        ' The file path and the star name are stored as text, with no fallback.
        IDCard.LPdbFile = SettingsReader.LoadAttribute("LPdbFile")
        IDCard.StarName = SettingsReader.LoadAttribute("StarName")
        IDCard.AAVSOChartFOV = CDbl(SettingsReader.LoadAttribute("AAVSOChartFOV"))
        ' A stored 0 loads as 30, so 0 cannot be kept. A stored 20 loads as 20.
        If IDCard.AAVSOChartFOV = 0 Then
            IDCard.AAVSOChartFOV = 30
        End If
        IDCard.RaDePosition_StarName = SettingsReader.LoadAttribute("RaDePosition_StarName")
        ' The three RaDePosition field-of-view values have no fallback, unlike AAVSOChartFOV
        ' above.
        IDCard.RaDePosition_FOVwidth = CDbl(SettingsReader.LoadAttribute("RaDePosition_FOVwidth"))
        IDCard.RaDePosition_FOVheight = CDbl(SettingsReader.LoadAttribute("RaDePosition_FOVheight"))
        IDCard.RaDePosition_FOVroll = CDbl(SettingsReader.LoadAttribute("RaDePosition_FOVroll"))
        ' Neither OptimalRadiusFinder value has a fallback. A 0 stays 0.
        IDCard.OptimalRadiusFinder_MaxRadius = CDbl(SettingsReader.LoadAttribute("OptimalRadiusFinder_MaxRadius"))
        IDCard.OptimalRadiusFinder_ScaleFactor = CDbl(SettingsReader.LoadAttribute("OptimalRadiusFinder_ScaleFactor"))
    End Sub
    ''' <summary>
    ''' Writes the IDCard element in the read's order. AAVSOChartFOV is written as held, so a 0
    ''' turns into 30 on the next load.
    ''' </summary>
    Private Sub WriteMemory_IDCard()
        On Error Resume Next
        SettingsWriter.SaveElement("IDCard")
        SettingsWriter.SaveAttribute("IntelliFilter", IDCard.IntelliFilter)
        SettingsWriter.SaveAttribute("HideErrorValues", IDCard.HideErrorValues)
        SettingsWriter.SaveAttribute("ShowVarStars", IDCard.ShowVarStars)
        SettingsWriter.SaveAttribute("ShowBestCompStars", IDCard.ShowBestCompStars)
        SettingsWriter.SaveAttribute("ShowAAVSOCompStars", IDCard.ShowAAVSOCompStars)
        SettingsWriter.SaveAttribute("ExcludeStars", IDCard.ExcludeStars)
        SettingsWriter.SaveAttribute("ZoomFactor", IDCard.ZoomFactor)
        SettingsWriter.SaveAttribute("ContrastFactor", IDCard.ContrastFactor)
        SettingsWriter.SaveAttribute("RotationAngle", IDCard.RotationAngle)
        SettingsWriter.SaveAttribute("NegativeImage", IDCard.NegativeImage)
        SettingsWriter.SaveAttribute("LPdbFile", IDCard.LPdbFile)
        SettingsWriter.SaveAttribute("StarName", IDCard.StarName)
        SettingsWriter.SaveAttribute("AAVSOChartFOV", IDCard.AAVSOChartFOV)
        SettingsWriter.SaveAttribute("RaDePosition_StarName", IDCard.RaDePosition_StarName)
        SettingsWriter.SaveAttribute("RaDePosition_FOVwidth", IDCard.RaDePosition_FOVwidth)
        SettingsWriter.SaveAttribute("RaDePosition_FOVheight", IDCard.RaDePosition_FOVheight)
        SettingsWriter.SaveAttribute("RaDePosition_FOVroll", IDCard.RaDePosition_FOVroll)
        SettingsWriter.SaveAttribute("OptimalRadiusFinder_MaxRadius", IDCard.OptimalRadiusFinder_MaxRadius)
        SettingsWriter.SaveAttribute("OptimalRadiusFinder_ScaleFactor", IDCard.OptimalRadiusFinder_ScaleFactor)
        SettingsWriter.StopElement()
    End Sub
    ''' <summary>
    ''' No defaults are applied in this section. A missing attribute keeps the earlier value,
    ''' including 0 for both enum fields on a fresh instance.
    ''' </summary>
    Private Sub ReadMemory_Calibration()
        On Error Resume Next
        SettingsReader.LoadElement("Calibration")
        ' The group name and the three folder names are stored as text, with no fallback.
        Calibration.ActiveCalibrationGroup = SettingsReader.LoadAttribute("ActiveCalibrationGroup")
        Calibration.ScienceImagesFolder = SettingsReader.LoadAttribute("ScienceImagesFolder")
        Calibration.CalibratedImagesSubfolder = SettingsReader.LoadAttribute("CalibratedImagesSubfolder")
        Calibration.MasterFilesSubfolder = SettingsReader.LoadAttribute("MasterFilesSubfolder")
        ' CType does not check the number, so anything but 1, 2 or 3 gives an undefined
        ' eCalibrationMethod. A fresh instance with the attribute missing keeps 0, which is not a
        ' member.
        Calibration.CalibrationMethod = CType(CInt(SettingsReader.LoadAttribute("CalibrationMethod")), eCalibrationMethod)
        ' A fresh instance keeps 0 when the attribute is missing.
        Calibration.CustomCalibrationMethod = CType(CInt(SettingsReader.LoadAttribute("CustomCalibrationMethod")), eCustomCalibrationMethod)
        Calibration.SolveDuringCalibration = CBool(SettingsReader.LoadAttribute("SolveDuringCalibration"))
        Calibration.LogErrorsOnly = CBool(SettingsReader.LoadAttribute("LogErrorsOnly"))
        ' The two tab indexes load as stored. They are 0 on a fresh instance when missing.
        Calibration.LastOpenTabIndex = CInt(SettingsReader.LoadAttribute("LastOpenTabIndex"))
        Calibration.ImageMathLastOpenTabIndex = CInt(SettingsReader.LoadAttribute("ImageMathLastOpenTabIndex"))
        Calibration.TemperatureDifference = CDbl(SettingsReader.LoadAttribute("TemperatureDifference"))
        Calibration.ExposureDifference = CDbl(SettingsReader.LoadAttribute("ExposureDifference"))
        ' The four operator indexes are plain Integers, not enums, so any stored number is
        ' accepted.
        Calibration.StandardMathOperator = CInt(SettingsReader.LoadAttribute("StandardMathOperator"))
        Calibration.AdvancedMathOperator = CInt(SettingsReader.LoadAttribute("AdvancedMathOperator"))
        Calibration.AdvancedScalarOperator = CInt(SettingsReader.LoadAttribute("AdvancedScalarOperator"))
        Calibration.AdvancedFolderMathOperator = CInt(SettingsReader.LoadAttribute("AdvancedFolderMathOperator"))
        ' The source and destination folders load independently of each other.
        Calibration.AdvancedFolderSource = SettingsReader.LoadAttribute("AdvancedFolderSource")
        Calibration.AdvancedFolderDestination = SettingsReader.LoadAttribute("AdvancedFolderDestination")
        Calibration.BinningOperator = CInt(SettingsReader.LoadAttribute("BinningOperator"))
        Calibration.BinningPixelCombinationSum = CBool(SettingsReader.LoadAttribute("BinningPixelCombinationSum"))
        ' ImageScalar and both sigma values have no fallback, so 0 loads as 0.
        Calibration.ImageScalar = CDbl(SettingsReader.LoadAttribute("ImageScalar"))
        Calibration.AdvancedSigmaValue = CDbl(SettingsReader.LoadAttribute("AdvancedSigmaValue"))
        Calibration.AdvancedFolderSigmaValue = CDbl(SettingsReader.LoadAttribute("AdvancedFolderSigmaValue"))
        ' Grouping is an Integer index with no fallback.
        Calibration.AdvancedFolderGrouping = CInt(SettingsReader.LoadAttribute("AdvancedFolderGrouping"))
        ' Eight processing flags follow, four for Advanced and four for AdvancedFolder, each read
        ' under its own name.
        Calibration.AdvancedNormalize = CBool(SettingsReader.LoadAttribute("AdvancedNormalize"))
        Calibration.AdvancedStack = CBool(SettingsReader.LoadAttribute("AdvancedStack"))
        Calibration.AdvancedDerotate = CBool(SettingsReader.LoadAttribute("AdvancedDerotate"))
        Calibration.AdvancedRemoveHotPixels = CBool(SettingsReader.LoadAttribute("AdvancedRemoveHotPixels"))
        Calibration.AdvancedFolderNormalize = CBool(SettingsReader.LoadAttribute("AdvancedFolderNormalize"))
        Calibration.AdvancedFolderStack = CBool(SettingsReader.LoadAttribute("AdvancedFolderStack"))
        Calibration.AdvancedFolderDerotate = CBool(SettingsReader.LoadAttribute("AdvancedFolderDerotate"))
        Calibration.AdvancedFolderRemoveHotPixels = CBool(SettingsReader.LoadAttribute("AdvancedFolderRemoveHotPixels"))
        Calibration.AdvancedFolderCombinedFileName = SettingsReader.LoadAttribute("AdvancedFolderCombinedFileName")
        ' The two checkbox flags for master frames are the last attributes in the Calibration
        ' element.
        Calibration.MasterBiasForFlatCB = CBool(SettingsReader.LoadAttribute("MasterBiasForFlatCB"))
        Calibration.MasterDarkForFlatCB = CBool(SettingsReader.LoadAttribute("MasterDarkForFlatCB"))
    End Sub
    ''' <summary>
    ''' Writes the Calibration element in the same attribute order as the read.
    ''' </summary>
    Private Sub WriteMemory_Calibration()
        On Error Resume Next
        SettingsWriter.SaveElement("Calibration")
        SettingsWriter.SaveAttribute("ActiveCalibrationGroup", Calibration.ActiveCalibrationGroup)
        SettingsWriter.SaveAttribute("ScienceImagesFolder", Calibration.ScienceImagesFolder)
        SettingsWriter.SaveAttribute("CalibratedImagesSubfolder", Calibration.CalibratedImagesSubfolder)
        SettingsWriter.SaveAttribute("MasterFilesSubfolder", Calibration.MasterFilesSubfolder)
        ' Read back through CInt, so this must be stored as the number.
        SettingsWriter.SaveAttribute("CalibrationMethod", Calibration.CalibrationMethod)
        ' This value is also read back through CInt before the cast, so it must stay a number in
        ' the file.
        SettingsWriter.SaveAttribute("CustomCalibrationMethod", Calibration.CustomCalibrationMethod)
        SettingsWriter.SaveAttribute("SolveDuringCalibration", Calibration.SolveDuringCalibration)
        SettingsWriter.SaveAttribute("LogErrorsOnly", Calibration.LogErrorsOnly)
        SettingsWriter.SaveAttribute("LastOpenTabIndex", Calibration.LastOpenTabIndex)
        SettingsWriter.SaveAttribute("ImageMathLastOpenTabIndex", Calibration.ImageMathLastOpenTabIndex)
        SettingsWriter.SaveAttribute("TemperatureDifference", Calibration.TemperatureDifference)
        SettingsWriter.SaveAttribute("ExposureDifference", Calibration.ExposureDifference)
        SettingsWriter.SaveAttribute("StandardMathOperator", Calibration.StandardMathOperator)
        SettingsWriter.SaveAttribute("AdvancedMathOperator", Calibration.AdvancedMathOperator)
        SettingsWriter.SaveAttribute("AdvancedScalarOperator", Calibration.AdvancedScalarOperator)
        SettingsWriter.SaveAttribute("AdvancedFolderMathOperator", Calibration.AdvancedFolderMathOperator)
        SettingsWriter.SaveAttribute("AdvancedFolderSource", Calibration.AdvancedFolderSource)
        SettingsWriter.SaveAttribute("AdvancedFolderDestination", Calibration.AdvancedFolderDestination)
        SettingsWriter.SaveAttribute("BinningOperator", Calibration.BinningOperator)
        SettingsWriter.SaveAttribute("BinningPixelCombinationSum", Calibration.BinningPixelCombinationSum)
        SettingsWriter.SaveAttribute("ImageScalar", Calibration.ImageScalar)
        SettingsWriter.SaveAttribute("AdvancedSigmaValue", Calibration.AdvancedSigmaValue)
        SettingsWriter.SaveAttribute("AdvancedFolderSigmaValue", Calibration.AdvancedFolderSigmaValue)
        SettingsWriter.SaveAttribute("AdvancedFolderGrouping", Calibration.AdvancedFolderGrouping)
        SettingsWriter.SaveAttribute("AdvancedNormalize", Calibration.AdvancedNormalize)
        SettingsWriter.SaveAttribute("AdvancedStack", Calibration.AdvancedStack)
        SettingsWriter.SaveAttribute("AdvancedDerotate", Calibration.AdvancedDerotate)
        SettingsWriter.SaveAttribute("AdvancedRemoveHotPixels", Calibration.AdvancedRemoveHotPixels)
        SettingsWriter.SaveAttribute("AdvancedFolderNormalize", Calibration.AdvancedFolderNormalize)
        SettingsWriter.SaveAttribute("AdvancedFolderStack", Calibration.AdvancedFolderStack)
        SettingsWriter.SaveAttribute("AdvancedFolderDerotate", Calibration.AdvancedFolderDerotate)
        SettingsWriter.SaveAttribute("AdvancedFolderRemoveHotPixels", Calibration.AdvancedFolderRemoveHotPixels)
        SettingsWriter.SaveAttribute("AdvancedFolderCombinedFileName", Calibration.AdvancedFolderCombinedFileName)
        SettingsWriter.SaveAttribute("MasterBiasForFlatCB", Calibration.MasterBiasForFlatCB)
        SettingsWriter.SaveAttribute("MasterDarkForFlatCB", Calibration.MasterDarkForFlatCB)
        SettingsWriter.StopElement()
    End Sub
    ''' <summary>
    ''' Only the filter mappings get defaults. The flags and folders keep their earlier values when
    ''' missing.
    ''' </summary>
    Private Sub ReadMemory_PhotometryForm()
        On Error Resume Next
        SettingsReader.LoadElement("PhotometryForm")
        ' The flags and folder names in this element have no fallback.
        PhotometryForm.LiveMode = CBool(SettingsReader.LoadAttribute("LiveMode"))
        ' This uses the same attribute name as in Calibration, but inside the PhotometryForm
        ' element, so each section reads its own LogErrorsOnly.
        PhotometryForm.LogErrorsOnly = CBool(SettingsReader.LoadAttribute("LogErrorsOnly"))
        PhotometryForm.ShowFitsImage = CBool(SettingsReader.LoadAttribute("ShowFitsImage"))
        PhotometryForm.CleanMemory = CBool(SettingsReader.LoadAttribute("CleanMemory"))
        PhotometryForm.PerfectlyAlignedImages = CBool(SettingsReader.LoadAttribute("PerfectlyAlignedImages"))
        PhotometryForm.SubFoldersName = SettingsReader.LoadAttribute("SubFoldersName")
        ' The attribute is PFScienceImagesFolder, not the ScienceImagesFolder used in the
        ' Calibration element. Read and write must use the same name.
        PhotometryForm.ScienceImagesFolder = SettingsReader.LoadAttribute("PFScienceImagesFolder")
        PhotometryForm.ReportsSubfolder = SettingsReader.LoadAttribute("ReportsSubfolder")
        PhotometryForm.CalibrateImages = CBool(SettingsReader.LoadAttribute("CalibrateImages"))
        PhotometryForm.FilterMapping_Clear = SettingsReader.LoadAttribute("FilterMapping_Clear")
        ' An empty mapping is never kept. Each filter falls back to its own name, and the clear
        ' filter under CB falls back to CV. Blank entries in the file therefore load as these
        ' defaults and are written back filled in.
        If PhotometryForm.FilterMapping_Clear = "" Then
            PhotometryForm.FilterMapping_Clear = "Clear"
        End If
        PhotometryForm.FilterMapping_Clear_CB = SettingsReader.LoadAttribute("FilterMapping_Clear_CB")
        If PhotometryForm.FilterMapping_Clear_CB = "" Then
            PhotometryForm.FilterMapping_Clear_CB = "CV"
        End If
        PhotometryForm.FilterMapping_U = SettingsReader.LoadAttribute("FilterMapping_U")
        If PhotometryForm.FilterMapping_U = "" Then
            PhotometryForm.FilterMapping_U = "U"
        End If
        PhotometryForm.FilterMapping_B = SettingsReader.LoadAttribute("FilterMapping_B")
        If PhotometryForm.FilterMapping_B = "" Then
            PhotometryForm.FilterMapping_B = "B"
        End If
        PhotometryForm.FilterMapping_V = SettingsReader.LoadAttribute("FilterMapping_V")
        If PhotometryForm.FilterMapping_V = "" Then
            PhotometryForm.FilterMapping_V = "V"
        End If
        PhotometryForm.FilterMapping_R = SettingsReader.LoadAttribute("FilterMapping_R")
        If PhotometryForm.FilterMapping_R = "" Then
            PhotometryForm.FilterMapping_R = "R"
        End If
        PhotometryForm.FilterMapping_I = SettingsReader.LoadAttribute("FilterMapping_I")
        If PhotometryForm.FilterMapping_I = "" Then
            PhotometryForm.FilterMapping_I = "I"
        End If
        ' The S-prefixed mappings follow the same rule. For example, an empty FilterMapping_SG
        ' loads as SG.
        PhotometryForm.FilterMapping_SU = SettingsReader.LoadAttribute("FilterMapping_SU")
        If PhotometryForm.FilterMapping_SU = "" Then
            PhotometryForm.FilterMapping_SU = "SU"
        End If
        PhotometryForm.FilterMapping_SG = SettingsReader.LoadAttribute("FilterMapping_SG")
        If PhotometryForm.FilterMapping_SG = "" Then
            PhotometryForm.FilterMapping_SG = "SG"
        End If
        PhotometryForm.FilterMapping_SR = SettingsReader.LoadAttribute("FilterMapping_SR")
        If PhotometryForm.FilterMapping_SR = "" Then
            PhotometryForm.FilterMapping_SR = "SR"
        End If
        PhotometryForm.FilterMapping_SI = SettingsReader.LoadAttribute("FilterMapping_SI")
        If PhotometryForm.FilterMapping_SI = "" Then
            PhotometryForm.FilterMapping_SI = "SI"
        End If
        PhotometryForm.FilterMapping_SZ = SettingsReader.LoadAttribute("FilterMapping_SZ")
        If PhotometryForm.FilterMapping_SZ = "" Then
            PhotometryForm.FilterMapping_SZ = "SZ"
        End If
    End Sub
    ''' <summary>
    ''' Writes all twelve filter mappings after the flags and folders. Because the read fills every
    ''' blank mapping, a file saved right after a load holds no empty mapping.
    ''' </summary>
    Private Sub WriteMemory_PhotometryForm()
        On Error Resume Next
        SettingsWriter.SaveElement("PhotometryForm")
        SettingsWriter.SaveAttribute("LiveMode", PhotometryForm.LiveMode)
        SettingsWriter.SaveAttribute("LogErrorsOnly", PhotometryForm.LogErrorsOnly)
        SettingsWriter.SaveAttribute("ShowFitsImage", PhotometryForm.ShowFitsImage)
        SettingsWriter.SaveAttribute("CleanMemory", PhotometryForm.CleanMemory)
        SettingsWriter.SaveAttribute("PerfectlyAlignedImages", PhotometryForm.PerfectlyAlignedImages)
        SettingsWriter.SaveAttribute("SubFoldersName", PhotometryForm.SubFoldersName)
        SettingsWriter.SaveAttribute("PFScienceImagesFolder", PhotometryForm.ScienceImagesFolder)
        SettingsWriter.SaveAttribute("ReportsSubfolder", PhotometryForm.ReportsSubfolder)
        SettingsWriter.SaveAttribute("CalibrateImages", PhotometryForm.CalibrateImages)
        SettingsWriter.SaveAttribute("FilterMapping_Clear", PhotometryForm.FilterMapping_Clear)
        SettingsWriter.SaveAttribute("FilterMapping_Clear_CB", PhotometryForm.FilterMapping_Clear_CB)
        SettingsWriter.SaveAttribute("FilterMapping_U", PhotometryForm.FilterMapping_U)
        SettingsWriter.SaveAttribute("FilterMapping_B", PhotometryForm.FilterMapping_B)
        SettingsWriter.SaveAttribute("FilterMapping_V", PhotometryForm.FilterMapping_V)
        SettingsWriter.SaveAttribute("FilterMapping_R", PhotometryForm.FilterMapping_R)
        SettingsWriter.SaveAttribute("FilterMapping_I", PhotometryForm.FilterMapping_I)
        SettingsWriter.SaveAttribute("FilterMapping_SU", PhotometryForm.FilterMapping_SU)
        SettingsWriter.SaveAttribute("FilterMapping_SG", PhotometryForm.FilterMapping_SG)
        SettingsWriter.SaveAttribute("FilterMapping_SR", PhotometryForm.FilterMapping_SR)
        SettingsWriter.SaveAttribute("FilterMapping_SI", PhotometryForm.FilterMapping_SI)
        SettingsWriter.SaveAttribute("FilterMapping_SZ", PhotometryForm.FilterMapping_SZ)
        SettingsWriter.StopElement()
    End Sub
    ''' <summary>
    ''' Five fixed keyword slots, each with a value, a comment and three flags. Attribute names
    ''' carry the slot number 1 to 5, so adding a slot means changing the class and both routines.
    ''' </summary>
    Private Sub ReadMemory_HeaderEditor()
        On Error Resume Next
        SettingsReader.LoadElement("HeaderEditor")
        ' Keyword names, values and comments are text with no fallback. A missing one keeps its
        ' earlier value.
        HeaderEditor.Keyword1 = SettingsReader.LoadAttribute("Keyword1")
        HeaderEditor.Keyword2 = SettingsReader.LoadAttribute("Keyword2")
        HeaderEditor.Keyword3 = SettingsReader.LoadAttribute("Keyword3")
        HeaderEditor.Keyword4 = SettingsReader.LoadAttribute("Keyword4")
        HeaderEditor.Keyword5 = SettingsReader.LoadAttribute("Keyword5")
        HeaderEditor.KeywordValue1 = SettingsReader.LoadAttribute("KeywordValue1")
        HeaderEditor.KeywordValue2 = SettingsReader.LoadAttribute("KeywordValue2")
        HeaderEditor.KeywordValue3 = SettingsReader.LoadAttribute("KeywordValue3")
        HeaderEditor.KeywordValue4 = SettingsReader.LoadAttribute("KeywordValue4")
        HeaderEditor.KeywordValue5 = SettingsReader.LoadAttribute("KeywordValue5")
        ' The Update and Delete flags load separately for each slot. Nothing here prevents both
        ' from being True for the same slot.
        HeaderEditor.Update1 = CBool(SettingsReader.LoadAttribute("Update1"))
        HeaderEditor.Update2 = CBool(SettingsReader.LoadAttribute("Update2"))
        HeaderEditor.Update3 = CBool(SettingsReader.LoadAttribute("Update3"))
        HeaderEditor.Update4 = CBool(SettingsReader.LoadAttribute("Update4"))
        HeaderEditor.Update5 = CBool(SettingsReader.LoadAttribute("Update5"))
        HeaderEditor.Delete1 = CBool(SettingsReader.LoadAttribute("Delete1"))
        HeaderEditor.Delete2 = CBool(SettingsReader.LoadAttribute("Delete2"))
        HeaderEditor.Delete3 = CBool(SettingsReader.LoadAttribute("Delete3"))
        HeaderEditor.Delete4 = CBool(SettingsReader.LoadAttribute("Delete4"))
        HeaderEditor.Delete5 = CBool(SettingsReader.LoadAttribute("Delete5"))
        HeaderEditor.KeywordComment1 = SettingsReader.LoadAttribute("KeywordComment1")
        HeaderEditor.KeywordComment2 = SettingsReader.LoadAttribute("KeywordComment2")
        HeaderEditor.KeywordComment3 = SettingsReader.LoadAttribute("KeywordComment3")
        HeaderEditor.KeywordComment4 = SettingsReader.LoadAttribute("KeywordComment4")
        HeaderEditor.KeywordComment5 = SettingsReader.LoadAttribute("KeywordComment5")
        ' Each KeywordIsText flag is read with CBool for its slot. A missing flag stays False on a
        ' fresh instance.
        HeaderEditor.KeywordIsText1 = CBool(SettingsReader.LoadAttribute("KeywordIsText1"))
        HeaderEditor.KeywordIsText2 = CBool(SettingsReader.LoadAttribute("KeywordIsText2"))
        HeaderEditor.KeywordIsText3 = CBool(SettingsReader.LoadAttribute("KeywordIsText3"))
        HeaderEditor.KeywordIsText4 = CBool(SettingsReader.LoadAttribute("KeywordIsText4"))
        HeaderEditor.KeywordIsText5 = CBool(SettingsReader.LoadAttribute("KeywordIsText5"))
    End Sub
    ''' <summary>
    ''' Writes the five slots grouped by kind rather than by slot, matching the read order.
    ''' </summary>
    Private Sub WriteMemory_HeaderEditor()
        On Error Resume Next
        SettingsWriter.SaveElement("HeaderEditor")
        SettingsWriter.SaveAttribute("Keyword1", HeaderEditor.Keyword1)
        SettingsWriter.SaveAttribute("Keyword2", HeaderEditor.Keyword2)
        SettingsWriter.SaveAttribute("Keyword3", HeaderEditor.Keyword3)
        SettingsWriter.SaveAttribute("Keyword4", HeaderEditor.Keyword4)
        SettingsWriter.SaveAttribute("Keyword5", HeaderEditor.Keyword5)
        SettingsWriter.SaveAttribute("KeywordValue1", HeaderEditor.KeywordValue1)
        SettingsWriter.SaveAttribute("KeywordValue2", HeaderEditor.KeywordValue2)
        SettingsWriter.SaveAttribute("KeywordValue3", HeaderEditor.KeywordValue3)
        SettingsWriter.SaveAttribute("KeywordValue4", HeaderEditor.KeywordValue4)
        SettingsWriter.SaveAttribute("KeywordValue5", HeaderEditor.KeywordValue5)
        SettingsWriter.SaveAttribute("Update1", HeaderEditor.Update1)
        SettingsWriter.SaveAttribute("Update2", HeaderEditor.Update2)
        SettingsWriter.SaveAttribute("Update3", HeaderEditor.Update3)
        SettingsWriter.SaveAttribute("Update4", HeaderEditor.Update4)
        SettingsWriter.SaveAttribute("Update5", HeaderEditor.Update5)
        SettingsWriter.SaveAttribute("Delete1", HeaderEditor.Delete1)
        SettingsWriter.SaveAttribute("Delete2", HeaderEditor.Delete2)
        SettingsWriter.SaveAttribute("Delete3", HeaderEditor.Delete3)
        SettingsWriter.SaveAttribute("Delete4", HeaderEditor.Delete4)
        SettingsWriter.SaveAttribute("Delete5", HeaderEditor.Delete5)
        SettingsWriter.SaveAttribute("KeywordComment1", HeaderEditor.KeywordComment1)
        SettingsWriter.SaveAttribute("KeywordComment2", HeaderEditor.KeywordComment2)
        SettingsWriter.SaveAttribute("KeywordComment3", HeaderEditor.KeywordComment3)
        SettingsWriter.SaveAttribute("KeywordComment4", HeaderEditor.KeywordComment4)
        SettingsWriter.SaveAttribute("KeywordComment5", HeaderEditor.KeywordComment5)
        SettingsWriter.SaveAttribute("KeywordIsText1", HeaderEditor.KeywordIsText1)
        SettingsWriter.SaveAttribute("KeywordIsText2", HeaderEditor.KeywordIsText2)
        SettingsWriter.SaveAttribute("KeywordIsText3", HeaderEditor.KeywordIsText3)
        SettingsWriter.SaveAttribute("KeywordIsText4", HeaderEditor.KeywordIsText4)
        SettingsWriter.SaveAttribute("KeywordIsText5", HeaderEditor.KeywordIsText5)
        SettingsWriter.StopElement()
    End Sub
    Private Sub ReadMemory_EphemerisCalculatorForm()
        On Error Resume Next
        SettingsReader.LoadElement("EphemerisCalculatorForm")
        ' Dates and times are kept as text and never parsed, so they load exactly as stored
        ' whatever the thread's culture.
        EphemerisCalculatorForm.StartDate = SettingsReader.LoadAttribute("StartDate")
        EphemerisCalculatorForm.StartTime = SettingsReader.LoadAttribute("StartTime")
        EphemerisCalculatorForm.EndDate = SettingsReader.LoadAttribute("EndDate")
        EphemerisCalculatorForm.EndTime = SettingsReader.LoadAttribute("EndTime")
        EphemerisCalculatorForm.ObjectName = SettingsReader.LoadAttribute("ObjectName")
        ' The whole list is serialised by Base into one XML string stored as a single attribute.
        ' This deserialiser and the serialiser used on write must stay paired. If deserialising
        ' throws, the list from before the load is kept.
        Dim UsedObjectsXml As String = SettingsReader.LoadAttribute("UsedObjects")
        EphemerisCalculatorForm.UsedObjects = Base.DeserializeListOfEphemerisObjectsFromXMLString(UsedObjectsXml)
    End Sub
    ''' <summary>
    ''' Writes five text attributes, then the serialised list as the sixth.
    ''' </summary>
    Private Sub WriteMemory_EphemerisCalculatorForm()
        On Error Resume Next
        SettingsWriter.SaveElement("EphemerisCalculatorForm")
        SettingsWriter.SaveAttribute("StartDate", EphemerisCalculatorForm.StartDate)
        SettingsWriter.SaveAttribute("StartTime", EphemerisCalculatorForm.StartTime)
        SettingsWriter.SaveAttribute("EndDate", EphemerisCalculatorForm.EndDate)
        SettingsWriter.SaveAttribute("EndTime", EphemerisCalculatorForm.EndTime)
        SettingsWriter.SaveAttribute("ObjectName", EphemerisCalculatorForm.ObjectName)
        ' Must stay paired with Base.DeserializeListOfEphemerisObjectsFromXMLString on the read
        ' side.
        SettingsWriter.SaveAttribute("UsedObjects", Base.SerializeListOfEphemerisObjectsToXMLString(EphemerisCalculatorForm.UsedObjects))
        SettingsWriter.StopElement()
    End Sub
    Private Sub ReadMemory_ExportForm()
        On Error Resume Next
        SettingsReader.LoadElement("ExportForm")
        ' The export path and separator are stored as text, with no fallback.
        ExportForm.ExportFilePath = SettingsReader.LoadAttribute("ExportFilePath")
        ExportForm.ExportSeparator = SettingsReader.LoadAttribute("ExportSeparator")
    End Sub
    ''' <summary>
    ''' Writes only the two persisted export fields. The skip flag and field indexes do not reach
    ''' the file.
    ''' </summary>
    Private Sub WriteMemory_ExportForm()
        On Error Resume Next
        SettingsWriter.SaveElement("ExportForm")
        SettingsWriter.SaveAttribute("ExportFilePath", ExportForm.ExportFilePath)
        SettingsWriter.SaveAttribute("ExportSeparator", ExportForm.ExportSeparator)
        SettingsWriter.StopElement()
    End Sub
    ''' <summary>
    ''' Fills LPImportForm. The three flags load independently, so nothing here keeps skip,
    ''' overwrite and ask mutually exclusive.
    ''' </summary>
    Private Sub ReadMemory_TorvirenPhotometryImportForm()
        On Error Resume Next
        ' Existing files hold this section under TorvirenPhotometryImportForm; the object it fills is
        ' LPImportForm.
        SettingsReader.LoadElement("TorvirenPhotometryImportForm")
        ' The path is stored as text, with no fallback.
        LPImportForm.LPExportFilePath = SettingsReader.LoadAttribute("LPExportFilePath")
        LPImportForm.LPskipCard = CBool(SettingsReader.LoadAttribute("LPskipCard"))
        LPImportForm.LPoverWriteCard = CBool(SettingsReader.LoadAttribute("LPoverWriteCard"))
        LPImportForm.LPask = CBool(SettingsReader.LoadAttribute("LPask"))
    End Sub
    ''' <summary>
    ''' Uses the same element name as the read, which is not the class name cLPImportForm.
    ''' </summary>
    Private Sub WriteMemory_TorvirenPhotometryImportForm()
        On Error Resume Next
        SettingsWriter.SaveElement("TorvirenPhotometryImportForm")
        SettingsWriter.SaveAttribute("LPExportFilePath", LPImportForm.LPExportFilePath)
        SettingsWriter.SaveAttribute("LPskipCard", LPImportForm.LPskipCard)
        SettingsWriter.SaveAttribute("LPoverWriteCard", LPImportForm.LPoverWriteCard)
        SettingsWriter.SaveAttribute("LPask", LPImportForm.LPask)
        SettingsWriter.StopElement()
    End Sub
    ''' <summary>
    ''' The same layout as the LPImportForm section, plus a zip path. The three IDC flags load
    ''' independently.
    ''' </summary>
    Private Sub ReadMemory_IDCardsImportForm()
        On Error Resume Next
        SettingsReader.LoadElement("IDCardsImportForm")
        IDCardsImportForm.IDCardsImportFolder = SettingsReader.LoadAttribute("IDCardsImportFolder")
        IDCardsImportForm.IDCardsZipFilePath = SettingsReader.LoadAttribute("IDCardsZipFilePath")
        IDCardsImportForm.IDCskipCard = CBool(SettingsReader.LoadAttribute("IDCskipCard"))
        IDCardsImportForm.IDCoverWriteCard = CBool(SettingsReader.LoadAttribute("IDCoverWriteCard"))
        IDCardsImportForm.IDCask = CBool(SettingsReader.LoadAttribute("IDCask"))
    End Sub
    Private Sub WriteMemory_IDCardsImportForm()
        On Error Resume Next
        SettingsWriter.SaveElement("IDCardsImportForm")
        SettingsWriter.SaveAttribute("IDCardsImportFolder", IDCardsImportForm.IDCardsImportFolder)
        SettingsWriter.SaveAttribute("IDCardsZipFilePath", IDCardsImportForm.IDCardsZipFilePath)
        SettingsWriter.SaveAttribute("IDCskipCard", IDCardsImportForm.IDCskipCard)
        SettingsWriter.SaveAttribute("IDCoverWriteCard", IDCardsImportForm.IDCoverWriteCard)
        SettingsWriter.SaveAttribute("IDCask", IDCardsImportForm.IDCask)
        SettingsWriter.StopElement()
    End Sub
    ''' <summary>
    ''' The source folder and three destination folders are text. The three method flags load
    ''' independently.
    ''' </summary>
    Private Sub ReadMemory_SplitFitsFilesForm()
        On Error Resume Next
        SettingsReader.LoadElement("SplitFitsFilesForm")
        SplitFitsFilesForm.SplitSourceFolder = SettingsReader.LoadAttribute("SplitSourceFolder")
        ' The read order is TG, TR, TB, while the class declares TR first. Each assignment uses
        ' its own attribute name, so the difference in order changes nothing.
        SplitFitsFilesForm.SplitDestinationFolderTG = SettingsReader.LoadAttribute("SplitDestinationFolderTG")
        SplitFitsFilesForm.SplitDestinationFolderTR = SettingsReader.LoadAttribute("SplitDestinationFolderTR")
        SplitFitsFilesForm.SplitDestinationFolderTB = SettingsReader.LoadAttribute("SplitDestinationFolderTB")
        SplitFitsFilesForm.BayerBinningChecked = CBool(SettingsReader.LoadAttribute("BayerBinningChecked"))
        SplitFitsFilesForm.BayerSpreadingChecked = CBool(SettingsReader.LoadAttribute("BayerSpreadingChecked"))
        SplitFitsFilesForm.BilinearDemosaicingChecked = CBool(SettingsReader.LoadAttribute("BilinearDemosaicingChecked"))
    End Sub
    Private Sub WriteMemory_SplitFitsFilesForm()
        On Error Resume Next
        SettingsWriter.SaveElement("SplitFitsFilesForm")
        SettingsWriter.SaveAttribute("SplitSourceFolder", SplitFitsFilesForm.SplitSourceFolder)
        SettingsWriter.SaveAttribute("SplitDestinationFolderTG", SplitFitsFilesForm.SplitDestinationFolderTG)
        SettingsWriter.SaveAttribute("SplitDestinationFolderTR", SplitFitsFilesForm.SplitDestinationFolderTR)
        SettingsWriter.SaveAttribute("SplitDestinationFolderTB", SplitFitsFilesForm.SplitDestinationFolderTB)
        SettingsWriter.SaveAttribute("BayerBinningChecked", SplitFitsFilesForm.BayerBinningChecked)
        SettingsWriter.SaveAttribute("BayerSpreadingChecked", SplitFitsFilesForm.BayerSpreadingChecked)
        SettingsWriter.SaveAttribute("BilinearDemosaicingChecked", SplitFitsFilesForm.BilinearDemosaicingChecked)
        SettingsWriter.StopElement()
    End Sub
    ''' <summary>
    ''' No defaults are applied. KernelRadius, SpatialOrder and BackgroundOrder stay 0 on a fresh
    ''' instance when absent.
    ''' </summary>
    Private Sub ReadMemory_DetectTransientsForm()
        On Error Resume Next
        SettingsReader.LoadElement("DetectTransientsForm")
        ' Stored as DetectTransientsActiveTabName, not ActiveTabName.
        DetectTransientsForm.ActiveTabName = SettingsReader.LoadAttribute("DetectTransientsActiveTabName")
        ' Paths and folders are stored as text, with no fallback.
        DetectTransientsForm.ReferenceFitsPath = SettingsReader.LoadAttribute("ReferenceFitsPath")
        DetectTransientsForm.ScienceFitsPath = SettingsReader.LoadAttribute("ScienceFitsPath")
        DetectTransientsForm.ReferenceFitsFolder = SettingsReader.LoadAttribute("ReferenceFitsFolder")
        DetectTransientsForm.ScienceFitsFolder = SettingsReader.LoadAttribute("ScienceFitsFolder")
        DetectTransientsForm.ProcessedFitsFolder = SettingsReader.LoadAttribute("ProcessedFitsFolder")
        ' The four Open flags load independently of each other.
        DetectTransientsForm.OpenReferenceImage = CBool(SettingsReader.LoadAttribute("OpenReferenceImage"))
        DetectTransientsForm.OpenScienceImage = CBool(SettingsReader.LoadAttribute("OpenScienceImage"))
        DetectTransientsForm.OpenWarpedImage = CBool(SettingsReader.LoadAttribute("OpenWarpedImage"))
        DetectTransientsForm.OpenSubtractedImage = CBool(SettingsReader.LoadAttribute("OpenSubtractedImage"))
        ' These Integers are read with CInt and no range check, so a negative stored value loads
        ' as it is.
        DetectTransientsForm.KernelRadius = CInt(SettingsReader.LoadAttribute("KernelRadius"))
        DetectTransientsForm.SpatialOrder = CInt(SettingsReader.LoadAttribute("SpatialOrder"))
        DetectTransientsForm.BackgroundOrder = CInt(SettingsReader.LoadAttribute("BackgroundOrder"))
    End Sub
    ''' <summary>
    ''' The active tab is written under DetectTransientsActiveTabName, the name the read expects.
    ''' </summary>
    Private Sub WriteMemory_DetectTransientsForm()
        On Error Resume Next
        SettingsWriter.SaveElement("DetectTransientsForm")
        SettingsWriter.SaveAttribute("DetectTransientsActiveTabName", DetectTransientsForm.ActiveTabName)
        SettingsWriter.SaveAttribute("ReferenceFitsPath", DetectTransientsForm.ReferenceFitsPath)
        SettingsWriter.SaveAttribute("ScienceFitsPath", DetectTransientsForm.ScienceFitsPath)
        SettingsWriter.SaveAttribute("ReferenceFitsFolder", DetectTransientsForm.ReferenceFitsFolder)
        SettingsWriter.SaveAttribute("ScienceFitsFolder", DetectTransientsForm.ScienceFitsFolder)
        SettingsWriter.SaveAttribute("ProcessedFitsFolder", DetectTransientsForm.ProcessedFitsFolder)
        SettingsWriter.SaveAttribute("OpenReferenceImage", DetectTransientsForm.OpenReferenceImage)
        SettingsWriter.SaveAttribute("OpenScienceImage", DetectTransientsForm.OpenScienceImage)
        SettingsWriter.SaveAttribute("OpenWarpedImage", DetectTransientsForm.OpenWarpedImage)
        SettingsWriter.SaveAttribute("OpenSubtractedImage", DetectTransientsForm.OpenSubtractedImage)
        SettingsWriter.SaveAttribute("KernelRadius", DetectTransientsForm.KernelRadius)
        SettingsWriter.SaveAttribute("SpatialOrder", DetectTransientsForm.SpatialOrder)
        SettingsWriter.SaveAttribute("BackgroundOrder", DetectTransientsForm.BackgroundOrder)
        SettingsWriter.StopElement()
    End Sub
    ''' <summary>
    ''' No defaults are applied. A missing BlinkInterval or BlinkContrast stays 0 on a fresh
    ''' instance.
    ''' </summary>
    Private Sub ReadMemory_FitsBlinkerForm()
        On Error Resume Next
        SettingsReader.LoadElement("FitsBlinkerForm")
        ' The two image paths are text. Nothing here checks that they differ.
        FitsBlinkerForm.Fits1Path = SettingsReader.LoadAttribute("Fits1Path")
        FitsBlinkerForm.Fits2Path = SettingsReader.LoadAttribute("Fits2Path")
        ' CInt rounds fractional text half to even, so a stored 250.5 loads as 250.
        FitsBlinkerForm.BlinkInterval = CInt(SettingsReader.LoadAttribute("BlinkInterval"))
        FitsBlinkerForm.BlinkContrast = CInt(SettingsReader.LoadAttribute("BlinkContrast"))
        ' The negative, alignment and hot-pixel flags load independently.
        FitsBlinkerForm.BlinkNegative = CBool(SettingsReader.LoadAttribute("BlinkNegative"))
        FitsBlinkerForm.ImagesPreAligned = CBool(SettingsReader.LoadAttribute("ImagesPreAligned"))
        FitsBlinkerForm.SaveAligned = CBool(SettingsReader.LoadAttribute("SaveAligned"))
        FitsBlinkerForm.FineAlignment = CBool(SettingsReader.LoadAttribute("FineAlignment"))
        FitsBlinkerForm.RemoveHotpixels = CBool(SettingsReader.LoadAttribute("RemoveHotpixels"))
    End Sub
    ''' <summary>
    ''' Writes the FitsBlinkerForm element, the last section written before SaveDisconnect.
    ''' </summary>
    Private Sub WriteMemory_FitsBlinkerForm()
        On Error Resume Next
        SettingsWriter.SaveElement("FitsBlinkerForm")
        SettingsWriter.SaveAttribute("Fits1Path", FitsBlinkerForm.Fits1Path)
        SettingsWriter.SaveAttribute("Fits2Path", FitsBlinkerForm.Fits2Path)
        SettingsWriter.SaveAttribute("BlinkInterval", FitsBlinkerForm.BlinkInterval)
        SettingsWriter.SaveAttribute("BlinkContrast", FitsBlinkerForm.BlinkContrast)
        SettingsWriter.SaveAttribute("BlinkNegative", FitsBlinkerForm.BlinkNegative)
        SettingsWriter.SaveAttribute("ImagesPreAligned", FitsBlinkerForm.ImagesPreAligned)
        SettingsWriter.SaveAttribute("SaveAligned", FitsBlinkerForm.SaveAligned)
        SettingsWriter.SaveAttribute("FineAlignment", FitsBlinkerForm.FineAlignment)
        SettingsWriter.SaveAttribute("RemoveHotpixels", FitsBlinkerForm.RemoveHotpixels)
        SettingsWriter.StopElement()
    End Sub
    ''' <summary>
    ''' Main-window and global options. Only the fields handled in ReadMemory_MainLevel and
    ''' WriteMemory_MainLevel reach the file. TimeSignificantDigits, BrightnessSignificantDigits,
    ''' ObsInfoCallOutTimeFormatIsDecimals, ColorDialogCustomColors, BrightnessBlackBorder,
    ''' UseDotSize, DotSize, LastUsedFWHMbasediApertureValue, PP32bitSolver, RunsOnMac and
    ''' WcslibSupported start from their initialisers each session.
    ''' </summary>
    Public Class cMainLevel
        ''' <summary>
        ''' Holds the full Julian Date in memory. Only the file stores it reduced by 2450000.
        ''' </summary>
        Public LastClockTimeJD As Double
        ''' <summary>
        ''' Stored in the file as SolveSearchRadius.
        ''' </summary>
        Public SearchRadius As Double
        Public SNRforStarDetection As Double
        ''' <summary>
        ''' Falls back to 1.5 on load when 0.
        ''' </summary>
        Public ArcSecPerPixel As Double
        Public CatalogMaxMag As Double
        Public Blind_ASTAP_ApproxRADegrees As Double
        Public Blind_ASTAP_ApproxDecDegrees As Double
        Public Blind_ASTAP_ImageHeightArcMin As Double
        ''' <summary>
        ''' An Integer, unlike the three Double blind-solve values above it. Fractional text is
        ''' rounded by CInt on load.
        ''' </summary>
        Public Blind_ASTAP_MaxSearchRadiusDegrees As Integer
        ''' <summary>
        ''' TimePrecision and MagPrecision fall back to 5 and 3 on load when 0.
        ''' </summary>
        Public TimePrecision As Integer
        Public MagPrecision As Integer
        Public MouseCursorSize As Integer
        ''' <summary>
        ''' Falls back to 100 on load only while OptimizeFWHM is True.
        ''' </summary>
        Public OptimizeFWHMmaxStars As Integer
        Public ObserverName As String
        Public AAVSOObsCode As String
        Public ZALVONORHeader As String
        Public Notes As String
        Public ObserverLongitude As Double
        Public ObserverLatitude As Double
        Public ObserverElevation As Double
        ''' <summary>
        ''' Stored and loaded as its own flag. Nothing in this file applies it to ObserverLongitude.
        ''' </summary>
        Public FlipLongitudeSign As Boolean
        Public HideScreenResolutionWarning As Boolean
        Public HideExcelWarning As Boolean
        Public SyncFolderOption As Boolean
        Public PreserveFitsFileSize As Boolean
        Public OptimizeFWHM As Boolean
        Public ShortFileNames As Boolean
        Public LatestOpenFile As String
        Public LatestOpenFileCalibrateFiles As String
        Public LatestOpenPath As String
        Public LatestOpenPathCalibrateFiles As String
        Public ASTAPinstallPath As String
        Public PlateSolve3installPath As String
        Public ATLASReferencePath As String
        Public LatestVariableStarsDatabase As String
        Public UCAC4ReferencePath As String
        ''' <summary>Where the AAVSO VSX and VSP web services are reached (scheme and host, no trailing "/").</summary>
        Public AAVSOvsxServer As String = "https://vsx.aavso.org"
        ''' <summary>
        ''' The initialisers on these server fields equal the fallbacks ReadMemory_MainLevel applies
        ''' to empty text. A fresh instance and a blank stored entry therefore end up with the same
        ''' value.
        ''' </summary>
        Public AAVSOvspServer As String = "https://app.aavso.org"
        ''' <summary>The update service's feed, read by the update check at startup.</summary>
        Public AutoUpdateXML As String = Phoranso_AutoUpdateXML
        ''' <summary>Where the UCAC4 catalogue and the tutorials are downloaded from: the FTP server, the Google Drive
        ''' site, and the program's website (user guide, registration).</summary>
        Public DownloadFTPServer As String = "ftp://ftp.catalog-mirror.example"
        Public GoogleDriveServer As String = "https://drive.google.com"
        ''' <summary>The Gaia DR3 TAP service (its root) that the Gaia check and WCSAutoSolver's catalogue query reach.</summary>
        Public GaiaDR3Server As String = Base.GaiaDR3germanMirrorURL
        ''' <summary>The SkyView image service (scheme and host) that DSS images are downloaded from.</summary>
        Public SkyViewServer As String = "https://skyview.gsfc.nasa.gov"
        ''' <summary>
        ''' Initialised from the same constant that serves as its load fallback.
        ''' </summary>
        Public PhoransoWebsite As String = Phoranso_Base_URL
        Public SyncFolderPath As String
        Public NameFilter As String
        ''' <summary>
        ''' Falls back to 17 on load when 0.
        ''' </summary>
        Public VSXMaxMag As Double
        ''' <summary>
        ''' Stored under BestCompStarsLimMag and falls back to 16 when 0. The lower limit below has
        ''' no fallback.
        ''' </summary>
        Public BestCompStarsUpperMagLimit As Double
        Public BestCompStarsLowerMagLimit As Double
        Public CloneAmplitude As Double
        Public SelectedSolverIndex As Integer
        Public SelectedPhotometricCatalogIndex As Integer
        ''' <summary>
        ''' Stored as SelectedSolverCatalog. An empty attribute is mapped to 0 before conversion.
        ''' </summary>
        Public SelectedSolverCatalogIndex As Integer
        Public Pedestal As Integer
        Public SelectedCallOutType As Integer
        ''' <summary>
        ''' Falls back to 1 when 0, so the field is non-zero right after any load.
        ''' </summary>
        Public SelectedMagTrans As Integer
        Public TimeSignificantDigits As Short = 6
        Public BrightnessSignificantDigits As Short = 3
        ''' <summary>
        ''' The DSS index and sizes pass through Base.SetDefaultValueInt on load, with the fallbacks
        ''' 3, 15 and 2000.
        ''' </summary>
        Public DSScatalogIndex As Integer
        Public DSSsizeArcmin As Integer
        Public DSSsizePixels As Integer
        ''' <summary>
        ''' Both fall back to 60 together when the width is 0, whatever the stored height.
        ''' </summary>
        Public ImageWidthArcMin As Double
        Public ImageHeightArcMin As Double
        ''' <summary>
        ''' Stored as SolveMaxSolveTime and SolveMaxNbrStars, with no fallback.
        ''' </summary>
        Public MaxSolveTime As Integer
        Public MaxNbrStars As Integer
        Public AddSolverResults As Boolean
        ''' <summary>
        ''' Stored as SolvePhotoRTdecides.
        ''' </summary>
        Public PhotoRTdecides As Boolean
        Public PedestalChecked As Boolean
        Public EnableBlindSolving As Boolean
        Public SkipSolving As Boolean
        Public UseAPASSDR10 As Boolean
        Public VarStarsLimitingMag As Boolean
        Public ObsInfoCallOutTimeFormatIsDecimals As Boolean
        Public StarAperturePix_RBChecked As Boolean
        Public StarApertureFWHM_RBChecked As Boolean
        Public EnsembleMasterRBChecked As Boolean
        Public EnsembleMeanRBChecked As Boolean
        Public EnsembleWMeanRBChecked As Boolean
        Public AllowFainterThan As Boolean
        Public PositionApertureOnCoordinates As Boolean
        ''' <summary>
        ''' Stored as HighProperMotion.
        ''' </summary>
        Public HighProperMotionTargetStar As Boolean
        Public StarApertureFWHMfactor As Double
        Public BScale As Double
        Public BZero As Double
        Public Egain As Double
        Public MultipleRingsetsEnabled As Boolean
        Public MultipleRingsetsReportsOptimalRadiusOnly As Boolean
        Public MultipleRingsetsFromPixels As Double
        Public MultipleRingsetsToPixels As Double
        ''' <summary>
        ''' Falls back to 1 when 0. A negative step is kept as it is.
        ''' </summary>
        Public MultipleRingsetsStepSize As Double
        ''' <summary>
        ''' The fallbacks 4, 5 and 7 apply to each ring size separately.
        ''' </summary>
        Public ApertureRings_Aperture As Double
        Public ApertureRings_Gap As Double
        Public ApertureRings_Annulus As Double
        Public LastSelectedTabPage As String
        Public SelectedSolverVersionNbr As String
        Public Filter As String
        Public BayerPat As String
        Public WaitDuration As Integer
        ''' <summary>
        ''' DateTime.MinValue on a fresh instance, and it stays so when the stored text fails CDate.
        ''' </summary>
        Public LiveModeStopDateTime As DateTime
        Public LiveModeStopTimeChecked As Boolean
        Public LiveModeDurationChecked As Boolean
        Public ApplyExtinctionCorrection As Boolean
        Public ApplyTransformationCorrection As Boolean
        Public AAVSOReport As Boolean
        Public ZALVONORReport As Boolean
        Public ExcelReport As Boolean
        Public CSVReport As Boolean
        Public AAVSOReportsMerge As Boolean
        Public SortPerFilter As Boolean
        Public RejectFlatness As Boolean
        Public RejectADU As Boolean
        Public RejectSNR As Boolean
        Public RejectFlatnessValue As Double
        Public RejectADUValue As Double
        Public RejectSNRValue As Double
        Public AAVSOComment As String
        Public ExportObsFilePath As String
        Public SkyBGMedianChecked As Boolean
        Public SkyBGMeanChecked As Boolean
        Public HighestAccuracyPhotometry As Boolean
        Public RunPlateSolve3Visible As Boolean
        ''' <summary>
        ''' Sixteen entries. Not saved by this class, so changes last only for the session.
        ''' </summary>
        Public ColorDialogCustomColors() As Integer = {16777215, 16777215, 16777215, 16777215, 16777215, 16777215, 16777215, 16777215, 16777215, 16777215, 16777215, 16777215, 16777215, 16777215, 16777215, 16777215}
        Public BrightnessBlackBorder As Boolean
        Public UseDotSize As Boolean
        Public TimeJD As Boolean
        Public TimeHJD As Boolean
        Public TimeBJD As Boolean
        ''' <summary>
        ''' An Integer with no fallback on load.
        ''' </summary>
        Public LeapSecs As Integer
        Public DotSize As Integer
        ''' <summary>
        ''' Starts at -1 and is not persisted here.
        ''' </summary>
        Public LastUsedFWHMbasediApertureValue As Double = -1
        Public PP32bitSolver As PinPoint32bitSolver
        Public RunsOnMac As Boolean
        Public WcslibSupported As Boolean
    End Class
    ''' <summary>
    ''' Extinction (EC_) and transformation (T) coefficients, all 0 until loaded, stored in two XML
    ''' elements rather than one.
    ''' </summary>
    Public Class cCorrectionCoef
        ''' <summary>
        ''' The T fields are declared first and the EC fields last, while the file holds the EC
        ''' element before the T element. Declaration order has no bearing on either.
        ''' </summary>
        Public Tub As Double
        Public Tuv As Double
        Public Tur As Double
        Public Tui As Double
        Public Tbv As Double
        Public Tbr As Double
        Public Tbi As Double
        Public Tvr As Double
        Public Tri As Double
        Public Tvi As Double
        Public Tu_ub As Double
        Public Tu_uv As Double
        Public Tu_ur As Double
        Public Tu_ui As Double
        Public Tb_ub As Double
        Public Tb_bv As Double
        Public Tb_br As Double
        Public Tb_bi As Double
        Public Tv_bv As Double
        Public Tv_vr As Double
        Public Tr_vr As Double
        Public Tr_ri As Double
        Public Ti_ri As Double
        Public Tv_vi As Double
        Public Ti_vi As Double
        Public Tr_vi As Double
        Public EC_FO_U As Double
        Public EC_FO_B As Double
        Public EC_FO_V As Double
        Public EC_FO_R As Double
        Public EC_FO_I As Double
        Public EC_SO_U As Double
        Public EC_SO_B As Double
        Public EC_SO_V As Double
        Public EC_SO_R As Double
        Public EC_SO_I As Double
    End Class
    ''' <summary>
    ''' Window bounds are held as Short, so each value is limited to -32768..32767. Values outside
    ''' that range fail CShort on load and are dropped.
    ''' </summary>
    Public Class cGeometry
        ''' <summary>
        ''' These are auto-properties rather than fields, read and written through the one Geometry
        ''' instance.
        ''' </summary>
        Public Property Top As Short
        Public Property Left As Short
        Public Property Width As Short
        Public Property Height As Short
        Public Property WindowState As FormWindowState
    End Class
    Public Class cIDCard
        Public IntelliFilter As Boolean
        Public HideErrorValues As Boolean
        Public ShowVarStars As Boolean
        Public ShowBestCompStars As Boolean
        Public ShowAAVSOCompStars As Boolean
        Public ExcludeStars As Boolean
        Public NegativeImage As Boolean
        Public ZoomFactor As Double
        Public ContrastFactor As Double
        Public RotationAngle As Double
        Public AAVSOChartFOV As Double
        Public LPdbFile As String
        Public StarName As String
        Public RaDePosition_StarName As String
        Public RaDePosition_FOVwidth As Double
        Public RaDePosition_FOVheight As Double
        Public RaDePosition_FOVroll As Double
        Public OptimalRadiusFinder_MaxRadius As Double
        Public OptimalRadiusFinder_ScaleFactor As Double
    End Class

    Public Class cCalibration
        Public ActiveCalibrationGroup As String
        Public ScienceImagesFolder As String
        Public CalibratedImagesSubfolder As String
        Public MasterFilesSubfolder As String
        Public AdvancedFolderSource As String
        Public AdvancedFolderDestination As String
        Public AdvancedFolderCombinedFileName As String
        Public SolveDuringCalibration As Boolean
        Public LogErrorsOnly As Boolean
        Public BinningPixelCombinationSum As Boolean
        Public AdvancedRemoveHotPixels As Boolean
        Public AdvancedFolderRemoveHotPixels As Boolean
        Public AdvancedNormalize As Boolean
        Public AdvancedStack As Boolean
        Public AdvancedDerotate As Boolean
        Public AdvancedFolderNormalize As Boolean
        Public AdvancedFolderStack As Boolean
        Public AdvancedFolderDerotate As Boolean
        Public MasterBiasForFlatCB As Boolean
        Public MasterDarkForFlatCB As Boolean
        Public LastOpenTabIndex As Integer
        Public ImageMathLastOpenTabIndex As Integer
        Public StandardMathOperator As Integer
        Public BinningOperator As Integer
        Public AdvancedMathOperator As Integer
        Public AdvancedScalarOperator As Integer
        Public AdvancedFolderMathOperator As Integer
        Public AdvancedFolderGrouping As Integer
        Public ImageScalar As Double
        Public AdvancedSigmaValue As Double
        Public AdvancedFolderSigmaValue As Double
        Public TemperatureDifference As Double
        Public ExposureDifference As Double
        Public CalibrationMethod As eCalibrationMethod
        Public CustomCalibrationMethod As eCustomCalibrationMethod
    End Class
    ''' <summary>
    ''' Only the twelve FilterMapping_ strings get load fallbacks. All the other fields keep a
    ''' missing value's earlier state.
    ''' </summary>
    Public Class cPhotometryForm
        Public LiveMode As Boolean
        Public LogErrorsOnly As Boolean
        Public CleanMemory As Boolean
        Public CalibrateImages As Boolean
        Public ShowFitsImage As Boolean
        Public PerfectlyAlignedImages As Boolean
        ''' <summary>
        ''' Stored under PFScienceImagesFolder, separate from cCalibration.ScienceImagesFolder.
        ''' </summary>
        Public ScienceImagesFolder As String
        Public SubFoldersName As String
        Public ReportsSubfolder As String
        Public FilterMapping_Clear As String
        Public FilterMapping_Clear_CB As String
        Public FilterMapping_U As String
        Public FilterMapping_B As String
        Public FilterMapping_V As String
        Public FilterMapping_R As String
        Public FilterMapping_I As String
        Public FilterMapping_SU As String
        Public FilterMapping_SG As String
        Public FilterMapping_SR As String
        Public FilterMapping_SI As String
        Public FilterMapping_SZ As String
    End Class
    ''' <summary>
    ''' Thirty fields in all, six per slot. The numeric suffix is the slot number used in the
    ''' attribute names.
    ''' </summary>
    Public Class cHeaderEditor
        Public Keyword1 As String
        Public Keyword2 As String
        Public Keyword3 As String
        Public Keyword4 As String
        Public Keyword5 As String
        Public KeywordValue1 As String
        Public KeywordValue2 As String
        Public KeywordValue3 As String
        Public KeywordValue4 As String
        Public KeywordValue5 As String
        Public KeywordComment1 As String
        Public KeywordComment2 As String
        Public KeywordComment3 As String
        Public KeywordComment4 As String
        Public KeywordComment5 As String
        Public Update1 As Boolean
        Public Update2 As Boolean
        Public Update3 As Boolean
        Public Update4 As Boolean
        Public Update5 As Boolean
        Public Delete1 As Boolean
        Public Delete2 As Boolean
        Public Delete3 As Boolean
        Public Delete4 As Boolean
        Public Delete5 As Boolean
        Public KeywordIsText1 As Boolean
        Public KeywordIsText2 As Boolean
        Public KeywordIsText3 As Boolean
        Public KeywordIsText4 As Boolean
        Public KeywordIsText5 As Boolean
    End Class
    Public Class cEphemerisCalculatorForm
        ''' <summary>
        ''' StartDate through EndTime are plain strings, never parsed on load or save.
        ''' </summary>
        Public StartDate As String
        Public StartTime As String
        Public EndDate As String
        Public EndTime As String
        Public ObjectName As String
        ''' <summary>
        ''' Replaced, not appended to, when settings are loaded.
        ''' </summary>
        Public UsedObjects As New List(Of EphemObject)
    End Class
    ''' <summary>
    ''' This is a Structure, so an item taken out of UsedObjects is a copy, and changing it does not
    ''' change the list entry.
    ''' </summary>
    Public Structure EphemObject
        Public Name As String
        Public Epoch As Double
        Public E As Double
        Public E2 As Double
    End Structure
    ''' <summary>
    ''' Only ExportFilePath and ExportSeparator are persisted. The skip flag and the six field
    ''' indexes keep their defaults each session.
    ''' </summary>
    Public Class cExportForm
        ''' <summary>
        ''' The two persisted export fields, written under the same attribute names as the field
        ''' names.
        ''' </summary>
        Public ExportFilePath As String
        Public ExportSeparator As String
        Public ExportSkipFainterThan As Boolean
        Public ExportField1Index As Short
        Public ExportField2Index As Short
        Public ExportField3Index As Short
        Public ExportField4Index As Short
        Public ExportField5Index As Short
        Public ExportField6Index As Short
    End Class
    Public Class cLPImportForm
        Public LPExportFilePath As String
        Public LPskipCard As Boolean
        Public LPoverWriteCard As Boolean
        Public LPask As Boolean
    End Class
    ''' <summary>
    ''' The import folder, zip path and three flags are all persisted in the IDCardsImportForm
    ''' element.
    ''' </summary>
    Public Class cIDCardsImportForm
        Public IDCardsImportFolder As String
        Public IDCardsZipFilePath As String
        Public IDCskipCard As Boolean
        Public IDCoverWriteCard As Boolean
        Public IDCask As Boolean
    End Class
    ''' <summary>
    ''' All seven fields are persisted. Each destination folder is matched by its TR, TG or TB
    ''' suffix in the attribute name.
    ''' </summary>
    Public Class cSplitFitsFilesForm
        Public SplitSourceFolder As String
        Public SplitDestinationFolderTR As String
        Public SplitDestinationFolderTG As String
        Public SplitDestinationFolderTB As String
        Public BayerBinningChecked As Boolean
        Public BayerSpreadingChecked As Boolean
        Public BilinearDemosaicingChecked As Boolean
    End Class
    ''' <summary>
    ''' All thirteen fields are persisted. ActiveTabName is stored under a prefixed attribute name.
    ''' </summary>
    Public Class cDetectTransientsForm
        Public ActiveTabName As String
        Public ReferenceFitsPath As String
        Public ScienceFitsPath As String
        Public ReferenceFitsFolder As String
        Public ScienceFitsFolder As String
        Public ProcessedFitsFolder As String
        Public OpenReferenceImage As Boolean
        Public OpenScienceImage As Boolean
        Public OpenWarpedImage As Boolean
        Public OpenSubtractedImage As Boolean
        Public KernelRadius As Integer
        Public SpatialOrder As Integer
        Public BackgroundOrder As Integer
    End Class
    ''' <summary>
    ''' All nine fields are persisted, with attribute names equal to the field names.
    ''' </summary>
    Public Class cFitsBlinkerForm
        Public Fits1Path As String
        Public Fits2Path As String
        Public BlinkInterval As Integer
        Public BlinkContrast As Integer
        Public BlinkNegative As Boolean
        Public ImagesPreAligned As Boolean
        Public SaveAligned As Boolean
        Public FineAlignment As Boolean
        Public RemoveHotpixels As Boolean
    End Class
    ''' <summary>
    ''' Numbering starts at 1, so the 0 a fresh cCalibration holds is not a member.
    ''' </summary>
    Public Enum eCalibrationMethod
        ''' <summary>
        ''' Stored as the number 1, 2 or 3 and cast back from CInt on load.
        ''' </summary>
        cStandard = 1
        cAdvanced = 2
        cCustom = 3
    End Enum
    ''' <summary>
    ''' 0 and 1, the indexes of the custom calibration combo box.
    ''' </summary>
    Public Enum eCustomCalibrationMethod
        ''' <summary>
        ''' Starts at 0, so a fresh cCalibration holds cFlatCorrectionOnly. This differs from
        ''' eCalibrationMethod, where 0 is not a member.
        ''' </summary>
        cFlatCorrectionOnly = 0
        cDarkAndFlatCorrectionOnly = 1
    End Enum
End Class
