Option Compare Text

Imports System.Numerics
Imports System.Threading
Imports ScottPlot.WinForms

Partial Public Class PhotoRT
    Inherits Form

#Region "Variables"
#End Region
#Region "Multi-threaded Status bar Control Updating"

    ''' <summary>
    ''' Writes a string to the main form status window
    ''' </summary>
    ''' <param name="mForm">The IDCardForm to operate upon</param>
    ''' <param name="mText">The string to write</param>
    ''' <param name="Append">If true Append the string to the status window</param>
    ''' <param name="ErrorState">If false, use the "normal color" otherwise use an alert color</param>
    ''' <remarks></remarks>
    Private Sub WriteStatusInt(ByVal mForm As Object, ByVal mText As String, ByVal Append As Boolean, ByVal ErrorState As Boolean, ByVal PaneToUse As Integer)

        ' Static, so one timestamp is shared by every form and pane that writes status. It holds
        ' JDNow() values, and the difference is multiplied by 24*60*60 to turn it into seconds.
        Static LastErrorTime As Double = 0.0 'used to prevent repetitive error writing (which both clutters the status windwo and slows down the program)

        ' A message containing "Aborted" restarts the quiet period. Any other message within 2
        ' seconds of it is dropped. For example, a gap of 0.00002 × 86400 = 1.7 s is dropped,
        ' while 0.00003 × 86400 = 2.6 s is written. Messages arriving before any abort are never
        ' throttled.
        If InString(mText, "Aborted", False) Then
            LastErrorTime = JDNow()
        ElseIf ((JDNow() - LastErrorTime) * 24 * 60 * 60) < 2 Then
            'limit log entries to 1 entry every 2 seconds
            Exit Sub
        End If

        'Thread-safe call to update text
        If TypeOf mForm Is IDCardForm OrElse TypeOf mForm Is FitsViewer Then
            ' Each branch only checks the form type. An unrecognised type shows a message box but
            ' still falls through to the pane writing below. That code reaches Status_TB,
            ' Status2_TB or Status3_TB late-bound, so the form must have a control of that name.
            AssignIDCardForm(mForm, My.Forms.IDCardForm)
        ElseIf TypeOf mForm Is ImageMathForm Then
            AssignImageMathForm(mForm, ImageMathForm)
        ElseIf TypeOf mForm Is CalibrateFilesForm Then
            AssignCalibrateFilesForm(mForm, mForm)
        ElseIf TypeOf mForm Is PhotometryForm Then
            AssignPhotometryForm(mForm, PhotometryForm)
        ElseIf TypeOf mForm Is IDCardCloneForm Then
            AssignIDCardCloneForm(mForm, My.Forms.IDCardCloneForm)
        ElseIf TypeOf mForm Is PhotometryFormSelectorForm Then
            AssignPhotometryFormSelectorForm(mForm, My.Forms.PhotometryFormSelectorForm)
        ElseIf TypeOf mForm Is CleanPhotometryMemoryForm Then
            AssignCleanPhotometryMemoryForm(mForm, CleanPhotometryMemoryForm)
        ElseIf TypeOf mForm Is AAVSOReportsConcatenatorForm Then
            AssignAAVSOReportsConcatenatorForm(mForm, mAAVSOReportsConcatenator)
        ElseIf TypeOf mForm Is DiscoverVariablesForm Then
        ElseIf TypeOf mForm Is DetectTransientsForm_old Then
            AssignDetectTransientsForm(mForm, My.Forms.DetectTransientsForm)
        Else
            Call MsgBox("Unrecognised form in WriteStatus", MsgBoxStyle.Exclamation, "Programming error")
        End If

        ' Only panes 1 to 3 are handled. Any other PaneToUse writes nothing, and no message is
        ' given.
        Select Case PaneToUse
            Case 1
                'Now write the text
                If Append Then
                    ' Appending with an empty mText still adds a blank line.
                    UpdateStatusText(mForm, mForm.Status_TB, mForm.Status_TB.Text & vbCrLf & mText)
                Else
                    UpdateStatusText(mForm, mForm.Status_TB, mText)
                End If

                ' An empty message replaces or extends the text but leaves the border and colours
                ' as they were.
                If mText = "" Then
                    'nothing to do, the status window can be used as such to undo a previously set alert
                Else
                    'Set the border style for all alerts
                    UpdateStatusBorderStyle(mForm, mForm.Status_TB, BorderStyle.FixedSingle)

                    'Set the correct forecolor and backcolor for the status
                    If ErrorState = False AndAlso mText.ToUpper.Contains("FAILED") = False AndAlso mText.ToUpper.Contains("ERROR") = False AndAlso mText.ToUpper.Contains("EXCEPTION") = False AndAlso mText.ToUpper.Contains("ABORTED") = False Then
                        UpdateStatusForeColor(mForm, mForm.Status_TB, Color.White)
                        UpdateStatusBackColor(mForm, mForm.Status_TB, Color.DarkSlateGray)
                    Else
                        UpdateStatusForeColor(mForm, mForm.Status_TB, Color.White)
                        UpdateStatusBackColor(mForm, mForm.Status_TB, Color.DarkRed)
                    End If

                End If
                ' A failed refresh must not turn a status write into an exception for the caller.
                Try
                    UpdateStatusRefresh(mForm, mForm.Status_TB)
                Catch ex As Exception
                    'ignore errors
                End Try
            Case 2
                'Now write the text
                If Append Then
                    UpdateStatusText(mForm, mForm.Status2_TB, mForm.Status2_TB.Text & vbCrLf & mText)
                Else
                    UpdateStatusText(mForm, mForm.Status2_TB, mText)
                End If

                If mText = "" Then
                    'nothing to do, the status window can be used as such to undo a previously set alert
                Else
                    'Set the border style for all alerts
                    UpdateStatusBorderStyle(mForm, mForm.Status2_TB, BorderStyle.FixedSingle)

                    'Set the correct forecolor and backcolor for the status
                    If ErrorState = False AndAlso mText.ToUpper.Contains("FAILED") = False AndAlso mText.ToUpper.Contains("ERROR") = False AndAlso mText.ToUpper.Contains("EXCEPTION") = False AndAlso mText.ToUpper.Contains("ABORTED") = False Then
                        UpdateStatusForeColor(mForm, mForm.Status2_TB, Color.White)
                        UpdateStatusBackColor(mForm, mForm.Status2_TB, Color.DarkSlateGray)
                    Else
                        UpdateStatusForeColor(mForm, mForm.Status2_TB, Color.White)
                        UpdateStatusBackColor(mForm, mForm.Status2_TB, Color.DarkRed)
                    End If

                End If
                Try
                    UpdateStatusRefresh(mForm, mForm.Status2_TB)
                Catch ex As Exception
                    'ignore errors
                End Try
            Case 3
                'Now write the text
                If Append Then
                    UpdateStatusText(mForm, mForm.Status3_TB, mForm.Status3_TB.Text & vbCrLf & mText)
                Else
                    UpdateStatusText(mForm, mForm.Status3_TB, mText)
                End If

                If mText = "" Then
                    'nothing to do, the status window can be used as such to undo a previously set alert
                Else
                    'Set the border style for all alerts
                    UpdateStatusBorderStyle(mForm, mForm.Status3_TB, BorderStyle.FixedSingle)

                    'Set the correct forecolor and backcolor for the status
                    If ErrorState = False AndAlso mText.ToUpper.Contains("FAILED") = False AndAlso mText.ToUpper.Contains("ERROR") = False AndAlso mText.ToUpper.Contains("EXCEPTION") = False AndAlso mText.ToUpper.Contains("ABORTED") = False Then
                        UpdateStatusForeColor(mForm, mForm.Status3_TB, Color.White)
                        UpdateStatusBackColor(mForm, mForm.Status3_TB, Color.DarkSlateGray)
                    Else
                        UpdateStatusForeColor(mForm, mForm.Status3_TB, Color.White)
                        UpdateStatusBackColor(mForm, mForm.Status3_TB, Color.DarkRed)
                    End If

                End If
                Try
                    UpdateStatusRefresh(mForm, mForm.Status3_TB)
                Catch ex As Exception
                    'ignore errors
                End Try
        End Select

    End Sub

    ''' <summary>
    ''' Allows updating of the status text from non-gui thread
    ''' </summary>
    ''' <param name="statusTextBox">The text string to write to</param>
    ''' <param name="newText">The string to write</param>
    ''' <remarks></remarks>
    Private Sub UpdateStatusText(ByVal mForm As Form, ByVal statusTextBox As TextBox, ByVal newText As String)
        ' Invoke waits for the UI thread to run the change. A worker calling this blocks until
        ' then, and it will hang if the UI thread is itself waiting on that worker.
        If mForm.InvokeRequired Then
            mForm.Invoke(Sub() statusTextBox.Text = newText)
        Else
            statusTextBox.Text = newText
        End If
    End Sub

    ''' <summary>
    ''' Allows updating of the status border style from non-gui thread
    ''' </summary>
    ''' <param name="statusTextBox">The textbox to update</param>
    ''' <param name="newBorderStyle">The border style to use</param>
    ''' <remarks></remarks>
    Private Sub UpdateStatusBorderStyle(ByVal mForm As Form, ByVal statusTextBox As TextBox, ByVal newBorderStyle As BorderStyle)
        If mForm.InvokeRequired Then
            mForm.Invoke(Sub() statusTextBox.BorderStyle = newBorderStyle)
        Else
            statusTextBox.BorderStyle = newBorderStyle
        End If
    End Sub

    ''' <summary>
    ''' Allows updating of the status background color from non-gui thread
    ''' </summary>
    ''' <param name="statusTextBox">The textbox to update</param>
    ''' <param name="newBackColor">The background color to use</param>
    ''' <remarks></remarks>
    Private Sub UpdateStatusBackColor(ByVal mForm As Form, ByVal statusTextBox As TextBox, ByVal newBackColor As Color)
        If mForm.InvokeRequired Then
            mForm.Invoke(Sub() statusTextBox.BackColor = newBackColor)
        Else
            statusTextBox.BackColor = newBackColor
        End If
    End Sub

    ''' <summary>
    ''' Allows updating of the status foreground color from non-gui thread
    ''' </summary>
    ''' <param name="statusTextBox">The textbox to update</param>
    ''' <param name="newForeColor">The forecolor to use</param>
    ''' <remarks></remarks>
    Private Sub UpdateStatusForeColor(ByVal mForm As Form, ByVal statusTextBox As TextBox, ByVal newForeColor As Color)
        If mForm.InvokeRequired Then
            mForm.Invoke(Sub() statusTextBox.ForeColor = newForeColor)
        Else
            statusTextBox.ForeColor = newForeColor
        End If
    End Sub

    ''' <summary>
    ''' Allows updating of the status display via a Refresh command
    ''' </summary>
    ''' <param name="controlToRefresh">The control to refresh</param>
    ''' <remarks></remarks>
    Private Sub UpdateStatusRefresh(ByVal mForm As Form, ByVal controlToRefresh As Control)
        If mForm.InvokeRequired Then
            mForm.Invoke(Sub() controlToRefresh.Refresh())
        Else
            controlToRefresh.Refresh()
        End If
    End Sub


    ''' <summary>
    ''' Allows updating of an mcp parent's form from non-gui thread
    ''' </summary>
    ''' <param name="mForm"></param>
    ''' <param name="newForm"></param>
    ''' <remarks></remarks>
    Private Sub AssignIDCardForm(ByRef mForm As Form, ByVal newForm As Form)
        If mForm.InvokeRequired Then
            ' BeginInvoke posts the call and returns at once. The caller continues before the UI
            ' thread has run it.
            Dim d As New AssignFormDelegate(AddressOf AssignIDCardForm)
            mForm.BeginInvoke(d, New Object() {mForm, newForm})
        Else
            mForm = DirectCast(mForm, IDCardForm)
        End If
    End Sub

    ''' <summary>
    ''' Allows updating of an mcp parent's form from non-gui thread
    ''' </summary>
    ''' <param name="mForm"></param>
    ''' <param name="newForm"></param>
    ''' <remarks></remarks>
    Private Sub AssignImageMathForm(ByRef mForm As Form, ByVal newForm As Form)
        If mForm.InvokeRequired Then
            Dim d As New AssignFormDelegate(AddressOf AssignImageMathForm)
            mForm.BeginInvoke(d, New Object() {mForm, newForm})
        Else
            mForm = DirectCast(mForm, ImageMathForm)
        End If
    End Sub

    ''' <summary>
    ''' Allows updating of an mcp parent's form from non-gui thread
    ''' </summary>
    ''' <param name="mForm"></param>
    ''' <param name="newForm"></param>
    ''' <remarks></remarks>
    Private Sub AssignCalibrateFilesForm(ByRef mForm As Form, ByVal newForm As Form)
        If mForm.InvokeRequired Then
            Dim d As New AssignFormDelegate(AddressOf AssignCalibrateFilesForm)
            mForm.BeginInvoke(d, New Object() {mForm, newForm})
        Else
            mForm = DirectCast(mForm, CalibrateFilesForm)
        End If
    End Sub

    ''' <summary>
    ''' Allows updating of an mcp parent's form from non-gui thread
    ''' </summary>
    ''' <param name="mForm"></param>
    ''' <param name="newForm"></param>
    ''' <remarks></remarks>
    Private Sub AssignPhotometryForm(ByRef mForm As Form, ByVal newForm As Form)
        If mForm.InvokeRequired Then
            Dim d As New AssignFormDelegate(AddressOf AssignPhotometryForm)
            mForm.BeginInvoke(d, New Object() {mForm, newForm})
        Else
            mForm = DirectCast(mForm, PhotometryForm)
        End If
    End Sub

    ''' <summary>
    ''' Allows updating of an mcp parent's form from non-gui thread
    ''' </summary>
    ''' <param name="mForm"></param>
    ''' <param name="newForm"></param>
    ''' <remarks></remarks>
    Private Sub AssignIDCardCloneForm(ByRef mForm As Form, ByVal newForm As Form)
        If mForm.InvokeRequired Then
            Dim d As New AssignFormDelegate(AddressOf AssignIDCardCloneForm)
            mForm.BeginInvoke(d, New Object() {mForm, newForm})
        Else
            mForm = DirectCast(mForm, IDCardCloneForm)
        End If
    End Sub

    ''' <summary>
    ''' Allows updating of an mcp parent's form from non-gui thread
    ''' </summary>
    ''' <param name="mForm"></param>
    ''' <param name="newForm"></param>
    ''' <remarks></remarks>
    Private Sub AssignPhotometryFormSelectorForm(ByRef mForm As Form, ByVal newForm As Form)
        If mForm.InvokeRequired Then
            Dim d As New AssignFormDelegate(AddressOf AssignPhotometryFormSelectorForm)
            mForm.BeginInvoke(d, New Object() {mForm, newForm})
        Else
            mForm = DirectCast(mForm, PhotometryFormSelectorForm)
        End If
    End Sub

    ''' <summary>
    ''' Allows updating of an mcp parent's form from non-gui thread
    ''' </summary>
    ''' <param name="mForm"></param>
    ''' <param name="newForm"></param>
    ''' <remarks></remarks>
    Private Sub AssignCleanPhotometryMemoryForm(ByRef mForm As Form, ByVal newForm As Form)
        If mForm.InvokeRequired Then
            Dim d As New AssignFormDelegate(AddressOf AssignCleanPhotometryMemoryForm)
            mForm.BeginInvoke(d, New Object() {mForm, newForm})
        Else
            mForm = DirectCast(mForm, CleanPhotometryMemoryForm)
        End If
    End Sub

    ''' <summary>
    ''' Allows updating of an mcp parent's form from non-gui thread
    ''' </summary>
    ''' <param name="mForm"></param>
    ''' <param name="newForm"></param>
    ''' <remarks></remarks>
    Private Sub AssignAAVSOReportsConcatenatorForm(ByRef mForm As Form, ByVal newForm As Form)
        If mForm.InvokeRequired Then
            Dim d As New AssignFormDelegate(AddressOf AssignAAVSOReportsConcatenatorForm)
            mForm.BeginInvoke(d, New Object() {mForm, newForm})
        Else
            mForm = DirectCast(mForm, AAVSOReportsConcatenatorForm)
        End If
    End Sub

    ''' <summary>
    ''' Allows updating of an mcp parent's form from non-gui thread
    ''' </summary>
    ''' <param name="mForm"></param>
    ''' <param name="newForm"></param>
    ''' <remarks></remarks>
    Private Sub AssignDetectTransientsForm(ByRef mForm As Form, ByVal newForm As Form)
        If mForm.InvokeRequired Then
            Dim d As New AssignFormDelegate(AddressOf AssignDetectTransientsForm)
            mForm.BeginInvoke(d, New Object() {mForm, newForm})
        Else
            mForm = DirectCast(mForm, DetectTransientsForm_old)
        End If
    End Sub

#End Region

#Region "Opening and Saving Files/Images"

    ''' <summary>
    ''' The returned path is discarded here. In multi-file mode it is always empty anyway.
    ''' </summary>
    Private Sub OpenFileToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenFile_TSMI.Click
        Try
            Call OpenFitsFileDialog()
        Catch ex As Exception
            'ignore errors
        End Try
    End Sub

    ''' <summary>
    ''' In single-file mode, the chosen path is recorded in the MRU list and returned, but the image
    ''' is not opened. In multi-file mode, every file is opened and "" is returned. A cancelled
    ''' dialog returns "" in both modes.
    ''' </summary>
    Function OpenFitsFileDialog(Optional ByVal SingleFileMode As Boolean = False) As String
        Dim PathName As String
        Dim mFiles() As String = Nothing

        If SingleFileMode = True Then
            ' The first argument is True only in multi-file mode, so the selector returns a single
            ' string here and a string array in the other branch.
            Dim iFile As String = MyFileSelector(Not SingleFileMode, "", "", False, "")
            If IsNothing(iFile) Then
                Return ""
            End If
            ReDim mFiles(0)
            mFiles(0) = iFile
        Else
            mFiles = DirectCast(MyFileSelector(Not SingleFileMode, "", "", False, ""), String())
        End If

        If IsNothing(mFiles) Then
            Return ""
        ElseIf SingleFileMode = True Then
            DisplayCloudStorageWarning(mFiles(0))
            MRUFileList.AddFile(mFiles(0))
            Return mFiles(0)
        Else
            ' Only the first file found on cloud storage triggers the warning. One selection gives
            ' at most one warning.
            For Each PathName In mFiles
                If IsFileOnCloudStorage(PathName) Then
                    Call DisplayCloudStorageWarning(PathName)
                    Exit For
                End If
            Next

            For Each PathName In mFiles
                MRUFileList.AddFile(PathName)
                OpenFITSimage(PathName)
            Next
            Return ""
        End If
    End Function

    Public Sub OpenFITSimage(ByVal PathName As String)
        Dim Result As Boolean

        Try

            ' This check runs before the wait cursor is set, so this early exit has nothing to
            ' reset.
            If FileIO.FileSystem.FileExists(PathName) = False Then
                Call MsgBox("File not found", MsgBoxStyle.Exclamation, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                Exit Sub
            End If
            ' Every exit after this point, including failure and exception, sets the cursor back.
            Call WaitCursor(True)

            '20170203 - LATEST OPEN FILE LOGIC
            PM.MainLevel.LatestOpenFile = PathName

            FvForm = New FitsViewer
            FvForm.Initialize(False, False) 'turn off interactive mode when opneing a primary fits viewer, and turn off the active file magic

            ' LatestOpenFile was already updated, so it keeps this path even when loading fails.
            Result = FvForm.LoadFitsImage(PathName, PM, True, False)
            If Result = False Then
                FvForm.Close()
                WaitCursor(False)
                Exit Sub
            End If

            ' A header TRANSDET of "T" opens the viewer in transient search mode. Because of
            ' Option Compare Text, "t" matches too.
            If FvForm.FitsFile.GetKeyValue("TRANSDET") = "T" Then
                FvForm.OpenedInTransientSearchMode = True
                FvForm.TransientCursorSynced = False
            End If
            FvForm.ForceResize()
            FvForm.Refresh()
            AddIDCardToListOfIDCardForms(FvForm)

            Call WaitCursor(False)

            Call UpdateMainMenuItemsVisibility()
            Call Wait(0.5)
        Catch MyEx As Exception
            Call WaitCursor(False)
            If IsSomething(FvForm) AndAlso Not FvForm.IsDisposed Then
                FvForm.Close()
            End If
            MsgBox("The FITS file could not be opened: " & MyEx.Message, MsgBoxStyle.Exclamation, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
        End Try

    End Sub

    Private Sub SaveFITSFileAsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SaveFITSFileAsToolStripMenuItem.Click
        Dim OriginalBitpix As Integer
        Dim idcf As IDCardForm

        Try

            'get the FIDCard from which to save
            If ChildIsIDCardForm() Then
                idcf = ActiveMdiChild
            Else
                If ListOfIDCardForms.Count = 1 Then
                    idcf = ListOfIDCardForms(0)
                Else
                    Exit Sub
                End If
            End If

            Dim dialog As New SaveFileDialog()
            dialog.Filter = "FITS files (*.fit, *.fits, *.fts)|*.fit;*.fits;*.fts|All files (*.*)|*.*"
            dialog.RestoreDirectory = True

            '20170203 - LATEST OPEN FILE LOGIC
            If PM.MainLevel.LatestOpenFile = Nothing Then
                dialog.InitialDirectory = DocumentsFolder
            Else
                dialog.InitialDirectory = GetExistingParentFolder(PM.MainLevel.LatestOpenFile)
            End If

            '20181019 - automatically remember the last save-as filter used
            Dim LastFilter As Integer = My.Settings.LastFilterIndex
            ' FilterIndex is 1-based and the filter string holds label/pattern pairs. Here it has
            ' 4 parts, so 4 \ 2 = 2 filters, and only a stored index of 1 or 2 is applied. A
            ' stored value of 0 or 3 keeps the dialog default.
            If LastFilter > 0 Then
                If LastFilter <= dialog.Filter.Split("|"c).Length \ 2 Then
                    dialog.FilterIndex = LastFilter
                End If
            End If

            ' The MRU entry and LatestOpenFile/LatestOpenPath are set before the image is written,
            ' so they change even if writing throws. The filter index is stored only after a
            ' successful write.
            If dialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                'SUCCESS
                MRUFileList.AddFile(dialog.FileName)
                '20170203 - LATEST OPEN FILE LOGIC
                PM.MainLevel.LatestOpenFile = dialog.FileName
                PM.MainLevel.LatestOpenPath = IO.Path.GetDirectoryName(dialog.FileName)
                OriginalBitpix = CType(idcf.FitsFile.MyFitsImage.Header.GetKeyValue("BITPIX"), Integer)
                Call FitsImage_WriteImage(PM, idcf.FitsFile.MyFitsImage, 0, dialog.FileName)
                idcf.Text = dialog.FileName
                My.Settings.LastFilterIndex = dialog.FilterIndex
                My.Settings.Save()
            Else
                Exit Sub
            End If

        Catch ex As Exception
            MsgBox("The FITS file could not be saved: " & ex.Message, MsgBoxStyle.Exclamation, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
        End Try
    End Sub

    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Exit_TSMI.Click
        ExitPhoranso()
    End Sub

    Public Sub ExitPhoranso()
        Try
            ' In batch mode, window geometry, settings and ID card memory are not saved on exit.
            If BatchMode = False Then
                SetEnvVarStr("Phoranso_Latest_SettingsFilePath", PhoransoSettingsFile) 'make special note of the settings file used to run Phoranso in Basic settings - this is to assist troubleshooting if the user does not name their Phoranso settings file to PhoransoSettings.xml
                PM.Geometry.Top = Location.Y
                PM.Geometry.Left = Location.X
                PM.Geometry.Width = Width
                PM.Geometry.Height = Height
                ' The window position and size are read as they are at exit, whatever the window
                ' state is.
                PM.Geometry.WindowState = Me.WindowState
                PM.WriteMemoryToFile(False)
                ' The ID card manager form is closed before the ID card memory is saved.
                If IsSomething(NewIDCardManagerForm) AndAlso NewIDCardManagerForm.Visible Then
                    NewIDCardManagerForm.Close()
                End If
                mIDCardsMemory.SaveToFile()
            End If
            'restore orininal cultureinfo
            System.Threading.Thread.CurrentThread.
                                   CurrentCulture = OldCulture

            'delete any temporary internet files
            DeleteFile(DSSdownloadFile)
            DeleteFile(AAVSOChartDownloadFile)

            'Wind down...
            Logger.Log(Logger.LogType.WriteToFile, "", Nothing)
            ' The End statement that follows stops the process at once. Anything that must reach
            ' disk, including the log written above, has to happen before it.
            CleanEmptyPhoransoGlobalLogFiles() 'clean any empty Phoranso Log files
            ' Under Mono, End finalizes the windows still open, and an image window's tool strip then
            ' lays itself out on fonts and a display already gone: the open windows are disposed first.
            My.Application.OpenForms.Cast(Of Form)().Except(New Form() {Me}).ToList.ForEach(Sub(openForm) openForm.Dispose())
            End
        Catch ex As Exception
            ' On failure, the culture is still restored and the error is reported, but End is not
            ' reached and the program keeps running.
            System.Threading.Thread.CurrentThread.
                                   CurrentCulture = OldCulture
            PhoransothrowError(ex, False)
        End Try
    End Sub

    Private Sub SettingsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Settings_TSMI.Click
        Try
            ' The visible flag is kept elsewhere. When it is False, a fresh settings form is
            ' created each time.
            If mGlobalSettingsFormVisible Then
                'If the form is already initialized AND visible, just bring it to the front
                ExtendedBringToFront(mGlobalSettingsForm)
            Else
                'else show the form
                mGlobalSettingsForm = New GlobalSettingsForm
                ' Initialize runs before Show. Solver field enablement is set after the form is
                ' shown, and DoEvents lets it paint before the handler returns.
                mGlobalSettingsForm.Initialize()
                mGlobalSettingsForm.Show()
                mGlobalSettingsForm.SetSolverFieldsEnablement()
                Application.DoEvents()
            End If
        Catch ex As Exception
            'ignore errors
        End Try
    End Sub

    Public Sub SaveSettings()
        Dim dialog As New SaveFileDialog()
        dialog.Filter = "XML files (*.xml)|*.xml|All files (*.*)|*.*"
        dialog.RestoreDirectory = True
        dialog.InitialDirectory = GetExistingParentFolder(PM.PhoransoSettingsFile)
        If dialog.ShowDialog() = DialogResult.OK Then
            Dim settingsFileTitle As String = RemoveFileExtension(ExtractFileNameFromPath(dialog.FileName))
            ' Option Compare Text makes this check case-insensitive. "phoransosettings.xml" gives
            ' the plain title, while "Night1.xml" gives "Phoranso  (Night1)".
            If settingsFileTitle = "PhoransoSettings" Then
                Text = ProductName
            Else
                Text = ProductName & "  (" & settingsFileTitle & ")"
            End If
            ' The new path is published before the memory is written with True.
            SetEnvVarStr("Phoranso_Latest_SettingsFilePath", dialog.FileName) 'sets the Phoranso settings file path for all threads
            PM.WriteMemoryToFile(True)
        End If
    End Sub

    Public Sub LoadSettings()
        Dim dialog As New OpenFileDialog()
        dialog.Filter = "XML files (*.xml)|*.xml|All files (*.*)|*.*"
        dialog.RestoreDirectory = True
        dialog.InitialDirectory = GetExistingParentFolder(PM.PhoransoSettingsFile)
        If dialog.ShowDialog() = DialogResult.OK Then
            Dim settingsFileTitle As String = RemoveFileExtension(ExtractFileNameFromPath(dialog.FileName))
            SetEnvVarStr("Phoranso_Latest_SettingsFilePath", dialog.FileName) 'sets the Phoranso settings file path for all threads
            ' Both the PM path and this form's copy are set before reading, so the title and the
            ' read use the newly chosen file.
            PM.PhoransoSettingsFile = dialog.FileName
            PhoransoSettingsFile = dialog.FileName
            UpdatePhoransoTitle()
            PM.ReadMemoryFromFile()
            ' Settings forms already open are reinitialised after the read, so they show the
            ' loaded values. Cancelling the dialog changes nothing.
            If mGlobalSettingsFormVisible Then
                mGlobalSettingsForm.Initialize()
            End If
            If mReportsSettingsFormVisible Then
                mReportsSettingsForm.Initialize()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Menu item visibility is recomputed every time the File menu is opened.
    ''' </summary>
    Private Sub FileMenu_Click(sender As Object, e As EventArgs) Handles File_TSMI.Click
        UpdateMainMenuItemsVisibility()
    End Sub

#End Region

End Class
