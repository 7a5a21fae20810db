' Shows catalogue data for one variable star as an MDI child of PhotoRT: coordinates, magnitude
' range, variability type, period and designation. Initialize attaches and shows the form; the
' lookup button validates input, fills the catalogue values through FillAAVSOVSXInfo, and then
' asks AAVSO_GetUIDChartId for the name and designation. While the mouse is over the RA or Dec
' box, its text is swapped for decimal degrees and then restored on leave. Closing clears
' PhotoRT's visibility flag and saves memory to file.
Option Compare Text

Public Class AAVSOvsxInfoForm
    Dim Logger As New Logger

    Private Sub Form_Loading(sender As Object, e As EventArgs) Handles Me.Load

        Try
            Me.StartPosition = FormStartPosition.Manual
            ' The form starts at the bottom-right corner of the primary screen; Initialize centres
            ' it over PhotoRT after Show has raised Load.
            Dim xy As Point = New Point(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)
            Me.Location = xy
            Me.MdiParent = PhotoRT

            PhotoRT.UpdateMainMenuItemsVisibility()

            'Only here to bring form to front if a control is clicked on (to overcome MDI Forms restrictions)
            HandleClickRecursive(Me)

        Catch ex As Exception
        End Try
    End Sub

    'Only here to bring form to front if a control is clicked on (to overcome MDI Forms restrictions)
    Protected Sub HandleClickRecursive(Container As Control)
        ' Make all controls except Buttons and Menus cause the Form to get focus on Click
        AddHandler Container.Click, AddressOf Me.Control_Click
        ' The recursion reaches controls nested inside panels and group boxes, not only direct
        ' children.
        For Each ctl As Control In Container.Controls
            AddHandler ctl.Click, AddressOf Me.Control_Click
            Me.HandleClickRecursive(ctl)
        Next
    End Sub
    Private Sub Control_Click(sender As Object, e As EventArgs)
        Me.BringToFront()
    End Sub

    'User closing this form using "x" in the upper right corner of form
    Private Sub Form_Close(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Close_Btn calls Close(), which also raises FormClosing, so both ways of closing go
        ' through Close_int.
        Close_int()
    End Sub

    'Manually closing this form
    Private Sub Close_int()
        ' The visibility flag and the memory file are written while the form is still valid.
        Try
            ' Any error here is swallowed, so a failure while saving never blocks the form from
            ' closing.
            WaitCursor(False)
            PhotoRT.AAVSOvsxInfoFormVisible = False
            PhotoRT.PM.WriteMemoryToFile(False)
            CollectMemory()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Form_Activate(sender As Object, e As EventArgs) Handles Me.Activated
        PhotoRT.ExtendedBringToFront(Me)
    End Sub

    Public Function Initialize() As Boolean

        Try
            Me.MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
            Show()
            PhotoRT.AAVSOvsxInfoFormVisible = True
            ParentChildWindowPlacement(PhotoRT, Me, eWindowPlacementMethod.cCenteredPlacement)

            Return True

        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "AAVSOvsxInfoForm - Initialize failed: " & ex.Message)
            Return False
        End Try
    End Function

    Private Sub Close_Btn_Click(sender As Object, e As EventArgs) Handles Close_Btn.Click
        Close()
    End Sub

    Private Sub AAVSOLookUp_Btn_Click(sender As Object, e As EventArgs) Handles AAVSOLookUp_Btn.Click
        Try
            Dim CatNumber, AAVSOdesignation, AAVSOname, RA, [Dec] As String
            Dim VSX_ApiResult As String

            ' The result boxes are cleared before any check, so a refused or failed lookup never
            ' leaves the previous star's values on screen.
            RA_TB.Text = ""
            Dec_TB.Text = ""
            AAVSOdesignation_TB.Text = ""
            MagRange_TB.Text = ""
            Period_TB.Text = ""
            VarType_TB.Text = ""

            If Not InternetOK() Then
                MsgBox("No Internet connection found", MsgBoxStyle.Exclamation, "Cannot perform lookup")
                Exit Sub
            End If

            If StarName_TB.Text = "" Then
                MsgBox("You have to enter a valid star name", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                StarName_TB.Text = ""
                Exit Sub
            End If

            WaitCursor(True)

            ' A False result means either no VSX entry, with placeholders already shown, or an
            ' exception, since the Catch path returns the default False.
            If Not FillAAVSOVSXInfo() Then
                WaitCursor(False)
                Exit Sub
            End If

            Dim PhoransoStarList As New List(Of FitsFile.PhoransoStar)
            ' The name and designation boxes are only overwritten on success; the typed name is
            ' replaced by the catalogue's spelling.
            If AAVSO_GetUIDChartId(StarName_TB.Text, AAVSOname, AAVSOdesignation, CatNumber, RA, [Dec], PhoransoStarList, VSX_ApiResult, 20, False) Then
                StarName_TB.Text = AAVSOname
                AAVSOdesignation_TB.Text = AAVSOdesignation
            End If

            WaitCursor(False)

        Catch ex As Exception
            WaitCursor(False)
        End Try
    End Sub

    Private Function FillAAVSOVSXInfo() As Boolean
        Dim RA, [Dec] As String
        Dim MagRange, VarType, Period As String
        Try
            Dim OK As Boolean = False

            OK = GetCoordFromAAVSO(StarName_TB.Text, RA, [Dec], MagRange, VarType, Period, "", False)
            If OK Then
                ' RA arrives as decimal hours and is converted to sexagesimal text with 2
                ' decimals; for example 12.5 becomes roughly 12 30 00.00. A CDbl failure goes to
                ' the Catch and ends the lookup.
                RA_TB.Text = Hours_Double_To_HHMMSS_String(CDbl(RA), 2)
                RA_TB.Text = DelimitRADecStringBySpaces(RA_TB.Text)
                RA_TB.Text = PrettyPrintRA(RA_TB.Text, True, 2)

                ' Dec goes through the same base-60 split, which works the same way for degrees as
                ' for hours.
                Dec_TB.Text = Hours_Double_To_HHMMSS_String(CDbl([Dec]), 2)
                Dec_TB.Text = DelimitRADecStringBySpaces(Dec_TB.Text)
                Dec_TB.Text = PrettyPrintDeg(Dec_TB.Text, True, 2)


                MagRange_TB.Text = MagRange
                VarType_TB.Text = VarType
                Period_TB.Text = Period
                Return True
            Else
                ' The placeholders are not empty, so the MouseEnter handlers still try to convert
                ' them and fall silently into their Catch.
                RA_TB.Text = "No VSX entry"
                Dec_TB.Text = "-"
                MagRange_TB.Text = "-"
                VarType_TB.Text = "-"
                Period_TB.Text = "-"
                AAVSOdesignation_TB.Text = "-"
                Return False
            End If

        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "AAVSOvsxInfoForm - FillAAVSOVSXInfo failed: " & ex.Message)
            MsgBox("Could not read the catalogue values: " & ex.Message, MsgBoxStyle.Exclamation, "Cannot perform lookup")
        End Try
    End Function


    Private OriginalRAValue As String
    Private Sub RA_TB_MouseEnter(sender As Object, e As EventArgs) Handles RA_TB.MouseEnter
        Try
            If RA_TB.Text <> "" Then
                OriginalRAValue = RA_TB.Text

                ' The sexagesimal RA is read as hours and multiplied by 15 to give degrees; for
                ' example 12 30 00 becomes 12.5 × 15 = 187.5.
                RA_TB.Text = CStr(CDbl(RAorDECsexagesimalTodegrees(OriginalRAValue)) * 15)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub RA_TB_MouseLeave(sender As Object, e As EventArgs) Handles RA_TB.MouseLeave
        ' An empty saved value means MouseEnter swapped nothing, so there is nothing to restore.
        ' Clearing it afterwards stops a later leave from restoring stale text.
        If OriginalRAValue <> "" Then
            RA_TB.Text = OriginalRAValue
            OriginalRAValue = ""
        End If
    End Sub


    Private OriginalDecValue As String
    Private Sub Dec_TB_MouseEnter(sender As Object, e As EventArgs) Handles Dec_TB.MouseEnter
        Try
            If Dec_TB.Text <> "" Then
                OriginalDecValue = Dec_TB.Text

                ' Dec is already in degrees, so unlike RA no factor is applied.
                Dec_TB.Text = RAorDECsexagesimalTodegrees(OriginalDecValue)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Dec_TB_MouseLeave(sender As Object, e As EventArgs) Handles Dec_TB.MouseLeave
        If OriginalDecValue <> "" Then
            Dec_TB.Text = OriginalDecValue
            OriginalDecValue = ""
        End If
    End Sub
End Class
