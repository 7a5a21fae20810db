' Stands in for Pextractor.exe, the star extractor that ships beside the program on Windows (a build of
' SExtractor), which is not to be had here. It takes the same command line and hands the work on to Debian's
' source-extractor, which writes the ASCII catalogue in the column order the program reads (see DiffCheck's
' ASCII_COLUMN_ORDER). Where the named .cfg / .prm files are missing, source-extractor's built-in settings and
' that column list are used.
Imports System.Diagnostics
Imports System.IO

Module Program
    ReadOnly Columns() As String = {"X_IMAGE", "Y_IMAGE", "XMIN_IMAGE", "XMAX_IMAGE", "YMIN_IMAGE", "YMAX_IMAGE",
                                    "FLUX_AUTO", "FLAGS", "FWHM_IMAGE", "FLUX_RADIUS", "ELONGATION", "THETA_IMAGE"}

    Function Main(args As String()) As Integer
        If args.Length = 0 Then
            Console.Error.WriteLine("Usage: Pextractor image.fits [-c file.cfg] [-PARAMETERS_NAME file.prm] [-OPTION value ...]")
            Return 1
        End If
        Dim Image As String = ToLocalPath(args(0))
        Dim ConfigFile As String = Nothing
        Dim ParamsFile As String = Nothing
        Dim Options As New List(Of String)
        Dim i As Integer = 1
        While i < args.Length - 1
            Dim Key As String = args(i), Value As String = args(i + 1)
            Select Case Key.ToUpperInvariant
                Case "-C" : ConfigFile = ToLocalPath(Value)
                Case "-PARAMETERS_NAME" : ParamsFile = ToLocalPath(Value)
                Case "-CATALOG_NAME" : Options.Add(Key) : Options.Add(ToLocalPath(Value))
                Case Else : Options.Add(Key) : Options.Add(Value)
            End Select
            i += 2
        End While

        Dim TempParams As String = Nothing
        Dim Cmd As New List(Of String) From {Image}
        If ConfigFile IsNot Nothing AndAlso File.Exists(ConfigFile) Then
            Cmd.AddRange({"-c", ConfigFile})
        Else
            ' The built-in settings filter with default.conv, which is not at hand; the program's
            ' catalogue is plain ASCII without a header.
            Cmd.AddRange({"-FILTER", "N"})
        End If
        If ParamsFile Is Nothing OrElse Not File.Exists(ParamsFile) Then
            TempParams = Path.GetTempFileName()
            File.WriteAllLines(TempParams, Columns)
            ParamsFile = TempParams
        End If
        Cmd.AddRange({"-PARAMETERS_NAME", ParamsFile, "-CATALOG_TYPE", "ASCII", "-VERBOSE_TYPE", "QUIET"})
        Cmd.AddRange(Options)

        Try
            Dim psi As New ProcessStartInfo("source-extractor", String.Join(" ", Cmd.Select(AddressOf Quote)))
            psi.UseShellExecute = False
            Using p As Process = Process.Start(psi)
                p.WaitForExit()
                Return p.ExitCode
            End Using
        Catch ex As Exception
            Console.Error.WriteLine("Pextractor: cannot run source-extractor: " & ex.Message)
            Return 2
        Finally
            If TempParams IsNot Nothing Then File.Delete(TempParams)
        End Try
    End Function

    ''' <summary>The program writes Windows paths; a native program here needs '/'.</summary>
    Function ToLocalPath(p As String) As String
        Return If(Path.DirectorySeparatorChar = "/"c, p.Replace("\"c, "/"c), p)
    End Function

    Function Quote(s As String) As String
        Return """" & s.Replace("""", "\""") & """"
    End Function
End Module
