' Lets the user pick a star on a FITS image and find the aperture radius with the highest
' signal-to-noise ratio. The result is shown in three plots and in a zoomed crop of the image. The
' constructor extracts stars from the parent file, and Initialize must then be called to show the
' form and restore the saved maximum radius and zoom. ComputeOptimalAperture drives each
' measurement: FindCentroid refines the clicked point, and CalculateIntensitySNR fills
' MeasuredStar.Measures with one tuple per radius. The SNR, curve-of-growth and profile plots then
' read that list in turn, each running only if the previous one returned True. PlotSNRcurve sets
' OptimalSNRradius, which the other plots mark and UpdateImage draws as a red circle; -1 means no
' optimum.
Imports ScottPlot.WinForms
Imports System.Windows.Forms.DataVisualization.Charting
Imports Accord.Math.Optimization.Losses
Imports PhotoRT.Base
Imports PhotoRT.APR

''' <summary>
''' Holds one star measurement at a time in mMeasuredStar. Most methods catch exceptions and report
''' failure only through a False result, cleared plots or an unchanged image.
''' </summary>
Public Class OptimalStarApertureSelectorForm
    ''' <summary>
    ''' The owning ID card form; its two selector flags are set True in Initialize and False in
    ''' Form_Close.
    ''' </summary>
    Public mParentIDCard As IDCardForm
    ''' <summary>
    ''' Taken from the ID card in the constructor; supplies the pixels, header size, contrast,
    ''' rotation angle and extracted-star list used by every measurement.
    ''' </summary>
    Private ParentFitsFile As FitsFile
    'Virtual astrometric solver used to load the list of extracted stars:
    Private mVirtualSolver As VirtualSolver
    'Star under investigation:
    Private mMeasuredStar As MeasuredStar
    'Original and cropped bitmaps:
    Private mMasterBitmap As Bitmap
    ''' <summary>
    ''' Region shown in Image_PB: a crop of mMasterBitmap centred on the star, rotated, and possibly
    ''' overlaid with the optimal-aperture circle.
    ''' </summary>
    Private mCroppedBitmap As Bitmap
    'Zoom factor of the picturebox:
    Private ScaleFactor As Double
    'Range of SNR curve:
    Private minRadius As Integer = 1
    ''' <summary>
    ''' Upper end of the radius sweep and of every plot's x axis. It is restored from settings in
    ''' Initialize and replaced by the spin box value, with 0 treated as 15.
    ''' </summary>
    Private maxRadius As Integer = 15
    ''' <summary>
    ''' Radius increment of the sweep. With 0.25, the SNR search window of 3 * (0.5 / 0.25) = 6
    ''' samples spans 1.5 pixels on either side, and the profile uses rings 0.25 pixels wide.
    ''' Multiples of 0.25 add exactly in binary floating point, which lets
    ''' GetAnnulusIntensityFromMeasures find radii by equality.
    ''' </summary>
    Private stepSizeRadius As Double = 0.25
    'Optimal radius as found on the SNR curve:
    Private OptimalSNRradius As Double

    ''' <summary>
    ''' True while the constructor runs, so the spin box handler neither saves settings nor
    ''' recomputes. It is cleared at the end of the constructor, before Initialize sets the spin
    ''' box.
    ''' </summary>
    Private InitialisationOngoing As Boolean = True
    ''' <summary>
    ''' The three plot controls are created once, docked into their panels in the Load handler, and
    ''' cleared and redrawn for each star.
    ''' </summary>
    Private ReadOnly SNRplot As New FormsPlot() With {.Dock = DockStyle.Fill}
    Private ReadOnly CoGplot As New FormsPlot() With {.Dock = DockStyle.Fill}
    Private ReadOnly StarProfileplot As New FormsPlot() With {.Dock = DockStyle.Fill}
#Region "Form loading, activating, closing actions"
    ''' <summary>
    ''' Places the window and makes it an MDI child of PhotoRT, then hooks every control's Click so
    ''' a click anywhere raises the form; errors are ignored.
    ''' </summary>
    Private Sub Form_Loading(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            'Put the dialog in the bottom-right corner of the screen:
            Me.StartPosition = FormStartPosition.Manual
            ' Puts the window's top-left corner at the screen's bottom-right corner. Initialize
            ' places the window again after Show, which replaces this location.
            Dim newLocation As New Point(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)
            Me.Location = newLocation
            'To get an undocked form:
            Me.MdiParent = PhotoRT
            'Insert this code after setting the MDIParent of your form to bring
            'the current form in focus when the user is Clicking anywhere within it.
            Call HandleClickRecursive(Me)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Draws four short black tick marks just outside Image_PB, one on each side, aligned with its
    ''' centre lines. They mark the centre of the picture box, where the star and the aperture
    ''' circle are drawn.
    ''' </summary>
    Private Sub Form1_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        Using pen As New Pen(Color.Black, 1)
            'Draw cross hairs at image PB centre:
            Dim centerX As Integer = CInt(Image_PB.Left + Image_PB.Width / 2)
            Dim centerY As Integer = CInt(Image_PB.Top + Image_PB.Height / 2)
            'Draw horizontal crosshair:
            Dim x1 As Integer = Image_PB.Left - sx(10)
            ' The left mark runs from sx(10) left of the box to its left edge; the right mark
            ' mirrors it beyond the right edge.
            Dim x2 As Integer = Image_PB.Left
            e.Graphics.DrawLine(pen, x1, centerY, x2, centerY)
            x1 = Image_PB.Left + Image_PB.Width
            x2 = x1 + sx(10)
            e.Graphics.DrawLine(pen, x1, centerY, x2, centerY)
            ' The top mark ends at the box's top edge; the bottom one starts sy(10) below the
            ' bottom edge and ends on it.
            Dim y1 As Integer = Image_PB.Top - sy(10)
            Dim y2 As Integer = y1 + sy(10)
            e.Graphics.DrawLine(pen, centerX, y1, centerX, y2)
            y1 = Image_PB.Top + Image_PB.Height + sy(10)
            y2 = y1 - sy(10)
            e.Graphics.DrawLine(pen, centerX, y1, centerX, y2)
        End Using
    End Sub

    'In order to activate a form this code is needed for any control inside the form:
    Protected Sub HandleClickRecursive(Container As Control)
        'Ensure the Control Handler is Applied
        AddHandler Container.Click, AddressOf Control_Click
        ' The container itself and each child get Control_Click, and the recursion reaches
        ' controls nested at any depth.
        For Each ctrl As Control In Container.Controls
            AddHandler ctrl.Click, AddressOf Control_Click
            'Recursive - So we can get all nested Controls
            Call HandleClickRecursive(ctrl)
        Next
    End Sub
    Private Sub Control_Click(sender As Object, e As EventArgs)
        'If any Control is clicked, then bring this form to the front
        Me.BringToFront()
    End Sub

    ''' <summary>
    ''' Runs on any close: clears both flags on the parent, releases the bitmaps and writes settings
    ''' to file. Exceptions are ignored, so the close goes ahead.
    ''' </summary>
    Private Sub Form_Close(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            WaitCursor(False)

            mParentIDCard.mStarApertureSelectorFormVisible = False
            mParentIDCard.mStarApertureSelectionOngoing = False

            mMasterBitmap?.Dispose()
            mCroppedBitmap?.Dispose()
            Image_PB.Image?.Dispose()
            CollectMemory()
            PhotoRT.PM.WriteMemoryToFile(False)
        Catch ex As Exception
        End Try
    End Sub
    Private Sub Form_Activate(sender As Object, e As EventArgs) Handles Me.Activated
        PhotoRT.ExtendedBringToFront(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Must be called after the constructor to show the form; returns False if anything throws.
    ''' InitialisationOngoing is already False here, so setting maxRadius_UD.Value runs its change
    ''' handler when the value actually changes.
    ''' </summary>
    Public Function Initialize() As Boolean
        Try
            mParentIDCard.mStarApertureSelectorFormVisible = True
            mParentIDCard.mStarApertureSelectionOngoing = True
            ' Show raises Load, so both Load handlers run inside this call, before the placement
            ' and settings below.
            Me.MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
            Me.Show()
            ParentChildWindowPlacement(mParentIDCard, Me, eWindowPlacementMethod.cTopRightPlacement)

            ' A stored 0 means there is no saved value, and 15 is used instead. For example, a
            ' saved 20 gives a sweep from 1 to 20.
            maxRadius = CInt(PhotoRT.PM.IDCard.OptimalRadiusFinder_MaxRadius)
            If maxRadius = 0 Then maxRadius = 15
            maxRadius_UD.Value = maxRadius
            maxRadius_UD.Refresh()

            ' Zoom factor for the displayed image: a stored 0 becomes 2, twice the image's pixel
            ' size.
            ScaleFactor = PhotoRT.PM.IDCard.OptimalRadiusFinder_ScaleFactor
            If ScaleFactor = 0 Then ScaleFactor = 2
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Docks the three plot controls into their panels and sets titles and axis labels; data are
    ''' added later by the Plot functions.
    ''' </summary>
    Private Sub StarApertureSelectorForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.SNRpanel.Controls.Add(SNRplot)
        Me.CoGpanel.Controls.Add(CoGplot)
        Me.StarProfilePanel.Controls.Add(StarProfileplot)

        SNRplot.Plot.Title("Signal-to-Noise Ratio")
        SNRplot.Plot.Axes.Title.Label.FontSize = 16
        SNRplot.Plot.Axes.Title.Label.Bold = True

        CoGplot.Plot.Title("Curve of Growth")
        CoGplot.Plot.Axes.Title.Label.FontSize = 16
        CoGplot.Plot.Axes.Title.Label.Bold = True

        StarProfileplot.Plot.Title("Star Profile")
        StarProfileplot.Plot.Axes.Title.Label.FontSize = 16
        StarProfileplot.Plot.Axes.Title.Label.Bold = True

        SNRplot.Plot.Axes.Bottom.Label.Text = "Aperture radius (pixels)"
        SNRplot.Plot.Axes.Bottom.Label.FontSize = 14
        SNRplot.Plot.Axes.Bottom.Label.Bold = False
        SNRplot.Plot.Axes.Left.Label.Text = "SNR"
        SNRplot.Plot.Axes.Left.Label.FontSize = 14
        SNRplot.Plot.Axes.Left.Label.Bold = False

        CoGplot.Plot.Axes.Bottom.Label.Text = "Aperture radius (pixels)"
        CoGplot.Plot.Axes.Bottom.Label.FontSize = 14
        CoGplot.Plot.Axes.Bottom.Label.Bold = False
        CoGplot.Plot.Axes.Left.Label.Text = "Normalized flux"
        CoGplot.Plot.Axes.Left.Label.FontSize = 14
        CoGplot.Plot.Axes.Left.Label.Bold = False

        StarProfileplot.Plot.Axes.Bottom.Label.Text = "Aperture radius (pixels)"
        StarProfileplot.Plot.Axes.Bottom.Label.FontSize = 14
        StarProfileplot.Plot.Axes.Bottom.Label.Bold = False
        StarProfileplot.Plot.Axes.Left.Label.Text = "Mean ADU"
        StarProfileplot.Plot.Axes.Left.Label.FontSize = 14
        StarProfileplot.Plot.Axes.Left.Label.Bold = False

        SNRplot.Refresh()
        CoGplot.Refresh()
        StarProfileplot.Refresh()
    End Sub
    ''' <summary>
    ''' Prepares star data before the form is shown. It attaches a new VirtualSolver to the FITS
    ''' file, clears the file's extracted-star list, runs extraction and loads the results into the
    ''' solver. FindCentroid later looks up the clicked star in that list. On an exception, only the
    ''' wait cursor is reset.
    ''' </summary>
    Public Sub New(ByVal mParentIDCardForm As IDCardForm)
        'Show waiting cursor:
        Try
            WaitCursor(True)

            ' This call is required by the designer.
            InitialisationOngoing = True
            InitializeComponent()
            ' Add any initialization after the InitializeComponent() call.
            'Get a refence to the parent FITS file:
            mParentIDCard = mParentIDCardForm
            ParentFitsFile = mParentIDCard.FitsFile
            ParentFitsFile.PM = PhotoRT.PM
            mVirtualSolver = New VirtualSolver(PhotoRT.PM, ParentFitsFile)
            ParentFitsFile.Solver = mVirtualSolver
            mVirtualSolver.ParentFitsImage = ParentFitsFile.MyFitsImage
            ParentFitsFile.ListOfExtractedStars.Clear()
            Dim b As Boolean = ParentFitsFile.PExtractStars
            ' Loading into the solver is attempted only if PExtractStars is True, since AndAlso
            ' short-circuits.
            b = b AndAlso mVirtualSolver.LoadExtractedStars()
            InitialisationOngoing = False
            WaitCursor(False)
        Catch ex As Exception
            WaitCursor(False)
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the displayed image. It renders the whole FITS image with percentile contrast
    ''' limits and scales it by ScaleFactor into mMasterBitmap. It then crops a picture-box-sized
    ''' region around the star, rotates it by the file's rotation angle and overlays the
    ''' optimal-aperture circle. It needs mMeasuredStar to be set; otherwise the exception is
    ''' swallowed and the old image stays.
    ''' </summary>
    Private Sub UpdateImage()
        Try
            'First create a new bitmap from the parentFITS file:
            Dim myImage As FITSImage = ParentFitsFile.MyFitsImage
            Dim w As Integer = ParentFitsFile.HeaderWidth
            Dim h As Integer = ParentFitsFile.HeaderHeight

            'Compute min-max limits based on selected bounds:
            Dim limits() As Double = ParentFitsFile.GetPercentileContrastLimits(myImage.Image,
                                                                                   ParentFitsFile.Contrast,
                                                                                   myImage.Min, myImage.Max)

            ' The earlier scaled bitmap is only used to crop from, and the full-size one only to scale.
            mMasterBitmap?.Dispose()
            ' The unscaled render is disposed at the end of the Using block, and only the scaled
            ' copy is kept. For example, a 1000 x 800 image at ScaleFactor 2 gives a 2000 x 1600
            ' master bitmap.
            Using fullBitmap As Bitmap = MyFITS.MyBitMap.FITSImageToBmp(myImage, 0, 0, Not ParentFitsFile.NegativeImage, limits,
                                                                                                              True)
                'Scale the image using zoomFactor:
                mMasterBitmap = New Bitmap(fullBitmap, New Size(CInt(w * ScaleFactor), CInt(h * ScaleFactor)))
            End Using

            'Get centre position of cropped/scaled bitmap:
            Dim targetPicCentreX As Double = ParentFitsFile.HeaderWidth / 2 * ScaleFactor
            Dim targetPicCentreY As Double = ParentFitsFile.HeaderHeight / 2 * ScaleFactor
            'Get the offset of the star centroid from the image centre:
            Dim dx As Double = mMeasuredStar.CentroidX * ScaleFactor - targetPicCentreX
            ' The crop is centred on the image centre minus this offset, which is the centroid
            ' reflected through the image centre. For example, with width 100 and ScaleFactor 2
            ' the centre is 100; a centroid at X 30 becomes 60, giving dx = -40 and a crop centred
            ' at X 140.
            Dim dy As Double = mMeasuredStar.CentroidY * ScaleFactor - targetPicCentreY
            'Now crop the bitmap to fit the picture PB:
            mCroppedBitmap = CropBitMap(mMasterBitmap, targetPicCentreX - dx, targetPicCentreY - dy, Image_PB.Width, Image_PB.Height)

            'Rotate the image depending on the estimated rotation angle:
            Select Case ParentFitsFile.RotationAngle
                ' Only these four angles rotate the crop; any other value leaves it as cropped.
                ' The mapping is offset by 180 degrees, so angle 0 rotates by 180 and angle 180
                ' not at all.
                Case -90 : mCroppedBitmap.RotateFlip(RotateFlipType.Rotate90FlipNone)
                Case 0 : mCroppedBitmap.RotateFlip(RotateFlipType.Rotate180FlipNone)
                Case 90 : mCroppedBitmap.RotateFlip(RotateFlipType.Rotate270FlipNone)
                Case 180 : mCroppedBitmap.RotateFlip(RotateFlipType.RotateNoneFlipNone)
            End Select

            ' -1 is the no-optimum marker set by ComputeOptimalAperture or PlotSNRcurve; no circle
            ' is drawn then.
            If OptimalSNRradius <> -1 Then
                Using g As Graphics = Graphics.FromImage(mCroppedBitmap)
                    ' rad is the circle's diameter in displayed pixels: the radius doubled and
                    ' multiplied by ScaleFactor. For example, radius 4.5 at ScaleFactor 2 gives
                    ' 18, and the bounding box starts 9 pixels up and left of the picture-box
                    ' centre.
                    Dim rad As Double = OptimalSNRradius * 2 / (1 / ScaleFactor)
                    Dim thick As Single = 2.0F
                    Dim p As New Pen(Color.Red, thick)

                    Dim x As Integer = CInt(Image_PB.Width / 2 - rad / 2)
                    Dim y As Integer = CInt(Image_PB.Height / 2 - rad / 2)
                    Dim r As New Rectangle(x, y, rad, rad)
                    Using (p)
                        g.DrawEllipse(p, r)
                    End Using
                    g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                End Using
            End If

            ' The bitmap shown until now is released once the new one has taken its place.
            Dim shownBitmap As Image = Image_PB.Image
            Image_PB.Image = mCroppedBitmap
            shownBitmap?.Dispose()
            ' Lets pending paint messages run, so the new image shows before the caller continues.
            Application.DoEvents()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Any wheel movement changes the zoom by 0.2, whatever the size of Delta. The result is
    ''' clamped to 0.5–3.5, so one step up from 3.4 gives 3.6, which becomes 3.5. The image is then
    ''' rebuilt and the zoom saved to settings.
    ''' </summary>
    Private Sub Image_PB_MouseWheel(sender As Object, e As MouseEventArgs) Handles Image_PB.MouseWheel
        'Allow to zoom in and out the image by using the mouse wheel:
        Dim zoomStep As Double = 0.2
        If e.Delta > 0 Then
            ScaleFactor += zoomStep
        ElseIf e.Delta < 0 Then
            ScaleFactor -= zoomStep
        End If

        'Limit the zoom level:
        If ScaleFactor > 3.5 Then ScaleFactor = 3.5
        If ScaleFactor < 0.5 Then ScaleFactor = 0.5

        'Re-create and scale the master bitmap using the new zoom factor:
        UpdateImage()

        Me.Image_PB.Invalidate()
        PhotoRT.PM.IDCard.OptimalRadiusFinder_ScaleFactor = ScaleFactor
    End Sub
    ''' <summary>
    ''' Entry point for measuring a star at an image position. A fresh MeasuredStar discards earlier
    ''' measures, then the centroid is refined and the radius sweep is run. The three plots are
    ''' drawn in a chain, each only if the one before returned True. A failed sweep clears the plots
    ''' and the circle, and a failed SNR plot clears all plots; UpdateImage runs in both cases. An
    ''' exception instead blanks the label and the plots.
    ''' </summary>
    Public Sub ComputeOptimalAperture(ByVal StarX As Integer, ByVal StarY As Integer)
        Try
            mMeasuredStar = New MeasuredStar()
            FindCentroid(StarX, StarY)
            Dim X As String = Math.Round(mMeasuredStar.CentroidX, 1).ToString
            Dim Y As String = Math.Round(mMeasuredStar.CentroidY, 1).ToString
            ' Appends a zero decimal in the current culture's separator when rounding left a whole
            ' number. This way the label always shows one decimal; 12 becomes "12.0" with a point
            ' separator.
            Dim sep As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
            If Not X.Contains(sep) Then
                X &= sep & "0"
            End If
            If Not Y.Contains(sep) Then
                Y &= sep & "0"
            End If
            StarCentroid_Lbl.Text = "X: " & X & "  Y: " & Y
            ' Guards the sweep against an unset maximum, matching the default in Initialize.
            If maxRadius = 0 Then maxRadius = 15

            Dim b As Boolean = CalculateIntensitySNR(minRadius, maxRadius)
            If Not b Then
                'Something went wrong in computing the SNR-radius values:
                OptimalSNRradius = -1
                ErasePlots()
                UpdateImage()
                Exit Sub
            Else
                If PlotSNRcurve() Then
                    If PlotNormalizedTotalIntensityCurve() Then
                        PlotStarProfileCurve()
                    End If
                Else
                    ErasePlots()
                End If

            End If
            UpdateImage()
        Catch ex As Exception
            StarCentroid_Lbl.Text = ""
            StarCentroid_Lbl.Refresh()
            ErasePlots()
        End Try
    End Sub

    Private Sub ErasePlots()
        SNRplot.Plot.Clear()
        CoGplot.Plot.Clear()
        StarProfileplot.Plot.Clear()

        SNRplot.Plot.HideLegend()
        CoGplot.Plot.HideLegend()
        StarProfileplot.Plot.HideLegend()
        SNRplot.Refresh()
        CoGplot.Refresh()
        StarProfileplot.Refresh()
    End Sub

    ''' <summary>
    ''' Sets mMeasuredStar's centroid from the clicked pixel. If the nearest extracted star lies
    ''' within 3 pixels, its coordinates are used and it stays in ExtractedStar, which the APR calls
    ''' receive. Otherwise ExtractedStar is cleared and FWHMfitter computes a centroid near the
    ''' click, with the clicked position kept if that fails. An exception leaves whatever centroid
    ''' was set so far.
    ''' </summary>
    Private Sub FindCentroid(ByVal StarX As Integer, ByVal StarY As Integer)
        Try
            mMeasuredStar.CentroidX = StarX
            mMeasuredStar.CentroidY = StarY
            Dim Distance As Double
            Call ParentFitsFile.FindNearestExtractedStar(StarX, StarY, Distance, mMeasuredStar.ExtractedStar)
            ' A distance of exactly 3 still counts as a match with the extracted star.
            If Distance > 3 Then
                'Try to find the star centroid using the FWHM fitter:
                mMeasuredStar.ExtractedStar = Nothing
                Dim FWHMfitter As New FWHMfitter(ParentFitsFile)
                Dim X As Double
                Dim Y As Double
                Dim b As Boolean = FWHMfitter.CalculateCentroid(StarX, StarY, X, Y)
                If b Then mMeasuredStar.CentroidX = X
                If b Then mMeasuredStar.CentroidY = Y
            Else
                mMeasuredStar.CentroidX = mMeasuredStar.ExtractedStar.X
                mMeasuredStar.CentroidY = mMeasuredStar.ExtractedStar.Y
            End If

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Sweeps the aperture radius from startRadius to endRadius in stepSizeRadius steps. For each
    ''' radius measured, it appends (radius, SNR, intensity, background median) to
    ''' mMeasuredStar.Measures. Gap and annulus come from the main settings, and only the aperture
    ''' changes per step; with 1 to 15 in 0.25 steps there are 57 radii. A radius is skipped when
    ''' the background fails or has zero standard deviation, or the intensity fails, so Measures can
    ''' have gaps. An APR that fails Init ends the sweep with False.
    ''' </summary>
    Private Function CalculateIntensitySNR(ByVal startRadius As Double, ByVal endRadius As Double) As Boolean
        Try
            Dim NewApertureRings As New APR.RingSet(PhotoRT.PM.MainLevel.ApertureRings_Aperture,
                                                    PhotoRT.PM.MainLevel.ApertureRings_Gap,
                                                    PhotoRT.PM.MainLevel.ApertureRings_Annulus, PhotoRT.PM,
                                                    ParentFitsFile, True)
            NewApertureRings.FWHMbased = False 'Be sure 2 find the linear optimal radius
            Dim a As Double = startRadius
            Dim b As Double = endRadius
            Dim step1 As Double = stepSizeRadius
            ' A Double loop counter with exact 0.25 steps from a whole-number start reaches
            ' endRadius exactly, so the last radius is included.
            For aperture As Double = a To b Step step1
                NewApertureRings.Aperture = aperture
                Dim ap As APR = New APR(mMeasuredStar.CentroidX, mMeasuredStar.CentroidY,
                        NewApertureRings, APR.eBackgroundType.Median, ParentFitsFile, PhotoRT.PM)
                If Not ap.Init(PhotoRT.PM) Then Return False
                Dim Ar As APR.ApertureResult = New APR.ApertureResult
                If Not ap.BackgroundValues(Ar, 0, 0, mMeasuredStar.ExtractedStar, False) Then Continue For
                If Ar.BackgroundStDev = 0 Then Continue For
                If Not ap.IntensityValues(Ar, mMeasuredStar.ExtractedStar) Then Continue For
                mMeasuredStar.Measures.Add(New ValueTuple(Of Double, Double, Double, Double)(aperture, Ar.SNR, Ar.Intensity, Ar.BackgroundMedian))
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Plots SNR against radius with a smoothed polynomial fit, then looks for the optimum near the
    ''' highest SNR in the first half of the sweep. The extremum of the fitted polynomial inside
    ''' that window becomes OptimalSNRradius, marked with purple lines and a legend entry. Returns
    ''' False, with OptimalSNRradius = -1, when no extremum is found or anything throws; the caller
    ''' then erases all plots.
    ''' </summary>
    Private Function PlotSNRcurve() As Boolean
        Dim MinMax As Double
        Dim MinMaxSNR As Double
        Dim OptimumFound As Boolean
        Dim OptimumType As String
        Try
            Dim aperturesSNR() As Double = mMeasuredStar.Measures.Select(Function(m) m.Item1).ToArray()
            Dim SNRs() As Double = mMeasuredStar.Measures.Select(Function(m) m.Item2).ToArray()

            SNRplot.Plot.Axes.Rules.Clear()
            SNRplot.Plot.Clear()
            Dim scatterSNR = SNRplot.Plot.Add.Scatter(aperturesSNR, SNRs)
            scatterSNR.MarkerSize = 5
            scatterSNR.LineWidth = 1
            scatterSNR.Smooth = False
            scatterSNR.Color = ScottPlot.Colors.DarkBlue
            scatterSNR.LegendText = "SNR curve"

            'Smooth SNR curve:
            Dim fit As New PolynomialFit()
            ' Radii and SNRs are paired into points for the fit; PointF stores Single, so the fit
            ' receives single-precision values.
            Dim s As List(Of PointF) = New List(Of PointF)(aperturesSNR.Zip(SNRs, Function(x, y) New PointF(x, y)))

            Dim coefficients As New List(Of Double)
            ' Least-squares polynomial fit with 11 passed as the order. The Horner loop below
            ' evaluates the returned coefficients with element j multiplying x to the power j.
            coefficients = fit.FindPolynomialLeastSquaresFit(s, 11)

            Dim minX As Double = Accord.Math.Matrix.Min(aperturesSNR)
            Dim maxX As Double = Accord.Math.Matrix.Max(aperturesSNR)
            ' The curve is sampled 2% beyond each end of the data; for example, 1–15 widens to
            ' 0.72–15.28.
            Dim xMargin As Double = (maxX - minX) * 0.02
            minX -= xMargin
            maxX += xMargin

            ' Generate x values for plotting:
            Dim numPoints As Integer = 300
            Dim xValues(numPoints - 1) As Double
            Dim step1 As Double = (maxX - minX) / (numPoints - 1)
            For i As Integer = 0 To numPoints - 1
                xValues(i) = minX + i * step1
            Next

            ' Calculate y values using the polynomial coefficients:
            Dim coefficientsArray As Double() = coefficients.ToArray()

            Dim yValues(numPoints - 1) As Double
            For i As Integer = 0 To numPoints - 1
                Dim x As Double = xValues(i)
                Dim y As Double = 0
                ' Horner's rule evaluated from the highest coefficient down. For coefficients [1,
                ' 2, 3] and x = 2 it gives ((3)*2 + 2)*2 + 1 = 17.
                For j As Integer = coefficientsArray.Length - 1 To 0 Step -1
                    y = y * x + coefficientsArray(j)
                Next
                yValues(i) = y
            Next
            ' Remove the first 5 points:
            xValues = xValues.Skip(5).ToArray()
            yValues = yValues.Skip(5).ToArray()

            ' Remove the last 5 points:
            xValues = xValues.Take(xValues.Length - 5).ToArray()
            yValues = yValues.Take(yValues.Length - 5).ToArray()
            ' Plot the curve:
            Dim scatter2 = SNRplot.Plot.Add.Scatter(xValues, yValues)
            scatter2.MarkerSize = 0
            scatter2.Color = ScottPlot.Colors.Crimson
            scatter2.LineWidth = 2.0F
            scatter2.Smooth = False
            scatter2.LegendText = "SNR smoothed"

            'Find the maximum SNR within the first half of the data:
            Dim res As Integer = CInt(SNRs.Count / 2)
            Dim FirstHalf() As Double = SNRs.Take(res).ToArray
            Dim indexSNRmax As Integer = Array.IndexOf(FirstHalf, Accord.Math.Matrix.Max(FirstHalf))
            ' minRes is the number of samples per half pixel (2 at step 0.25), so the window is 6
            ' samples on each side of the peak. The peak index is clamped so the window stays
            ' inside the data. For example, a peak at index 3 moves to 6, giving a search from
            ' aperturesSNR(0) to aperturesSNR(12), radius 1.0 to 4.0 when no radius was skipped.
            Dim minRes As Double = 0.5 / stepSizeRadius
            If indexSNRmax < 3 * minRes Then indexSNRmax = CInt(3 * minRes)
            If indexSNRmax > aperturesSNR.Count - 3 * minRes Then indexSNRmax = CInt(aperturesSNR.Count - 3 * minRes)

            ' CalcExtrema receives the same coefficients and the radius window, and its results
            ' are read back from MinMax, MinMaxSNR and OptimumFound.
            fit.CalcExtrema(coefficients, aperturesSNR(CInt(indexSNRmax - 3 * minRes)), aperturesSNR(CInt(indexSNRmax + 3 * minRes)), MinMax,
                            MinMaxSNR, OptimumType, OptimumFound)

            Dim SNRstring As String
            If OptimumFound Then
                'Plot optimal radius cross-hairs:
                OptimalSNRradius = MinMax
                SNRplot.Plot.Add.VerticalLine(MinMax, color:=ScottPlot.Colors.Purple, pattern:=ScottPlot.LinePattern.Solid)
                SNRplot.Plot.Add.HorizontalLine(MinMaxSNR, color:=ScottPlot.Colors.Purple, pattern:=ScottPlot.LinePattern.Solid)
                SNRstring = $"{MinMax:F1}"
                Dim Vmax As ScottPlot.AxisLimits = SNRplot.Plot.Axes.GetLimits()
                ' The value label sits 0.1 pixel to the right of the line, at 90% of the optimal
                ' SNR.
                SNRplot.Plot.Add.Text(SNRstring, x:=MinMax + 0.1, y:=MinMaxSNR * 0.9)
                SNRplot.Plot.Legend.ManualItems.Clear()
                SNRplot.Plot.Legend.ManualItems.Add(
                        New ScottPlot.LegendItem With {
                        .LabelText = "Optimal radius @ " & $"{MinMax:F1}",
                        .LineColor = ScottPlot.Colors.Purple,
                        .LineWidth = 2,
                        .MarkerShape = ScottPlot.MarkerShape.Cross
                        })
            Else
                OptimalSNRradius = -1
                Return False
            End If

            SNRplot.Plot.Axes.SetLimits(0, Accord.Math.Matrix.Max(aperturesSNR), Accord.Math.Matrix.Min(SNRs), Accord.Math.Matrix.Max(SNRs))
            Dim tickGen = New ScottPlot.TickGenerators.NumericManual()
            ' Major ticks go at each whole radius from minRadius to maxRadius, with minor ticks
            ' halfway between. With 1 and 15 that is 15 labelled ticks and 14 minor ones.
            For i = minRadius To maxRadius
                tickGen.AddMajor(i, i.ToString())
            Next
            ' Add a minor tick between each pair of major ticks (+0.5)
            For i = minRadius To maxRadius - 1
                tickGen.AddMinor(i + 0.5)
            Next
            SNRplot.Plot.Axes.Bottom.TickGenerator = tickGen
            ' The boundary rule keeps panning and zooming within 0..maxRadius and 0..110% of the
            ' highest measured SNR.
            SNRplot.Plot.Axes.Rules.Add(
            New ScottPlot.AxisRules.MaximumBoundary(
            SNRplot.Plot.Grid.XAxis,
            SNRplot.Plot.Grid.YAxis,
            limits:=New ScottPlot.AxisLimits(0, maxRadius, 0, Accord.Math.Matrix.Max(SNRs) * 1.1)))
            SNRplot.Plot.Axes.SetLimits(0, maxRadius, 0, Accord.Math.Matrix.Max(SNRs) * 1.1)
            SNRplot.Plot.ShowLegend(alignment:=ScottPlot.Alignment.LowerRight)
            SNRplot.Refresh()
            Return True

        Catch ex As Exception
            OptimalSNRradius = -1
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Draws the curve of growth: measured intensity normalized by its maximum against radius, with
    ''' an order-8 polynomial smoothing, three shaded zones and the optimal SNR radius. It relies on
    ''' PlotSNRcurve having set OptimalSNRradius. The undersized zone ends at the radius where an
    ''' order-7 fit bends most sharply, judged by its second derivative. The target zone ends where
    ''' the smoothed flux first reaches 98% of its plateau, and the noise zone runs from there to
    ''' maxRadius.
    ''' </summary>
    Private Function PlotNormalizedTotalIntensityCurve() As Boolean
        Try
            Dim apertureCOG() As Double = mMeasuredStar.Measures.Select(Function(m) m.Item1).ToArray()
            Dim Intensity() As Double = mMeasuredStar.Measures.Select(Function(m) m.Item3).ToArray()
            Dim maxIntensity As Double = Accord.Math.Matrix.Max(Intensity)


            ' Normalize intensities based on the full set of data
            Dim normalizedIntensity() As Double = Intensity.Select(Function(f) f / maxIntensity).ToArray()

            CoGplot.Plot.Axes.Rules.Clear()
            CoGplot.Plot.Clear()

            Dim scatterCoG = CoGplot.Plot.Add.Scatter(apertureCOG, normalizedIntensity)
            scatterCoG.MarkerSize = 5
            scatterCoG.LineWidth = 1
            scatterCoG.Smooth = False
            scatterCoG.Color = ScottPlot.Colors.DarkBlue
            scatterCoG.LegendText = "Normalized Flux curve"

            'Smooth CoG curve with polynomal fit:
            Dim fit As New PolynomialFit()
            Dim s As List(Of PointF) = New List(Of PointF)(apertureCOG.Zip(normalizedIntensity, Function(x, y) New PointF(x, y)))
            'Add a node at the origin to improve fit:
            s.Insert(0, New PointF(0, 0))
            ' After the first insert, s(1) is the first measured point, so this anchor sits at
            ' radius 0.5 with half its normalized flux. A first point of 0.3 gives (0.5, 0.15).
            ' Together with (0, 0), it ties the fit's start towards the origin.
            s.Insert(1, New PointF(0.5, s(1).Y / 2))

            Dim coefficients As New List(Of Double)
            coefficients = fit.FindPolynomialLeastSquaresFit(s, 8)

            Dim minX As Double = 0
            ' The smoothed curve starts at 0, matching the origin anchor, and extends 2% past the
            ' largest radius.
            Dim maxX As Double = Accord.Math.Matrix.Max(apertureCOG)
            Dim xMargin As Double = (maxX - minX) * 0.02
            maxX += xMargin

            ' Generate x values for plotting
            Dim numPoints As Integer = 300
            Dim xValues(numPoints - 1) As Double
            Dim step1 As Double = (maxX - minX) / (numPoints - 1)
            For i As Integer = 0 To numPoints - 1
                xValues(i) = minX + i * step1
            Next

            ' Calculate y values using the polynomial coefficients
            Dim coefficientsArray As Double() = coefficients.ToArray()

            Dim yValues(numPoints - 1) As Double
            For i As Integer = 0 To numPoints - 1
                Dim x As Double = xValues(i)
                Dim y As Double = 0
                For j As Integer = coefficientsArray.Length - 1 To 0 Step -1
                    y = y * x + coefficientsArray(j)
                Next
                yValues(i) = y
            Next

            Dim scatter2 = CoGplot.Plot.Add.Scatter(xValues, yValues)
            scatter2.MarkerSize = 0
            scatter2.Color = ScottPlot.Colors.Crimson
            scatter2.LineWidth = 2.0F
            scatter2.Smooth = False
            scatter2.LegendText = "Flux smoothed"

            ' A second fit of order 7 on the same points supplies the second derivative. It is
            ' sampled on the sweep grid, so index i matches radius minRadius + i * stepSizeRadius.
            coefficients = fit.FindPolynomialLeastSquaresFit(s, 7)
            Dim secondDerivative As List(Of Double) = fit.SecondDerivateOfPolynomialFit(coefficients)

            Dim D2 As New List(Of Double)
            For x As Double = minRadius To maxRadius Step stepSizeRadius
                ' The minimum of the second derivative in the first half of the grid ends the
                ' undersized zone. With 57 samples the search covers indices 0–27, and index 6
                ' gives radius 1 + 6 * 0.25 = 2.5.
                D2.Add(fit.GetVal(secondDerivative, x))
            Next


            'Find the index of the minimum second derivative in the first half of the data:
            Dim indexImax As Integer = D2.IndexOf(D2.Take(CInt(D2.Count / 2)).Min)
            'Convert the index in radius:
            Dim firstDerivateMaxRadius As Double = minRadius + (indexImax * stepSizeRadius)
            'For a correct plotting, be sure the first derivate radius is never beyond the SNR-optimal radius:
            If firstDerivateMaxRadius > OptimalSNRradius Then
                ' Find the index of the first Y value larger than 0.5
                Dim indexInitHalfFlux As Integer = FindFirstIndexLargerThanX(yValues, 0.5)
                ' Here the rounded smoothed x of the first point at half flux is used as a grid
                ' index. For example, x = 2.1 becomes 2, giving radius 1 + 2 * 0.25 = 1.5, which
                ' is then capped at OptimalSNRradius. If no smoothed point reaches 0.5 the index
                ' is -1, the lookup throws and the method returns False.
                indexImax = CInt(xValues(indexInitHalfFlux))
                firstDerivateMaxRadius = minRadius + (indexImax * stepSizeRadius)
                firstDerivateMaxRadius = Math.Min(firstDerivateMaxRadius, OptimalSNRradius)
            End If

            'Plot undersized-zone (flux yield too low to correctly apply apperture photometry):
            Dim under As ScottPlot.Plottables.Rectangle = CoGplot.Plot.Add.Rectangle(0, firstDerivateMaxRadius, 0, 1.1)
            under.FillStyle.Color = ScottPlot.Colors.Orange.WithAlpha(0.2)
            under.LineStyle.Width = 0
            ' The plateau is 98% of the highest smoothed value among the first CInt(300 / 1.5) =
            ' 200 samples. For a maximum of 1.02 the limit is about 1.0, and the target zone ends
            ' at the first x reaching it. A -1 from the search makes the lookup throw and the
            ' method return False.
            Dim limit As Double = yValues.Take(CInt(yValues.Count / 1.5)).Max * 0.98
            Dim indexLimit As Integer = FindFirstIndexLargerThanX(yValues, limit)
            Dim NoneffectiveZoneX As Double = xValues(indexLimit)
            'Plot target-zone (optimal flux yield):
            Dim Target As ScottPlot.Plottables.Rectangle = CoGplot.Plot.Add.Rectangle(firstDerivateMaxRadius, NoneffectiveZoneX, 0, 1.1)
            Target.FillStyle.Color = ScottPlot.Colors.LightGreen.WithAlpha(0.2)
            Target.LineStyle.Width = 0
            'Plot noise-zone:
            Dim noneffective As ScottPlot.Plottables.Rectangle = CoGplot.Plot.Add.Rectangle(NoneffectiveZoneX, maxRadius, 0, 1.1)
            noneffective.FillStyle.Color = ScottPlot.Colors.Yellow.WithAlpha(0.2)
            noneffective.LineStyle.Width = 0
            ' The purple marker repeats the optimum from the SNR plot; its legend entry is added
            ' only when the radius is a number.
            CoGplot.Plot.Add.VerticalLine(OptimalSNRradius, color:=ScottPlot.Colors.Purple, pattern:=ScottPlot.LinePattern.Solid)
            Dim SNRstring As String = $"{OptimalSNRradius:F1}"
            CoGplot.Plot.Add.Text(SNRstring, x:=OptimalSNRradius + 0.1, y:=1)
            CoGplot.Plot.Legend.ManualItems.Clear()
            If Not Double.IsNaN(OptimalSNRradius) Then
                CoGplot.Plot.Legend.ManualItems.Add(
                        New ScottPlot.LegendItem With {
                        .LabelText = "Optimal SNR radius @ " & $"{OptimalSNRradius:F1}",
                        .LineColor = ScottPlot.Colors.Purple,
                        .LineWidth = 2,
                        .MarkerShape = ScottPlot.MarkerShape.Cross
                        })
            End If
            ' The three zone entries use 10-pixel lines in the zone colours as swatches.
            CoGplot.Plot.Legend.ManualItems.Add(
                        New ScottPlot.LegendItem With {
                        .LabelText = "Undersized zone",
                        .LineColor = ScottPlot.Colors.Orange.WithAlpha(0.4),
                        .LineWidth = 10,
                        .MarkerShape = ScottPlot.MarkerShape.filledSquare
                        })
            CoGplot.Plot.Legend.ManualItems.Add(
                        New ScottPlot.LegendItem With {
                        .LabelText = "Target zone",
                        .LineColor = ScottPlot.Colors.LightGreen.WithAlpha(0.4),
                        .LineWidth = 10,
                        .MarkerShape = ScottPlot.MarkerShape.filledSquare
                        })
            CoGplot.Plot.Legend.ManualItems.Add(
                        New ScottPlot.LegendItem With {
                        .LabelText = "Noise zone",
                        .LineColor = ScottPlot.Colors.Yellow.WithAlpha(0.7),
                        .LineWidth = 10,
                        .MarkerShape = ScottPlot.MarkerShape.filledSquare
                        })
            ' The boundary keeps panning within 0..maxRadius and 0..1.1, a little above the
            ' normalized maximum of 1.
            CoGplot.Plot.Axes.Rules.Add(
            New ScottPlot.AxisRules.MaximumBoundary(
            CoGplot.Plot.Grid.XAxis,
            CoGplot.Plot.Grid.YAxis,
            limits:=New ScottPlot.AxisLimits(0, maxRadius, 0, 1.1)))
            CoGplot.Plot.Axes.SetLimits(0, maxRadius, 0, 1.1)
            Dim tickGen = New ScottPlot.TickGenerators.NumericManual()
            For i = minRadius To maxRadius
                tickGen.AddMajor(i, i.ToString())
            Next
            ' Add a minor tick between each pair of major ticks (+0.5)
            For i = minRadius To maxRadius - 1
                tickGen.AddMinor(i + 0.5)
            Next
            CoGplot.Plot.Axes.Bottom.TickGenerator = tickGen
            CoGplot.Plot.ShowLegend()
            CoGplot.Refresh()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds a radial profile. For each ring from r to r + stepSizeRadius, starting at minRadius,
    ''' the intensity gained between the two apertures is divided by the ring's in-image pixel area,
    ''' giving mean ADU per pixel. A Moffat fit of these points is drawn, and its half-maximum
    ''' crossing gives the FWHM, shown with the optimal SNR radius and their ratio. Returns False
    ''' with fewer than 3 points, no half-maximum crossing, or an exception.
    ''' </summary>
    Private Function PlotStarProfileCurve() As Boolean
        Try
            Dim Measures As New List(Of ValueTuple(Of Double, Double))()

            For aperture As Double = minRadius To maxRadius - stepSizeRadius Step stepSizeRadius
                ' Example: aperture 3.0 with intensity 5000 and 3.25 with 5400 give a difference
                ' of 400. Over a ring of about 2π · 3.125 · 0.25 ≈ 4.9 pixels, that is about 82
                ' ADU per pixel.
                Dim EffectivePixels As Double = GetEffectiveAnnulusPixels(mMeasuredStar.CentroidX, mMeasuredStar.CentroidY, aperture, aperture + stepSizeRadius, ParentFitsFile.HeaderWidth, ParentFitsFile.HeaderHeight)
                ' Both ring edges are looked up in Measures by exact radius. This loop and the
                ' sweep both step by 0.25 from the same whole-number start, so the values match.
                Dim IntensityValue As Double = GetAnnulusIntensityFromMeasures(mMeasuredStar, aperture, aperture + stepSizeRadius)
                Measures.Add(New ValueTuple(Of Double, Double)(aperture, IntensityValue / EffectivePixels))
            Next

            Dim apertures() As Double = Measures.Select(Function(m) m.Item1).ToArray()
            Dim IntensityVal() As Double = Measures.Select(Function(m) m.Item2).ToArray()

            StarProfileplot.Plot.Axes.Rules.Clear()
            StarProfileplot.Plot.Clear()

            Dim scatterProfile = StarProfileplot.Plot.Add.Scatter(apertures, IntensityVal)
            scatterProfile.MarkerSize = 5
            scatterProfile.LineWidth = 1
            scatterProfile.Smooth = False
            scatterProfile.Color = ScottPlot.Colors.DarkBlue
            scatterProfile.LegendText = "Star profile"

            ' Fit the Moffat function to measured values:
            Dim result As MoffatFitter.MoffatParameters = Nothing 'Initialise result so that VB2008 does not complain that "result" can be undefined
            ' With the defaults there are 56 ring points, from 1.0 to 14.75.
            If Measures.Count >= 3 Then
                result = MoffatFitter.FitMoffat(Measures)
            Else
                Return False
            End If


            ' Generate values for plotting the fitted Moffat function:
            Dim minX As Double = 0
            Dim maxX As Double = Accord.Math.Matrix.Max(apertures)
            Dim xMargin As Double = (maxX - minX) * 0.02
            maxX += xMargin

            ' Generate x values for plotting:
            Dim numPoints As Integer = 300
            Dim xValues(numPoints - 1) As Double
            Dim step1 As Double = (maxX - minX) / (numPoints - 1)
            For i As Integer = 0 To numPoints - 1
                xValues(i) = minX + i * step1
            Next

            ' Calculate y values using the Moffat function:
            Dim yValues As Double() = New Double(numPoints - 1) {}
            For i As Integer = 0 To numPoints - 1
                Dim x As Double = xValues(i)
                ' The fitted I0, Alpha and Beta are evaluated on the same 300-sample grid used for
                ' the polynomial curves, starting at radius 0.
                Dim y As Double = MoffatFitter.MoffatFunction(x, result.I0, result.Alpha, result.Beta)
                yValues(i) = y
            Next

            Dim scatter2 = StarProfileplot.Plot.Add.Scatter(xValues, yValues)
            scatter2.MarkerSize = 0
            scatter2.Color = ScottPlot.Colors.Crimson
            scatter2.LineWidth = 2.0F
            scatter2.Smooth = False
            scatter2.LegendText = "Moffat fit"

            ' Scans outward from radius 0 for the first sample at or below half the fitted
            ' maximum; -1 means the curve never drops that far within the plotted range.
            Dim indexYval As Integer = FindFirstIndexSmallerThanX(yValues, (Accord.Math.Matrix.Max(yValues) / 2))
            If indexYval <> -1 Then
                Dim currentY As Double = yValues(indexYval)
                Dim prevY As Double = yValues(indexYval - 1)
                Dim halfMaxY As Double = Accord.Math.Matrix.Max(yValues) / 2
                Dim alpha As Double = (halfMaxY - currentY) / (prevY - currentY)

                Dim currentX As Double = xValues(indexYval)
                Dim prevX As Double = xValues(indexYval - 1)
                ' For example, with prev (2.00, 60), current (2.05, 45) and half max 50: alpha =
                ' 5/15 = 1/3, giving 2.05 − 0.05/3 ≈ 2.033. This is the radius of the half-maximum
                ' crossing, where the lines are drawn; the full width shown as FWHM is twice it.
                Dim HalfMaxRadius As Double = currentX - (currentX - prevX) * alpha
                Dim FWHM As Double = 2 * HalfMaxRadius

                StarProfileplot.Plot.Add.HorizontalLine(halfMaxY, color:=ScottPlot.Colors.Orange, pattern:=ScottPlot.LinePattern.Solid)
                StarProfileplot.Plot.Add.VerticalLine(HalfMaxRadius, color:=ScottPlot.Colors.Orange, pattern:=ScottPlot.LinePattern.Solid)
                Dim FWHMstring As String = $"{FWHM:F1}"
                StarProfileplot.Plot.Add.Text(FWHMstring, x:=HalfMaxRadius + 0.1, y:=Accord.Math.Matrix.Max(yValues) * 0.1)
                StarProfileplot.Plot.Add.VerticalLine(OptimalSNRradius, color:=ScottPlot.Colors.Purple, pattern:=ScottPlot.LinePattern.Solid)
                Dim SNRstring As String = $"{OptimalSNRradius:F1}"
                StarProfileplot.Plot.Add.Text(SNRstring, x:=OptimalSNRradius + 0.1, y:=Accord.Math.Matrix.Max(yValues))
                StarProfileplot.Plot.Legend.ManualItems.Clear()
                StarProfileplot.Plot.Legend.ManualItems.Add(
                        New ScottPlot.LegendItem With {
                        .LabelText = "FWHM @ " & $"{FWHM:F1}",
                        .LineColor = ScottPlot.Colors.Orange,
                        .LineWidth = 2,
                        .MarkerShape = ScottPlot.MarkerShape.Cross
                        })
                StarProfileplot.Plot.Legend.ManualItems.Add(
                        New ScottPlot.LegendItem With {
                        .LabelText = "Optimal SNR radius @ " & $"{OptimalSNRradius:F1}",
                        .LineColor = ScottPlot.Colors.Purple,
                        .LineWidth = 2,
                        .MarkerShape = ScottPlot.MarkerShape.Cross
                        })
                ' For example, 4.5 / 4.0 is shown as "= 1.1x FWHM". The white line makes this
                ' legend row read as text only.
                Dim ratio As Double = OptimalSNRradius / FWHM
                StarProfileplot.Plot.Legend.ManualItems.Add(
                        New ScottPlot.LegendItem With {
                        .LabelText = "= " & $"{ratio:F1}" & "x FWHM",
                        .LineColor = ScottPlot.Colors.White,
                        .LineWidth = 2,
                        .MarkerShape = ScottPlot.MarkerShape.Cross
                        })

            Else
                Return False
            End If

            StarProfileplot.Plot.Axes.SetLimits(0, Accord.Math.Matrix.Max(apertures), Accord.Math.Matrix.Min(IntensityVal), Accord.Math.Matrix.Max(IntensityVal))

            Dim tickGen = New ScottPlot.TickGenerators.NumericManual()
            For i = minRadius To maxRadius
                tickGen.AddMajor(i, i.ToString())
            Next
            ' Add a minor tick between each pair of major ticks (+0.5)
            For i = minRadius To maxRadius - 1
                tickGen.AddMinor(i + 0.5)
            Next
            StarProfileplot.Plot.Axes.Bottom.TickGenerator = tickGen


            ' For the y range, both the boundary and the final limits use the fitted curve's
            ' maximum rather than the measured points.
            StarProfileplot.Plot.Axes.Rules.Add(
            New ScottPlot.AxisRules.MaximumBoundary(
            StarProfileplot.Plot.Grid.XAxis,
            StarProfileplot.Plot.Grid.YAxis,
            limits:=New ScottPlot.AxisLimits(0, maxRadius, 0, Accord.Math.Matrix.Max(yValues) * 1.1)))
            StarProfileplot.Plot.Axes.SetLimits(0, maxRadius, 0, Accord.Math.Matrix.Max(yValues) * 1.1)
            StarProfileplot.Plot.ShowLegend(alignment:=ScottPlot.Alignment.UpperRight)
            StarProfileplot.Refresh()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Estimates the area, in pixels, of the ring between R_inner and R_outer around the centroid
    ''' that lies inside the image. The ring's bounding box is clipped to the image, and each pixel
    ''' (x, y), covering x..x+1 and y..y+1, is split into SubPixelSamples² points. Each point inside
    ''' both radii, tested inclusively, adds 1/SubPixelSamples² of a pixel. Pixels outside the image
    ''' are never visited, so rings near an edge get a smaller area; returns 0 on any exception.
    ''' </summary>
    Private Function GetEffectiveAnnulusPixels(ByVal StarCentroidX As Double, ByVal StarCentroidY As Double,
                                              ByVal R_inner As Double, ByVal R_outer As Double,
                                              ByVal ImageWidth As Integer, ByVal ImageHeight As Integer,
                                              Optional ByVal SubPixelSamples As Integer = 5) As Double
        'Calculate how many pixels of an annulus around the centroid [R_inner, R_outer] are inside the image
        'This way we can normalize the intensity within the annulus.
        Try
            ' Initialize the variable to store the resultant area.
            Dim area As Double = 0

            ' Calculate the bounding box of the outer circle within the image.
            Dim boundingBoxOuter As Integer = CInt(Math.Ceiling(R_outer))
            Dim xStartOuter As Integer = Math.Max(0, CInt(Math.Floor(StarCentroidX - boundingBoxOuter)))
            ' For centroid X 5.4 and R_outer 3.25 the half-size is Ceiling(3.25) = 4, so the box
            ' runs from x = 1 to 10 before clipping.
            Dim xEndOuter As Integer = Math.Min(ImageWidth - 1, CInt(Math.Ceiling(StarCentroidX + boundingBoxOuter)))
            Dim yStartOuter As Integer = Math.Max(0, CInt(Math.Floor(StarCentroidY - boundingBoxOuter)))
            Dim yEndOuter As Integer = Math.Min(ImageHeight - 1, CInt(Math.Ceiling(StarCentroidY + boundingBoxOuter)))
            'Count the number of effective pixels within the outer circle:
            For y As Integer = yStartOuter To yEndOuter
                For x As Integer = xStartOuter To xEndOuter
                    Dim partialArea As Double = 0
                    ' With the default of 5, each of the 25 points weighs 0.04, so a pixel with 10
                    ' points in the ring adds 0.4.
                    Dim subPixelWeight As Double = 1.0 / (SubPixelSamples * SubPixelSamples)

                    For subY As Integer = 0 To SubPixelSamples - 1
                        For subX As Integer = 0 To SubPixelSamples - 1
                            Dim subPixelCenterX As Double = x + (subX + 0.5) / SubPixelSamples
                            Dim subPixelCenterY As Double = y + (subY + 0.5) / SubPixelSamples

                            Dim dx As Double = subPixelCenterX - StarCentroidX
                            Dim dy As Double = subPixelCenterY - StarCentroidY
                            ' This holds the plain distance, which is compared directly with the
                            ' two radii.
                            Dim distanceSquare As Double = Math.Sqrt(dx * dx + dy * dy)

                            If (distanceSquare >= R_inner AndAlso distanceSquare <= R_outer) Then
                                partialArea += subPixelWeight
                            End If
                        Next
                    Next

                    area += partialArea
                Next
            Next

            Return area
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Returns the intensity gained between two aperture radii, read from Measures by exact match
    ''' on the radius. A radius missing from Measures yields a default tuple with intensity 0, so
    ''' the result is then the other intensity or its negation. Negative results are clamped to 0.
    ''' </summary>
    Private Function GetAnnulusIntensityFromMeasures(mMeasuredStar As MeasuredStar, ByVal innerRadius As Double, ByVal outerRadius As Double) As Double
        Dim outerMeasure As ValueTuple(Of Double, Double, Double, Double) = mMeasuredStar.Measures.FirstOrDefault(Function(m) m.Item1 = outerRadius)
        Dim innerMeasure As ValueTuple(Of Double, Double, Double, Double) = mMeasuredStar.Measures.FirstOrDefault(Function(m) m.Item1 = innerRadius)

        Dim outerIntensity As Double = outerMeasure.Item3 'Third item is the intensity
        Dim innerIntensity As Double = innerMeasure.Item3 'Third item is the intensity

        Dim intensityDifference As Double = outerIntensity - innerIntensity
        Return Math.Max(0, intensityDifference)
    End Function
    ''' <summary>
    ''' Returns the first index whose value is at or below x, or -1 when there is none.
    ''' </summary>
    Private Function FindFirstIndexSmallerThanX(y As Double(), x As Double) As Integer
        For i As Integer = 0 To y.Length - 1
            If y(i) <= x Then
                Return i
            End If
        Next
        Return -1 ' Value not found
    End Function
    ''' <summary>
    ''' Returns the first index whose value is at or above x, or -1 when there is none; used to find
    ''' where the smoothed growth curve reaches a flux level.
    ''' </summary>
    Private Function FindFirstIndexLargerThanX(y As Double(), x As Double) As Integer
        For i As Integer = 0 To y.Length - 1
            If y(i) >= x Then
                Return i
            End If
        Next
        Return -1 ' Value not found
    End Function
    ''' <summary>
    ''' Ignored while the constructor runs. Otherwise the new maximum is saved to settings at once.
    ''' If a star was measured, the whole measurement is redone from its centroid rounded to whole
    ''' pixels, so FindCentroid runs again from that point.
    ''' </summary>
    Private Sub maxRadius_UD_ValueChanged(sender As Object, e As EventArgs) Handles maxRadius_UD.ValueChanged
        If InitialisationOngoing Then Exit Sub
        PhotoRT.PM.IDCard.OptimalRadiusFinder_MaxRadius = maxRadius_UD.Value
        maxRadius = CInt(maxRadius_UD.Value)
        PhotoRT.PM.WriteMemoryToFile(False)
        If IsSomething(mMeasuredStar) Then
            ComputeOptimalAperture(CInt(mMeasuredStar.CentroidX), CInt(mMeasuredStar.CentroidY))
        End If

    End Sub

#Region "Declarations MeasuredStar class"
    ''' <summary>
    ''' State of the star being measured; ComputeOptimalAperture replaces it for each new star.
    ''' </summary>
    Public Class MeasuredStar
        Public CentroidX As Double
        Public CentroidY As Double
        ''' <summary>
        ''' Set only when an extracted star lies within 3 pixels of the clicked position; otherwise
        ''' Nothing.
        ''' </summary>
        Public ExtractedStar As FitsFile.PhoransoStar
        ''' <summary>
        ''' One tuple per measured radius: (radius, SNR, intensity, background median), in
        ''' increasing radius order, with radii absent where CalculateIntensitySNR skipped them.
        ''' </summary>
        Public Measures As New List(Of ValueTuple(Of Double, Double, Double, Double))
        Public ErrorMessage As String
    End Class
#End Region
End Class
