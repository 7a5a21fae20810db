' Shows one observation window as a chart of observation sets, with time on X and brightness on Y,
' drawn with the Windows Forms charting control plus separate Label controls for axis values and
' titles. DrawForm is the central redraw path: it sizes the plot, sets axis ranges from
' ParentObsWin, lays grid stubs and y labels, moves the plot next to those labels, places x
' labels, then has ParentObsWin plot its sets on this form. Mouse, wheel and scroll-button
' handlers change the zoom area held by ParentObsWin or toggle observation activity, then redraw
' through Form_Zoom or DrawForm. Flags such as FormLoading and SkipResize make Resize events
' return early while the code itself moves or sizes the form. Dialogs for fonts, colors and
' titles, and a layout export, report their changes through TellParentObsWinContentsHaveChanged.
' Option Compare Text makes the = and <> string comparisons below ignore case.
Option Compare Text
Option Explicit On

Imports System.IO
Imports System.Globalization
Imports System.Threading
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Drawing.Drawing2D

''' <summary>
''' The form owns the chart and label controls but not the data: axis ranges, zoom state and the
''' observation sets live in ParentObsWin, so most methods read the bounds fresh through the
''' Get...OvershootValue calls rather than keeping copies.
''' </summary>
Public Class ObsWindowForm
    '
    ' Variables
    '
    Public ParentObsWin As ObsWindow
    ''' <summary>
    ''' The set whose values the set properties form shows; replaced by SetActiveObsSet, which
    ''' DrawForm reaches through UpdateObsSetPropertiesForm with the left-most set.
    ''' </summary>
    Public MostRecentActiveObsSet As New ObsSet
    ''' <summary>
    ''' Created in code rather than by the designer; FormLoad_SetupChart adds it to Controls, and
    ''' the DataPicture_* properties read and write its bounds.
    ''' </summary>
    Public WithEvents Chart1 As New DataVisualization.Charting.Chart
    ''' <summary>
    ''' Replaced in FormLoad_SetupChart by the area actually added to Chart1; the pixel and value
    ''' conversion functions go through it.
    ''' </summary>
    Private ChartArea As New ChartArea
    ''' <summary>
    ''' Holds the Graphics of the latest Chart1 Paint event; DrawClippingRectangle and
    ''' DrawZoomOrToggleRubberBand draw on it, so they rely on Chart_Paint assigning it first.
    ''' </summary>
    Public ChartAreaGraphics As Graphics
    ''' <summary>
    ''' Becomes series 2 of Chart1 after setup; each of its points carries in Tag the text built by
    ''' BuildMouseLabelTag, which hit testing later splits back into fields.
    ''' </summary>
    Private ChartObsSeries As New DataVisualization.Charting.Series
    Private ChartHighlightedObsSeries As New DataVisualization.Charting.Series
    Private ChartHighlightedMagErrorSeries As New DataVisualization.Charting.Series
    Private ChartCLEANestResidualsSeries As New DataVisualization.Charting.Series
    Private ChartGridSeries As New DataVisualization.Charting.Series
    ''' <summary>
    ''' Index of the grid series in Chart1.Series. Setup adds the grid at 0, error bars at 1 and
    ''' observation points at 2, and the chart renders series in collection order, so points end up
    ''' over error bars and grid stubs.
    ''' </summary>
    Private ChartGridSeriesCounter As Integer = 0
    Private ChartMagErrorSeries As New DataVisualization.Charting.Series
    Private ChartAreaBackColor As Color = Color.FromArgb(255, 240, 240, 240)
    ''' <summary>
    ''' Color the mouse label returns to when the cursor is not over a point;
    ''' MouseLabel_RightMouseUp changes it, and the label otherwise takes the color of the point
    ''' under the cursor.
    ''' </summary>
    Public MouseLabelDefaultColor As Color = Color.Blue

    ''' <summary>
    ''' Pixel gaps used by the layout code: SetFormDimensions subtracts them from the plot height,
    ''' and the mouse label and x title keep them from the bottom and right borders.
    ''' </summary>
    Private Const MouseLabelOffsetFromChartBottom As Integer = 2
    Private Const MouseLabelOffsetFromRightBorder As Integer = 2
    Private Const MouseLabelOffsetFromBottomBorder As Integer = 2
    Private Const TitleLabelOffsetFromBottomToolStrip As Integer = 2
    ''' <summary>
    ''' When True, the pixel-to-value mapping in ConvertMagToYaxisLabelTopValue and
    ''' UpdateMouseLabelWhileMouseMoves is flipped so the top of the plot maps to the y maximum.
    ''' </summary>
    Public ReverseYAxis As Boolean = False

    ' Grid lines
    Public GridColor As Color = Color.LightGray
    ''' <summary>
    ''' Percent of the y range that each vertical grid stub covers from the bottom and, separately,
    ''' from the top; at 50 the two stubs meet and form a full line, lower values leave a gap in the
    ''' middle.
    ''' </summary>
    Public GridLengthXAxis As Integer = 50
    ''' <summary>
    ''' Same as GridLengthXAxis for horizontal stubs, as a percent of the x range measured from the
    ''' left and from the right edge.
    ''' </summary>
    Public GridLengthYAxis As Integer = 50
    ''' <summary>
    ''' Width and style are applied to the grid series at setup and again by UpdateChartGridSeries.
    ''' </summary>
    Public GridLineWidth As Short = 1
    Public GridLineStyle As ChartDashStyle = ChartDashStyle.Dot
    ''' <summary>
    ''' Starting left of the chart set by SetFormDimensions; DrawForm_AdaptDataPictureLeftWidth then
    ''' moves the chart next to the y labels.
    ''' </summary>
    Private DataPictureLeft_Position As Integer = Base.SX(60)

    ' Titles
    Private TitleFont As Font = New Font("Arial", 11, FontStyle.Bold)
    ''' <summary>
    ''' Unit text of the x title; DrawTitles puts back "JD" when it is empty, and
    ''' DrawXAxisTitleLabel appends the start value the x labels are measured from.
    ''' </summary>
    Public XAxisTitleLabelPrefix As String = "JD"
    ''' <summary>
    ''' Unit text of the y title; DrawTitles puts back "Mag" when it is empty.
    ''' </summary>
    Public YAxisTitleLabelPrefix As String = "Mag"
    ''' <summary>
    ''' Rotated text control created in code, so its width and height are swapped relative to the
    ''' measured text.
    ''' </summary>
    Public WithEvents YAxisTitleLabel As New RotatedText
    Private YAxisTitleLabel_Offset As Integer = Base.SY(40)


    ' Axis labels
    Private Const MaxNbrLabels As Integer = 20
    ''' <summary>
    ''' An array declared with bound MaxNbrLabels has MaxNbrLabels+1 slots; FormLoad_SetupChart
    ''' fills only indexes 0 to MaxNbrLabels-1, so the last slot stays Nothing.
    ''' </summary>
    Private XAxisLabels(MaxNbrLabels) As Label
    Private YAxisLabels(MaxNbrLabels) As Label

    ' Fields to store info temporarily during zoom
    Private JDMinBeforeZoom, JDMaxBeforeZoom, MagMinBeforeZoom, MagMaxBeforeZoom As Double

    ' Appearance
    Public HideInactiveData As Boolean = False
    ''' <summary>
    ''' HideInactiveData makes both PSet methods skip inactive observations entirely;
    ''' HideObsInfoCallOut makes ToolTipShow return without showing anything.
    ''' </summary>
    Public HideObsInfoCallOut As Boolean = False

    ' Resizing
    Private FormLoading As Boolean = False

    ' Scrolling
    Private ScrollDistance As Short = MaxNbrLabels
    ''' <summary>
    ''' Read by DrawScrollButtons. ScrollDistance above divides the visible range, so each scroll
    ''' step moves one twentieth of it.
    ''' </summary>
    Public ScrollButtonsVisible As Boolean = False

    'ObsTowin placement
    Public ObsWinFormLeft As Integer

    ' ObsWinInfo
    Public ObsWinInfoForm As ObsWinInfoForm
    ''' <summary>
    ''' Each of these Visible flags guards calls into its subform; Form_Close, the redraw helpers
    ''' and the toolbar buttons touch a subform only while its flag is True.
    ''' </summary>
    Public ObsWinInfoFormVisible As Boolean

    ' ObsWinPropertiesForm
    Public ObsWinPropertiesForm As ObsWinPropertiesForm
    Public ObsWinPropertiesFormVisible As Boolean

    ' ObsSetPropertiesForm
    Public ObsSetPropertiesForm As ObsSetPropertiesForm
    Public ObsSetPropertiesFormVisible As Boolean

    ' MouseMove
    Private MousePositionX, MousePositionY As Integer

    ' ObservationToolTip
    Public ObservationToolTipAllowed As Boolean = True
    ''' <summary>
    ''' DrawForm returns at once while this is True.
    ''' </summary>
    Public PreventRedraw As Boolean = False
    Public pToolTip As New pToolTip

    Public CopyToClipboardFormVisible As Boolean = False

    Public ExportToFileFormVisible As Boolean = False

    Public StickyNoteFormVisible As Boolean


    ''' <summary>
    ''' Default window size and the step used by PositionObsWinFormRelativeToPreviousForm; Form_Load
    ''' replaces the height with the photometry form's height.
    ''' </summary>
    Private ObsWinFormWidth As Integer = Base.SX(500)
    Private ObsWinFormHeight As Integer = Base.SY(300)

    ' To write obswin blocks to Peranso layout file
    Public LayoutFileWriter As New XmWriter
    ''' <summary>
    ''' Set by Chart_MouseDown on a right-click: the FITS path of the point under the cursor, or an
    ''' empty string when there is none.
    ''' </summary>
    Public FitsFilePathToBeOpened As String = ""

    ' Form sizing
    Private PreviousWidth, PreviousHeight, PreviousTop, PreviousLeft As Integer
    ''' <summary>
    ''' Marks the pseudo-maximized state made by Form_Resize, in which the form fills PhotoRT's
    ''' client area while WindowState is Normal.
    ''' </summary>
    Private WindowIsMaximized As Boolean = False
    Private WindowIsMinimized As Boolean = False
    ''' <summary>
    ''' Set around code that changes WindowState or bounds, so the Resize events it raises return at
    ''' the first check.
    ''' </summary>
    Private SkipResize As Boolean = False
    ''' <summary>
    ''' Right edge of the y-axis labels, written by DrawGridAndLabels_YAxis and read by
    ''' DrawForm_AdaptDataPictureLeftWidth to place the chart.
    ''' </summary>
    Private YAxisLabelsRightMostLoc As Integer
    ''' <summary>
    ''' Keeps the scroll loops of the MouseDown handlers running; MouseUp clears it.
    ''' </summary>
    Private MouseButtonIsDown As Boolean = False

    ' MouseDown
    Private m_X0 As Integer
    ''' <summary>
    ''' Chart pixel where the left button went down; the rubberband, the zoom or toggle rectangle
    ''' and the single-point toggle all start from this point and m_X0.
    ''' </summary>
    Private m_Y0 As Integer
    Private ToggleObsActivityEnabled As Boolean = False       ' Rubberband to be drawn, to mark points in rectangle as inactive data
    ''' <summary>
    ''' A left MouseDown sets exactly one of these three modes according to the modifier keys, and
    ''' Chart_MouseUp clears it.
    ''' </summary>
    Private MeasureDistanceEnabled As Boolean = False
    Private ZoomInEnabled As Boolean = False
    ' Drawing a clipping rectangle
    Private BorderWidth As Integer = 1

    ''' <summary>
    ''' Set to Nothing in Form_Close.
    ''' </summary>
    Private ObsToolTip As New IntelliToolTip(True)
    Private ObsTipIsVisible As Boolean = False

    '
    ' Painting subs and functions
    '
    Private Sub Form_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        ' FormLoading is set first so the Resize events caused by the size changes below return
        ' early; both the normal path and the Catch clear it again.
        Try
            FormLoading = True
            ' Observation windows take the photometry form's height, which
            ' PositionObsWinFormRelativeToPreviousForm also uses as its vertical step.
            ObsWinFormHeight = ParentObsWin.ConnectedPhotometryForm.Height

            ' Saved before the form is moved off-screen, so these are its starting coordinates.
            PreviousTop = Top
            PreviousLeft = Left

            ' This will place the form off the visible screen (in the event that the Previously opened ObsWindow isn't connected to the PhotometryForm. This is because all forms' top-left coordinates are relative to the main PhotoRT window. If the PhotoRT.top and PhotoRT.left are negative, then any control's absolute top-left coordinates will also be negative. 
            Left = Screen.PrimaryScreen.Bounds.Width

            Width = ObsWinFormWidth
            Height = ObsWinFormHeight

            PreviousHeight = Height
            PreviousWidth = Width

            ' The returned height is used for both sides of each toolstrip icon; AutoSize is off
            ' so the strip does not resize itself around them.
            Dim h As Integer = GetToolStripButtonHeight(18)
            ToolStrip1.AutoSize = False
            ToolStrip1.ImageScalingSize = New Size(h, h)

            ObsToolTip.ParentObsWinForm = Me

            ' Order matters: the chart and labels must exist before DrawForm lays them out,
            ' HandleClickRecursive runs after setup so the controls created there also get the
            ' click handler, and positioning comes last to bring the form back on-screen.
            FormLoad_SetupChart()
            DrawForm()
            PositionObsWinFormRelativeToPreviousForm()
            HandleClickRecursive(Me)
            FormLoading = False
        Catch ex As Exception
            FormLoading = False
            PhoransothrowError(ex, False)
        End Try
    End Sub


    ' Necessary to give ObsWinForms focus, by clicking on its controls should give its window focus, but instead only the ParentForm - PhotometryForm receives it apparentently. The following makes sure that when clicking a form's control, that form activates itself. Inspired form https://stackoverflow.com/questions/62795818/how-to-bring-form-to-front-be-raised-in-z-order-when-clicked-with-multiple-form
    Protected Sub HandleClickRecursive(Container As Control)
        ' Walks the whole control tree recursively; each Click then calls Control_Click, which
        ' brings this form to the front.
        AddHandler Container.Click, AddressOf Me.Control_Click
        For Each ctl As Control In Container.Controls
            AddHandler ctl.Click, AddressOf Me.Control_Click
            HandleClickRecursive(ctl)
        Next
    End Sub
    Private Sub Control_Click(sender As Object, e As System.EventArgs)
        Me.BringToFront()
    End Sub

    ''' <summary>
    ''' Cascades observation windows using the photometry form's stored ObsWinFormPreviousTop/Left:
    ''' a new window takes them, then Top advances by one window height, wrapping to a new column
    ''' past PhotoRT's height and back to 0,0 past its width. Example: PhotoRT height 800 and window
    ''' height 300 put the first window at Top 300; the stored next Top 600 exceeds 800-300=500, so
    ''' the next window goes to Top 0, one window width to the right.
    ''' </summary>
    Private Sub PositionObsWinFormRelativeToPreviousForm()
        ' With no connected windows yet, the cascade starts just below the photometry form, at its
        ' height and at Left 0.
        If ParentObsWin.ConnectedPhotometryForm.ListOfConnectedObsWins.Count = 0 Then
            Top = ParentObsWin.ConnectedPhotometryForm.Height
            Left = 0
            ' Remember next Top, next Left coordinates
            ParentObsWin.ConnectedPhotometryForm.ObsWinFormPreviousTop = ParentObsWin.ConnectedPhotometryForm.Height
            ParentObsWin.ConnectedPhotometryForm.ObsWinFormPreviousLeft = 0
        End If
        Top = ParentObsWin.ConnectedPhotometryForm.ObsWinFormPreviousTop
        Left = ParentObsWin.ConnectedPhotometryForm.ObsWinFormPreviousLeft


        ParentObsWin.ConnectedPhotometryForm.ObsWinFormPreviousTop += ObsWinFormHeight
        If ParentObsWin.ConnectedPhotometryForm.ObsWinFormPreviousTop > PhotoRT.Height - ObsWinFormHeight Then
            ParentObsWin.ConnectedPhotometryForm.ObsWinFormPreviousTop = 0
            ParentObsWin.ConnectedPhotometryForm.ObsWinFormPreviousLeft += ObsWinFormWidth
        End If
        If ParentObsWin.ConnectedPhotometryForm.ObsWinFormPreviousLeft > PhotoRT.Width - ObsWinFormWidth Then
            ParentObsWin.ConnectedPhotometryForm.ObsWinFormPreviousTop = 0
            ParentObsWin.ConnectedPhotometryForm.ObsWinFormPreviousLeft = 0
        End If
    End Sub

    ''' <summary>
    ''' Closes the open subforms and the tooltip, then removes this window from the photometry
    ''' form's list and from PhotoRT.ObsWins so neither keeps referring to it.
    ''' </summary>
    Private Sub Form_Close(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Try

            Dim b As Boolean = False

            If ObsWinInfoFormVisible Then ObsWinInfoForm.Close()
            If ObsWinPropertiesFormVisible Then ObsWinPropertiesForm.Close()
            If ObsSetPropertiesFormVisible Then ObsSetPropertiesForm.Close()
            If ObsToolTip.ToolTipIsVisible Then ObsToolTip.Hide()

            ' Possibly redundant, next line. The Closing even is triggered while the window is padded with the ConnectedPhotometryForm. In this case, the obswindow would, for some unknown reason, also be raised to the main form level as a free form.
            ' It is unknown what triggers this. Maybe it was resolved by assigning the ActiveControl property in Photometry.Create_Obswin_and_Return_Observation and ObservationSetPropertiesForm.UpdateSelectedObswin
            If IsSomething(ParentObsWin.ConnectedPhotometryForm) Then ParentObsWin.ConnectedPhotometryForm.ListOfConnectedObsWins.RemoveAll(Function(owin) owin.ObsWinForm.Text = Me.Text)

            ' Entries are matched by simplified caption, here and in the list above by caption
            ' text; under Option Compare Text both comparisons ignore case.
            PhotoRT.ObsWins.RemoveAll(Function(win) (win).Key = Base.SimplifiedCaption(Me.Text))
            ObsToolTip = Nothing
            CollectMemory()

        Catch ex As Exception
            PhoransothrowError(ex, False)
        End Try
    End Sub

    Private Sub Form_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
        Me.BringToFront()
    End Sub

    ''' <summary>
    ''' Stores the current bounds for LoadFormGeometry; does nothing while ParentObsWin is missing
    ''' or loading a layout. The default -100 of mLeft means that no left was given, so a Left of
    ''' exactly -100 cannot be stored through the parameter.
    ''' </summary>
    Public Sub SaveFormGeometry(Optional mLeft As Integer = -100)
        If IsNothing(ParentObsWin) OrElse ParentObsWin.LoadLayoutOngoing Then Exit Sub
        PreviousWidth = Me.Width
        PreviousHeight = Me.Height
        PreviousLeft = Me.Left
        PreviousTop = Me.Top
        If mLeft <> -100 Then PreviousLeft = mLeft
    End Sub
    ''' <summary>
    ''' Restores the bounds saved by SaveFormGeometry; Form_Resize sets SkipResize before calling it
    ''' because each assignment raises Resize again.
    ''' </summary>
    Public Sub LoadFormGeometry()
        Width = PreviousWidth
        Height = PreviousHeight
        Left = PreviousLeft
        Top = PreviousTop
    End Sub
    ''' <summary>
    ''' Replaces real maximizing: a maximize request resizes the form to PhotoRT's client area with
    ''' WindowState set back to Normal, and a second maximize while WindowIsMaximized restores the
    ''' saved geometry. Minimizing only sets a flag, and restoring from it reloads the saved
    ''' geometry. Any other resize enforces a minimum size and saves it. Each path that passes the
    ''' early exits ends in DrawForm, and any exception simply ends the handler.
    ''' </summary>
    Private Sub Form_Resize(sender As Object, e As System.EventArgs) Handles MyBase.Resize
        ' To see if form is not maximized (possibly redundant if statement...but keep.
        Try
            If FormLoading OrElse SkipResize Then Exit Sub
            If IsNothing(ParentObsWin) OrElse ParentObsWin.LoadLayoutOngoing Then Exit Sub

            If WindowState = FormWindowState.Maximized Then
                ' Setting WindowState below raises Resize again; SkipResize makes that nested call
                ' return at the first check.
                If WindowIsMaximized Then
                    ' Form was already maximized and eventhandler was called - skip...
                    WindowIsMaximized = False
                    SkipResize = True
                    WindowState = FormWindowState.Normal
                    LoadFormGeometry()
                    SkipResize = False
                Else
                    ' Form is maximized - need to return it back to the main form and occupy its full dimensions
                    Width = CInt((PhotoRT.ClientSize.Width - SystemInformation.VerticalScrollBarWidth / 2) + SX(5))
                    ' The height also subtracts PhotoRT's menu strip, since the form is placed at
                    ' Top 0 below it.
                    Height = CInt((PhotoRT.ClientSize.Height - PhotoRT.MenuStrip1.Height - SystemInformation.HorizontalScrollBarHeight / 2) + SY(5))
                    Left = 0
                    Top = 0
                    WindowIsMaximized = True
                    SkipResize = True
                    WindowState = FormWindowState.Normal
                    SkipResize = False
                End If
            Else
                ' Form minimized?
                If WindowState = FormWindowState.Minimized Then
                    If WindowIsMaximized Then WindowIsMaximized = False
                    WindowIsMinimized = True
                Else
                    ' Returning from minimized: saved bounds are reapplied under SkipResize, so
                    ' they are not overwritten by the intermediate sizes; LoadFormGeometry is
                    ' called twice with the same bounds.
                    If WindowIsMinimized Then
                        SkipResize = True
                        WindowIsMinimized = False
                        LoadFormGeometry()
                        LoadFormGeometry()
                        SkipResize = False
                    Else
                        ' Form resized
                        Width = CInt(Base.Max(SX(500), Width))
                        Height = CInt(Base.Max(SY(270), Height))
                        SaveFormGeometry()
                    End If

                    WindowIsMaximized = False
                    WindowIsMinimized = False
                End If
            End If

            DrawForm()
        Catch
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' ResizeEnd also fires after the user finishes dragging the form, so moves are saved too, not
    ''' only resizes.
    ''' </summary>
    Private Sub Form_ResizeEnd(sender As Object, e As System.EventArgs) Handles MyBase.ResizeEnd
        SaveFormGeometry()
    End Sub

    ''' <summary>
    ''' Handles ResizeBegin, which also fires when the user starts dragging the form, so the tooltip
    ''' is hidden before the window moves.
    ''' </summary>
    Private Sub Form_Move(sender As Object, e As System.EventArgs) Handles MyBase.ResizeBegin
        ObsToolTip.Hide()
    End Sub

    ''' <summary>
    ''' Clears all series and labels, then redraws with the zoom area already set in ParentObsWin.
    ''' The scroll, wheel and zoom paths pass True, keeping the current form layout instead of
    ''' recomputing it. The wait cursor is reset on both paths.
    ''' </summary>
    Private Sub Form_Zoom(Optional ByVal SkipSetFormDimensions As Boolean = False)
        '
        ' Empties picture and restarts graph
        '
        Try
            WaitCursor(True)

            DataPicture_Cls()

            DrawForm(SkipSetFormDimensions)
            WaitCursor(False)
        Catch ex As Exception
            WaitCursor(False)
            PhoransothrowError(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Leaves zoom mode, resets the zoom area and recomputes the axis limits in ParentObsWin before
    ''' redrawing, so DrawForm reads the full data range.
    ''' </summary>
    Public Sub Form_FullView()
        Try
            WaitCursor(True)

            ParentObsWin.ZoomMode = False
            ParentObsWin.ResetZoomArea()
            ParentObsWin.RecalcAxesMinMaxValues()
            DataPicture_Cls()
            DrawForm(True)
            WaitCursor(False)
        Catch ex As Exception
            WaitCursor(False)
            PhoransothrowError(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' These four functions map between Chart1 pixels and data values through the chart's own axes,
    ''' so they follow the axis Minimum, Maximum and IsReversed set by the last DrawFormSetAxes and
    ''' need the chart to have been rendered.
    ''' </summary>
    Private Function JDFromPixel(ByVal x As Integer) As Double
        Return ChartArea.AxisX.PixelPositionToValue(x)
    End Function

    Private Function MagFromPixel(ByVal y As Integer) As Double
        Return ChartArea.AxisY.PixelPositionToValue(y)
    End Function

    Private Function PixelFromJD(ByVal JD As Double) As Integer
        Return CInt(ChartArea.AxisX.ValueToPixelPosition(JD))
    End Function

    Private Function PixelFromMag(ByVal Mag As Double) As Integer
        Return CInt(ChartArea.AxisY.ValueToPixelPosition(Mag))
    End Function

    ''' <summary>
    ''' Renders the window into a bitmap, crops away the frame, caption and toolstrip, and adds a
    ''' one-pixel black border; returns Nothing if anything throws. The mouse label is hidden during
    ''' the capture and its earlier visibility restored.
    ''' </summary>
    Public Function CopyChartAndLabelsToBmp() As Bitmap

        Try

            ' Hide mouselabel
            Dim MouseLabelVisibility As Boolean = MouseLabel.Visible
            MouseLabel.Visible = False

            Dim bm As Bitmap = New Bitmap(Width, Height)
            DrawToBitmap(bm, New Rectangle(0, 0, Width, Height))
            ' Mono's DrawToBitmap paints the form alone, without its controls: they are drawn over
            ' it at their place inside the window frame, the bottom one first.
            For Each c As Control In Controls.Cast(Of Control).Reverse
                ' Hidden controls are skipped, so invisible labels and scroll buttons do not
                ' appear in the copy.
                If c.Visible Then c.DrawToBitmap(bm, New Rectangle(SystemInformation.FrameBorderSize.Width + SystemInformation.BorderSize.Width + c.Left, SystemInformation.BorderSize.Height + SystemInformation.FrameBorderSize.Height + SystemInformation.CaptionHeight + c.Top, c.Width, c.Height))
            Next

            ' Restore mouselabel visibility
            MouseLabel.Visible = MouseLabelVisibility

            ' Get size of window borders
            Dim border As Integer = SystemInformation.FrameBorderSize.Width + SystemInformation.BorderSize.Width
            ' The crop starts below the toolstrip as well as below the caption. Example: a border
            ' of 8 on a 500-pixel-wide form gives clipwidth 484.
            Dim top As Integer = SystemInformation.BorderSize.Height + SystemInformation.FrameBorderSize.Height + SystemInformation.CaptionHeight + ToolStrip1.Height
            ' Reduce height of clip area with this amount
            Dim clipwidth As Integer = Width - 2 * border
            Dim clipheight As Integer = Height - top - SystemInformation.BorderSize.Height - SystemInformation.FrameBorderSize.Height

            ' Get size of form interior area without the window borders
            Dim r As New Rectangle(border, top, clipwidth, clipheight)
            Dim bn As Bitmap

            ' Clip image using r (to remove borders)
            bn = bm.Clone(r, bm.PixelFormat)
            bm.Dispose()

            ' Draw black border
            Using g As Graphics = Graphics.FromImage(bn), BorderPen As New Pen(Brushes.Black, 1.0F)
                ' The lines run along the crop edges; the right and bottom ones use clipwidth-1
                ' and clipheight-1 so they land inside the bitmap.
                g.DrawLine(BorderPen, New Point(0, 0), New Point(clipwidth, 0))
                g.DrawLine(BorderPen, New Point(clipwidth - 1, 0), New Point(clipwidth - 1, clipheight))
                g.DrawLine(BorderPen, New Point(clipwidth - 1, clipheight - 1), New Point(0, clipheight - 1))
                g.DrawLine(BorderPen, New Point(0, clipheight), New Point(0, 0))
            End Using
            Return bn

        Catch
            Exit Function
        End Try

    End Function

    Public Sub TellParentObsWinContentsHaveChanged()
        ParentObsWin.ContentsHaveChanged()
    End Sub

    ''' <summary>
    ''' Records the set for the set properties form and copies its values there when that form is
    ''' open; errors are ignored.
    ''' </summary>
    Public Sub SetActiveObsSet(mObsSet As ObsSet)
        Try
            MostRecentActiveObsSet = mObsSet
            If ObsSetPropertiesFormVisible Then ObsSetPropertiesForm.CopyValuesFromObsSetToForm(MostRecentActiveObsSet)
        Catch
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Builds the chart once per form: one chart area whose plot fills it, axis setup, the y title
    ''' and MaxNbrLabels labels per axis as separate controls, then the series in the order grid
    ''' (0), error bars (1) and observation points (2). The index passed to each helper must equal
    ''' the position of its Add, because each helper fetches its series back by that index.
    ''' </summary>
    Private Sub FormLoad_SetupChart()
        '
        ' Initializes all series of chart
        '
        Dim i As Short

        Try

            Me.Controls.Add(Chart1)
            Me.BackColor = ChartAreaBackColor
            TitleLabel.Font = TitleFont
            Chart1.BackColor = ChartAreaBackColor

            ' ChartArea
            Chart1.ChartAreas.Add(New ChartArea)
            ' Points the ChartArea field at the area actually held by Chart1, replacing the
            ' unattached one created with the field.
            ChartArea = Chart1.ChartAreas.Item(0)
            With ChartArea
                .BackColor = Color.White
                .BorderWidth = 1
                .BorderDashStyle = ChartDashStyle.Solid
                .BorderColor = Color.Black
                .Position.Auto = False
                .Position.X = 0.0F
                .Position.Y = 0.0F
                ' A width of 99 leaves a 1% strip on the right; DataPicture_Width reports this 99%
                ' share, e.g. 396 for a 400-pixel chart.
                .Position.Width = 99.0F
                .Position.Height = 100.0F
                ' The plot fills the whole area, leaving no room for built-in axis labels; values
                ' and titles are shown by the Label controls instead.
                .InnerPlotPosition = New ElementPosition(0.0F, 0.0F, 100.0F, 100.0F)
            End With


            FormLoad_SetupChart_AxisX()
            FormLoad_SetupChart_AxisY()

            ' Create Title labels
            ' YAxisTitleLabel
            With YAxisTitleLabel
                .RotationAngle = 270
                .QuadrantMode = True
                .Font = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Regular, GraphicsUnit.Point)
                .ForeColor = Color.Black
                .Size = New System.Drawing.Size(MaxNbrLabels, YAxisTitleLabel_Offset)
                .Location = New System.Drawing.Point(1, 1)
                .Text = ""
                .Left = SX(1)
                ' Centered vertically on the client area; DrawYAxisTitleLabel later recomputes the
                ' position from the measured text.
                .Top = CInt(ClientSize.Height / 2 - YAxisTitleLabel.Width / 2 - YAxisTitleLabel_Offset / 2)
            End With
            Me.Controls.Add(YAxisTitleLabel)

            ' XAxisLabels and YAxisLabels
            For i = 0 To MaxNbrLabels - 1
                XAxisLabels(i) = New Label
                Me.Controls.Add(XAxisLabels(i))
                YAxisLabels(i) = New Label
                Me.Controls.Add(YAxisLabels(i))
            Next

            ' Chart grid lines
            FormLoad_SetupChart_ChartGridSeries(ChartGridSeriesCounter)


            FormLoad_SetupChart_ChartMagErrorSeries(1)


            ' ObsSeries
            FormLoad_SetupChart_ChartObsSeries(2)

        Catch ex As Exception
            PhoransothrowError(ex, False)
        End Try
    End Sub


    ''' <summary>
    ''' The series defaults set here are overridden point by point in DataPicture_PSet_RegularLC and
    ''' DataPicture_PSet_SquareMarkerLC.
    ''' </summary>
    Private Sub FormLoad_SetupChart_ChartObsSeries(ChartSeriesCounter As Short)
        Try
            Chart1.Series.Add(New DataVisualization.Charting.Series)
            ChartObsSeries = Chart1.Series(ChartSeriesCounter)
            With ChartObsSeries
                .ChartType = SeriesChartType.Point
                .MarkerStyle = MarkerStyle.Circle
                .MarkerColor = Color.Black
                .MarkerSize = 5
                .Name = "ObsPoints"
            End With
        Catch
            Exit Sub
        End Try
    End Sub
    Private Sub FormLoad_SetupChart_ChartMagErrorSeries(ChartSeriesCounter As Short)
        Try
            Chart1.Series.Add(New DataVisualization.Charting.Series)
            ' Chart1.Series(ChartSeriesCounter) is the series just added only when the setup
            ' helpers are called in index order.
            ChartMagErrorSeries = Chart1.Series(ChartSeriesCounter)
            With ChartMagErrorSeries
                .ChartType = SeriesChartType.ErrorBar
                .Color = Color.LightGray
                .Name = "MagErrors"
                ' PixelPointWidth gives the error bar whiskers a fixed width in pixels at every
                ' zoom level.
                .SetCustomProperty("PixelPointWidth", CStr(8))
            End With
        Catch
            Exit Sub
        End Try
    End Sub

    Private Sub FormLoad_SetupChart_ChartGridSeries(ChartSeriesCounter As Short)
        Try
            Chart1.Series.Add(New DataVisualization.Charting.Series)
            ChartGridSeries = Chart1.Series(ChartSeriesCounter)
            With ChartGridSeries
                .ChartType = SeriesChartType.Line
                .Color = GridColor
                .BorderDashStyle = GridLineStyle
                .BorderWidth = GridLineWidth
                .Name = "GridLines"
            End With
        Catch
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Reapplies GridColor, GridLineStyle and GridLineWidth to the grid series by index; it does
    ''' not redraw, and stub points already colored by DrawGridAndLabels_XAxis and _YAxis keep their
    ''' point color until the next DrawForm.
    ''' </summary>
    Public Sub UpdateChartGridSeries()
        With Chart1.Series(ChartGridSeriesCounter)
            .Color = GridColor
            .BorderDashStyle = GridLineStyle
            .BorderWidth = GridLineWidth
        End With
    End Sub


    ''' <summary>
    ''' Built-in grid lines and tick marks are turned off because DrawGridAndLabels_XAxis draws its
    ''' own stubs.
    ''' </summary>
    Private Sub FormLoad_SetupChart_AxisX()
        '
        ' initializes x axis
        '
        Try

            With ChartArea.AxisX
                .Enabled = AxisEnabled.Auto
                .MajorGrid.Enabled = False
                .MajorTickMark.Enabled = False
                .IsReversed = False
            End With
            XAxisTitleLabel.Text = ""

        Catch ex As Exception
            PhoransothrowError(ex, False)
        End Try
    End Sub


    Private Sub FormLoad_SetupChart_AxisY()
        '
        ' initializes y axis
        '
        Try

            With ChartArea.AxisY
                ' Reversed so the smallest value is at the top of the plot.
                .IsReversed = True
                .Enabled = AxisEnabled.Auto
                .MajorGrid.Enabled = False
                .MajorTickMark.Enabled = False
            End With

        Catch ex As Exception
            PhoransothrowError(ex, False)
        End Try
    End Sub


    ''' <summary>
    ''' Full redraw, in an order later steps depend on: SetFormDimensions sizes the plot,
    ''' DrawFormSetAxes sets the ranges, the y labels come before DrawForm_AdaptDataPictureLeftWidth
    ''' because it uses their right edge, and the x labels come after it because they are placed
    ''' from DataPicture_Left. Grid, labels and points are drawn only when ValidAxes passes; titles,
    ''' toolbar and subforms are updated in every case.
    ''' </summary>
    Public Sub DrawForm(Optional ByVal SkipSetFormDimensions As Boolean = False)

        ' draws content of form if obssets are available
        If PreventRedraw Then Exit Sub
        Dim nbr As Integer
        Try
            ' NbrObsSets is read as a probe only: if ParentObsWin is missing or cannot answer,
            ' nothing is drawn.
            nbr = ParentObsWin.NbrObsSets
        Catch
            Exit Sub
        End Try

        Try
            If Not SkipSetFormDimensions Then SetFormDimensions()

            DrawFormSetAxes()
            If ValidAxes() Then
                ' Only the grid series is cleared here, before both label passes add new stubs.
                DataPicture_ClearGridLines()
                DrawGridAndLabels_YAxis()
                DrawForm_AdaptDataPictureLeftWidth()
                DrawGridAndLabels_XAxis()
                DrawFormObsSets()
                ' The chart is refreshed before the mouse label is repositioned.
                Chart1.Refresh()
                DrawFormMouseLabel()
            End If
            DrawTitles()
            UpdateToolbarButtonsVisibility()
            UpdateInfoForm()
            UpdateObsSetPropertiesForm()
        Catch ex As Exception
            PhoransothrowError(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Rejects bounds beyond ±9.99E+101, equal minimum and maximum on either axis, or any bound
    ''' InvalidDouble flags; an exception also counts as invalid. Example: xmin = xmax = 2460000.5
    ''' returns False, and DrawForm then skips grid, labels and points.
    ''' </summary>
    Private Function ValidAxes() As Boolean
        Try
            Dim xmin As Double = ParentObsWin.GetXAxisMinOvershootValue
            Dim xmax As Double = ParentObsWin.GetXAxisMaxOvershootValue
            Dim ymin As Double = ParentObsWin.GetYAxisMinOvershootValue
            Dim ymax As Double = ParentObsWin.GetYAxisMaxOvershootValue

            If xmin > 9.99E+101 OrElse xmax < -9.99E+101 Then
                Return False
            End If

            If ymin > 9.99E+101 OrElse ymax < -9.99E+101 Then
                Return False
            End If

            If xmin = xmax OrElse ymin = ymax Then
                Return False
            End If

            If Not (Not InvalidDouble(xmax) AndAlso Not InvalidDouble(xmin) AndAlso Not InvalidDouble(ymax) AndAlso Not InvalidDouble(ymin)) Then
                Return False
            End If

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Computes the chart's top, left, width and height from the client area: the height leaves
    ''' room at the bottom for one line of x labels and the mouse label, and the top moves down past
    ''' the toolstrip and title when they show.
    ''' </summary>
    Private Sub SetFormDimensions()
        ' Sets height, width, top, left constants of chart area

        Try
            ' If XAxisLabels are not instantiated yet, nothing happens
            Dim junk As Integer = XAxisLabels(0).Height
        Catch ex As Exception
            Exit Sub
        End Try

        Try
            If IsNothing(XAxisLabels) Then Exit Sub
            ' determine left position of DataPicture
            DataPicture_Left = DataPictureLeft_Position
            ' determine intitial top position of DataPicture
            DataPicture_Top = SY(1)


            ' get height of a default label
            Dim testlabel As New Label
            testlabel.Text = "foo"
            ' Measuring "foo" in a default Label font gives one text line's height, reserved below
            ' the chart for the x-axis labels.
            Dim msr As Size = TextRenderer.MeasureText(testlabel.Text, testlabel.Font)
            testlabel.Dispose()

            ' Set Width
            DataPicture_Width = ClientSize.Width - DataPicture_Left
            ' Set Height
            DataPicture_Height = ClientSize.Height - DataPicture_Top - MouseLabel.Height - MouseLabelOffsetFromChartBottom - MouseLabelOffsetFromBottomBorder - msr.Height


            ' Set Top
            If TitleLabel.Visible AndAlso TitleLabel.Text <> "" Then
                ' Example: toolstrip 25, title 18 and offset 2 move the top down by 45 and shrink
                ' the height by 45, so the bottom edge stays where it was.
                If ToolStrip1.Visible Then
                    DataPicture_Top += TitleLabel.Height + ToolStrip1.Height + TitleLabelOffsetFromBottomToolStrip
                    DataPicture_Height -= TitleLabel.Height + ToolStrip1.Height + TitleLabelOffsetFromBottomToolStrip
                Else
                    DataPicture_Top += TitleLabel.Height + TitleLabelOffsetFromBottomToolStrip
                    DataPicture_Height -= TitleLabel.Height + TitleLabelOffsetFromBottomToolStrip
                End If
            Else
                If ToolStrip1.Visible Then
                    DataPicture_Top += ToolStrip1.Height + TitleLabelOffsetFromBottomToolStrip
                    DataPicture_Height -= ToolStrip1.Height + TitleLabelOffsetFromBottomToolStrip
                Else
                    ' Without toolstrip or title, only an SY(10) margin is kept at the top.
                    DataPicture_Top += SY(10)
                    DataPicture_Height -= SY(10)
                End If

            End If

        Catch ex As Exception
            PhoransothrowError(ex, False)
        End Try
    End Sub


    ''' <summary>
    ''' Copies ParentObsWin's bounds onto the chart axes, swapping a pair that arrives reversed so
    ''' that Minimum is not above Maximum. Exceptions are ignored and leave the previous limits in
    ''' place.
    ''' </summary>
    Private Sub DrawFormSetAxes()
        '
        ' sets x and y axis of chart area
        '
        Try
            Dim xmin As Double = ParentObsWin.GetXAxisMinOvershootValue
            Dim xmax As Double = ParentObsWin.GetXAxisMaxOvershootValue
            Dim ymin As Double = ParentObsWin.GetYAxisMinOvershootValue
            Dim ymax As Double = ParentObsWin.GetYAxisMaxOvershootValue

            If xmin > xmax Then Swap(xmin, xmax)
            If ymin > ymax Then Swap(ymin, ymax)

            ' x axis
            With ChartArea.AxisX
                .Minimum = xmin
                .Maximum = xmax
            End With

            ' y axis
            With ChartArea.AxisY
                .Minimum = ymin
                .Maximum = ymax
            End With

        Catch ex As Exception
        End Try
    End Sub


    Public Sub DrawFormObsSets()
        '
        ' draws observations of obssets
        '
        Try

            ' With no observation sets nothing is drawn; otherwise this form is passed so
            ' ParentObsWin can draw its sets onto it.
            If ParentObsWin.NbrObsSets = 0 Then Exit Sub
            ParentObsWin.DrawObsSetsOnForm(Me)
        Catch ex As Exception

            PhoransothrowError(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Picks the marker by ObsCode: codes containing "Target star" get a circle, all others a
    ''' triangle. String.Contains is a .NET method, so this test is case-sensitive despite Option
    ''' Compare Text.
    ''' </summary>
    Public Sub DrawOneObs(ByVal mObs As ObsSet.Observation, ByVal MarkerColor As Color, ByVal MarkerSize As Short, ByVal MagErrorColor As Color, ByVal MagErrorVisible As Boolean, ByVal DrawInGrayScale As Boolean)
        '
        ' draws one obs
        '
        Try
            If mObs.ObsCode.Contains("Target star") Then
                DataPicture_PSet_RegularLC(mObs, MarkerSize, MarkerColor, MagErrorVisible, MagErrorColor)
            Else
                DataPicture_PSet_SquareMarkerLC(mObs, MarkerSize, MarkerColor, MagErrorVisible, MagErrorColor)
            End If

        Catch
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the window properties form, then keeps the mouse label anchored at the
    ''' bottom-right corner according to its measured text. A text starting with "[MouseLabel:" is
    ''' cleared first, and under Option Compare Text that test ignores case.
    ''' </summary>
    Private Sub DrawFormMouseLabel()
        '
        ' positions the mouselabel
        '
        Try
            If ObsWinPropertiesFormVisible Then ObsWinPropertiesForm.UpdateForm()

            If Not MouseLabel.Visible Then Exit Sub
            If Strings.Left(MouseLabel.Text, 12) = "[MouseLabel:" Then MouseLabel.Text = ""
            Dim msr As Size = TextRenderer.MeasureText(MouseLabel.Text, MouseLabel.Font)
            MouseLabel.Left = ClientSize.Width - msr.Width - MouseLabelOffsetFromRightBorder
            MouseLabel.Top = ClientSize.Height - msr.Height - MouseLabelOffsetFromBottomBorder

        Catch
            Exit Sub
        End Try
    End Sub


    ''' <summary>
    ''' Both branches set DataPicture_Left to YAxisLabelsRightMostLoc + SX(3): when LeftDiff is
    ''' negative, adding it moves the chart left by the gap. Example: labels ending at 52 with the
    ''' chart at 60 give LeftDiff −8, so the chart moves to 52 + SX(3). The width then changes so
    ''' the right edge stays at the client edge.
    ''' </summary>
    Private Sub DrawForm_AdaptDataPictureLeftWidth()
        '
        ' Adapt left position of DataPicture and width depending on YAxisLabels
        '
        Try
            Dim LeftDiff As Integer = YAxisLabelsRightMostLoc - DataPicture_Left
            If LeftDiff > 0 Then
                DataPicture_Left = CInt(YAxisLabelsRightMostLoc + SX(3))
            Else
                DataPicture_Left += CInt(LeftDiff + SX(3))
            End If

            DataPicture_Width = ClientSize.Width - DataPicture_Left
        Catch
            Exit Sub
        End Try
    End Sub


    ''' <summary>
    ''' Places horizontal grid stubs and y-axis value labels at rounded steps inside the y range,
    ''' using label slots from 0 upward and hiding the unused ones at the end. The target step count
    ''' drops from MaxNbrLabels to 10 and then 5 as the form gets shorter.
    ''' </summary>
    Private Sub DrawGridAndLabels_YAxis()
        '
        ' horizontal grid lines and labels
        '
        Dim MagMin, MagMax, YAxisMin, YAxisMax, YAxisStep, YAxisStartVal As Double
        Dim YAxisDecimals As Integer
        Dim i, j, yi As Integer
        Dim YAxisVal As Double

        Try

            ' MagMin and MagMax here hold the x-axis bounds, because the horizontal stubs start at
            ' the left and right x edges.
            MagMin = ParentObsWin.GetXAxisMinOvershootValue
            MagMax = ParentObsWin.GetXAxisMaxOvershootValue
            YAxisMin = ParentObsWin.GetYAxisMinOvershootValue
            YAxisMax = ParentObsWin.GetYAxisMaxOvershootValue

            Dim TargetNbrGridlines As Integer = MaxNbrLabels
            If Height < SY(600) Then TargetNbrGridlines = 10
            If Height < SY(400) Then TargetNbrGridlines = 5

            ' OptimizedAxisValue supplies the step, the first value and the number of decimals;
            ' each value is rounded to those decimals after every addition so repeated steps do
            ' not drift, e.g. 0.1 plus 0.2 stays 0.3 at one decimal.
            OptimizedAxisValue(YAxisMin, YAxisMax, TargetNbrGridlines, YAxisStep, YAxisStartVal, YAxisDecimals)
            RoundValueToExactDecimals(YAxisStartVal, YAxisDecimals, YAxisVal)
            yi = 0
            While YAxisVal < YAxisMax
                If YAxisVal >= YAxisMin Then
                    '
                    'draw grid
                    '
                    Dim TempYAxisShortLineVal As Double = (MagMax - MagMin) * GridLengthYAxis / (100)
                    ' Each stub is a pair of points: a transparent one at the edge, so the segment
                    ' joining it to the previous stub stays invisible, then a grid-colored one
                    ' reaching in by GridLengthYAxis percent of the x range. Example: an x range
                    ' of 10 with GridLengthYAxis 50 gives stubs of 5 from each side, which meet in
                    ' the middle.
                    If ReverseYAxis Then
                        ChartArea.AxisY.IsReversed = True
                        i = ChartGridSeries.Points.AddXY(MagMin, YAxisVal)
                        j = ChartGridSeries.Points.AddXY(MagMin + TempYAxisShortLineVal, YAxisVal)
                        ChartGridSeries.Points(i).Color = Color.Transparent ' below axis
                        ChartGridSeries.Points(j).Color = GridColor ' line to draw

                        i = ChartGridSeries.Points.AddXY(MagMax, YAxisVal)
                        j = ChartGridSeries.Points.AddXY(MagMax - TempYAxisShortLineVal, YAxisVal)
                        ChartGridSeries.Points(i).Color = Color.Transparent ' below axis
                        ChartGridSeries.Points(j).Color = GridColor ' line to draw
                        ' This branch leaves the chart's y axis not reversed afterwards; the other
                        ' branch leaves it reversed.
                        ChartArea.AxisY.IsReversed = False

                    Else
                        ChartArea.AxisY.IsReversed = True

                        i = ChartGridSeries.Points.AddXY(MagMin, YAxisVal)
                        j = ChartGridSeries.Points.AddXY(MagMin + TempYAxisShortLineVal, YAxisVal)
                        ChartGridSeries.Points(i).Color = Color.Transparent ' below axis
                        ChartGridSeries.Points(j).Color = GridColor ' line to draw

                        i = ChartGridSeries.Points.AddXY(MagMax, YAxisVal)
                        j = ChartGridSeries.Points.AddXY(MagMax - TempYAxisShortLineVal, YAxisVal)
                        ChartGridSeries.Points(i).Color = Color.Transparent ' below axis
                        ChartGridSeries.Points(j).Color = GridColor ' line to draw
                    End If
                    '
                    'draw label
                    '
                    Select Case CShort(YAxisDecimals)
                        ' With three decimals the chart starts SX(5) further right;
                        ' DrawForm_AdaptDataPictureLeftWidth later sets the left again from the
                        ' label edge.
                        Case Is = 3
                            DataPicture_Left = CInt(DataPictureLeft_Position + SX(5))
                    End Select
                    YAxisLabels(yi).Text = AddTrailingZeroesFrac(YAxisVal, CType(YAxisDecimals, Short))
                    ' Positive values get a leading plus, e.g. 0.25 at two decimals shows "+0.25";
                    ' zero and negative values keep their formatted text.
                    If YAxisVal > 0 Then YAxisLabels(yi).Text = "+" + YAxisLabels(yi).Text
                    YAxisLabels(yi).ForeColor = Color.Black
                    YAxisLabels(yi).Visible = True
                    YAxisLabels(yi).Size = TextRenderer.MeasureText(YAxisLabels(yi).Text, YAxisLabels(yi).Font)
                    ' Dividing by 2.3 instead of 2 puts the label center slightly below the grid
                    ' value: for a 13-pixel label the top goes 5.65 rather than 6.5 pixels above
                    ' it.
                    YAxisLabels(yi).Top = CInt(DataPicture_Top + ConvertMagToYaxisLabelTopValue(YAxisVal) - YAxisLabels(yi).Height / 2.3) ' changed to 2.3 from 2 on 10-Aug-23
                    YAxisLabels(yi).Left = SX(18)
                    ' Written for every label, so it ends as the right edge of the last label
                    ' placed; all labels share the same Left.
                    YAxisLabelsRightMostLoc = YAxisLabels(yi).Left + YAxisLabels(yi).Size.Width
                    ' A label whose bottom would reach the chart's bottom edge is hidden.
                    If YAxisLabels(yi).Top + YAxisLabels(yi).Size.Height >= DataPicture_Top + DataPicture_Height Then
                        YAxisLabels(yi).Visible = False
                    Else
                        YAxisLabels(yi).BringToFront()
                    End If
                    yi += 1
                End If
                '
                'increase value
                '
                YAxisVal += YAxisStep
                RoundValueToExactDecimals(YAxisVal, YAxisDecimals, YAxisVal)
            End While
            While yi < MaxNbrLabels
                YAxisLabels(yi).Visible = False
                yi += 1
            End While
        Catch ex As Exception
            PhoransothrowError(ex, True)
        End Try

    End Sub

    ''' <summary>
    ''' Same scheme as the y axis for vertical stubs and x labels, with the step target chosen by
    ''' form width. Labels show each value minus the first step value, and DrawXAxisTitleLabel adds
    ''' that same start to the title, so both must use the same width thresholds and
    ''' OptimizedAxisValue call for the title to match the labels.
    ''' </summary>
    Private Sub DrawGridAndLabels_XAxis()
        '
        ' vertical grid lines and labels
        '
        Dim JDMin, JDMax, YAxisMin, YAxisMax, XAxisStep, XAxisStartVal As Double
        Dim XAxisDecimals As Integer
        Dim XAxisVal As Double
        ' xi is not assigned before the loop, so it starts at VB's default of 0.
        Dim MaxNbrLinesxi, i, j, xi As Integer

        Try
            JDMin = ParentObsWin.GetXAxisMinOvershootValue
            JDMax = ParentObsWin.GetXAxisMaxOvershootValue
            YAxisMin = ParentObsWin.GetYAxisMinOvershootValue
            YAxisMax = ParentObsWin.GetYAxisMaxOvershootValue

            MaxNbrLinesxi = MaxNbrLabels
            If Width < SX(1000) Then MaxNbrLinesxi = 10
            If Width < SX(700) Then MaxNbrLinesxi = 5

            OptimizedAxisValue(JDMin, JDMax, MaxNbrLinesxi, XAxisStep, XAxisStartVal, XAxisDecimals)

            ' Adjust XAxisVal for significant digit round-off error
            RoundValueToExactDecimals(XAxisStartVal, XAxisDecimals, XAxisVal)
            While XAxisVal < JDMax
                If XAxisVal >= JDMin Then
                    Dim obsJDMinusOffset As Double
                    ' Vertical stubs reach GridLengthXAxis percent of the y range from the bottom
                    ' and, separately, from the top.
                    Dim XAxisDistance As Double = (YAxisMax - YAxisMin) * GridLengthXAxis / (100)
                    '
                    'draw grid
                    '
                    i = ChartGridSeries.Points.AddXY(XAxisVal, YAxisMin)
                    j = ChartGridSeries.Points.AddXY(XAxisVal, YAxisMin + XAxisDistance)
                    ChartGridSeries.Points(i).Color = Color.Transparent ' below axis
                    ChartGridSeries.Points(j).Color = GridColor ' line to draw

                    i = ChartGridSeries.Points.AddXY(XAxisVal, YAxisMax)
                    j = ChartGridSeries.Points.AddXY(XAxisVal, YAxisMax - XAxisDistance)
                    ChartGridSeries.Points(i).Color = Color.Transparent ' below axis
                    ChartGridSeries.Points(j).Color = GridColor ' line to draw
                    '
                    ' draw labels
                    '
                    obsJDMinusOffset = XAxisVal - XAxisStartVal
                    XAxisLabels(xi).Text = AddTrailingZeroesFrac(obsJDMinusOffset, CType(XAxisDecimals, Short))
                    Dim msr As Size = TextRenderer.MeasureText(XAxisLabels(xi).Text, XAxisLabels(xi).Font)
                    XAxisLabels(xi).ForeColor = Color.Black
                    XAxisLabels(xi).Visible = True
                    ' All x labels sit on one row just above the mouse label.
                    XAxisLabels(xi).Top = ClientSize.Height - MouseLabel.Height - MouseLabelOffsetFromBottomBorder - msr.Height
                    XAxisLabels(xi).Left = DataPicture_Left + ConvertJDToXAxisLabelLeftValue(XAxisVal)
                    ' Centered on the grid position; the next lines pull it left when it would
                    ' pass the chart's right edge.
                    XAxisLabels(xi).Left = CInt(XAxisLabels(xi).Left - msr.Width / 2)
                    XAxisLabels(xi).Size = msr

                    Dim DataPicture_RightMostEdge As Integer = DataPicture_Left + DataPicture_Width
                    If XAxisLabels(xi).Left + msr.Width > DataPicture_RightMostEdge Then XAxisLabels(xi).Left = DataPicture_RightMostEdge - msr.Width
                    XAxisLabels(xi).BringToFront()
                    xi += 1
                End If
                '
                'increase value
                '
                XAxisVal += XAxisStep
                RoundValueToExactDecimals(XAxisVal, XAxisDecimals, XAxisVal)
            End While
            While xi < MaxNbrLabels
                XAxisLabels(xi).Visible = False
                xi += 1
            End While

        Catch ex As Exception
            PhoransothrowError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Hides the title when its text is empty; otherwise centers it horizontally just below the
    ''' toolstrip, or 2 pixels from the top when the toolstrip is hidden. Example: client width 500
    ''' and text width 120 give Left 190.
    ''' </summary>
    Public Sub DrawTitleLabel()
        Try
            If ObsWinPropertiesFormVisible Then ObsWinPropertiesForm.UpdateForm()
            If TitleLabel.Text.Length = 0 Then
                TitleLabel.Visible = False
                Exit Sub
            End If
            ' get width and height of title label
            Dim msr As Size = TextRenderer.MeasureText(TitleLabel.Text, TitleLabel.Font)
            If ToolStrip1.Visible Then
                TitleLabel.Top = ToolStrip1.Height + 2
                TitleLabel.Left = CInt(ClientSize.Width / 2 - msr.Width / 2)
            Else
                TitleLabel.Top = 2
                TitleLabel.Left = CInt(ClientSize.Width / 2 - msr.Width / 2)
            End If
            TitleLabel.Refresh()
        Catch
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' The title text is the prefix plus the start value the x labels are measured from; for an
    ''' empty range or a minimum beyond ±1.0E+102 it is the prefix alone.
    ''' </summary>
    Public Sub DrawXAxisTitleLabel(ByVal XAxisMin As Double, ByVal XAxisMax As Double)
        ' Draws a string representing the x-axis unit of labels visible (JD ("JD (+2460000)), MJD, HJD, Phase (0.1234)

        Try
            If ObsWinPropertiesFormVisible Then ObsWinPropertiesForm.UpdateForm()

            ' draw int part of xlabels
            If XAxisMin = XAxisMax OrElse Math.Abs(XAxisMin) >= 1.0E+102 Then
                XAxisTitleLabel.Text = XAxisTitleLabelPrefix
            Else
                ' These width thresholds match DrawGridAndLabels_XAxis, so both calls to
                ' OptimizedAxisValue produce the same start value.
                Dim mMaxNbrLabels As Integer = MaxNbrLabels
                If Width < SX(1000) Then mMaxNbrLabels = 10
                If Width < SX(700) Then mMaxNbrLabels = 5

                Dim _
                    XAxisStep,
                    XAxisVal As Double
                Dim XAxisDecimals As Integer

                OptimizedAxisValue(XAxisMin, XAxisMax, mMaxNbrLabels, XAxisStep, XAxisVal, XAxisDecimals)
                XAxisTitleLabel.Text = XAxisTitleLabelPrefix + " (+" + AddTrailingZeroesFrac(XAxisVal, CShort(XAxisDecimals)) + ")"
            End If

            Dim msr As Size = TextRenderer.MeasureText(XAxisTitleLabel.Text, XAxisTitleLabel.Font)
            ' Placed at the bottom left below the chart, on the same line as the mouse label.
            XAxisTitleLabel.Top = ClientSize.Height - msr.Height - MouseLabelOffsetFromBottomBorder
            XAxisTitleLabel.Left = DataPicture_Left

            XAxisTitleLabel.Refresh()
        Catch
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' The text is rotated 270 degrees, so the control's width takes the measured text height and
    ''' its height the text width; it is then centered vertically.
    ''' </summary>
    Public Sub DrawYAxisTitleLabel()
        ' X and Y coords flipped
        Try
            If ObsWinPropertiesFormVisible Then ObsWinPropertiesForm.UpdateForm()
            YAxisTitleLabel.Text = YAxisTitleLabelPrefix
            YAxisTitleLabel.Left = SX(1)
            Dim msr As Size = TextRenderer.MeasureText(YAxisTitleLabel.Text, YAxisTitleLabel.Font)
            YAxisTitleLabel.Width = msr.Height
            YAxisTitleLabel.Height = msr.Width
            YAxisTitleLabel.Top = CInt(ClientSize.Height / 2 - msr.Width / 2)
            YAxisTitleLabel.Refresh()
        Catch
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Restores the default prefixes "JD" and "Mag" when they are empty, and redraws each axis
    ''' title only when it is visible.
    ''' </summary>
    Private Sub DrawTitles()
        Try
            DrawTitleLabel()
            If XAxisTitleLabelPrefix.Length = 0 Then XAxisTitleLabelPrefix = "JD"
            If XAxisTitleLabel.Visible Then DrawXAxisTitleLabel(ParentObsWin.GetXAxisMinOvershootValue, ParentObsWin.GetXAxisMaxOvershootValue)

            ' draw int part of ylabels (YAxisTitle "Mag" or "Flux"
            If YAxisTitleLabelPrefix.Length = 0 Then YAxisTitleLabelPrefix = "Mag"
            If YAxisTitleLabel.Visible Then DrawYAxisTitleLabel()

            If ObsWinPropertiesFormVisible Then ObsWinPropertiesForm.UpdateForm()

        Catch ex As Exception
            PhoransothrowError(ex, True)
        End Try
    End Sub
    ''' <summary>
    ''' Draws a black rectangle the size of the plot straight onto Chart1 through CreateGraphics,
    ''' outside the Paint event, so the chart's next repaint paints over it.
    ''' </summary>
    Private Sub DrawChartAreaFrame()
        Try
            Dim GraphRect As New Rectangle(0, 0, DataPicture_Width, DataPicture_Height)
            Using g As Graphics = Chart1.CreateGraphics
                g.SmoothingMode = SmoothingMode.AntiAlias
                Dim pen As New Pen(Color.Black)
                pen.DashStyle = DashStyle.Solid
                g.DrawRectangle(pen, GraphRect)
                pen.Dispose()
            End Using
        Catch
            Exit Sub
        End Try
    End Sub


    Private Sub ChartInvalidate()
        '
        ' This forces the chart to get repainted. It will fire the chart's
        ' Paint event.
        '
        Try
            Chart1.Invalidate()

        Catch
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Returns the pixel offset of JD from the chart's left edge in proportion to the current x
    ''' range. Example: a range of 0 to 2 on a 400-pixel chart puts 0.5 at 100. A zero range returns
    ''' −1073741824, and an exception returns 0.
    ''' </summary>
    Private Function ConvertJDToXAxisLabelLeftValue(JD As Double) As Integer
        Try

            ' If zoom mode is on, then xmin and xmax will indicate an area zoomed on. Otherwise, they will give the factual maximum data range to be plotted
            Dim xmin = ParentObsWin.GetXAxisMinOvershootValue
            Dim xmax = ParentObsWin.GetXAxisMaxOvershootValue

            Dim xdif = xmax - xmin
            If xdif = 0 Then
                Return -1073741824
            End If
            Return CInt(((JD - xmin) / xdif) * DataPicture_Width)
        Catch
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Same proportion along the height, flipped when ReverseYAxis is set. Example: range 10 to 12,
    ''' height 200 and Mag 10.5 give 50, or 150 when reversed.
    ''' </summary>
    Private Function ConvertMagToYaxisLabelTopValue(Mag As Double) As Integer
        Try

            ' If zoom mode is on, then ymin and ymax will indicate an area zoomed on. Otherwise, they will give the factual maximum data range to be plotted
            Dim ymin = ParentObsWin.GetYAxisMinOvershootValue
            Dim ymax = ParentObsWin.GetYAxisMaxOvershootValue

            Dim ydif = ymax - ymin
            If ydif = 0 Then
                Return -1073741824
            End If
            If ReverseYAxis Then
                Dim result = (((Mag - ymin) / ydif) * DataPicture_Height)
                Return CInt((1 - (result / DataPicture_Height)) * DataPicture_Height)
            Else
                Return CInt(((Mag - ymin) / ydif) * DataPicture_Height)
            End If

        Catch
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Paints a 5-pixel strip in the chart's back color just right of DataPicture_Width, over the
    ''' 1% margin the chart area leaves. It needs the Paint event's Graphics and does nothing until
    ''' Chart_Paint has set it.
    ''' </summary>
    Private Sub DrawClippingRectangle()
        '
        ' draws a clipping rectangle (to overlay of datapicture is not visible (horizontal alignment)
        '
        Try
            If IsNothing(ChartAreaGraphics) Then Exit Sub

            Using ClipBrush As New SolidBrush(Chart1.BackColor)
                ChartAreaGraphics.FillRectangle(
                    ClipBrush,
                    New Rectangle(DataPicture_Width, 1, 5, DataPicture_Height))
            End Using

        Catch ex As Exception
            PhoransothrowError(ex, False)

        End Try
    End Sub


    Private Sub UpdateToolbarButtonsVisibility()
        Try
            ' Full view and set properties are enabled only while at least one observation set
            ' exists.
            FullViewToolStripButton.Enabled = ParentObsWin.NbrObsSets > 0
            ObsSetPropertiesToolStripButton.Enabled = ParentObsWin.NbrObsSets > 0
        Catch
            Exit Sub
        End Try
    End Sub


    ''' <summary>
    ''' Sets which items of PhotoRT's shared popup are visible, only the FITS-image item when a
    ''' point was hit, then shows it at position. With no observation sets the visibility is still
    ''' changed but no menu appears.
    ''' </summary>
    Private Sub DisplayRightClickPopupMenu(sender As Object, position As Point, Optional OpenFitsImageOnly As Boolean = False)
        Try
            If OpenFitsImageOnly Then
                PhotoRT.RightClick_SetVisibilityAll(False)
                PhotoRT.RightClick_SetVisibilityOpenFitsImageOnly()
            Else
                PhotoRT.RightClick_SetVisibilityAll(True)
            End If
            If ParentObsWin.NbrObsSets = 0 Then Exit Sub
            ' Shown as this window's own context menu (WM_CONTEXTMENU), the way Mono too sets the
            ' SourceControl that the items' handlers read; Show(Me, position) leaves it empty there.
            ContextMenuStrip = PhotoRT.RightMouseClickPopUp_CMS
            ' The lParam packs the screen point as Y in the high 16 bits and X in the low 16; e.g.
            ' screen (300, 200) gives 200×65536+300 = 13107500.
            WndProc(Message.Create(Handle, &H7B, Handle, New IntPtr((PointToScreen(position).Y << 16) Or (PointToScreen(position).X And &HFFFF))))
            ' Cleared right after, so the popup is not attached to this form for later
            ' right-clicks.
            ContextMenuStrip = Nothing
        Catch
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' A click while the set properties form is open refreshes it with MostRecentActiveObsSet
    ''' instead of creating another one; otherwise a new form is created, shown and centered over
    ''' this one.
    ''' </summary>
    Private Sub ObsSetPropertiesToolStripButton_Click(sender As Object, e As EventArgs) Handles ObsSetPropertiesToolStripButton.Click
        Try
            If ObsSetPropertiesFormVisible Then
                ObsSetPropertiesForm.BringToFront()
                ObsSetPropertiesForm.CopyValuesFromObsSetToForm(MostRecentActiveObsSet)
                Exit Sub
            End If

            ' Create new form instance, load current Obsset variable
            ObsSetPropertiesForm = New ObsSetPropertiesForm
            ObsSetPropertiesForm.Initialize(Me, MostRecentActiveObsSet)
            ObsSetPropertiesForm.Show()
            ObsSetPropertiesFormVisible = True

            ' Place window in the center of the ObsWinForm, slightly offset to top-left
            ParentChildWindowPlacement(Me, ObsSetPropertiesForm, eWindowPlacementMethod.cCenteredPlacement)
            ObsSetPropertiesForm.BringToFront()
        Catch
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Only one window properties form is created while ObsWinPropertiesFormVisible is True; a
    ''' later click brings it to the front.
    ''' </summary>
    Private Sub ObsWinPropertiesToolStripButton_Click(sender As Object, e As EventArgs) Handles ObsWinPropertiesToolStripButton.Click
        Try
            If ObsWinPropertiesFormVisible Then
                ObsWinPropertiesForm.BringToFront()
                Exit Sub
            End If

            ObsWinPropertiesForm = New ObsWinPropertiesForm
            ObsWinPropertiesForm.Initialize(Me)
            ObsWinPropertiesForm.Show()
            ' Place window relative to the parent ObsWindow, in the center of it, slightly offset to top-left
            ParentChildWindowPlacement(Me, ObsWinPropertiesForm, eWindowPlacementMethod.cCenteredPlacement)
        Catch
            Exit Sub
        End Try
    End Sub


    ''' <summary>
    ''' Shows the info form at the top right of this window and fills it after it is shown; while it
    ''' is open, a repeat call only brings it forward.
    ''' </summary>
    Private Sub InfoToolStripButton_Click(sender As Object, e As EventArgs)
        ' Simply show observation parameters related to the (AAVSO) target star (most useful for ObjectType = AAVSO, could come in handy for Gaia data as well.
        Try
            If ObsWinInfoFormVisible Then
                ObsWinInfoForm.BringToFront()
                Exit Sub
            End If
            ObsWinInfoForm = New ObsWinInfoForm
            ObsWinInfoForm.Initialize(Me)
            ObsWinInfoForm.Show()
            ParentChildWindowPlacement(Me, ObsWinInfoForm, eWindowPlacementMethod.cTopRightPlacement)
            ObsWinInfoForm.FillAAVSOVSXInfo()

        Catch
            Exit Sub
        End Try
    End Sub

#Region "ExportToPeranso"

    ''' <summary>
    ''' If the process named in IsProcessRunning is already running, only the layout file is
    ''' written. Otherwise PhotoRT.mySiLP.IPI() decides: on True the file is written and a message
    ''' asks to launch the program, on False a message reports that it is missing. Any exception is
    ''' shown in a message box.
    ''' </summary>
    Private Sub ExportToPeransoToolStripButton_Click(sender As Object, e As EventArgs) Handles ExportToPeransoToolStripButton.Click
        Try
            If IsProcessRunning("Peranso") Then
                ' Write current settings so that Peranso can read the contents of the obs windows
                SaveLayoutToFile(RemoveFileExtension(PhoransoLayoutFile) + GetUniqueString() + ".nper")
                Exit Sub
            End If

            ' Look if Peranso is installed

            If PhotoRT.mySiLP.IPI() Then
                SaveLayoutToFile(RemoveFileExtension(PhoransoLayoutFile) + GetUniqueString() + ".nper")
                MsgBox("Launch Peranso to complete this operation", vbOKOnly, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion())
            Else
                ' Peranso isn't installed
                MsgBox("This operation requires the Peranso software, which is not installed on your PC", vbCritical, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion())
            End If
        Catch ex As Exception
            MsgBox(ex.Message, vbCritical, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion())
        End Try
    End Sub

    ''' <summary>
    ''' Writes the window layout to a loose file named from the archive, adds that file to a new
    ''' archive at PeransoDataFile, then deletes the loose copy. The writer must be connected before
    ''' SaveLayout_ObsWindows and disconnected before the file is added. Errors are rethrown after
    ''' the cursor is reset, so the export handler reports them.
    ''' </summary>
    Private Sub SaveLayoutToFile(PeransoDataFile As String)
        ' Save an nper data file with only the ObsWindows portion, to be passed to Peranso (called from the ExportToPeranso function)
        Try
            WaitCursor(True)


            Dim z As New aZipArchive

            z.CreateNew(PeransoDataFile)
            LayoutFileWriter.Initialize(ObsWinsFileName_FromZipArchiveName(PeransoDataFile))
            LayoutFileWriter.SaveConnect()

            SaveLayout_ObsWindows()
            LayoutFileWriter.SaveDisconnect()

            WaitCursor(True)
            z.AddFile(ObsWinsFileName_FromZipArchiveName(PeransoDataFile))
            ZipArchive_DeleteObsWinsFile(PeransoDataFile)
            WaitCursor(False)
        Catch
            WaitCursor(False)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Writes one ObsWindows element around this window's own layout: ObsWinCounter is 1 and
    ''' ParentObsWin.SaveLayout receives the same index 1. StopElement closes the element that
    ''' SaveElement opened; errors are rethrown.
    ''' </summary>
    Private Sub SaveLayout_ObsWindows()
        '
        ' save obs window data
        '
        Try
            LayoutFileWriter.SaveElement("ObsWindows")
            LayoutFileWriter.SaveAttribute("LayoutFileVersionNbr", 3.043)
            LayoutFileWriter.SaveAttribute("ObsWinCounter", 1)
            WaitCursor(True)
            ParentObsWin.SaveLayout(1)
            LayoutFileWriter.StopElement()
        Catch ex As Exception
            WaitCursor(False)
            Throw
        End Try
    End Sub

#End Region

    Private Sub FullViewToolStripButton_Click(sender As Object, e As EventArgs) Handles FullViewToolStripButton.Click
        Try
            Form_FullView()
        Catch
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Places the four scroll buttons inside the chart corners: left and right along the bottom, up
    ''' at the top right, down just above the right button; visibility follows ScrollButtonsVisible.
    ''' </summary>
    Private Sub DrawScrollButtons()
        Try
            ScrollUp_Btn.Size = New Size(SX(24), SY(24))
            ScrollDown_Btn.Size = ScrollUp_Btn.Size
            ScrollLeft_Btn.Size = ScrollUp_Btn.Size
            ScrollRight_Btn.Size = ScrollUp_Btn.Size
            ScrollLeft_Btn.Top = CInt(DataPicture_Top + DataPicture_Height - ScrollLeft_Btn.Height - SY(1))
            ScrollLeft_Btn.Left = DataPicture_Left + SX(1)
            ScrollLeft_Btn.BringToFront()
            ScrollRight_Btn.Top = ScrollLeft_Btn.Top
            ScrollRight_Btn.Left = CInt(DataPicture_Left + DataPicture_Width - ScrollRight_Btn.Width - SX(1))
            ScrollUp_Btn.Top = DataPicture_Top + SY(1)
            ScrollUp_Btn.Left = CInt(DataPicture_Left + DataPicture_Width - ScrollUp_Btn.Width - SX(1))
            ScrollDown_Btn.Left = ScrollUp_Btn.Left
            ScrollDown_Btn.Top = CInt(ScrollLeft_Btn.Top - ScrollDown_Btn.Height - SY(1))
            SetScrollButtonsVisibility(ScrollButtonsVisible)
        Catch
            Exit Sub
        End Try
    End Sub
    Public Sub SetScrollButtonsVisibility(IsVisible As Boolean)
        ScrollLeft_Btn.Visible = IsVisible
        ScrollRight_Btn.Visible = IsVisible
        ScrollUp_Btn.Visible = IsVisible
        ScrollDown_Btn.Visible = IsVisible
    End Sub
    ''' <summary>
    ''' Pins the current view as the zoom area and turns zoom mode on, so scrolling shifts the
    ''' visible range rather than the full-data range.
    ''' </summary>
    Private Sub PrepareScrolling()
        Try
            Dim xmin As Double = ParentObsWin.GetXAxisMinOvershootValue
            Dim xmax As Double = ParentObsWin.GetXAxisMaxOvershootValue
            Dim ymin As Double = ParentObsWin.GetYAxisMinOvershootValue
            Dim ymax As Double = ParentObsWin.GetYAxisMaxOvershootValue

            ParentObsWin.ZoomArea(xmin, xmax, ymin, ymax)
            ParentObsWin.ZoomMode = True
        Catch
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' A click toggles MouseButtonIsDown and scrolls one step when it becomes True.
    ''' </summary>
    Private Sub ScrollLeft_Btn_Click(sender As Object, e As MouseEventArgs) Handles ScrollLeft_Btn.Click
        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then
                PrepareScrolling()
                MouseButtonIsDown = Not MouseButtonIsDown
                If MouseButtonIsDown Then ScrollLeft()
            End If
        Catch
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Scrolls repeatedly while the button is held: Application.DoEvents lets the MouseUp handler
    ''' run and clear MouseButtonIsDown, which ends the loop. Each pass redraws the whole chart
    ''' through Form_Zoom.
    ''' </summary>
    Private Sub ScrollLeft_Btn_KeyDown(sender As Object, e As MouseEventArgs) Handles ScrollLeft_Btn.MouseDown
        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then
                PrepareScrolling()
                MouseButtonIsDown = Not MouseButtonIsDown
                While MouseButtonIsDown
                    ScrollLeft()
                    Application.DoEvents()
                End While
            End If
        Catch
            Exit Sub
        End Try
    End Sub
    Private Sub ScrollLeft_Btn_KeyUp(sender As Object, e As MouseEventArgs) Handles ScrollLeft_Btn.MouseUp
        MouseButtonIsDown = False
    End Sub

    ''' <summary>
    ''' Shifts both x bounds down by 1/ScrollDistance of the x range, e.g. a range of 2.0 moves by
    ''' 0.1 per step; the y bounds are passed maximum first, as in the other ZoomArea calls.
    ''' </summary>
    Private Sub ScrollLeft()
        Try
            Dim dif As Double = Math.Abs(ParentObsWin.GetXAxisMaxOvershootValue - ParentObsWin.GetXAxisMinOvershootValue) / ScrollDistance
            ParentObsWin.ZoomArea(
                ParentObsWin.GetXAxisMinOvershootValue - dif,
                ParentObsWin.GetXAxisMaxOvershootValue - dif,
                ParentObsWin.GetYAxisMaxOvershootValue,
                ParentObsWin.GetYAxisMinOvershootValue)
            Form_Zoom(True)
        Catch
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Same click and hold handling as the left button, stepping with ScrollRight.
    ''' </summary>
    Private Sub ScrollRight_Btn_Click(sender As Object, e As MouseEventArgs) Handles ScrollRight_Btn.Click
        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then
                PrepareScrolling()
                MouseButtonIsDown = Not MouseButtonIsDown
                If MouseButtonIsDown Then ScrollRight()
            End If
        Catch
            Exit Sub
        End Try
    End Sub
    Private Sub ScrollRight_Btn_KeyDown(sender As Object, e As MouseEventArgs) Handles ScrollRight_Btn.MouseDown
        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then
                PrepareScrolling()
                MouseButtonIsDown = Not MouseButtonIsDown
                While MouseButtonIsDown
                    ScrollRight()
                    Application.DoEvents()
                End While
            End If
        Catch
            Exit Sub
        End Try
    End Sub
    Private Sub ScrollRight_Btn_KeyUp(sender As Object, e As MouseEventArgs) Handles ScrollRight_Btn.MouseUp
        MouseButtonIsDown = False
    End Sub
    ''' <summary>
    ''' Mirror of ScrollLeft: both x bounds move up by the same 1/ScrollDistance share of the range.
    ''' </summary>
    Private Sub ScrollRight()
        Try
            Dim dif As Double = Math.Abs(ParentObsWin.GetXAxisMaxOvershootValue - ParentObsWin.GetXAxisMinOvershootValue) / ScrollDistance
            ParentObsWin.ZoomArea(
                ParentObsWin.GetXAxisMinOvershootValue + dif,
                ParentObsWin.GetXAxisMaxOvershootValue + dif,
                ParentObsWin.GetYAxisMaxOvershootValue,
                ParentObsWin.GetYAxisMinOvershootValue)
            Form_Zoom(True)
        Catch
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Same click and hold handling as the left button, stepping with ScrollUp.
    ''' </summary>
    Private Sub ScrollUp_Btn_Click(sender As Object, e As MouseEventArgs) Handles ScrollUp_Btn.Click
        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then
                PrepareScrolling()
                MouseButtonIsDown = Not MouseButtonIsDown
                If MouseButtonIsDown Then ScrollUp()
            End If

        Catch
            Exit Sub
        End Try
    End Sub
    Private Sub ScrollUp_Btn_KeyDown(sender As Object, e As MouseEventArgs) Handles ScrollUp_Btn.MouseDown
        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then
                PrepareScrolling()
                MouseButtonIsDown = Not MouseButtonIsDown
                While MouseButtonIsDown
                    ScrollUp()
                    Application.DoEvents()
                End While
            End If
        Catch
            Exit Sub
        End Try
    End Sub
    Private Sub ScrollUp_Btn_KeyUp(sender As Object, e As MouseEventArgs) Handles ScrollUp_Btn.MouseUp
        MouseButtonIsDown = False
    End Sub
    ''' <summary>
    ''' Moves both y bounds down by 1/ScrollDistance of the y range; which way the view appears to
    ''' move depends on the y axis reversal.
    ''' </summary>
    Private Sub ScrollUp()
        Try
            Dim dif As Double = Math.Abs(ParentObsWin.GetYAxisMaxOvershootValue - ParentObsWin.GetYAxisMinOvershootValue) / ScrollDistance
            ParentObsWin.ZoomArea(
                ParentObsWin.GetXAxisMinOvershootValue,
                ParentObsWin.GetXAxisMaxOvershootValue,
                ParentObsWin.GetYAxisMaxOvershootValue - dif,
                ParentObsWin.GetYAxisMinOvershootValue - dif)
            Form_Zoom(True)
        Catch
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Same click and hold handling as the left button, stepping with ScrollDown.
    ''' </summary>
    Private Sub ScrollDown_Btn_Click(sender As Object, e As MouseEventArgs) Handles ScrollDown_Btn.Click
        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then
                PrepareScrolling()
                MouseButtonIsDown = Not MouseButtonIsDown
                If MouseButtonIsDown Then ScrollDown()
            End If

        Catch
            Exit Sub
        End Try
    End Sub
    Private Sub ScrollDown_Btn_KeyDown(sender As Object, e As MouseEventArgs) Handles ScrollDown_Btn.MouseDown
        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then
                PrepareScrolling()
                MouseButtonIsDown = Not MouseButtonIsDown
                While MouseButtonIsDown
                    ScrollDown()
                    Application.DoEvents()
                End While
            End If

        Catch
            Exit Sub
        End Try
    End Sub
    Private Sub ScrollDown_Btn_KeyUp(sender As Object, e As MouseEventArgs) Handles ScrollDown_Btn.MouseUp
        MouseButtonIsDown = False
    End Sub
    ''' <summary>
    ''' Moves both y bounds up by 1/ScrollDistance of the y range.
    ''' </summary>
    Private Sub ScrollDown()
        Try
            Dim dif As Double = Math.Abs(ParentObsWin.GetYAxisMaxOvershootValue - ParentObsWin.GetYAxisMinOvershootValue) / ScrollDistance
            ParentObsWin.ZoomArea(
                ParentObsWin.GetXAxisMinOvershootValue,
                ParentObsWin.GetXAxisMaxOvershootValue,
                ParentObsWin.GetYAxisMaxOvershootValue + dif,
                ParentObsWin.GetYAxisMinOvershootValue + dif)
            Form_Zoom(True)
        Catch
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Over the form outside the chart the normal cursor is used; UpdateMouseLabelWhileMouseMoves
    ''' sets the crosshair over the plot.
    ''' </summary>
    Private Sub ObsWinForm_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        Try
            Me.Cursor = Windows.Forms.Cursors.Default
        Catch
            Exit Sub
        End Try
    End Sub


    ''' <summary>
    ''' A right-click on the form opens a color dialog; the chosen color becomes the back color of
    ''' the form and Chart1, while the plot area keeps its own white BackColor. Custom colors are
    ''' kept in PhotoRT.PM.MainLevel and written out with WriteMemoryToFile(False).
    ''' </summary>
    Private Sub ObsWinForm_RightMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp

        Try
            Me.BringToFront()
            Dim _ColorDialog As ColorDialog

            If e.Button = MouseButtons.Right Then

                ' Keyboard focus
                Me.Select()

                ' Create an instance of the dialog.
                _ColorDialog = New ColorDialog

                _ColorDialog.AnyColor = True
                _ColorDialog.FullOpen = False
                _ColorDialog.CustomColors = PhotoRT.PM.MainLevel.ColorDialogCustomColors

                If _ColorDialog.ShowDialog() <> DialogResult.Cancel Then

                    ' Set axes background color

                    Chart1.BackColor = _ColorDialog.Color
                    Me.BackColor = _ColorDialog.Color
                    ' Keep list of custom colors
                    PhotoRT.PM.MainLevel.ColorDialogCustomColors = _ColorDialog.CustomColors
                    PhotoRT.PM.WriteMemoryToFile(False)
                    ' Contents have changed - no need to redraw obsform
                    TellParentObsWinContentsHaveChanged()
                End If

                _ColorDialog.Dispose()
            End If
        Catch ex As Exception
            PhoransothrowError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' A new font height changes the title height and so the chart top, which needs a full
    ''' DrawForm; otherwise only the title is repositioned. The comparison is made before the new
    ''' font is assigned, and the dialog from ModifyTitleLabelFont is disposed here.
    ''' </summary>
    Private Sub TitleLabel_RightMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles TitleLabel.MouseUp
        Try
            If e.Button = MouseButtons.Right AndAlso TitleLabel.Visible Then
                Dim MyFontDialog As FontDialog = ModifyTitleLabelFont()
                If IsNothing(MyFontDialog) Then Exit Sub

                Dim DrawFormAgain As Boolean = (MyFontDialog.Font.Height <> TitleLabel.Font.Height)

                TitleLabel.Font = MyFontDialog.Font
                TitleLabel.ForeColor = MyFontDialog.Color

                If DrawFormAgain Then
                    DrawForm()
                Else
                    DrawTitleLabel()
                End If
                ' Contents have changed - no need to redraw obsform
                TellParentObsWinContentsHaveChanged()

                MyFontDialog.Dispose()
            End If

        Catch ex As Exception
            PhoransothrowError(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the confirmed dialog for the caller to read and dispose, or Nothing on Cancel or on
    ''' an exception; the title font is limited to 6 to 28 points.
    ''' </summary>
    Public Function ModifyTitleLabelFont() As FontDialog
        Try

            ' Keyboard focus
            Me.Select()
            Dim MyTitleFontDialog As New FontDialog

            ' Set the initial color in the dialog to the current forecolor.
            MyTitleFontDialog.ShowColor = True
            MyTitleFontDialog.AllowSimulations = True
            MyTitleFontDialog.ShowApply = False
            MyTitleFontDialog.AllowScriptChange = False
            MyTitleFontDialog.Font = TitleLabel.Font
            MyTitleFontDialog.Color = TitleLabel.ForeColor
            MyTitleFontDialog.MaxSize = 28
            MyTitleFontDialog.MinSize = 6

            If MyTitleFontDialog.ShowDialog() <> DialogResult.Cancel Then
                Return MyTitleFontDialog
            End If
            Return Nothing
        Catch
            Exit Function
        End Try
    End Function


    ''' <summary>
    ''' InputBox returns an empty string on Cancel, so an empty entry leaves the title unchanged and
    ''' nothing is reported.
    ''' </summary>
    Private Sub TitleLabel_LeftClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles TitleLabel.Click

        Try

            If e.Button = MouseButtons.Left AndAlso TitleLabel.Visible Then
                Me.Select()
                Dim x As String = InputBox("Enter new title", "Change title label", TitleLabel.Text)
                If x.Length <> 0 Then
                    TitleLabel.Text = x
                    DrawTitleLabel()
                    ' Contents have changed - no need to redraw obsform
                    TellParentObsWinContentsHaveChanged()
                End If
            End If
        Catch ex As Exception
            PhoransothrowError(ex, False)
        End Try
    End Sub


    ''' <summary>
    ''' As for the title: a changed font height redraws the whole form, since the x title's height
    ''' affects the layout; otherwise only the x title is redrawn.
    ''' </summary>
    Private Sub XAxisTitleLabel_RightMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles XAxisTitleLabel.MouseUp
        Try
            If e.Button = MouseButtons.Right AndAlso XAxisTitleLabel.Visible Then
                Dim MyFontDialog As FontDialog = ModifyXAxisTitleLabelFont()
                If IsNothing(MyFontDialog) Then Exit Sub

                Dim ReDrawForm As Boolean = (MyFontDialog.Font.Height <> XAxisTitleLabel.Font.Height)

                XAxisTitleLabel.Font = MyFontDialog.Font
                XAxisTitleLabel.ForeColor = MyFontDialog.Color

                TellParentObsWinContentsHaveChanged()
                If ReDrawForm Then
                    DrawForm()
                Else
                    DrawXAxisTitleLabel(ParentObsWin.GetXAxisMinOvershootValue, ParentObsWin.GetXAxisMaxOvershootValue)
                End If

                MyFontDialog.Dispose()
            End If

        Catch ex As Exception
            PhoransothrowError(ex, False)
        End Try
    End Sub
    ''' <summary>
    ''' Limited to 6 to 12 points; on OK the change is already reported to ParentObsWin before the
    ''' dialog is returned.
    ''' </summary>
    Public Function ModifyXAxisTitleLabelFont() As FontDialog
        Try

            ' Keyboard focus
            Me.Select()
            Dim MyTitleFontDialog As New FontDialog

            ' Set the initial color in the dialog to the current forecolor.
            MyTitleFontDialog.ShowColor = True
            MyTitleFontDialog.AllowSimulations = True
            MyTitleFontDialog.ShowApply = False
            MyTitleFontDialog.AllowScriptChange = False
            MyTitleFontDialog.Font = XAxisTitleLabel.Font
            MyTitleFontDialog.Color = XAxisTitleLabel.ForeColor
            MyTitleFontDialog.MaxSize = 12
            MyTitleFontDialog.MinSize = 6

            If MyTitleFontDialog.ShowDialog() <> DialogResult.Cancel Then
                ' Contents have changed - no need to redraw obsform
                TellParentObsWinContentsHaveChanged()
                Return MyTitleFontDialog
            End If
            Return Nothing
        Catch
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' An empty entry keeps the old prefix, but ParentObsWin is notified either way.
    ''' </summary>
    Private Sub XAxisTitleLabel_LeftClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles XAxisTitleLabel.Click
        Try
            If e.Button = MouseButtons.Left AndAlso XAxisTitleLabel.Visible Then
                Me.Select()
                Dim x As String = InputBox("Enter new X axis unit label", "Change X axis unit label", XAxisTitleLabelPrefix)
                If x.Length <> 0 Then
                    XAxisTitleLabelPrefix = x
                    DrawXAxisTitleLabel(ParentObsWin.GetXAxisMinOvershootValue, ParentObsWin.GetXAxisMaxOvershootValue)
                End If
                ' Contents have changed - no need to redraw obsform
                TellParentObsWinContentsHaveChanged()
            End If
        Catch ex As Exception
            PhoransothrowError(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the x title, with DrawYAxisTitleLabel for an unchanged font height.
    ''' </summary>
    Private Sub YAxisTitleLabel_RightMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles YAxisTitleLabel.MouseUp
        Try
            If e.Button = MouseButtons.Right AndAlso YAxisTitleLabel.Visible Then
                Dim MyFontDialog As FontDialog = ModifyYAxisTitleLabelFont()
                If IsNothing(MyFontDialog) Then Exit Sub
                Dim ReDrawForm As Boolean = (MyFontDialog.Font.Height <> YAxisTitleLabel.Font.Height)

                YAxisTitleLabel.Font = MyFontDialog.Font
                YAxisTitleLabel.ForeColor = MyFontDialog.Color

                ' Contents have changed - no need to redraw obsform
                TellParentObsWinContentsHaveChanged()
                If ReDrawForm Then
                    DrawForm()
                Else
                    DrawYAxisTitleLabel()
                End If

                MyFontDialog.Dispose()
            End If

        Catch ex As Exception
            PhoransothrowError(ex, False)
        End Try
    End Sub
    Public Function ModifyYAxisTitleLabelFont() As FontDialog
        Try

            ' Keyboard focus
            Me.Select()
            Dim MyTitleFontDialog As New FontDialog

            ' Set the initial color in the dialog to the current forecolor.
            MyTitleFontDialog.ShowColor = True
            MyTitleFontDialog.AllowSimulations = True
            MyTitleFontDialog.ShowApply = False
            MyTitleFontDialog.AllowScriptChange = False
            MyTitleFontDialog.Font = YAxisTitleLabel.Font
            MyTitleFontDialog.Color = YAxisTitleLabel.ForeColor
            MyTitleFontDialog.MaxSize = 12
            MyTitleFontDialog.MinSize = 6

            If MyTitleFontDialog.ShowDialog() <> DialogResult.Cancel Then
                ' Contents have changed - no need to redraw obsform
                TellParentObsWinContentsHaveChanged()
                Return MyTitleFontDialog
            End If
            Return Nothing
        Catch
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' An empty entry keeps the old prefix, but ParentObsWin is notified either way.
    ''' </summary>
    Private Sub YAxisTitleLabel_LeftClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles YAxisTitleLabel.Click
        Try
            If e.Button = MouseButtons.Left AndAlso YAxisTitleLabel.Visible Then
                Me.Select()
                Dim x As String = InputBox("Enter new Y axis unit label", "Change Y axis unit label", YAxisTitleLabelPrefix)
                If x.Length <> 0 Then
                    YAxisTitleLabelPrefix = x
                    DrawYAxisTitleLabel()
                End If
                ' Contents have changed - no need to redraw obsform     
                TellParentObsWinContentsHaveChanged()
            End If
        Catch ex As Exception
            PhoransothrowError(ex, False)
        End Try
    End Sub


    ''' <summary>
    ''' The chosen color becomes MouseLabelDefaultColor, the color UpdateMouseLabelWhileMouseMoves
    ''' returns to when the cursor is not over a point.
    ''' </summary>
    Private Sub MouseLabel_RightMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MouseLabel.MouseUp
        Try
            If e.Button = MouseButtons.Right AndAlso MouseLabel.Visible Then
                Dim MyFontDialog As FontDialog = ModifyMouseLabelFont()
                If IsNothing(MyFontDialog) Then Exit Sub
                Dim ReDrawForm As Boolean = (MyFontDialog.Font.Height <> MouseLabel.Font.Height)
                MouseLabel.Font = MyFontDialog.Font

                ' Save default mouselabel color (used in zoommode) to MouseLabelDefaultColor, because it otherwise will be changed to the observation's marker color.
                MouseLabelDefaultColor = MyFontDialog.Color
                MouseLabel.ForeColor = MouseLabelDefaultColor

                If ReDrawForm Then
                    DrawForm()
                Else
                    DrawFormMouseLabel()
                End If
                ' Contents have changed - no need to redraw obsform
                TellParentObsWinContentsHaveChanged()

                MyFontDialog.Dispose()
            End If

        Catch ex As Exception
            PhoransothrowError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' The dialog starts from MouseLabelDefaultColor rather than the label's current ForeColor,
    ''' which may be the color of the point last hovered.
    ''' </summary>
    Public Function ModifyMouseLabelFont() As FontDialog
        Try

            ' Keyboard focus
            Me.Select()
            Dim MyTitleFontDialog As New FontDialog

            ' Set the initial color in the dialog to the current forecolor.
            MyTitleFontDialog.ShowColor = True
            MyTitleFontDialog.AllowSimulations = True
            MyTitleFontDialog.ShowApply = False
            MyTitleFontDialog.AllowScriptChange = False
            MyTitleFontDialog.Font = MouseLabel.Font
            MyTitleFontDialog.Color = MouseLabelDefaultColor
            MyTitleFontDialog.MaxSize = 12
            MyTitleFontDialog.MinSize = 6

            If MyTitleFontDialog.ShowDialog() <> DialogResult.Cancel Then
                ' Contents have changed - no need to redraw obsform
                TellParentObsWinContentsHaveChanged()
                Return MyTitleFontDialog
            End If
            Return Nothing
        Catch
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Normalizes the press point and the current mouse point into a rectangle with positive width
    ''' and height, then draws it on the Paint Graphics: solid for zoom, dash-dot for toggling
    ''' activity. Example: press at (100, 50) and mouse at (40, 80) give a rectangle at (40, 50) of
    ''' size 60×30.
    ''' </summary>
    Private Sub DrawZoomOrToggleRubberBand(MouseX As Integer, MouseY As Integer)
        Try
            Dim newY As Integer = Math.Max(MouseY, m_Y0)
            Dim newX As Integer = Math.Min(MouseX, m_X0)
            Dim newX2 As Integer = Math.Max(MouseX, m_X0)
            Dim newY2 As Integer = Math.Min(MouseY, m_Y0)


            Dim GraphRect As New Rectangle(newX, newY2, newX2 - newX, newY - newY2)
            Dim pen As New Pen(Color.Black, 1.0F)
            If ZoomInEnabled Then pen.DashStyle = DashStyle.Solid Else pen.DashStyle = DashStyle.DashDot
            ChartAreaGraphics.DrawRectangle(pen, GraphRect)
            pen.Dispose()

        Catch
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Hit-tests the chart and, on an observation point, parses its Tag "[jd, mag ..., code,
    ''' path]": JD from the first field without "[", magnitude from the first word of the second
    ''' field, the FITS path from the fourth without "]". Any parse failure, or a tag with fewer
    ''' than four fields, returns False.
    ''' </summary>
    Private Function MouseOverObs(MouseX As Integer, MouseY As Integer, ByRef JDObs As Double, ByRef MagObs As Double, ByRef FitsFilePath As String) As Boolean
        Dim HTR As HitTestResult
        Try
            HTR = Chart1.HitTest(MouseX, MouseY)
        Catch
            Return False
        End Try

        Try
            If HTR.ChartElementType = ChartElementType.DataPoint AndAlso HTR.Series.Name = ChartObsSeries.Name Then

                Dim s() As String
                s = Split(CStr(ChartObsSeries.Points(HTR.PointIndex).Tag), ",")
                JDObs = CDbl(StringRemoveFirstChar(s(0)))
                Dim s1() As String = Split(s(1).Trim, " ")
                MagObs = CDbl(s1(0))
                FitsFilePath = StringRemoveLastChar(s(3).Trim)
                Return True
            Else
                Return False
            End If
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Converts the drag rectangle to data values, with the end point clamped to the plot; the
    ''' corners are passed in drag order, not sorted. Zoom sets the new zoom area; otherwise
    ''' ParentObsWin toggles activity inside the rectangle, and the chart is cleared and redrawn at
    ''' the same zoom.
    ''' </summary>
    Private Sub ZoomOrToggleAreaSelectionFinished(EndMouseX As Integer, EndMouseY As Integer)
        Try

            ' Invalidating first makes the next paint erase the rubberband.
            ChartInvalidate()

            Dim newEndMouseX As Integer = CInt(Base.Min(EndMouseX, DataPicture_Width - BorderWidth))
            Dim newEndMouseY As Integer = CInt(Base.Min(EndMouseY, DataPicture_Height - BorderWidth))

            Dim JDMax As Double = JDFromPixel(m_X0)
            Dim JDMin As Double = JDFromPixel(newEndMouseX)

            Dim MagMax As Double = MagFromPixel(m_Y0)
            Dim MagMin As Double = MagFromPixel(newEndMouseY)

            If ZoomInEnabled Then
                ParentObsWin.ZoomMode = True
                ParentObsWin.ZoomArea(JDMax, JDMin, MagMax, MagMin)
                Form_Zoom(True)
            Else
                ' toggle activity of observations in the selected area
                ParentObsWin.ToggleActive(JDMax, JDMin, MagMax, MagMin, False, False)
                DataPicture_Cls()
                DrawForm(True)
            End If
        Catch
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Toggles observations within ±SX(2) and ±SY(2) of the click, a small box around one point.
    ''' The parameters hide the fields of the same name.
    ''' </summary>
    Private Sub ToggleOneObservation(m_X0 As Integer, m_Y0 As Integer)
        Try
            Dim JDMax As Double = JDFromPixel(m_X0 - SX(2))
            Dim JDMin As Double = JDFromPixel(m_X0 + SX(2))

            Dim MagMax As Double = MagFromPixel(m_Y0 + SY(2))
            Dim MagMin As Double = MagFromPixel(m_Y0 - SY(2))

            ParentObsWin.ToggleActive(JDMax, JDMin, MagMax, MagMin, False, False)
            DataPicture_Cls()
            DrawForm(True)

        Catch
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Handles Chart1.Leave, hiding an open tooltip when the chart loses focus.
    ''' </summary>
    Private Sub Form_LostFocus(sender As Object, e As EventArgs) Handles Chart1.Leave
        Try
            If ObsToolTip.ToolTipIsVisible Then
                ObsToolTip.Hide()
            End If
        Catch
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Wheel up doubles each axis range about its center, wheel down halves it. Example: an x range
    ''' of 10 to 20 becomes 5 to 25 on wheel up and 12.5 to 17.5 on wheel down.
    ''' </summary>
    Private Sub Chart_MouseWheel(sender As Object, e As MouseEventArgs) Handles Chart1.MouseWheel
        ' Zoom in/out if mouse wheel moves
        Try
            Dim ZoomDistance As Double = 2
            Me.Select()
            ParentObsWin.ZoomMode = True

            ' If zoom region neither defined nor in zoom mode, define zoom region = full view
            If ParentObsWin.GetXAxisMaxOvershootValue = 0 AndAlso ParentObsWin.GetYAxisMaxOvershootValue = 0 OrElse Math.Abs(ParentObsWin.GetXAxisMaxOvershootValue) > 1.0E+102 OrElse Math.Abs(ParentObsWin.GetYAxisMaxOvershootValue) > 1.0E+102 Then
                ' AndAlso binds tighter than OrElse, so the reset happens when both maxima are 0,
                ' or when either maximum is beyond ±1.0E+102.
                ParentObsWin.ResetZoomArea()
                ParentObsWin.ZoomMode = True
            End If
            Dim SidesX As Double = Math.Abs(ParentObsWin.GetXAxisMaxOvershootValue - ParentObsWin.GetXAxisMinOvershootValue) / ZoomDistance
            Dim SidesY As Double = Math.Abs(ParentObsWin.GetYAxisMaxOvershootValue - ParentObsWin.GetYAxisMinOvershootValue) / ZoomDistance
            If e.Delta > 0 Then
                ' Zoom out - widen each axis side by half of the current axis range
                ParentObsWin.ZoomArea(
                    ParentObsWin.GetXAxisMinOvershootValue - SidesX,
                    ParentObsWin.GetXAxisMaxOvershootValue + SidesX,
                    ParentObsWin.GetYAxisMaxOvershootValue + SidesY,
                    ParentObsWin.GetYAxisMinOvershootValue - SidesY)
            Else
                ' Zoom in - set zoom area within current zoom area
                SidesX /= ZoomDistance
                SidesY /= ZoomDistance
                ParentObsWin.ZoomArea(
                    ParentObsWin.GetXAxisMinOvershootValue + SidesX,
                    ParentObsWin.GetXAxisMaxOvershootValue - SidesX,
                    ParentObsWin.GetYAxisMaxOvershootValue - SidesY,
                    ParentObsWin.GetYAxisMinOvershootValue + SidesY)
            End If
            Form_Zoom(True)
        Catch
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' The chart is focused on entry so it receives MouseWheel events, which go to the focused
    ''' control.
    ''' </summary>
    Private Sub Chart_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Chart1.MouseEnter
        Try
            If Not Chart1.Focused Then Chart1.Focus()
        Catch
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' The left button picks the drag mode from the modifier keys and stores the press point for
    ''' the rubberband; with no observation sets it does nothing. The right button shows the popup,
    ''' limited to the open-FITS item when a point is under the cursor.
    ''' </summary>
    Private Sub Chart_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Chart1.MouseDown
        ' display right click PopUp one, two or three observations are clicked

        Dim JDObs, MagObs As Double
        Dim FitsFilePath As String

        Try

            Me.Select()

            ' If left or right mouse button is down, ControlKey is down, see if mouse cursor lays over an obs
            If e.Button = MouseButtons.Left Then

                ' If there are no observations, just ignore
                If ParentObsWin.NbrObsSets = 0 Then Exit Sub

                ' Shift, even together with other keys, selects toggling; any other held modifier
                ' selects measuring, and no modifier selects zooming.
                If Control.ModifierKeys And Keys.Shift Then
                    ToggleObsActivityEnabled = True
                ElseIf Control.ModifierKeys Then
                    MeasureDistanceEnabled = True
                Else
                    ZoomInEnabled = True
                End If

                m_X0 = e.Location.X
                m_Y0 = e.Location.Y

            ElseIf e.Button = MouseButtons.Right Then

                If MouseOverObs(e.Location.X, e.Location.Y, JDObs, MagObs, FitsFilePath) Then
                    FitsFilePathToBeOpened = FitsFilePath
                    DisplayRightClickPopupMenu(Me, e.Location, True)
                Else
                    FitsFilePathToBeOpened = ""
                    DisplayRightClickPopupMenu(Me, e.Location)
                End If
            End If
        Catch ex As Exception
            PhoransothrowError(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' A release at the exact press point is a click: in toggle mode it toggles one observation, in
    ''' measure mode it just ends, in zoom mode it cancels. A release elsewhere completes the zoom
    ''' or toggle rectangle, or ends measuring and invalidates the chart.
    ''' </summary>
    Private Sub Chart_MouseUp(sender As Object, e As MouseEventArgs) Handles Chart1.MouseUp
        Try
            If Not ZoomInEnabled AndAlso Not ToggleObsActivityEnabled AndAlso Not MeasureDistanceEnabled Then Exit Sub
            If e.X = m_X0 AndAlso e.Y = m_Y0 AndAlso e.Button = MouseButtons.Left Then
                If ToggleObsActivityEnabled Then
                    ' Toggle one observation at a time, if the mouse is clicked
                    ToggleOneObservation(m_X0, m_Y0)
                    ToggleObsActivityEnabled = False
                ElseIf MeasureDistanceEnabled Then
                    MeasureDistanceEnabled = False
                Else
                    ZoomInEnabled = False
                    Exit Sub
                End If
            End If

            '
            ' Draw a rectangle in which observations to de (de)activated are to be selected
            '
            If ZoomInEnabled OrElse ToggleObsActivityEnabled Then
                ZoomOrToggleAreaSelectionFinished(e.X, e.Y)
                ZoomInEnabled = False
                ToggleObsActivityEnabled = False
            ElseIf MeasureDistanceEnabled Then
                MeasureDistanceEnabled = False
                ChartInvalidate()
            End If
        Catch ex As Exception
            PhoransothrowError(ex, True)
        End Try
    End Sub
    ''' <summary>
    ''' MouseMove can fire without the pointer moving, so unchanged positions are skipped. While
    ''' dragging, the chart is only invalidated so Chart_Paint redraws the rubberband.
    ''' </summary>
    Private Sub Chart_MouseMove(sender As Object, e As MouseEventArgs) Handles Chart1.MouseMove
        ' Skip if mouse hasn't moved
        Try
            If MousePositionX = e.X AndAlso MousePositionY = e.Y Then Exit Sub
            MousePositionX = e.X
            MousePositionY = e.Y
            If ToggleObsActivityEnabled OrElse ZoomInEnabled Then
                ' Show picture contents after mouse value change(s)
                ChartInvalidate()
            ElseIf MeasureDistanceEnabled Then
                ChartInvalidate()
            Else
                UpdateMouseLabelWhileMouseMoves(sender, e)
            End If
        Catch ex As Exception
            PhoransothrowError(ex, False)
        End Try
    End Sub

    Private Sub Chart_Paint(sender As Object, e As PaintEventArgs) Handles Chart1.Paint
        '
        ' Clipping rectangle: covers the strip right of the data picture
        ' m_X0, m_Y0: values set in chart_mousedown event at click on mouse  
        ' A rubberband is drawn from the values x0,y0 in chart_mousedown event to the mousepointer
        Try
            Dim hBrush As HatchBrush = Nothing
            ' MousePosition is in screen coordinates and is converted to chart pixels to match
            ' m_X0 and m_Y0. The rubberband is skipped while the pointer shares the press point's
            ' X or Y, where the rectangle would have no width or height.
            Dim mousePos As Point = Chart1.PointToClient(MousePosition)

            ChartAreaGraphics = e.Graphics
            ' If any other mousebutton >down<, draw a rubberband
            If (ToggleObsActivityEnabled OrElse ZoomInEnabled) AndAlso mousePos.X <> m_X0 AndAlso mousePos.Y <> m_Y0 Then DrawZoomOrToggleRubberBand(mousePos.X, mousePos.Y)

            DrawClippingRectangle()
        Catch ex As Exception
            PhoransothrowError(ex, True)
        End Try
    End Sub
    ''' <summary>
    ''' Zooms out by doubling each axis range about its center, like one wheel step up; e.g. a y
    ''' range of 12 to 14 becomes 11 to 15.
    ''' </summary>
    Private Sub Chart_DoubleClick(sender As Object, e As MouseEventArgs) Handles Chart1.DoubleClick
        Try

            Me.Select()
            ParentObsWin.ZoomMode = True

            ' If zoom region neither defined nor in zoom mode, define zoom region = full view
            If ParentObsWin.GetXAxisMaxOvershootValue = 0 AndAlso ParentObsWin.GetYAxisMaxOvershootValue = 0 OrElse Math.Abs(ParentObsWin.GetXAxisMaxOvershootValue) > 1.0E+102 OrElse Math.Abs(ParentObsWin.GetYAxisMaxOvershootValue) > 1.0E+102 Then
                ParentObsWin.ResetZoomArea()
                ParentObsWin.ZoomMode = True
            End If
            ' zoom out by 2
            Dim SidesX As Double = Math.Abs(ParentObsWin.GetXAxisMaxOvershootValue - ParentObsWin.GetXAxisMinOvershootValue) / 2
            Dim SidesY As Double = Math.Abs(ParentObsWin.GetYAxisMaxOvershootValue - ParentObsWin.GetYAxisMinOvershootValue) / 2
            ParentObsWin.ZoomArea(
                ParentObsWin.GetXAxisMinOvershootValue - SidesX,
                ParentObsWin.GetXAxisMaxOvershootValue + SidesX,
                ParentObsWin.GetYAxisMaxOvershootValue + SidesY,
                ParentObsWin.GetYAxisMinOvershootValue - SidesY)

            Form_Zoom(True)
        Catch
            Exit Sub
        End Try
    End Sub


    '
    ' Control designer subs
    '
    Private Sub ScrollDown_Btn_Click(sender As Object, e As EventArgs) Handles ScrollDown_Btn.Click
    End Sub
    Private Sub ScrollUp_Btn_Click(sender As Object, e As EventArgs) Handles ScrollUp_Btn.Click
    End Sub
    Private Sub ScrollRight_Btn_Click(sender As Object, e As EventArgs) Handles ScrollRight_Btn.Click
    End Sub
    Private Sub ScrollLeft_Btn_Click(sender As Object, e As EventArgs) Handles ScrollLeft_Btn.Click
    End Sub

    ''' <summary>
    ''' Over an observation point the label shows that point's JD and magnitude in bold and in the
    ''' point's color, and the tooltip opens; elsewhere it shows the data value under the cursor in
    ''' the default color and the tooltip is hidden. Right of the plot width the normal cursor
    ''' returns and the label is left as it was.
    ''' </summary>
    Private Sub UpdateMouseLabelWhileMouseMoves(sender As Object, e As MouseEventArgs)
        Try

            If Not MouseLabel.Visible Then Exit Sub
            If ParentObsWin.NbrObsSets < 1 OrElse Math.Abs(ParentObsWin.GetXAxisMinOvershootValue) > 9.99E+101 Then Exit Sub
            If e.X > DataPicture_Width Then
                Me.Cursor = Cursors.Default
                Exit Sub
            End If
            Me.Cursor = PhotoRT.BlackCrosshairCursor

            Dim msr As Size
            Dim Tresult As HitTestResult
            Try
                Tresult = Chart1.HitTest(e.X, e.Y)
            Catch
                Exit Sub
            End Try

            If Tresult.ChartElementType = ChartElementType.DataPoint AndAlso Tresult.Series.Name = ChartObsSeries.Name Then
                MouseLabel.Font = New Font(MouseLabel.Font, FontStyle.Bold)
                MouseLabel.ForeColor = ChartObsSeries.Points(Tresult.PointIndex).MarkerColor

                ' Inactive points are filled white, which would be unreadable as text, so the
                ' label uses black for them.
                If MouseLabel.ForeColor = Color.White Then MouseLabel.ForeColor = Color.Black
                ' The label takes the first two tag fields and closes the bracket, e.g.
                ' "[2460000.12345, 12.345 +/- 0.012]".
                Dim s1 As String = CStr(ChartObsSeries.Points(Tresult.PointIndex).Tag.Split(",")(0) + ",")
                Dim s2 As String = CStr(ChartObsSeries.Points(Tresult.PointIndex).Tag.Split(",")(1))
                MouseLabel.Text = s1 + s2 + "]"
                MouseLabel.Refresh()

                ToolTipShow(CStr(ChartObsSeries.Points(Tresult.PointIndex).Tag), e.X, e.Y)

            Else

                ObsToolTip.Hide()
                Dim xmin As Double = ParentObsWin.GetXAxisMinOvershootValue
                Dim xmax As Double = ParentObsWin.GetXAxisMaxOvershootValue
                Dim ymin As Double = ParentObsWin.GetYAxisMinOvershootValue
                Dim ymax As Double = ParentObsWin.GetYAxisMaxOvershootValue

                Dim difx As Double = xmax - xmin
                Dim dify As Double = ymax - ymin
                ' Linear mapping from chart pixels: width 400, x range 0 to 2 and e.X 100 give
                ' 0.5. Without ReverseYAxis the top maps to ymin, with it to ymax.
                Dim dx As Double = (e.X / DataPicture_Width) * difx   ' X values increase from left to right
                dx += xmin
                Dim dy As Double = (e.Y / DataPicture_Height) * dify
                If ReverseYAxis Then
                    dy = ymax - dy
                Else
                    dy += ymin
                End If

                ' Rounded to the time and brightness digit settings so the label matches the
                ' precision of the point tags.
                dx = Math.Round(dx, PhotoRT.PM.MainLevel.TimeSignificantDigits)
                dy = Math.Round(dy, PhotoRT.PM.MainLevel.BrightnessSignificantDigits)

                MouseLabel.Text = BuildMouseLabelText(dx, dy)

                MouseLabel.Font = New Font(MouseLabel.Font, FontStyle.Regular)
                MouseLabel.ForeColor = MouseLabelDefaultColor
            End If

            msr = TextRenderer.MeasureText(MouseLabel.Text, MouseLabel.Font)

            MouseLabel.Left = ClientSize.Width - msr.Width - MouseLabelOffsetFromRightBorder
            MouseLabel.Top = ClientSize.Height - msr.Height - MouseLabelOffsetFromBottomBorder

        Catch
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Produces "[jd, mag]" with each value padded by AddTrailingZeroesFrac to its configured
    ''' number of digits.
    ''' </summary>
    Private Function BuildMouseLabelText(jd As Double, mag As Double) As String
        BuildMouseLabelText = "[" + AddTrailingZeroesFrac(jd, PhotoRT.PM.MainLevel.TimeSignificantDigits) + ", " + AddTrailingZeroesFrac(mag, PhotoRT.PM.MainLevel.BrightnessSignificantDigits) + "]"
    End Function

    Private Sub UpdateInfoForm()
        Try
            If ObsWinInfoFormVisible Then
                ObsWinInfoForm.Redraw()
            End If
        Catch
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' The left-most set in the window becomes the active set after every redraw.
    ''' </summary>
    Private Sub UpdateObsSetPropertiesForm()
        '
        ' Update active properties window if it is relevant.
        '
        Try
            Dim ObsSet As ObsSet = ParentObsWin.LeftMostObsSetInObsWindow()
            If Not IsNothing(ObsSet) Then
                SetActiveObsSet(ObsSet)
                If ObsSetPropertiesFormVisible Then ObsSetPropertiesForm.CopyValuesFromObsSetToForm(ObsSet)
            End If
        Catch
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing while callouts are hidden, disallowed or already showing, so one tooltip stays
    ''' until UpdateMouseLabelWhileMouseMoves hides it away from a point.
    ''' </summary>
    Private Sub ToolTipShow(MouseLabel As String, MouseX As Integer, MouseY As Integer)
        Try
            If HideObsInfoCallOut Then Exit Sub
            If Not ObservationToolTipAllowed Then Exit Sub
            If ObsToolTip.ToolTipIsVisible Then Exit Sub

            Dim TipText As String = ""
            Dim NbrLines As Short = 0

            ToolTipBuildText(MouseLabel, TipText, NbrLines)

            ' Creates and displays the tooltip.
            ObsToolTip.Show(TipText, MouseX, MouseY, Nothing, Chart1)
        Catch ex As Exception
            PhoransothrowError(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the tooltip lines from a point tag: time, calendar date, brightness, then ObsCode and
    ''' FITS file name when present; NbrLines counts them as 3, 4 or 5. Dates are formatted with the
    ''' ja-JP culture, whose short date runs year/month/day, and the thread culture is restored on
    ''' both paths.
    ''' </summary>
    Private Sub ToolTipBuildText(MouseLabel As String, ByRef TipText As String, ByRef NbrLines As Short)
        Try
            Dim s() As String = MouseLabel.Split(",")
            Dim jd As Double = CDbl(Mid(s(0), 2))
            TipText = "Time: " + Math.Round(jd, PhotoRT.PM.MainLevel.TimeSignificantDigits).ToString + vbNewLine
            Dim TimeStringBackup As CultureInfo = Thread.CurrentThread.CurrentCulture
            Try

                If PhotoRT.PM.MainLevel.ObsInfoCallOutTimeFormatIsDecimals Then
                    Dim JDToDate As Date = DateFromJD(jd)
                    Dim CalDateStr As String = Strings.Left(JDToDate.ToString(New System.Globalization.CultureInfo("ja-JP")), 10)
                    ' In decimal format the day fraction is Frac(jd)+0.5 rounded to the time
                    ' digits; Mid(...,2) drops its first character, e.g. 0.75 becomes ".75",
                    ' appended to the date.
                    Dim JDFracStr As String = AddTrailingZeroesFrac(Math.Round(Frac(jd) + 0.5, PhotoRT.PM.MainLevel.TimeSignificantDigits), PhotoRT.PM.MainLevel.TimeSignificantDigits)
                    TipText += "Cal. date: " + CalDateStr + Mid(JDFracStr, 2) + vbNewLine
                Else
                    Thread.CurrentThread.CurrentCulture = CultureInfo.CreateSpecificCulture("ja-JP")
                    TipText += "Cal. date: " + DateFromJD(jd).ToString + vbNewLine
                End If
                Thread.CurrentThread.CurrentCulture = TimeStringBackup

            Catch
                Thread.CurrentThread.CurrentCulture = TimeStringBackup
                TipText += "Cal. date: ---" + vbNewLine
            End Try
            ' When the tag has only two fields, the brightness field ends with "]", which is
            ' removed here.
            If Strings.Right(s(1), 1) = "]" Then s(1) = StringRemoveLastChar(s(1))
            TipText += "Brightness: " + s(1)
            NbrLines = 3
            If s.Count > 3 Then
                TipText += (vbNewLine + s(2).Trim) + vbNewLine
                TipText += StringRemoveLastChar(ExtractFileNameFromPath(s(3))).Trim + vbNewLine
                NbrLines = 5
            ElseIf s.Count = 3 Then
                TipText += (vbNewLine + s(2).Trim)
                NbrLines = 4
            End If
        Catch
            Exit Sub
        End Try
    End Sub

    ' Obs drawing coordinates
    Public Property DataPicture_DrawWidth As Integer
        Get
            ' Reads and writes the default marker size of the observation series.
            Return ChartObsSeries.MarkerSize
        End Get
        Set(value As Integer)
            ChartObsSeries.MarkerSize = value
        End Set
    End Property

    ''' <summary>
    ''' Reading gives the chart area's 99% share of Chart1.Width while writing sets Chart1.Width
    ''' itself, so writing 400 reads back 396.
    ''' </summary>
    Public Property DataPicture_Width As Integer
        Get
            Return CInt(Chart1.Width * (ChartArea.Position.Width / 100.0F))
        End Get
        Set(value As Integer)
            Chart1.Width = value
        End Set
    End Property


    Public Property DataPicture_Height As Integer
        Get
            ' The chart area takes 100% of the height, so reading returns what was written.
            Return CInt(Chart1.Height * (ChartArea.Position.Height / 100.0F))
        End Get
        Set(value As Integer)
            Chart1.Height = value
        End Set
    End Property

    Public Property DataPicture_Top As Integer
        Get
            Return Chart1.Top
        End Get
        Set(value As Integer)
            Chart1.Top = value
        End Set
    End Property


    Public Property DataPicture_Left As Integer
        Get
            Return Chart1.Left
        End Get
        Set(value As Integer)
            Chart1.Left = value
        End Set
    End Property

    ''' <summary>
    ''' Clears observation and grid points and blanks every label text; each label loop has its own
    ''' Try, so a Nothing slot, such as the last array element, ends only that loop.
    ''' </summary>
    Public Sub DataPicture_Cls()
        '
        ' clears datapicture
        '
        Try

            DataPicture_ClearObs()


            ChartGridSeries.Points.Clear()

            ' XAxisLabels
            Try
                For i As Integer = 0 To (XAxisLabels.Count - 1)
                    XAxisLabels(i).Text = ""
                Next
            Catch

            End Try

            ' YAxisLabels
            Try
                For i As Integer = 0 To (YAxisLabels.Count - 1)
                    YAxisLabels(i).Text = ""
                Next
            Catch

            End Try

        Catch ex As Exception
            PhoransothrowError(ex, True)
        End Try
    End Sub

    Public Sub DataPicture_ClearGridLines()
        Try
            ChartGridSeries.Points.Clear()
        Catch
            Exit Sub
        End Try
    End Sub
    Public Sub DataPicture_ClearObs()
        Try
            ChartObsSeries.Points.Clear()
            ChartHighlightedObsSeries.Points.Clear()
            ChartMagErrorSeries.Points.Clear()
            ChartHighlightedMagErrorSeries.Points.Clear()
        Catch
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Builds "[jd, [&lt;]mag[ +/- err][, code], path]", e.g. "[2460000.12345, 12.345 +/- 0.012,
    ''' Target star, img.fits]". The error part is left out when its absolute value equals
    ''' 9.99E+101, and "&lt;" marks a FainterThan observation; an exception returns Nothing.
    ''' </summary>
    Private Function BuildMouseLabelTag(mObs As ObsSet.Observation) As String
        ' Build mouselabel string that will contain JD, Mag, Error, ObsCode, and Filename of the FITS image relating to the datapoint.
        Try
            Dim s As String = "[" + Math.Round(mObs.jd, PhotoRT.PM.MainLevel.TimeSignificantDigits).ToString + ", "
            If mObs.FainterThan Then s += "<"
            s += Math.Round(mObs.mag, PhotoRT.PM.MainLevel.BrightnessSignificantDigits).ToString
            If Math.Abs(mObs.mag_error) <> 9.99E+101 Then s += " +/- " + mObs.mag_error.ToString("F" + PhotoRT.PM.MainLevel.BrightnessSignificantDigits.ToString)
            If Not IsNothing(mObs.ObsCode) AndAlso mObs.ObsCode.Length > 0 Then s += ", " + mObs.ObsCode
            s = s + ", " + mObs.FitsFilePath
            Return s + "]"
        Catch
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Adds one point for a target-star observation: a black-bordered circle one size above
    ''' MarkerSize, or DotSize+1 when UseDotSize is set; white fill when inactive; a cross of size
    ''' MarkerSize+2 when FainterThan. An error bar from mag−err to mag+err is added only for
    ''' visible, active, not-fainter observations with a defined error.
    ''' </summary>
    Public Sub DataPicture_PSet_RegularLC(obs As ObsSet.Observation, MarkerSize As Short, MarkerColor As Color, MagErrorVisible As Boolean, MagErrorColor As Color)
        '
        ' Draws the symbol for an observation for use with target star 
        '
        Try
            If HideInactiveData AndAlso Not obs.Active Then Exit Sub
            ChartObsSeries.Points.AddXY(obs.jd, obs.mag)

            ' Count−1 is the point just added, which every following line styles.
            ChartObsSeries.Points(ChartObsSeries.Points.Count - 1).MarkerBorderColor = Color.Black

            If PhotoRT.PM.MainLevel.UseDotSize = True Then
                ChartObsSeries.Points(ChartObsSeries.Points.Count - 1).MarkerSize = PhotoRT.PM.MainLevel.DotSize + 1
            Else
                ChartObsSeries.Points(ChartObsSeries.Points.Count - 1).MarkerSize = MarkerSize + 1
            End If

            If obs.Active Then
                ChartObsSeries.Points(ChartObsSeries.Points.Count - 1).MarkerColor = MarkerColor
            Else
                ChartObsSeries.Points(ChartObsSeries.Points.Count - 1).MarkerColor = Color.White
            End If
            If obs.FainterThan Then
                ChartObsSeries.Points(ChartObsSeries.Points.Count - 1).MarkerSize = MarkerSize + 2
                ChartObsSeries.Points(ChartObsSeries.Points.Count - 1).MarkerStyle = MarkerStyle.Cross
            Else
                ChartObsSeries.Points(ChartObsSeries.Points.Count - 1).MarkerStyle = MarkerStyle.Circle
            End If
            ChartObsSeries.Points(ChartObsSeries.Points.Count - 1).Tag = BuildMouseLabelTag(obs)

            ' Show magerror if MagError is visible on screen, if the observation is active, and if Mag Error is properly defined
            If MagErrorVisible AndAlso obs.Active AndAlso Not obs.FainterThan AndAlso Math.Abs(obs.mag_error) <> 9.99E+101 Then
                ' An ErrorBar series takes three y values per point: center, lower and upper.
                ChartMagErrorSeries.Points.AddXY(obs.jd, obs.mag, obs.mag - obs.mag_error, obs.mag + obs.mag_error)
                ChartMagErrorSeries.Points(ChartMagErrorSeries.Points.Count - 1).Color = MagErrorColor
            End If

        Catch ex As Exception
            PhoransothrowError(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same as DataPicture_PSet_RegularLC but with a triangle marker, its border in MarkerColor and
    ''' no size increase for regular points.
    ''' </summary>
    Public Sub DataPicture_PSet_SquareMarkerLC(obs As ObsSet.Observation, MarkerSize As Short, MarkerColor As Color, MagErrorVisible As Boolean, MagErrorColor As Color)
        '
        ' Draws the symbol for an Ensemble star -  for use with APASS, Tycho, Gaia, UCAC4, VSPlot stars - not for use with target star  
        '
        Try
            If HideInactiveData AndAlso Not obs.Active Then Exit Sub
            ChartObsSeries.Points.AddXY(obs.jd, obs.mag)
            ChartObsSeries.Points(ChartObsSeries.Points.Count - 1).MarkerBorderColor = MarkerColor

            If PhotoRT.PM.MainLevel.UseDotSize = True Then
                ChartObsSeries.Points(ChartObsSeries.Points.Count - 1).MarkerSize = PhotoRT.PM.MainLevel.DotSize
            Else
                ChartObsSeries.Points(ChartObsSeries.Points.Count - 1).MarkerSize = MarkerSize
            End If


            If obs.Active Then
                ChartObsSeries.Points(ChartObsSeries.Points.Count - 1).MarkerColor = MarkerColor
            Else
                ChartObsSeries.Points(ChartObsSeries.Points.Count - 1).MarkerColor = Color.White
            End If
            If obs.FainterThan Then
                ChartObsSeries.Points(ChartObsSeries.Points.Count - 1).MarkerSize = MarkerSize + 2
                ChartObsSeries.Points(ChartObsSeries.Points.Count - 1).MarkerStyle = MarkerStyle.Cross
            Else
                ChartObsSeries.Points(ChartObsSeries.Points.Count - 1).MarkerStyle = MarkerStyle.Triangle
            End If
            ChartObsSeries.Points(ChartObsSeries.Points.Count - 1).Tag = BuildMouseLabelTag(obs)


            ' Show magerror if MagError is visible on screen, if the observation is active, and if Mag Error is properly defined
            If MagErrorVisible AndAlso obs.Active AndAlso Not obs.FainterThan AndAlso Math.Abs(obs.mag_error) <> 9.99E+101 Then
                ChartMagErrorSeries.Points.AddXY(obs.jd, obs.mag, obs.mag - obs.mag_error, obs.mag + obs.mag_error)
                ChartMagErrorSeries.Points(ChartMagErrorSeries.Points.Count - 1).Color = MagErrorColor
            End If

        Catch ex As Exception
            PhoransothrowError(ex, False)
        End Try
    End Sub

End Class
