' Keeps an ordered palette of named colors under the family "General" and serves lookups by name,
' by position and by string form. Init must run first to fill the dictionary. GetNextMarkerColor
' walks the palette through the shared NextColorIndex, and SetNextColorIndex can move that cursor.
' Option Compare Text makes the family and name string comparisons here case-insensitive.
Option Compare Text

Public Class ColorManager
    Dim General_Colors As New Dictionary(Of String, Color)

    ''' <summary>
    ''' Starts at -1 so the first GetNextMarkerColor call advances to index 0.
    ''' </summary>
    Dim NextColorIndex As Int16 = -1

    Public Sub Init()
        General_Colors_Init()
    End Sub

    Public Function ColorByKey(ColorFamily As String, Key As String) As Color
        Try
            Select Case ColorFamily
                Case Is = "General"
                    ' A missing key makes Item throw, and the Catch turns that into Black.
                    Return General_Colors_Get(Key)
            End Select
        Catch ex As Exception
            Return Color.Black
        End Try
    End Function

    Public Function ColorByIndex(ColorFamily As String, Index As Integer) As Color
        Try
            Select Case ColorFamily
                Case Is = "General"
                    ' An index outside 0 to Count minus 1 makes ElementAt throw, so it yields
                    ' Black.
                    Return General_Colors.ElementAt(Index).Value
            End Select
        Catch ex As Exception
            Return Color.Black
        End Try
    End Function

    Public Function IndexOfColorName(ColorFamily As String, ColorName As String) As Integer
        Select Case ColorFamily
            Case Is = "General"
                ' An empty name maps to White's position, which is 16 of the 18 entries.
                If ColorName.Length = 0 Then
                    Return General_Colors.Keys.ToList.IndexOf("White")
                Else
                    Return General_Colors.Keys.ToList.IndexOf(ColorName)
                End If

        End Select
    End Function

    Public Function ColorArray(ColorFamily) As Color()
        Select Case ColorFamily
            Case Is = "General"
                Return General_Colors.Values.ToArray
        End Select
    End Function

    Public Function Count(ColorFamily As String) As Integer
        Select Case ColorFamily
            Case Is = "General"
                Return General_Colors.Count
        End Select
    End Function

    ''' <summary>
    ''' Dictionary.Add throws on a duplicate key, so a second Init call fails on "Black".
    ''' </summary>
    Private Sub General_Colors_Init()
        General_Colors.Add("Black", Color.Black)
        General_Colors.Add("Red", Color.Red)
        General_Colors.Add("Blue", Color.Blue)
        General_Colors.Add("Purple", Color.Purple)
        General_Colors.Add("Fuchsia", Color.Fuchsia)
        General_Colors.Add("Maroon", Color.Maroon)
        General_Colors.Add("Gray", Color.Gray)
        General_Colors.Add("LightGray", Color.LightGray)
        General_Colors.Add("Aqua", Color.Aqua)
        General_Colors.Add("Green", Color.Green)
        General_Colors.Add("Silver", Color.Silver)
        General_Colors.Add("Olive", Color.Olive)
        General_Colors.Add("Lime", Color.Lime)
        General_Colors.Add("Navy", Color.Navy)
        General_Colors.Add("Teal", Color.Teal)
        General_Colors.Add("Yellow", Color.Yellow)
        General_Colors.Add("White", Color.White)
        General_Colors.Add("LimeGreen", Color.LimeGreen)
    End Sub

    Private Function General_Colors_Get(Key As String) As Color
        Return General_Colors.Item(Key)
    End Function

    Public Function ColorToString(mColor As Color) As String
        ' ToArgb packs alpha, red, green and blue into a signed Integer, so opaque colors give
        ' negative numbers. ColorFromString parses them back.
        Return mColor.ToArgb.ToString
    End Function

    Public Function ColorFromString(mColorStr As String) As Color
        Dim intvalue As Integer
        ' A numeric string is read as packed ARGB. Any other string is matched against each
        ' palette color's Name, so "red" finds Red.
        If Integer.TryParse(mColorStr, intvalue) Then
            Return Color.FromArgb(intvalue)
        Else
            For I As Integer = 0 To General_Colors.Count
                Dim mcol As Color = ColorByIndex("General", I)
                If mcol.Name = mColorStr Then
                    Return mcol
                End If
            Next
        End If
    End Function

    Public Function InValidColor(mColor As Color) As Boolean
        ' Returns True only when all four channels are zero.
        If mColor.A = 0 Then
            If mColor.R = 0 Then
                If mColor.G = 0 Then
                    If mColor.B = 0 Then
                        Return True
                    End If
                End If
            End If
        End If
    End Function
    Public Function MakeColorTransparent(bColor As Color, Transparency As Integer) As Color
        ' Transparency is scaled by 2.56 and capped at 255. For example, 50 gives alpha 128, and
        ' 100 gives 256, which is capped to 255.
        Return Color.FromArgb(CInt(Math.Min(255.0, Transparency * 2.56)), bColor.R, bColor.G, bColor.B)
    End Function

    Public Sub SetNextColorIndex(IndexVal As Integer)
        NextColorIndex = IndexVal
    End Sub

    Public Function GetNextMarkerColor() As Color
        ' Wraps around after the last entry: index 17 becomes 18, which equals Count, so the
        ' cursor resets to 0.
        NextColorIndex += 1
        If NextColorIndex >= Count("General") Then
            NextColorIndex = 0
        End If
        Return ColorByIndex("General", NextColorIndex)
    End Function

End Class
