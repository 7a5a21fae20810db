' Stands in for hotpants.exe (HOTPANTS image subtraction), which ships beside the program on Windows and
' is not to be had here. Plain stand-in: it takes the same command line (-inim science, -tmplim template,
' -outim difference, -oni noise image, -ig/-ir/-tg/-tr gain and read noise, -il/-iu/-tl/-tu valid range;
' other options are accepted and ignored), scales the template to the science image by a least-squares
' fit of flux ratio and sky offset over the pixels valid in both, and writes the difference and its
' per-pixel noise (in science ADU) with the science header. It does not match the PSFs by a kernel.
Imports System.Globalization
Imports System.IO
Imports System.Text

Module Program
    Function Main(args As String()) As Integer
        Dim Opt As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For i = 0 To args.Length - 2 Step 2
            Opt(args(i)) = args(i + 1)
        Next
        If Not Opt.ContainsKey("-inim") OrElse Not Opt.ContainsKey("-tmplim") OrElse Not Opt.ContainsKey("-outim") Then
            Console.Error.WriteLine("Usage: hotpants -inim science.fits -tmplim template.fits -outim diff.fits [-oni noise.fits] [options]")
            Return 1
        End If
        Try
            Dim SciHeader As List(Of String) = Nothing, RefHeader As List(Of String) = Nothing
            Dim Nx, Ny As Integer
            Dim Sci = ReadFits(Opt("-inim"), SciHeader, Nx, Ny)
            Dim Ref = ReadFits(Opt("-tmplim"), RefHeader, Nx, Ny)
            If Sci.Length <> Ref.Length Then Throw New Exception("science and template differ in size")
            Dim Num = Function(Key As String, Def As Double) If(Opt.ContainsKey(Key), Double.Parse(Opt(Key), CultureInfo.InvariantCulture), Def)
            Dim Gi = Num("-ig", 1), Ri = Num("-ir", 0), Gt = Num("-tg", 1), Rt = Num("-tr", 0)
            Dim Il = Num("-il", Double.MinValue), Iu = Num("-iu", Double.MaxValue), Tl = Num("-tl", Double.MinValue), Tu = Num("-tu", Double.MaxValue)
            If Gi <= 0 Then Gi = 1
            If Gt <= 0 Then Gt = 1
            Dim Valid = Function(k As Integer) Not Double.IsNaN(Sci(k)) AndAlso Not Double.IsNaN(Ref(k)) AndAlso Sci(k) >= Il AndAlso Sci(k) <= Iu AndAlso Ref(k) >= Tl AndAlso Ref(k) <= Tu
            ' Least squares of science = Scale * template + Offset.
            Dim n, Sx, Sy, Sxx, Sxy As Double
            For k = 0 To Sci.Length - 1
                If Not Valid(k) Then Continue For
                n += 1 : Sx += Ref(k) : Sy += Sci(k) : Sxx += Ref(k) * Ref(k) : Sxy += Ref(k) * Sci(k)
            Next
            Dim Scale = (n * Sxy - Sx * Sy) / (n * Sxx - Sx * Sx), Offset = (Sy - Scale * Sx) / n
            Dim Diff(Sci.Length - 1) As Double, Noise(Sci.Length - 1) As Double
            For k = 0 To Sci.Length - 1
                If Not Valid(k) Then Diff(k) = 0 : Noise(k) = 0 : Continue For
                Diff(k) = Sci(k) - (Scale * Ref(k) + Offset)
                Noise(k) = Math.Sqrt(Math.Max(Sci(k), 0) / Gi + (Ri / Gi) ^ 2 + Scale * Scale * (Math.Max(Ref(k), 0) / Gt + (Rt / Gt) ^ 2))
            Next
            Console.WriteLine(String.Format(CultureInfo.InvariantCulture, "hotpants: scale {0:0.0000}, offset {1:0.00}", Scale, Offset))
            WriteFits(Opt("-outim"), SciHeader, Nx, Ny, Diff)
            If Opt.ContainsKey("-oni") Then WriteFits(Opt("-oni"), SciHeader, Nx, Ny, Noise)
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine("hotpants: " & ex.Message)
            Return 2
        End Try
    End Function

    ''' <summary>Reads the primary image (BITPIX 8, 16, 32, -32 or -64, BSCALE/BZERO applied) row by row.</summary>
    Function ReadFits(FileName As String, ByRef Cards As List(Of String), ByRef Nx As Integer, ByRef Ny As Integer) As Double()
        Dim Bytes = File.ReadAllBytes(FileName.Replace("\"c, "/"c))
        Cards = New List(Of String)
        Dim Pos = 0
        Do
            Dim Card = Encoding.ASCII.GetString(Bytes, Pos, 80)
            Pos += 80
            If Card.StartsWith("END ") OrElse Card.Trim = "END" Then Exit Do
            Cards.Add(Card)
        Loop
        Pos = ((Pos + 2879) \ 2880) * 2880
        Dim Header = Cards
        Dim Value = Function(Key As String, Def As Double)
                        Dim c = Header.FirstOrDefault(Function(x) x.Substring(0, 8).Trim = Key)
                        If c Is Nothing Then Return Def
                        Return Double.Parse(c.Substring(10).Split("/"c)(0).Trim, CultureInfo.InvariantCulture)
                    End Function
        Dim Bitpix = CInt(Value("BITPIX", 0)), Bzero = Value("BZERO", 0), Bscale = Value("BSCALE", 1)
        Nx = CInt(Value("NAXIS1", 0)) : Ny = CInt(Value("NAXIS2", 0))
        Dim Size = Math.Abs(Bitpix) \ 8
        Dim Data(Nx * Ny - 1) As Double
        Dim B(7) As Byte
        For k = 0 To Data.Length - 1
            Array.Copy(Bytes, Pos + k * Size, B, 0, Size)
            Array.Reverse(B, 0, Size)
            Dim v As Double
            Select Case Bitpix
                Case 8 : v = B(0)
                Case 16 : v = BitConverter.ToInt16(B, 0)
                Case 32 : v = BitConverter.ToInt32(B, 0)
                Case -32 : v = BitConverter.ToSingle(B, 0)
                Case -64 : v = BitConverter.ToDouble(B, 0)
            End Select
            Data(k) = Bzero + Bscale * v
        Next
        Return Data
    End Function

    ''' <summary>Writes a BITPIX -32 image with the given header cards (size, type and scaling cards replaced).</summary>
    Sub WriteFits(FileName As String, Cards As List(Of String), Nx As Integer, Ny As Integer, Data As Double())
        Dim Skip = {"SIMPLE", "BITPIX", "NAXIS", "NAXIS1", "NAXIS2", "BZERO", "BSCALE", "EXTEND"}
        Dim H As New StringBuilder
        For Each c In {"SIMPLE  =                    T", "BITPIX  =                  -32", "NAXIS   =                    2",
                       "NAXIS1  = " & Nx.ToString.PadLeft(20), "NAXIS2  = " & Ny.ToString.PadLeft(20)}
            H.Append(c.PadRight(80))
        Next
        For Each c In Cards.Where(Function(x) Not Skip.Contains(x.Substring(0, 8).Trim))
            H.Append(c)
        Next
        H.Append("END".PadRight(80))
        While H.Length Mod 2880 <> 0 : H.Append(" "c) : End While
        Using fs As New FileStream(FileName.Replace("\"c, "/"c), FileMode.Create)
            Dim hb = Encoding.ASCII.GetBytes(H.ToString)
            fs.Write(hb, 0, hb.Length)
            Dim Out((((Data.Length * 4) + 2879) \ 2880) * 2880 - 1) As Byte
            For k = 0 To Data.Length - 1
                Dim b = BitConverter.GetBytes(CSng(Data(k)))
                Array.Reverse(b)
                b.CopyTo(Out, k * 4)
            Next
            fs.Write(Out, 0, Out.Length)
        End Using
    End Sub
End Module
