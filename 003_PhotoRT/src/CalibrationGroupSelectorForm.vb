' Shows the files in a calibration-group folder and lets the user open or delete one, as a small
' MDI child window of the main PhotoRT form. One of the two Initialize overloads must be called
' after construction. It records either a CalibrateFilesForm or a PhotometryForm as the parent.
' That parent supplies the folder that is listed and receives the chosen file name. Opening a file
' passes its name to the parent and closes the form. Closing, by any route, clears the parent's
' visibility flag and calls PM.WriteMemoryToFile.
Option Compare Text
Imports System.IO

Public Class CalibrationGroupSelectorForm
    Private ParentCalibrateFilesForm As CalibrateFilesForm ' used when called by the CalibrateFilesForm.
    Private ParentPhotometryForm As PhotometryForm ' used when called by the PhotometryForm.
    Private Logger As New Logger

    Private Sub Form_Loading(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Me.StartPosition = FormStartPosition.Manual
            ' Sets the location to the primary screen's width and height, which is its far corner.
            ' Initialize later moves the form beside its parent through
            ' ParentChildWindowPlacement.
            Dim MyLocation As System.Drawing.Point = New Point(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)
            Me.Location = MyLocation
            Me.MdiParent = My.Forms.PhotoRT
            My.Forms.PhotoRT.UpdateMainMenuItemsVisibility()
            ' Hooks Click on the form and on every nested control, so a click anywhere inside the
            ' window brings it to the front.
            HandleClickRecursive(Me)
        Catch ex As Exception
        End Try
    End Sub
    Protected Sub HandleClickRecursive(Container As Control)
        AddHandler Container.Click, AddressOf Control_Click
        For Each ctrl As Control In Container.Controls
            AddHandler ctrl.Click, AddressOf Control_Click
            HandleClickRecursive(ctrl)
        Next
    End Sub
    Private Sub Control_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.BringToFront()

    End Sub
    Private Sub Form_Close(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            Base.WaitCursor(False)
            If IsSomething(ParentPhotometryForm) Then
                ParentPhotometryForm.CalibrationGroupSelectorVisible = False
            Else
                ParentCalibrateFilesForm.CalibrationGroupSelectorVisible = False
            End If

            My.Forms.PhotoRT.PM.WriteMemoryToFile(False)
            CollectMemory()
        Catch ex As Exception
        End Try
    End Sub
    Private Sub Form_Activate(sender As Object, e As EventArgs) Handles MyBase.Activated
        My.Forms.PhotoRT.ExtendedBringToFront(Me)

    End Sub
    Public Function Initialize(mParentCFF As CalibrateFilesForm) As Boolean
        Try
            MdiParent = My.Forms.PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
            Show()
            ' The parent is assigned after Show, so Form_Loading must not depend on it. It is
            ' assigned before PopulateListBox, which reads the parent's folder.
            ParentCalibrateFilesForm = mParentCFF
            ParentCalibrateFilesForm.CalibrationGroupSelectorVisible = True
            Base.ParentChildWindowPlacement(ParentCalibrateFilesForm, Me, eWindowPlacementMethod.cTopRightPlacement)
            ' A missing folder makes GetFiles raise. Initialize then logs the error and returns
            ' False, with the form already shown.
            PopulateListBox()
            Return True
        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, $"CalibrationGroupSelectorForm - Initialize failed: {ex.Message}", Nothing)
            Return False
        End Try
    End Function
    Public Function Initialize(mParentPF As PhotometryForm) As Boolean
        Try
            MdiParent = My.Forms.PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
            Show()
            ParentPhotometryForm = mParentPF
            ParentPhotometryForm.CalibrationGroupSelectorVisible = True
            Base.ParentChildWindowPlacement(ParentPhotometryForm, Me, eWindowPlacementMethod.cTopRightPlacement)
            PopulateListBox()
            BringToFront()
            Return True
        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, $"CalibrationGroupSelectorForm - Initialize failed: {ex.Message}", Nothing)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Lists bare file names from the top level of the folder only. Delete_Btn_Click and the parent
    ''' rebuild full paths from these names and the same folder.
    ''' </summary>
    Private Sub PopulateListBox()
        Dim dir As DirectoryInfo
        If IsSomething(ParentPhotometryForm) Then
            dir = New DirectoryInfo(ParentPhotometryForm.CalibrationGroupFolder)
        Else
            dir = New DirectoryInfo(ParentCalibrateFilesForm.CalibrationGroupFolder)
        End If
        CalibrationGroups_LB.Items.Clear()
        For Each file In dir.GetFiles()
            CalibrationGroups_LB.Items.Add(file.Name)
        Next

    End Sub
    Private Sub Open_Btn_Click(sender As Object, e As EventArgs) Handles Open_Btn.Click
        Try
            OpenSelectedItem()
        Catch ex As Exception
        End Try
    End Sub
    Private Sub OpenSelectedItem()
        ' With no selection, SelectedItem is Nothing and the Trim call raises. Each caller's empty
        ' Catch absorbs this, so the click does nothing.
        Dim CalibrationGroupToLoad As String = CalibrationGroups_LB.SelectedItem
        If CalibrationGroupToLoad.Trim = "" Then
            Exit Sub
        End If
        ' Only one parent is set by Initialize, so checking the calibrate-files parent first gives
        ' the same choice as the photometry-first test in PopulateListBox.
        If IsSomething(ParentCalibrateFilesForm) Then
            ParentCalibrateFilesForm.LoadCalibrationGroupContents(CalibrationGroupToLoad)
        Else
            ParentPhotometryForm.SetCalibrationGroup(CalibrationGroupToLoad)
        End If

        ' Closing runs Form_Close, which clears the parent's visibility flag, and then disposes
        ' this form.
        Close()
    End Sub
    Private Sub Delete_Btn_Click(sender As Object, e As EventArgs) Handles Delete_Btn.Click
        Try
            Dim CalibrationGroupToDelete As String = CalibrationGroups_LB.SelectedItem
            If CalibrationGroupToDelete.Trim = "" Then
                Exit Sub
            End If

            Dim ans As MsgBoxResult
            ans = MsgBox("Do you really want to delete the Calibration group " & CalibrationGroupToDelete & "?", MsgBoxStyle.YesNo, "Confirmation needed")
            If ans = vbYes Then
                If IsSomething(ParentCalibrateFilesForm) Then
                    ' The path is the parent's folder, a backslash, and the listed name. For
                    ' example, folder C:\Cal and entry G1 give C:\Cal\G1.
                    My.Computer.FileSystem.DeleteFile(ParentCalibrateFilesForm.CalibrationGroupFolder & "\" & CalibrationGroupToDelete)
                Else
                    My.Computer.FileSystem.DeleteFile(ParentPhotometryForm.CalibrationGroupFolder & "\" & CalibrationGroupToDelete)
                End If

                ' Rebuilds the list so the deleted entry disappears. If the user answers No, the
                ' list is left untouched.
                PopulateListBox()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub CalibrationGroups_LB_MouseDoubleClick(sender As Object, e As EventArgs) Handles CalibrationGroups_LB.MouseDoubleClick
        Try
            OpenSelectedItem()
        Catch ex As Exception
        End Try
    End Sub
End Class
