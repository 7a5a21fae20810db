' Estimates a star's sub-pixel position in a FITS image. CentroidFit first copies a square window
' around the given pixel into a Double array, padding positions outside the image with 0. It then
' keeps the pixels brighter than 10% of the window's peak and takes their intensity-weighted mean
' index. That index is mapped back to image coordinates. The constructor only stores its inputs;
' each CentroidFit call rebuilds the window.
Imports System.Drawing.Bitmap

''' <summary>
''' a StarFitter takes an image along with x/y center and window size
''' then computes the intensity-weighted centroid of the star in that window
''' </summary>
Public Class StarFitter

    ''' <summary>
    ''' Indexed (x, y), each from 0 to subImageSize-1; x runs along HeaderWidth.
    ''' </summary>
    Private subImage(,) As Double
    Private subImageSize As Integer
    Private mFitsFile As FitsFile
    Private subImageCenterX As Integer, subImageCenterY As Integer

    Sub New(aFitsFile As FitsFile, Xcenter As Integer, Ycenter As Integer, mSubImageSize As Integer)
        mFitsFile = aFitsFile
        subImageCenterX = Xcenter
        subImageCenterY = Ycenter
        subImageSize = mSubImageSize
        ' The window loops need an even size so that subImageSize/2 is a whole number.
        If IsEven(subImageSize) = False Then subImageSize += 1
    End Sub

    Private Function GetSubImage() As Boolean
        Try
            ' ReDim gives a fresh, zero-filled array on every call.
            ReDim subImage(subImageSize - 1, subImageSize - 1)
            ' For a size of 8, i runs from -4 to 3, so the window covers center-4 to center+3 and
            ' the stored index i+4 spans 0 to 7.
            For i = -CInt(subImageSize / 2) To CInt(subImageSize / 2 - 1)
                For j = -CInt(subImageSize / 2) To CInt(subImageSize / 2 - 1)
                    ' Offsets landing outside the image become 0, so a window near an edge is
                    ' padded with zeros.
                    If (i + subImageCenterX >= 0) AndAlso (i + subImageCenterX) < mFitsFile.HeaderWidth AndAlso
                        (j + subImageCenterY >= 0) AndAlso (j + subImageCenterY) < mFitsFile.HeaderHeight Then
                        subImage(CInt(i + subImageSize / 2), CInt(j + subImageSize / 2)) = mFitsFile.GetImageValueDouble((i + subImageCenterX), (j + subImageCenterY))
                    Else
                        subImage(CInt(i + subImageSize / 2), CInt(j + subImageSize / 2)) = 0
                    End If
                Next
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function CentroidFit(ByRef Xpos As Double, ByRef Ypos As Double) As Boolean
        Try
            If Not GetSubImage() Then
                Return False
            End If

            ' Find the maximum value in the subimage
            Dim maxValue As Double = Double.MinValue
            For x As Integer = 0 To subImage.GetLength(0) - 1
                For y As Integer = 0 To subImage.GetLength(1) - 1
                    If subImage(x, y) > maxValue Then
                        maxValue = subImage(x, y)
                    End If
                Next
            Next

            ' For example, a peak of 2000 keeps only the pixels above 200.
            Dim threshold As Double = 0.1
            Dim thresholdValue As Double = threshold * maxValue

            ' Apply the centroid algorithm
            Dim sumX As Double = 0
            Dim sumY As Double = 0
            Dim sumTotal As Double = 0
            Dim pixelValues As New List(Of Tuple(Of Integer, Integer, Double))
            For x As Integer = 0 To subImage.GetLength(0) - 1
                For y As Integer = 0 To subImage.GetLength(1) - 1
                    If subImage(x, y) > thresholdValue Then
                        pixelValues.Add(Tuple.Create(x, y, subImage(x, y)))
                    End If
                Next
            Next

            For Each pixel In pixelValues
                Dim pixelValue As Double = pixel.Item3
                sumX += pixel.Item1 * pixelValue
                sumY += pixel.Item2 * pixelValue
                sumTotal += pixelValue
            Next

            ' If no pixel passes the threshold, the sums stay 0 and the position falls on the
            ' window's first corner, center minus size/2.
            If sumTotal > 0 Then
                sumX /= sumTotal
                sumY /= sumTotal
            End If
            ' Window index k maps to image coordinate center + k - size/2, so with size 8, center
            ' 100 and a mean index of 4.5, Xpos is 100.5.
            Xpos = subImageCenterX - (subImageSize / 2 - sumX)
            Ypos = subImageCenterY - (subImageSize / 2 - sumY)

            Dim sumSquaredDifferences As Double = 0
            For Each pixel In pixelValues
                Dim pixelValue As Double = pixel.Item3
                sumX += pixel.Item1 * pixelValue
                sumY += pixel.Item2 * pixelValue
                sumTotal += pixelValue
                sumSquaredDifferences += (pixelValue - thresholdValue) ^ 2
            Next

            ' This is the peak divided by the root of the summed squared excess over the
            ' threshold. A single pixel of 1000 with a threshold of 100 gives 1000/900, about
            ' 1.11. Many bright pixels push the ratio below 0.1, and then the call returns False
            ' even though Xpos and Ypos have already been written.
            Dim rootMeanSquare As Double = If(sumSquaredDifferences > 0, maxValue / Math.Sqrt(sumSquaredDifferences), 0)
            If rootMeanSquare < 0.1 Then Return False
            Return True 'Success
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
