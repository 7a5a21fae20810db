' Holds the main form's menu and context-menu handlers. They open the tutorial download windows
' and refresh main-menu item states from the active MDI child. Commands from a context menu on an
' observation window are routed back to that ObsWindowForm, to copy its chart to the clipboard or
' a PNG file, show its properties, or open and solve a FITS file. A wait helper keeps the UI
' responsive. Option Compare Text makes the string = and <> comparisons below case-insensitive,
' though not methods such as Contains.
Option Compare Text

Imports System.Drawing.Imaging
Imports System.IO
Imports System.Threading 'for [Mutex]
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Net.NetworkInformation
Imports InteractiveToolTip
Imports AutoUpdaterDotNET
Imports MyFITS4Net

Imports MyFITS4Net.FITSTools.Basics

Partial Public Class PhotoRT
    Inherits Form

    Private Delegate Sub AssignFormDelegate(ByRef mForm As Form, newForm As Form)

    Private Sub TutorialDownloadFromFTPServerTSMU_Click(sender As Object, e As EventArgs) Handles TutorialDownloadTSMU.Click
        Try
            ' Setting MdiParent makes the download window a child of this form. It is placed at
            ' the main form's top-left before being shown. Any exception is swallowed, so a
            ' failure shows nothing to the user.
            mTutorialDownloadForm = New TutorialDownloadForm() With {.MdiParent = Me}
            ParentChildWindowPlacement(Me, mTutorialDownloadForm, eWindowPlacementMethod.cTopLeftPlacement)
            mTutorialDownloadForm.Show()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub TutorialDownloadFromGoogleDriveTSMU_Click(sender As Object, e As EventArgs) Handles FromGoogleDriveToolStripMenuItem1.Click
        Try
            ' Unlike the FTP variant, this window gets no MdiParent and no Show call here; the
            ' only call made on it is its own Initialize.
            mTutorialGoogleDriveDownloadForm = New TutorialDownloadFromGoogleDriveForm()
            mTutorialGoogleDriveDownloadForm.Initialize()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The menu states are recomputed when Help is clicked, so the items reflect the current active
    ''' child and loaded windows.
    ''' </summary>
    Private Sub HelpMenu_Click(sender As Object, e As EventArgs) Handles Help_TSMI.Click
        UpdateMainMenuItemsVisibility()
    End Sub

    Public Sub UpdateMainMenuItemsVisibility()
        ' In batch mode no menu state is touched at all.
        If BatchMode Then Exit Sub
        ApertureViewer_TSMI.Enabled = ChildIsIDCardForm_SolvedAndCatalogsLoaded()
        IDCardsFOV_TSMI.Enabled = ChildIsIDCardForm_SolvedAndCatalogsLoaded()
        OptimalStarApertureFinderToolStripMenuItem.Enabled = ChildIsIDCardForm()
        OptimalStarApertureFinderToolStripMenuItem.Visible = True
        ToolStripSeparator17.Visible = True
        SaveFITSFileAsToolStripMenuItem.Enabled = ListOfIDCardForms.Count <> 0
        Dim NoOfLightCurveWindows As Integer = 0
        ' Every open form in the application is counted, not just MDI children. A form matches
        ' when its Tag equals "Lightcurve", compared without regard to case.
        For Each ChildForm As Form In My.Application.OpenForms
            If ChildForm.Tag = "Lightcurve" Then
                NoOfLightCurveWindows += 1
            End If
        Next
        CloseAlllightCurvesToolStripMenuItem.Enabled = NoOfLightCurveWindows >= 1
        ' The main form itself is among OpenForms, so more than one open form means at least one
        ' other window exists.
        CloseAllToolStripMenuItem.Enabled = (My.Application.OpenForms.Count > 1)
        SynchronizeIDCardToolStripMenuItem.Enabled = PM.MainLevel.SyncFolderOption
        EditToolStripMenuItem.Visible = True
    End Sub

    ''' <summary>
    ''' The active child is identified by its Name rather than its type, and the comparison ignores
    ''' case. No active child, or any exception, yields False.
    ''' </summary>
    Private Function ChildIsIDCardForm() As Boolean
        Try
            If IsSomething(ActiveMdiChild) Then
                Return (ActiveMdiChild.Name = "IDCardForm")
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function ChildIsIDCardForm_SolvedAndCatalogsLoaded() As Boolean
        Try
            If ChildIsIDCardForm() Then
                ' If a child named IDCardForm is not actually an IDCardForm, DirectCast throws and
                ' the Catch returns False.
                Return DirectCast(ActiveMdiChild, IDCardForm).CatalogsLoaded
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Sub ExtendedBringToFront(aForm As Form)
        aForm.BringToFront()
        UpdateMainMenuItemsVisibility()
    End Sub

    ''' <summary>
    ''' The image-related items follow IsVis together, but the two open-FITS items are always hidden
    ''' here. To show them, call RightClick_SetVisibilityOpenFitsImageOnly after this method, since
    ''' calling this one afterwards would hide them again.
    ''' </summary>
    Public Sub RightClick_SetVisibilityAll(IsVis As Boolean)
        Try
            ToolStripSeparator12.Visible = IsVis
            RightClick_CopyImageToClipboard.Visible = IsVis
            RightClick_CopyImageToPngFile.Visible = IsVis
            ToolStripSeparator11.Visible = IsVis
            RightClick_FullView.Visible = IsVis
            RightClick_Properties.Visible = IsVis

            RightClick_OpenFitsImage.Visible = False
            RightClick_OpenAndSolveFitsImage.Visible = False
        Catch ex As Exception
        End Try
    End Sub

    Public Sub RightClick_SetVisibilityOpenFitsImageOnly()
        Try
            RightClick_OpenFitsImage.Visible = True
            RightClick_OpenAndSolveFitsImage.Visible = True
        Catch ex As Exception
        End Try
    End Sub

    Private Sub RightClick_FullView_Click(sender As Object, e As EventArgs) Handles RightClick_FullView.Click
        Try
            Dim ContextMenu As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
            Dim ParentContextMenuStrip As ContextMenuStrip = CType(ContextMenu.Owner, ContextMenuStrip)
            ' The menu's owner control is dispatched on by upper-cased name, and only
            ' ObsWindowForm is handled; other sources do nothing. A missing SourceControl throws
            ' and is silently caught.
            Select Case ParentContextMenuStrip.SourceControl.Name.ToUpper
                Case "ObsWindowForm".ToUpper
                    Dim mObsWinForm As ObsWindowForm = CType(ParentContextMenuStrip.SourceControl, ObsWindowForm)
                    mObsWinForm.Form_FullView()
            End Select
        Catch ex As Exception
        End Try
    End Sub

    Private Sub RightClick_Properties_Click(sender As Object, e As EventArgs) Handles RightClick_Properties.Click
        Try
            Dim ContextMenu As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
            Dim ParentContextMenuStrip As ContextMenuStrip = CType(ContextMenu.Owner, ContextMenuStrip)
            Select Case ParentContextMenuStrip.SourceControl.Name.ToUpper
                Case "ObsWindowForm".ToUpper
                    Dim mObsWinForm As ObsWindowForm = CType(ParentContextMenuStrip.SourceControl, ObsWindowForm)
                    ' An already visible properties window is raised instead of creating a second
                    ' one. A new one is initialized with its observation window before being
                    ' shown.
                    If mObsWinForm.ObsWinPropertiesFormVisible Then
                        mObsWinForm.ObsWinPropertiesForm.BringToFront()
                    Else
                        mObsWinForm.ObsWinPropertiesForm = New ObsWinPropertiesForm()
                        mObsWinForm.ObsWinPropertiesForm.Initialize(mObsWinForm)
                        mObsWinForm.ObsWinPropertiesForm.Show()
                        ' Placement runs after Show and positions the window at the top-right of
                        ' the observation window, not of the main form.
                        ParentChildWindowPlacement(mObsWinForm, mObsWinForm.ObsWinPropertiesForm, eWindowPlacementMethod.cTopRightPlacement)
                    End If
            End Select
        Catch ex As Exception
        End Try
    End Sub

    Private Sub RightClick_CopyImageToClipboard_Click(sender As Object, e As EventArgs) Handles RightClick_CopyImageToClipboard.Click
        Try
            Dim ContextMenu As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
            Dim ParentContextMenuStrip As ContextMenuStrip = CType(ContextMenu.Owner, ContextMenuStrip)
            Select Case ParentContextMenuStrip.SourceControl.Name.ToUpper
                Case "ObsWindowForm".ToUpper
                    CopyObsImageToClipboard(CType(ParentContextMenuStrip.SourceControl, ObsWindowForm))
            End Select
        Catch ex As Exception
        End Try
    End Sub

    Private Sub CopyObsImageToClipboard(mObsWinForm As ObsWindowForm)
        Try
            Dim mBitMap As Bitmap = mObsWinForm.CopyChartAndLabelsToBmp()
            ' The True flag keeps the data on the clipboard after the application exits. The local
            ' bitmap is then disposed right away.
            Clipboard.SetDataObject(mBitMap, True)
            mBitMap.Dispose()
            MsgBox("Image copied to Windows Clipboard", MsgBoxStyle.OkOnly, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion())
        Catch ex As Exception
        End Try
    End Sub

    Private Sub RightClick_CopyImageToPngFile_Click(sender As Object, e As EventArgs) Handles RightClick_CopyImageToPngFile.Click
        Try
            Dim ContextMenu As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
            Dim ParentContextMenuStrip As ContextMenuStrip = CType(ContextMenu.Owner, ContextMenuStrip)
            Select Case ParentContextMenuStrip.SourceControl.Name.ToUpper
                Case "ObsWindowForm".ToUpper
                    CopyObsImageToPngFile(CType(ParentContextMenuStrip.SourceControl, ObsWindowForm))
            End Select
        Catch ex As Exception
        End Try
    End Sub

    Private Sub RightClick_OpenFITSimage_Click(sender As Object, e As EventArgs) Handles RightClick_OpenFitsImage.Click
        Try
            Dim ContextMenu As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
            Dim ParentContextMenuStrip As ContextMenuStrip = CType(ContextMenu.Owner, ContextMenuStrip)
            Select Case ParentContextMenuStrip.SourceControl.Name.ToUpper
                Case "ObsWindowForm".ToUpper
                    Dim mObsWinForm As ObsWindowForm = CType(ParentContextMenuStrip.SourceControl, ObsWindowForm)
                    Dim Fullpathname As String = mObsWinForm.FitsFilePathToBeOpened
                    OpenFITSimage(Fullpathname)
            End Select
        Catch ex As Exception
        End Try
    End Sub

    Private Sub RightClick_OpenAndSolveFITSimage_Click(sender As Object, e As EventArgs) Handles RightClick_OpenAndSolveFitsImage.Click
        Try
            Dim ContextMenu As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
            Dim ParentContextMenuStrip As ContextMenuStrip = CType(ContextMenu.Owner, ContextMenuStrip)
            Select Case ParentContextMenuStrip.SourceControl.Name.ToUpper
                Case "ObsWindowForm".ToUpper
                    Dim mObsWinForm As ObsWindowForm = CType(ParentContextMenuStrip.SourceControl, ObsWindowForm)
                    Dim Fullpathname As String = mObsWinForm.FitsFilePathToBeOpened
                    OpenFITSimage(Fullpathname)
                    Dim mIDCardForm As IDCardForm = Nothing
                    For Each IDCardForm As IDCardForm In ListOfIDCardForms
                        ' A card matches when its title, with its first three characters dropped,
                        ' occurs in the path; the first match wins. Contains is case-sensitive
                        ' despite Option Compare Text. A title shorter than three characters
                        ' throws, and the outer Catch ends the whole command.
                        If Fullpathname.Contains(IDCardForm.Text.Substring(3)) Then
                            mIDCardForm = IDCardForm
                            Exit For
                        End If
                    Next
                    ' If no card matches, for example because opening the file failed, no solving
                    ' is attempted.
                    If IsNothing(mIDCardForm) Then
                        Exit Sub
                    End If
                    ' The title is captured before solving and cataloguing and written back
                    ' afterwards, so any change those two calls make to it is undone. Solving runs
                    ' before catalog loading.
                    Dim WindowTitle As String = mIDCardForm.Text
                    mIDCardForm.SolveClickInternal()
                    mIDCardForm.CatalogClickInternal()
                    mIDCardForm.Text = WindowTitle
            End Select
        Catch ex As Exception
        End Try
    End Sub

    Private Sub CopyObsImageToPngFile(mObsWinForm As ObsWindowForm)
        Try
            Dim ChooseDirDialog As New SaveFileDialog With {
                    .Title = "Select destination folder",
                    .Filter = "png files (*.png)|*.png|All files (*.*)|*.*",
                    .RestoreDirectory = True
                    }
            ' An empty stored path starts the dialog in the documents folder. Otherwise it starts
            ' in the nearest existing parent folder of the last exported file.
            If PM.MainLevel.ExportObsFilePath = "" Then
                ChooseDirDialog.InitialDirectory = DocumentsFolder
            Else
                ChooseDirDialog.InitialDirectory = GetExistingParentFolder(ExtractPathFromFileName(PM.MainLevel.ExportObsFilePath))
            End If
            If ChooseDirDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' The chosen path is stored before the save, so it is remembered even if writing
                ' the file fails.
                PM.MainLevel.ExportObsFilePath = ChooseDirDialog.FileName
                ' Using disposes the bitmap even when Save throws.
                Using mBitMap As Bitmap = mObsWinForm.CopyChartAndLabelsToBmp()
                    mBitMap.Save(ChooseDirDialog.FileName, ImageFormat.Png)
                End Using
                MsgBox("Image saved to png file", MsgBoxStyle.OkOnly, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion())
            End If
        Catch ex As Exception
            ' Unlike the other handlers in this class, a failure here is reported to the user with
            ' the exception message.
            MsgBox("Image could not be saved to png file: " + ex.Message, MsgBoxStyle.Exclamation, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion())
        End Try
    End Sub

    Public Sub Wait(Seconds As Double)
        ' Seconds become milliseconds, e.g. 2.5 s gives 2500 ms.
        ResponsiveSleepMilliSec(Seconds * 1000)
    End Sub

    Public Sub ResponsiveSleepMilliSec(iMillisec As Double) 'a DoEvents for a multithreaded-program
        Dim ChunkInMilliSec As Integer = 500
        Dim iChunk As Integer
        ' The division is converted to Integer with round-half-to-even, so the real wait snaps to
        ' a multiple of 500 ms. For example, 2500 gives 5 chunks, 1250 gives 2.5 and so 2 chunks
        ' (1000 ms), 750 gives 2 chunks, and 200 gives 0.
        Dim NoOfChunks As Integer = iMillisec / ChunkInMilliSec
        ' Messages are pumped only on the main form's thread; a caller on another thread just
        ' sleeps through the chunks.
        Dim IsMainFormThread As Boolean = IsMainThread()
        For iChunk = 1 To NoOfChunks
            Thread.Sleep(ChunkInMilliSec)
            If IsMainFormThread Then Application.DoEvents()
        Next iChunk
        ' With zero chunks there is no sleep, but the UI still gets one DoEvents pass.
        If NoOfChunks = 0 Then
            If IsMainFormThread Then Application.DoEvents()
        End If
    End Sub

End Class
