' Gives a dialog that deletes every subfolder whose path contains a 'Memory' segment beneath a
' chosen Science images folder. Initialize must be called to attach it to the PhotoRT main window,
' set PhotoRT's visibility flag, write instructions to the status area, prefill the folder and
' show it. The Clean button walks the folder tree, deletes the matches and reports how many it
' removed. Closing the form clears the flag and calls CollectMemory.
Option Compare Text

Imports System.IO
Imports System.ComponentModel

Public Class CleanPhotometryMemoryForm

    Private MemoryFolder As String

    Sub New()
        InitializeComponent()
    End Sub

    Private Sub Form_Loading(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Me.StartPosition = FormStartPosition.Manual
            ' The top-left corner is put at the primary screen's full width and height, so the
            ' form starts at its bottom-right edge.
            Dim TempLocation As New Point(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)
            Me.Location = TempLocation
            Me.MdiParent = PhotoRT
            HandleClickRecursive(Me)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Hooks every nested control's Click, so a click anywhere on the form raises it above the
    ''' other windows.
    ''' </summary>
    Protected Sub HandleClickRecursive(ByVal Container As Control)
        AddHandler Container.Click, AddressOf Control_Click
        For Each subC As Control In Container.Controls
            AddHandler subC.Click, AddressOf Control_Click
            HandleClickRecursive(subC)
        Next
    End Sub

    Private Sub Control_Click(sender As Object, e As EventArgs)
        Me.BringToFront()
    End Sub

    Private Sub Form_Close(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            WaitCursor(False)
            ' Cleared so the main window no longer treats this dialog as open.
            PhotoRT.CleanPhotometryMemoryFormVisible = False
            ' This runs on every close path, including after a successful clean and after Cancel.
            CollectMemory()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Form_Activate(sender As Object, e As EventArgs) Handles Me.Activated
        PhotoRT.ExtendedBringToFront(Me)
    End Sub

    Public Function Initialize() As Boolean
        Try
            Me.MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
            PhotoRT.CleanPhotometryMemoryFormVisible = True

            PhotoRT.WriteStatus(Me, "Phoranso stores its Photometric memory in subfolders with the name 'Memory'.", False, 1)
            PhotoRT.WriteStatusAppend(Me, "Select a folder with Science images, then press Clean and Phoranso will erase all ", False, 1)
            PhotoRT.WriteStatusAppend(Me, "of its Memory subfolders. Next time you launch a Photometry operation", False, 1)
            PhotoRT.WriteStatusAppend(Me, "all Science images will go through a new solving and photometric processing.", False, 1)


            ' The last path opened in the main level is offered as the default.
            ScienceImagesFolder_TB.Text = PhotoRT.PM.MainLevel.LatestOpenPath
            If ScienceImagesFolder_TB.Text.Length > 0 Then
                ScienceImagesFolder_TB.SelectionStart = ScienceImagesFolder_TB.Text.Length - 1
            End If

            Me.Show()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    Private Sub ScienceFolder_Btn_Click(sender As Object, e As EventArgs) Handles ScienceFolder_Btn.Click
        Try
            Dim TempFilename As String = MyFolderSelector("Select Science images folder")
            If IsSomething(TempFilename) Then
                ScienceImagesFolder_TB.Text = TempFilename
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub OK_Btn_Click(sender As Object, e As EventArgs) Handles OK_Btn.Click
        Try
            If ScienceImagesFolder_TB.Text = "" Then
                MsgBox("No Photometric memory found", vbOKOnly, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
            Else
                ' The whole tree is copied into a list before any deletion, so removing folders
                ' cannot disturb an enumeration that is still running. A missing folder throws
                ' here, and the outer catch ends the click with no message.
                Dim subDirectories As List(Of String) = New List(Of String)(Directory.EnumerateDirectories(ScienceImagesFolder_TB.Text, "*", SearchOption.AllDirectories))
                Dim NumErased As Integer = 0
                For Each subD As String In subDirectories
                    Try
                        ' Any path segment that starts with "Memory" matches, including folders
                        ' inside a Memory folder. If such a folder was already removed with its
                        ' parent, Delete throws and the inner catch skips it, so it is not
                        ' counted.
                        If subD.Contains(Path.DirectorySeparatorChar & "Memory") Then
                            Directory.Delete(subD, True)
                            NumErased += 1
                        End If
                    Catch ex As Exception

                    End Try
                Next
                If (NumErased > 0) Then
                    MsgBox(NumErased.ToString & " Memory folders erased", vbOKOnly, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                Else
                    MsgBox("No Photometric memory found", vbOKOnly, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                End If
                ' Reached only after a scan; an empty path keeps the dialog open.
                Me.Close()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Cancel_Btn_Click(sender As Object, e As EventArgs) Handles Cancel_Btn.Click
        Me.Close()
    End Sub

End Class
