' Combines several FITS images into one by sum, mean, median or sigma-clipped mean, and
' batch-combines a folder of FITS files in fixed-size groups. For an interactive run,
' Calculate_Btn_Click checks that the listed files are compatible and loads them into one image
' set. It can then normalize, remove hot pixels, derotate and register them before reducing the
' set to a single image. It builds the header from the first file, writes the result next to that
' file and opens it. The batch path splits the folder into consecutive groups for ProcessFiles and
' checks a shared abort flag after each group.
Option Compare Text
Imports MyFITS
Imports Accord
Imports PhotoRT.Logger
Imports FluentFTP.Helpers
Imports PhotoRT.CSharpFits
Imports System.IO.Compression
Imports ST = System.Threading
Imports System.IO
Imports System.Windows.Forms.DataVisualization.Charting

Partial Public Class ImageMathForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Needs at least two listed files; any exception ends the run with a status message and log
    ''' entry and restores the cursor.
    ''' </summary>
    Private Sub Calculate_Btn_Click(sender As Object, e As EventArgs) Handles Calculate_Btn.Click

        Try

            If SelectedFiles_LB.Items.Count = 0 Then
                MsgBox("You first have to Add files or Add open images, before you can start a calculation", MsgBoxStyle.Exclamation, "Warning")
                Exit Sub
            End If
            If SelectedFiles_LB.Items.Count = 1 Then
                MsgBox("You have to add at least 2 files or images before you can start a calculation", MsgBoxStyle.Exclamation, "Warning")
                Exit Sub
            End If

            WaitCursor(True)

            Dim MyFiles(SelectedFiles_LB.Items.Count - 1) As String
            For i As Integer = 0 To SelectedFiles_LB.Items.Count - 1
                MyFiles(i) = SelectedFiles_LB.Items(i)
            Next

            ' Compatibility is judged against the file type found among the listed files, with
            ' only the minimal checks enabled; on failure the checker's FailReason is shown and
            ' nothing is loaded.
            Dim MyFileCompatibility As New FileCompatibilityChecker(MyFiles, Nothing)
            MyFileCompatibility.MasterFileType = MyFileCompatibility.GetMasterFileType()
            MyFileCompatibility.MinimalCheck = True

            PhotoRT.WriteStatus(Me, "Checking images compatibility...", False, 1)
            Dim MyResultingWidth As Double = -1
            Dim MyResultingHeight As Double = -1
            Dim MyLinkedProcessingSettings As String = Nothing
            If MyFileCompatibility.CheckCompatibility(MyResultingWidth, MyResultingHeight, MyLinkedProcessingSettings, True) = False Then
                PhotoRT.WriteStatus(Me, "Image math failed", False, 1)
                MsgBox(MyFileCompatibility.FailReason, MsgBoxStyle.Exclamation, "Error")
                WaitCursor(False)
                Exit Sub
            End If

            WaitCursor(True)
            PhotoRT.WriteStatus(Me, "Calculation started ...", False, 1)

            Dim MathImages As New FITSImageSet
            MathImages.Load(MyFiles, Nothing, True, True)

            ' The output goes in the first file's folder, named from the stack option and the
            ' method, e.g. stacking with Median and normalizing gives
            ' StackImage_Median_Normalized.fit. Under Option Compare Text these Select Case
            ' matches ignore case.
            Dim Path As String = ExtractPathFromFileName(MyFiles(0)) & "\"
            If Stack_CB.Checked = True Then
                Select Case MathMethod_CB.SelectedItem
                    Case "Sum"
                        Path &= "StackImage_Sum"
                    Case "Mean"
                        Path &= "StackImage_Mean"
                    Case "Median"
                        Path &= "StackImage_Median"
                    Case "Sigma Mean"
                        Path &= "StackImage_SigmaMean"
                End Select
            Else
                Select Case MathMethod_CB.SelectedItem
                    Case "Sum"
                        Path &= "MathImage_Sum"
                    Case "Mean"
                        Path &= "MathImage_Mean"
                    Case "Median"
                        Path &= "MathImage_Median"
                    Case "Sigma Mean"
                        Path &= "MathImage_SigmaMean"
                End Select
            End If

            If Normalize_CB.Checked = True Then
                Path &= "_Normalized.fit"
                For i As Integer = 0 To SelectedFiles_LB.Items.Count - 1

                    ' Each image is divided by its own mean or median, so all images reach a level
                    ' near 1 before combining. Only the Mean and Median methods rescale here; Sum
                    ' and Sigma Mean just get the suffix in the file name.
                    If MathMethod_CB.SelectedItem = "Mean" Then '"Mean"
                        MathImages(i).SetImage((MathImages(i) / MathImages(i).Mean), True, True)
                    ElseIf MathMethod_CB.SelectedItem = "Median" Then '"Median"
                        MathImages(i).SetImage((MathImages(i) / MathImages(i).Median), True, True)
                    End If

                Next
            Else
                Path &= ".fit"
            End If

            If RemoveHotPixels_CB.Checked = True Then
                For i As Integer = 0 To SelectedFiles_LB.Items.Count - 1
                    Dim HotPixelImage As FITSImage = MathImages(i)
                    ' The pixels are copied into a fresh array of the same shape, and the remover
                    ' works on that copy; the result then replaces the image data.
                    Dim MyImage As Double(,) = New Double(HotPixelImage.Image.GetLength(0) - 1, HotPixelImage.Image.GetLength(1) - 1) {}
                    Array.Copy(HotPixelImage.Image, MyImage, HotPixelImage.Image.Length)
                    MyImage = HotPixelRemover.RemoveHotPixels(MyImage)
                    HotPixelImage.SetImage(MyImage, True, False)
                Next
            End If

            Dim ImagesJD As Double = 0
            Dim ImagesExposure As Double = 0
            Dim RAd As Double = 0
            Dim DEd As Double = 0
            ' For Sum the loop stops after the first file, so the JD and exposure are that file's
            ' alone. Otherwise they are averaged, e.g. three files with JD 100, 102 and 104 give
            ' 102. RA and DE are taken from the first file that reports a nonzero value.
            For Each SelectedFile As String In MyFiles
                Dim SelectedFitsFile As New FitsFile(False)
                Dim JD As Double
                Dim Exposure As Double
                SelectedFitsFile.LoadFile(SelectedFile, False, "", True, False)
                SelectedFitsFile.JDStartExp(JD)
                SelectedFitsFile.Exposure(Exposure)
                If RAd = 0 Then SelectedFitsFile.RAd(RAd)
                If DEd = 0 Then SelectedFitsFile.DEd(DEd)
                ImagesJD += JD
                ImagesExposure += Exposure
                SelectedFitsFile.Dispose()

                If MathMethod_CB.SelectedItem = "Sum" Then Exit For
            Next
            If MathMethod_CB.SelectedItem <> "Sum" Then
                ImagesJD = ImagesJD / MyFiles.Count
                ImagesExposure = ImagesExposure / MyFiles.Count
            End If

            ' RA is read in degrees and divided by 15 to get hours, e.g. 150° becomes 10 h. In
            ' both strings the colons become spaces.
            Dim RA As String = Hours_Double_To_HHMMSS_String(RAd / 15, 2).Replace(":", " ")
            Dim DE As String = Hours_Double_To_HHMMSS_String(DEd, 2).Replace(":", " ")

            'Derotation
            If Stack_CB.Checked = True AndAlso Derotate_CB.Checked = True Then
                ' Every later image is derotated against the first one. If a rotation returns
                ' nothing, the image keeps its original orientation, the failure is logged, and
                ' the run goes on.
                Dim BaseImage As FITSImage = MathImages(0)

                For f = 1 To MyFiles.Count - 1
                    Dim MovingImage As FITSImage = MathImages(f)

                    Dim RotatedImage = ImageRotation.RotateFitsImage(BaseImage, MovingImage)

                    If IsSomething(RotatedImage) = True Then
                        MathImages(f).SetImage(RotatedImage, True, True)
                    Else
                        PhotoRT.WriteStatus(Me, "Failed to derotate " & MovingImage.FileName, False, 3)
                        Logger.Log(Logger.LogType.ErrorM, "Failed to derotate " & MovingImage.FileName, Nothing)
                    End If
                Next
            End If

            WaitCursor(True)
            Dim MyFITSImage As New FITSImage(Path, True)
            MyFITSImage.Header.SetKey("BITPIX", "16", True, -1)
            ' When stacking, all images are registered onto image 0 with bilinear interpolation
            ' before they are reduced.
            If Stack_CB.Checked = True Then MathImages.Register(0, "bilinear", True, False)
            ' Only Sum scales the written exposure: four 60 s frames summed give EXPOSURE 240. The
            ' other methods keep a single frame's exposure.
            Dim ExposureFactor As Integer = 1
            Select Case MathMethod_CB.SelectedItem
                Case "Sum"
                    MyFITSImage.SetImage(MathImages.Sum(True, False).Image, True, True)
                    ExposureFactor = MyFiles.Count
                Case "Mean"
                    MyFITSImage.SetImage(MathImages.Mean(True, False).Image, True, False)
                Case "Median"
                    MyFITSImage.SetImage(MathImages.Median(True, False, Nothing).Image, True, True)
                Case "Sigma Mean"
                    ' The sigma threshold is parsed from the text box; non-numeric text throws and
                    ' ends the run through the outer handler.
                    MyFITSImage.SetImage(MathImages.MeanClipped(True,
                                                                CDbl(SigmaValue_TB.Text),
                                                                False).Image, True, True)
            End Select
            ' The source headers are gathered into the result first; the keys that follow are then
            ' set on that merged header.
            MathImages.GatherHeaders(MyFITSImage)
            MyFITSImage.Header.SetKey("PHOTOMSW", "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion(), True, -1)

            If Stack_CB.Checked = True Then
                MyFITSImage.Header.AddKey("HISTORY", " ", MathMethod_CB.SelectedItem + " of " + SelectedFiles_LB.Items.Count.ToString + " stacked images", -1)
            Else
                MyFITSImage.Header.AddKey("HISTORY", " ", MathMethod_CB.SelectedItem + " of " + SelectedFiles_LB.Items.Count.ToString + " images", -1)
            End If

            ' JD and DATE-OBS are written only when a positive JD was found, so files without a
            ' start time leave the date keys as gathered.
            If ImagesJD > 0 Then
                MyFITSImage.Header.SetKey("JD", ImagesJD.ToString, True, -1)
                MyFITSImage.Header.SetKey("DATE-OBS", DateFromJD(ImagesJD).ToString("yyyy-MM-ddTHH:mm:ss.fff"), True, -1)
            End If
            MyFITSImage.Header.SetKey("OBJCTRA", RA, True, -1)
            MyFITSImage.Header.SetKey("OBJCTDEC", DE, True, -1)

            'Copy Essential FITS Keywords
            Dim SourceFitsFile As New FitsFile(False)
            Dim SelectedSet As String = Nothing
            Dim SourceExposure As Double = 0
            ' Besides the averaged values, the first listed file supplies the essential keywords,
            ' the exposure (times ExposureFactor) and the filter name.
            SourceFitsFile.LoadFile(MyFiles(0), False, Nothing, True, False)
            CopyEssentialKeywords(SourceFitsFile.MyFitsImage, MyFITSImage, False)
            If SourceFitsFile.Exposure(SourceExposure) = True Then
                SourceExposure *= ExposureFactor
                MyFITSImage.Header.SetKey("EXPOSURE", SourceExposure.ToString, True, -1)
            End If
            If SourceFitsFile.Filter(SelectedSet) = True Then
                MyFITSImage.Header.SetKey("FILTER", SelectedSet, True, -1)
            End If

            SourceFitsFile = Nothing

            ' The file is written first. If its header then holds BITPIX -64, it is repacked into
            ' a temp file at the smallest BITPIX that keeps values within a relative tolerance of
            ' 1e-6. The temp file is copied over the original and deleted.
            FitsImage_WriteImage(PhotoRT.PM, MyFITSImage, 0, Path)
            ' Any failure while repacking is ignored, and the file already written stays as it is.
            Try
                Dim TempFile As String = Path & ".tmp"

                If CStr(MyFITSImage.Header.GetKeyValue("BITPIX")) = -64 Then
                    FitsBitpixOptimizer.RepackToMinimalBitpix(Path,
                        TempFile,
                        True,
                        FitsBitpixOptimizer.FitsFloatDowncastPolicy.RelativeTolerance,
                        1.0E-06, Nothing, Nothing)

                    File.Copy(TempFile, Path, True)
                    File.Delete(TempFile)
                End If
            Catch ex As Exception

            End Try

            PhotoRT.OpenFITSimage(Path)

            PhotoRT.WriteStatus(Me, "Calculation finished", False, 1)
            Me.BringToFront()

            WaitCursor(False)

        Catch ex As Exception
            PhotoRT.WriteStatus(Me, "ImageMathForm - Calculate_Btn_Click failed: " & ex.Message, False, 1)
            Logger.Log(Logger.LogType.ErrorM, "ImageMathForm - Calculate_Btn_Click failed: " & ex.Message, Nothing)
            WaitCursor(False)
        End Try
    End Sub

    Private Sub RemoveImage_Btn_Click(sender As Object, e As EventArgs) Handles RemoveImage_Btn.Click

        Try
            If SelectedFiles_LB.SelectedItems.Count > 0 Then
                ' The selection is walked from the end because each removal also removes the item
                ' from SelectedItems; going forward would skip entries or run past the shrinking
                ' collection.
                For i As Integer = SelectedFiles_LB.SelectedItems.Count - 1 To 0 Step -1
                    SelectedFiles_LB.Items.Remove(SelectedFiles_LB.SelectedItems(i))
                Next
            End If
        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "ImageMathForm - RemoveImage_Btn_Click failed: " & ex.Message, Nothing)
        End Try
    End Sub

    Private Sub AdvancedFolder_SourceFolder_Btn_Click(sender As Object, e As EventArgs) Handles AdvancedFolder_SourceFolder_Btn.Click
        Try
            ' The chosen folder is stored in the calibration settings, which the batch run reads
            ' as its source.
            AdvancedFolder_SourceFolder_TB.Text = MyFolderSelector("Select folder with source FITS images")
            PhotoRT.PM.Calibration.AdvancedFolderSource = AdvancedFolder_SourceFolder_TB.Text
        Catch ex As Exception

        End Try
    End Sub

    Private Sub AdvancedFolder_DestinationFolder_Btn_Click(sender As Object, e As EventArgs) Handles AdvancedFolder_DestinationFolder_Btn.Click
        Try
            ' The batch run creates the folder named in this text box if it is missing.
            AdvancedFolder_DestinationFolder_TB.Text = MyFolderSelector("Select folder to store the combined FITS images")
            PhotoRT.PM.Calibration.AdvancedFolderDestination = AdvancedFolder_DestinationFolder_TB.Text
        Catch ex As Exception

        End Try
    End Sub

    Private Sub AdvancedFolder_Calculate_Btn_Click(sender As Object, e As EventArgs) Handles AdvancedFolder_Calculate_Btn.Click

        Try
            ' The group size comes from the calibration settings rather than from a control on the
            ' form. Any exception is dropped without a message.
            ProcessFilesInGroups(PhotoRT.PM.Calibration.AdvancedFolderSource, PhotoRT.PM.Calibration.AdvancedFolderGrouping, False)

        Catch ex As Exception

        End Try
    End Sub

    Private Sub AdvancedFolder_Abort_Btn_Click(sender As Object, e As EventArgs) Handles AdvancedFolder_Abort_Btn.Click
        ' Only sets the flag; ProcessFilesInGroups reads it after each group, so the group in
        ' progress still finishes.
        AdvancedFolder_Aborted = True
    End Sub

    ''' <summary>
    ''' G is the number of files per combined output and must be at least 1 for the loop to advance.
    ''' Any exception ends the batch and only restores the cursor.
    ''' </summary>
    Sub ProcessFilesInGroups(Source As String, G As Integer, Optional Verbose As Boolean = False)

        Try

            Dim Extensions As String() = {".fts", ".fit", ".fits"}
            ' Only the top level of Source is searched, and extensions are matched without regard
            ' to case. Groups are taken in file name order, as Windows lists them.
            Dim files As String() = Directory.GetFiles(Source) _
    .Where(Function(file As String) Extensions.Contains(Path.GetExtension(file), StringComparer.OrdinalIgnoreCase)) _
    .OrderBy(Function(file As String) file, StringComparer.OrdinalIgnoreCase).ToArray()
            ' The counter and abort flag are reset here so a new batch starts from the first group
            ' even after an earlier abort.
            AdvancedFolder_FileCounter = 1
            AdvancedFolder_Aborted = False

            If Not Directory.Exists(AdvancedFolder_DestinationFolder_TB.Text) Then
                Directory.CreateDirectory(AdvancedFolder_DestinationFolder_TB.Text)
            End If

            PhotoRT.WriteStatus(Me, "Combining files...", False, 3)
            WaitCursor(True)
            ' Groups are consecutive slices of the sorted list, and the last one may be smaller,
            ' e.g. 10 files with G = 4 give files 1–4, 5–8 and 9–10.
            For i = 0 To files.Length - 1 Step G

                Dim GroupFiles As String() = files.Skip(i).Take(G).ToArray
                Dim GroupedFileNames As String = "Combining files " & (i + 1).ToString & " to " & (i + GroupFiles.Count).ToString & " of " & files.Length.ToString & " ..."
                PhotoRT.WriteStatusAppend(Me, GroupedFileNames, False, 3)
                If Verbose = True Then PhotoRT.BatchModeWriteStatus(GroupedFileNames)
                ' ProcessFiles combines one group and returns the written path; only its file name
                ' is reported.
                Dim FileName As String = IO.Path.GetFileName(ProcessFiles(GroupFiles))
                GroupedFileNames = "Combined file " & FileName & " written"
                PhotoRT.WriteStatus(Me, GroupedFileNames, False, 3)
                If Verbose = True Then PhotoRT.BatchModeWriteStatus(GroupedFileNames)
                AdvancedFolder_FileCounter += 1

                ' The flag is checked only between groups, so an abort takes effect after the
                ' current group has been written.
                If AdvancedFolder_Aborted = True Then
                    PhotoRT.WriteStatus(Me, "Aborted", False, 3)
                    WaitCursor(False)
                    Exit For
                End If

            Next
            If AdvancedFolder_Aborted = False Then PhotoRT.WriteStatus(Me, "Calculation completed", False, 3)
            WaitCursor(False)
        Catch ex As Exception
            WaitCursor(False)
        End Try

    End Sub


End Class
