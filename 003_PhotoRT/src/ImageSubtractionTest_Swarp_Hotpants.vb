Option Compare Text

Imports System.Globalization
Imports System.IO
Imports System.Text
Imports MyFITS

''' <summary>
''' Runs the whole nova-search pipeline once on a reference/science pair. Each stage reads
''' files the previous stage wrote, so the steps must keep this order.
''' </summary>
Public Class ImageSubtractionTest_Swarp_Hotpants

    ''' <summary>
    ''' Returns True only if every step completes without throwing. Any exception, including a
    ''' nonzero SWarp or HOTPANTS exit, gives False; with a Form, the stage that failed and the
    ''' exception text are shown there, and the form also gets the stages and the results.
    ''' </summary>
    Public Shared Function RunTest(Optional Ref1_A0 As String = "C:\Users\synetro\My Drive\Synetro\Astro\Nova Search\Workflow using Astroalign and Zogy\Raw files\Calibrated\Reference1_M31_A0_hotpixels_removed.fit",
                                   Optional Sci1_A0 As String = "C:\Users\synetro\My Drive\Synetro\Astro\Nova Search\Workflow using Astroalign and Zogy\Raw files\Calibrated\Science1_M31_A0_hotpixels_removed.fit",
                                   Optional Gain As Double = 0, Optional HOTPANTS_Rn As Double = 10, Optional HOTPANTS_SAT As Double = 55000,
                                   Optional DetectThresh As Double = 5, Optional StarMaskRadius As Double = 5.0,
                                   Optional Form As DetectTransientsForm_Claude = Nothing, Optional ct As Threading.CancellationToken = Nothing) As Boolean
        Dim Current As String = ""
        ' Each stage ends the one before it on the form; a cancel stops the run between stages.
        Dim Stage As Action(Of String, String) = Sub(Name, Log)
                                                     If Form Is Nothing Then Return
                                                     If Current <> "" Then Form.SetStage(Current, DetectTransientsForm_Claude.StageState.Done)
                                                     ct.ThrowIfCancellationRequested()
                                                     Current = Name
                                                     Form.SetStage(Name, DetectTransientsForm_Claude.StageState.Running)
                                                     Form.AppendLog(Log)
                                                 End Sub
        Try

            Dim ErrStr As String = ""
            ' All intermediates and outputs sit in the science image's folder. Both tool wrappers
            ' require that, because they pass bare filenames.
            Dim INPUT_FOLDER As String = System.IO.Path.GetDirectoryName(Sci1_A0)
            Dim Ref1_pv As String = System.IO.Path.Combine(INPUT_FOLDER, "ref_pv.fit")
            Dim Ref_resamp As String = System.IO.Path.Combine(INPUT_FOLDER, "Ref_resamp.fit")

            Dim Sci_pv As String = System.IO.Path.Combine(INPUT_FOLDER, "sci_pv.fit")
            Dim Sci_resamp As String = System.IO.Path.Combine(INPUT_FOLDER, "Sci_resamp.fit")
            Dim Sci_resamp_diff As String = System.IO.Path.Combine(INPUT_FOLDER, "Sci_resamp_diff.fit")
            Stage("Resample", "Resample: SIP->PV, build .head, SWarp ref & sci onto reference grid.")
            Dim fits As New FitsFile(False)
            fits.LoadFile(Ref1_A0, False, ErrStr, True, False)
            Dim bitpix As Integer = CInt(fits.MyFitsImage.Header.GetKeyValue("BITPIX"))
            Dim bitpixTc As TypeCode = Base.BitpixToTypeCode(bitpix)
            SipToPvMyFits.ConvertSipToPvFile(fits.MyFitsImage, Ref1_pv, bitpixTc)

            Dim fits1 As New FitsFile(False)
            fits1.LoadFile(Sci1_A0, False, ErrStr, True, False)
            Dim bitpix1 As Integer = CInt(fits1.MyFitsImage.Header.GetKeyValue("BITPIX"))
            Dim bitpixTc1 As TypeCode = Base.BitpixToTypeCode(bitpix1)
            SipToPvMyFits.ConvertSipToPvFile(fits1.MyFitsImage, Sci_pv, bitpixTc1)


            ' ---- SWarp: resample both PV frames onto the reference grid ----
            Dim swarpExe As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Discovery", "pWarp", "swarp.exe")

            ' This frame size comes from the reference image as loaded. It is passed to the
            ' alignment and candidate checks as the image bounds.
            Dim targW As Integer = CInt(fits.MyFitsImage.Header.GetKeyValue("NAXIS1"))
            Dim targH As Integer = CInt(fits.MyFitsImage.Header.GetKeyValue("NAXIS2"))

            ' The reference frame's header (linear TAN, PV terms dropped) is
            ' written to a .head file that defines the output grid of both
            ' resamplings.
            Dim inHeadRef As String = System.IO.Path.Combine(
                System.IO.Path.GetDirectoryName(Ref1_pv),
                System.IO.Path.GetFileNameWithoutExtension(Ref1_pv) & ".head")
            ' This must run after the reference SIP-to-PV conversion, because the .head is
            ' built from Ref1_pv's header.
            WriteFitsHeaderToHeadFile(Ref1_pv, inHeadRef)

            ' Both resamplings take the same .head template, so the science frame lands on the
            ' reference pixel grid.
            RunSwarp(swarpExe, Ref1_pv, Ref_resamp, inHeadRef)
            RunSwarp(swarpExe, Sci_pv, Sci_resamp, inHeadRef)

            ' ---- PExtractor on both resampled frames ------------------------
            Stage("Align", "Align: extract catalogs, CheckAlignment, refine science if needed.")
            ' The .exs catalog is placed in the same folder as the resampled
            ' FITS input.
            Dim exsRef As String = System.IO.Path.Combine(
                System.IO.Path.GetDirectoryName(Ref_resamp),
                System.IO.Path.GetFileNameWithoutExtension(Ref_resamp) & ".exs")

            Dim exsSci As String = System.IO.Path.Combine(
                System.IO.Path.GetDirectoryName(Sci_resamp),
                System.IO.Path.GetFileNameWithoutExtension(Sci_resamp) & ".exs")

            ' Each run writes <input base>.exs next to its input, which is where exsRef and
            ' exsSci point.
            Dim okRef As Boolean = Base.RunPExtractorProcess(Ref_resamp, 1.5, 1.5, False)
            Dim okSci As Boolean = Base.RunPExtractorProcess(Sci_resamp, 1.5, 1.5, False)
            If Not okRef OrElse Not okSci Then
                Throw New Exception("PExtractor failed on the resampled frames")
            End If

            ' ---- Pattern-match alignment -------------------------------------
            ' If the median offset exceeds 0.05 px, the science CRPIX is shifted,
            ' SWarp and PExtractor are run again and the alignment is re-checked.
            Dim Result1 As DiffCheck.AlignResult = DiffCheck.CheckAlignment(
                exsRef, exsSci,
                2.0, 3.0, 1.7, 0.25,
                3.0, 1.15, 15.0, 0.1,
                targW, targH)

            ' The offset magnitude is compared to 0.05 px. For example, dx 0.04 and dy 0.03
            ' give exactly 0.05, which does not trigger a correction. Only one correction pass
            ' is made.
            If Math.Sqrt(Result1.MedianDx * Result1.MedianDx + Result1.MedianDy * Result1.MedianDy) > 0.05 Then
                ' The CRPIX shift must be written into Sci_pv before SWarp runs again, because
                ' SWarp reads the WCS from that file.
                Call ShiftCrpix(Sci_pv, Result1.MedianDx, Result1.MedianDy)
                RunSwarp(swarpExe, Sci_pv, Sci_resamp, inHeadRef)
                ' PExtractor runs again so Sci_resamp.exs describes the re-resampled frame
                ' that the second CheckAlignment reads from exsSci.
                If Not Base.RunPExtractorProcess(Sci_resamp, 1.5, 1.5, False) Then Throw New Exception("PExtractor failed on the resampled science frame")
                Result1 = DiffCheck.CheckAlignment(
                    exsRef, exsSci,
                    2.0, 3.0, 1.7, 0.25,
                    3.0, 1.15, 15.0, 0.1,
                    targW, targH)
            End If


            If Form IsNot Nothing Then
                Form.AppendLogBlock(Result1.Report)
                Form.SetStat("Registration", If(Result1.RegistrationReady, "OK", "Offset") & String.Format(CultureInfo.InvariantCulture, " ({0:0.00} px)", Math.Sqrt(Result1.MedianDx ^ 2 + Result1.MedianDy ^ 2)), If(Result1.RegistrationReady, Color.Green, Color.Red))
                Form.SetStat("Frames", If(Result1.OverallReady, "Ready", "Not ready"), If(Result1.OverallReady, Color.Green, Color.Red))
            End If

            ' ---- HOTPANTS difference ----------------------------------------
            Stage("Subtract", "Subtract: HOTPANTS difference + noise image, build significance map.")
            Dim HOTPANTS_rx As Integer = 1
            ' The same gain and read noise are passed for both the science image and the
            ' template.
            Dim hotpantsExe As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "hotpants.exe")

            ' Gain from the reference frame, where none is given
            fits.PM = PhotoRT.PM
            If Gain = 0 Then fits.EgainD(Gain)

            Dim Sci_resamp_noise As String = System.IO.Path.Combine(INPUT_FOLDER, "diff_noise.fit")
            ' The science frame is the -inim image and the reference frame is the template.
            ' The noise file is written into the inputs' folder.
            RunHotpants(hotpantsExe, Sci_resamp, Ref_resamp, Sci_resamp_diff, Sci_resamp_noise, Gain, HOTPANTS_Rn, Gain, HOTPANTS_Rn, HOTPANTS_SAT, HOTPANTS_SAT)

            ' ---- Significance map: diff / noise ------------------------------
            Dim Sci_resamp_significance As String = System.IO.Path.Combine(INPUT_FOLDER, "diff_significance.fit")

            ' This runs after HOTPANTS because it reads both the difference image and the -oni
            ' noise image that HOTPANTS writes.
            BuildSignificanceMap(Sci_resamp_diff, Sci_resamp_noise, Sci_resamp_significance)


            ' ---- PExtractor on the significance map -------------------------
            Stage("Detect", "Detect: extract on significance map, mask stars, reject dipoles.")
            Dim okDiff As Boolean = Base.RunPExtractorProcess(Sci_resamp_significance, DetectThresh, DetectThresh, True)

            Dim exsDiff As String = System.IO.Path.Combine(
                System.IO.Path.GetDirectoryName(Sci_resamp_significance),
                System.IO.Path.GetFileNameWithoutExtension(Sci_resamp_significance) & ".exs")

            ' ---- Junk rejection + report -------------------------------------
            Dim candidates As System.Collections.Generic.List(Of DiffCheck.Candidate) =
                DiffCheck.FindTransientCandidates(
                    exsDiff, exsRef,
                    StarMaskRadius, 0.0,
                    1.8, 1.5,
                    12.0, True,
                    15.0,
                    targW, targH)
            DiffCheck.RejectDipoles(candidates, Sci_resamp_significance, 1.8, -4.0, 4.5)


            Dim ReportOutput As String = DiffCheck.TransientReport(candidates)
            If Form IsNot Nothing Then
                ' Candidates are listed brightest first, as in the report, with the map's significance at each.
                Dim Kept = candidates.Where(Function(c) c.Kept).OrderByDescending(Function(c) c.Flux).ToList()
                Dim Sig As New FitsFile(False)
                Sig.LoadFile(Sci_resamp_significance, False, ErrStr, True, False)
                ' The output grid is the reference's linear TAN one (PV terms dropped), which the
                ' transform's own TAN formulas cover.
                Dim H As FITSHeader = fits.MyFitsImage.Header
                Dim Wcs As New WCStransform(New WCStransform.iWCSheader With {.CRPIX1 = CDbl(H.GetKeyValue("CRPIX1")), .CRPIX2 = CDbl(H.GetKeyValue("CRPIX2")),
                    .CRVAL1 = CDbl(H.GetKeyValue("CRVAL1")), .CRVAL2 = CDbl(H.GetKeyValue("CRVAL2")), .CD1_1 = CDbl(H.GetKeyValue("CD1_1")),
                    .CD1_2 = CDbl(H.GetKeyValue("CD1_2")), .CD2_1 = CDbl(H.GetKeyValue("CD2_1")), .CD2_2 = CDbl(H.GetKeyValue("CD2_2"))}, False)
                Form.AppendLogBlock(ReportOutput)
                Form.SetStat("Candidates", Kept.Count.ToString)
                Form.SetRejectionSummary(String.Join(", ", candidates.Where(Function(c) Not c.Kept).GroupBy(Function(c) c.Reason).Select(Function(g) g.Count() & " " & g.Key)))
                For i As Integer = 0 To Kept.Count - 1
                    Dim RA, Dec As Double
                    Wcs.PixelXYtoRADecDegrees(Kept(i).X, Kept(i).Y, RA, Dec)
                    Form.AddCandidateRow(i + 1, String.Format(CultureInfo.InvariantCulture, "{0:0.00000} {1:+0.00000;-0.00000}", RA, Dec), Kept(i).X, Kept(i).Y,
                                         Sig.MyFitsImage.Image(CInt(Kept(i).X) - 1, CInt(Kept(i).Y) - 1), Kept(i).Fwhm, Kept(i).Elong)
                Next
            End If

            RunTest = True
        Catch ex As Exception
            If Form IsNot Nothing AndAlso Current <> "" Then
                Form.SetStage(Current, DetectTransientsForm_Claude.StageState.Failed)
                Form.AppendLog("ERROR: " & ex.Message)
            End If
            RunTest = False
        End Try

    End Function

    ' =========================================================================
    ' SWarp wrapper (bare-filename mode)
    ' =========================================================================
    '   The input FITS and the output are passed as bare filenames, with
    '   WorkingDirectory set to the input's folder, e.g.
    '     swarp "ref_pv.fit" -COMBINE Y -RESAMPLE Y -RESAMPLING_TYPE LANCZOS3
    '           -SUBTRACT_BACK N -WRITE_XML N -IMAGEOUT_NAME "Ref_resamp.fit"
    '
    '   The .head template is copied next to the output as <outputBase>.head,
    '   which SWarp reads to define the output grid. The output must live in
    '   the same folder as the input.
    ' =========================================================================
    Private Shared Sub RunSwarp(swarpExePath As String,
                                inFullPath As String,
                                outFullPath As String,
                                headTemplateFullPath As String)
        Dim inFull As String = System.IO.Path.GetFullPath(inFullPath)
        If Not System.IO.File.Exists(inFull) Then
            Throw New FileNotFoundException("SWarp input not found: " & inFull)
        End If
        If Not System.IO.File.Exists(headTemplateFullPath) Then
            Throw New FileNotFoundException(".head template not found: " & headTemplateFullPath)
        End If

        Dim dir As String = System.IO.Path.GetDirectoryName(inFull)
        Dim inFilename As String = System.IO.Path.GetFileName(inFull)

        ' Output must live in the same folder as the input (bare-filename mode).
        ' Accept a full path but verify.
        Dim outFull As String = outFullPath
        ' A relative output path is resolved against the input's folder before the same-folder
        ' check.
        If Not System.IO.Path.IsPathRooted(outFull) Then
            outFull = System.IO.Path.Combine(dir, outFullPath)
        End If
        Dim outFilename As String = System.IO.Path.GetFileName(outFull)
        If Not System.String.Equals(System.IO.Path.GetDirectoryName(outFull),
                                    dir, System.StringComparison.OrdinalIgnoreCase) Then
            Throw New System.InvalidOperationException(
                "SWarp output must be in the same folder as the input for bare-filename mode.")
        End If

        ' Stage the .head template into the input folder as <outputBase>.head.
        Dim stagedHeadName As String = System.IO.Path.GetFileNameWithoutExtension(outFilename) & ".head"
        Dim stagedHeadPath As String = System.IO.Path.Combine(dir, stagedHeadName)
        ' The staged copy overwrites any earlier <outputBase>.head. A rerun for the same
        ' output therefore always uses the current template.
        System.IO.File.Copy(headTemplateFullPath, stagedHeadPath, True)

        Dim args As String =
            """" & inFilename & """" &
            " -COMBINE Y -RESAMPLE Y -RESAMPLING_TYPE LANCZOS3" &
            " -SUBTRACT_BACK N -WRITE_XML N" &
            " -IMAGEOUT_NAME """ & outFilename & """"

        Dim psi As New ProcessStartInfo() With {
            .FileName = swarpExePath,
            .Arguments = args,
            .UseShellExecute = False,
            .CreateNoWindow = True,
            .RedirectStandardOutput = True,
            .RedirectStandardError = True,
            .WorkingDirectory = dir
        }

        Using p As New Process()
            p.StartInfo = psi
            Dim sbOut As New System.Text.StringBuilder()
            Dim sbErr As New System.Text.StringBuilder()
            AddHandler p.OutputDataReceived,
                Sub(s, e)
                    If e.Data IsNot Nothing Then sbOut.AppendLine(e.Data)
                End Sub
            AddHandler p.ErrorDataReceived,
                Sub(s, e)
                    If e.Data IsNot Nothing Then sbErr.AppendLine(e.Data)
                End Sub
            ' Both redirected streams are drained asynchronously, so the child cannot stall on
            ' a full output pipe.
            p.Start()
            p.BeginOutputReadLine()
            p.BeginErrorReadLine()
            ' WaitForExit without a timeout also waits for the async output handlers to
            ' finish. sbErr is therefore complete when the error message is built.
            p.WaitForExit()
            If p.ExitCode <> 0 Then
                Throw New Exception(
                    "SWarp failed (exit " & p.ExitCode & ") on " & inFilename & vbCrLf & sbErr.ToString())
            End If
        End Using
    End Sub


    ' =========================================================================
    ' HOTPANTS wrapper (bare-filename mode)
    ' =========================================================================
    '   -inim = science, -tmplim = template, -outim = difference image,
    '   -oni = per-pixel noise image. All files are passed as bare filenames;
    '   WorkingDirectory is set to the folder holding the inputs, and the
    '   inputs and the output must live there.
    ' =========================================================================
    Private Shared Sub RunHotpants(hotpantsExePath As String,
                                   sciFullPath As String,
                                   refFullPath As String,
                                   outFullPath As String,
                                   NoiseFullPath As String,
                                   gainSci As Double,
                                   rnSci As Double,
                                   gainRef As Double,
                                   rnRef As Double,
                                   satSci As Double,
                                   satRef As Double)
        Dim sciIn As String = System.IO.Path.GetFullPath(sciFullPath)
        Dim refIn As String = System.IO.Path.GetFullPath(refFullPath)
        If Not System.IO.File.Exists(sciIn) Then
            Throw New FileNotFoundException("HOTPANTS science image not found: " & sciIn)
        End If
        If Not System.IO.File.Exists(refIn) Then
            Throw New FileNotFoundException("HOTPANTS template image not found: " & refIn)
        End If


        ' Filenames only; WorkingDirectory is sciDir.
        Dim outIm As String = System.IO.Path.GetFileName(outFullPath)
        ' The noise image is always written into sciDir with a .fit extension, whatever folder
        ' or extension NoiseFullPath carries. For example, "diff_noise.fits" becomes
        ' "diff_noise.fit".
        Dim outNoise As String = System.IO.Path.GetFileNameWithoutExtension(NoiseFullPath) & ".fit"
        Dim sciDir As String = System.IO.Path.GetDirectoryName(sciIn)
        Dim sciFile As String = System.IO.Path.GetFileName(sciIn)
        Dim refFile As String = System.IO.Path.GetFileName(refIn)

        ' All files MUST share a folder in bare-filename mode.
        If Not System.String.Equals(System.IO.Path.GetDirectoryName(refIn), sciDir,
                                    System.StringComparison.OrdinalIgnoreCase) Then
            Throw New System.InvalidOperationException(
                "HOTPANTS inputs are in different folders; bare-filename mode needs both in one folder." & vbCrLf &
                "science: " & sciDir & vbCrLf &
                "template: " & System.IO.Path.GetDirectoryName(refIn))
        End If
        Dim outFullResolved As String = outFullPath
        If Not System.IO.Path.IsPathRooted(outFullResolved) Then
            outFullResolved = System.IO.Path.Combine(sciDir, outFullPath)
        End If
        If Not System.String.Equals(System.IO.Path.GetDirectoryName(outFullResolved), sciDir,
                                    System.StringComparison.OrdinalIgnoreCase) Then
            Throw New System.InvalidOperationException(
                "HOTPANTS output folder differs from input folder; bare-filename mode needs them together." & vbCrLf &
                "inputs: " & sciDir & vbCrLf &
                "output: " & System.IO.Path.GetDirectoryName(outFullResolved))
        End If

        ' Invariant culture keeps '.' as the decimal separator on any locale, so 1.5 never
        ' reaches HOTPANTS as "1,5".
        Dim inv As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture

        ' Gain, read noise and upper valid level for each image; lower valid
        ' level 1, normalisation to the science image (-n i), kernel order 2,
        ' background order 1, verbosity 1.
        Dim hotpantsArgs As String =
            "-inim """ & sciFile & """ -tmplim """ & refFile & """ -outim """ & outIm & """" &
            " -oni """ & outNoise & """" &
            " -ig " & gainSci.ToString(inv) & " -ir " & rnSci.ToString(inv) &
            " -tg " & gainRef.ToString(inv) & " -tr " & rnRef.ToString(inv) &
            " -iu " & satSci.ToString(inv) & " -tu " & satRef.ToString(inv) &
            " -il 1 -tl 1 -n i" &
            " -ko 2" &
            " -bgo 1" &
            " -v 1"

        Dim psi As New ProcessStartInfo() With {
            .FileName = hotpantsExePath,
            .Arguments = hotpantsArgs,
            .UseShellExecute = False,
            .CreateNoWindow = True,
            .RedirectStandardOutput = True,
            .RedirectStandardError = True,
            .WorkingDirectory = sciDir
        }

        Using p As New Process()
            p.StartInfo = psi
            Dim sbOut As New System.Text.StringBuilder()
            Dim sbErr As New System.Text.StringBuilder()
            AddHandler p.OutputDataReceived,
                Sub(s, e)
                    If e.Data IsNot Nothing Then sbOut.AppendLine(e.Data)
                End Sub
            AddHandler p.ErrorDataReceived,
                Sub(s, e)
                    If e.Data IsNot Nothing Then sbErr.AppendLine(e.Data)
                End Sub
            p.Start()
            p.BeginOutputReadLine()
            p.BeginErrorReadLine()
            p.WaitForExit()
            If p.ExitCode <> 0 Then
                Throw New Exception(
                    "HOTPANTS failed (exit " & p.ExitCode & ")" & vbCrLf & sbErr.ToString() & vbCrLf & sbOut.ToString())
            End If
        End Using
    End Sub

    ' =========================================================================
    ' Pixel-scale helpers
    ' =========================================================================
    ' Derive the image scale (arcsec/pixel) from the FITS header CD matrix
    ' (in degrees): scale_arcsec = sqrt(|det(CD)|) * 3600.
    Private Shared Function ImageScaleFromHeader(h As FITSHeader) As Double
        Dim cd11 As Double = CDbl(h.GetKeyValue("CD1_1"))
        Dim cd12 As Double = CDbl(h.GetKeyValue("CD1_2"))
        Dim cd21 As Double = CDbl(h.GetKeyValue("CD2_1"))
        Dim cd22 As Double = CDbl(h.GetKeyValue("CD2_2"))
        Return ImageScaleFromCD(cd11, cd12, cd21, cd22)
    End Function

    Private Shared Function ImageScaleFromCD(cd11 As Double, cd12 As Double,
                                             cd21 As Double, cd22 As Double) As Double
        ' Abs ignores the sign of the determinant, which is negative for a flipped axis. For
        ' example, CD1_1 = -2.78e-4, CD2_2 = 2.78e-4 and zero cross terms give det -7.73e-8,
        ' then sqrt 2.78e-4 deg, which is about 1.0 arcsec/pixel.
        Dim detCd As Double = cd11 * cd22 - cd12 * cd21
        Return Math.Sqrt(Math.Abs(detCd)) * 3600.0
    End Function

    ' Copies the primary header of a FITS file into a SWarp .head file.
    ' PV1_*/PV2_* distortion terms are dropped and CTYPE1/CTYPE2 are rewritten
    ' as plain TAN, so the output grid is linear. COMMENT, HISTORY, PHOTOMSW,
    ' CALSTAT, CCVALS1, CCVALS2 and DATE cards are not copied.
    Private Shared Sub WriteFitsHeaderToHeadFile(inputFitsPath As String, outputHeadPath As String)

        Const FITS_BLOCK_SIZE As Integer = 2880
        Const FITS_CARD_SIZE As Integer = 80
        ' A FITS header block holds 2880 / 80 = 36 cards.
        Const CARDS_PER_BLOCK As Integer = FITS_BLOCK_SIZE \ FITS_CARD_SIZE  ' 36

        Dim XStr As String

        Using fs As New System.IO.FileStream(inputFitsPath,
                                             System.IO.FileMode.Open, System.IO.FileAccess.Read)
            Using sw As New System.IO.StreamWriter(
                    outputHeadPath, False, System.Text.Encoding.ASCII)
                Dim block(FITS_BLOCK_SIZE - 1) As Byte
                Dim foundEnd As Boolean = False

                ' The loop stops at the END card or at the first read shorter than a full
                ' block. A closing END card is written afterwards in either case.
                While Not foundEnd AndAlso fs.Read(block, 0, FITS_BLOCK_SIZE) = FITS_BLOCK_SIZE
                    XStr = System.Text.Encoding.ASCII.GetString(block)

                    For i As Integer = 0 To CARDS_PER_BLOCK - 1
                        Dim card As String = XStr.Substring(i * FITS_CARD_SIZE, FITS_CARD_SIZE)
                        ' The keyword is columns 1-8, trimmed and upper-cased. A bare "END"
                        ' card therefore matches here.
                        Dim keyword As String = card.Substring(0, Math.Min(8, card.Length)).Trim().ToUpperInvariant()

                        If keyword = "END" Then
                            foundEnd = True
                            Exit For
                        End If

                        If keyword.StartsWith("PV1_") OrElse keyword.StartsWith("PV2_") Then
                            ' Distortion terms are dropped so the WCS is linear.
                        ElseIf keyword = "CTYPE1" Then
                            sw.WriteLine(FitsStringCard("CTYPE1", "RA---TAN", "linear TAN output grid"))
                        ElseIf keyword = "CTYPE2" Then
                            sw.WriteLine(FitsStringCard("CTYPE2", "DEC--TAN", "linear TAN output grid"))
                        Else
                            Select Case keyword
                                ' DATE is matched exactly, so cards such as DATE-OBS are still
                                ' copied.
                                Case "COMMENT", "HISTORY", "PHOTOMSW", "CALSTAT", "CCVALS1", "CCVALS2", "DATE"
                                    ' Skip this card, do not write it to the .head file
                                Case Else
                                    sw.WriteLine(card)
                            End Select
                        End If
                    Next
                End While

                sw.WriteLine("END".PadRight(FITS_CARD_SIZE))
            End Using
        End Using
    End Sub

    ' FITS card format helper: 8-char keyword + '= ' + quoted value padded to
    ' 20 chars + ' / ' + comment, cut or padded to 80 chars.
    Private Shared Function FitsStringCard(keyword As String,
                                           value As String,
                                           comment As String) As String
        ' For example, ("CTYPE1", "RA---TAN", c) gives "CTYPE1  = 'RA---TAN'" followed by
        ' padding, so " / " starts at column 31 and the card is padded to 80 chars.
        Dim kw As String = keyword.PadRight(8).Substring(0, 8)
        ' The value is padded to at least 8 characters inside the quotes, as FITS string
        ' values require.
        Dim val As String = "'" & value.PadRight(8) & "'"
        Dim card As String = kw & "= " & val.PadRight(20) & " / " & comment
        If card.Length > 80 Then card = card.Substring(0, 80)
        Return card.PadRight(80)
    End Function

    ' Pure CRPIX translation: shift CRPIX1/CRPIX2 by the given pixel offsets
    ' without touching the linear transform or CRVAL, and rewrite the file.
    Private Shared Sub ShiftCrpix(pvFitsPath As String,
                                  dxPix As Double,
                                  dyPix As Double)
        Dim f As New FitsFile(False)
        Dim ErrTxt As String = ""
        f.LoadFile(pvFitsPath, False, ErrTxt, True, False)
        Dim h As FITSHeader = f.MyFitsImage.Header
        ' The new CRPIX is the old CRPIX plus the measured offset. For example, 1024.5 + 0.3
        ' gives 1024.8. CD and CRVAL are left unchanged.
        Dim crpix1 As Double = CDbl(h.GetKeyValue("CRPIX1")) + dxPix
        Dim crpix2 As Double = CDbl(h.GetKeyValue("CRPIX2")) + dyPix
        ' Written with invariant culture so the header value uses '.' on any locale.
        h.SetKey("CRPIX1", crpix1.ToString(System.Globalization.CultureInfo.InvariantCulture), "", False, -1)
        h.SetKey("CRPIX2", crpix2.ToString(System.Globalization.CultureInfo.InvariantCulture), "", False, -1)

        ' Rewrite the same file in place.
        Call Base.FitsImage_WriteImage(PhotoRT.PM, f.MyFitsImage, 0, pvFitsPath)
    End Sub

    ''' <summary>
    ''' Build a per-pixel significance image: diff_significance = diff / noise.
    ''' It normalises the HOTPANTS difference by the per-pixel noise image, so
    ''' every pixel holds how many sigmas its signal lies above background.
    ''' Pixels where the noise is not positive or either value is NaN are 0.
    ''' </summary>
    ''' <param name="diffPath">HOTPANTS output difference image.</param>
    ''' <param name="noisePath">HOTPANTS per-pixel noise image (-oni).</param>
    ''' <param name="outSigPath">Output significance image path (may be same as
    ''' <paramref name="diffPath"/> to overwrite in place).</param>
    Public Shared Sub BuildSignificanceMap(diffPath As String,
                                           noisePath As String,
                                           outSigPath As String)
        Dim diff As New FitsFile(False)
        Dim noise As New FitsFile(False)
        Dim ErrTxt As String = ""
        diff.LoadFile(diffPath, False, ErrTxt, True, False)
        noise.LoadFile(noisePath, False, ErrTxt, True, False)

        Dim Image As Double(,) = diff.MyFitsImage.Image
        Dim noiseImage As Double(,) = noise.MyFitsImage.Image


        Dim preI As Integer = Image.GetLength(0)
        Dim prevJ As Integer = Image.GetLength(1)
        ' The noise image is indexed with the diff image's bounds, so both files must have the
        ' same dimensions.
        Dim sigImage(preI - 1, prevJ - 1) As Double

        ' Each x row is written by exactly one iteration and the source arrays are only read,
        ' so the parallel loop needs no locking.
        Parallel.For(0, preI, Sub(x)
                                  For y As Integer = 0 To prevJ - 1
                                      Dim noiseValue As Double = noiseImage(x, y)
                                      ' For example, diff 25 and noise 5 give 5.0. Noise of 0,
                                      ' a negative noise value, or NaN in either image gives
                                      ' 0.
                                      If noiseValue > 0 AndAlso Not Double.IsNaN(noiseValue) AndAlso Not Double.IsNaN(Image(x, y)) Then
                                          sigImage(x, y) = Image(x, y) / noiseValue
                                      Else
                                          sigImage(x, y) = 0.0 ' Set to zero where noise is zero or NaN
                                      End If
                                  Next
                              End Sub)

        diff.MyFitsImage.SetImage(sigImage, True, True)


        ' Written as BITPIX -32, 32-bit IEEE float, so fractional significances are kept.
        Base.FitsImage_WriteImage(PhotoRT.PM, diff.MyFitsImage, -32, outSigPath)
    End Sub

End Class
