Imports System.Security.AccessControl
Imports Accord.MachineLearning
Imports astronomy
Imports Accord.Math
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ToolBar

''' <summary>
''' Dialog that bins extracted stars, finds for each star the aperture radius with the highest SNR,
''' and shows one sample star per bin with the bin's radius drawn as a circle.
''' </summary>
Public Class AIassistedStarApertureSelectorForm
    Public mParentIDCard As IDCardForm
    Dim ParentFitsFile As FitsFile
    Dim mVirtualSolver As VirtualSolver
    Dim ScaleFactor As Double
    Dim minRadius As Integer = 1
    Dim maxRadius As Integer = 15
    Dim nbrBins As Integer = 3
    Dim stepSizeRadius As Double = 0.25
    Private InitialisationOngoing As Boolean = True
    Dim mMasterBitmap As Bitmap = Nothing
    Dim PictureBoxSize As Integer

    Private FaintStarsBin As aBin
    Private ModerateStarsBin As aBin
    Private BrightStarsBin As aBin
    Private VeryBrightStarsBin As aBin
    ' Extend the PhoransoStar class to include maxSNRvalue and maxSNRradius

    Private Sub Form_Loading(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Me.StartPosition = FormStartPosition.Manual
            ' Set the location to the bottom-right corner of the screen
            Dim Location As New Point(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)
            Me.Location = Location
            Me.MdiParent = My.Forms.PhotoRT
            ' Must run after InitializeComponent; labels added later by ShowResultsInPanel do not
            ' get this handler.
            HandleClickRecursive(Me)
        Catch ex As System.Exception
        End Try
    End Sub

    Protected Sub HandleClickRecursive(ByVal Container As Control)
        AddHandler Container.Click, New EventHandler(AddressOf Control_Click)
        For Each ctrl As Control In Container.Controls
            AddHandler ctrl.Click, New EventHandler(AddressOf Control_Click)
            Call HandleClickRecursive(ctrl)
        Next
    End Sub

    Private Sub Control_Click(sender As Object, e As EventArgs)
        ' If any control on the form is clicked, bring the form to the front
        Me.BringToFront()
    End Sub

    Private Sub Form_Close(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            Base.WaitCursor(False)
            ' Clears the flag that Initialize set on the parent.
            Me.mParentIDCard.mAIassistedStarApertureSelectorFormVisible = False
            mMasterBitmap.Dispose()
            mMasterBitmap = Nothing
            FaintImage_PB.Dispose()
            ModerateImage_PB.Dispose()
            BrightImage_PB.Dispose()
            Base.CollectMemory()
        Catch ex As System.Exception
        End Try
    End Sub

    Private Sub Form_Activate(sender As Object, e As EventArgs) Handles Me.Activated
        PhotoRT.ExtendedBringToFront(Me)
    End Sub

    Public Function Initialize() As Boolean
        Try
            Me.mParentIDCard.mAIassistedStarApertureSelectorFormVisible = True
            Me.MdiParent = My.Forms.PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
            Me.Show()
            Base.ParentChildWindowPlacement(Me.mParentIDCard, Me, Base.eWindowPlacementMethod.cTopRightPlacement)

            maxRadius = PhotoRT.PM.IDCard.OptimalRadiusFinder_MaxRadius
            ScaleFactor = PhotoRT.PM.IDCard.OptimalRadiusFinder_ScaleFactor
            ' A zero ScaleFactor would make the master bitmap zero-sized; the constructor reads
            ' the same setting without this guard, so Initialize must run before PerformAnalysis.
            If ScaleFactor = 0 Then ScaleFactor = 2 'initialize for the first run

            Return True
        Catch ex As System.Exception
            Return False
        End Try
    End Function

    Private Sub Form1_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        DrawPictureBoxMarkers(FaintImage_PB, e)
        DrawPictureBoxMarkers(ModerateImage_PB, e)
        DrawPictureBoxMarkers(BrightImage_PB, e)
    End Sub

    Private Sub DrawPictureBoxMarkers(mPB As PictureBox, e As PaintEventArgs)
        ' Create a pen for drawing markers
        Using pen As Pen = New Pen(Color.Black, 1)
            ' Calculate the center of the picture box
            Dim centerX As Integer = mPB.Left + (mPB.Width / 2)
            ' Coordinates are in form space because the ticks are drawn on the form around each
            ' picture box, pointing at the crop centre where the star sits.
            Dim centerY As Integer = mPB.Top + (mPB.Height / 2)

            ' Draw horizontal lines (Horizontal markers)
            e.Graphics.DrawLine(pen, mPB.Left - Base.SX(10), centerY, mPB.Left, centerY) ' Left line
            e.Graphics.DrawLine(pen, mPB.Left + mPB.Width, centerY, mPB.Left + mPB.Width + Base.SX(10), centerY) ' Right line

            ' Draw vertical lines (Vertical markers)
            e.Graphics.DrawLine(pen, centerX, mPB.Top - Base.SY(10), centerX, mPB.Top - Base.SY(10) + Base.SY(10)) ' Top line
            e.Graphics.DrawLine(pen, centerX, mPB.Top + mPB.Height + Base.SY(10), centerX, mPB.Top + mPB.Height + Base.SY(10) - Base.SY(10)) ' Bottom line
        End Using
    End Sub

    Public Sub New(ByVal mParentIDCardForm As IDCardForm)
        Try
            InitialisationOngoing = True
            Me.InitializeComponent()
            Me.mParentIDCard = mParentIDCardForm

            ParentFitsFile = Me.mParentIDCard.FitsFile
            ParentFitsFile.PM = PhotoRT.PM

            maxRadius = PhotoRT.PM.IDCard.OptimalRadiusFinder_MaxRadius
            ScaleFactor = PhotoRT.PM.IDCard.OptimalRadiusFinder_ScaleFactor

            ' Valid only after InitializeComponent has sized the picture box.
            PictureBoxSize = FaintImage_PB.Width
            InitialisationOngoing = False
        Catch ex As System.Exception
        End Try
    End Sub

    Public Sub PerformAnalysis()
        Try
            Base.WaitCursor(True)
            WriteStatus("AI calculation models initializing...")
            ' Paints the status before the long synchronous work starts.
            Me.Refresh()

            ' This is the start of the AI calculations. Start by extracting all stars from the image
            mVirtualSolver = New VirtualSolver(PhotoRT.PM, ParentFitsFile)
            ParentFitsFile.Solver = mVirtualSolver

            ' Set the current image for the solver
            mVirtualSolver.ParentFitsImage = ParentFitsFile.MyFitsImage

            ' Clear the any existing list of stars
            ParentFitsFile.ListOfExtractedStars.Clear()
            Dim success As Boolean = ParentFitsFile.PExtractStars
            success = success AndAlso mVirtualSolver.LoadExtractedStars

            FaintStarsBin = New aBin("Faint", Me)
            ModerateStarsBin = New aBin("Moderate", Me)
            BrightStarsBin = New aBin("Bright", Me)

            ' Calculate the width and height of the image in pixels based in the headers
            Dim width As Integer = ParentFitsFile.HeaderWidth
            Dim height As Integer = ParentFitsFile.HeaderHeight

            ' Calculate the minimum and maximum radius threshold. One half the pixe box in each direction from the center
            Dim SampleSize As Double = PictureBoxSize / 2
            Dim thresholdMinimumX As Double = SampleSize
            Dim thresholdMaximumX As Double = width - SampleSize
            Dim thresholdMinimumY As Double = SampleSize
            Dim thresholdMaximumY As Double = height - SampleSize

            ' Create a sorted list (ascending) based on the flux of the stars
            Dim listOfFirstPossibleStars = From star In ParentFitsFile.ListOfExtractedStars
                                           Where star.X >= thresholdMinimumX AndAlso star.X <= thresholdMaximumX AndAlso
                                           star.Y >= thresholdMinimumY AndAlso star.Y <= thresholdMaximumY
                                           Order By star.flux Ascending

            ' divide the stars into three bins of equal size based on the flux
            Dim count As Integer = listOfFirstPossibleStars.Count
            ' Ceiling keeps every star in some bin. Example: 10 stars give binsize 4 and bins of
            ' 4, 4 and 2; 0 stars leave all bins empty.
            Dim binsize As Integer = Math.Ceiling(count / nbrBins)
            Dim FaintStars = listOfFirstPossibleStars.Take(binsize)
            FaintStarsBin.extractedStarsList.Clear()
            ' Stars are copied into ExtZentatiaStar, so the X/Y refinement and the RAd overwrite
            ' later act on the copies, not on ListOfExtractedStars.
            FaintStarsBin.extractedStarsList.AddRange(FaintStars.Select(Function(star) New ExtZentatiaStar With {
                .X = star.X,
                .Y = star.Y,
                .HFD = star.HFD,
                .FWHM = star.FWHM,
                .RAd = star.RAd,
                .DEd = star.DEd,
                .snr = star.snr,
                .flux = star.flux,
                .Usage = star.Usage,
                .PCS = star.PCS,
                .UCAC4CrossRefID = star.UCAC4CrossRefID,
                .Disabled = star.Disabled,
                .maxSNRvalue = 0.0,
                .maxSNRradius = 0.0
            }))

            Dim ModerateStars = listOfFirstPossibleStars.Skip(binsize).Take(binsize)
            ModerateStarsBin.extractedStarsList.Clear()
            ModerateStarsBin.extractedStarsList.AddRange(ModerateStars.Select(Function(star) New ExtZentatiaStar With {
                .X = star.X,
                .Y = star.Y,
                .HFD = star.HFD,
                .FWHM = star.FWHM,
                .RAd = star.RAd,
                .DEd = star.DEd,
                .snr = star.snr,
                .flux = star.flux,
                .Usage = star.Usage,
                .PCS = star.PCS,
                .UCAC4CrossRefID = star.UCAC4CrossRefID,
                .Disabled = star.Disabled,
                .maxSNRvalue = 0.0,
                .maxSNRradius = 0.0
            }))

            Dim BrightStars = listOfFirstPossibleStars.Skip(2 * binsize).Take(binsize)
            BrightStarsBin.extractedStarsList.Clear()
            BrightStarsBin.extractedStarsList.AddRange(BrightStars.Select(Function(star) New ExtZentatiaStar With {
                .X = star.X,
                .Y = star.Y,
                .HFD = star.HFD,
                .FWHM = star.FWHM,
                .RAd = star.RAd,
                .DEd = star.DEd,
                .snr = star.snr,
                .flux = star.flux,
                .Usage = star.Usage,
                .PCS = star.PCS,
                .UCAC4CrossRefID = star.UCAC4CrossRefID,
                .Disabled = star.Disabled,
                .maxSNRvalue = 0.0,
                .maxSNRradius = 0.0
            }))
            WriteStatus("AI deep analysis in progress...")

            ' Loop through the star bins
            FaintStarsBin.DownSampleStars()
            ModerateStarsBin.DownSampleStars()
            BrightStarsBin.DownSampleStars()

            ' Calculate the maxSNR and maxSNRradius for each star
            Dim AllStars As New aBin("foo", Me)
            AllStars.extractedStarsList.AddRange(FaintStarsBin.extractedStarsList)
            AllStars.extractedStarsList.AddRange(ModerateStarsBin.extractedStarsList)
            AllStars.extractedStarsList.AddRange(BrightStarsBin.extractedStarsList)
            AllStars.CalculateMaxSNRs()

            ' sort the stars based on the minimizing all three dimensions: SNR flux, SNR radius, and flux
            success = AllStars.SortExtractedStarsMinimizingAll()

            If Not success Then
                WriteStatus("AI computations failed")
                Base.WaitCursor(False)
                Exit Sub
            End If
            Dim SortedExtractedStars = AllStars.extractedStarsList

            ' Now we have to divide the sorted list of stars again into three bins of equal size
            count = SortedExtractedStars.Count
            ' The second split is by combined score, not by flux, so the Faint, Moderate and
            ' Bright bins now hold the lowest, middle and highest scores.
            binsize = Math.Ceiling(count / nbrBins)
            Dim ReSeggregatedFaintStars = SortedExtractedStars.Take(binsize)
            FaintStarsBin.extractedStarsList.Clear()
            FaintStarsBin.extractedStarsList.AddRange(ReSeggregatedFaintStars)
            ' The bin's own fields are passed ByRef and are overwritten with the bin's min and max
            ' radius, or -1 on failure.
            FaintStarsBin.CalculatePivotValues(FaintStarsBin.minSNRradius, FaintStarsBin.maxSNRradius)
            DrawPivotStar(Me.FaintImage_PB, FaintStarsBin)
            ShowResultsInPanel(Me.Faint_Pnl, FaintStarsBin)

            Dim ReSeggregatedModerateStars = SortedExtractedStars.Skip(binsize).Take(binsize)
            ModerateStarsBin.extractedStarsList.Clear()
            ModerateStarsBin.extractedStarsList.AddRange(ReSeggregatedModerateStars)
            ModerateStarsBin.CalculatePivotValues(ModerateStarsBin.minSNRradius, ModerateStarsBin.maxSNRradius)
            DrawPivotStar(Me.ModerateImage_PB, ModerateStarsBin)
            ShowResultsInPanel(Me.Moderate_Pnl, ModerateStarsBin)

            Dim ReSeggregatedBrightStars = SortedExtractedStars.Skip(2 * binsize).Take(binsize)
            BrightStarsBin.extractedStarsList.Clear()
            BrightStarsBin.extractedStarsList.AddRange(ReSeggregatedBrightStars)
            BrightStarsBin.CalculatePivotValues(BrightStarsBin.minSNRradius, BrightStarsBin.maxSNRradius)
            DrawPivotStar(Me.BrightImage_PB, BrightStarsBin)
            ShowResultsInPanel(Me.Bright_Pnl, BrightStarsBin)

            WriteStatus("AI computations complete")
            Base.WaitCursor(False)
        Catch ex As Exception
            Base.WaitCursor(False)
        End Try
    End Sub

    Private Sub WriteStatus(mText As String)
        Me.Status_TB.Text = " " & mText
        Me.Status_TB.Refresh()
        FaintImage_PB.Focus()
    End Sub
    Private Sub ShowResultsInPanel(mPnl As Panel, mBin As aBin)
        Try
            ' Create and populate the labels
            Dim SampleStarNameLbl As New Label()
            Dim XvalueLbl As New Label()
            Dim YvalueLbl As New Label()
            Dim MaxSNRLbl As New Label()
            Dim OptimalRadiusLbl As New Label()

            ' Populate the labels with the values
            SampleStarNameLbl.Text = "Sample star"
            SampleStarNameLbl.Font = New Font("Microsoft Sans Serif", 8.25, FontStyle.Underline)
            Dim sep As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
            XvalueLbl.Text = "X: " & Math.Round(mBin.PivotStar_CentroidX, 1).ToString
            ' Round(..., 1) drops a trailing zero, so whole numbers are padded: 4 becomes "4.0"
            ' where the decimal separator is a point.
            If Not XvalueLbl.Text.Contains(sep) Then
                XvalueLbl.Text &= sep & "0"
            End If
            YvalueLbl.Text = "Y: " & Math.Round(mBin.PivotStar_CentroidY, 1).ToString
            If Not YvalueLbl.Text.Contains(sep) Then
                YvalueLbl.Text &= sep & "0"
            End If
            MaxSNRLbl.Text = "Max SNR: " & Math.Round(mBin.PivotStar_MaxSNR, 1).ToString
            If Not MaxSNRLbl.Text.Contains(sep) Then
                MaxSNRLbl.Text &= sep & "0"
            End If
            ' The optimal radius shown is the bin mean of maxSNRradius.
            OptimalRadiusLbl.Text = "Optimal radius: " & Math.Round(mBin.medianMaxSNR_Radius, 1).ToString
            If Not OptimalRadiusLbl.Text.Contains(sep) Then
                OptimalRadiusLbl.Text &= sep & "0"
            End If

            ' Calculate the indents for the labels
            Dim indentX As Integer = Base.SX(10)
            ' Despite the name this is a horizontal offset, used as the X of the indented lines.
            Dim indentY As Integer = Base.SX(24)

            OptimalRadiusLbl.Location = New Point(indentX, Base.SY(5))
            SampleStarNameLbl.Location = New Point(indentY, Base.SY(27))
            XvalueLbl.Location = New Point(indentY, Base.SY(49))
            YvalueLbl.Location = New Point(indentY, Base.SY(71))
            MaxSNRLbl.Location = New Point(indentY, Base.SY(93))
            OptimalRadiusLbl.Font = New Font("Microsoft Sans Serif", 7.5, FontStyle.Bold)

            ' Add labels to the panel
            mPnl.Controls.Add(SampleStarNameLbl)
            mPnl.Controls.Add(XvalueLbl)
            mPnl.Controls.Add(YvalueLbl)
            mPnl.Controls.Add(MaxSNRLbl)
            mPnl.Controls.Add(OptimalRadiusLbl)
            mPnl.Refresh()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Adds the per-star SNR search results to a copied star; -1 in these fields marks a failed
    ''' search.
    ''' </summary>
    Public Class ExtZentatiaStar
        Inherits FitsFile.PhoransoStar
        Public maxSNRvalue As Double
        Public maxSNRradius As Double
    End Class


    Private Sub DrawPivotStar(mPB As PictureBox, mBin As aBin)
        Try
            Dim cropbmp As Bitmap

            If IsNothing(mMasterBitmap) Then
                ' store the initial bitmap of the current fits file in the master bitmap
                Dim mFitsImage = ParentFitsFile.MyFitsImage ' as stretched image. Not raw image. 
                Dim headerWidth As Integer = ParentFitsFile.HeaderWidth
                Dim headerHeight As Integer = ParentFitsFile.HeaderHeight
                Dim limits = ParentFitsFile.GetPercentileContrastLimits(mFitsImage.Image, ParentFitsFile.Contrast, mFitsImage.Min, mFitsImage.Max)
                Dim fullBitmap As Bitmap = MyFITS.MyBitMap.FITSImageToBmp(mFitsImage, 0, 0, Not ParentFitsFile.NegativeImage, limits, True)
                ' Built once and reused for all three bins; it is scaled by ScaleFactor, so
                ' ScaleFactor must be nonzero before the first draw.
                mMasterBitmap = New Bitmap(fullBitmap, New Size(headerWidth * ScaleFactor, headerHeight * ScaleFactor))
                fullBitmap.Dispose()
            End If
            Dim centerX As Double = ParentFitsFile.HeaderWidth / 2 * ScaleFactor
            Dim centerY As Double = ParentFitsFile.HeaderHeight / 2 * ScaleFactor
            Dim deltaXFromCenterXtoStar As Double = mBin.PivotStar_CentroidX * ScaleFactor - centerX
            Dim deltaYFromCenterYtoStar As Double = mBin.PivotStar_CentroidY * ScaleFactor - centerY
            ' The point passed is the star reflected through the image centre in scaled pixels.
            ' Example: width 1000, ScaleFactor 2, star X 300 gives 1000 - (-400) = 1400 = (1000 -
            ' 300) * 2. The rotation below is applied to a crop taken at this reflected point.
            cropbmp = Base.CropBitMap(mMasterBitmap, centerX - deltaXFromCenterXtoStar, centerY - deltaYFromCenterYtoStar, mPB.Width, mPB.Height)

            ' Rotate the bitmap if necessary
            Select Case ParentFitsFile.RotationAngle
                ' Angles other than 0, 90, 180 and -90 leave the crop unrotated, the same as 180.
                Case 0 : cropbmp.RotateFlip(RotateFlipType.Rotate180FlipNone)
                Case 90 : cropbmp.RotateFlip(RotateFlipType.Rotate270FlipNone)
                Case 180 : cropbmp.RotateFlip(RotateFlipType.RotateNoneFlipNone)
                Case -90 : cropbmp.RotateFlip(RotateFlipType.Rotate90FlipNone)
            End Select

            ' draw the optimal radius in red 
            If mBin.medianMaxSNR_Radius <> -1 Then
                Using g As Graphics = Graphics.FromImage(cropbmp)
                    ' Dividing by 1 / ScaleFactor multiplies: radius 3.5 at ScaleFactor 2 gives a
                    ' 14 px diameter, centred on the picture box.
                    Dim innerCircleDiameter As Double = (mBin.medianMaxSNR_Radius * 2) / (1 / ScaleFactor)
                    Dim penwidth As Single = 2.0
                    Dim pen As Pen = New Pen(Color.Red, penwidth)  ' Create a pen to draw the circle (red line)
                    Dim centerX2 As Integer = mPB.Width / 2 - innerCircleDiameter / 2
                    Dim centerY2 As Integer = mPB.Height / 2 - innerCircleDiameter / 2
                    Dim circleBounds2 As Rectangle = New Rectangle(centerX2, centerY2, innerCircleDiameter, innerCircleDiameter)
                    ' Draw the circle
                    g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                    Using pen
                        g.DrawEllipse(pen, circleBounds2)
                    End Using
                End Using
            End If


            mPB.Image = cropbmp
            ' Lets the picture box repaint while PerformAnalysis is still running on the UI
            ' thread.
            Application.DoEvents()

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' A named group of stars, plus the bin results that are shown in its panel.
    ''' </summary>
    Public Class aBin
        Public Name As String
        Public extractedStarsList As New List(Of ExtZentatiaStar)
        Public medianMaxSNR As Double
        Public medianMaxSNR_Radius As Double
        Public minSNRradius As Double
        Public maxSNRradius As Double
        Public PivotStar_CentroidX As Double
        Public PivotStar_CentroidY As Double
        Public PivotStar_MaxSNR As Double
        Dim ParentForm As AIassistedStarApertureSelectorForm

        Public Sub New(ByVal mName As String, ByVal AIform As AIassistedStarApertureSelectorForm)
            Me.Name = mName
            ParentForm = AIform
        End Sub

        Public Sub DownSampleStars()
            Try
                ' Will take a uniformly spaced subset of stars 
                Dim actualCnt As Integer = extractedStarsList.Count
                ' Target size is 3/4 of the bin, clamped to [5, 100]. Integer conversion rounds
                ' half to even: 6 stars give 4.5, then 4, then 5.
                Dim fraction As Double = 3 / 4
                Dim DownSampleCnt As Integer = actualCnt * fraction
                DownSampleCnt = Math.Max(5, DownSampleCnt)
                DownSampleCnt = Math.Min(100, DownSampleCnt)

                Dim downSampledStars As New List(Of ExtZentatiaStar)

                ' Bins of 5 stars or fewer are left as they are.
                If actualCnt <= DownSampleCnt Then Exit Sub

                ' Calculate the step to select N stars uniformly
                Dim stepSize As Double = actualCnt / DownSampleCnt

                Dim count As Integer = 0
                Dim index As Double = 0
                While count < DownSampleCnt And index < actualCnt
                    downSampledStars.Add(extractedStarsList(CInt(Math.Floor(index))))
                    count += 1
                    index += stepSize
                End While
                extractedStarsList = downSampledStars

            Catch ex As System.Exception
                ' A Nothing list makes the later AddRange in PerformAnalysis throw, which ends the
                ' analysis.
                Me.extractedStarsList = Nothing
            End Try
        End Sub


        Public Sub CalculateMaxSNRs()
            Dim BrightestNeighBour As FitsFile.PhoransoStar
            Try
                Dim index As Integer = 0
                Dim reportsteps As Integer = 10
                ' Status is written every 10 stars. Example: 245 stars round to 24 reported steps.
                Dim divisor As Integer = Math.Round(Me.extractedStarsList.Count / reportsteps)
                ' A non-positive maxRadius would make the radius loop in CalculateSNR empty.
                If ParentForm.maxRadius <= 0 Then ParentForm.maxRadius = 15
                For Each star In extractedStarsList
                    index += 1
                    If index Mod reportsteps = 0 Then
                        Dim numerator As String = (index / reportsteps).ToString()
                        Dim denominator As String = divisor.ToString
                        Call ParentForm.WriteStatus("AI deep analysis in progress (step " & numerator & " of  " & denominator & ")...")
                    End If
                    Dim FoundMax As Boolean
                    Dim distance As Double
                    ParentForm.ParentFitsFile.FindNearestExtractedStar(star.X, star.Y, distance, BrightestNeighBour)

                    ' 3 pixels is the cutoff between refitting the centroid and snapping to the
                    ' nearest extracted star.
                    If distance > 3 Then
                        ' if the distance to the nearest star is greater than 3 pixels, then we are not on a star
                        ' so we will calculate the centroid from the original X and Y coordinates
                        Dim newStar As New FWHMfitter(ParentForm.ParentFitsFile)
                        Dim newStarX As Double
                        Dim newStarY As Double
                        FoundMax = newStar.CalculateCentroid(star.X, star.Y, newStarX, newStarY)
                        If FoundMax Then
                            star.X = newStarX
                            star.Y = newStarY
                        End If
                    Else
                        ' if the distance to the nearest star is less than 3 pixels, then we are on a star
                        ' so we will use the X and Y coordinates of the nearest star
                        star.X = BrightestNeighBour.X
                        star.Y = BrightestNeighBour.Y
                    End If

                    ' BrightestNeighBour is the star found just above and is passed to the
                    ' background and intensity calculations.
                    FoundMax = CalculateSNR(star, BrightestNeighBour, ParentForm.ParentFitsFile, ParentForm.minRadius, ParentForm.maxRadius, ParentForm.stepSizeRadius)
                    If Not FoundMax Then
                        star.maxSNRvalue = -1
                    End If
                Next

            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Measures SNR over the radius range, fits a polynomial, and stores the fitted peak radius
        ''' and SNR in aStar. False means the measurement itself failed.
        ''' </summary>
        Private Function CalculateSNR(ByRef aStar As ExtZentatiaStar,
                                      ExtractedStar As FitsFile.PhoransoStar,
                                      ParentFitsFile As FitsFile,
                                      startRadius As Double,
                                      endRadius As Double,
                                      stepSizeRadius As Double) As Boolean

            Try
                ' This will get you all information to calculate and store the SNR values in the table below
                Dim TestObjectAPR As APR
                Dim TestObjectRingSet As New APR.RingSet(PhotoRT.PM.MainLevel.ApertureRings_Aperture, PhotoRT.PM.MainLevel.ApertureRings_Gap, PhotoRT.PM.MainLevel.ApertureRings_Annulus,
                                                                    PhotoRT.PM, ParentFitsFile, True)
                TestObjectRingSet.FWHMbased = False ' Set to False to use actual radius values instead of FWHM-based values

                ' Initialize the list to store (SNR values, Radius) E.G. (0.02, 3.0)
                Dim SNRvsRadiusTable As New List(Of (SNR As Double, Radius As Double))

                ' *************************************************
                ' Iterate through the range of radii and calculate SNR values
                ' *************************************************
                Dim FWHMobject As New FWHMfitter(ParentFitsFile)

                ' Radius is a Double. 0.25 is exact in binary, so with 1 to 15 the loop runs 57
                ' times and includes 15.
                For Radius = startRadius To endRadius Step stepSizeRadius
                    ' *************************************************
                    TestObjectRingSet.Aperture = Radius
                    TestObjectAPR = New APR(aStar.X, aStar.Y, TestObjectRingSet, APR.eBackgroundType.Median, ParentFitsFile, PhotoRT.PM)
                    ' A failed Init abandons the whole star, while a bad background below only
                    ' skips this radius.
                    If Not TestObjectAPR.Init(PhotoRT.PM) Then Return False

                    ' Set up and calc background values
                    Dim testApertureResults As New APR.ApertureResult()
                    Dim Foundbackground = TestObjectAPR.BackgroundValues(testApertureResults, 0, 0, ExtractedStar, False)
                    ' If boolean "Foundbackground" is false it means that the background values are not consistent and the APR is not valid
                    ' if backgroundStdev is zero it means that we would be dividing by zero...
                    If Not Foundbackground OrElse testApertureResults.BackgroundStDev = 0 OrElse Not TestObjectAPR.IntensityValues(testApertureResults, ExtractedStar) Then
                        Continue For
                    End If
                    ' ****************************************** Now we have valid values to add to the table above
                    SNRvsRadiusTable.Add((testApertureResults.SNR, Radius))
                    '******************************************
                Next
                '******************************************
                '******************************************

                ' Calcualte and store the SNR based on the MAXIMUM VALUE FROM the polynoial 2nd degree approximation of the values in the table
                Dim polyfitter As New PolynomialFit()

                ' Convert list to list of PointF for fitting
                Dim points As New List(Of PointF)()
                points.AddRange(SNRvsRadiusTable.Select(Function(tuple) New PointF(tuple.Radius, tuple.SNR)))

                ' Find the best least squares polynomial fit of x and y values
                Dim bestCoefficients As New List(Of Double)
                bestCoefficients = polyfitter.FindPolynomialLeastSquaresFit(points, 11)

                ' Calculating x-values and y-values
                Dim x_array As Double() = SNRvsRadiusTable.Select(Function(t) t.Radius).ToArray()
                Dim y_array As Double() = SNRvsRadiusTable.Select(Function(t) t.SNR).ToArray()

                ' An empty table makes Max throw, and the Catch returns False. On ties the first,
                ' smallest radius wins.
                Dim indexOfMaxY As Integer = Array.IndexOf(y_array, y_array.Max())

                ' Calculate the maximum allowed deviation in index units
                Dim maxDeviation As Double = 0.5 / stepSizeRadius ' 0.5 is the maximum deviation in the unit of radius

                ' Ensure indexOfMaxY is within the allowed bounds (>= 3.0 deviation from both ends)
                indexOfMaxY = Math.Max(indexOfMaxY, 3 * maxDeviation)
                indexOfMaxY = Math.Min(indexOfMaxY, x_array.Count - 1 - 3 * maxDeviation)

                Dim maxX As Double
                Dim maxY As Double
                Dim stringMessage As String
                Dim FoundMax As Boolean
                ' The extremum is searched on the fitted curve only within this window, not over
                ' the whole radius range.
                polyfitter.CalcExtrema(bestCoefficients, x_array(indexOfMaxY - 3 * maxDeviation), x_array(indexOfMaxY + 3 * maxDeviation), maxX, maxY, stringMessage, FoundMax)
                If FoundMax Then
                    aStar.maxSNRradius = maxX
                    aStar.maxSNRvalue = maxY
                Else
                    ' Both -1 values fail the filters in SortExtractedStarsMinimizingAll, so the
                    ' star drops out of the result.
                    aStar.maxSNRradius = -1
                    aStar.maxSNRvalue = -1
                End If
                Return True

            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Sorts by Item6 (flux), takes N entries centred on the middle and averages Item1 and
        ''' Item2. Example: 10 entries with N 4 take indices 3 to 6. An empty or Nothing list gives
        ''' (0, 0).
        ''' </summary>
        Private Function GetMedianCenteredAverages(L As List(Of (Double, Double, Double, Double, Double, Long)), N As Integer) As (Double, Double)

            ' Check that the list is not empty or null
            If L Is Nothing OrElse L.Count = 0 Then
                ' Return the default value
                Return (0, 0)
            End If

            ' Sort the list based on Item6 in ascending order
            Dim sortedList As List(Of (Double, Double, Double, Double, Double, Long)) = L.OrderBy(Function(x) x.Item6).ToList()

            ' Find the total count of items and the index in the middle of the list
            Dim count As Integer = sortedList.Count
            Dim desiredCount As Integer = Math.Min(N, count)
            Dim middleIndex As Integer = count \ 2

            ' Calculate start and end indices of the range to take N-values symmetrically around the middle
            Dim startIndex = middleIndex - (desiredCount \ 2)
            If startIndex < 0 Then
                startIndex = 0
            ElseIf startIndex + desiredCount > count Then
                startIndex = count - desiredCount
            End If

            ' Take N values symetrically around the middle of the sorted list
            Dim range As List(Of (Double, Double, Double, Double, Double, Long)) = sortedList.GetRange(startIndex, desiredCount)

            ' Calculate averages of the first and second values in each tuple
            Dim averageOfFirst = range.Average(Function(x) x.Item1)
            Dim averageOfSecond = range.Average(Function(x) x.Item2)

            Return (averageOfFirst, averageOfSecond)
        End Function

        Public Sub CalculatePivotValues(ByRef minSNRradius As Double, ByRef maxSNRradius As Double)
            Try
                ' Create a new list of tuples for SortedExtractedStars including Item6 (long value)
                Dim SortedExtractedStars As List(Of (Double, Double, Double, Double, Double, Long)) = extractedStarsList _
                    .Select(Function(star) (star.maxSNRvalue, star.maxSNRradius, star.X, star.Y, star.RAd, star.flux)) _
                    .ToList()

                ' Sort SortedExtractedStars based on the sixth item of the tuples
                Dim SortedExtractedStarsProcessed As List(Of (Double, Double, Double, Double, Double, Long)) = SortedExtractedStars.OrderBy(Function(t) t.Item6).ToList()

                Dim count As Integer = SortedExtractedStars.Count

                ' N equals the count here, so the window covers every entry and the result is the
                ' plain mean over the bin.
                Dim result = GetMedianCenteredAverages(SortedExtractedStarsProcessed, count)
                Me.PivotStar_MaxSNR = result.Item1
                Me.medianMaxSNR_Radius = result.Item2
                ' PivotStar_MaxSNR and medianMaxSNR hold the bin mean of maxSNRvalue, not the SNR
                ' of the star at PivotStar_CentroidX/Y.
                Me.medianMaxSNR = Me.PivotStar_MaxSNR

                ' The sample star shown is the one with the highest maxSNRvalue.
                Dim longestExposure = From t In SortedExtractedStarsProcessed
                                      Order By t.Item1 Descending
                ' On an empty bin this is the default tuple, giving coordinates (0, 0), and the
                ' Min below throws, so both radii become -1.
                Dim toppick = longestExposure.FirstOrDefault
                Me.PivotStar_CentroidX = toppick.Item3
                Me.PivotStar_CentroidY = toppick.Item4

                minSNRradius = SortedExtractedStars.Min(Function(t) t.Item2)
                maxSNRradius = SortedExtractedStars.Max(Function(t) t.Item2)
            Catch ex As Exception
                minSNRradius = -1
                maxSNRradius = -1
            End Try
        End Sub

        Public Function SortExtractedStarsMinimizingAll() As Boolean
            '****************************************************
            ' This version is the one that minimizes all three dimensions: SNR flux, SNR radius, and normalized flux
            ' We have to normalize the different dim to get a fair selection of stars and then minimize the sum of the three dimensions for each star
            '****************************************************
            Try

                ' Find valid entries that satisfy conditions
                Dim ValidEntries As List(Of ExtZentatiaStar) = extractedStarsList.
                        Where(Function(s) s.maxSNRvalue >= 1.0 AndAlso s.maxSNRradius > 1 AndAlso s.FWHM > 1 AndAlso s.HFD > 1 AndAlso s.flux > 1).ToList()

                If ValidEntries.Count = 0 Then Return False

                ' Calculate overall min and max for each property among the valid entries
                Dim minSNRvalue = ValidEntries.Min(Function(s) s.maxSNRvalue)
                Dim maxSNRvalue = ValidEntries.Max(Function(s) s.maxSNRvalue)

                Dim minSNRradius = ValidEntries.Min(Function(s) s.maxSNRradius)
                Dim maxSNRradius = ValidEntries.Max(Function(s) s.maxSNRradius)

                Dim minFlux = ValidEntries.Min(Function(s) s.flux)
                Dim maxFlux = ValidEntries.Max(Function(s) s.flux)

                ' Prepare a function to normalize values
                Dim Normalize =
                    Function(val As Double, min As Double, max As Double) If((max - min) <= 0.0, 0.0, (val - min) / (max - min))

                ' Apply normalization for valid entries and calculate sum
                For Each star In ValidEntries
                    Dim sum As Double = 0
                    ' Normalize and sum all three properties
                    sum += Normalize(star.maxSNRvalue, minSNRvalue, maxSNRvalue)
                    sum += Normalize(star.maxSNRradius, minSNRradius, maxSNRradius)
                    sum += Normalize(star.flux, minFlux, maxFlux)
                    ' RAd is reused for the score, which is safe only because these are copies;
                    ' CalculatePivotValues later reads it as Item5.
                    star.RAd = sum ' Store the normalized sum in RAd
                Next

                ' Now ValidEntries contains normalized sums in the RAd field
                ' Sort the list based on the normalized sum for all valid entries
                extractedStarsList = ValidEntries.OrderBy(Function(s) s.RAd).ToList()

                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class
End Class
