Namespace WcsLib.Client
''' <summary>
''' The FITS header keywords of a celestial WCS that WcsLibClient hands to wcslib.
''' </summary>
Public Class FitsHeaderData
    Public CRPIX1 As Double
    Public CRPIX2 As Double
    Public CRVAL1 As Double
    Public CRVAL2 As Double
    Public CD1_1 As Double
    Public CD1_2 As Double
    Public CD2_1 As Double
    Public CD2_2 As Double
    Public CTYPE1 As String
    Public CTYPE2 As String
End Class

End Namespace
