''' <summary>
''' Builds a right-click menu on a ContextMenuStrip, attaches it to the control given at
''' construction, and forwards every item click to that control's PopUpMenuItemHandler. Plain items
''' and separators go straight onto the strip. A submenu is built by calling AddItemWithSubItems,
''' then AddSubItem for each child, then CompleteAddSubItems, which adds it to the strip and lets
''' the next call start a fresh submenu. ParentControl is held as Object, so the ContextMenuStrip
''' assignment and the handler call are late-bound.
''' </summary>
Public Class PopUpMenu
    Dim ParentControl As Object
    Public SelectedItem As String

    Dim WithEvents mCMS As New ContextMenuStrip
    Private FirstTimeCall As Boolean = True
    Dim SubMenuTSMI As ToolStripMenuItem

    Public Sub New(ByVal mParentControl As Object)
        ParentControl = mParentControl
        ParentControl.ContextMenuStrip = mCMS
    End Sub

    Public Sub AddItem(ByVal ItemName As String, Optional ByVal IsEnabled As Boolean = True)
        Dim TSMI As New ToolStripMenuItem
        TSMI.Text = ItemName
        TSMI.Enabled = IsEnabled
        AddHandler TSMI.Click, AddressOf MenuItem_Clicked
        mCMS.Items.Add(TSMI)
    End Sub

    ''' <summary>
    ''' A new submenu item is created only on the first call after CompleteAddSubItems; a second
    ''' call before then renames the same item.
    ''' </summary>
    Public Sub AddItemWithSubItems(ByVal ItemName As String, Optional ByVal IsEnabled As Boolean = True)
        If FirstTimeCall Then
            SubMenuTSMI = New ToolStripMenuItem
            FirstTimeCall = False
        End If

        SubMenuTSMI.Text = ItemName
        SubMenuTSMI.Enabled = IsEnabled

    End Sub

    ''' <summary>
    ''' AddItemWithSubItems must have run first, or SubMenuTSMI is Nothing.
    ''' </summary>
    Public Sub AddSubItem(ByVal ItemName As String, Optional ByVal IsEnabled As Boolean = True)
        Dim SubItem As New ToolStripMenuItem
        SubItem.Text = ItemName
        SubItem.Enabled = IsEnabled
        AddHandler SubItem.Click, AddressOf MenuItem_Clicked
        SubMenuTSMI.DropDownItems.Add(SubItem)
    End Sub

    Public Sub CompleteAddSubItems()
        mCMS.Items.Add(SubMenuTSMI)
        FirstTimeCall = True
    End Sub

    Public Sub AddSeparator()
        Dim TSS As New ToolStripSeparator
        mCMS.Items.Add(TSS)
    End Sub

    ''' <summary>
    ''' The parent's handler receives the clicked ToolStripMenuItem as sender, and any exception it
    ''' raises is shown in a message box.
    ''' </summary>
    Private Sub MenuItem_Clicked(sender As Object, e As EventArgs)
        Try
            If TypeOf ParentControl Is IDCardForm Then
                ParentControl = DirectCast(ParentControl, IDCardForm)
            ElseIf TypeOf ParentControl Is FitsViewer Then
                ParentControl = DirectCast(ParentControl, FitsViewer)
            ElseIf TypeOf ParentControl Is ImageMathForm Then
                ParentControl = DirectCast(ParentControl, ImageMathForm)
            Else
                MsgBox("Unrecognised form in MenuItem_Clicked", MsgBoxStyle.Exclamation, "Programming error")
            End If
            ParentControl.PopUpMenuItemHandler(sender)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Menu error")
        End Try
    End Sub

    Public Sub SelectItem()
        mCMS.Show(Cursor.Position)
    End Sub

    Public Sub Delete()
        Try
            mCMS.Dispose()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' A close caused by a focus change is left alone. Any other close that is not an item click
    ''' disposes the strip and cancels the close.
    ''' </summary>
    Private Sub mCMS_Closing(sender As Object, e As ToolStripDropDownClosingEventArgs) Handles mCMS.Closing
        Try
            If e.CloseReason = ToolStripDropDownCloseReason.AppFocusChange Then
                Return
            End If

            If e.CloseReason <> ToolStripDropDownCloseReason.ItemClicked Then
                mCMS.Dispose()
                e.Cancel = True
            End If
        Catch ex As Exception
        End Try
    End Sub


End Class
