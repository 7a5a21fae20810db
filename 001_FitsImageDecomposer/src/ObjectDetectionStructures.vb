Option Strict On

Imports FitsImageDecomposer.PsfFitting


Public Module ObjectDetectionStructures

    ''' <summary>
    ''' Represents a detected star-like object with its precise center of mass and peak pixel metrics.
    ''' </summary>
    Public Class ObjectCentroid

        ''' <summary>
        ''' Contains X coordinate of the center of mass for this object.
        ''' </summary>
        Public Property CenterX As Double

        ''' <summary>
        ''' Contains Y coordinate of the center of mass for this object.
        ''' </summary>
        Public Property CenterY As Double

        ''' <summary>
        ''' Contains local background number statistics.
        ''' </summary>
        Public Property LocalBgMetrics As Double()

        ''' <summary>
        ''' Contains information about the highest-flux pixel for this object.
        ''' </summary>
        Public Property PeakFlux As FluxPixel

        ''' <summary>
        ''' Initial bounding box used to detect the object.
        ''' </summary>
        Public Property DetectionBox As BoundingBox

        ''' <summary>
        ''' Pixels detected as part of the star.
        ''' </summary>
        Public Property DetectedBlob As FluxPixel()

        ''' <summary>
        ''' Annulus used to calculate the robust local background for the above peak pixel.
        ''' </summary>
        Public Property Annulus As CentroidAnnulus

        ''' <summary>
        ''' The array is stored as the same instance, so later changes by the caller show through
        ''' here. The annulus starts empty, and the blob and PSF model start as Nothing until set.
        ''' </summary>
        Public Sub New(centerX As Double, centerY As Double, ByRef localBgMetrics As Double(), peakFlux As FluxPixel, boundingBox As BoundingBox)
            Me.CenterX = centerX
            Me.CenterY = centerY
            Me.PeakFlux = peakFlux
            Me.DetectionBox = boundingBox
            Me.DetectedBlob = Nothing
            Me.Annulus = New CentroidAnnulus()
            Me.LocalBgMetrics = localBgMetrics
            Me.PsfModel = Nothing
        End Sub

        Private Property Metadata As CentroidMetadata


        ''' <summary>
        ''' Computes or retrieves the <see cref="CentroidMetadata"/> for this object.
        ''' When an estimator is attached, the background subtraction and shape analysis are performed
        ''' once and the result is cached for subsequent calls.
        ''' </summary>
        ''' <param name="shapeCriteria">
        ''' Optional shape filter.
        ''' Defaults to <see cref="ObjectShapeCriteria.DefaultCriteria"/> when not provided.
        ''' </param>
        ''' <returns>
        ''' The populated <see cref="CentroidMetadata"/> containing refined centroid coordinates,
        ''' elliptical moment-based shape metrics, and the background-subtracted flux cutout data.
        ''' </returns>
        Public Function GetFlux(Optional shapeCriteria As ObjectShapeCriteria? = Nothing) As CentroidMetadata

            If shapeCriteria Is Nothing Then
                shapeCriteria = ObjectShapeCriteria.DefaultCriteria
            End If

            If Metadata Is Nothing Then
                Metadata = New CentroidMetadata(New ShapeMetrics(), New FluxCutouts()) With {.CentroidRef = Me}
            End If

            ' Work runs only when an estimator is attached and nothing is cached yet. Without an
            ' estimator the placeholder metadata from above is returned with default ShapeMetrics
            ' and FluxCutouts.
            If Metadata IsNot Nothing AndAlso
                    Metadata.FluxEstimator IsNot Nothing AndAlso
                    Not Metadata.IsCached Then
                ' Cutouts must be produced before shape metrics, because the shape pass reads the
                ' background-subtracted cutout.
                Metadata.FluxCutouts = Metadata.FluxEstimator.PreprocessObjectFluxSamples(Me)
                Metadata.ShapeMetrics = Metadata.FluxEstimator.ComputePreciseShapeMetrics(Metadata.FluxCutouts)
                Metadata.IsCached = True
                ' Update refined centroid on this object
                Me.Metadata = Metadata
                ' This overwrites the detection-time centre with the refined centroid, so CenterX
                ' and CenterY read before the first computing call can differ from those read
                ' after it.
                Me.CenterX = Metadata.ShapeMetrics.CentroidX
                Me.CenterY = Metadata.ShapeMetrics.CentroidY
            End If
            Return Me.Metadata

        End Function

        ''' <summary>
        ''' The IsCached flag of the supplied metadata decides whether GetFlux recomputes or returns
        ''' it as is.
        ''' </summary>
        Friend Sub SetMetadata(metadata As CentroidMetadata)
            Me.Metadata = metadata
        End Sub

        ''' <summary>
        ''' When set, CalculateSNRNewberry uses this model's TotalFlux as the signal.
        ''' </summary>
        Public Property PsfModel As PsfModel?

    End Class


    Public Class CentroidMetadata
        ''' <summary>
        ''' Contains initial size and shape measurements, and coordinates of center of mass. 
        ''' </summary>
        Public Property ShapeMetrics As ShapeMetrics

        ''' <summary>
        ''' Contains flux measures around the subject star pixels and estimated background flux for each.
        ''' </summary>
        Public Property FluxCutouts As FluxCutouts

        ''' <summary>
        ''' GetFlux computes cutouts and shape metrics only while this is set.
        ''' </summary>
        Friend Property FluxEstimator As FitsImageDecomposition.FitsImageEstimator
        ''' <summary>
        ''' True when ShapeMetrics and FluxCutouts have been computed.
        ''' </summary>
        Friend Property IsCached As Boolean

        Friend Property CentroidRef As ObjectCentroid

        Public Sub New(shapeMetrics As ShapeMetrics, objectFluxSamples As FluxCutouts)
            Me.ShapeMetrics = shapeMetrics
            Me.FluxCutouts = objectFluxSamples
            Me.FluxEstimator = Nothing
            Me.IsCached = False
        End Sub

        ''' <summary>
        ''' Newberry 1991 signal to noise function. gADU is usually 1.0
        ''' </summary>
        Public Function CalculateSNRNewberry(Optional gADU As Double = 1.0) As Double
            ' CentroidRef must be set before this is called. Every input is read through it.
            Dim psfModel = CentroidRef.PsfModel
            Dim netFlux As Double = 0.0
            ' A fitted PSF total flux takes precedence over the aperture sum when a model is
            ' attached.
            If psfModel IsNot Nothing Then
                netFlux = psfModel.Value.TotalFlux
            Else
                netFlux = CentroidRef.GetFlux().FluxCutouts.CalculateNetFlux()
            End If
            ' The second GetFlux call returns the cached metadata when an estimator was attached
            ' on the first call.
            Dim smallAperturePixelCount = CentroidRef.GetFlux().FluxCutouts.CountAperturePixels()
            Dim sigmaB = CentroidRef.Annulus.Sigma

            ' Without this check an empty aperture would make areaRatio infinite. Callers get 0
            ' instead.
            If smallAperturePixelCount <= 0 Then
                Return 0.0
            End If

            Dim areaRatio = CDbl(CentroidRef.Annulus.RawPixels.Length) / smallAperturePixelCount

            ' A sum of background-subtracted pixels can be zero or negative. The square root below
            ' needs a positive flux, so such objects report 0.
            If netFlux <= 0.0 Then
                Return 0.0
            End If

            If gADU <= 0.0 Then
                Return 0.0
            End If

            ' Newberry noise term. The 1 + 1/areaRatio factor adds the error of the background
            ' estimate itself. For example, netFlux 10000, 25 aperture pixels, sigmaB 10, 100
            ' annulus pixels and gADU 1 give areaRatio 4 and denom sqrt(1 + 0.3125) ≈ 1.146, so
            ' SNR ≈ 100 / 1.146 ≈ 87.3.
            Dim denom = Math.Sqrt(1.0 / gADU + smallAperturePixelCount * (sigmaB * sigmaB) / netFlux * (1.0 + 1.0 / areaRatio))

            Return Math.Sqrt(netFlux) / denom

        End Function

    End Class


    ''' <summary>
    ''' Represents a specific pixel location in the image with its flux value.
    ''' </summary>
    Public Structure FluxPixel
        ''' <summary>Row coordinate of the pixel in the image.</summary>
        Public Row As Integer
        ''' <summary>Column coordinate of the pixel in the image.</summary>
        Public Col As Integer
        ''' <summary>Raw flux value recorded at this pixel.</summary>
        Public Value As Double

        Public Sub New(row As Integer, col As Integer, Optional flux As Double = 0.0)
            Me.Row = row
            Me.Col = col
            Me.Value = flux
        End Sub

    End Structure

    Public Structure BoundingBox

        Public Top As Integer
        Public Bottom As Integer
        Public Left As Integer
        Public Right As Integer

        ''' <summary>
        ''' Arguments run top, left, bottom, right, which is not the field order. All edges are
        ''' inclusive.
        ''' </summary>
        Public Sub New(t As Integer, l As Integer, b As Integer, r As Integer)
            Me.Top = t
            Me.Bottom = b
            Me.Left = l
            Me.Right = r
        End Sub

        Public Function GetCenter() As Tuple(Of Double, Double)
            ' Returns (row, column). Edges 10 and 13 give 11.5.
            Dim r = (Top + Bottom) / 2.0
            Dim c = (Left + Right) / 2.0
            Return Tuple.Create(r, c)
        End Function

        Public Function Contains(row As Integer, column As Integer) As Boolean
            Return Top <= row AndAlso Left <= column AndAlso Bottom >= row AndAlso Right >= column
        End Function

        ''' <summary>
        ''' An empty array returns False.
        ''' </summary>
        Public Function ContainsAny(stars As FluxPixel()) As Boolean
            For Each p In stars
                If Top <= p.Row AndAlso Left <= p.Col AndAlso Bottom >= p.Row AndAlso Right >= p.Col Then Return True
            Next
            Return False
        End Function

        Public Overrides Function ToString() As String
            Return String.Format("Top: {0}, Left: {1}, Bottom: {2}, Right: {3}", Top, Left, Bottom, Right)
        End Function

    End Structure

    Public Class WithinBoundary

        Private ReadOnly _imgHeight As Integer
        Private ReadOnly _imgWidth As Integer

        Public Sub New(height As Integer, width As Integer)
            _imgHeight = height
            _imgWidth = width
        End Sub

        ' Return a BoundingBox covering the entire image.
        Public Function EntireImage() As BoundingBox
            ' All edges are inclusive: Bottom and Right are the last valid index.
            Return New BoundingBox(0, 0, _imgHeight - 1, _imgWidth - 1)
        End Function

        ' Create a bounding box with all coordinates clamped to the image dimensions.
        Public Function CustomArea(top As Integer, left As Integer, bottom As Integer, right As Integer) As BoundingBox
            ' Clamp the passed coordinates to ensure the box is fully inside image bounds.
            Dim t = Math.Max(0, top)
            ' Each edge is clamped on its own. A request lying wholly outside the image can
            ' therefore yield Top > Bottom or Left > Right.
            Dim l = Math.Max(0, left)
            Dim b = Math.Min(_imgHeight - 1, bottom)
            Dim r = Math.Min(_imgWidth - 1, right)
            Return New BoundingBox(t, l, b, r)
        End Function

        ' Create a boxHeight-by-boxWidth bounding box centered on (row, column),
        ' and shift it if necessary to remain within the image.
        Public Function BoxAroundCenter(row As Integer, column As Integer, boxHeight As Integer, boxWidth As Integer) As BoundingBox
            ' Compute the desired top-left corner so that (row,column) lies near the middle of the box.
            Dim halfBoxHeight = boxHeight \ 2
            Dim halfBoxWidth = boxWidth \ 2
            ' Integer halving puts (row, column) in the middle for odd sizes and one below or
            ' right of the middle for even sizes. For example, row 10 with height 4 gives Top 8
            ' and Bottom 11.
            Dim t = row - halfBoxHeight
            Dim l = column - halfBoxWidth
            ' Compute the bottom-right corner from the top-left and the requested dimensions.
            Dim b = t + boxHeight - 1
            Dim r = l + boxWidth - 1

            ' Shift the box down or right if it would go off the top or left edge.
            If t < 0 Then
                t = 0
                ' Shifting keeps the requested size whenever the image is large enough. For
                ' example, row 1 with height 5 gives Top 0 and Bottom 4. Only a box larger than
                ' the image is cut down to the image span.
                b = Math.Min(boxHeight - 1, _imgHeight - 1)
            ElseIf b > _imgHeight - 1 Then
                ' Reconstruct top and bottom so the box just fits inside the image.
                b = _imgHeight - 1
                t = Math.Max(0, b - boxHeight + 1)
            End If

            ' The same shift logic for the horizontal axis.
            If l < 0 Then
                l = 0
                r = Math.Min(boxWidth - 1, _imgWidth - 1)
            ElseIf r > _imgWidth - 1 Then
                r = _imgWidth - 1
                l = Math.Max(0, r - boxWidth + 1)
            End If

            ' Create the box.
            Return New BoundingBox(t, l, b, r)
        End Function

    End Class

    ''' <summary>
    ''' The annulus (ring) of pixels surrounding a star detection used to measure local sky background.
    ''' </summary>
    Public Structure CentroidAnnulus
        ''' <summary>Raw flux values of every pixel collected in the annulus ring.</summary>
        Public Property RawPixels As FluxPixel()
        ''' <summary>Median flux of the annulus pixels, used as a robust local background estimate.</summary>
        Public Property MedianFlux As Double
        ''' <summary>Robust standard deviation of the annulus pixels, used to set the detection threshold.</summary>
        Public Property Sigma As Double
        ''' <summary>Flux threshold above which a pixel is considered significant (MedianFlux + nSigma * Sigma).</summary>
        Public Function Threshold(Optional nSigma As Double = 3.0) As Double
            ' With the default 3 sigma, a median of 100 and a sigma of 5 give 115.
            Return MedianFlux + nSigma * Sigma
        End Function
    End Structure

    ''' <summary>
    ''' Background-subtracted cutout of one object, with a mask marking which cells count as
    ''' aperture.
    ''' </summary>
    Public Structure FluxCutouts

        Public Property BoundingBoxAperture As BoundingBox

        Public Property BackgroundPixelsAroundApertureBox As Integer

        Public Property BoundingBoxExpandedBackground As BoundingBox

        ''' <summary>Original cut-out containing raw flux values.</summary>
        Public Property OriginalFlux As Double(,)

        ''' <summary>Smoothed and background-subtracted cut-out.</summary>
        Public Property BgSubtractedFlux As Double(,)

        ''' <summary>True => aperture pixel; False=>background.</summary>
        Public Property SignificanceMask As Boolean(,)

        Public Function CalculateNetFlux() As Double

            Dim netFlux As Double = 0.0
            ' Step1: Determine cutout dimensions.
            Dim rows = BgSubtractedFlux.GetLength(0)
            Dim cols = BgSubtractedFlux.GetLength(1)

            ' Step 2 - Sum over significant pixels.
            For r = 0 To rows - 1

                For c = 0 To cols - 1

                    ' Only include pixels marked as significant.
                    If SignificanceMask(r, c) Then

                        ' Negative background-subtracted values inside the mask are summed too, so
                        ' the result can be zero or negative.
                        netFlux += BgSubtractedFlux(r, c)
                    End If
                Next
            Next

            ' Step 3 - Return computed net flux.
            Return netFlux
        End Function

        Public Function CountAperturePixels() As Integer
            ' Step 1 - Initialize counter.
            Dim count As Integer = 0
            ' Step 2 - Loop over mask dimensions.
            Dim rows = SignificanceMask.GetLength(0)
            Dim cols = SignificanceMask.GetLength(1)

            For r = 0 To rows - 1
                For c = 0 To cols - 1
                    ' Only count pixels marked as significant.
                    If SignificanceMask(r, c) Then
                        count += 1
                    End If
                Next
            Next
            ' Step 3 - Return the number of significant pixels.
            Return count
        End Function

    End Structure

    ''' <summary>
    ''' Shape acceptance thresholds used to filter detected star-like objects.
    ''' </summary>
    Public Structure ObjectShapeCriteria
        ''' <summary>Minimum roundness required for an object to be accepted (1.0 = perfect circle, lower = elongated).</summary>
        Public RoundnessThreshold As Double
        ''' <summary>Minimum peak-to-total ratio required for an object to be accepted (close to 1.0 = very concentrated).</summary>
        Public FluxRatioThreshold As Double
        ''' <summary>
        ''' Initializes thresholds for roundness and flux ratio to accept objects.
        ''' </summary>
        ''' <param name="roundnessThreshold">Roundness threshold to accept the object (1.0 = perfect circle, lower = elongated).</param>
        ''' <param name="fluxRatioThreshold">Peak-to-total flux ratio threshold to accept the object (close to 1.0 = highly concentrated).</param>
        Public Sub New(Optional roundnessThreshold As Double = 0.7, Optional fluxRatioThreshold As Double = 0.1)
            Me.RoundnessThreshold = roundnessThreshold
            Me.FluxRatioThreshold = fluxRatioThreshold
        End Sub

        ''' <summary>
        ''' Default star criteria (i.e., any object will be accepted).
        ''' </summary>
        ''' <returns>Default ObjectShapeCriteria.</returns>
        Public Shared Function DefaultCriteria() As ObjectShapeCriteria
            ' Zero thresholds accept any object whose roundness and ratio are non-negative, unlike
            ' the 0.7 and 0.1 constructor defaults.
            Return New ObjectShapeCriteria(0.0, 0.0)
        End Function
    End Structure

    Public Structure ShapeMetrics

        Public CentroidX As Double
        Public CentroidY As Double
        Public VarX As Double
        Public VarY As Double
        Public CovXY As Double
        ''' <summary>Ratio of PCA minor to major axis standard deviation. 1.0 = circle, lower = elongated.</summary>
        Public Roundness As Double
        ''' <summary>Fraction of total net flux that belongs to the peak pixel (higher = more concentrated, more star-like).</summary>
        Public PeakToTotalFluxRatio As Double
        ''' <summary>Peak pixel flux within the small aperture used to select the center the background annulus.</summary>
        Public PeakAperturePx As Double
        ''' <summary>
        ''' Evaluate whether a detected object has a sufficiently round and concentrated shape
        ''' to be considered a genuine star-like signal rather than noise or a diffuse blob.
        ''' </summary>
        ''' <param name="criteria">Shape thresholds (roundness and peak-to-total flux ratio) defining acceptance.</param>
        ''' <returns>True when both the roundness and flux ratio meet or exceed the given thresholds.</returns>
        Public Function LooksLikeRealObject(criteria As ObjectShapeCriteria) As Boolean
            ' Both tests are inclusive, and a NaN metric fails them.
            Return Me.Roundness >= criteria.RoundnessThreshold AndAlso
                   Me.PeakToTotalFluxRatio >= criteria.FluxRatioThreshold
        End Function

    End Structure

    ''' <summary>
    ''' Holds background flux statistics for the full image and each grid region.
    ''' </summary>
    Public Structure BackgroundMetrics
        Public Rows As Integer
        Public Cols As Integer
        ''' <summary>Coordinates of the minimum pixel flux value across the entire image.</summary>
        Public GlobalMinFluxAt As FluxPixel
        ''' <summary>Coordinates of the highest pixel flux value across the entire image.</summary>
        Public GlobalMaxFluxAt As FluxPixel
        ''' <summary>Global median flux used as the background baseline across the full image.</summary>
        Public GlobalBackground As Double
        ''' <summary>Global robust standard deviation used for noise estimation across the full image.</summary>
        Public GlobalSigma As Double
        ''' <summary>Detection threshold above which a pixel is flagged as a star-like source (GlobalBackground + nSigma * GlobalSigma).</summary>
        Public GlobalBackgroundThreshold As Double
        Public AllFluxPeaks As FluxPixel()
        Public Regions As BackgroundRegionMetrics()
        Public RegionSize As Integer
        Public RegionFactor As Integer
        ''' <summary>Pre-computed flux statistics for each region: (region_index, [median_bg, sigma, threshold]).</summary>
        Public FastLocalBgMapPerRegion As Double(,)
        ''' <summary>
        ''' Retrieves the local background metrics associated with the grid region that overlaps the location provided.
        ''' </summary>
        ''' <param name="nr">Row number.</param>
        ''' <param name="nc">Column number.</param>
        ''' <returns>Local background measures and local noise.</returns>
        Public Function LocalBgMetrics(nr As Integer, nc As Integer) As Double()

            ' Gets the zero-base square number for this coordinate and the region list.
            Dim sqN = GetSquareRegionNumber(nr, nc)

            ' Safety: if requested region out of bounds or no regions exist, return global background values as fallback
            If FastLocalBgMapPerRegion.Length = 0 Or sqN < 0 Or sqN >= FastLocalBgMapPerRegion.Length Then
                ' Falls back to image-wide values in the same [background, sigma, threshold] order
                ' as the per-region entries.
                Return {GlobalBackground, GlobalSigma, GlobalBackgroundThreshold}
            End If

            ' Return a snapshot of local background values stored for this region.
            Return {FastLocalBgMapPerRegion(sqN, 0), FastLocalBgMapPerRegion(sqN, 1), FastLocalBgMapPerRegion(sqN, 2)}

        End Function

        ''' <summary>
        ''' Calculates a zero-based identifier for the square grid cell that contains the coordinate,
        ''' clamping coordinates to stay inside the image before computing the index.
        ''' </summary>
        ''' <param name="x">First coordinate.</param>
        ''' <param name="y">Second coordinate.</param>
        ''' <returns>Zero based identifier for the containing grid cell.</returns>
        Private Function GetSquareRegionNumber(x As Integer, y As Integer) As Integer

            ' Clamp x inside the image vertical span
            If x < 0 Then x = 0
            If x >= Rows Then x = Rows - 1

            ' Clamp y inside the image horizontal span
            If y < 0 Then y = 0
            If y >= Cols Then y = Cols - 1

            ' Compute integer division results so that small offsets still land within the right grid cell.
            Dim regionX = x \ RegionSize
            Dim regionY = y \ RegionSize

            ' Cols / RegionSize is floating division, so the ceiling counts a partial cell. For
            ' example, Cols 200 and RegionSize 64 give 4, and x 130, y 70 give cell 2 * 4 + 1 = 9.
            ' RegionSize must be positive, because x \ 0 throws.
            Dim gridWidth = CInt(Math.Ceiling(Cols / RegionSize))

            ' Integer sequential identifier for this grid cell
            Return regionX * gridWidth + regionY

        End Function

    End Structure

    ''' <summary>
    ''' Holds background statistics for a single grid cell.
    ''' </summary>
    Public Structure BackgroundRegionMetrics
        Public BoundingBox As BoundingBox
        Public LocalBackground As Double
        Public LocalSigma As Double
        Public LocalBackgroundThresold As Double
        Public RegionSequenceNumber As Integer
    End Structure

End Module
