Option Compare Text

Public Class AAVSOReportsConcatenatorForm
    Dim mConcatenator As AAVSOReportConcatenator

    Private Sub Form_Loading(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Position the form and attach it to the MDI parent.
        Try

            ' Moves the form to the far corner of the primary screen, outside the visible area,
            ' until Initialize calls ParentChildWindowPlacement after Show.
            Me.StartPosition = FormStartPosition.Manual
            Dim loc As System.Drawing.Point = New Point
            loc.X = Screen.PrimaryScreen.Bounds.Width
            loc.Y = Screen.PrimaryScreen.Bounds.Height
            Me.Location = loc

            Me.MdiParent = PhotoRT

            ' Catch all clicks in all controls on the form, to bring the form to the front.
            HandleClickRecursive(Me)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Adds Control_Click to the container and to every control beneath it, so a click anywhere in
    ''' the dialog brings it to the front.
    ''' </summary>
    Protected Sub HandleClickRecursive(ByVal Container As Control)
        AddHandler Container.Click, AddressOf Control_Click
        For Each childControl As Control In Container.Controls
            AddHandler childControl.Click, AddressOf Control_Click
            HandleClickRecursive(childControl)
        Next
    End Sub

    Private Sub Control_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Catch mouse clicks on the form, and bring this form to the front.
        Me.BringToFront()
    End Sub

    Private Sub Form_Close(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Form is closing, tidy up.
        Try
            Base.WaitCursor(False)
            ' Clears the flag that Initialize sets, so the main window sees the dialog as closed.
            ' Any exception during tidy-up is ignored.
            PhotoRT.mAAVSOReportsConcatenatorVisible = False
            Call Base.CollectMemory()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Form_Activate(sender As Object, e As EventArgs) Handles MyBase.Activated
        ' Form has become the active form for user interaction. This event occurs when the 
        ' form is loaded and becomes the active form, or when it is reactivated by code or by the user.
        ' An MDI child form is Activated and Deactivate when it is opened or closed, not when the user switches between MDI child forms. 
        ' For example, if the user selects Window from the child form's control menu in the upper-left corner of the form, clicks inside 
        ' another MDI child form, and then reopens the menu, the child's Deactivate event is raised.
        PhotoRT.ExtendedBringToFront(Me)
    End Sub

    Public Function Initialize() As Boolean
        ' Initialise the dialog box.
        Try
            ' Set before Show, and not reset if a later step throws and Initialize returns False.
            Me.MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
            PhotoRT.mAAVSOReportsConcatenatorVisible = True

            Call PhotoRT.WriteStatus(Me, "Choose a folder for concatenating AAVSO Reports. All AAVSO report files within this", False, 1)
            Call PhotoRT.WriteStatusAppend(Me, "folder and its subfolders will be merged into one report file. The combined", False, 1)
            Call PhotoRT.WriteStatusAppend(Me, "report, 'AavsoConcatenatedReport.txt', will be saved in the selected folder.", False, 1)

            ScienceImagesFolder_TB.Text = PhotoRT.PM.MainLevel.LatestOpenPath
            ' Puts the caret on the last character. Math.Max keeps it at 0 for an empty path, for
            ' example a 10-character path gives 9.
            ScienceImagesFolder_TB.SelectionStart = Math.Max(0, ScienceImagesFolder_TB.Text.Length - 1)
            Me.Show()
            Call Base.ParentChildWindowPlacement(PhotoRT, Me, Base.eWindowPlacementMethod.cTopLeftPlacement)
            Initialize = True
        Catch ex As Exception
            Initialize = False
        End Try
    End Function

    Private Sub ScienceFolder_Btn_Click(sender As Object, e As EventArgs) Handles ScienceFolder_Btn.Click
        ' Browse for a folder.
        Try
            Dim ProductFolder As String = Base.MyFolderSelector("Select root folder with AAVSO Report files")
            ' A cancelled or empty selection leaves the previous folder in place.
            If Base.IsSomething(ProductFolder) Then
                ScienceImagesFolder_TB.Text = ProductFolder
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub OK_Btn_Click(sender As Object, e As EventArgs) Handles OK_Btn.Click
        ' OK to apply changes.
        Try
            ' Only an empty path is rejected. The concatenator receives the folder text unchanged.
            If ScienceImagesFolder_TB.Text = "" Then
                MsgBox("No folder selected", , "Phoranso " & Base.ConvertPhoransoProductVersionToAutoUpdaterVersion())
            Else
                ' Each click builds a new concatenator, and the dialog stays open afterwards.
                mConcatenator = New AAVSOReportConcatenator(ScienceImagesFolder_TB.Text, Me)
                mConcatenator.ConcatenateReports()
                Exit Sub
            End If
        Catch ex As Exception
            MsgBox(ex.Message, , "Phoranso " & Base.ConvertPhoransoProductVersionToAutoUpdaterVersion())

        End Try
    End Sub

    Private Sub Cancel_Btn_Click(sender As Object, e As EventArgs) Handles Cancel_Btn.Click
        ' Cancel changes and close form.
        Me.Close()
    End Sub

End Class
