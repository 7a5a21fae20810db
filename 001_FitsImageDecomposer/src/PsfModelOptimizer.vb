Imports System.Threading.Tasks

Friend Module PsfModelOptimizer

    ''' <summary>
    ''' Parameters need at least five entries, because indices 3 and 4 are read as axis scales. The
    ''' initial array is cloned, so the caller's copy is untouched.
    ''' </summary>
    Public Class LevenbergMarquardtOptimizerParallel
        Private parameters() As Double
        Private ReadOnly residualFunction As Func(Of Double(), Double())
        Private ReadOnly maxIterations As Integer
        Private ReadOnly tolerance As Double
        Private lambda As Double
        Private ReadOnly lambdaFactor As Double
        Private maxSemiAxis As Double

        Public Sub New(initialParameters() As Double,
                           residualFunc As Func(Of Double(), Double()),
                           Optional maxIterations As Integer = 100,
                           Optional tolerance As Double = 0.000001,
                           Optional initialLambda As Double = 0.001,
                           Optional lambdaFactor As Double = 10.0)
            Me.parameters = CType(initialParameters.Clone(), Double())
            Me.residualFunction = residualFunc
            Me.maxIterations = maxIterations
            Me.tolerance = tolerance
            Me.lambda = initialLambda
            Me.lambdaFactor = lambdaFactor

            ' Axis cap = larger initial axis + 2; initial axes 1.5 and 3 give a cap of 5.
            maxSemiAxis = Math.Max(Me.parameters(3), Me.parameters(4)) + 2

        End Sub

        ''' <summary>
        ''' The flag is True only when the tolerance test ended the loop. That exit comes before the
        ''' small step is stored, so the parameters returned are the ones from before that step.
        ''' </summary>
        Public Function Optimize() As Tuple(Of Boolean, Double())

            ' Initial residuals and cost
            Dim residuals() = ComputeResiduals(parameters)
            Dim cost = ComputeCost(residuals)

            ' Levenberg-Marquardt (LM) iterative optimization loop
            Dim iter = 0

            While iter < maxIterations

                Dim jacobian = ComputeParallelJacobian(parameters, residuals)
                Dim JT = MatrixTranspose(jacobian)
                ' Marquardt damping scales the diagonal by (1 + λ) rather than adding λ, so each
                ' parameter is damped relative to its own curvature.
                Dim A = CreateDampedSystemMatrix(MatrixMultiply(JT, jacobian), lambda)
                ' b = -Jᵀr, so solving A·δ = b gives the damped Gauss-Newton step.
                Dim b = VectorScale(MatrixVectorMultiply(JT, residuals), -1)

                ' Solve for parameter update (delta)
                Dim delta = SolveLinearSystem(A, b)
                Dim updatedParams = VectorAdd(parameters, delta)

                ' Evaluate new residuals and cost for the updated parameters
                Dim newResiduals = ComputeResiduals(updatedParams)
                Dim newCost = ComputeCost(newResiduals)

                ' Accept or reject the update based on the cost reduction
                If newCost < cost Then
                    ' Convergence check: small relative parameter update
                    If VectorNorm(delta) / (VectorNorm(parameters) + 1.0E-12) < tolerance Then Exit While

                    ' Clamping happens after acceptance, so the residuals and cost stored below
                    ' are recomputed for the clamped parameters.
                    If updatedParams(3) > maxSemiAxis Then updatedParams(3) = maxSemiAxis
                    If updatedParams(4) > maxSemiAxis Then updatedParams(4) = maxSemiAxis


                    parameters = updatedParams
                    residuals = ComputeResiduals(updatedParams)
                    cost = ComputeCost(residuals)

                    ' With the default factor 10, λ = 0.001 becomes 0.0001 here on success, or
                    ' 0.01 on rejection.
                    lambda /= lambdaFactor 'good change, reduce damping

                Else
                    lambda *= lambdaFactor ' poor change, increase damping to reduce the step size in the next iteration

                End If

                iter += 1

            End While

            ' Return the result: success == True if the loop did not exceed the iteration limit
            Return Tuple.Create(iter < maxIterations, parameters)

        End Function

        ''' <summary>
        ''' Using Parallels.For For
        ''' </summary>
        ''' <returns></returns>
        Private Function ComputeParallelJacobian(params() As Double, residuals() As Double) As Double()()

            ' Forward differences with an absolute step of 1e-6, measured against the residuals
            ' passed in, which must match params.
            Dim n = params.Length
            Dim m = residuals.Length
            Const delta As Double = 0.000001
            Dim Jacobian As Double()() = New Double(0 To m - 1)() {}
            For i = 0 To m - 1
                Jacobian(i) = New Double(0 To n - 1) {}
            Next

            ' Each task perturbs its own clone and writes only column j, so no two tasks write the
            ' same cell. residualFunction must tolerate concurrent calls; MoffatFitter's only
            ' reads fields and allocates its own output.
            Parallel.For(0, n, Sub(j)
                                   Dim paramsCopy() = CType(params.Clone(), Double())
                                   paramsCopy(j) += delta
                                   Dim perturbedResiduals() = ComputeResiduals(paramsCopy)
                                   For i = 0 To m - 1
                                       Jacobian(i)(j) = (perturbedResiduals(i) - residuals(i)) / delta
                                   Next
                               End Sub)

            Return Jacobian

        End Function


        Private Function ComputeResiduals(params() As Double) As Double()
            Return Me.residualFunction.Invoke(params)
        End Function


        Private Function ComputeCost(residuals() As Double) As Double

            ' Compute base cost as sum of squared residuals (least squares cost)
            Dim cost = VectorDotProduct(residuals, residuals) ' Efficient way to sum squares of residuals

            ' The penalty reads the stored parameters field, not the candidate whose residuals are
            ' passed, so it reflects the last accepted axes. An axis of 7 against a cap of 5 adds
            ' 5 * 2² = 20.
            If parameters(3) > maxSemiAxis Then cost += 5 * Math.Pow(parameters(3) - maxSemiAxis, 2)
            If parameters(4) > maxSemiAxis Then cost += 5 * Math.Pow(parameters(4) - maxSemiAxis, 2)

            Return cost

        End Function


        Private Shared Function CreateDampedSystemMatrix(JtJ As Double()(), lambda As Double) As Double()()

            ' Modifies the approximate Hessian (JᵗJ) to include damping
            Dim n = JtJ.Length
            Dim dampedMatrix(0 To n - 1)() As Double

            For i As Integer = 0 To n - 1
                ' Copy each row of the original matrix
                dampedMatrix(i) = CType(JtJ(i).Clone(), Double())
                ' Modify the diagonal element to include damping
                dampedMatrix(i)(i) *= (1.0 + lambda)  ' Scale diagonal by (1 + λ)
            Next

            Return dampedMatrix

        End Function

        ''' <summary>
        ''' There is no pivoting, so a zero pivot in upper divides by zero and yields Infinity or
        ''' NaN instead of an exception.
        ''' </summary>
        Private Shared Function SolveLinearSystem(A As Double()(), b() As Double) As Double()

            ' Solve Ax = b using LU decomposition (Gaussian elimination)
            Dim n = A.Length
            Dim lower(0 To n - 1)() As Double
            Dim upper(0 To n - 1)() As Double

            ' LU decomposition without pivoting
            LUDecompose(A, lower, upper)

            ' Forward substitution to solve Ly = b
            Dim y() = ForwardSubstitution(lower, b)

            ' Backward substitution to solve Ux = y
            Return BackwardSubstitution(upper, y)

        End Function

        Private Shared Sub LUDecompose(matrix()() As Double, ByRef lower()() As Double, ByRef upper()() As Double)

            Dim n = matrix.Length

            ' Initialize lower and upper matrices
            For i As Integer = 0 To n - 1
                lower(i) = New Double(0 To n - 1) {}
                upper(i) = New Double(0 To n - 1) {}
            Next

            ' Row i of upper must be finished before column i of lower, because lower divides by
            ' upper(i)(i).
            For i As Integer = 0 To n - 1
                ' Upper triangular matrix
                For k As Integer = i To n - 1
                    Dim sum As Double = 0
                    For j As Integer = 0 To i - 1
                        sum += lower(i)(j) * upper(j)(k)
                    Next
                    upper(i)(k) = matrix(i)(k) - sum
                Next

                ' Lower triangular matrix
                For k As Integer = i To n - 1
                    If i = k Then
                        ' Unit diagonal (Doolittle form), so ForwardSubstitution's division by
                        ' lower(i)(i) is always by 1.
                        lower(i)(i) = 1  ' Diagonal elements of L are 1
                    Else
                        Dim sum As Double = 0
                        For j As Integer = 0 To i - 1
                            sum += lower(k)(j) * upper(j)(i)
                        Next
                        lower(k)(i) = (matrix(k)(i) - sum) / upper(i)(i)
                    End If
                Next
            Next

        End Sub

        Private Shared Function ForwardSubstitution(lower()() As Double, b() As Double) As Double()
            ' Solve Ly = b for y (forward substitution)
            Dim n = lower.Length
            Dim y(0 To n - 1) As Double

            For i As Integer = 0 To n - 1
                Dim sum As Double = 0
                For j As Integer = 0 To i - 1
                    sum += lower(i)(j) * y(j)
                Next
                y(i) = (b(i) - sum) / lower(i)(i)
            Next

            Return y

        End Function

        Private Shared Function BackwardSubstitution(upper()() As Double, y() As Double) As Double()
            ' Solve Ux = y for x (backward substitution)
            Dim n = upper.Length
            Dim x(0 To n - 1) As Double

            For i As Integer = n - 1 To 0 Step -1
                Dim sum As Double = 0
                For j As Integer = i + 1 To n - 1
                    sum += upper(i)(j) * x(j)
                Next
                x(i) = (y(i) - sum) / upper(i)(i)
            Next

            Return x

        End Function

        Private Shared Function MatrixTranspose(matrix()() As Double) As Double()()

            ' Transpose a matrix (used to calculate Jᵗ)
            Dim rows = matrix.Length
            ' matrix must have at least one row, because the column count is read from row 0.
            Dim cols = matrix(0).Length
            Dim T(0 To cols - 1)() As Double

            For i As Integer = 0 To cols - 1
                T(i) = New Double(0 To rows - 1) {}
                For j As Integer = 0 To rows - 1
                    T(i)(j) = matrix(j)(i)  ' Swap rows and columns
                Next
            Next

            Return T

        End Function

        Private Shared Function MatrixMultiply(a()() As Double, b()() As Double) As Double()()

            ' Matrix multiplication (for calculating JᵗJ)
            Dim rowA = a.Length
            Dim colA = a(0).Length
            Dim colB = b(0).Length
            ' Matrix multiplication (Parallel version)
            Dim C(0 To rowA - 1)() As Double

            ' Parallel For loop for multiplying the rows
            Parallel.For(0, rowA, Sub(i)
                                      ' Each task allocates and fills only its own row C(i), so no
                                      ' locking is needed.
                                      C(i) = New Double(0 To colB - 1) {}
                                      For j As Integer = 0 To colB - 1
                                          Dim sum As Double = 0
                                          For k As Integer = 0 To colA - 1
                                              sum += a(i)(k) * b(k)(j)  ' Dot product of row of matrix a and column of matrix b
                                          Next
                                          C(i)(j) = sum
                                      Next
                                  End Sub)

            Return C

        End Function

        Private Shared Function MatrixVectorMultiply(matrix()() As Double, vector() As Double) As Double()
            ' Parallel matrix-vector multiplication: multiply a matrix by a vector (for gradient calculations)

            Dim rows = matrix.Length
            Dim cols = matrix(0).Length

            Dim result(0 To rows - 1) As Double

            ' Parallelize the outer loop
            Parallel.For(0, rows, Sub(i)
                                      Dim sum As Double = 0
                                      For j As Integer = 0 To cols - 1
                                          sum += matrix(i)(j) * vector(j)  ' Sum dot product for each row
                                      Next
                                      result(i) = sum
                                  End Sub)

            Return result

        End Function


        ''' <summary>
        ''' b must be at least as long as a.
        ''' </summary>
        Private Shared Function VectorAdd(a() As Double, b() As Double) As Double()
            ' Parallel element-wise addition of two vectors

            Dim c(0 To a.Length - 1) As Double

            Parallel.For(0, a.Length, Sub(i)
                                          c(i) = a(i) + b(i)  ' Add corresponding elements
                                      End Sub)

            Return c

        End Function


        Private Shared Function VectorScale(vector() As Double, scalar As Double) As Double()

            ' Scale a vector by a scalar
            Dim scaled(0 To vector.Length - 1) As Double

            Parallel.For(0, vector.Length, Sub(i)
                                               scaled(i) = vector(i) * scalar  ' Multiply each element by scalar
                                           End Sub)

            Return scaled

        End Function


        Private Shared Function VectorNorm(vector() As Double) As Double

            ' L2 norm (Euclidean length) of a vector
            Dim sum As Double = 0
            For Each v In vector
                sum += v * v  ' Sum the squares of each element
            Next

            Return Math.Sqrt(sum)  ' Take square root to get Euclidean norm

        End Function


        Private Shared Function VectorDotProduct(a() As Double, b() As Double) As Double

            ' Dot product of two vectors
            Dim sum As Double = 0
            For i As Integer = 0 To a.Length - 1
                sum += a(i) * b(i)  ' Multiply corresponding elements and sum them
            Next

            Return sum

        End Function

    End Class

End Module
