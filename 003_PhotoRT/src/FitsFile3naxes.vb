' Turns a FITS file whose primary image has three axes into a two-axis greyscale FITS file. The
' shared Is3naxesFitsFile check opens the file, reads NAXIS from the first HDU and closes it.
' ConvertFile reads that HDU's cube with its BSCALE and BZERO, has ConvertToGrayscale blend the
' three planes and reorient the result through RotateClockwiseAndMirror, then writes it with an
' adjusted copy of the input header. Both paths are fixed at construction.
Imports Color = System.Drawing.Color
Imports MyFITS

Public Class FitsFile3naxes

    Private inputFitsPath As String
    Private outputFitsPath As String

#Region "Exposure Code Lock"
    ''' <summary>
    ''' ConvertFile holds this for its whole run, so conversions on one instance never overlap.
    ''' </summary>
    Private _kernelLock As New Object
    Private _innerLock As New Object
#End Region

#Region "New"
    Public Sub New(mInput As String, mOutput As String)
        inputFitsPath = mInput
        outputFitsPath = mOutput
    End Sub
#End Region

#Region "Complete"
    Public Shared Function Is3naxesFitsFile(miFitsPath As String) As Boolean

        Dim mFits As nom.tam.fits.Fits
        Dim mImageHDU As nom.tam.fits.ImageHDU
        Dim mHeader As nom.tam.fits.Header
        Dim naxis As Int16
        Dim mToConsole As IO.TextWriter = Console.Out

        Try
            ' Console output goes to a null writer during the read and is restored on both the
            ' success and the failure path.
            Console.SetOut(IO.TextWriter.Null)
            mFits = New nom.tam.fits.Fits(miFitsPath)
            mImageHDU = CType(mFits.GetHDU(0), nom.tam.fits.ImageHDU)
            mHeader = mImageHDU.Header
            ' Without an NAXIS card naxis stays 0, so the result is False; a first HDU that is not
            ' an ImageHDU makes the cast above throw, which also gives False.
            If mHeader.ContainsKey("NAXIS") Then naxis = CShort(mHeader.GetDoubleValue("NAXIS", -1))
            mFits.Close()
            Console.SetOut(mToConsole)
            Return (naxis = 3)

        Catch ex As Exception
            Console.SetOut(mToConsole)
            ' mFits is still Nothing when the constructor threw; the inner Try swallows whatever
            ' Close then raises.
            Try
                mFits.Close()
            Catch ex2 As Exception
            End Try
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Writes the three colour planes of the input file as one greyscale image under the output
    ''' path, with the input's header cards but NAXIS3. Returns False when any step fails.
    ''' </summary>
    Public Function ConvertFile() As Boolean
        SyncLock _kernelLock
            Try
                Dim mFits As New nom.tam.fits.Fits(inputFitsPath)
                Dim mImageHDU As nom.tam.fits.ImageHDU = CType(mFits.GetHDU(0), nom.tam.fits.ImageHDU)
                Dim mHeader As nom.tam.fits.Header = mImageHDU.Header
                Dim GrayArray As Double(,) = ConvertToGrayscale(CType(mImageHDU.Kernel, Array), mHeader.GetDoubleValue("BSCALE", 1.0), mHeader.GetDoubleValue("BZERO", 0.0))
                ' Closed before the Nothing check, so the input is released on that early return
                ' as well.
                mFits.Close()
                If IsNothing(GrayArray) Then Return False
                Dim mNewFitsImage As New FITSImage(outputFitsPath, GrayArray, False, True)
                ' Keys are compared upper-cased, so NAXIS becomes 2 and NAXIS3 is dropped in any
                ' spelling; other cards keep their value, with Nothing turned into an empty
                ' string, and their comment cut to 48 characters.
                For Each entry As DictionaryEntry In mHeader
                    Dim headerCard As nom.tam.fits.HeaderCard = CType(entry.Value, nom.tam.fits.HeaderCard)
                    If headerCard.Key.ToUpper() = "NAXIS" Then
                        mNewFitsImage.Header.SetKey("NAXIS", "2", "", True, -1)
                    ElseIf headerCard.Key.ToUpper() <> "NAXIS3" Then
                        mNewFitsImage.Header.SetKey(headerCard.Key, If(headerCard.Value, ""), Left(If(headerCard.Comment, ""), 48), True, -1)
                    End If
                Next
                FitsImage_WriteImage(PhotoRT.PM, mNewFitsImage, 0, Nothing)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End SyncLock
    End Function
#End Region

#Region "Not complete"
    ''' <summary>
    ''' Returns Nothing when anything throws, for instance with fewer than three planes, because the
    ''' bare Catch falls through without a Return; ConvertFile treats that as failure.
    ''' </summary>
    Private Function ConvertToGrayscale(colorImageData As Array, bscale As Double, bzero As Double) As Double(,)
        Try


            ' Assuming the first index represents the color channels and the array size is [3, width, height]
            Dim height As Integer = colorImageData.Length
            Dim width As Integer = CType(colorImageData.GetValue(0), Array).Length
            Dim channels As Integer = CType(CType(colorImageData.GetValue(0), Array).GetValue(0), Array).Length

            Dim grayscaleData(width - 1, channels - 1) As Double

            Parallel.For(0, width, Sub(i)
                                       ' Each plane value becomes bscale * stored + bzero; with
                                       ' BSCALE 1 and BZERO 32768 a stored -32768 becomes 0.
                                       For j As Integer = 0 To channels - 1
                                           ' Convert color image data to real-world values using bscale and bzero
                                           Dim redValue As Double = bscale * Convert.ToDouble(CType(CType(colorImageData.GetValue(0), Array).GetValue(i), Array).GetValue(j)) + bzero
                                           Dim greenValue As Double = bscale * Convert.ToDouble(CType(CType(colorImageData.GetValue(1), Array).GetValue(i), Array).GetValue(j)) + bzero
                                           Dim blueValue As Double = bscale * Convert.ToDouble(CType(CType(colorImageData.GetValue(2), Array).GetValue(i), Array).GetValue(j)) + bzero

                                           ' Rec. 709 luminance weights, which sum to 1: scaled
                                           ' values 100, 200 and 50 give 21.26 + 143.04 + 3.61 =
                                           ' 167.91.
                                           Dim grayValue As Double = 0.2126 * redValue + 0.7152 * greenValue + 0.0722 * blueValue
                                           grayscaleData(i, j) = grayValue
                                       Next
                                   End Sub)

            grayscaleData = RotateClockwiseAndMirror(grayscaleData)
            Return grayscaleData
        Catch : End Try
    End Function

    ''' <summary>
    ''' The net effect is a transpose about the anti-diagonal, with source cell (i, k) landing at
    ''' (numCols-1-k, numRows-1-i). In a 2x3 input, (0,0) goes to (2,1) and (1,2) goes to (0,0),
    ''' giving a 3x2 result.
    ''' </summary>
    Private Function RotateClockwiseAndMirror(matrix As Double(,)) As Double(,)
        ' Get the dimensions of the original matrix
        Dim numRows As Integer = matrix.GetLength(0)
        Dim numCols As Integer = matrix.GetLength(1)

        ' Create a new matrix with swapped dimensions for rotation
        Dim rotatedMatrix(numCols - 1, numRows - 1) As Double

        ' Rotate the matrix clockwise and mirror
        Parallel.For(0, numRows, Sub(i)
                                     For j As Integer = 0 To numCols - 1
                                         ' Row i fills only target column numRows-1-i, so parallel
                                         ' iterations write disjoint cells.
                                         rotatedMatrix(j, numRows - 1 - i) = matrix(i, numCols - 1 - j)
                                     Next
                                 End Sub)

        Return rotatedMatrix
    End Function

#End Region

End Class
