''' <summary>
''' Loads a picture from a file and turns it into a FastBitmap for display, using the scale,
''' rotation and inversion settings held in its public fields. Callers set the settings, through
''' Init or directly, and set SourceFile or call LoadImageFromFile before calling
''' CreateFastBitmapImage, which reads the result into mFastBitMap. Failures return False and leave
''' text in ErrorMessage instead of throwing.
''' </summary>
Public Class PngFile

    Public Contrast As Double = 1
    Public NegativeImage As Boolean = False
    Public SourceFile As String
    Public RotationAngle As Integer = 0
    Public ScaleFactor As Double = 0.75
    Public MaxScaleFactor As Double = 1.0
    Public MinScaleFactor As Double = 0.25
    Public PngImage As Image
    Public mFastBitMap As FastBitmap
    Public ScaledWidth As Integer
    Public ScaledHeight As Integer

    Public ErrorMessage As String

    ''' <summary>
    ''' Its defaults differ from the field initialisers, so a call with no arguments sets
    ''' NegativeImage True and both ScaleFactor and Contrast to 0.5. CInt rounds the angle, so 89.6
    ''' becomes 90.
    ''' </summary>
    Public Sub Init(Optional mNegativeImage As Boolean = True, Optional mRotationAngle As Double = 0.0, Optional mScaleFactor As Double = 0.5, Optional mContrast As Double = 0.5)
        Me.Contrast = mContrast
        Me.ScaleFactor = mScaleFactor
        Me.RotationAngle = CInt(mRotationAngle)
        Me.NegativeImage = mNegativeImage
    End Sub

    Public Function LoadImageFromFile(TheFile As String) As Boolean
        Try
            ' Once an image is held, later calls keep it and leave SourceFile unchanged, even for
            ' a different file.
            If IsSomething(PngImage) Then Return True
            SourceFile = TheFile
            PngImage = SafeImageFromFile(TheFile)
            Return True
        Catch ex As Exception
            ErrorMessage = "LoadImageFromFile exception: " & ex.Message
            Return False
        End Try
    End Function

    Public Function CreateFastBitmapImage() As Boolean
        Try
            WaitCursor(True)

            ' SourceFile must already be set unless PngImage is already loaded.
            Dim Ans As Boolean = LoadImageFromFile(SourceFile)
            If Not Ans Then
                ErrorMessage = "RefreshImageContents - LoadImageFromFile failed"
                WaitCursor(False)
                Return False
            End If

            Dim rectF1 As RectangleF = New RectangleF(0, 0, 786, 969)

            Dim croppedImage As Bitmap = New Bitmap(CInt(rectF1.Width), CInt(rectF1.Height))
            Using g As Graphics = Graphics.FromImage(croppedImage)
                ' This part crops
                g.DrawImage(Me.PngImage, New RectangleF(0, 0, croppedImage.Width, croppedImage.Height),
                rectF1, GraphicsUnit.Pixel)
            End Using

            Dim croppedFastBitmap As FastBitmap = New FastBitmap(croppedImage)
            mFastBitMap = croppedFastBitmap

            ' now, the image must be transformed
            ' 1 - maybe scale and rotate
            ScaledWidth = CInt(Me.PngImage.Width * Me.ScaleFactor)
            ScaledHeight = CInt(Me.PngImage.Height * Me.ScaleFactor)
            ' Scaling works from the full PngImage, not the crop. For example, a 1000x800 image at
            ' ScaleFactor 0.75 gives 750x600.
            mFastBitMap = New FastBitmap(New Bitmap(Me.PngImage, New Size(ScaledWidth, ScaledHeight)))
            croppedFastBitmap.Dispose() ' disposes croppedImage too
            ' 180 degrees is always added, and FastBitmap.Rotate turns 0 and 360 by 180 but leaves
            ' 180 as is, so a RotationAngle of 0 shows the picture upright and 180 upside down.
            mFastBitMap.Rotate(Me.RotationAngle + 180)


            ' 2 - maybe Invert
            If Me.NegativeImage Then
                ' Inversion runs after rotation, on the scaled bitmap.
                Me.mFastBitMap.InvertColors(True)
            End If

            WaitCursor(False)
            CollectMemory()

            Return True

        Catch ex As Exception
            ErrorMessage = "RefreshImageContents exception: " & ex.Message
            WaitCursor(False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Only 0, 180 and 360 count as unrotated, so 90 or -180 return True.
    ''' </summary>
    Public Function Rotated() As Boolean
        If Me.RotationAngle = 0 Then Return False
        If Me.RotationAngle = 360 Then Return False
        If Me.RotationAngle = 180 Then Return False
        Return True
    End Function

End Class
