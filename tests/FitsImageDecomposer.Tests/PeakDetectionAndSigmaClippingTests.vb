Imports FitsImageDecomposer.ObjectDetectionStructures
Imports Xunit

Public Class PeakDetectionAndSigmaClippingTests

    <Fact>
    Public Sub PeaksAreLocalMaximaAboveTheThresholdAndMergeIntoOne()
        Dim flux(8, 8) As Double
        flux(2, 2) = 50 : flux(2, 3) = 50   ' a flat top: ties pass, two peaks
        flux(4, 4) = 40                     ' a third peak whose neighbours lie below the threshold
        flux(7, 7) = 9                      ' below the threshold
        Dim peaks = PeakDetection.FindLocalPeaks(flux, New BoundingBox(0, 0, 8, 8), {0.0, 0.0, 10.0})
        Assert.Equal({New FluxPixel(2, 2, 50), New FluxPixel(2, 3, 50)}, peaks)

        ' (4,4) is overshadowed by the brighter pixels within 3 px; the flat top merges into one.
        Dim merged = PeakDetection.MergePeaks(flux, {New FluxPixel(2, 2, 50), New FluxPixel(2, 3, 50), New FluxPixel(4, 4, 40)})
        Assert.Single(merged)
        Assert.Equal(50.0, merged(0).Value)
    End Sub

    <Fact>
    Public Sub PixelsGoToTheNearestPeakWeightedByBrightness()
        Dim flux(,) As Double = {{100, 60, 40, 20, 30, 25, 5}}
        Dim bright = New FluxPixel(0, 0, 100), faint = New FluxPixel(0, 5, 25)
        Dim assigned = PeakDetection.AssignPixelsToPeaksWeighted(flux, New BoundingBox(0, 0, 0, 6), {bright, faint}, {0.0, 0.0, 10.0})
        ' (0,3) is 3 px from the bright peak (9/100) and 2 px from the faint one (4/25).
        Assert.Equal({0, 1, 2, 3}, assigned(bright).Select(Function(p) p.Col))
        ' (0,6) is at or below the threshold and belongs to no peak.
        Assert.Equal({4, 5}, assigned(faint).Select(Function(p) p.Col))
    End Sub

    <Fact>
    Public Sub SigmaClippingIgnoresOutliers()
        Dim values As New List(Of Double) From {9, 10, 11, 10, 9, 11, 10, 10, 12, 8, 1000, -500}
        Dim med, sigma As Double
        SigmaClipping.GetClippedMedianAndSigma(values, 3, 2.5, med, sigma)
        Assert.Equal(10.0, med)
        Assert.InRange(sigma, 0.5, 2.0)
        Assert.Equal(2.5, SigmaClipping.ComputeMedian(New List(Of Double) From {4, 1, 3, 2}))

        SigmaClipping.GetClippedMedianAndSigma(New List(Of Double), 3, 2.5, med, sigma)
        Assert.Equal({0.0, 0.0}, {med, sigma})
    End Sub

End Class
