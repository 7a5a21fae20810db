' Combines a group of FITS images into one output file and bins selected FITS images one by one,
' alongside handlers that keep form controls and stored calibration settings in step. ProcessFiles
' loads the given files into an image set and can normalize, remove hot pixels and derotate them.
' When stacking it registers them, then combines them with the chosen operator, fills the header
' with timing and coordinates, and writes the result under a name built from the operator and a
' four-digit counter. It checks an abort flag after short waits and returns an empty string on
' abort or on any exception, so callers must treat "" as no output. The binning handlers keep a
' list box of file paths, and the calculate handler writes one binned copy per entry beside its
' source. Option Compare Text makes the string comparisons case-insensitive, so the operator names
' in the Select Case blocks match regardless of letter case.
Option Compare Text

Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports MyFITS

Partial Public Class ImageMathForm
    Inherits System.Windows.Forms.Form

#Region "                 3) Advanced Folder processing                                           "

    ''' <summary>
    ''' Returns the full path of the written combined file, or "" when aborted or when anything
    ''' throws.
    ''' </summary>
    Private Function ProcessFiles(FileNames() As String) As String

        ' JD and Exposure collect per-file header values and become averages for every operator
        ' but Sum; RA and Dec stay zero until a file supplies a non-zero value.
        Dim JD As Double
        Dim Exposure As Double
        Dim RA As Double
        Dim Dec As Double

        Try

            Base.WaitCursor(True)
            ' Each short wait is followed by an abort check, and returning "" at any of these
            ' points means no file is written.
            Base.Wait(0.1, False)
            If AdvancedFolder_Aborted Then Return ""

            Dim MathImages As New MyFITS.FITSImageSet

            ' Loads every file into the set; later loops assume MathImages.Item(i) belongs to
            ' FileNames(i).
            MathImages.Load(FileNames, Nothing, True, True)

            ' Builds the output name from folder, base name and operator part. For example, folder
            ' "out", base name "M42", operator Mean, not stacking and counter 3 give
            ' "out\M42_Image_Mean_0003.fit". An operator that matches none of the four cases adds
            ' nothing here.
            Dim FileName As String = AdvancedFolder_DestinationFolder_TB.Text & "\" & AdvancedFolder_CombinedFileName_TB.Text & "_"
            If AdvancedFolder_Stack_CB.Checked Then
                ' Next controls FileName
                Select Case AdvancedFolder_MathOperator_CB.SelectedItem
                    Case "Sum"
                        FileName = FileName & "StackedImage_Sum"
                    Case "Mean"
                        FileName = FileName & "StackedImage_Mean"
                    Case "Median"
                        FileName = FileName & "StackedImage_Median"
                    Case "Sigma Mean"
                        FileName = FileName & "StackedImage_SigmaMean"
                End Select
            Else
                ' Next controls FileName
                Select Case AdvancedFolder_MathOperator_CB.SelectedItem
                    Case "Sum"
                        FileName = FileName & "Image_Sum"
                    Case "Mean"
                        FileName = FileName & "Image_Mean"
                    Case "Median"
                        FileName = FileName & "Image_Median"
                    Case "Sigma Mean"
                        FileName = FileName & "Image_SigmaMean"
                End Select
            End If

            Base.Wait(0.1, False)
            If AdvancedFolder_Aborted Then Return ""

            ' Normalization applies only to Mean and Median, and the name then gets "_Normalized_"
            ' before the counter. Each image is divided by its own mean or median, so a pixel of
            ' 200 in an image whose median is 100 becomes 2.0.
            If AdvancedFolder_Normalize_CB.Checked AndAlso (AdvancedFolder_MathOperator_CB.SelectedItem = "Mean" OrElse AdvancedFolder_MathOperator_CB.SelectedItem = "Median") Then
                FileName = FileName & "_Normalized_" & ToPaddedString(AdvancedFolder_FileCounter) & ".fit"
                ' Normalize the image to their Mean or Median
                For i As Integer = 0 To FileNames.Count - 1
                    Dim Img As MyFITS.FITSImage = MathImages.Item(i)
                    Select Case AdvancedFolder_MathOperator_CB.SelectedItem
                        Case "Mean"
                            Img.SetImage(Img / Img.Mean, True, True)
                        Case "Median"
                            Img.SetImage(Img / Img.Median, True, True)
                    End Select
                Next
            Else
                FileName = FileName & "_" & ToPaddedString(AdvancedFolder_FileCounter) & ".fit"
            End If

            ' Copies each image's pixels into a fresh array of the same two dimensions, cleans it
            ' with the hot pixel remover and puts the result back into the image.
            If AdvancedFolder_RemoveHotPixels_CB.Checked Then
                For i As Integer = 0 To FileNames.Count - 1
                    Dim Img As MyFITS.FITSImage = MathImages.Item(i)
                    Dim Pixels(Img.Image.GetLength(0) - 1, Img.Image.GetLength(1) - 1) As Double

                    Array.Copy(Img.Image, Pixels, Img.Image.Length)
                    Pixels = HotPixelRemover.RemoveHotPixels(Pixels)

                    Img.SetImage(Pixels, True, False)
                Next
            End If

            JD = 0.0
            Exposure = 0.0

            Base.Wait(0.1, False)
            If AdvancedFolder_Aborted Then Return ""

            ' Reads timing and coordinates from the files on disk rather than from MathImages. For
            ' Sum only the first file is read, so JD and Exposure hold that file's values;
            ' otherwise they are averaged below, e.g. exposures 30, 60 and 90 s give 60 s.
            For Each CurrentFile As String In FileNames
                Dim fitsfile As New FitsFile(False)
                fitsfile.LoadFile(CurrentFile, False, "", True, False)
                Dim JD_StartImage As Double
                Dim Exp As Double

                fitsfile.JDStartExp(JD_StartImage)
                fitsfile.Exposure(Exp)
                ' RA and Dec are read only while still zero, so the first file that gives a
                ' non-zero value sets them.
                If RA = 0 Then fitsfile.RAd(RA)
                If Dec = 0 Then fitsfile.DEd(Dec)

                JD += JD_StartImage
                Exposure += Exp

                fitsfile.Dispose()
                ' just do the first file when summing the exposure times
                If AdvancedFolder_MathOperator_CB.SelectedItem = "Sum" Then Exit For
            Next
            ' Sum skips this division because the loop above stopped after one file.
            If AdvancedFolder_MathOperator_CB.SelectedItem <> "Sum" Then
                JD /= FileNames.Count
                Exposure /= FileNames.Count
            End If
            ' RA in degrees is divided by 15 to give hours, e.g. 90° becomes 6 h. Dec goes through
            ' the same formatter without division, and colons become spaces in both strings.
            Dim RAh As String = Base.Hours_Double_To_HHMMSS_String(RA / 15, 2).Replace(":", " ")
            Dim DecD As String = Base.Hours_Double_To_HHMMSS_String(Dec, 2).Replace(":", " ")

            ' Derotation runs only when stacking. Image 0 is the reference, and an image that
            ' fails to derotate is logged and left as loaded while the rest continue.
            If AdvancedFolder_Stack_CB.Checked AndAlso AdvancedFolder_Derotate_CB.Checked Then
                ' derotate
                Dim BaseImage As MyFITS.FITSImage = MathImages.Item(0)
                For i As Integer = 1 To FileNames.Count - 1
                    Dim MovingImage As MyFITS.FITSImage = MathImages.Item(i)
                    Dim RotatedImage(,) As Double = ImageRotation.RotateFitsImage(BaseImage, MovingImage)
                    If IsSomething(RotatedImage) Then
                        MathImages.Item(i).SetImage(RotatedImage, True, True)
                    Else
                        PhotoRT.WriteStatus(Me, "Failed to derotate " & MovingImage.FileName, False, 3)
                        Logger.Log(Logger.LogType.ErrorM, "Failed to derotate " & MovingImage.FileName, Nothing)
                    End If
                Next
            End If

            Base.WaitCursor(True)

            Dim CombinedImage As New MyFITS.FITSImage(FileName, True)

            If AdvancedFolder_Stack_CB.Checked Then
                ' Registration against image 0 with bilinear interpolation is done only when
                ' stacking, before the images are combined.
                MathImages.Register(0, "bilinear", True, False)
                Base.Wait(0.1, False)
                If AdvancedFolder_Aborted Then Return ""
            End If

            ' For Sum the first file's EXPOSURE is later multiplied by the image count, e.g. 5
            ' images of 30 s give 150 s; other operators keep the single exposure.
            Dim ExposureFactor As Integer = 1
            Select Case AdvancedFolder_MathOperator_CB.SelectedItem
                Case "Sum"
                    CombinedImage.SetImage(MathImages.Sum(True, False).Image, True, True)
                    ExposureFactor = FileNames.Count
                Case "Mean"
                    CombinedImage.SetImage(MathImages.Mean(True, False).Image, True, True)
                Case "Median"
                    CombinedImage.SetImage(MathImages.Median(True, False, Nothing).Image, True, True)
                Case "Sigma Mean"
                    ' CDbl throws on non-numeric sigma text, which lands in the Catch and returns
                    ' ""; the sigma box's Leave handler resets such text to 3.0.
                    CombinedImage.SetImage(MathImages.MeanClipped(True, CDbl(AdvancedFolder_SigmaValue_TB.Text), False).Image, True, True)
            End Select

            Base.Wait(0.1, False)
            If AdvancedFolder_Aborted Then Return ""

            ' Gathered headers come first so that the keys set afterwards replace any gathered
            ' values.
            MathImages.GatherHeaders(CombinedImage)
            CombinedImage.Header.SetKey("PHOTOMSW", "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion(), True, -1)
            If AdvancedFolder_Stack_CB.Checked Then
                CombinedImage.Header.AddKey("HISTORY", " ", AdvancedFolder_MathOperator_CB.SelectedItem + " of " + FileNames.Count.ToString + " stacked images", -1)
            Else
                CombinedImage.Header.AddKey("HISTORY", " ", AdvancedFolder_MathOperator_CB.SelectedItem + " of " + FileNames.Count.ToString + " images", -1)
            End If
            ' JD and DATE-OBS are written only for a positive JD. A failed date conversion is
            ' swallowed, so DATE-OBS is simply not set by this step.
            If JD > 0 Then
                CombinedImage.Header.SetKey("JD", JD.ToString, True, -1)
                Try
                    CombinedImage.Header.SetKey("DATE-OBS", Base.DateFromJD(JD).ToString("yyyy-MM-ddTHH:mm:ss.fff"), True, -1)
                Catch ex As Exception

                End Try
            End If
            CombinedImage.Header.SetKey("OBJCTRA", RAh, True, -1)
            CombinedImage.Header.SetKey("OBJCTDEC", DecD, True, -1)

            ' The first file is reopened to copy essential keywords, its exposure scaled by
            ' ExposureFactor, and its filter into the combined header.
            Dim fitsfile1 As New FitsFile(False)
            Dim ErrMessage As String
            fitsfile1.LoadFile(FileNames(0), False, ErrMessage, True, False)
            CopyEssentialKeywords(fitsfile1.MyFitsImage, CombinedImage, False)          ' transfer needed keywords to new file
            Dim ExposureTime As Double
            If fitsfile1.Exposure(ExposureTime) Then
                ExposureTime *= ExposureFactor
                CombinedImage.Header.SetKey("EXPOSURE", ExposureTime.ToString, True, -1)
            End If
            Dim Filter As String
            If fitsfile1.Filter(Filter) Then
                CombinedImage.Header.SetKey("FILTER", Filter, True, -1)
            End If
            fitsfile1.Dispose()
            fitsfile1 = Nothing

            ' Writes the combined image to FileName.
            Base.FitsImage_WriteImage(PhotoRT.PM, CombinedImage, 0, FileName)
            Base.Wait(0.1, False)
            Base.WaitCursor(False)

            ' An abort noticed here still returns "" even though the file has already been
            ' written.
            If AdvancedFolder_Aborted Then Return ""

            Return FileName

        Catch ex As Exception
            ' Any exception during combining reports to the status line and the log and returns
            ' "", with the wait cursor reset.
            PhotoRT.WriteStatus(Me, "ImageMathForm - AdvancedFolder_Calculate_Btn failed: " & ex.Message, False, 3)
            Logger.Log(Logger.LogType.ErrorM, "ImageMathForm - AdvancedFolder_Calculate_Btn failed: " & ex.Message, Nothing)
            Base.WaitCursor(False)
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Pads the counter to at least four digits, e.g. 7 gives "0007"; 12345 stays "12345".
    ''' </summary>
    Private Function ToPaddedString(N As Integer) As String
        Return N.ToString("D4")
    End Function

#End Region

#Region "                 4) Binning                                           "

    ' Add files or add open images to list of selected files
    Private Sub Binning_AddFiles_Btn_Click(sender As Object, e As EventArgs) Handles Binning_AddFiles_Btn.Click

        Try
            ' A Nothing result means the selector returned no files. Each chosen file is also
            ' recorded in the recent-files list and as the last used file and folder, and
            ' duplicates in the list box are not filtered.
            Dim SelectedFiles() As String = Base.MyFileSelector(True, "", "", False, "")

            If IsNothing(SelectedFiles) Then Exit Sub

            For Each file As String In SelectedFiles
                PhotoRT.MRUFileList.AddFile(file)
                PhotoRT.PM.MainLevel.LatestOpenFileCalibrateFiles = file
                PhotoRT.PM.MainLevel.LatestOpenPathCalibrateFiles = Path.GetDirectoryName(file)

                Binning_SelectedFiles_LB.Items.Add(file)                         ' add file to the LIST box
            Next

            PhotoRT.WriteStatus(Me, "Select the required Binning operator and press the Calculate button. This will create a new binned image for each selected image", False, 2)
            Me.BringToFront()
        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "ImageMathForm - Binning_AddFiles_Btn_Click failed: " & ex.Message, Nothing)
        End Try

    End Sub

    ' Add  opened images from the Watch/open ID card list
    Private Sub Binning_OpenImages_Btn_Click(sender As Object, e As EventArgs) Handles Binning_AddOpenImages_Btn.Click

        Try
            Dim ID As IDCardForm

            ' At least one open image form is needed; each form adds the file name of its loaded
            ' FITS file.
            If PhotoRT.ListOfIDCardForms.Count = 0 Then
                MsgBox("You first have to open FITS images, using File -> Open FITS file, before you can add them to the Selected files list", MsgBoxStyle.Exclamation, "Warning")
                Exit Sub
            End If

            For Each ID In PhotoRT.ListOfIDCardForms
                Binning_SelectedFiles_LB.Items.Add(ID.FitsFile.FileName)
            Next

            PhotoRT.WriteStatus(Me, "Select the required Binning operator and press the Calculate button. This will create a new binned image for each selected image", False, 2)
            Me.BringToFront()
        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "ImageMathForm - Binning_OpenImages_Btn_Click failed: " & ex.Message, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Puts the binned file beside its source. For example, "dir\star.fit" with a selected item of
    ''' "2x2" and sum mode gives "dir\star_bin2x2_sum.fit"; the suffix must stay in step with
    ''' GetBinnedImageNameSuffix.
    ''' </summary>
    Private Function GetBinnedImageName(mFilePath As String) As String
        Dim n As String = Base.RemoveFileExtension(Base.ExtractFileNameFromPath(mFilePath)) + "_bin" + BinningMethod_CB.SelectedItem
        If BinningSum_RB.Checked Then
            n += "_sum"
        Else
            n += "_mean"
        End If
        n += Path.GetExtension(mFilePath)
        n = Base.ExtractPathFromFileName(mFilePath) + "\" + n
        Return n
    End Function

    ''' <summary>
    ''' Gives the same suffix as GetBinnedImageName without path or extension, for the closing
    ''' status message.
    ''' </summary>
    Private Function GetBinnedImageNameSuffix() As String
        Dim n As String = "_bin" + BinningMethod_CB.SelectedItem
        If BinningSum_RB.Checked Then
            n += "_sum"
        Else
            n += "_mean"
        End If
        Return n
    End Function

    Private Sub Binning_Calculate_Btn_Click(sender As Object, e As EventArgs) Handles Binning_Calculate_Btn.Click

        Try
            If Binning_SelectedFiles_LB.Items.Count = 0 Then
                MsgBox("You first have to Add files or Add open images, before you can start a calculation", MsgBoxStyle.Exclamation, "Warning")
                Exit Sub
            End If

            Base.WaitCursor(True)

            PhotoRT.WriteStatus(Me, "Binning started ...", False, 2)
            ' Handles each listed file in turn; an exception on any file skips all remaining files
            ' and goes to the Catch below.
            For Each item As Object In Binning_SelectedFiles_LB.Items
                Dim filename As String = item.ToString
                Dim newfilename As String = GetBinnedImageName(filename)
                Dim aFITSImage As New MyFITS.FITSImage(newfilename, True)

                Dim ff As New FitsFile(False)
                If Not ff.LoadFile(filename, False, "", True, False) Then
                    Throw New Exception("Could not load file " + item)
                End If
                ' transfer header to new image
                aFITSImage.Header = ff.MyFitsImage.Header
                ' bin the image
                Dim BinXY As Integer = Strings.Left(BinningMethod_CB.SelectedItem, 1)
                ' The binning factor is the first character of the selected item, converted
                ' implicitly to an integer, e.g. "3x3" gives 3. The same factor is used on both
                ' axes, and Bin adds the pixels in each block while BinAverage averages them.
                If BinningSum_RB.Checked Then
                    aFITSImage.SetImage(MyFITS.MyMath.Bin(ff.MyFitsImage.Image, BinXY, BinXY, True), True, True)
                Else
                    aFITSImage.SetImage(MyFITS.MyMath.BinAverage(ff.MyFitsImage.Image, BinXY, BinXY, True), True, True)
                End If
                ' WCS data is copied and scaled to the binned grid. Invalid WCS in a source file
                ' throws and stops the batch.
                If ff.HasWCSInfo Then
                    If Not ff.PopulateWCSheader() Then Throw New Exception("Invalid WCS info in file " + item)
                    aFITSImage.WCS.CopyFrom(ff.MyFitsImage.WCS)
                    aFITSImage.WCS.Bin(BinXY, ff.MyFitsImage.Header)
                End If

                ' The X values are multiplied by the factor and written to both X and Y keys. For
                ' example, XBINNING 1 and XPIXSZ 3.76 with a factor of 2 become 2 and 7.52.
                Dim xbin As Integer = ff.GetKeyValue("XBINNING")
                Dim xpsz As Double = ff.GetKeyValue("XPIXSZ")
                xbin *= BinXY
                xpsz *= BinXY
                aFITSImage.Header.SetKey("XBINNING", xbin.ToString, True, -1)
                aFITSImage.Header.SetKey("YBINNING", xbin.ToString, True, -1)
                aFITSImage.Header.SetKey("XPIXSZ", xpsz.ToString, True, -1)
                aFITSImage.Header.SetKey("YPIXSZ", xpsz.ToString, True, -1)
                CopyEssentialKeywords(ff.MyFitsImage, aFITSImage, True)
                Dim BpP As Integer = GetBitPixForNumber(aFITSImage.Max)
                aFITSImage.Header.SetKey("PHOTOMSW", "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion(), True, -1)
                Dim s As String = " average"
                If BinningSum_RB.Checked Then
                    s = " sum"
                End If
                aFITSImage.Header.AddKey("HISTORY", " ", BinningMethod_CB.SelectedItem + s + " binning", -1)

                ' Writes under the suffixed name, then disposes the source file.
                Base.FitsImage_WriteImage(PhotoRT.PM, aFITSImage, 0, newfilename)
                ff.Dispose()

                PhotoRT.WriteStatus(Me, "Binning completed of file " + Base.ExtractFileNameFromPath(filename), False, 2)
            Next

            PhotoRT.WriteStatus(Me, "Binning completed. Binned images written to file with suffix  " + GetBinnedImageNameSuffix(), False, 2)
            Me.BringToFront()
            ' The wait cursor is reset both here and in the Catch, so a failed batch does not
            ' leave it showing.
            Base.WaitCursor(False)
        Catch ex As Exception
            PhotoRT.WriteStatus(Me, "ImageMathForm - Binning_Calculate_Btn_Click failed: " & ex.Message, False, 2)
            Logger.Log(Logger.LogType.ErrorM, "ImageMathForm - Binning_Calculate_Btn_Click failed: " & ex.Message, Nothing)
            Base.WaitCursor(False)
        End Try

    End Sub

    Private Sub Binning_RemoveImage_Btn_Click(sender As Object, e As EventArgs) Handles Binning_RemoveImage_Btn.Click

        Try
            If Binning_SelectedFiles_LB.SelectedItems.Count > 0 Then
                ' Removes selected items from the end backwards, because each removal shrinks
                ' SelectedItems and a forward index would skip entries.
                For i = Binning_SelectedFiles_LB.SelectedItems.Count - 1 To 0 Step -1
                    Binning_SelectedFiles_LB.Items.Remove(Binning_SelectedFiles_LB.SelectedItems(i))
                Next
            End If
        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "ImageMathForm - Binning_RemoveImage_Btn_Click failed: " & ex.Message, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Sigma controls are enabled only for Sigma Mean and normalization only for Mean and Median,
    ''' matching what the combining code honours.
    ''' </summary>
    Private Sub MathMethod_CB_SelectedIndexChanged(sender As Object, e As EventArgs) Handles MathMethod_CB.SelectedIndexChanged

        Try
            Select Case MathMethod_CB.SelectedItem
                Case "Sum"
                    Sigma1_Lbl.Enabled = False
                    Sigma2_Lbl.Enabled = False
                    SigmaValue_TB.Enabled = False
                    Normalize_CB.Enabled = False
                Case "Mean"
                    Sigma1_Lbl.Enabled = False
                    Sigma2_Lbl.Enabled = False
                    SigmaValue_TB.Enabled = False
                    Normalize_CB.Enabled = True
                Case "Median"
                    Sigma1_Lbl.Enabled = False
                    Sigma2_Lbl.Enabled = False
                    SigmaValue_TB.Enabled = False
                    Normalize_CB.Enabled = True
                Case "Sigma Mean"
                    Sigma1_Lbl.Enabled = True
                    Sigma2_Lbl.Enabled = True
                    SigmaValue_TB.Enabled = True
                    Normalize_CB.Enabled = False
            End Select

            ' The setting is stored as an index, so the order of the combo items must not change.
            PhotoRT.PM.Calibration.StandardMathOperator = MathMethod_CB.SelectedIndex
        Catch ex As Exception

        End Try

    End Sub

    Private Sub BinningMethod_CB_SelectedIndexChanged(sender As Object, e As EventArgs) Handles BinningMethod_CB.SelectedIndexChanged
        ' Stores the chosen binning item as an index, which again depends on the item order.
        PhotoRT.PM.Calibration.BinningOperator = BinningMethod_CB.SelectedIndex
    End Sub

    Private Sub SigmaValue_TB_Leave(sender As Object, e As EventArgs) Handles SigmaValue_TB.Leave

        Try
            ' Non-numeric text is replaced by 3.0 before conversion, so the stored sigma is always
            ' a number.
            If Not IsNumeric(SigmaValue_TB.Text) Then SigmaValue_TB.Text = "3.0"
            PhotoRT.PM.Calibration.AdvancedSigmaValue = CDbl(SigmaValue_TB.Text)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Both radio handlers store BinningSum_RB.Checked, so a change to either button records the
    ''' same sum-or-mean choice.
    ''' </summary>
    Private Sub Sum_RB_CheckedChanged(sender As Object, e As EventArgs) Handles BinningSum_RB.CheckedChanged
        PhotoRT.PM.Calibration.BinningPixelCombinationSum = BinningSum_RB.Checked
    End Sub

    Private Sub Average_RB_CheckedChanged(sender As Object, e As EventArgs) Handles BinningAverage_RB.CheckedChanged
        PhotoRT.PM.Calibration.BinningPixelCombinationSum = BinningSum_RB.Checked
    End Sub

#End Region

#Region "                 5)  Advanced Folder                                           "

    ''' <summary>
    ''' Mirrors the enabling rules of the binning-tab operator box for the advanced folder controls
    ''' and stores the operator index.
    ''' </summary>
    Private Sub AdvancedFolder_MathOperator_CB_SelectedIndexChanged(sender As Object, e As EventArgs) Handles AdvancedFolder_MathOperator_CB.SelectedIndexChanged

        Try
            Select Case AdvancedFolder_MathOperator_CB.SelectedItem
                Case "Sum"
                    AdvancedFolder_SigmaLabel1_Lbl.Enabled = False
                    AdvancedFolder_SigmaLabel2_Lbl.Enabled = False
                    AdvancedFolder_SigmaValue_TB.Enabled = False
                    AdvancedFolder_Normalize_CB.Enabled = False
                Case "Mean"
                    AdvancedFolder_SigmaLabel1_Lbl.Enabled = False
                    AdvancedFolder_SigmaLabel2_Lbl.Enabled = False
                    AdvancedFolder_SigmaValue_TB.Enabled = False
                    AdvancedFolder_Normalize_CB.Enabled = True
                Case "Median"
                    AdvancedFolder_SigmaLabel1_Lbl.Enabled = False
                    AdvancedFolder_SigmaLabel2_Lbl.Enabled = False
                    AdvancedFolder_SigmaValue_TB.Enabled = False
                    AdvancedFolder_Normalize_CB.Enabled = True
                Case "Sigma Mean"
                    AdvancedFolder_SigmaLabel1_Lbl.Enabled = True
                    AdvancedFolder_SigmaLabel2_Lbl.Enabled = True
                    AdvancedFolder_SigmaValue_TB.Enabled = True
                    AdvancedFolder_Normalize_CB.Enabled = False
            End Select

            PhotoRT.PM.Calibration.AdvancedFolderMathOperator = AdvancedFolder_MathOperator_CB.SelectedIndex
        Catch ex As Exception
        End Try

    End Sub

    Private Sub AdvancedFolder_SigmaValue_TB_Leave(sender As Object, e As EventArgs) Handles AdvancedFolder_SigmaValue_TB.Leave

        Try
            ' Non-numeric text falls back to 3.0, which keeps the CDbl in ProcessFiles from
            ' failing on the sigma value.
            If Not IsNumeric(AdvancedFolder_SigmaValue_TB.Text) Then AdvancedFolder_SigmaValue_TB.Text = "3.0"
            PhotoRT.PM.Calibration.AdvancedFolderSigmaValue = CDbl(AdvancedFolder_SigmaValue_TB.Text)
        Catch ex As Exception
        End Try

    End Sub

    Private Sub AdvancedFolder_Grouping_UD_ValueChanged(sender As Object, e As EventArgs) Handles AdvancedFolder_Grouping_UD.ValueChanged
        ' Changes made while FormIsLoading is set are not stored.
        If FormIsLoading Then Exit Sub
        PhotoRT.PM.Calibration.AdvancedFolderGrouping = CInt(AdvancedFolder_Grouping_UD.Value)
    End Sub

    Private Sub Normalize_CB_CheckedChanged(sender As Object, e As EventArgs) Handles Normalize_CB.CheckedChanged
        PhotoRT.PM.Calibration.AdvancedNormalize = Normalize_CB.Checked
    End Sub

    ''' <summary>
    ''' Derotation depends on stacking, so checking it also checks Stack_CB. That handler only
    ''' clears Derotate_CB when stacking is off, which stops the two from toggling each other
    ''' endlessly.
    ''' </summary>
    Private Sub Derotate_CB_CheckedChanged(sender As Object, e As EventArgs) Handles Derotate_CB.CheckedChanged
        PhotoRT.PM.Calibration.AdvancedDerotate = Derotate_CB.Checked
        If Derotate_CB.Checked Then
            Stack_CB.Checked = True
        End If
    End Sub

    Private Sub Stack_CB_CheckedChanged(sender As Object, e As EventArgs) Handles Stack_CB.CheckedChanged
        PhotoRT.PM.Calibration.AdvancedStack = Stack_CB.Checked
        ' Turning stacking off also turns derotation off, keeping the rule that derotation is
        ' never set without stacking.
        If Not Stack_CB.Checked Then
            Derotate_CB.Checked = False
        End If
    End Sub

    Private Sub RemoveHotPixels_CB_CheckedChanged(sender As Object, e As EventArgs) Handles RemoveHotPixels_CB.CheckedChanged
        PhotoRT.PM.Calibration.AdvancedRemoveHotPixels = RemoveHotPixels_CB.Checked
    End Sub

    Private Sub AdvancedFolder_Normalize_CB_CheckedChanged(sender As Object, e As EventArgs) Handles AdvancedFolder_Normalize_CB.CheckedChanged
        PhotoRT.PM.Calibration.AdvancedFolderNormalize = AdvancedFolder_Normalize_CB.Checked
    End Sub

    Private Sub AdvancedFolder_RemoveHotPixels_CB_CheckedChanged(sender As Object, e As EventArgs) Handles AdvancedFolder_RemoveHotPixels_CB.CheckedChanged
        PhotoRT.PM.Calibration.AdvancedFolderRemoveHotPixels = AdvancedFolder_RemoveHotPixels_CB.Checked
    End Sub

#End Region

End Class
