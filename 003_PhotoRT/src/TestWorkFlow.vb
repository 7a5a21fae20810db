Public Class TestWorkFlow

    Public Shared Sub mb()

        ' A failed test, whether RunTest returns False or throws, is written to the error console.
        Try
            If Not ImageSubtractionTest_Swarp_Hotpants.RunTest() Then
                Console.Error.WriteLine("Image subtraction test failed.")
                Exit Sub
            End If

            Exit Sub
        Catch ex As Exception
            Console.Error.WriteLine("Image subtraction test failed: " & ex.ToString())
        End Try
    End Sub
End Class
