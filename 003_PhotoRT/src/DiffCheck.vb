Option Compare Text

Imports System.IO

Public Module DiffCheck

    ' =====================================================================
    ' Rapid image-difference health checker.
    '   * CheckAlignment()           -- grid-free WCS alignment check of two
    '     AstrometrySolver resamp catalogs.
    '   * FindTransientCandidates()  -- mask known stars from the difference
    '     catalog.
    '   * RejectDipoles()            -- dipole-reject candidates against the
    '     signal map.
    '   * TransientReport()          -- formatted candidate report for tuning.
    ' SExtractor catalogs are read as ASCII (asc_params columns, whitespace
    ' separated).
    ' =====================================================================

    ' SExtractor column names used for the centroid.
    Private Const CENTROID_X As String = "X_IMAGE"
    Private Const CENTROID_Y As String = "Y_IMAGE"

    ' ---------------------------------------------------------------- catalog

    Public Structure Star
        Public X As Double          ' X_IMAGE
        Public Y As Double          ' Y_IMAGE
        Public Flux As Double       ' FLUX_AUTO
        Public Flags As Integer     ' FLAGS
        Public Fwhm As Double       ' FWHM_IMAGE (px)
        Public Elong As Double      ' ELONGATION (a/b, 1 = round; >1 = trail)
        Public Theta As Double      ' THETA_IMAGE (PA of major axis, deg)
    End Structure

    ' SExtractor ASCII column order as emitted by asc_params.  Used because
    ' the ASCII catalog omits the per-column `# N NAME ...` header lines.
    Private ReadOnly ASCII_COLUMN_ORDER() As String = {
        "X_IMAGE", "Y_IMAGE", "XMIN_IMAGE", "XMAX_IMAGE",
        "YMIN_IMAGE", "YMAX_IMAGE", "FLUX_AUTO", "FLAGS",
        "FWHM_IMAGE", "FLUX_RADIUS", "ELONGATION", "THETA_IMAGE"}

    ''' <summary>
    ''' Read an SExtractor ASCII catalog.  Returns the rows as a list
    ''' of Star structures.
    ''' </summary>
    Private Function ReadCatalog(path As String) As List(Of Star)
        Dim colIdx As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        For i As Integer = 0 To ASCII_COLUMN_ORDER.Length - 1
            colIdx(ASCII_COLUMN_ORDER(i)) = i
        Next

        Dim stars As New List(Of Star)
        For Each raw In File.ReadAllLines(path)
            Dim l As String = raw.Trim()
            If l = "" OrElse l.StartsWith("#") Then Continue For

            Dim tok() As String = l.Split({" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            ' Rows with fewer tokens than the fixed column list are skipped whole; no partial star
            ' is built.
            If tok.Length < ASCII_COLUMN_ORDER.Length Then Continue For

            Dim s As New Star
            s.X = GetCol(tok, colIdx, CENTROID_X, Double.NaN)
            s.Y = GetCol(tok, colIdx, CENTROID_Y, Double.NaN)
            s.Flux = GetCol(tok, colIdx, "FLUX_AUTO", 0.0)
            ' An unparseable FLAGS reads as 0, so such a row counts as unflagged.
            s.Flags = CInt(GetCol(tok, colIdx, "FLAGS", 0))
            s.Fwhm = GetCol(tok, colIdx, "FWHM_IMAGE", Double.NaN)
            s.Elong = GetCol(tok, colIdx, "ELONGATION", 1.0)
            s.Theta = GetCol(tok, colIdx, "THETA_IMAGE", 0.0)

            ' Only X and Y are required. Other unparseable fields take defaults: Flux 0, Flags 0,
            ' Fwhm NaN, Elong 1, Theta 0.
            If Not Double.IsNaN(s.X) AndAlso Not Double.IsNaN(s.Y) Then stars.Add(s)
        Next
        Return stars
    End Function

    Private Function GetCol(v() As String, col As Dictionary(Of String, Integer),
                            name As String, def As Double) As Double
        Dim i As Integer
        ' A name missing from the column map, or an index past the row length, yields the default.
        If col.TryGetValue(name, i) AndAlso i < v.Length Then
            Dim d As Double
            ' Invariant culture, so a '.' decimal point parses regardless of the machine locale.
            If Double.TryParse(v(i), Globalization.NumberStyles.Float,
                              Globalization.CultureInfo.InvariantCulture, d) Then
                Return d
            End If
        End If
        Return def
    End Function

    ' ------------------------------------------------------- small statistics

    Private Function Pick(a As List(Of Double), keep() As Boolean) As List(Of Double)
        Dim r As New List(Of Double)
        For i As Integer = 0 To a.Count - 1
            ' keep must be at least as long as a.
            If keep(i) Then r.Add(a(i))
        Next
        Return r
    End Function

    Private Function Median(a As List(Of Double)) As Double
        If a.Count = 0 Then Return Double.NaN
        Dim s As New List(Of Double)(a)
        s.Sort()
        Dim n As Integer = s.Count
        If (n And 1) = 1 Then
            Return s((n - 1) \ 2)
        Else
            ' An even count averages the middle pair: {1,2,3,4} gives 2.5. The sort works on a
            ' copy, so the caller's order is unchanged.
            Return 0.5 * (s(n \ 2 - 1) + s(n \ 2))
        End If
    End Function

    ' Robust sigma = 1.4826 * MAD (consistent with normal scatter).
    Private Function RobustStd(a As List(Of Double)) As Double
        ' Example: {1,2,3,4,100} has median 3, deviations {2,1,0,1,97}, MAD 1, sigma 1.4826; the
        ' outlier barely moves it.
        If a.Count < 2 Then Return 0.0
        Dim med As Double = Median(a)
        Dim dev As New List(Of Double)
        For Each v As Double In a
            dev.Add(Math.Abs(v - med))
        Next
        Return 1.4826 * Median(dev)
    End Function

    Private Function Percentile(a As List(Of Double), p As Double) As Double
        If a.Count = 0 Then Return Double.NaN
        Dim s As New List(Of Double)(a)
        s.Sort()
        If p <= 0 Then Return s(0)
        If p >= 1 Then Return s(s.Count - 1)
        ' Linear interpolation between order statistics: four values at p = 0.25 give pos 0.75,
        ' that is 0.25*s(0) + 0.75*s(1).
        Dim pos As Double = p * (s.Count - 1)
        Dim lo As Integer = CInt(Math.Floor(pos))
        Dim hi As Integer = CInt(Math.Ceiling(pos))
        Dim f As Double = pos - lo
        Return s(lo) * (1.0 - f) + s(hi) * f
    End Function

    Private Function Pearson(a As List(Of Double), b As List(Of Double)) As Double
        Dim n As Integer = a.Count
        Dim ma As Double = a.Average()
        Dim mb As Double = b.Average()
        Dim num As Double = 0.0, da As Double = 0.0, db As Double = 0.0
        For i As Integer = 0 To n - 1
            Dim da_ As Double = a(i) - ma
            Dim db_ As Double = b(i) - mb
            num += da_ * db_
            da += da_ * da_
            db += db_ * db_
        Next
        ' Zero variance in either list returns 0 instead of dividing by zero. b must hold at least
        ' a.Count values.
        If da = 0 OrElse db = 0 Then Return 0.0
        Return num / Math.Sqrt(da * db)
    End Function

    ' ----------------------------------------------------------- alignment

    Public Structure AlignResult
        Public NRaw As Integer           ' pairs from nearest-neighbour match
        Public NClipped As Integer       ' pairs used after sigma clip
        ''' <summary>
        ''' Science minus reference (px), median over the clipped pairs.
        ''' </summary>
        Public MedianDx As Double
        Public MedianDy As Double
        Public ScatterX As Double
        Public ScatterY As Double
        Public RmsD As Double
        Public EdgeCorr As Double
        Public Aligned As Boolean                           ' residual diagnostic (<~0.2 px)
        Public Ref As FrameQuality                          ' per-frame health (reference)
        Public Sci As FrameQuality                          ' per-frame health (science)
        Public FramesTrailed As Boolean                     ' either frame elongated
        Public TrailMismatchDeg As Double                   ' |PA_ref - PA_sci| (deg); NaN if either unknown
        Public TrailsMismatched As Boolean                  ' trailed, but directions differ
        Public RegistrationReady As Boolean                 ' robust median offset within tolerance
        Public OverallReady As Boolean                      ' safe to difference (ready; may add warnings)
        Public Warnings As List(Of String)                  ' readiness caveats
        Public Report As String                             ' human-readable summary
    End Structure

    ' Per-frame health from SExtractor morphology.
    Public Structure FrameQuality
        Public NStars As Integer       ' unflagged stars
        Public MedianFwhm As Double    ' px; compact frame ~ instrumental PSF
        Public MedianElong As Double   ' a/b; ~1 = round, >1 = trailed
        Public TrailPA As Double       ' circular-mean THETA_IMAGE (deg) of elongated stars; NaN if none
        Public PASpread As Double      ' robust (MAD) scatter of that PA (deg)
        Public Trailed As Boolean      ' median elongation >= elongTrailThresh
    End Structure

    Private Function FrameLine(tag As String, q As FrameQuality) As String
        Dim pa As String = If(Double.IsNaN(q.TrailPA), "n/a",
            String.Format(Globalization.CultureInfo.InvariantCulture, "{0:0.} deg (spread {1:0.})", q.TrailPA, q.PASpread))
        Return String.Format(Globalization.CultureInfo.InvariantCulture,
            "{0}: {1} stars | FWHM {2:0.00} px | elong {3:0.000} | trail PA {4}{5}",
            tag, q.NStars, q.MedianFwhm, q.MedianElong, pa,
            If(q.Trailed, "  [trailed]", ""))
    End Function

    ''' <summary>
    ''' Grid-free WCS alignment check of a reference catalog and a science
    ''' catalog (the resamp .cat files from AstrometrySolver).  The robust
    ''' median offset of the matched stars is the primary gate for
    ''' registration; scatter and edge trend are diagnostics.  Per-frame
    ''' morphology (FWHM / elongation / trail direction) is reported and
    ''' reconciled: round frames are fine; trailed frames are handled by
    ''' detect-and-mask.
    ''' </summary>
    Public Function CheckAlignment(refCatPath As String, sciCatPath As String,
                                   Optional matchRadius As Double = 2.0,
                                   Optional maxOffset As Double = 3.0,
                                   Optional maxElongation As Double = 1.7,
                                   Optional fluxFloorPercentile As Double = 0.25,
                                   Optional clipSigma As Double = 3.0,
                                   Optional elongTrailThresh As Double = 1.15,
                                   Optional trailPAMatchTol As Double = 15.0,
                                   Optional maxMedianOffset As Double = 0.1,
                                   Optional imageWidth As Double = 0.0,
                                   Optional imageHeight As Double = 0.0) As AlignResult

        Dim refStars As List(Of Star) = ReadCatalog(refCatPath)
        Dim sciStars As List(Of Star) = ReadCatalog(sciCatPath)

        ' Per-frame morphology.  Compact, round frames are fine; trailed
        ' frames are handled by detect-and-mask.
        Dim res As New AlignResult
        res.Ref = AssessFrameFromStars(refStars, maxElongation, fluxFloorPercentile, elongTrailThresh)
        res.Sci = AssessFrameFromStars(sciStars, maxElongation, fluxFloorPercentile, elongTrailThresh)
        res.FramesTrailed = res.Ref.Trailed OrElse res.Sci.Trailed
        res.TrailMismatchDeg = Double.NaN
        res.TrailsMismatched = False
        If Not Double.IsNaN(res.Ref.TrailPA) AndAlso Not Double.IsNaN(res.Sci.TrailPA) Then
            res.TrailMismatchDeg = AngleDiff(res.Ref.TrailPA, res.Sci.TrailPA)
            res.TrailsMismatched = res.TrailMismatchDeg > trailPAMatchTol
        End If

        ' Quality-cut measurement catalog (bright + compact).
        Dim refMeas As List(Of Star) = QualityCut(refStars, maxElongation, fluxFloorPercentile)
        Dim sciMeas As List(Of Star) = QualityCut(sciStars, maxElongation, fluxFloorPercentile)

        ' Nearest-neighbour matching: each reference star -> its closest science
        ' star within matchRadius, claiming that science star (one-to-one).
        Dim claimed As New HashSet(Of Integer)
        Dim dXs As New List(Of Double)
        Dim dYs As New List(Of Double)
        Dim xRefs As New List(Of Double)
        Dim yRefs As New List(Of Double)
        For Each s In refMeas
            Dim bestI As Integer = -1
            ' The comparison is strict, so a pair at exactly matchRadius is not matched.
            Dim bestD As Double = matchRadius
            For j As Integer = 0 To sciMeas.Count - 1
                If claimed.Contains(j) Then Continue For
                Dim dd As Double = Math.Sqrt((sciMeas(j).X - s.X) ^ 2 + (sciMeas(j).Y - s.Y) ^ 2)
                If dd < bestD Then bestD = dd : bestI = j
            Next
            If bestI >= 0 Then
                claimed.Add(bestI)
                Dim dx As Double = sciMeas(bestI).X - s.X
                Dim dy As Double = sciMeas(bestI).Y - s.Y
                ' With the defaults (matchRadius 2, maxOffset 3) this never drops a pair; it only
                ' bites when matchRadius exceeds maxOffset.
                If Math.Sqrt(dx * dx + dy * dy) <= maxOffset Then
                    dXs.Add(dx) : dYs.Add(dy) : xRefs.Add(s.X) : yRefs.Add(s.Y)
                End If
            End If
        Next

        ' NRaw counts pairs that passed both the match radius and the maxOffset filter.
        res.NRaw = dXs.Count
        Dim sb As New System.Text.StringBuilder()

        ' Frame-quality verdict, then matching diagnostics.
        sb.AppendLine("=== FRAME QUALITY ===")
        sb.AppendLine(FrameLine("REF", res.Ref))
        sb.AppendLine(FrameLine("SCI", res.Sci))
        If res.FramesTrailed Then
            Dim trailedFrames As New List(Of String)
            If res.Ref.Trailed Then trailedFrames.Add("REF")
            If res.Sci.Trailed Then trailedFrames.Add("SCI")
            sb.AppendLine("  -> TRAILED: " & String.Join(" & ", trailedFrames) &
                          " (median elong >= " & elongTrailThresh.ToString("0.00", Globalization.CultureInfo.InvariantCulture) & ")")
        Else
            sb.AppendLine("  -> both frames round")
        End If
        If Not Double.IsNaN(res.TrailMismatchDeg) Then
            sb.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture,
                "  -> trail-direction difference: {0:0.} deg{1}",
                res.TrailMismatchDeg, If(res.TrailsMismatched, "   ** MISMATCH **", "")))
        End If
        sb.AppendLine()

        ' Early return: every statistic stays 0 and Warnings is an empty, non-null list.
        If dXs.Count = 0 Then
            sb.AppendLine("=== ALIGNMENT ===")
            sb.AppendLine("No star matches within " & matchRadius.ToString("0.0", Globalization.CultureInfo.InvariantCulture) &
                          " px.")
            sb.AppendLine("Frames may be grossly misaligned, catalogs empty, or over-cut.")
            res.Aligned = False
            res.RegistrationReady = False
            res.OverallReady = False
            res.Warnings = New List(Of String)
            sb.AppendLine()
            sb.AppendLine("=== VERDICT ===")
            sb.AppendLine("overall: NOT READY (no matches)")
            res.Report = sb.ToString()
            Return res
        End If

        ' Iterative sigma clip on the matched positional differences:
        '   clip at  |d - med| <= clipSigma * robust_std,  up to 10 iterations,
        ' stop early once fewer than 10 would remain or the kept count stops changing.
        Dim keep(dXs.Count - 1) As Boolean
        For i As Integer = 0 To keep.Length - 1 : keep(i) = True : Next
        For it As Integer = 1 To 10
            Dim px As List(Of Double) = Pick(dXs, keep)
            Dim py As List(Of Double) = Pick(dYs, keep)
            Dim mdx As Double = Median(px)
            Dim mdy As Double = Median(py)
            ' Floor the robust scatter just above zero so an absolutely exact
            ' cluster (sigma 0) still clips out stragglers (dist > 0 * clipSigma).
            Dim sx As Double = RobustStd(px) : If sx = 0 Then sx = 0.000001
            Dim sy As Double = RobustStd(py) : If sy = 0 Then sy = 0.000001
            Dim newKeep(dXs.Count - 1) As Boolean
            Dim nk As Integer = 0
            For i As Integer = 0 To dXs.Count - 1
                newKeep(i) = (Math.Abs(dXs(i) - mdx) <= clipSigma * sx AndAlso
                              Math.Abs(dYs(i) - mdy) <= clipSigma * sy)
                If newKeep(i) Then nk += 1
            Next
            ' If fewer than 10 pairs matched at the start, the first pass exits and no clipping is
            ' applied at all. A pass that would leave fewer than 10 is discarded, keeping the
            ' previous set. Convergence compares counts only, not membership.
            If nk < 10 OrElse nk = keep.Count(Function(b) b) Then Exit For
            keep = newKeep
        Next

        ' The clipped set is never empty here: it is either all pairs or at least 10.
        Dim cdx As List(Of Double) = Pick(dXs, keep)
        Dim cdy As List(Of Double) = Pick(dYs, keep)
        Dim crx As List(Of Double) = Pick(xRefs, keep)
        Dim cry As List(Of Double) = Pick(yRefs, keep)
        res.NClipped = cdx.Count

        Dim medDx As Double = Median(cdx)
        Dim medDy As Double = Median(cdy)
        Dim sDx As Double = RobustStd(cdx)
        Dim sDy As Double = RobustStd(cdy)

        ' RMS of the total |Δ| (diagnostic; off-centre frames inflate this).
        Dim rms As Double = Math.Sqrt(cdx.Select(Function(v, i) v * v + cdy(i) * cdy(i)).Average())

        ' Image centre: production sets imageWidth/Height from the real image;
        ' the fallback uses the centre of the matched stars' extent and is cruder.
        Dim cx As Double = If(imageWidth > 0, imageWidth / 2.0, (crx.Max() + crx.Min()) / 2.0)
        Dim cy As Double = If(imageHeight > 0, imageHeight / 2.0, (cry.Max() + cry.Min()) / 2.0)
        Dim r As New List(Of Double)
        Dim bigD As New List(Of Double)
        For i As Integer = 0 To cdx.Count - 1
            r.Add(Math.Sqrt((crx(i) - cx) ^ 2 + (cry(i) - cy) ^ 2))
            ' bigD is the residual after removing the median offset, so the edge correlation tests
            ' field-dependent error, not the shift.
            bigD.Add(Math.Sqrt((cdx(i) - medDx) ^ 2 + (cdy(i) - medDy) ^ 2))
        Next
        ' Fewer than 4 pairs reports 0, so no edge warning is raised.
        Dim edgeCorr As Double = If(cdx.Count >= 4, Pearson(r, bigD), 0.0)

        res.MedianDx = medDx
        res.MedianDy = medDy
        res.ScatterX = sDx
        res.ScatterY = sDy
        res.RmsD = rms
        res.EdgeCorr = edgeCorr

        ' Readiness.  The grid-free robust median offset is the PRIMARY
        ' registration gate; scatter is a diagnostic.
        Dim offMag As Double = Math.Sqrt(medDx * medDx + medDy * medDy)
        ' Aligned uses a fixed 0.2 px cut, independent of maxMedianOffset, and feeds no readiness
        ' flag.
        res.Aligned = (offMag < 0.2) AndAlso (Math.Max(sDx, sDy) < 0.2)   ' residual diagnostic
        ' Inclusive gate: a median offset (0.06, 0.08) has magnitude 0.10 and passes the default
        ' 0.1 px.
        res.RegistrationReady = offMag <= maxMedianOffset
        ' Trailing never blocks readiness; it only adds warnings.
        res.OverallReady = res.RegistrationReady   ' trailing handled w/ detect-and-mask
        res.Warnings = New List(Of String)
        If res.FramesTrailed AndAlso res.TrailsMismatched Then
            res.Warnings.Add(String.Format(Globalization.CultureInfo.InvariantCulture,
                "trailed with mismatched directions ({0:0.} deg) -> expect residual dipoles; use detect-and-mask", res.TrailMismatchDeg))
        ElseIf res.FramesTrailed Then
            res.Warnings.Add("trailed (matched direction) -> some bright-star dipoles possible; use detect-and-mask")
        End If
        ' The scatter warning is emitted only when registration already passed.
        If res.RegistrationReady AndAlso Math.Max(sDx, sDy) >= 0.2 Then
            res.Warnings.Add(String.Format(Globalization.CultureInfo.InvariantCulture,
                "elevated scatter ({0:0.000}/{1:0.000} px) from trailing; median offset is fine", sDx, sDy))
        End If
        If edgeCorr > 0.5 Then res.Warnings.Add("residual grows toward edges -> possible leftover distortion")

        ' ---- render the report --------------------------------------------
        sb.AppendLine("=== ALIGNMENT ===")
        sb.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture,
            "pairs: {0} matched, {1} used after sigma-clip ({2} rejected)",
            res.NRaw, res.NClipped, res.NRaw - res.NClipped))
        sb.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture,
            "median offset: dx={0:+0.000;-0.000}  dy={1:+0.000;-0.000}  |off|={2:0.000} px  (gate {3:0.000})",
            medDx, medDy, offMag, maxMedianOffset))
        sb.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture,
            "scatter (robust): sx={0:0.000}  sy={1:0.000}   RMS|d|={2:0.000} px", sDx, sDy, rms))
        Dim edgeMsg As String = If(edgeCorr > 0.5, "possible leftover distortion (grows toward edges)", "no strong field trend")
        sb.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture,
            "edge correlation: {0:+0.00;-0.00}  ({1})", edgeCorr, edgeMsg))
        sb.AppendLine()
        sb.AppendLine("=== VERDICT ===")
        sb.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture,
            "registration: {0}  (median {1:0.000} px, gate {2:0.000})",
            If(res.RegistrationReady, "READY", "NOT READY"), offMag, maxMedianOffset))
        Dim trailMsg As String
        If res.FramesTrailed AndAlso res.TrailsMismatched Then
            trailMsg = "trailed, mismatched directions"
        ElseIf res.FramesTrailed Then
            trailMsg = "trailed, matched direction"
        Else
            trailMsg = "round"
        End If
        sb.AppendLine("frames:       " & trailMsg)
        If res.Warnings.Count > 0 Then
            sb.AppendLine("warnings:")
            For Each w As String In res.Warnings : sb.AppendLine("   - " & w) : Next
        End If
        ' === OVERALL VERDICT: ready to subtract? ===
        Dim overallMsg As String
        If Not res.RegistrationReady Then
            overallMsg = "NOT READY (registration offset exceeds gate)"
        ElseIf res.FramesTrailed Then
            overallMsg = "READY TO SUBTRACT (via detect-and-mask; frames trailed)"
        Else
            overallMsg = "READY TO SUBTRACT"
        End If
        sb.AppendLine("overall:      " & overallMsg)

        res.Report = sb.ToString()
        Return res
    End Function

    ' ---- star-summary helpers ----------------------------------------------

    ''' <summary>
    ''' Median FWHM (px) of the stars in a star-summary catalog after a
    ''' high-SNR quality cut (FLAGS==0, ELONG&lt;=maxElong, FLUX_AUTO in the
    ''' top (1-fluxPct) of frame).  Used to report the PSF from a non-PSF
    ''' catalog.  Returns NaN if no stars survive the cut.
    ''' </summary>
    Private Function MedianFwhmFromStars(stars As List(Of Star), maxElong As Double, fluxPct As Double) As Double
        Dim meas As List(Of Star) = QualityCut(stars, maxElong, fluxPct)

        Dim fwhms As New List(Of Double)
        For Each s In meas
            If Not Double.IsNaN(s.Fwhm) AndAlso s.Fwhm > 0 Then fwhms.Add(s.Fwhm)
        Next
        If fwhms.Count = 0 Then Return Double.NaN
        Return Median(fwhms)
    End Function

    ''' <summary>
    ''' Apply the shared quality cut (FLAGS==0, ELONGATION&lt;=maxElong, FLUX_AUTO
    ''' in the top (1-fluxPct) fraction of the frame) to a star list.
    ''' </summary>
    Private Function QualityCut(stars As List(Of Star), maxElong As Double, fluxPct As Double) As List(Of Star)
        ' The flux percentile is taken over stars already passing the flag and elongation cut, so
        ' the threshold is relative to survivors. Stars at the threshold are kept. fluxPct 0.25
        ' keeps roughly the top 75%; fluxPct <= 0 skips the flux cut.
        Dim meas As List(Of Star) = stars.Where(Function(s) s.Flags = 0 AndAlso s.Elong <= maxElong).ToList()
        If meas.Count > 0 AndAlso fluxPct > 0 Then
            Dim fluxes As List(Of Double) = meas.Select(Function(s) s.Flux).ToList()
            Dim thr As Double = Percentile(fluxes, fluxPct)
            meas = meas.Where(Function(s) s.Flux >= thr).ToList()
        End If
        Return meas
    End Function

    ' ---- frame-quality helpers (SExtractor morphology) ----------------------

    ' Circular arithmetic on THETA_IMAGE (PA modulo 180 deg, doubled angle so the
    ' 0/180 wrap averages correctly).
    Private Function NormPA(deg As Double) As Double
        ' VB Mod on doubles keeps the sign of the dividend (-30 Mod 180 = -30), hence the shift
        ' into 0..180: -30 becomes 150.
        Dim v As Double = deg Mod 180.0
        If v < 0 Then v += 180.0
        Return v
    End Function

    Private Function AngleDiff(a As Double, b As Double) As Double
        Dim d As Double = Math.Abs(NormPA(a) - NormPA(b))
        ' Folds the difference into 0..90 because a PA and PA+180 are the same axis: 170 vs 10
        ' gives 160, reported as 20.
        If d > 90.0 Then d = 180.0 - d
        Return d
    End Function

    Private Function CircularMeanPA(pas As List(Of Double)) As Double
        Dim cx As Double = 0, sy As Double = 0
        For Each p As Double In pas
            ' Angles are doubled so 179 and 1 average to 0, not 90; Atan2 then halving gives
            ' -90..90, normalised to 0..180. If the vectors cancel exactly, Atan2(0,0) yields 0.
            cx += Math.Cos(2.0 * p * Math.PI / 180.0)
            sy += Math.Sin(2.0 * p * Math.PI / 180.0)
        Next
        Dim m As Double = Math.Atan2(sy, cx) / 2.0 * 180.0 / Math.PI
        Return NormPA(m)
    End Function

    Private Function AngleSpread(pas As List(Of Double), center As Double) As Double
        Dim devs As New List(Of Double)
        For Each p As Double In pas : devs.Add(AngleDiff(p, center)) : Next
        ' Spread uses the folded 0..90 differences, so it is never affected by the 180 deg wrap.
        Return 1.4826 * Median(devs)
    End Function

    ' Per-frame morphology from the unflagged stars.
    Private Function AssessFrameFromStars(stars As List(Of Star), maxElong As Double,
                                          fluxPct As Double, elongTrailThresh As Double) As FrameQuality
        Dim q As New FrameQuality
        Dim meas As List(Of Star) = stars.Where(Function(s) s.Flags = 0).ToList()
        q.NStars = meas.Count
        ' With no unflagged stars, Trailed stays False and PASpread stays 0, so such a frame never
        ' counts as trailed.
        If meas.Count = 0 Then
            q.MedianFwhm = Double.NaN : q.MedianElong = Double.NaN : q.TrailPA = Double.NaN
            Return q
        End If
        ' FWHM comes from the quality-cut subset, while elongation and PA below use every
        ' unflagged star, so the two can describe different star sets.
        q.MedianFwhm = MedianFwhmFromStars(stars, maxElong, fluxPct)
        q.MedianElong = Median(meas.Select(Function(s) s.Elong).ToList())
        q.Trailed = (q.MedianElong >= elongTrailThresh)
        Dim elongated = meas.Where(Function(s) s.Elong >= elongTrailThresh)
        Dim pas As List(Of Double) = elongated.Select(Function(s) NormPA(s.Theta)).ToList()
        ' At least 3 elongated stars are needed for a PA; otherwise TrailPA is NaN and no trail
        ' mismatch can be computed.
        If pas.Count >= 3 Then
            q.TrailPA = CircularMeanPA(pas)
            q.PASpread = AngleSpread(pas, q.TrailPA)
        Else
            q.TrailPA = Double.NaN : q.PASpread = Double.NaN
        End If
        Return q
    End Function


    ' ------------------------------------------------ transient candidates

    Public Structure Candidate
        Public X As Double
        Public Y As Double
        Public Flux As Double
        Public Fwhm As Double
        Public Elong As Double
        Public Flags As Integer
        Public Kept As Boolean
        Public Reason As String      ' "" if kept; otherwise how it was masked
    End Structure

    ''' <summary>
    ''' Build the transient candidate list from the difference star catalog:
    '''  (1) keep only positive (flux &gt;= minFlux), compact, well-sized sources
    '''  (2) mask out any that coincide with a known reference star within
    '''      starMaskRadius -- leaving compact transient candidates
    ''' </summary>
    Public Function FindTransientCandidates(diffCatPath As String, refCatPath As String,
                                            Optional starMaskRadius As Double = 5.0,
                                            Optional minFlux As Double = 0.0,
                                            Optional maxElong As Double = 1.8,
                                            Optional fwhmMin As Double = 1.5,
                                            Optional fwhmMax As Double = 12.0,
                                            Optional rejectFlagged As Boolean = True,
                                            Optional edgeMargin As Double = 15.0,
                                            Optional imageWidth As Double = 0.0,
                                            Optional imageHeight As Double = 0.0) As List(Of Candidate)

        Dim diff As List(Of Star) = ReadCatalog(diffCatPath)
        Dim refS As List(Of Star) = ReadCatalog(refCatPath)

        ' Image extent (used to reject edge detections).  Production passes the
        ' exact FITS dimensions via imageWidth/Height; the fallback infers them
        ' from the star positions and is cruder.
        Dim xmax As Double = imageWidth
        Dim ymax As Double = imageHeight
        If xmax <= 0 OrElse ymax <= 0 Then
            ' Fallback extent is the largest coordinate in either catalog. Both empty gives 0, but
            ' then there is nothing to classify.
            xmax = diff.Select(Function(s) s.X).Concat(refS.Select(Function(s) s.X)).DefaultIfEmpty(0).Max()
            ymax = diff.Select(Function(s) s.Y).Concat(refS.Select(Function(s) s.Y)).DefaultIfEmpty(0).Max()
        End If

        Dim r2 As Double = starMaskRadius * starMaskRadius

        Dim cands As New List(Of Candidate)
        For Each s In diff
            Dim c As New Candidate
            c.X = s.X : c.Y = s.Y : c.Flux = s.Flux
            c.Fwhm = s.Fwhm : c.Elong = s.Elong : c.Flags = s.Flags
            c.Kept = False : c.Reason = ""

            ' Tests run in this order and only the first failure is recorded, so a source both
            ' faint and flagged is reported as "faint".
            If s.Flux < minFlux Then
                c.Reason = "faint"
            ElseIf rejectFlagged AndAlso s.Flags <> 0 Then
                c.Reason = "flagged"
            ElseIf s.Elong > maxElong Then
                c.Reason = "elongated"
            ElseIf s.Fwhm < fwhmMin OrElse s.Fwhm > fwhmMax Then
                c.Reason = "wrong size"
            ElseIf s.X < edgeMargin OrElse s.Y < edgeMargin OrElse
                   s.X > xmax - edgeMargin OrElse s.Y > ymax - edgeMargin Then
                c.Reason = "edge"
            Else
                Dim onKnown As Boolean = False
                For Each ks As Star In refS
                    Dim ddx As Double = ks.X - s.X, ddy As Double = ks.Y - s.Y
                    ' Every reference star masks, including flagged ones, with no quality cut.
                    ' Squared distances avoid a square root per pair.
                    If ddx * ddx + ddy * ddy <= r2 Then onKnown = True : Exit For
                Next
                If onKnown Then
                    c.Reason = "on known star"
                Else
                    c.Kept = True
                End If
            End If
            ' Rejected sources are returned too, carrying their Reason, so the report can count
            ' them.
            cands.Add(c)
        Next
        Return cands
    End Function

    ''' <summary>
    ''' Reject kept candidates that sit next to a strong negative lobe in the
    ''' signal (sigma) map: such pairs are subtraction dipoles, not transients.
    ''' The search box is searchRadiusFwhm * FWHM around the candidate.
    ''' </summary>
    Public Sub RejectDipoles(cands As List(Of Candidate), sigMapPath As String,
                             Optional searchRadiusFwhm As Double = 1.8,
                             Optional negSigmaThresh As Double = -4.0,
                             Optional defaultFwhm As Double = 4.5)
        Dim fits As New FitsFile(False)
        Dim errMsg As String = ""
        Dim img(,) As Double
        Dim nx As Integer, ny As Integer
        Dim loadFlag As Boolean = False
        fits.LoadFile(sigMapPath, False, errMsg, True, loadFlag)
        If errMsg <> "" OrElse fits.MyFitsImage Is Nothing OrElse fits.MyFitsImage.Image Is Nothing Then
            Throw New IOException("Cannot load signal map '" & sigMapPath & "': " & errMsg)
        End If
        img = fits.MyFitsImage.Image
        ' The image is indexed (x, y): dimension 0 runs along x.
        nx = img.GetLength(0)
        ny = img.GetLength(1)

        For ci As Integer = 0 To cands.Count - 1
            Dim c As Candidate = cands(ci)
            If Not c.Kept Then Continue For
            ' A zero, negative or NaN FWHM falls back to defaultFwhm. For fw = 4 and factor 1.8,
            ' rad = ceiling(7.2) = 8, a 17x17 box.
            Dim fw As Double = If(c.Fwhm > 0, c.Fwhm, defaultFwhm)
            Dim rad As Integer = CInt(Math.Ceiling(searchRadiusFwhm * fw))
            ' Catalog centroids are 1-based (SExtractor pixel convention), the array is 0-based;
            ' CInt rounds to the nearest pixel, so X=10.4 reads column 9.
            Dim px As Integer = CInt(c.X) - 1
            Dim py As Integer = CInt(c.Y) - 1
            Dim minV As Double = Double.MaxValue
            ' The box is clamped to the image. A candidate wholly outside leaves minV at MaxValue
            ' and is not rejected.
            For yy As Integer = Math.Max(0, py - rad) To Math.Min(ny - 1, py + rad)
                For xx As Integer = Math.Max(0, px - rad) To Math.Min(nx - 1, px + rad)
                    Dim v As Double = img(xx, yy)
                    ' NaN pixels are ignored rather than taken as the minimum.
                    If Not Double.IsNaN(v) AndAlso v < minV Then minV = v
                Next
            Next
            ' The box includes the candidate itself. Any single pixel at or below the threshold
            ' rejects it.
            If minV <= negSigmaThresh Then
                c.Kept = False
                c.Reason = String.Format(Globalization.CultureInfo.InvariantCulture,
                    "dipole (neg lobe {0:0.0} sigma)", minV)
                ' Candidate is a structure, so c is a copy; it must be written back into the list
                ' or the rejection is lost.
                cands(ci) = c
            End If
        Next
    End Sub

    ''' <summary>Formatted report of detections and the candidate list.</summary>
    Public Function TransientReport(cands As List(Of Candidate)) As String
        ' Brightest first. Rejected groups below are ordered by size, largest first.
        Dim kept As List(Of Candidate) = cands.Where(Function(c) c.Kept).OrderByDescending(Function(c) c.Flux).ToList()

        Dim sb As New System.Text.StringBuilder()
        sb.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture,
            "detections: {0}   candidates after masking: {1}", cands.Count, kept.Count))
        For Each gr In cands.Where(Function(c) Not c.Kept).GroupBy(Function(c) c.Reason).OrderByDescending(Function(g) g.Count())
            sb.AppendLine(String.Format("  rejected {0,4}  {1}", gr.Count(), gr.Key))
        Next
        sb.AppendLine()
        If kept.Count = 0 Then
            sb.AppendLine("no transient candidates.")
        Else
            sb.AppendLine("TRANSIENT CANDIDATES (brightest first):")
            sb.AppendLine(String.Format("{0,9} {1,9} {2,12} {3,7} {4,7}", "x", "y", "flux", "fwhm", "elong"))
            For Each c In kept
                sb.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture,
                    "{0,9:0.00} {1,9:0.00} {2,12:0.0} {3,7:0.00} {4,7:0.00}",
                    c.X, c.Y, c.Flux, c.Fwhm, c.Elong))
            Next
        End If
        Return sb.ToString()
    End Function

    Public Sub Example()
        ' Arguments follow CheckAlignment's optional parameter order, ending with a 685 x 687 px
        ' image.
        Dim res_DiffCheck As AlignResult = CheckAlignment("Ref_resamp.cat", "Sci_resamp.cat", 2.0, 3.0, 1.7, 0.25, 3.0, 1.15, 15.0, 0.1, 685.0, 687.0)
        Console.WriteLine(res_DiffCheck.Report)
    End Sub

End Module
