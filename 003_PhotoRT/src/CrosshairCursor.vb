''' <summary>
''' Holds the crosshair's visibility, its centre-or-position mode, its colour and its RADegrees and
''' DeclDegrees angles. Each GetPosition call builds a new CrossHairCursorForm and passes it the
''' IDCardForm and this object. Any exception raised while creating or initializing that form is
''' swallowed without notice.
''' </summary>
Public Class CrossHairCursor

    'Public properties
    Public Visible As Boolean
    Public Enum eCursorType
        atCenter
        atPosition
    End Enum
    Public CursorType As eCursorType
    Public Color As Color = Nothing
    Public RADegrees As Double
    Public DeclDegrees As Double

    'Private properties
    Private mCrosshairCursorForm As CrossHairCursorForm

    'Constructor
    Public Sub New(ByVal mColor As Color)
        'Set color
        Me.Color = mColor
    End Sub

    'Manages display of cursor
    Public Sub GetPosition(ByVal mIDCardForm As IDCardForm)
        Try
            mCrosshairCursorForm = New CrossHairCursorForm
            mCrosshairCursorForm.Initialize(mIDCardForm, Me)
        Catch ex As Exception
            'Do nothing
        End Try
    End Sub

End Class
