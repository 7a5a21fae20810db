''' <summary>One candidate peak in a difference image.</summary>
Public Class Detection
    ''' <summary>
    ''' Col and Row are 0-based, while X_IMAGE and Y_IMAGE are 1-based. Convert by one when mixing
    ''' them.
    ''' </summary>
    Public Col As Integer       ' 0-based peak column
    Public Row As Integer       ' 0-based peak row
    Public X_IMAGE As Double    ' centroid column (1-based, SExtractor style)
    Public Y_IMAGE As Double    ' centroid row (1-based)
    Public PeakS As Double
    Public Snr As Double
    Public MinNearby As Double  ' distance to the nearest other candidate
End Class

Public Class DetectionResult
    Public Candidates As List(Of Detection)
    Public NRejectedStar As Integer
    Public RobustSigma As Double
    Public Threshold As Double
    Public NRejectedBorder As Integer
    Public NRejectedDipole As Integer
End Class
