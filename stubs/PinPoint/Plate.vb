' Stands in for PinPoint's engine object PinPoint.Plate (a Windows astrometric engine reached through COM, not
' to be had here), which the program's 64-bit PinPoint solver makes by CreateObject("PinPoint.Plate"). Plain
' stand-in with the members the solver uses: Solve hands the attached image on to Debian's astrometry.net
' solve-field (SolveField.vb), within 2 degrees of RightAscension (hours) and Declination, at the set scale
' and time (the catalogue options are kept but not used); UpdateFITS writes the TAN solution into the image's
' header; ImageStars are the stars solve-field found, placed on the sky by the solution; SkyToXy / XyToSky
' leave their result in ScratchX / ScratchY (RA in hours, pixels counted from 1). MatchAvgResidual is NaN:
' solve-field does not give it.
Imports System.IO
Imports System.Runtime.InteropServices

<ComVisible(True), ProgId("PinPoint.Plate")>
Public Class Plate
    Private Image As String
    Private Solution As Dictionary(Of String, String)
    Public Property RightAscension As Double
    Public Property Declination As Double
    Public Property ArcsecPerPixelHoriz As Double
    Public Property ArcsecPerPixelVert As Double
    Public Property Catalog As Integer
    Public Property CatalogPath As String
    Public Property MaxSolveStars As Integer
    Public Property MaxSolveTime As Integer
    Public Property SigmaAboveMean As Double
    Public Property CatalogMaximumMagnitude As Double
    Public Property ExposureStartTime As Date
    Public Property RollAngle As Double
    Public ReadOnly Property MatchAvgResidual As Double = Double.NaN
    Public Property ImageStars As New List(Of PlateStar)
    Public ReadOnly Property MatchedStarsReady As Boolean
        Get
            Return Solution IsNot Nothing
        End Get
    End Property
    Public Property ScratchX As Double
    Public Property ScratchY As Double

    Public ReadOnly Property EngineVersion As String
        Get
            Using p = Process.Start(New ProcessStartInfo("solve-field", "--version") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                Return "astrometry.net " & p.StandardOutput.ReadToEnd().Trim()
            End Using
        End Get
    End Property

    Public Sub AttachFits(FitsPath As String)
        If Not File.Exists(ToLocalPath(FitsPath)) Then Throw New FileNotFoundException("No such image", FitsPath)
        Image = ToLocalPath(FitsPath)
        Solution = Nothing
    End Sub

    Public Function DetachFITS() As Boolean
        Image = Nothing
        Return True
    End Function

    Public Function Solve() As Boolean
        Dim Folder As String = Nothing
        Try
            Solution = SolveField.Solve(Image, RightAscension * 15, Declination, 2, ArcsecPerPixelHoriz, MaxSolveTime, Folder)
            If Solution Is Nothing Then Return False
            Dim CD11 = Num(Solution, "CD1_1"), CD12 = Num(Solution, "CD1_2"), CD21 = Num(Solution, "CD2_1"), CD22 = Num(Solution, "CD2_2")
            ArcsecPerPixelHoriz = Math.Sqrt(CD11 ^ 2 + CD21 ^ 2) * 3600
            ArcsecPerPixelVert = Math.Sqrt(CD12 ^ 2 + CD22 ^ 2) * 3600
            RollAngle = Math.Atan2(CD12, -CD11) * 180 / Math.PI
            XyToSky(Num(Solution, "CRPIX1"), Num(Solution, "CRPIX2"))
            RightAscension = ScratchX : Declination = ScratchY
            ImageStars = New List(Of PlateStar)
            ' The stars solve-field found: the binary table of s.axy, read by the CSharpFITS stand-in.
            Dim Table As New nom.tam.fits.Fits(Path.Combine(Folder, "s.axy"))
            Dim Stars = CType(Table.GetHDU(1), nom.tam.fits.BinaryTableHDU)
            Dim Column = Function(Name As String) CType(Stars.GetColumn(Name), Array).Cast(Of Object).Select(Function(v) CDbl(v)).ToArray
            Dim X = Column("X"), Y = Column("Y"), Flux = Column("FLUX")
            Table.Close()
            For i = 0 To X.Length - 1
                XyToSky(X(i), Y(i))
                ImageStars.Add(New PlateStar With {.X = X(i), .Y = Y(i), .RawFlux = Flux(i), .RightAscension = ScratchX, .Declination = ScratchY})
            Next
            Return True
        Finally
            If Folder IsNot Nothing Then Directory.Delete(Folder, True)
        End Try
    End Function

    Public Function UpdateFITS() As Boolean
        UpdateHeader(Image, TanCards(Solution))
        Return True
    End Function

    ''' <summary>Pixel (from 1) to RA hours, Dec degrees through the TAN solution.</summary>
    Public Sub XyToSky(X As Double, Y As Double)
        Dim dx = X - Num(Solution, "CRPIX1"), dy = Y - Num(Solution, "CRPIX2")
        Dim Xi = (Num(Solution, "CD1_1") * dx + Num(Solution, "CD1_2") * dy) * Math.PI / 180
        Dim Eta = (Num(Solution, "CD2_1") * dx + Num(Solution, "CD2_2") * dy) * Math.PI / 180
        Dim A0 = Num(Solution, "CRVAL1") * Math.PI / 180, D0 = Num(Solution, "CRVAL2") * Math.PI / 180
        Dim A = A0 + Math.Atan2(Xi, Math.Cos(D0) - Eta * Math.Sin(D0))
        ScratchX = ((A * 180 / Math.PI + 360) Mod 360) / 15
        ScratchY = Math.Atan2(Math.Sin(D0) + Eta * Math.Cos(D0), Math.Sqrt(Xi ^ 2 + (Math.Cos(D0) - Eta * Math.Sin(D0)) ^ 2)) * 180 / Math.PI
    End Sub

    ''' <summary>RA hours, Dec degrees to pixel (from 1) through the TAN solution.</summary>
    Public Sub SkyToXy(RAhours As Double, DECdegrees As Double)
        Dim A = RAhours * 15 * Math.PI / 180, D = DECdegrees * Math.PI / 180
        Dim A0 = Num(Solution, "CRVAL1") * Math.PI / 180, D0 = Num(Solution, "CRVAL2") * Math.PI / 180
        Dim Den = Math.Sin(D) * Math.Sin(D0) + Math.Cos(D) * Math.Cos(D0) * Math.Cos(A - A0)
        Dim Xi = Math.Cos(D) * Math.Sin(A - A0) / Den * 180 / Math.PI
        Dim Eta = (Math.Cos(D0) * Math.Sin(D) - Math.Sin(D0) * Math.Cos(D) * Math.Cos(A - A0)) / Den * 180 / Math.PI
        Dim CD11 = Num(Solution, "CD1_1"), CD12 = Num(Solution, "CD1_2"), CD21 = Num(Solution, "CD2_1"), CD22 = Num(Solution, "CD2_2")
        Dim Det = CD11 * CD22 - CD12 * CD21
        ScratchX = Num(Solution, "CRPIX1") + (CD22 * Xi - CD12 * Eta) / Det
        ScratchY = Num(Solution, "CRPIX2") + (-CD21 * Xi + CD11 * Eta) / Det
    End Sub
End Class

''' <summary>A star the engine found in the image: pixel (from 1), RA hours, Dec degrees, flux.</summary>
Public Class PlateStar
    Public Property X As Double
    Public Property Y As Double
    Public Property RightAscension As Double
    Public Property Declination As Double
    Public Property RawFlux As Double
End Class
