' Converts a single point between pixel and sky coordinates using wcslib and a FITS header's
' CRPIX, CRVAL, CD and CTYPE values, with an optional polynomial distortion built from two
' 15-coefficient TR arrays. ResolvePoint fills a wcsprm structure in unmanaged memory and runs
' wcsset before either transform. For pixel-to-sky it first removes distortion with
' HandleDistortionInverse. For sky-to-pixel it applies HandleDistortion to the wcslib result. Both
' distortion methods rely on CalculateDistortionPolynomials for the higher-order terms.
Imports System.Text
Imports PhotoRT.WcsLib.Calls
Imports PhotoRT.WcsLib.Bindings
Imports System.Runtime.InteropServices

Namespace WcsLib.Client
Public Class WcsLibClient

    ''' <summary>
    ''' Any failure from wcsini or wcsset, or any exception, yields WcsPoint.DefaultNaN().
    ''' </summary>
    Public Shared Function ResolvePoint(mode As TransformationMode, fitsData As FitsHeaderData, point As WcsPoint, Optional distortion As Distortion = Distortion.Enabled, Optional NAXIS1 As Integer = -1, Optional NAXIS2 As Integer = -1, Optional TR1() As Double = Nothing, Optional TR2() As Double = Nothing) As WcsPoint

        Dim ascii As Encoding = Encoding.ASCII

        Dim retval As Integer
        Dim wcs As WcsLibStructures.wcsprm = Nothing

        ' A flag of -1 tells wcsini that the structure holds no memory of its own yet.
        wcs.flag = -1
        wcs.naxis = 2

        retval = WcsLibFunctions.wcsini(1, wcs.naxis, wcs)

        If retval <> 0 Then Return WcsPoint.DefaultNaN()

        ' A flag of 0 marks the structure as changed, so wcsset sets it up again from the fields
        ' filled below.
        wcs.flag = 0

        Dim crpix As Double() = {fitsData.CRPIX1, fitsData.CRPIX2}
        Dim crval As Double() = {fitsData.CRVAL1, fitsData.CRVAL2}
        Dim cd As Double() = {fitsData.CD1_1, fitsData.CD1_2, fitsData.CD2_1, fitsData.CD2_2}
        Dim ctypes As String() = {fitsData.CTYPE1, fitsData.CTYPE2}

        ' array of byte arrays for constructing ctypes array
        Dim ctypeArrays(ctypes.Length - 1)() As Byte

        ' ReDim Preserve pads each CTYPE with zero bytes to the fixed 72-byte field, and cuts off
        ' any longer string.
        For i As Integer = 0 To ctypes.Length - 1
            ' converting to ascii
            Dim array As Byte() = ascii.GetBytes(ctypes(i))
            ' copies the array and resizes to 72 wich is needed for wcs
            ReDim Preserve array(71)
            ' appending the array to its position in the array of byte arrays
            ctypeArrays(i) = array
        Next

        ' The catch block swallows exceptions, so this NaN point is what comes back when
        ' marshalling or a transform throws.
        Dim result As WcsPoint = WcsPoint.DefaultNaN()

        Try

            Dim doubleSize As Integer = System.Runtime.InteropServices.Marshal.SizeOf(GetType(Double))

            wcs.crpix = Marshal.AllocHGlobal(crpix.Length * doubleSize)
            Marshal.Copy(crpix, 0, wcs.crpix, crpix.Length)

            wcs.crval = Marshal.AllocHGlobal(crval.Length * doubleSize)
            Marshal.Copy(crval, 0, wcs.crval, crval.Length)

            ' Holds the four CD values in order CD1_1, CD1_2, CD2_1, CD2_2.
            wcs.cd = Marshal.AllocHGlobal(4 * Marshal.SizeOf(GetType(Double)))
            Marshal.Copy(cd, 0, wcs.cd, cd.Length)

            wcs.ctypes = Marshal.AllocHGlobal(ctypes.Length * 72) 'contains 72 Byte entry for each element (one Byte per letter)

            ' Each CTYPE goes at offset i*72, so the second one starts at byte 72.
            For i As Integer = 0 To ctypeArrays.Length - 1
                Marshal.Copy(ctypeArrays(i), 0, IntPtr.Add(wcs.ctypes, i * 72), 72)
            Next

            ' Bit 2 of altlin tells wcslib that the CDi_j matrix is present.
            wcs.altlin = wcs.altlin Or 2

            ' Distortion is removed before the linear pixel-to-sky step and added after the
            ' sky-to-pixel step, so the two directions mirror each other.
            If mode = TransformationMode.Pixel2Sky Then
                retval = WcsLibFunctions.wcsset(wcs)
                If retval <> 0 Then
                    WcsLibFunctions.wcsfree(wcs) 'free hglobal
                    Return WcsPoint.DefaultNaN()
                End If
                If distortion = Distortion.Enabled Then
                    point = HandleDistortionInverse(fitsData, point, NAXIS1, NAXIS2, TR1, TR2)
                End If
                result = WcsLibCalls.callWcsPixel2Sky(wcs, point)
            Else
                retval = WcsLibFunctions.wcsset(wcs)
                If retval <> 0 Then
                    WcsLibFunctions.wcsfree(wcs) 'free hglobal
                    Return WcsPoint.DefaultNaN()
                End If
                result = WcsLibCalls.callWcsSkyToPixel(wcs, point)
                If distortion = Distortion.Enabled Then
                    result = HandleDistortion(fitsData, result, NAXIS1, NAXIS2, TR1, TR2)
                End If
            End If


        Catch ex As Exception
        Finally

            ' These blocks were allocated above and are released on every exit path, including the
            ' early wcsset returns.
            Marshal.FreeHGlobal(wcs.crpix)
            Marshal.FreeHGlobal(wcs.crval)
            Marshal.FreeHGlobal(wcs.cd)
            Marshal.FreeHGlobal(wcs.ctypes)

            WcsLibFunctions.wcsfree(wcs)

        End Try

        Return result

    End Function

    Public Shared Function HandleDistortion(fitsData As FitsHeaderData, solvedPoint As WcsPoint, NAXIS1 As Integer, NAXIS2 As Integer, tr1() As Double, tr2() As Double) As WcsPoint

        ' The point is returned unchanged unless both axis sizes are positive and both TR arrays
        ' have exactly 15 coefficients.
        If NAXIS1 > 0 And NAXIS2 > 0 Then
            If tr1 IsNot Nothing AndAlso tr1.Length = 15 AndAlso tr2 IsNot Nothing AndAlso tr2.Length = 15 Then
                ' u and v are offsets from the reference pixel in axis-size units; CRPIX1 512,
                ' NAXIS1 1024 and coord1 768 give u = 0.25.
                Dim u As Double = (solvedPoint.coord1 - fitsData.CRPIX1) / NAXIS1
                Dim v As Double = (solvedPoint.coord2 - fitsData.CRPIX2) / NAXIS2
                ' Only the constant and linear TR terms are used here, and only to choose where
                ' the higher-order terms are evaluated.
                Dim uu As Double = tr1(0) + tr1(1) * u + tr1(2) * v
                Dim vv As Double = tr2(0) + tr2(1) * u + tr2(2) * v

                Dim fuv As Double = 0.0
                Dim guv As Double = 0.0

                ' The helper takes pixel positions, as the inverse passes them, so uu and vv go back
                ' to pixels.
                CalculateDistortionPolynomials(fitsData, solvedPoint, fitsData.CRPIX1 + uu * NAXIS1, fitsData.CRPIX2 + vv * NAXIS2, fuv, guv, NAXIS1, NAXIS2, tr1, tr2)

                ' The polynomial offsets are added in normalized units and then converted back to
                ' pixels around CRPIX.
                u = u + fuv
                v = v + guv
                solvedPoint.coord1 = fitsData.CRPIX1 + u * NAXIS1
                solvedPoint.coord2 = fitsData.CRPIX2 + v * NAXIS2
            End If
        End If

        Return solvedPoint

    End Function

    ''' <summary>
    ''' When an axis size is not positive, the point comes back unchanged.
    ''' </summary>
    Public Shared Function HandleDistortionInverse(fitsData As FitsHeaderData, distortedPoint As WcsPoint, NAXIS1 As Integer, NAXIS2 As Integer, tr1() As Double, tr2() As Double) As WcsPoint

        If NAXIS1 > 0 And NAXIS2 > 0 Then
            Dim fuv As Double = 0.0
            Dim guv As Double = 0.0
            ' The polynomial is evaluated at the distorted pixel position itself, and the quadrant
            ' is chosen from it as well.
            CalculateDistortionPolynomials(fitsData, distortedPoint, distortedPoint.coord1, distortedPoint.coord2, fuv, guv, NAXIS1, NAXIS2, tr1, tr2)
            Dim u As Double = (distortedPoint.coord1 - fitsData.CRPIX1) / NAXIS1
            Dim v As Double = (distortedPoint.coord2 - fitsData.CRPIX2) / NAXIS2
            Dim point As New WcsPoint()
            ' This reduces to coord1 - fuv*NAXIS1, so with invalid TR arrays fuv stays 0 and only
            ' the coordinates are copied into the new point.
            point.coord1 = u * NAXIS1 + fitsData.CRPIX1 - fuv * NAXIS1
            point.coord2 = v * NAXIS2 + fitsData.CRPIX2 - guv * NAXIS2
            Return point
        Else
            Return distortedPoint
        End If

    End Function

    ''' <summary>
    ''' It writes fuv and guv only when both TR arrays hold 15 values, so otherwise the caller's
    ''' values stay as they were. u and v arrive as pixel positions.
    ''' </summary>
    Private Shared Sub CalculateDistortionPolynomials(fitsData As FitsHeaderData, solvedPoint As WcsPoint, u As Double, v As Double, ByRef fuv As Double, ByRef guv As Double, NAXIS1 As Integer, NAXIS2 As Integer, tr1() As Double, tr2() As Double)

        If tr1 IsNot Nothing AndAlso tr1.Length = 15 AndAlso tr2 IsNot Nothing AndAlso tr2.Length = 15 Then
            ' u and v are passed ByVal, so normalizing them here does not change the caller's
            ' values.
            u = (u - fitsData.CRPIX1) / NAXIS1
            v = (v - fitsData.CRPIX2) / NAXIS2
            Dim uu As Double = u * u
            Dim vv As Double = v * v
            Dim uuu As Double = uu * u
            Dim vvv As Double = vv * v
            Dim uuuu As Double = uu * uu
            Dim vvvv As Double = vv * vv

            ' Scale factors depend on the quadrant of solvedPoint around CRPIX. Because the
            ' comparisons are strict, a point on either reference line keeps -2 and -2, the same
            ' as the lower-left quadrant.
            Dim fu As Double = -2.0
            Dim gv As Double = -2.0

            If solvedPoint.coord1 > fitsData.CRPIX1 And solvedPoint.coord2 < fitsData.CRPIX2 Then
                fu = -0.5
                gv = 2.0
            End If

            If solvedPoint.coord1 < fitsData.CRPIX1 And solvedPoint.coord2 > fitsData.CRPIX2 Then
                fu = -2
                gv = -0.5
            End If

            If solvedPoint.coord1 > fitsData.CRPIX1 And solvedPoint.coord2 > fitsData.CRPIX2 Then
                fu = -0.5
                gv = -0.5
            End If

            ' Coefficients 3 to 14 cover the quadratic through quartic terms in u and v.
            fuv = tr1(3) * uu + tr1(4) * u * v + tr1(5) * vv + tr1(6) * uuu + tr1(7) * uu * v +
                        tr1(8) * u * vv + tr1(9) * vvv + tr1(10) * uuuu + tr1(11) * uuu * v +
                        tr1(12) * uu * vv + tr1(13) * u * vvv + tr1(14) * vvvv

            ' The sum is divided by NAXIS1 on top of the normalization already applied to u and v.
            fuv = fuv * fu / NAXIS1

            ' For the second axis the roles of u and v are swapped, so tr2(3) pairs with v squared
            ' where tr1(3) pairs with u squared.
            guv = tr2(3) * vv + tr2(4) * v * u + tr2(5) * uu + tr2(6) * vvv + tr2(7) * vv * u +
                            tr2(8) * v * uu + tr2(9) * uuu + tr2(10) * vvvv + tr2(11) * vvv * u +
                            tr2(12) * vv * uu + tr2(13) * v * uuu + tr2(14) * uuuu

            guv = guv * gv / NAXIS2
        End If

    End Sub
End Class

End Namespace
