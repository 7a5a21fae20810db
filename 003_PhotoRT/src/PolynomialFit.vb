''' <summary>
''' Fits a polynomial to points by least squares, then evaluates it, differentiates it and searches
''' it. Coefficient lists are in ascending power, with index i multiplying x^i as F evaluates them,
''' and the public methods take or return that form. FindPolynomialLeastSquaresFit builds the normal
''' equations and solves them with GaussianElimination. CalcExtrema runs the two golden-section
''' searches through GetVal, and Getx inverts the curve by bisection. FindPolynomialLeastSquaresFit,
''' GaussianElimination, F and ErrorSquared catch every exception and return their type's default,
''' so a failed fit comes back as Nothing.
''' </summary>
Public Class PolynomialFit

    ''' <summary>
    ''' Builds the matrix a(i,j) = −Σx^(i+j) with last column a(i,degree+1) = −Σx^i·y; negating both
    ''' sides leaves the solution unchanged. Example: points (0,1) and (1,3) with degree 1 give rows
    ''' [−2,−1,−4] and [−1,−1,−3], which solve to [1,2], that is y = 1 + 2x. Too few distinct X
    ''' values can leave no unique solution, and the fit then returns Nothing.
    ''' </summary>
    Public Function FindPolynomialLeastSquaresFit(ByVal points As List(Of PointF), ByVal degree As Integer) As List(Of Double)
        Try
            ' Invoke Sum(x^k) or Sum(x^k*y) (if k>n) each time
            Dim a((degree), degree + 1) As Double

            For i As Integer = 0 To degree
                a(i, degree + 1) = 0.0
                For Each point In points
                    a(i, degree + 1) -= (point.X ^ i * point.Y)
                Next

                For j As Integer = 0 To degree
                    a(i, j) = 0.0
                    For Each point In points
                        a(i, j) -= (point.X ^ (j + i))
                    Next
                Next
            Next

            ' The matrix a is handed over and overwritten in place.
            Dim coeff As Double() = GaussianElimination(a)

            Return coeff.ToList
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Performs Gauss–Jordan elimination in place on an n×(n+1) augmented matrix. Each pivot row is
    ''' scaled to 1 and its column is cleared in every other row, so the left block ends as the
    ''' identity and the last column holds the solution.
    ''' </summary>
    Private Function GaussianElimination(ByVal coeffs As Double(,)) As Double()
        Try
            Dim max As Integer = coeffs.GetUpperBound(0)
            Dim maxCol As Integer = coeffs.GetUpperBound(1)
            Dim common As Double

            ' Loop to produce zeros under the diagonal
            For row As Integer = 0 To max
                ' First check if coeffs(row,row)=0, and if so exchange and rearrange rows
                If coeffs(row, row) = 0 Then
                    ' A zero pivot is swapped with the first lower row that has a nonzero entry in
                    ' this column. Columns left of row are already zero in those rows, so only
                    ' columns row through maxCol need swapping.
                    For j As Integer = row + 1 To max
                        If coeffs(j, row) <> 0 Then
                            For col As Integer = row To maxCol
                                common = coeffs(row, col)
                                coeffs(row, col) = coeffs(j, col)
                                coeffs(j, col) = common
                            Next
                            Exit For
                        End If
                    Next
                End If

                common = coeffs(row, row)
                ' A pivot still zero after the swap search means every lower row is zero in this
                ' column, so no unique solution exists.
                If common = 0 Then
                    Throw New ArithmeticException(String.Format("There is no unique solution for these points.", coeffs.GetUpperBound(0) - 1))

                Else
                    ' Normalise the current row
                    For col As Integer = row To maxCol
                        coeffs(row, col) /= common
                    Next
                    ' Zero all coefficients in the current column outside the diagonal
                    For r As Integer = 0 To max
                        If r <> row Then
                            common = coeffs(r, row)
                            ' The loop starts at column 0, but entries left of row in the pivot
                            ' row are already zero, so those columns subtract nothing.
                            For col As Integer = 0 To maxCol
                                coeffs(r, col) -= coeffs(row, col) * common
                            Next
                        End If
                    Next
                End If
            Next

            ' And last
            Dim ans As Double() = New Double(max) {}
            ' After elimination each row reads 1·x_i = last column, so the coefficients are copied
            ' straight out.
            For i As Integer = 0 To max
                ans(i) = coeffs(i, maxCol)
            Next
            Return ans
        Catch ex As Exception
        End Try

    End Function

    Public Sub CalcExtrema(ByVal Coeff As List(Of Double),
                        ByVal searchstart As Double,
                       ByVal searchend As Double,
                       ByRef Extx As Double,
                       ByRef Exty As Double,
                       ByRef MinMax As String,
                       ByRef Found As Boolean)
        Try
            ' Constant or straight-line fits, with two or fewer coefficients, have no turning
            ' point, so no search is run.
            If Coeff.Count <= 2 Then
                Found = False
                Exit Sub
            End If
            Dim Extx1 As Double = GoldenSectionSearchMin(Coeff, searchstart, searchend)
            Dim Extx2 As Double = GoldenSectionSearchMax(Coeff, searchstart, searchend)
            Dim dist1 As Double = Math.Abs(Extx1 - searchstart)
            dist1 = Base.Min(dist1, Math.Abs(Extx1 - searchend))
            Dim dist2 As Double = Math.Abs(Extx2 - searchstart)
            dist2 = Base.Min(dist2, Math.Abs(Extx2 - searchend))
            ' A search on a side with no turning point runs to an end, so the candidate farther
            ' from the ends is kept. On [0, 10], Extx1 = 9.9999 and Extx2 = 4.2 give dist1 <
            ' dist2, so Extx2 is used and labelled "Minimum". Ties keep Extx1.
            If dist1 < dist2 Then
                MinMax = "Minimum"
                Extx = Extx2
            Else
                MinMax = "Maximum"
                Extx = Extx1
            End If
            Exty = GetVal(Coeff, Extx)
            Found = True
        Catch ex As Exception
            Found = False
        End Try
    End Sub

    ''' <summary>
    ''' Golden-section search over [searchstart, searchend]. Each pass keeps the subinterval around
    ''' whichever probe, c or d, gives the larger polynomial value, shrinking the width by 1/gr ≈
    ''' 0.618 until it is at most 1e-7, and then returns the midpoint. A width of 10 takes about 39
    ''' passes, and both probes are re-evaluated on every pass.
    ''' </summary>
    Private Function GoldenSectionSearchMin(ByVal Coeff As List(Of Double), ByVal searchstart As Double, ByVal searchend As Double) As Double
        Dim a As Double = searchstart
        Dim b As Double = searchend
        Dim c As Double
        Dim d As Double
        Dim gr As Double = (Math.Sqrt(5) + 1) / 2 ' golden ratio

        c = b - (b - a) / gr
        d = a + (b - a) / gr

        While (Math.Abs(b - a) > 0.0000001)
            If GetVal(Coeff, c) > GetVal(Coeff, d) Then
                b = d
            Else
                a = c
            End If
            c = b - (b - a) / gr
            d = a + (b - a) / gr
        End While
        Return (b + a) / 2
    End Function

    ''' <summary>
    ''' Mirrors the search above with the comparison reversed, so each pass keeps the subinterval
    ''' around the probe with the smaller value.
    ''' </summary>
    Private Function GoldenSectionSearchMax(ByVal Coeff As List(Of Double), ByVal searchstart As Double, ByVal searchend As Double) As Double
        Dim a As Double = searchstart
        Dim b As Double = searchend
        Dim c As Double
        Dim d As Double
        Dim gr As Double = (Math.Sqrt(5) + 1) / 2 ' golden ratio

        c = b - (b - a) / gr
        d = a + (b - a) / gr

        While (Math.Abs(b - a) > 0.0000001)
            If GetVal(Coeff, c) < GetVal(Coeff, d) Then
                b = d
            Else
                a = c
            End If
            c = b - (b - a) / gr
            d = a + (b - a) / gr
        End While
        Return (b + a) / 2
    End Function

    ''' <summary>
    ''' Drops the constant term and multiplies each remaining a_i by i. For example, [1, 2, 3] (1 +
    ''' 2x + 3x²) becomes [2, 6] (2 + 6x). An empty or one-element list gives an empty list, which F
    ''' evaluates as 0.
    ''' </summary>
    Public Function DerivateOfPolynomialFit(ByVal Coeffs As List(Of Double)) As List(Of Double)
        Dim DerivCoeffs As New List(Of Double)
        For i = 1 To Coeffs.Count - 1
            Dim a_i As Double = Coeffs(i)
            Dim a_iNEW As Double = a_i * i
            DerivCoeffs.Add(a_iNEW)
        Next
        Return DerivCoeffs
    End Function

    ''' <summary>
    ''' Applies the first derivative twice; for example, [1, 2, 3] becomes [2, 6] and then [6].
    ''' </summary>
    Public Function SecondDerivateOfPolynomialFit(ByVal Coeffs As List(Of Double)) As List(Of Double)
        Dim DerivCoeffs As List(Of Double) = DerivateOfPolynomialFit(Coeffs)
        Return DerivateOfPolynomialFit(DerivCoeffs)
    End Function

    Private Function ExtractExtx(ByVal roots As List(Of Numerics.Complex), ByVal searchstart As Double, ByVal searchend As Double, ByVal JD0 As Double) As Double
        For Each complex In roots
            If complex.Imaginary = 0 Then
                If Base.InBetween(complex.Real + JD0, searchstart, searchend, False) Then
                    Return complex.Real
                End If
            End If
        Next
        Return -9.99E+101
    End Function

    Public Function GetVal(ByVal Coeff As List(Of Double), ByVal x As Double) As Double
        Return F(Coeff, x)
    End Function

    ''' <summary>
    ''' Uses bisection to find the x in [a, b] where the polynomial equals y. An endpoint within
    ''' 1e-12 of y is returned directly, −1 is returned when both ends lie on the same side of y,
    ''' and the search stops after 200 halvings. Example: for y = x on [0, 4] with target 1, the
    ''' midpoint 2 gives +1 so X1 becomes 2, and the midpoint 1 then gives 0 and is returned.
    ''' </summary>
    Public Function Getx(ByVal Coeff As List(Of Double), ByVal y As Double, ByVal a As Double, ByVal b As Double) As Double
        Dim epsilon As Double = 0.000000000001
        Dim tol As Double = 0.000000000001
        Dim iters As Integer = 200
        Dim fa As Double = GetVal(Coeff, a) - y
        Dim fb As Double = GetVal(Coeff, b) - y
        If Math.Abs(fa) <= tol Then Return a
        If Math.Abs(fb) <= tol Then Return b
        If (fa * fb) > 0 Then Return -1
        Dim Root, X0, X1, Fval As Double
        X0 = a
        X1 = b
        Fval = fa

        For i As Integer = 1 To iters
            Root = (X0 + X1) / 2
            Fval = GetVal(Coeff, Root) - y
            If (Math.Abs(Fval) <= tol) OrElse ((X1 - X0) / 2 <= epsilon) Then
                Return Root
            End If
            ' fa always holds the value at X0, so this sign test keeps the half whose ends still
            ' straddle y.
            If (fa * Fval < 0) Then
                X1 = Root
            Else
                X0 = Root
                fa = Fval
            End If
        Next

        Return Root
    End Function

    ''' <summary>
    ''' Adds each coefficient times a running power of x, so index i is the x^i term; an empty list
    ''' returns 0.
    ''' </summary>
    Private Function F(ByVal coeffs As List(Of Double), ByVal x As Double) As Double
        Try
            Dim retVal As Double = 0, power As Double = 1
            For i As Integer = 0 To coeffs.Count - 1
                retVal += (power * coeffs(i))
                power *= x
            Next
            Return retVal
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Sums the squared residuals y − F(x) over all points; an empty point list gives 0.
    ''' </summary>
    Public Function ErrorSquared(ByVal points As List(Of PointF), ByVal coeffs As List(Of Double)) As Double
        Try
            Dim retVal As Double = 0

            For Each point As Drawing.PointF In points
                Dim Error0 As Double = point.Y - F(coeffs, point.X)
                retVal += (Error0 * Error0)
            Next

            Return retVal
        Catch ex As Exception
        End Try
    End Function


End Class
