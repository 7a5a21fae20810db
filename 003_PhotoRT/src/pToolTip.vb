' Acts as a tooltip window inside the PhotoRT MDI parent. SetLabel puts the text in Label1 and
' sizes the form to its widest line and line count, showing it off-screen on the first call. pShow
' repaints and raises it, and pHide shrinks it to zero and moves it off-screen instead of hiding
' it. pSetActiveControl records a control that is raised again after the tooltip, so it keeps the
' top place. Option Compare Text makes string tests here, such as the Name check,
' case-insensitive.
Option Compare Text

Public Class pToolTip
    ' This derives from Windows.Forms.Form class
    Private ShowedOnce As Boolean = False
    Private pActiveControl As Form

    Public Sub SetLabel(ByVal mLabel As String)
        Dim NewDimension As Size
        Dim measured As Size = Nothing
        ' Starts below any real width, so even an empty label, which splits into one empty line of
        ' width 0, sets it.
        Dim maxLineWidth As Integer = -1
        Dim lineCount As Integer
        Dim textLines As String()

        NewDimension = Nothing
        Label1.Text = mLabel
        ' Split on vbLf yields one more piece than there are line feeds, so lineCount equals the
        ' number of lines; the width is that of the widest line.
        lineCount = CharCount(mLabel, vbLf) + 1
        textLines = mLabel.Split(vbLf)
        For n = 0 To textLines.Count - 1
            measured = TextRenderer.MeasureText(textLines(n), Label1.Font)
            If measured.Width > maxLineWidth Then maxLineWidth = measured.Width
        Next n
        If Not ShowedOnce Then
            Location = New Point(SX(-300), SY(-300))
            MdiParent = My.Forms.PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
            Show()
            ShowedOnce = True
            If IsSomething(pActiveControl) Then pActiveControl.BringToFront()
        End If

        ' For two lines the height is Label1.Top plus three font heights; the width adds a margin
        ' to the widest measured line.
        NewDimension = New Size(maxLineWidth + SX(10), Label1.Top + Label1.Font.Height * (lineCount + 1))
        Size = NewDimension
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaintBackground(e)
        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(0, 0, ClientSize.Width - 1, ClientSize.Height - 1))
    End Sub

    Public Sub pShow()
        Refresh()
        BringToFront()
        If IsSomething(pActiveControl) Then pActiveControl.BringToFront()
    End Sub

    Public Sub pHide()
        Size = New Size(0, 0)
        Location = New Point(SX(-300), SY(-300))
    End Sub

    Public Sub pSetActiveControl(ByVal mActiveControl As Control, ParentObsWinForm As ObsWindowForm)
        ' Cleared when the control is the same form as ParentObsWinForm, matched by its
        ' ParentObsWin's CreationDateJD and its caption, so nothing is raised over the tooltip.
        If mActiveControl.Name = "ObsWindowForm" Then
            If CType(mActiveControl, ObsWindowForm).ParentObsWin.CreationDateJD = ParentObsWinForm.ParentObsWin.CreationDateJD AndAlso CType(mActiveControl, ObsWindowForm).Text = ParentObsWinForm.Text Then
                pActiveControl = Nothing
            Else
                pActiveControl = mActiveControl
            End If
        Else
            pActiveControl = mActiveControl
        End If
    End Sub

    Private Sub Form_Loading(sender As Object, e As System.EventArgs) Handles Me.Load
        StartPosition = FormStartPosition.Manual
        Location = New Point(-300, -300)
        MdiParent = My.Forms.PhotoRT
    End Sub


    Private Sub Form_Close(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        e.Cancel = False
    End Sub

End Class
