Imports System.Windows.Forms.VisualStyles

''' <summary>
''' A button with a drop-down strip at its right edge, or its left edge under right-to-left.
''' Pressing the strip opens the assigned ContextMenuStrip, and pressing elsewhere raises Click.
''' With ShowSplit off, mouse, focus and key events fall through to the plain Button behavior.
''' </summary>
Public Class DropDownButton
    Inherits Button
    ''' <summary>
    ''' Twice the system 3D border width; it insets the arrow strip from the top and bottom and pads
    ''' the preferred width.
    ''' </summary>
    Private Shared BorderSize As Integer = SystemInformation.Border3DSize.Width * 2
    Public Sub New()
        Me.AutoSize = True
    End Sub


    Private _state As PushButtonState
    Private PushButtonWidth As Integer = SX(14)
    ''' <summary>
    ''' Set when the menu closes because the user pressed the arrow strip, so the mouse-down that
    ''' closed it does not reopen it at once.
    ''' </summary>
    Private skipNextOpen As Boolean = False
    ''' <summary>
    ''' Recomputed on every paint, and mouse tests use the last painted value. It is empty until the
    ''' first paint, so no press counts as a drop-down press before then.
    ''' </summary>
    Private dropDownRectangle As Rectangle = New Rectangle()
    Private _showSplit As Boolean = True

    ''' <summary>Gets or sets a value indicating whether to display the split button portion of the control.</summary>
    ''' <returns>true if the drop-down portion of the button should be displayed; otherwise, false.</returns>
    Public Property ShowSplit As Boolean

        Get
            Return _showSplit
        End Get

        Set(value As Boolean)
            ' The parent layout reruns so that AutoSize picks up the width change from
            ' GetPreferredSize.
            If value = _showSplit Then Return
            _showSplit = value
            Invalidate()
            If Parent IsNot Nothing Then Parent.PerformLayout()
        End Set
    End Property

    ''' <summary>
    ''' Drives how OnPaint draws the button; each change repaints.
    ''' </summary>
    Private Property State As PushButtonState
        Get
            Return _state
        End Get
        Set(value As PushButtonState)
            If value = _state Then Return
            _state = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Retrieves the size of a rectangular area into which a control can be fitted.
    ''' </summary>
    ''' <param name="proposedSize">The custom-sized area for a control.</param>
    ''' <returns>
    ''' An ordered pair of type <see cref="T:System.Drawing.Size" /> representing the width and height of a rectangle.
    ''' </returns>
    Public Overrides Function GetPreferredSize(proposedSize As Size) As Size

        Dim preferredSize As Size = MyBase.GetPreferredSize(proposedSize)
        ' Widens only when the text plus the arrow strip would not fit. With base width 70, text
        ' 60 and strip 14, 74 > 70, so the width grows by 14 plus two BorderSize, e.g. 14 + 8 = 22
        ' when BorderSize is 4.
        If _showSplit AndAlso Not String.IsNullOrEmpty(Text) AndAlso
            TextRenderer.MeasureText(Text, Font).Width + PushButtonWidth > preferredSize.Width Then
            preferredSize += New Size(PushButtonWidth + BorderSize * 2, 0)
        End If

        Return preferredSize
    End Function

    Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
        ' Marks Down as an input key so OnKeyDown receives it instead of the form using it for
        ' focus movement.
        If keyData.Equals(Keys.Down) AndAlso _showSplit Then Return True
        Return MyBase.IsInputKey(keyData)
    End Function

    Protected Overrides Sub OnGotFocus(e As EventArgs)
        If Not _showSplit Then
            MyBase.OnGotFocus(e)
        ElseIf Me.State <> PushButtonState.Pressed AndAlso Me.State <> PushButtonState.Disabled Then
            State = PushButtonState.[Default]
        End If
    End Sub

    Protected Overrides Sub OnLostFocus(e As EventArgs)
        If Not _showSplit Then
            MyBase.OnLostFocus(e)
        ElseIf Me.State <> PushButtonState.Pressed AndAlso Me.State <> PushButtonState.Disabled Then
            State = PushButtonState.Normal
        End If
    End Sub



    Protected Overrides Sub OnKeyDown(kevent As KeyEventArgs)

        If _showSplit Then

            ' Down opens the menu. A bare Space only shows the pressed look here, and the base
            ' Button still processes the key below.
            If kevent.KeyCode = Keys.Down Then
                ShowContextMenuStrip()
            ElseIf kevent.KeyCode = Keys.Space AndAlso kevent.Modifiers = Keys.None Then
                State = PushButtonState.Pressed
            End If
        End If

        MyBase.OnKeyDown(kevent)
    End Sub

    Protected Overrides Sub OnKeyUp(kevent As KeyEventArgs)

        ' Releases the pressed look only if no mouse button is held, so a mouse press in progress
        ' keeps it.
        If kevent.KeyCode = Keys.Space AndAlso Control.MouseButtons = MouseButtons.None Then
            State = PushButtonState.Normal
        End If

        MyBase.OnKeyUp(kevent)
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)

        ' In split mode the base Button is not told about the press; Click is raised by hand in
        ' OnMouseUp instead.
        If Not _showSplit Then
            MyBase.OnMouseDown(e)
        ElseIf dropDownRectangle.Contains(e.Location) Then
            ShowContextMenuStrip()
        Else
            State = PushButtonState.Pressed
        End If

    End Sub

    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)

        If Not _showSplit Then
            MyBase.OnMouseUp(e)
        ElseIf ContextMenuStrip Is Nothing OrElse Not ContextMenuStrip.Visible Then
            SetButtonDrawState()

            ' Bounds is in parent coordinates, hence the conversion through Parent. Click fires
            ' only if the release lands on the button outside the arrow strip.
            If Bounds.Contains(Parent.PointToClient(Cursor.Position)) AndAlso
                Not dropDownRectangle.Contains(e.Location) Then OnClick(New EventArgs())
        End If
    End Sub

    Protected Overrides Sub OnMouseEnter(e As EventArgs)

        If Not ShowSplit Then
            MyBase.OnMouseEnter(e)
        ElseIf Me.State <> PushButtonState.Pressed AndAlso Me.State <> PushButtonState.Disabled Then
            State = PushButtonState.Hot
        End If

    End Sub

    Protected Overrides Sub OnMouseLeave(e As EventArgs)

        If Not ShowSplit Then
            MyBase.OnMouseLeave(e)
        ElseIf Me.State <> PushButtonState.Pressed AndAlso Me.State <> PushButtonState.Disabled Then
            If Focused Then
                State = PushButtonState.Default
            Else
                State = PushButtonState.Normal
            End If
        End If

    End Sub

    Protected Overrides Sub OnPaint(pevent As PaintEventArgs)

        ' The base paints first; in split mode the button face is redrawn over it and the text is
        ' drawn here, in the area beside the strip.
        MyBase.OnPaint(pevent)

        If _showSplit Then

            Dim gfx As Graphics = pevent.Graphics
            Dim clientRect As Rectangle = ClientRectangle ' The bounds within which the control is painted
            Dim internalBorder As Integer = BorderSize

            ' Without visual styles, a default button that is not pressed is drawn one pixel inset
            ' and framed.
            If State <> PushButtonState.Pressed AndAlso IsDefault AndAlso Not Application.RenderWithVisualStyles Then
                Dim fillRect As Rectangle = clientRect
                fillRect.Inflate(-1, -1)
                ButtonRenderer.DrawButton(gfx, fillRect, State)
                gfx.DrawRectangle(SystemPens.WindowFrame, 0, 0, clientRect.Width - 1, clientRect.Height - 1)
            Else
                ButtonRenderer.DrawButton(gfx, clientRect, State)
            End If

            ' Example: a 100 x 30 client, strip 14 and BorderSize 4 give X 85, Y 4, width 14,
            ' height 22.
            dropDownRectangle = New Rectangle(clientRect.Right - PushButtonWidth - 1, BorderSize, PushButtonWidth, clientRect.Height - BorderSize * 2)
            ' Draw the split line, the direction button and the focus rectangle of this drop down button

            'internalBorder is calculated border width.
            'areaL: The internal area to the left of the dropDownRectangle
            Dim areaL As New Rectangle(internalBorder, internalBorder, clientRect.Width - dropDownRectangle.Width - internalBorder, clientRect.Height - internalBorder * 2)
            ' The divider line shows only on hover or press, or always when visual styles are off.
            Dim drawSplit As Boolean = State = PushButtonState.Hot OrElse State = PushButtonState.Pressed OrElse Not Application.RenderWithVisualStyles
            ' Right-to-left mirrors the layout: the strip sits at the left edge and the text area
            ' starts at its right side.
            If RightToLeft = RightToLeft.Yes Then

                dropDownRectangle.X = clientRect.Left + 1
                areaL.X = dropDownRectangle.Right

                If drawSplit Then
                    gfx.DrawLine(SystemPens.ButtonShadow, clientRect.Left + PushButtonWidth, BorderSize, clientRect.Left + PushButtonWidth, clientRect.Bottom - BorderSize)
                    gfx.DrawLine(SystemPens.ButtonFace, clientRect.Left + PushButtonWidth + 1, BorderSize, clientRect.Left + PushButtonWidth + 1, clientRect.Bottom - BorderSize)
                End If
            ElseIf drawSplit Then
                gfx.DrawLine(SystemPens.ButtonShadow, clientRect.Right - PushButtonWidth, BorderSize, clientRect.Right - PushButtonWidth, clientRect.Bottom - BorderSize)
                gfx.DrawLine(SystemPens.ButtonFace, clientRect.Right - PushButtonWidth - 1, BorderSize, clientRect.Right - PushButtonWidth - 1, clientRect.Bottom - BorderSize)
            End If

            ' Arrow centre: with the strip above, 85 + 14/2 = 92 and 4 + 22/2 = 15, giving a
            ' triangle at (90,14), (95,14), (92,17). An odd strip width adds 1 to X.
            Dim arrow As Point = New Point(CInt(dropDownRectangle.Left + dropDownRectangle.Width / 2), CInt(dropDownRectangle.Top + dropDownRectangle.Height / 2))
            arrow.X += dropDownRectangle.Width Mod 2
            Dim arrows As Point() = {
            New Point(arrow.X - 2, arrow.Y - 1),
            New Point(arrow.X + 3, arrow.Y - 1),
            New Point(arrow.X, arrow.Y + 2)}
            gfx.FillPolygon(SystemBrushes.ControlText, arrows)
            Dim flags As New TextFormatFlags()
            flags = TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter

            ' Without mnemonics an ampersand prints literally; with mnemonics but keyboard cues
            ' off, the underline is hidden.
            If Not UseMnemonic Then
                flags = flags Or TextFormatFlags.NoPrefix
            ElseIf Not ShowKeyboardCues Then
                flags = flags Or TextFormatFlags.HidePrefix
            End If

            ' Text is centred in the area beside the strip, not across the whole button, so it
            ' does not run under the arrow.
            If Not String.IsNullOrEmpty(Text) Then TextRenderer.DrawText(gfx, Text, Font, areaL, SystemColors.ControlText, flags)

            ' Draw the focus rectangle
            If State <> PushButtonState.Pressed AndAlso Focused Then ControlPaint.DrawFocusRectangle(gfx, areaL)

        End If
    End Sub

    ''' <summary>
    ''' One call consumes the skip flag. Otherwise the button shows pressed and, if a menu is
    ''' assigned, opens it under the button's left edge.
    ''' </summary>
    Private Sub ShowContextMenuStrip()

        If skipNextOpen Then
            ' we were called because we're closing the context menu strip
            ' when clicking the dropdown button.
            skipNextOpen = False
            Return
        End If

        State = PushButtonState.Pressed

        If IsNothing(ContextMenuStrip) = False Then
            ' The Closing handler is added on each open and removed in ContextMenuStrip_Closing,
            ' so handlers do not pile up.
            AddHandler ContextMenuStrip.Closing, AddressOf ContextMenuStrip_Closing
            ContextMenuStrip.Show(Me, New Point(0, Height), ToolStripDropDownDirection.BelowRight)
        End If
    End Sub

    Private Sub ContextMenuStrip_Closing(sender As Object, e As ToolStripDropDownClosingEventArgs)

        Dim cms As ContextMenuStrip = DirectCast(sender, ContextMenuStrip)
        If cms IsNot Nothing Then RemoveHandler cms.Closing, AddressOf ContextMenuStrip_Closing
        SetButtonDrawState()
        ' When the menu closes from a click elsewhere in the app, a click inside the arrow strip
        ' sets skipNextOpen, so the next ShowContextMenuStrip call returns without opening.
        If e.CloseReason = ToolStripDropDownCloseReason.AppClicked Then skipNextOpen = dropDownRectangle.Contains(PointToClient(Cursor.Position))
    End Sub

    ''' <summary>
    ''' Picks the resting look: Hot with the pointer over the button, else Default if focused, else
    ''' Normal. It needs a Parent for the coordinate conversion.
    ''' </summary>
    Private Sub SetButtonDrawState()
        If Bounds.Contains(Parent.PointToClient(Cursor.Position)) Then
            State = PushButtonState.Hot
        ElseIf Focused Then
            State = PushButtonState.[Default]
        Else
            State = PushButtonState.Normal
        End If
    End Sub

End Class
