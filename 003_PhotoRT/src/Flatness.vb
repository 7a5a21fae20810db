Imports System.Drawing

Public Class Flatness

    Private mFitsFile As FitsFile

    Sub New(tFitsFile As FitsFile)
        mFitsFile = tFitsFile
    End Sub

    Public Function CalculateFlatness(x0 As Double, Y0 As Double, r1 As Double) As Double
        Try

            ' Coordinates of the source center
            Dim centerX, centerY As Integer

            ' Use the current frame's center as the initial centroid position
            centerX = CInt(x0)
            centerY = CInt(Y0)

            ' Compute the centroid and second moments within the aperture
            Dim centroidAndMoments = CalculateCentroidAndSecondMoments(centerX, centerY, CInt(r1))
            Dim secondMoments = centroidAndMoments.Item2
            Return CalculateEccentricity(secondMoments)

        Catch ex As Exception
            Return -1
        End Try

    End Function

    Private Function CalculateEccentricity(secondMoments As (Single, Single, Single)) As Single
        ' Unpack the second moments
        Dim Qxx As Single = secondMoments.Item1
        Dim Qyy As Single = secondMoments.Item2
        Dim Qxy As Single = secondMoments.Item3

        ' Eigenvalues of the covariance matrix
        Dim lamda1 As Single = 0.5F * (Qxx + Qyy + CSng(Math.Sqrt((Qxx - Qyy) ^ 2 + 4 * Qxy ^ 2)))
        Dim lamda2 As Single = 0.5F * (Qxx + Qyy - CSng(Math.Sqrt((Qxx - Qyy) ^ 2 + 4 * Qxy ^ 2)))

        ' Eccentricity (0 for a circle, approaching 1 for a line)
        Return CSng(Math.Sqrt(1 - (lamda2 / lamda1)))
    End Function


    Private Function CalculateAspectRatio(secondMoments As (Single, Single, Single)) As Single
        ' Unpack the second moments
        Dim Qxx As Single = secondMoments.Item1
        Dim Qyy As Single = secondMoments.Item2
        Dim Qxy As Single = secondMoments.Item3

        ' Axis lengths derived from the eigenvalues of the covariance matrix
        Dim lamda1 As Single = CSng(Math.Sqrt(2 * (Qxx + Qyy + Math.Sqrt((Qxx - Qyy) ^ 2 + 4 * Qxy ^ 2))))
        Dim lamda2 As Single = CSng(Math.Sqrt(2 * (Qxx + Qyy - Math.Sqrt((Qxx - Qyy) ^ 2 + 4 * Qxy ^ 2))))

        ' Calculate the aspect ratio
        Return lamda1 / lamda2
    End Function

    Private Function CalculateCentroidAndSecondMoments(x0 As Integer, y0 As Integer, r1 As Integer) As (Point, (Single, Single, Single))
        Dim sumIntensity = 0.0
        Dim sumX = 0.0
        Dim sumY = 0.0
        Dim sumX2 = 0.0
        Dim sumY2 = 0.0
        Dim sumXY = 0.0

        For y = y0 - r1 To y0 + r1
            For x = x0 - r1 To x0 + r1
                If Distance(x, y, x0, y0) <= r1 Then
                    Dim intensity = mFitsFile.GetImageValueDouble(x, y)

                    ' Sum for centroid
                    sumIntensity += intensity
                    sumX += intensity * x
                    sumY += intensity * y

                    ' Sum for second moments (relative to (x0, y0))
                    sumX2 += intensity * (x - x0) * (x - x0)
                    sumY2 += intensity * (y - y0) * (y - y0)
                    sumXY += intensity * (x - x0) * (y - y0)
                End If
            Next
        Next

        ' Calculate centroid
        If sumIntensity > 0 Then
            Dim centroidX = CInt(sumX / sumIntensity)
            Dim centroidY = CInt(sumY / sumIntensity)

            ' Calculate second moments
            Dim secondMoments = CSng(sumX2 / sumIntensity - (sumX / sumIntensity - x0) ^ 2)
            Dim secondMoments2 = CSng(sumY2 / sumIntensity - (sumY / sumIntensity - y0) ^ 2)
            Dim secondMomentsXY = CSng(sumXY / sumIntensity - (sumX / sumIntensity - x0) * (sumY / sumIntensity - y0))

            Return (New Point(centroidX, centroidY), (secondMoments, secondMoments2, secondMomentsXY))
        Else
            Return (New Point(-1, -1), (Single.NaN, Single.NaN, Single.NaN)) ' Indicate an invalid centroid and moments
        End If
    End Function

    Private Function Distance(x1 As Integer, y1 As Integer, x2 As Integer, y2 As Integer) As Double
        Return Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2)
    End Function

End Class
