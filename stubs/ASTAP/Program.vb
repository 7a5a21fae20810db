' Stands in for astap.exe, the ASTAP astrometric solver (a Windows program, not to be had here) that the
' program's ASTAP solver runs at the path set in its settings. Plain stand-in: it takes ASTAP's command line
' as the solver gives it (-f image, -ra hours, -spd south polar distance, -r search radius, -fov field
' height in degrees, -update, -extract2 SNR) and hands the solving on to Debian's astrometry.net solve-field
' (SolveField.vb). As ASTAP does, it writes image.ini beside the image (PLTSOLVD=T and the solution, or
' PLTSOLVD=F and the reason); with -update it writes the TAN solution (CRVAL, CRPIX, CD, CDELT, CROTA) into
' the image's header; with -extract2 it writes image.csv beside the image, each star's x, y, HFD (pixels),
' SNR, flux, RA and Dec, measured by Debian's source-extractor on the solved image (whose SNR of 1E+30 marks
' an undefined one: such detections are left out).
Imports System.Diagnostics
Imports System.Globalization
Imports System.IO

Module Program
    Function Main(args As String()) As Integer
        Dim Opt As New Dictionary(Of String, String)
        For i = 0 To args.Length - 1
            If args(i).StartsWith("-") AndAlso Not IsNumeric(args(i)) Then Opt(args(i)) = If(i + 1 < args.Length AndAlso (Not args(i + 1).StartsWith("-") OrElse IsNumeric(args(i + 1))), args(i + 1), "")
        Next
        If Not Opt.ContainsKey("-f") Then
            Console.Error.WriteLine("Usage: astap -f image [-ra hours -spd degrees] [-r degrees] [-fov degrees] [-update] [-extract2 snr]")
            Return 1
        End If
        Dim Image = ToLocalPath(Opt("-f"))
        Dim Ini = Path.ChangeExtension(Image, ".ini")
        Dim Value = Function(Key As String, Def As Double) If(Opt.ContainsKey(Key), Double.Parse(Opt(Key)), Def)
        Dim Header = ReadHeader(Image)
        Dim Folder As String = Nothing
        ' ASTAP's own default search radius is 30 degrees; without -ra it searches the whole sky.
        Dim Solution = Solve(Image, Value("-ra", 0) * 15, Value("-spd", 90) - 90, If(Opt.ContainsKey("-ra"), Value("-r", 30), 0), Value("-fov", 0) * 3600 / CDbl(Header("NAXIS2")), 0, Folder)
        Try
            If Solution Is Nothing Then
                File.WriteAllLines(Ini, {"PLTSOLVD=F", "CMDLINE=" & String.Join(" ", args), "DIMENSIONS=" & Header("NAXIS1") & " x " & Header("NAXIS2"), "ERROR=No solution found"})
                Return 1
            End If
            Dim Cards = TanCards(Solution)
            Dim CD11 = Num(Solution, "CD1_1"), CD12 = Num(Solution, "CD1_2"), CD21 = Num(Solution, "CD2_1"), CD22 = Num(Solution, "CD2_2")
            Cards("CDELT1") = (Math.Sign(CD11 * CD22 - CD12 * CD21) * Math.Sqrt(CD11 ^ 2 + CD21 ^ 2)).ToString("R", CultureInfo.InvariantCulture)
            Cards("CDELT2") = Math.Sqrt(CD12 ^ 2 + CD22 ^ 2).ToString("R", CultureInfo.InvariantCulture)
            Cards("CROTA2") = (Math.Atan2(-CD12, CD22) * 180 / Math.PI).ToString("R", CultureInfo.InvariantCulture)
            If Opt.ContainsKey("-update") Then UpdateHeader(Image, Cards)
            If Opt.ContainsKey("-extract2") Then
                Dim Params = Path.Combine(Folder, "s.param"), Catalog = Path.Combine(Folder, "s.cat")
                File.WriteAllLines(Params, {"X_IMAGE", "Y_IMAGE", "FLUX_RADIUS", "SNR_WIN", "FLUX_AUTO", "ALPHA_J2000", "DELTA_J2000"})
                Using p = Process.Start(New ProcessStartInfo("source-extractor", String.Format("""{0}"" -FILTER N -PARAMETERS_NAME ""{1}"" -CATALOG_TYPE ASCII -CATALOG_NAME ""{2}"" -VERBOSE_TYPE QUIET", Path.Combine(Folder, "s.new"), Params, Catalog)) With {.UseShellExecute = False})
                    p.WaitForExit()
                End Using
                Dim Stars = File.ReadAllLines(Catalog).Select(Function(l) l.Split({" "c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(v) Double.Parse(v, CultureInfo.InvariantCulture)).ToArray)
                File.WriteAllLines(Path.ChangeExtension(Image, ".csv"), {"x,y,hfd,snr,flux,ra[0..360],dec[0..360]"}.Concat(
                    Stars.Where(Function(s) s(3) >= Value("-extract2", 0) AndAlso s(3) < 1.0E+30).Select(Function(s) String.Format(CultureInfo.InvariantCulture, "{0},{1},{2},{3:0},{4:0},{5},{6}", s(0), s(1), 2 * s(2), s(3), s(4), s(5), s(6)))))
            End If
            File.WriteAllLines(Ini, {"PLTSOLVD=T"}.Concat(Cards.Select(Function(c) c.Key & "=" & c.Value)))
            Return 0
        Finally
            Directory.Delete(Folder, True)
        End Try
    End Function
End Module
