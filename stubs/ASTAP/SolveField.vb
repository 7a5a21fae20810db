' Shared by the plain stand-ins for the Windows astrometric solvers ASTAP, PinPoint and PlateSolve3
' (stubs/ASTAP, stubs/PinPoint, stubs/PlateSolve3): hands the solving on to Debian's astrometry.net
' solve-field with its installed index files, reads the solution's WCS header and writes WCS cards
' into an image's header, as those solvers' header update does.
Imports System.Diagnostics
Imports System.Globalization
Imports System.IO
Imports System.Text

Module SolveField
    ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

    ''' <summary>The program writes Windows paths; here '/' is needed.</summary>
    Function ToLocalPath(p As String) As String
        Return p.Replace("\"c, "/"c)
    End Function

    ''' <summary>
    ''' Solves Image in a new Folder: within RadiusDeg of RAdeg, DECdeg (anywhere when RadiusDeg is 0), at
    ''' ScaleArcSec ±20 % when it is above 0, in at most CpuSecs when above 0. Returns the solution's header
    ''' cards (with the COMMENT lines "name: value" as name, value), or Nothing when none was found.
    ''' </summary>
    Function Solve(Image As String, RAdeg As Double, DECdeg As Double, RadiusDeg As Double, ScaleArcSec As Double, CpuSecs As Integer, ByRef Folder As String) As Dictionary(Of String, String)
        Folder = Path.Combine(Path.GetTempPath(), "solve-field-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Folder)
        Dim Args = "--overwrite --no-plots --crpix-center -D """ & Folder & """ -o s"
        If RadiusDeg > 0 Then Args &= String.Format(Inv, " --ra {0} --dec {1} --radius {2}", RAdeg, DECdeg, RadiusDeg)
        If ScaleArcSec > 0 Then Args &= String.Format(Inv, " --scale-units arcsecperpix --scale-low {0} --scale-high {1}", ScaleArcSec * 0.8, ScaleArcSec * 1.2)
        If CpuSecs > 0 Then Args &= " --cpulimit " & CpuSecs
        Using p = Process.Start(New ProcessStartInfo("solve-field", Args & " """ & Image & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            p.StandardOutput.ReadToEnd()
            p.WaitForExit()
        End Using
        Dim Wcs = Path.Combine(Folder, "s.wcs")
        Return If(File.Exists(Wcs), ReadHeader(Wcs), Nothing)
    End Function

    ''' <summary>The primary header's cards of a FITS file: key, value (strings without their quotes).</summary>
    Function ReadHeader(FitsPath As String) As Dictionary(Of String, String)
        Dim Cards As New Dictionary(Of String, String)
        Using f = File.OpenRead(FitsPath)
            Dim Card(79) As Byte
            Do While f.Read(Card, 0, 80) = 80
                Dim Text = Encoding.ASCII.GetString(Card), Key = Text.Substring(0, 8).Trim()
                If Key = "END" Then Exit Do
                If Text.Substring(8, 2) = "= " Then
                    Dim Value = Text.Substring(10).Trim()
                    Cards(Key) = If(Value.StartsWith("'"), Value.Substring(1, Value.IndexOf("'"c, 1) - 1).Trim(), Value.Split("/"c)(0).Trim())
                ElseIf Key = "COMMENT" AndAlso Text.Contains(":") Then
                    Cards(Text.Substring(8, Text.IndexOf(":"c) - 8).Trim()) = Text.Substring(Text.IndexOf(":"c) + 1).Trim()
                End If
            Loop
        End Using
        Return Cards
    End Function

    ''' <summary>The linear (TAN) part of a solution, as FITS values.</summary>
    Function TanCards(Solution As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Dim Cards As New Dictionary(Of String, String) From {{"CTYPE1", "'RA---TAN'"}, {"CTYPE2", "'DEC--TAN'"}, {"EQUINOX", "2000.0"}}
        For Each Key In {"CRVAL1", "CRVAL2", "CRPIX1", "CRPIX2", "CD1_1", "CD1_2", "CD2_1", "CD2_2"}
            Cards(Key) = Solution(Key)
        Next
        Return Cards
    End Function

    Function Num(Cards As Dictionary(Of String, String), Key As String) As Double
        Return Double.Parse(Cards(Key), Inv)
    End Function

    ''' <summary>Sets Cards (key, FITS value) in the primary header of FitsPath, in place of cards of the same key.</summary>
    Sub UpdateHeader(FitsPath As String, Cards As Dictionary(Of String, String))
        Dim Bytes = File.ReadAllBytes(FitsPath)
        Dim Header As New List(Of String)
        Dim DataStart As Integer = 0
        Do
            Dim Card = Encoding.ASCII.GetString(Bytes, DataStart, 80)
            DataStart += 80
            If Card.Substring(0, 8).Trim() = "END" Then Exit Do
            If Not Cards.ContainsKey(Card.Substring(0, 8).Trim()) Then Header.Add(Card)
        Loop
        DataStart = ((DataStart + 2879) \ 2880) * 2880
        Header.AddRange(Cards.Select(Function(c) (c.Key.PadRight(8) & "= " & c.Value.PadLeft(20)).PadRight(80)))
        Header.Add("END".PadRight(80))
        Dim Text = String.Concat(Header)
        Text = Text.PadRight(((Text.Length + 2879) \ 2880) * 2880)
        Using f = File.Create(FitsPath)
            f.Write(Encoding.ASCII.GetBytes(Text), 0, Text.Length)
            f.Write(Bytes, DataStart, Bytes.Length - DataStart)
        End Using
    End Sub
End Module
