' Blinks two FITS images, a reference frame and a science frame, so that differences between them
' stand out, with optional hot-pixel removal and star-based alignment of the science frame onto
' the reference. BtnLoad_Click fills the raw Double arrays and their value ranges, ApplyContrast
' turns both into grayscale bitmaps through percentile clip limits, and PicDisplay_Paint draws
' whichever bitmap _showingFirst selects at the current zoom and pan. Alignment is deferred:
' loading and every option change set isFirstTimerTick, and the first BlinkTick afterwards runs
' AlignImages, which replaces _raw2 and the second value range. Control changes are mirrored to
' PhotoRT.PM, guarded by FormLoaded so that restoring settings does not write them straight back.
' Option Compare Text makes the file's string comparisons, such as tempPath = "",
' case-insensitive.
Option Compare Text

Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices
Public Class FitsBlinkerForm


    ' -----------------------------------------------------------------------
    ' Declare multi-dimentional double arrays _raw1 and _raw2 variable to hold raw image pixel data.
    ' -----------------------------------------------------------------------
    Private FormLoaded As Boolean = False ' prevent a form control from triggering other events while the form is being loaded

    ''' <summary>
    ''' Raw pixel arrays indexed (row, column). _raw1 is the reference frame; _raw2 is the science
    ''' frame, replaced by the warped array once AlignImages has run.
    ''' </summary>
    Private _raw1 As Double(,)
    Private _raw2 As Double(,)
    ''' <summary>
    ''' Value ranges handed to the percentile histogram. The second pair is read from AlignedFits,
    ''' not ScienceFits, so it follows whatever pixels AlignImages last put there.
    ''' </summary>
    Private _min1 As Double
    Private _max1 As Double
    Private _min2 As Double
    Private _max2 As Double
    Private _name1 As String = ""
    Private _name2 As String = ""
    ''' <summary>
    ''' Low and high clip values from the last ApplyContrast call; {0, 1} until the first load.
    ''' </summary>
    Private _clim1() As Double = {0, 1}
    Private _clim2() As Double = {0, 1}

    ' -----------------------------------------------------------------------
    ' Declare Bitmap variables _image1 and _image2 to hold the images.
    ' -----------------------------------------------------------------------
    Private _image1 As Bitmap
    ''' <summary>
    ''' Display bitmaps built by ApplyContrast. Each is replaced as a whole and the old one
    ''' disposed, so the fields never point at a disposed bitmap.
    ''' </summary>
    Private _image2 As Bitmap
    ''' <summary>
    ''' The Tick event places this on the UI thread, so BlinkTick can touch controls and call
    ''' AlignImages directly. The price is that alignment blocks the form while it runs.
    ''' </summary>
    Private _blinkTimer As New Timer()
    ''' <summary>
    ''' Selects which bitmap Paint draws. It is flipped on every tick and set directly by the 1 and
    ''' 2 keys.
    ''' </summary>
    Private _showingFirst As Boolean = True
    ''' <summary>
    ''' Screen pixels per bitmap pixel. ResetView sets it to fit the box, and the mouse wheel keeps
    ''' it between 0.05 and 50.
    ''' </summary>
    Private _zoom As Double = 1.0
    ''' <summary>
    ''' Screen position of the bitmap's top-left corner inside picDisplay. Paint, the
    ''' mouse-coordinate readout and wheel zoom all share this mapping.
    ''' </summary>
    Private _panOffset As Point = Point.Empty
    Private _isDragging As Boolean = False
    ''' <summary>
    ''' Mouse position and pan offset captured on MouseDown. A drag then moves the pan by the
    ''' mouse's total offset from these, not by step-wise deltas.
    ''' </summary>
    Private _dragStart As Point
    Private _panAtDragStart As Point
    Private _inverted As Boolean = False
    ''' <summary>
    ''' Pending-alignment flag. While it is True, the next blink tick runs AlignImages once and
    ''' clears it.
    ''' </summary>
    Private isFirstTimerTick As Boolean = True

    Private _tooltip As New ToolTip()

    Private ReferenceFits As New FitsFile(False) 'instance of myfits to store the reference fits file
    Private ScienceFits As New FitsFile(False) 'instance of myfits to store the science fits file
    ''' <summary>
    ''' Loaded from the science path and then overwritten with warped pixels, so it keeps the
    ''' science file's header while carrying aligned data.
    ''' </summary>
    Private AlignedFits As New FitsFile(False) 'instance of myfits to store the aligned fits file

    ''' <summary>
    ''' Attaches the form to the main window and hooks click handling on every control before any
    ''' settings are read.
    ''' </summary>
    Private Sub Form_Loading(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Me.MdiParent = PhotoRT ' parentform
        FormLoaded = True
        PhotoRT.mFitsBlinkerFormVisible = True
        PhotoRT.UpdateMainMenuItemsVisibility()
        HandleClickRecursive(Me)
        Return
    End Sub
    ''' <summary>
    ''' Walks the whole control tree, so a click anywhere in the form, not only on its bare surface,
    ''' raises the form.
    ''' </summary>
    Protected Sub HandleClickRecursive(ByVal Container As Control)
        AddHandler Container.Click, New EventHandler(AddressOf Me.Control_Click)
        For Each c As Control In Container.Controls
            AddHandler c.Click, New EventHandler(AddressOf Me.Control_Click)
            ' Recursively search for more controls by calling
            ' HandleClickRecursive.
            HandleClickRecursive(c)
        Next
    End Sub
    Private Sub Control_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.BringToFront()
    End Sub
    ''' <summary>
    ''' Runs on FormClosing. Settings are flushed and the timer stopped and disposed; any exception
    ''' is swallowed so closing is never blocked.
    ''' </summary>
    Private Sub Close_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.FormClosing
        Try
            Me.ActiveControl = Nothing
            PhotoRT.PM.WriteMemoryToFile(False)
            PhotoRT.mFitsBlinkerFormVisible = False
            _blinkTimer.Stop()
            _blinkTimer.Dispose()
            CollectMemory()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Form_MouseClick(sender As Object, e As MouseEventArgs) Handles MyBase.MouseClick
        'bring form to front
        PhotoRT.ExtendedBringToFront(Me)
    End Sub
    Private Sub Form_Activate(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Activated
        PhotoRT.ExtendedBringToFront(Me)
        Return
    End Sub
    Private Sub Form_ResizeBeginChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.ResizeBegin
        PhotoRT.ExtendedBringToFront(Me)
        Return
    End Sub
    ''' <summary>
    ''' Scrolls both path boxes to their ends so the file name, not the start of a long folder path,
    ''' is what shows.
    ''' </summary>
    Private Sub MyForm_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        txtPath1.SelectionStart = txtPath1.Text.Length
        txtPath1.ScrollToCaret()
        txtPath2.SelectionStart = txtPath2.Text.Length
        txtPath2.ScrollToCaret()
    End Sub

    ''' <summary>
    ''' FormLoaded is dropped while stored settings are applied so the change handlers they trigger
    ''' do not save them back. It only suppresses the save, not the reload those check-box handlers
    ''' request. On Error Resume Next lets later lines run if one assignment fails, for example a
    ''' stored trackbar value outside the bar's range.
    ''' </summary>
    Public Sub Initialize()
        On Error Resume Next
        FormLoaded = False
        ReadSettingsFromPersistentMemory()
        FormLoaded = True
        ' Blink and contrast controls stay disabled until a successful load creates the bitmaps.
        grpBlink.Enabled = False
        grpContrast.Enabled = False
        PhotoRT.ExtendedBringToFront(Me)
    End Sub

    Public Sub New()
        FormLoaded = False

        ' This call is required by the designer.
        InitializeComponent()
        ' Connect timer to display
        _blinkTimer.Interval = trkInterval.Value * 100
        AddHandler _blinkTimer.Tick, AddressOf BlinkTick

        _tooltip.SetToolTip(btnBgToggle, "Toggle black / white background")
        _tooltip.SetToolTip(FineAlignment_CB, "Uses a higher-order transform to correct for optical field distortion. Slower but more accurate for wide fields")
    End Sub
    ''' <summary>
    ''' Loads both files, then builds the display bitmaps. Alignment does not happen here; it waits
    ''' for the first blink tick. The shared operationErrorText receives the loader's message on
    ''' failure.
    ''' </summary>
    Private Sub BtnLoad_Click(sender As Object, e As EventArgs) Handles btnLoad.Click
        If String.IsNullOrWhiteSpace(txtPath1.Text) OrElse String.IsNullOrWhiteSpace(txtPath2.Text) Then
            MessageBox.Show("Please provide paths for both FITS files.", "Missing paths", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Try
            WaitCursor(True)
            Dim operationErrorText As String = ""
            UpdateStatusLabel("Loading images ...")

            ' Load both FITS files
            If (Not ReferenceFits.LoadFile(txtPath1.Text, False, operationErrorText, True, False)) Then
                WaitCursor(False)
                MessageBox.Show("Error loading FITS file: " & txtPath1.Text & " : " & operationErrorText, "Phoranso error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            WaitCursor(True)
            If (Not ScienceFits.LoadFile(txtPath2.Text, False, operationErrorText, True, False)) Then
                WaitCursor(False)
                MessageBox.Show("Error loading FITS file: " & txtPath2.Text & " : " & operationErrorText, "Phoranso error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            WaitCursor(True)
            ' From here on, the display works only on these arrays; the FITS objects keep the
            ' header data and the range values.
            _raw1 = ReferenceFits.MyFitsImage.Image
            _raw2 = ScienceFits.MyFitsImage.Image
            _name1 = Path.GetFileName(txtPath1.Text)
            _name2 = Path.GetFileName(txtPath2.Text)

            If RemoveHotpixels_CB.Checked Then
                _raw1 = HotPixelRemover.RemoveHotPixels(_raw1)
                _raw2 = HotPixelRemover.RemoveHotPixels(_raw2)
            End If

            ' Load the aligned image
            AlignedFits.LoadFile(txtPath2.Text, False, operationErrorText, True, False)
            _min1 = ReferenceFits.MyFitsImage.Min
            _max1 = ReferenceFits.MyFitsImage.Max
            _min2 = AlignedFits.MyFitsImage.Min
            _max2 = AlignedFits.MyFitsImage.Max
            ApplyContrast()

            ' Fits the new bitmaps to the box, because a different image size would leave the old
            ' zoom and pan meaningless.
            ResetView()
            picDisplay.Invalidate()
            UpdateStatusLabel("")

            grpBlink.Enabled = True
            grpContrast.Enabled = True

            ' Arms alignment for the next blink start.
            isFirstTimerTick = True
            WaitCursor(False)

        Catch ex As Exception
            WaitCursor(False)
            MessageBox.Show($"Error loading FITS files:{Environment.NewLine}{ex.Message}", "Load error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' With ImagesAligned_CB checked, it only refreshes the ranges from a fresh load of the science
    ''' file. Otherwise it runs star extraction on both files, reads the catalogs written next to
    ''' each image with an .exs extension, fits a transform from science stars to reference stars,
    ''' and warps _raw2 into the reference frame. Any failure stops blinking through
    ''' CleanUpFailedAlign and leaves isFirstTimerTick set, so the next start tries again.
    ''' </summary>
    Private Sub AlignImages()
        Try
            WaitCursor(True)
            Dim operationErrorText As String = ""
            If ImagesAligned_CB.Checked Then
                AlignedFits.LoadFile(txtPath2.Text, False, operationErrorText, True, False)
                _min1 = ReferenceFits.MyFitsImage.Min
                _max1 = ReferenceFits.MyFitsImage.Max
                _min2 = AlignedFits.MyFitsImage.Min
                _max2 = AlignedFits.MyFitsImage.Max
            Else
                UpdateStatusLabel("Extracting stars from Reference image ...")
                Dim PExtractOK As Boolean = Base.RunPExtractorProcess(txtPath1.Text, 1.5, 1.5, False)
                If (Not PExtractOK) Then
                    CleanUpFailedAlign()
                    MessageBox.Show("Error extracting stars from FITS file: " & txtPath1.Text, "Phoranso error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                UpdateStatusLabel("Extracting stars from Science image ...")
                PExtractOK = Base.RunPExtractorProcess(txtPath2.Text, 1.5, 1.5, False)
                If (Not PExtractOK) Then
                    CleanUpFailedAlign()
                    MessageBox.Show("Error extracting stars from FITS file: " & txtPath2.Text, "Phoranso error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                ' both stars and image are loaded, start warping
                UpdateStatusLabel("Warping Science image to Reference image ...")
                Dim referenceCatalog As String = System.IO.Path.Combine(IO.Path.GetDirectoryName(txtPath1.Text), System.IO.Path.GetFileNameWithoutExtension(txtPath1.Text) & ".exs")
                Dim scienceCatalog As String = System.IO.Path.Combine(IO.Path.GetDirectoryName(txtPath2.Text), System.IO.Path.GetFileNameWithoutExtension(txtPath2.Text) & ".exs")
                Dim referenceStars = AstroAlign.ParseSExtractorCatalog(referenceCatalog)
                Dim scienceStars = AstroAlign.ParseSExtractorCatalog(scienceCatalog)
                ' Argument order matters: science stars are the source and reference stars the
                ' target, so the result maps the science frame onto the reference geometry.
                Dim transformResult As AstroAlign.FindTransformResult = AstroAlign.FindTransform(scienceStars, referenceStars, 50, FineAlignment_CB.Checked)
                Dim rawAligned2 As Double(,) = AstroAlign.ApplyTransform(transformResult, _raw1, _raw2, False)
                ' Load the aligned image
                AlignedFits.LoadFile(txtPath2.Text, False, operationErrorText, True, False)
                ' Swaps the warped pixels into the freshly loaded object so that Min and Max, read
                ' just below, describe the aligned data.
                AlignedFits.MyFitsImage.SetImage(rawAligned2, True, False)
                _raw2 = AlignedFits.MyFitsImage.Image
                _min1 = ReferenceFits.MyFitsImage.Min
                _max1 = ReferenceFits.MyFitsImage.Max
                _min2 = AlignedFits.MyFitsImage.Min
                _max2 = AlignedFits.MyFitsImage.Max
                'store the aligned image to disk if requested
                If SaveAligned2_CB.Checked Then
                    Dim alignedName As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(txtPath2.Text), System.IO.Path.GetFileNameWithoutExtension(txtPath2.Text) & "_aligned" & System.IO.Path.GetExtension(txtPath2.Text))
                    ' The fill pixels are replaced only in the copy written to disk. _raw2 was
                    ' taken before this, so the display keeps them.
                    Dim rawAligned As Double(,) = AstroAlign.ReplaceFillPixels(AlignedFits.MyFitsImage.Image)
                    AlignedFits.MyFitsImage.SetImage(rawAligned, True, False)
                    ' -32 is the FITS BITPIX code for 32-bit floating-point pixels. The output
                    ' goes next to the science file with "_aligned" added before the extension.
                    FitsImage_WriteImage(PhotoRT.PM, AlignedFits.MyFitsImage, -32, alignedName)
                End If
                ' cleanup
                System.IO.File.Delete(referenceCatalog)
                System.IO.File.Delete(scienceCatalog)
            End If
            ' The alignment changed _raw2 and its range, so the bitmaps, clip limits and view are
            ' all rebuilt.
            ApplyContrast()
            ResetView()
            picDisplay.Invalidate()
            UpdateStatusLabel("")
            grpBlink.Enabled = True
            grpContrast.Enabled = True
            WaitCursor(False)
        Catch ex As Exception
            CleanUpFailedAlign()
            MessageBox.Show($"Error aligning FITS images:{Environment.NewLine}{ex.Message}", "Align error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
    ''' <summary>
    ''' Goes through btnStop so that the timer, buttons and settings group return to the stopped
    ''' state in one place. isFirstTimerTick is raised again so the next start retries alignment.
    ''' </summary>
    Private Sub CleanUpFailedAlign()
        Try
            WaitCursor(False)
            btnStop.PerformClick()
            isFirstTimerTick = True
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Opens the selector in the last reference folder, or in the main window's latest folder when
    ''' none is stored.
    ''' </summary>
    Private Sub BtnBrowse1_Click(sender As Object, e As EventArgs) Handles btnBrowse1.Click
        Dim tempPath As String = PhotoRT.PM.FitsBlinkerForm.Fits1Path
        If IsNothing(tempPath) OrElse tempPath = "" Then tempPath = PhotoRT.PM.MainLevel.LatestOpenPath
        Dim ReturnedPath = MyFileSelector(False, "", "Select Reference image", False, tempPath)
        If IsSomething(ReturnedPath) AndAlso ReturnedPath <> "" Then
            txtPath1.Text = ReturnedPath
            txtPath1.SelectionStart = txtPath1.Text.Length
            txtPath1.ScrollToCaret()
            SaveSettingsToPersistentMemory()
        End If
        ' This clear is not lasting: the current bitmaps are still held, and the next Paint draws
        ' them again.
        Using g As Graphics = picDisplay.CreateGraphics()
            g.Clear(picDisplay.BackColor)
        End Using
        ' A new file choice invalidates any earlier alignment.
        isFirstTimerTick = True
    End Sub

    Private Sub BtnBrowse2_Click(sender As Object, e As EventArgs) Handles btnBrowse2.Click
        Dim tempPath As String = PhotoRT.PM.FitsBlinkerForm.Fits2Path
        If IsNothing(tempPath) OrElse tempPath = "" Then tempPath = PhotoRT.PM.MainLevel.LatestOpenPath
        Dim ReturnedPath = MyFileSelector(False, "", "Select Science image", False, tempPath)
        If IsSomething(ReturnedPath) AndAlso ReturnedPath <> "" Then
            txtPath2.Text = ReturnedPath
            txtPath2.SelectionStart = txtPath2.Text.Length
            txtPath2.ScrollToCaret()
            SaveSettingsToPersistentMemory()
        End If
        Using g As Graphics = picDisplay.CreateGraphics()
            g.Clear(picDisplay.BackColor)
        End Using
        isFirstTimerTick = True
    End Sub

    ''' <summary>
    ''' Recomputes the clip limits and bitmaps for both images on every scroll step.
    ''' </summary>
    Private Sub TrkContrast_Scroll(sender As Object, e As EventArgs) Handles trkContrast.Scroll
        ApplyContrast()
        SaveSettingsToPersistentMemory()
    End Sub

    ''' <summary>
    ''' Flips the background and also the grayscale mapping inside RawToBitmap, so the stars show
    ''' dark on white.
    ''' </summary>
    Private Sub BtnBgToggle_Click(sender As Object, e As EventArgs) Handles btnBgToggle.Click
        _inverted = Not _inverted
        picDisplay.BackColor = If(_inverted, Color.White, Color.Black)
        btnBgToggle.BackColor = If(_inverted, Color.FromArgb(230, 230, 230), Color.FromArgb(45, 45, 48))
        ApplyContrast()
        btnBgToggle.Invalidate()
        SaveSettingsToPersistentMemory()
    End Sub

    ''' <summary>
    ''' Owner-draws the button as a black half and a white half with a small arrow at the divide.
    ''' For a 40 x 24 button, pad 4 and halfW 20 give a black box at x=4, 15 wide, and a white box
    ''' at x=21, 14 wide, both 16 high. The arrow's color follows _inverted so it contrasts with the
    ''' current background.
    ''' </summary>
    Private Sub BtnBgToggle_Paint(sender As Object, e As PaintEventArgs) Handles btnBgToggle.Paint
        Dim btn As Button = CType(sender, Button)
        Dim g As Graphics = e.Graphics
        g.Clear(btn.BackColor)

        Dim w As Integer = btn.Width
        Dim h As Integer = btn.Height
        Dim pad As Integer = 4
        Dim halfW As Integer = w \ 2

        ' Left square: black
        g.FillRectangle(Brushes.Black, pad, pad, halfW - pad - 1, h - pad * 2)
        g.DrawRectangle(Pens.Gray, pad, pad, halfW - pad - 1, h - pad * 2)

        ' Right square: white
        g.FillRectangle(Brushes.White, halfW + 1, pad, halfW - pad - 2, h - pad * 2)
        g.DrawRectangle(Pens.DarkGray, halfW + 1, pad, halfW - pad - 2, h - pad * 2)

        ' Small adaptive icon on the divide (visible on both halves)
        Dim cx As Integer = halfW - 3
        Dim cy As Integer = h \ 2
        Using iconPen As New Pen(If(_inverted, Color.Black, Color.White), 1.0F)
            ' tiny arrow
            g.DrawLine(iconPen, cx - 2, cy, cx + 2, cy)
            g.DrawLine(iconPen, cx, cy - 2, cx + 2, cy)
            g.DrawLine(iconPen, cx, cy + 2, cx + 2, cy)
        End Using
    End Sub

    ''' <summary>
    ''' The bitmaps exist only after a successful load. The interval is re-read from the slider, and
    ''' the settings group is locked so option changes cannot trigger a reload while blinking.
    ''' </summary>
    Private Sub BtnStart_Click(sender As Object, e As EventArgs) Handles btnStart.Click
        If _image1 Is Nothing OrElse _image2 Is Nothing Then
            MessageBox.Show("Load both images first.", "No images", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        _blinkTimer.Interval = trkInterval.Value * 100
        _blinkTimer.Start()
        btnStart.Enabled = False
        btnStop.Enabled = True
        Settings_GB.Enabled = False
    End Sub

    Private Sub BtnStop_Click(sender As Object, e As EventArgs) Handles btnStop.Click
        _blinkTimer.Stop()
        btnStart.Enabled = True
        btnStop.Enabled = False
        UpdateStatusLabel("")
        Settings_GB.Enabled = True
    End Sub

    Private Sub TrkInterval_Scroll(sender As Object, e As EventArgs) Handles trkInterval.Scroll
        _blinkTimer.Interval = trkInterval.Value * 100
        SaveSettingsToPersistentMemory()
    End Sub

    ''' <summary>
    ''' The frame is toggled before the one-time alignment. The first tick therefore repaints at
    ''' once, then blocks while AlignImages runs and resets the view.
    ''' </summary>
    Private Sub BlinkTick(sender As Object, e As EventArgs)
        _showingFirst = Not _showingFirst
        picDisplay.Invalidate()
        If isFirstTimerTick Then
            isFirstTimerTick = False
            AlignImages()
        End If
        ' An empty status falls through to the "Showing: name" text for the frame now selected.
        UpdateStatusLabel("")
    End Sub

    ''' <summary>
    ''' Each alignment-related option saves itself, re-arms alignment and reloads both files from
    ''' disk, so the new setting applies from scratch.
    ''' </summary>
    Private Sub ImagesAligned_CB_CheckedChanged(sender As Object, e As EventArgs) Handles ImagesAligned_CB.CheckedChanged
        SaveSettingsToPersistentMemory()
        isFirstTimerTick = True
        btnLoad.PerformClick()
    End Sub
    Private Sub SaveAligned2_CB_CheckedChanged(sender As Object, e As EventArgs) Handles SaveAligned2_CB.CheckedChanged
        SaveSettingsToPersistentMemory()
        isFirstTimerTick = True
        btnLoad.PerformClick()
    End Sub
    Private Sub FineAlignment_CB_CheckedChanged(sender As Object, e As EventArgs) Handles FineAlignment_CB.CheckedChanged
        SaveSettingsToPersistentMemory()
        isFirstTimerTick = True
        btnLoad.PerformClick()
    End Sub
    Private Sub RemoveHotpixels_CB_CheckedChanged(sender As Object, e As EventArgs) Handles RemoveHotpixels_CB.CheckedChanged
        SaveSettingsToPersistentMemory()
        isFirstTimerTick = True
        btnLoad.PerformClick()
    End Sub


    ''' <summary>
    ''' Turns a slider fraction into percentile clip points by linear interpolation in two zones,
    ''' then looks up those percentiles in the image. Slider 0.25 gives t = 0.24 / 0.49 ≈ 0.49, so
    ''' the percentiles are about 0.123 and 0.976. Slider 0.75 gives t = 0.5, so 0.35 and 0.875. At
    ''' 1.0 they reach 0.45 and 0.8. A higher slider narrows the window, which means a harder
    ''' stretch.
    ''' </summary>
    Private Function GetPercentileContrastLimits(image As Double(,), sliderValue As Double, minPixVal As Double, maxPixVal As Double) As Double()
        ' Contrast preset configurations for fine and coarse tuning
        Dim fineStart() As Double = {0.001, 0.9999}     ' slider = 0–1%
        Dim coarseStart() As Double = {0.25, 0.95}      ' slider = 50%
        Dim coarseEnd() As Double = {0.45, 0.8}         ' slider = 100%

        ' Normalize contrast value to 0-1 range
        Dim contrast As Double = Math.Max(0.01, Math.Min(1.0, sliderValue)) ' assuming 1–100%

        Dim clipLow As Double
        Dim clipHigh As Double

        If contrast <= 0.5 Then
            ' Fine zone (1% to 50%)
            Dim t As Double = (contrast - 0.01) / (0.5 - 0.01) ' t goes 0-1
            clipLow = fineStart(0) + t * (coarseStart(0) - fineStart(0))
            clipHigh = fineStart(1) + t * (coarseStart(1) - fineStart(1))
        Else
            ' Coarse zone (50% to 100%)
            Dim t As Double = (contrast - 0.5) / (1.0 - 0.5)
            clipLow = coarseStart(0) + t * (coarseEnd(0) - coarseStart(0))
            clipHigh = coarseStart(1) + t * (coarseEnd(1) - coarseStart(1))
        End If

        ' Calculate actual pixel values using adaptive percentile
        Dim cLow As Double = PercentileHistogramAdaptive(image, clipLow, minPixVal, maxPixVal)
        Dim cHigh As Double = PercentileHistogramAdaptive(image, clipHigh, minPixVal, maxPixVal)

        Return {cLow, cHigh}
    End Function

    ''' <summary>
    ''' Returns the value below which the given fraction of finite pixels lie, estimated from a
    ''' histogram between minVal and maxVal. The bin count is the square root of the pixel count,
    ''' clamped to 1024–65536. A 4096 x 4096 image gets 4096 bins; a 1000 x 1000 image gets the
    ''' minimum of 1024.
    ''' </summary>
    Private Function PercentileHistogramAdaptive(image As Double(,), percentile As Double, minVal As Double, maxVal As Double) As Double

        Dim Height As Integer = image.GetLength(0)
        Dim Width As Integer = image.GetLength(1)
        Dim totalPixels As Long = CLng(Height) * CLng(Width)

        ' Adaptive bin count: range from 1024 to 65536 based on image size
        Dim bins As Integer = Math.Min(65536, Math.Max(1024, CInt(Math.Sqrt(totalPixels))))

        ' NaN or infinite range values fall back to 0 and 1. A zero span returns the minimum at
        ' once, which also avoids dividing by zero in binScale.
        Dim minValue As Double = If(Double.IsNaN(minVal) OrElse Double.IsInfinity(minVal), 0.0, minVal)
        Dim maxValue As Double = If(Double.IsNaN(maxVal) OrElse Double.IsInfinity(maxVal), 1.0, maxVal)
        Dim valueSpan As Double = maxValue - minValue
        If valueSpan = 0 Then Return minValue

        Dim binScale As Double = (bins - 1) / valueSpan

        ' Parallel thread-safe local histograms
        Dim lockObj = New Object()
        Dim localHistograms As New List(Of Long())
        ' One worker per processor, each taking every ProcessorCount-th row into its own
        ' histogram. Only the final list append needs the lock. NaN and infinite pixels are
        ' skipped; values outside the range are clamped into the end bins.
        Parallel.For(0, Environment.ProcessorCount, Sub(threadIndex As Integer)
                                                        Dim localCounts(bins - 1) As Long
                                                        For r As Integer = threadIndex To Height - 1 Step Environment.ProcessorCount
                                                            For c As Integer = 0 To Width - 1
                                                                Dim v = image(r, c)
                                                                If Double.IsNaN(v) OrElse Double.IsInfinity(v) Then Continue For
                                                                ' With min 0, max 1023 and 1024 bins, binScale is 1,
                                                                ' so a pixel of 500.7 lands in bin 500.
                                                                Dim bin As Long = CLng(Math.Floor((v - minValue) * binScale))
                                                                If bin < 0 Then bin = 0
                                                                If bin >= bins Then bin = bins - 1
                                                                localCounts(bin) += 1
                                                            Next
                                                        Next
                                                        SyncLock lockObj
                                                            localHistograms.Add(localCounts)
                                                        End SyncLock
                                                    End Sub)

        ' Combine local histograms
        Dim finalCounts(bins - 1) As Long
        For Each local In localHistograms
            For i = 0 To bins - 1
                finalCounts(i) += local(i)
            Next
        Next

        ' Compute cumulative histogram
        Dim total As Long = 0
        For i = 0 To bins - 1
            total += finalCounts(i)
        Next

        ' The Double-to-Long assignment rounds the product. If every pixel was skipped, total and
        ' cutoff are 0 and the first bin's lower edge is returned.
        Dim cutoff As Long = percentile * total
        Dim cumulative As Long = 0

        For i = 0 To bins - 1
            cumulative += finalCounts(i)
            If cumulative >= cutoff Then
                ' Returns the lower edge of the bin where the running count first reaches the
                ' cutoff, so the result is accurate to one bin width.
                Return minValue + i / binScale
            End If
        Next

        Return maxValue ' Fallback
    End Function


    ''' <summary>
    ''' Both images use the same slider value but their own histograms and ranges, so frames with
    ''' different sky levels still look alike when they alternate.
    ''' </summary>
    Private Sub ApplyContrast()
        If _raw1 Is Nothing OrElse _raw2 Is Nothing Then Return

        Dim cv = CDbl(trkContrast.Value) / 100
        _clim1 = GetPercentileContrastLimits(_raw1, cv, _min1, _max1)
        _clim2 = GetPercentileContrastLimits(_raw2, cv, _min2, _max2)
        Dim oldImage1 As Bitmap = _image1
        Dim oldImage2 As Bitmap = _image2
        _image1 = RawToBitmap(_raw1, _clim1(0), _clim1(1), _inverted)
        _image2 = RawToBitmap(_raw2, _clim2(0), _clim2(1), _inverted)
        ' The old bitmaps are disposed only after the fields hold the new ones.
        If oldImage1 IsNot Nothing Then oldImage1.Dispose()
        If oldImage2 IsNot Nothing Then oldImage2.Dispose()
        picDisplay.Invalidate()
    End Sub
    ''' <summary>
    ''' Maps clipLow to 0 and clipHigh to 255 linearly, with equal R, G and B bytes and full alpha.
    ''' For clipLow 100 and clipHigh 612, a pixel of 356 gives 127.5, which rounds to 128. A zero
    ''' range is replaced by 1 to avoid dividing by zero.
    ''' </summary>
    Private Function RawToBitmap(pixels As Double(,), clipLow As Double, clipHigh As Double, invert As Boolean) As Bitmap
        '   - insert the image data into a new Bitmap
        Dim height As Integer = pixels.GetLength(0)
        Dim width As Integer = pixels.GetLength(1)
        Dim range As Double = If(clipHigh - clipLow = 0, 1, clipHigh - clipLow)
        Dim result As New Bitmap(width, height, PixelFormat.Format32bppArgb)
        Dim rect = New Rectangle(0, 0, width, height)
        Dim bmpData = result.LockBits(rect, ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb)
        Dim stride = bmpData.Stride
        Dim totalBytes As Long = CLng(stride) * CLng(height)

        ' Make sure totalBytes fits in an Integer (for .NET byte array limit ~2 billion)
        If totalBytes > Integer.MaxValue Then
            result.UnlockBits(bmpData)
            Throw New InvalidOperationException($"Image too large for byte buffer: {totalBytes} bytes exceeds Integer.MaxValue.")
        End If

        Dim bytes((totalBytes) - 1) As Byte

        ' Each parallel iteration writes only its own row's slice of the buffer, so no locking is
        ' needed. Stride can exceed width * 4; the extra padding bytes stay zero.
        Parallel.For(0, height, Sub(r As Integer)
                                    For c As Integer = 0 To width - 1
                                        Dim val As Double = (pixels(r, c) - clipLow) / range * 255.0
                                        If Double.IsNaN(val) OrElse Double.IsInfinity(val) Then
                                            val = 0
                                        End If
                                        val = Math.Max(0.0, Math.Min(255.0, Math.Round(val)))
                                        If invert Then val = 255.0 - val
                                        Dim pixelValue As Byte = CByte(val)
                                        Dim index As Long = CLng(r) * CLng(stride) + c * 4
                                        bytes(index) = pixelValue
                                        bytes(index + 1) = pixelValue
                                        bytes(index + 2) = pixelValue
                                        bytes(index + 3) = 255
                                    Next
                                End Sub)
        Marshal.Copy(bytes, 0, bmpData.Scan0, bytes.Length)

        result.UnlockBits(bmpData)
        ' Rotate90FlipX transposes the bitmap, so array row r becomes screen X and column c
        ' becomes screen Y. The X/Y readout in MouseMove is in these transposed coordinates.
        result.RotateFlip(RotateFlipType.Rotate90FlipX)
        Return result
    End Function

    Private Sub PicDisplay_Paint(sender As Object, e As PaintEventArgs) Handles picDisplay.Paint
        Dim g As Graphics = e.Graphics
        g.Clear(picDisplay.BackColor)

        Dim img As Bitmap = If(_showingFirst, _image1, _image2)
        If img Is Nothing Then Return

        ' Nearest-neighbor keeps individual pixels crisp when zoomed in. Half-pixel offset puts
        ' pixel centers on the grid instead of shifting the image by half a pixel.
        g.InterpolationMode = InterpolationMode.NearestNeighbor
        g.PixelOffsetMode = PixelOffsetMode.Half

        Dim destW As Integer = CInt(Math.Round(img.Width * _zoom))
        Dim destH As Integer = CInt(Math.Round(img.Height * _zoom))
        g.DrawImage(img, New Rectangle(_panOffset.X, _panOffset.Y, destW, destH))
    End Sub

    ''' <summary>
    ''' Any resize refits the image, discarding the user's zoom and pan.
    ''' </summary>
    Private Sub PicDisplay_Resize(sender As Object, e As EventArgs) Handles picDisplay.Resize
        ResetView()
        picDisplay.Invalidate()
    End Sub

    Private Sub PicDisplay_MouseMove(sender As Object, e As MouseEventArgs) Handles picDisplay.MouseMove
        If _isDragging Then
            _panOffset = New Point(_panAtDragStart.X + (e.X - _dragStart.X),
                               _panAtDragStart.Y + (e.Y - _dragStart.Y))
            picDisplay.Invalidate()
        End If

        If _image1 IsNot Nothing AndAlso _zoom > 0 Then
            ' Inverts the Paint mapping. At zoom 2 with pan X 10, a mouse at X 31 gives
            ' floor(10.5) = 10. The bounds come from _image1, which relies on both bitmaps having
            ' the same size.
            Dim imgX As Integer = CInt(Math.Floor((e.X - _panOffset.X) / _zoom))
            Dim imgY As Integer = CInt(Math.Floor((e.Y - _panOffset.Y) / _zoom))
            If imgX >= 0 AndAlso imgY >= 0 AndAlso imgX < _image1.Width AndAlso imgY < _image1.Height Then
                lblCoords.Text = $"X={imgX}  Y={imgY}"
            Else
                lblCoords.Text = ""
            End If
        End If
    End Sub

    Private Sub PicDisplay_MouseLeave(sender As Object, e As EventArgs) Handles picDisplay.MouseLeave
        lblCoords.Text = ""
    End Sub

    ''' <summary>
    ''' Zooms about the cursor by rescaling the cursor's offset from the image corner. At zoom 1,
    ''' pan 0 and mouse X 100, zooming in gives zoom 1.2 and pan 100 - 120 = -20, so the same pixel
    ''' stays under the cursor. At a clamp limit the ratio is 1 and the pan is unchanged.
    ''' </summary>
    Private Sub PicDisplay_MouseWheel(sender As Object, e As MouseEventArgs) Handles picDisplay.MouseWheel
        Dim factor As Double = If(e.Delta > 0, 1.2, 1.0 / 1.2)
        Dim newZoom As Double = Math.Max(0.05, Math.Min(50.0, _zoom * factor))

        Dim imgX As Double = e.X - _panOffset.X
        Dim imgY As Double = e.Y - _panOffset.Y
        _panOffset.X = CInt(e.X - imgX * newZoom / _zoom)
        _panOffset.Y = CInt(e.Y - imgY * newZoom / _zoom)
        _zoom = newZoom
        picDisplay.Invalidate()
    End Sub

    Private Sub PicDisplay_MouseDown(sender As Object, e As MouseEventArgs) Handles picDisplay.MouseDown
        If e.Button = MouseButtons.Left Then
            _isDragging = True
            _dragStart = e.Location
            _panAtDragStart = _panOffset
            picDisplay.Cursor = Cursors.SizeAll
        End If
    End Sub

    Private Sub PicDisplay_MouseUp(sender As Object, e As MouseEventArgs) Handles picDisplay.MouseUp
        _isDragging = False
        picDisplay.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Refresh forces an immediate repaint, because the long loading and alignment steps block the
    ''' message loop and a plain text change would not show until they finish.
    ''' </summary>
    Private Sub UpdateStatusLabel(Optional Status As String = "")
        If _raw1 Is Nothing Then
            lblStatus.Text = "Ready. Load two FITS files to begin."
        Else
            If Status <> "" Then
                lblStatus.Text = Status
                lblStatus.Refresh()
            Else
                Dim blinkIndicator As String = If(_blinkTimer.Enabled, "  [blinking]", "")
                lblStatus.Text = $"Showing: {If(_showingFirst, _name1, _name2)}{blinkIndicator}"
                lblStatus.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Picks the largest zoom at which the whole bitmap fits, then centers it. For an 800 x 600 box
    ''' and a 400 x 400 image, the scales are 2 and 1.5, so zoom is 1.5 and the pan is (200, 0).
    ''' </summary>
    Private Sub ResetView()
        If _image1 Is Nothing Then Return
        Dim scaleX = CDbl(picDisplay.Width) / _image1.Width
        Dim scaleY = CDbl(picDisplay.Height) / _image1.Height
        _zoom = Math.Min(scaleX, scaleY)
        _panOffset = New Point(
        CInt((picDisplay.Width - _image1.Width * _zoom) / 2),
        CInt((picDisplay.Height - _image1.Height * _zoom) / 2))
    End Sub
    ''' <summary>
    ''' Handled at form level, before the focused control sees the key. Returning True consumes
    ''' Space, so it does not also press whichever button has focus.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        Select Case keyData

            ' Start / stop blink
            Case Keys.Space
                If btnStart.Enabled Then BtnStart_Click(Nothing, EventArgs.Empty) Else BtnStop_Click(Nothing, EventArgs.Empty)
                Return True

            ' Show image 1
            Case Keys.D1
                _showingFirst = True
                picDisplay.Invalidate()
                UpdateStatusLabel("")
                Return True

            ' Show image 2
            Case Keys.D2
                _showingFirst = False
                picDisplay.Invalidate()
                UpdateStatusLabel("")
                Return True

        End Select
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' Skipped while FormLoaded is False, so restoring settings never triggers writes. Otherwise
    ''' every call also writes the whole settings store to disk.
    ''' </summary>
    Private Sub SaveSettingsToPersistentMemory()
        If Not FormLoaded Then Exit Sub
        PhotoRT.PM.FitsBlinkerForm.Fits1Path = txtPath1.Text
        PhotoRT.PM.FitsBlinkerForm.Fits2Path = txtPath2.Text
        PhotoRT.PM.FitsBlinkerForm.BlinkContrast = trkContrast.Value
        PhotoRT.PM.FitsBlinkerForm.BlinkInterval = trkInterval.Value
        PhotoRT.PM.FitsBlinkerForm.BlinkNegative = _inverted
        PhotoRT.PM.FitsBlinkerForm.ImagesPreAligned = ImagesAligned_CB.Checked
        PhotoRT.PM.FitsBlinkerForm.SaveAligned = SaveAligned2_CB.Checked
        PhotoRT.PM.FitsBlinkerForm.FineAlignment = FineAlignment_CB.Checked
        PhotoRT.PM.FitsBlinkerForm.RemoveHotpixels = RemoveHotpixels_CB.Checked
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub
    ''' <summary>
    ''' Setting the check boxes here raises their CheckedChanged handlers. Assigning a stored
    ''' trackbar value outside the bar's range throws, which Initialize's On Error Resume Next skips
    ''' past.
    ''' </summary>
    Private Sub ReadSettingsFromPersistentMemory()
        txtPath1.Text = PhotoRT.PM.FitsBlinkerForm.Fits1Path
        txtPath2.Text = PhotoRT.PM.FitsBlinkerForm.Fits2Path
        trkContrast.Value = PhotoRT.PM.FitsBlinkerForm.BlinkContrast
        trkInterval.Value = PhotoRT.PM.FitsBlinkerForm.BlinkInterval
        _inverted = PhotoRT.PM.FitsBlinkerForm.BlinkNegative
        ImagesAligned_CB.Checked = PhotoRT.PM.FitsBlinkerForm.ImagesPreAligned
        SaveAligned2_CB.Checked = PhotoRT.PM.FitsBlinkerForm.SaveAligned
        FineAlignment_CB.Checked = PhotoRT.PM.FitsBlinkerForm.FineAlignment
        RemoveHotpixels_CB.Checked = PhotoRT.PM.FitsBlinkerForm.RemoveHotpixels
    End Sub

End Class
