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
        Dim s As Double = ScaleArcSec / 3600, c As Double = Math.Cos(RotationDeg * Math.PI / 180), n As Double = Math.Sin(RotationDeg * Math.PI / 180)
        ' CD = s * [[-c, n], [n, c]], inverted by hand.
        Dim a0 = CenterRA * Math.PI / 180, d0 = CenterDec * Math.PI / 180
        Dim img(Height - 1, Width - 1) As Double
        Dim stars As New List(Of Double())
        For Each st In CatalogStars(2.2)
            Dim ra = st(0), dec = st(1), mag = st(2)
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

    ''' <summary>RA, Dec and VT magnitude of the index's stars within Radius degrees of the field's centre.</summary>
    Private Shared Function CatalogStars(Radius As Double) As List(Of Double())
        Dim inv = CultureInfo.InvariantCulture
        Dim psi As New ProcessStartInfo("query-starkd", String.Format(inv, "-T -r {0} -d {1} -R {2} {3}", CenterRA, CenterDec, Radius, IndexFile)) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using p = Process.Start(psi)
            Dim lines = p.StandardOutput.ReadToEnd().Split(ChrW(10))
            p.WaitForExit()
            Return lines.Where(Function(l) Not l.StartsWith("#") AndAlso l.Split(","c).Length = 3).Select(Function(l) l.Split(","c).Select(Function(v) Double.Parse(v, inv)).ToArray).ToList
        End Using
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
        AssertHeaderCentre(ff)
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

        ' The results window of the solved image shows that centre (in degrees under the mouse), scale and size.
        Dim Results As New SolverResultsForm
        Results.Initialize(New IDCardForm With {.FitsFile = ff})
        Handler(Results, "CenterRA_TB_MouseEnter") : Handler(Results, "CenterDec_TB_MouseEnter")
        Assert.Equal(CenterRA, CDbl(Results.CenterRA_TB.Text), 2)
        Assert.Equal(CenterDec, CDbl(Results.CenterDec_TB.Text), 2)
        Assert.Equal("10""x10""", Results.PixelScale_TB.Text)
        Assert.Equal("200.0'x150.0'", Results.Size_TB.Text)
        Assert.Equal("Astrometry.net", Results.AstrometricSolver_TB.Text)
    End Sub

    ''' <summary>The file on disk holds the field's centre in its WCS header.</summary>
    Private Shared Sub AssertHeaderCentre(ff As FitsFile)
        Dim solved As New FitsFile(False) With {.PM = ff.PM}
        Assert.True(solved.LoadFile(ff.FileName))
        Assert.Equal(CenterRA, CDbl(solved.GetKeyValue("CRVAL1")), 2)
        Assert.Equal(CenterDec, CDbl(solved.GetKeyValue("CRVAL2")), 2)
    End Sub

    ''' <summary>Every star's pixel maps through the solver to its catalogue position within 2" (so the rotation is right too).</summary>
    Private Shared Sub AssertStarsAtCatalogPositions(ff As FitsFile, stars As List(Of Double()))
        For Each st In stars
            Dim ra, dec As Double
            ff.Solver.PixelXYtoRADecDegrees(st(2), st(3), ra, dec)
            Assert.InRange(Base.AngularSeparation(ra, dec, st(0), st(1)) * 3600, 0, 2)
        Next
    End Sub

    ''' <summary>Runs the handler Name of Window as its control's event does.</summary>
    Private Shared Sub Handler(Window As Object, Name As String)
        Window.GetType().GetMethod(Name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Window, {Nothing, EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub PinPoint32SolvesStarFieldThroughItsHelper()
        Dim stars As List(Of Double()) = Nothing
        Dim ff = NewFitsFile(NewFolder(), stars)
        ' The frame's date as some cameras write it: the day in DATE-OBS, the start time in TIME-OBS.
        Dim FileName As String = ff.FileName, err As String = ""
        Dim Header As String = Text.Encoding.ASCII.GetString(File.ReadAllBytes(FileName), 0, 2880)
        Header = Header.Replace("DATE-OBS= '2024-01-10T21:00:00.000'".PadRight(80), "DATE-OBS= '2024-01-10'".PadRight(80) & "TIME-OBS= '21:00:00'".PadRight(80)).Substring(0, 2880)
        Using W As New FileStream(FileName, FileMode.Open)
            W.Write(Text.Encoding.ASCII.GetBytes(Header), 0, 2880)
        End Using
        ff = New FitsFile(False) With {.PM = ff.PM}
        Assert.True(ff.LoadFile(FileName, False, err), err)
        ff.PM.MainLevel.SelectedSolverIndex = 1     'PinPoint 32-bit: its helper PhoransoPP32.exe (stubs/PinPoint) beside the program
        HelperBesideProgram("PhoransoPP32.exe")

        Assert.True(ff.Solve(Nothing), ff.SolveError)

        ' The helper wrote the solution into the file's header, and the solver's centre, scale and
        ' every star's position (so its rotation too) are those of the field.
        AssertHeaderCentre(ff)
        Assert.Equal(CenterRA, ff.Solver.CenterRAd() * 15, 2)
        Assert.Equal(CenterDec, ff.Solver.CenterDEd(), 2)
        Assert.Equal(ScaleArcSec, ff.Solver.XPixelSizeArcSec, 1)
        AssertStarsAtCatalogPositions(ff, stars)
        ' The check before the solve wrote the date and start time into DATE-OBS: the exposure starts at 21:00:00
        ' and its middle is 30 s later.
        Dim JDStart, JDMid As Double
        Assert.Equal("2024-01-10T21:00:00.000", ff.GetKeyValue("DATE-OBS").Trim("'"c, " "c))
        Assert.True(ff.JDStartExp(JDStart) AndAlso ff.JDMidExp(JDMid))
        Assert.Equal(Base.DateToJD(New DateTime(2024, 1, 10, 21, 0, 0)), JDStart, 6)
        Assert.Equal(JDStart + 30 / 86400, JDMid, 6)
        ' A frame whose DATE-OBS has the day first: its exposure times are not known, and the solve writes no JD of
        ' the year 1 into its header.
        Dim Other = NewFitsFile(NewFolder(), stars).FileName
        Header = Text.Encoding.ASCII.GetString(File.ReadAllBytes(Other), 0, 2880).Replace("DATE-OBS= '2024-01-10T21:00:00.000'", "DATE-OBS= '10-01-2024T21:00:00'    ")
        Using W As New FileStream(Other, FileMode.Open)
            W.Write(Text.Encoding.ASCII.GetBytes(Header), 0, 2880)
        End Using
        Dim Odd As New FitsFile(False) With {.PM = ff.PM}
        Assert.True(Odd.LoadFile(Other, False, err), err)
        Assert.True(Odd.Solve(Nothing), Odd.SolveError)
        Assert.False(Odd.JDStartExp(JDStart) OrElse Odd.JDMidExp(JDMid))
        Dim OnDisk As New FitsFile(False) With {.PM = ff.PM}
        Assert.True(OnDisk.LoadFile(Other))
        Assert.Null(OnDisk.GetKeyValue("JD"))

        ' With distortion terms in the header (a second-order term on each axis besides the plain linear ones),
        ' each star's pixel goes to the sky and back to the same pixel.
        Dim Terms As New Dictionary(Of String, String) From {{"TR1_1", "1"}, {"TR1_3", "4"}, {"TR2_2", "1"}, {"TR2_3", "4"}}
        For i = 0 To 14
            For Each Key In {"TR1_" & i, "TR2_" & i}
                ff.UpdateKeyValue(Key, If(Terms.ContainsKey(Key), Terms(Key), "0"), "")
            Next
        Next
        For Each st In stars
            Dim ra, dec, x, y As Double
            ff.Solver.PixelXYtoRADecDegrees(st(2), st(3), ra, dec)
            ff.Solver.RADecDegreesToPixelXY(ra, dec, x, y)
            Assert.InRange(Math.Abs(x - st(2)) + Math.Abs(y - st(3)), 0, 0.1)
        Next
    End Sub

    ''' <summary>
    ''' The PinPoint solvers append a helper's name to the program's folder, which ends in a separator; the test
    ''' host's folder does not, so the helper is also put at the path the solver builds here.
    ''' </summary>
    Private Shared Sub HelperBesideProgram(Name As String)
        Dim Helper = AppDomain.CurrentDomain.BaseDirectory & Name
        If Not File.Exists(Helper) Then File.Copy(Path.Combine(AppContext.BaseDirectory, Name), Helper)
    End Sub

    <Fact>
    Public Sub PinPoint64SolvesStarFieldThroughItsEngine()
        Dim stars As List(Of Double()) = Nothing
        Dim ff = NewFitsFile(NewFolder(), stars)
        ff.PM.MainLevel.SelectedSolverIndex = 2     'PinPoint 64-bit: its engine CreateObject("PinPoint.Plate") (stubs/PinPoint)

        Assert.True(ff.Solve(Nothing), ff.SolveError)

        ' The engine's solution is the solver's: centre, scale and every star's position (so its rotation too).
        Assert.Equal(CenterRA, ff.Solver.CenterRAd() * 15, 2)
        Assert.Equal(CenterDec, ff.Solver.CenterDEd(), 2)
        Assert.Equal(ScaleArcSec, ff.Solver.XPixelSizeArcSec, 1)
        AssertStarsAtCatalogPositions(ff, stars)
    End Sub

    <Fact>
    Public Sub PinPoint64BlindSolvesStarFieldThroughItsAllSkyHelper()
        Dim stars As List(Of Double()) = Nothing
        Dim Image = NewFitsFile(NewFolder(), stars).FileName
        ' PinPoint 64-bit chosen in Settings, Phoranso deciding its limits; a blind solve runs its helper
        ' PhoransoPP64AllSky.exe (stubs/PinPoint) beside the program.
        Dim PM = DefaultInstance.PM
        PM.MainLevel.SelectedSolverIndex = 2 : PM.MainLevel.PhotoRTdecides = True
        PM.MainLevel.WcslibSupported = Base.IsWcslibSupported()
        HelperBesideProgram("PhoransoPP64AllSky.exe")

        Dim ff = SolveInImageWindow(Image, "Blind Solve image")

        ' Solved with no position: the helper's solution is the solver's, centre, scale and every star's position.
        Assert.True(ff.IsBlindSolved)
        Assert.Equal(CenterRA, ff.Solver.CenterRAd() * 15, 2)
        Assert.Equal(CenterDec, ff.Solver.CenterDEd(), 2)
        Assert.Equal(ScaleArcSec, ff.Solver.XPixelSizeArcSec, 1)
        AssertStarsAtCatalogPositions(ff, stars)
    End Sub

    ''' <summary>
    ''' Opens Image in an image window on the program's settings and clicks Item of its right-click menu, as a
    ''' user does; no message box may show, unless Said is given to take the messages shown. Returns the window's
    ''' file once the window is closed again.
    ''' </summary>
    Private Shared Function SolveInImageWindow(Image As String, Item As String, Optional Said As List(Of String) = Nothing) As FitsFile
        Dim Card As New IDCardForm
        Try
            Card.Initialize(False, False)
            Assert.True(Card.LoadFitsImage(Image, DefaultInstance.PM))
            Using Answer As New ModalAnswerer
                Card.PopUpMenuItemHandler(New ToolStripMenuItem(Item))
                If Said Is Nothing Then Assert.Empty(Answer.Said) Else Said.AddRange(Answer.Said)
            End Using
            Return Card.FitsFile
        Finally
            For Each Results In Application.OpenForms.OfType(Of SolverResultsForm).ToList : Results.Close() : Next
            Card.Close()
        End Try
    End Function

    <Fact>
    Public Sub AstapSolvesStarFieldToItsCatalogPositions()
        Dim stars As List(Of Double()) = Nothing
        Dim folder = NewFolder()
        Dim ff = NewFitsFile(folder, stars)
        ff.PM.MainLevel.SelectedSolverIndex = 0     'ASTAP (stubs/ASTAP), at the path set in the settings
        ff.PM.MainLevel.ASTAPinstallPath = Path.Combine(AppContext.BaseDirectory, "astap.exe")
        ff.PM.MainLevel.SNRforStarDetection = 10
        ' A file of the user's beside the image.
        File.WriteAllText(Path.Combine(folder, "observations.csv"), "JD,MAG")

        Assert.True(ff.Solve(Nothing), ff.SolveError)

        AssertHeaderCentre(ff)
        AssertStarsAtCatalogPositions(ff, stars)
        Assert.True(File.Exists(Path.Combine(folder, "observations.csv")))
        ' The WCS library's pixel-to-sky resolve, with its optional arguments left as they are, gives each star's
        ' catalogue position too.
        Dim H = ff.WCS_header
        Dim Header As New WcsLib.Client.FitsHeaderData With {.CRPIX1 = H.CRPIX1, .CRPIX2 = H.CRPIX2, .CRVAL1 = H.CRVAL1, .CRVAL2 = H.CRVAL2,
            .CD1_1 = H.CD1_1, .CD1_2 = H.CD1_2, .CD2_1 = H.CD2_1, .CD2_2 = H.CD2_2, .CTYPE1 = "RA---TAN", .CTYPE2 = "DEC--TAN"}
        For Each st In stars
            Dim Sky = WcsLib.Client.WcsLibClient.ResolvePoint(WcsLib.Client.TransformationMode.Pixel2Sky, Header, New WcsLib.Client.WcsPoint(st(2), st(3)))
            Assert.InRange(Base.AngularSeparation(Sky.coord1, Sky.coord2, st(0), st(1)) * 3600, 0, 2)
        Next
    End Sub

    <Fact>
    Public Sub AstapBlindSolvesOneImageAfterAnother()
        Dim stars As List(Of Double()) = Nothing
        Dim Images = {NewFitsFile(NewFolder(), stars).FileName, NewFitsFile(NewFolder(), stars).FileName}
        ' ASTAP chosen in Settings at its path, its blind solve searching 10 degrees around the field.
        Dim PM = DefaultInstance.PM
        PM.MainLevel.SelectedSolverIndex = 0 : PM.MainLevel.PhotoRTdecides = True
        PM.MainLevel.ASTAPinstallPath = Path.Combine(AppContext.BaseDirectory, "astap.exe")
        PM.MainLevel.SNRforStarDetection = 10
        PM.MainLevel.Blind_ASTAP_ApproxRADegrees = CenterRA : PM.MainLevel.Blind_ASTAP_ApproxDecDegrees = CenterDec
        PM.MainLevel.Blind_ASTAP_MaxSearchRadiusDegrees = 10
        PM.MainLevel.WcslibSupported = Base.IsWcslibSupported()

        ' The second blind solve runs as the first did, with no message that one is still running.
        For Each Image In Images
            Dim ff = SolveInImageWindow(Image, "Blind Solve image")
            Assert.True(ff.IsBlindSolved)
            AssertStarsAtCatalogPositions(ff, stars)
        Next
    End Sub

    <Fact>
    Public Sub PlateSolve3SolvesStarFieldToItsCenter()
        Dim stars As List(Of Double()) = Nothing
        Dim Image = NewFitsFile(NewFolder(), stars).FileName
        ' The program's settings as a new user's settings file holds them (no max solve time, Phoranso does not
        ' decide), with PlateSolve3 (stubs/PlateSolve3) chosen in Settings at its path.
        Dim PM = DefaultInstance.PM
        PM.MainLevel.PhotoRTdecides = False : PM.MainLevel.MaxSolveTime = 0
        PM.MainLevel.SelectedSolverIndex = 4
        PM.MainLevel.PlateSolve3installPath = Path.Combine(AppContext.BaseDirectory, "PlateSolve3.exe")
        PM.MainLevel.WcslibSupported = Base.IsWcslibSupported()

        Dim ff = SolveInImageWindow(Image, "Solve image")

        ' PlateSolve3 gives the centre, scale and rotation; the centre is written into the file's header.
        Assert.True(ff.PS3result.Success)
        Assert.Equal(CenterRA, ff.PS3result.RaSolved_deg, 2)
        Assert.Equal(CenterDec, ff.PS3result.DecSolved_deg, 2)
        Assert.Equal(ScaleArcSec, ff.Solver.XPixelSizeArcSec, 1)
        AssertHeaderCentre(ff)

        ' A PlateSolve3 that exits without writing its result file (here ASTAP's stand-in under PlateSolve3's name,
        ' which does not take PlateSolve3's command line): the solve is said to fail, and the image is not marked solved.
        Dim Other = NewFitsFile(NewFolder(), stars).FileName
        PM.MainLevel.PlateSolve3installPath = Path.Combine(Path.GetDirectoryName(Other), "PlateSolve3.exe")
        File.Copy(Path.Combine(AppContext.BaseDirectory, "astap.exe"), PM.MainLevel.PlateSolve3installPath)
        Dim Said As New List(Of String)
        SolveInImageWindow(Other, "Solve image", Said)
        Assert.Equal(1, Said.Count)
        Assert.StartsWith("Solving of FITS file failed", Said(0))
        Dim OnDisk As New FitsFile(False) With {.PM = PM}
        Assert.True(OnDisk.LoadFile(Other))
        Assert.NotEqual("T", OnDisk.GetKeyValue("PLTSOLVD"))
    End Sub

    <Fact>
    Public Sub AstrometryNetWithoutItsServerReportsNoConnection()
        Dim stars As List(Of Double()) = Nothing
        Dim ff = NewFitsFile(NewFolder(), stars)

        Assert.False(ff.Solve(Nothing))
        Assert.Equal("Could not establish connection with Astrometry.net solver", ff.SolveError)
    End Sub

    <Fact>
    Public Sub IDCardLoadsTheDSSImageOfItsPositionFromSkyView()
        Dim folder = NewFolder()
        ' The program's own feature file: with no network here, its internet test is skipped.
        File.WriteAllText(Path.Combine(folder, "PhoransoFeatures.json"), "{""SkipInternetTests"": true}")
        Main.FeatureToggleManager = New FeatureToggleManager(Path.Combine(folder, "PhoransoFeatures.json"))
        Main.ScaleX = 1 : Main.ScaleY = 1
        ' SkyView's local stand-in, drawing the Tycho-2 stars of the asked field.
        Dim port = FreePort()
        Dim server = Path.Combine(AppContext.BaseDirectory, "..", "..", "..", "..", "..", "stubs", "DSS", "serve.py")
        Using dss = Process.Start(New ProcessStartInfo("python3", """" & server & """ " & port) With {.UseShellExecute = False})
            Dim Card As New IDCardForm
            Try
                Threading.Thread.Sleep(1000)
                Main.PM.MainLevel.SkyViewServer = "http://127.0.0.1:" & port
                Main.PM.MainLevel.DSSsizeArcmin = 30 : Main.PM.MainLevel.DSSsizePixels = 600
                ' Named as the program's start names it: DSS610530 and 32 random characters.
                Main.DSSdownloadFile = Path.Combine(folder, "DSS610530" & Guid.NewGuid().ToString("N") & ".fit")
                Card.Initialize(False, False)
                Card.RA_TB.Text = "03 47 00.00" : Card.DEC_TB.Text = "+24 07 12.0"
                Using Answer As New ModalAnswerer
                    Handler(Card, "LoadDSSimage_Btn_Click")
                End Using

                ' The window holds the downloaded image, whose header WCS centres it on the card's position,
                ' and the stars found in it sit at their catalogue positions.
                Assert.Equal(Main.DSSdownloadFile, Card.FitsFile.FileName)
                Assert.Equal(CenterRA, Card.FitsFile.Solver.CenterRAd() * 15, 6)
                Assert.Equal(CenterDec, Card.FitsFile.Solver.CenterDEd(), 6)
                Dim catalog = CatalogStars(0.5)
                Assert.InRange(Card.FitsFile.ListOfExtractedStars.Count, 5, 100)
                For Each st In Card.FitsFile.ListOfExtractedStars
                    Assert.InRange(catalog.Min(Function(c) Base.AngularSeparation(c(0), c(1), st.RAd, st.DEd)) * 3600, 0, 1)
                Next
            Finally
                Card.Close()
                dss.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub IDCardManagerSortsByDistanceFromTheTypedPositionOfTheField()
        Dim Program = Main
        Program.ScaleX = 1 : Program.ScaleY = 1
        ' The folders as the program's start sets them; the cards memory always reads these.
        Program.DocumentsFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Phoranso")
        Program.IDCardsFolder = Path.Combine(Program.DocumentsFolder, "IDCards")
        Directory.CreateDirectory(Path.Combine(Program.IDCardsFolder, "Inactives"))
        For Each c In {("RDF Far", 58.0, 25.0), ("RDF Near", 56.8, 24.1), ("RDF Mid", 57.2, 24.3)}
            Dim Card As New IDCard With {.TargetName = c.Item1, .CheckStar = New APR.PhotometricStar With {.ID = c.Item1 & " K"}}
            Card.TargetStar.RAd = c.Item2 : Card.TargetStar.DEd = c.Item3
            Assert.True(New IDCardWriter().SaveIDCardWithPhotometricStars(Card, Path.Combine(Program.IDCardsFolder, c.Item1 & ".xml")))
        Next
        Program.mIDCardsMemory = New IDCardsMemory(Program.IDCardsFolder, New Logger)
        Program.mIDCardsMemory.InitializeIDCardsMemory()
        Program.CurrentDataBaseName = "Master"
        Dim Manager As New NewIDCardManagerForm
        Try
            Manager.Initialize()
            Dim Shown = Function() CType(Manager.GetType().GetField("bs", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Manager), BindingSource).Cast(Of IDCard).Select(Function(c) c.TargetName).Where(Function(n) n.StartsWith("RDF")).ToArray
            ' Sort ID Cards > By distance from..., with a position typed in the form's window and OK clicked.
            Dim SortFrom = Sub(Typed As String)
                               Handler(Manager, "sortDistanceFromItem_Click")
                               Dim Location = CType(Manager.GetType().GetField("mLocationForm", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Manager), RaDeForm)
                               Location.StarName_TB.Text = Typed
                               Handler(Location, "StarName_TB_Leave")     'its Leave, as the click on OK takes the focus
                               Using Answer As New ModalAnswerer
                                   Handler(Location, "OK_Btn_Click")
                                   Assert.Empty(Answer.Said)
                               End Using
                           End Sub

            ' The field's centre as the image window shows RA and Dec: kept in degrees, the cards nearest it first.
            SortFrom("03 47 00.00; +24 07 12.0")
            Dim Position = Program.PM.IDCard.RaDePosition_StarName.Split(" "c).Select(Function(v) CDbl(v)).ToArray
            Assert.Equal(CenterRA, Position(0), 6)
            Assert.Equal(CenterDec, Position(1), 6)
            Assert.Equal({"RDF Near", "RDF Mid", "RDF Far"}, Shown())
            ' A position in decimal degrees.
            SortFrom("58.0; 25.0")
            Assert.Equal({"RDF Far", "RDF Mid", "RDF Near"}, Shown())
        Finally
            Manager.Close()
        End Try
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
                Dim Image = NewFitsFile(folder, stars).FileName
                Dim PM = DefaultInstance.PM
                PM.MainLevel.SelectedSolverIndex = 3     'WCSAutoSolver
                PM.MainLevel.GaiaDR3Server = "http://localhost:" & port & "/tap"
                PM.MainLevel.WcslibSupported = Base.IsWcslibSupported()
                ' The program's clock-change check ticks on a pool thread, where PhotoRT is a new window of that thread;
                ' the thread keeps that window's synchronization context, which posts to the program's window thread.
                ' Here each pool worker has run such a tick outside the timer (which puts the context back), as other pool work may.
                Dim Tick = GetType(Base).GetMethod("ClockChangeTimerTick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
                OnEachPoolWorker(Sub() Tick.Invoke(Nothing, Nothing))

                Dim ff = SolveInImageWindow(Image, "Solve image")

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
