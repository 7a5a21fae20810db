''' <summary>
''' The image math combine operators, in the order of the operator combo boxes' items.
''' </summary>
Public Enum eMathOperator
    cSum = 0
    cMean = 1
    cMedian = 2
    cSigmaMean = 3
End Enum
