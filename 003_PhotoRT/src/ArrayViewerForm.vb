' Shows a 2-D Double array as a contrast-stretched grayscale image, with wheel zoom about the
' cursor, drag panning and a status bar that reports the array value under the mouse. The
' constructor records the dimensions for the chosen layout and builds the bitmap once through
' ArrayToBitmap, which reads every cell through GetPixel. Paint only rescales that bitmap using
' the shared _zoom and _pan, and the mouse handlers invert the same mapping to turn screen points
' back into indices. FitToWindow resets both on Shown, on resize and on the F key.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Public Class ArrayViewerForm
    Private _array As Double(,)
    Private _bitmap As Bitmap

    Private _zoom As Double = 1.0
    Private _pan As Point = Point.Empty
    Private _drag As Boolean = False
    Private _dragPt As Point
    Private _panAtDrag As Point

    Private _nCols As Integer
    Private _nRows As Integer
    ''' <summary>
    ''' When True the array is indexed (col,row), so dimension 0 is the image width, and GetPixel
    ''' swaps its indices to match.
    ''' </summary>
    Private _jpfits As Boolean

    Public Sub New(arr As Double(,), Optional title As String = "Array Viewer",
                   Optional jpfitsLayout As Boolean = False)
        MyBase.New()
        _array = arr
        _jpfits = jpfitsLayout

        ' A 100x200 array gives 100 columns and 200 rows in JPFITS layout, and 200 columns and 100
        ' rows otherwise.
        If jpfitsLayout Then
            _nCols = arr.GetLength(0)
            _nRows = arr.GetLength(1)
        Else
            _nRows = arr.GetLength(0)
            _nCols = arr.GetLength(1)
        End If

        Me.Text = title
        Me.ClientSize = New Size(900, 700)
        Me.MinimumSize = New Size(400, 300)
        Me.Font = New Font("Segoe UI", 9)

        lblXY.Dock = DockStyle.Bottom
        lblXY.Height = 24
        lblXY.BackColor = Color.FromArgb(50, 50, 50)
        lblXY.ForeColor = Color.White
        lblXY.TextAlign = ContentAlignment.MiddleLeft
        lblXY.Padding = New Padding(6, 0, 0, 0)
        lblXY.Text = $"Array: {_nCols} cols x {_nRows} rows  |  " &
                     $"Layout: {If(jpfitsLayout, "JPFITS (col,row)", "standard (row,col)")}  |  " &
                     "Scroll=zoom  Drag=pan  F=fit"

        pic.Dock = DockStyle.Fill
        pic.BackColor = Color.Black
        Me.Controls.Add(pic)
        Me.Controls.Add(lblXY)

        _bitmap = ArrayToBitmap()
        ' Fitting waits for Shown so that pic has its final laid-out size.
        AddHandler Me.Shown, AddressOf OnShown
    End Sub

    Private Sub OnShown(sender As Object, e As EventArgs)
        FitToWindow()
    End Sub

    Private Function ArrayToBitmap() As Bitmap
        Dim coreValues As New List(Of Double)(_nRows * _nCols)
        For r = 0 To _nRows - 1
            For c = 0 To _nCols - 1
                Dim v = GetPixel(r, c)
                If Not Double.IsNaN(v) AndAlso Not Double.IsInfinity(v) Then
                    coreValues.Add(v)
                End If
            Next
        Next
        ' Display range is the 1st to 99th percentile of finite values. With 1000 values that is
        ' sorted indices 10 and 990. The fallback 0.0 keeps the indexing valid when nothing is
        ' finite, and a zero range becomes 1 to avoid dividing by zero.
        If coreValues.Count = 0 Then coreValues.Add(0.0)
        coreValues.Sort()
        Dim vMin = coreValues(CInt(coreValues.Count * 0.01))
        Dim vMax = coreValues(Math.Min(coreValues.Count - 1, CInt(coreValues.Count * 0.99)))
        Dim rangeV = If(vMax - vMin = 0, 1.0, vMax - vMin)

        Dim img As New Bitmap(_nCols, _nRows, PixelFormat.Format32bppArgb)
        Dim ld = img.LockBits(New Rectangle(0, 0, _nCols, _nRows),
                              ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb)
        Dim stride = ld.Stride
        ' Rows can be padded past nCols*4 bytes, so offsets use the stride; the Long product
        ' avoids Integer overflow before the size is cast.
        Dim sz = CLng(stride) * _nRows
        Dim pix(CInt(sz) - 1) As Byte
        For row = 0 To _nRows - 1
            For col = 0 To _nCols - 1
                Dim val = GetPixel(row, col)
                Dim b As Byte
                If Double.IsNaN(val) OrElse Double.IsInfinity(val) Then
                    ' NaN and infinite cells are drawn mid-gray.
                    b = 128
                Else
                    ' Values outside [vMin,vMax] clamp to black or white. With vMin=10 and
                    ' vMax=20, a value of 15 gives 127.5, which rounds to 128.
                    b = CByte(Math.Max(0.0, Math.Min(255.0, Math.Round((val - vMin) / rangeV * 255.0))))
                End If
                Dim off = CLng(row) * stride + col * 4L
                ' In memory this format orders bytes blue, green, red, alpha; equal colour bytes
                ' give gray, and alpha 255 makes the pixel opaque.
                pix(off) = b
                pix(off + 1) = b
                pix(off + 2) = b
                pix(off + 3) = 255
            Next
        Next
        Marshal.Copy(pix, 0, ld.Scan0, pix.Length)
        img.UnlockBits(ld)
        Return img
    End Function

    Private Function GetPixel(row As Integer, col As Integer) As Double
        If _jpfits Then
            Return _array(col, row)
        Else
            Return _array(row, col)
        End If
    End Function

    Private Sub pic_Paint(sender As Object, e As PaintEventArgs) Handles pic.Paint
        Dim g = e.Graphics
        g.Clear(Color.Black)
        If _bitmap Is Nothing Then Return
        ' Nearest-neighbour sampling with a half-pixel offset keeps each zoomed cell a sharp
        ' square aligned to its screen block.
        g.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
        g.PixelOffsetMode = Drawing2D.PixelOffsetMode.Half

        Dim destW = CInt(_bitmap.Width * _zoom)
        Dim destH = CInt(_bitmap.Height * _zoom)
        g.DrawImage(_bitmap, New Rectangle(_pan.X, _pan.Y, destW, destH))
    End Sub

    Private Sub pic_MouseMove(sender As Object, e As MouseEventArgs) Handles pic.MouseMove
        If _drag Then
            ' Pan is measured from the pan at press time, so small moves don't accumulate rounding
            ' error.
            _pan = New Point(_panAtDrag.X + e.X - _dragPt.X, _panAtDrag.Y + e.Y - _dragPt.Y)
            pic.Invalidate()
        End If

        If _zoom > 0 Then
            ' Inverts screen = pan + index*zoom. With zoom 4, pan.X 10 and e.X 25, floor(15/4)
            ' gives column 3; floor sends points left of the image to negative indices.
            Dim col = CInt(Math.Floor((e.X - _pan.X) / _zoom))
            Dim row = CInt(Math.Floor((e.Y - _pan.Y) / _zoom))
            If col >= 0 AndAlso col < _nCols AndAlso row >= 0 AndAlso row < _nRows Then
                Dim v = GetPixel(row, col)
                Dim vs = If(Double.IsNaN(v), "NaN", $"{v:F2}")
                lblXY.Text = $"Col={col}  Row={row}  |  Value={vs}  |  Zoom={_zoom:F2}x"
            Else
                lblXY.Text = $"Outside image  |  Zoom={_zoom:F2}x"
            End If
        End If
    End Sub

    Private Sub pic_MouseLeave(sender As Object, e As EventArgs) Handles pic.MouseLeave
        lblXY.Text = $"Array: {_nCols} cols x {_nRows} rows  |  " &
                     "Scroll=zoom  Drag=pan  F=fit"
    End Sub

    Private Sub pic_MouseWheel(sender As Object, e As MouseEventArgs) Handles pic.MouseWheel
        Dim factor = If(e.Delta > 0, 1.2, 1.0 / 1.2)
        ' Zoom stays within 0.05 to 50, and pan is rescaled so the image point under the cursor
        ' stays put. At zoom 1, pan 0 and cursor 100, zooming to 1.2 sets pan to -20, and index
        ' 100 lands again at -20+120=100.
        Dim newZoom = Math.Max(0.05, Math.Min(50.0, _zoom * factor))
        Dim imgX = e.X - _pan.X
        Dim imgY = e.Y - _pan.Y
        _pan = New Point(CInt(e.X - imgX * newZoom / _zoom),
                         CInt(e.Y - imgY * newZoom / _zoom))
        _zoom = newZoom
        pic.Invalidate()
    End Sub

    Private Sub pic_MouseDown(sender As Object, e As MouseEventArgs) Handles pic.MouseDown
        If e.Button = MouseButtons.Left Then
            _drag = True
            _dragPt = e.Location
            _panAtDrag = _pan
            pic.Cursor = Cursors.SizeAll
        End If
    End Sub

    Private Sub pic_MouseUp(sender As Object, e As MouseEventArgs) Handles pic.MouseUp
        ' Releasing any button ends a drag.
        _drag = False
        pic.Cursor = Cursors.Default
    End Sub

    Private Sub pic_Resize(sender As Object, e As EventArgs) Handles pic.Resize
        ' Every resize discards the user's zoom and pan.
        FitToWindow()
        pic.Invalidate()
    End Sub

    Private Sub FitToWindow()
        If _bitmap Is Nothing Then Return
        Dim sx = CDbl(pic.Width) / _bitmap.Width
        Dim sy = CDbl(pic.Height) / _bitmap.Height
        ' The smaller scale makes the whole image fit. A 300x200 bitmap in a 900x676 box gives
        ' zoom 3 and pan (0,38).
        _zoom = Math.Min(sx, sy)
        _pan = New Point(CInt((pic.Width - _bitmap.Width * _zoom) / 2),
                         CInt((pic.Height - _bitmap.Height * _zoom) / 2))
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        ' Matches only F with no modifiers; returning True consumes the key.
        If keyData = Keys.F Then
            FitToWindow() : pic.Invalidate()
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function
End Class
