' Stands in for PhoransoPP32.exe and PhoransoPP32AllSky.exe, the helpers beside the program that run PinPoint 6
' (a Windows astrometric engine, not to be had here) for its 32-bit PinPoint solver. Plain stand-in: same
' command line ("Connect" image, or "Solve" / "SolveAllSky" image memory-folder RA-hours Dec-degrees
' UCAC4-path scale max-solve-time max-stars SNR catalogue-max-mag [photometry]); the solving is handed on to
' Debian's astrometry.net solve-field (SolveField.vb), within 2 degrees of the position, or anywhere for
' SolveAllSky, at the given scale (the catalogue options are not used). As the helpers do, it writes
' PinPoint32result.txt beside the image ("Connected <version>", "Solved", or the reason it failed), writes
' the TAN solution into the image's header and image.wcs into the memory folder: the solver's name, CRPIX1,
' CRPIX2, CD1_1, CD1_2, CD2_1, CD2_2, CRVAL1, CRVAL2, the catalogue and matched star counts and the mean
' residual (NaN: solve-field does not give it). Run as PhoransoPP64AllSky.exe (a copy beside the program),
' it stands in for the helper of the 64-bit PinPoint solver's blind solve and writes PinPoint64result.txt
' and "PinPoint 64-bit" instead.
Imports System.Diagnostics
Imports System.IO

Module Program
    Function Main(args As String()) As Integer
        If args.Length < 2 OrElse (args(0) <> "Connect" AndAlso args.Length < 11) Then
            Console.Error.WriteLine("Usage: PhoransoPP32 Connect image | Solve|SolveAllSky image memory-folder ra-hours dec-degrees ucac4-path scale max-time max-stars snr max-mag [photometry]")
            Return 1
        End If
        Dim Image = ToLocalPath(args(1))
        ' The 64-bit helper is this program under the name PhoransoPP64AllSky.exe.
        Dim Bits = If(Path.GetFileName(Environment.GetCommandLineArgs()(0)).Contains("PP64"), "64", "32")
        Dim Result = Path.Combine(Path.GetDirectoryName(Image), "PinPoint" & Bits & "result.txt")
        If args(0) = "Connect" Then
            Using p = Process.Start(New ProcessStartInfo("solve-field", "--version") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                File.WriteAllText(Result, "Connected astrometry.net " & p.StandardOutput.ReadToEnd().Trim() & vbLf)
            End Using
            Return 0
        End If
        Dim Folder As String = Nothing
        Dim Solution = Solve(Image, Double.Parse(args(3)) * 15, Double.Parse(args(4)), If(args(0) = "SolveAllSky", 0, 2), Double.Parse(args(6)), CInt(args(7)), Folder)
        Directory.Delete(Folder, True)
        If Solution Is Nothing Then
            File.WriteAllText(Result, "No solution found" & vbLf)
            Return 1
        End If
        UpdateHeader(Image, TanCards(Solution))
        Dim Memory = ToLocalPath(args(2))
        Directory.CreateDirectory(Memory)
        File.WriteAllLines(Path.Combine(Memory, Path.GetFileNameWithoutExtension(Image) & ".wcs"),
                           {"PinPoint " & Bits & "-bit"}.Concat({"CRPIX1", "CRPIX2", "CD1_1", "CD1_2", "CD2_1", "CD2_2", "CRVAL1", "CRVAL2", "nindex", "nmatch"}.Select(Function(k) Solution(k))).Concat({"NaN"}))
        File.WriteAllText(Result, "Solved" & vbLf)
        Return 0
    End Function
End Module
