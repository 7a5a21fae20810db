Option Compare Text
Public Class DetectVariables
    Public CandidatesList As New List(Of Candidate)
    Public Sub AddMeasurement(mMeasurement As PhotometricReduction.DiscoverVariables_Measurement)
        Try
            Dim Candidate As Candidate = Nothing

            For Each C As Candidate In CandidatesList
                ' Under Option Compare Text, ID comparisons ignore case. IDs shorter than 10
                ' characters also need RA and Dec to agree to 5 digits. Longer IDs match on ID
                ' alone. The first match in list order wins.
                If C.ID.Length < 10 Then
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
                ' A new candidate keeps the RA and Dec of its first measurement. Later
                ' measurements never change them, so all matching uses that first position.
                Dim mCandidate As New Candidate With {.ID = mMeasurement.ID,
                                                      .RA = mMeasurement.RA,
                                                      .Dec = mMeasurement.Dec}
                mCandidate.AllMeasurements.Add(mMeasurement)
                CandidatesList.Add(mCandidate)
            End If
        Catch ex As Exception

        End Try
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
