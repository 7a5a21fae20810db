' Converts pixel positions to right ascension and declination and back for a tangent-plane (TAN)
' projection described by FITS CD-matrix keywords. Each direction either passes a copy of the
' header to the WcsLib client, with distortion enabled when image dimensions are given, or applies
' a built-in gnomonic projection. The built-in path caches the CD matrix and its inverse on first
' use and never clears those flags. Edits to WCSheader after the first transform therefore do not
' reach the cached matrices. The constructor sets both axis types to TAN whatever the caller
' supplied.
Imports PhotoRT.WcsLib.Client

Public Class WCStransform

    ''' <summary>
    ''' Reference pixel, CD matrix in degrees per pixel, and reference sky position in degrees.
    ''' </summary>
    Public Structure iWCSheader
        Dim CRPIX1 As Double
        Dim CRPIX2 As Double
        Dim CD1_1 As Double
        Dim CD1_2 As Double
        Dim CD2_1 As Double
        Dim CD2_2 As Double
        Dim CRVAL1 As Double
        Dim CRVAL2 As Double
        Dim CTYPE1 As String
        Dim CTYPE2 As String

    End Structure

    Public WCSheader As New iWCSheader

    ''' <summary>
    ''' The upper bound of 2 makes both arrays 3×3, but only the 0..1 block is filled. CDMatrix is
    ''' stored transposed: element (i, j) holds CD(j+1)_(i+1).
    ''' </summary>
    Private CDMatrix(2, 2) As Double
    Private CDMatrixInv(2, 2) As Double
    Private MatrixPopulated As Boolean = False
    Private MatrixInverted As Boolean = False
    Private WcslibSupported As Boolean

    ''' <summary>
    ''' The structure is copied on assignment, so overriding CTYPE here leaves the caller's copy
    ''' unchanged.
    ''' </summary>
    Public Sub New(ByVal mWCSheader As iWCSheader, ByVal mWcslibSupported As Boolean)

        WCSheader = mWCSheader
        WCSheader.CTYPE1 = "RA---TAN"
        WCSheader.CTYPE2 = "DEC--TAN"
        WcslibSupported = mWcslibSupported

    End Sub

    '--------------------------------------------------------------------------------
    '   Given Pixel X/Y (center of pixel is 1,1)
    '   Return Exact RAdeg and DECdeg in degrees
    '   Setting NAXIS1, NAXIS2, tr1 and tr2 will utilize the TPV distortion
    '   coefficients
    '--------------------------------------------------------------------------------
    Public Sub PixelXYtoRADecDegrees(ByVal X_Pix As Double, ByVal Y_Pix As Double, ByRef a As Double, ByRef d As Double, Optional ByVal NAXIS1 As Integer = -1, Optional ByVal NAXIS2 As Integer = -1, Optional ByVal tr1() As Double = Nothing, Optional ByVal tr2() As Double = Nothing)

        ' This branch rebuilds its header on every call, so it always sees the current WCSheader.
        If (WcslibSupported = True) Then

            Dim FitsHeader As New FitsHeaderData
            FitsHeader.CD1_1 = WCSheader.CD1_1
            FitsHeader.CD1_2 = WCSheader.CD1_2
            FitsHeader.CD2_1 = WCSheader.CD2_1
            FitsHeader.CD2_2 = WCSheader.CD2_2
            FitsHeader.CRPIX1 = WCSheader.CRPIX1
            FitsHeader.CRPIX2 = WCSheader.CRPIX2
            FitsHeader.CRVAL1 = WCSheader.CRVAL1
            FitsHeader.CRVAL2 = WCSheader.CRVAL2
            FitsHeader.CTYPE1 = WCSheader.CTYPE1
            FitsHeader.CTYPE2 = WCSheader.CTYPE2

            Dim eMode = TransformationMode.Pixel2Sky

            Dim pix As WcsPoint
            pix.coord1 = X_Pix
            pix.coord2 = Y_Pix
            Dim sky As WcsPoint

            ' Only NAXIS1 decides whether distortion is enabled; NAXIS2 and the coefficient arrays
            ' are passed through as given.
            If (NAXIS1 <> -1) Then
                'If WCSlib is available it returns happily for null tr1/tr2 so always call with optional fields for consistency
                sky = WcsLibClient.ResolvePoint(eMode, FitsHeader, New WcsPoint(pix.coord1, pix.coord2), Distortion.Enabled, NAXIS1, NAXIS2, tr1, tr2)

            Else
                sky = WcsLibClient.ResolvePoint(eMode, FitsHeader, New WcsPoint(pix.coord1, pix.coord2), Distortion.Disabled, -1, -1, Nothing, Nothing)

            End If

            a = sky.coord1
            d = sky.coord2

        Else

            PopulateCDMatrix()

            ' Pixel offsets from CRPIX times the CD matrix give degrees, converted here to
            ' radians: x = CD1_1·dx + CD1_2·dy and y = CD2_1·dx + CD2_2·dy.
            Dim x = (CDMatrix(0, 0) * (X_Pix - WCSheader.CRPIX1) * Math.PI / 180) + (CDMatrix(1, 0) * (Y_Pix - WCSheader.CRPIX2) * Math.PI / 180)
            Dim y = (CDMatrix(0, 1) * (X_Pix - WCSheader.CRPIX1) * Math.PI / 180) + (CDMatrix(1, 1) * (Y_Pix - WCSheader.CRPIX2) * Math.PI / 180)

            ' Inverse gnomonic projection about CRVAL1/CRVAL2. Atan keeps the RA offset within ±90
            ' degrees of CRVAL1. Example: tangent point (10, 0) with x = 0.01 and y = 0 gives RA
            ' 10.573 and Dec 0.
            a = WCSheader.CRVAL1 * Math.PI / 180 + Math.Atan(x / (Math.Cos(WCSheader.CRVAL2 * Math.PI / 180) - y * Math.Sin(WCSheader.CRVAL2 * Math.PI / 180)))
            d = Math.Asin((Math.Sin(WCSheader.CRVAL2 * Math.PI / 180) + y * Math.Cos(WCSheader.CRVAL2 * Math.PI / 180)) / Math.Sqrt(1 + x * x + y * y))
            a = a * (180 / Math.PI)
            d = d * (180 / Math.PI)

            ' Only negative results are raised by 360; a result above 360 is left as computed.
            If (a < 0) Then a = a + 360.0

        End If

    End Sub

    Public Sub RADecDegreesToPixelXY(ByVal RAdeg As Double, ByVal DECdeg As Double, ByRef X_Pix As Double, ByRef Y_Pix As Double, Optional ByVal NAXIS1 As Integer = -1, Optional ByVal NAXIS2 As Integer = -1, Optional ByVal tr1() As Double = Nothing, Optional ByVal tr2() As Double = Nothing)

        If (WcslibSupported = True) Then

            Dim FitsHeader As New FitsHeaderData
            FitsHeader.CD1_1 = WCSheader.CD1_1
            FitsHeader.CD1_2 = WCSheader.CD1_2
            FitsHeader.CD2_1 = WCSheader.CD2_1
            FitsHeader.CD2_2 = WCSheader.CD2_2
            FitsHeader.CRPIX1 = WCSheader.CRPIX1
            FitsHeader.CRPIX2 = WCSheader.CRPIX2
            FitsHeader.CRVAL1 = WCSheader.CRVAL1
            FitsHeader.CRVAL2 = WCSheader.CRVAL2
            FitsHeader.CTYPE1 = WCSheader.CTYPE1
            FitsHeader.CTYPE2 = WCSheader.CTYPE2

            Dim eMode = TransformationMode.Sky2Pixel

            Dim sky As WcsPoint
            sky.coord1 = RAdeg
            sky.coord2 = DECdeg
            Dim pix As WcsPoint

            If (NAXIS1 <> -1) Then
                pix = WcsLibClient.ResolvePoint(eMode, FitsHeader, New WcsPoint(sky.coord1, sky.coord2), Distortion.Enabled, NAXIS1, NAXIS2, tr1, tr2)
            Else
                pix = WcsLibClient.ResolvePoint(eMode, FitsHeader, New WcsPoint(sky.coord1, sky.coord2), Distortion.Disabled, -1, -1, Nothing, Nothing)
            End If

            X_Pix = pix.coord1
            Y_Pix = pix.coord2

        Else

            ' The inverse is built once per instance from the cached CD matrix.
            If (MatrixInverted = False) Then
                PopulateCDMatrix()
                CDMatrixInv = MatrixInvert(CDMatrix)
                MatrixInverted = True
            End If

            'Source: US Naval Observatory
            Dim Xo = WCSheader.CRVAL1 * Math.PI / 180
            Dim Yo = WCSheader.CRVAL2 * Math.PI / 180

            Dim X = RAdeg * Math.PI / 180
            Dim Y = DECdeg * Math.PI / 180

            ' Both denominators equal the cosine of the angular distance from the tangent point. A
            ' star 90 degrees or more away therefore gives an infinite or sign-flipped result.
            Dim xsi = Math.Cos(Y) * Math.Sin(X - Xo) / (Math.Cos(Yo) * Math.Cos(Y) * Math.Cos(X - Xo) + Math.Sin(Yo) * Math.Sin(Y))
            Dim eta = (Math.Cos(Yo) * Math.Sin(Y) - Math.Cos(Y) * Math.Sin(Yo) * Math.Cos(X - Xo)) / (Math.Sin(Yo) * Math.Sin(Y) + Math.Cos(Yo) * Math.Cos(Y) * Math.Cos(X - Xo))
            ' xsi and eta are radians and the CD matrix works in degrees.
            X_Pix = (CDMatrixInv(0, 0) * xsi + CDMatrixInv(1, 0) * eta) * 180 / Math.PI + WCSheader.CRPIX1
            Y_Pix = (CDMatrixInv(0, 1) * xsi + CDMatrixInv(1, 1) * eta) * 180 / Math.PI + WCSheader.CRPIX2

        End If

    End Sub

    ''' <summary>
    ''' Arcseconds per pixel from the first CD row. Example: CD1_1 = −0.0002778 and CD1_2 = 0 give
    ''' about 1.0.
    ''' </summary>
    Public Function XPixelScale() As Double
        Return Math.Abs(Math.Sqrt(WCSheader.CD1_1 * WCSheader.CD1_1 + WCSheader.CD1_2 * WCSheader.CD1_2) * 3600)
    End Function

    Public Function YPixelScale() As Double
        Return Math.Abs(Math.Sqrt(WCSheader.CD2_1 * WCSheader.CD2_1 + WCSheader.CD2_2 * WCSheader.CD2_2) * 3600)
    End Function

    ''' <summary>
    ''' Atan2 returns (−180, 180], so the result lies in (0, 360]. Example: a negative CD1_1 with
    ''' CD1_2 = 0 gives atan2(0, positive) = 0, hence 180.
    ''' </summary>
    Public Function RotationAngle() As Double
        Return (Math.Atan2(WCSheader.CD1_2, -WCSheader.CD1_1) * 180 / Math.PI) + 180
    End Function

    ''' <summary>
    ''' Copies the header into the transposed layout once. Later calls return at once even if
    ''' WCSheader has changed.
    ''' </summary>
    Private Sub PopulateCDMatrix()

        If (MatrixPopulated = True) Then Exit Sub

        CDMatrix(0, 0) = WCSheader.CD1_1
        CDMatrix(0, 1) = WCSheader.CD2_1
        CDMatrix(1, 0) = WCSheader.CD1_2
        CDMatrix(1, 1) = WCSheader.CD2_2

        MatrixPopulated = True

    End Sub

End Class
