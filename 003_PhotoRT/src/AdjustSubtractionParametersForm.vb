' Lets the user re-run image subtraction for an already subtracted FITS image with a new kernel
' radius, spatial order and background order. The form is built around the subtracted image's
' IDCardForm and loads the three parameters from PhotoRT.PM persistent memory. Each up-down and
' its track bar are kept in step, and every change is saved once the form has loaded. Apply
' resolves the TDREF and TDWARPED keywords to file paths, runs DetectTransients.SubtractImages,
' stamps keywords into all three files and reopens the result. Initialize must run before Show so
' the MDI parent is set first.
Option Compare Text

Imports System.ComponentModel
Imports Microsoft.WindowsAPICodePack.Dialogs.Controls

Public Class AdjustSubtractionParametersForm

    ''' <summary>
    ''' The image window whose FITS file supplies the TDREF and TDWARPED hashes and is also the
    ''' output path that subtraction writes to.
    ''' </summary>
    Public SubtractedFits As IDCardForm

    ''' <summary>
    ''' Stays False while the constructor loads stored values into the up-downs, so the ValueChanged
    ''' events those assignments raise do not write settings back to file; the Load handler sets it
    ''' True.
    ''' </summary>
    Dim FormLoaded As Boolean = False
    ''' <summary>
    ''' Guards against re-entry, because assigning the partner control's value raises that control's
    ''' own change event, which would otherwise save twice or bounce back.
    ''' </summary>
    Dim isUpdating As Boolean = False

    ''' <summary>
    ''' Turns on saving, tells the main window the form is visible and hooks clicks on every nested
    ''' control so clicking anywhere brings the form forward.
    ''' </summary>
    Private Sub Form_Loading(sender As Object, e As EventArgs) Handles Me.Load
        Me.MdiParent = PhotoRT
        FormLoaded = True
        PhotoRT.mAdjustSubtractionParametersFormVisible = True
        PhotoRT.UpdateMainMenuItemsVisibility()
        HandleClickRecursive(Me)
    End Sub

    ''' <summary>
    ''' Walks the control tree depth-first so clicks on labels, up-downs and track bars reach
    ''' Control_Click, not just clicks on the form's own surface.
    ''' </summary>
    Protected Sub HandleClickRecursive(ByVal Container As Control)
        AddHandler Container.Click, AddressOf Control_Click
        For Each ctrl As Control In Container.Controls
            AddHandler ctrl.Click, AddressOf Control_Click
            Call HandleClickRecursive(ctrl)
        Next
    End Sub

    Private Sub Control_Click(sender As Object, e As EventArgs)
        Me.BringToFront()
    End Sub

    ''' <summary>
    ''' Handles FormClosing; exceptions are swallowed so a failed write never blocks the close.
    ''' </summary>
    Private Sub Close_Click(sender As Object, e As EventArgs) Handles Me.FormClosing
        Try
            ' Removing focus makes an up-down commit text typed but not yet confirmed, which
            ' raises ValueChanged and saves it before memory is written below.
            Me.ActiveControl = Nothing
            PhotoRT.PM.WriteMemoryToFile(False)
            PhotoRT.mAdjustSubtractionParametersFormVisible = False

            Call CollectMemory()

        Catch ex As Exception
        End Try
    End Sub

    Private Sub Form_MouseClick(sender As Object, e As MouseEventArgs) Handles Me.MouseClick
        PhotoRT.ExtendedBringToFront(Me)
    End Sub

    Private Sub Form_Activate(sender As Object, e As EventArgs) Handles Me.Activated
        PhotoRT.ExtendedBringToFront(Me)
    End Sub

    Private Sub Form_ResizeBeginChanged(sender As Object, e As EventArgs) Handles Me.ResizeBegin
        PhotoRT.ExtendedBringToFront(Me)
    End Sub

    ''' <summary>
    ''' Settings are read here, before Load sets FormLoaded, so filling the controls does not
    ''' rewrite persistent memory.
    ''' </summary>
    Public Sub New(ByVal mSubtractedIDCardForm As IDCardForm)
        InitializeComponent()
        SubtractedFits = mSubtractedIDCardForm
        Call ReadSettingsFromPersistentMemory()
        SetToolTips()
    End Sub

    ''' <summary>
    ''' Retargets the form to another image window and moves it to that window's top-right corner.
    ''' </summary>
    Public Sub SetParentFitsImage(ByVal mIDCardForm As IDCardForm)
        SubtractedFits = mIDCardForm
        Call ParentChildWindowPlacement(SubtractedFits, Me, eWindowPlacementMethod.cTopRightPlacement)
    End Sub

    Public Sub Initialize()
        Me.MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
        Call ParentChildWindowPlacement(SubtractedFits, Me, eWindowPlacementMethod.cTopRightPlacement)
    End Sub

    Public Sub SetToolTips()
        ' The 15000 ms AutoPopDelay keeps these multi-line tips visible long enough to read.
        Dim toolTip1 As New ToolTip()
        toolTip1.AutoPopDelay = 15000
        toolTip1.InitialDelay = 500
        toolTip1.ReshowDelay = 200
        toolTip1.ShowAlways = True
        toolTip1.SetToolTip(KernelRadius_Lbl, " The kernel radius should be at least 2 to 3 times the FWHM of the worst-seeing image " & vbCrLf &
                                              " in Science images. If your radius is too small, Phoranso won't be able to properly " & vbCrLf &
                                              " distribute the flux of a sharp PSF out to match a degraded PSF, leaving severe " & vbCrLf &
                                              " dipole artifacts around subtracted stars. If it is too large, computation slows down " & vbCrLf &
                                              " dramatically, and you introduce unnecessary noise into the kernel. A default of 10 pixels " & vbCrLf &
                                              " is a safe starting point for typical pixel scales. ")

        toolTip1.SetToolTip(BackgroundOrder_Lbl, " Default is 1: a flat linear gradient across the region. If your images have complex stray light, " & vbCrLf &
                                                 " moon glow, or severe vignetting differences, you may want to increase this to 2 or 3 to allow a " & vbCrLf &
                                                 " more flexible background matching during subtraction. ")

        toolTip1.SetToolTip(SpatialOrder_Lbl, " The default is 2 (quadratic variation across the region). This is highly reasonable for " & vbCrLf &
                                              " most standard CCD/CMOS fields of view where the optical PSF varies smoothly from the " & vbCrLf &
                                              " center to the edges of the chip. ")

    End Sub


    ''' <summary>
    ''' Each missing keyword or file exits with a message before the wait cursor is shown, so those
    ''' paths need no cursor reset.
    ''' </summary>
    Private Sub Apply_Btn_Click(sender As Object, e As EventArgs) Handles Apply_Btn.Click
        Try
            Dim ReferenceHash As String = SubtractedFits.FitsFile.GetKeyValue("TDREF")
            If ReferenceHash = "" Then
                MessageBox.Show("No corresponding Reference image found", "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion(), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            Dim pf As New FitsPathManager()
            ' A stored hash can point to a file that has since been moved or deleted, hence the
            ' existence check.
            Dim ReferenceFitsFilePath As String = pf.GetPath(ReferenceHash)
            If Not System.IO.File.Exists(ReferenceFitsFilePath) Then
                MessageBox.Show($"Could not find the reference image.{vbCrLf}Expected file: {ReferenceFitsFilePath}", "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion(), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            Dim WarpedHash As String = SubtractedFits.FitsFile.GetKeyValue("TDWARPED")
            If WarpedHash = "" Then
                MessageBox.Show("No corresponding Warped science image found", "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion(), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            Dim WarpedFitsFilePath As String = pf.GetPath(WarpedHash)
            If Not System.IO.File.Exists(WarpedFitsFilePath) Then
                MessageBox.Show($"Could not find the warped science image.{vbCrLf}Expected file: {WarpedFitsFilePath}", "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion(), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            WaitCursor(True)

            Dim DT As New DetectTransients
            DT.referenceFitsPath = ReferenceFitsFilePath
            DT.warpedScienceFitsPath = WarpedFitsFilePath
            ' The subtraction result is written over the currently open subtracted image file.
            DT.subtractedScienceFitsPath = SubtractedFits.FitsFile.FileName
            ' The up-down values are Decimal; CInt converts them to the integer parameters
            ' SubtractImages expects.
            Dim Success As Boolean = DT.SubtractImages(CInt(KernelRadius_UD.Value), CInt(SpatialOrder_UD.Value), CInt(BackgroundOrder_UD.Value))
            If Success = False Then
                WaitCursor(False)
                MessageBox.Show("Image subtraction failed", "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion(), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub

            Else
                WaitCursor(True)
                ' Marks all three files as processed, then rewrites TDREF and TDWARPED from hashes
                ' recomputed from the resolved paths, so the keywords match the files actually
                ' used.
                SetFitsKeywordValueComment(ReferenceFitsFilePath, "TRANSDET", True, "Phoranso TransientDetect completed")
                SetFitsKeywordValueComment(WarpedFitsFilePath, "TRANSDET", True, "Phoranso TransientDetect completed")
                SetFitsKeywordValueComment(SubtractedFits.FitsFile.FileName, "TRANSDET", True, "Phoranso TransientDetect completed")
                SetFitsKeywordValueComment(SubtractedFits.FitsFile.FileName, "TDREF", pf.GetHash(ReferenceFitsFilePath), "Phoranso TransientDetect Ref image")
                SetFitsKeywordValueComment(SubtractedFits.FitsFile.FileName, "TDWARPED", pf.GetHash(WarpedFitsFilePath), "Phoranso TransientDetect Warped image")
                WaitCursor(False)
                ' Reopens the overwritten file so the new pixels are displayed.
                PhotoRT.OpenFITSimage(SubtractedFits.FitsFile.FileName)
            End If
        Catch ex As Exception
            ' Any exception, including one from keyword writes, resets the cursor before
            ' reporting.
            WaitCursor(False)
            MessageBox.Show($"Image subtraction failed.{vbCrLf}{ex.Message}", "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion(), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Example: typing 12 in the up-down moves the track bar to 12 and saves once. The track bar's
    ''' Scroll event only fires on user input, so setting it here does not loop.
    ''' </summary>
    Private Sub KernelRadius_UD_ValueChanged(sender As Object, e As EventArgs) Handles KernelRadius_UD.ValueChanged
        If isUpdating Then Return
        isUpdating = True
        ' TrackBar.Value throws if the value is outside its Minimum and Maximum, so the track
        ' bar's range must cover the up-down's.
        KernelRadius_TB.Value = CInt(KernelRadius_UD.Value)
        SaveSettingsToPersistentMemory()
        isUpdating = False
    End Sub

    Private Sub KernelRadius_TB_Scroll(sender As Object, e As EventArgs) Handles KernelRadius_TB.Scroll
        If isUpdating Then Return
        isUpdating = True
        ' Assigning the up-down raises its ValueChanged, which returns early because isUpdating is
        ' set, so the save happens only once, here.
        KernelRadius_UD.Value = KernelRadius_TB.Value
        SaveSettingsToPersistentMemory()
        isUpdating = False
    End Sub

    Private Sub BackgroundOrder_UD_ValueChanged(sender As Object, e As EventArgs) Handles BackgroundOrder_UD.ValueChanged
        If isUpdating Then Return
        isUpdating = True
        BackgroundOrder_TB.Value = CInt(BackgroundOrder_UD.Value)
        SaveSettingsToPersistentMemory()
        isUpdating = False
    End Sub

    Private Sub BackgroundOrder_TB_Scroll(sender As Object, e As EventArgs) Handles BackgroundOrder_TB.Scroll
        If isUpdating Then Return
        isUpdating = True
        BackgroundOrder_UD.Value = BackgroundOrder_TB.Value
        SaveSettingsToPersistentMemory()
        isUpdating = False
    End Sub

    Private Sub SpatialOrder_UD_ValueChanged(sender As Object, e As EventArgs) Handles SpatialOrder_UD.ValueChanged
        If isUpdating Then Return
        isUpdating = True
        SpatialOrder_TB.Value = CInt(SpatialOrder_UD.Value)
        SaveSettingsToPersistentMemory()
        isUpdating = False
    End Sub

    ''' <summary>
    ''' Same pattern as the kernel radius pair, applied to the spatial order controls.
    ''' </summary>
    Private Sub SpatialOrder_TB_Scroll(sender As Object, e As EventArgs) Handles SpatialOrder_TB.Scroll
        If isUpdating Then Return
        isUpdating = True
        SpatialOrder_UD.Value = SpatialOrder_TB.Value
        SaveSettingsToPersistentMemory()
        isUpdating = False
    End Sub

    ''' <summary>
    ''' Copies the three current values into persistent memory and writes the file immediately, so a
    ''' crash does not lose the change.
    ''' </summary>
    Private Sub SaveSettingsToPersistentMemory()
        If FormLoaded = False Then Exit Sub
        PhotoRT.PM.DetectTransientsForm.KernelRadius = CInt(KernelRadius_UD.Value)
        PhotoRT.PM.DetectTransientsForm.SpatialOrder = CInt(SpatialOrder_UD.Value)
        PhotoRT.PM.DetectTransientsForm.BackgroundOrder = CInt(BackgroundOrder_UD.Value)
        PhotoRT.PM.WriteMemoryToFile(False)
    End Sub

    Private Sub ReadSettingsFromPersistentMemory()
        ' Clamps the stored radius to at least 3 and keeps the clamped value in memory; for
        ' example, a stored 1 becomes 3 in both the memory and the control.
        If PhotoRT.PM.DetectTransientsForm.KernelRadius < 3 Then PhotoRT.PM.DetectTransientsForm.KernelRadius = 3
        ' Setting a NumericUpDown outside its Minimum and Maximum throws, so stored values must
        ' fit the designer ranges.
        KernelRadius_UD.Value = PhotoRT.PM.DetectTransientsForm.KernelRadius
        SpatialOrder_UD.Value = PhotoRT.PM.DetectTransientsForm.SpatialOrder
        BackgroundOrder_UD.Value = PhotoRT.PM.DetectTransientsForm.BackgroundOrder
    End Sub
End Class
