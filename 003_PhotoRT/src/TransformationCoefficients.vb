' Loads named transformation coefficients from a sectioned text file into two dictionaries, and,
' through the nested ColorSequence class, applies multi-filter transformation to the magnitudes in
' a star report. BuildColorSequence must run first: it turns report lines into time-ordered
' images, checks the filter pattern, trims the list to the longest valid subset, sets the path
' flag and numbers the groups. ComputeTransformedMags then works group by group, through either
' the repetitive or the dual path. Each path loads one star at a time into shared 1-based
' magnitude arrays, rebuilds the coefficient arrays, runs the matching TransformMags method and
' writes the results back into the report lines. Option Compare Text makes = and Select Case
' string comparisons ignore case, but Dictionary, HashSet and IndexOf lookups still match case
' exactly.
Option Compare Text

Imports System.IO
Imports System.ComponentModel
Imports System.Globalization

''' <summary>
''' Holds coefficients as name/value pairs, split between two dictionaries by whether the name
''' contains an underscore, and nests the types that transform grouped multi-filter images.
''' </summary>
Public Class TransformationCoefficients

    ''' <summary>
    ''' Filled with names that have no underscore; lookups use the dictionary's case-sensitive
    ''' default comparer, not Option Compare Text.
    ''' </summary>
    Public Property ColorIndexCoefficients As Dictionary(Of String, Double)
    ''' <summary>
    ''' Filled with names that contain an underscore.
    ''' </summary>
    Public Property MagnitudeCoefficients As Dictionary(Of String, Double)

    ''' <summary>
    ''' Set to the text that starts at the first "TG" on a description= line.
    ''' </summary>
    Public Property Description As String

    ''' <summary>
    ''' Both dictionaries start empty, so the getters and the reader never meet Nothing.
    ''' </summary>
    Public Sub New()

        ColorIndexCoefficients = New Dictionary(Of String, Double)
        MagnitudeCoefficients = New Dictionary(Of String, Double)

    End Sub

    ''' <summary>
    ''' Returns the stored value, or 0.0 when the name is absent or Nothing, because the lookup
    ''' exception is caught. Callers cannot tell a missing coefficient from a real zero.
    ''' </summary>
    Public Function ColorIndexCoeff_Get(ByVal CoeffName As String) As Double

        Dim CoeffValue As Double

        Try

            CoeffValue = ColorIndexCoefficients(CoeffName)

        Catch ex As Exception
            CoeffValue = 0.0
        End Try

        Return CoeffValue

    End Function

    ''' <summary>
    ''' Same lookup and same 0.0 fallback as ColorIndexCoeff_Get, but against MagnitudeCoefficients.
    ''' </summary>
    Public Function MagnitudeCoeff_Get(ByVal CoeffName As String) As Double

        Dim CoeffValue As Double

        Try

            CoeffValue = MagnitudeCoefficients(CoeffName)

        Catch ex As Exception

            CoeffValue = 0.0

        End Try

        Return CoeffValue

    End Function

    ''' <summary>
    ''' Reads the file line by line and tracks the current bracketed section. Only the Coefficients
    ''' section adds entries. The dictionaries are not cleared first, so repeated reads merge, and a
    ''' later duplicate name overwrites the earlier value. An exception, such as a missing file,
    ''' returns False, but entries added before the failure stay in the dictionaries.
    ''' </summary>
    Public Function ReadCoefficientsFromAAVSOTransformExportFile(filePath As String) As Boolean

        Try

            Dim currentSection As String = ""
            Dim CoeffFound As Boolean = False

            Using reader As StreamReader = New StreamReader(filePath)

                Dim line As String = reader.ReadLine()

                While line IsNot Nothing

                    ' A header must both start with "[" and end with "]". The brackets are
                    ' stripped, so "[Coefficients]" sets the section to Coefficients, and the
                    ' comparisons below ignore case.
                    If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                        currentSection = line.Substring(1, line.Length - 2)
                    ElseIf currentSection = "Coefficients" AndAlso Not line.StartsWith("[") Then
                        ' Splits on every "=". A line with no "=" gives one part and a line with
                        ' two gives three, so both are skipped by the length check.
                        Dim parts As String() = line.Split("="c)

                        If parts.Length = 2 Then
                            Dim coefName As String = parts(0).Trim()
                            Dim coefValue As Double

                            ' Parsed with the invariant culture's number format; values that fail to
                            ' parse are skipped without error.
                            If Double.TryParse(parts(1).Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, coefValue) Then

                                ' A name with an underscore, such as "Tv_bv", counts as a
                                ' magnitude coefficient; one without, such as "Tbv", counts as a
                                ' color-index coefficient.
                                If coefName.Contains("_") Then
                                    MagnitudeCoefficients(coefName) = coefValue
                                    CoeffFound = True
                                Else
                                    ColorIndexCoefficients(coefName) = coefValue
                                    CoeffFound = True
                                End If

                            End If
                        End If
                    ElseIf currentSection = "Error" AndAlso Not line.StartsWith("[") Then
                    ElseIf currentSection = "R Squared Values" AndAlso Not line.StartsWith("[") Then
                    ElseIf line.Contains("description=") Then
                        ' Reached only for lines outside the three named sections. If the line has
                        ' no "TG", IndexOf returns -1, Substring throws, and the whole read
                        ' returns False.
                        Description = line.Substring(line.IndexOf("TG"))
                    End If

                    line = reader.ReadLine()

                End While

            End Using

            ' True only when at least one value parsed. A file with sections but no parsable
            ' coefficient lines gives False.
            Return CoeffFound

        Catch ex As Exception

            Return False

        End Try

    End Function

    ''' <summary>
    ''' One exposure in a color sequence. Index is its position in the report's mReportLines, JD the
    ''' time used for ordering, and Group the set it is transformed with; Group stays 0 until
    ''' AssignGroups runs.
    ''' </summary>
    Public Class ColorImage

        Public Property Index As Integer
        Public Property JD As Double
        Public Property Filter As String
        Public Property Group As Integer

    End Class

    ''' <summary>
    ''' Built by BuildColorSequence and then used by ComputeTransformedMags. The magnitude and
    ''' coefficient arrays below are scratch state shared by the private methods and overwritten for
    ''' every star, so calls on one instance must not overlap.
    ''' </summary>
    Public Class ColorSequence

        ''' <summary>
        ''' Replaced by BuildColorSequence with the validated subset. The Debug methods also replace
        ''' it.
        ''' </summary>
        Public Property ListOfColorImages As List(Of ColorImage)
        ''' <summary>
        ''' Filters of all images in time order, joined by "_", for example "B_V_B_V". It is taken
        ''' before validation, so error messages show the untrimmed sequence.
        ''' </summary>
        Public Property ColorSequenceString As String
        ''' <summary>
        ''' Filter plus group number for each retained image, for example "B1_V1_B2_V2".
        ''' </summary>
        Public Property GroupedColorSequenceString As String
        ''' <summary>
        ''' Chooses the repetitive or dual computation path. Set during validation.
        ''' </summary>
        Public Property IsRepetitiveColorSequence As Boolean

        ''' <summary>
        ''' Mean JD of each group, with entry k-1 holding group k.
        ''' </summary>
        Public Property GroupAvgJDs As List(Of Double)

        Public TgtStarInstrMag As Double()
        Public RefStarInstrMag As Double()
        Public RefStarCatMag As Double()
        Public TgtStarTrfMag As Double()
        Public TgtStarNonTrfMag As Double()
        Public RefStarNonTrfMag As Double()
        ''' <summary>
        ''' Written by Compute_ColorIndex_FilterBand_Coeff and read by the TransformMags methods as
        ''' slot numbers. NbrFilters is the last slot, NbrFiltersMin1 the one before it, and so on,
        ''' down to slot 1 for five filters.
        ''' </summary>
        Dim NbrFilters As Integer
        Dim NbrFiltersMin1 As Integer
        Dim NbrFiltersMin2 As Integer
        Dim NbrFiltersMin3 As Integer
        Dim NbrFiltersMin4 As Integer
        ''' <summary>
        ''' CICoef(k, k+1) holds the color-index coefficient for adjacent slots k and k+1, and
        ''' FBCoef(k) the filter-band coefficient for slot k paired with slot k+1. Cells that are
        ''' never assigned stay 0.
        ''' </summary>
        Dim CICoef As Double(,)
        Dim FBCoef As Double()

        Public Sub New()

            ListOfColorImages = New List(Of ColorImage)

        End Sub

        ''' <summary>
        ''' Counts distinct Filter strings over the whole current list, not per group, using
        ''' case-sensitive HashSet matching. Returns 0 for an empty list.
        ''' </summary>
        Private Function NbrUniqueFilters() As Integer

            Dim uniqueFilters As New HashSet(Of String)

            For Each image In ListOfColorImages

                uniqueFilters.Add(image.Filter)

            Next

            Return uniqueFilters.Count

        End Function

        ''' <summary>
        ''' Returns False without setting ErrorMessage when transformation correction is switched
        ''' off. Otherwise it builds one ColorImage per report line, orders them by time, validates
        ''' and trims the sequence, then groups it. Any exception gives a generic message and False.
        ''' </summary>
        Public Function BuildColorSequence(ByVal mStarReport As ReportingEngine.TargetStarReport,
                                           ByVal mGlobalVars As PhotometryForm.VariablesToBePassedToCreateReportsBGW,
                                           ByRef ErrorMessage As String) As Boolean

            Try

                If Not mGlobalVars.PM.MainLevel.ApplyTransformationCorrection Then

                    Return False

                End If

                Me.ListOfColorImages = New List(Of ColorImage)
                Me.ColorSequenceString = ""

                For i As Integer = 0 To mStarReport.mReportLines.Count - 1

                    Dim mReportLine As ReportingEngine.ReportLineInfo = mStarReport.mReportLines(i)
                    Dim ciTemp As New ColorImage()

                    ' Index ties the image back to its report line after sorting and trimming, so
                    ' results are written into the right line.
                    ciTemp.Index = i
                    ciTemp.Filter = mReportLine.Filter

                    ' Uses the first non-zero time of JD, HJD and BJD mid-exposure. A line where
                    ' all three are zero stops the whole build.
                    If mReportLine.JDMidExp <> 0.0 Then

                        ciTemp.JD = mReportLine.JDMidExp

                    ElseIf mReportLine.HJDMidExp <> 0.0 Then

                        ciTemp.JD = mReportLine.HJDMidExp

                    ElseIf mReportLine.BJDMidExp <> 0.0 Then

                        ciTemp.JD = mReportLine.BJDMidExp

                    Else

                        ErrorMessage = "Time info missing in file " & mReportLine.FitsFileName
                        Return False

                    End If

                    Me.ListOfColorImages.Add(ciTemp)

                Next

                ' Sorting must come before building the string and before validation, because both
                ' read the filter order. List.Sort is not stable, so images with equal JD keep no
                ' defined order.
                Me.ListOfColorImages.Sort(Function(x, y) x.JD.CompareTo(y.JD))
                Me.BuildColorSequenceString()

                ' May return a shorter list, or Nothing when every image has the same filter. It
                ' also sets IsRepetitiveColorSequence, which AssignGroups reads next.
                Me.ListOfColorImages = Me.ValidateAndCorrectSequence()
                If IsNothing(Me.ListOfColorImages) OrElse Me.ListOfColorImages.Count = 0 Then

                    ErrorMessage = "Invalid sequence of filters to apply Transformation Corrections: " & Me.ColorSequenceString
                    Return False

                End If

                ' Groups must exist before their JDs are averaged and before the grouped string
                ' can show them.
                Me.AssignGroups()
                Me.CalculateAvgJDPerGroup()
                Me.BuildGroupedColorSequenceString()

                Return True

            Catch ex As Exception

                ErrorMessage = "Invalid ColorSequence for Transformation Corrections"
                Return False

            End Try

        End Function

        ''' <summary>
        ''' Needs a successful BuildColorSequence beforehand, which fills the list, the groups and
        ''' the path flag. Any exception returns False.
        ''' </summary>
        Public Function ComputeTransformedMags(ByVal mStarReport As ReportingEngine.TargetStarReport,
                                               ByVal mGlobalVars As PhotometryForm.VariablesToBePassedToCreateReportsBGW,
                                               ByVal mCreateReportsBGW As BackgroundWorker,
                                               ByVal e As DoWorkEventArgs) As Boolean

            Try

                If Me.IsRepetitiveColorSequence Then

                    Return Me.ComputeTransformedMags_RepetitiveFilters(mStarReport, mGlobalVars, mCreateReportsBGW, e)

                Else

                    Return Me.ComputeTransformedMags_DualFilters(mStarReport, mGlobalVars, mCreateReportsBGW, e)

                End If

            Catch ex As Exception

                Return False

            End Try

        End Function

        ''' <summary>
        ''' Each group holds one image per filter. For each group, loads the target, then each
        ''' reference, the check star and each comparison star into TgtStarNonTrfMag. Each is
        ''' transformed against summed catalog reference magnitudes and the results are written to
        ''' the report lines. Returns False on an exception; when cancellation is pending it sets
        ''' e.Cancel and also returns False.
        ''' </summary>
        Private Function ComputeTransformedMags_RepetitiveFilters(ByVal mStarReport As ReportingEngine.TargetStarReport,
                                                                  ByVal mGlobalVars As PhotometryForm.VariablesToBePassedToCreateReportsBGW,
                                                                  ByVal mCreateReportsBGW As BackgroundWorker,
                                                                  ByVal e As DoWorkEventArgs) As Boolean

            Try

                Dim NbrFiltersInSeq As Integer = Me.NbrUniqueFilters()
                Dim NbrGroups As Integer = Me.NbrGroups()

                ' ReDim to N gives bounds 0..N, so slots 1..N are usable. The arrays are sized
                ' once and then overwritten for every star.
                ReDim Me.RefStarCatMag(NbrFiltersInSeq)
                ReDim Me.TgtStarTrfMag(NbrFiltersInSeq)
                ReDim Me.TgtStarNonTrfMag(NbrFiltersInSeq)
                ReDim Me.RefStarNonTrfMag(NbrFiltersInSeq)

                For group As Integer = 1 To NbrGroups

                    If mCreateReportsBGW.CancellationPending Then

                        e.Cancel = True
                        ' Exit Function returns the Boolean default, False.
                        Exit Function

                    End If

                    Dim ApplicableImages As List(Of ColorImage) = Me.GetImagesByGroup(group)
                    Me.TgtStarNonTrfMag(1) = mStarReport.mReportLines(ApplicableImages(0).Index).TargetMag
                    Me.TgtStarNonTrfMag(2) = mStarReport.mReportLines(ApplicableImages(1).Index).TargetMag

                    Me.RefStarCatMag(1) = Me.GetSummedRefStarCatMag(mStarReport, ApplicableImages(0))
                    Me.RefStarCatMag(2) = Me.GetSummedRefStarCatMag(mStarReport, ApplicableImages(1))
                    ' Setting the non-transformed reference values equal to the catalog values
                    ' makes the zero-point term RefStarCatMag - RefStarNonTrfMag equal 0. The
                    ' reference color term then uses catalog colors.
                    Me.RefStarNonTrfMag(1) = Me.RefStarCatMag(1)
                    Me.RefStarNonTrfMag(2) = Me.RefStarCatMag(2)

                    ' Slots 3 to 5 are filled only when that many filters exist; five is the most
                    ' handled.
                    If NbrFiltersInSeq > 2 Then

                        Me.TgtStarNonTrfMag(3) = mStarReport.mReportLines(ApplicableImages(2).Index).TargetMag
                        Me.RefStarCatMag(3) = Me.GetSummedRefStarCatMag(mStarReport, ApplicableImages(2))
                        Me.RefStarNonTrfMag(3) = Me.RefStarCatMag(3)

                    End If
                    If NbrFiltersInSeq > 3 Then

                        Me.TgtStarNonTrfMag(4) = mStarReport.mReportLines(ApplicableImages(3).Index).TargetMag
                        Me.RefStarCatMag(4) = Me.GetSummedRefStarCatMag(mStarReport, ApplicableImages(3))
                        Me.RefStarNonTrfMag(4) = Me.RefStarCatMag(4)

                    End If
                    If NbrFiltersInSeq > 4 Then

                        Me.TgtStarNonTrfMag(5) = mStarReport.mReportLines(ApplicableImages(4).Index).TargetMag
                        Me.RefStarCatMag(5) = Me.GetSummedRefStarCatMag(mStarReport, ApplicableImages(4))
                        Me.RefStarNonTrfMag(5) = Me.RefStarCatMag(5)

                    End If

                    ' Recomputed for every star even though the result depends only on the group's
                    ' filters. The call also sets NbrFilters, which the transform reads.
                    Me.Compute_ColorIndex_FilterBand_Coeff(ApplicableImages, mStarReport, mGlobalVars)
                    Me.TransformMags_RepetitiveFilters()

                    ' Maps slot i+1 back to the report line of ApplicableImages(i).
                    For i As Integer = 0 To NbrFiltersInSeq - 1

                        mStarReport.mReportLines(ApplicableImages(i).Index).TargetTrfMag = Me.TgtStarTrfMag(i + 1)
                        mStarReport.mReportLines(ApplicableImages(i).Index).Group = group

                    Next

                    ' Each reference star is transformed as if it were the target. Only
                    ' TgtStarNonTrfMag changes per star; the catalog reference arrays stay the
                    ' same.
                    For iRef As Integer = 0 To mStarReport.mGlobalReportInfo.RefStars.Count - 1

                        Me.TgtStarNonTrfMag(1) = mStarReport.mReportLines(ApplicableImages(0).Index).RefsMag(iRef)
                        Me.TgtStarNonTrfMag(2) = mStarReport.mReportLines(ApplicableImages(1).Index).RefsMag(iRef)

                        If NbrFiltersInSeq > 2 Then

                            Me.TgtStarNonTrfMag(3) = mStarReport.mReportLines(ApplicableImages(2).Index).RefsMag(iRef)

                        End If
                        If NbrFiltersInSeq > 3 Then

                            Me.TgtStarNonTrfMag(4) = mStarReport.mReportLines(ApplicableImages(3).Index).RefsMag(iRef)

                        End If
                        If NbrFiltersInSeq > 4 Then

                            Me.TgtStarNonTrfMag(5) = mStarReport.mReportLines(ApplicableImages(4).Index).RefsMag(iRef)

                        End If

                        Me.Compute_ColorIndex_FilterBand_Coeff(ApplicableImages, mStarReport, mGlobalVars)
                        Me.TransformMags_RepetitiveFilters()

                        For i As Integer = 0 To NbrFiltersInSeq - 1

                            mStarReport.mReportLines(ApplicableImages(i).Index).RefsTrfMag(iRef) = Me.TgtStarTrfMag(i + 1)
                            mStarReport.mReportLines(ApplicableImages(i).Index).Group = group

                        Next

                    Next

                    ' The check star goes through the same steps, using CheckMag.
                    Me.TgtStarNonTrfMag(1) = mStarReport.mReportLines(ApplicableImages(0).Index).CheckMag
                    Me.TgtStarNonTrfMag(2) = mStarReport.mReportLines(ApplicableImages(1).Index).CheckMag

                    If NbrFiltersInSeq > 2 Then

                        Me.TgtStarNonTrfMag(3) = mStarReport.mReportLines(ApplicableImages(2).Index).CheckMag

                    End If
                    If NbrFiltersInSeq > 3 Then

                        Me.TgtStarNonTrfMag(4) = mStarReport.mReportLines(ApplicableImages(3).Index).CheckMag

                    End If
                    If NbrFiltersInSeq > 4 Then

                        Me.TgtStarNonTrfMag(5) = mStarReport.mReportLines(ApplicableImages(4).Index).CheckMag

                    End If

                    Me.Compute_ColorIndex_FilterBand_Coeff(ApplicableImages, mStarReport, mGlobalVars)
                    Me.TransformMags_RepetitiveFilters()

                    For i As Integer = 0 To NbrFiltersInSeq - 1

                        mStarReport.mReportLines(ApplicableImages(i).Index).CheckTrfMag = Me.TgtStarTrfMag(i + 1)
                        mStarReport.mReportLines(ApplicableImages(i).Index).Group = group

                    Next

                    ' Each comparison star goes through the same steps, using its CompsMag entry.
                    For iComp As Integer = 0 To mStarReport.mGlobalReportInfo.CompStars.Count - 1

                        Me.TgtStarNonTrfMag(1) = mStarReport.mReportLines(ApplicableImages(0).Index).CompsMag(iComp)
                        Me.TgtStarNonTrfMag(2) = mStarReport.mReportLines(ApplicableImages(1).Index).CompsMag(iComp)

                        If NbrFiltersInSeq > 2 Then

                            Me.TgtStarNonTrfMag(3) = mStarReport.mReportLines(ApplicableImages(2).Index).CompsMag(iComp)

                        End If
                        If NbrFiltersInSeq > 3 Then

                            Me.TgtStarNonTrfMag(4) = mStarReport.mReportLines(ApplicableImages(3).Index).CompsMag(iComp)

                        End If
                        If NbrFiltersInSeq > 4 Then

                            Me.TgtStarNonTrfMag(5) = mStarReport.mReportLines(ApplicableImages(4).Index).CompsMag(iComp)

                        End If

                        Me.Compute_ColorIndex_FilterBand_Coeff(ApplicableImages, mStarReport, mGlobalVars)
                        Me.TransformMags_RepetitiveFilters()

                        For i As Integer = 0 To NbrFiltersInSeq - 1

                            mStarReport.mReportLines(ApplicableImages(i).Index).CompsTrfMag(iComp) = Me.TgtStarTrfMag(i + 1)
                            mStarReport.mReportLines(ApplicableImages(i).Index).Group = group

                        Next

                    Next

                Next

                Return True

            Catch ex As Exception

                Return False

            End Try

        End Function

        ''' <summary>
        ''' Transforms slots 1..N from NbrFilters and its offsets, so
        ''' Compute_ColorIndex_FilterBand_Coeff must have run first. The last two slots come from
        ''' one scaled color index; lower slots are derived afterwards. Any exception returns False.
        ''' </summary>
        Private Function TransformMags_RepetitiveFilters()

            Dim Primfilter As Int16 = Me.NbrFilters
            Dim PrimFilterMin1 As Int16 = Me.NbrFiltersMin1
            Dim PrimFilterMin2 As Int16 = Me.NbrFiltersMin2
            Dim PrimFilterMin3 As Int16 = Me.NbrFiltersMin3
            Dim PrimFilterMin4 As Int16 = Me.NbrFiltersMin4
            Dim ImgNbr As Int16 = Me.NbrUniqueFilters()

            Try

                ' The scaled index is CICoef times (target color minus reference color). Example
                ' with N=2: t1=0.5, t2=0.2, references c1=10.0, c2=9.5, CICoef=1.1. Then (0.3 -
                ' 0.5) × 1.1 = -0.22.
                Dim VarTgtColorIndex As Double = Me.CICoef(PrimFilterMin1, Primfilter) * (Me.TgtStarNonTrfMag(PrimFilterMin1) - Me.TgtStarNonTrfMag(Primfilter) - (Me.RefStarNonTrfMag(PrimFilterMin1) - Me.RefStarNonTrfMag(Primfilter)))
                ' Raw magnitude plus zero point plus the filter-band term. In the example, with
                ' FBCoef=0.05: 0.5 + 0 + 0.05 × -0.22 = 0.489.
                Me.TgtStarTrfMag(PrimFilterMin1) = Me.TgtStarNonTrfMag(PrimFilterMin1) + (Me.RefStarCatMag(PrimFilterMin1) - Me.RefStarNonTrfMag(PrimFilterMin1)) + (Me.FBCoef(PrimFilterMin1) * VarTgtColorIndex)
                ' The last slot is the second-last minus the transformed color, which is the
                ' catalog reference color plus the scaled index. In the example: 0.489 - (0.5 -
                ' 0.22) = 0.209.
                Me.TgtStarTrfMag(Primfilter) = Me.TgtStarTrfMag(PrimFilterMin1) - ((Me.RefStarCatMag(PrimFilterMin1) - Me.RefStarCatMag(Primfilter)) + VarTgtColorIndex)

                ' With three or more filters, slot N-2 uses its own color against the slot above,
                ' with FBCoef and CICoef for that pair. It does not depend on any transformed
                ' slot.
                If ImgNbr > 2 Then

                    Me.TgtStarTrfMag(PrimFilterMin2) = Me.TgtStarNonTrfMag(PrimFilterMin2) + (Me.RefStarCatMag(PrimFilterMin2) - Me.RefStarNonTrfMag(PrimFilterMin2)) + (Me.FBCoef(PrimFilterMin2) * Me.CICoef(PrimFilterMin2, PrimFilterMin1) * (Me.TgtStarNonTrfMag(PrimFilterMin2) - Me.TgtStarNonTrfMag(PrimFilterMin1) - (Me.RefStarNonTrfMag(PrimFilterMin2) - Me.RefStarNonTrfMag(PrimFilterMin1))))

                End If
                ' From four filters on, each lower slot chains from the transformed slot above it.
                ' It adds the catalog reference color between them and the CICoef-scaled color
                ' difference, with no filter-band term.
                If ImgNbr > 3 Then

                    Me.TgtStarTrfMag(PrimFilterMin3) = Me.TgtStarTrfMag(PrimFilterMin2) + (Me.RefStarCatMag(PrimFilterMin3) - Me.RefStarCatMag(PrimFilterMin2)) + (Me.CICoef(PrimFilterMin3, PrimFilterMin2) * (Me.TgtStarNonTrfMag(PrimFilterMin3) - Me.TgtStarNonTrfMag(PrimFilterMin2) - (Me.RefStarNonTrfMag(PrimFilterMin3) - Me.RefStarNonTrfMag(PrimFilterMin2))))

                End If
                If ImgNbr > 4 Then

                    Me.TgtStarTrfMag(PrimFilterMin4) = Me.TgtStarTrfMag(PrimFilterMin3) + (Me.RefStarCatMag(PrimFilterMin4) - Me.RefStarCatMag(PrimFilterMin3)) + (Me.CICoef(PrimFilterMin4, PrimFilterMin3) * (Me.TgtStarNonTrfMag(PrimFilterMin4) - Me.TgtStarNonTrfMag(PrimFilterMin3) - (Me.RefStarNonTrfMag(PrimFilterMin4) - Me.RefStarNonTrfMag(PrimFilterMin3))))

                End If

                Return True

            Catch ex As Exception

                Return False

            End Try

        End Function

        ''' <summary>
        ''' Each group is one primary image followed by one or more secondary images. The primary is
        ''' paired with each secondary in turn. Check and comparison stars are transformed;
        ''' reference stars are copied unchanged. Cancellation and exceptions return False.
        ''' </summary>
        Private Function ComputeTransformedMags_DualFilters(ByVal mStarReport As ReportingEngine.TargetStarReport,
                                                            ByVal mGlobalVars As PhotometryForm.VariablesToBePassedToCreateReportsBGW,
                                                            ByVal mCreateReportsBGW As BackgroundWorker,
                                                            ByVal e As DoWorkEventArgs) As Boolean

            Try

                Dim NbrFiltersInSeq As Integer = Me.NbrUniqueFilters()
                Dim NbrGroups As Integer = Me.NbrGroups()

                ' treat each group one at a time
                For group As Integer = 1 To NbrGroups

                    If mCreateReportsBGW.CancellationPending Then

                        e.Cancel = True
                        Exit Function

                    End If

                    Dim ApplicableImages As List(Of ColorImage) = Me.GetImagesByGroup(group)
                    ' The priority sort in GetImagesByGroup can put a secondary first. Re-sorting
                    ' by time restores the primary, which opens every group, to index 0.
                    ApplicableImages.Sort(Function(a, b) a.JD.CompareTo(b.JD))

                    ' Only two slots are used: 1 for the primary, 2 for the secondary.
                    ReDim Me.TgtStarInstrMag(2)
                    ReDim Me.RefStarInstrMag(2)
                    ReDim Me.RefStarCatMag(2)
                    ReDim Me.TgtStarTrfMag(2)

                    ' Starts at 1 so that each secondary is paired with image 0.
                    For i As Integer = 1 To ApplicableImages.Count - 1

                        Me.TgtStarInstrMag(1) = mStarReport.mReportLines(ApplicableImages(0).Index).TargetInstrMag
                        Me.TgtStarInstrMag(2) = mStarReport.mReportLines(ApplicableImages(i).Index).TargetInstrMag

                        ' A False here abandons the whole report with False.
                        If Me.ComputeTransformedMags_DualFilters_int(mStarReport, mGlobalVars, i, ApplicableImages) Then

                            ' The primary's transformed value comes only from its pairing with the
                            ' first secondary.
                            If i = 1 Then

                                mStarReport.mReportLines(ApplicableImages(0).Index).TargetTrfMag = Me.TgtStarTrfMag(1)
                                mStarReport.mReportLines(ApplicableImages(0).Index).Group = group

                            End If

                            mStarReport.mReportLines(ApplicableImages(i).Index).TargetTrfMag = Me.TgtStarTrfMag(2)
                            mStarReport.mReportLines(ApplicableImages(i).Index).Group = group

                        Else

                            Return False

                        End If

                    Next

                    ' References are not transformed on this path: RefsTrfMag receives the RefsMag
                    ' value unchanged.
                    For i As Integer = 1 To ApplicableImages.Count - 1

                        For iRef As Integer = 0 To mStarReport.mGlobalReportInfo.RefStars.Count - 1

                            If i = 1 Then

                                mStarReport.mReportLines(ApplicableImages(0).Index).RefsTrfMag(iRef) = mStarReport.mReportLines(ApplicableImages(0).Index).RefsMag(iRef)
                                mStarReport.mReportLines(ApplicableImages(0).Index).Group = group

                            End If

                            mStarReport.mReportLines(ApplicableImages(i).Index).RefsTrfMag(iRef) = mStarReport.mReportLines(ApplicableImages(i).Index).RefsMag(iRef)
                            mStarReport.mReportLines(ApplicableImages(i).Index).Group = group

                        Next

                    Next

                    ' The check star is transformed from its instrumental magnitudes, in the same
                    ' pairing order.
                    For i As Integer = 1 To ApplicableImages.Count - 1

                        Me.TgtStarInstrMag(1) = mStarReport.mReportLines(ApplicableImages(0).Index).CheckInstrMag
                        Me.TgtStarInstrMag(2) = mStarReport.mReportLines(ApplicableImages(i).Index).CheckInstrMag

                        If Me.ComputeTransformedMags_DualFilters_int(mStarReport, mGlobalVars, i, ApplicableImages) Then

                            If i = 1 Then

                                mStarReport.mReportLines(ApplicableImages(0).Index).CheckTrfMag = Me.TgtStarTrfMag(1)
                                mStarReport.mReportLines(ApplicableImages(0).Index).Group = group

                            End If

                            mStarReport.mReportLines(ApplicableImages(i).Index).CheckTrfMag = Me.TgtStarTrfMag(2)
                            mStarReport.mReportLines(ApplicableImages(i).Index).Group = group

                        Else

                            Return False

                        End If

                    Next

                    ' Each comparison star is transformed the same way, with the primary filled in
                    ' on the first pairing.
                    For i As Integer = 1 To ApplicableImages.Count - 1

                        For iComp As Integer = 0 To mStarReport.mGlobalReportInfo.CompStars.Count - 1

                            Me.TgtStarInstrMag(1) = mStarReport.mReportLines(ApplicableImages(0).Index).CompsInstrMag(iComp)
                            Me.TgtStarInstrMag(2) = mStarReport.mReportLines(ApplicableImages(i).Index).CompsInstrMag(iComp)

                            If Me.ComputeTransformedMags_DualFilters_int(mStarReport, mGlobalVars, i, ApplicableImages) Then

                                If i = 1 Then

                                    mStarReport.mReportLines(ApplicableImages(0).Index).CompsTrfMag(iComp) = Me.TgtStarTrfMag(1)
                                    mStarReport.mReportLines(ApplicableImages(0).Index).Group = group

                                End If

                                mStarReport.mReportLines(ApplicableImages(i).Index).CompsTrfMag(iComp) = Me.TgtStarTrfMag(2)
                                mStarReport.mReportLines(ApplicableImages(i).Index).Group = group

                            Else

                                Return False

                            End If

                        Next

                    Next

                Next

                Return True

            Catch ex As Exception

                Return False

            End Try

        End Function

        ''' <summary>
        ''' Fills the reference slots for the pair (image 0, image j) from summed instrumental and
        ''' catalog magnitudes, rebuilds the coefficients, then transforms whatever the caller
        ''' placed in TgtStarInstrMag. The Integer index passed in is narrowed to Short.
        ''' </summary>
        Private Function ComputeTransformedMags_DualFilters_int(ByVal mStarReport As ReportingEngine.TargetStarReport,
                                                                ByVal mGlobalVars As PhotometryForm.VariablesToBePassedToCreateReportsBGW,
                                                                ByVal j As Short,
                                                                ByVal ApplicableImages As List(Of ColorImage)) As Boolean

            Try

                Me.RefStarInstrMag(1) = Me.GetSummedRefStarInstrMag(mStarReport, ApplicableImages(0))
                Me.RefStarInstrMag(2) = Me.GetSummedRefStarInstrMag(mStarReport, ApplicableImages(j))
                Me.RefStarCatMag(1) = Me.GetSummedRefStarCatMag(mStarReport, ApplicableImages(0))
                Me.RefStarCatMag(2) = Me.GetSummedRefStarCatMag(mStarReport, ApplicableImages(j))
                Me.Compute_ColorIndex_FilterBand_Coeff(ApplicableImages, mStarReport, mGlobalVars)
                Me.TransformMags_DualFilters()

                Return True

            Catch ex As Exception

                Return False

            End Try

        End Function

        ''' <summary>
        ''' Same two-slot formula as the repetitive transform, but on instrumental magnitudes, so
        ''' the zero point RefStarCatMag - RefStarInstrMag is not zero.
        ''' </summary>
        Private Function TransformMags_DualFilters()

            Dim Primfilter As Int16 = Me.NbrFilters
            Dim PrimFilterMin1 As Int16 = Me.NbrFiltersMin1
            Dim PrimFilterMin2 As Int16 = Me.NbrFiltersMin2
            Dim PrimFilterMin3 As Int16 = Me.NbrFiltersMin3
            Dim PrimFilterMin4 As Int16 = Me.NbrFiltersMin4
            Dim ImgNbr As Int16 = Me.NbrUniqueFilters()

            Try

                ' Example: t1=-8.0, t2=-8.3, r1=-9.0, r2=-9.6, CICoef=1.1. Then 1.1 × (0.3 - 0.6)
                ' = -0.33.
                Dim VarTgtColorIndex As Double = Me.CICoef(PrimFilterMin1, Primfilter) * (Me.TgtStarInstrMag(PrimFilterMin1) - Me.TgtStarInstrMag(Primfilter) - (Me.RefStarInstrMag(PrimFilterMin1) - Me.RefStarInstrMag(Primfilter)))
                ' With c1=11.0 and FBCoef=0.05: -8.0 + 20.0 - 0.0165 = 11.9835.
                Me.TgtStarTrfMag(PrimFilterMin1) = Me.TgtStarInstrMag(PrimFilterMin1) + (Me.RefStarCatMag(PrimFilterMin1) - Me.RefStarInstrMag(PrimFilterMin1)) + (Me.FBCoef(PrimFilterMin1) * VarTgtColorIndex)
                ' With c2=10.5: 11.9835 - (0.5 - 0.33) = 11.8135.
                Me.TgtStarTrfMag(Primfilter) = Me.TgtStarTrfMag(PrimFilterMin1) - ((Me.RefStarCatMag(PrimFilterMin1) - Me.RefStarCatMag(Primfilter)) + VarTgtColorIndex)

                Return True

            Catch ex As Exception

                Return False

            End Try

        End Function

        ''' <summary>
        ''' Sets NbrFilters and its offsets, then fills CICoef and FBCoef for each adjacent pair of
        ''' filters in ApplicableImages order, so slot k+1 matches image k. Example with B,V,R:
        ''' CICoef(2,3) and FBCoef(2) come from (V,R), and CICoef(1,2) and FBCoef(1) from (B,V). A
        ''' count outside 2 to 5 matches no case, so every coefficient stays 0.
        ''' </summary>
        Private Function Compute_ColorIndex_FilterBand_Coeff(ByVal ApplicableImages As List(Of ColorImage),
                                                             ByVal mStarReport As ReportingEngine.TargetStarReport,
                                                             ByVal mGlobalVars As PhotometryForm.VariablesToBePassedToCreateReportsBGW) As Boolean

            Try

                Me.NbrFilters = Me.NbrUniqueFilters()
                Me.NbrFiltersMin1 = Me.NbrFilters - 1
                Me.NbrFiltersMin2 = Me.NbrFilters - 2
                Me.NbrFiltersMin3 = Me.NbrFilters - 3
                Me.NbrFiltersMin4 = Me.NbrFilters - 4

                ' Elements 0 and 1 are read in every case. With fewer than two images the index
                ' throws and False is returned.
                Dim ImgFilters(Me.NbrFilters) As String
                ImgFilters(0) = ApplicableImages(0).Filter
                ImgFilters(1) = ApplicableImages(1).Filter

                ' ReDim discards earlier values, so the coefficients are rebuilt from scratch on
                ' every call.
                ReDim Me.CICoef(Me.NbrFiltersMin1, Me.NbrFilters)
                ReDim Me.FBCoef(Me.NbrFiltersMin1)

                Select Case Me.NbrFilters

                    Case 2

                        Me.CICoef(Me.NbrFiltersMin1, Me.NbrFilters) = Me.GetColorIndexCoefficient(ImgFilters(0), ImgFilters(1), mGlobalVars)
                        Me.FBCoef(Me.NbrFiltersMin1) = Me.GetFilterBandCoefficient(ImgFilters(0), ImgFilters(1), mGlobalVars)

                    Case 3

                        ImgFilters(2) = ApplicableImages(2).Filter

                        Me.CICoef(Me.NbrFiltersMin1, Me.NbrFilters) = Me.GetColorIndexCoefficient(ImgFilters(1), ImgFilters(2), mGlobalVars)
                        Me.CICoef(Me.NbrFiltersMin2, Me.NbrFiltersMin1) = Me.GetColorIndexCoefficient(ImgFilters(0), ImgFilters(1), mGlobalVars)

                        Me.FBCoef(Me.NbrFiltersMin1) = Me.GetFilterBandCoefficient(ImgFilters(1), ImgFilters(2), mGlobalVars)
                        Me.FBCoef(Me.NbrFiltersMin2) = Me.GetFilterBandCoefficient(ImgFilters(0), ImgFilters(1), mGlobalVars)

                    Case 4

                        ImgFilters(2) = ApplicableImages(2).Filter
                        ImgFilters(3) = ApplicableImages(3).Filter

                        Me.CICoef(Me.NbrFiltersMin1, Me.NbrFilters) = Me.GetColorIndexCoefficient(ImgFilters(2), ImgFilters(3), mGlobalVars)
                        Me.CICoef(Me.NbrFiltersMin2, Me.NbrFiltersMin1) = Me.GetColorIndexCoefficient(ImgFilters(1), ImgFilters(2), mGlobalVars)
                        Me.CICoef(Me.NbrFiltersMin3, Me.NbrFiltersMin2) = Me.GetColorIndexCoefficient(ImgFilters(0), ImgFilters(1), mGlobalVars)

                        Me.FBCoef(Me.NbrFiltersMin1) = Me.GetFilterBandCoefficient(ImgFilters(2), ImgFilters(3), mGlobalVars)
                        Me.FBCoef(Me.NbrFiltersMin2) = Me.GetFilterBandCoefficient(ImgFilters(1), ImgFilters(2), mGlobalVars)
                        Me.FBCoef(Me.NbrFiltersMin3) = Me.GetFilterBandCoefficient(ImgFilters(0), ImgFilters(1), mGlobalVars)

                    ' Only the two highest pairs get filter-band coefficients; for five filters
                    ' those are the only ones TransformMags_RepetitiveFilters reads.
                    Case 5

                        ImgFilters(2) = ApplicableImages(2).Filter
                        ImgFilters(3) = ApplicableImages(3).Filter
                        ImgFilters(4) = ApplicableImages(4).Filter

                        Me.CICoef(Me.NbrFiltersMin1, Me.NbrFilters) = Me.GetColorIndexCoefficient(ImgFilters(3), ImgFilters(4), mGlobalVars)
                        Me.CICoef(Me.NbrFiltersMin2, Me.NbrFiltersMin1) = Me.GetColorIndexCoefficient(ImgFilters(2), ImgFilters(3), mGlobalVars)
                        Me.CICoef(Me.NbrFiltersMin3, Me.NbrFiltersMin2) = Me.GetColorIndexCoefficient(ImgFilters(1), ImgFilters(2), mGlobalVars)
                        Me.CICoef(Me.NbrFiltersMin4, Me.NbrFiltersMin3) = Me.GetColorIndexCoefficient(ImgFilters(0), ImgFilters(1), mGlobalVars)

                        Me.FBCoef(Me.NbrFiltersMin1) = Me.GetFilterBandCoefficient(ImgFilters(3), ImgFilters(4), mGlobalVars)
                        Me.FBCoef(Me.NbrFiltersMin2) = Me.GetFilterBandCoefficient(ImgFilters(2), ImgFilters(3), mGlobalVars)

                End Select

                Return True

            Catch ex As Exception

                Return False

            End Try

        End Function

        ''' <summary>
        ''' Combines all reference instrumental magnitudes of one image into one magnitude by
        ''' summing fluxes 10^(-m/2.5). Example: two references of 10.0 give -2.5 × log10(2e-4) ≈
        ''' 9.2474. With no references, log10(0) is -Infinity, so +Infinity is returned. -1.0 comes
        ''' back only on an exception.
        ''' </summary>
        Private Function GetSummedRefStarInstrMag(ByVal mStarReport As ReportingEngine.TargetStarReport,
                                                  ByVal ApplicableImage As ColorImage) As Double

            Try

                Dim RefIntensitySum As Double = 0.0

                For Each RefMag In mStarReport.mReportLines(ApplicableImage.Index).RefsInstrMag

                    RefIntensitySum += Math.Pow(10.0, -RefMag / 2.5)

                Next

                Dim mag As Double = -2.5 * Math.Log10(RefIntensitySum)

                Return mag

            Catch ex As Exception

                Return -1.0

            End Try

        End Function

        Private Function GetSummedRefStarCatMag(ByVal mStarReport As ReportingEngine.TargetStarReport,
                                                ByVal ApplicableImage As ColorImage) As Double

            Try

                Dim RefIntensitySum As Double = 0.0

                For Each RefStar As ReportingEngine.cPhotometricStar In mStarReport.mGlobalReportInfo.RefStars

                    Select Case ApplicableImage.Filter

                        Case "U"

                            RefIntensitySum += Math.Pow(10.0, -(RefStar.U) / 2.5)

                        Case "B"

                            RefIntensitySum += Math.Pow(10.0, -(RefStar.B) / 2.5)

                        Case "V"

                            RefIntensitySum += Math.Pow(10.0, -(RefStar.V) / 2.5)

                        Case "R"

                            RefIntensitySum += Math.Pow(10.0, -(RefStar.R) / 2.5)

                        Case "I"

                            RefIntensitySum += Math.Pow(10.0, -(RefStar.I) / 2.5)

                    End Select

                Next

                Dim mag As Double = -2.5 * Math.Log10(RefIntensitySum)

                Return mag

            Catch ex As Exception

                Return -1.0

            End Try

        End Function

        ''' <summary>
        ''' Symmetric lookup: (B,V) and (V,B) both return Tbv. Identical or unknown filters reach no
        ''' Return, so the result is Double's default, 0.0. A Nothing filter makes ToUpper throw,
        ''' which the caller's Try catches.
        ''' </summary>
        Private Function GetColorIndexCoefficient(ByVal PrimFilter As String,
                                                  ByVal SecFilter As String,
                                                  ByVal mGlobalVars As PhotometryForm.VariablesToBePassedToCreateReportsBGW) As Double

            Select Case PrimFilter.ToUpper()

                Case "U"

                    Select Case SecFilter.ToUpper()

                        Case "B"

                            Return mGlobalVars.PM.CorrectionCoef.Tub

                        Case "V"

                            Return mGlobalVars.PM.CorrectionCoef.Tuv

                        Case "R"

                            Return mGlobalVars.PM.CorrectionCoef.Tur

                        Case "I"

                            Return mGlobalVars.PM.CorrectionCoef.Tui

                        Case Else

                    End Select

                Case "B"

                    Select Case SecFilter.ToUpper()

                        Case "U"

                            Return mGlobalVars.PM.CorrectionCoef.Tub

                        Case "V"

                            Return mGlobalVars.PM.CorrectionCoef.Tbv

                        Case "R"

                            Return mGlobalVars.PM.CorrectionCoef.Tbr

                        Case "I"

                            Return mGlobalVars.PM.CorrectionCoef.Tbi

                        Case Else

                    End Select

                Case "V"

                    Select Case SecFilter.ToUpper()

                        Case "U"

                            Return mGlobalVars.PM.CorrectionCoef.Tuv

                        Case "B"

                            Return mGlobalVars.PM.CorrectionCoef.Tbv

                        Case "R"

                            Return mGlobalVars.PM.CorrectionCoef.Tvr

                        Case "I"

                            Return mGlobalVars.PM.CorrectionCoef.Tvi

                        Case Else

                    End Select

                Case "R"

                    Select Case SecFilter.ToUpper()

                        Case "U"

                            Return mGlobalVars.PM.CorrectionCoef.Tur

                        Case "B"

                            Return mGlobalVars.PM.CorrectionCoef.Tbr

                        Case "V"

                            Return mGlobalVars.PM.CorrectionCoef.Tvr

                        Case "I"

                            Return mGlobalVars.PM.CorrectionCoef.Tri

                        Case Else

                    End Select

                Case "I"

                    Select Case SecFilter.ToUpper()

                        Case "U"

                            Return mGlobalVars.PM.CorrectionCoef.Tui

                        Case "B"

                            Return mGlobalVars.PM.CorrectionCoef.Tbi

                        Case "V"

                            Return mGlobalVars.PM.CorrectionCoef.Tvi

                        Case "R"

                            Return mGlobalVars.PM.CorrectionCoef.Tri

                        Case Else

                    End Select

                Case Else

            End Select

        End Function

        ''' <summary>
        ''' Order matters for this lookup; the first filter names the band being corrected. For
        ''' example, (B,V) gives Tb_bv while (V,B) gives Tv_bv. Pairs that match nothing return 0.0.
        ''' </summary>
        Private Function GetFilterBandCoefficient(ByVal PrimFilter As String,
                                                  ByVal SecFilter As String,
                                                  ByVal mGlobalVars As PhotometryForm.VariablesToBePassedToCreateReportsBGW) As Double

            Select Case PrimFilter.ToUpper()

                Case "U"

                    Select Case SecFilter.ToUpper()

                        Case "B"

                            Return mGlobalVars.PM.CorrectionCoef.Tu_ub

                        Case "V"

                            Return mGlobalVars.PM.CorrectionCoef.Tu_uv

                        Case "R"

                            Return mGlobalVars.PM.CorrectionCoef.Tu_ur

                        Case "I"

                            Return mGlobalVars.PM.CorrectionCoef.Tu_ui

                        Case Else

                    End Select

                Case "B"

                    Select Case SecFilter.ToUpper()

                        Case "U"

                            Return mGlobalVars.PM.CorrectionCoef.Tb_ub

                        Case "V"

                            Return mGlobalVars.PM.CorrectionCoef.Tb_bv

                        Case "R"

                            Return mGlobalVars.PM.CorrectionCoef.Tb_br

                        Case "I"

                            Return mGlobalVars.PM.CorrectionCoef.Tb_bi

                        Case Else

                    End Select

                Case "V"

                    Select Case SecFilter.ToUpper()

                        Case "U"

                            Return mGlobalVars.PM.CorrectionCoef.Tu_uv

                        Case "B"

                            Return mGlobalVars.PM.CorrectionCoef.Tv_bv

                        Case "R"

                            Return mGlobalVars.PM.CorrectionCoef.Tv_vr

                        Case "I"

                            Return mGlobalVars.PM.CorrectionCoef.Tv_vi

                        Case Else

                    End Select

                Case "R"

                    Select Case SecFilter.ToUpper()

                        Case "U"

                            Return mGlobalVars.PM.CorrectionCoef.Tu_ur

                        Case "B"

                            Return mGlobalVars.PM.CorrectionCoef.Tb_br

                        Case "V"

                            Return mGlobalVars.PM.CorrectionCoef.Tr_vr

                        Case "I"

                            Return mGlobalVars.PM.CorrectionCoef.Tr_ri

                        Case Else

                    End Select

                Case "I"

                    Select Case SecFilter.ToUpper()

                        Case "U"

                            Return mGlobalVars.PM.CorrectionCoef.Tu_ui

                        Case "B"

                            Return mGlobalVars.PM.CorrectionCoef.Tb_bi

                        Case "V"

                            Return mGlobalVars.PM.CorrectionCoef.Ti_vi

                        Case "R"

                            Return mGlobalVars.PM.CorrectionCoef.Ti_ri

                        Case Else

                    End Select

                Case Else

            End Select

        End Function

        ''' <summary>
        ''' For example, images B,V,B,V give "B_V_B_V".
        ''' </summary>
        Private Sub BuildColorSequenceString()

            Dim filterList As New List(Of String)()

            For Each ci As ColorImage In Me.ListOfColorImages

                filterList.Add(ci.Filter)

            Next

            Me.ColorSequenceString = String.Join("_", filterList)

        End Sub

        ''' <summary>
        ''' For example, "B1_V1_B2_V2"; the retained images appear in list order.
        ''' </summary>
        Public Sub BuildGroupedColorSequenceString()

            Dim filterList As New List(Of String)()

            For Each ci As ColorImage In Me.ListOfColorImages

                filterList.Add($"{ci.Filter}{ci.Group}")

            Next

            Me.GroupedColorSequenceString = String.Join("_", filterList)

        End Sub

        ''' <summary>
        ''' On the repetitive path, each image's group is how many times its filter has occurred so
        ''' far, so BVRBVR gives 1,1,1,2,2,2. On the dual path, each occurrence of the first image's
        ''' filter starts a new group, so BVVBV gives 1,1,1,2,2. The dual branch reads item 0, which
        ''' BuildColorSequence guarantees exists.
        ''' </summary>
        Public Sub AssignGroups()

            Dim filterCounts As New Dictionary(Of String, Integer)()

            ' Counting uses case-sensitive dictionary keys.
            If Me.IsRepetitiveColorSequence Then

                For Each ci As ColorImage In Me.ListOfColorImages

                    If filterCounts.ContainsKey(ci.Filter) Then

                        filterCounts(ci.Filter) += 1

                    Else

                        filterCounts(ci.Filter) = 1

                    End If

                    ci.Group = filterCounts(ci.Filter)

                Next

            Else

                Dim currentGroup As String = Me.ListOfColorImages(0).Filter
                Dim groupNbr As Integer = 0

                For i As Integer = 0 To Me.ListOfColorImages.Count - 1

                    ' The = comparison ignores case, so "b" would also start a new group.
                    If Me.ListOfColorImages(i).Filter = currentGroup Then groupNbr += 1

                    Me.ListOfColorImages(i).Group = groupNbr

                Next

            End If

        End Sub

        ''' <summary>
        ''' Returns the highest group number, or 0 for an empty list so the group loops do not run.
        ''' </summary>
        Private Function NbrGroups() As Integer

            Dim maxGrp As Integer = 0

            For Each image In Me.ListOfColorImages
                If image.Group > maxGrp Then
                    maxGrp = image.Group
                End If
            Next

            Return maxGrp

        End Function

        ''' <summary>
        ''' Sorts by position in U,B,V,R,I. A filter not in that list, or written in another case,
        ''' gets -1 and sorts before U. The sort is not stable, so images sharing a filter come back
        ''' in no defined order.
        ''' </summary>
        Private Function GetImagesByGroup(ByVal GroupNbr As Integer) As List(Of ColorImage)

            Dim filterPriority As New List(Of String) From {"U", "B", "V", "R", "I"}
            Dim filteredImages As List(Of ColorImage) = Me.ListOfColorImages.Where(Function(image) image.Group = GroupNbr).ToList()

            filteredImages.Sort(Function(a, b) filterPriority.IndexOf(a.Filter).CompareTo(filterPriority.IndexOf(b.Filter)))

            Return filteredImages

        End Function

        ''' <summary>
        ''' GroupBy keeps groups in order of first appearance. Because of how AssignGroups numbers
        ''' them, entry k-1 holds the mean JD of group k.
        ''' </summary>
        Private Sub CalculateAvgJDPerGroup()

            Me.GroupAvgJDs = New List(Of Double)

            Dim groupedImages = Me.ListOfColorImages.GroupBy(Function(img) img.Group)

            For Each group In groupedImages

                Dim avgJD As Double = group.Average(Function(img) img.JD)
                Me.GroupAvgJDs.Add(avgJD)

            Next

        End Sub

        ''' <summary>
        ''' Keeps the whole list if it passes the repetitive check, which is tried first, or else
        ''' the dual check; each check sets IsRepetitiveColorSequence on success. Otherwise it picks
        ''' the longer trimmed sublist. Example BVVRBV: the repetitive sublist is B,V,R (3 images)
        ''' and the dual sublist is BVVBV (5 images), so dual wins.
        ''' </summary>
        Private Function ValidateAndCorrectSequence() As List(Of ColorImage)

            Dim currentSequence As String

            If Me.IsValid_RepetitiveFilters(Me.ListOfColorImages) Then

                Return Me.ListOfColorImages

            ElseIf Me.IsValid_DualFilters(Me.ListOfColorImages) Then

                Return Me.ListOfColorImages

            End If

            ' Reached only for a non-empty list, since an empty list passes the repetitive check.
            ' A list with only one filter cannot form pairs, so Nothing signals failure.
            currentSequence = String.Concat(Me.ListOfColorImages.Select(Function(ci) ci.Filter))

            If currentSequence.All(Function(c) c = currentSequence(0)) Then

                Return Nothing

            End If

            Dim repetitiveColorImageList As List(Of ColorImage) = Me.FindLongestValidRepetitiveFiltersSublist(Me.ListOfColorImages)
            Dim dualColorImageList As List(Of ColorImage) = Me.FindLongestValidDualFiltersSublist(Me.ListOfColorImages)

            ' Ties go to the dual sublist.
            If repetitiveColorImageList.Count > dualColorImageList.Count Then

                Me.IsRepetitiveColorSequence = True
                Return repetitiveColorImageList

            Else

                Me.IsRepetitiveColorSequence = False
                Return dualColorImageList

            End If

        End Function

        ''' <summary>
        ''' Counts images by the first character of each filter. It then tries repeat counts
        ''' downward from the smallest per-filter count and takes that many earliest images of each
        ''' filter. Images are appended filter by filter, not in time order: BVBVV gives B,B,V,V. An
        ''' empty list makes Values.Min throw.
        ''' </summary>
        Public Function FindLongestValidRepetitiveFiltersSublist(ByVal ListOfColorImages As List(Of ColorImage)) As List(Of ColorImage)

            Dim filterCounts As New Dictionary(Of Char, Integer)
            Dim totalCount As Integer = ListOfColorImages.Count

            For Each image As ColorImage In ListOfColorImages

                If filterCounts.ContainsKey(CChar(image.Filter)) Then

                    filterCounts(CChar(image.Filter)) += 1

                Else

                    filterCounts(CChar(image.Filter)) = 1

                End If

            Next

            Dim longestValidSublist As New List(Of ColorImage)
            Dim validSublistFound As Boolean = False
            ' Every filter has at least the smallest count, so the pass with that count succeeds
            ' and ends the loop.
            Dim maxRepeats As Integer = filterCounts.Values.Min()

            For repeatCount As Integer = maxRepeats To 1 Step -1

                Dim tempSublist As New List(Of ColorImage)
                Dim allFiltersMeetCondition As Boolean = True

                For Each filter As KeyValuePair(Of Char, Integer) In filterCounts

                    Dim currentFilter As Char = filter.Key
                    Dim currentRepeatCount As Integer = filter.Value

                    If currentRepeatCount >= repeatCount Then

                        ' Take keeps the earliest occurrences in list order.
                        tempSublist.AddRange(ListOfColorImages.Where(Function(img) img.Filter = currentFilter).Take(repeatCount))

                    Else

                        allFiltersMeetCondition = False
                        Exit For

                    End If

                Next

                If allFiltersMeetCondition Then

                    longestValidSublist = tempSublist
                    validSublistFound = True
                    Exit For

                End If

            Next

            If Not validSublistFound Then

                Return New List(Of ColorImage)()

            End If

            Return longestValidSublist

        End Function

        ''' <summary>
        ''' Scans the filter string in segments, each one filter1 character followed by a run of a
        ''' different filter2. The first segment fixes the pair; later segments with the same pair
        ''' are kept and others are skipped. Example BVVRBV: it keeps BVV, skips RB, resumes at B,
        ''' keeps BV, and returns images 0,1,2,4,5.
        ''' </summary>
        Public Function FindLongestValidDualFiltersSublist(ByVal ListOfColorImages As List(Of ColorImage)) As List(Of ColorImage)

            Dim longestValidSublist As New List(Of ColorImage)

            Dim filters As String = ConcatenateFilters(ListOfColorImages)
            Dim n As Integer = filters.Length

            If n < 2 Then

                Return longestValidSublist

            End If

            Dim validParts As New List(Of String)
            Dim uniqueFilter1 As Char? = Nothing
            Dim uniqueFilter2 As Char? = Nothing

            Dim start As Integer = 0

            While start < n

                Dim startIdx As Integer = start
                Dim filter1 As Char = filters(start)
                start += 1

                If start >= n Then Exit While

                Dim filter2 As Char = filters(start)

                ' Two equal filters in a row cannot start a segment. start has already moved on by
                ' one, so the scan retries from the second of them.
                If filter2 = filter1 Then

                    GoTo Continue1

                End If

                Dim end1 As Integer = start

                ' Consumes the whole run of filter2, so BVVV forms one segment.
                While start < n AndAlso filters(start) = filter2

                    start += 1

                End While

                Dim filter2String As String = filters.Substring(startIdx, start - startIdx)
                Dim tmpColorImageList As New List(Of ColorImage)

                For i As Integer = startIdx To start - 1

                    tmpColorImageList.Add(ListOfColorImages(i))

                Next

                Dim count2 As Integer = start - end1

                If count2 < 1 Then

                    GoTo Continue1

                End If

                ' The first segment found fixes the filter pair for the rest of the scan.
                If uniqueFilter1 Is Nothing AndAlso uniqueFilter2 Is Nothing Then

                    uniqueFilter1 = filter1
                    uniqueFilter2 = filter2
                    validParts.Add(filter2String)

                    longestValidSublist = longestValidSublist.Concat(tmpColorImageList).ToList()

                ElseIf uniqueFilter1 = filter1 AndAlso uniqueFilter2 = filter2 Then

                    validParts.Add(filter2String)

                    Dim tempColorImageList As New List(Of ColorImage)

                    ' start - count2 - 1 equals startIdx, so this range is the same segment
                    ' already held in tmpColorImageList.
                    For i As Integer = start - count2 - 1 To start - 1

                        tempColorImageList.Add(ListOfColorImages(i))

                    Next

                    longestValidSublist = longestValidSublist.Concat(tempColorImageList).ToList()

                Else

                    ' A segment with another pair is dropped, and the scan resumes at its second
                    ' character, which may start a matching segment.
                    start = end1

                End If

Continue1:

            End While

            Return longestValidSublist

        End Function

        ''' <summary>
        ''' Replaces ListOfColorImages with images that carry only a filter. A passing check also
        ''' sets IsRepetitiveColorSequence. For example, "BVRBVR" gives True and "BVB" gives False.
        ''' </summary>
        Public Function Debug_IsValid_RepetitiveFilters(ByVal ColorSeq As String) As Boolean

            ListOfColorImages = New List(Of ColorImage)()

            For Each filterChar As Char In ColorSeq

                Dim ci As New ColorImage()
                ci.Filter = filterChar.ToString()
                ListOfColorImages.Add(ci)

            Next

            Return Me.IsValid_RepetitiveFilters(Me.ListOfColorImages)

        End Function

        ''' <summary>
        ''' Also replaces ListOfColorImages, and a pass clears IsRepetitiveColorSequence. "BVVBV"
        ''' gives True; "BVBB" gives False.
        ''' </summary>
        Public Function Debug_IsValid_DualFilters(ByVal ColorSeq As String) As Boolean

            ListOfColorImages = New List(Of ColorImage)()

            For Each filterChar As Char In ColorSeq

                Dim ci As New ColorImage()
                ci.Filter = filterChar.ToString()
                ListOfColorImages.Add(ci)

            Next

            Return Me.IsValid_DualFilters(Me.ListOfColorImages)

        End Function

        ''' <summary>
        ''' Passes when at least two filters occur the same number of times; order is not checked,
        ''' so "BBVV" passes like "BVBV". An empty list returns True without setting the flag. A
        ''' single filter fails.
        ''' </summary>
        Private Function IsValid_RepetitiveFilters(ByVal ListOfColorImages As List(Of ColorImage)) As Boolean

            Try

                Dim filterCounts As New Dictionary(Of String, Integer)()

                For Each ci As ColorImage In ListOfColorImages

                    If filterCounts.ContainsKey(ci.Filter) Then

                        filterCounts(ci.Filter) += 1

                    Else

                        filterCounts.Add(ci.Filter, 1)

                    End If

                Next

                If filterCounts.Count = 0 Then

                    Return True

                ElseIf filterCounts.Count = 1 Then

                    Return False

                End If

                Dim standardCount As Integer = filterCounts.Values.First()

                For Each count As Integer In filterCounts.Values

                    If count <> standardCount Then

                        Return False

                    End If

                Next

                Me.IsRepetitiveColorSequence = True

                Return True

            Catch ex As Exception

                Return False

            End Try

        End Function

        ''' <summary>
        ''' Passes only for the pattern primary followed by one or more secondaries, repeated, where
        ''' the primary is the first filter and the secondary the first different one. Any third
        ''' filter, two primaries in a row, or a trailing primary fails.
        ''' </summary>
        Private Function IsValid_DualFilters(ByVal ListOfColorImages As List(Of ColorImage)) As Boolean

            Try

                If ListOfColorImages.Count < 2 Then

                    Return False

                End If

                Dim primaryFilter As String = ListOfColorImages(0).Filter
                Dim secondaryFilter As String = Nothing

                For i As Integer = 1 To ListOfColorImages.Count - 1

                    If ListOfColorImages(i).Filter <> primaryFilter Then

                        secondaryFilter = ListOfColorImages(i).Filter
                        Exit For

                    End If

                Next

                If secondaryFilter Is Nothing Then

                    Return False

                End If

                ' Each pass of the outer loop needs one primary followed by at least one
                ' secondary. For BVBVV: B, then V; B, then VV; the end is reached, so the list
                ' passes.
                Dim i2 As Integer = 0

                While i2 < ListOfColorImages.Count

                    If ListOfColorImages(i2).Filter <> primaryFilter Then

                        Return False

                    End If

                    i2 += 1
                    Dim secondaryCount As Integer = 0

                    While i2 < ListOfColorImages.Count AndAlso ListOfColorImages(i2).Filter = secondaryFilter

                        secondaryCount += 1
                        i2 += 1

                    End While

                    If secondaryCount = 0 Then

                        Return False

                    End If

                End While

                Me.IsRepetitiveColorSequence = False

                Return True

            Catch ex As Exception

                Return False

            End Try

        End Function

        ''' <summary>
        ''' Joins filters without a separator, for example "BVVB". String positions line up with
        ''' list indexes only when every Filter is one character.
        ''' </summary>
        Private Function ConcatenateFilters(ByVal colorImageList As List(Of ColorImage)) As String

            Dim sb As New System.Text.StringBuilder()

            For Each colorImage As ColorImage In colorImageList

                sb.Append(colorImage.Filter)

            Next

            Return sb.ToString()

        End Function

        ''' <summary>
        ''' Makes one image per character, with JDs one apart starting at a fixed value. Index
        ''' starts at 1, unlike the 0-based report-line Index set by BuildColorSequence.
        ''' </summary>
        Public Function Test_BuildColorImageList(ByVal TestString As String) As List(Of ColorImage)

            Dim ColorList As New List(Of ColorImage)
            Dim jd As Long = 24500000
            Dim index As Integer = 1

            For Each c As Char In TestString

                Dim CI As New ColorImage With {
                        .Filter = c,
                        .JD = jd,
                        .Index = index
                    }

                ColorList.Add(CI)

                jd += 1
                index += 1

            Next

            Return ColorList

        End Function

    End Class

End Class
