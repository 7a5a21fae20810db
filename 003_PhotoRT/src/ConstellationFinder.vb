''' <summary>
''' Returns the constellation symbol for a sky position, converting right ascension from degrees to
''' hours first.
''' </summary>
Public Class ConstellationFinder

    Sub New()
    End Sub

    Public Function FindConstellationName(RAdegrees As Double, DECdegrees As Double) As String
        Return CosineKitty.Astronomy.Constellation(RAdegrees / 15.0, DECdegrees).Symbol
    End Function

End Class
