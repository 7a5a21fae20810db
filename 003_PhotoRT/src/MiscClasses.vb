Imports System.Windows.Forms
Imports System.ComponentModel

'This class implements a custom checkbox (for use with the MechanizedControlDesign class inside Telescopes), in which the square (checkbox) isn't white and hollow but
' actually the full color that is passed to the various functions, i.e., the COLOR (not the actual "blue" or "red" of that square) presents the status of the control
Public Class CheckBoxColoredSquare
    Inherits CheckBox

    ''' <summary>
    ''' Filled with this colour only when the box is checked and enabled. Every other state draws an
    ''' outline only.
    ''' </summary>
    Public SquareColor As Color

    Private Fmt As New StringFormat

    Public Sub New()
        Fmt.Alignment = StringAlignment.Center
        Fmt.LineAlignment = StringAlignment.Center
    End Sub

    Protected Overrides Sub OnPaint(pevent As PaintEventArgs)
        Dim BackBrush As New SolidBrush(Me.BackColor)
        ' The square's side is the text height measured at the control's width. If the text wraps,
        ' the height covers every line and the square grows with it. The caption always starts at
        ' x = ControlSize.
        Dim ControlSize As Integer = CInt(pevent.Graphics.MeasureString(Me.Text, Me.Font, Me.Width).Height)

        'Delete background
        pevent.Graphics.FillRectangle(BackBrush, 0, 0, Me.Width, Me.Height)
        If Me.Checked And Me.Enabled Then 'check box checked and enabled
            Using CheckFont As New Font("Wingdings", Me.Font.Size, FontStyle.Bold), SquareBrush As New SolidBrush(SquareColor)
                pevent.Graphics.DrawString(Chr(&HFC), CheckFont, Brushes.Black, New Rectangle(0, ControlSize \ 10, ControlSize, ControlSize), Fmt)
                pevent.Graphics.FillRectangle(SquareBrush, New Rectangle(0, 0, ControlSize - 1, ControlSize - 1))
            End Using
            pevent.Graphics.DrawString(Me.Text, Me.Font, Brushes.Black, ControlSize, 0)
        ElseIf Me.Enabled Then 'check box unchecked and enabled
            pevent.Graphics.DrawRectangle(Pens.Black, New Rectangle(1, 1, ControlSize - 3, ControlSize - 3))
            pevent.Graphics.DrawString(Me.Text, Me.Font, Brushes.Black, ControlSize, 0)
        ElseIf Me.Checked And Not Me.Enabled Then 'check box checked and disabled
            Using CheckFont As New Font("Wingdings", Me.Font.Size, FontStyle.Bold)
                pevent.Graphics.DrawString(Chr(&HFC), CheckFont, Brushes.Gray, New Rectangle(0, ControlSize \ 10, ControlSize, ControlSize), Fmt)
            End Using
            pevent.Graphics.DrawRectangle(Pens.Black, New Rectangle(0, 0, ControlSize - 1, ControlSize - 1))
            pevent.Graphics.DrawString(Me.Text, Me.Font, Brushes.Gray, ControlSize, 0)
        Else 'check box unchecked and disabled
            pevent.Graphics.DrawRectangle(Pens.Black, New Rectangle(0, 0, ControlSize - 1, ControlSize - 1))
            pevent.Graphics.DrawString(Me.Text, Me.Font, Brushes.Gray, ControlSize, 0)
        End If

        ' The border is drawn after every state so it always sits on top of the fill.
        Dim BorderRect As New Rectangle(0, 0, ControlSize - 1, ControlSize - 1)
        ControlPaint.DrawBorder(pevent.Graphics, BorderRect, Color.Black, ButtonBorderStyle.Solid) ' THIS LINE DRAWS THE BORDER
        BackBrush.Dispose()

    End Sub

End Class

Public Class ToolStripCheckBoxColoredSquare
    Inherits ToolStripControlHost

    Public Sub New()
        ' The hosted control must be a CheckBoxColoredSquare, because CheckBoxControl casts to
        ' that type.
        MyBase.New(New CheckBoxColoredSquare())
    End Sub

    Private ReadOnly Property CheckBoxControl() As CheckBoxColoredSquare
        Get
            Return CType(Me.Control, CheckBoxColoredSquare)
        End Get
    End Property

    Public Property Checked() As Boolean
        Get
            Return Me.CheckBoxControl.Checked
        End Get
        Set
            Me.CheckBoxControl.Checked = Value
        End Set
    End Property

    Public Property SquareColor() As Color
        Get
            Return Me.CheckBoxControl.SquareColor
        End Get
        Set
            Me.CheckBoxControl.SquareColor = Value
        End Set
    End Property

    Protected Overrides Sub OnSubscribeControlEvents(control As Control)
        MyBase.OnSubscribeControlEvents(control)
        Dim hostedCheckBox As CheckBox = CType(control, CheckBox)
        ' Relays CheckedChanged with the host item as sender, so subscribers receive the ToolStrip
        ' item, not the inner checkbox.
        AddHandler hostedCheckBox.CheckedChanged, New EventHandler(AddressOf Me.CheckedChangedHandler)
    End Sub

    Protected Overrides Sub OnUnsubscribeControlEvents(control As Control)
        MyBase.OnUnsubscribeControlEvents(control)
        Dim hostedCheckBox As CheckBox = CType(control, CheckBox)
        RemoveHandler hostedCheckBox.CheckedChanged, New EventHandler(AddressOf Me.CheckedChangedHandler)
    End Sub

    Public Event CheckedChanged As EventHandler

    Private Sub CheckedChangedHandler(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent CheckedChanged(Me, e)
    End Sub

End Class

'************************************** Trackbar **************************************

Public Class ToolStripTrackBar
    Inherits ToolStripControlHost

    Public Sub New()
        MyBase.New(New TrackBar)
        ' Maximum is set before Value because a TrackBar's default range is 0 to 10. Setting Value
        ' to 50 first would throw ArgumentOutOfRangeException.
        Me.TrackBarControl.TickFrequency = 25
        Me.TrackBarControl.Maximum = 100
        Me.TrackBarControl.Minimum = 1
        Me.TrackBarControl.Value = 50
    End Sub

    Public ReadOnly Property TrackBarControl() As TrackBar
        Get
            Return DirectCast(Control, TrackBar)
        End Get
    End Property

    Public Property Value As Double
        Get
            Return DirectCast(Control, TrackBar).Value
        End Get
        Set(ByVal value As Double)
            ' Math.Round rounds halves to even, so 50.5 becomes 50 and 49.5 becomes 50. Values
            ' outside 1 to 100 throw.
            DirectCast(Control, TrackBar).Value = Math.Round(value)
        End Set
    End Property

    Protected Overrides Sub OnSubscribeControlEvents(c As Control)
        MyBase.OnSubscribeControlEvents(c)
        Dim TrackBar = DirectCast(c, TrackBar)
        AddHandler TrackBar.ValueChanged, AddressOf OnValueChanged
    End Sub

    Protected Overrides Sub OnUnsubscribeControlEvents(c As Control)
        MyBase.OnUnsubscribeControlEvents(c)
        Dim TrackBar = DirectCast(c, TrackBar)
        RemoveHandler TrackBar.ValueChanged, AddressOf OnValueChanged
    End Sub

    Public Event ValueChanged As EventHandler

    Private Sub OnValueChanged(sender As Object, e As EventArgs)
        RaiseEvent ValueChanged(Me, e)
    End Sub

End Class

Public Class ThreadSafeTimer
    Private timer As Threading.Timer
    Private intervalMilliseconds As Integer
    Private ticking As Boolean = False

    Public Sub New(ByVal intervalMilliseconds As Integer)
        Me.intervalMilliseconds = intervalMilliseconds
        ' Due time and period of -1 create the timer disabled until Start.
        timer = New Threading.Timer(AddressOf TimerCallback, Nothing, -1, -1)
    End Sub

    Public Property Interval As Integer
        Get
            Return intervalMilliseconds
        End Get
        Set(ByVal value As Integer)
            intervalMilliseconds = value
            If ticking Then
                ' A new interval takes effect immediately and fires a tick at once (due time 0).
                timer.Change(0, intervalMilliseconds)
            End If
        End Set
    End Property

    Public Sub Start()
        ' The first tick fires immediately, not after one interval.
        timer.Change(0, intervalMilliseconds)
        ticking = True
    End Sub

    Public Sub [Stop]()
        timer.Change(-1, -1)
        ticking = False
    End Sub

    Public Event Tick As EventHandler
    Private Sub TimerCallback(ByVal state As Object)
        ' Raised on a thread-pool thread, not the UI thread. Handlers that touch controls must
        ' marshal. A tick can start before the previous one has finished.
        ' A window a handler makes here installs its synchronization context on the pool thread, which Mono's pool,
        ' unlike .NET's, keeps after the callback: it is put back, or later work there posts to the UI thread.
        Dim Context As Threading.SynchronizationContext = Threading.SynchronizationContext.Current
        Try
            RaiseEvent Tick(Me, EventArgs.Empty)
        Finally
            Threading.SynchronizationContext.SetSynchronizationContext(Context)
        End Try
    End Sub
End Class

Public Class TimeKeeper
    'Variables for photometry time measurements (moving median)
    Private MaxNbrEntries As Short = 20 'maximum moving median array size (fixed to 20 for the moment)
    Private IsInitialized As Boolean = False
    Private PD_StartTime As Double
    Private PD_MeasurementStarted As Boolean
    ''' <summary>
    ''' Starts with one zero slot, so Count is 1 before any measurement.
    ''' </summary>
    Private PD_Entries() As Double = New Double(0) {}
    Private PD_NbrEntries As Short = 0

    'Measure how long it takes to do a photometry processing cycle
    Public Sub Photometry_Start()
        'Start measurement of how high the time for 1 frame is
        PD_StartTime = JDNow()
        PD_MeasurementStarted = True
    End Sub

    Public Sub Photometry_Stop()
        Dim T1 As Double
        Dim AdditionalTime As Double

        If PD_MeasurementStarted = True Then
            T1 = JDNow()
            PD_MeasurementStarted = False
            ' Converts the day fraction to seconds, rounded to 2 decimals.
            AdditionalTime = Math.Round(DayFractionToSec(T1 - PD_StartTime), 2)

            'Valid measurement?
            If AdditionalTime > 1 Then
                PD_NbrEntries += 1
                ' Ring buffer: the array grows to at most MaxNbrEntries. After that, writes wrap,
                ' so the 21st entry overwrites index 0.
                ReDim Preserve PD_Entries(0 To Min(MaxNbrEntries - 1, PD_NbrEntries - 1))
                PD_Entries((PD_NbrEntries - 1) Mod MaxNbrEntries) = AdditionalTime
            End If
        End If
    End Sub

    Public Sub Photometry_Init()
        'Init variables
        PD_NbrEntries = 0
        ' Resets to the single zero slot, so the median and average return -1 again.
        PD_Entries = New Double(0) {}
    End Sub

    Public Function Photometry_Median() As Double
        ' Needs at least 3 stored slots. Otherwise it returns -1 as a "no data" marker.
        If PD_Entries.Count >= 3 Then
            Return MedianArray(PD_Entries)
        Else
            Return -1
        End If
    End Function

    Public Function Photometry_Average() As Double
        If PD_Entries.Count >= 3 Then
            Return AverageArray(PD_Entries)
        Else
            Return -1
        End If
    End Function

End Class
