' Splits one color FITS image into three single-channel FITS files, one each for red, green and
' blue, named with _TR, _TG and _TB suffixes and written to three given folders.
' SplitColorFitsFile is the entry point. It opens the file with nom.tam.fits and checks NAXIS. A
' three-axis image already holds separate color planes, which are scaled by BSCALE/BZERO and saved
' with a copied header. Any other image is treated as a raw Bayer mosaic: it is reopened through
' MyFITS, its pattern is resolved from the constructor, the MainLevel setting or a guess, and one
' of three extractors fills channel arrays that the save helpers write with adjusted headers. The
' reader, the HDU, the mosaic image and the log path are kept in fields shared between these
' steps, so the split methods only work after SplitColorFitsFile has set them; failures are
' appended to the log file and reported as False.
Option Compare Text
Imports System.IO
Imports nom.tam.fits
Public Class FitsColorConverter
    ''' <summary>
    ''' Path of the source color FITS file; both constructors set it, and every log message and
    ''' output file name is derived from it.
    ''' </summary>
    Dim mColorFitsFilePath As String
    ''' <summary>
    ''' MyFITS image opened by SplitBayerPatternColorImage; it supplies pixels and the header copied
    ''' by the save helpers, and SaveFITSBayerPattern_int reads BITPIX from this field rather than
    ''' from its parameters.
    ''' </summary>
    Dim mBayerFitsImage As MyFITS.FITSImage
    ''' <summary>
    ''' nom.tam.fits reader opened by SplitColorFitsFile. The Bayer path closes it before reopening
    ''' the file through MyFITS, the true-color path closes it after taking the pixel kernel, and
    ''' the Catch in SplitColorFitsFile closes it on failure.
    ''' </summary>
    Dim mTrueColorFitsImage As Fits
    ''' <summary>
    ''' First HDU of that reader; its header supplies NAXIS, the dimensions, BSCALE and BZERO for
    ''' the true-color path, and every card that SaveFITSTrueColor copies.
    ''' </summary>
    Dim mTrueColorFitsImageHDU As ImageHDU
    Public ErrorMessage As String
    ''' <summary>
    ''' Log file path stored by SplitColorFitsFile, so that the save helpers, which take no log
    ''' parameter, can still append their failure messages.
    ''' </summary>
    Private mSplitLogFile As String
    ''' <summary>
    ''' Pattern name such as RGGB. It is filled by the first constructor or from MainLevel.BayerPat;
    ''' when it is Nothing or empty, DetermineBayerPattern guesses the pattern from the pixels
    ''' instead.
    ''' </summary>
    Private mBayerPattern As String
    ''' <summary>
    ''' Progress bar driven by SplitTrueColorImage. Only the second constructor can set it, and the
    ''' true-color path uses it without checking, so that path needs a bar that is not Nothing.
    ''' </summary>
    Private SplitMinor_PB As ProgressBar

    ''' <summary>
    ''' The letters name the 2x2 cell colors read row by row from the top left; RGGB means red then
    ''' green on the first row and green then blue on the second. Value 0 is also what
    ''' BayerPatternFromString returns for a name it does not recognise.
    ''' </summary>
    Public Enum BayerPattern
        RGGB = 0
        BGGR = 1
        GBRG = 2
        GRBG = 3
    End Enum

    ''' <summary>
    ''' Fixes the Bayer pattern up front, so the mosaic path uses it instead of guessing, unless
    ''' MainLevel.BayerPat replaces it. SplitMinor_PB stays Nothing with this constructor.
    ''' </summary>
    Public Sub New(mFitsFile As String, PatternS As String)

        mColorFitsFilePath = mFitsFile
        mBayerPattern = PatternS

    End Sub

    ''' <summary>
    ''' Leaves mBayerPattern Nothing, which DetermineBayerPattern treats like an empty string, so
    ''' the pattern is guessed from the pixel data.
    ''' </summary>
    Public Sub New(mFitsFile As String, Optional ByVal mSplitMinor_PB As ProgressBar = Nothing)

        mColorFitsFilePath = mFitsFile
        SplitMinor_PB = mSplitMinor_PB

    End Sub
    ''' <summary>
    ''' Maps a pattern name to the enum; ToUpper together with Option Compare Text makes the match
    ''' case-insensitive. A Nothing argument throws on ToUpper. A name that matches no case falls
    ''' off the end, so the function returns the default value 0, which is RGGB.
    ''' </summary>
    Public Function BayerPatternFromString(BayerPatStr As String) As BayerPattern

        Select Case BayerPatStr.ToUpper()
            Case "RGGB"
                Return BayerPattern.RGGB
            Case "BGGR"
                Return BayerPattern.BGGR
            Case "GBRG"
                Return BayerPattern.GBRG
            Case "GRBG"
                Return BayerPattern.GRBG
        End Select


    End Function
    Public Function DetermineBayerPattern(imageData As Double(,)) As BayerPattern


        ' In VB, comparing Nothing with an empty string gives True, so an unset pattern also takes
        ' the guessing branch.
        If mBayerPattern <> "" Then
            Return BayerPatternFromString(mBayerPattern)
        Else
            ' The detector returns a name string, which goes through the same mapping, so a name
            ' outside the four cases also ends up as RGGB.
            Return BayerPatternFromString(BayerPatternDetector.GuessBayerPattern(imageData))
        End If

    End Function
    ''' <summary>
    ''' Returns True once the chosen path has finished. The three folder arguments receive the _TR,
    ''' _TG and _TB files, SplitLogFile receives a line for each problem, and BayerExtractorMethod
    ''' matters only for mosaic images.
    ''' </summary>
    Public Function SplitColorFitsFile(TRfilePath As String, TGfilePath As String, TBfilePath As String, BayerExtractorMethod As String, SplitLogFile As String) As Boolean

        Try

            Dim isThisTrueColor As Boolean = False

            ' Stored before either path runs, so that save helpers with no log parameter can still
            ' write to the same log.
            mSplitLogFile = SplitLogFile

            ' Open the FITS file
            mTrueColorFitsImage = New Fits(mColorFitsFilePath)
            ' CType throws if the first HDU is not an ImageHDU; that exception lands in the Catch
            ' below, and the call returns False without a log entry.
            mTrueColorFitsImageHDU = CType(mTrueColorFitsImage.ReadHDU(), ImageHDU)
            ' GetIntValue returns -1 when NAXIS is absent. Like any value other than 3, that sends
            ' the file down the mosaic path.
            Dim headerCPX As Integer = mTrueColorFitsImageHDU.Header.GetIntValue("NAXIS", -1)
            ' Three axes mean the colors are already separate planes counted by NAXIS3; a two-axis
            ' image is treated as one mosaic plane that has to be split by an extractor.
            isThisTrueColor = (headerCPX = 3)

            If isThisTrueColor Then
                ' The open reader is passed on because SplitTrueColorImage takes the kernel from
                ' it and closes it itself.
                Return SplitTrueColorImage(mTrueColorFitsImage, TRfilePath, TGfilePath, TBfilePath, SplitLogFile)
            Else
                ' The mosaic path receives only folders, the method name and the log; it reopens
                ' the file itself from mColorFitsFilePath.
                Return SplitBayerPatternColorImage(TRfilePath, TGfilePath, TBfilePath, BayerExtractorMethod, SplitLogFile)
            End If
        Catch ex As Exception
            ' Releases the reader on any exception that reaches here, then reports failure without
            ' adding a log line.
            If IsSomething(mTrueColorFitsImage) Then mTrueColorFitsImage.Close()
            Return False
        End Try
    End Function

    Private Function SplitBayerPatternColorImage(TRfilePath As String, TGfilePath As String, TBfilePath As String, BayerExtractorMethod As String, SplitLogFile As String) As Boolean

        Try

            ' Open the FITS file
            Try
                ' The nom.tam.fits reader opened by SplitColorFitsFile is closed before the same
                ' file is reopened through MyFITS, so this method depends on that call having run
                ' first. A failure in either the close or the open is logged as a file that cannot
                ' be opened.
                mTrueColorFitsImage.Close()
                mBayerFitsImage = New MyFITS.FITSImage(mColorFitsFilePath, Nothing, True, True, True, True)
            Catch ex As Exception
                File.AppendAllText(SplitLogFile, "Can not open FITS file: " + mColorFitsFilePath + vbCrLf)
                Return False
            End Try

            ' A header without BAYERPAT falls back to the program-wide MainLevel.BayerPat, which
            ' then overrides any pattern given to the constructor. When the header does carry
            ' BAYERPAT, mBayerPattern is left as it was and the header value is not read here.
            If mBayerFitsImage.Header.GetKeyValue("BAYERPAT") = "" And PhotoRT.PM.MainLevel.BayerPat <> "" Then
                mBayerPattern = PhotoRT.PM.MainLevel.BayerPat
            End If

            ' With neither a header pattern nor a global one, the image is not treated as a mosaic
            ' and nothing is written.
            If mBayerFitsImage.Header.GetKeyValue("BAYERPAT") = "" And PhotoRT.PM.MainLevel.BayerPat = "" Then
                File.AppendAllText(SplitLogFile, "Not a color FITS file: " + mColorFitsFilePath + vbCrLf)
                Return False
            End If

            ' Get the image data (color FITS image)
            Dim mTrueColorFitsImageData As Double(,) = mBayerFitsImage.Image

            ' A Nothing array means no 2-D pixel data was obtained; this case gets its own log
            ' message, separate from the header checks above.
            If IsNothing(mTrueColorFitsImageData) Then
                File.AppendAllText(SplitLogFile, "Incorrect image data in file: " + mColorFitsFilePath + vbCrLf)
                Return False
            End If

            ' Split the color image into its individual color channels
            Dim pattern As BayerPattern = DetermineBayerPattern(mTrueColorFitsImageData)

            ' The first array index is treated as x (columns) and the second as y (rows), and
            ' every extractor in this class uses the same convention.
            Dim width As Integer = mTrueColorFitsImageData.GetLength(0)
            Dim height As Integer = mTrueColorFitsImageData.GetLength(1)
            Dim filterName As String
            Dim halfWidth As Integer
            Dim halfHeight As Integer
            Dim redChannel(,) As Double
            Dim greenChannel(,) As Double
            Dim blueChannel(,) As Double

            ' Option Compare Text makes these string cases case-insensitive. A method name that
            ' matches none of the three cases writes no files, and the function still reaches
            ' Return True.
            Select Case BayerExtractorMethod
                Case "Bayer Binning"
                    ' VB's / gives a Double that is rounded when stored in an Integer, so an even
                    ' width such as 6000 gives 3000. The arrays are allocated here at that size
                    ' because SplitImageColors_BayerBinning copies its result into them.
                    halfWidth = width / 2
                    halfHeight = height / 2
                    ReDim redChannel(halfWidth - 1, halfHeight - 1)
                    ReDim greenChannel(halfWidth - 1, halfHeight - 1)
                    ReDim blueChannel(halfWidth - 1, halfHeight - 1)

                    ' False from an extractor, meaning an enum value outside the four patterns or
                    ' an exception inside it, stops the split before any file is written.
                    If SplitImageColors_BayerBinning(mTrueColorFitsImageData, pattern, redChannel, greenChannel, blueChannel) = False Then Return False

                    ' Each output name is built from the channel folder, the base name that the
                    ' two helpers derive from the source path, and a _TR, _TG or _TB suffix.
                    filterName = ReplaceFileExtension(mColorFitsFilePath, "")

                    ' Save failures are logged inside the helpers and not returned, so this method
                    ' still returns True when one of the three writes fails.
                    SaveFITSBayerPattern_HalfSize(redChannel, mBayerFitsImage, TRfilePath + "\" + ExtractFileNameFromPath(filterName) + "_TR.fits", "TR")
                    SaveFITSBayerPattern_HalfSize(greenChannel, mBayerFitsImage, TGfilePath + "\" + ExtractFileNameFromPath(filterName) + "_TG.fits", "TG")
                    SaveFITSBayerPattern_HalfSize(blueChannel, mBayerFitsImage, TBfilePath + "\" + ExtractFileNameFromPath(filterName) + "_TB.fits", "TB")
                Case "Bayer Spreading"
                    ' Spreading and demosaicing keep the full source size, so their outputs match
                    ' the copied header's NAXIS1 and NAXIS2 and need no resizing of header keys.
                    ReDim redChannel(width - 1, height - 1)
                    ReDim greenChannel(width - 1, height - 1)
                    ReDim blueChannel(width - 1, height - 1)

                    ' Freshly ReDim'd Double arrays start at zero, which the spreading extractor
                    ' relies on because it adds into the green array.
                    If SplitImageColors_BayerSpreading(mTrueColorFitsImageData, pattern, redChannel, greenChannel, blueChannel) = False Then Return False

                    filterName = ReplaceFileExtension(mColorFitsFilePath, "")

                    ' The method name goes into a COMMENT card, so each output records which
                    ' extractor produced it.
                    SaveFITSBayerPattern_FullSize(redChannel, mBayerFitsImage, TRfilePath + "\" + ExtractFileNameFromPath(filterName) + "_TR.fits", "TR", BayerExtractorMethod)
                    SaveFITSBayerPattern_FullSize(greenChannel, mBayerFitsImage, TGfilePath + "\" + ExtractFileNameFromPath(filterName) + "_TG.fits", "TG", BayerExtractorMethod)
                    SaveFITSBayerPattern_FullSize(blueChannel, mBayerFitsImage, TBfilePath + "\" + ExtractFileNameFromPath(filterName) + "_TB.fits", "TB", BayerExtractorMethod)
                Case "Bilinear Demosaicing"
                    ReDim redChannel(width - 1, height - 1)
                    ReDim greenChannel(width - 1, height - 1)
                    ReDim blueChannel(width - 1, height - 1)

                    ' Header values come back as strings and are converted implicitly. A missing
                    ' BITPIX cannot be converted to Integer; that exception is caught by the outer
                    ' handler and logged as an unexpected failure.
                    Dim bitpix As Integer = mBayerFitsImage.Header.GetKeyValue("BITPIX")
                    Dim temp = mBayerFitsImage.Header.GetKeyValue("BZERO")
                    Dim bzero As Double

                    ' An absent BZERO or BSCALE falls back to the program-wide MainLevel defaults
                    ' before the saturation threshold is computed.
                    If temp = "" Then
                        bzero = PhotoRT.PM.MainLevel.BZero
                    Else
                        bzero = temp
                    End If
                    temp = mBayerFitsImage.Header.GetKeyValue("BSCALE")
                    Dim bscale As Double
                    If temp = "" Then
                        bscale = PhotoRT.PM.MainLevel.BScale
                    Else
                        bscale = temp
                    End If

                    ' The image maximum matters only for floating-point BITPIX values and for
                    ' BITPIX values that GetSaturationThreshold does not list.
                    Dim mMax As Double = mBayerFitsImage.Max
                    Dim saturationThreshold As Double = GetSaturationThreshold(bitpix, bzero, bscale, mMax)

                    ' The threshold is compared with the raw mosaic samples; pixels whose
                    ' neighbours exceed it are replaced by image-wide averages inside the
                    ' extractor.
                    If SplitImageColors_BilinearDemosaicing(mTrueColorFitsImageData, pattern, redChannel, greenChannel, blueChannel, saturationThreshold) = False Then Return False

                    filterName = ReplaceFileExtension(mColorFitsFilePath, "")

                    SaveFITSBayerPattern_FullSize(redChannel, mBayerFitsImage, TRfilePath + "\" + ExtractFileNameFromPath(filterName) + "_TR.fits", "TR", BayerExtractorMethod)
                    SaveFITSBayerPattern_FullSize(greenChannel, mBayerFitsImage, TGfilePath + "\" + ExtractFileNameFromPath(filterName) + "_TG.fits", "TG", BayerExtractorMethod)
                    SaveFITSBayerPattern_FullSize(blueChannel, mBayerFitsImage, TBfilePath + "\" + ExtractFileNameFromPath(filterName) + "_TB.fits", "TB", BayerExtractorMethod)
            End Select
            Return True

        Catch ex As Exception
            ' Any exception not handled earlier ends up here with this generic message, for
            ' example one from an implicit conversion or from a large allocation.
            File.AppendAllText(SplitLogFile, "Unexpected failure in splitting color FITS file: " + mColorFitsFilePath + vbCrLf)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Returns the sample level above which a pixel counts as saturated: a nominal ceiling chosen
    ''' by BITPIX, mapped through (level - Bzero) / Bscale. For example, BITPIX 16 with BZERO 32768
    ''' and BSCALE 1 gives 65535 * 0.95 = 62258.25, and then 62258.25 - 32768 = 29490.25.
    ''' </summary>
    Public Function GetSaturationThreshold(BITPIX As Integer, Bzero As Double, Bscale As Double, MaxPixelValue As Double) As Double

        Dim SaturationLevel As Double
        Select Case BITPIX
            Case -64, -32
                ' For floating-point data (BITPIX -64 or -32), use the maximum pixel value
                SaturationLevel = MaxPixelValue
            Case 8
                ' For 8-bit integer data (BITPIX = 8), the saturation level is typically 255 (maximum possible value),
                'but due to the scaling effect (Bzero and Bscale), 
                'the actual saturation level may be different. Let's assume a scaling effect of 0.95 for this example.
                SaturationLevel = 255 * 0.95
            Case 16
                ' For 16-bit integer data(BITPIX = 16), the saturation level is typically 65535 (maximum possible value),
                ' but due to the scaling effect(Bzero and Bscale), the actual saturation level may be different. Let's assume a scaling effect Of 0.95 for this example.
                SaturationLevel = 65535 * 0.95
            Case 32
                ' For 32-bit integer data (BITPIX = 32), the saturation level is typically 2147483647 (maximum possible value),
                'but due to the scaling effect(Bzero And Bscale), 
                'the actual saturation level may be different. Let's assume a scaling effect of 0.95 for this example.
                SaturationLevel = 2147483647 * 0.95
            ' This branch covers any other BITPIX, such as 64; it scales the measured maximum, so
            ' a maximum of 1000 gives 950.
            Case Else
                ' For other BITPIX values, use a generic scaling effect
                SaturationLevel = MaxPixelValue * 0.95
        End Select

        ' Adjust the saturation level based on the scaling factor and zero offset (BSCALE, BZERO) of the FITS image
        If Bscale = 0 Then
            ' If BSCALE is 0 or not provided, assume a scaling factor of 1
            Bscale = 1
        End If

        ' Calculate the final saturation level after applying the scaling effect
        Dim finalSaturationLevel As Double = (SaturationLevel - Bzero) / Bscale

        ' Worked example: BITPIX 8 with BZERO 0 and BSCALE 2 gives 255 * 0.95 = 242.25, and then
        ' 242.25 / 2 = 121.125.
        Return finalSaturationLevel


    End Function

    ''' <summary>
    ''' Writes one full-size channel. The source header is copied and replaces the header the new
    ''' FITSImage built, so every source keyword, including NAXIS1 and NAXIS2, carries over
    ''' unchanged. Errors are logged under the output name and are not thrown.
    ''' </summary>
    Private Sub SaveFITSBayerPattern_FullSize(imageData As Double(,), mBayerFitsImage As MyFITS.FITSImage, filename As String, filterName As String, Method As String)

        Try
            Dim mNewFITSHeader As MyFITS.FITSHeader = New MyFITS.FITSHeader(mBayerFitsImage.Header)
            Dim mNewFitsImage As MyFITS.FITSImage = New MyFITS.FITSImage(filename, imageData, False, True)
            mNewFitsImage.Header = mNewFITSHeader
            ' FILTER is set to the channel code (TR, TG or TB), so later processing can tell the
            ' three files apart.
            mNewFitsImage.Header.SetKey("FILTER", filterName, "Bayer color channel extracted by Phoranso", True, -1)
            mNewFitsImage.Header.SetKey("COMMENT", "", "Bayer extractor method: " + Method, True, -1)
            ' NAXIS is forced to 2, and NAXIS3 and BAYERPAT are removed, so the file describes a
            ' single plane that is no longer a mosaic.
            mNewFitsImage.Header.SetKey("NAXIS", "2", True, -1)
            mNewFitsImage.Header.RemoveKey("NAXIS3")
            mNewFitsImage.Header.RemoveKey("BAYERPAT")
            ' The file is written with the source's BITPIX, so each channel keeps the source
            ' sample type. CInt throws if BITPIX is missing, and the Catch logs that as a failed
            ' save.
            FitsImage_WriteImage(PhotoRT.PM, mNewFitsImage, CInt(mBayerFitsImage.Header.GetKeyValue("BITPIX")), Nothing)
        Catch ex As Exception
            File.AppendAllText(mSplitLogFile, "Unable to save FITS file: " + filename + vbCrLf)
        End Try

    End Sub

    ''' <summary>
    ''' Writes one half-size binned channel. It makes the same header copy as the full-size writer,
    ''' then SaveFITSBayerPattern_int shrinks the dimensions and rescales the pixel-size and WCS
    ''' keywords before writing.
    ''' </summary>
    Private Sub SaveFITSBayerPattern_HalfSize(imageData As Double(,), mBayerFitsImage As MyFITS.FITSImage, filename As String, filterName As String)

        Try
            Dim mNewHeader As MyFITS.FITSHeader = New MyFITS.FITSHeader(mBayerFitsImage.Header)
            Dim mNewFitsImage As MyFITS.FITSImage = New MyFITS.FITSImage(filename, imageData, False, True)
            mNewFitsImage.Header = mNewHeader
            mNewFitsImage.Header.SetKey("FILTER", filterName, "Bayer color channel extracted by Phoranso", True, -1)
            mNewFitsImage.Header.SetKey("COMMENT", "", "Bayer extractor method: Bayer Binning", True, -1)

            ' The arguments are passed ByRef, but the callee only changes keys of the image's
            ' header and never reassigns either argument.
            SaveFITSBayerPattern_int(mNewHeader, mNewFitsImage)
        Catch ex As Exception
            File.AppendAllText(mSplitLogFile, "Unable to save FITS file: " + filename + vbCrLf)
        End Try

    End Sub
    ''' <summary>
    ''' Adjusts the copied header for 2x2 binning and then writes the file. Each value is read from
    ''' newHeader before its matching key is set.
    ''' </summary>
    Private Sub SaveFITSBayerPattern_int(ByRef newHeader As MyFITS.FITSHeader, ByRef mNewFitsImage As MyFITS.FITSImage)
        ' Any statement that throws is skipped and execution goes on with the next one. A missing
        ' or non-numeric keyword therefore never aborts the save, and no error from this method
        ' reaches the log, including an error from the final write.
        On Error Resume Next
        Dim NAXIS1 As Integer = newHeader.GetKeyValue("NAXIS1")
        Dim NAXIS2 As Integer = newHeader.GetKeyValue("NAXIS2")
        mNewFitsImage.Header.SetKey("NAXIS", "2", True, -1)
        ' Integer division halves each size: NAXIS1 4000 becomes 2000, and an odd 4001 also
        ' becomes 2000.
        mNewFitsImage.Header.SetKey("NAXIS1", NAXIS1 \ 2, True, -1)
        mNewFitsImage.Header.SetKey("NAXIS2", NAXIS2 \ 2, True, -1)

        mNewFitsImage.Header.RemoveKey("NAXIS3")
        mNewFitsImage.Header.RemoveKey("BAYERPAT")

        ' Binning and pixel size double because each output pixel covers a 2x2 block; XPIXSZ 3.76
        ' becomes 7.52, and XBINNING 1 becomes 2.
        Dim BINNING1 As Integer = newHeader.GetKeyValue("XBINNING")
        Dim BINNING2 As Integer = newHeader.GetKeyValue("YBINNING")
        Dim PIXSIZE1 As Double = newHeader.GetKeyValue("XPIXSZ")
        Dim PIXSIZE2 As Double = newHeader.GetKeyValue("YPIXSZ")
        ' Update the header...
        mNewFitsImage.Header.SetKey("XBINNING", BINNING1 * 2.0, True, -1)    ' we are now twice as large...
        mNewFitsImage.Header.SetKey("YBINNING", BINNING2 * 2.0, True, -1)    ' we are now twice as large...
        mNewFitsImage.Header.SetKey("XPIXSZ", PIXSIZE1 * 2.0, True, -1)  ' we are now twice as large...
        mNewFitsImage.Header.SetKey("YPIXSZ", PIXSIZE2 * 2.0, True, -1)  ' we are now twice as large...

        ' Compress the CD matrix out, so we don't mess up the WXC calibration after binning
        Dim CD1_1 As String = newHeader.GetKeyValue("CD1_1")
        ' Only CD1_1 is tested. When it is present, the CD matrix, the reference pixel and the
        ' CDELT keys are all rescaled. CD1_1 stays a String, and the * 2.0 below converts it
        ' implicitly.
        Dim testValue As Boolean = Not CD1_1 = ""
        If testValue = True Then

            Dim CD1_2 As Double = newHeader.GetKeyValue("CD1_2")
            Dim CD2_1 As Double = newHeader.GetKeyValue("CD2_1")
            Dim CD2_2 As Double = newHeader.GetKeyValue("CD2_2")
            ' Doubling each CD term doubles the sky angle per pixel, to match pixels that are
            ' twice as large.
            mNewFitsImage.Header.SetKey("CD1_1", CD1_1 * 2.0, True, -1)  ' we are now twice as large...
            mNewFitsImage.Header.SetKey("CD1_2", CD1_2 * 2.0, True, -1)  ' we are now twice as large...
            mNewFitsImage.Header.SetKey("CD2_1", CD2_1 * 2.0, True, -1)  ' we are now twice as large...
            mNewFitsImage.Header.SetKey("CD2_2", CD2_2 * 2.0, True, -1)  ' we are now twice as large...

            Dim CRPIX1 As Double = newHeader.GetKeyValue("CRPIX1")
            Dim CRPIX2 As Double = newHeader.GetKeyValue("CRPIX2")
            ' The reference pixel moves to half its coordinate, so CRPIX1 1024 becomes 512 on the
            ' halved grid.
            mNewFitsImage.Header.SetKey("CRPIX1", CRPIX1 / 2.0, True, -1)
            mNewFitsImage.Header.SetKey("CRPIX2", CRPIX2 / 2.0, True, -1)

            Dim CDELT1 As Double = newHeader.GetKeyValue("CDELT1")
            Dim CDELT2 As Double = newHeader.GetKeyValue("CDELT2")
            ' CDELT is doubled for the same reason as the CD terms, for headers that describe
            ' scale this way.
            mNewFitsImage.Header.SetKey("CDELT1", CDELT1 * 2.0, True, -1)
            mNewFitsImage.Header.SetKey("CDELT2", CDELT2 * 2.0, True, -1)
        End If

        ' BITPIX comes from the mBayerFitsImage field rather than from the caller's image
        ' parameter, so the field must hold the source image when this runs.
        FitsImage_WriteImage(PhotoRT.PM, mNewFitsImage, CInt(mBayerFitsImage.Header.GetKeyValue("BITPIX")), Nothing)

    End Sub

    ''' <summary>
    ''' Bilinear demosaicing over each 3x3 neighbourhood. The pixel keeps its own color, and each of
    ''' the other two colors is the average of its two or four nearest samples of that color. The
    ''' parity of x and y picks the role; for RGGB, a pixel at even x and even y is red. Only
    ''' interior pixels are computed, so a one-pixel border stays 0, and the result reaches the
    ''' caller through Array.Copy.
    ''' </summary>
    Public Function SplitImageColors_BilinearDemosaicing_old(ImageData16U(,) As Double, pattern As BayerPattern, ByRef MredImage As Double(,), ByRef MgreenImage As Double(,), ByRef MblueImage As Double(,)) As Boolean

        Try

            Dim width As Integer = ImageData16U.GetLength(0)
            Dim height As Integer = ImageData16U.GetLength(1)

            Dim redChannel(width - 1, height - 1) As Double
            Dim greenChannel(width - 1, height - 1) As Double
            Dim blueChannel(width - 1, height - 1) As Double

            ' Each Parallel.For iteration handles one row y and writes only cells in that row, so
            ' the rows need no locking.
            Select Case pattern
                Case BayerPattern.RGGB
                    Parallel.For(1, height - 1, Sub(y)

                                                    ' x runs from 1 to width - 2, and y from 1 to height
                                                    ' - 2 because Parallel.For excludes its upper bound,
                                                    ' so every neighbour index stays inside the image.
                                                    For x = 1 To width - 2
                                                        Dim REVEN As Boolean = (y Mod 2 = 0)
                                                        Dim CEVEN As Boolean = (x Mod 2 = 0)

                                                        Dim redValue As Double = 0.0
                                                        Dim greenValue As Double = 0.0
                                                        Dim blueValue As Double = 0.0

                                                        If REVEN And CEVEN Then
                                                            ' Red pixel
                                                            redValue = ImageData16U(x, y)
                                                            ' At a red site the cross neighbours are green and
                                                            ' the diagonals blue; greens of 200, 210, 220 and
                                                            ' 230 give 215.
                                                            greenValue = (ImageData16U(x - 1, y) + ImageData16U(x + 1, y) + ImageData16U(x, y - 1) + ImageData16U(x, y + 1)) / 4.0
                                                            blueValue = (ImageData16U(x - 1, y - 1) + ImageData16U(x - 1, y + 1) + ImageData16U(x + 1, y - 1) + ImageData16U(x + 1, y + 1)) / 4.0
                                                        ElseIf REVEN And Not CEVEN Then
                                                            ' Green pixel in a red row
                                                            greenValue = ImageData16U(x, y)
                                                            ' In a red row the horizontal neighbours are red and
                                                            ' the vertical ones blue, so each missing color is a
                                                            ' two-sample average.
                                                            redValue = (ImageData16U(x - 1, y) + ImageData16U(x + 1, y)) / 2.0
                                                            blueValue = (ImageData16U(x, y - 1) + ImageData16U(x, y + 1)) / 2.0
                                                        ElseIf Not REVEN And CEVEN Then
                                                            ' Green pixel in a blue row
                                                            greenValue = ImageData16U(x, y)
                                                            redValue = (ImageData16U(x, y - 1) + ImageData16U(x, y + 1)) / 2.0
                                                            blueValue = (ImageData16U(x - 1, y) + ImageData16U(x + 1, y)) / 2.0
                                                        Else
                                                            ' Blue pixel
                                                            blueValue = ImageData16U(x, y)
                                                            greenValue = (ImageData16U(x - 1, y) + ImageData16U(x + 1, y) + ImageData16U(x, y - 1) + ImageData16U(x, y + 1)) / 4.0
                                                            redValue = (ImageData16U(x - 1, y - 1) + ImageData16U(x - 1, y + 1) + ImageData16U(x + 1, y - 1) + ImageData16U(x + 1, y + 1)) / 4.0
                                                        End If

                                                        redChannel(x, y) = redValue
                                                        greenChannel(x, y) = greenValue
                                                        blueChannel(x, y) = blueValue


                                                    Next x
                                                End Sub)

                ' Same scheme with red and blue exchanged: the even/even site is blue and the
                ' odd/odd site is red.
                Case BayerPattern.BGGR

                    Parallel.For(1, height - 1, Sub(y)

                                                    For x = 1 To width - 2
                                                        Dim REVEN As Boolean = (y Mod 2 = 0)
                                                        Dim CEVEN As Boolean = (x Mod 2 = 0)

                                                        Dim redValue As Double = 0.0
                                                        Dim greenValue As Double = 0.0
                                                        Dim blueValue As Double = 0.0

                                                        If REVEN And CEVEN Then
                                                            ' blue pixel
                                                            blueValue = ImageData16U(x, y)
                                                            greenValue = (ImageData16U(x - 1, y) + ImageData16U(x + 1, y) + ImageData16U(x, y - 1) + ImageData16U(x, y + 1)) / 4.0
                                                            redValue = (ImageData16U(x - 1, y - 1) + ImageData16U(x - 1, y + 1) + ImageData16U(x + 1, y - 1) + ImageData16U(x + 1, y + 1)) / 4.0
                                                        ElseIf REVEN And Not CEVEN Then
                                                            ' green pixel in a blue row
                                                            greenValue = ImageData16U(x, y)
                                                            blueValue = (ImageData16U(x - 1, y) + ImageData16U(x + 1, y)) / 2.0
                                                            redValue = (ImageData16U(x, y - 1) + ImageData16U(x, y + 1)) / 2.0
                                                        ElseIf Not REVEN And CEVEN Then
                                                            ' green pixel in a red row
                                                            greenValue = ImageData16U(x, y)
                                                            blueValue = (ImageData16U(x, y - 1) + ImageData16U(x, y + 1)) / 2.0
                                                            redValue = (ImageData16U(x - 1, y) + ImageData16U(x + 1, y)) / 2.0
                                                        Else
                                                            ' Red pixel
                                                            redValue = ImageData16U(x, y)
                                                            greenValue = (ImageData16U(x - 1, y) + ImageData16U(x + 1, y) + ImageData16U(x, y - 1) + ImageData16U(x, y + 1)) / 4.0
                                                            blueValue = (ImageData16U(x - 1, y - 1) + ImageData16U(x - 1, y + 1) + ImageData16U(x + 1, y - 1) + ImageData16U(x + 1, y + 1)) / 4.0
                                                        End If

                                                        redChannel(x, y) = redValue
                                                        greenChannel(x, y) = greenValue
                                                        blueChannel(x, y) = blueValue

                                                    Next x

                                                End Sub)

                ' For GBRG the even/even site is green, the odd-x site in even rows is blue, and
                ' the even-x site in odd rows is red.
                Case BayerPattern.GBRG

                    Parallel.For(1, height - 1, Sub(y)


                                                    For x = 1 To width - 2
                                                        Dim REVEN As Boolean = (y Mod 2 = 0)
                                                        Dim CEVEN As Boolean = (x Mod 2 = 0)

                                                        Dim redValue As Double = 0.0
                                                        Dim greenValue As Double = 0.0
                                                        Dim blueValue As Double = 0.0

                                                        If REVEN And CEVEN Then
                                                            ' green pixel in a blue row
                                                            greenValue = ImageData16U(x, y)
                                                            redValue = (ImageData16U(x, y + 1) + ImageData16U(x, y - 1)) / 2.0
                                                            blueValue = (ImageData16U(x - 1, y) + ImageData16U(x + 1, y)) / 2.0
                                                        ElseIf REVEN And Not CEVEN Then
                                                            ' blue pixel
                                                            blueValue = ImageData16U(x, y)
                                                            greenValue = (ImageData16U(x - 1, y) + ImageData16U(x + 1, y) + ImageData16U(x, y - 1) + ImageData16U(x, y + 1)) / 4.0
                                                            redValue = (ImageData16U(x - 1, y - 1) + ImageData16U(x + 1, y - 1) + ImageData16U(x - 1, y + 1) + ImageData16U(x + 1, y + 1)) / 4.0
                                                        ElseIf Not REVEN And CEVEN Then
                                                            ' red pixel
                                                            redValue = ImageData16U(x, y)
                                                            greenValue = (ImageData16U(x - 1, y) + ImageData16U(x + 1, y) + ImageData16U(x, y - 1) + ImageData16U(x, y + 1)) / 4.0
                                                            blueValue = (ImageData16U(x - 1, y - 1) + ImageData16U(x + 1, y - 1) + ImageData16U(x - 1, y + 1) + ImageData16U(x + 1, y + 1)) / 4.0
                                                        Else
                                                            ' green pixel in red row
                                                            greenValue = ImageData16U(x, y)
                                                            redValue = (ImageData16U(x - 1, y) + ImageData16U(x + 1, y)) / 2.0
                                                            blueValue = (ImageData16U(x, y - 1) + ImageData16U(x, y + 1)) / 2.0
                                                        End If

                                                        redChannel(x, y) = redValue
                                                        greenChannel(x, y) = greenValue
                                                        blueChannel(x, y) = blueValue

                                                    Next x

                                                End Sub)
                ' For GRBG the odd-x site in even rows is red, the even-x site in odd rows is
                ' blue, and the other two sites are green.
                Case BayerPattern.GRBG

                    Parallel.For(1, height - 1, Sub(y)


                                                    For x = 1 To width - 2
                                                        Dim REVEN As Boolean = (y Mod 2 = 0)
                                                        Dim CEVEN As Boolean = (x Mod 2 = 0)

                                                        Dim redValue As Double = 0.0
                                                        Dim greenValue As Double = 0.0
                                                        Dim blueValue As Double = 0.0

                                                        If REVEN And CEVEN Then
                                                            ' green pixel in a red row
                                                            greenValue = ImageData16U(x, y)
                                                            blueValue = (ImageData16U(x, y - 1) + ImageData16U(x, y + 1)) / 2.0
                                                            redValue = (ImageData16U(x - 1, y) + ImageData16U(x + 1, y)) / 2.0
                                                        ElseIf REVEN And Not CEVEN Then
                                                            ' red pixel
                                                            redValue = ImageData16U(x, y)
                                                            greenValue = (ImageData16U(x - 1, y) + ImageData16U(x + 1, y) + ImageData16U(x, y - 1) + ImageData16U(x, y + 1)) / 4.0
                                                            blueValue = (ImageData16U(x - 1, y - 1) + ImageData16U(x + 1, y - 1) + ImageData16U(x - 1, y + 1) + ImageData16U(x + 1, y + 1)) / 4.0
                                                        ElseIf Not REVEN And CEVEN Then
                                                            ' blue pixel
                                                            blueValue = ImageData16U(x, y)
                                                            greenValue = (ImageData16U(x - 1, y) + ImageData16U(x + 1, y) + ImageData16U(x, y - 1) + ImageData16U(x, y + 1)) / 4.0
                                                            redValue = (ImageData16U(x - 1, y - 1) + ImageData16U(x + 1, y - 1) + ImageData16U(x - 1, y + 1) + ImageData16U(x + 1, y + 1)) / 4.0
                                                        Else
                                                            ' green pixel in a blue row
                                                            greenValue = ImageData16U(x, y)
                                                            blueValue = (ImageData16U(x - 1, y) + ImageData16U(x + 1, y)) / 2.0
                                                            redValue = (ImageData16U(x, y - 1) + ImageData16U(x, y + 1)) / 2.0
                                                        End If

                                                        redChannel(x, y) = redValue
                                                        greenChannel(x, y) = greenValue
                                                        blueChannel(x, y) = blueValue


                                                    Next x

                                                End Sub)
                ' Reached only when an integer outside 0 to 3 has been cast to BayerPattern.
                Case Else
                    Return False
            End Select

            ' Copy the channel data to the output arrays
            Array.Copy(redChannel, MredImage, redChannel.Length)
            ' Array.Copy copies elements in storage order, so each output array must have the same
            ' rank and at least as many elements as its source. The caller's arrays are filled in
            ' place.
            Array.Copy(greenChannel, MgreenImage, greenChannel.Length)
            Array.Copy(blueChannel, MblueImage, blueChannel.Length)

            Return True
        Catch ex As Exception
            ' Any exception, such as an index outside an undersized output array, becomes False
            ' with nothing logged.
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Demosaics with saturation handling in three passes. The first fills each interior pixel from
    ''' its neighbours, the second averages every unflagged pixel, and the third overwrites every
    ''' flagged pixel with those averages. The output arrays are filled in place and must be at
    ''' least as large as RawImage; border rows and columns end up 0.
    ''' </summary>
    Public Function SplitImageColors_BilinearDemosaicing(RawImage As Double(,), pattern As BayerPattern, RedImage As Double(,), GreenImage As Double(,), BlueImage As Double(,), saturationThreshold As Double) As Boolean

        Try

            Dim width As Integer = RawImage.GetLength(0)
            Dim height As Integer = RawImage.GetLength(1)

            Dim redChannel(width - 1, height - 1) As Double
            Dim greenChannel(width - 1, height - 1) As Double
            Dim blueChannel(width - 1, height - 1) As Double

            ' saturationFlag(x, y) = True indicates the pixel is saturated
            Dim saturationFlag(width - 1, height - 1) As Boolean

            ' These two offsets shift the parity tests below, so each pattern moves its color
            ' sites onto different parity classes of x and y.
            Dim rowStartRed As Integer = 0
            Dim colStartRed As Integer = 0

            Select Case pattern
                Case BayerPattern.RGGB
                    rowStartRed = 1
                    colStartRed = 0
                Case BayerPattern.BGGR
                    rowStartRed = 0
                    colStartRed = 1
                Case BayerPattern.GBRG
                    rowStartRed = 1
                    colStartRed = 1
                Case BayerPattern.GRBG
                    rowStartRed = 0
                    colStartRed = 0
            End Select

            ' A bitwise And with 1 tests for oddness; this also works for negative values, where
            ' Mod would return -1.
            Dim isOdd As Func(Of Integer, Boolean) = Function(v) (v And 1) = 1

            ' Step 1: Extract R, G, and B channels based on the Bayer matrix pattern
            Parallel.For(1, height - 1, Sub(y)

                                            ' The loop bounds keep every neighbour read inside the
                                            ' image, so the one-pixel border is never computed and
                                            ' keeps its initial 0.
                                            For x = 1 To width - 2
                                                ' Exactly one of the four flags is true for every
                                                ' pixel, because they test the four combinations of
                                                ' parity of x + rowStartRed and y + colStartRed. For
                                                ' RGGB (offsets 1 and 0), the pixel at x 2, y 3
                                                ' gives isOdd(3) and isOdd(3), so it is classed red.
                                                Dim isBluePixel As Boolean = isOdd(x + 1 + rowStartRed) And isOdd(y + 1 + colStartRed)
                                                Dim isRedPixel As Boolean = isOdd(x + rowStartRed) And isOdd(y + colStartRed)
                                                Dim isGreenPixel1 As Boolean = isOdd(x + rowStartRed) And isOdd(y + 1 + colStartRed)
                                                Dim isGreenPixel2 As Boolean = isOdd(x + 1 + rowStartRed) And isOdd(y + colStartRed)

                                                ' An exception for one pixel is swallowed. That
                                                ' pixel's three channel values stay 0 and its flag
                                                ' stays False, and the row loop carries on.
                                                Try

                                                    If isRedPixel Then
                                                        ' Red pixel
                                                        Dim tempG1 = RawImage(x, y - 1)
                                                        Dim tempG2 = RawImage(x, y + 1)
                                                        Dim g1 = (tempG1 + tempG2) / 2.0

                                                        Dim r = RawImage(x, y)

                                                        Dim tempB1 = RawImage(x - 1, y)
                                                        Dim tempB2 = RawImage(x + 1, y)
                                                        Dim b = (tempB1 + tempB2) / 2.0

                                                        ' A pixel is flagged when any neighbour sample it
                                                        ' averaged exceeds the threshold. The neutral value
                                                        ' and the NaN markers written then are only
                                                        ' placeholders, because the third pass overwrites
                                                        ' every flagged pixel.
                                                        If (tempG1 > saturationThreshold Or
                                                        tempG2 > saturationThreshold Or
                                                        tempB1 > saturationThreshold Or
                                                        tempB2 > saturationThreshold) Then
                                                            Dim neutralValue As Double = (g1 + r + b) / 3.0
                                                            redChannel(x, y) = neutralValue
                                                            greenChannel(x, y) = Double.NaN
                                                            blueChannel(x, y) = Double.NaN
                                                            saturationFlag(x, y) = True
                                                        Else
                                                            redChannel(x, y) = g1
                                                            greenChannel(x, y) = r
                                                            blueChannel(x, y) = b
                                                        End If

                                                    ElseIf isBluePixel Then

                                                        Dim tempR1 = RawImage(x - 1, y)
                                                        Dim tempR2 = RawImage(x + 1, y)
                                                        Dim r = (tempR1 + tempR2) / 2.0

                                                        Dim b = RawImage(x, y)

                                                        Dim tempG1 = RawImage(x, y - 1)
                                                        Dim tempG2 = RawImage(x, y + 1)
                                                        Dim g2 = (tempG1 + tempG2) / 2.0

                                                        ' Same test for a blue site, applied to the two
                                                        ' horizontal and two vertical neighbours it
                                                        ' averaged.
                                                        If (tempR1 > saturationThreshold Or
                                                        tempR2 > saturationThreshold Or
                                                        tempG1 > saturationThreshold Or
                                                        tempG2 > saturationThreshold) Then
                                                            Dim neutralValue As Double = (r + b + g2) / 3.0
                                                            redChannel(x, y) = neutralValue
                                                            greenChannel(x, y) = Double.NaN
                                                            blueChannel(x, y) = Double.NaN
                                                            saturationFlag(x, y) = True
                                                        Else
                                                            redChannel(x, y) = r
                                                            greenChannel(x, y) = b
                                                            blueChannel(x, y) = g2
                                                        End If
                                                    ElseIf isGreenPixel1 Then

                                                        Dim g1 = RawImage(x, y)

                                                        Dim tempG3 = RawImage(x - 1, y)
                                                        Dim tempG4 = RawImage(x + 1, y)
                                                        Dim tempG5 = RawImage(x, y - 1)
                                                        Dim tempG6 = RawImage(x, y + 1)
                                                        Dim g2 = (tempG3 + tempG4 + tempG5 + tempG6) / 4.0

                                                        Dim tempR1 = RawImage(x - 1, y - 1)
                                                        Dim tempR2 = RawImage(x - 1, y + 1)
                                                        Dim tempB1 = RawImage(x + 1, y - 1)
                                                        Dim tempB2 = RawImage(x + 1, y + 1)
                                                        Dim rb = (tempR1 + tempR2 + tempB1 + tempB2) / 4.0

                                                        ' Green sites check all eight neighbours, because
                                                        ' both the cross average and the diagonal average
                                                        ' use them.
                                                        If (tempG3 > saturationThreshold Or
                                                        tempG4 > saturationThreshold Or
                                                        tempG5 > saturationThreshold Or
                                                        tempG6 > saturationThreshold Or
                                                        tempR1 > saturationThreshold Or
                                                        tempR2 > saturationThreshold Or
                                                        tempB1 > saturationThreshold Or
                                                        tempB2 > saturationThreshold) Then
                                                            Dim neutralValue As Double = (g1 + g2 + rb) / 3.0
                                                            redChannel(x, y) = neutralValue
                                                            greenChannel(x, y) = Double.NaN
                                                            blueChannel(x, y) = Double.NaN
                                                            saturationFlag(x, y) = True
                                                        Else
                                                            redChannel(x, y) = g1
                                                            greenChannel(x, y) = g2
                                                            blueChannel(x, y) = rb
                                                        End If

                                                    ElseIf isGreenPixel2 Then

                                                        Dim g2 = RawImage(x, y)

                                                        Dim tempB1 = RawImage(x - 1, y - 1)
                                                        Dim tempB2 = RawImage(x - 1, y + 1)
                                                        Dim tempB3 = RawImage(x + 1, y - 1)
                                                        Dim tempB4 = RawImage(x + 1, y + 1)
                                                        Dim b = (tempB1 + tempB2 + tempB3 + tempB4) / 4.0

                                                        Dim tempR1 = RawImage(x - 1, y)
                                                        Dim tempR2 = RawImage(x + 1, y)
                                                        Dim tempR3 = RawImage(x, y - 1)
                                                        Dim tempR4 = RawImage(x, y + 1)
                                                        Dim r = (tempR1 + tempR2 + tempR3 + tempR4) / 4.0

                                                        ' The second green class likewise checks all eight
                                                        ' samples behind its two four-sample averages.
                                                        If (tempB1 > saturationThreshold Or
                                                        tempB2 > saturationThreshold Or
                                                        tempB3 > saturationThreshold Or
                                                        tempB4 > saturationThreshold Or
                                                        tempR1 > saturationThreshold Or
                                                        tempR2 > saturationThreshold Or
                                                        tempR3 > saturationThreshold Or
                                                        tempR4 > saturationThreshold) Then
                                                            Dim neutralValue As Double = (b + r + g2) / 3.0
                                                            redChannel(x, y) = neutralValue
                                                            greenChannel(x, y) = Double.NaN
                                                            blueChannel(x, y) = Double.NaN
                                                            saturationFlag(x, y) = True
                                                        Else
                                                            redChannel(x, y) = b
                                                            greenChannel(x, y) = r
                                                            blueChannel(x, y) = g2
                                                        End If
                                                    End If
                                                Catch

                                                End Try
                                            Next x

                                        End Sub)

            ' Step 2: Sum the values of the unsaturated pixels
            Dim sumR As Double = 0.0
            Dim sumG As Double = 0.0
            Dim sumB As Double = 0.0
            Dim interpolationCount As Integer = 0

            ' Each row first sums into local variables and only then adds to the shared totals
            ' under the lock. This keeps the Double additions from racing, and the lock is taken
            ' once per row rather than once per pixel.
            Dim lockObject As New Object()

            Parallel.For(1, height - 1, Sub(y)

                                            Dim rSum As Double = 0.0
                                            Dim gSum As Double = 0.0
                                            Dim bSum As Double = 0.0
                                            Dim validPixelsCount As Integer = 0

                                            For x = 1 To width - 2
                                                If Not saturationFlag(x, y) Then
                                                    rSum += redChannel(x, y)
                                                    gSum += greenChannel(x, y)
                                                    bSum += blueChannel(x, y)
                                                    validPixelsCount += 1
                                                End If
                                            Next

                                            ' A row with no unflagged pixel skips the lock
                                            ' entirely.
                                            If validPixelsCount > 0 Then
                                                SyncLock lockObject
                                                    sumR += rSum
                                                    sumG += gSum
                                                    sumB += bSum
                                                    interpolationCount += validPixelsCount
                                                End SyncLock
                                            End If

                                        End Sub)

            ' Calculate the average values of the unsaturated pixels
            Dim averageR4 As Double = If(interpolationCount > 0, sumR / interpolationCount, 0)
            ' When every interior pixel is flagged, the count is 0 and all three averages become
            ' 0. Two unflagged pixels with red values of 100 and 300 give a red average of 200.
            Dim averageG4 As Double = If(interpolationCount > 0, sumG / interpolationCount, 0)
            Dim averageB4 As Double = If(interpolationCount > 0, sumB / interpolationCount, 0)

            ' Replace the saturated pixels by the average values
            Parallel.For(1, height - 1, Sub(y)
                                            For x = 1 To width - 2
                                                ' Every flagged pixel receives the same three
                                                ' image-wide averages, so saturated areas become one
                                                ' flat color.
                                                If saturationFlag(x, y) Then
                                                    redChannel(x, y) = averageR4
                                                    greenChannel(x, y) = averageG4
                                                    blueChannel(x, y) = averageB4
                                                End If
                                            Next
                                        End Sub)

            ' Copy the channel data to the output arrays
            Parallel.For(0, height, Sub(y)
                                        ' This copy covers the full array, border included, so the
                                        ' border of the caller's arrays receives the zeros of the
                                        ' local arrays.
                                        For x = 0 To width - 1
                                            RedImage(x, y) = redChannel(x, y)
                                            GreenImage(x, y) = greenChannel(x, y)
                                            BlueImage(x, y) = blueChannel(x, y)
                                        Next
                                    End Sub)

            Return True

        Catch ex As Exception
            ' Return False if there is an error
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Bins each 2x2 Bayer cell into one output pixel: the red and blue samples are copied, and the
    ''' two greens are averaged. For example, R 100, G 200, G 220 and B 50 give red 100, green 210
    ''' and blue 50. The output is half size in each direction and reaches the caller through
    ''' Array.Copy into the arrays it allocated.
    ''' </summary>
    Public Function SplitImageColors_BayerBinning(ImageData16U(,) As Double, pattern As BayerPattern, ByRef MredImage As Double(,), ByRef MgreenImage As Double(,), ByRef MblueImage As Double(,)) As Boolean

        Try

            Dim width As Integer = ImageData16U.GetLength(0)
            Dim height As Integer = ImageData16U.GetLength(1)

            ' Uses the same rounding as the caller's halfWidth, so the local arrays and the
            ' caller's arrays have equal sizes.
            Dim halfWidth As Integer = width / 2
            Dim halfHeight As Integer = height / 2
            Dim redChannel(halfWidth - 1, halfHeight - 1) As Double
            Dim greenChannel(halfWidth - 1, halfHeight - 1) As Double
            Dim blueChannel(halfWidth - 1, halfHeight - 1) As Double

            Select Case pattern
                Case BayerPattern.RGGB

                    ' Parallel.For excludes its upper bound, so rows 0 to halfHeight - 1 are
                    ' processed, and each iteration writes only its own output row.
                    Parallel.For(0, halfHeight, Sub(y)


                                                    For x = 0 To halfWidth - 1

                                                        Dim xTemp As Integer = x * 2
                                                        Dim yTemp As Integer = y * 2

                                                        ' In RGGB the cell's top-left sample (even x, even
                                                        ' y) is red, its right and lower neighbours are
                                                        ' green, and the diagonal one is blue.
                                                        Dim r11 = ImageData16U(xTemp, yTemp)
                                                        Dim g11 = ImageData16U(xTemp + 1, yTemp)
                                                        Dim g12 = ImageData16U(xTemp, yTemp + 1)
                                                        Dim b11 = ImageData16U(xTemp + 1, yTemp + 1)

                                                        redChannel(x, y) = r11
                                                        greenChannel(x, y) = (g11 + g12) / 2.0
                                                        blueChannel(x, y) = b11

                                                    Next

                                                End Sub)
                Case BayerPattern.BGGR

                    Parallel.For(0, halfHeight, Sub(y)

                                                    For x = 0 To halfWidth - 1

                                                        Dim xTemp As Integer = x * 2
                                                        Dim yTemp As Integer = y * 2

                                                        ' BGGR mirrors RGGB, with blue at the top left and
                                                        ' red on the diagonal.
                                                        Dim b11 = ImageData16U(xTemp, yTemp)
                                                        Dim g11 = ImageData16U(xTemp + 1, yTemp)
                                                        Dim g12 = ImageData16U(xTemp, yTemp + 1)
                                                        Dim r11 = ImageData16U(xTemp + 1, yTemp + 1)

                                                        redChannel(x, y) = r11
                                                        greenChannel(x, y) = (g11 + g12) / 2.0
                                                        blueChannel(x, y) = b11

                                                    Next

                                                End Sub)
                Case BayerPattern.GBRG

                    Parallel.For(0, halfHeight, Sub(y)


                                                    For x = 0 To halfWidth - 1

                                                        Dim xTemp As Integer = x * 2
                                                        Dim yTemp As Integer = y * 2

                                                        ' GBRG has green at the top left, blue to its right,
                                                        ' red below it and green on the diagonal.
                                                        Dim g11 = ImageData16U(xTemp, yTemp)
                                                        Dim b11 = ImageData16U(xTemp + 1, yTemp)
                                                        Dim r11 = ImageData16U(xTemp, yTemp + 1)
                                                        Dim g12 = ImageData16U(xTemp + 1, yTemp + 1)

                                                        redChannel(x, y) = r11
                                                        greenChannel(x, y) = (g11 + g12) / 2.0
                                                        blueChannel(x, y) = b11

                                                    Next

                                                End Sub)
                Case BayerPattern.GRBG

                    Parallel.For(0, halfHeight, Sub(y)

                                                    For x = 0 To halfWidth - 1

                                                        Dim xTemp As Integer = x * 2
                                                        Dim yTemp As Integer = y * 2

                                                        ' GRBG has green at the top left, red to its right,
                                                        ' blue below it and green on the diagonal.
                                                        Dim g11 = ImageData16U(xTemp, yTemp)
                                                        Dim r11 = ImageData16U(xTemp + 1, yTemp)
                                                        Dim b11 = ImageData16U(xTemp, yTemp + 1)
                                                        Dim g12 = ImageData16U(xTemp + 1, yTemp + 1)

                                                        redChannel(x, y) = r11
                                                        greenChannel(x, y) = (g11 + g12) / 2.0
                                                        blueChannel(x, y) = b11

                                                    Next

                                                End Sub)
                Case Else

                    Return False

            End Select
            ' Copy the channel data to the output arrays
            Array.Copy(redChannel, MredImage, redChannel.Length)
            Array.Copy(greenChannel, MgreenImage, greenChannel.Length)
            Array.Copy(blueChannel, MblueImage, blueChannel.Length)

            Return True

        Catch ex As Exception
            ' An out-of-range index, for example from output arrays smaller than halfWidth by
            ' halfHeight, lands here as False.
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Spreads every interior sample over the 2x2 block whose top-left corner it is, so an interior
    ''' output cell collects the four samples at x-1..x and y-1..y: one red, one blue and two
    ''' greens. Red and blue are copied, and greens are halved and added; greens of 200 and 220 give
    ''' 100 + 110 = 210. The caller's arrays are written directly, and the green array must start at
    ''' zero.
    ''' </summary>
    Public Function SplitImageColors_BayerSpreading(ImageData(,) As Double, pattern As BayerPattern, MredImage As Double(,), MgreenImage As Double(,), MblueImage As Double(,)) As Boolean

        Try

            Dim width As Integer = ImageData.GetLength(0)
            Dim height As Integer = ImageData.GetLength(1)

            Dim offsetX As Integer
            Dim offsetY As Integer

            ' Set the offsets based on the Bayer pattern
            Select Case pattern
                ' The offsets shift x and y so that the parity tests below find the pattern's
                ' sites. For RGGB (1, 0), the sample at x 2, y 2 has targetX 3 and targetY 2, so
                ' it is red.
                Case BayerPattern.RGGB
                    offsetX = 1
                    offsetY = 0
                Case BayerPattern.BGGR
                    offsetX = 0
                    offsetY = 1
                Case BayerPattern.GBRG
                    offsetX = 1
                    offsetY = 1
                Case BayerPattern.GRBG
                    offsetX = 0
                    offsetY = 0
            End Select

            Parallel.For(1, height - 1, Sub(y)
                                            ' Sources run from 1 to width - 2, so x + 1 never
                                            ' passes the last column. Cells near the top and left
                                            ' edges collect fewer than four samples.
                                            For x = 1 To width - 2

                                                ' Get the current pixel value
                                                Dim pixelValue As Double = ImageData(x, y)

                                                ' Calculate the position of the pixel in the Bayer pattern
                                                Dim targetX As Integer = x + offsetX
                                                Dim targetY As Integer = y + offsetY

                                                ' Check if the pixel is a red, green (G1), green (G2), or blue pixel based on the Bayer pattern
                                                Dim isRedPixel As Boolean = (targetX Mod 2 = 1) AndAlso (targetY Mod 2 = 0)
                                                Dim isGreen1Pixel As Boolean = (targetX Mod 2 = 0) AndAlso (targetY Mod 2 = 0)
                                                Dim isGreen2Pixel As Boolean = (targetX Mod 2 = 1) AndAlso (targetY Mod 2 = 1)
                                                Dim isBluePixel As Boolean = (targetX Mod 2 = 0) AndAlso (targetY Mod 2 = 1)

                                                ' The four flags cover every parity combination of
                                                ' targetX and targetY, so each sample falls into
                                                ' exactly one branch.
                                                If isGreen1Pixel OrElse isGreen2Pixel Then
                                                    ' Green pixel (G1 or G2)
                                                    Dim pv As Double = pixelValue / 2.0
                                                    For gy = 0 To 1
                                                        For gx = 0 To 1
                                                            Dim rx = x + gx
                                                            Dim ry = y + gy
                                                            ' Neighbouring rows run in parallel and both write
                                                            ' output row y + 1, so the read-modify-write is
                                                            ' serialised on the array; without the lock, two
                                                            ' concurrent += operations could lose a
                                                            ' contribution.
                                                            SyncLock MgreenImage
                                                                MgreenImage(rx, ry) += pv
                                                            End SyncLock
                                                        Next
                                                    Next
                                                ElseIf isRedPixel Then
                                                    ' Red pixel
                                                    For gy = 0 To 1
                                                        For gx = 0 To 1
                                                            Dim gx2 = x + gx
                                                            Dim gy2 = y + gy
                                                            SyncLock MredImage
                                                                ' Within the 2x2 window that feeds a cell only one
                                                                ' sample is red, so each interior cell is assigned
                                                                ' once.
                                                                MredImage(gx2, gy2) = pixelValue
                                                            End SyncLock
                                                        Next
                                                    Next
                                                ElseIf isBluePixel Then
                                                    ' Blue pixel
                                                    For by = 0 To 1
                                                        For bx = 0 To 1
                                                            Dim bx2 = x + bx
                                                            Dim by2 = y + by
                                                            SyncLock MblueImage
                                                                ' Blue follows the same rule as red, with one blue
                                                                ' sample in each window.
                                                                MblueImage(bx2, by2) = pixelValue
                                                            End SyncLock
                                                        Next
                                                    Next
                                                End If
                                            Next
                                        End Sub)

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Handles a three-axis file whose planes already hold red, green and blue. It reads the kernel
    ''' as nested arrays, applies BSCALE and BZERO, and writes each plane as its own file with a
    ''' copied header. Dimensions and scaling come from the mTrueColorFitsImageHDU field, and the
    ''' reader passed in is closed here.
    ''' </summary>
    Private Function SplitTrueColorImage(ByVal mColorFits As Fits, TRfilePath As String, TGfilePath As String, TBfilePath As String, SplitLogFile As String) As Boolean

        Dim mTrueColorFitsImageDataR(,), mTrueColorFitsImageDataG(,), mTrueColorFitsImageDataB(,) As Double

        Try
            Dim colorFitsImageData As Object
            Dim width As Integer
            Dim channels As Integer
            Dim newBScale As Double
            Dim newBZero As Double

            ' Get the dimensions of the image
            channels = mTrueColorFitsImageHDU.Header.GetIntValue("NAXIS", -1)

            If channels = 3 Then ' We are looking at an RGB FITS file. 
                width = mTrueColorFitsImageHDU.Header.GetIntValue("NAXIS1", 0)
                Dim height As Integer = mTrueColorFitsImageHDU.Header.GetIntValue("NAXIS2", 0)
                channels = mTrueColorFitsImageHDU.Header.GetIntValue("NAXIS3", 0)

                ' GetDoubleValue returns its default of -9999999 when the key is absent, and that
                ' value triggers the fall-back to the MainLevel setting.
                newBScale = mTrueColorFitsImageHDU.Header.GetDoubleValue("BSCALE", -9999999)
                If newBScale = -9999999 Then newBScale = PhotoRT.PM.MainLevel.BScale
                newBZero = mTrueColorFitsImageHDU.Header.GetDoubleValue("BZERO", -9999999)
                If newBZero = -9999999 Then newBZero = PhotoRT.PM.MainLevel.BZero

                ' Six steps in total: the bar starts at 1, and the five UpdateProgressBar calls on
                ' the success path bring it to its maximum of 6. SplitMinor_PB must not be Nothing
                ' here; otherwise this throws and the outer Catch logs an unexpected failure.
                SplitMinor_PB.Minimum = 1
                SplitMinor_PB.Visible = True
                SplitMinor_PB.Step = 1
                SplitMinor_PB.ForeColor = System.Drawing.Color.LimeGreen
                SplitMinor_PB.Value = 1
                SplitMinor_PB.Maximum = 6
                SplitMinor_PB.Show()
                UpdateProgressBar()

                ' Read the image data
                colorFitsImageData = mTrueColorFitsImageHDU.Kernel
                ' The reader is closed once the kernel reference has been obtained; the rest of
                ' the method works on that object.
                mColorFits.Close()
                UpdateProgressBar()

                ' Iterate over channels and store the values in the channel arrays
                ReDim mTrueColorFitsImageDataR(width - 1, height - 1)
                ReDim mTrueColorFitsImageDataG(width - 1, height - 1)
                ReDim mTrueColorFitsImageDataB(width - 1, height - 1)
                ' nom.tam.fits returns a three-axis image as nested arrays ordered plane, row,
                ' column. That is why planes, rows and samples are unpacked with GetValue in that
                ' order.
                If TypeOf colorFitsImageData Is Array Then
                    ' Get the image data array
                    Dim imageData As Array = DirectCast(colorFitsImageData, Array)

                    ' Check if the data has 3 planes (for color channels)
                    If imageData.Length = 3 Then
                        ' Extract the Red, Green, and Blue channels
                        Dim redChannel_tmp As Array = DirectCast(imageData.GetValue(0), Array)
                        Dim greenChannel_tmp As Array = DirectCast(imageData.GetValue(1), Array)
                        Dim blueChannel_tmp As Array = DirectCast(imageData.GetValue(2), Array)
                        ' Each iteration fills one row y of all three arrays, so the rows can run
                        ' in parallel without locking.
                        Parallel.For(0, height, Sub(y)
                                                    Dim rowData As Array
                                                    ' Each sample becomes raw * BSCALE + BZERO; a 16-bit
                                                    ' raw value of -32768 with BSCALE 1 and BZERO 32768
                                                    ' becomes 0.
                                                    rowData = DirectCast(redChannel_tmp.GetValue(y), Array)
                                                    For x = 0 To width - 1
                                                        ' GetValue returns Object, and the multiplication
                                                        ' relies on late binding to convert it to a number.
                                                        mTrueColorFitsImageDataR(x, y) = rowData.GetValue(x) * newBScale + newBZero
                                                    Next
                                                    rowData = DirectCast(greenChannel_tmp.GetValue(y), Array)
                                                    For x = 0 To width - 1
                                                        mTrueColorFitsImageDataG(x, y) = rowData.GetValue(x) * newBScale + newBZero
                                                    Next
                                                    rowData = DirectCast(blueChannel_tmp.GetValue(y), Array)
                                                    For x = 0 To width - 1
                                                        mTrueColorFitsImageDataB(x, y) = rowData.GetValue(x) * newBScale + newBZero
                                                    Next
                                                End Sub)
                    Else
                        ' Any plane count other than 3 is rejected here, and the progress bar is
                        ' hidden before returning.
                        File.AppendAllText(SplitLogFile, "Unsupported file format in color FITS file: " + mColorFitsFilePath + vbCrLf)
                        SplitMinor_PB.Hide()
                        Return False
                    End If
                    UpdateProgressBar()
                    ' Rest of the code for saving the individual channel images...
                    Dim filterName As String = ReplaceFileExtension(mColorFitsFilePath, "")

                    ' Each channel file is named like the mosaic outputs, with the same suffixes.
                    ' Save errors are logged inside SaveFITSTrueColor and do not change the return
                    ' value.
                    SaveFITSTrueColor(mTrueColorFitsImageDataR, TRfilePath + "\" + ExtractFileNameFromPath(filterName) + "_TR.fits", "TR")
                    UpdateProgressBar()
                    SaveFITSTrueColor(mTrueColorFitsImageDataG, TGfilePath + "\" + ExtractFileNameFromPath(filterName) + "_TG.fits", "TG")
                    UpdateProgressBar()
                    SaveFITSTrueColor(mTrueColorFitsImageDataB, TBfilePath + "\" + ExtractFileNameFromPath(filterName) + "_TB.fits", "TB")
                    SplitMinor_PB.Hide()
                    ' Lets the window repaint after the bar is hidden and before control returns
                    ' to the caller.
                    Application.DoEvents()
                    Return True
                Else
                    ' Reached when the kernel is not an array at all.
                    File.AppendAllText(SplitLogFile, "Unexpected file format in color FITS file: " + mColorFitsFilePath + vbCrLf)
                    Return False
                End If
            Else
                ' Reached only when this method is called for a file whose NAXIS is not 3;
                ' SplitColorFitsFile itself calls it only when NAXIS is 3.
                File.AppendAllText(SplitLogFile, "Not a color FITS file: " + mColorFitsFilePath + vbCrLf)
                Return False
            End If

        Catch ex As Exception
            ' Exceptions from dimension reads, array allocation, the progress bar or the parallel
            ' loop end here as False.
            File.AppendAllText(SplitLogFile, "Unexpected failure in splitting color FITS file: " + mColorFitsFilePath + vbCrLf)

            Return False
        End Try

    End Function

    ''' <summary>
    ''' Builds a channel file whose header repeats each card of the source HDU header, with NAXIS
    ''' forced to 2, FILTER set to the channel code, and NAXIS3 and BAYERPAT removed. Any failure is
    ''' logged under the output file name.
    ''' </summary>
    Private Sub SaveFITSTrueColor(imageData As Double(,), filename As String, filterName As String)

        Try
            ' Create the FITSImage object using the provided imageData and filename
            Dim mNewFitsImage As New MyFITS.FITSImage(filename, imageData, False, True)
            Dim mNewHeader As New MyFITS.FITSHeader(mNewFitsImage.Header)
            ' Copy header information from the original FITS file
            Dim currentHeader As Header = mTrueColorFitsImageHDU.Header

            ' Update the new FITS header with the relevant keyword-value pairs
            For Each entry As DictionaryEntry In currentHeader
                ' Enumerating the header yields DictionaryEntry pairs whose Value is the
                ' HeaderCard.
                Dim headerCard As HeaderCard = CType(entry.Value, HeaderCard)
                Dim keyword As String = headerCard.Key
                Dim value As String = ""
                ' A card without a value or a comment gets an empty string instead of Nothing.
                If IsSomething(headerCard.Value) Then value = headerCard.Value
                Dim comment As String = ""
                ' A 60-character comment keeps only its first 48 characters.
                If IsSomething(headerCard.Comment) Then comment = Left(headerCard.Comment, 48)

                ' Keys are compared in upper case. NAXIS is rewritten as 2 with its source comment
                ' kept, because each output holds one plane. If the source has no FILTER card, no
                ' FILTER key is added.
                If keyword.ToUpper() = "NAXIS" Then
                    mNewFitsImage.Header.SetKey(keyword, "2", comment, True, -1)
                ElseIf keyword.ToUpper() = "FILTER" Then
                    mNewFitsImage.Header.SetKey(keyword, filterName, "Color channel extracted by Phoranso", True, -1)
                Else
                    ' Every other card, including NAXIS1 and NAXIS2, is copied with its value and
                    ' comment.
                    mNewFitsImage.Header.SetKey(keyword, value, comment, True, -1)
                End If
            Next

            ' Remove unwanted keywords
            mNewFitsImage.Header.RemoveKey("NAXIS3")
            ' NAXIS3 is dropped because the loop above carried it over from the three-plane
            ' source.
            mNewFitsImage.Header.RemoveKey("BAYERPAT")

            ' Write the FITS image with the updated header
            FitsImage_WriteImage(PhotoRT.PM, mNewFitsImage, 0, Nothing)
        Catch ex As Exception
            File.AppendAllText(mSplitLogFile, "Unable to save FITS file: " + filename + vbCrLf)
        End Try

    End Sub

    ''' <summary>
    ''' Advances the bar by its Step of 1 and repaints it. Because the split runs synchronously,
    ''' DoEvents lets the window process pending paint and input messages between stages.
    ''' </summary>
    Private Sub UpdateProgressBar()

        ' Update the progress bar value and refresh the UI
        SplitMinor_PB.PerformStep()
        SplitMinor_PB.Refresh()
        Application.DoEvents()

    End Sub

End Class
