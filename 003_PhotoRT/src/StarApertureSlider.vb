' Lets the user pick an optimal aperture in pixels on a 0–1000 trackbar that spans from L - delta
' to U + delta. Scrolling runs UpdateOptimalLabel, which fills the label and textbox and repaints
' the bar. Typing a number runs the reverse mapping back onto the trackbar. The reset button only
' sets the textbox text, so the typed-input path does the rest.
Imports System.Drawing.Drawing2D

Public Class StarApertureSlider
    Inherits Form

    ''' <summary>
    ''' delta widens the selectable range by this amount beyond L and U on each side. Every mapping
    ''' and the paint code derive their span from these three values.
    ''' </summary>
    Private delta As Double = 1
    Private L As Double = 2.3
    Private U As Double = 5.8
    Private TrackBarOptimal As TrackBar
    Private LabelOptimal As Label
    Private TextBoxOptimal As TextBox
    Private ButtonReset As Button
    Private Tooltip As ToolTip
    Private updatingText As Boolean

    Public Sub New()
        Text = "Optimal Aperture Selector"
        Size = New Size(1000, 500)

        ' Trackbar
        TrackBarOptimal = New TrackBar()
        TrackBarOptimal.Location = New Point(20, 50)
        TrackBarOptimal.Width = 440
        TrackBarOptimal.Minimum = 0
        TrackBarOptimal.Maximum = 1000
        TrackBarOptimal.Value = 500
        TrackBarOptimal.TickFrequency = 50
        TrackBarOptimal.SmallChange = 1
        TrackBarOptimal.LargeChange = 10
        AddHandler TrackBarOptimal.Scroll, AddressOf TrackBarOptimal_Scroll
        AddHandler TrackBarOptimal.Paint, AddressOf TrackBarOptimal_Paint
        Me.Controls.Add(TrackBarOptimal)

        ' Label
        LabelOptimal = New Label()
        LabelOptimal.Location = New Point(20, 20)
        LabelOptimal.AutoSize = True
        Me.Controls.Add(LabelOptimal)

        ' TextBox
        TextBoxOptimal = New TextBox()
        TextBoxOptimal.Location = New Point(20, 100)
        TextBoxOptimal.Width = 100
        AddHandler TextBoxOptimal.TextChanged, AddressOf TextBoxOptimal_TextChanged
        Me.Controls.Add(TextBoxOptimal)

        ' Button
        ButtonReset = New Button()
        ButtonReset.Text = "Herstel standaard"
        ButtonReset.Location = New Point(150, 100)
        AddHandler ButtonReset.Click, AddressOf ButtonReset_Click
        Me.Controls.Add(ButtonReset)

        ' ToolTip
        Tooltip = New ToolTip()
        Tooltip.SetToolTip(TrackBarOptimal, "Oranje = buiten standaardbereik, Groen = veilig gebied tussen L en U")

        UpdateOptimalLabel()
    End Sub

    Private Sub TrackBarOptimal_Scroll(sender As Object, e As EventArgs)
        UpdateOptimalLabel()
    End Sub

    Private Sub UpdateOptimalLabel()
        Dim position As Double = CDbl(TrackBarOptimal.Value) / TrackBarOptimal.Maximum
        ' Linear map from position 0..1 onto L - delta..U + delta. With the defaults the span is
        ' 1.3 to 6.8 px, so value 500 gives 1.3 + 0.5 × 5.5 = 4.05.
        Dim Optimal As Double = L - delta + position * ((U + delta) - (L - delta))
        LabelOptimal.Text = "Optimal = " & Optimal.ToString("F2") & " px"
        ' This fires TextChanged, which skips writing the rounded value back to the trackbar while
        ' updatingText is set.
        updatingText = True
        TextBoxOptimal.Text = Optimal.ToString("F2")
        updatingText = False
        TrackBarOptimal.Invalidate() ' Triggert Paint event
    End Sub

    Private Sub TextBoxOptimal_TextChanged(sender As Object, e As EventArgs)
        Dim val As Double
        If updatingText Then Return
        If Double.TryParse(TextBoxOptimal.Text, val) Then
            ' Clamping keeps the computed trackbar value within 0–1000. The label shows the
            ' clamped number while the textbox keeps what was typed, and unparsable text changes
            ' nothing.
            val = Math.Max(L - delta, Math.Min(U + delta, val))
            Dim position As Double = (val - (L - delta)) / ((U + delta) - (L - delta))
            ' Rounds to the nearest tick: typing 2.3 gives (2.3 - 1.3) / 5.5 ≈ 0.182, so value
            ' 182.
            TrackBarOptimal.Value = CInt(position * TrackBarOptimal.Maximum)
            LabelOptimal.Text = "Optimal = " & val.ToString("F2") & " px"
        End If
    End Sub

    Private Sub ButtonReset_Click(sender As Object, e As EventArgs)
        ' The midpoint 4.05 maps back to value 500, the same as the initial position.
        Dim DefOptimum = (L + U) / 2 ' Stel standaardwaarde in als halverwege tussen L en U
        TextBoxOptimal.Text = DefOptimum.ToString("F2")
    End Sub

    Private Sub TrackBarOptimal_Paint(sender As Object, e As PaintEventArgs)
        Dim g = e.Graphics

        Dim width = TrackBarOptimal.Width - 8
        Dim height = TrackBarOptimal.Height

        Dim fullRange = (U + delta) - (L - delta)
        ' For the default 440-wide trackbar the drawn width is 432. That gives startPixel CInt(1 /
        ' 5.5 × 432) = 79 and endPixel CInt(4.5 / 5.5 × 432) = 353.
        Dim startPixel = CInt(((L - (L - delta)) / fullRange) * width)
        Dim endPixel = CInt(((U - (L - delta)) / fullRange) * width)

        Dim rect As New Rectangle(0, 0, width, height)

        ' Oranje buiten groen
        Using brush As New LinearGradientBrush(rect, Color.Orange, Color.Orange, LinearGradientMode.Horizontal)
            Dim blend As New ColorBlend()
            blend.Colors = {Color.Orange, Color.Green, Color.Green, Color.Orange}
            ' Positions are fractions of the drawn width, so the bar is green between the L and U
            ' markers and fades to orange toward both ends.
            blend.Positions = {0.0!, CSng(startPixel / width), CSng(endPixel / width), 1.0!}
            brush.InterpolationColors = blend
            g.FillRectangle(brush, rect)
        End Using

        ' Tekst "L" en "U" op balk
        Using redPen As New Pen(Color.Red, 2)
            g.DrawLine(redPen, startPixel, 0, startPixel, height)
            g.DrawLine(redPen, endPixel, 0, endPixel, height)
        End Using
        Using font As New Font("Arial", 8)
            g.DrawString("L", font, Brushes.Red, startPixel - 5, 0)
            g.DrawString("U", font, Brushes.Red, endPixel - 5, 0)
        End Using

        ' Driehoek voor huidige Optimal
        Dim position As Double = CDbl(TrackBarOptimal.Value) / TrackBarOptimal.Maximum
        ' Uses the same width as the markers so the triangle lines up with them. Value 500 puts
        ' its tip at x = 216.
        Dim arrowX As Integer = CInt(position * width)
        Dim arrowY As Integer = 10
        Dim triangleHeight As Integer = 8
        Dim arrowPoints As Point() = {
            New Point(arrowX, arrowY),
            New Point(arrowX - triangleHeight \ 2, 0),
            New Point(arrowX + triangleHeight \ 2, 0)
        }
        g.FillPolygon(Brushes.Black, arrowPoints)
    End Sub

End Class
