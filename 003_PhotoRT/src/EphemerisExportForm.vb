' Writes the transit epochs held by an ephemeris calculator form to a delimited UTF-8 text file.
' The separator and target path live in the shared PhotoRT.PM settings object. The combo box and
' text box handlers write user edits straight back to it, while FormLoading mutes them as saved
' values are restored. InitializeForEphemerisCalculator stores the parent form that the export
' reads TransitEpochs from, so it has to run before the export button is used. After an export
' attempt, whether it succeeds or fails, the parent's ExportFormVisible flag is cleared, settings
' are saved and the form is disposed.
Option Compare Text

Imports System.ComponentModel
Imports System.IO

Public Class EphemerisExportForm
    Private ParentEphemerisCalculatorForm As EphemerisCalculatorForm
    Private FormLoading As Boolean = False

#Region "Form handling"
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub Form_Loading(sender As Object, e As EventArgs) Handles MyBase.Load
        Try

            StartPosition = FormStartPosition.Manual
            ' Puts the window at the primary screen's full width and height, which is outside the
            ' visible area; Initialize later moves it with ParentChildWindowPlacement after Show.
            Dim FormPosition As New Point(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)
            Location = FormPosition
            MdiParent = PhotoRT

            HandleClickRecursive(Me)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Wires Control_Click into this container and every descendant, so a click anywhere on the
    ''' form raises it above other MDI children.
    ''' </summary>
    Protected Sub HandleClickRecursive(ByVal Container As Control)

        'Assign the control's click event
        AddHandler Container.Click, AddressOf Control_Click

        'For each child control, assign the click event and recurse
        Dim _Control As Control
        For Each _Control In Container.Controls
            AddHandler _Control.Click, AddressOf Control_Click
            HandleClickRecursive(_Control)
        Next

    End Sub

    Private Sub Control_Click(ByVal sender As Object, ByVal e As EventArgs)

        Me.BringToFront()

    End Sub

    Private Sub Form_Close(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

        Try

            WaitCursor(False)

            ' The parent is Nothing when the form was opened through Initialize rather than
            ' InitializeForEphemerisCalculator.
            If ParentEphemerisCalculatorForm IsNot Nothing Then
                ParentEphemerisCalculatorForm.ExportFormVisible = False
            End If

            CollectMemory()

        Catch ex As Exception

        End Try

    End Sub

    Private Sub Form_Activate(sender As Object, e As EventArgs) Handles MyBase.Activated
        PhotoRT.ExtendedBringToFront(Me)
    End Sub

#End Region

#Region "Initialization and events"
    Public Function Initialize() As Boolean

        Try

            PhotoRT.PM.ReadMemoryFromFile()

            ' Keeps the SelectedIndexChanged and TextChanged handlers from writing into the
            ' settings while the saved values are being restored.
            FormLoading = True

            'Restore the saved delimiter and file path
            Delimiter_CB.SelectedItem = PhotoRT.PM.ExportForm.ExportSeparator
            ExportFileName_TB.Text = PhotoRT.PM.ExportForm.ExportFilePath

            Me.Show()
            ParentChildWindowPlacement(PhotoRT, Me, eWindowPlacementMethod.cTopLeftPlacement)

            FormLoading = False

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Sub InitializeForEphemerisCalculator(pTrCalcForm As EphemerisCalculatorForm)

        Try

            MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
            ParentEphemerisCalculatorForm = pTrCalcForm
            ' Tells the calculator form that its export window is open; the close and export paths
            ' set this back to False.
            ParentEphemerisCalculatorForm.ExportFormVisible = True

            'Change Window title
            Me.Text = "Export Ephemeris data to file"

            FormLoading = True

            'Restore the saved delimiter and file path
            Delimiter_CB.SelectedItem = PhotoRT.PM.ExportForm.ExportSeparator
            ExportFileName_TB.Text = PhotoRT.PM.ExportForm.ExportFilePath

            FormLoading = False

        Catch ex As Exception

        End Try

    End Sub

#End Region

#Region "Ephemeris export"

    Private Sub Export_Btn_Click(sender As Object, e As EventArgs) Handles Export_Btn.Click

        Try

            ExportEphemerisDataToFile()

            ' Reached only if the export did not throw; the catch below does the same cleanup
            ' after reporting the failure.
            ParentEphemerisCalculatorForm.ExportFormVisible = False

            PhotoRT.PM.WriteMemoryToFile(False)

            Me.Dispose()
            Application.DoEvents()

        Catch ex As Exception
            MsgBox("Export to file failed", MsgBoxStyle.Critical, "Result")
            ParentEphemerisCalculatorForm.ExportFormVisible = False

            PhotoRT.PM.WriteMemoryToFile(False)

            Me.Dispose()
            Application.DoEvents()
        End Try

    End Sub

    Private Sub BuildExportLine(Freq As Double, Theta As Double, ByVal TheWriter As StreamWriter)

        ' The separator is looked up by name from the settings on each call, and the joined line
        ' is trimmed before writing.
        Dim sSep As String = ConvertSeparatorNameToValue(PhotoRT.PM.ExportForm.ExportSeparator)
        Dim OutLine As String = Freq & sSep & Theta
        TheWriter.WriteLine(OutLine.Trim)

    End Sub

    Private Sub ExportEphemerisDataToFile()

        Try

            ' False means no byte order mark is written at the start of the file.
            Dim EncodingData As New Text.UTF8Encoding(False)
            ' Append is False, so an existing file at this path is overwritten.
            Dim FileWrite As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(PhotoRT.PM.ExportForm.ExportFilePath, False, EncodingData)
            Dim sSep As String = ConvertSeparatorNameToValue(PhotoRT.PM.ExportForm.ExportSeparator)
            Dim sOutLine As String = ""
            Dim JDts As Double
            Dim TheDateTime As DateTime
            Dim scale As Integer = PhotoRT.PM.MainLevel.TimeSignificantDigits

            WaitCursor(True)

            ' The upper bound is Count - 2, so the last entry of TransitEpochs is not written;
            ' with 5 epochs, indices 0 to 3 are exported.
            For i As Long = 0 To ParentEphemerisCalculatorForm.TransitEpochs.Count - 2
                JDts = ParentEphemerisCalculatorForm.TransitEpochs(i)
                TheDateTime = DateFromJD(JDts)
                ' Each line holds the short date, the time of day and the Julian date rounded to
                ' scale decimals, then passed to AddTrailingZeroesFrac; with scale 5,
                ' 2459000.123456 rounds to 2459000.12346.
                sOutLine = TheDateTime.Date.ToShortDateString & sSep & TheDateTime.TimeOfDay.ToString & sSep & AddTrailingZeroesFrac(Math.Round(JDts, scale), scale)
                FileWrite.WriteLine(sOutLine.Trim)
            Next

            WaitCursor(False)

            FileWrite.Close()

            MsgBox("Export to file completed", MsgBoxStyle.OkOnly, "Result")

        Catch ex As Exception
            ' Rethrows so that Export_Btn_Click's catch shows the failure message and runs the
            ' cleanup.
            Throw
        End Try

    End Sub

    Private Sub ExportFileNameSelector_Btn_Click(sender As Object, e As EventArgs) Handles ExportFileNameSelector_Btn.Click

        Dim saveFile As New SaveFileDialog With {
                .Filter = "text files (*.text)|*.txt|All files (*.*)|*.*",
                .RestoreDirectory = True
            }

        ' With no saved path the dialog opens in the documents folder; otherwise it opens in the
        ' nearest existing folder of the saved file's path.
        If PhotoRT.PM.ExportForm.ExportFilePath = "" Then
            saveFile.InitialDirectory = PhotoRT.DocumentsFolder
        Else
            saveFile.InitialDirectory = GetExistingParentFolder(ExtractPathFromFileName(PhotoRT.PM.ExportForm.ExportFilePath))
        End If

        If saveFile.ShowDialog() = DialogResult.OK Then

            ' Also setting the text box raises TextChanged, which stores the same path again
            ' unless FormLoading is set.
            PhotoRT.PM.ExportForm.ExportFilePath = saveFile.FileName

            ExportFileName_TB.Text = saveFile.FileName

        End If

    End Sub

    Private Sub Delimiter_CB_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Delimiter_CB.SelectedIndexChanged

        ' Skips the write-back while Initialize or InitializeForEphemerisCalculator is restoring
        ' the saved separator.
        If FormLoading Then
            Return
        End If

        PhotoRT.PM.ExportForm.ExportSeparator = CType(Delimiter_CB.SelectedItem, String)

    End Sub

    ''' <summary>
    ''' Runs on every change, so a typed path is stored even if focus never leaves the
    ''' box.
    ''' </summary>
    Private Sub ExportFileName_TB_TextChanged(sender As Object, e As EventArgs) Handles ExportFileName_TB.TextChanged

        If FormLoading Then
            Return
        End If

        PhotoRT.PM.ExportForm.ExportFilePath = ExportFileName_TB.Text

    End Sub

#End Region

End Class
