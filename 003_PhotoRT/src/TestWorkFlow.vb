Public Class TestWorkFlow

    Public Shared Sub mb()

        ' Any exception from the test is swallowed, so a failure ends silently.
        Try
            If Not ImageSubtractionTest_Swarp_Hotpants.RunTest() Then
                Exit Sub
            End If

            Exit Sub
        Catch ex As Exception

        End Try
    End Sub
End Class
