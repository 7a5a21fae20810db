''' <summary>
''' Guesses the Bayer layout of a raw sensor image. It scores each of the four candidate starting
''' offsets and returns the name of the lowest-scoring one. GuessBayerPattern reads the array as
''' (row, column) and passes each index into the two parallel tables to ScoreForPattern. That method
''' sums absolute differences between every sample at that offset and its neighbours two columns
''' right and two rows down.
''' </summary>
Public Module BayerPatternDetector

    Private ReadOnly BayerOffsets As (Integer, Integer)() = {
        (0, 0), ' RGGB
        (1, 1), ' BGGR
        (1, 0), ' GRBG
        (0, 1)  ' GBRG
    }

    Private ReadOnly BayerPatterns As String() = {
        "RGGB",
        "BGGR",
        "GRBG",
        "GBRG"
    }

    Private Function ScoreForPattern(rawData As Double(,), width As Integer, height As Integer, patternIndex As Integer) As Long
        Dim xOffset = BayerOffsets(patternIndex).Item1
        Dim yOffset = BayerOffsets(patternIndex).Item2
        Dim score As Double = 0

        ' Stopping at height - 3 and width - 3 keeps y + 2 and x + 2 inside the array. An image
        ' under 3 samples in either dimension scores 0 for every index.
        For y As Integer = yOffset To height - 3 Step 2
            For x As Integer = xOffset To width - 3 Step 2
                Dim current = rawData(y, x)
                Dim rightOfCurrent = rawData(y, x + 2)
                Dim belowCurrent = rawData(y + 2, x)
                score += Math.Abs(current - rightOfCurrent) + Math.Abs(current - belowCurrent)
            Next
        Next

        Return CType(score, Long)
    End Function

    Public Function GuessBayerPattern(rawData As Double(,)) As String
        Dim height = rawData.GetLength(0)
        Dim width = rawData.GetLength(1)

        Dim bestIndex As Integer = 0
        Dim bestScore As Double = ScoreForPattern(rawData, width, height, 0)

        For i = 1 To 3
            Dim score As Double = ScoreForPattern(rawData, width, height, i)
            ' Strict less-than keeps the earlier index on ties, so equal scores return RGGB.
            If score < bestScore Then
                bestScore = score
                bestIndex = i
            End If
        Next

        Return BayerPatterns(bestIndex)
    End Function
End Module
