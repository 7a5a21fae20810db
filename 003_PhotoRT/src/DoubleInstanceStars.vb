''' <summary>
''' Finds pairs of extracted stars closer than a pixel threshold and moves both stars of each pair
''' to their midpoint.
''' </summary>
Public Class DoubleInstanceStars
    Public DoubleInstanceSeparationSquare As Double
    Private ParentFitsFile As FitsFile

    Public Class DoubleInstancePair
        Public Property FirstStar As FitsFile.PhoransoStar
        Public Property SecondStar As FitsFile.PhoransoStar
    End Class

    ' List to store the double instance pairs
    Private doubleInstancePairs As New List(Of DoubleInstancePair)()

    Public Sub New(ByVal mParentFitsFile As FitsFile)
        ParentFitsFile = mParentFitsFile
        ' This is a squared distance: 9 means 3 px, and the 16 used below means 4 px.
        DoubleInstanceSeparationSquare = 9.0
    End Sub

    Public Function Count() As Integer
        Count = doubleInstancePairs.Count
    End Function

    ''' <summary>
    ''' Order-insensitive, and compares by reference, not by position.
    ''' </summary>
    Public Function IsInListOfDoubleInstancePairs(ByVal star1 As FitsFile.PhoransoStar, ByVal star2 As FitsFile.PhoransoStar) As Boolean
        For Each pair In doubleInstancePairs
            If (pair.FirstStar Is star1 AndAlso pair.SecondStar Is star2) OrElse (pair.FirstStar Is star2 AndAlso pair.SecondStar Is star1) Then
                Return True
            End If
        Next
        Return False
    End Function

    ' Method to find any star in the list that appears twice
    Public Function FindDoubleInstances(ByVal listOfExtractedStars As List(Of FitsFile.PhoransoStar)) As Boolean

        Try

            ' The threshold is only ever raised. Pairs accumulate across calls because the list is
            ' never cleared.
            If ParentFitsFile.HeaderWidth > 1500 AndAlso ParentFitsFile.HeaderHeight > 1500 Then
                Me.DoubleInstanceSeparationSquare = 16.0
            End If

            ' Iterate through the star list and check for duplicates
            For i As Integer = 0 To listOfExtractedStars.Count - 1
                For j As Integer = i + 1 To listOfExtractedStars.Count - 1
                    Dim star1 As FitsFile.PhoransoStar = listOfExtractedStars(i)
                    Dim star2 As FitsFile.PhoransoStar = listOfExtractedStars(j)

                    ' Check if the stars are the same based on coordinates
                    Dim distanceSquare As Double = EuclideanDistanceSquare(star1, star2)

                    If distanceSquare <= Me.DoubleInstanceSeparationSquare Then
                        doubleInstancePairs.Add(New DoubleInstancePair() With {
                                                .FirstStar = star1,
                                                .SecondStar = star2}
                                               )
                    End If
                Next
            Next

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ' Helper function to calculate the Euclidean square distance between two PhoransoStar instances
    Private Function EuclideanDistanceSquare(ByVal star1 As FitsFile.PhoransoStar, ByVal star2 As FitsFile.PhoransoStar) As Double
        Return (star1.X - star2.X) ^ 2 + (star1.Y - star2.Y) ^ 2
    End Function

    ' Method to average X and Y values for double instance stars and store the result
    Public Sub UpdateStarsWithDoubleInstances(ByRef listOfExtractedStars As List(Of FitsFile.PhoransoStar))
        ' Create a dictionary to track the index of each star in the original list
        Dim starIndexMap As New Dictionary(Of FitsFile.PhoransoStar, Integer)()

        ' Populate the index map for quick lookup
        For index As Integer = 0 To listOfExtractedStars.Count - 1
            ' Add throws if the list holds the same star twice, and the lookups below throw if a
            ' paired star is missing from this list.
            starIndexMap.Add(listOfExtractedStars(index), index)
        Next

        ' Iterate through the doubleInstancePairs list and update the average X and Y values
        For Each pair As DoubleInstancePair In doubleInstancePairs
            ' Get the indices of the two stars in the original list
            Dim star1Index As Integer = starIndexMap(pair.FirstStar)
            Dim star2Index As Integer = starIndexMap(pair.SecondStar)

            ' Calculate the average X and Y values
            Dim averageX As Double = (pair.FirstStar.X + pair.SecondStar.X) / 2.0
            Dim averageY As Double = (pair.FirstStar.Y + pair.SecondStar.Y) / 2.0

            ' Update both stars with the average values
            listOfExtractedStars(star1Index).X = averageX
            listOfExtractedStars(star1Index).Y = averageY
            listOfExtractedStars(star2Index).X = averageX
            listOfExtractedStars(star2Index).Y = averageY
        Next
    End Sub

End Class
