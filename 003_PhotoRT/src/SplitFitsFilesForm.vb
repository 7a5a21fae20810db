' Lets the user pick a folder of color FITS images and three destination folders, then splits each
' .fit, .fts and .fits file in that folder into red, green and blue channel files through
' FitsColorConverter. Folder choices and the Bayer method are written to
' PhotoRT.PM.SplitFitsFilesForm and saved with WriteMemoryToFile as soon as they change, and the
' Split button reads the method back from there rather than from the radio buttons. Initialize
' must be called to show the form: it makes the form an MDI child of PhotoRT, shows it (which runs
' the Load handler), places the window and fills the controls from the saved settings. During a
' split the loop pumps messages with Application.DoEvents so the Abort button can set
' StopSplitting, which the loop checks after each file. Option Compare Text makes the = string
' tests in this file case-insensitive.
Option Compare Text
Public Class SplitFitsFilesForm
    ' Split color FITS files into three images based on the RGB channels or RGGB Bayer mask.

    Private FormIsLoading As Boolean = False
    ''' <summary>
    ''' Set only by the Abort button and read once per file in the split loop; Split_Btn_Click
    ''' resets it to False before each run, so an earlier abort does not stop the next one.
    ''' </summary>
    Private StopSplitting As Boolean = False

    Private Sub Form_Loading(sender As Object, e As EventArgs) Handles Me.Load
        ' PURPOSE: Initialize form

        Try
            ' Manual positioning with the top-left corner at the primary screen's full width and
            ' height parks the window in the far corner while it is built; Initialize moves it
            ' with ParentChildWindowPlacement once Show returns. Any exception in these steps is
            ' swallowed, so the form still loads.
            Me.StartPosition = FormStartPosition.Manual
            Dim FormPosition As Point
            FormPosition.X = Screen.PrimaryScreen.Bounds.Width
            FormPosition.Y = Screen.PrimaryScreen.Bounds.Height
            Me.Location = FormPosition

            Me.MdiParent = PhotoRT

            PhotoRT.UpdateMainMenuItemsVisibility()

            ' In the current application, all buttons are inside group boxes. When a button is pressed, the form does not regain focus. To 
            ' solve this problem add a click event to all controls on this form
            HandleClickRecursive(Me)

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Walks the control tree depth first: the container and each direct child get Control_Click
    ''' attached, then each child is treated as a container, so controls nested in group boxes at
    ''' any depth are reached.
    ''' </summary>
    Protected Sub HandleClickRecursive(Container As Control)
        ' PURPOSE: A click inside a groupbox does not set focus to the parent window. This procedure will iterate recursively through all Container
        ' controls and add a _Click event handler 

        AddHandler Container.Click, AddressOf Control_Click
        For Each ctl As Control In Container.Controls
            AddHandler ctl.Click, AddressOf Control_Click
            HandleClickRecursive(ctl)
        Next

    End Sub

    Private Sub Control_Click(sender As Object, e As System.EventArgs)
        ' Raises this form whichever wired control received the click.
        Me.BringToFront()
    End Sub

    ''' <summary>
    ''' Resets the cursor in case a split left it busy, clears PhotoRT's visibility flag, saves
    ''' settings and frees memory; exceptions are swallowed and e.Cancel is not set, so this handler
    ''' does not block closing.
    ''' </summary>
    Private Sub Form_Close(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        Try
            ' Restore mouse pointer to default
            WaitCursor(False)

            ' Initialize sets this flag True again after Show.
            PhotoRT.mSplitFitsFilesFormVisible = False

            PhotoRT.PM.WriteMemoryToFile(False)

            ' Clean memory footprint
            CollectMemory()

        Catch ex As Exception
        End Try

    End Sub

    Private Sub Form_Activate(sender As Object, e As System.EventArgs) Handles Me.Activated
        PhotoRT.ExtendedBringToFront(Me)
    End Sub

    ''' <summary>
    ''' Returns True when every step succeeds and False if any step throws; FormIsLoading is reset
    ''' on both paths so the radio-button handlers are not left returning early.
    ''' </summary>
    Public Function Initialize() As Boolean
        ' PURPOSE: Initialize user dialog 
        Try
            ' While FormIsLoading is True the three radio-button handlers return at once without
            ' writing to PhotoRT.PM.
            FormIsLoading = True

            Me.MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
            Me.Show()
            PhotoRT.mSplitFitsFilesFormVisible = True

            ' Runs after Show, so it replaces the far-corner location set in the Load handler.
            ParentChildWindowPlacement(PhotoRT, Me, eWindowPlacementMethod.cTopLeftPlacement)

            Split_SourceFolder_TB.Text = PhotoRT.PM.SplitFitsFilesForm.SplitSourceFolder
            Split_DestinationFolderTB_TB.Text = PhotoRT.PM.SplitFitsFilesForm.SplitDestinationFolderTB
            Split_DestinationFolderTG_TB.Text = PhotoRT.PM.SplitFitsFilesForm.SplitDestinationFolderTG
            Split_DestinationFolderTR_TB.Text = PhotoRT.PM.SplitFitsFilesForm.SplitDestinationFolderTR

            FormIsLoading = False

            ' These assignments come after FormIsLoading is cleared, so the CheckedChanged
            ' handlers run for them and write the method flags back to PhotoRT.PM and save.
            BayerBinning_RB.Checked = PhotoRT.PM.SplitFitsFilesForm.BayerBinningChecked
            BayerSpreading_RB.Checked = PhotoRT.PM.SplitFitsFilesForm.BayerSpreadingChecked
            BilinearDemosaicing_RB.Checked = PhotoRT.PM.SplitFitsFilesForm.BilinearDemosaicingChecked

            Return True
        Catch ex As Exception
            FormIsLoading = False
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Checks the folders in the order source, red, green, blue and stops at the first empty box
    ''' with a message; a named folder that does not exist is created, so a new source folder simply
    ''' yields zero files. Then it saves the destinations, splits each file and reports the outcome.
    ''' </summary>
    Private Sub Split_Btn_Click(sender As Object, e As EventArgs) Handles Split_Btn.Click
        If Split_SourceFolder_TB.Text = "" Then
            MsgBox("You have to select a source folder with True color or Bayer pattern images before pressing the Split button")
            Exit Sub
        End If
        If Not IO.Directory.Exists(Split_SourceFolder_TB.Text) Then
            IO.Directory.CreateDirectory(Split_SourceFolder_TB.Text)
        End If

        If Split_DestinationFolderTR_TB.Text = "" Then
            MsgBox("You have to select a destination folder to store the red channel images before pressing the Split button")
            Exit Sub
        End If
        If Not IO.Directory.Exists(Split_DestinationFolderTR_TB.Text) Then
            IO.Directory.CreateDirectory(Split_DestinationFolderTR_TB.Text)
        End If
        If Split_DestinationFolderTG_TB.Text = "" Then
            MsgBox("You have to select a destination folder to store the green channel images before pressing the Split button")
            Exit Sub
        End If
        If Not IO.Directory.Exists(Split_DestinationFolderTG_TB.Text) Then
            IO.Directory.CreateDirectory(Split_DestinationFolderTG_TB.Text)
        End If

        If Split_DestinationFolderTB_TB.Text = "" Then
            MsgBox("You have to select a destination folder to store the blue channel images before pressing the Split button")
            Exit Sub
        End If
        If Not IO.Directory.Exists(Split_DestinationFolderTB_TB.Text) Then
            IO.Directory.CreateDirectory(Split_DestinationFolderTB_TB.Text)
        End If

        Try
            ' Destinations are saved before the run starts, so they persist even if splitting
            ' fails partway.
            PhotoRT.PM.SplitFitsFilesForm.SplitDestinationFolderTR = Split_DestinationFolderTR_TB.Text
            PhotoRT.PM.SplitFitsFilesForm.SplitDestinationFolderTG = Split_DestinationFolderTG_TB.Text
            PhotoRT.PM.SplitFitsFilesForm.SplitDestinationFolderTB = Split_DestinationFolderTB_TB.Text
            PhotoRT.PM.WriteMemoryToFile(False)

            ' Minimum and starting Value are 1 and each file adds one step, so Maximum is the file
            ' count plus one: for 3 files the bar moves 1, 2, 3, 4 and ends full; with no files
            ' Maximum equals Minimum at 1.
            Split_PB.Minimum = 1
            Split_PB.Visible = True
            Split_PB.Step = 1
            Split_PB.ForeColor = Color.LimeGreen
            Split_PB.Value = 1

            ' Initialize progress bar
            Dim FitsFiles = System.IO.Directory.EnumerateFiles(Split_SourceFolder_TB.Text, "*.fit").Concat(
                            System.IO.Directory.EnumerateFiles(Split_SourceFolder_TB.Text, "*.fts")).Concat(
                            System.IO.Directory.EnumerateFiles(Split_SourceFolder_TB.Text, "*.fits")).Distinct

            ' FitsFiles is a deferred LINQ query, so Count here, the loop and the final message
            ' each enumerate the folder anew. On Windows a three-character extension pattern such
            ' as *.fit also matches .fits files, so one path can come from two patterns; Distinct
            ' drops the repeat.
            Split_PB.Maximum = FitsFiles.Count + 1
            Split_PB.Show()

            StopSplitting = False

            Dim FailureCount As Integer = 0
            ' The log sits in the source folder, is handed to every SplitColorFitsFile call, and
            ' is named in the final message when any file fails.
            Dim LogFileName As String = Split_SourceFolder_TB.Text & "\" & "SplitLogFile.txt"

            Try
                ' Deleted so the log starts fresh for this run; a failing delete is ignored and
                ' the split continues.
                IO.File.Delete(LogFileName)
            Catch ex As Exception
            End Try

            WaitCursor(True)

            For Each FileName In FitsFiles
                ' A new converter is built for each file and given SplitMinor_PB, while Split_PB
                ' counts whole files.
                Dim FitsColorConverter As New FitsColorConverter(FileName, SplitMinor_PB)

                Dim BayerInterpolation As String
                ' The method string comes from the saved flags, not the radio buttons: binning
                ' wins over spreading, and bilinear demosaicing is the fallback when neither flag
                ' is set.
                If PhotoRT.PM.SplitFitsFilesForm.BayerBinningChecked Then
                    BayerInterpolation = "Bayer Binning"
                ElseIf PhotoRT.PM.SplitFitsFilesForm.BayerSpreadingChecked Then
                    BayerInterpolation = "Bayer Spreading"
                Else
                    BayerInterpolation = "Bilinear Demosaicing"
                End If

                ' A False return counts as one failure and the loop continues with the next file.
                If Not FitsColorConverter.SplitColorFitsFile(Split_DestinationFolderTR_TB.Text, Split_DestinationFolderTG_TB.Text, Split_DestinationFolderTB_TB.Text, BayerInterpolation, LogFileName) Then
                    FailureCount += 1
                End If

                Split_PB.PerformStep()
                Split_PB.Refresh()
                ' DoEvents lets the Abort click and repaints run between files; without it
                ' StopSplitting could not change until the loop had ended.
                Application.DoEvents()

                ' Checked only after a file is finished, so an abort does not interrupt a file
                ' midway.
                If StopSplitting Then
                    Exit For
                End If
            Next

            Split_PB.Hide()
            WaitCursor(False)

            ' An aborted run shows only the abort message, without the file or failure counts.
            If StopSplitting Then
                MsgBox("Splitting of color FITS images aborted")
                Exit Sub
            End If

            If FailureCount > 0 Then
                ' The reported count is the number of matching files found, not the number split
                ' successfully; failures are given separately.
                MsgBox("Split of " & FitsFiles.Count.ToString & " files completed, with " & FailureCount.ToString & " failures. For failure info, see " & LogFileName)
            Else
                MsgBox("Split of " & FitsFiles.Count.ToString & " files completed")

            End If

        Catch ex As Exception
            ' An exception in setup or in the loop ends the run; the bar is hidden and the cursor
            ' reset before the message, as on the normal path.
            Split_PB.Hide()
            WaitCursor(False)
            MsgBox("Splitting of color FITS images failed: " & ex.Message)
        End Try

    End Sub

    Private Sub Split_SourceFolder_Btn_Click(sender As Object, e As EventArgs) Handles Split_SourceFolder_Btn.Click

        Try
            ' Whatever MyFolderSelector returns goes straight into the text box and the saved
            ' settings; exceptions are ignored.
            Split_SourceFolder_TB.Text = MyFolderSelector("Select folder with Color FITS images to be split")
            PhotoRT.PM.SplitFitsFilesForm.SplitSourceFolder = Split_SourceFolder_TB.Text
            PhotoRT.PM.WriteMemoryToFile(False)

        Catch ex As Exception

        End Try
    End Sub

    Private Sub Split_DestinationFolderTR_Btn_Click(sender As Object, e As EventArgs) Handles Split_DestinationFolderTR_Btn.Click
        Try
            Split_DestinationFolderTR_TB.Text = MyFolderSelector("Select destination folder to store R channel FITS images")
            PhotoRT.PM.SplitFitsFilesForm.SplitDestinationFolderTR = Split_DestinationFolderTR_TB.Text

            ' If a similar destination folder name has been selected do not overwrite it if the name is correct. But if not fill out with suggestions
            If Split_DestinationFolderTG_TB.Text = "" Then
                ' Only empty boxes are filled, from the red folder's end name: Red suggests Green
                ' and Blue, TR suggests TG and TB. For example, with an end name of Red and an
                ' empty green box, the green box becomes ExtractPathFromFileName of the red path
                ' followed by \Green. Existing entries stay untouched, and the comparison is
                ' case-insensitive under Option Compare Text.
                If GetEndFolder(Split_DestinationFolderTR_TB.Text).ToUpper = "RED" Then
                    Split_DestinationFolderTG_TB.Text = ExtractPathFromFileName(Split_DestinationFolderTR_TB.Text) & "\Green"
                    PhotoRT.PM.SplitFitsFilesForm.SplitDestinationFolderTG = Split_DestinationFolderTG_TB.Text
                End If
                If GetEndFolder(Split_DestinationFolderTR_TB.Text).ToUpper = "TR" Then
                    Split_DestinationFolderTG_TB.Text = ExtractPathFromFileName(Split_DestinationFolderTR_TB.Text) & "\TG"
                    PhotoRT.PM.SplitFitsFilesForm.SplitDestinationFolderTG = Split_DestinationFolderTG_TB.Text
                End If
            End If

            If Split_DestinationFolderTB_TB.Text = "" Then
                If GetEndFolder(Split_DestinationFolderTR_TB.Text).ToUpper = "RED" Then
                    Split_DestinationFolderTB_TB.Text = ExtractPathFromFileName(Split_DestinationFolderTR_TB.Text) & "\Blue"
                    PhotoRT.PM.SplitFitsFilesForm.SplitDestinationFolderTB = Split_DestinationFolderTB_TB.Text
                End If
                If GetEndFolder(Split_DestinationFolderTR_TB.Text).ToUpper = "TR" Then
                    Split_DestinationFolderTB_TB.Text = ExtractPathFromFileName(Split_DestinationFolderTR_TB.Text) & "\TB"
                    PhotoRT.PM.SplitFitsFilesForm.SplitDestinationFolderTB = Split_DestinationFolderTB_TB.Text
                End If
            End If

            ' Saved once after the suggestions, so every folder filled above persists together.
            PhotoRT.PM.WriteMemoryToFile(False)

        Catch ex As Exception

        End Try
    End Sub

    Private Sub Split_DestinationFolderTG_Btn_Click(sender As Object, e As EventArgs) Handles Split_DestinationFolderTG_Btn.Click
        Try
            Split_DestinationFolderTG_TB.Text = MyFolderSelector("Select destination folder to store G channel FITS images")
            PhotoRT.PM.SplitFitsFilesForm.SplitDestinationFolderTG = Split_DestinationFolderTG_TB.Text

            ' If a similar destination folder name has been selected do not overwrite it if the name is correct. But if not fill out with suggestions
            If Split_DestinationFolderTR_TB.Text = "" Then
                ' Same scheme with green as the anchor: an end name of Green suggests Red and
                ' Blue, TG suggests TR and TB, and only empty boxes are filled.
                If GetEndFolder(Split_DestinationFolderTG_TB.Text).ToUpper = "GREEN" Then
                    Split_DestinationFolderTR_TB.Text = ExtractPathFromFileName(Split_DestinationFolderTG_TB.Text) & "\Red"
                    PhotoRT.PM.SplitFitsFilesForm.SplitDestinationFolderTR = Split_DestinationFolderTR_TB.Text
                End If
                If GetEndFolder(Split_DestinationFolderTG_TB.Text).ToUpper = "TG" Then
                    Split_DestinationFolderTR_TB.Text = ExtractPathFromFileName(Split_DestinationFolderTG_TB.Text) & "\TR"
                    PhotoRT.PM.SplitFitsFilesForm.SplitDestinationFolderTR = Split_DestinationFolderTR_TB.Text
                End If
            End If

            If Split_DestinationFolderTB_TB.Text = "" Then
                If GetEndFolder(Split_DestinationFolderTG_TB.Text).ToUpper = "GREEN" Then
                    Split_DestinationFolderTB_TB.Text = ExtractPathFromFileName(Split_DestinationFolderTG_TB.Text) & "\Blue"
                    PhotoRT.PM.SplitFitsFilesForm.SplitDestinationFolderTB = Split_DestinationFolderTB_TB.Text
                End If
                If GetEndFolder(Split_DestinationFolderTG_TB.Text).ToUpper = "TG" Then
                    Split_DestinationFolderTB_TB.Text = ExtractPathFromFileName(Split_DestinationFolderTG_TB.Text) & "\TB"
                    PhotoRT.PM.SplitFitsFilesForm.SplitDestinationFolderTB = Split_DestinationFolderTB_TB.Text
                End If
            End If

            PhotoRT.PM.WriteMemoryToFile(False)

        Catch ex As Exception

        End Try
    End Sub

    Private Sub Split_DestinationFolderTB_Btn_Click(sender As Object, e As EventArgs) Handles Split_DestinationFolderTB_Btn.Click
        Try
            Split_DestinationFolderTB_TB.Text = MyFolderSelector("Select destination folder to store B channel FITS images")
            PhotoRT.PM.SplitFitsFilesForm.SplitDestinationFolderTB = Split_DestinationFolderTB_TB.Text

            ' If a similar destination folder name has been selected do not overwrite it if the name is correct. But if not fill out with suggestions
            If Split_DestinationFolderTR_TB.Text = "" Then
                ' Same scheme with blue as the anchor: an end name of Blue suggests Red and Green,
                ' TB suggests TR and TG, and only empty boxes are filled.
                If GetEndFolder(Split_DestinationFolderTB_TB.Text).ToUpper = "BLUE" Then
                    Split_DestinationFolderTR_TB.Text = ExtractPathFromFileName(Split_DestinationFolderTB_TB.Text) & "\Red"
                    PhotoRT.PM.SplitFitsFilesForm.SplitDestinationFolderTR = Split_DestinationFolderTR_TB.Text
                End If
                If GetEndFolder(Split_DestinationFolderTB_TB.Text).ToUpper = "TB" Then
                    Split_DestinationFolderTR_TB.Text = ExtractPathFromFileName(Split_DestinationFolderTB_TB.Text) & "\TR"
                    PhotoRT.PM.SplitFitsFilesForm.SplitDestinationFolderTR = Split_DestinationFolderTR_TB.Text
                End If
            End If

            If Split_DestinationFolderTG_TB.Text = "" Then
                If GetEndFolder(Split_DestinationFolderTB_TB.Text).ToUpper = "BLUE" Then
                    Split_DestinationFolderTG_TB.Text = ExtractPathFromFileName(Split_DestinationFolderTB_TB.Text) & "\Green"
                    PhotoRT.PM.SplitFitsFilesForm.SplitDestinationFolderTG = Split_DestinationFolderTG_TB.Text
                End If
                If GetEndFolder(Split_DestinationFolderTB_TB.Text).ToUpper = "TB" Then
                    Split_DestinationFolderTG_TB.Text = ExtractPathFromFileName(Split_DestinationFolderTB_TB.Text) & "\TG"
                    PhotoRT.PM.SplitFitsFilesForm.SplitDestinationFolderTG = Split_DestinationFolderTG_TB.Text
                End If
            End If


            PhotoRT.PM.WriteMemoryToFile(False)

        Catch ex As Exception

        End Try
    End Sub


    Private Sub Abort_Btn_Click(sender As Object, e As EventArgs) Handles Abort_Btn.Click
        ' Only sets the flag; the split loop sees it after its next DoEvents call and stops before
        ' starting another file.
        StopSplitting = True
    End Sub

    Private Sub BayerBinning_RB_CheckedChanged(sender As Object, e As EventArgs) Handles BayerBinning_RB.CheckedChanged
        ' Each method handler writes all three flags so only its own method is marked True in
        ' PhotoRT.PM, then saves.
        If FormIsLoading Then Exit Sub

        PhotoRT.PM.SplitFitsFilesForm.BayerBinningChecked = True
        PhotoRT.PM.SplitFitsFilesForm.BayerSpreadingChecked = False
        PhotoRT.PM.SplitFitsFilesForm.BilinearDemosaicingChecked = False
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    Private Sub BilinearDemosaicing_RB_CheckedChanged(sender As Object, e As EventArgs) Handles BilinearDemosaicing_RB.CheckedChanged
        ' Marks bilinear demosaicing as the only chosen method, which is also what the split loop
        ' uses when neither other flag is set.
        If FormIsLoading Then Exit Sub

        PhotoRT.PM.SplitFitsFilesForm.BayerBinningChecked = False
        PhotoRT.PM.SplitFitsFilesForm.BayerSpreadingChecked = False
        PhotoRT.PM.SplitFitsFilesForm.BilinearDemosaicingChecked = True
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    Private Sub BayerSpreading_RB_CheckedChanged(sender As Object, e As EventArgs) Handles BayerSpreading_RB.CheckedChanged
        ' Marks Bayer spreading as the only chosen method; the split loop uses it when binning is
        ' not set.
        If FormIsLoading Then Exit Sub

        PhotoRT.PM.SplitFitsFilesForm.BayerBinningChecked = False
        PhotoRT.PM.SplitFitsFilesForm.BayerSpreadingChecked = True
        PhotoRT.PM.SplitFitsFilesForm.BilinearDemosaicingChecked = False
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

End Class
