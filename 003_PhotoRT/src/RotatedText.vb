''' <summary>
''' Draws the label's text rotated by a whole number of degrees, in place of the label's normal
''' painting, since MyBase.OnPaint is never called. Setting either property stores the value and
''' repaints. OnPaint measures the text, moves the drawing origin, rotates about that origin, draws
''' at it and then clears the transform. With QuadrantMode on, the origin goes to a corner or edge
''' chosen by the angle's quadrant; otherwise the rotated text is centred.
''' </summary>
Public Class RotatedText
    Inherits Label

    Public Sub New()
        MyBase.New()
    End Sub

    Private _rotationAngle As Integer
    Public Property RotationAngle() As Integer
        Get
            Return _rotationAngle
        End Get
        Set(ByVal Value As Integer)
            _rotationAngle = Value
            Refresh()
        End Set
    End Property


    Private _quadrantMode As Boolean
    Public Property QuadrantMode() As Boolean
        Get
            Return _quadrantMode
        End Get
        Set(ByVal Value As Boolean)
            _quadrantMode = Value
            Refresh()
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim g As Graphics
        Dim br As Drawing.Brush
        Dim textWidth As Double
        Dim textHeight As Double
        Dim trueAngle As Double

        textWidth = e.Graphics.MeasureString(Text, Font).Width
        textHeight = e.Graphics.MeasureString(Text, Font).Height

        ' VB Mod keeps the sign, so -90 stays -90 and 450 becomes 90; dividing by 180 and
        ' multiplying by pi gives radians, e.g. 90 gives pi/2.
        trueAngle = (_rotationAngle Mod 360) / 180 * Math.PI

        br = New SolidBrush(ForeColor)
        g = e.Graphics
        If _quadrantMode Then
            ' Each branch pairs a positive range with its negative equivalent, so -300 takes the
            ' same branch as 60; angles outside -360 to 359 reach the Else branch.
            If (_rotationAngle >= 0 AndAlso _rotationAngle < 90) Or (_rotationAngle < -270 AndAlso _rotationAngle >= -360) Then
                g.TranslateTransform(CInt(Math.Sin(trueAngle) * textHeight), 0)
            ElseIf (_rotationAngle >= 90 AndAlso _rotationAngle < 180) Or (_rotationAngle < -180 AndAlso _rotationAngle >= -270) Then
                ' At 90 degrees this gives (Width, 0): the text, turned clockwise, runs down the
                ' right edge with its height extending leftwards.
                g.TranslateTransform(ClientRectangle.Width, CInt(textHeight - Math.Sin(trueAngle) * textHeight))
            ElseIf (_rotationAngle >= 180 AndAlso _rotationAngle < 270) Or (_rotationAngle < -90 AndAlso _rotationAngle >= -180) Then
                g.TranslateTransform(ClientRectangle.Width + CInt(Math.Sin(trueAngle) * textHeight), ClientRectangle.Height)
            Else
                g.TranslateTransform(0, ClientRectangle.Height - CInt(Math.Cos(trueAngle) * textHeight))
            End If
        Else
            ' Shifts the origin so the rotated text's centre lands on the client centre. At 0
            ' degrees this is ((Width - textWidth) / 2, (Height - textHeight) / 2).
            g.TranslateTransform(CInt((ClientRectangle.Width + textHeight * Math.Sin(trueAngle) - textWidth * Math.Cos(trueAngle)) / 2), CInt((ClientRectangle.Height - textHeight * Math.Cos(trueAngle) - textWidth * Math.Sin(trueAngle)) / 2))
        End If
        g.RotateTransform(_rotationAngle)
        g.DrawString(Text, Font, br, 0, 0)
        br.Dispose()
        g.ResetTransform()
    End Sub


End Class
