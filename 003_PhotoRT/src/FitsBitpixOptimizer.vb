Option Compare Text

Imports System.IO
Imports System.Text
Imports System.Globalization
Imports System.Threading.Tasks

Public Module FitsBitpixOptimizer
    Private Const FitsBlockSize As Integer = 2880
    Private Const FitsCardSize As Integer = 80

    ''' <summary>
    ''' Decodes a single pixel value from the raw file byte buffer into its physical value.
    ''' </summary>
    Private Function ReadPhysicalValue(fileBytes As Byte(), headerLength As Integer, i As Integer, bytesPerPixel As Integer, bitpix As Integer, bzero As Double, bscale As Double) As Double
        Dim offset As Integer = headerLength + i * bytesPerPixel
        Dim val As Double
        Select Case bitpix
            Case 8 : val = fileBytes(offset)
            Case 16 : val = ReadInt16BE(fileBytes, offset)
            Case 32 : val = ReadInt32BE(fileBytes, offset)
            Case 64 : val = ReadInt64BE(fileBytes, offset)
            Case -32 : val = ReadSingleBE(fileBytes, offset)
            Case -64 : val = ReadDoubleBE(fileBytes, offset)
            Case Else
                Throw New NotSupportedException($"BITPIX {bitpix} is not supported")
        End Select
        Return val * bscale + bzero
    End Function

    ''' <summary>
    ''' An enum to control the downcasting behavior. 
    ''' </summary>
    Public Enum FitsFloatDowncastPolicy
        ''' <summary>
        ''' Round-trip must produce the EXACT same values as pixels are single-precision
        ''' </summary>
        ExactRoundTrip = 0

        ''' <summary>
        ''' Allow a relative tolerance to allow 32BIT downcasting 
        ''' </summary>
        RelativeTolerance = 1
    End Enum

    ''' <summary>
    ''' Rewrites the FITS file at <paramref name="destPath"/> using the smallest BITPIX that can represent 
    ''' the physical pixel data in <paramref name="sourcePath"/>. This goes through the entire process of parsing 
    ''' the header, calculating the physical min/max of the data, determining the new BITPIX (and BZERO/BSCALE scaling if needed), 
    ''' then writing out a new header with updated cards where data is written in that new format.
    '''
    ''' This function only converts BZERO/BSCALE and BITPIX of images. The source file is not modified. The destination file 
    ''' will contain the repacked FITS data. If the source file cannot be read or parsed, 
    ''' or if the source BITPIX is not supported, an exception will be thrown.
    ''' 
    ''' BITPIX supported: 
    ''' 8, 16, 32, 64 (integer)
    ''' -32, -64 (float)
    ''' </summary>
    ''' <param name="sourcePath">
    ''' Full path to the input FITS file. If the BITPIX of the source file 
    ''' is not properly identified as supported, an exception will be thrown.
    ''' </param>
    ''' <param name="destPath">
    ''' Full path to the output (repacked) FITS file.
    ''' </param>
    ''' <param name="allowFloatDowncast">
    ''' If <c>True</c> and the source is -64 that can be represented losslessly as -32
    ''' single-precision floats, the destination will be -32 instead of -64.
    ''' The downcast is skipped when it would lose any precision whatsoever, unless 
    ''' you choose a different policy such as <see cref="FitsFloatDowncastPolicy.RelativeTolerance"/> 
    ''' downcast algorithm.
    ''' </param>
    ''' <param name="floatDowncastPolicy">
    ''' Policy regarding lossy -64->-32 float downcast.
    ''' </param>
    ''' <param name="floatDowncastRelativeTolerance">
    ''' Only relevant when <paramref name="floatDowncastPolicy"/> is set to <see cref="FitsFloatDowncastPolicy.RelativeTolerance"/> as a downcasting policy.
    ''' </param>
    ''' <param name="knownMin">
    ''' Optional pre-computed physical minimum. When supplied together 
    ''' with <paramref name="knownMax"/>, the function skips the min/max pixel scan.
    ''' </param>
    ''' <param name="knownMax">Optional pre-computed physical maximum. See <paramref name="knownMin"/>.</param>
    ''' <exception cref="InvalidDataException">
    ''' Thrown if a required header keyword is missing.
    ''' </exception>
    ''' <exception cref="NotSupportedException">
    ''' Thrown if the source BITPIX is not supported. 
    ''' </exception>
    Public Sub RepackToMinimalBitpix(sourcePath As String, destPath As String,
                                     Optional allowFloatDowncast As Boolean = True,
                                     Optional floatDowncastPolicy As FitsFloatDowncastPolicy = 
                                              FitsFloatDowncastPolicy.ExactRoundTrip,
                                     Optional floatDowncastRelativeTolerance As Double = 1.0E-6,
                                     Optional knownMin As Double? = Nothing,
                                     Optional knownMax As Double? = Nothing)

        ' --- Read source file ---
        Dim fileBytes As Byte() = File.ReadAllBytes(sourcePath)
        Dim pos As Integer = 0

        ' --- Parse header cards ---
        Dim cards As New List(Of String)
        Dim headerLength As Integer = 0
        Dim foundEnd As Boolean = False
        While Not foundEnd
            For n As Integer = 0 To 35
                Dim line As String = Encoding.ASCII.GetString(fileBytes, pos + n * FitsCardSize, FitsCardSize)
                cards.Add(line)
                If line.Substring(0, 8).TrimEnd() = "END" Then
                    foundEnd = True
                    Exit For
                End If
            Next
            pos += FitsBlockSize
        End While
        headerLength = pos


        ' --- Read original pixel format ---
        Dim bitpix As Integer = CInt(GetCardValueDouble(cards, "BITPIX"))
        Dim naxis As Integer = CInt(GetCardValueDouble(cards, "NAXIS"))
        Dim axes As New List(Of Integer)
        For ax As Integer = 1 To naxis
            axes.Add(CInt(GetCardValueDouble(cards, "NAXIS" & ax.ToString())))
        Next
        Dim bzero As Double = GetCardValueOrDefault(cards, "BZERO", 0.0)
        Dim bscale As Double = GetCardValueOrDefault(cards, "BSCALE", 1.0)

        ' --- Calculate total pixel count ---
        Dim pixelCount As Integer = 1 : For Each a In axes : pixelCount *= a : Next
        Dim bytesPerPixel As Integer = Math.Abs(bitpix) \ 8
        Dim data(pixelCount - 1) As Double

        ' Skip scan if caller has supplied the values.
        Dim minMaxProvided As Boolean = knownMin.HasValue AndAlso knownMax.HasValue
        Dim sourceIsInteger As Boolean = bitpix > 0 AndAlso bscale = Math.Floor(bscale) AndAlso bzero = Math.Floor(bzero)

        ' Track physical min/max
        Dim physMinG As Double = If(minMaxProvided, knownMin.Value, Double.PositiveInfinity)
        Dim physMaxG As Double = If(minMaxProvided, knownMax.Value, Double.NegativeInfinity)
        Dim isIntegral As Boolean = sourceIsInteger
        Dim lockMin As New Object

        ' -- Decode all pixels into physical doubles while tracking min and max
        If minMaxProvided AndAlso sourceIsInteger Then
            ' Fast path: only decode, min/max already known, isIntegral is determined by the BITPIX sign and whole scaling.
            Parallel.For(0, pixelCount, Sub(i)
                                            data(i) = ReadPhysicalValue(fileBytes, headerLength, i, bytesPerPixel, bitpix, bzero, bscale)
                                        End Sub)
        Else
            ' Scan path: need values, minimum, maximum, integrality(lazy)
            Parallel.For(0, pixelCount, Function() (Double.PositiveInfinity, Double.NegativeInfinity, True),
                                            Function(i, state, local)
                                                Dim v As Double = ReadPhysicalValue(fileBytes, headerLength, i, bytesPerPixel, bitpix, bzero, bscale)
                                                data(i) = v
                                                If Not minMaxProvided Then
                                                    If v < local.Item1 Then local.Item1 = v
                                                    If v > local.Item2 Then local.Item2 = v
                                                End If
                                                If Not sourceIsInteger Then
                                                    If local.Item3 AndAlso v <> Math.Floor(v) Then local.Item3 = False
                                                End If
                                                Return local
                                            End Function,
                                            Sub(local)
                                                SyncLock lockMin
                                                    If Not minMaxProvided Then
                                                        If local.Item1 < physMinG Then physMinG = local.Item1
                                                        If local.Item2 > physMaxG Then physMaxG = local.Item2
                                                    End If
                                                    If Not sourceIsInteger Then
                                                        If local.Item3 = False Then isIntegral = False
                                                    End If
                                                End SyncLock
                                            End Sub)
        End If

        ' --- Determine new BITPIX and scaling factors ---
        Dim newBitpix As Integer
        Dim newBzero As Double
        Dim newBscale As Double
        DetermineNewBitpix(physMinG, physMaxG, isIntegral, bitpix, bzero, bscale, allowFloatDowncast, floatDowncastPolicy, floatDowncastRelativeTolerance, data, newBitpix, newBzero, newBscale)

        ' --- Encode physical -> file values and write ---
        Dim newBytesPerPixel As Integer = Math.Abs(newBitpix) \ 8
        Dim outData(pixelCount * newBytesPerPixel - 1) As Byte
        Parallel.For(0, pixelCount, Sub(i)
                                        Dim rawInt As Double = (data(i) - newBzero) / newBscale
                                        Dim off As Integer = i * newBytesPerPixel
                                        Select Case newBitpix
                                            Case 8 : outData(off) = CByte(rawInt)
                                            Case 16 : WriteInt16BE(outData, off, CShort(rawInt))
                                            Case 32 : WriteInt32BE(outData, off, CInt(rawInt))
                                            Case 64 : WriteInt64BE(outData, off, CLng(rawInt))
                                            Case -32 : WriteSingleBE(outData, off, CSng(rawInt))
                                            Case -64 : WriteDoubleBE(outData, off, rawInt)
                                        End Select
                                    End Sub)

        ' --- Build new header cards ---
        Dim newCards As New List(Of String)(cards)

        ' Replace (or insert) BITPIX
        ReplaceOrInsertCard(newCards, "BITPIX", newBitpix)

        ' Update BZERO/BSCALE as needed
        If newBzero <> 0.0 Then
            ReplaceOrInsertCard(newCards, "BZERO", newBzero)
        Else
            RemoveCard(newCards, "BZERO")
        End If

        If newBscale <> 1.0 Then
            ReplaceOrInsertCard(newCards, "BSCALE", newBscale)
        Else
            RemoveCard(newCards, "BSCALE")
        End If

        Dim newHdrBytes As Byte() = BuildHeaderBytes(newCards)
        Dim paddedData As Byte() = PadToBlockSize(outData)

        ' --- Write output file ---
        Using outStream As New FileStream(destPath, FileMode.Create, FileAccess.Write)
            outStream.Write(newHdrBytes, 0, newHdrBytes.Length)
            outStream.Write(paddedData, 0, paddedData.Length)
        End Using

    End Sub

    ' --- Byte-order helpers ---

    Private Function ReadInt16BE(buf As Byte(), offset As Integer) As Short
        Dim tmp(1) As Byte : Buffer.BlockCopy(buf, offset, tmp, 0, 2) : Array.Reverse(tmp)
        Return BitConverter.ToInt16(tmp, 0)
    End Function

    Private Function ReadInt32BE(buf As Byte(), offset As Integer) As Integer
        Dim tmp(3) As Byte : Buffer.BlockCopy(buf, offset, tmp, 0, 4) : Array.Reverse(tmp)
        Return BitConverter.ToInt32(tmp, 0)
    End Function

    Private Function ReadInt64BE(buf As Byte(), offset As Integer) As Long
        Dim tmp(7) As Byte : Buffer.BlockCopy(buf, offset, tmp, 0, 8) : Array.Reverse(tmp)
        Return BitConverter.ToInt64(tmp, 0)
    End Function

    Private Function ReadSingleBE(buf As Byte(), offset As Integer) As Single
        Dim tmp(3) As Byte : Buffer.BlockCopy(buf, offset, tmp, 0, 4) : Array.Reverse(tmp)
        Return BitConverter.ToSingle(tmp, 0)
    End Function

    Private Function ReadDoubleBE(buf As Byte(), offset As Integer) As Double
        Dim tmp(7) As Byte : Buffer.BlockCopy(buf, offset, tmp, 0, 8) : Array.Reverse(tmp)
        Return BitConverter.ToDouble(tmp, 0)
    End Function

    Private Sub WriteInt16BE(dest As Byte(), offset As Integer, value As Short)
        Dim tmp() As Byte = BitConverter.GetBytes(value) : Array.Reverse(tmp)
        Buffer.BlockCopy(tmp, 0, dest, offset, 2)
    End Sub

    Private Sub WriteInt32BE(dest As Byte(), offset As Integer, value As Integer)
        Dim tmp() As Byte = BitConverter.GetBytes(value) : Array.Reverse(tmp)
        Buffer.BlockCopy(tmp, 0, dest, offset, 4)
    End Sub

    Private Sub WriteInt64BE(dest As Byte(), offset As Integer, value As Long)
        Dim tmp() As Byte = BitConverter.GetBytes(value) : Array.Reverse(tmp)
        Buffer.BlockCopy(tmp, 0, dest, offset, 8)
    End Sub

    Private Sub WriteSingleBE(dest As Byte(), offset As Integer, value As Single)
        Dim tmp() As Byte = BitConverter.GetBytes(value) : Array.Reverse(tmp)
        Buffer.BlockCopy(tmp, 0, dest, offset, 4)
    End Sub

    Private Sub WriteDoubleBE(dest As Byte(), offset As Integer, value As Double)
        Dim tmp() As Byte = BitConverter.GetBytes(value) : Array.Reverse(tmp)
        Buffer.BlockCopy(tmp, 0, dest, offset, 8)
    End Sub


    ''' <summary>
    ''' Determines the smallest BITPIX (and corresponding BZERO/BSCALE scaling) needed
    ''' to represent the physical pixel values <paramref name="data"/> in the range
    ''' <paramref name="minV"/> to <paramref name="maxV"/>.
    ''' 
    ''' Integral pixel data is mapped to the smallest signed or unsigned integer type that 
    ''' fits. BZERO is set when an offset is required to store unsigned 16 or 32 bit data.
    ''' Float data keeps its original BITPIX and scaling unless a -64 -> -32 downcast is
    ''' allowed and passes the selected policy.
    ''' </summary>
    ''' <param name="minV"> Minimum physical value of the pixel data. </param>
    ''' <param name="maxV"> Maximum physical value of the pixel data.</param>
    ''' <param name="isIntegral">
    ''' <c>True</c> when every pixel value is a whole number (BITPIX > 0); enables the
    ''' integer repacking logic.
    ''' </param>
    ''' <param name="currentBitpix">BITPIX of the source file (used for the float->float decision).</param>
    ''' <param name="currentBzero">Current BZERO value from the source header.</param>
    ''' <param name="currentBscale">Current BSCALE value from the source header.</param>
    ''' <param name="allowFloatDowncast">
    ''' Enables -64->-32 downcasting when lossless or within tolerance.
    ''' </param>
    ''' <param name="policy">
    ''' <see cref="FitsFloatDowncastPolicy.ExactRoundTrip"/> for loss-free
    ''' round-trip; <see cref="FitsFloatDowncastPolicy.RelativeTolerance"/> for cases where 
    ''' a relative error within the given tolerance is acceptable.
    ''' </param>
    ''' <param name="relativeTolerance">Relative error ceiling when RelativeTolerance is selected.</param>
    ''' <param name="data">
    ''' Pre-decoded physical pixel values (same array produced by the main repack loop).
    ''' Required for the -64->-32 round-trip check; not used for integer repacking.
    ''' </param>
    ''' <param name="outBitpix">Receives the selected output BITPIX.</param>
    ''' <param name="outBzero">Receives the output BZERO scaling value.</param>
    ''' <param name="outBscale">Receives the output BSCALE scaling value.</param>
    Private Sub DetermineNewBitpix(minV As Double, maxV As Double, 
                                   isIntegral As Boolean, 
                                   currentBitpix As Integer, currentBzero As Double, currentBscale As Double, 
                                   allowFloatDowncast As Boolean, policy As FitsFloatDowncastPolicy, relativeTolerance As Double, 
                                   data As Double(), 
                                   ByRef outBitpix As Integer, ByRef outBzero As Double, ByRef outBscale As Double)

        If isIntegral Then
            ' =============================================
            ' Integer repacking
            '
            ' Signed types are stored natively without BZERO. Unsigned 16 and 32 bit
            ' data is stored with BZERO set to half of the unsigned range.
            ' The first range that contains the data decides the BITPIX.
            ' =============================================
            If minV >= 0 AndAlso maxV <= 255 Then
                ' Unsigned byte: [0, 255] -> 0 to 255 unsigned (no BZERO)
                outBitpix = 8
                outBzero = 0.0
                outBscale = 1.0
            ElseIf minV >= -32768 AndAlso maxV <= 32767 Then
                ' Signed short: [-32768, 32767] -> native signed (no BZERO)
                outBitpix = 16
                outBzero = 0.0
                outBscale = 1.0
            ElseIf minV >= 0 AndAlso maxV <= 65535 Then
                ' Unsigned short: [0, 65535] -> BZERO = 32768.0
                outBitpix = 16
                outBzero = 32768.0
                outBscale = 1.0
            ElseIf minV >= -2147483648 AndAlso maxV <= 2147483647 Then
                ' Signed integer: [-2.1e9 , 2.1e9] -> native signed (no BZERO)
                outBitpix = 32
                outBzero = 0.0
                outBscale = 1.0
            ElseIf minV >= 0 AndAlso maxV <= 4294967295 Then
                ' Unsigned integer: [0, 4.3e9] -> BZERO = 2147483648.0
                outBitpix = 32
                outBzero = 2147483648.0
                outBscale = 1.0
            Else
                outBitpix = 64
                outBzero = 0.0
                outBscale = 1.0
            End If

        Else

            ' =============================================
            ' Float -> Float downcasting 
            ' =============================================
            If allowFloatDowncast AndAlso currentBitpix = -64 Then

                Dim canDowncast As Boolean = True

                If policy = FitsFloatDowncastPolicy.ExactRoundTrip Then
                    ' A simple round-trip compares physical Double val to the cast-up version of 
                    ' the cast-down Single val. Disqualified if non-equal
                    Parallel.For(0, data.Length, Sub(i, state)
                                                     Dim f As Single = CSng(data(i))
                                                     If f <> data(i) Then
                                                         canDowncast = False
                                                         state.Stop()
                                                     End If
                                                 End Sub)
                Else ' = FitsFloatDowncastPolicy.RelativeTolerance
                    ' If Relative error is assumed, the relative difference between the Double val and its 
                    ' cast-down single value is measured. If the relative difference is not more than "relativeTolerance"
                    ' then it is close enough. If any double val is outside this 
                    ' bound of relativeTolerance, it is disqualified
                    Parallel.For(0, data.Length, Sub(i, state)
                                                     Dim d As Double = data(i)
                                                     Dim f As Single = CSng(d)
                                                     ' Relative error with respect to the magnitude of the double value.
                                                     ' Clamp the floor to 1e-300 so the formula does not divide by zero at a 0.0000 value.
                                                     Dim scale As Double = Math.Max(Math.Abs(d), 1.0E-300)
                                                     Dim relErr As Double = Math.Abs(f - d) / scale
                                                     If relErr > relativeTolerance Then
                                                         canDowncast = False
                                                         state.Stop()
                                                     End If
                                                 End Sub)
                End If

                If canDowncast Then
                    outBitpix = -32
                    outBzero = 0.0
                    outBscale = 1.0
                    Return
                End If
            End If

            ' Fall through: keep the original BitPix type 
            outBitpix = currentBitpix
            outBzero = currentBzero
            outBscale = currentBscale
        End If

    End Sub

    Private Function FindCardRawValue(cards As List(Of String), keyword As String) As String
        ' Returns the value portion of the first matching card, stripped of
        ' inline comments and quotes. Returns Nothing when not found.
        Dim searchKey As String = keyword.PadRight(8)
        For Each card In cards
            If card.Substring(0, 8) = searchKey Then
                Dim valPart As String = card.Substring(8).TrimStart()
                If valPart.StartsWith("=") Then valPart = valPart.Substring(1)
                Dim slashIdx As Integer = valPart.IndexOf("/"c)
                Dim valueStr As String = If(slashIdx >= 0, valPart.Substring(0, slashIdx), valPart)
                Return valueStr.Trim().Trim("'"c).Trim()
            End If
        Next
        Return Nothing
    End Function

    Private Function GetCardValueDouble(cards As List(Of String), keyword As String) As Double
        Dim valueStr As String = FindCardRawValue(cards, keyword)
        If valueStr Is Nothing Then
            Throw New InvalidDataException($"Keyword {keyword} not found in header")
        End If
        Return Double.Parse(valueStr, CultureInfo.InvariantCulture)
    End Function

    Private Function GetCardValueOrDefault(cards As List(Of String), keyword As String, def As Double) As Double
        Dim valueStr As String = FindCardRawValue(cards, keyword)
        If valueStr Is Nothing Then Return def
        Return Double.Parse(valueStr, CultureInfo.InvariantCulture)
    End Function

    Private Sub RemoveCard(cards As List(Of String), keyword As String)
        Dim searchKey As String = keyword.PadRight(8)
        cards.RemoveAll(Function(c) c.Substring(0, 8) = searchKey)
    End Sub

    Private Sub ReplaceOrInsertCard(cards As List(Of String), keyword As String, value As Double)
        Dim searchKey As String = keyword.PadRight(8)
        Dim newCard As String = FormatNumericCard(keyword, value)
        For i As Integer = 0 To cards.Count - 1
            If cards(i).Substring(0, 8) = searchKey Then
                cards(i) = newCard
                Return
            End If
        Next
        Dim endIdx As Integer = cards.FindIndex(Function(c) c.Substring(0, 8).TrimEnd() = "END")
        If endIdx < 0 Then endIdx = cards.Count
        cards.Insert(endIdx, newCard)
    End Sub

    Private Function FormatNumericCard(keyword As String, value As Double) As String
        Dim kw As String = keyword.PadRight(8)
        Dim valueStr As String
        If value = Math.Floor(value) AndAlso Math.Abs(value) < 1.0E+15 Then
            valueStr = CLng(value).ToString(CultureInfo.InvariantCulture)
        Else
            valueStr = value.ToString("G15", CultureInfo.InvariantCulture)
        End If
        Dim raw As String = $"{kw}= {valueStr.PadLeft(20)}"
        Return raw.PadRight(FitsCardSize).Substring(0, FitsCardSize)
    End Function

    Private Function BuildHeaderBytes(cards As List(Of String)) As Byte()
        ' Remove any existing END card, append a fresh one, and pad to a multiple
        ' of 36 cards (= exactly 1 or more FITS blocks).
        cards.RemoveAll(Function(c) c.Substring(0, 8).TrimEnd() = "END")
        cards.Add("END".PadRight(FitsCardSize))

        ' Pad to exactly fill 36-card FITS blocks
        Dim totalCards As Integer = cards.Count
        Dim blockCards As Integer = 36
        Dim paddedCards As Integer = (totalCards + blockCards - 1) \ blockCards * blockCards

        Dim sb As New StringBuilder(paddedCards * FitsCardSize)
        For Each card In cards
            sb.Append(card.PadRight(FitsCardSize).Substring(0, FitsCardSize))
        Next
        For n As Integer = totalCards To paddedCards - 1
            sb.Append("".PadRight(FitsCardSize))
        Next
        Return Encoding.ASCII.GetBytes(sb.ToString())
    End Function

    Private Function PadToBlockSize(data As Byte()) As Byte()
        ' Returns a copy of 'data' padded to the next 2880-byte FITS block boundary
        ' if necessary. If the length is already aligned the original array is returned
        ' unchanged.
        Dim remainder As Integer = data.Length Mod FitsBlockSize
        If remainder = 0 Then Return data
        Dim padded(data.Length + (FitsBlockSize - remainder) - 1) As Byte
        Buffer.BlockCopy(data, 0, padded, 0, data.Length)
        Return padded
    End Function

End Module
