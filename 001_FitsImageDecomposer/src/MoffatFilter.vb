Friend Module MoffatFilter
    ''' <summary>
    ''' data is row-major: pixel (row y, col x) sits at y * nCols + x, so data must hold nRows *
    ''' nCols values. The array is kept by reference, not copied.
    ''' </summary>
    Public Class MoffatFitter

        Private ReadOnly nCols As Integer
        Private ReadOnly nRows As Integer
        Private ReadOnly data() As Double

        Private ReadOnly colGrid() As Double
        Private ReadOnly rowGrid() As Double

        Public Sub New(data() As Double, nRows As Integer, nCols As Integer)

            Me.nCols = nCols
            Me.nRows = nRows
            Me.data = data

            ' Precompute coordinate grids
            colGrid = CreateCoordinateGrid(nCols)
            rowGrid = CreateCoordinateGrid(nRows)
        End Sub


        Public Function GetResidualFunction() As Func(Of Double(), Double())
            Return AddressOf CalculateMoffatResiduals
        End Function

        ''' <summary>
        ''' Parameter layout: 0 amplitude, 1 center column, 2 center row, 3 and 4 axis scales, 5
        ''' rotation, 6 the power-law exponent. Residual = model - data.
        ''' </summary>
        Public Function CalculateMoffatResiduals(ByVal parameters() As Double) As Double()

            ' Model parameters
            Dim amplitude As Double = parameters(0)
            Dim centerX As Double = parameters(1)
            Dim centerY As Double = parameters(2)
            Dim alpha As Double = parameters(3)
            Dim beta As Double = parameters(4)
            Dim theta As Double = parameters(5)
            Dim exponent As Double = parameters(6)

            Dim cosTheta As Double = Math.Cos(theta)
            Dim sinTheta As Double = Math.Sin(theta)

            ' Residuals storage
            Dim residuals(0 To data.Length - 1) As Double

            ' Loop through pixels and calculate model and residuals
            For y As Integer = 0 To nRows - 1
                Dim distY As Double = rowGrid(y) - centerY

                For x As Integer = 0 To nCols - 1
                    Dim distX As Double = colGrid(x) - centerX

                    ' Rotate coordinates
                    Dim rotX As Double = (distX * cosTheta) + (distY * sinTheta)
                    Dim rotY As Double = (-distX * sinTheta) + (distY * cosTheta)

                    ' Compute Moffat model value
                    Dim modelValue As Double = amplitude * (1 + ((rotX / alpha) ^ 2) + ((rotY / beta) ^ 2)) ^ (-exponent)

                    ' Residual
                    Dim index = y * nCols + x
                    residuals(index) = modelValue - data(index)
                Next
            Next

            Return residuals
        End Function

        ' Helper function to create a coordinate grid
        Private Shared Function CreateCoordinateGrid(size As Integer) As Double()
            Dim grid(0 To size - 1) As Double
            For i As Integer = 0 To size - 1
                grid(i) = i
            Next
            Return grid
        End Function

        ''' <summary>
        ''' Ensures that the fitted Moffat parameters adhere to expected constraints. 
        ''' </summary>
        ''' <param name="fittedParams"></param>
        ''' <returns></returns>
        Public Shared Function EllipticalResults(fittedParams As Double()) As Double()

            ' The PSF parameters should adhere to physical constraints for proper interpretation.These constraints are
            ' 1. Amplitude (A)
            '   Constraint: The amplitude should always be positive to represent the peak intensity of the PSF.
            '   Reasoning: A negative amplitude would be unphysical in most cases, as the PSF represents light intensity, 
            '   which cannot be negative.
            '   Action: Ensure that the amplitude is greater than 0.
            ' 2. Center (X_center, Y_center)
            '   Constraint: The center of the PSF should be physically within the boundaries of the image.Ensuring the 
            '   estimated center lies near a peak or brightest pixel is usually sufficient.
            '   Reasoning: A center far outside the image makes the PSF physically invalid. However, if the object is 
            '   not a perfect point source, the center might not exactly match the brightest pixel.
            '   Action: Ensure the PSF center lies within the image boundaries.
            ' 3. Moffat Parameters(α\alphaα, β\betaβ)
            '   Constraint: α\alphaα (scale radius) and β\betaβ (shape parameter) must be positive.
            '   Reasoning: These control the width and shape of the PSF. A zero or negative value is unphysical.
            ' 4. Fixed Point Offset (θ\thetaθ)
            '   Constraint: Needs to be between -pi/2 to pi/2
            '   Reasoning: They affects only the orientataition of the Moffat function
            ' 5. Background Offset (offset)
            '   Constraint: The offset should be non-negative.
            '   Reasoning: The background offset represents an additive constant (like the sky background or instrumental noise). While it can be 0 or positive, 
            '   a negative offset would be unphysical.
            '   Action: Constrain the offset to be ≥≥ 0.

            ' Satisfy 1. Amplitude (A)
            fittedParams(0) = Math.Abs(fittedParams(0))
            ' Satisfy 2. Center (X_center, Y_center) is also statisfied, since center is a linear parameter its not changed when calculating residials
            ' Satisfy 3. Moffat Parameters(α\alphaα, β\betaβ)
            fittedParams(3) = Math.Abs(fittedParams(3))
            ' Axis scales enter the model only squared, so dropping their sign leaves the model
            ' unchanged.
            fittedParams(4) = Math.Abs(fittedParams(4))

            ' Keeps index 3 as the major axis. Swapping the axes needs a quarter turn of theta to
            ' describe the same ellipse.
            If fittedParams(3) < fittedParams(4) Then
                Dim dummy As Double = fittedParams(3)
                fittedParams(3) = fittedParams(4)
                fittedParams(4) = dummy
                fittedParams(5) += Math.PI / 2
            End If

            ' VB Mod on Double keeps the sign of the dividend, so theta ends in (-π, π). For
            ' example, 4.0 becomes about 0.858 and -4.0 becomes about -0.858.
            fittedParams(5) = fittedParams(5) Mod Math.PI

            ' The input array is changed in place, and that same array is returned.
            Return fittedParams

        End Function

    End Class

End Module
