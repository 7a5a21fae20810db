Imports FitsImageDecomposer.FitsImageDecomposition
Imports Xunit

Public Class FitsImageEstimatorTests

    ''' <summary>
    ''' 100 x 120 image: background 100 with Gaussian noise of sigma 5, plus Gaussian stars (sigma
    ''' 1.5 px) given as {column, row, amplitude}.
    ''' </summary>
    Friend Shared Function SyntheticImage(stars As Double(,)) As Double(,)
        Dim rnd As New Random(1)
        Dim img(99, 119) As Double
        For r = 0 To 99
            For c = 0 To 119
                img(r, c) = 100 + 5 * Math.Sqrt(-2 * Math.Log(1 - rnd.NextDouble())) * Math.Cos(2 * Math.PI * rnd.NextDouble())
                For s = 0 To stars.GetLength(0) - 1
                    img(r, c) += stars(s, 2) * Math.Exp(-((c - stars(s, 0)) ^ 2 + (r - stars(s, 1)) ^ 2) / (2 * 1.5 ^ 2))
                Next
            Next
        Next
        Return img
    End Function

    <Fact>
    Public Sub FindsBothStarsTheirFluxAndTheBackground()
        Dim stars = {{30.3, 40.6, 2000.0}, {85.7, 70.2, 1000.0}}
        Dim estimator = New FitsImageEstimator(SyntheticImage(stars), 3.0)
        Assert.InRange(estimator.BgMetrics.GlobalBackground, 99.0, 101.0)
        Assert.InRange(estimator.BgMetrics.GlobalSigma, 4.0, 6.0)

        Dim found = estimator.GetObjectCentroids().OrderBy(Function(c) c.CenterX).ToArray()
        Assert.Equal(2, found.Length)
        For i = 0 To 1
            Dim metadata = found(i).GetFlux()
            Dim totalFlux = 2 * Math.PI * 1.5 ^ 2 * stars(i, 2)
            Assert.InRange(found(i).CenterX, stars(i, 0) - 0.1, stars(i, 0) + 0.1)
            Assert.InRange(found(i).CenterY, stars(i, 1) - 0.1, stars(i, 1) + 0.1)
            Assert.InRange(metadata.FluxCutouts.CalculateNetFlux(), 0.95 * totalFlux, 1.02 * totalFlux)
            Assert.InRange(metadata.ShapeMetrics.Roundness, 0.8, 1.0)
        Next

        ' The image is wider than tall: columns 100 to 119, past the last row, have tiles of their
        ' own, and a background raised by 300 there is their background, not a star.
        Dim wide = SyntheticImage(stars)
        For r = 0 To 99
            For c = 100 To 119
                wide(r, c) += 300
            Next
        Next
        Assert.Equal(2, New FitsImageEstimator(wide, 3.0).GetObjectCentroids().Count)

        ' A centroid made by a caller, whose cutout and annulus the caller fills in: net flux 10000
        ' over 25 aperture pixels, 100 annulus pixels of sigma 10, give Newberry's SNR of about 87.3.
        Dim made As New ObjectDetectionStructures.ObjectCentroid(2, 2, {100.0, 10.0}, New ObjectDetectionStructures.FluxPixel(2, 2, 500), New ObjectDetectionStructures.BoundingBox(0, 0, 4, 4))
        made.Annulus = New ObjectDetectionStructures.CentroidAnnulus With {.RawPixels = New ObjectDetectionStructures.FluxPixel(99) {}, .Sigma = 10}
        Dim madeMetadata = made.GetFlux()
        madeMetadata.FluxCutouts = New ObjectDetectionStructures.FluxCutouts With {
            .BgSubtractedFlux = New Double(4, 4) {}, .SignificanceMask = New Boolean(4, 4) {}}
        For r = 0 To 4
            For c = 0 To 4
                madeMetadata.FluxCutouts.BgSubtractedFlux(r, c) = 400
                madeMetadata.FluxCutouts.SignificanceMask(r, c) = True
            Next
        Next
        Assert.InRange(madeMetadata.CalculateSNRNewberry(), 87.2, 87.4)
    End Sub

    <Fact>
    Public Sub TwoTouchingStarsAreFoundEachAtItsOwnPlace()
        ' 7 px apart: their wings join into one component with two peaks, which is split.
        Dim stars = {{50.0, 40.0, 2000.0}, {57.0, 40.0, 2000.0}}
        Dim found = New FitsImageEstimator(SyntheticImage(stars), 3.0).GetObjectCentroids().OrderBy(Function(c) c.CenterX).ToArray()
        Assert.Equal(2, found.Length)
        For i = 0 To 1
            Assert.InRange(found(i).CenterX, stars(i, 0) - 1, stars(i, 0) + 1)
            Assert.InRange(found(i).CenterY, stars(i, 1) - 1, stars(i, 1) + 1)
        Next
    End Sub

End Class
