' Lets the user pick target, reference, check and comparison stars on an ID card image with the
' right mouse button, and derives field-of-view figures from the FITS header. A right click maps
' mouse coordinates into image space and searches for the nearest AAVSO comparison star, then
' variable star, then matched catalog star. The flags and Selected* fields set by that search are
' shared state that the menu handlers read afterwards. Each handler fills the form's lists and
' text boxes, writes the choice into mIDCardsMemory keyed by the target name, and re-evaluates
' whether the Save panel may appear. RetrieveFOVvalues writes fixed sentinel numbers for missing
' header data, and CalculateImageParameters refuses to compute when it finds them.
Option Compare Text

Partial Public Class IDCardForm
	Inherits System.Windows.Forms.Form

	'''<summary>
	''' Fills an Image Statistics set from the FITS image and its header.
	'''</summary>
	Public Sub RetrieveFOVvalues(ByRef p As Base.InitializeImageStatisticsParams)
		' These four locals are copied into p at the end unchanged; the real pixel scale and
		' arcminute sizes are filled in by CalculateImageParameters.
		Dim PixelScaleX_ArcSecPerPixel, PixelScaleY_ArcSecPerPixel, ImageWidth_ArcMin, ImageHeight_ArcMin
		Try
			Dim FOVcalcPossible As Boolean = True
			Dim TelescopeFocalLengthMm As Double
			Dim CameraPixelSize_Xmicron As Double
			Dim CameraPixelSize_Ymicron As Double
			' A missing FOCALLEN stores the sentinel -9.99E+101, which CalculateImageParameters
			' checks by exact equality, so that value must stay identical in both methods.
			If FitsFile.MyFitsImage.Header.GetKeyValue("FOCALLEN") <> "" Then
				' The keyword comment decides the unit, so a value of 16 with a comment mentioning
				' inches becomes 16 * 25.4 = 406.4 mm.
				If FitsFile.MyFitsImage.Header.GetKeyComment("FOCALLEN").ToUpper.Contains("INCH") Then
					TelescopeFocalLengthMm = CDbl(FitsFile.MyFitsImage.Header.GetKeyValue("FOCALLEN")) * 25.4
				Else
					TelescopeFocalLengthMm = CDbl(FitsFile.MyFitsImage.Header.GetKeyValue("FOCALLEN"))
				End If
			Else
				TelescopeFocalLengthMm = -9.99E+101
				FOVcalcPossible = False
			End If

			' XPIXSZ takes precedence; PIXWIDTH is read only when XPIXSZ is empty. A PIXWIDTH
			' comment mentioning MM converts millimetres to microns, so 0.0038 becomes 3.8.
			If FitsFile.MyFitsImage.Header.GetKeyValue("XPIXSZ") = "" Then
				Dim Pxw = FitsFile.MyFitsImage.Header.GetKeyValue("PIXWIDTH")
				If Pxw <> "" Then
					CameraPixelSize_Xmicron = CDbl(Pxw)
					Dim stemp = FitsFile.MyFitsImage.Header.GetKeyComment("PIXWIDTH")
					If stemp.ToUpper.Contains("MM") Then CameraPixelSize_Xmicron *= 1000
				Else
					CameraPixelSize_Xmicron = -9.99E+101
					FOVcalcPossible = False
				End If
			Else
				CameraPixelSize_Xmicron = CDbl(FitsFile.MyFitsImage.Header.GetKeyValue("XPIXSZ"))
			End If

			' Same fallback as the X axis: YPIXSZ first, then PIXHEIGH, with the same
			' millimetre-to-micron conversion.
			If FitsFile.MyFitsImage.Header.GetKeyValue("YPIXSZ") = "" Then
				Dim Pxh = FitsFile.MyFitsImage.Header.GetKeyValue("PIXHEIGH")
				If Pxh <> "" Then
					CameraPixelSize_Ymicron = CDbl(Pxh)
					Dim stemp = FitsFile.MyFitsImage.Header.GetKeyComment("PIXHEIGH")
					If stemp.ToUpper.Contains("MM") Then CameraPixelSize_Ymicron *= 1000
				Else
					CameraPixelSize_Ymicron = -9.99E+101
					FOVcalcPossible = False
				End If
			Else
				CameraPixelSize_Ymicron = CDbl(FitsFile.MyFitsImage.Header.GetKeyValue("YPIXSZ"))
			End If

			Dim ImageWidth As Integer = FitsFile.MyFitsImage.Width
			Dim ImageHeight As Integer = FitsFile.MyFitsImage.Height

			Dim BinningX As Integer
			' Missing binning uses the Integer sentinel -2147483647, which
			' CalculateImageParameters also compares by exact value.
			If FitsFile.MyFitsImage.Header.GetKeyValue("XBINNING") = "" Then
				BinningX = -2147483647
				FOVcalcPossible = False
			Else
				BinningX = CInt(FitsFile.MyFitsImage.Header.GetKeyValue("XBINNING"))
			End If

			Dim BinningY As Integer
			If FitsFile.MyFitsImage.Header.GetKeyValue("YBINNING") = "" Then
				BinningY = -2147483647
				FOVcalcPossible = False
			Else
				BinningY = CInt(FitsFile.MyFitsImage.Header.GetKeyValue("YBINNING"))
			End If

			' Any failed CDbl or CInt above jumps to the empty Catch, so none of these assignments
			' happen and p keeps whatever values it had before the call.
			p.FitsFileName = FitsFile.FileName
			p.ImageMin = FitsFile.MyFitsImage.Min
			p.ImageMax = FitsFile.MyFitsImage.Max
			p.ImageMedian = FitsFile.MyFitsImage.Median
			p.ImageMean = FitsFile.MyFitsImage.Mean
			p.ImageStdv = FitsFile.MyFitsImage.Stdv
			p.FOVCalcPossible = True
			p.TeleFocalLengthMm = TelescopeFocalLengthMm
			p.CamPixelSizeMicron_X = CameraPixelSize_Xmicron
			p.CamPixelSizeMicron_Y = CameraPixelSize_Ymicron
			p.ImageWidthPixels = ImageWidth
			p.ImageHeightPixels = ImageHeight
			p.Binning_X = BinningX
			p.Binning_Y = BinningY
			p.PixelScaleX_ArcSecPerPixel = PixelScaleX_ArcSecPerPixel
			p.PixelScaleY_ArcSecPerPixel = PixelScaleY_ArcSecPerPixel
			p.ImageWidth_ArcMin = ImageWidth_ArcMin
			p.ImageHeight_ArcMin = ImageHeight_ArcMin
		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' Returns False and clears FOVCalcPossible when any input still holds a sentinel value or the
	''' arithmetic throws; otherwise it writes the pixel scale and field size back into Params and
	''' returns True.
	''' </summary>
	Public Function CalculateImageParameters(ByRef Params As Base.InitializeImageStatisticsParams) As Boolean

		Try	'Do NOT call RetrieveImageStatistics() here

			' Each check stops at the first sentinel found, so later fields are not inspected once
			' one input is missing.
			If Params.TeleFocalLengthMm = -9.99E+101 Then
				Params.FOVCalcPossible = False
				Return False
			End If
			If Params.CamPixelSizeMicron_X = -9.99E+101 Then
				Params.FOVCalcPossible = False
				Return False
			End If
			If Params.CamPixelSizeMicron_Y = -9.99E+101 Then
				Params.FOVCalcPossible = False
				Return False
			End If
			If Params.Binning_X = -2147483647 Then
				Params.FOVCalcPossible = False
				Return False
			End If
			If Params.Binning_Y = -2147483647 Then
				Params.FOVCalcPossible = False
				Return False
			End If

			If Params.ImageWidthPixels = -2147483647 Then
				Params.FOVCalcPossible = False
				Return False
			End If
			If Params.ImageHeightPixels = -2147483647 Then
				Params.FOVCalcPossible = False
				Return False
			End If

			Dim PixelSize_x_Micron As Double = Params.CamPixelSizeMicron_X
			Dim PixelSize_y_Micron As Double = Params.CamPixelSizeMicron_Y

			'Determine FOV dimensions
			Dim PixelSize_x As Double = PixelSize_x_Micron / 1000		'Don't factor in BinningX as CamXPix already reduced for binning
			Dim PixelSize_y As Double = PixelSize_y_Micron / 1000

			' 206265 is the number of arcseconds in a radian. For example, with 3.76 micron pixels
			' and a 400 mm focal length: 0.00376 / 400 * 206265 ≈ 1.939 arcsec per pixel.
			Params.PixelScaleX_ArcSecPerPixel = (PixelSize_x / Params.TeleFocalLengthMm) * 206265		'PixelSize / telescope focal length in mm
			Params.PixelScaleY_ArcSecPerPixel = (PixelSize_y / Params.TeleFocalLengthMm) * 206265
			' Continuing the example, 1.939 arcsec times 6248 pixels divided by 60 gives about
			' 201.9 arcminutes of width.
			Params.ImageWidth_ArcMin = Params.PixelScaleX_ArcSecPerPixel * Params.ImageWidthPixels * (1 / 60)
			Params.ImageHeight_ArcMin = Params.PixelScaleY_ArcSecPerPixel * Params.ImageHeightPixels * (1 / 60)
			Params.FOVCalcPossible = True

			Return True
		Catch ex As Exception
			Params.FOVCalcPossible = False
			Return False
		End Try
	End Function

	''' <summary>
	''' Handles a right mouse release on the image and decides which menu to show.
	''' </summary>
	Private Sub ImagePB_RightMouseUp(sender As Object, e As MouseEventArgs)

		Try
			' The flags are reset first so that a star found on an earlier click cannot open the
			' star menu for this one.
			VarStarFound = False
			CatalogStarFound = False
			AAVSOCompStarFound = False
			Dim ImageX1, ImageY1 As Double
			' The order matters: first display coordinates become scaled image coordinates, then
			' rotation is removed, so the star search works in unrotated image space.
			ConvertXYtoScaledXY(e.X, e.Y, ImageX1, ImageY1)
			ConvertXYtoZeroRotationXY(ImageX1, ImageY1, ImageX1, ImageY1)

			ImagePB_RightMouseUpInt(ImageX1, ImageY1)

			' The star menu appears only when a star was hit and the form is not in FITS viewer
			' mode; otherwise the general image options menu is shown.
			If (VarStarFound OrElse CatalogStarFound OrElse AAVSOCompStarFound) AndAlso (FormStatus <> eFormStatus.FitsViewerMode) Then
				'Pop up the star selection menu
				RightMouseClickPopUp_CMS.Show(Me, PointToClient(Cursor.Position))
			Else
				PopUpMenuWithImageOptions()
			End If
		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' Tries three kinds of star in priority order and sets only the flag of the first match. It
	''' also enables the menu items that apply: a variable star can only become the target or have
	''' its name copied.
	''' </summary>
	Private Sub ImagePB_RightMouseUpInt(ImageX1 As Double, ImageY1 As Double)
		Dim CurrentStarDistance As Double
		Try
			'Search for a variable star or a catalog star (in same order of importance as they are drawn)
			'The function will accept an existing VarStarfound if a closer star is NOT found
			Dim AAVSOCompStar As FitsFile.PhoransoStar = FindNearestAAVSOCompStar(ImageX1, ImageY1, CurrentStarDistance)
			' AAVSO comparison stars are considered only when they are displayed. The hit radius
			' is 1.2 times the scaled minimum distance, against 1.5 times for variable stars.
			If My.Forms.PhotoRT.PM.IDCard.ShowAAVSOCompStars AndAlso CurrentStarDistance < ScaledMinDistancePix() * 1.2 Then
				SelectedAAVSOCompStar = AAVSOCompStar
				AAVSOCompStarFound = True
				TargetStar_TSMI.Enabled = True
				CheckStar_TSMI.Enabled = True
				CompStar_TSMI.Enabled = True
				RefStar_TSMI.Enabled = True
				CopyName_TSMI.Enabled = False
			Else
				' This call returns the distance through CurrentStarDistance and the star through
				' SelectedVSXStar, overwriting the AAVSO distance tested above.
				FitsFile.FindNearestVariableStar(ImageX1, ImageY1, CurrentStarDistance, SelectedVSXStar)
				If CurrentStarDistance < ScaledMinDistancePix() * 1.5 Then
					VarStarFound = True
					TargetStar_TSMI.Enabled = True
					CheckStar_TSMI.Enabled = False
					CompStar_TSMI.Enabled = False
					RefStar_TSMI.Enabled = False
					CopyName_TSMI.Enabled = True
				Else
					Dim Idx As Integer
					Dim Xcentroid, Ycentroid As Double
					' Idx and the centroid outputs are received but not used here; only
					' SelectedCatalogStar and the distance drive the result.
					FitsFile.FindNearestMatchedStar(ImageX1, ImageY1, CurrentStarDistance, SelectedCatalogStar, Idx, Xcentroid, Ycentroid)
					If CurrentStarDistance < ScaledMinDistancePix() * 1.2 Then
						CatalogStarFound = True
						TargetStar_TSMI.Enabled = True
						CheckStar_TSMI.Enabled = True
						CompStar_TSMI.Enabled = True
						RefStar_TSMI.Enabled = True
						CopyName_TSMI.Enabled = False
					End If
				End If
			End If

		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' Linear scan for the closest AAVSO comparison star. With an empty list it returns Nothing and
	''' leaves the distance at 9.99E+101, which fails every hit-radius test.
	''' </summary>
	Private Function FindNearestAAVSOCompStar(X As Double, Y As Double, ByRef NearestDistance As Double) As FitsFile.PhoransoStar
		Try
			NearestDistance = 9.99E+101
			Dim MinDistanceStar As FitsFile.PhoransoStar = Nothing
			For Each Star In ListOfAAVSOCompStars
				Dim StarDistance As Double = EuclideanDistance(X, Y, Star.X, Star.Y)
				If StarDistance < NearestDistance Then
					NearestDistance = StarDistance
					MinDistanceStar = Star
				End If
			Next
			Return MinDistanceStar
		Catch ex As Exception
			NearestDistance = 9.99E+101
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Deletes the xml and png files of an ID card and, when a card object is given, its in-memory
	''' copy. Nothing means the card currently being edited, named by TargetStar_TB and treated as
	''' active.
	''' </summary>
	Private Sub DeleteIDCardFilesAndMemory(ByVal mIDCard As IDCard)
		Try

			'	DO NOT destroy the IDCard object here
			Dim SafeName As String
			'Delete the IDCard xml file in the IDCards folder
			Dim IDCardFullFileName As String
			'Delete the IDCard image file in the IDCards folder
			Dim IDCardImageFullFileName As String

			Dim Active As Boolean
			If IsNothing(mIDCard) Then
				' ConvertToValidFileName turns the name into the file stem, so the name must go
				' through it the same way here as when the files were written.
				SafeName = ConvertToValidFileName(TargetStar_TB.Text, False)
				Active = True
			Else
				SafeName = ConvertToValidFileName(mIDCard.TargetName, False)
				Active = mIDCard.Active
			End If
			' Inactive cards live in an Inactives subfolder of IDCardsFolder, so the Active flag
			' selects which folder to delete from.
			If Active Then
				IDCardFullFileName = My.Forms.PhotoRT.IDCardsFolder & "\" & SafeName & ".xml"
				IDCardImageFullFileName = My.Forms.PhotoRT.IDCardsFolder & "\" & SafeName & ".png"
			Else
				IDCardFullFileName = My.Forms.PhotoRT.IDCardsFolder & "\" & "Inactives" & "\" & SafeName & ".xml"
				IDCardImageFullFileName = My.Forms.PhotoRT.IDCardsFolder & "\" & "Inactives" & "\" & SafeName & ".png"
			End If

			' Each delete has its own Try, so a missing or locked xml file does not prevent
			' removing the png.
			Try
				My.Computer.FileSystem.DeleteFile(IDCardFullFileName)
			Catch ex As Exception
			End Try
			Try
				My.Computer.FileSystem.DeleteFile(IDCardImageFullFileName)
			Catch ex As Exception
			End Try

			If IsSomething(mIDCard) Then	'The user DID NOT click the Abort/Cancel buttons. He wants to destroy the ID Card
				'Destroy any ID card held in the global memory variable mIDCardsMemory
				My.Forms.PhotoRT.mIDCardsMemory.DeleteIDCard(ConvertToValidFileName(mIDCard.TargetName, False))
			End If

		Catch ex As Exception
		End Try
	End Sub

	Private Sub SelectAsTargetStar_TSMI_Click(sender As Object, e As EventArgs) Handles TargetStar_TSMI.Click
		SelectAsTargetStar_TSMI_ClickInt()
		UpdateSaveIDCardButtonVisibility()
		Image_PB_Invalidate()
	End Sub

	''' <summary>
	''' Sets the right-clicked star as the only target.
	''' </summary>
	Private Sub SelectAsTargetStar_TSMI_ClickInt()
		Dim Catalog As String
		Dim StarID As String
		Dim TempString As String

		Try

			'	VARIABLE STAR SELECTION
			ListOfVSXTargetStars.Clear()		'Always start with clean lists
			ListOfRegularTargetStars.Clear()
			ListOfAAVSOTargetStars.Clear()

			If VarStarFound Then 'A VariableStar was right clicked upon
				TargetStar_TB.Text = SelectedVSXStar.Name
				StarName_TB.Text = SelectedVSXStar.Name
				ListOfVSXTargetStars.Add(SelectedVSXStar)

				' RA is divided by 15 to turn degrees into hours before formatting. Declination
				' goes through the same sexagesimal formatter without division.
				RA_TB.Text = PrettyPrintRA(Hours_Double_To_HHMMSS_String(SelectedVSXStar.RA / 15, 2), True, 0)
				DEC_TB.Text = PrettyPrintDeg(Hours_Double_To_HHMMSS_String(SelectedVSXStar.Dec, 2), True, 0)
				AAVSOdesignation_TB.Text = SelectedVSXStar.AUID
				'	REGULAR STAR PHOTOMETRY SELECTION

			Else
				' An AAVSO comparison star is named "AUID " plus its Id, and its coordinates are
				' left blank.
				If AAVSOCompStarFound Then
					TargetStar_TB.Text = "AUID " & SelectedAAVSOCompStar.PCS.Id
					ListOfAAVSOTargetStars.Add(SelectedAAVSOCompStar)

					RA_TB.Text = ""
					DEC_TB.Text = ""
					StarName_TB.Text = TargetStar_TB.Text
					AAVSOdesignation_TB.Text = SelectedAAVSOCompStar.PCS.Id
				Else
					ExtractPhotometricCatalogAndID_ES(SelectedCatalogStar, Catalog, StarID, TempString)
					TargetStar_TB.Text = Catalog & " " & StarID
					ListOfRegularTargetStars.Add(SelectedCatalogStar)

					RA_TB.Text = PrettyPrintRA(Hours_Double_To_HHMMSS_String(SelectedCatalogStar.RAd / 15, 2), True, 0)
					DEC_TB.Text = PrettyPrintDeg(Hours_Double_To_HHMMSS_String(SelectedCatalogStar.DEd, 2), True, 0)
					StarName_TB.Text = TargetStar_TB.Text
					AAVSOdesignation_TB.Text = ""
				End If
			End If

			' The window title is rebuilt from the new target name and the image file name,
			' shortened in the middle when too long.
			Text = GetTruncatedFormTitle("Variable ID Card of " & TargetStar_TB.Text & "  [" & ImageFileName & "]", "Mid")

		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' Adds the selected star to the reference list, stores the whole list in mIDCardsMemory under
	''' the current target name, and refreshes the drop-down. A target should be chosen first,
	''' because the target name is the key.
	''' </summary>
	Private Sub SelectAsRefStar_TSMI_Click(sender As Object, e As EventArgs) Handles RefStar_TSMI.Click

		Dim NewStarcatalogID As String	'=varCatalog in Equatorial Coordinate Entry
		Dim Catalog As String
		Dim StarID As String
		Dim TempString As String

		Try

			If AAVSOCompStarFound Then
				' Missing magnitudes are filled in before the star is stored, so the card memory
				' receives a star with magnitudes completed.
				ComputeMissingMagnitudes(SelectedAAVSOCompStar.PCS)
				ListOfRefStars.Add(SelectedAAVSOCompStar)
				NewStarcatalogID = "AUID " & SelectedAAVSOCompStar.PCS.Id
			Else
				ComputeMissingMagnitudes(SelectedCatalogStar.PCS)
				ListOfRefStars.Add(SelectedCatalogStar)
				ExtractPhotometricCatalogAndID_ES(SelectedCatalogStar, Catalog, StarID, TempString)
				NewStarcatalogID = Catalog & " " & StarID
			End If

			My.Forms.PhotoRT.mIDCardsMemory.UpdateIDCardPhoransoRefStars(TargetStar_TB.Text, ListOfRefStars)

			'Update the drop-down list of stars, after first clearing the drop-down list
			ListOfRefStarsIds.Add(NewStarcatalogID)
			' The DataSource is detached before Items is cleared, because a WinForms ComboBox does
			' not allow Items to be changed while it is bound.
			RefStars_CB.DataSource = Nothing
			RefStars_CB.Items.Clear()
			For Each Starcatalog In ListOfRefStarsIds
				RefStars_CB.Items.Add(Starcatalog)
			Next

			'Automatically "enable" the Ref checkbox
			RefStar_Enabled_CB.Checked = True

			' The selection is matched by string, so it must equal the text just added to
			' ListOfRefStarsIds.
			RefStars_CB.SelectedItem = NewStarcatalogID

			UpdateIDCardPicture(TargetStar_TB.Text)
			UpdateSaveIDCardButtonVisibility()

			Image_PB_Invalidate()
		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' The check star list holds exactly one entry: it is cleared before each add, so a new choice
	''' replaces the old one.
	''' </summary>
	Private Sub SelectAsCheckStar_TSMI_Click(sender As Object, e As EventArgs) Handles CheckStar_TSMI.Click
		Dim Catalog As String
		Dim StarID As String
		Dim TempString As String

		If AAVSOCompStarFound Then
			ComputeMissingMagnitudes(SelectedAAVSOCompStar.PCS)
			CheckStar_TB.Text = "AUID " & SelectedAAVSOCompStar.PCS.Id
			'Update only one entry in the List. The name has to match the TargetStar_TB.Text
			ListOfCheckStars.Clear()
			ListOfCheckStars.Add(SelectedAAVSOCompStar)
		Else
			ComputeMissingMagnitudes(SelectedCatalogStar.PCS)
			ExtractPhotometricCatalogAndID_ES(SelectedCatalogStar, Catalog, StarID, TempString)
			CheckStar_TB.Text = Catalog & " " & StarID
			'Update only one entry in the List. The name has to match the TargetStar_TB.Text
			ListOfCheckStars.Clear()
			ListOfCheckStars.Add(SelectedCatalogStar)
		End If

		' ListOfCheckStars(0) is always present here because one of the branches above has just
		' added it.
		My.Forms.PhotoRT.mIDCardsMemory.UpdateIDCardPhoransoCheckStar(TargetStar_TB.Text, ListOfCheckStars(0))

		UpdateIDCardPicture(TargetStar_TB.Text)
		UpdateSaveIDCardButtonVisibility()
		Image_PB_Invalidate()
	End Sub

	''' <summary>
	''' Same flow as the reference star handler, applied to comparison stars and their drop-down.
	''' </summary>
	Private Sub SelectAsCompStar_TSMI_Click(sender As Object, e As EventArgs) Handles CompStar_TSMI.Click

		Dim NewStarcatalogID As String
		Dim Catalog As String
		Dim StarID As String
		Dim TempString As String

		Try
			If AAVSOCompStarFound Then
				ComputeMissingMagnitudes(SelectedAAVSOCompStar.PCS)
				ListOfCompStars.Add(SelectedAAVSOCompStar)
				NewStarcatalogID = "AUID " & SelectedAAVSOCompStar.PCS.Id
			Else
				ComputeMissingMagnitudes(SelectedCatalogStar.PCS)
				ExtractPhotometricCatalogAndID_ES(SelectedCatalogStar, Catalog, StarID, TempString)
				ListOfCompStars.Add(SelectedCatalogStar)
				NewStarcatalogID = Catalog & " " & StarID
			End If

			My.Forms.PhotoRT.mIDCardsMemory.UpdateIDCardPhoransoCompStars(TargetStar_TB.Text, ListOfCompStars)

			'Update the drop-down list of stars, after first clearing the drop-down list
			ListOfCompStarsIds.Add(NewStarcatalogID)
			' The drop-down is rebuilt from ListOfCompStarsIds, so that list and ListOfCompStars
			' must be kept in step.
			CompStars_CB.DataSource = Nothing
			CompStars_CB.Items.Clear()
			For Each Starcatalog In ListOfCompStarsIds
				CompStars_CB.Items.Add(Starcatalog)
			Next

			CompStars_CB.SelectedItem = NewStarcatalogID

			'Automatically "enable" the comp checkbox
			CompStar_Enabled_CB.Checked = True

			UpdateIDCardPicture(TargetStar_TB.Text)
			UpdateSaveIDCardButtonVisibility()
			Image_PB_Invalidate()
		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' Uses the last variable star found; the menu item is enabled only when a variable star was
	''' hit.
	''' </summary>
	Private Sub CopyNameToClipboard_TSMI_Click(sender As Object, e As EventArgs) Handles CopyName_TSMI.Click
		Try
			Clipboard.SetText(SelectedVSXStar.Name)
		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' Shows the Save panel only when the card has a target, at least one enabled reference star
	''' and exactly one check star; otherwise a hint is shown in the status panel.
	''' </summary>
	Private Sub UpdateSaveIDCardButtonVisibility()

		Dim ShowSaveButton As Boolean = False

		'	List all conditions to require to make this button visible
		'	Need at least 1 Target star OR 1 AAVSO CompStar
		ShowSaveButton = (ListOfRegularTargetStars.Count = 1 OrElse ListOfVSXTargetStars.Count >= 1 OrElse ListOfAAVSOTargetStars.Count = 1)
		'	At least 1 photometry Ref star and exactly 1 Check star
		ShowSaveButton = ShowSaveButton AndAlso NbrOfPhotometrySelectedRefStars() >= 1 AndAlso ListOfCheckStars.Count = 1
		'	Photometry Comp stars are optional
		ShowSaveButton = ShowSaveButton AndAlso NbrOfPhotometrySelectedCompStars() >= 0

		If ShowSaveButton Then
			' The buttons panel is placed below the solver results box and given the width of the
			' Identify box, and the status panel is moved below the buttons panel.
			Buttons_Pnl.Top = SolverResults_GB.Top + SolverResults_GB.Height + HeightBetweenPanels
			Buttons_Pnl.Left = Identify_GB.Left
			Buttons_Pnl.Width = Identify_GB.Width

			Buttons_Pnl.BringToFront()
			Buttons_Pnl.Visible = True
			Status_Pnl.Visible = False
			' Making Save the AcceptButton lets Enter save the card once it is complete.
			AcceptButton = Save_Btn
			Status_Pnl.Top = Buttons_Pnl.Top + Buttons_Pnl.Height + HeightBetweenPanels
			My.Forms.PhotoRT.WriteStatus(Me, "Click Save IDCard to conclude the Target variable identification", False, 1)
		Else
			Buttons_Pnl.Visible = False
			Status_Pnl.Visible = True
			My.Forms.PhotoRT.WriteStatus(Me, "Use the right mouse button to select Target-Ref-Check-Comp stars", False, 1)
		End If
	End Sub

	''' <summary>
	''' Counts only reference stars that are not marked Disabled, so disabled stars do not satisfy
	''' the Save requirement.
	''' </summary>
	Private Function NbrOfPhotometrySelectedRefStars() As Short
		Dim Count As Short = 0
		For Each mStar In ListOfRefStars		' As FitsFile.PhoransoStar
			If Not mStar.Disabled Then Count += 1
		Next
		Return Count
	End Function

	''' <summary>
	''' Counts comparison stars that are not marked Disabled, in the same way as the reference star
	''' count.
	''' </summary>
	Private Function NbrOfPhotometrySelectedCompStars() As Short
		Dim Count As Short = 0
		For Each mStar In ListOfCompStars		' As FitsFile.PhoransoStar
			If Not mStar.Disabled Then Count += 1
		Next
		Return Count
	End Function

	''' <summary>
	''' Shows a tooltip for a catalog star unless the aperture tool is open or callouts are turned
	''' off.
	''' </summary>
	Private Sub ShowCatalogStarToolTip(CatStar As FitsFile.PhoransoStar, x As Integer, y As Integer)
		Try
			If ApertureToolFormVisible Then Exit Sub			'	ApertureTool is active. Must not be intrusive
			If My.Forms.PhotoRT.PM.MainLevel.SelectedCallOutType = IDCardSettingsForm.CallOutType.None Then Exit Sub	'	Callouts are turned off
			Dim AAVSOCompStar As FitsFile.PhoransoStar
			' When AAVSO comparison stars are shown and one matches this catalog star, its AAVSO
			' tooltip is shown in place of the catalog tooltip.
			If My.Forms.PhotoRT.PM.IDCard.ShowAAVSOCompStars AndAlso GetMatchingAAVSOCompStar(CatStar, AAVSOCompStar) Then
				ShowAAVSOCompStarToolTip(AAVSOCompStar, x, y)
			Else
				ShowCatalogStarToolTipInt(CatStar, x, y)
			End If

		Catch ex As Exception
		End Try
	End Sub

End Class
