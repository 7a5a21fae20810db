' Stands in for PlateSolve3.exe, PlaneWave's astrometric solver (a Windows program, not to be had here) that the
' program's PlateSolve3 solver runs at the path set in its settings. Plain stand-in: same command line (image,
' then the approximate RA and Dec of its centre and its width and height, in radians); the solving is handed
' on to Debian's astrometry.net solve-field (SolveField.vb), within 5 degrees of that centre at the scale the
' width gives. As PlateSolve3 does, it writes image_PS3.txt beside the image: "true" (or "false"), the RA and
' Dec of the image's centre in radians, then its scale in pixels per radian and its rotation in degrees (the
' turn of north from the image's up: 0 up, -90 right, +90 left).
Imports System.Globalization
Imports System.IO

Module Program
    Function Main(args As String()) As Integer
        If args.Length < 5 Then
            Console.Error.WriteLine("Usage: PlateSolve3 image ra dec width height (radians)")
            Return 1
        End If
        Dim Image = ToLocalPath(args(0))
        Dim Output = Path.Combine(Path.GetDirectoryName(Image), Path.GetFileNameWithoutExtension(Image) & "_PS3.txt")
        Dim Deg = Function(i As Integer) Double.Parse(args(i), CultureInfo.InvariantCulture) * 180 / Math.PI
        Dim Folder As String = Nothing
        Dim Solution = Solve(Image, Deg(1), Deg(2), 5, Deg(3) * 3600 / CDbl(ReadHeader(Image)("NAXIS1")), 0, Folder)
        Directory.Delete(Folder, True)
        If Solution Is Nothing Then
            File.WriteAllText(Output, "false" & vbLf)
            Return 1
        End If
        ' With the reference pixel at the centre, CRVAL is the centre's position.
        Dim CD11 = Num(Solution, "CD1_1"), CD12 = Num(Solution, "CD1_2"), CD21 = Num(Solution, "CD2_1"), CD22 = Num(Solution, "CD2_2")
        Dim Det = CD11 * CD22 - CD12 * CD21
        File.WriteAllLines(Output, {"true", String.Format(CultureInfo.InvariantCulture, "{0},{1}", Num(Solution, "CRVAL1") * Math.PI / 180, Num(Solution, "CRVAL2") * Math.PI / 180),
                                    String.Format(CultureInfo.InvariantCulture, "{0},{1}", 180 / Math.PI / Math.Sqrt(Math.Abs(Det)), Math.Atan2(CD12 / Det, CD11 / Det) * 180 / Math.PI)})
        Return 0
    End Function
End Module
