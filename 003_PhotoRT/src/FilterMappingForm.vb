' Gives the user a window for editing the text values of the filter mapping table kept in
' PhotoRT.PM.PhotometryForm, along with one combo box choice. Initialize must run first: it
' records the owning settings form, raises that form's visibility flag, copies the stored values
' into the controls and shows the window. Showing triggers Load, which positions the window
' against that parent. Each edit is written back and saved as soon as its control loses focus or
' changes selection. Closing lowers the flag again.
Imports System.Windows.Forms
Public Class FilterMappingForm
	Private ParentPhotometrySettingsForm As PhotometrySettingsForm
	Private Sub Form_Loading(sender As Object, e As EventArgs) Handles Me.Load
		Try
			Me.StartPosition = FormStartPosition.Manual
			' The point is the primary screen's width and height, e.g. (1920,1080) on a 1920x1080
			' screen. This puts the window's corner just outside the visible area before
			' ParentChildWindowPlacement is called.
			Dim FormPosition As Point = New Point(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)
			Me.Location = FormPosition
			Me.Text = "FILTER mapping table"
			Me.MdiParent = PhotoRT
			' Load runs inside Show, which Initialize calls only after storing
			' ParentPhotometrySettingsForm. That order is what makes the parent available here.
			ParentChildWindowPlacement(ParentPhotometrySettingsForm, Me, eWindowPlacementMethod.cTopRightPlacement)
			Me.BringToFront()

			' Click handlers are wired across the whole control tree, so a click on any label or
			' box raises the window, not only a click on the form's bare surface.
			HandleClickRecursive(Me)
		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' The walk is depth-first and covers only controls that exist at the time of the call.
	''' </summary>
	Protected Sub HandleClickRecursive(ByVal Container As Control)
		AddHandler Container.Click, AddressOf Control_Click
		For Each ctl As Control In Container.Controls
			AddHandler ctl.Click, AddressOf Control_Click
			HandleClickRecursive(ctl)
		Next
	End Sub
	Private Sub Control_Click(ByVal sender As Object, ByVal e As EventArgs)
		Me.BringToFront()
	End Sub

	Private Sub Form_Close(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
		Try
			WaitCursor(False)
			' If Initialize never stored a parent, this line throws, and the exception is
			' swallowed by the empty Catch.
			ParentPhotometrySettingsForm.mFilterKeywordMappingFormVisible = False
			CollectMemory()
		Catch ex As Exception
		End Try
	End Sub
	Private Sub Form_Activate(sender As Object, e As EventArgs) Handles Me.Activated
		PhotoRT.ExtendedBringToFront(Me)
	End Sub

	''' <summary>
	''' Returns True once the window is shown, or False if any assignment or Show throws. Callers
	''' should use this instead of calling Show directly.
	''' </summary>
	Public Function Initialize(mPPSF As PhotometrySettingsForm) As Boolean
		Try
			ParentPhotometrySettingsForm = mPPSF
			ParentPhotometrySettingsForm.mFilterKeywordMappingFormVisible = True

			FilterMapping_Clear_TB.Text = PhotoRT.PM.PhotometryForm.FilterMapping_Clear
			' Assigning SelectedItem can fire SelectedIndexChanged, which writes the value back
			' and saves before the window is shown.
			FilterMapping_Clear_CB.SelectedItem = PhotoRT.PM.PhotometryForm.FilterMapping_Clear_CB
			FilterMapping_U_TB.Text = PhotoRT.PM.PhotometryForm.FilterMapping_U
			FilterMapping_B_TB.Text = PhotoRT.PM.PhotometryForm.FilterMapping_B
			FilterMapping_V_TB.Text = PhotoRT.PM.PhotometryForm.FilterMapping_V
			FilterMapping_R_TB.Text = PhotoRT.PM.PhotometryForm.FilterMapping_R
			FilterMapping_I_TB.Text = PhotoRT.PM.PhotometryForm.FilterMapping_I
			FilterMapping_SU_TB.Text = PhotoRT.PM.PhotometryForm.FilterMapping_SU
			FilterMapping_SG_TB.Text = PhotoRT.PM.PhotometryForm.FilterMapping_SG
			FilterMapping_SR_TB.Text = PhotoRT.PM.PhotometryForm.FilterMapping_SR
			FilterMapping_SI_TB.Text = PhotoRT.PM.PhotometryForm.FilterMapping_SI
			FilterMapping_SZ_TB.Text = PhotoRT.PM.PhotometryForm.FilterMapping_SZ
			Me.MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
			Me.Show()
			Initialize = True
		Catch ex As Exception
			Initialize = False
		End Try
	End Function

	''' <summary>
	''' Saves once more and closes. FormClosing then clears the parent's visibility flag.
	''' </summary>
	Private Sub OK_Btn_Click(sender As Object, e As EventArgs) Handles OK_Btn.Click
		PhotoRT.PM.WriteMemoryToFile(False)
		Me.Close()
	End Sub

	''' <summary>
	''' Every text box follows this pattern: copy the text into the stored field and save right
	''' away. Edits are therefore kept even without pressing OK.
	''' </summary>
	Private Sub FilterMapping_Clear_TB_LostFocus(sender As Object, e As EventArgs) Handles FilterMapping_Clear_TB.LostFocus
		PhotoRT.PM.PhotometryForm.FilterMapping_Clear = FilterMapping_Clear_TB.Text
		PhotoRT.PM.WriteMemoryToFile(False)
	End Sub

	Private Sub FilterMapping_U_TB_LostFocus(sender As Object, e As EventArgs) Handles FilterMapping_U_TB.LostFocus
		PhotoRT.PM.PhotometryForm.FilterMapping_U = FilterMapping_U_TB.Text
		PhotoRT.PM.WriteMemoryToFile(False)
	End Sub

	Private Sub FilterMapping_B_TB_LostFocus(sender As Object, e As EventArgs) Handles FilterMapping_B_TB.LostFocus
		PhotoRT.PM.PhotometryForm.FilterMapping_B = FilterMapping_B_TB.Text
		PhotoRT.PM.WriteMemoryToFile(False)
	End Sub

	Private Sub FilterMapping_V_TB_LostFocus(sender As Object, e As EventArgs) Handles FilterMapping_V_TB.LostFocus
		PhotoRT.PM.PhotometryForm.FilterMapping_V = FilterMapping_V_TB.Text
		PhotoRT.PM.WriteMemoryToFile(False)
	End Sub

	Private Sub FilterMapping_R_TB_LostFocus(sender As Object, e As EventArgs) Handles FilterMapping_R_TB.LostFocus
		PhotoRT.PM.PhotometryForm.FilterMapping_R = FilterMapping_R_TB.Text
		PhotoRT.PM.WriteMemoryToFile(False)
	End Sub

	Private Sub FilterMapping_I_TB_LostFocus(sender As Object, e As EventArgs) Handles FilterMapping_I_TB.LostFocus
		PhotoRT.PM.PhotometryForm.FilterMapping_I = FilterMapping_I_TB.Text
		PhotoRT.PM.WriteMemoryToFile(False)
	End Sub

	Private Sub FilterMapping_SU_TB_LostFocus(sender As Object, e As EventArgs) Handles FilterMapping_SU_TB.LostFocus
		PhotoRT.PM.PhotometryForm.FilterMapping_SU = FilterMapping_SU_TB.Text
		PhotoRT.PM.WriteMemoryToFile(False)
	End Sub

	Private Sub FilterMapping_SG_TB_LostFocus(sender As Object, e As EventArgs) Handles FilterMapping_SG_TB.LostFocus
		PhotoRT.PM.PhotometryForm.FilterMapping_SG = FilterMapping_SG_TB.Text
		PhotoRT.PM.WriteMemoryToFile(False)
	End Sub

	Private Sub FilterMapping_SR_TB_LostFocus(sender As Object, e As EventArgs) Handles FilterMapping_SR_TB.LostFocus
		PhotoRT.PM.PhotometryForm.FilterMapping_SR = FilterMapping_SR_TB.Text
		PhotoRT.PM.WriteMemoryToFile(False)
	End Sub

	Private Sub FilterMapping_SI_TB_LostFocus(sender As Object, e As EventArgs) Handles FilterMapping_SI_TB.LostFocus
		PhotoRT.PM.PhotometryForm.FilterMapping_SI = FilterMapping_SI_TB.Text
		PhotoRT.PM.WriteMemoryToFile(False)
	End Sub

	Private Sub FilterMapping_SZ_TB_LostFocus(sender As Object, e As EventArgs) Handles FilterMapping_SZ_TB.LostFocus
		PhotoRT.PM.PhotometryForm.FilterMapping_SZ = FilterMapping_SZ_TB.Text
		PhotoRT.PM.WriteMemoryToFile(False)
	End Sub

	''' <summary>
	''' The combo box is the one field saved on a selection change rather than on lost focus.
	''' </summary>
	Private Sub FilterMapping_Clear_CB_SelectedIndexChanged(sender As Object, e As EventArgs) Handles FilterMapping_Clear_CB.SelectedIndexChanged
		PhotoRT.PM.PhotometryForm.FilterMapping_Clear_CB = CStr(FilterMapping_Clear_CB.SelectedItem)
		PhotoRT.PM.WriteMemoryToFile(False)
	End Sub

End Class
