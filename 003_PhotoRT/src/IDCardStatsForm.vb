' Shows one image's statistics and field-of-view figures in a child window of the main window,
' owned by an IDCardForm that is told through IDCardStatsFormVisible whether it is open.
' Initialize fills the text boxes from a shared StatisticsParams. Each editable box's TextChanged
' handler parses its text back into that same object, storing a fixed negative value when parsing
' fails. Recalculate and Reset call Initialize again, so edits made in the boxes feed the next
' CalculateImageParameters call before the boxes are rewritten.
Imports System.Text.RegularExpressions


Public Class IDCardStatsForm
    Private ParentIDCardForm As IDCardForm
    Private Logger As New Logger
    ''' <summary>
    ''' Shared by Initialize and every TextChanged handler: the handlers write into it, and
    ''' Initialize reads it and passes it to the parent's calculation.
    ''' </summary>
    Private StatisticsParams As Base.InitializeImageStatisticsParams


    Private Sub Form_Loading(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Me.StartPosition = FormStartPosition.Manual
            ' The window's top-left corner is placed at a point whose coordinates equal the
            ' primary screen's width and height.
            Dim screenSize As Point = New Point(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)
            Me.Location = screenSize
            Me.MdiParent = My.Forms.PhotoRT
            My.Forms.PhotoRT.UpdateMainMenuItemsVisibility()
            ' Recursively bring this form to front when any control is clicked
            HandleClickRecursive(Me)
        Catch ex As Exception
        End Try
    End Sub

    ' Recursive subroutine to consistently apply clicking of child controls to the form
    Protected Sub HandleClickRecursive(Container As Control)
        ' Attach the Click event handler to the container
        AddHandler Container.Click, AddressOf Control_Click

        ' Attach the Click event handler to all child controls
        For Each ChildControl As Control In Container.Controls
            ' The recursion covers grandchildren and deeper, so a click anywhere in the control
            ' tree raises the form.
            AddHandler ChildControl.Click, AddressOf Control_Click
            HandleClickRecursive(ChildControl)
        Next
    End Sub

    Private Sub Control_Click(sender As Object, e As EventArgs)
        ' Bring this form to front when any control is clicked
        Me.BringToFront()
    End Sub

    Private Sub Form_Close(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            Base.WaitCursor(False)
            ' Clears the flag that Initialize set on the parent.
            ParentIDCardForm.IDCardStatsFormVisible = False
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Form_Activate(sender As Object, e As System.EventArgs) Handles MyBase.Activated
        ' Activation is handed to the main window's ExtendedBringToFront with this form.
        My.Forms.PhotoRT.ExtendedBringToFront(Me)
    End Sub

    Public Function Initialize(mParentIDCardForm As IDCardForm, Params As Base.InitializeImageStatisticsParams) As Boolean
        Try
            Me.Text = "Image statistics"
            ParentIDCardForm = mParentIDCardForm
            ' Show runs the Load handler, which sets MdiParent, before the fields are filled.
            ' The window opens as a child of the main window (as Load sets it again): under Mono a
            ' window made a child only in its Load keeps a paint pending that reaches it once closed.
            Me.MdiParent = My.Forms.PhotoRT
            Me.Show()
            ' Set only after Show succeeds; the FormClosing handler clears it again.
            mParentIDCardForm.IDCardStatsFormVisible = True
            StatisticsParams = Params
            ParentIDCardForm = mParentIDCardForm
            Image_TB.Text = StatisticsParams.FitsFileName
            Min_TB.Text = Base.SmartRound(StatisticsParams.ImageMin)
            Max_TB.Text = Base.SmartRound(StatisticsParams.ImageMax)
            Median_TB.Text = Base.SmartRound(StatisticsParams.ImageMedian)
            Mean_TB.Text = Base.SmartRound(StatisticsParams.ImageMean)
            StdDev_TB.Text = Base.SmartRound(StatisticsParams.ImageStdv)
            ' Called after StatisticsParams is assigned, so it uses the values the TextChanged
            ' handlers last parsed from the boxes, including user edits made before Recalculate
            ' was pressed.
            ParentIDCardForm.CalculateImageParameters(StatisticsParams)
            If StatisticsParams.FOVCalcPossible Then
                ' Assigning Text makes the handler parse the rounded value back: 1000.04 mm shows
                ' as "1000", and 1000 is what gets stored. CDbl here follows the current culture,
                ' unlike the invariant parsing of the pixel size.
                TeleFocalLengthMm_TB.Text = Math.Round(StatisticsParams.TeleFocalLengthMm, 1)
                ' Setting Text fires the TextChanged handlers, which parse the shown text back
                ' into StatisticsParams. The size is shown unrounded, with the dot that handler
                ' reads, so a 3.76 µm pixel shows as "3.76x3.76" and 3.76 is what the next
                ' Recalculate uses.
                CamPixelSizeMicron_TB.Text = StatisticsParams.CamPixelSizeMicron_X.ToString(Globalization.CultureInfo.InvariantCulture) & "x" & StatisticsParams.CamPixelSizeMicron_Y.ToString(Globalization.CultureInfo.InvariantCulture)
                ' The width and height are rounded to whole numbers, so the CInt in their handlers
                ' reads back exactly the shown value.
                ImageWidthPixels_TB.Text = Convert.ToInt32(Math.Round(CDec(StatisticsParams.ImageWidthPixels), 0))
                ImageHeightPixels_TB.Text = Convert.ToInt32(Math.Round(CDec(StatisticsParams.ImageHeightPixels), 0))
                ' The handler accepts only single digits 1 to 5 on each side, so a stored binning
                ' of 6 or more comes back as the failure value.
                Binning_TB.Text = StatisticsParams.Binning_X.ToString & "x" & StatisticsParams.Binning_Y.ToString
                ' The pixel scale and the two image-size boxes have no TextChanged handler in this
                ' class, so they only display values and are not parsed back.
                PixelScale_TB.Text = Math.Round(StatisticsParams.PixelScaleX_ArcSecPerPixel, 2).ToString & "x" & Math.Round(StatisticsParams.PixelScaleY_ArcSecPerPixel, 2).ToString
                ImageSizeArcMin_TB.Text = Math.Round(StatisticsParams.ImageWidth_ArcMin, 1).ToString & "x" & Math.Round(StatisticsParams.ImageHeight_ArcMin, 1).ToString
                ' Degrees are arcminutes divided by 60: 90 arcmin shows as 1.5.
                ImageSizeDegrees_TB.Text = Math.Round(StatisticsParams.ImageWidth_ArcMin / 60, 2).ToString & "x" & Math.Round(StatisticsParams.ImageHeight_ArcMin / 60, 2).ToString
            Else
                ' The focal length, pixel size, dimension and binning boxes are left as they were
                ' in this branch.
                PixelScale_TB.Text = "n.a."
                ImageSizeArcMin_TB.Text = "n.a."
                ImageSizeDegrees_TB.Text = "n.a."
            End If

            Return True
        Catch ex As Exception
            ' On any exception the error is logged and False returned. Fields set before the
            ' failure keep their new text.
            Logger.Log(Logger.LogType.ErrorM, "IDCardStatsForm - Initialize failed: " & ex.Message, Nothing)
            Return False
        End Try
    End Function

    Private Sub Recalculate_Btn_Click(sender As Object, e As EventArgs) Handles Recalculate_Btn.Click
        ' Reuses StatisticsParams as the handlers left it, so edited box values drive the new
        ' calculation.
        Me.Initialize(ParentIDCardForm, StatisticsParams)
    End Sub

    Private Sub Reset_Btn_Click(sender As Object, e As EventArgs) Handles Reset_Btn.Click
        ' Refills the field-of-view values through the parent before redisplaying, which replaces
        ' any edits in the boxes.
        ParentIDCardForm.RetrieveFOVvalues(StatisticsParams)
        Me.Initialize(ParentIDCardForm, StatisticsParams)
    End Sub

    Private Sub TeleFocalLengthMm_TB_TextChanged(sender As Object, e As EventArgs) Handles TeleFocalLengthMm_TB.TextChanged
        Try
            StatisticsParams.TeleFocalLengthMm = CDbl(TeleFocalLengthMm_TB.Text)
        Catch ex As Exception
            StatisticsParams.TeleFocalLengthMm = -9.99E+101
        End Try
    End Sub

    Private Sub CamPixelSizeMicron_TB_TextChanged(sender As Object, e As EventArgs) Handles CamPixelSizeMicron_TB.TextChanged
        Try
            ' Groups 1 and 3 hold the two numbers, with an optional fractional part after a dot.
            ' Only a lowercase x separates them, and outer whitespace is allowed: "3.76x3.76"
            ' gives 3.76 and 3.76, while "3,76x3,76" fails.
            Dim Pattern As String = "^\s*(\d+(\.\d+)?)x(\d+(\.\d+)?)\s*$"
            Dim match As Match = Regex.Match(CamPixelSizeMicron_TB.Text, Pattern)
            If Not match.Success Then
                Me.StatisticsParams.CamPixelSizeMicron_X = -9.99E+101
                Me.StatisticsParams.CamPixelSizeMicron_Y = -9.99E+101
                Return
            End If
            ' Each failure branch resets both axes together, so X and Y are never left from
            ' different texts.
            If Not Double.TryParse(match.Groups(1).Value, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, StatisticsParams.CamPixelSizeMicron_X) Then
                Me.StatisticsParams.CamPixelSizeMicron_X = -9.99E+101
                Me.StatisticsParams.CamPixelSizeMicron_Y = -9.99E+101
                Return
            End If
            If Not Double.TryParse(match.Groups(3).Value, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, StatisticsParams.CamPixelSizeMicron_Y) Then
                Me.StatisticsParams.CamPixelSizeMicron_X = -9.99E+101
                Me.StatisticsParams.CamPixelSizeMicron_Y = -9.99E+101
                Return
            End If
        Catch ex As Exception
            StatisticsParams.CamPixelSizeMicron_X = -9.99E+101
            StatisticsParams.CamPixelSizeMicron_Y = -9.99E+101
        End Try
    End Sub

    Private Sub ImageWidthPixels_TB_TextChanged(sender As Object, e As EventArgs) Handles ImageWidthPixels_TB.TextChanged
        Try
            StatisticsParams.ImageWidthPixels = CInt(ImageWidthPixels_TB.Text)
        Catch ex As Exception
            StatisticsParams.ImageWidthPixels = -2147483647
        End Try
    End Sub

    Private Sub ImageHeightPixels_TB_TextChanged(sender As Object, e As EventArgs) Handles ImageHeightPixels_TB.TextChanged
        Try
            StatisticsParams.ImageHeightPixels = CInt(ImageHeightPixels_TB.Text)
        Catch ex As Exception
            StatisticsParams.ImageHeightPixels = -2147483647
        End Try
    End Sub

    Private Sub Binning_TB_TextChanged(sender As Object, e As EventArgs) Handles Binning_TB.TextChanged
        Try
            Dim Pattern As String = "^[1-5]x[1-5]$"
            If Not Regex.IsMatch(Binning_TB.Text, Pattern) Then
                StatisticsParams.Binning_X = -2147483647
                StatisticsParams.Binning_Y = -2147483647
                Return
            End If
            ' After the regex check, the split always gives two one-digit parts, e.g. "2x2" gives
            ' 2 and 2.
            Dim splitBinStringArray() As String = Binning_TB.Text.Split("x"c)
            If Not Int32.TryParse(splitBinStringArray(0), StatisticsParams.Binning_X) OrElse Not Int32.TryParse(splitBinStringArray(1), StatisticsParams.Binning_Y) Then
                StatisticsParams.Binning_X = -2147483647
                StatisticsParams.Binning_Y = -2147483647
                Return
            End If
        Catch ex As Exception
            StatisticsParams.Binning_X = -2147483647
            StatisticsParams.Binning_Y = -2147483647
        End Try
    End Sub

End Class
