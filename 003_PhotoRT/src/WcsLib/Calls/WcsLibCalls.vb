' Wraps the native wcsp2s and wcss2p calls so one WcsPoint can be converted between pixel and sky
' coordinates. Each method builds one-coordinate scratch arrays and passes the caller's wcsprm by
' reference, so that structure must already be set up by wcsini and wcsset. A nonzero library
' status becomes a NaN point, so callers check the result with IsNotEmpty.
Namespace WcsLib.Calls
Public Class WcsLibCalls

    Public Shared Function callWcsPixel2Sky(ByRef wcs As Bindings.WcsLibStructures.wcsprm, pixel As Client.WcsPoint) As Client.WcsPoint
        ' ****************************************************************
        ' This function is an interface to the WcsLib function wcsp2s 
        ' which converts from Pixel Coordinates to Sky Coordinates.
        ' ****************************************************************

        Dim WcsOK As Integer
        ' One coordinate of two elements: the input pair becomes a two-value array, and each
        ' coordinate array gets an upper bound of (1*2)-1 = 1, which gives two slots.
        Dim ncoor As Integer = 1
        Dim nelem As Integer = 2
        Dim stat(ncoor - 1) As Integer
        Dim theta(ncoor - 1) As Double
        Dim phi(ncoor - 1) As Double
        Dim imgcrd((ncoor * 2) - 1) As Double
        Dim world((ncoor * 2) - 1) As Double

        WcsOK = Bindings.WcsLibFunctions.wcsp2s(wcs, ncoor, nelem, {pixel.coord1, pixel.coord2}, imgcrd, phi, theta, world, stat)

        ' Any nonzero status gives DefaultNaN, and world is read only when the call returned zero.
        If WcsOK <> 0 Then
            Return Client.WcsPoint.DefaultNaN
        End If
        Return New Client.WcsPoint(world)
    End Function

    Public Shared Function callWcsSkyToPixel(ByRef wcs As Bindings.WcsLibStructures.wcsprm, sky As Client.WcsPoint) As Client.WcsPoint
        ' Convert a pair of Sky Coordinates to the corresponding Pixel Coordinates.
        Dim WcsOK As Integer
        Dim ncoor As Integer = 1
        Dim nelem As Integer = 2
        Dim stat(ncoor - 1) As Integer
        Dim theta(ncoor - 1) As Double
        Dim phi(ncoor - 1) As Double
        Dim imgcrd((ncoor * 2) - 1) As Double
        Dim pixcrd((ncoor * 2) - 1) As Double

        ' The sky pair goes in as a two-value array, and only pixcrd is returned; phi, theta and
        ' imgcrd are discarded scratch.
        WcsOK = Bindings.WcsLibFunctions.wcss2p(wcs, ncoor, nelem, {sky.coord1, sky.coord2}, phi, theta, imgcrd, pixcrd, stat)

        If WcsOK <> 0 Then
            Return Client.WcsPoint.DefaultNaN
        End If
        Return New Client.WcsPoint(pixcrd)
    End Function

End Class
End Namespace
