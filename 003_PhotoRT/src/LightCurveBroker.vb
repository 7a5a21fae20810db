' Collects per-image photometry results for target stars into one in-memory list, so that a light
' curve can later be pulled out per target and aperture setting. Entries arrive either in bulk
' from reporting-engine reports or one at a time from live photometry results. Both routes flatten
' the data into BrokerItem records holding target, reference, check and comparison magnitudes plus
' the aperture ring set used. The two query functions then filter that shared list, and Clear
' empties it. Nothing removes duplicates, so adding the same report twice yields repeated
' observations.
Option Compare Text

Public Class LightCurveBroker

    ''' <summary>
    ''' Shared store written by ExtractObsFromListOfAllReports and AddNewObs and read by both
    ''' queries; items keep insertion order.
    ''' </summary>
    Private ListOfBrokerObs As List(Of BrokerItem)

    Public Sub New()
        ListOfBrokerObs = New List(Of BrokerItem)
    End Sub

    Public Class LightCurveBrokerItem
        Public TargetStar As IDCard
        Public GlobalResult As APR.PhotometryGlobalResult
        Public ApertureRingset As ApRingset
    End Class

    Public Function GetListOfTargetStars(ApertureRingSet As ApRingset) As List(Of String)


        ' The query argument is passed as set2, so its flags, not those of the stored items,
        ' choose how ApertureRingSetsAreEqual compares.
        Dim TargetStars = From item As BrokerItem In ListOfBrokerObs Where ApertureRingSetsAreEqual(item.ApertureRingset, ApertureRingSet)
        ' Distinct uses the default ordinal string comparer, so names differing only in case stay
        ' separate despite Option Compare Text; no match gives an empty list.
        Return TargetStars.Select(Function(item) item.TargetStarName).Distinct().ToList()

    End Function

    ''' <summary>
    ''' Gap and annulus must always match, and under Option Compare Text the name match ignores
    ''' case.
    ''' </summary>
    Public Function GetListOfObs(ConnectedTargetStar As PhotometryForm.TargetStarDescriptor) As List(Of BrokerItem)

        Try
            ' StarAperture -1 selects FWHM-based sizing: the item must have FWHM enabled and an
            ' equal factor. Any other value needs equal aperture pixels with FWHM disabled.
            Return (From item As BrokerItem In ListOfBrokerObs Where item.TargetStarName = ConnectedTargetStar.TargetName AndAlso item.ApertureRingset.GapPixels = ConnectedTargetStar.Gap AndAlso item.ApertureRingset.AnnulusPixels = ConnectedTargetStar.Annulus AndAlso ((ConnectedTargetStar.StarAperture = -1 AndAlso item.ApertureRingset.FWHMEnabled AndAlso item.ApertureRingset.FWHMFactor = ConnectedTargetStar.FWHMfactor) OrElse (ConnectedTargetStar.StarAperture <> -1 AndAlso item.ApertureRingset.AperturePixels = ConnectedTargetStar.StarAperture AndAlso Not item.ApertureRingset.FWHMEnabled))).ToList

        Catch ex As Exception
            ' Callers must test for Nothing as well as an empty list, for example when a stored
            ' item's ring set is Nothing.
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' RefStars/RefStarsIds and CompStars/CompStarsIds are parallel lists whose indices must stay
    ''' aligned.
    ''' </summary>
    Public Class BrokerItem
        Public TargetStarName As String
        Public FitsFilePath As String
        Public TargetStar As New BrokerObs
        Public JDMidExp As Double
        Public RefStars As New List(Of BrokerObs)
        Public RefStarsIds As New List(Of String)
        Public CheckStar As New BrokerObs
        Public CheckStarId As String
        Public CompStars As New List(Of BrokerObs)
        Public CompStarsIds As New List(Of String)
        Public Filter As String
        Public ApertureRingset As New ApRingset
        Public LimMag As Double
    End Class

    Public Class BrokerObs
        Public StarMag As Double
        Public StarMagError As Double
        ''' <summary>
        ''' Only the target star's FainterThan is ever filled in.
        ''' </summary>
        Public FainterThan As Boolean
    End Class

    ''' <summary>
    ''' ApertureMin/Max and UseMultipleRingsets are read only when this set is used as a query;
    ''' extracted items leave them at default.
    ''' </summary>
    Public Class ApRingset
        Public AperturePixels As Double
        Public GapPixels As Double
        Public AnnulusPixels As Double
        Public ApertureMinPixels As Double
        Public ApertureMaxPixels As Double
        Public ApertureStepSize As Double
        Public FWHMFactor As Double
        Public FWHMEnabled As Boolean
        Public UseMultipleRingsets As Boolean
    End Class


    ''' <summary>
    ''' Returns False on the first exception, but items already added stay in the list.
    ''' </summary>
    Public Function ExtractObsFromListOfAllReports(ListOfReports As List(Of ReportingEngine.TargetStarReport)) As Boolean
        Try
            For Each line As ReportingEngine.TargetStarReport In ListOfReports
                For Each line2 As ReportingEngine.ReportLineInfo In line.mReportLines
                    Dim item As New BrokerItem
                    item.TargetStarName = line.TargetName
                    item.FitsFilePath = line2.FitsFileName
                    item.TargetStar.StarMag = line2.TargetMag
                    item.TargetStar.StarMagError = line2.TargetMagError
                    item.TargetStar.FainterThan = line2.FainterThan
                    item.JDMidExp = line2.JDMidExp
                    item.Filter = line2.Filter
                    ' A RefsMagError or RefsNames list shorter than RefsMag throws here and ends
                    ' the whole extraction, unlike the guarded comparison loop below.
                    For i = 0 To line2.RefsMag.Count - 1
                        Dim obs As New BrokerObs
                        obs.StarMag = line2.RefsMag.Item(i)
                        obs.StarMagError = line2.RefsMagError.Item(i)
                        item.RefStars.Add(obs)
                        item.RefStarsIds.Add(line2.RefsNames.Item(i))
                    Next
                    item.CheckStar.StarMag = line2.CheckMag
                    item.CheckStar.StarMagError = line2.CheckMagError
                    item.CheckStarId = line2.CheckName
                    For i = 0 To line2.CompsMag.Count - 1
                        ' A failing comparison star is skipped alone; both Adds run after all
                        ' reads succeed, so the parallel lists stay aligned.
                        Try
                            Dim obs As New BrokerObs
                            obs.StarMag = line2.CompsMag.Item(i)
                            obs.StarMagError = line2.CompsMagError.Item(i)
                            Dim compId As String = line2.CompsNames.Item(i)
                            item.CompStars.Add(obs)
                            item.CompStarsIds.Add(compId)
                        Catch ex As Exception

                        End Try
                    Next
                    Dim RingSet As New ApRingset
                    With RingSet
                        .AperturePixels = line.mGlobalReportInfo.Aperture.Pixels
                        .GapPixels = line.mGlobalReportInfo.Gap.Pixels
                        .AnnulusPixels = line.mGlobalReportInfo.SkyAnnulus.Pixels
                        .FWHMFactor = line.mGlobalReportInfo.ApertureFWHMfactor
                        ' Aperture -1 marks an FWHM aperture, the same convention GetListOfObs
                        ' tests; for example Aperture -1 with factor 2.5 gives FWHMEnabled True.
                        .FWHMEnabled = (.AperturePixels = -1)
                    End With
                    item.ApertureRingset = RingSet
                    item.LimMag = line2.LimMag
                    ListOfBrokerObs.Add(item)
                Next
            Next

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' All failures are swallowed, so a bad input silently adds nothing.
    ''' </summary>
    Public Sub AddNewObs(newItem As LightCurveBrokerItem)
        Try
            Dim item As New BrokerItem
            item.TargetStarName = newItem.TargetStar.TargetName
            item.FitsFilePath = newItem.GlobalResult.FitsFileName
            Try
                ' If there is no first result, StarMag and StarMagError stay 0, which reads the
                ' same as a real zero magnitude.
                item.TargetStar.StarMag = newItem.TargetStar.TargetStar.PhotometryResults(0).MagMeas
                item.TargetStar.StarMagError = newItem.TargetStar.TargetStar.PhotometryResults(0).MagError
            Catch ex As Exception

            End Try
            ' Unguarded: a failure here drops the whole observation through the outer Catch.
            item.TargetStar.FainterThan = newItem.TargetStar.TargetStar.ApertureResults(0).FainterThan
            item.JDMidExp = newItem.GlobalResult.JDMidExp
            item.Filter = newItem.GlobalResult.Filter
            item.LimMag = newItem.GlobalResult.LimMag
            For Each star In newItem.TargetStar.ListOfRefStars
                Dim obs As New BrokerObs
                Try
                    obs.StarMag = star.PhotometryResults(0).MagMeas
                    obs.StarMagError = star.PhotometryResults(0).MagError
                Catch ex As Exception

                End Try

                ' Added even when the reads failed, with zero values, so it stays paired with its
                ' ID.
                item.RefStars.Add(obs)
                item.RefStarsIds.Add(star.ID)
            Next
            Try
                item.CheckStar.StarMag = newItem.TargetStar.CheckStar.PhotometryResults(0).MagMeas
                item.CheckStar.StarMagError = newItem.TargetStar.CheckStar.PhotometryResults(0).MagError
            Catch ex As Exception

            End Try
            item.CheckStarId = newItem.TargetStar.CheckStar.ID
            For Each star In newItem.TargetStar.ListOfCompStars
                Try
                    Dim obs As New BrokerObs
                    Try
                        obs.StarMag = star.PhotometryResults(0).MagMeas
                        obs.StarMagError = star.PhotometryResults(0).MagError
                    Catch ex As Exception

                    End Try
                    item.CompStars.Add(obs)
                    item.CompStarsIds.Add(star.ID)
                Catch ex As Exception

                End Try
            Next
            ' The ring set object is stored by reference, so later changes made by the caller show
            ' up in this item.
            item.ApertureRingset = newItem.ApertureRingset
            ListOfBrokerObs.Add(item)
        Catch ex As Exception

        End Try

    End Sub

    Public Sub Clear()
        ListOfBrokerObs.Clear()
    End Sub

    ''' <summary>
    ''' set2 picks the mode: FWHM ignores aperture pixels, multiple ring sets accept any set1
    ''' aperture that Base.InBetween places between the min and max, and otherwise every field must
    ''' be equal.
    ''' </summary>
    Private Function ApertureRingSetsAreEqual(set1 As ApRingset, set2 As ApRingset) As Boolean

        If set2.FWHMEnabled Then
            Return (set1.FWHMEnabled AndAlso set1.FWHMFactor = set2.FWHMFactor AndAlso set1.GapPixels = set2.GapPixels AndAlso set1.AnnulusPixels = set2.AnnulusPixels)
        ElseIf set2.UseMultipleRingsets Then
            Return (Base.InBetween(set1.AperturePixels, set2.ApertureMinPixels, set2.ApertureMaxPixels, False) AndAlso
                set1.GapPixels = set2.GapPixels AndAlso
                set1.AnnulusPixels = set2.AnnulusPixels AndAlso
                Not set1.FWHMEnabled)
        Else
            ' Doubles are compared exactly, so values that differ by rounding do not match.
            Return (set1.AperturePixels = set2.AperturePixels AndAlso
                    set1.GapPixels = set2.GapPixels AndAlso
                    set1.AnnulusPixels = set2.AnnulusPixels AndAlso
                    set1.FWHMEnabled = set2.FWHMEnabled AndAlso
                    set1.UseMultipleRingsets = set2.UseMultipleRingsets)
        End If


    End Function


End Class
