' Dialog for typing the right ascension and declination of a crosshair cursor drawn on an
' IDCardForm image. Initialize must be called first. It stores the parent form and the cursor,
' makes the window an MDI child, and shows it, which runs the Load handler. It then places the
' window beside the ID card form. OK converts both text boxes to degrees and writes them into the
' cursor, while Cancel hides the cursor; both then close the window.
Imports System.Windows.Forms
Imports PhotoRT.Base

Public Class CrossHairCursorForm


    Private Sub Form_Loading(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            StartPosition = FormStartPosition.Manual
            ' Starts the window just past the primary screen's bottom-right corner. Initialize
            ' moves it next to the ID card form once Show has run.
            Dim pos As Point = New Point(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)
            Me.Location = pos
            MdiParent = PhotoRT
            PhotoRT.UpdateMainMenuItemsVisibility()

            ' Subscribes every control in the form's tree, so a click anywhere on the window
            ' raises it above other MDI children.
            HandleClickRecursive(Me)

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Walks the control tree depth-first and attaches Control_Click to the container and to every
    ''' descendant.
    ''' </summary>
    Protected Sub HandleClickRecursive(ByVal Container As Control)

        AddHandler Container.Click, AddressOf Control_Click

        For Each C As Control In Container.Controls
            AddHandler C.Click, AddressOf Control_Click
            HandleClickRecursive(C)
        Next

    End Sub
    Private Sub Control_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.BringToFront()
    End Sub
    ''' <summary>
    ''' Closing forces a collection. The wait cursor is reset in case it was left on.
    ''' </summary>
    Private Sub Form_Close(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            Base.WaitCursor(False)
            ' The wait cursor is reset before CollectMemory runs. Exceptions are swallowed so that
            ' closing is never blocked.
            CollectMemory()
        Catch ex As Exception
        End Try
    End Sub
    Private Sub Form_Activate(sender As Object, e As EventArgs) Handles Me.Activated
        PhotoRT.ExtendedBringToFront(Me)
    End Sub
    Private ParentCrossHairCursor As CrossHairCursor
    Private ParentIDCardForm As IDCardForm

    Private Logger As Logger = New Logger
    ''' <summary>
    ''' Returns False and logs the message if showing or placing the window throws. The caller then
    ''' gets no reliable window.
    ''' </summary>
    Public Function Initialize(ByVal mParentIDCardForm As IDCardForm, ByVal mParentCrossHairCursor As CrossHairCursor) As Boolean
        Try
            ParentCrossHairCursor = mParentCrossHairCursor
            ParentIDCardForm = mParentIDCardForm
            MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
            Me.Show()
            Base.ParentChildWindowPlacement(ParentIDCardForm, Me, eWindowPlacementMethod.cTopRightPlacement)

            Return True
        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, $"CrossHairCursorForm - Initialize failed: {ex.Message}", Nothing)
            Return False
        End Try
    End Function
    Private Sub OK_Btn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OK_Btn.Click
        Try

            ' Both fields are normalised to space-delimited form before conversion. A parse
            ' failure throws into the empty Catch, which leaves the cursor unchanged and keeps the
            ' window open.
            ParentCrossHairCursor.RADegrees = Base.ConvertSpaceDelimitedRAtoDegrees(Base.DelimitRADecStringBySpaces(RA_TB.Text))
            ParentCrossHairCursor.DeclDegrees = Base.ConvertSpaceDelimitedDECtoDegrees(Base.DelimitRADecStringBySpaces(Dec_TB.Text))

            ' Need to reset the scroll position of the parent image panel. Otherwise the image shifts down when the middle button
            ' is used for the first time and a new cursor appears.
            Dim p As Point = ParentIDCardForm.Image_Pnl.AutoScrollPosition
            ParentIDCardForm.Image_PB_Invalidate()
            ' AutoScrollPosition reads back as negative offsets but is set with positive ones, so
            ' negating restores the scroll position. For example, a read of (-40, -120) is written
            ' as (40, 120).
            ParentIDCardForm.Image_Pnl.AutoScrollPosition = New System.Drawing.Point(-p.X, -p.Y)

            Me.Close()

        Catch ex As Exception
        End Try
    End Sub

    Private Sub Cancel_Btn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Cancel_Btn.Click
        ' Cancelling hides the cursor rather than keeping the old coordinates.
        ParentCrossHairCursor.Visible = False
        Me.Close()
    End Sub
    Private Sub RA_TB_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles RA_TB.Leave
        Try
            ' Text that fails the check is cleared rather than kept, so OK never sees a half-typed
            ' value from this box.
            If Base.IsValidHMSString(RA_TB.Text) Then
                RA_TB.Text = Base.PrettyPrintRA(RA_TB.Text, True, 2)
            Else
                RA_TB.Text = ""
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub Dec_TB_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles Dec_TB.Leave
        Try
            If Base.IsValidDMSString(Dec_TB.Text) Then
                Dec_TB.Text = Base.PrettyPrintDeg(Dec_TB.Text, True, 2)
            Else
                Dec_TB.Text = ""
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
