Imports System.Runtime.InteropServices

Namespace WcsLib.Bindings
''' <summary>
''' Bindings to wcslib C entry points. Cdecl must match the native exports, and every wcsprm passed
''' in must keep the exact layout declared in WcsLibStructures.
''' </summary>
Public Class WcsLibFunctions


    ' https://github.com/astrometry/wcslib/blob/master/C/wcs.h
    Private Const wcsLibDll As String = "wcslib.dll"

    ''' <summary>
    ''' wcsprm is passed ByRef so the native code writes its allocated array pointers back into the
    ''' caller's structure. A return of 0 means success.
    ''' </summary>
    <DllImport(wcsLibDll, EntryPoint:="wcsini", CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function wcsini(Flag As Integer, Naxis As Integer, ByRef wcs As WcsLibStructures.wcsprm) As Integer
    End Function

    ''' <summary>
    ''' Call this again after changing any wcsprm parameter. The transforms use only the derived
    ''' lin, cel and spc state that this call rebuilds from those parameters.
    ''' </summary>
    <DllImport(wcsLibDll, EntryPoint:="wcsset", CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function wcsset(ByRef wcs As WcsLibStructures.wcsprm) As Integer
    End Function

    ''' <summary>
    ''' Releases the native arrays whose addresses are stored in the structure. Call it once for
    ''' each initialized wcsprm, and do not use the structure for transforms afterwards.
    ''' </summary>
    <DllImport(wcsLibDll, EntryPoint:="wcsfree", CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Sub wcsfree(ByRef wcs As WcsLibStructures.wcsprm)
    End Sub

    ' Projection: Pixels to Sky
    ' wcsset() must be called before this function.
    ' The pixel-to-sky transformation proceeds in four
    ' logical steps:
    ' 1. Subtract the reference pixel coordinates, CRPIX.
    ' 2. Compute intermediate world coordinates using the
    '    linear transformation defined by the CD on PCi_ja
    '    and CDELTia keywords (but see note 2).
    ' 3. Compute celestial coordinates from intermediate
    '    world coordinates; the intermediate world
    '    coordinates are the focal plane coordinates for
    '    projective (as opposed to cylindrical)
    '    projections.
    ' 4. Compute spectral coordinates from intermediate
    '    world coordinates.
    ' int wcsp2s(
    '     struct wcsprm *wcs,    // I: Coordinate transformation parameters.          
    '     int ncoord,            // I: Number of coordinate elements.                 
    '     int nelem,             // I: Length of a coordinate element.                
    '     const double pixcrd[], // I: Array of pixel coordinates.
    '     double imgcrd[],       // O: Array of intermediate world coordinates.       
    '     double phi[],          // O: Longitude in native coordinates[ncoord]        
    '     double theta[],        // O: Latitude in native coordinates[ncoord]
    '     double world[],        // O: Array of world coordinates.                    
    '     int stat[]             // O: Status return value status for each coordinate. 
    <DllImport(wcsLibDll, EntryPoint:="wcsp2s", CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function wcsp2s(
            ByRef wcs As WcsLibStructures.wcsprm,
            ncoord As Integer,
            nelem As Integer,
            pixcrd() As Double,  'array of [x=sample and y=line]
            imgcrd() As Double,
            phi() As Double,
            theta() As Double,
            <Out()> world() As Double,
            <Out()> stat() As Integer) As Integer
    End Function

    ' Projection: Sky to Pixels
    ' wcsset() must be called before this function.

    ' The sky-to-pixel transformation proceeds in four
    ' logical steps:
    ' 1. Compute spectral coordinates.
    ' 2. Compute celestial coordinates.
    ' 3. Compute intermediate world coordinates.
    '    Intermediate world coordinates are computed
    '    from celestial and/or spectral coordinates
    '    except in the case of a mixed coordinate
    '    system, specified by the -1 axis code, in which
    '    case any intermediate world coordinates directly
    '    copied from the world array.
    ' 4. Compute pixel coordinates from intermediate world
    '    coordinates.
    ' The intermediate and final pixel coordinates
    ' calculated are actually offsets: relative to the
    ' reference pixel coordinates in the
    ' intermediate coordinate case, and also relative to
    ' the zero point of the detector array in the final
    ' pixel coordinate case.

    ' int wcss2p(
    '     struct wcsprm *wcs,    // I: Coordinate transformation parameters.        
    '     int ncoord,            // I: Number of coordinate elements.               
    '     int nelem,             // I: Length of a coordinate element.              
    '     const double world[],  // I: Array of world coordinates.                  
    '     double phi[],          // O: Longitude in native coordinates [ncoord].
    '     double theta[],        // O: Latitude in native coordinates [ncoord].     
    '     double imgcrd[],       // O: Array of intermediate world coordinates.
    '     double pixcrd[],       // O: Array of pixel coordinates.
    '     int stat[]             // O: Status return value status for each coordinate.
    <DllImport(wcsLibDll, EntryPoint:="wcss2p", CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function wcss2p(
            ByRef wcs As WcsLibStructures.wcsprm,
            ncoord As Integer,
            nelem As Integer,
            <[In](), Out()> world() As Double,
            phi() As Double,
            theta() As Double,
            imgcrd() As Double,
            pixcrd() As Double,
            <Out()> stat() As Integer) As Integer
    End Function

End Class
End Namespace
