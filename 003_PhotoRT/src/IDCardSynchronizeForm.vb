' Rebuilds the in-memory ID card dictionary from the XML files in a chosen sync folder and shows
' progress in an MDI child window. Initialize must run first. It stores the folder and counts the
' XML files to size the progress bar. Start_Btn_Click then clears the dictionary, reads the top
' folder's files as active cards and the Inactives subfolder's files as inactive ones, and saves
' the result. If any step throws, the dictionary is restored from a snapshot taken before
' clearing.
Imports System.IO

Public Class IDCardSynchronizeForm
    ''' <summary>
    ''' Set by Initialize and read by Start_Btn_Click, so Initialize must be called before Start is
    ''' clicked.
    ''' </summary>
    Private SyncFolderPath As String
    ''' <summary>
    ''' Counts XML files in the folder and all of its subfolders; it sizes the progress bar and
    ''' decides whether Start proceeds.
    ''' </summary>
    Private NbrIDCards As Long
    Private mIDCardReader As IDCardReader
    ''' <summary>
    ''' With a value of 1, the counter in Start_Btn_Click reaches this threshold on every file, so
    ''' the bar steps once per card.
    ''' </summary>
    Private Const StepSize As Integer = 1

    Private Sub Form_Loading(sender As Object, e As EventArgs) Handles MyBase.Load
        Try

            ' The form is first placed at the screen's far corner, and ParentChildWindowPlacement
            ' then centres it on PhotoRT; any failure in this setup is swallowed.
            Me.StartPosition = FormStartPosition.Manual
            Dim formLocation As Point = New Point(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)
            Me.Location = formLocation
            Me.MdiParent = PhotoRT
            PhotoRT.UpdateMainMenuItemsVisibility()
            ParentChildWindowPlacement(PhotoRT, Me, eWindowPlacementMethod.cCenteredPlacement)
            HandleClickRecursive(Me)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Recurses through the whole control tree so that a click anywhere on the form brings it to
    ''' the front.
    ''' </summary>
    Protected Sub HandleClickRecursive(Container As System.Windows.Forms.Control)
        AddHandler Container.Click, AddressOf Control_Click
        For Each child_ctl As Control In Container.Controls
            AddHandler child_ctl.Click, AddressOf Control_Click
            HandleClickRecursive(child_ctl)
        Next
    End Sub

    Private Sub Control_Click(sender As Object, e As EventArgs)
        Me.BringToFront()
    End Sub

    Private Sub Form_Close(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            WaitCursor(False)
            ' Tells PhotoRT that this form is no longer shown.
            PhotoRT.mSynchronizeIDCardsFormVisible = False
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Form_Activate(sender As Object, e As EventArgs) Handles MyBase.Activated
        PhotoRT.ExtendedBringToFront(Me)
    End Sub

    Public Sub Initialize(IDcardsSyncFolderLocation As String)
        Me.MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
        SyncFolderPath = IDcardsSyncFolderLocation
        ' The search is recursive, so five top-level files plus two in Inactives give a count of
        ' 7.
        NbrIDCards = Directory.GetFiles(SyncFolderPath, "*.xml", SearchOption.AllDirectories).Count
        ' With zero files the bar is left unconfigured, and Start only shows an error.
        If NbrIDCards > 0 Then
            IDCardsLoader_PB.Minimum = 1
            IDCardsLoader_PB.Maximum = CInt(NbrIDCards)
            LocatedAt_Lbl.Text = "located at: " + SyncFolderPath
            LocatedAt_Lbl.Visible = True
            IDCardsLoader_PB.Step = StepSize
            IDCardsLoader_PB.ForeColor = Color.LimeGreen
        End If
    End Sub
    Private Sub Start_Btn_Click(sender As Object, e As EventArgs) Handles Start_Btn.Click
        ' Copied to a list before clearing so that the catch block can put the previous cards
        ' back.
        Dim savedCards = PhotoRT.mIDCardsMemory.IDCardDict.ToList()
        Try
            If NbrIDCards <= 0 Then
                MsgBox("No ID Cards present in " + SyncFolderPath, vbCritical, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion())
                ' Exit Try leaves the block without running the catch.
                Exit Try
            End If
            WaitCursor(True)
            IDCardsLoader_PB.Visible = True
            Dim stepSizeCntr As Long = 0
            PhotoRT.mIDCardsMemory.IDCardDict.Clear()
            Dim SyncDirInfo As DirectoryInfo = New DirectoryInfo(SyncFolderPath)
            ' Reads only the top folder; the Inactives subfolder is read separately below.
            For Each SyncFile As FileInfo In SyncDirInfo.GetFiles("*.xml")
                mIDCardReader = New IDCardReader
                mIDCardReader.ReadIDCardFromFolder(SyncFile.FullName)
                Dim newIDCardFileName = ConvertToValidFileName(SyncFile.Name, False)
                ' The key is the sanitized file name without its extension; Add throws on a
                ' duplicate key, which triggers the restore.
                PhotoRT.mIDCardsMemory.IDCardDict.Add(RemoveFileExtension(newIDCardFileName), mIDCardReader.IDCardInfo)
                '   Update Progress Bar
                stepSizeCntr += 1
                If stepSizeCntr >= StepSize Then
                    IDCardsLoader_PB.PerformStep()
                    IDCardsLoader_PB.Refresh()
                    stepSizeCntr = 0
                    ' Lets the window repaint between files.
                    Application.DoEvents()  '    Do this at every StepSize
                End If
            Next
            ' stepSizeCntr carries over from the first loop.
            SyncDirInfo = New DirectoryInfo(SyncFolderPath & "\Inactives")
            If SyncDirInfo.Exists Then
            For Each SyncFile As FileInfo In SyncDirInfo.GetFiles("*.xml")
                mIDCardReader = New IDCardReader
                mIDCardReader.ReadIDCardFromFolder(SyncFile.FullName)
                ' Cards found in this subfolder are flagged inactive after they are read.
                mIDCardReader.IDCardInfo.Active = False
                Dim newIDCardFileName = ConvertToValidFileName(SyncFile.Name, False)
                PhotoRT.mIDCardsMemory.IDCardDict.Add(RemoveFileExtension(newIDCardFileName), mIDCardReader.IDCardInfo)
                '   Update Progress Bar
                stepSizeCntr += 1
                If stepSizeCntr >= StepSize Then
                    IDCardsLoader_PB.PerformStep()
                    IDCardsLoader_PB.Refresh()
                    stepSizeCntr = 0
                    Application.DoEvents()  '    Do this at every StepSize
                End If
            Next
            End If
            ' Forces the bar full no matter how many steps actually ran.
            IDCardsLoader_PB.Value = CInt(NbrIDCards)
            IDCardsLoader_PB.Refresh()
            ' Saved only after both folders have loaded; an earlier failure leaves the memory
            ' restored and nothing saved.
            PhotoRT.mIDCardsMemory.SaveToFile()
            WaitCursor(False)
            ' Close runs Form_Close and disposes the form before the confirmation is shown.
            Me.Close()
            MsgBox("Variable Star Database has been synchronized with " + SyncFolderPath, MsgBoxStyle.Information, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion())
        Catch ex As Exception
            WaitCursor(False)
            ' Clearing and then re-adding from the snapshot restores exactly the entries that
            ' existed before Start.
            PhotoRT.mIDCardsMemory.IDCardDict.Clear()
            For Each savedCard In savedCards
                PhotoRT.mIDCardsMemory.IDCardDict.Add(savedCard.Key, savedCard.Value)
            Next
            MsgBox(ex.Message, vbCritical, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion())
        End Try
    End Sub

    Private Sub Cancel_Btn_Click(sender As Object, e As EventArgs) Handles Cancel_Btn.Click
        WaitCursor(False)
        Me.Close()
    End Sub
End Class
