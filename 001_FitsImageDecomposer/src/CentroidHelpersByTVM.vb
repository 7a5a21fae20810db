Imports FitsImageDecomposer.ObjectDetectionStructures

Public Module CentroidHelpersByTVM

    ''' <summary>
    ''' The (CenterX, CenterY) of each centroid, that is (column, row), in the array's order.
    ''' </summary>
    Public Function GetCentroidPositions(centroids As ObjectCentroid()) As List(Of Tuple(Of Double, Double))
        Return centroids.Select(Function(c) Tuple.Create(c.CenterX, c.CenterY)).ToList()
    End Function

End Module
