' Holds a coordinate pair used for both pixel and sky positions, with NaN marking an absent value.
Namespace WcsLib.Client
Public Structure WcsPoint
    Public coord1 As Double
    Public coord2 As Double

    Public Sub New(Optional c1 As Double = Double.NaN, Optional c2 As Double = Double.NaN)
        coord1 = c1
        coord2 = c2
    End Sub

    Public Sub New(point() As Double)
        ' Arrays shorter than two give a NaN point, and longer ones use only their first two
        ' values.
        If point.Length > 1 Then
            coord1 = point(0)
            coord2 = point(1)
        Else
            coord1 = Double.NaN
            coord2 = Double.NaN
        End If
    End Sub

    Public Shared Function DefaultNaN() As WcsPoint
        Return New WcsPoint With {.coord1 = Double.NaN, .coord2 = Double.NaN}
    End Function

    Public Function IsNotEmpty() As Boolean
        ' A point counts as empty if either coordinate is NaN.
        Return Not Double.IsNaN(coord1) And Not Double.IsNaN(coord2)
    End Function

End Structure

End Namespace
