Imports System.Globalization
Imports System.IO
Imports System.Text

Public Class DumpForAudit

    ' ─────────────────────────────────────────────────────────────────────────
    ' PURPOSE
    ' Write everything an equivalent Python script needs to reproduce the
    ' pipeline output bit-for-bit.
    '
    ' What to write:
    ' A. Scalar parameters: sigmaReference, sigmaScience, Fn, Fr, Fd, and sizes
    ' B. PSF stamps (and the whole-array PSFs if present)
    ' C. Pipeline outputs: Pd (full), D and S (center crops)
    ' D. Input arrays (bg-subtracted reference and science planes), center crops
    '
    ' Values use the round-trip "R" format (exact same bits when parsed).
    '
    ' For large arrays the full inputs are big. Pass dumpFullInputs = False to
    ' skip the full bg-subtracted planes and only dump the center crops.
    '
    ' FILES WRITTEN:
    ' <outDir>/meta.csv            (key,value: scalars and sizes)
    ' <outDir>/refPsfStamp.csv
    ' <outDir>/sciPsfStamp.csv
    ' <outDir>/refPsfFull.csv      (if non-nothing)
    ' <outDir>/sciPsfFull.csv      (if non-nothing)
    ' <outDir>/Pd.csv              (if non-nothing)
    ' <outDir>/refBgSub_crop.csv
    ' <outDir>/sciBgSub_crop.csv
    ' <outDir>/D_crop.csv
    ' <outDir>/S_crop.csv
    ' <outDir>/refBgSub_full.csv   (optional)
    ' <outDir>/sciBgSub_full.csv   (optional)
    ' ─────────────────────────────────────────────────────────────────────────
    Public Shared Sub Dump(outDir As String,
                           result As ZogyPipeline.PipelineResult,
                           refBgSub As Double(,),
                           sciBgSub As Double(,),
                           sigmaReference As Double,
                           sigmaScience As Double,
                           Fn As Double,
                           Fr As Double,
                           Optional cropSize As Integer = 256,
                           Optional dumpFullInputs As Boolean = False)

        ' Existing files in outDir are overwritten, not appended to.
        Directory.CreateDirectory(outDir)

        ' [A] Meta
        Dim meta As New StringBuilder()
        meta.AppendLine("key,value")
        meta.AppendLine($"sigmaReference,{Inv(sigmaReference)}")
        meta.AppendLine($"sigmaScience,{Inv(sigmaScience)}")
        meta.AppendLine($"Fn,{Inv(Fn)}")
        meta.AppendLine($"Fr,{Inv(Fr)}")
        meta.AppendLine($"Fd,{Inv(result.Fd)}")
        ' Only the reference stamp and reference input shapes are recorded. Science shapes come
        ' from the row and field counts of their own files.
        meta.AppendLine($"refStamp_d0,{result.RefPsfStamp.GetLength(0)}")
        meta.AppendLine($"refStamp_d1,{result.RefPsfStamp.GetLength(1)}")
        meta.AppendLine($"input_d0,{refBgSub.GetLength(0)}")
        meta.AppendLine($"input_d1,{refBgSub.GetLength(1)}")
        meta.AppendLine($"cropSize,{cropSize}")
        File.WriteAllText(Path.Combine(outDir, "meta.csv"), meta.ToString())

        ' [B] PSF stamps
        WriteArray(Path.Combine(outDir, "refPsfStamp.csv"), result.RefPsfStamp)
        WriteArray(Path.Combine(outDir, "sciPsfStamp.csv"), result.SciPsfStamp)
        ' Also write whole-array PSFs if present
        If result.RefPsfFull IsNot Nothing Then WriteArray(Path.Combine(outDir, "refPsfFull.csv"), result.RefPsfFull)
        If result.SciPsfFull IsNot Nothing Then WriteArray(Path.Combine(outDir, "sciPsfFull.csv"), result.SciPsfFull)

        ' [C] Pipeline outputs
        If result.Pd IsNot Nothing Then WriteArray(Path.Combine(outDir, "Pd.csv"), result.Pd)
        ' Crop files begin with a '#' origin line that readers must skip. Full-array files have no
        ' header.
        WriteArrayCrop(Path.Combine(outDir, "refBgSub_crop.csv"), refBgSub, cropSize)
        WriteArrayCrop(Path.Combine(outDir, "sciBgSub_crop.csv"), sciBgSub, cropSize)
        WriteArrayCrop(Path.Combine(outDir, "D_crop.csv"), result.D, cropSize)
        WriteArrayCrop(Path.Combine(outDir, "S_crop.csv"), result.S, cropSize)

        ' Optional full inputs (large)
        If dumpFullInputs Then
            WriteArray(Path.Combine(outDir, "refBgSub_full.csv"), refBgSub)
            WriteArray(Path.Combine(outDir, "sciBgSub_full.csv"), sciBgSub)
        End If
    End Sub

    ' ── Helpers ────────────────────────────────────────────────────────────────

    Private Shared Function Inv(v As Double) As String
        ' Invariant culture always gives '.' as the decimal point, so a decimal-comma locale
        ' cannot clash with the comma separator.
        Return v.ToString("R", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Writes one line per first index, with fields following the second index. There is no header,
    ''' so shape comes from the line and field counts.
    ''' </summary>
    Private Shared Sub WriteArray(path As String, a As Double(,))
        Dim d0 As Integer = a.GetLength(0)
        Dim d1 As Integer = a.GetLength(1)
        Using sw As New StreamWriter(path, False)
            For i As Integer = 0 To d0 - 1
                ' The capacity of about 10 characters per value is only a starting hint.
                Dim sb As New StringBuilder(d1 * 10)
                For j As Integer = 0 To d1 - 1
                    If j > 0 Then sb.Append(","c)
                    sb.Append(a(i, j).ToString("R", CultureInfo.InvariantCulture))
                Next
                sw.WriteLine(sb.ToString())
            Next
        End Using
    End Sub

    Private Shared Sub WriteArrayCrop(path As String, a As Double(,), crop As Integer)
        Dim d0 As Integer = a.GetLength(0)
        Dim d1 As Integer = a.GetLength(1)
        ' A crop larger than a dimension takes the whole dimension. With d0 = 1001 and crop 256,
        ' i0 = 745 \ 2 = 372, so rows 372 to 627 are written.
        Dim crop0 As Integer = Math.Min(crop, d0)
        Dim crop1 As Integer = Math.Min(crop, d1)
        Dim i0 As Integer = Math.Max(0, (d0 - crop0) \ 2)
        Dim j0 As Integer = Math.Max(0, (d1 - crop1) \ 2)
        Using sw As New StreamWriter(path, False)
            sw.WriteLine($"# crop origin dim0={i0} dim1={j0} size={crop0}x{crop1} of {d0}x{d1}")
            For i As Integer = i0 To i0 + crop0 - 1
                Dim sb As New StringBuilder(crop1 * 10)
                For j As Integer = j0 To j0 + crop1 - 1
                    If j > j0 Then sb.Append(","c)
                    sb.Append(a(i, j).ToString("R", CultureInfo.InvariantCulture))
                Next
                sw.WriteLine(sb.ToString())
            Next
        End Using
    End Sub
End Class
