Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
''' <summary>
''' Locks a Bitmap as 32-bit ARGB for byte access and keeps a copy of its bytes in pixels. Dispose
''' also disposes the Bitmap passed in.
''' </summary>
Public Class FastBitmap
    Implements IDisposable

    Private bmp As Bitmap
    Private bmpData As BitmapData
    Private pixels As Byte()
    Private IsLocked As Boolean

    ''' <summary>
    ''' Leaves the bitmap locked; for 100 x 50 pixels the stride is 400 and the copy holds 20000
    ''' bytes.
    ''' </summary>
    Sub New(bmp As Bitmap)
        Me.bmp = bmp
        LockBitmap()
        ReDim pixels(Me.bmpData.Stride * bmp.Height - 1)
        Marshal.Copy(bmpData.Scan0, pixels, 0, pixels.Length)

    End Sub

    ''' <summary>
    ''' Unlocks so the caller can use the Bitmap normally; a later InvertColors locks it again.
    ''' </summary>
    Function BaseBitmap() As Bitmap
        If Me.IsLocked Then UnlockBitmap()
        Return bmp
    End Function

    ''' <summary>
    ''' RotateFlip turns the same Bitmap in place, then the bitmap is relocked and pixels is
    ''' recopied so the cache matches the new size.
    ''' </summary>
    Sub Rotate(Angle As Integer)
        UnlockBitmap()
        Me.bmp = RotateBitmapFast(bmp, Angle)
        LockBitmap()
        ReDim pixels(Me.bmpData.Stride * bmp.Height - 1)
        Marshal.Copy(bmpData.Scan0, pixels, 0, pixels.Length)
    End Sub

    ''' <summary>
    ''' False inverts the cached pixels copy and writes it back over the bitmap, discarding changes
    ''' made since that copy. True inverts the locked memory directly and leaves the copy untouched.
    ''' Either way blue, green and red flip and the fourth byte stays.
    ''' </summary>
    Sub InvertColors(Optional WorkOnModifiedBitmapData As Boolean = True)
        LockBitmap()
        If Not WorkOnModifiedBitmapData Then
            Dim n As Integer = pixels.Length - 1
            Dim alpha As Integer
            For alpha = 0 To n Step 4
                pixels(alpha) = CByte(255 - pixels(alpha))
                pixels(alpha + 1) = CByte(255 - pixels(alpha + 1))
                pixels(alpha + 2) = CByte(255 - pixels(alpha + 2))
            Next
            Marshal.Copy(pixels, 0, bmpData.Scan0, pixels.Length)
        Else
            ' Each row is handled by one iteration, and the row start comes from the stride.
            Parallel.For(0, bmpData.Height, Sub(y) ' uses the Task Parallel Library. isn't actually slower than when used in the traditional way
                                                Dim row = Me.bmpData.Scan0 + (y * bmpData.Stride)
                                                For x As Integer = 0 To Me.bmpData.Width - 1
                                                    Dim offset = row + (x * 4)
                                                    Dim blue = Marshal.ReadByte(offset)
                                                    Dim green = Marshal.ReadByte(offset + 1)
                                                    Dim red = Marshal.ReadByte(offset + 2)

                                                    Marshal.WriteByte(offset, CByte(255 - blue))
                                                    Marshal.WriteByte(offset + 1, CByte(255 - green))
                                                    Marshal.WriteByte(offset + 2, CByte(255 - red))
                                                Next
                                            End Sub)
        End If
        ' Ends unlocked, so the bitmap can be used after the call.
        UnlockBitmap()
    End Sub

#Region "IDisposable Support"
    Private disposed As Boolean = False

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Repeat calls do nothing once disposed.
        If disposed Then Exit Sub

        If disposing Then
            Me.UnlockBitmap()
            bmp.Dispose()
        End If

        disposed = True
    End Sub
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' An angle of 0 or 360 turns the image by 180 degrees, -90 or 270 by 90 clockwise, and 90 by
    ''' 270; any other angle returns the image unchanged.
    ''' </summary>
    Private Function RotateBitmapFast(bmp As Bitmap, AngleFixed As Single) As Bitmap
        Dim f As Single = AngleFixed
        If f = 0 OrElse f = 360 Then
            bmp.RotateFlip(RotateFlipType.Rotate180FlipNone)
        ElseIf f = -90 OrElse f = 270 Then
            bmp.RotateFlip(RotateFlipType.Rotate90FlipNone)
        ElseIf f = 90 Then
            bmp.RotateFlip(RotateFlipType.Rotate270FlipNone)
        End If
        Return bmp
    End Function

    Private Sub LockBitmap()
        If Me.IsLocked Then Exit Sub
        ' Requesting Format32bppArgb makes every pixel four bytes whatever the source format,
        ' which the loops stepping by 4 rely on.
        Me.bmpData = Me.bmp.LockBits(New Rectangle(0, 0, Me.bmp.Width, Me.bmp.Height), ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb)
        Me.IsLocked = True
    End Sub

    Private Sub UnlockBitmap()
        If Not Me.IsLocked Then Exit Sub
        Me.bmp.UnlockBits(Me.bmpData)
        Me.IsLocked = False
    End Sub
#End Region


End Class
