' A window for editing one star's catalog record. The constructor copies the star's id, position,
' label, comment, photometry selection and ten band magnitudes with their errors into a private
' descriptor, and FillForm displays it. Each magnitude box is parsed by ParseMagString when it
' loses focus and stored in the descriptor; text that fails to parse makes FillForm redisplay the
' stored values instead. Apply writes the comment, the selection and the magnitudes back to Star,
' passes it to the parent form through ApplyEditIDCardChanges and closes, and closing unregisters
' the window from that parent. Callers construct the form and then call Initialize, which sets the
' parent and shows it; Option Compare Text makes the "Check" and band comparisons ignore case.
Option Compare Text
Public Class IDCardEditStarForm
    ''' <summary>
    ''' The star being edited. Only Apply_Btn_Click writes to it, setting its PCS magnitudes, errors
    ''' and comment and its Disabled flag, and then hands it to the parent form.
    ''' </summary>
    Public Star As FitsFile.PhoransoStar
    ''' <summary>
    ''' Holds the display name that UCAC4IdConverter produced in the constructor, the same value
    ''' stored in StarDescriptor.Name.
    ''' </summary>
    Public StarId As String
    ''' <summary>
    ''' Goes into the window title, hides the photometry checkbox when it equals "Check" in any
    ''' letter case, and is passed back to the parent on Apply.
    ''' </summary>
    Public StarType As String
    ''' <summary>
    ''' Working copy of the star's editable values. Every text box and the checkbox read from it and
    ''' write to it, so nothing reaches Star until Apply.
    ''' </summary>
    Private StarDescriptor As New cStarDescriptor
    ''' <summary>
    ''' Set only by Initialize; both Apply and the FormClosing handler call into it.
    ''' </summary>
    Private ParentIDCardForm As IDCardForm
    Private FormLoaded As Boolean
    ''' <summary>
    ''' Makes the form a child of the main window, refreshes the main menu, and hooks clicks on
    ''' every control so that a click anywhere raises the window.
    ''' </summary>
    Private Sub Form_Loading(sender As Object, e As System.EventArgs) Handles MyBase.Load
        MdiParent = PhotoRT
        PhotoRT.UpdateMainMenuItemsVisibility()
        HandleClickRecursive(Me)
        FormLoaded = True
    End Sub
    ''' <summary>
    ''' Walks the whole control tree depth first, adding Control_Click to the container and to each
    ''' nested control, so clicks on labels or boxes also bring the form forward.
    ''' </summary>
    Protected Sub HandleClickRecursive(Container As Control)
        AddHandler Container.Click, AddressOf Control_Click
        For Each Ctrl As Control In Container.Controls
            AddHandler Ctrl.Click, AddressOf Control_Click
            HandleClickRecursive(Ctrl)
        Next Ctrl
    End Sub
    Private Sub Control_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        BringToFront()
    End Sub
    ''' <summary>
    ''' Unregisters from the parent. An exception here, such as a missing parent, is swallowed.
    ''' </summary>
    Private Sub Close_Click(sender As Object, e As System.EventArgs) Handles Me.FormClosing
        Try
            ParentIDCardForm.CloseEditStarForm(Me)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Mouse clicks, activation and the start of a resize all go through
    ''' PhotoRT.ExtendedBringToFront rather than the plain BringToFront used for control clicks.
    ''' </summary>
    Private Sub Form_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        PhotoRT.ExtendedBringToFront(Me)
    End Sub
    Private Sub Form_Activate(sender As Object, e As System.EventArgs) Handles Me.Activated
        PhotoRT.ExtendedBringToFront(Me)
    End Sub
    Private Sub Form_ResizeBeginChanged(sender As Object, e As System.EventArgs) Handles Me.ResizeBegin
        PhotoRT.ExtendedBringToFront(Me)
    End Sub
    ''' <summary>
    ''' Must run after the constructor. It stores the parent that Apply and FormClosing depend on,
    ''' places this window at the parent's top right with remembered placement, and shows it.
    ''' </summary>
    Public Sub Initialize(mParentIDCardForm As IDCardForm)
        ParentIDCardForm = mParentIDCardForm
        ParentChildWindowPlacementWithMemory(ParentIDCardForm, Me, eWindowPlacementMethod.cTopRightPlacement)
        ' The window opens as a child of the main window (as Load sets it again): under Mono a window
        ' made a child only in its Load keeps a paint pending that reaches it once it is closed.
        Me.MdiParent = PhotoRT
        Show()
    End Sub
    Private Class cStarDescriptor
        Public Name As String
        Public RAd As Double
        Public DEd As Double
        Public AAVSOLabel As String
        Public UMag As Double
        Public UMagErr As Double
        Public BMag As Double
        Public BMagErr As Double
        Public VMag As Double
        Public VMagErr As Double
        Public RMag As Double
        Public RMagErr As Double
        Public IMag As Double
        Public IMagErr As Double
        Public SUMag As Double
        Public SUMagErr As Double
        Public SGMag As Double
        Public SGMagErr As Double
        Public SRMag As Double
        Public SRMagErr As Double
        Public SIMag As Double
        Public SIMagErr As Double
        Public SZMag As Double
        Public SZMagErr As Double
        ''' <summary>
        ''' Calc flags only set the font of the band labels in FillForm; Apply never writes them
        ''' back.
        ''' </summary>
        Public Ucalc As Boolean
        Public Bcalc As Boolean
        Public Vcalc As Boolean
        Public Rcalc As Boolean
        Public Icalc As Boolean
        Public SUcalc As Boolean
        Public SGcalc As Boolean
        Public SRcalc As Boolean
        Public SIcalc As Boolean
        Public SZcalc As Boolean
        ''' <summary>
        ''' Taken from the raw PCS Id in the constructor and shown beside every band value.
        ''' </summary>
        Public CatalogSource As String
        Public Comment As String
        Public SelectedForPhotometry As Boolean
    End Class
    ''' <summary>
    ''' Copies everything from the star into StarDescriptor and then fills the controls. Name,
    ''' coordinates, label, calc flags and catalog source are shown but never written back.
    ''' </summary>
    Sub New(ByRef mStar As FitsFile.PhoransoStar, ByVal TypeStr As String)
        InitializeComponent()
        Star = mStar
        StarType = TypeStr
        ' If any step throws, for example the id conversion, the fields after it keep their
        ' defaults (zero, Nothing, False), and FillForm still runs on that partial copy.
        Try
            StarDescriptor.Name = UCAC4IdConverter(Star.PCS.Id)
            StarId = StarDescriptor.Name
            StarDescriptor.RAd = Star.PCS.RAd
            StarDescriptor.DEd = Star.PCS.DEd
            StarDescriptor.AAVSOLabel = Star.PCS.Label
            StarDescriptor.Comment = Star.PCS.Comment
            ' The checkbox shows the inverse of Star.Disabled; Apply inverts it again when it
            ' writes back.
            StarDescriptor.SelectedForPhotometry = Not Star.Disabled
            StarDescriptor.UMag = Star.PCS.BigUmag
            StarDescriptor.BMag = Star.PCS.Bmag
            StarDescriptor.VMag = Star.PCS.Vmag
            StarDescriptor.RMag = Star.PCS.BigRmag
            StarDescriptor.IMag = Star.PCS.BigImag
            StarDescriptor.SUMag = Star.PCS.umag
            StarDescriptor.SGMag = Star.PCS.gmag
            StarDescriptor.SRMag = Star.PCS.rmag
            StarDescriptor.SIMag = Star.PCS.imag
            StarDescriptor.SZMag = Star.PCS.zmag
            StarDescriptor.UMagErr = Star.PCS.BigU_sig
            StarDescriptor.BMagErr = Star.PCS.B_sig
            StarDescriptor.VMagErr = Star.PCS.V_sig
            StarDescriptor.RMagErr = Star.PCS.BigR_sig
            StarDescriptor.IMagErr = Star.PCS.BigI_sig
            StarDescriptor.SUMagErr = Star.PCS.u_sig
            StarDescriptor.SGMagErr = Star.PCS.g_sig
            StarDescriptor.SRMagErr = Star.PCS.r_sig
            StarDescriptor.SIMagErr = Star.PCS.i_sig
            StarDescriptor.SZMagErr = Star.PCS.z_sig
            StarDescriptor.Ucalc = Star.PCS.BigUcalc
            StarDescriptor.Bcalc = Star.PCS.Bcalc
            StarDescriptor.Vcalc = Star.PCS.Vcalc
            StarDescriptor.Rcalc = Star.PCS.BigRcalc
            StarDescriptor.Icalc = Star.PCS.BigIcalc
            StarDescriptor.SUcalc = Star.PCS.ucalc
            StarDescriptor.SGcalc = Star.PCS.gcalc
            StarDescriptor.SRcalc = Star.PCS.rcalc
            StarDescriptor.SIcalc = Star.PCS.icalc
            StarDescriptor.SZcalc = Star.PCS.zcalc
            StarDescriptor.CatalogSource = ExtractPhotometricCatalogFromID(Star.PCS.Id)
        Catch ex As Exception

        End Try
        FillForm()
    End Sub
    ''' <summary>
    ''' Rebuilds every control from StarDescriptor. It runs from the constructor and also after any
    ''' failed parse, so it discards whatever unparsed text is in the boxes. Exceptions are caught,
    ''' so a failure leaves the remaining controls as they were.
    ''' </summary>
    Private Sub FillForm()
        Try
            ' Here the catalog is derived from the already converted name, while
            ' StarDescriptor.CatalogSource came from the raw PCS Id; the title uses the former and
            ' the band labels the latter.
            Dim CatalogSource As String = ExtractPhotometricCatalogFromID(StarDescriptor.Name)
            Me.Text = "Edit " & StarType & " star " & CatalogSource & " " & StarDescriptor.Name
            RefStars_TB.Text = CatalogSource & " " & StarDescriptor.Name
            RefStarsAAVSOLbl_TB.Text = StarDescriptor.AAVSOLabel
            RefStarsComment_TB.Text = StarDescriptor.Comment
            RefStarsSelectedForPhotometry_CB.Checked = StarDescriptor.SelectedForPhotometry
            RefStarsCoordinates_TB.Text = BuildCoordinatesString(StarDescriptor.RAd, StarDescriptor.DEd)
            Dim sMagFormat As String = BuildMagFormatString(PhotoRT.PM)
            ' A zero in either band shows "-". Otherwise the difference is rounded to
            ' BrightnessSignificantDigits; for example B 12.80 and V 12.15 with 3 digits gives
            ' 0.65, formatted in the current culture.
            If StarDescriptor.BMag = 0 OrElse StarDescriptor.VMag = 0 Then
                RefStarsBmV_TB.Text = "-"
            Else
                RefStarsBmV_TB.Text = Math.Round(StarDescriptor.BMag - StarDescriptor.VMag, PhotoRT.PM.MainLevel.BrightnessSignificantDigits).ToString
            End If
            ' A band whose calc flag is False gets a bold label, and a True flag gives a regular
            ' one. Each label gets a new Font built from its own current font.
            If StarDescriptor.Ucalc Then
                RefStarsMagU_Lbl.Font = New Font(RefStarsMagU_Lbl.Font, FontStyle.Regular) : Else : RefStarsMagU_Lbl.Font = New Font(RefStarsMagU_Lbl.Font, FontStyle.Bold)
            End If
            If StarDescriptor.Bcalc Then
                RefStarsMagB_Lbl.Font = New Font(RefStarsMagB_Lbl.Font, FontStyle.Regular) : Else : RefStarsMagB_Lbl.Font = New Font(RefStarsMagB_Lbl.Font, FontStyle.Bold)
            End If
            If StarDescriptor.Vcalc Then
                RefStarsMagV_Lbl.Font = New Font(RefStarsMagV_Lbl.Font, FontStyle.Regular) : Else : RefStarsMagV_Lbl.Font = New Font(RefStarsMagV_Lbl.Font, FontStyle.Bold)
            End If
            If StarDescriptor.Rcalc Then
                RefStarsMagR_Lbl.Font = New Font(RefStarsMagR_Lbl.Font, FontStyle.Regular) : Else : RefStarsMagR_Lbl.Font = New Font(RefStarsMagR_Lbl.Font, FontStyle.Bold)
            End If
            If StarDescriptor.Icalc Then
                RefStarsMagI_Lbl.Font = New Font(RefStarsMagI_Lbl.Font, FontStyle.Regular) : Else : RefStarsMagI_Lbl.Font = New Font(RefStarsMagI_Lbl.Font, FontStyle.Bold)
            End If
            If StarDescriptor.SUcalc Then
                RefStarsMagSU_Lbl.Font = New Font(RefStarsMagSU_Lbl.Font, FontStyle.Regular) : Else : RefStarsMagSU_Lbl.Font = New Font(RefStarsMagSU_Lbl.Font, FontStyle.Bold)
            End If
            If StarDescriptor.SGcalc Then
                RefStarsMagSG_Lbl.Font = New Font(RefStarsMagSG_Lbl.Font, FontStyle.Regular) : Else : RefStarsMagSG_Lbl.Font = New Font(RefStarsMagSG_Lbl.Font, FontStyle.Bold)
            End If
            If StarDescriptor.SRcalc Then
                RefstarsMagSR_Lbl.Font = New Font(RefstarsMagSR_Lbl.Font, FontStyle.Regular) : Else : RefstarsMagSR_Lbl.Font = New Font(RefstarsMagSR_Lbl.Font, FontStyle.Bold)
            End If
            If StarDescriptor.SIcalc Then
                RefStarsMagSI_Lbl.Font = New Font(RefStarsMagSI_Lbl.Font, FontStyle.Regular) : Else : RefStarsMagSI_Lbl.Font = New Font(RefStarsMagSI_Lbl.Font, FontStyle.Bold)
            End If
            If StarDescriptor.SZcalc Then
                RefStarsMagSZ_Lbl.Font = New Font(RefStarsMagSZ_Lbl.Font, FontStyle.Regular) : Else : RefStarsMagSZ_Lbl.Font = New Font(RefStarsMagSZ_Lbl.Font, FontStyle.Bold)
            End If
            ' Each box shows "mag (err)", just "mag", or "-", in the shape ParseMagString reads
            ' back when the box loses focus.
            RefStarsU_TB.Text = ExtMagCheck(StarDescriptor, "U")
            RefStarsB_TB.Text = ExtMagCheck(StarDescriptor, "B")
            RefStarsV_TB.Text = ExtMagCheck(StarDescriptor, "V")
            RefStarsR_TB.Text = ExtMagCheck(StarDescriptor, "R")
            RefStarsI_TB.Text = ExtMagCheck(StarDescriptor, "I")
            RefStarsSU_TB.Text = ExtMagCheck(StarDescriptor, "SU")
            RefStarsSG_TB.Text = ExtMagCheck(StarDescriptor, "SG")
            RefStarsSR_TB.Text = ExtMagCheck(StarDescriptor, "SR")
            RefStarsSI_TB.Text = ExtMagCheck(StarDescriptor, "SI")
            RefStarsSZ_TB.Text = ExtMagCheck(StarDescriptor, "SZ")
            ' All ten source labels show the same catalog name, copied from the U label.
            RefStarsU_Lbl.Text = StarDescriptor.CatalogSource
            RefStarsB_Lbl.Text = RefStarsU_Lbl.Text
            RefStarsV_Lbl.Text = RefStarsU_Lbl.Text
            RefStarsR_Lbl.Text = RefStarsU_Lbl.Text
            RefStarsI_Lbl.Text = RefStarsU_Lbl.Text
            RefStarsSU_Lbl.Text = RefStarsU_Lbl.Text
            RefStarsSG_Lbl.Text = RefStarsU_Lbl.Text
            RefStarsSR_Lbl.Text = RefStarsU_Lbl.Text
            RefStarsSI_Lbl.Text = RefStarsU_Lbl.Text
            RefStarsSZ_Lbl.Text = RefStarsU_Lbl.Text
            ' The checkbox is hidden only for check stars, but
            ' StarDescriptor.SelectedForPhotometry keeps its copied value, and Apply writes that
            ' value back unchanged.
            If StarType = "Check" Then
                RefStarsSelectedForPhotometry_CB.Visible = False
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Commits the edits in order: descriptor into Star, then the parent's ApplyEditIDCardChanges,
    ''' then Close. If the parent call throws, Star is already changed but the window stays open,
    ''' because the exception is caught before Close.
    ''' </summary>
    Private Sub Apply_Btn_Click(sender As Object, e As System.EventArgs) Handles Apply_Btn.Click
        Try
            ' Only the comment, the selection and the twenty magnitude and error values are
            ' written; every other PCS field keeps the value it had before.
            Star.PCS.Comment = StarDescriptor.Comment
            Star.Disabled = Not StarDescriptor.SelectedForPhotometry
            Star.PCS.BigUmag = StarDescriptor.UMag : Star.PCS.BigU_sig = StarDescriptor.UMagErr
            Star.PCS.Bmag = StarDescriptor.BMag : Star.PCS.B_sig = StarDescriptor.BMagErr
            Star.PCS.Vmag = StarDescriptor.VMag : Star.PCS.V_sig = StarDescriptor.VMagErr
            Star.PCS.BigRmag = StarDescriptor.RMag : Star.PCS.BigR_sig = StarDescriptor.RMagErr
            Star.PCS.BigImag = StarDescriptor.IMag : Star.PCS.BigI_sig = StarDescriptor.IMagErr
            Star.PCS.umag = StarDescriptor.SUMag : Star.PCS.u_sig = StarDescriptor.SUMagErr
            Star.PCS.gmag = StarDescriptor.SGMag : Star.PCS.g_sig = StarDescriptor.SGMagErr
            Star.PCS.rmag = StarDescriptor.SRMag : Star.PCS.r_sig = StarDescriptor.SRMagErr
            Star.PCS.imag = StarDescriptor.SIMag : Star.PCS.i_sig = StarDescriptor.SIMagErr
            Star.PCS.zmag = StarDescriptor.SZMag : Star.PCS.z_sig = StarDescriptor.SZMagErr
            ParentIDCardForm.ApplyEditIDCardChanges(Star, StarType)
            ' Close raises FormClosing, which unregisters this form from the parent, and then
            ' disposes it.
            Close()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Formats one band for display. A NaN or non-positive magnitude gives "-". Otherwise the
    ''' magnitude is formatted with BuildMagFormatString, and a non-zero error is appended in
    ''' brackets. With a three-decimal format, 12.345 and 0.021 give "12.345 (0.021)"; an error of 0
    ''' gives "12.345". Any band name not listed leaves the result Nothing.
    ''' </summary>
    Private Function ExtMagCheck(mStar As cStarDescriptor, Band As String) As String
        Dim sMagFormat As String = BuildMagFormatString(PhotoRT.PM)
        Select Case Band
            Case "U"
                If Double.IsNaN(mStar.UMag) OrElse mStar.UMag <= 0 Then
                    ExtMagCheck = "-"
                Else
                    If mStar.UMagErr <> 0 Then ExtMagCheck = mStar.UMag.ToString(sMagFormat) & " (" & mStar.UMagErr.ToString(sMagFormat) & ")" Else ExtMagCheck = mStar.UMag.ToString(sMagFormat)
                End If
            Case "B"
                If Double.IsNaN(mStar.BMag) OrElse mStar.BMag <= 0 Then
                    ExtMagCheck = "-"
                Else
                    If mStar.BMagErr <> 0 Then ExtMagCheck = mStar.BMag.ToString(sMagFormat) & " (" & mStar.BMagErr.ToString(sMagFormat) & ")" Else ExtMagCheck = mStar.BMag.ToString(sMagFormat)
                End If
            Case "V"
                If Double.IsNaN(mStar.VMag) OrElse mStar.VMag <= 0 Then
                    ExtMagCheck = "-"
                Else
                    If mStar.VMagErr <> 0 Then ExtMagCheck = mStar.VMag.ToString(sMagFormat) & " (" & mStar.VMagErr.ToString(sMagFormat) & ")" Else ExtMagCheck = mStar.VMag.ToString(sMagFormat)
                End If
            Case "R"
                If Double.IsNaN(mStar.RMag) OrElse mStar.RMag <= 0 Then
                    ExtMagCheck = "-"
                Else
                    If mStar.RMagErr <> 0 Then ExtMagCheck = mStar.RMag.ToString(sMagFormat) & " (" & mStar.RMagErr.ToString(sMagFormat) & ")" Else ExtMagCheck = mStar.RMag.ToString(sMagFormat)
                End If
            Case "I"
                If Double.IsNaN(mStar.IMag) OrElse mStar.IMag <= 0 Then
                    ExtMagCheck = "-"
                Else
                    If mStar.IMagErr <> 0 Then ExtMagCheck = mStar.IMag.ToString(sMagFormat) & " (" & mStar.IMagErr.ToString(sMagFormat) & ")" Else ExtMagCheck = mStar.IMag.ToString(sMagFormat)
                End If
            Case "SU"
                If Double.IsNaN(mStar.SUMag) OrElse mStar.SUMag <= 0 Then
                    ExtMagCheck = "-"
                Else
                    If mStar.SUMagErr <> 0 Then ExtMagCheck = mStar.SUMag.ToString(sMagFormat) & " (" & mStar.SUMagErr.ToString(sMagFormat) & ")" Else ExtMagCheck = mStar.SUMag.ToString(sMagFormat)
                End If
            Case "SG"
                If Double.IsNaN(mStar.SGMag) OrElse mStar.SGMag <= 0 Then
                    ExtMagCheck = "-"
                Else
                    If mStar.SGMagErr <> 0 Then ExtMagCheck = mStar.SGMag.ToString(sMagFormat) & " (" & mStar.SGMagErr.ToString(sMagFormat) & ")" Else ExtMagCheck = mStar.SGMag.ToString(sMagFormat)
                End If
            Case "SR"
                If Double.IsNaN(mStar.SRMag) OrElse mStar.SRMag <= 0 Then
                    ExtMagCheck = "-"
                Else
                    If mStar.SRMagErr <> 0 Then ExtMagCheck = mStar.SRMag.ToString(sMagFormat) & " (" & mStar.SRMagErr.ToString(sMagFormat) & ")" Else ExtMagCheck = mStar.SRMag.ToString(sMagFormat)
                End If
            Case "SI"
                If Double.IsNaN(mStar.SIMag) OrElse mStar.SIMag <= 0 Then
                    ExtMagCheck = "-"
                Else
                    If mStar.SIMagErr <> 0 Then ExtMagCheck = mStar.SIMag.ToString(sMagFormat) & " (" & mStar.SIMagErr.ToString(sMagFormat) & ")" Else ExtMagCheck = mStar.SIMag.ToString(sMagFormat)
                End If
            Case "SZ"
                If Double.IsNaN(mStar.SZMag) OrElse mStar.SZMag <= 0 Then
                    ExtMagCheck = "-"
                Else
                    If mStar.SZMagErr <> 0 Then ExtMagCheck = mStar.SZMag.ToString(sMagFormat) & " (" & mStar.SZMagErr.ToString(sMagFormat) & ")" Else ExtMagCheck = mStar.SZMag.ToString(sMagFormat)
                End If
        End Select
    End Function
    ''' <summary>
    ''' Accepts exactly three forms after trimming: "-", a bare unsigned decimal, or a decimal, one
    ''' whitespace character and a bracketed decimal. For example, "12.345 (0.021)" gives Mag 12.345
    ''' and MagError 0.021, and "12.3" gives Mag 12.3 and MagError 0. A sign or an exponent never
    ''' matches, so the result is False. The culture's decimal separator is read as a dot.
    ''' </summary>
    Public Function ParseMagString(S As String, ByRef Mag As Double, ByRef MagError As Double) As Boolean
        ' Both outputs are zeroed first, so a False result leaves Mag and MagError at 0; the Leave
        ' handlers ignore them in that case.
        Mag = 0.0
        MagError = 0.0
        Dim patternMag As String = "^\d+(\.\d+)?$"       ' Matches pure Magnitude
        Dim patternMagErr As String = "^\d+(\.\d+)?\s\(\d+(\.\d+)?\)$"  ' Matches Magnitude followed by Error in parentheses
        Dim patternMinus As String = "^\-$"                ' Matches a single Minus
        ' Trimming lets surrounding spaces pass. Replacing the culture separator lets text
        ' formatted in a comma culture, such as "12,345", match the dot-only patterns.
        S = S.Trim().Replace(System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator, ".")
        If System.Text.RegularExpressions.Regex.IsMatch(S, patternMinus) Then
            Mag = 0.0
            MagError = 0.0
            Return True
        ElseIf System.Text.RegularExpressions.Regex.IsMatch(S, patternMag) Then
            ' The regex has already ruled out signs, exponents and thousands separators, so
            ' TryParse with InvariantCulture sees only digits and at most one dot.
            Return Double.TryParse(S, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, Mag)
        ElseIf System.Text.RegularExpressions.Regex.IsMatch(S, patternMagErr) Then
            ' The pattern accepts any single whitespace between the parts, but the split uses a
            ' space only. A tab therefore leaves one part, the Length check fails, and the result
            ' is False.
            Dim parts As String() = S.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            If parts.Length = 2 Then
                If Double.TryParse(parts(0), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, Mag) Then
                    ' Strips the brackets around the error part, so "(0.021)" becomes "0.021"
                    ' before parsing.
                    Dim errorPart As String = parts(1).Trim("("c, ")"c)
                    Return Double.TryParse(errorPart, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, MagError)
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Stores the box's value in the descriptor on leaving; text that does not parse makes FillForm
    ''' redisplay the stored values. Re-parsing the displayed text stores the rounded displayed
    ''' value, so 12.34567 shown as 12.346 becomes 12.346. "-" stores 0 for both magnitude and
    ''' error.
    ''' </summary>
    Private Sub RefStarsU_TB_Leave(sender As Object, e As EventArgs) Handles RefStarsU_TB.Leave
        Dim Mag As Double
        Dim MagError As Double
        Try
            If ParseMagString(RefStarsU_TB.Text, Mag, MagError) Then
                StarDescriptor.UMag = Mag
                StarDescriptor.UMagErr = MagError
            Else
                FillForm()
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Same as the U handler. It also recomputes B−V, because that value depends on both B and V
    ''' and FillForm is not called on success.
    ''' </summary>
    Private Sub RefStarsB_TB_Leave(sender As Object, e As EventArgs) Handles RefStarsB_TB.Leave
        Dim Mag As Double
        Dim MagError As Double
        Try
            If ParseMagString(RefStarsB_TB.Text, Mag, MagError) Then
                StarDescriptor.BMag = Mag
                StarDescriptor.BMagErr = MagError
                ' Uses the same rule and rounding as FillForm: a zero in either band shows "-".
                If StarDescriptor.BMag = 0 OrElse StarDescriptor.VMag = 0 Then
                    RefStarsBmV_TB.Text = "-"
                Else
                    RefStarsBmV_TB.Text = Math.Round(StarDescriptor.BMag - StarDescriptor.VMag, PhotoRT.PM.MainLevel.BrightnessSignificantDigits).ToString
                End If
            Else
                FillForm()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the B handler with the roles swapped, keeping B−V in step when V changes.
    ''' </summary>
    Private Sub RefStarsV_TB_Leave(sender As Object, e As EventArgs) Handles RefStarsV_TB.Leave
        Dim Mag As Double
        Dim MagError As Double
        Try
            If ParseMagString(RefStarsV_TB.Text, Mag, MagError) Then
                StarDescriptor.VMag = Mag
                StarDescriptor.VMagErr = MagError
                If StarDescriptor.BMag = 0 OrElse StarDescriptor.VMag = 0 Then
                    RefStarsBmV_TB.Text = "-"
                Else
                    RefStarsBmV_TB.Text = Math.Round(StarDescriptor.BMag - StarDescriptor.VMag, PhotoRT.PM.MainLevel.BrightnessSignificantDigits).ToString
                End If
            Else
                FillForm()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub RefStarsR_TB_Leave(sender As Object, e As EventArgs) Handles RefStarsR_TB.Leave
        Dim Mag As Double
        Dim MagError As Double
        Try
            If ParseMagString(RefStarsR_TB.Text, Mag, MagError) Then
                StarDescriptor.RMag = Mag
                StarDescriptor.RMagErr = MagError
            Else
                FillForm()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub RefStarsI_TB_Leave(sender As Object, e As EventArgs) Handles RefStarsI_TB.Leave
        Dim Mag As Double
        Dim MagError As Double
        Try
            If ParseMagString(RefStarsI_TB.Text, Mag, MagError) Then
                StarDescriptor.IMag = Mag
                StarDescriptor.IMagErr = MagError
            Else
                FillForm()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub RefStarsSU_TB_Leave(sender As Object, e As EventArgs) Handles RefStarsSU_TB.Leave
        Dim Mag As Double
        Dim MagError As Double
        Try
            If ParseMagString(RefStarsSU_TB.Text, Mag, MagError) Then
                StarDescriptor.SUMag = Mag
                StarDescriptor.SUMagErr = MagError
            Else
                FillForm()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub RefStarsSG_TB_Leave(sender As Object, e As EventArgs) Handles RefStarsSG_TB.Leave
        Dim Mag As Double
        Dim MagError As Double
        Try
            If ParseMagString(RefStarsSG_TB.Text, Mag, MagError) Then
                StarDescriptor.SGMag = Mag
                StarDescriptor.SGMagErr = MagError
            Else
                FillForm()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub RefStarsSR_TB_Leave(sender As Object, e As EventArgs) Handles RefStarsSR_TB.Leave
        Dim Mag As Double
        Dim MagError As Double
        Try
            If ParseMagString(RefStarsSR_TB.Text, Mag, MagError) Then
                StarDescriptor.SRMag = Mag
                StarDescriptor.SRMagErr = MagError
            Else
                FillForm()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub RefStarsSI_TB_Leave(sender As Object, e As EventArgs) Handles RefStarsSI_TB.Leave
        Dim Mag As Double
        Dim MagError As Double
        Try
            If ParseMagString(RefStarsSI_TB.Text, Mag, MagError) Then
                StarDescriptor.SIMag = Mag
                StarDescriptor.SIMagErr = MagError
            Else
                FillForm()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub RefStarsSZ_TB_Leave(sender As Object, e As EventArgs) Handles RefStarsSZ_TB.Leave
        Dim Mag As Double
        Dim MagError As Double
        Try
            If ParseMagString(RefStarsSZ_TB.Text, Mag, MagError) Then
                StarDescriptor.SZMag = Mag
                StarDescriptor.SZMagErr = MagError
            Else
                FillForm()
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' The comment reaches the descriptor only when the box loses focus, and Apply copies it from
    ''' the descriptor, not from the box.
    ''' </summary>
    Private Sub RefStarsComment_TB_Leave(sender As Object, e As EventArgs) Handles RefStarsComment_TB.Leave
        StarDescriptor.Comment = RefStarsComment_TB.Text
    End Sub

    ''' <summary>
    ''' This also fires when FillForm sets Checked, which writes the same value back into the
    ''' descriptor.
    ''' </summary>
    Private Sub RefStarsSelectedForPhotometry_CB_CheckedChanged(sender As Object, e As EventArgs) Handles RefStarsSelectedForPhotometry_CB.CheckedChanged
        StarDescriptor.SelectedForPhotometry = RefStarsSelectedForPhotometry_CB.Checked
    End Sub

End Class
