' Groups photometric measurements into per-star candidates and scores how variable each one is.
' AddMeasurement appends each incoming measurement to a matching candidate in CandidatesList or
' opens a new one. ComputeStatistics then walks that list, so it should run after all measurements
' are added. Option Compare Text makes the ID comparisons case-insensitive.
Option Compare Text
Public Class DetectVariables
    Public CandidatesList As New List(Of Candidate)
    Public Sub AddMeasurement(mMeasurement As PhotometricReduction.DiscoverVariables_Measurement)
        Try
            Dim Candidate As Candidate = Nothing

            For Each C As Candidate In CandidatesList
                ' IDs shorter than 10 characters must also agree in RA and Dec, compared by
                ' NumbersEqualToNdigits at 5 digits. Longer IDs match on the ID alone.
                If Len(C.ID) < 10 Then
                    If C.ID = mMeasurement.ID AndAlso NumbersEqualToNdigits(C.RA, mMeasurement.RA, 5) AndAlso NumbersEqualToNdigits(C.Dec, mMeasurement.Dec, 5) Then
                        Candidate = C
                        Exit For
                    End If
                Else
                    If C.ID = mMeasurement.ID Then
                        Candidate = C
                        Exit For
                    End If
                End If
            Next

            If IsSomething(Candidate) Then
                Candidate.AllMeasurements.Add(mMeasurement)
            Else
                ' A new candidate takes its position from this first measurement, and later
                ' matches never update it.
                Dim mCandidate As New Candidate With {.ID = mMeasurement.ID,
                                                      .RA = mMeasurement.RA,
                                                      .Dec = mMeasurement.Dec}
                mCandidate.AllMeasurements.Add(mMeasurement)
                CandidatesList.Add(mCandidate)
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Sets each candidate's error-weighted mean magnitude and Stetson's variability index
    ''' L = J K / 0.798 (Stetson 1996, one measurement at a time). Measurements without a magnitude
    ''' error are left out; a candidate with fewer than two keeps L = 0.
    ''' </summary>
    Public Sub ComputeStatistics()
        For Each C As Candidate In CandidatesList
            Dim M = C.AllMeasurements.Where(Function(x) x.MagError > 0).ToList()
            If M.Count = 0 Then Continue For
            ' This is an inverse-variance weighted mean. For example, magnitudes 10 (error 0.1)
            ' and 11 (error 0.2) have weights 100 and 25, giving (1000+275)/125 = 10.2.
            C.MeanMag = M.Sum(Function(x) x.Mag / x.MagError ^ 2) / M.Sum(Function(x) 1 / x.MagError ^ 2)
            If M.Count < 2 Then Continue For
            ' Continuing that example, the factor is sqrt(2)=1.414, so the deltas are -2.83 and
            ' 5.66. J averages sqrt(7) and sqrt(31) to give 4.11. K = 4.24/4.47 = 0.95, so L =
            ' 4.11·0.95/0.798 ≈ 4.88.
            Dim Delta = M.Select(Function(x) Math.Sqrt(M.Count / (M.Count - 1)) * (x.Mag - C.MeanMag) / x.MagError).ToList()
            Dim J = Delta.Average(Function(d) Math.Sign(d * d - 1) * Math.Sqrt(Math.Abs(d * d - 1)))
            Dim K = Delta.Average(Function(d) Math.Abs(d)) / Math.Sqrt(Delta.Average(Function(d) d * d))
            C.StetsonL = J * K / 0.798
        Next
    End Sub
    Class Candidate
        Public Property ID As String
        Public Property RA As Double
        Public Property Dec As Double
        Public Property MeanMag As Double
        Public Property StetsonL As Double
        Public Property AllMeasurements As New List(Of PhotometricReduction.DiscoverVariables_Measurement)
    End Class
End Class
