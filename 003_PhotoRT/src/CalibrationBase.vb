' Finds raw FITS frames in a folder tree, picks matching master bias, dark and flat files for each
' frame, and writes a calibrated copy with the calibration recorded in its header. The usual path
' is GetFitsFilesInRootFolder to list the frames, FillScienceImageItemFields to read a frame's
' header values, SelectMasterImages to pick masters from those values, and CalibrateOneImage to
' apply them and save the result. CalibratedFileExists lets a resumed run skip frames whose output
' already exists. Option Compare Text makes every = and <> string comparison here
' case-insensitive, but String.Contains stays case-sensitive.
Option Compare Text

Imports MyFITS

Module CalibrationBase

    ''' <summary>
    ''' Walks the folders from GetLightFolders in list order and keeps the files with a FITS
    ''' extension. A file is skipped only when CheckCalibratedOnes and ResumeCalibration are both
    ''' True and CalibratedFileExists confirms its output. In any other case, already calibrated
    ''' frames are listed again and will be recalibrated.
    ''' </summary>
    Public Function GetFitsFilesInRootFolder(RootFolder As String, CalibratedFilesFolderName As String, MasterFilesFolderName As String, ResumeCalibration As Boolean, SolveDuringCalibration As Boolean, Optional CheckCalibratedOnes As Boolean = True) As Generic.List(Of String)

        Dim flist As List(Of String) = GetLightFolders(RootFolder, CalibratedFilesFolderName, MasterFilesFolderName)
        Dim mFitsFilesList As New Generic.List(Of String)

        For Each folder As String In flist
            For Each fn As String In IO.Directory.GetFiles(folder)
                Dim ext As String = IO.Path.GetExtension(fn)
                ' Files with no extension give "" and are skipped. "IMG.FTS" is kept, because both
                ' the lowercasing and Option Compare Text ignore case.
                If ext.ToLower = ".fit" OrElse ext.ToLower = ".fits" OrElse ext.ToLower = ".fts" Then
                    'check if calibrated file (in subfolder) already exists, skip it if it does
                    If CheckCalibratedOnes Then
                        If ResumeCalibration = True Then
                            If CalibratedFileExists(fn, CalibratedFilesFolderName, SolveDuringCalibration) = True Then
                                Continue For
                            End If
                        End If
                    End If

                    mFitsFilesList.Add(fn)
                End If
            Next
        Next

        GetFitsFilesInRootFolder = mFitsFilesList
    End Function

    ''' <summary>
    ''' Looks only at the top level of RootFolder. Unlike GetFitsFilesInRootFolder, it has no
    ''' recursion and no folder exclusion or resume check.
    ''' </summary>
    Public Function GetFitsFilesInFolder(RootFolder As String) As Generic.List(Of String)

        Dim mFitsFilesList As New Generic.List(Of String)

        For Each fn As String In IO.Directory.GetFiles(RootFolder)
            Dim ext As String = IO.Path.GetExtension(fn)
            If ext.ToLower = ".fit" OrElse ext.ToLower = ".fits" OrElse ext.ToLower = ".fts" Then
                mFitsFilesList.Add(fn)
            End If
        Next

        GetFitsFilesInFolder = mFitsFilesList
    End Function

    ''' <summary>
    ''' Returns RootFolder first, followed by all of its descendant folders, filtered by which of
    ''' the two exclusion names are set. When only ExclFolder2 is set, no branch adds anything, so
    ''' the list stays empty and no files are found.
    ''' </summary>
    Private Function GetLightFolders(RootFolder As String, ExclFolder1 As String, ExclFolder2 As String) As Generic.List(Of String)
        Dim mSubFolderList As New Generic.List(Of String)

        If ExclFolder1 = "" AndAlso ExclFolder2 = "" Then
            mSubFolderList.Add(RootFolder)

            For Each folder As String In IO.Directory.GetDirectories(RootFolder, "*", IO.SearchOption.AllDirectories)
                ' This is a plain substring test, so any path containing "\Memory" is dropped,
                ' including its subfolders and names like "\MemoryOld". A lowercase "\memory" is
                ' kept, because Contains is case-sensitive. Only this branch also requires a
                ' folder to hold FITS files.
                If Not folder.Contains("\Memory") Then
                    If Base.ContainsFitsFiles(folder) Then
                        mSubFolderList.Add(folder)
                    End If
                End If
            Next

        ElseIf ExclFolder1 <> "" AndAlso ExclFolder2 = "" Then  '-----------------------------------------------
            ' If the root already lies inside the excluded folder, an empty list is returned and
            ' the whole run finds nothing.
            If RootFolder.Contains("\" & ExclFolder1) Then
                Return mSubFolderList
            End If

            mSubFolderList.Add(RootFolder)

            For Each folder As String In IO.Directory.GetDirectories(RootFolder, "*", IO.SearchOption.AllDirectories)
                ' Substring match again: with ExclFolder1 "Cal", a folder "\Calibration" is
                ' excluded too.
                If Not folder.Contains("\" & ExclFolder1) Then
                    If Not folder.Contains("\Memory") Then
                        mSubFolderList.Add(folder)
                    End If
                End If
            Next

        ElseIf ExclFolder1 = "" AndAlso ExclFolder2 <> "" Then  '-----------------------------------------------
            '     nothing has to be done in this Case

        Else    '-----------------------------------------------
            ' A root inside either excluded folder yields an empty list, unless the root's own
            ' last segment equals ExclFolder1 (compared case-insensitively). For example, root
            ' "D:\Obs\Calibrated" with ExclFolder1 "Calibrated" continues.
            If Base.DoesFolderNameAppearInPath(RootFolder, ExclFolder1) OrElse Base.DoesFolderNameAppearInPath(RootFolder, ExclFolder2) Then
                If Not IO.Path.GetFileName(RootFolder) = ExclFolder1 Then
                    Return mSubFolderList
                End If
            End If

            ' In this branch and the single-name branch, the root and its subfolders are added
            ' whether or not they hold FITS files.
            mSubFolderList.Add(RootFolder)

            For Each folder As String In IO.Directory.GetDirectories(RootFolder, "*", IO.SearchOption.AllDirectories)
                If Not Base.DoesFolderNameAppearInPath(folder, ExclFolder1) AndAlso Not Base.DoesFolderNameAppearInPath(folder, ExclFolder2) Then
                    If Not folder.Contains("\Memory") Then
                        mSubFolderList.Add(folder)
                    End If
                End If
            Next
        End If

        GetLightFolders = mSubFolderList
    End Function

    ''' <summary>
    ''' Builds "&lt;raw folder&gt;\&lt;CalibratedFilesFolderName&gt;\&lt;same file name&gt;". For
    ''' example, "D:\n1\img01.fit" with "Calibrated" gives "D:\n1\Calibrated\img01.fit". When
    ''' solving is on, "D:\n1\Memory\img01.wcs" must exist as well. Any exception counts as not
    ''' existing, so the frame is calibrated again rather than skipped.
    ''' </summary>
    Public Function CalibratedFileExists(RawFileName As String, CalibratedFilesFolderName As String, SolveDuringCalibration As Boolean) As Boolean
        Try
            Dim CalibratedFileName As String = Base.ExtractFileNameFromPath(RawFileName)
            Dim mPath As String = Base.ExtractPathFromFileName(RawFileName)

            Dim FileExists As Boolean = My.Computer.FileSystem.FileExists(mPath & "\" & CalibratedFilesFolderName & "\" & CalibratedFileName)

            If Not FileExists Then
                Return False
            End If

            ' The .wcs file is looked for in the raw file's own Memory folder, not inside the
            ' calibrated folder.
            If SolveDuringCalibration Then
                CalibratedFileName = Base.RemoveFileExtension(CalibratedFileName) & ".wcs"
                Return My.Computer.FileSystem.FileExists(mPath & "\Memory\" & CalibratedFileName)
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds the same folder\subfolder\name path that CalibrateOneImage writes to when SaveToTemp
    ''' is False.
    ''' </summary>
    Public Function ScienceImageNameToCalibratedImageName(RawFileName As String, CalibratedFilesFolderName As String) As String
        Dim FileName As String = Base.ExtractFileNameFromPath(RawFileName)
        Dim mPath As String = Base.ExtractPathFromFileName(RawFileName)

        ScienceImageNameToCalibratedImageName = mPath & "\" & CalibratedFilesFolderName & "\" & FileName
    End Function

    ''' <summary>
    ''' Returns the chosen masters through the three ByRef names; a name left as "" means nothing
    ''' matched. Bias is chosen only in advanced mode, dark by a rule that depends on the mode, and
    ''' flat in every mode. On an exception, the error is logged and the names set so far are kept.
    ''' </summary>
    Public Sub SelectMasterImages(mRawItemFields As ImageCalibration.MasterImageItem, MaxTempDiff As Double, MaxExpDiff As Double,
                                  MasterImagesList As Generic.List(Of ImageCalibration.MasterImageItem),
                                  ByRef MasterBiasFileName As String, ByRef MasterDarkFileName As String, ByRef MasterFlatFileName As String,
                                  MasterImagesFolder As String, CalibrationMethod As PersistentMemory.eCalibrationMethod, Logger As Logger)

        Dim targetPath As String     'this is the full name, including path
        'NOTE: MasterImagesFolder has "" only when the option "Do not copy the master files is used"

        Try
            ' The names are cleared first so a caller reusing variables from a previous frame
            ' never gets a stale master.
            MasterBiasFileName = "" : MasterDarkFileName = "" : MasterFlatFileName = ""

            '1. Select the Master Bias
            If CalibrationMethod = PersistentMemory.eCalibrationMethod.cAdvanced Then
                ' The first selected bias with the same binning and file size wins, so list order
                ' decides. Exposure and temperature are not checked for bias.
                For Each i As ImageCalibration.MasterImageItem In MasterImagesList
                    If i.Selected = True AndAlso i.FileType.ToUpper.Contains("BIAS") Then
                        If mRawItemFields.Binning = i.Binning AndAlso mRawItemFields.FileSize = i.FileSize Then
                            MasterBiasFileName = i.FileName

                            'copy master image to sub-folder (ignored if this option is set)
                            If MasterImagesFolder <> "" Then
                                System.IO.Directory.CreateDirectory(MasterImagesFolder)

                                targetPath = MasterImagesFolder & "\" & Base.ExtractFileNameFromPath(MasterBiasFileName)
                                If Not My.Computer.FileSystem.FileExists(targetPath) Then
                                    Try
                                        ' A failed copy leaves MasterBiasFileName set, so
                                        ' calibration still reads the master from its original
                                        ' location.
                                        My.Computer.FileSystem.CopyFile(MasterBiasFileName, targetPath, overwrite:=True)
                                    Catch ex As Exception
                                        'it's OK, no problem, the only set-back: the file will not be copied for the second or later files that belong to this Calibration group
                                    End Try
                                End If
                            End If

                            Exit For
                        End If
                    End If
                Next
            End If

            'note: in the new calibration model, bias file is not necessary. If it is not available, dark and flat will not be bias corrected
            '2. Select Master Dark
            If CalibrationMethod = PersistentMemory.eCalibrationMethod.cStandard Then       'we use default method, default method requires matching temp
                ' Standard mode takes the first selected item whose type equals "DARK" exactly and
                ' which matches exposure within MaxExpDiff, binning, size and temperature.
                ' Advanced mode below accepts any type containing "DARK".
                For Each i As ImageCalibration.MasterImageItem In MasterImagesList
                    If i.Selected = True AndAlso i.FileType.ToUpper = "DARK" Then
                        If MatchingExposures(mRawItemFields.Exposure, i.Exposure, MaxExpDiff) Then
                            If mRawItemFields.Binning = i.Binning AndAlso mRawItemFields.FileSize = i.FileSize Then
                                If MatchingTemperatures(mRawItemFields.Temperature, i.Temperature, MaxTempDiff) Then
                                    MasterDarkFileName = i.FileName

                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next

            ElseIf CalibrationMethod = PersistentMemory.eCalibrationMethod.cAdvanced Then      'in advanced method, temperature is not required
                ' Advanced mode keeps the matching dark with the nearest exposure. Because <= is
                ' used, a tie goes to the later item. For example, a 120 s frame with darks of 60
                ' s, 180 s and 300 s has distances 60, 60 and 180, so the 180 s dark is chosen;
                ' CalibrateOneImage later scales it by 120/180.
                Dim ExposureDistance As Double = Double.MaxValue
                Dim TempExposureDistance As Double

                For Each i As ImageCalibration.MasterImageItem In MasterImagesList
                    If i.Selected = True AndAlso i.FileType.ToUpper.Contains("DARK") Then
                        If mRawItemFields.Binning = i.Binning AndAlso mRawItemFields.FileSize = i.FileSize Then
                            If MatchingTemperatures(mRawItemFields.Temperature, i.Temperature, MaxTempDiff) Then
                                TempExposureDistance = Math.Abs(i.Exposure - mRawItemFields.Exposure)

                                If TempExposureDistance <= ExposureDistance Then
                                    ExposureDistance = TempExposureDistance

                                    MasterDarkFileName = i.FileName

                                    ' An exact exposure match cannot be beaten, so the search
                                    ' stops there.
                                    If ExposureDistance = 0 Then Exit For
                                End If
                            End If
                        End If
                    End If
                Next
            End If

            'copy master image to sub-folder (ignored if this option is set)
            If MasterDarkFileName <> "" AndAlso MasterImagesFolder <> "" Then
                ' This copy and the flat copy have no local Try. An exception here jumps to the
                ' outer Catch, so the flat is then never selected and MasterFlatFileName stays "".
                targetPath = MasterImagesFolder & "\" & Base.ExtractFileNameFromPath(MasterDarkFileName)

                If Not My.Computer.FileSystem.FileExists(targetPath) Then
                    My.Computer.FileSystem.CopyFile(MasterDarkFileName, targetPath)
                End If
            End If

            '3. Select Master Flat
            For Each i As ImageCalibration.MasterImageItem In MasterImagesList
                ' The first selected flat matching filter, binning, size and temperature is used;
                ' exposure is not compared for flats.
                If i.Selected = True AndAlso i.FileType.ToUpper.Contains("FLAT") Then
                    If mRawItemFields.Filter = i.Filter Then
                        If mRawItemFields.Binning = i.Binning AndAlso mRawItemFields.FileSize = i.FileSize Then
                            If MatchingTemperatures(mRawItemFields.Temperature, i.Temperature, MaxTempDiff) Then
                                MasterFlatFileName = i.FileName

                                'copy master image to sub-folder (ignored if this option is set)
                                If MasterImagesFolder <> "" Then
                                    targetPath = MasterImagesFolder & "\" & Base.ExtractFileNameFromPath(MasterFlatFileName)

                                    If Not My.Computer.FileSystem.FileExists(targetPath) Then
                                        My.Computer.FileSystem.CopyFile(MasterFlatFileName, targetPath)
                                    End If
                                End If

                                Exit For
                            End If
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "Unexpected error in SelectMasterImages: " & ex.Message, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Each FitsFile call fills one field of ItemFields from the frame's header. With On Error
    ''' Resume Next, a failed read leaves that field at its previous value and the remaining reads
    ''' still run. The resulting fields are what SelectMasterImages compares against the masters.
    ''' </summary>
    Public Sub FillScienceImageItemFields(mRawFitsFile As FitsFile, ByRef ItemFields As ImageCalibration.MasterImageItem)
        On Error Resume Next
        mRawFitsFile.Exposure(ItemFields.Exposure)
        mRawFitsFile.Temperature(ItemFields.Temperature)
        mRawFitsFile.Binning(ItemFields.Binning)
        mRawFitsFile.FileSize(ItemFields.FileSize)
        mRawFitsFile.Filter(ItemFields.Filter)
        mRawFitsFile.ImageType(ItemFields.FileType)

        ItemFields.FileName = mRawFitsFile.FileName
    End Sub

    ''' <summary>
    ''' Returns True only when the calibrated image was written and CalStat is non-empty. Output
    ''' goes to the calibrated subfolder, or to a uniquely named temp file when SaveToTemp is set.
    ''' Between stages, a pending cancellation sets e.Cancel and returns False, so e must be
    ''' supplied whenever mBGW is. The Finally block disposes any FitsFile wrappers still held.
    ''' </summary>
    Public Function CalibrateOneImage(MyFitsRawImage As FITSImage, CalibratedFilesFolderName As String,
                                      mGlobalVars As CalibrateFilesForm.VariablesToBePassedToBGW,
                                      MasterBiasImagePath As String, MasterDarkImagePath As String, MasterFlatImagePath As String,
                                      CalibrationMethod As PersistentMemory.eCalibrationMethod,
                                      CustomCalibrationMethod As PersistentMemory.eCustomCalibrationMethod,
                                      ByRef CalibratedImage As FITSImage, Optional SaveToTemp As Boolean = False, Optional ByRef CalStat As String = "",
                                      Optional mBGW As System.ComponentModel.BackgroundWorker = Nothing, Optional e As System.ComponentModel.DoWorkEventArgs = Nothing) As Boolean
        Dim mRawFitsFile As FitsFile = Nothing
        Dim mBiasCalFitsFile As FitsFile = Nothing
        Dim mDarkCalFitsFile As FitsFile = Nothing
        Dim mFlatCalFitsFile As FitsFile = Nothing
        Try
            ' An empty or Nothing path means that kind of master is not applied.
            Dim HaveBias As Boolean = IsSomething(MasterBiasImagePath) AndAlso MasterBiasImagePath <> ""
            Dim HaveDark As Boolean = IsSomething(MasterDarkImagePath) AndAlso MasterDarkImagePath <> ""
            Dim HaveFlat As Boolean = IsSomething(MasterFlatImagePath) AndAlso MasterFlatImagePath <> ""

            ' Only the interactive temp-save case stops here. In batch or file mode the raw pixels
            ' are still copied and written; CalStat then stays as passed in (empty by default),
            ' which makes the function return False.
            If HaveBias = False AndAlso HaveDark = False AndAlso HaveFlat = False Then
                If SaveToTemp = True AndAlso mGlobalVars.BatchMode = False Then
                    If mGlobalVars.BatchMode = False Then
                        MsgBox("No applicable Calibration group found for this image" & vbCrLf & "Use 'Image calibration -> Calibration group selection' to define a proper Calibration group", MsgBoxStyle.Exclamation, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion)
                    End If
                    Return False
                End If
            End If

            ' This wrapper around the raw frame is used later to read the science exposure for
            ' dark scaling.
            mRawFitsFile = New FitsFile(MyFitsRawImage, mGlobalVars.PM, mGlobalVars.PhotometryMode)

            '-----2. open master files
            If IsSomething(mBGW) AndAlso mBGW.CancellationPending Then
                e.Cancel = True
                Return False
            End If

            Dim mBiasCalFitsImage As FITSImage             ' Nothing
            If HaveBias Then
                mBiasCalFitsImage = New FITSImage(MasterBiasImagePath, Nothing, True, True, False, True)
                mBiasCalFitsFile = New FitsFile(mBiasCalFitsImage, mGlobalVars.PM, mGlobalVars.PhotometryMode)
            End If

            '******open master dark file
            If IsSomething(mBGW) AndAlso mBGW.CancellationPending Then
                e.Cancel = True
                Return False
            End If

            Dim mDarkCalFitsImage As FITSImage             'Nothing
            If HaveDark Then
                mDarkCalFitsImage = New FITSImage(MasterDarkImagePath, Nothing, True, True, False, True)
                mDarkCalFitsFile = New FitsFile(mDarkCalFitsImage, mGlobalVars.PM, mGlobalVars.PhotometryMode)
            End If

            '******open master flat file and prepare it for this photometric session
            If IsSomething(mBGW) AndAlso mBGW.CancellationPending Then
                e.Cancel = True
                Return False
            End If

            Dim mFlatCalFitsImage As FITSImage             'Nothing
            If HaveFlat Then
                mFlatCalFitsImage = New FITSImage(MasterFlatImagePath, Nothing, True, True, True, True)

                ' A zero pixel in the flat would make the later division give Infinity or NaN, so
                ' zeros are replaced before normalising.
                If mFlatCalFitsImage.Min = 0 Then
                    Dim fixedFlat(,) As Double = Base.FixZeroFlatPixels(mFlatCalFitsImage, mFlatCalFitsImage.Mean, 5, 5)
                    mFlatCalFitsImage.SetImage(fixedFlat, True, True)
                End If

                ' The flat is scaled to a mean of 1 so that dividing by it keeps the image's
                ' overall level. For example, a mean of 20000 divides every pixel by 20000, while
                ' a mean of 0.96 rounds to 1.0 and is left unchanged.
                If Math.Round(mFlatCalFitsImage.Mean, 1) <> 1 Then mFlatCalFitsImage.SetImage(mFlatCalFitsImage / mFlatCalFitsImage.Mean, True, True)

                mFlatCalFitsFile = New FitsFile(mFlatCalFitsImage, mGlobalVars.PM, mGlobalVars.PhotometryMode)
            End If

            '3. prepare calibrated file
            If IsSomething(mBGW) AndAlso mBGW.CancellationPending Then
                e.Cancel = True
                Return False
            End If

            ' The masters folder comes from mGlobalVars.MasterFilesFolderName beside the raw file.
            ' This is independent of the MasterImagesFolder used by SelectMasterImages.
            Dim mDirPath As String = Base.ExtractPathFromFileName(MyFitsRawImage.FullFileName) & "\" & CalibratedFilesFolderName
            Dim mDirPathMasters As String = Base.ExtractPathFromFileName(MyFitsRawImage.FullFileName) & "\" & mGlobalVars.MasterFilesFolderName
            Dim mFileName As String = MyFitsRawImage.FileName
            Dim mFullFileName As String = mDirPath & "\" & mFileName
            If SaveToTemp Then
                ' The temp folder string is joined with no separator added, so it has to end with
                ' one.
                mFullFileName = mGlobalVars.TempDocumentsFolder & "Calibrated" & Base.GetUniqueString() & ".fit"
            End If

            CalibratedImage = New FITSImage(mFullFileName, False)
            Dim LongCalibStatus As String

            ' Standard mode subtracts the dark, divides by the flat and then clamps negatives. A
            ' bias passed in this mode is not subtracted, yet it still adds "B" to CalStat and a
            ' HISTORY line below.
            If CalibrationMethod = PersistentMemory.eCalibrationMethod.cStandard Then
                LongCalibStatus = "Standard calibration"

                If HaveDark Then
                    CalibratedImage.SetImage(MyFitsRawImage - mDarkCalFitsImage, False, True)         'RAW image minus master dark
                Else
                    CalibratedImage.SetImage(MyFitsRawImage.Image, False, True)                       'if dark is not selected
                End If

                If IsSomething(mBGW) AndAlso mBGW.CancellationPending Then
                    e.Cancel = True
                    Return False
                End If

                If HaveFlat Then
                    CalibratedImage.SetImage(CalibratedImage / mFlatCalFitsImage, True, True)         'image divided by master flat
                End If

                If CalibratedImage.Min < 0 Then
                    Dim newimg(,) As Double
                    newimg = NegativeToZero(CalibratedImage)
                    CalibratedImage.SetImage(newimg, True, True)
                End If

            ElseIf CalibrationMethod = PersistentMemory.eCalibrationMethod.cAdvanced Then
                LongCalibStatus = "Advanced calibration"

                ' Advanced order: subtract bias, subtract the scaled dark, clamp negatives, then
                ' divide by the flat.
                If HaveBias Then
                    CalibratedImage.SetImage(MyFitsRawImage - mBiasCalFitsImage, True, True)   'RAW image minus master bias
                Else
                    CalibratedImage.SetImage(MyFitsRawImage.Image, True, True)                 'if bias is not selected
                End If

                If IsSomething(mBGW) AndAlso mBGW.CancellationPending Then
                    e.Cancel = True
                    Return False
                End If

                If HaveDark Then
                    Dim dark_exp, sce_exp As Double
                    mRawFitsFile.Exposure(sce_exp)
                    mDarkCalFitsFile.Exposure(dark_exp)

                    ' The dark is scaled to the science exposure. For example, 120 s over a 300 s
                    ' dark gives 0.4. Double division does not throw, so a dark exposure of 0
                    ' gives an infinite ratio, or NaN if both exposures are 0.
                    Dim exposure_ratio As Double = sce_exp / dark_exp
                    ' This is a scratch image that holds the scaled dark and is never written to
                    ' disk.
                    Dim ScaledMasterDarkCalFitsImage As FITSImage = New FITSImage("foo", False)
                    If HaveBias Then
                        ' With a bias, only the dark current (dark minus bias) is scaled. Without
                        ' one, the whole dark, bias level included, is multiplied by the ratio.
                        ScaledMasterDarkCalFitsImage.SetImage(mDarkCalFitsImage - mBiasCalFitsImage, False, True)   'subtract master bias from master dark
                        If exposure_ratio <> 1 Then ScaledMasterDarkCalFitsImage.SetImage(ScaledMasterDarkCalFitsImage * exposure_ratio, True, True)
                    Else
                        ScaledMasterDarkCalFitsImage.SetImage(mDarkCalFitsImage * exposure_ratio, True, True)
                    End If
                    CalibratedImage.SetImage(CalibratedImage - ScaledMasterDarkCalFitsImage, True, True)

                    If IsSomething(mBGW) AndAlso mBGW.CancellationPending Then
                        e.Cancel = True
                        Return False
                    End If
                End If

                ' Negatives are clamped before the flat division, so the flat is not applied to
                ' negative values.
                If CalibratedImage.Min < 0 Then
                    Dim newimg(,) As Double
                    newimg = NegativeToZero(CalibratedImage)
                    CalibratedImage.SetImage(newimg, True, True)
                End If

                If HaveFlat Then
                    CalibratedImage.SetImage(CalibratedImage / mFlatCalFitsImage, True, True)
                End If

                If IsSomething(mBGW) AndAlso mBGW.CancellationPending Then
                    e.Cancel = True
                    Return False
                End If

            Else
                ' Only the flat-only custom method sets pixels and a status text here.
                Select Case CustomCalibrationMethod
                    Case PersistentMemory.eCustomCalibrationMethod.cFlatCorrectionOnly
                        LongCalibStatus = "Custom calibration: Flat field correction only"
                        CalibratedImage.SetImage(MyFitsRawImage.Image, True, True)

                        If HaveFlat Then
                            CalibratedImage.SetImage(CalibratedImage / mFlatCalFitsImage, True, True)
                        End If

                        If IsSomething(mBGW) AndAlso mBGW.CancellationPending Then
                            e.Cancel = True
                            Return False
                        End If
                End Select
            End If

            '4. append header
            Dim bitpix As Integer = GetBitPixForNumber(CalibratedImage.Max)
            ' The raw header is copied first, so the keys set afterwards are added to or override
            ' it.
            CopyHeader(MyFitsRawImage.Header, CalibratedImage.Header)
            CalibratedImage.Header.SetKey("PHOTOMSW", "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion, True, -1)

            ' The codes are built in B, D, F order (for example "BDF" or "DF"), matching the keys
            ' of CalibStatusToLong. With a bias, CalStat is overwritten; otherwise "D" and "F" are
            ' appended to the incoming value, so callers should pass "".
            If HaveBias Then
                CalStat = "B"
                ' Each wrapper is disposed and set to Nothing so the Finally block does not
                ' dispose it a second time.
                mBiasCalFitsFile.Dispose()
                mBiasCalFitsFile = Nothing
            End If

            If HaveDark Then
                CalStat &= "D"
                mDarkCalFitsFile.Dispose()
                mDarkCalFitsFile = Nothing
            End If

            If HaveFlat Then
                CalStat &= "F"
                mFlatCalFitsFile.Dispose()
                mFlatCalFitsFile = Nothing
            End If

            CalibratedImage.Header.SetKey("CALSTAT", CalStat, LongCalibStatus, True, -1)

            If HaveBias Then CalibratedImage.Header.AddKey("HISTORY", "", "Bias subtraction: " & ExtractFileNameFromPath(MasterBiasImagePath), -1)
            If HaveDark Then CalibratedImage.Header.AddKey("HISTORY", "", "Dark subtraction: " & ExtractFileNameFromPath(MasterDarkImagePath), -1)
            If HaveFlat Then CalibratedImage.Header.AddKey("HISTORY", "", "Flat division: " & ExtractFileNameFromPath(MasterFlatImagePath), -1)

            ' This final clamp also covers the custom flat-only path, which has no clamp of its
            ' own.
            If CalibratedImage.Min < 0 Then
                Dim newimg(,) As Double
                newimg = NegativeToZero(CalibratedImage)
                CalibratedImage.SetImage(newimg, True, True)
            End If

            If IsSomething(mBGW) AndAlso mBGW.CancellationPending Then
                e.Cancel = True
                Return False
            End If

            '5. write calibrated file to hard disk
            CreateSubfolderWithPermissionsOfParentFolder(ExtractPathFromFileName(mFullFileName))
            ' The raw wrapper is disposed only after writing, because the header and pixels above
            ' still depend on it.
            Base.FitsImage_WriteImage(mGlobalVars.PM, CalibratedImage, 0, mFullFileName)
            mRawFitsFile.Dispose()         'closes it
            mRawFitsFile = Nothing

            '6. copy master files to the subfolder
            If HaveBias Then
                ' The masters are copied beside the calibrated output for reference. An existing
                ' file of the same name is kept, and a failed copy is ignored.
                CopyFileIfNotExists(MasterBiasImagePath, mDirPathMasters)
            End If

            If HaveDark Then
                CopyFileIfNotExists(MasterDarkImagePath, mDirPathMasters)
            End If

            If HaveFlat Then
                CopyFileIfNotExists(MasterFlatImagePath, mDirPathMasters)
            End If

            Return CalStat.Trim <> ""
        Catch ex As Exception
            ' Any exception returns False. CalibratedImage may then hold a partly calibrated image
            ' that was never written.
            Return False
        Finally
            If IsSomething(mRawFitsFile) Then mRawFitsFile.Dispose()
            If IsSomething(mBiasCalFitsFile) Then mBiasCalFitsFile.Dispose()
            If IsSomething(mDarkCalFitsFile) Then mDarkCalFitsFile.Dispose()
            If IsSomething(mFlatCalFitsFile) Then mFlatCalFitsFile.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' An existing destination file is never overwritten, even if its content differs from the
    ''' source.
    ''' </summary>
    Private Sub CopyFileIfNotExists(sourceFilePath As String, destinationFolderPath As String)
        Try
            Dim fileName As String = IO.Path.GetFileName(sourceFilePath)
            Dim destinationFilePath As String = IO.Path.Combine(destinationFolderPath, fileName)

            If IO.File.Exists(destinationFilePath) Then
                Return
            Else
                IO.File.Copy(sourceFilePath, destinationFilePath)
            End If

        Catch ex As Exception
            'No problem  if file copy did not work
        End Try
    End Sub

    ''' <summary>
    ''' Expands a CALSTAT code into readable text. Option Compare Text lets "bdf" match as well. Any
    ''' other input, such as "" or "FD", falls through and returns Nothing.
    ''' </summary>
    Public Function CalibStatusToLong(CalibShort As String) As String
        If CalibShort = "BDF" Then
            Return "Bias - Dark - Flat"
        ElseIf CalibShort = "BD" Then
            Return "Bias - Dark"
        ElseIf CalibShort = "BF" Then
            Return "Bias - Flat"
        ElseIf CalibShort = "DF" Then
            Return "Dark - Flat"
        ElseIf CalibShort = "B" Then
            Return "Bias"
        ElseIf CalibShort = "D" Then
            Return "Dark"
        ElseIf CalibShort = "F" Then
            Return "Flat"
        End If
    End Function
End Module
