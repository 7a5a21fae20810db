Imports MathNet.Numerics.Statistics

''' <summary>
''' Hot pixels: single pixels that stand above their local background while none of their eight
''' neighbours reaches a quarter of that height, which the spread-out light of a star always does.
''' Images are indexed (x, y).
''' </summary>
Public Module HotPixelRemover

    ''' <summary>
    ''' Returns a copy of Image in which every hot pixel higher than 5 sigma of the image noise
    ''' holds the median of its eight neighbours. The two outer rows and columns stay as they are.
    ''' </summary>
    Public Function RemoveHotPixels(ByVal Image As Double(,)) As Double(,)
        Dim Width As Integer = Image.GetLength(0)
        Dim Height As Integer = Image.GetLength(1)
        Dim Cleaned As Double(,) = CType(Image.Clone, Double(,))
        ' The noise is 1.4826 times the median absolute deviation of about 100000 pixels.
        Dim Sample As New List(Of Double)
        For i As Integer = 0 To Image.Length - 1 Step Math.Max(1, Image.Length \ 100000)
            Sample.Add(Image(i \ Height, i Mod Height))
        Next
        Dim Median As Double = Statistics.Median(Sample)
        Dim MinHeight As Double = 5 * 1.4826 * Statistics.Median(Sample.Select(Function(v) Math.Abs(v - Median)))
        Parallel.For(2, Width - 2, Sub(x)
                                       Dim Neighbours(7) As Double
                                       For y As Integer = 2 To Height - 3
                                           If IsHot(Image, x, y, MinHeight, Neighbours) Then Cleaned(x, y) = (Neighbours(3) + Neighbours(4)) / 2
                                       Next
                                   End Sub)
        Return Cleaned
    End Function

    ''' <summary>
    ''' True when the brightest pixel at or next to the pixel nearest (X, Y) is hot. Any height
    ''' counts here, since the star was found already.
    ''' </summary>
    Public Function IsHotPixel(ByVal Image As Double(,), ByVal X As Double, ByVal Y As Double) As Boolean
        Dim px As Integer = CInt(X), py As Integer = CInt(Y)
        If px < 3 OrElse py < 3 OrElse px > Image.GetLength(0) - 4 OrElse py > Image.GetLength(1) - 4 Then Return False
        Dim bx As Integer = px, by As Integer = py
        For dx As Integer = -1 To 1
            For dy As Integer = -1 To 1
                If Image(px + dx, py + dy) > Image(bx, by) Then bx = px + dx : by = py + dy
            Next
        Next
        Dim Neighbours(7) As Double
        Return IsHot(Image, bx, by, 0, Neighbours)
    End Function

    ''' <summary>
    ''' The background is the median of the 16 pixels two steps away from (x, y). Leaves the eight
    ''' neighbours sorted in Neighbours when (x, y) is above all of them.
    ''' </summary>
    Private Function IsHot(ByVal Image As Double(,), ByVal x As Integer, ByVal y As Integer, ByVal MinHeight As Double, ByVal Neighbours As Double()) As Boolean
        Dim k As Integer = 0
        For dx As Integer = -1 To 1
            For dy As Integer = -1 To 1
                If dx <> 0 OrElse dy <> 0 Then
                    Neighbours(k) = Image(x + dx, y + dy)
                    If Neighbours(k) >= Image(x, y) Then Return False
                    k += 1
                End If
            Next
        Next
        Array.Sort(Neighbours)
        Dim Ring(15) As Double
        For d As Integer = -2 To 1
            Ring(4 * d + 8) = Image(x + d, y - 2)
            Ring(4 * d + 9) = Image(x + 2, y + d)
            Ring(4 * d + 10) = Image(x - d, y + 2)
            Ring(4 * d + 11) = Image(x - 2, y - d)
        Next
        Array.Sort(Ring)
        Dim Background As Double = (Ring(7) + Ring(8)) / 2
        Dim PixelHeight As Double = Image(x, y) - Background
        Return PixelHeight > MinHeight AndAlso Neighbours(7) - Background < PixelHeight / 4
    End Function

End Module
