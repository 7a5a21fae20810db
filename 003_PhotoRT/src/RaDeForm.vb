' Collects a sky position for the parent ID-card manager as a star name, an RA;Dec pair or a
' deep-sky object name, with an optional field of view, and keeps each entry in the RaDePosition
' fields of PhotoRT.PM.IDCard. Initialize must run before the form is shown, because it sets the
' mode flags and layout that the Load handler and later events read. Leave handlers copy each box
' into those fields as focus moves. OK_Btn_Click validates the fields, resolves names through
' AAVSO VSX, SIMBAD or the deep-sky lookup, stores the result as a space-separated decimal-degree
' pair and then calls the parent form. Text comparison mode makes InStr and string equality in
' this file case-insensitive.
Option Compare Text

Public Class RaDeForm

    Public ParentForm As NewIDCardManagerForm
    ''' <summary>
    ''' Mode flags, set only by Initialize; Form_Loading reads IsDeepSkyObject, so Initialize has to
    ''' come first.
    ''' </summary>
    Dim IsFOVform As Boolean = False
    Dim IsDeepSkyObject As Boolean = False
    ''' <summary>
    ''' True while OK_Btn_Click resolves and stores the position. In FOV mode the Leave handlers
    ''' check it, so a focus change during that work, such as closing the form, cannot overwrite the
    ''' resolved value with raw box text.
    ''' </summary>
    Dim OKoperationOngoing As Boolean = False

    Private Sub Form_Loading(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Me.StartPosition = FormStartPosition.Manual
            Dim MyLocation As Point = New Point(0, 0)
            Me.Location = MyLocation
            Me.MdiParent = PhotoRT
            StarName_TB.Text = ""
            Dim pbox As PictureBox = New PictureBox
            Dim InfBitmap As Bitmap = System.Drawing.SystemIcons.Information.ToBitmap
            Dim infRBitmapResized As Bitmap = New Bitmap(InfBitmap, New Size(24, 24))
            pbox.Image = infRBitmapResized
            pbox.SizeMode = PictureBoxSizeMode.AutoSize
            pbox.Location = New Point(StarName_TB.Left + StarName_TB.Width + SX(20), StarName_TB.Top)
            ' The help icon goes to the right of the name box and is added only outside deep-sky
            ' mode.
            If Not IsDeepSkyObject Then Me.Controls.Add(pbox)

            Dim toolTip1 As New ToolTip()
            ' Shows the help for 10 seconds after a 100 ms hover, even when the form is not
            ' active.
            toolTip1.AutoPopDelay = 10000
            toolTip1.InitialDelay = 100
            toolTip1.ShowAlways = True
            toolTip1.SetToolTip(pbox, " Enter a AAVSO VSX star name, or" & vbCrLf &
                " Enter a SIMBAD star name, or" & vbCrLf &
                " Enter RA and Dec values separated by semi-colon (;)" & vbCrLf &
                "    Ex: 04 59 13.57; -69 35 43.3" & vbCrLf &
                "    Ex: 74.80654; -69.595361")

            PhotoRT.UpdateMainMenuItemsVisibility()
            HandleClickRecursive(Me)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Walks the whole control tree, so a click on the form or on any nested control brings this
    ''' MDI child to the front.
    ''' </summary>
    Protected Sub HandleClickRecursive(ByVal Container As Control)
        AddHandler Container.Click, AddressOf Control_Click
        For Each ctrl As Control In Container.Controls
            AddHandler ctrl.Click, AddressOf Control_Click
            HandleClickRecursive(ctrl)
        Next
    End Sub

    Private Sub Control_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.BringToFront() ' Bring the form to the front when a control is clicked
    End Sub

    Private Sub Form_Close(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            Call WaitCursor(False)
            ' Exceptions while disposing are swallowed, so closing never fails.
            MyBase.Dispose()
            Call CollectMemory()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Form_Activate(sender As Object, e As EventArgs) Handles Me.Activated
        PhotoRT.ExtendedBringToFront(Me)
    End Sub

    ''' <summary>
    ''' Picks one of three layouts. FOV-center mode and deep-sky mode show the FOV group, and plain
    ''' position mode hides it and narrows the form. In every mode the form height follows the OK
    ''' button's final position.
    ''' </summary>
    Public Sub Initialize(ByVal mParentForm As NewIDCardManagerForm, Optional mIsFOVform As Boolean = False, Optional mIsDeepSkyObject As Boolean = False)

        Me.MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
        ParentForm = mParentForm
        IsFOVform = mIsFOVform
        IsDeepSkyObject = mIsDeepSkyObject
        FOV_GB.Visible = IsFOVform Or IsDeepSkyObject
        If IsFOVform And Not IsDeepSkyObject Then
            Me.Text = "Enter FOV center"
            Position_Lbl.Text = "FOV center:"
            StarName_TB.Width = SX(120)
            StarName_TB.Left = SX(80)
            OK_Btn.Top = FOV_GB.Location.Y + SY(80)
        ElseIf IsDeepSkyObject Then
            Me.Text = "Enter DeepSky object name"
            Position_Lbl.Text = "Name:"
            OK_Btn.Top = FOV_GB.Location.Y + SY(80)
            OK_Btn.Left = StarName_TB.Location.X + SX(50)
        Else
            Me.Text = "Enter position"
            Position_Lbl.Text = "Position:"
            OK_Btn.Top = StarName_TB.Location.Y + SY(50)
            OK_Btn.Left = StarName_TB.Location.X + SX(50)
            Me.Width = SX(300)
        End If
        Me.Height = OK_Btn.Location.Y + SY(70)
        StarName_TB.Text = PhotoRT.PM.IDCard.RaDePosition_StarName
        ' A stored resolved pair such as "74.80654 -69.595361" is shown as "74.80654;-69.595361".
        ' OK then parses it as decimal-degree RA;Dec rather than looking it up as a name.
        If IsStringWithTwoDoubles(StarName_TB.Text) Then StarName_TB.Text = ReplaceInStr(StarName_TB.Text, " ", ";")
        FOVwidth_TB.Text = PhotoRT.PM.IDCard.RaDePosition_FOVwidth
        FOVheight_TB.Text = PhotoRT.PM.IDCard.RaDePosition_FOVheight
        FOVroll_TB.Text = PhotoRT.PM.IDCard.RaDePosition_FOVroll
        StarName_TB.TextAlign = HorizontalAlignment.Left
        StarName_TB.SelectionStart = 0
        StarName_TB.SelectionLength = 0
    End Sub

    ''' <summary>
    ''' For example "74.8 -69.5" and "74,8 -69,5" match, while "74.8;-69.5" does not.
    ''' </summary>
    Private Function IsStringWithTwoDoubles(inputString As String) As Boolean
        ' Matches two plain decimals separated by exactly one space, with a point or comma decimal
        ' separator. A plus sign, an exponent or extra spaces do not match.
        Dim pattern As String = "^-?\d+([.,]\d+)? -?\d+([.,]\d+)?$" ' Regular expression pattern
        Dim regex As New Text.RegularExpressions.Regex(pattern) ' Create a Regex object
        Return regex.IsMatch(inputString) ' Return the match result
    End Function

    Private Sub OK_Btn_Click(sender As Object, e As EventArgs) Handles OK_Btn.Click
        Try
            Call WaitCursor(True)
            ' Only the FOV form copies all boxes here. In the other modes the values reach IDCard
            ' through the Leave handlers as focus leaves each box.
            If IsFOVform Then
                PhotoRT.PM.IDCard.RaDePosition_StarName = StarName_TB.Text.Trim
                PhotoRT.PM.IDCard.RaDePosition_FOVwidth = FOVwidth_TB.Text.Trim
                PhotoRT.PM.IDCard.RaDePosition_FOVheight = FOVheight_TB.Text.Trim
                PhotoRT.PM.IDCard.RaDePosition_FOVroll = FOVroll_TB.Text.Trim
            End If

            Me.ActiveControl = Nothing
            ' The checks read the IDCard fields, not the boxes, so they see what the Leave
            ' handlers or the copy above stored.
            If PhotoRT.PM.IDCard.RaDePosition_StarName = "" Then
                If IsFOVform And Not IsDeepSkyObject Then
                    MsgBox("You have to enter a valid FOV center", vbCritical, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                ElseIf IsDeepSkyObject Then
                    MsgBox("You have to enter a valid DeepSky object name", vbCritical, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                Else
                    MsgBox("You have to enter a valid Position", vbCritical, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                End If
                Call WaitCursor(False)
                Exit Sub
            End If

            If IsFOVform Or IsDeepSkyObject Then
                ' Both sizes are required whenever the FOV group is visible, that is in FOV and
                ' deep-sky modes.
                If PhotoRT.PM.IDCard.RaDePosition_FOVwidth = 0 Then
                    MsgBox("You have to enter a FOV width value (arcmin)", vbCritical, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                    Call WaitCursor(False)
                    Exit Sub
                End If

                If PhotoRT.PM.IDCard.RaDePosition_FOVheight = 0 Then
                    MsgBox("You have to enter a FOV height value (arcmin)", vbCritical, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                    Call WaitCursor(False)
                    Exit Sub
                End If
            End If

            OKoperationOngoing = True

            Dim FailReason = ""
            Dim str = PhotoRT.PM.IDCard.RaDePosition_StarName
            ' A deep-sky name without ";" is resolved here. Its result is joined with a space, not
            ' ";", so the ConvertStarname test below skips it. Coordinates typed with ";" in
            ' deep-sky mode go to ConvertStarname instead.
            If IsDeepSkyObject AndAlso InStr(str, ";") = 0 Then
                Dim ra, de As Double
                Dim GotIt As Boolean
                Try
                    GotIt = GetCoordOfDeepSkyObject(str, ra, de)
                Catch ex As Exception
                    MsgBox("DeepSky object name not resolved in SIMBAD", vbCritical, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                    Call WaitCursor(False)
                    OKoperationOngoing = False
                    Exit Sub
                End Try
                If Not GotIt Then
                    MsgBox("DeepSky object name not resolved in SIMBAD", vbCritical, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                    Call WaitCursor(False)
                    OKoperationOngoing = False
                    Exit Sub
                Else
                    str = ra.ToString & " " & de.ToString
                End If
            End If
            ' FailReason is "AAVSOLookUp" only when ConvertStarname reached the name lookups. A
            ' bad RA;Dec pair, or an exception before the lookups, leaves it empty and gives the
            ' format message.
            If (Not IsDeepSkyObject OrElse InStr(str, ";") > 0) AndAlso Not ConvertStarname(str, FailReason) Then
                If FailReason = "AAVSOLookUp" Then
                    MsgBox("Star name not resolved in AAVSO VSX, nor SIMBAD", vbCritical, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                Else
                    MsgBox("Invalid position. When entering sexagesimal coordinates make sure to leave out the symbols", vbCritical, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                End If
                Call WaitCursor(False)
                OKoperationOngoing = False
                Exit Sub
            End If
            ' On every successful path the stored value is now "ra de" in decimal degrees.
            PhotoRT.PM.IDCard.RaDePosition_StarName = str

            ' The form closes before the parent runs its search. FOV mode lists the cards in the
            ' field and refreshes the title, and other modes sort by distance from the position.
            Me.Close()
            Call WaitCursor(False)
            OKoperationOngoing = False
            If IsFOVform Then
                ParentForm.ID_Cards_in_FOV_int()
                ParentForm.UpdateTitle()
            Else
                ParentForm.SortByDistanceFrom_Int()
            End If

        Catch ex As Exception
            Call WaitCursor(False)
            OKoperationOngoing = False
        End Try

    End Sub

    ''' <summary>
    ''' Rewrites ConvName in place as "ra de" in decimal degrees and returns True, or returns False.
    ''' Text containing ";" is parsed as RA;Dec, and anything else is looked up as a name. Any
    ''' exception returns False.
    ''' </summary>
    Private Function ConvertStarname(ByRef ConvName As String, ByRef FailReason As String) As Boolean
        Try
            Dim NoError As Boolean = True
            Dim StarNames As String() = Nothing
            If InStr(ConvName, ";", CompareMethod.Text) > 0 Then
                StarNames = ConvName.Split(";")

                ' A single token before ";" means decimal degrees, which are first turned into
                ' sexagesimal text. For example, 74.80654 / 15 = 4.98710 hours, which is 4 h
                ' 59.226 min, that is 04 59 13.57. Dec is formatted the same way without the
                ' division.
                If StarNames(0).Trim.Split(" "c).Length = 1 Then
                    Dim RAstring As String = Hours_Double_To_HHMMSS_String(StarNames(0) / 15, 2)
                    Dim DEstring As String = Hours_Double_To_HHMMSS_String(StarNames(1), 2)
                    RAstring = Replace(RAstring, ":", " ")
                    DEstring = Replace(DEstring, ":", " ")
                    StarNames = (RAstring & ";" & DEstring).Trim.Split(";")
                End If

                ' Colons and repeated blanks become single spaces, so "04:59:13.57" and "04  59
                ' 13.57" reach validation in the same form.
                Dim RApart As String = ReplaceInStr(StarNames(0).Trim, ":", " ")
                RApart = ReplaceMultipleBlancsBySingleBlanc(RApart)
                Dim DEpart As String = ReplaceInStr(StarNames(1).Trim, ":", " ")
                DEpart = ReplaceMultipleBlancsBySingleBlanc(DEpart)
                ' An "h" in RA (either case, given text comparison) marks unit-lettered input, and
                ' both parts are then re-split into space-separated fields.
                If InStr(RApart, "h", CompareMethod.Text) > 0 Then
                    RApart = DelimitRADecStringBySpaces(RApart)
                    DEpart = DelimitRADecStringBySpaces(DEpart)
                End If
                ' Both parts must pass validation before any conversion, so malformed sexagesimal
                ' text returns False with FailReason still empty.
                If (Not IsValidHMSString(RApart)) OrElse (Not IsValidDMSString(DEpart)) Then Return False
                Dim ra, de As Double
                ra = ConvertSpaceDelimitedRAtoDegrees(RApart)
                de = ConvertSpaceDelimitedDECtoDegrees(DEpart)
                ConvName = ra.ToString & " " & de.ToString
                Return NoError
            Else
                Dim ra, de As Double
                Dim FOV_width As String
                Dim FOV_height As String
                If AAVSO_IsValidTarget(ConvName) Then
                    NoError = GetCoordFromAAVSO(ConvName, ra, de, FOV_width, FOV_height, "", "", False)
                Else
                    NoError = False
                End If
                ' FailReason is set before either lookup, so failures in both AAVSO and SIMBAD are
                ' reported together. AAVSO's RA is multiplied by 15, that is treated as hours,
                ' while SIMBAD's RA is used as degrees.
                FailReason = "AAVSOLookUp"
                If NoError Then
                    ConvName = (ra * 15).ToString & " " & de.ToString
                    Return True
                Else
                    NoError = GetCoordFromSIMBAD(ConvName, ra, de)
                    If NoError Then
                        ConvName = ra.ToString & " " & de.ToString
                        Return True
                    Else
                        Return False
                    End If
                End If
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Each Leave handler writes its box straight into IDCard, except while OK is processing in FOV
    ''' mode.
    ''' </summary>
    Private Sub StarName_TB_Leave(sender As Object, e As EventArgs) Handles StarName_TB.Leave
        If OKoperationOngoing AndAlso IsFOVform Then Exit Sub
        PhotoRT.PM.IDCard.RaDePosition_StarName = StarName_TB.Text.Trim
    End Sub

    Private Sub FOVwidth_TB_Leave(sender As Object, e As EventArgs) Handles FOVwidth_TB.Leave
        If OKoperationOngoing AndAlso IsFOVform Then Exit Sub
        ' Non-numeric width or height falls back to 30 and roll to 0, and the box shows the
        ' replacement value.
        If Not IsNumeric(FOVwidth_TB.Text) Then FOVwidth_TB.Text = "30"
        PhotoRT.PM.IDCard.RaDePosition_FOVwidth = FOVwidth_TB.Text.Trim
    End Sub

    Private Sub FOVheight_TB_Leave(sender As Object, e As EventArgs) Handles FOVheight_TB.Leave
        If OKoperationOngoing AndAlso IsFOVform Then Exit Sub
        If Not IsNumeric(FOVheight_TB.Text) Then FOVheight_TB.Text = "30"
        PhotoRT.PM.IDCard.RaDePosition_FOVheight = FOVheight_TB.Text.Trim
    End Sub

    Private Sub FOVroll_TB_Leave(sender As Object, e As EventArgs) Handles FOVroll_TB.Leave
        If OKoperationOngoing AndAlso IsFOVform Then Exit Sub
        If Not IsNumeric(FOVroll_TB.Text) Then FOVroll_TB.Text = "0"
        PhotoRT.PM.IDCard.RaDePosition_FOVroll = FOVroll_TB.Text.Trim
    End Sub

End Class
