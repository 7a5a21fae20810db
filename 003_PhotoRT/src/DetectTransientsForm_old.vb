' Provides a child window of the main application that finds transients by comparing a reference
' image with a science image. Each image is solved, the science image is warped onto the
' reference, and the warped image is subtracted using the kernel radius, spatial order and
' background order set on the form. One tab processes a single chosen pair. The other tab walks a
' reference folder, matches science files by name prefix, stacks several matches into a master
' first, and writes results to a processed folder. Both tabs feed the shared DetectTransients and
' FitsFile fields and then stamp the output files with a TRANSDET keyword; Option Compare Text
' makes this class's = and <> string tests case-insensitive.
Option Compare Text

Imports System.IO
Imports System.Runtime.CompilerServices

Public Class DetectTransientsForm_old

    ''' <summary>
    ''' Gate for SaveSettingsToPersistentMemory: while False, the change handlers raised by filling
    ''' controls do not write settings back.
    ''' </summary>
    Dim FormLoaded As Boolean = False
    ''' <summary>
    ''' A single detector is used by both tabs; its file objects and paths are reassigned before
    ''' each WarpImage and SubtractImages call.
    ''' </summary>
    Dim mTransientDetector As New DetectTransients
    Dim ReferenceFitsPath As String
    Dim ScienceFitsPath As String
    ''' <summary>
    ''' The same two objects are reloaded for every simple run and every pass of the folder loop
    ''' rather than created anew.
    ''' </summary>
    Dim ReferenceFits As New FitsFile(False)
    Dim ScienceFits As New FitsFile(False)

    ''' <summary>
    ''' Checkbox mirrors, read only by the simple tab after a subtraction, to decide which of the
    ''' four files to open.
    ''' </summary>
    Dim OpenReferenceImage As Boolean
    Dim OpenScienceImage As Boolean
    Dim OpenWarpedImage As Boolean
    Dim OpenSubtractedImage As Boolean
    ''' <summary>
    ''' Folder paths used only by the advanced tab; all three must be non-empty before it starts.
    ''' </summary>
    Dim ReferenceFitsFolder As String
    Dim ScienceFitsFolder As String
    Dim ProcessedFitsFolder As String

    ''' <summary>
    ''' Passed unchanged to SubtractImages in both tabs; kept in step with the up-down controls and
    ''' persisted on each change.
    ''' </summary>
    Dim KernelRadius As Integer
    Dim SpatialOrder As Integer
    Dim SaturationLimit As Integer
    Dim BackgroundOrder As Integer

    Private Sub Form_Loading(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.MdiParent = PhotoRT
        FormLoaded = True
        PhotoRT.mDetectTransientsFormVisible = True
        PhotoRT.UpdateMainMenuItemsVisibility()
        PhotoRT.WriteStatus(Me, "Select Reference and Science image to start. Then click Process", False, 1)
        PhotoRT.WriteStatus(Me, "Select folder with Reference and Science images ", False, 2)
        PhotoRT.WriteStatusAppend(Me, "and select folder to store Processed images. Then click Process", False, 2)

        ' With the handler attached throughout the control tree, a click on any control raises the
        ' window, not only a click on the bare form.
        Call HandleClickRecursive(Me)
    End Sub

    ''' <summary>
    ''' Walks the control tree depth-first: the container gets the handler, then each child, then
    ''' the recursion handles that child's own children, so nested panels and tab pages are covered
    ''' at any depth.
    ''' </summary>
    Protected Sub HandleClickRecursive(Container As Control)
        AddHandler Container.Click, AddressOf Control_Click
        For Each ctrl As Control In Container.Controls
            AddHandler ctrl.Click, AddressOf Control_Click
            ' if the control has child controls, call myself.
            HandleClickRecursive(ctrl)
        Next
    End Sub

    ''' <summary>
    ''' Shared target for every click hooked by HandleClickRecursive.
    ''' </summary>
    Private Sub Control_Click(sender As System.Object, e As System.EventArgs)
        Me.BringToFront()
    End Sub

    ''' <summary>
    ''' Runs on FormClosing despite its name. Any exception is swallowed, so a failure to persist or
    ''' clean up does not stop the window from closing.
    ''' </summary>
    Private Sub Close_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.FormClosing
        Try
            ' Taking focus off the active control lets a value still being typed there be
            ' validated and committed before memory is written to file.
            Me.ActiveControl = Nothing
            PhotoRT.PM.WriteMemoryToFile(False)
            ' Cleared so the main window knows this form is gone.
            PhotoRT.mDetectTransientsFormVisible = False
            Call CollectMemory()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Click, activation and the start of a resize all route through the main window's
    ''' ExtendedBringToFront.
    ''' </summary>
    Private Sub Form_MouseClick(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        Call PhotoRT.ExtendedBringToFront(Me)
    End Sub

    Private Sub Form_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Call PhotoRT.ExtendedBringToFront(Me)
    End Sub

    Private Sub Form_ResizeBeginChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.ResizeBegin
        Call PhotoRT.ExtendedBringToFront(Me)
    End Sub

    ''' <summary>
    ''' Puts each path box's caret at the end and scrolls to it, so a long path shows its file or
    ''' folder name rather than the drive prefix.
    ''' </summary>
    Private Sub MyForm_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown

        ReferenceImage_TB.SelectionStart = ReferenceImage_TB.Text.Length
        ReferenceImage_TB.ScrollToCaret()
        ScienceImage_TB.SelectionStart = ScienceImage_TB.Text.Length
        ScienceImage_TB.ScrollToCaret()
        ReferenceImagesFolder_TB.SelectionStart = ReferenceImagesFolder_TB.Text.Length
        ReferenceImagesFolder_TB.ScrollToCaret()
        ScienceImagesFolder_TB.SelectionStart = ScienceImagesFolder_TB.Text.Length
        ScienceImagesFolder_TB.ScrollToCaret()
        ProcessedImagesFolder_TB.SelectionStart = ProcessedImagesFolder_TB.Text.Length
        ProcessedImagesFolder_TB.ScrollToCaret()


    End Sub

    Private Sub ProcessSimple_Btn_Click(sender As Object, e As EventArgs) Handles ProcessSimple_Btn.Click

        Dim success As Boolean
        Dim ErrMessage As String

        Try

            ' The Is Nothing test comes first because the fields stay Nothing until a file is
            ' picked or settings are restored.
            If ReferenceFitsPath Is Nothing OrElse ReferenceFitsPath = "" Then
                PhotoRT.WriteStatus(Me, "Please select a Reference image", True, 1)
                Exit Sub
            End If

            If ScienceFitsPath Is Nothing OrElse ScienceFitsPath = "" Then
                PhotoRT.WriteStatus(Me, "Please select a Science image", True, 1)
                Exit Sub
            End If

            ' The name test is case-insensitive under Option Compare Text; for any other solver
            ' the user is warned and answering No leaves before any file is loaded.
            Dim SolverName As String = SolverNameFromSolverIndex(PhotoRT.PM.MainLevel.SelectedSolverIndex)
            If SolverName <> "Astrometry.net" Then
                Dim result As DialogResult = MessageBox.Show("We strongly recommend to use the Astrometry.net solver for optimal Detect Transients performance. Do you want to proceed?", "Current solver: " & SolverName, MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
                If result = DialogResult.No Then Exit Sub
            End If

            ' Reset so a message from an earlier run is not shown for this one.
            ErrMessage = ""

            Call WaitCursor(True)

            ' Load reference fits
            ReferenceFits.PM = PhotoRT.PM

            success = ReferenceFits.LoadFile(ReferenceFitsPath, False, ErrMessage, True, False)
            If Not success Then
                PhotoRT.WriteStatus(Me, ErrMessage, True, 1)
                Call WaitCursor(False)
                Exit Sub
            End If

            ' The pixels are copied into a new array of the same dimensions before hot-pixel
            ' removal; Array.Copy on a two-dimensional array copies all Length elements in row
            ' order, e.g. a 2048 by 3072 image copies 6,291,456 values.
            Dim refImage As MyFITS.FITSImage = ReferenceFits.MyFitsImage
            Dim noHotPixelsRefImage(refImage.Image.GetLength(0) - 1, refImage.Image.GetLength(1) - 1) As Double
            Array.Copy(refImage.Image, noHotPixelsRefImage, refImage.Image.Length)

            ' Remove hot pixels
            noHotPixelsRefImage = HotPixelRemover.RemoveHotPixels(noHotPixelsRefImage)
            ' The cleaned array replaces the loaded image and is then written over the selected
            ' reference file itself, so the file on disk no longer holds the hot pixels when
            ' solving starts.
            refImage.SetImage(noHotPixelsRefImage, True, False)

            ' Save in-memory image to disk
            FitsImage_WriteImage(PhotoRT.PM, refImage, 0, ReferenceFitsPath)

            ' Short name used only in status text.
            Dim RefName As String = Path.GetFileNameWithoutExtension(ReferenceFitsPath)
            
            Call WaitCursor(True)

            PhotoRT.WriteStatus(Me, "Solving Reference image " & RefName & " ...", False, 1)
            
            ' A new IDCardForm is passed to each Solve call; on failure SolveError is shown and
            ' the run ends.
            success = ReferenceFits.Solve(New IDCardForm)
            If Not success Then
                PhotoRT.WriteStatus(Me, ReferenceFits.SolveError, True, 1)
                Call WaitCursor(False)
                Exit Sub
            End If

            ' Load science fits
            ScienceFits.PM = PhotoRT.PM

            ' Same sequence as the reference: load, clean, write over the selected file, solve.
            success = ScienceFits.LoadFile(ScienceFitsPath, False, ErrMessage, True, False)
            If Not success Then
                PhotoRT.WriteStatus(Me, ErrMessage, True, 1)
                Call WaitCursor(False)
                Exit Sub
            End If

            Dim sciImage As MyFITS.FITSImage = ScienceFits.MyFitsImage
            Dim noHotPixelsSciImage(sciImage.Image.GetLength(0) - 1, sciImage.Image.GetLength(1) - 1) As Double
            Array.Copy(sciImage.Image, noHotPixelsSciImage, sciImage.Image.Length)

            ' Remove hot pixels
            noHotPixelsSciImage = HotPixelRemover.RemoveHotPixels(noHotPixelsSciImage)
            ' The cleaned science pixels overwrite the selected science file on disk, as for the
            ' reference.
            sciImage.SetImage(noHotPixelsSciImage, True, False)

            ' Save in-memory image to disk
            FitsImage_WriteImage(PhotoRT.PM, sciImage, 0, ScienceFitsPath)

            Dim SciName As String = Path.GetFileNameWithoutExtension(ScienceFitsPath)

            Call WaitCursor(True)

            PhotoRT.WriteStatus(Me, "Solving Science image " & SciName & " ...", False, 1)

            success = ScienceFits.Solve(New IDCardForm)
            If Not success Then
                PhotoRT.WriteStatus(Me, ScienceFits.SolveError, True, 1)
                Call WaitCursor(False)
                Exit Sub
            End If

            PhotoRT.WriteStatus(Me, "Warping Science image " & SciName & " ...", False, 1)

            ' WarpImage takes no arguments, so the loaded pair and their paths reach it through
            ' these fields.
            mTransientDetector.mReferenceFits = ReferenceFits
            mTransientDetector.mScienceFits = ScienceFits
            mTransientDetector.referenceFitsPath = ReferenceFitsPath
            mTransientDetector.scienceFitsPath = ScienceFitsPath
            success = mTransientDetector.WarpImage()

            Call WaitCursor(True)

            If Not success Then
                Call WaitCursor(False)
                PhotoRT.WriteStatus(Me, mTransientDetector.ErrorMessage, True, 1)
                Exit Sub
            End If
            
            ' The warped and subtracted names are built here, not returned by WarpImage: the
            ' science name plus _warped or _subtracted, same folder and extension, e.g.
            ' D:\obs\sn.fits gives D:\obs\sn_warped.fits and D:\obs\sn_subtracted.fits.
            Dim warpedFitsPath As String = Path.Combine(Path.GetDirectoryName(ScienceFitsPath), Path.GetFileNameWithoutExtension(ScienceFitsPath) & "_warped" & Path.GetExtension(ScienceFitsPath))
            Dim subtractedFitsPath As String = Path.Combine(Path.GetDirectoryName(ScienceFitsPath), Path.GetFileNameWithoutExtension(ScienceFitsPath) & "_subtracted" & Path.GetExtension(ScienceFitsPath))

            ' Subtraction runs only when the warped file exists; otherwise nothing is subtracted,
            ' no keywords are written and the run still ends with Done.
            If File.Exists(warpedFitsPath) Then

                Dim sciNameWarped As String = Path.GetFileNameWithoutExtension(warpedFitsPath)

                PhotoRT.WriteStatus(Me, "Subtracting warped image " & sciNameWarped & " ...", False, 1)

                ' Input and output paths for SubtractImages travel through the detector's fields,
                ' while the three numeric settings are passed directly.
                mTransientDetector.warpedScienceFitsPath = warpedFitsPath
                mTransientDetector.subtractedScienceFitsPath = subtractedFitsPath

                success = mTransientDetector.SubtractImages(KernelRadius, SpatialOrder, BackgroundOrder)

                If Not success Then
                    Call WaitCursor(False)
                    PhotoRT.WriteStatus(Me, mTransientDetector.ErrorMessage, True, 1)
                    Exit Sub
                End If

                ' Set fits keyword TRANSDET so subsequent reprocessing doesn't happen
                SetFitsKeywordValueComment(ReferenceFitsPath, "TRANSDET", True, "Phoranso TransientDetect completed")
                ' TRANSDET is written as True into all four files, reference, science, warped and
                ' subtracted, with the same comment text.
                SetFitsKeywordValueComment(ScienceFitsPath, "TRANSDET", True, "Phoranso TransientDetect completed")
                SetFitsKeywordValueComment(warpedFitsPath, "TRANSDET", True, "Phoranso TransientDetect completed")
                SetFitsKeywordValueComment(subtractedFitsPath, "TRANSDET", True, "Phoranso TransientDetect completed")

                ' The subtracted file also records hashes of the reference and warped files under
                ' TDREF and TDWARPED, linking the result to its inputs; the advanced tab does not
                ' write these two keys.
                Dim mFitsPathManager As New FitsPathManager
                SetFitsKeywordValueComment(subtractedFitsPath, "TDREF", mFitsPathManager.GetHash(ReferenceFitsPath), "Phoranso TransientDetect Ref image")
                SetFitsKeywordValueComment(subtractedFitsPath, "TDWARPED", mFitsPathManager.GetHash(warpedFitsPath), "Phoranso TransientDetect Warped image")

                ' Each checked option opens its file in the main window; this is reached only
                ' after a successful subtraction.
                If OpenReferenceImage Then
                    PhotoRT.OpenFITSimage(ReferenceFitsPath)
                End If
                If OpenScienceImage Then
                    PhotoRT.OpenFITSimage(ScienceFitsPath)
                End If
                If OpenWarpedImage Then
                    PhotoRT.OpenFITSimage(warpedFitsPath)
                End If
                If OpenSubtractedImage Then
                    PhotoRT.OpenFITSimage(subtractedFitsPath)
                End If

            End If

            PhotoRT.WriteStatus(Me, "Done", False, 1)

            Call WaitCursor(False)

        Catch ex As Exception
            Call WaitCursor(False)
            PhotoRT.WriteStatus(Me, ex.Message, True, 1)
        End Try

    End Sub

    Private Sub ProcessAdvanced_Btn_Click(sender As Object, e As EventArgs) Handles ProcessAdvanced_Btn.Click
        Try

            ' All three folders must be set before any file is touched.
            If ReferenceFitsFolder Is Nothing OrElse ReferenceFitsFolder = "" Then
                PhotoRT.WriteStatus(Me, "Please select folder with Reference images", True, 2)
                Exit Sub
            End If

            If ScienceFitsFolder Is Nothing OrElse ScienceFitsFolder = "" Then
                PhotoRT.WriteStatus(Me, "Please select folder with Science images", True, 2)
                Exit Sub
            End If

            If ProcessedFitsFolder Is Nothing OrElse ProcessedFitsFolder = "" Then
                PhotoRT.WriteStatus(Me, "Please select folder to store Processed images", True, 2)
                Exit Sub
            End If

            Dim success As Boolean
            Dim ErrMessage As String
            Dim allowedExtensions As String() = {".fit", ".fits", ".fts"}
            ErrMessage = ""

            ' Takes only top-level files of the reference folder whose lowercased extension is
            ' .fit, .fits or .fts. Lowercasing is needed because Contains on the array compares
            ' exactly, so IMG.FITS yields .fits and passes.
            Dim referenceFiles = Directory.EnumerateFiles(ReferenceFitsFolder).Where(Function(filePath) allowedExtensions.Contains(Path.GetExtension(filePath).ToLower()))

            ' Loop through each reference image file
            For Each referenceFile As String In referenceFiles

                ' Serves both as status text and as the prefix that selects matching science
                ' files.
                Dim ReferenceFileName As String = Path.GetFileNameWithoutExtension(referenceFile)

                ' Load reference fits
                success = ReferenceFits.LoadFile(referenceFile, False, ErrMessage, True, False)
                ' A reference that fails to load is skipped together with all of its science
                ' files.
                If Not success Then
                    PhotoRT.WriteStatus(Me, ErrMessage, True, 2)
                    Continue For
                End If

                Call WaitCursor(True)

                ' Check if reference image is solved
                If ReferenceFits.HasWCSInfo = False Then

                    ' Reference image is not (yet) solved

                    PhotoRT.WriteStatus(Me, "Solving Reference image " & ReferenceFileName & " ...", False, 2)

                    ' Solving happens only when the file has no WCS information; a failed solve is
                    ' reported, but copying and warping for this reference still go ahead.
                    success = ReferenceFits.Solve(New IDCardForm)
                    If Not success Then
                        PhotoRT.WriteStatus(Me, ReferenceFits.SolveError, True, 2)
                    End If
                End If

                ' Copy reference image file to destination folder
                Dim targetPath As String = Path.Combine(ProcessedFitsFolder, Path.GetFileName(referenceFile))
                ' Copies the reference into the processed folder, overwriting a same-named file
                ' there, so it sits with the subtracted results.
                File.Copy(referenceFile, targetPath, True)

                ' Identify a list of fitsfiles from the science image folder with the same (partial) name as the referencefile
                Dim scienceFiles As List(Of String) = Directory.EnumerateFiles(ScienceFitsFolder).Where(Function(filePath) Path.GetFileName(filePath).StartsWith(ReferenceFileName, StringComparison.OrdinalIgnoreCase)).ToList()

                ' If there is more than one science image with the same name as the reference image, 
                ' create a master science image as the sum of the aligned science images
                ' Note: these sciences images are not warped. They have their own star locations.

                Dim ScienceFileName As String
                Dim ScienceFilePath As String

                ' scienceFiles holds every file in the science folder whose name begins with the
                ' reference name, ignoring case and with any extension, e.g. reference M51 matches
                ' M51_001.fits and m51b.fit. Several matches are stacked into a master, a single
                ' match is used as it is, and no match leaves the path empty.
                If scienceFiles.Count > 1 Then

                    ' Stack the images

                    ScienceFilePath = CreateMasterScienceFromScienceImages(scienceFiles, ReferenceFileName, ProcessedFitsFolder)

                ElseIf scienceFiles.Count = 1 Then

                    ' Only one science image

                    ScienceFilePath = scienceFiles(0)

                Else

                    ' An empty path, which CreateMasterScienceFromScienceImages also returns when
                    ' derotation fails, skips warping for this reference.
                    ScienceFilePath = ""

                End If

                If ScienceFilePath <> "" Then

                    ' Warp and subtract science image

                    ScienceFileName = Path.GetFileNameWithoutExtension(ScienceFilePath)

                    ' Load sciene fits
                    ScienceFits.PM = PhotoRT.PM
                    ' A science file that fails to load moves the loop to the next reference.
                    success = ScienceFits.LoadFile(ScienceFilePath, False, ErrMessage, True, False)
                    If Not success Then
                        PhotoRT.WriteStatus(Me, ErrMessage, True, 2)
                        Continue For
                    End If

                    Call WaitCursor(True)

                    ' Check if science image is solved
                    If ScienceFits.HasWCSInfo = False Then

                        ' Science image is not (yet) solved

                        PhotoRT.WriteStatus(Me, "Solving Master science image " & ScienceFileName & " ...", False, 2)

                        ' As for the reference, the image is solved only without WCS information,
                        ' and a failed solve is reported without stopping this pass.
                        success = ScienceFits.Solve(New IDCardForm)
                        If Not success Then
                            PhotoRT.WriteStatus(Me, ScienceFits.SolveError, True, 2)
                        End If

                    End If

                    PhotoRT.WriteStatus(Me, "Warping Master science image " & ScienceFileName & " ...", False, 2)

                    ' The same hand-off to the detector as in the simple tab, using this pass's
                    ' reference and science paths.
                    mTransientDetector.mReferenceFits = ReferenceFits
                    mTransientDetector.mScienceFits = ScienceFits
                    mTransientDetector.referenceFitsPath = referenceFile
                    mTransientDetector.scienceFitsPath = ScienceFilePath
                    success = mTransientDetector.WarpImage()

                    Call WaitCursor(True)

                    ' After a failed warp no keywords are written for this pass and the loop
                    ' continues.
                    If Not success Then
                        Call WaitCursor(False)
                        PhotoRT.WriteStatus(Me, mTransientDetector.ErrorMessage, True, 2)
                    Else

                        ' Warped successfully

                        Dim warpedFitsPath As String = Path.Combine(Path.GetDirectoryName(ScienceFilePath), Path.GetFileNameWithoutExtension(ScienceFilePath) & "_warped" & Path.GetExtension(ScienceFilePath))
                        ' The warped file lands beside the science file (for a master, that is the
                        ' processed folder), while the subtracted file always goes to the
                        ' processed folder.
                        Dim subtractedFitsPath As String = Path.Combine(ProcessedFitsFolder, Path.GetFileNameWithoutExtension(ScienceFilePath) & "_subtracted" & Path.GetExtension(ScienceFilePath))

                        Dim sciNameWarped As String = Path.GetFileNameWithoutExtension(warpedFitsPath)

                        ' Subtraction runs only when the warped file exists.
                        If File.Exists(warpedFitsPath) Then

                            PhotoRT.WriteStatus(Me, "Subtracting warped image " & sciNameWarped & " ...", False, 2)

                            mTransientDetector.warpedScienceFitsPath = warpedFitsPath
                            mTransientDetector.subtractedScienceFitsPath = subtractedFitsPath

                            ' The result is reported either way, and the loop continues with the
                            ' next reference.
                            success = mTransientDetector.SubtractImages(KernelRadius, SpatialOrder, BackgroundOrder)

                            If Not success Then
                                Call WaitCursor(False)
                                PhotoRT.WriteStatus(Me, mTransientDetector.ErrorMessage, True, 2)
                            Else
                                PhotoRT.WriteStatus(Me, "Subtraction of warped image " & sciNameWarped & " succeeded", False, 2)
                            End If

                        End If

                        ' Set fits keyword TRANSDET so subsequent reprocessing doesn't happen
                        SetFitsKeywordValueComment(referenceFile, "TRANSDET", True, "Phoranso TransDetect completed")
                        ' TRANSDET is written to these four paths after every successful warp,
                        ' whatever the outcome of the existence check and the subtraction.
                        SetFitsKeywordValueComment(ScienceFilePath, "TRANSDET", True, "Phoranso TransDetect completed")
                        SetFitsKeywordValueComment(warpedFitsPath, "TRANSDET", True, "Phoranso TransDetect completed")
                        SetFitsKeywordValueComment(subtractedFitsPath, "TRANSDET", True, "Phoranso TransDetect completed")

                    End If
                End If
            Next

            ' Reached after all references have been handled; skipped references are reported only
            ' by their own earlier messages.
            PhotoRT.WriteStatus(Me, "Done", False, 2)

            Call WaitCursor(False)

        Catch ex As Exception
            ' An exception ends the whole batch, not just the current reference.
            Call WaitCursor(False)
            PhotoRT.WriteStatus(Me, ex.Message, True, 2)
        End Try

    End Sub

    ''' <summary>
    ''' Builds a stacked master from several science files. It cleans hot pixels in every image,
    ''' derotates images 1 onward to image 0, registers and sums the set, fills the header from the
    ''' first file and writes the result. Returns the written path, or an empty string when any
    ''' derotation fails, in which case nothing is written.
    ''' </summary>
    Private Function CreateMasterScienceFromScienceImages(ByVal ScienceImages As List(Of String), ByVal ReferenceFileName As String, ByVal ProcessedFitsFolder As String) As String
        Call WaitCursor(True)
        PhotoRT.WriteStatus(Me, "Creating Master science image of " & ReferenceFileName & " using " & ScienceImages.Count.ToString & " science images ...", False, 2)
        Dim FitsImageset As New MyFITS.FITSImageSet
        FitsImageset.Load(ScienceImages.ToArray, Nothing, True, True)
        ' e.g. reference M51 with first science file M51_a.fit gives <processed
        ' folder>\M51_master.fit.
        Dim masterImageFilePath As String = ProcessedFitsFolder & "\" & ReferenceFileName & "_master" & Path.GetExtension(ScienceImages(0))

        Dim FITSImage As MyFITS.FITSImage

        ' The same copy, clean and replace as in the simple tab, applied to each image in the set.
        For i As Integer = 0 To ScienceImages.Count - 1
            FITSImage = FitsImageset.Item(i)
            Dim noHotPixelsImage(FITSImage.Image.GetLength(0) - 1, FITSImage.Image.GetLength(1) - 1) As Double
            Array.Copy(FITSImage.Image, noHotPixelsImage, FITSImage.Image.Length)

            ' Remove hot pixels
            noHotPixelsImage = HotPixelRemover.RemoveHotPixels(noHotPixelsImage)
            FITSImage.SetImage(noHotPixelsImage, True, False)
        Next

        ' Image 0 is the rotation target for all the others.
        Dim refImage As MyFITS.FITSImage = FitsImageset.Item(0)

        For i As Integer = 1 To ScienceImages.Count - 1
            Dim derotatedSci As MyFITS.FITSImage = FitsImageset.Item(i)
            ' The derotated array replaces image i; a result that IsSomething rejects aborts the
            ' master with an empty return.
            Dim derotatedImage As Double(,) = ImageRotation.RotateFitsImage(refImage, derotatedSci)
            If IsSomething(derotatedImage) Then
                FitsImageset.Item(i).SetImage(derotatedImage, True, True)
            Else
                PhotoRT.WriteStatus(Me, "Failed to derotate " & derotatedSci.FileName, False, 2)
                Return ""
            End If
        Next

        Dim JDMID As Double
        Dim JD_RA As Double
        Dim JD_DEC As Double
        Dim JDstart As Double
        Dim Exposure As Double
        Dim Expo As Double
        Dim expo_temp As Double
        Dim _ScienceFits As New FitsFile(False)
        ' Timing, pointing, exposure and filter are all taken from the first science file only.
        _ScienceFits.LoadFile(ScienceImages(0), False, "", True, False)
        _ScienceFits.JDStartExp(JDstart)
        _ScienceFits.Exposure(Expo)
        If JD_RA = 0 Then _ScienceFits.RAd(JD_RA)
        If JD_DEC = 0 Then _ScienceFits.DEd(JD_DEC)
        ' The RA value is divided by 15 to turn degrees into hours, e.g. 202.5 becomes 13.5;
        ' colons in both formatted strings are replaced by spaces for OBJCTRA and OBJCTDEC.
        Dim RA As String = Hours_Double_To_HHMMSS_String(JD_RA / 15, 2).Replace(":", " ")
        Dim DEC As String = Hours_Double_To_HHMMSS_String(JD_DEC, 2).Replace(":", " ")
        JDMID += JDstart
        Exposure += Expo

        Dim MasterFITSImage As New MyFITS.FITSImage(masterImageFilePath, True)
        
        ' Registration to image 0 with bilinear interpolation runs before summing, so Sum adds
        ' aligned pixels.
        FitsImageset.Register(0, "bilinear", True, False)
        Dim num As Integer = 1
        ' The summed image becomes the master's pixels; num then holds the image count used for
        ' the exposure below.
        MasterFITSImage.SetImage(FitsImageset.Sum(True, False).Image, True, True)
        num = ScienceImages.Count
        ' Headers are gathered from the set first, so the keys set below are written after them.
        FitsImageset.GatherHeaders(MasterFITSImage)

        ' Records the software name and version under PHOTOMSW.
        MasterFITSImage.Header.SetKey("PHOTOMSW", "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion(), True, -1)

        MasterFITSImage.Header.AddKey("HISTORY", " ", "Sum of " & ScienceImages.Count & " stacked images", -1)

        _ScienceFits.RAd(JD_RA)
        _ScienceFits.DEd(JD_DEC)
        ' JD and DATE-OBS are set only when the start time read from the first file is positive.
        If JDMID > 0 Then
            MasterFITSImage.Header.SetKey("JD", JDMID.ToString, True, -1)
            MasterFITSImage.Header.SetKey("DATE-OBS", DateFromJD(JDMID).ToString("yyyy-MM-ddTHH:mm:ss.fff"), True, -1)
        End If
        MasterFITSImage.Header.SetKey("OBJCTRA", RA, True, -1)
        MasterFITSImage.Header.SetKey("OBJCTDEC", DEC, True, -1)

        Dim mImageMathForm As New ImageMathForm
        ImageMathForm.CopyEssentialKeywords(_ScienceFits.MyFitsImage, MasterFITSImage, False)

        ' Correct exposure time
        If _ScienceFits.Exposure(expo_temp) Then
            ' The first file's exposure times the image count, e.g. 4 frames of 30 s give EXPOSURE
            ' 120; skipped when the first file reports no exposure.
            expo_temp *= num
            MasterFITSImage.Header.SetKey("EXPOSURE", expo_temp.ToString, True, -1)
        End If

        Dim filt As String = ""
        ' FILTER is copied only when the first file reports one.
        If _ScienceFits.Filter(filt) Then
            MasterFITSImage.Header.SetKey("FILTER", filt, True, -1)
        End If

        ' The helper file is released before the master is written.
        _ScienceFits.Dispose()
        _ScienceFits = Nothing
        
        FitsImage_WriteImage(PhotoRT.PM, MasterFITSImage, 0, masterImageFilePath)

        Return masterImageFilePath

    End Function

    ''' <summary>
    ''' The field takes whatever the selector returns; the text box and the persisted settings are
    ''' updated only for a non-empty path.
    ''' </summary>
    Private Sub ReferenceImagesFolder_Btn_Click(sender As Object, e As EventArgs) Handles ReferenceImagesFolder_Btn.Click

        ReferenceFitsFolder = MyFolderSelector("Select folder with Reference images")
        If IsSomething(ReferenceFitsFolder) AndAlso ReferenceFitsFolder <> "" Then
            ReferenceImagesFolder_TB.Text = ReferenceFitsFolder
            ReferenceImagesFolder_TB.SelectionStart = ReferenceImagesFolder_TB.Text.Length
            ReferenceImagesFolder_TB.ScrollToCaret()
            Call SaveSettingsToPersistentMemory()
        End If

    End Sub

    Private Sub ScienceImagesFolder_Btn_Click(sender As Object, e As EventArgs) Handles ScienceImagesFolder_Btn.Click

        ScienceFitsFolder = MyFolderSelector("Select folder with Science images")
        If IsSomething(ScienceFitsFolder) AndAlso ScienceFitsFolder <> "" Then
            ScienceImagesFolder_TB.Text = ScienceFitsFolder
            ScienceImagesFolder_TB.SelectionStart = ScienceImagesFolder_TB.Text.Length
            ScienceImagesFolder_TB.ScrollToCaret()
            Call SaveSettingsToPersistentMemory()
        End If

    End Sub

    Private Sub ProcessedImagesFolder_Btn_Click(sender As Object, e As EventArgs) Handles ProcessedImagesFolder_Btn.Click

        ProcessedFitsFolder = MyFolderSelector("Select folder to store Processed images")
        If IsSomething(ProcessedFitsFolder) AndAlso ProcessedFitsFolder <> "" Then
            ProcessedImagesFolder_TB.Text = ProcessedFitsFolder
            ProcessedImagesFolder_TB.SelectionStart = ProcessedImagesFolder_TB.Text.Length
            ProcessedImagesFolder_TB.ScrollToCaret()
            Call SaveSettingsToPersistentMemory()
        End If

    End Sub

    Private Sub CancelAdvanced_Btn_Click(sender As Object, e As EventArgs) Handles CancelAdvanced_Btn.Click

    End Sub

    Private Sub OpenImageSet_Btn_Click(sender As Object, e As EventArgs) Handles OpenImageSet_Btn.Click

    End Sub

    Private Sub CloseImageSet_Btn_Click(sender As Object, e As EventArgs) Handles CloseImageSet_Btn.Click

    End Sub

    ''' <summary>
    ''' Restores saved settings and tooltips while FormLoaded is False, so the change events raised
    ''' while filling controls skip saving; otherwise setting KernelRadius_UD.Value would persist
    ''' while SpatialOrder still held 0. Under On Error Resume Next, an error inside
    ''' ReadSettingsFromPersistentMemory abandons the rest of that read, but the tooltips are still
    ''' set and FormLoaded still becomes True.
    ''' </summary>
    Sub Initialize()

        On Error Resume Next

        FormLoaded = False

        Call ReadSettingsFromPersistentMemory()

        Call SetToolTips()
        
        FormLoaded = True

        Call PhotoRT.ExtendedBringToFront(Me)

    End Sub

    ''' <summary>
    ''' One ToolTip covers the three parameter labels; the delays are in milliseconds, and
    ''' ShowAlways lets tips appear even when the form is inactive.
    ''' </summary>
    Sub SetToolTips()

        Dim ToolTip1 As New System.Windows.Forms.ToolTip()
        ToolTip1.AutoPopDelay = 15000 ' Keep displaying for 15 seconds 
        ToolTip1.InitialDelay = 500
        ToolTip1.ReshowDelay = 200
        ToolTip1.ShowAlways = True

        ToolTip1.SetToolTip(KernelRadius_Lbl, " The kernel radius should be at least 2 to 3 times the FWHM of the worst-seeing image " & vbNewLine _
& " in Science images. If your radius is too small, Phoranso won't be able to properly " & vbNewLine _
& " distribute the flux of a sharp PSF out to match a degraded PSF, leaving severe " & vbNewLine _
& " dipole artifacts around subtracted stars. If it is too large, computation slows down " & vbNewLine _
& " dramatically, and you introduce unnecessary noise into the kernel. A default of 10 pixels " & vbNewLine _
& " is a safe starting point for typical pixel scales. ")

        ToolTip1.SetToolTip(BackgroundOrder_Lbl, " Default is 1: a flat linear gradient across the region. If your images have complex stray light, " & vbNewLine _
& " moon glow, or severe vignetting differences, you may want to increase this to 2 or 3 to allow a " & vbNewLine _
& " more flexible background matching during subtraction. ")

        ToolTip1.SetToolTip(SpatialVariationOrder_Lbl, " The default is 2 (quadratic variation across the region). This is highly reasonable for " & vbNewLine _
& " most standard CCD/CMOS fields of view where the optical PSF varies smoothly from the " & vbNewLine _
& " center to the edges of the chip. ")

    End Sub

    ''' <summary>
    ''' Same pattern as the folder buttons: the field takes the selector's result, and the box and
    ''' settings change only for a non-empty path.
    ''' </summary>
    Private Sub ReferenceImage_Btn_Click(sender As Object, e As EventArgs) Handles ReferenceImage_Btn.Click

        ReferenceFitsPath = MyFileSelector(False, "", "Select Reference image", True, "")
        If IsSomething(ReferenceFitsPath) AndAlso ReferenceFitsPath <> "" Then
            ReferenceImage_TB.Text = ReferenceFitsPath
            ReferenceImage_TB.SelectionStart = ReferenceImage_TB.Text.Length
            ReferenceImage_TB.ScrollToCaret()
            Call SaveSettingsToPersistentMemory()
        End If
    End Sub

    Private Sub ScienceImage_Btn_Click(sender As Object, e As EventArgs) Handles ScienceImage_Btn.Click

        ScienceFitsPath = MyFileSelector(False, "", "Select Science image", True, "")
        If IsSomething(ScienceFitsPath) AndAlso ScienceFitsPath <> "" Then
            ScienceImage_TB.Text = ScienceFitsPath
            ScienceImage_TB.SelectionStart = ScienceImage_TB.Text.Length
            ScienceImage_TB.ScrollToCaret()
            Call SaveSettingsToPersistentMemory()
        End If

    End Sub

    Private Sub Cancel_Btn_Click(sender As Object, e As EventArgs) Handles Cancel_Btn.Click

    End Sub

    ''' <summary>
    ''' Each checkbox and up-down control mirrors its value into the field and persists at once;
    ''' during a restore, FormLoaded being False suppresses the save.
    ''' </summary>
    Private Sub OpenReferenceImage_CB_CheckedChanged(sender As Object, e As EventArgs) Handles OpenReferenceImage_CB.CheckedChanged
        OpenReferenceImage = OpenReferenceImage_CB.Checked
        Call SaveSettingsToPersistentMemory()
    End Sub

    Private Sub OpenScienceImage_CB_CheckedChanged(sender As Object, e As EventArgs) Handles OpenScienceImage_CB.CheckedChanged
        OpenScienceImage = OpenScienceImage_CB.Checked
        Call SaveSettingsToPersistentMemory()
    End Sub

    Private Sub OpenWarpedImage_CB_CheckedChanged(sender As Object, e As EventArgs) Handles OpenWarpedImage_CB.CheckedChanged
        OpenWarpedImage = OpenWarpedImage_CB.Checked
        Call SaveSettingsToPersistentMemory()
    End Sub

    Private Sub OpenSubtractedImage_CB_CheckedChanged(sender As Object, e As EventArgs) Handles OpenSubtractedImage_CB.CheckedChanged
        OpenSubtractedImage = OpenSubtractedImage_CB.Checked
        Call SaveSettingsToPersistentMemory()
    End Sub

    Private Sub KernelRadius_UD_ValueChanged(sender As Object, e As EventArgs) Handles KernelRadius_UD.ValueChanged
        ' CInt converts the control's Decimal value to the Integer passed to SubtractImages.
        KernelRadius = CInt(KernelRadius_UD.Value)
        Call SaveSettingsToPersistentMemory()
    End Sub

    Private Sub SpatialOrder_UD_ValueChanged(sender As Object, e As EventArgs) Handles SpatialOrder_UD.ValueChanged
        SpatialOrder = CInt(SpatialOrder_UD.Value)
        Call SaveSettingsToPersistentMemory()
    End Sub

    Private Sub BackgroundOrder_UD_ValueChanged(sender As Object, e As EventArgs) Handles BackgroundOrder_UD.ValueChanged
        BackgroundOrder = CInt(BackgroundOrder_UD.Value)
        Call SaveSettingsToPersistentMemory()
    End Sub

    ''' <summary>
    ''' Saving is skipped without a selected tab because SaveSettingsToPersistentMemory reads
    ''' SelectedTab.Name. AcceptButton follows the tab, so Enter runs the visible tab's Process
    ''' button: index 0 is simple, index 1 is advanced.
    ''' </summary>
    Private Sub DetectTransients_TC_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DetectTransients_TC.SelectedIndexChanged
        If (Not (DetectTransients_TC.SelectedTab Is Nothing)) Then
            Call SaveSettingsToPersistentMemory()
        End If
        Select Case DetectTransients_TC.SelectedIndex
            Case 0
                AcceptButton = ProcessSimple_Btn
            Case 1
                AcceptButton = ProcessAdvanced_Btn
        End Select

    End Sub

    ''' <summary>
    ''' Copies the active tab's name and every field into the DetectTransientsForm section of
    ''' persistent memory and writes it to file on each call; it does nothing until FormLoaded is
    ''' True.
    ''' </summary>
    Private Sub SaveSettingsToPersistentMemory()

        If FormLoaded = False Then Exit Sub

        PhotoRT.PM.DetectTransientsForm.ActiveTabName = DetectTransients_TC.SelectedTab.Name
        PhotoRT.PM.DetectTransientsForm.ReferenceFitsPath = ReferenceFitsPath
        PhotoRT.PM.DetectTransientsForm.ScienceFitsPath = ScienceFitsPath
        PhotoRT.PM.DetectTransientsForm.ReferenceFitsFolder = ReferenceFitsFolder
        PhotoRT.PM.DetectTransientsForm.ScienceFitsFolder = ScienceFitsFolder
        PhotoRT.PM.DetectTransientsForm.ProcessedFitsFolder = ProcessedFitsFolder
        PhotoRT.PM.DetectTransientsForm.OpenReferenceImage = OpenReferenceImage
        PhotoRT.PM.DetectTransientsForm.OpenScienceImage = OpenScienceImage
        PhotoRT.PM.DetectTransientsForm.OpenWarpedImage = OpenWarpedImage
        PhotoRT.PM.DetectTransientsForm.OpenSubtractedImage = OpenSubtractedImage
        PhotoRT.PM.DetectTransientsForm.KernelRadius = KernelRadius
        PhotoRT.PM.DetectTransientsForm.SpatialOrder = SpatialOrder
        PhotoRT.PM.DetectTransientsForm.BackgroundOrder = BackgroundOrder

        PhotoRT.PM.WriteMemoryToFile(False)

    End Sub

    ''' <summary>
    ''' The tab is restored by name only when a page with that name exists; otherwise the current
    ''' tab stays selected. Paths and numbers go from memory into fields and then into controls,
    ''' while checkbox fields are read back from the controls after they are set.
    ''' </summary>
    Private Sub ReadSettingsFromPersistentMemory()

        If DetectTransients_TC.TabPages.ContainsKey(PhotoRT.PM.DetectTransientsForm.ActiveTabName) Then
            DetectTransients_TC.SelectedTab = DetectTransients_TC.TabPages(PhotoRT.PM.DetectTransientsForm.ActiveTabName)
            Select Case DetectTransients_TC.SelectedIndex
                Case 0
                    AcceptButton = ProcessSimple_Btn
                Case 1
                    AcceptButton = ProcessAdvanced_Btn
            End Select
        End If

        ReferenceFitsPath = PhotoRT.PM.DetectTransientsForm.ReferenceFitsPath
        ReferenceImage_TB.Text = ReferenceFitsPath

        ScienceFitsPath = PhotoRT.PM.DetectTransientsForm.ScienceFitsPath
        ScienceImage_TB.Text = ScienceFitsPath

        ReferenceFitsFolder = PhotoRT.PM.DetectTransientsForm.ReferenceFitsFolder
        ReferenceImagesFolder_TB.Text = ReferenceFitsFolder

        ScienceFitsFolder = PhotoRT.PM.DetectTransientsForm.ScienceFitsFolder
        ScienceImagesFolder_TB.Text = ScienceFitsFolder

        ProcessedFitsFolder = PhotoRT.PM.DetectTransientsForm.ProcessedFitsFolder
        ProcessedImagesFolder_TB.Text = ProcessedFitsFolder

        OpenReferenceImage_CB.Checked = PhotoRT.PM.DetectTransientsForm.OpenReferenceImage
        OpenReferenceImage = OpenReferenceImage_CB.Checked
        OpenScienceImage_CB.Checked = PhotoRT.PM.DetectTransientsForm.OpenScienceImage
        OpenScienceImage = OpenScienceImage_CB.Checked
        OpenWarpedImage_CB.Checked = PhotoRT.PM.DetectTransientsForm.OpenWarpedImage
        OpenWarpedImage = OpenWarpedImage_CB.Checked
        OpenSubtractedImage_CB.Checked = PhotoRT.PM.DetectTransientsForm.OpenSubtractedImage
        OpenSubtractedImage = OpenSubtractedImage_CB.Checked

        KernelRadius = PhotoRT.PM.DetectTransientsForm.KernelRadius
        ' Assigning a value outside the control's Minimum to Maximum range throws, and under
        ' Initialize's error handling that ends the restore at this point.
        KernelRadius_UD.Value = KernelRadius
        SpatialOrder = PhotoRT.PM.DetectTransientsForm.SpatialOrder
        SpatialOrder_UD.Value = SpatialOrder
        BackgroundOrder = PhotoRT.PM.DetectTransientsForm.BackgroundOrder
        BackgroundOrder_UD.Value = BackgroundOrder

    End Sub

End Class
