' Option Compare Text makes every string comparison in this file case-insensitive, including the
' catalog tests such as Catalog = "AUID" and the name comparison in the edit path. The file turns
' a stored ID card into catalog star objects on the form. It also resolves a typed star name into
' coordinates and chart data. LoadIDCard picks the card, matches its reference, comparison and
' check stars against ListOfAAVSOCompStars or the image's photometric catalog, fills the combo
' boxes, and then projects the target star to pixels. The lookup path clears ListOfAAVSOCompStars
' and hands it to AAVSO_GetUIDChartId, and LoadIDCard matches AUID stars against that same list.
' CalculateXYCoordsOfRefCheckCompStars works on the three lists that LoadIDCard fills.
Option Compare Text

Imports System.Math
Imports PhotoRT.Base
Imports System.Numerics
Imports Accord.MachineLearning

Partial Public Class IDCardForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True only when a card is found and every step up to the target projection finishes.
    ''' Any exception is swallowed, and the function then falls through to its default return value
    ''' of False, which can leave the lists and controls partly filled.
    ''' </summary>
    Private Function LoadIDCard() As Boolean
        Try
            Dim PhotoStar As APR.PhotometricStar
            Dim Catalog As String
            Dim ID As String
            Dim PStar As FitsFile.PhoransoStar
            Dim SelectedCatalogItem As String
            Dim CandidateId As String
            Dim PhotoStarCandidate As APR.PhotometricStar
            Dim PhoransoStarCandidate As FitsFile.PhoransoStar
            Dim Distance As Double
            Dim XPos As Double
            Dim YPos As Double

            ' An empty target box is filled from the FITS OBJECT keyword. If that keyword is empty
            ' too, the star name box is used instead.
            If TargetStar_TB.Text = "" Then
                TargetStar_TB.Text = FitsFile.GetKeyValue("OBJECT")
                If TargetStar_TB.Text = "" Then
                    TargetStar_TB.Text = StarName_TB.Text
                Else
                    Dim TrimmedObjectName As String
                    TrimmedObjectName = Nothing
                    ' The first trimmed variant of the OBJECT name that has a card replaces the
                    ' box text. If no variant matches, the function returns False before any list
                    ' is touched. mIDCard is passed alongside, and the loops below read from it.
                    For Each CandidateName As String In IterateTrimmedNames(TargetStar_TB.Text)
                        If My.Forms.PhotoRT.mIDCardsMemory.IDCardExists(CandidateName, mIDCard) Then
                            TrimmedObjectName = CandidateName
                            Exit For
                        End If
                    Next
                    If TrimmedObjectName IsNot Nothing Then
                        TargetStar_TB.Text = TrimmedObjectName
                    Else
                        Return False
                    End If
                End If
            End If
            ' This check runs for every route to a name, including a name typed by the user and
            ' the star name fallback.
            If My.Forms.PhotoRT.mIDCardsMemory.IDCardExists(TargetStar_TB.Text, mIDCard) = False Then
                Return False
            End If

            ' ExtractPhotometricCatalogAndID splits each card entry into a catalog name and an ID.
            ' The catalog name picks one of three branches: the AAVSO chart list, the image
            ' catalog, or nothing.
            For Each PhotoStar In mIDCard.ListOfRefStars
                ExtractPhotometricCatalogAndID(PhotoStar, Catalog, ID)

                If Catalog = "AUID" Then
                    Dim PStar1 As New FitsFile.PhoransoStar
                    ' The first chart star in list order that lies within 1/600 (in
                    ' AngularSeparation's units) is taken, which is not necessarily the nearest
                    ' one. If none is found, PStar1 stays a freshly created object, and the PCS.Id
                    ' test below then decides whether it is kept.
                    For Each PStar In ListOfAAVSOCompStars
                        Dim Distance1 As Double
                        Distance1 = AngularSeparation(PhotoStar.RAd, PhotoStar.DEd, PStar.PCS.RAd, PStar.PCS.DEd)
                        If Distance1 < 0.0016666666666666668 Then
                            PStar1 = PStar
                            Exit For
                        End If
                    Next

                    If IsSomething(PStar1) AndAlso IsSomething(PStar1.PCS.Id) Then
                        ' The card's magnitudes, errors, labels and position overwrite the chart
                        ' star's values. Usage "R" tags the star as a reference star.
                        CopyContentsFromPhotometricStarToPhoransoStar(PhotoStar, PStar1)
                        PStar1.Usage = "R"
                        ListOfRefStars.Add(PStar1)
                        SelectedCatalogItem = "AUID " & PStar1.PCS.Id
                        ' Every add pushes to a star list and to its ID list together, so index 0
                        ' of both lists names the same star. The combo box code relies on this.
                        ListOfRefStarsIds.Add(SelectedCatalogItem)
                    End If
                ElseIf Catalog = "UCAC4" OrElse Catalog = "APASS DR10" Then
                    ' While a PNG file is shown, UCAC4 and APASS DR10 stars are skipped entirely,
                    ' so only AUID stars appear.
                    If ShowingPngFile Then Continue For
                    Dim PStar1 As New FitsFile.PhoransoStar
                    ' -1 marks an image centre and radius not yet computed. They are solved once
                    ' and cached on FitsFile, and the radius is widened by 25%, so 0.5 becomes
                    ' 0.625. The comparison and check lookups below repeat this test, since
                    ' their reference stars may all be chart stars.
                    If FitsFile.ImageCenterRAd = -1 OrElse FitsFile.ImageCenterDEd = -1 OrElse FitsFile.ImageRadiusd = -1 Then
                        FitsFile.Solver.GetImageCenterRAdDEdRadiusd(FitsFile.ImageCenterRAd, FitsFile.ImageCenterDEd, FitsFile.ImageRadiusd)
                        FitsFile.ImageRadiusd *= 1.25
                    End If
                    ' The search first uses the catalog stars already loaded. If it finds nothing,
                    ' the catalog for the image area is loaded and the search runs once more. Only
                    ' the reference loop reloads, so the comparison and check lookups depend on a
                    ' list that is already loaded.
                    PStar1 = FitsFile.PhotometricCatalog.FindNearestCatalogStar(PhotoStar.RAd, PhotoStar.DEd, FitsFile.ImageCenterRAd, FitsFile.ImageCenterDEd, FitsFile.ImageRadiusd)
                    If IsSomething(PStar1) Then
                        PStar1.Disabled = PhotoStar.Disabled
                        ListOfRefStars.Add(PStar1)
                        ' Both UCAC4 and APASS DR10 IDs go through UCAC4IdConverter to build the
                        ' combo text.
                        ListOfRefStarsIds.Add(Catalog & " " & UCAC4IdConverter(ID))
                    Else
                        FitsFile.PhotometricCatalog.GetListOfCatalogStarsForImage(FitsFile, My.Forms.PhotoRT.PM, FitsFile.ImageCenterRAd, FitsFile.ImageCenterDEd, FitsFile.ImageRadiusd)
                        PStar1 = FitsFile.PhotometricCatalog.FindNearestCatalogStar(PhotoStar.RAd, PhotoStar.DEd, FitsFile.ImageCenterRAd, FitsFile.ImageCenterDEd, FitsFile.ImageRadiusd)
                        If IsSomething(PStar1) Then
                            PStar1.Disabled = PhotoStar.Disabled
                            ListOfRefStars.Add(PStar1)
                            ListOfRefStarsIds.Add(Catalog & " " & UCAC4IdConverter(ID))
                        End If
                    End If
                Else
                    ' This catalog is not supported
                End If
            Next

            ' If no reference star was added, ListOfRefStarsIds(0) throws. The outer Catch then
            ' makes LoadIDCard return False before the comparison, check and target steps run.
            If RefStars_CB.Visible OrElse ShowingPngFile Then
                RefStars_CB.DataSource = Nothing
                RefStars_CB.Items.Clear()
                For Each SelectedCatalogItem In ListOfRefStarsIds
                    RefStars_CB.Items.Add(SelectedCatalogItem)
                Next
                RefStars_CB.SelectedItem = ListOfRefStarsIds(0)
                RefStar_Enabled_CB.Checked = Not ListOfRefStars(0).Disabled
            End If

            ' This loop repeats the reference logic with Usage "C" and does not reload the
            ' catalog.
            For Each PhotoStarCandidate In mIDCard.ListOfCompStars
                ExtractPhotometricCatalogAndID(PhotoStarCandidate, Catalog, ID)

                If Catalog = "AUID" Then
                    Dim PStar1 As New FitsFile.PhoransoStar
                    For Each PStar In ListOfAAVSOCompStars
                        Distance = AngularSeparation(PhotoStarCandidate.RAd, PhotoStarCandidate.DEd, PStar.PCS.RAd, PStar.PCS.DEd)
                        If Distance < 0.0016666666666666668 Then
                            PStar1 = PStar
                            Exit For
                        End If
                    Next

                    If IsSomething(PStar1) AndAlso IsSomething(PStar1.PCS.Id) Then
                        CopyContentsFromPhotometricStarToPhoransoStar(PhotoStarCandidate, PStar1)
                        PStar1.Usage = "C"
                        ListOfCompStars.Add(PStar1)
                        CandidateId = "AUID " & PStar1.PCS.Id
                        ListOfCompStarsIds.Add(CandidateId)
                    End If
                ElseIf Catalog = "UCAC4" OrElse Catalog = "APASS DR10" Then
                    If ShowingPngFile Then Continue For
                    Dim PStar1 As New FitsFile.PhoransoStar
                    If FitsFile.ImageCenterRAd = -1 OrElse FitsFile.ImageCenterDEd = -1 OrElse FitsFile.ImageRadiusd = -1 Then
                        FitsFile.Solver.GetImageCenterRAdDEdRadiusd(FitsFile.ImageCenterRAd, FitsFile.ImageCenterDEd, FitsFile.ImageRadiusd)
                        FitsFile.ImageRadiusd *= 1.25
                    End If
                    PStar1 = FitsFile.PhotometricCatalog.FindNearestCatalogStar(PhotoStarCandidate.RAd, PhotoStarCandidate.DEd, FitsFile.ImageCenterRAd, FitsFile.ImageCenterDEd, FitsFile.ImageRadiusd)
                    If IsSomething(PStar1) Then
                        PStar1.Disabled = PhotoStarCandidate.Disabled
                        ListOfCompStars.Add(PStar1)
                        ListOfCompStarsIds.Add(Catalog & " " & UCAC4IdConverter(ID))
                    End If
                Else
                    ' This catalog is not supported
                End If
            Next

            If CompStars_CB.Visible OrElse ShowingPngFile Then
                CompStars_CB.DataSource = Nothing
                CompStars_CB.Items.Clear()
                For Each SelectedCatalogItem In ListOfCompStarsIds
                    CompStars_CB.Items.Add(SelectedCatalogItem)
                Next
                ' Here an empty comparison list is absorbed by the inner Try, so loading goes on
                ' to the check star.
                Try
                    CompStars_CB.SelectedItem = ListOfCompStarsIds(0)
                    CompStar_Enabled_CB.Checked = Not ListOfCompStars(0).Disabled
                Catch ex As Exception

                End Try
            End If

            ' The card holds a single check star, taken through the same catalog branches. Only
            ' the AUID branch sets Usage "Chk" and copies the card values. The catalog branch adds
            ' the catalog star as it is.
            PhotoStarCandidate = mIDCard.CheckStar
            ExtractPhotometricCatalogAndID(PhotoStarCandidate, Catalog, ID)

            If Catalog = "AUID" Then
                Dim PStar1 As New FitsFile.PhoransoStar
                For Each PhoransoStarCandidate In ListOfAAVSOCompStars
                    Dim Distance1 As Double
                    Distance1 = AngularSeparation(PhotoStarCandidate.RAd, PhotoStarCandidate.DEd, PhoransoStarCandidate.PCS.RAd, PhoransoStarCandidate.PCS.DEd)
                    If Distance1 < 0.0016666666666666668 Then
                        PStar1 = PhoransoStarCandidate
                        Exit For
                    End If
                Next

                If IsSomething(PStar1) AndAlso IsSomething(PStar1.PCS.Id) Then
                    CopyContentsFromPhotometricStarToPhoransoStar(PhotoStarCandidate, PStar1)
                    PStar1.Usage = "Chk"
                    ListOfCheckStars.Add(PStar1)
                    If CheckStar_TB.Visible OrElse ShowingPngFile Then
                        CheckStar_TB.Text = "AUID " & PStar1.PCS.Id
                    End If
                End If
            ElseIf Catalog = "UCAC4" OrElse Catalog = "APASS DR10" Then
                If Not ShowingPngFile Then
                    Dim PStar1 As New FitsFile.PhoransoStar
                    If FitsFile.ImageCenterRAd = -1 OrElse FitsFile.ImageCenterDEd = -1 OrElse FitsFile.ImageRadiusd = -1 Then
                        FitsFile.Solver.GetImageCenterRAdDEdRadiusd(FitsFile.ImageCenterRAd, FitsFile.ImageCenterDEd, FitsFile.ImageRadiusd)
                        FitsFile.ImageRadiusd *= 1.25
                    End If
                    PStar1 = FitsFile.PhotometricCatalog.FindNearestCatalogStar(PhotoStarCandidate.RAd, PhotoStarCandidate.DEd, FitsFile.ImageCenterRAd, FitsFile.ImageCenterDEd, FitsFile.ImageRadiusd)
                    If IsSomething(PStar1) Then
                        ListOfCheckStars.Add(PStar1)
                        If CheckStar_TB.Visible OrElse ShowingPngFile Then
                            CheckStar_TB.Text = Catalog & " " & UCAC4IdConverter(ID)
                        End If
                    End If
                End If
            Else
                ' This catalog is not supported
            End If

            ' The target's sky position is converted to pixels and passed to the right-mouse-up
            ' handler, as though the user had clicked the target on the image.
            PhotoStar = mIDCard.TargetStar
            FitsFile.Solver.RADecDegreesToPixelXY(PhotoStar.RAd, PhotoStar.DEd, XPos, YPos)
            ImagePB_RightMouseUpInt(XPos, YPos)

            Return True
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' The card's values are copied into a catalog star. Position goes to PhorStar.RAd and DEd, not
    ''' to PCS, and the magnitudes go to PCS. Upper-case bands map to the Big fields and to B and V.
    ''' The S-prefixed bands map to the lower-case u, g, r, i and z fields. An exception stops the
    ''' copy midway, leaving the fields copied so far.
    ''' </summary>
    Private Sub CopyContentsFromPhotometricStarToPhoransoStar(PhotomStar As APR.PhotometricStar, ByRef PhorStar As FitsFile.PhoransoStar)
        Try
            PhorStar.Disabled = PhotomStar.Disabled
            PhorStar.RAd = PhotomStar.RAd
            PhorStar.DEd = PhotomStar.DEd

            PhorStar.PCS.Label = PhotomStar.Label
            PhorStar.PCS.BigUmag = PhotomStar.U
            PhorStar.PCS.BigU_sig = PhotomStar.Uerr
            PhorStar.PCS.BigUcalc = PhotomStar.Ucalc

            PhorStar.PCS.Bmag = PhotomStar.B
            PhorStar.PCS.B_sig = PhotomStar.Berr
            PhorStar.PCS.Bcalc = PhotomStar.Bcalc

            PhorStar.PCS.Vmag = PhotomStar.V
            PhorStar.PCS.V_sig = PhotomStar.Verr
            PhorStar.PCS.Vcalc = PhotomStar.Vcalc

            PhorStar.PCS.BigRmag = PhotomStar.R
            PhorStar.PCS.BigR_sig = PhotomStar.Rerr
            PhorStar.PCS.BigRcalc = PhotomStar.Rcalc

            PhorStar.PCS.BigImag = PhotomStar.I
            PhorStar.PCS.BigI_sig = PhotomStar.Ierr
            PhorStar.PCS.BigIcalc = PhotomStar.Icalc

            PhorStar.PCS.umag = PhotomStar.SU
            PhorStar.PCS.u_sig = PhotomStar.SUerr
            PhorStar.PCS.ucalc = PhotomStar.SUcalc

            PhorStar.PCS.gmag = PhotomStar.SG
            PhorStar.PCS.g_sig = PhotomStar.SGerr
            PhorStar.PCS.gcalc = PhotomStar.SGcalc

            PhorStar.PCS.rmag = PhotomStar.SR
            PhorStar.PCS.r_sig = PhotomStar.SRerr
            PhorStar.PCS.rcalc = PhotomStar.SRcalc

            PhorStar.PCS.imag = PhotomStar.SI
            PhorStar.PCS.i_sig = PhotomStar.SIerr
            PhorStar.PCS.icalc = PhotomStar.SIcalc

            PhorStar.PCS.zmag = PhotomStar.SZ
            PhorStar.PCS.z_sig = PhotomStar.SZerr
            PhorStar.PCS.zcalc = PhotomStar.SZcalc

            PhorStar.PCS.Comment = PhotomStar.Comment
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' For each star in the reference, comparison and check lists, the PCS coordinates are
    ''' converted to pixels, and X and Y are passed as output arguments. An exception ends the whole
    ''' pass, so later stars keep their old X and Y.
    ''' </summary>
    Private Sub CalculateXYCoordsOfRefCheckCompStars()
        Dim PhorStar As FitsFile.PhoransoStar

        Try
            For Each PhorStar In ListOfRefStars
                ' AUID stars are skipped. Their card position was copied into RAd and DEd rather
                ' than PCS, so converting PCS here would not use it.
                If PhorStar.PCS.Source = PhotometricCatalogBase.CatalogSource.AUID Then Continue For
                FitsFile.Solver.RADecDegreesToPixelXY(PhorStar.PCS.RAd, PhorStar.PCS.DEd, PhorStar.X, PhorStar.Y)
            Next

            For Each PhorStar In ListOfCompStars
                If PhorStar.PCS.Source = PhotometricCatalogBase.CatalogSource.AUID Then Continue For
                FitsFile.Solver.RADecDegreesToPixelXY(PhorStar.PCS.RAd, PhorStar.PCS.DEd, PhorStar.X, PhorStar.Y)
            Next

            For Each PhorStar In ListOfCheckStars
                If PhorStar.PCS.Source = PhotometricCatalogBase.CatalogSource.AUID Then Continue For
                FitsFile.Solver.RADecDegreesToPixelXY(PhorStar.PCS.RAd, PhorStar.PCS.DEd, PhorStar.X, PhorStar.Y)
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' One button serves both modes. Both internal routines catch their own exceptions, so this
    ''' final WaitCursor(False) always runs and restores the cursor after any early exit.
    ''' </summary>
    Private Sub AAVSOLookUp_Btn_Click(sender As Object, e As EventArgs) Handles AAVSOLookUp_Btn.Click
        If OpenInEditMode Then
            EditIDCard_Btn_Int()
        Else
            AAVSOLookUp_Btn_Int()
        End If
        WaitCursor(False)
    End Sub

    ''' <summary>
    ''' Resolves a typed star name. It first tries the AAVSO VSP chart lookup, then SIMBAD
    ''' coordinates, and finally manual entry confirmed with Apply. Each outcome sets FormStatus and
    ''' refreshes the form through UpdateForm.
    ''' </summary>
    Private Sub AAVSOLookUp_Btn_Int()
        Try
            Dim RA As Double
            Dim DEC As Double
            Dim RAText As String
            Dim DECText As String
            Dim AAVSOChartIdText As String
            Dim AAVSOChartId As String
            Dim Found As Boolean
            Dim AAVSOdesignation As String
            Dim TargetStarName As String
            Dim AlreadyExistMsgbox As Boolean
            Dim ExistingTargetStar As String

            RA_TB.Text = ""
            DEC_TB.Text = ""
            AAVSOdesignation_TB.Text = ""
            AAVSOChartId_TB.Enabled = False
            AlreadyExistMsgbox = False
            Apply_Btn.Visible = False
            ' The form is reset to Init only when it is in another state, so UpdateForm is not run
            ' twice for nothing.
            If FormStatus <> eFormStatus.Init Then
                FormStatus = eFormStatus.Init
                UpdateForm()
            End If
            If Not InternetOK() Then
                MsgBox("No Internet connection found", MsgBoxStyle.Exclamation, "Cannot perform lookup")
                Exit Sub
            End If

            StarName_TB.Text = StarName_TB.Text.Trim
            If StarName_TB.Text = "" Then
                MsgBox("You have to enter a valid star name", MsgBoxStyle.Exclamation, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                StarName_TB.Text = ""
                Exit Sub
            End If
            Me.Text = GetTruncatedFormTitle("Variable ID Card of " & StarName_TB.Text, "Start")
            ' AlreadyExistMsgbox records that the user has already been warned. The later check on
            ' the resolved name then does not ask a second time. Answering No closes the form.
            If My.Forms.PhotoRT.mIDCardsMemory.IDCardExists(StarName_TB.Text) Then
                AlreadyExistMsgbox = True
                Dim Resp As MsgBoxResult
                Resp = MsgBox("ID Card of " & StarName_TB.Text & " already exists. Continue?", MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, "Warning")
                If Resp = MsgBoxResult.No Then
                    Me.Close()
                    Exit Sub
                End If
            End If
            AAVSOLookUp_Btn.Enabled = False

            ' The chart star list is emptied before each lookup, so AUID matching in LoadIDCard
            ' only sees stars from this lookup.
            ListOfAAVSOCompStars.Clear()

            My.Forms.PhotoRT.WriteStatus(Me, "Retrieving AAVSO chart info of " & StarName_TB.Text & ". This may take a while ...", False, 1)
            AAVSOChartIdText = AAVSOChartId_TB.Text
            AAVSOChartId = AAVSOChartIdText.Trim()
            ExistingTargetStar = ""
            ' A non-numeric FOV makes CInt throw. That lands in the Catch below, which switches to
            ' manual coordinate entry.
            Dim ChartIdFOV As Integer = CInt(AAVSOChartFOV_TB.Text)
            ' The lookup runs at most twice. For example, a first failure raises TryCount from 0
            ' to 1 and loops again. After the second call, TryCount < 1 is false, so the loop
            ' exits whatever was found.
            Dim TryCount As Int16 = 0
            Do
                Found = AAVSO_GetUIDChartId(StarName_TB.Text, TargetStarName, AAVSOdesignation, AAVSOChartId, RAText, DECText, ListOfAAVSOCompStars, ExistingTargetStar, ChartIdFOV, False)
                If Found = False AndAlso TryCount < 1 Then
                    TryCount += 1
                Else
                    Exit Do
                End If
            Loop
            ' A chart ID the user typed wins over whatever AAVSOChartId holds after the lookup.
            ' The untrimmed text is restored.
            If AAVSOChartIdText <> "" Then
                AAVSOChartId = AAVSOChartIdText
            End If

            If Found Then
                Me.Text = GetTruncatedFormTitle("Variable ID Card of " & TargetStarName, "Start")
                ' The RA text is passed through CheckAndCorrectRA before it is formatted for
                ' display.
                CheckAndCorrectRA(RAText)
                StarName_TB.Text = TargetStarName
                RA_TB.Text = PrettyPrintRA(RAText, True, 2)
                DEC_TB.Text = PrettyPrintDeg(DECText, True, 2)
                ' The resolved name is stored on the main form's IDCard, not only in the text box.
                My.Forms.PhotoRT.PM.IDCard.StarName = TargetStarName
                AAVSOdesignation_TB.Text = AAVSOdesignation
                AAVSOChartId_TB.Text = AAVSOChartId
                LoadAAVSOChart_Btn.Enabled = True

                My.Forms.PhotoRT.WriteStatus(Me, "Select an image or chart to identify the comparison stars", False, 1)

                ' The lookup can return a formal name that differs from what was typed, so the
                ' card existence check is repeated on that name.
                If AlreadyExistMsgbox = False AndAlso My.Forms.PhotoRT.mIDCardsMemory.IDCardExists(TargetStarName) Then
                    Dim Resp As MsgBoxResult
                    Resp = MsgBox("ID Card of " & StarName_TB.Text & " already exists. Continue?", MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, "Warning")
                    If Resp = MsgBoxResult.No Then
                        Me.Close()
                        Exit Sub
                    End If
                End If
                Apply_Btn.Visible = False

            Else
                ' When AAVSO fails, the coordinate, chart ID and designation boxes are enabled for
                ' editing.
                AAVSOdesignation_TB.Text = ""
                AAVSOChartId_TB.Text = ""
                LoadAAVSOChart_Btn.Enabled = False
                RA_TB.Enabled = True
                DEC_TB.Enabled = True
                AAVSOChartId_TB.Enabled = True
                AAVSOdesignation_TB.Enabled = True
                WaitCursor(False)
                MsgBox("Target star not found on AAVSO VSP website. Looking up variable in SIMBAD", MsgBoxStyle.Exclamation, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                My.Forms.PhotoRT.WriteStatus(Me, "Target star not found on AAVSO VSP website. Looking up variable in SIMBAD", False, 1)
                Found = SIMBAD_GetCoords(StarName_TB.Text, RA, DEC)
                If Found Then
                    ' SIMBAD gives RA in degrees, and dividing by 15 turns it into hours for the
                    ' HHMMSS formatter, so 150 becomes 10. DEC uses the same formatter without
                    ' scaling.
                    RA /= 15
                    RA_TB.Text = PrettyPrintRA(Hours_Double_To_HHMMSS_String(RA, 2), True, 2)
                    DEC_TB.Text = PrettyPrintDeg(Hours_Double_To_HHMMSS_String(DEC, 2), True, 2)
                    My.Forms.PhotoRT.WriteStatus(Me, "Select an image or chart to identify the comparison stars", False, 1)
                Else
                    RA_TB.Text = ""
                    DEC_TB.Text = ""
                    AAVSOdesignation_TB.Text = ""
                    AAVSOChartId_TB.Text = ""
                    My.Forms.PhotoRT.WriteStatus(Me, "", False, 1)
                    MsgBox("Target star not found on SIMBAD website. Enter coordinates manually. Then press Apply button", MsgBoxStyle.Exclamation, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                    ' The user must type coordinates and press Apply. Apply_Button_Click is what
                    ' marks the identification as completed.
                    Apply_Btn.Visible = True
                    AAVSOLookUp_Btn.Enabled = False
                End If
            End If

            ' A SIMBAD hit also counts as completed, even though no AAVSO chart or designation was
            ' found.
            If Found Then
                FormStatus = eFormStatus.StarIdentificationCompleted
            Else
                FormStatus = eFormStatus.StarIdentificationFailed
            End If
            WaitCursor(False)
            UpdateForm()

        Catch ex As Exception
            ' Any exception in the lookup switches the form to manual entry. The Apply button is
            ' shown and the lookup button is re-enabled for another attempt.
            My.Forms.PhotoRT.WriteStatus(Me, "", False, 1)
            SelectReferenceImage_GB.Enabled = False
            Comment_GB.Enabled = False
            Apply_Btn.Visible = True
            AAVSOLookUp_Btn.Enabled = True
            MsgBox("Could not retrieve coordinates. Enter them manually" & vbCrLf &
                   "Then press Apply button", MsgBoxStyle.Exclamation, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
        End Try
    End Sub

    ''' <summary>
    ''' Fills the form from an existing card instead of looking the star up online. The typed name
    ''' is tried first. If that fails, the formal VSX name is tried when it differs from the typed
    ''' name, and on a match it replaces the typed name.
    ''' </summary>
    Private Sub EditIDCard_Btn_Int()
        Try
            If StarName_TB.Text.Trim = "" Then
                MsgBox("You have to enter a valid star name first", MsgBoxStyle.Exclamation, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                Exit Sub
            End If
            Dim ExistingTargetStar As New IDCard
            WaitCursor(True)

            If My.Forms.PhotoRT.mIDCardsMemory.IDCardExists(StarName_TB.Text, ExistingTargetStar) = False Then
                Dim VSXNameExists As Boolean = False
                Dim VSXName As String
                VSXName = AAVSO_RetrieveFormalVSXName(StarName_TB.Text, True, False)
                If VSXName <> StarName_TB.Text Then
                    If My.Forms.PhotoRT.mIDCardsMemory.IDCardExists(VSXName, ExistingTargetStar) = True Then
                        VSXNameExists = True
                        StarName_TB.Text = VSXName
                    End If
                End If
                If VSXNameExists = False Then
                    ' Leaving here keeps the wait cursor on. The click handler's WaitCursor(False)
                    ' clears it.
                    MsgBox("ID Card of " & StarName_TB.Text & " does not exist", MsgBoxStyle.Exclamation, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                    Exit Sub
                End If
            End If
            ' The card stores RA in degrees, so dividing by 15 gives hours for the HHMMSS text.
            ' DEC is passed through unscaled.
            RA_TB.Text = PrettyPrintRA(Hours_Double_To_HHMMSS_String(ExistingTargetStar.TargetStar.RAd / 15, 2), True, 2)
            RA_TB.Enabled = True
            DEC_TB.Text = PrettyPrintDeg(Hours_Double_To_HHMMSS_String(ExistingTargetStar.TargetStar.DEd, 2), True, 2)
            DEC_TB.Enabled = True
            AAVSOChartId_TB.Text = ExistingTargetStar.ChartID
            AAVSOChartId_TB.Enabled = True
            AAVSOdesignation_TB.Text = ExistingTargetStar.Designation
            AAVSOdesignation_TB.Enabled = True
            AAVSOChartFOV_TB.Enabled = True
            Comment_TB.Text = ExistingTargetStar.Comment

            FormStatus = eFormStatus.StarIdentificationCompleted
            UpdateForm()
            WaitCursor(False)
        Catch ex As Exception
            WaitCursor(False)
        End Try
    End Sub

    ''' <summary>
    ''' Marks identification as completed with whatever coordinates are in the boxes. Nothing is
    ''' validated here.
    ''' </summary>
    Private Sub Apply_Button_Click(sender As Object, e As EventArgs) Handles Apply_Btn.Click
        FormStatus = eFormStatus.StarIdentificationCompleted
        UpdateForm()
        Apply_Btn.Visible = False
    End Sub

End Class
