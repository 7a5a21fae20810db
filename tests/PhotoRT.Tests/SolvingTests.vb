Imports System.Globalization
Imports System.IO
Imports Xunit

''' <summary>
''' Plate solving through FitsFile.Solve, the path of the image window's solve button, on a star field
''' whose stars sit at Tycho-2 positions read from the installed astrometry.net index.
''' </summary>
Public Class SolvingTests

    Private Const IndexFile As String = "/usr/share/astrometry/index-tycho2-10.littleendian.fits"
    Private Const Width As Integer = 1200, Height As Integer = 900
    Private Const CenterRA As Double = 56.75, CenterDec As Double = 24.12
    Private Const ScaleArcSec As Double = 10.0, RotationDeg As Double = 15.0

    ''' <summary>Writes the star field (16-bit FITS, TAN projection) and returns each star's RA, Dec, X, Y.</summary>
    Private Shared Function WriteStarField(path As String) As List(Of Double())
        Dim inv = CultureInfo.InvariantCulture
        Dim psi As New ProcessStartInfo("query-starkd", String.Format(inv, "-T -r {0} -d {1} -R 2.2 {2}", CenterRA, CenterDec, IndexFile)) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Dim lines() As String
        Using p = Process.Start(psi)
            lines = p.StandardOutput.ReadToEnd().Split(ChrW(10))
            p.WaitForExit()
        End Using
        Dim s As Double = ScaleArcSec / 3600, c As Double = Math.Cos(RotationDeg * Math.PI / 180), n As Double = Math.Sin(RotationDeg * Math.PI / 180)
        ' CD = s * [[-c, n], [n, c]], inverted by hand.
        Dim a0 = CenterRA * Math.PI / 180, d0 = CenterDec * Math.PI / 180
        Dim img(Height - 1, Width - 1) As Double
        Dim stars As New List(Of Double())
        For Each ln In lines
            Dim f = ln.Split(","c)
            If f.Length <> 3 OrElse ln.StartsWith("#") Then Continue For
            Dim ra = Double.Parse(f(0), inv), dec = Double.Parse(f(1), inv), mag = Double.Parse(f(2), inv)
            Dim a = ra * Math.PI / 180, d = dec * Math.PI / 180
            Dim den = Math.Sin(d) * Math.Sin(d0) + Math.Cos(d) * Math.Cos(d0) * Math.Cos(a - a0)
            Dim xi = Math.Cos(d) * Math.Sin(a - a0) / den * 180 / Math.PI
            Dim eta = (Math.Cos(d0) * Math.Sin(d) - Math.Sin(d0) * Math.Cos(d) * Math.Cos(a - a0)) / den * 180 / Math.PI
            Dim x = (Width + 1) / 2.0 + (-c * xi + n * eta) / s
            Dim y = (Height + 1) / 2.0 + (n * xi + c * eta) / s
            If x < 6 OrElse y < 6 OrElse x > Width - 6 OrElse y > Height - 6 Then Continue For
            stars.Add({ra, dec, x, y})
            Dim peak = 2000000.0 * 10 ^ (-0.4 * (mag - 7)) / (2 * Math.PI * 1.69)
            For j = CInt(y) - 7 To CInt(y) + 7
                For i = CInt(x) - 7 To CInt(x) + 7
                    If i >= 1 AndAlso j >= 1 AndAlso i <= Width AndAlso j <= Height Then img(j - 1, i - 1) += peak * Math.Exp(-((i - x) ^ 2 + (j - y) ^ 2) / (2 * 1.69))
                Next
            Next
        Next
        Dim cards = {"SIMPLE  =                    T", "BITPIX  =                   16", "NAXIS   =                    2",
                     "NAXIS1  =                 " & Width, "NAXIS2  =                  " & Height, "BZERO   =                32768", "BSCALE  =                    1",
                     "IMAGETYP= 'Light Frame'", "OBJCTRA = '03 47 00.00'", "OBJCTDEC= '+24 07 12.0'", "DATE-OBS= '2024-01-10T21:00:00.000'",
                     "EXPTIME =                   60", "FOCALLEN=             185.6385", "XPIXSZ  =                  9.0", "YPIXSZ  =                  9.0", "END"}
        Using w As New BinaryWriter(File.Create(path))
            Dim hdr = String.Concat(cards.Select(Function(k) k.PadRight(80)))
            w.Write(Text.Encoding.ASCII.GetBytes(hdr.PadRight(2880)))
            Dim rnd As New Random(1)
            For j = 0 To Height - 1
                For i = 0 To Width - 1
                    Dim v = CInt(Math.Min(65535, 300 + rnd.Next(-5, 6) + img(j, i))) - 32768
                    w.Write(CByte((v >> 8) And 255)) : w.Write(CByte(v And 255))
                Next
            Next
            w.Write(New Byte((2880 - (Width * Height * 2) Mod 2880) Mod 2880 - 1) {})
        End Using
        Return stars
    End Function

    Private Shared Function NewFitsFile(folder As String, ByRef stars As List(Of Double())) As FitsFile
        Dim path = IO.Path.Combine(folder, "pleiades.fits")
        stars = WriteStarField(path)
        Dim PM As New PersistentMemory()
        PM.MainLevel.SelectedSolverIndex = 5     'Astrometry.net
        PM.MainLevel.PhotoRTdecides = True
        PM.MainLevel.WcslibSupported = Base.IsWcslibSupported()
        Dim ff As New FitsFile(False) With {.PM = PM}
        Dim err As String = ""
        Assert.True(ff.LoadFile(path, False, err), err)
        Return ff
    End Function

    Private Shared Function NewFolder() As String
        Dim folder = Path.Combine(Path.GetTempPath(), "solving-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        ' The solver finds the local server under the local application data folder.
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(folder, "appdata"))
        Return folder
    End Function

    <Fact>
    Public Sub AstrometryNetSolvesStarFieldToItsCatalogPositions()
        Dim folder = NewFolder()
        Dim setup = Path.Combine(AppContext.BaseDirectory, "..", "..", "..", "..", "..", "stubs", "cygwin_ansvr", "setup.sh")
        Dim psi As New ProcessStartInfo("sh", """" & setup & """") With {.UseShellExecute = False}
        psi.EnvironmentVariables("XDG_DATA_HOME") = Path.Combine(folder, "appdata")
        Process.Start(psi).WaitForExit()
        Dim stars As List(Of Double()) = Nothing
        Dim ff = NewFitsFile(folder, stars)

        Assert.True(ff.Solve(Nothing), ff.SolveError)

        ' The WCS is in the header of the file on disk, and the solver's centre and scale (as the
        ' results window shows them) are those the field was made with.
        Dim solved As New FitsFile(False) With {.PM = ff.PM}
        Assert.True(solved.LoadFile(ff.FileName))
        Assert.Equal(CenterRA, CDbl(solved.GetKeyValue("CRVAL1")), 2)
        Assert.Equal(CenterDec, CDbl(solved.GetKeyValue("CRVAL2")), 2)
        ' Every star's pixel maps to its catalogue position within 2", and back (so the rotation is right too).
        Dim wcs As New WCStransform(ff.Solver.WCS_header, True)
        For Each st In stars
            Dim ra, dec, x, y As Double
            ff.Solver.PixelXYtoRADecDegrees(st(2), st(3), ra, dec)
            Assert.InRange(Math.Abs(ra - st(0)) * Math.Cos(dec * Math.PI / 180) * 3600, 0, 2)
            Assert.InRange(Math.Abs(dec - st(1)) * 3600, 0, 2)
            wcs.RADecDegreesToPixelXY(st(0), st(1), x, y)
            Assert.InRange(Math.Abs(x - st(2)) + Math.Abs(y - st(3)), 0, 0.5)
        Next
        Assert.Equal(ScaleArcSec, ff.Solver.XPixelSizeArcSec, 1)
    End Sub

    <Fact>
    Public Sub AstrometryNetWithoutItsServerReportsNoConnection()
        Dim stars As List(Of Double()) = Nothing
        Dim ff = NewFitsFile(NewFolder(), stars)

        Assert.False(ff.Solve(Nothing))
        Assert.Equal("Could not establish connection with Astrometry.net solver", ff.SolveError)
    End Sub

    <Fact>
    Public Sub WCSAutoSolverSolvesStarFieldFromTheGaiaService()
        Dim folder = NewFolder()
        ' The Gaia DR3 TAP service's local stand-in, answering from the same Tycho-2 index.
        Dim free As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        free.Start()
        Dim port = CType(free.LocalEndpoint, Net.IPEndPoint).Port
        free.Stop()
        Dim server = Path.Combine(AppContext.BaseDirectory, "..", "..", "..", "..", "..", "stubs", "GaiaDR3", "serve.py")
        Using gaia = Process.Start(New ProcessStartInfo("python3", """" & server & """ " & port) With {.UseShellExecute = False})
            Try
                Threading.Thread.Sleep(1000)
                Dim stars As List(Of Double()) = Nothing
                Dim ff = NewFitsFile(folder, stars)
                ff.PM.MainLevel.SelectedSolverIndex = 3     'WCSAutoSolver
                ff.PM.MainLevel.GaiaDR3Server = "http://localhost:" & port & "/tap"

                Assert.True(ff.Solve(Nothing), ff.SolveError)

                ' The centre the results window shows is the field's centre.
                Assert.Equal(CenterRA, ff.Solver.CenterRAd() * 15, 2)
                Assert.Equal(CenterDec, ff.Solver.CenterDEd(), 2)
                For Each st In stars.Take(20)
                    Dim ra, dec As Double
                    ff.Solver.PixelXYtoRADecDegrees(st(2), st(3), ra, dec)
                    Assert.InRange(Math.Abs(ra - st(0)) * Math.Cos(dec * Math.PI / 180) * 3600, 0, 5)
                    Assert.InRange(Math.Abs(dec - st(1)) * 3600, 0, 5)
                Next
            Finally
                gaia.Kill()
            End Try
        End Using
    End Sub

End Class
