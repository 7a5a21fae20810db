' Lets the user pick a TorvirenPhotometry star-sequence text file and a policy for existing cards,
' then turns each target in it into an ID card XML file and registers it with
' PhotoRT.mIDCardsMemory. Initialize loads the settings and shows the form, and the radio and text
' box handlers write changes back unless FormLoading is set. Import_Btn hands the chosen path to
' the nested TorvirenPhotometrySequenceImport. Its Import reads a target line, the Comparison
' lines after it and the roles the target gives them, then builds the card through
' WriteIDCardXmlFile and the FillIDStar functions. Both classes share ImportAborted: closing the
' form or answering Cancel sets it, and Import stops at its next target. Option Compare Text makes
' the = and Select Case string tests here case-insensitive.
Option Compare Text
''' <summary>
''' Dialog that imports TorvirenPhotometry star sequences into ID cards. Its settings live in
''' PhotoRT.PM.LPImportForm: Initialize reads them and closing the form writes them back.
''' </summary>
Public Class TorvirenPhotometryImportForm
    ''' <summary>
    ''' True while Initialize fills the controls from the settings, so the CheckedChanged and
    ''' TextChanged handlers this triggers don't write the same values back.
    ''' </summary>
    Private FormLoading As Boolean = False
    ''' <summary>
    ''' Import checks this at the top of each target. It is set by closing the form and by Cancel in
    ''' the overwrite prompt, and cleared by Initialize and at the start of Import.
    ''' </summary>
    Private ImportAborted As Boolean = False
    ''' <summary>
    ''' Path that Import_Btn uses. It is set by Initialize and by the selector button; typing in the
    ''' text box changes only the stored setting, not this field.
    ''' </summary>
    Private ExportFilePath As String

    Private Sub Form_Loading(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Manual placement makes Location take effect. Initialize moves the form with
            ' ParentChildWindowPlacement after Show, which is what raises this Load.
            StartPosition = FormStartPosition.Manual
            Dim location As Point = New Point(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)
            Me.Location = location
            MdiParent = PhotoRT
            ' A click on the form or on any control nested in it brings the form to the front.
            HandleClickRecursive(Me)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Subscribes Control_Click on Container, then walks its Controls depth-first, so controls at
    ''' every nesting level are covered.
    ''' </summary>
    Protected Sub HandleClickRecursive(ByVal Container As Control)
        AddHandler Container.Click, AddressOf Control_Click
        For Each ctl As Control In Container.Controls
            AddHandler ctl.Click, AddressOf Control_Click
            ' This calls itself recursively 
            ' for all child controls of ctl.
            HandleClickRecursive(ctl)
        Next ctl
    End Sub
    Private Sub Control_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        BringToFront()
    End Sub
    Private Sub Form_Close(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            WaitCursor(False)
            ' Lets an Import that is still running stop at its next target instead of writing more
            ' cards.
            ImportAborted = True
            ' The text box contents are saved even when no import ran, and then PM writes its
            ' settings memory to file.
            PhotoRT.PM.LPImportForm.LPExportFilePath = ExportFile_TB.Text
            PhotoRT.PM.WriteMemoryToFile(False)
            PhotoRT.mTorvirenPhotometryImportFormVisible = False
            CollectMemory()
        Catch ex As Exception

        End Try
    End Sub
    Private Sub Form_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        PhotoRT.ExtendedBringToFront(Me)
    End Sub
    ''' <summary>
    ''' Returns True once the form is shown and placed; an exception anywhere gives False.
    ''' </summary>
    Public Function Initialize() As Boolean
        Try
            ImportAborted = False
            PhotoRT.mTorvirenPhotometryImportFormVisible = True
            ' Settings are reloaded from file first, so the controls below show what was last
            ' saved.
            PhotoRT.PM.ReadMemoryFromFile()

            FormLoading = True

            ExportFile_TB.Text = PhotoRT.PM.LPImportForm.LPExportFilePath
            ExportFilePath = ExportFile_TB.Text
            ' Skip wins over Overwrite, and Ask is the fallback when neither flag is set, so a
            ' stored state with several flags true still checks exactly one button.
            If PhotoRT.PM.LPImportForm.LPskipCard = True Then
                Skip_RB.Checked = True
            ElseIf PhotoRT.PM.LPImportForm.LPoverWriteCard = True Then
                Overwrite_RB.Checked = True
            Else
                Ask_RB.Checked = True
            End If

            MdiParent = PhotoRT ' before Show: Mono rebuilds a window made a child in its Load
            Show()

            ' Runs after Show, so it overrides the position set in the Load handler.
            ParentChildWindowPlacement(PhotoRT, Me, eWindowPlacementMethod.cCenteredPlacement)
            FormLoading = False
            Return True
        Catch ex As Exception

            Return False
        End Try
    End Function

    Private Sub Import_Btn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Import_Btn.Click
        Try
            ' IsSomething guards the Trim call; a path made only of spaces is refused as well.
            If Not IsSomething(ExportFilePath) OrElse ExportFilePath.Trim = "" Then
                MsgBox("Select TorvirenPhotometry Star Sequences export file first", vbOKOnly + vbExclamation, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion)
                Exit Sub
            End If
            ' The importer gets this form so it can read the radio buttons, update the counter
            ' labels and share ImportAborted.
            Dim ImportTorvirenPhotometrySequence As TorvirenPhotometrySequenceImport = New TorvirenPhotometrySequenceImport(ExportFilePath, Me)
            Dim SequencesImported As Integer = ImportTorvirenPhotometrySequence.Import()
            ' Import returns -1 when an exception escapes its main loop, for example when the file
            ' can't be opened. Otherwise it returns the card count, which is 0 when the first line
            ' is not a target.
            If SequencesImported = -1 Then
                MsgBox("Import of star sequences failed", vbOKOnly + vbExclamation, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion)
            Else
                MsgBox("Successfully created " + SequencesImported.ToString + " new ID Cards", vbOKOnly, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion)
            End If
            ' Closing runs Form_Close, which saves the path and settings again.
            Close()
        Catch ex As Exception

        End Try
    End Sub
    Private Sub LPExportSelector_Btn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LPExportSelector_Btn.Click
        ' The filter limits the choice to .txt files; the text box takes the result only when
        ' IsSomething accepts it.
        ExportFilePath = CStr(MyFileSelector(False, "Text files (*.txt)|*.txt", "Select the TorvirenPhotometry file with star sequences to be imported", False, ""))
        If IsSomething(ExportFilePath) Then
            ExportFile_TB.Text = ExportFilePath
        End If
    End Sub
    ''' <summary>
    ''' Each of the three handlers leaves exactly one of skip, overwrite and ask set. Import reads
    ''' the buttons' Checked state, not these flags.
    ''' </summary>
    Private Sub Skip_RB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Skip_RB.CheckedChanged
        If FormLoading Then Exit Sub
        PhotoRT.PM.LPImportForm.LPskipCard = True
        PhotoRT.PM.LPImportForm.LPoverWriteCard = False
        PhotoRT.PM.LPImportForm.LPask = False
    End Sub
    Private Sub Overwrite_RB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Overwrite_RB.CheckedChanged
        If FormLoading Then Exit Sub
        PhotoRT.PM.LPImportForm.LPskipCard = False
        PhotoRT.PM.LPImportForm.LPoverWriteCard = True
        PhotoRT.PM.LPImportForm.LPask = False
    End Sub
    Private Sub Ask_RB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Ask_RB.CheckedChanged
        If FormLoading Then Exit Sub
        PhotoRT.PM.LPImportForm.LPskipCard = False
        PhotoRT.PM.LPImportForm.LPoverWriteCard = False
        PhotoRT.PM.LPImportForm.LPask = True
    End Sub
    ''' <summary>
    ''' Leave and TextChanged both store the text, so the setting follows every keystroke and Leave
    ''' repeats the last value.
    ''' </summary>
    Private Sub ExportFile_TB_LostFocus(sender As Object, e As EventArgs) Handles ExportFile_TB.Leave
        If FormLoading Then Exit Sub
        PhotoRT.PM.LPImportForm.LPExportFilePath = ExportFile_TB.Text
    End Sub
    Private Sub ExportFile_TB_TextChanged(sender As Object, e As EventArgs) Handles ExportFile_TB.TextChanged
        If FormLoading Then Exit Sub
        PhotoRT.PM.LPImportForm.LPExportFilePath = ExportFile_TB.Text
    End Sub
    ''' <summary>
    ''' One run over one file. Import keeps the lists below for the current target only and passes
    ''' them to WriteIDCardXmlFile.
    ''' </summary>
    Public Class TorvirenPhotometrySequenceImport
        ''' <summary>
        ''' One parsed target line. Its ten CalibStarUsages map role codes to positions among the
        ''' Comparison lines that follow it.
        ''' </summary>
        Private Class LPTargetStar
            Public StarName As String
            Public AAVSODesignation As String
            Public ChartID As String
            Public RAstr As String
            Public DEstr As String
            Public Comment As String
            Public CalibStarUsages As List(Of CalibStarUsage) = New List(Of CalibStarUsage)
        End Class
        ''' <summary>
        ''' A role code (R, CK or C; any other code is ignored) and the zero-based index of the
        ''' Comparison line it applies to.
        ''' </summary>
        Public Class CalibStarUsage
            Public CalibStarType As String
            Public CalibStarLocation As Integer
        End Class
        ''' <summary>
        ''' One Comparison line. ReadCompStar derives Origin, which picks the FillIDStar function
        ''' that WriteIDCardXmlFile uses.
        ''' </summary>
        Private Class LPCompStar
            Public StarName As String
            Public AAVSOLabel As String
            Public Origin As String
            Public RAstr As String
            Public DEstr As String
            Public Comment As String
            Public U As Double
            Public B As Double
            Public V As Double
            Public R As Double
            Public I As Double
            Public SU As Double
            Public SG As Double
            Public SR As Double
            Public SI As Double
            Public SZ As Double
        End Class

        Private LPSequenceFile As String
        ''' <summary>
        ''' One reader serves every target. After AddIDCardFromFolder, Import reads the loaded
        ''' card's IDCardInfo from it.
        ''' </summary>
        Private mIDCardReader As IDCardReader = New IDCardReader
        Public mTorvirenPhotometryImportForm As TorvirenPhotometryImportForm

        ''' <summary>
        ''' Reset at Retry for each target. CheckStar becomes Nothing and stays so when no role is
        ''' CK.
        ''' </summary>
        Private RefStars As List(Of LPCompStar) = New List(Of LPCompStar)
        Private CheckStar As LPCompStar = New LPCompStar
        Private CompStars As List(Of LPCompStar) = New List(Of LPCompStar)

        Public Sub New(ByVal mSeqFile As String, ByVal aTorvirenPhotometryImportForm As TorvirenPhotometryImportForm)
            LPSequenceFile = mSeqFile
            mTorvirenPhotometryImportForm = aTorvirenPhotometryImportForm
        End Sub

        ''' <summary>
        ''' Returns the number of cards written and registered, or -1 when an exception escapes the
        ''' loop. Stopping on ImportAborted or on an unreadable first line returns the count so far.
        ''' </summary>
        Public Function Import() As Integer
            Dim SequencesImported As Integer = 0
            Dim SequencesProcessed As Integer = 0
            Try
                Dim success As Boolean
                ' Only the very first target line stops the run when it can't be parsed. Once a
                ' target has parsed, bad lines are skipped until the next target parses.
                Dim FirstTargetLine As Boolean = True
                Dim mProceed As Boolean

                mTorvirenPhotometryImportForm.ImportAborted = False
                WaitCursor(True)
                ' The file stays open across all targets, and the Using closes it on every return
                ' inside.
                Using LPReader = New System.IO.StreamReader(LPSequenceFile)
                    Dim CurrentLine As String = LPReader.ReadLine
                    While IsSomething(CurrentLine)
                        If mTorvirenPhotometryImportForm.ImportAborted Then
                            WaitCursor(False)
                            Return SequencesImported
                        End If
' Reached again after an unparsable line and when a usage points past the comparison lines. In
' both cases the lists are cleared and CurrentLine is parsed as a fresh target.
Retry:
                        RefStars.Clear()
                        CompStars.Clear()
                        CheckStar = Nothing

                        Dim TargetStar As LPTargetStar = New LPTargetStar
                        ' A Nothing line, reached through Retry at end of file, throws inside
                        ' ReadTargetStar and gives False. The skip branch then reads past the end
                        ' and leaves the loop.
                        success = ReadTargetStar(TargetStar, CurrentLine)
                        If Not success Then
                            If FirstTargetLine Then
                                WaitCursor(False)
                                Return SequencesImported
                            End If
                            CurrentLine = LPReader.ReadLine
                            If Not IsSomething(CurrentLine) Then Exit While
                            GoTo Retry
                        End If
                        FirstTargetLine = False
                        ' CalibStars grows one slot per Comparison line. With no such lines it
                        ' keeps a single Nothing slot, and ReadCompStar on that slot returns
                        ' False.
                        Dim CalibStars(0) As String
                        Dim Count As Short = 0
                        CurrentLine = LPReader.ReadLine
                        Do While IsSomething(CurrentLine)
                            ' The text before the first # must be Comparison, compared
                            ' case-insensitively. The first other line ends the block and stays in
                            ' CurrentLine as the next target, so the outer loop doesn't read
                            ' again.
                            If CurrentLine.Split("#")(0).Trim = "Comparison" Then
                                ReDim Preserve CalibStars(Count)
                                CalibStars(Count) = CurrentLine
                            Else
                                Exit Do
                            End If
                            CurrentLine = LPReader.ReadLine
                            Count += 1
                        Loop

                        ' Example: with two Comparison lines, CalibStars holds indices 0 and 1. A
                        ' role at position 3 throws IndexOutOfRangeException, and GoTo Retry drops
                        ' this target. Blank role fields match no Case.
                        For Each mCalibStarUsage As CalibStarUsage In TargetStar.CalibStarUsages
                            Select Case mCalibStarUsage.CalibStarType
                                Case "R"
                                    Dim mStar As LPCompStar = New LPCompStar
                                    Try
                                        ' Once success is False, AndAlso skips the remaining
                                        ' parsing and the write below. The target still counts as
                                        ' processed and can still raise the duplicate prompt.
                                        success = success AndAlso ReadCompStar(mStar, CalibStars(mCalibStarUsage.CalibStarLocation))
                                        If success Then
                                            RefStars.Add(mStar)
                                        End If
                                    Catch ex As Exception
                                        GoTo Retry
                                    End Try
                                Case "CK"
                                    ' A later CK role replaces an earlier one, so only one check
                                    ' star is kept.
                                    CheckStar = New LPCompStar
                                    Try
                                        success = success AndAlso ReadCompStar(CheckStar, CalibStars(mCalibStarUsage.CalibStarLocation))
                                    Catch ex As Exception
                                        GoTo Retry
                                    End Try
                                Case "C"
                                    Dim mStar As LPCompStar = New LPCompStar
                                    Try
                                        success = success AndAlso ReadCompStar(mStar, CalibStars(mCalibStarUsage.CalibStarLocation))
                                        If success Then
                                            CompStars.Add(mStar)
                                        End If
                                    Catch ex As Exception
                                        GoTo Retry
                                    End Try
                            End Select
                        Next mCalibStarUsage
                        SequencesProcessed += 1
                        mProceed = True
                        Dim IDCardAlreadyExists As Boolean = False
                        ' A failing existence lookup counts as no existing card, so the card is
                        ' written.
                        Try
                            IDCardAlreadyExists = PhotoRT.mIDCardsMemory.IDCardExists(TargetStar.StarName)
                        Catch ex As Exception

                        End Try
                        If IDCardAlreadyExists Then
                            ' The policy is read from the form's radio buttons at each duplicate.
                            If mTorvirenPhotometryImportForm.Skip_RB.Checked Then
                                mProceed = False
                            ElseIf mTorvirenPhotometryImportForm.Ask_RB.Checked Then
                                ' The wait cursor is off while the user answers and comes back on
                                ' afterwards.
                                WaitCursor(False)
                                Dim Response As MsgBoxResult = MsgBox("ID Card of " + TargetStar.StarName + " already exists. Overwrite?", vbYesNoCancel, "Phoranso " + ConvertPhoransoProductVersionToAutoUpdaterVersion)
                                WaitCursor(True)
                                If Response = MsgBoxResult.Yes Then
                                    mProceed = True
                                ElseIf Response = MsgBoxResult.No Then
                                    mProceed = False
                                Else
                                    ' Cancel skips this target, and the flag ends the loop at the
                                    ' next target.
                                    mTorvirenPhotometryImportForm.ImportAborted = True
                                    mProceed = False
                                End If
                            Else
                                mProceed = True
                            End If
                        Else
                            mProceed = True
                        End If
                        If mProceed Then
                            ' The overwrite question is already settled above, so the writer is
                            ' told that the user chose to overwrite.
                            Dim OverwriteStatus As IDCardWriter.eOverWriteStatus = IDCardWriter.eOverWriteStatus.UserDecidedToOverwrite
                            success = success AndAlso WriteIDCardXmlFile(TargetStar, RefStars, CheckStar, CompStars, OverwriteStatus)
                            If success Then
                                ' The card is loaded from IDCardsFolder\<name>.xml, and from here
                                ' on success reflects that load.
                                Dim mIDCardFilePath As String = PhotoRT.IDCardsFolder + "\" + TargetStar.StarName + ".xml"
                                success = PhotoRT.mIDCardsMemory.AddIDCardFromFolder(mIDCardFilePath, True, mIDCardReader)
                                ' When the loaded card has no designation, the AUID returned by
                                ' AAVSO_GetAUIDandOID is put into the in-memory card and into the
                                ' file.
                                If mIDCardReader.IDCardInfo.Designation = "" Then
                                    Dim mAUID As String
                                    Dim OID As String
                                    If AAVSO_GetAUIDandOID(TargetStar.StarName, mAUID, OID) Then
                                        mIDCardReader.IDCardInfo.Designation = mAUID
                                        mIDCardReader.IDCardInfo.TargetStar.ID = mAUID
                                        UpdateIDCardDesignationNode(mAUID, mIDCardFilePath)
                                    End If
                                End If
                            End If
                            If success Then SequencesImported += 1
                            mTorvirenPhotometryImportForm.SequencesImported_Lbl.Text = "Sequences imported: " + SequencesImported.ToString
                            mTorvirenPhotometryImportForm.SequencesImported_Lbl.Refresh()
                            Wait(0.1, False)
                        End If
                        ' Counts every target that got past parsing, including skipped, declined
                        ' and failed ones.
                        mTorvirenPhotometryImportForm.SequencesProcessed_Lbl.Text = "Sequences processed: " + SequencesProcessed.ToString
                        mTorvirenPhotometryImportForm.SequencesProcessed_Lbl.Refresh()
                    End While
                End Using
                WaitCursor(False)
                Return SequencesImported
            Catch ex As Exception
                WaitCursor(False)
                Return -1
            End Try
        End Function
        ''' <summary>
        ''' Fills an IDCardWriter from the target and its stars and saves it. Returns False only
        ''' when an exception reaches this level, such as a Nothing mCheckStar when the target had
        ''' no CK role.
        ''' </summary>
        Private Function WriteIDCardXmlFile(ByVal mTargetStar As LPTargetStar, ByVal mRefStars As List(Of LPCompStar), ByVal mCheckStar As LPCompStar, ByVal mCompStars As List(Of LPCompStar), ByRef OverwriteStatus As IDCardWriter.eOverWriteStatus) As Boolean
            Try
                Dim success As Boolean
                Dim mIDCardWriter As IDCardWriter = New IDCardWriter
                With mIDCardWriter
                    .TargetName = mTargetStar.StarName
                    ' Coordinates go through DelimitRADecStringBySpaces before they are converted
                    ' to degrees.
                    .RAd = ConvertSpaceDelimitedRAtoDegrees(DelimitRADecStringBySpaces(mTargetStar.RAstr))
                    .DEd = ConvertSpaceDelimitedDECtoDegrees(DelimitRADecStringBySpaces(mTargetStar.DEstr))
                    .Designation = mTargetStar.AAVSODesignation
                    .ChartID = mTargetStar.ChartID
                    ' Fields the file doesn't supply are set to "-".
                    .VariabilityType = "-"
                    .MinMag = "-"
                    .MaxMag = "-"
                    .Period = "-"
                    .Comment = mTargetStar.Comment
                    .ListOfRefStars = New List(Of FitsFile.PhoransoStar)
                    ' Each star goes to the FillIDStar function for its Origin; any origin other
                    ' than AAVSO, ATLAS or APASS DR10 is handled as UCAC4.
                    For Each RefStar In mRefStars
                        If RefStar.Origin = "AAVSO" Then
                            Dim mRefStar As FitsFile.PhoransoStar = New FitsFile.PhoransoStar
                            success = FillIDStar_AAVSO(mRefStar, RefStar)
                            .ListOfRefStars.Add(mRefStar)

                        ElseIf RefStar.Origin = "ATLAS" Then
                            ' Every non-AAVSO star overwrites CatalogName, so the card ends with
                            ' the origin of the last such star in ref, comp, check order.
                            .CatalogName = RefStar.Origin
                            Dim mRefStar As FitsFile.PhoransoStar = New FitsFile.PhoransoStar
                            ' ATLAS stars pass only their PCS record, so the outer star's RAd and
                            ' DEd are not set here.
                            success = FillIDStar_ATLAS(mRefStar.PCS, RefStar)
                            .ListOfRefStars.Add(mRefStar)
                        ElseIf RefStar.Origin = "APASS DR10" Then
                            .CatalogName = RefStar.Origin
                            Dim mRefStar As FitsFile.PhoransoStar = New FitsFile.PhoransoStar
                            success = FillIDStar_APASSDR10(mRefStar, RefStar)
                            .ListOfRefStars.Add(mRefStar)
                        Else
                            .CatalogName = RefStar.Origin
                            Dim mRefStar As FitsFile.PhoransoStar = New FitsFile.PhoransoStar
                            success = FillIDStar_UCAC4(mRefStar, RefStar)
                            .ListOfRefStars.Add(mRefStar)
                        End If
                    Next
                    .ListOfCompStars = New List(Of FitsFile.PhoransoStar)
                    For Each CompStar In mCompStars
                        If CompStar.Origin = "AAVSO" Then
                            Dim mCompStarTemp As FitsFile.PhoransoStar = New FitsFile.PhoransoStar
                            success = success AndAlso FillIDStar_AAVSO(mCompStarTemp, CompStar)
                            .ListOfCompStars.Add(mCompStarTemp)
                        ElseIf CompStar.Origin = "ATLAS" Then
                            .CatalogName = CompStar.Origin
                            Dim mCompStarTemp As FitsFile.PhoransoStar = New FitsFile.PhoransoStar
                            success = success AndAlso FillIDStar_ATLAS(mCompStarTemp.PCS, CompStar)
                            .ListOfCompStars.Add(mCompStarTemp)
                        ElseIf CompStar.Origin = "APASS DR10" Then
                            .CatalogName = CompStar.Origin
                            Dim mCompStarTemp As FitsFile.PhoransoStar = New FitsFile.PhoransoStar
                            success = FillIDStar_APASSDR10(mCompStarTemp, CompStar)
                            .ListOfCompStars.Add(mCompStarTemp)
                        Else
                            .CatalogName = CompStar.Origin
                            Dim mCompStarTemp As FitsFile.PhoransoStar = New FitsFile.PhoransoStar
                            success = success AndAlso FillIDStar_UCAC4(mCompStarTemp, CompStar)
                            .ListOfCompStars.Add(mCompStarTemp)
                        End If
                    Next
                    .ListOfCheckStars = New List(Of FitsFile.PhoransoStar)
                    ' mCheckStar is Nothing when the target had no CK role. Reading Origin then
                    ' throws, and the whole write returns False.
                    If mCheckStar.Origin = "AAVSO" Then
                        Dim mCompStarTemp As FitsFile.PhoransoStar = New FitsFile.PhoransoStar
                        success = success AndAlso FillIDStar_AAVSO(mCompStarTemp, mCheckStar)
                        .ListOfCheckStars.Add(mCompStarTemp)
                    ElseIf mCheckStar.Origin = "ATLAS" Then
                        .CatalogName = mCheckStar.Origin
                        Dim mCompStarTemp As FitsFile.PhoransoStar = New FitsFile.PhoransoStar
                        success = success AndAlso FillIDStar_ATLAS(mCompStarTemp.PCS, mCheckStar)
                        .ListOfCheckStars.Add(mCompStarTemp)
                    ElseIf mCheckStar.Origin = "APASS DR10" Then
                        .CatalogName = mCheckStar.Origin
                        Dim mCompStarTemp As FitsFile.PhoransoStar = New FitsFile.PhoransoStar
                        success = FillIDStar_APASSDR10(mCompStarTemp, mCheckStar)
                        .ListOfCheckStars.Add(mCompStarTemp)
                    Else
                        .CatalogName = mCheckStar.Origin
                        Dim mCompStarTemp As FitsFile.PhoransoStar = New FitsFile.PhoransoStar
                        success = success AndAlso FillIDStar_UCAC4(mCompStarTemp, mCheckStar)
                        .ListOfCheckStars.Add(mCompStarTemp)
                    End If
                    .SaveIDCard(True, OverwriteStatus)
                End With
                Return True
            Catch ex As Exception

                Return False
            End Try
        End Function
        ''' <summary>
        ''' AAVSO stars keep the file's star name as Id, with AUID as the source, and carry the
        ''' AAVSO label.
        ''' </summary>
        Private Function FillIDStar_AAVSO(ByRef mIDStar As FitsFile.PhoransoStar, ByVal LPStar As LPCompStar) As Boolean
            Try
                mIDStar.PCS.Source = PhotometricCatalogBase.CatalogSource.AUID
                mIDStar.PCS.Id = LPStar.StarName
                mIDStar.RAd = ConvertSpaceDelimitedRAtoDegrees(DelimitRADecStringBySpaces(LPStar.RAstr))
                mIDStar.DEd = ConvertSpaceDelimitedDECtoDegrees(DelimitRADecStringBySpaces(LPStar.DEstr))
                mIDStar.PCS.Label = LPStar.AAVSOLabel
                mIDStar.PCS.Comment = LPStar.Comment
                mIDStar.PCS.BigUmag = LPStar.U
                mIDStar.PCS.Bmag = LPStar.B
                mIDStar.PCS.Vmag = LPStar.V
                mIDStar.PCS.BigRmag = LPStar.R
                mIDStar.PCS.BigImag = LPStar.I
                mIDStar.PCS.umag = LPStar.SU
                mIDStar.PCS.gmag = LPStar.SG
                mIDStar.PCS.rmag = LPStar.SR
                mIDStar.PCS.imag = LPStar.SI
                mIDStar.PCS.zmag = LPStar.SZ
                Return True
            Catch ex As Exception

                Return False
            End Try
        End Function
        Private Function FillIDStar_UCAC4(ByRef mIDStar As FitsFile.PhoransoStar, ByVal LPStar As LPCompStar) As Boolean
            Try
                ' The file's name is turned back into a UCAC4 identifier, the "UCAC4 " text is
                ' removed, and what remains becomes the Id.
                mIDStar.PCS.Id = ReplaceInStr(UCAC4InverseNameConverter(LPStar.StarName), "UCAC4 ", "")
                mIDStar.PCS.Source = PhotometricCatalogBase.CatalogSource.UCAC4
                mIDStar.RAd = ConvertSpaceDelimitedRAtoDegrees(DelimitRADecStringBySpaces(LPStar.RAstr))
                mIDStar.DEd = ConvertSpaceDelimitedDECtoDegrees(DelimitRADecStringBySpaces(LPStar.DEstr))
                mIDStar.PCS.BigUmag = LPStar.U
                mIDStar.PCS.Bmag = LPStar.B
                mIDStar.PCS.Vmag = LPStar.V
                mIDStar.PCS.BigRmag = LPStar.R
                mIDStar.PCS.BigImag = LPStar.I
                mIDStar.PCS.umag = LPStar.SU
                mIDStar.PCS.gmag = LPStar.SG
                mIDStar.PCS.rmag = LPStar.SR
                mIDStar.PCS.imag = LPStar.SI
                mIDStar.PCS.zmag = LPStar.SZ
                mIDStar.PCS.Comment = LPStar.Comment
                Return True
            Catch ex As Exception

                Return False
            End Try
        End Function
        Private Function FillIDStar_APASSDR10(ByRef mIDStar As FitsFile.PhoransoStar, ByVal LPStar As LPCompStar) As Boolean
            Try
                ' Id holds the file's name first, so the star passed to
                ' ExtractPhotometricCatalogAndID_ES carries it. The APASSDR10ID that call returns
                ' then replaces it.
                mIDStar.PCS.Id = LPStar.StarName
                ' Example: the comment "UCAC4-401-012345 near V" gives start 6 and a space at 16,
                ' so UCAC4CrossRefID is "401-012345". With no later space, the rest of the comment
                ' is taken. StartsWith here is case-sensitive.
                If LPStar.Comment.StartsWith("UCAC4") Then
                    Dim CrossRefBeg As Integer = LPStar.Comment.IndexOf("UCAC4-") + "UCAC4-".Length
                    Dim CrossRefEnd As Integer = LPStar.Comment.IndexOf(" "c, CrossRefBeg)
                    If CrossRefEnd < 0 Then CrossRefEnd = LPStar.Comment.Length
                    mIDStar.UCAC4CrossRefID = LPStar.Comment.Substring(CrossRefBeg, CrossRefEnd - CrossRefBeg)
                End If
                Dim APASSDR10Index As String
                Dim APASSDR10ID As String
                Dim location As String
                ExtractPhotometricCatalogAndID_ES(mIDStar, APASSDR10Index, APASSDR10ID, location)
                mIDStar.PCS.Id = APASSDR10ID
                mIDStar.PCS.Source = PhotometricCatalogBase.CatalogSource.APASS_DR10
                mIDStar.PCS.Comment = LPStar.Comment
                mIDStar.RAd = ConvertSpaceDelimitedRAtoDegrees(DelimitRADecStringBySpaces(LPStar.RAstr))
                mIDStar.DEd = ConvertSpaceDelimitedDECtoDegrees(DelimitRADecStringBySpaces(LPStar.DEstr))
                mIDStar.PCS.BigUmag = LPStar.U
                mIDStar.PCS.Bmag = LPStar.B
                mIDStar.PCS.Vmag = LPStar.V
                mIDStar.PCS.BigRmag = LPStar.R
                mIDStar.PCS.BigImag = LPStar.I
                mIDStar.PCS.umag = LPStar.SU
                mIDStar.PCS.gmag = LPStar.SG
                mIDStar.PCS.rmag = LPStar.SR
                mIDStar.PCS.imag = LPStar.SI
                mIDStar.PCS.zmag = LPStar.SZ
                Return True
            Catch ex As Exception

                Return False
            End Try
        End Function
        ''' <summary>
        ''' ATLAS stars fill the star's PCS record, which holds the coordinates itself.
        ''' </summary>
        Private Function FillIDStar_ATLAS(ByRef mIDStar As PhotometricCatalogBase.PCS, ByVal LPStar As LPCompStar) As Boolean
            Try
                mIDStar.Id = LPStar.StarName
                mIDStar.RAd = ConvertSpaceDelimitedRAtoDegrees(DelimitRADecStringBySpaces(LPStar.RAstr))
                mIDStar.DEd = ConvertSpaceDelimitedDECtoDegrees(DelimitRADecStringBySpaces(LPStar.DEstr))
                mIDStar.BigUmag = LPStar.U
                mIDStar.Bmag = LPStar.B
                mIDStar.Vmag = LPStar.V
                mIDStar.BigRmag = LPStar.R
                mIDStar.BigImag = LPStar.I
                mIDStar.umag = LPStar.SU
                mIDStar.gmag = LPStar.SG
                mIDStar.rmag = LPStar.SR
                mIDStar.imag = LPStar.SI
                mIDStar.zmag = LPStar.SZ
                mIDStar.Comment = LPStar.Comment
                Return True
            Catch ex As Exception

                Return False
            End Try
        End Function


        ''' <summary>
        ''' Splits on every # and returns field X, zero-based and trimmed. Example: "a # b # c" with
        ''' X = 1 gives "b". An X past the last field throws, and callers catch it.
        ''' </summary>
        Private Function ExtractSubstringByOccurrenceOfMatchSymbol(ByVal aLine As String, ByVal X As Integer) As String
            Dim mResult() As String = aLine.Split("#")
            Return mResult(X).Trim
        End Function
        ''' <summary>
        ''' Returns False for an empty name, or when the line has fewer than 29 #-separated fields
        ''' (index 28 is the comment), because the extraction then throws and is caught.
        ''' </summary>
        Private Function ReadTargetStar(ByRef TargetStar As LPTargetStar, ByVal aLine As String) As Boolean
            Try
                ' Field 2 is tried as the name first. Field 1 replaces it when field 2 contains a
                ' colon or is a valid AUID.
                TargetStar.StarName = ExtractSubstringByOccurrenceOfMatchSymbol(aLine, 2)
                If TargetStar.StarName.Contains(":") Then
                    TargetStar.StarName = ExtractSubstringByOccurrenceOfMatchSymbol(aLine, 1)
                End If
                If TargetStar.StarName.Trim = "" Then
                    Return False
                End If
                If IsValidAUID(TargetStar.StarName) Then
                    TargetStar.StarName = ExtractSubstringByOccurrenceOfMatchSymbol(aLine, 1)
                End If
                Dim IsNotAUID As Boolean = False
                ' The VSX lookup must return a non-empty name. When IsNotAUID comes back False,
                ' field 1 replaces the looked-up name.
                TargetStar.StarName = AAVSO_RetrieveFormalVSXName(TargetStar.StarName, False, IsNotAUID)
                If TargetStar.StarName.Trim = "" Then
                    Return False
                End If
                If Not IsNotAUID Then
                    TargetStar.StarName = ExtractSubstringByOccurrenceOfMatchSymbol(aLine, 1)
                End If
                TargetStar.AAVSODesignation = ExtractSubstringByOccurrenceOfMatchSymbol(aLine, 3)
                TargetStar.ChartID = ExtractSubstringByOccurrenceOfMatchSymbol(aLine, 4)
                TargetStar.RAstr = ExtractSubstringByOccurrenceOfMatchSymbol(aLine, 6)
                TargetStar.DEstr = ExtractSubstringByOccurrenceOfMatchSymbol(aLine, 7)
                For i As Short = 0 To 9
                    Dim TargetStarCalibStarUsage = New CalibStarUsage
                    TargetStarCalibStarUsage.CalibStarType = ExtractSubstringByOccurrenceOfMatchSymbol(aLine, 18 + i)
                    TargetStarCalibStarUsage.CalibStarLocation = i
                    TargetStar.CalibStarUsages.Add(TargetStarCalibStarUsage)
                Next
                TargetStar.Comment = ExtractSubstringByOccurrenceOfMatchSymbol(aLine, 28)
                ' This exact placeholder text is dropped. Example: an empty comment ends as
                ' "Imported from TorvirenPhotometry" after Trim.
                If TargetStar.Comment = "this is a comment" Then
                    TargetStar.Comment = ""
                End If
                TargetStar.Comment += " Imported from TorvirenPhotometry"
                TargetStar.Comment = TargetStar.Comment.Trim
                Return True
            Catch ex As Exception

                Return False
            End Try
        End Function
        ''' <summary>
        ''' These fields are not trimmed, unlike the target fields, so a label of a single space
        ''' still marks the star as AAVSO. The line needs at least 17 fields. Fewer fields, or a
        ''' magnitude that fails to parse, returns False.
        ''' </summary>
        Private Function ReadCompStar(ByRef CompStar As LPCompStar, ByVal aLine As String) As Boolean
            Try
                Dim Element() As String = aLine.Split("#")
                CompStar.StarName = Element(1)
                CompStar.AAVSOLabel = Element(2)
                If CompStar.AAVSOLabel <> "" Then
                    CompStar.Origin = "AAVSO"
                ElseIf CompStar.StarName.ToUpper.StartsWith("ATLAS") Then
                    CompStar.Origin = "ATLAS"
                ElseIf CompStar.StarName.ToUpper.StartsWith("APASS DR10") OrElse CompStar.StarName.ToUpper.StartsWith("APASSDR10") Then
                    CompStar.Origin = "APASS DR10"
                Else
                    CompStar.Origin = "UCAC4"
                End If
                CompStar.RAstr = Element(3)
                CompStar.DEstr = Element(4)
                ' Magnitudes come from fields 5 to 8 and 13 to 16, U comes from field 11, and the
                ' comment from field 10.
                CompStar.B = MagCheck(Element(5))
                CompStar.V = MagCheck(Element(6))
                CompStar.R = MagCheck(Element(7))
                CompStar.I = MagCheck(Element(8))
                CompStar.SG = MagCheck(Element(13))
                CompStar.SR = MagCheck(Element(14))
                CompStar.SI = MagCheck(Element(15))
                CompStar.SZ = MagCheck(Element(16))
                CompStar.U = MagCheck(Element(11))
                CompStar.Comment = Element(10)
                Return True
            Catch ex As Exception

                Return False
            End Try
        End Function

        ''' <summary>
        ''' Only an exactly empty field counts as missing and maps to 0. A field of spaces reaches
        ''' the parse and throws.
        ''' </summary>
        Private Function MagCheck(ByVal Mag As String) As Double
            If Mag = "" Then
                Return 0
            Else
                ' The export file writes a decimal point, so it is parsed whatever the culture.
                Return Double.Parse(Mag, Globalization.CultureInfo.InvariantCulture)
            End If
        End Function
    End Class
End Class
