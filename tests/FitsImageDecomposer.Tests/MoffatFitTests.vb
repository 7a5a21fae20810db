Imports Xunit

Public Class MoffatFitTests

    <Fact>
    Public Sub LevenbergMarquardtRecoversASyntheticMoffatStar()
        ' amplitude, centre column, centre row, axis scales, rotation, power-law exponent
        Dim truth = {1000.0, 10.3, 9.6, 3.0, 2.2, 0.4, 2.5}
        Dim data(21 * 21 - 1) As Double
        Dim model = New MoffatFilter.MoffatFitter(data, 21, 21).CalculateMoffatResiduals(truth)
        For i = 0 To data.Length - 1
            data(i) = model(i)    ' residuals against zero data are the model itself
        Next

        Dim fitter = New MoffatFilter.MoffatFitter(data, 21, 21)
        Dim result = New PsfModelOptimizer.LevenbergMarquardtOptimizerParallel({900.0, 10.0, 10.0, 2.5, 2.5, 0.1, 2.0}, fitter.GetResidualFunction(), tolerance:=0.0000000001).Optimize()
        Dim fitted = MoffatFilter.MoffatFitter.EllipticalResults(result.Item2)
        Assert.True(result.Item1)
        For i = 0 To 6
            Assert.InRange(fitted(i), truth(i) - 0.01 * Math.Abs(truth(i)) - 0.01, truth(i) + 0.01 * Math.Abs(truth(i)) + 0.01)
        Next
    End Sub

End Class
