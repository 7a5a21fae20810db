' Estimates the rotation between two FITS star images and rotates the second image by that angle,
' and keeps the form's advanced folder options in step with the calibration settings. Each image
' goes through FitsImageEstimator to get object centroids, which become lists of (x, y) tuples.
' CalculateRotationAngle compares the angles between pairs of star vectors in both lists and
' averages their circular differences. RotateFitsImage averages two such estimates, wraps the
' result, converts it to degrees and passes it to RotateImageArray. A failed estimate shows up as
' the sentinel -999.0E+99, and either public function returns Nothing on an exception.
Imports System.Numerics
Imports FitsImageDecomposer
Imports FitsImageDecomposer.FitsImageDecomposition
Imports MyFITS
Imports Accord.MachineLearning

Partial Public Class ImageMathForm
    Inherits System.Windows.Forms.Form

    Private Sub AdvancedFolder_Stack_CB_CheckedChanged(sender As Object, e As EventArgs) Handles AdvancedFolder_Stack_CB.CheckedChanged
        My.Forms.PhotoRT.PM.Calibration.AdvancedFolderStack = AdvancedFolder_Stack_CB.Checked
        ' Turning stacking off also turns derotation off. Together with the handler below, this
        ' keeps the rule that derotate is only checked while stack is checked.
        If AdvancedFolder_Stack_CB.Checked = False Then
            AdvancedFolder_Derotate_CB.Checked = False
        End If
    End Sub

    Private Sub AdvancedFolder_Derotate_CB_CheckedChanged(sender As Object, e As EventArgs) Handles AdvancedFolder_Derotate_CB.CheckedChanged
        My.Forms.PhotoRT.PM.Calibration.AdvancedFolderDerotate = AdvancedFolder_Derotate_CB.Checked
        ' Setting Checked here raises the stack handler. That cascade stops because the stack
        ' handler only changes derotate when stack is unchecked.
        If AdvancedFolder_Derotate_CB.Checked Then AdvancedFolder_Stack_CB.Checked = True
    End Sub

    Private Sub AdvancedFolder_CombinedFileName_TB_Leave(sender As Object, e As EventArgs) Handles AdvancedFolder_CombinedFileName_TB.Leave
        Try
            ' An invalid name is cleared to an empty string before it is stored, so the setting
            ' never holds a rejected name. Any exception is ignored.
            If Not IsValidFileName(AdvancedFolder_CombinedFileName_TB.Text, False) Then AdvancedFolder_CombinedFileName_TB.Text = ""
            My.Forms.PhotoRT.PM.Calibration.AdvancedFolderCombinedFileName = AdvancedFolder_CombinedFileName_TB.Text
        Catch ex As Exception

        End Try
    End Sub
End Class

Module ImageRotation

    Public Function RotateFitsImage(ByVal mRefFitsIm As FITSImage, ByVal mFitsIm As FITSImage) As Double(,)
        Try
            Dim RefImager = New FitsImageEstimator(mRefFitsIm.Image, 3.0)
            Dim RefCentroids = RefImager.GetObjectCentroids

            Dim Rot_CentroidList1 = CentroidHelpersByTVM.GetCentroidPositions(RefCentroids)

            Dim Imager = New FitsImageEstimator(mFitsIm.Image, 3.0)
            Dim Centroids = Imager.GetObjectCentroids
            Dim Rot_CentroidList2 = CentroidHelpersByTVM.GetCentroidPositions(Centroids)

            'Calculate RotationAngle
            WaitCursor(True)

            ' CalculateRotationAngle samples stars in a random order, so two runs can differ.
            ' Their mean smooths that variation.
            Dim Result(1) As Double
            Result(0) = CalculateRotationAngle(Rot_CentroidList1, Rot_CentroidList2)
            Result(1) = CalculateRotationAngle(Rot_CentroidList1, Rot_CentroidList2)

            Dim RotationAngle = Result.Average
            ' Angles above pi are mapped into the negative range, for example 4.0 becomes 4.0 -
            ' 2pi, about -2.28.
            RotationAngle = (If(RotationAngle > Math.PI, RotationAngle - 2 * Math.PI, RotationAngle))
            ' The estimate is in radians, and RotateImageArray expects degrees.
            If RotationAngle <> -999.0E+99 Then Return RotateImageArray(mFitsIm.Image, RotationAngle * 180.0 / Math.PI)

            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    Public Function RotateImageArray(ByVal Image As Double(,), ByVal Rot As Double) As Double(,)
        Try
            Dim sx As Integer = Image.GetLength(1) 'width
            Dim sy As Integer = Image.GetLength(0) 'height
            Dim radians As Double = Rot * (Math.PI / 180.0)
            Dim cx As Double = (sx - 1) / 2.0
            Dim cy As Double = (sy - 1) / 2.0
            ' This uses inverse mapping: each output pixel looks up its source pixel, so the
            ' output has no holes. Targets that fall outside the source stay 0.
            Dim rotatedImage As Double(,) = New Double(sy - 1, sx - 1) {}

            ' Each iteration writes only its own row y, so the parallel rows never write to the
            ' same cell.
            Parallel.For(0, sy, Sub(y)
                                    For x As Integer = 0 To sx - 1
                                        Dim translatedX As Double = x - cx
                                        Dim translatedY As Double = y - cy
                                        ' Example: a 5x5 image with a 90 degree rotation gives cx
                                        ' = cy = 2. For output (x = 4, y = 2), originalX = 2 and
                                        ' originalY = 0, so rotatedImage(2, 4) = Image(0, 2).
                                        Dim originalX As Double = cx + (translatedX * Math.Cos(-radians) - translatedY * Math.Sin(-radians))
                                        Dim originalY As Double = cy + (translatedX * Math.Sin(-radians) + translatedY * Math.Cos(-radians))
                                        ' CInt rounds to the nearest integer, with halves going to
                                        ' the even value, which gives a nearest-neighbour sample.
                                        Dim sourceX As Integer = CInt(originalX)
                                        Dim sourceY As Integer = CInt(originalY)

                                        If sourceX >= 0 AndAlso sourceX < sx AndAlso sourceY >= 0 AndAlso sourceY < sy Then rotatedImage(y, x) = Image(sourceY, sourceX)
                                    Next
                                End Sub)

            Return rotatedImage
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Function CalculateRotationAngle(ByVal LA As List(Of Tuple(Of Double, Double)), ByVal LB As List(Of Tuple(Of Double, Double))) As Double
        Try
            Dim numStarsToSelect = 100 'Hmm what is reasonable...
            Dim random As New Random()

            Dim centerA = CalculateCenter(LA)
            Dim centerB = CalculateCenter(LB)

            Dim borderStarsA = SelectBorderStars(LA, centerA, 0)
            Dim borderStarsB = SelectBorderStars(LB, centerB, 0)
            ' Ordering by random keys shuffles the list, and Take then keeps a random subset of
            ' 100. With 100 stars, GenerateAngles already produces 4950 angles.
            Dim selectedBorderStarsA = If(borderStarsA.Count > numStarsToSelect, borderStarsA.OrderBy(Function(x) random.Next()).Take(numStarsToSelect).ToList(), borderStarsA)
            Dim selectedBorderStarsB = If(borderStarsB.Count > numStarsToSelect, borderStarsB.OrderBy(Function(x) random.Next()).Take(numStarsToSelect).ToList(), borderStarsB)
            Dim anglesA = GenerateAngles(selectedBorderStarsA)
            Dim allAnglesB = GenerateAngles(selectedBorderStarsB)
            ' Every angle from A is paired with every angle from B.
            Dim circularDifferences = anglesA.SelectMany(Function(angleA) allAnglesB, AddressOf CircularAngleDifference) _
                                              .ToList()
            ' NaN angles are dropped before averaging. If nothing is left, Average throws and the
            ' sentinel is returned.
            Return circularDifferences.Where(Function(x) Not Double.IsNaN(x)).Average()
        Catch ex As Exception
            Return -999.0E+99
        End Try
    End Function

    Private Function CalculateCenter(ByVal stars As List(Of Tuple(Of Double, Double))) As Tuple(Of Double, Double)
        ' An empty list makes Average throw InvalidOperationException.
        Dim centerX = stars.Average(Function(s) s.Item1)
        Dim centerY = stars.Average(Function(s) s.Item2)
        Return Tuple.Create(centerX, centerY)
    End Function

    Private Function CalculateAngle(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Double
        Dim dotProduct = x1 * x2 + y1 * y2
        Dim magnitude1 = Math.Sqrt(x1 * x1 + y1 * y1)
        Dim magnitude2 = Math.Sqrt(x2 * x2 + y2 * y2)
        ' A star at (0, 0) gives 0/0 = NaN. Rounding can push cosAngle just past 1 or -1, which
        ' also gives NaN from Acos.
        Dim cosAngle = dotProduct / (magnitude1 * magnitude2)
        Return Math.Acos(cosAngle)
    End Function

    Private Function SelectBorderStars(stars As List(Of Tuple(Of Double, Double)), center As Tuple(Of Double, Double), thresholdRatio As Double) As List(Of Tuple(Of Double, Double))
        Dim distancesFromCenter = stars.Select(Function(s) Math.Sqrt((s.Item1 - center.Item1) ^ 2 + (s.Item2 - center.Item2) ^ 2)).ToList()
        Dim maxDistance = distancesFromCenter.Max()
        ' With a ratio of 0 the filter only drops stars lying exactly on the center. An empty list
        ' makes Max throw.
        Dim threshold = maxDistance * thresholdRatio 'thresholdRatio = 0: take all stars from the image
        Dim borderStars = stars.Where(Function(s)
                                          Dim distance = Math.Sqrt((s.Item1 - center.Item1) ^ 2 + (s.Item2 - center.Item2) ^ 2)
                                          Return distance > threshold
                                      End Function).ToList()
        Return borderStars
    End Function

    Private Function GenerateAngles(stars As List(Of Tuple(Of Double, Double))) As List(Of Double)
        ' Each unordered pair i < j is used once, so n stars give n(n-1)/2 angles. With 0 stars,
        ' Range gets a count of -1 and throws. With 1 star, the result is empty.
        Return Enumerable.Range(0, stars.Count - 1).SelectMany(Function(i) Enumerable.Range(i + 1, stars.Count - i - 1),
                                                               Function(i, j) CalculateAngle(stars(i).Item1, stars(i).Item2, stars(j).Item1, stars(j).Item2)).ToList()
    End Function

    Private Function CircularAngleDifference(angleA As Double, angleB As Double) As Double
        Dim difference = Math.Abs(angleA - angleB)
        ' Folds the difference into [0, pi]. For example, 0.1 and 6.2 differ by 6.1, which becomes
        ' 2pi - 6.1, about 0.18.
        If difference > Math.PI Then difference = 2 * Math.PI - difference
        Return difference
    End Function

End Module
