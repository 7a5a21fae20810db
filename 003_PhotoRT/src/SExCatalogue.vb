''' <summary>
''' One source row of a SExtractor catalogue produced with the "3_std" column config.
''' Positions are stored as read from the file (SExtractor 1-based coordinates).
''' </summary>
Public Class SExSource
    Public X_IMAGE       As Double
    Public Y_IMAGE       As Double
    Public XMIN_IMAGE    As Double
    Public XMAX_IMAGE    As Double
    Public YMIN_IMAGE    As Double
    Public YMAX_IMAGE    As Double
    Public FLUX_AUTO     As Double
    Public FLAGS         As Integer
    Public FWHM_IMAGE    As Double
    Public FLUX_RADIUS   As Double
    Public ELONGATION    As Double

    ''' <summary>0-based column index, taken from Y_IMAGE.</summary>
    Public ReadOnly Property ColIdx As Integer
        Get
            ' CInt rounds to nearest with halves to even, and -1 converts from 1-based. For
            ' example, Y_IMAGE 101.4 gives 100.
            Return CInt(Y_IMAGE) - 1
        End Get
    End Property
    ''' <summary>0-based row index, taken from X_IMAGE.</summary>
    Public ReadOnly Property RowIdx As Integer
        Get
            ' X_IMAGE below 0.5, including a missing column read as 0, gives -1.
            Return CInt(X_IMAGE) - 1
        End Get
    End Property
End Class

''' <summary>
''' Reads a SExtractor catalogue file produced with the "3_std" column config
''' and selects stars for PSF model construction.
''' </summary>
Public Class SExCatalogue
    Public ReadOnly Sources As List(Of SExSource)

    ''' <summary>
    ''' Instances come only from Load.
    ''' </summary>
    Private Sub New(sources As List(Of SExSource))
        Me.Sources = sources
    End Sub

    ''' <summary>
    ''' Loads a SExtractor column-format file.
    ''' Reads the optional # header lines to map column names to 0-based indices,
    ''' falling back to the known "3_std" fixed layout if no header is present,
    ''' then parses each data line into a SExSource object.
    ''' </summary>
    Public Shared Function Load(filePath As String) As SExCatalogue
        Dim result As New List(Of SExSource)

        ' -- Default 0-based column indices (known "3_std" fixed layout) --
        Dim idxX_IMAGE        As Integer = 0
        Dim idxY_IMAGE        As Integer = 1
        Dim idxXMIN_IMAGE     As Integer = 2
        Dim idxXMAX_IMAGE     As Integer = 3
        Dim idxYMIN_IMAGE     As Integer = 4
        Dim idxYMAX_IMAGE     As Integer = 5
        Dim idxFLUX_AUTO      As Integer = 6
        Dim idxFLAGS          As Integer = 7
        Dim idxFWHM_IMAGE     As Integer = 8
        Dim idxFLUX_RADIUS    As Integer = 9
        Dim idxELONGATION     As Integer = 10

        ' -- Parse optional header block ("# 1 NAME ...") to build name->idx map --
        If System.IO.File.ReadLines(filePath).Any(Function(l As String) l.TrimStart().StartsWith("#")) Then
            Dim nameToIdx As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
            For Each rawLine As String In System.IO.File.ReadLines(filePath)
                Dim trimmed As String = rawLine.Trim()
                ' Only the leading block of '#' lines is mapped. '#' lines after the first data
                ' line do not affect the column map.
                If Not trimmed.StartsWith("#") Then Exit For
                Dim tokens As String() = trimmed.TrimStart("#"c).Trim().Split({" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                ' Expecting "# N  NAME  ..." (at least 2 tokens after stripping "#")
                If tokens.Length < 2 Then Continue For
                Dim colNum As Integer
                If Integer.TryParse(tokens(0), colNum) Then
                    ' Names match case-insensitively, and a later line with the same name
                    ' overrides an earlier one.
                    nameToIdx(tokens(1)) = colNum - 1   ' convert 1-based to 0-based
                End If
            Next

            ' Override the defaults with whatever the header declared
            Dim Idx As Func(Of String, Integer) = Function(name As String) As Integer
                                                      Dim v As Integer
                                                      If nameToIdx.TryGetValue(name, v) Then Return v Else Return -1
                                                  End Function

            idxX_IMAGE = Idx("X_IMAGE")
            idxY_IMAGE = Idx("Y_IMAGE")
            idxXMIN_IMAGE = Idx("XMIN_IMAGE")
            idxXMAX_IMAGE = Idx("XMAX_IMAGE")
            idxYMIN_IMAGE = Idx("YMIN_IMAGE")
            idxYMAX_IMAGE = Idx("YMAX_IMAGE")
            idxFLUX_AUTO = Idx("FLUX_AUTO")
            idxFLAGS = Idx("FLAGS")
            idxFWHM_IMAGE = Idx("FWHM_IMAGE")
            idxFLUX_RADIUS = Idx("FLUX_RADIUS")
            idxELONGATION = Idx("ELONGATION")
        End If

        ' -- Parse data lines --
        For Each rawLine As String In System.IO.File.ReadAllLines(filePath)
            Dim trimmed As String = rawLine.Trim()
            If trimmed.Length = 0 OrElse trimmed.StartsWith("#") Then Continue For
            Dim tokens As String() = trimmed.Split({" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            ' Rows with fewer than 11 tokens are dropped even when the header maps fewer columns.
            If tokens.Length < 11 Then Continue For   ' 11 columns in the default layout (0..10)

            ' Local helper: safe column getter that returns 0 for unmapped indices
            Dim ColOf As Func(Of Integer, Double) = Function(idx As Integer) As Double
                                                       ' An index that is unmapped or past the row's end
                                                       ' reads as 0.
                                                       If idx < 0 OrElse idx >= tokens.Length Then Return 0.0
                                                       Dim v As Double
                                                       ' A failed parse leaves v at 0, so unparsable text
                                                       ' reads as 0 just like a missing column.
                                                       Double.TryParse(tokens(idx),
                                                                       Globalization.NumberStyles.Any,
                                                                       Globalization.CultureInfo.InvariantCulture, v)
                                                       Return v
                                                   End Function

            ' Get Sextractor values (corner-based, 1-indexed) for all requested
            ' columns.
            Dim src As New SExSource
            src.X_IMAGE = ColOf(idxX_IMAGE)
            src.Y_IMAGE = ColOf(idxY_IMAGE)
            src.XMIN_IMAGE = ColOf(idxXMIN_IMAGE)
            src.XMAX_IMAGE = ColOf(idxXMAX_IMAGE)
            src.YMIN_IMAGE = ColOf(idxYMIN_IMAGE)
            src.YMAX_IMAGE = ColOf(idxYMAX_IMAGE)
            src.FLUX_AUTO = ColOf(idxFLUX_AUTO)
            ' Flags are read as a double and rounded, so a non-integer field still yields an
            ' Integer.
            src.FLAGS = CInt(ColOf(idxFLAGS))
            src.FWHM_IMAGE = ColOf(idxFWHM_IMAGE)
            src.FLUX_RADIUS = ColOf(idxFLUX_RADIUS)
            src.ELONGATION = ColOf(idxELONGATION)
            result.Add(src)

        Next

        Return New SExCatalogue(result)
    End Function

    ''' <summary>
    ''' Selects up to <paramref name="maxStars"/> well-behaved zero-flag stars
    ''' suitable for PSF model construction.
    '''
    ''' Selection steps:
    '''   1. Quality filter: flags = 0, positive flux in (0, maxFlux], FWHM >= minFwhm,
    '''      elongation in (0, maxElongation] -- removes bad, saturated, tiny,
    '''      cosmic-ray, or unphysical detections.
    '''   2. FWHM clipping: compute the median FWHM and the RMS of FWHM about it.
    '''      If the RMS exceeds 0.1, remove all stars with
    '''      |FWHM_i - median| > fwhmSigmaClip * RMS (single pass).
    '''   3. Flux sort: sort survivors by FLUX_AUTO descending and take up to
    '''      maxStars, so the brightest healthy stars are used.
    ''' </summary>
    Public Function SelectPsfStars(Optional maxElongation As Double = 1.5,
                                   Optional fwhmSigmaClip As Double = 2.0,
                                   Optional maxStars As Integer = 30,
                                   Optional minFwhm As Double = 2.0,
                                   Optional maxFlux As Double = Double.MaxValue) As List(Of SExSource)
        ' --- Step 1: quality filter ---
        Dim candidates As List(Of SExSource) = Sources.Where(Function(s As SExSource) (s.FLAGS = 0) AndAlso
                                                                 (s.FLUX_AUTO > 0) AndAlso
                                                                 (s.FLUX_AUTO <= maxFlux) AndAlso
                                                                 (s.FWHM_IMAGE >= minFwhm) AndAlso
                                                                 (s.FWHM_IMAGE > 0) AndAlso
                                                                 (s.ELONGATION > 0) AndAlso
                                                                 (s.ELONGATION <= maxElongation)).ToList()
        ' Returning early keeps the median step below from indexing an empty array.
        If candidates.Count = 0 Then Return candidates

        ' --- Step 2: Median of FWHM ---
        Dim sortedFwhm() As Double = candidates.Select(Function(s As SExSource) s.FWHM_IMAGE).OrderBy(Function(v As Double) v).ToArray()
        Dim half As Integer = sortedFwhm.Length \ 2
        ' With an even count the two middle values are averaged. For example, 2.0, 2.4, 3.0 and
        ' 3.2 give 2.7.
        Dim median As Double = If(sortedFwhm.Length Mod 2 = 1, sortedFwhm(half), (sortedFwhm(half - 1) + sortedFwhm(half)) / 2.0)

        ' --- Step 3: FWHM RMS around the median ---
        Dim rms As Double = Math.Sqrt(sortedFwhm.Average(Function(v As Double) (v - median) * (v - median)))
        ' At 0.1 px or less no clipping happens. For example, a median of 3, rms of 0.5 and
        ' fwhmSigmaClip of 2 keep FWHM in [2, 4].
        If rms > 0.1 Then
            candidates = candidates.Where(Function(s As SExSource) (Math.Abs(s.FWHM_IMAGE - median) <= (fwhmSigmaClip * rms))).ToList()
        End If

        ' --- Step 4: sort by FLUX_AUTO descending and cap at maxStars ---
        Return candidates.OrderByDescending(Function(s As SExSource) s.FLUX_AUTO).Take(maxStars).ToList()
    End Function
End Class
