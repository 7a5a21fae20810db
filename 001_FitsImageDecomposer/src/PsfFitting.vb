Namespace PsfFitting

    ''' <summary>
    ''' A fitted point-spread-function model attached to an object centroid. When present, its total
    ''' flux is taken in place of the aperture sum (CentroidMetadata.CalculateSNRNewberry).
    ''' </summary>
    Public Structure PsfModel
        Public Property TotalFlux As Double
    End Structure

End Namespace
