Option Compare Text
Imports System.Globalization

''' <summary>
''' Rewrites the SIP distortion of a MyFITS image (A_p_q/B_p_q on pixel offsets) as TPV terms
''' (PV1_k/PV2_k on intermediate world coordinates), the form SWarp reads, and writes the image
''' with the new header. An image without SIP keeps its linear TAN solution.
''' </summary>
Public Class SipToPvMyFits

    Public Shared Sub ConvertSipToPvFile(Image As FITSImage, OutputPath As String, Bitpix As TypeCode)
        Dim Out As New FITSImage(OutputPath, True)
        Out.Header = New FITSHeader(Image.Header)
        Out.SetImage(Image.Image, True, True)
        Dim H As FITSHeader = Out.Header
        Dim AOrder As Integer = CInt(Val(H.GetKeyValue("A_ORDER")))
        Dim BOrder As Integer = CInt(Val(H.GetKeyValue("B_ORDER")))
        If AOrder > 0 OrElse BOrder > 0 Then
            Dim Cd(,) As Double = {{HeaderValue(H, "CD1_1"), HeaderValue(H, "CD1_2")}, {HeaderValue(H, "CD2_1"), HeaderValue(H, "CD2_2")}}
            Dim Det As Double = Cd(0, 0) * Cd(1, 1) - Cd(0, 1) * Cd(1, 0)
            ' Pixel offsets (u, v) as linear polynomials of the intermediate coordinates (x, y).
            Dim U(7, 7) As Double, V(7, 7) As Double
            U(1, 0) = Cd(1, 1) / Det : U(0, 1) = -Cd(0, 1) / Det
            V(1, 0) = -Cd(1, 0) / Det : V(0, 1) = Cd(0, 0) / Det
            Dim Fa As Double(,) = SipPolynomial(H, "A", AOrder, U, V)
            Dim Fb As Double(,) = SipPolynomial(H, "B", BOrder, U, V)
            ' xi = x + CD11 A + CD12 B and eta = y + CD21 A + CD22 B. In PV2 the roles of x and y swap.
            For a As Integer = 0 To 7
                For b As Integer = 0 To 7 - a
                    Dim Xi As Double = Cd(0, 0) * Fa(a, b) + Cd(0, 1) * Fb(a, b) + If(a = 1 AndAlso b = 0, 1, 0)
                    Dim Eta As Double = Cd(1, 0) * Fa(a, b) + Cd(1, 1) * Fb(a, b) + If(a = 0 AndAlso b = 1, 1, 0)
                    If Xi <> 0 Then H.SetKey("PV1_" & TpvIndex(a, b), Xi.ToString("R", CultureInfo.InvariantCulture), True, -1)
                    If Eta <> 0 Then H.SetKey("PV2_" & TpvIndex(b, a), Eta.ToString("R", CultureInfo.InvariantCulture), True, -1)
                Next
            Next
            For Each Key As String In H.GetAllKeyNames()
                If Key Like "A_*" OrElse Key Like "B_*" OrElse Key Like "AP_*" OrElse Key Like "BP_*" Then H.RemoveKey(Key)
            Next
            H.SetKey("CTYPE1", "RA---TPV", True, -1)
            H.SetKey("CTYPE2", "DEC--TPV", True, -1)
        Else
            H.SetKey("CTYPE1", "RA---TAN", True, -1)
            H.SetKey("CTYPE2", "DEC--TAN", True, -1)
        End If
        Out.WriteImage(OutputPath, Bitpix, True)
    End Sub

    Private Shared Function HeaderValue(H As FITSHeader, Key As String) As Double
        Dim S As String = H.GetKeyValue(Key)
        If S Is Nothing Then Return 0
        Return Double.Parse(S, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Sum of Prefix_p_q u^p v^q, with u and v given as polynomials of (x, y).</summary>
    Private Shared Function SipPolynomial(H As FITSHeader, Prefix As String, Order As Integer, U As Double(,), V As Double(,)) As Double(,)
        Dim Result(7, 7) As Double
        For p As Integer = 0 To Order
            For q As Integer = 0 To Order - p
                Dim Coef As Double = HeaderValue(H, Prefix & "_" & p & "_" & q)
                If Coef = 0 Then Continue For
                Dim Term(7, 7) As Double
                Term(0, 0) = Coef
                For i As Integer = 1 To p : Term = Multiply(Term, U) : Next
                For i As Integer = 1 To q : Term = Multiply(Term, V) : Next
                For a As Integer = 0 To 7
                    For b As Integer = 0 To 7 - a
                        Result(a, b) += Term(a, b)
                    Next
                Next
            Next
        Next
        Return Result
    End Function

    Private Shared Function Multiply(P As Double(,), Q As Double(,)) As Double(,)
        Dim R(7, 7) As Double
        For a As Integer = 0 To 7
            For b As Integer = 0 To 7 - a
                If P(a, b) = 0 Then Continue For
                For c As Integer = 0 To 7 - a - b
                    For d As Integer = 0 To 7 - a - b - c
                        R(a + c, b + d) += P(a, b) * Q(c, d)
                    Next
                Next
            Next
        Next
        Return R
    End Function

    ''' <summary>TPV term number of x^a y^b: the terms of degree n start after those of lower degree and the odd r terms.</summary>
    Private Shared Function TpvIndex(a As Integer, b As Integer) As Integer
        Dim StartOfDegree() As Integer = {0, 1, 4, 7, 12, 17, 24, 31}
        Return StartOfDegree(a + b) + b
    End Function
End Class
