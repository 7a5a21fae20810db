Option Compare Text

Imports System.IO
Imports System.Text

Public Class DetectTransients
    Public referenceFitsPath As String
    Public scienceFitsPath As String
    Public warpedScienceFitsPath As String
    Public subtractedScienceFitsPath As String
    Public mReferenceFits As FitsFile
    Public mScienceFits As FitsFile
    Public mScienceWarpedFits As FitsFile
    Private swarpExePath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Discovery", "pWarp", "swarp.exe")
    Public ErrorMessage As String = ""

#Region "Swarp Code"
    Public Function WarpImage() As Boolean
        Try
            ' Start Swarp process
            ErrorMessage = RunSwarp()
            ' An empty string from RunSwarp is the only success signal.
            If ErrorMessage = "" Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ErrorMessage = "Unknown error while warping science images"
            Return False
        End Try
    End Function
    Private Function RunSwarp() As String
        Dim workingFolder As String = Path.GetDirectoryName(scienceFitsPath)
        Dim tempScience As String = "_temp_align_sci.fits"
        Dim tempOutput As String = "_temp_align_out.fits"
        Dim tempHead As String = "_temp_align_out.head"
        Dim fullTempScience As String = Path.Combine(workingFolder, tempScience)
        Dim fullTempOutput As String = Path.Combine(workingFolder, tempOutput)
        ' The .head file shares the base name of the IMAGEOUT_NAME output, so swarp takes the
        ' reference header as the output grid. Renaming one without the other loses the alignment
        ' to the reference.
        Dim fullTempHead As String = Path.Combine(workingFolder, tempHead)
        Dim scienceFileNameWithoutExt As String = Path.GetFileNameWithoutExtension(scienceFitsPath)
        Dim scienceExt As String = Path.GetExtension(scienceFitsPath)
        ' For example, "m31.fits" becomes "m31_warped.fits" in the same folder.
        Dim warpedOutput As String = Path.Combine(workingFolder, scienceFileNameWithoutExt & "_warped" & scienceExt)

        ' Clean up if re-running


        If File.Exists(fullTempScience) Then File.Delete(fullTempScience)
        ' Temp names are fixed, so files left by an earlier run in the same folder are removed
        ' first. The warped target must be gone before File.Move, which throws if the destination
        ' exists.
        If File.Exists(fullTempOutput) Then File.Delete(fullTempOutput)
        If File.Exists(fullTempHead) Then File.Delete(fullTempHead)
        If File.Exists(warpedOutput) Then File.Delete(warpedOutput)

        Dim errorMsg As String = String.Empty
        Dim success As Boolean = False

        Try
            ' Step 1: extract the header from template and write to temporary head file
            WriteFitsHeaderToHeadFile(referenceFitsPath, fullTempHead)

            ' Step 2: copy science image next to head so that swarp can find 
            ' the wcs info from temp head file
            File.Copy(scienceFitsPath, fullTempScience, True)

            ' Step 3: Construct Swarp command with normalized paths and required options
            Dim arguments As String = String.Format("{0} -IMAGEOUT_NAME {1} -COMBINE Y -RESAMPLE Y -RESAMPLING_TYPE LANCZOS2 -BLANK_BADPIXELS Y", tempScience, tempOutput)

            Dim psi As New ProcessStartInfo()
            psi.FileName = swarpExePath
            psi.Arguments = arguments
            psi.WorkingDirectory = workingFolder
            psi.UseShellExecute = False
            psi.CreateNoWindow = True
            psi.RedirectStandardOutput = True
            psi.RedirectStandardError = True

            ' Start the Swarp process and wait for it to complete
            Using proc As Process = Process.Start(psi)
                Dim output As String = proc.StandardOutput.ReadToEnd()
                Dim [error] As String = proc.StandardError.ReadToEnd()

                proc.WaitForExit()

                ' Stderr text is preferred for the message; stdout is used only when stderr is
                ' blank.
                If proc.ExitCode <> 0 Then
                    If Not String.IsNullOrWhiteSpace([error]) Then
                        errorMsg = [error].Trim()
                    Else
                        errorMsg = "Warp error: " & output.Trim()
                    End If
                Else
                    success = True
                End If
            End Using

        Catch ex As Exception
            errorMsg = "Warp execution error: " & ex.Message
        Finally
            ' Move warped output to final destination if successful
            If File.Exists(fullTempOutput) AndAlso success Then
                Try
                    File.Move(fullTempOutput, warpedOutput)
                Catch ex As Exception
                    ' Appending here makes the message non-empty, so WarpImage returns False even
                    ' though swarp itself succeeded.
                    errorMsg &= " Failed to save warped file: " & ex.Message
                End Try
            Else
                File.Delete(fullTempScience)
            End If

            ' Cleanup extra files
            If File.Exists(fullTempHead) Then File.Delete(fullTempHead)
            If File.Exists(fullTempScience) Then File.Delete(fullTempScience)

            ' These side files are written by swarp into the working folder and are removed on
            ' every run.
            Dim swarpXmlPath As String = Path.Combine(workingFolder, "swarp.xml")
            If File.Exists(swarpXmlPath) Then File.Delete(swarpXmlPath)

            Dim swarpweight As String = Path.Combine(workingFolder, "coadd.weight.fits")
            If File.Exists(swarpweight) Then File.Delete(swarpweight)
        End Try

        Return errorMsg
    End Function
    Private Sub WriteFitsHeaderToHeadFile(ByVal inputFitsPath As String, ByVal outputHeadPath As String)
        Using fitsStream As New FileStream(inputFitsPath, FileMode.Open, FileAccess.Read)
            Using headStream As New StreamWriter(outputHeadPath, False, System.Text.Encoding.ASCII)

                Dim buffer(2879) As Byte ' FITS Header block is 2880 bytes
                Dim headerEndReached As Boolean = False

                ' Read is called before headerEndReached is tested. The loop ends on a short read,
                ' such as a partial trailing block, or after the block holding END.
                While fitsStream.Read(buffer, 0, buffer.Length) = 2880 AndAlso Not headerEndReached
                    Dim headerBlock As String = System.Text.Encoding.ASCII.GetString(buffer)

                    ' 36 cards of 80 bytes fill one block: 36 × 80 = 2880.
                    For i As Integer = 0 To 35 ' 36 cards per 2880-byte block
                        Dim card As String = headerBlock.Substring(i * 80, 80)

                        ' Trim leading spaces
                        Dim cardTrimmed As String = card.TrimStart()

                        ' Skip unwanted keywords (optional: only if line starts with them)
                        If cardTrimmed.StartsWith("COMMENT") OrElse cardTrimmed.StartsWith("HISTORY") Then
                            Continue For ' Skip this line
                        End If

                        ' Write the card to header file
                        headStream.WriteLine(card)

                        ' Stop at END card
                        If card.StartsWith("END ") OrElse card.Trim = "END" Then
                            headerEndReached = True
                            Exit For
                        End If
                    Next
                End While
            End Using
        End Using
    End Sub
#End Region
#Region "Execute HotPants"
    ''' <summary>
    ''' Missing input images throw FileNotFoundException. Every other failure returns False with the
    ''' reason in ErrorMessage.
    ''' </summary>
    Public Function SubtractImages(ByVal KernelRadius As Integer, ByVal SpatialOrder As Integer, ByVal BackgroundOrder As Integer) As Boolean
        ' ----------------------------
        ' STEP 1 Preflight validation
        ' ----------------------------
        ' HotPants version 5.2.1 cannot work with an unwarped Science image. It does not know how to align template and
        ' the science images. All other parameters can be optimized to produce the best subtracted image.
        Dim SciEgain As Double
        Dim RefEgain As Double
        If Not File.Exists(warpedScienceFitsPath) Then
            Throw New FileNotFoundException("Science image not found.", warpedScienceFitsPath)
        End If
        If Not File.Exists(referenceFitsPath) Then
            Throw New FileNotFoundException("Template image not found.", referenceFitsPath)
        End If
        ' Radii below 2 are raised to 2, so an input of 1 runs with -r 2.
        If KernelRadius < 2 Then
            KernelRadius = 2
        End If
        ' ----------------------------
        ' STEP 2: Locate hotpants.exe
        ' ----------------------------

        Dim DiscoveryFolder As String = AppDomain.CurrentDomain.BaseDirectory
        Dim HotPantsExePath As String = Path.Combine(DiscoveryFolder, "hotpants.exe")

        If Not File.Exists(HotPantsExePath) Then
            ErrorMessage = "The HOTPANTS engine (hotpants.exe) was not found in the application directory. Please ensure it is included in the installation."
            Return False
        End If

        ' ----------------------------
        ' STEP 3: Prepare output path
        ' ----------------------------

        Dim outputDir As String = Path.GetDirectoryName(subtractedScienceFitsPath)
        If Not Directory.Exists(outputDir) Then
            Directory.CreateDirectory(outputDir)
        End If

        ' Removing the old output lets the final File.Exists reflect this run only.
        If File.Exists(subtractedScienceFitsPath) Then File.Delete(subtractedScienceFitsPath)

        ' ----------------------------
        ' STEP 3: Compute percentiles
        ' ----------------------------
        If mReferenceFits Is Nothing Then
            mReferenceFits = New FitsFile(False)
            mReferenceFits.PM = PhotoRT.PM
            If Not mReferenceFits.LoadFile(referenceFitsPath, False, ErrorMessage, True, False) Then Return False
        End If
        Dim SciMin As Double = mReferenceFits.MyFitsImage.Min
        Dim SciMax As Double = mReferenceFits.MyFitsImage.Max
        mScienceWarpedFits = New FitsFile(False)
        mScienceWarpedFits.PM = PhotoRT.PM
        If Not mScienceWarpedFits.LoadFile(warpedScienceFitsPath, False, ErrorMessage, True, False) Then
            Return False
        End If
        Dim TempMin As Double = mScienceWarpedFits.MyFitsImage.Min
        Dim TempMax As Double = mScienceWarpedFits.MyFitsImage.Max
        Dim Imin As Double = TempMin
        ' Upper limits are fixed at 40000 for both images. Lower limits come from the loaded
        ' minima: -il gets the warped science minimum and -tl gets the reference minimum, as the
        ' variables stand.
        Dim Imax As Double = 40000
        Dim Tmin As Double = SciMin
        Dim Tmax As Double = 40000
        mReferenceFits.EgainD(RefEgain)
        mScienceWarpedFits.EgainD(SciEgain)

        ' ---------------------------
        ' STEP 5: Define HotPants Arguments
        ' ----------------------------
        Dim hotPantsArgs As String =
        $"-inim ""{warpedScienceFitsPath}"" " &
        $"-tmplim ""{referenceFitsPath}"" " &
        $"-outim ""{subtractedScienceFitsPath}"" " &
        $"-ig {SciEgain} -tg {RefEgain} " &
        $"-r {KernelRadius} " &
        $"-ko {SpatialOrder} " &
        $"-bgo {BackgroundOrder} " &
        $"-tu {Tmax:F1} " &
        $"-iu {Imax:F1} " &
        $"-il {Imin:F1} " &
        $"-tl {Tmin:F1} " &
        "-nsx 5 -nsY 5 -c i"

        ' ----------------------------
        ' STEP 5: Run HotPants
        ' ----------------------------

        Dim psi As New ProcessStartInfo()
        psi.FileName = HotPantsExePath
        psi.Arguments = hotPantsArgs
        psi.UseShellExecute = False
        psi.CreateNoWindow = True
        psi.RedirectStandardError = True
        psi.RedirectStandardOutput = True

        ' StringBuilders to capture output lines for logging or future inspection
        Dim outputLog As New System.Text.StringBuilder()
        Dim errorLog As New System.Text.StringBuilder()

        ' System.Diagnostics.Process uses events to handle continuous output capture and prevent blocking. 
        ' This is not threading—it’s event- driven and matches how the PROCESS object is designed to work.
        ' For short - running, verbose command - line tools like HOTPANTS, RedirectStandardOutput = True and
        ' capturing output line-by-line does not require threading.But it does require asynchronous output handling 
        ' to prevent deadlocks or missing output.Why Async Output Handling Is Required To prevent buffer overflow 
        ' and blocking, especially with verbose output, the engine's standard output (and error) streams must be 
        ' read as soon as they arrive, not after the process closes those streams.Otherwise, the process may appear 
        ' to hang if its output buffer fills up before you've had a chance to read it. Identifying the location of 
        ' errors during the execution of hotpants.exe is critical to optimimize performance.
        Try
            Using proc As New Process()
                proc.StartInfo = psi

                ' Capture both stdout and stderr asynchronously (since HotPants is verbose and chatty)
                AddHandler proc.OutputDataReceived, Sub(sender As Object, e As DataReceivedEventArgs)
                                                        If Not String.IsNullOrEmpty(e.Data) Then outputLog.AppendLine(e.Data)
                                                    End Sub
                AddHandler proc.ErrorDataReceived, Sub(sender As Object, e As DataReceivedEventArgs)
                                                       If Not String.IsNullOrEmpty(e.Data) Then errorLog.AppendLine(e.Data)
                                                   End Sub

                ' Start the HotPants process and begin reading output
                proc.Start()
                proc.BeginOutputReadLine()
                proc.BeginErrorReadLine()

                ' Wait up to 30 seconds for HotPants to complete
                Dim exited As Boolean = proc.WaitForExit(30000)

                ' If exited = False, it means the 30-second timeout was reached.
                If Not exited Then
                    ' Process failed to exit within the expected time
                    proc.Kill()  ' Force terminate the process to avoid orphaned PROCESS
                    ' Returning inside Using still disposes the process.
                    ErrorMessage = "HOTPANTS engine timed out after 30 seconds."
                    Return False
                ElseIf proc.ExitCode <> 0 Then
                    ' Process exited, but with an error code → failure
                    proc.WaitForExit()
                    ErrorMessage = "HOTPANTS failed: " & errorLog.ToString()
                    Return False
                End If

                ' If exit code = 0 and exited = True, then success → continue
            End Using

            ' Exit code 0 alone is not success; the subtracted file must also exist.
            Return File.Exists(subtractedScienceFitsPath)

        Catch ex As Exception
            ErrorMessage = "Error in SubtractImages: " & ex.Message
            Return False
        End Try
    End Function
#End Region
End Class
