' Stands in for Discovery\pWarp\swarp.exe, the SWarp build that ships beside the program on Windows,
' which is not to be had here. It takes the same command line and hands the work on to Debian's SWarp,
' run in the same working folder.
Imports System.Diagnostics

Module Program
    Function Main(args As String()) As Integer
        Try
            Dim psi As New ProcessStartInfo("SWarp", String.Join(" ", args.Select(Function(a) """" & a.Replace("\"c, "/"c) & """")))
            psi.UseShellExecute = False
            Using p As Process = Process.Start(psi)
                p.WaitForExit()
                Return p.ExitCode
            End Using
        Catch ex As Exception
            Console.Error.WriteLine("swarp: cannot run SWarp: " & ex.Message)
            Return 2
        End Try
    End Function
End Module
