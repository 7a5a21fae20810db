' Event handlers for an image-math form with two paths. The single-image path applies a scalar
' add, subtract, multiply or divide, or hot pixel removal, to one FITS file. The two-image path
' combines two compatible files with +, -, * or /. Each path builds a result FITSImage named in
' the temp documents folder, stamps header keywords, writes it and opens it in the main window,
' and its Catch restores the cursor, logs the error and shows it. Image paths come from text boxes
' filled by the file selector or from the list of open images, and each operator choice is stored
' into PhotoRT.PM.Calibration when the combo box changes.
Option Compare Text

Imports MyFITS
Imports PhotoRT.Base

Partial Public Class ImageMathForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Inputs are checked before WaitCursor(True), so those early exits need no cursor restore. The
    ''' hot-pixel radius check runs after the cursor is set, so it calls WaitCursor(False) itself
    ''' before leaving.
    ''' </summary>
    Private Sub Image_Calculate_Btn_Click(sender As Object, e As EventArgs) Handles Image_Calculate_Btn.Click
        Try
            If Image_TB.Text = "" Then MsgBox("You have to select an image first, using the Add file or Add open image button", MsgBoxStyle.Exclamation, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion()) : Exit Sub
            ' The IsNumeric test protects the CDbl conversion below. The message uses the label
            ' text in lower case, so it reads "scalar" or "radius" depending on the label set by
            ' Image_MathOperator_CB_SelectedIndexChanged.
            If Image_Scalar_TB.Text = "" OrElse Not IsNumeric(Image_Scalar_TB.Text) Then Dim Msg = Scalar_Lbl.Text.ToLower : MsgBox("You have to enter a " & Msg & " value first", MsgBoxStyle.Exclamation, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion()) : Exit Sub
            WaitCursor(True)
            Dim FITSfile As New FITSImage(Image_TB.Text)
            Dim Scalar As Double = CDbl(Image_Scalar_TB.Text)
            Dim FITSoutfile As FITSImage, FName As String
            ' With Option Compare Text these string cases match regardless of case. If nothing
            ' matches, FITSoutfile stays Nothing, the header step throws, and the Catch restores
            ' the cursor, logs the error and shows it to the user.
            Select Case Image_MathOperator_CB.SelectedItem
                Case "Add scalar"
                    FName = PhotoRT.TempDocumentsFolder & "\Math_AddScalar.fit"
                    FITSoutfile = New FITSImage(FName, FITSfile + Scalar)
                Case "Subtract scalar"
                    FName = PhotoRT.TempDocumentsFolder & "\Math_SubtractScalar.fit"
                    FITSoutfile = New FITSImage(FName, FITSfile - Scalar)
                Case "Multiply by scalar"
                    FName = PhotoRT.TempDocumentsFolder & "\Math_MultiplyScalar.fit"
                    FITSoutfile = New FITSImage(FName, FITSfile * Scalar)
                Case "Divide by scalar"
                    FName = PhotoRT.TempDocumentsFolder & "\Math_DivideScalar.fit"
                    FITSoutfile = New FITSImage(FName, FITSfile / Scalar)
                Case "Remove hot pixels"
                    ' CInt rounds the entered value before the range test, so 2.6 is tested as 3.
                    ' The radius is only checked here and is not handed to RemoveHotPixels.
                    If Not InBetween(CInt(Image_Scalar_TB.Text), 1, 5) Then MsgBox("Invalid radius value", MsgBoxStyle.Exclamation, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion()) : WaitCursor(False) : Exit Sub
                    FName = PhotoRT.TempDocumentsFolder & "\Math_HotPixelsRemoved.fit"
                    Dim ImageWidth As Integer = FITSfile.Image.GetLength(0)
                    Dim ImageHeight As Integer = FITSfile.Image.GetLength(1)
                    Dim Pixels(ImageWidth - 1, ImageHeight - 1) As Double
                    Dim MaxBackgroundValue As Double = FITSfile.Mean
                    If MaxBackgroundValue = 0 Then MaxBackgroundValue = 1000
                    ' This file name is not the output path, because the write at the end passes
                    ' FName explicitly.
                    FITSoutfile = New FITSImage("foo.fts", False)
                    ' Array.Copy treats both two-dimensional arrays as one flat sequence. Because
                    ' Pixels has the same dimensions as the source, each pixel lands at the same
                    ' index.
                    Array.Copy(FITSfile.Image, Pixels, FITSfile.Image.Length)
                    ' The source header object is assigned to the output before its pixels are
                    ' replaced by SetImage.
                    FITSoutfile.Header = FITSfile.Header
                    Pixels = HotPixelRemover.RemoveHotPixels(Pixels)
                    FITSoutfile.SetImage(Pixels, True, False)
            End Select

            ' This runs for every branch, so each result starts from the source image's keywords
            ' before the software and history keys are added.
            CopyHeader(FITSfile.Header, FITSoutfile.Header)
            FITSoutfile.Header.SetKey("PHOTOMSW", "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion(), True)
            FITSoutfile.Header.AddKey("HISTORY", " ", "Image resulting from math operation: " + Image_MathOperator_CB.SelectedItem)
            ' The image is written to FName and then reopened through FullFileName, so the opened
            ' file is the one just written to the temp folder.
            FitsImage_WriteImage(PhotoRT.PM, FITSoutfile, , FName)
            PhotoRT.OpenFITSimage(FITSoutfile.FullFileName)
            WaitCursor(False)
        Catch ex As Exception
            WaitCursor(False)
            Logger.Log(Logger.LogType.ErrorM, "ImageMathForm - Image_Calculate_Btn_Click failed: " & ex.Message)
            MsgBox("Image math failed: " & ex.Message, MsgBoxStyle.Exclamation, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
        End Try
    End Sub

#Region "Image Math Control"
    ''' <summary>
    ''' With its first argument False, the selector returns a single path here. When nothing comes
    ''' back, IsSomething and the empty check leave the text box unchanged.
    ''' </summary>
    Private Sub Image1_AddFile_Btn_Click(sender As Object, e As EventArgs) Handles Image1_AddFile_Btn.Click
        Dim St As String = MyFileSelector(False, "", "", True, "")
        If IsSomething(St) AndAlso St <> "" Then Image1_TB.Text = St
    End Sub
    Private Sub Image1_AddOpenImage_Btn_Click(sender As Object, e As EventArgs) Handles Image1_AddOpenImage_Btn.Click
        ' With exactly one open image, its file name is used directly. With none or several, the
        ' form's Tag is set to name the requesting group box before SelectOpenImage is called,
        ' which lets the Image1 and Image2 buttons share that routine.
        If PhotoRT.ListOfIDCardForms.Count = 1 Then
            Image1_TB.Text = PhotoRT.ListOfIDCardForms(0).FitsFile.FileName
            Exit Sub
        End If
        Tag = "Image1 GroupBox button"
        SelectOpenImage()
    End Sub

    Private Sub Image2_AddFile_Btn_Click(sender As Object, e As EventArgs) Handles Image2_AddFile_Btn.Click
        Dim St As String = MyFileSelector(False, "", "", True, "")
        If IsSomething(St) AndAlso St <> "" Then Image2_TB.Text = St
    End Sub
    Private Sub Image2_AddOpenImage_Btn_Click(sender As Object, e As EventArgs) Handles Image2_AddOpenImage_Btn.Click
        If PhotoRT.ListOfIDCardForms.Count = 1 Then
            Image2_TB.Text = PhotoRT.ListOfIDCardForms(0).FitsFile.FileName
            Exit Sub
        End If
        Tag = "Image2 GroupBox button"
        SelectOpenImage()
    End Sub

    Private Sub Image_MathOperator_CB_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Image_MathOperator_CB.SelectedIndexChanged
        ' The index is saved to the settings. Index 4 is assumed to be "Remove hot pixels", while
        ' the Calculate handler matches on the item text, so the list order and text must stay in
        ' step.
        PhotoRT.PM.Calibration.AdvancedScalarOperator = Image_MathOperator_CB.SelectedIndex
        If Image_MathOperator_CB.SelectedIndex = 4 Then 'Remove hot pixels
            Scalar_Lbl.Text = "Radius"
        Else
            Scalar_Lbl.Text = "Scalar"
        End If
    End Sub

    Private Sub Images_MathOperator_CB_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Images_MathOperator_CB.SelectedIndexChanged
        PhotoRT.PM.Calibration.AdvancedMathOperator = Images_MathOperator_CB.SelectedIndex
    End Sub

    ''' <summary>
    ''' The two files are checked for compatibility before any pixels are loaded. SRequested and
    ''' EffExpTime start at -1 and are passed to CheckCompatibility together with sumPi, and a
    ''' failure shows Checker.FailReason.
    ''' </summary>
    Private Sub Images_Calculate_Btn_Click(sender As Object, e As EventArgs) Handles Images_Calculate_Btn.Click
        Try
            If Image1_TB.Text = "" OrElse Image2_TB.Text = "" Then MsgBox("You have to select two images first, using the Add file or Add open image buttons", MsgBoxStyle.Exclamation, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion()) : Exit Sub
            Dim Files(1) As String
            Files(0) = Image1_TB.Text
            Files(1) = Image2_TB.Text
            Dim Checker As New FileCompatibilityChecker(Files)
            Checker.MasterFileType = Checker.GetMasterFileType()
            Checker.SuperficialCheck = True
            Dim SRequested As Double = -1.0R
            Dim EffExpTime As Double = -1.0R
            Dim sumPi As String
            WaitCursor(True)
            If Not Checker.CheckCompatibility(SRequested, EffExpTime, sumPi, True) Then MsgBox("Calibration failed: " & Checker.FailReason, MsgBoxStyle.Exclamation, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion()) : WaitCursor(False) : Exit Sub
            Dim FITSfile1 As New FITSImage(Image1_TB.Text)
            Dim FITSfile2 As New FITSImage(Image2_TB.Text)

            ' The first image is loaded again as a FitsFile only to read its start Julian date and
            ' exposure. JDstart starts at 0, so if it is still 0 after the call no JD or DATE-OBS
            ' keys are written. An exposure of 0.0001 or less is likewise skipped.
            Dim ImagesOpt As New FitsFile(False)
            WaitCursor(True)
            ImagesOpt.LoadFile(Image1_TB.Text, , , True)
            Dim JDstart = 0.0R, Expo As Double
            ImagesOpt.JDStartExp(JDstart)
            ImagesOpt.Exposure(Expo)
            WaitCursor(True)
            Dim FITSoutfile As FITSImage
            Dim FName As String, PostOp As String
            ' If no operator matches, FITSoutfile and FName stay Nothing, the next use of
            ' FITSoutfile throws, and the Catch reports the error.
            Select Case Images_MathOperator_CB.SelectedItem
                Case "+"
                    FName = PhotoRT.TempDocumentsFolder & "\Math_Add.fit"
                    FITSoutfile = New FITSImage(FName, FITSfile1 + FITSfile2)
                    PostOp = "Sum"
                Case "-"
                    FName = PhotoRT.TempDocumentsFolder & "\Math_Subtract.fit"
                    FITSoutfile = New FITSImage(FName, FITSfile1 - FITSfile2)
                    PostOp = "Difference"
                Case "*"
                    FName = PhotoRT.TempDocumentsFolder & "\Math_Multiply.fit"
                    FITSoutfile = New FITSImage(FName, FITSfile1 * FITSfile2)
                    PostOp = "Multiplication"
                Case "/"
                    FName = PhotoRT.TempDocumentsFolder & "\Math_Divide.fit"
                    FITSoutfile = New FITSImage(FName, FITSfile1 / FITSfile2)
                    PostOp = "Division"
            End Select
            Dim FITSImageSet As New FITSImageSet
            FITSImageSet.Load(Files)
            FITSImageSet.GatherHeaders(FITSoutfile)
            Dim BitPix As Integer = GetBitPixForNumber(FITSoutfile.Max)
            ' Subtraction is the usual cause here. For example, a pixel of 100 minus 150 gives
            ' -50, so Min drops below zero and the whole image is replaced by the array
            ' NegativeToZero returns.
            If FITSoutfile.Min < 0 Then
                Dim Arr(,) As Double = NegativeToZero(FITSoutfile)
                FITSoutfile.SetImage(Arr, True, True)
            End If

            ' Optical keywords always come from the first image, after GatherHeaders has merged
            ' the headers of both files.
            CopyEssentialKeywords(FITSfile1, FITSoutfile)
            FITSoutfile.Header.SetKey("PHOTOMSW", "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion(), True)
            FITSoutfile.Header.AddKey("HISTORY", " ", PostOp & " of 2 images")
            ' DATE-OBS is written as an ISO-style timestamp with milliseconds, taken from the same
            ' Julian date that fills JD.
            If JDstart <> 0.0R Then FITSoutfile.Header.SetKey("JD", JDstart.ToString, True) : FITSoutfile.Header.SetKey("DATE-OBS", DateFromJD(JDstart).ToString("yyyy-MM-ddTHH:mm:ss.fff"), True)
            If Expo > 0.0001 Then FITSoutfile.Header.SetKey("EXPOSURE", Expo.ToString, True) : FITSoutfile.Header.SetKey("EXPTIME", Expo.ToString, True)
            FitsImage_WriteImage(PhotoRT.PM, FITSoutfile, , FName)
            PhotoRT.OpenFITSimage(FITSoutfile.FullFileName)
            WaitCursor(False)
        Catch ex As Exception
            WaitCursor(False)
            Logger.Log(Logger.LogType.ErrorM, "ImageMathForm - Images_Calculate_Btn_Click failed: " & ex.Message)
            MsgBox("Image math failed: " & ex.Message, MsgBoxStyle.Exclamation, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
        End Try
    End Sub

    ''' <summary>
    ''' The aperture area, aperture diameter and focal length are copied, followed by the X and Y
    ''' pixel sizes unless SkipPixSz is set. A key whose value reads as 0 is not written. Any
    ''' exception is swallowed, so keys copied before the failure remain and the later ones are
    ''' skipped.
    ''' </summary>
    Sub CopyEssentialKeywords(FromFits As FITSImage, ByRef ToFits As FITSImage, Optional SkipPixSz As Boolean = False)
        Try
            Dim AptArea As Double = FromFits.Header.GetKeyValue("APTAREA")
            If AptArea <> 0 Then ToFits.Header.SetKey("APTAREA", AptArea.ToString, True)
            Dim AptDia As Double = FromFits.Header.GetKeyValue("APTDIA")
            If AptDia <> 0 Then ToFits.Header.SetKey("APTDIA", AptDia.ToString, True)
            Dim Focal As Double = FromFits.Header.GetKeyValue("FOCALLEN")
            If Focal <> 0 Then ToFits.Header.SetKey("FOCALLEN", Focal.ToString, True)
            ' Leaving here keeps whatever pixel sizes the target header already holds.
            If SkipPixSz Then Exit Sub
            Dim PixSz As Double = FromFits.Header.GetKeyValue("XPIXSZ")
            If PixSz <> 0 Then ToFits.Header.SetKey("XPIXSZ", PixSz.ToString, True)
            Dim PixSzY As Double = FromFits.Header.GetKeyValue("YPIXSZ")
            If PixSzY <> 0 Then ToFits.Header.SetKey("YPIXSZ", PixSzY.ToString, True)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' In multi-select mode the selector returns an array, and a cancel leaves Nothing. Each file
    ''' goes to the recent files list, and the latest file and folder settings are overwritten on
    ''' each pass, so they end up holding the last file selected.
    ''' </summary>
    Private Sub AddFiles_Btn_Click(sender As Object, e As EventArgs) Handles AddFiles_Btn.Click
        Try
            Dim FNames() As String = MyFileSelector(True, "", "", False, "")
            If IsNothing(FNames) Then Exit Sub
            For Each FName In FNames
                PhotoRT.MRUFileList.AddFile(FName)
                PhotoRT.PM.MainLevel.LatestOpenFileCalibrateFiles = FName
                PhotoRT.PM.MainLevel.LatestOpenPathCalibrateFiles = IO.Path.GetDirectoryName(FName)

                SelectedFiles_LB.Items.Add(FName)
            Next
            PhotoRT.WriteStatus(Me, "Select the required Math operator and press the Calculate button. This will create a new image resulting from applying the Math operator to the Selected files")
            Me.BringToFront()
        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "ImageMathForm - AddFiles_Btn_Click failed: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Every open image's file name is appended without checking the list, so pressing the button
    ''' twice lists each file twice.
    ''' </summary>
    Private Sub OpenImages_Btn_Click(sender As Object, e As EventArgs) Handles AddOpenImages_Btn.Click
        Try
            If PhotoRT.ListOfIDCardForms.Count = 0 Then MsgBox("You first have to open FITS images, using File -> Open FITS file, before you can add them to the Selected files list", MsgBoxStyle.Exclamation, "Warning") : Exit Sub
            For Each ID In PhotoRT.ListOfIDCardForms
                SelectedFiles_LB.Items.Add(ID.FitsFile.FileName)
            Next
            PhotoRT.WriteStatus(Me, "Select the required Math operator and press the Calculate button. This will create a new image resulting from applying the Math operator to the Selected files")
            Me.BringToFront()
        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "ImageMathForm - OpenImages_Btn_Click failed: " & ex.Message)
        End Try
    End Sub
#End Region

End Class
