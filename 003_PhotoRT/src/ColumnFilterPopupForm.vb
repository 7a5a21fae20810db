Option Compare Text

Imports System.Windows.Forms

Public Class ColumnFilterPopupForm
    Inherits Form

    ' === Public properties ===
    Public Property SelectedValues As New List(Of String)
    Public Property AvailableValues As List(Of String)
    ''' <summary>
    ''' Apply reports its choice only through this event; SelectedValues keeps the list passed to
    ''' the constructor.
    ''' </summary>
    Public Event FilterApplied As EventHandler(Of FilterAppliedEventArgs)
    Public Property ColumnName As String

    ' === Controls ===
    Private checkBoxes As New List(Of CheckBox)
    ''' <summary>
    ''' Setting this in the constructor raises CheckedChanged before any value checkbox exists, so
    ''' nothing changes.
    ''' </summary>
    Private WithEvents cbSelectAll As New CheckBox() With {.Text = "(Select All)", .AutoSize = False, .Width = 180, .Height = 22, .TextAlign = ContentAlignment.MiddleLeft, .Margin = New Padding(4), .Checked = True}
    Private WithEvents btnApply As New Button() With {.Text = "Apply", .Dock = DockStyle.Bottom}
    Private closerFilter As ClickOutsideCloser
    Private panelContent As FlowLayoutPanel


    Private isUpdatingCheckboxes As Boolean = False


    ' === Constructor ===
    Public Sub New(values As List(Of String), selected As List(Of String))
        AvailableValues = values
        ' Neither list may be Nothing. An empty selected list means no filter, so every box starts
        ' checked.
        SelectedValues = selected

        ' === Form setup ===
        Me.FormBorderStyle = FormBorderStyle.None
        ' Leaves a one-pixel strip so docked children do not cover the border drawn in OnPaint.
        Me.Padding = New Padding(1)
        Me.ShowInTaskbar = False
        Me.TopMost = True
        Me.StartPosition = FormStartPosition.Manual
        Me.Width = 200
        Me.Height = 300

        ' === Inner scrollable panel ===
        Dim scrollPanel As New Panel() With {.Dock = DockStyle.Fill, .AutoScroll = True}
        Me.Controls.Add(scrollPanel)

        ' === Content panel with automatic layout ===
        panelContent = New FlowLayoutPanel() With {
            .Dock = DockStyle.Top,
            .AutoSize = True,
            .AutoSizeMode = AutoSizeMode.GrowAndShrink,
            .FlowDirection = FlowDirection.TopDown,
            .WrapContents = False
        }
        scrollPanel.Controls.Add(panelContent)
        ' === Checkbox logic === 
        ' Set "Select All" to checked if all are selected
        Dim allSelected = (selected.Count = 0) OrElse AvailableValues.All(Function(v) selected.Contains(v))

        ' === Add the "(Select All)" checkbox first ===
        cbSelectAll.Checked = allSelected

        ' === Add (Select All) checkbox layout ===
        panelContent.Controls.Add(cbSelectAll)

        ' === Add scrollable checkboxes ===
        For Each val As String In AvailableValues
            ' Under Option Compare Text, Nothing and empty strings both equal "", so blank values
            ' get no checkbox.
            If val <> "" Then
                Dim cb As New CheckBox()
                cb.Text = val
                ' Set checked state based on selected values OR Select All state
                cb.Checked = allSelected OrElse selected.Contains(val)
                cb.AutoSize = True
                With cb
                    ' Attached after Checked is set, so the initial state does not run
                    ' UpdateSelectAllCheckBox.
                    AddHandler cb.CheckedChanged, AddressOf ValueCheckbox_CheckedChanged
                End With
                checkBoxes.Add(cb)
                panelContent.Controls.Add(cb)
            End If
        Next

        ' === Add content panel to scroll panel ===
        scrollPanel.Controls.Add(panelContent)

        ' === Apply button ===
        Me.Controls.Add(btnApply)

    End Sub

    ' === Add custom border ===
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        ControlPaint.DrawBorder(e.Graphics, Me.ClientRectangle, Color.DarkGray, ButtonBorderStyle.Solid)
    End Sub

    ' === Close when focus changes ===
    Protected Overrides Sub WndProc(ByRef m As Message)
        ' &H6 is WM_ACTIVATE; a WParam of 0 is WA_INACTIVE, sent when another window takes
        ' activation.
        If m.Msg = &H6 AndAlso m.WParam.ToInt32() = 0 Then
            Me.Close() ' close when user clicks elsewhere
        End If
        MyBase.WndProc(m)
    End Sub

    Protected Overrides Sub OnDeactivate(e As EventArgs)
        MyBase.OnDeactivate(e)
        Me.Close()
    End Sub

    ' === Helper to update Select All checkbox state based on individual ones ===
    Private Sub UpdateSelectAllCheckBox()
        ' Stops cbSelectAll_CheckedChanged from echoing back: going from Unchecked to
        ' Indeterminate raises CheckedChanged, and the handler would untick every box.
        isUpdatingCheckboxes = True

        ' With no value checkboxes both tests are True, and Checked wins.
        Dim allChecked = checkBoxes.All(Function(cb) cb.Checked)
        Dim allUnchecked = checkBoxes.All(Function(cb) Not cb.Checked)

        If allChecked Then
            cbSelectAll.CheckState = CheckState.Checked
        ElseIf allUnchecked Then
            cbSelectAll.CheckState = CheckState.Unchecked
        Else
            cbSelectAll.CheckState = CheckState.Indeterminate
        End If

        isUpdatingCheckboxes = False
    End Sub

    ' === Handler for Select All checkbox ===
    Private Sub cbSelectAll_CheckedChanged(sender As Object, e As EventArgs) Handles cbSelectAll.CheckedChanged
        If isUpdatingCheckboxes Then Exit Sub

        isUpdatingCheckboxes = True
        Try
            ' Only a full Checked state ticks the boxes; Indeterminate counts as unchecked.
            Dim state As Boolean = (cbSelectAll.CheckState = CheckState.Checked)

            For Each cb As CheckBox In checkBoxes
                cb.Checked = state
            Next
        Finally
            isUpdatingCheckboxes = False
        End Try
    End Sub

    ' === Apply button handler ===
    Private Sub btnApply_Click(sender As Object, e As EventArgs) Handles btnApply.Click
        Dim selected = checkBoxes.Where(Function(cb) cb.Checked) _
                             .Select(Function(cb) cb.Text) _
                             .ToList()

        Dim isAllSelected As Boolean = (selected.Count = checkBoxes.Count)

        ' The Apply button click handler is what generates the FilterAppliedEvent.
        RaiseEvent FilterApplied(Me, New FilterAppliedEventArgs With {
        .ColumnName = Me.ColumnName,
        .SelectedValues = selected,
        .IsSelectAll = isAllSelected
    })

        Me.Close()
    End Sub

    ' === Updates the Select All checkbox when a value checkbox changes ===
    Private Sub ValueCheckbox_CheckedChanged(sender As Object, e As EventArgs)
        If isUpdatingCheckboxes Then Exit Sub
        UpdateSelectAllCheckBox()
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        closerFilter = New ClickOutsideCloser(Me)
        Application.AddMessageFilter(closerFilter)
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        If closerFilter IsNot Nothing Then
            ' The filter holds this form; removing it on close lets the form be released.
            Application.RemoveMessageFilter(closerFilter)
        End If
    End Sub

    ' === Modify the ShowWithoutActivation property if needed.
    Protected Overrides ReadOnly Property ShowWithoutActivation As Boolean
        Get
            ' The popup opens without taking focus; until it is activated, outside clicks are
            ' caught by ClickOutsideCloser rather than deactivation.
            Return True
        End Get
    End Property

    ' Property to check if all items are selected
    Public ReadOnly Property IsSelectAllChecked As Boolean
        Get
            ' Checked is also True in the Indeterminate state, so only a full Checked state counts.
            Return cbSelectAll.CheckState = CheckState.Checked
        End Get
    End Property

End Class

Public Class ClickOutsideCloser
    Implements System.Windows.Forms.IMessageFilter

    Private ReadOnly popupForm As Form

    Public Sub New(form As Form)
        popupForm = form
    End Sub

    Public Function PreFilterMessage(ByRef m As System.Windows.Forms.Message) As Boolean Implements System.Windows.Forms.IMessageFilter.PreFilterMessage
        If m.Msg = &H201 OrElse m.Msg = &H204 Then ' WM_LBUTTONDOWN or WM_RBUTTONDOWN
            ' Uses the current cursor in screen coordinates, matching Bounds, rather than the
            ' message's client-relative position.
            Dim screenPt = Control.MousePosition
            Dim popupRect = popupForm.Bounds

            If Not popupRect.Contains(screenPt) Then
                popupForm.Close()
            End If
        End If

        ' False lets the click still reach its target window.
        Return False
    End Function
End Class

Public Class FilterAppliedEventArgs
    Inherits EventArgs

    Public Property ColumnName As String
    Public Property SelectedValues As List(Of String)
    Public Property IsSelectAll As Boolean
End Class
