' Writes one XML identification card for a variable-star target. The card holds a header element
' with the target's position and variability data, an element with star counts, one element for
' each reference, check and comparison star with its per-band magnitudes, and a closing element
' with creation details. All three save entry points follow the same sequence: force the thread
' culture to en-US, open the file through the shared XmlFileWriter, then call WriteAAVSOInfo,
' WriteCompStarsInfo, WriteCompStars and WriteOtherInfo in that order, and disconnect. The first
' entry point writes whatever star lists the caller has assigned; the other two copy the header
' from another IDCard and rebuild the lists themselves.
Option Compare Text
Imports PhotometricCatalogBase
Imports PhotoRT.APR
Imports PhotoRT.FitsFile

''' <summary>
''' Inherits TargetName and ChartID from IDCard. The three Shadows lists hide the base lists and
''' hold PhoransoStar items, so code that reaches this object through an IDCard reference sees the
''' base members and not these.
''' </summary>
Public Class IDCardWriter ' This is to write XML AAVSO ID cards

    Inherits IDCard

    ''' <summary>
    ''' Passed back through the ByRef argument of the parameterless-path SaveIDCard. A caller saving
    ''' several cards can feed UserDecidedToOverwrite back in to skip later prompts.
    ''' UserRefusedToOverwrite does not suppress the next prompt.
    ''' </summary>
    Enum eOverWriteStatus
        NotApplicable = 1
        UserRefusedToOverwrite = 2
        UserDecidedToOverwrite = 3
    End Enum

    ''' <summary>
    ''' Header values written into the AAVSOinfo element. TargetStarBmV is written only in
    ''' ClosingInfo, and no save method assigns it, so it keeps whatever the caller set (0 by
    ''' default).
    ''' </summary>
    Public RAd As Double, DEd As Double, TargetStarBmV As Double
    Public Designation As String, ChartId0 As String, VariabilityType As String
    Public MinMag As String, MaxMag As String, Period As String, Comment As String
    ''' <summary>
    ''' Must hold the stars to write before the first SaveIDCard overload runs, because that
    ''' overload does not rebuild them.
    ''' </summary>
    Public Shadows ListOfRefStars As List(Of FitsFile.PhoransoStar)
    Public Shadows ListOfCheckStars As List(Of FitsFile.PhoransoStar)
    Public Shadows ListOfCompStars As List(Of FitsFile.PhoransoStar)
    Public CatalogName As String

    Private Logger As New Logger
    ''' <summary>
    ''' One writer instance is reused for every save; each save calls Initialize with the target
    ''' path before SaveConnect.
    ''' </summary>
    Private XmlFileWriter As New XmWriter
    ''' <summary>
    ''' Numbering for RefStar-n and CompStar-n element names, reset at the start of WriteCompStars.
    ''' </summary>
    Private RefStarCounter As Int16, CompStarCounter As Int16

    Overloads Function SaveIDCard(Optional AskForOverwritePermission As Boolean = True, Optional ByRef OverWriteStatus As eOverWriteStatus = eOverWriteStatus.NotApplicable) As Boolean
        ' Saves IDCard to new or current file
        Try

            Dim CanonicalTargetName As String = ConvertToValidFileName(Me.TargetName, False)
            Dim PathAndFileName As String = My.Forms.PhotoRT.IDCardsFolder & "\" & CanonicalTargetName & ".xml"
            If AskForOverwritePermission Then
                ' The prompt appears only when the file already exists and overwriting was not
                ' already approved. With AskForOverwritePermission False, an existing file is
                ' replaced silently and OverWriteStatus is left as passed.
                If OverWriteStatus <> eOverWriteStatus.UserDecidedToOverwrite AndAlso My.Computer.FileSystem.FileExists(PathAndFileName) Then
                    Dim response As MsgBoxResult
                    response = MsgBox("ID Card of " & Me.TargetName & " already exists. Do you want to overwrite it?", MsgBoxStyle.YesNo, "Warning")
                    If response = MsgBoxResult.No Then
                        OverWriteStatus = eOverWriteStatus.UserRefusedToOverwrite
                        Return True
                    Else
                        OverWriteStatus = eOverWriteStatus.UserDecidedToOverwrite
                    End If
                End If
            End If
            ' Fixes number and date formatting to en-US, with a dot as the decimal separator, for
            ' the RA/DE doubles and the creation date. The change stays on the calling thread
            ' after the method returns.
            System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.CreateSpecificCulture("en-US")
            ' The writer calls must keep this order, because the star-count element is written
            ' from the lists before the star elements themselves.
            XmlFileWriter.Initialize(PathAndFileName)
            XmlFileWriter.SaveConnect()
            WriteAAVSOInfo()
            WriteCompStarsInfo()
            WriteCompStars()
            WriteOtherInfo()
            XmlFileWriter.SaveDisconnect()
            Return True
        Catch ex As Exception
            ' Only this overload logs failures; the other two swallow the exception and just
            ' return False.
            Logger.Log(Logger.LogType.ErrorM, "SaveIDCard exception: " & ex.Message, Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Copies the header fields from mIDCard and writes a card with no stars. TargetStarBmV is not
    ''' copied, so the closing element carries this instance's own value. No overwrite prompt is
    ''' shown; the file at xmlFilePath is written directly.
    ''' </summary>
    Overloads Function SaveIDCard(mIDCard As IDCard, xmlFilePath As String) As Boolean

        Try

            System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.CreateSpecificCulture("en-US")
            XmlFileWriter.Initialize(xmlFilePath)
            XmlFileWriter.SaveConnect()
            ' The file is already open here, but the copy only has to finish before WriteAAVSOInfo
            ' reads these fields.
            Me.TargetName = mIDCard.TargetName
            Me.RAd = mIDCard.GetRAd
            Me.DEd = mIDCard.GetDEd
            Me.Designation = mIDCard.Designation
            Me.ChartID = mIDCard.ChartID
            Me.VariabilityType = mIDCard.VariabilityType
            Me.MinMag = mIDCard.MinMag
            Me.MaxMag = mIDCard.MaxMag
            Me.Period = mIDCard.Period
            Me.Comment = mIDCard.Comment
            WriteAAVSOInfo()
            ' Replaces any lists this instance held with empty ones. As a result,
            ' WriteCompStarsInfo writes 0 for all three counts and WriteCompStars emits no star
            ' elements.
            ListOfRefStars = New List(Of FitsFile.PhoransoStar)
            ListOfCompStars = New List(Of FitsFile.PhoransoStar)
            ListOfCheckStars = New List(Of FitsFile.PhoransoStar)
            WriteCompStarsInfo()
            WriteCompStars()
            WriteOtherInfo()
            XmlFileWriter.SaveDisconnect()
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Same header copy as the previous overload, but converts mIDCard's PhotometricStar lists into
    ''' PhoransoStar lists first. For example, 3 reference stars and 5 comparison stars give counts
    ''' 1/3/5 and the elements RefStar-1..3, CheckStar-1, CompStar-1..5.
    ''' </summary>
    Overloads Function SaveIDCardWithPhotometricStars(mIDCard As IDCard, xmlFilePath As String) As Boolean

        Try

            System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.CreateSpecificCulture("en-US")
            XmlFileWriter.Initialize(xmlFilePath)
            XmlFileWriter.SaveConnect()
            Me.TargetName = mIDCard.TargetName
            Me.RAd = mIDCard.GetRAd
            Me.DEd = mIDCard.GetDEd
            Me.Designation = mIDCard.Designation
            Me.ChartID = mIDCard.ChartID
            Me.VariabilityType = mIDCard.VariabilityType
            Me.MinMag = mIDCard.MinMag
            Me.MaxMag = mIDCard.MaxMag
            Me.Period = mIDCard.Period
            Me.Comment = mIDCard.Comment
            WriteAAVSOInfo()
            ListOfRefStars = New List(Of FitsFile.PhoransoStar)
            ListOfCompStars = New List(Of FitsFile.PhoransoStar)
            ListOfCheckStars = New List(Of FitsFile.PhoransoStar)
            For Each mStar As APR.PhotometricStar In mIDCard.ListOfRefStars
                ListOfRefStars.Add(ConvertPhotometricStarToPhoransoStar(mStar))
            Next
            For Each mStar As APR.PhotometricStar In mIDCard.ListOfCompStars
                ListOfCompStars.Add(ConvertPhotometricStarToPhoransoStar(mStar))
            Next
            ' Exactly one check star is taken from mIDCard.CheckStar, so NbrCheckStars is always 1
            ' on this path.
            ListOfCheckStars.Add(ConvertPhotometricStarToPhoransoStar(mIDCard.CheckStar))
            WriteCompStarsInfo()
            WriteCompStars()
            WriteOtherInfo()
            XmlFileWriter.SaveDisconnect()
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' With On Error Resume Next, a failing attribute is skipped and the rest of the element is
    ''' still written. Errors here never reach the caller's Try block, so a save can return True
    ''' with an incomplete element.
    ''' </summary>
    Private Sub WriteAAVSOInfo()
        On Error Resume Next
        XmlFileWriter.SaveElement("AAVSOinfo")
        XmlFileWriter.SaveAttribute("TargetName", TargetName)
        ' RA and DE are written as the raw decimal-degree doubles, formatted under the en-US
        ' culture set by the caller.
        XmlFileWriter.SaveAttribute("RA", RAd)
        XmlFileWriter.SaveAttribute("DE", DEd)
        XmlFileWriter.SaveAttribute("Designation", Designation)
        XmlFileWriter.SaveAttribute("ChartID", ChartID)
        XmlFileWriter.SaveAttribute("VarType", VariabilityType)
        XmlFileWriter.SaveAttribute("MinMag", MinMag)
        XmlFileWriter.SaveAttribute("MaxMag", MaxMag)
        XmlFileWriter.SaveAttribute("Period", Period)
        XmlFileWriter.SaveAttribute("Comment", Comment)
        XmlFileWriter.StopElement()
    End Sub

    Private Sub WriteOtherInfo()
        On Error Resume Next
        XmlFileWriter.SaveElement("ClosingInfo")
        XmlFileWriter.SaveAttribute("TargetStarBmV", TargetStarBmV.ToString)
        ' The current Julian date is converted back to a date and formatted with the thread
        ' culture.
        XmlFileWriter.SaveAttribute("CreationDate", Base.DateFromJD(Base.JDNow()).ToString)
        XmlFileWriter.SaveAttribute("CreatedWith", "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
        XmlFileWriter.StopElement()
    End Sub

    Private Sub WriteCompStarsInfo()
        On Error Resume Next
        XmlFileWriter.SaveElement("CompStarsInfo")
        ' The counts are list sizes taken before any star is written, not counts of elements
        ' actually emitted.
        XmlFileWriter.SaveAttribute("NbrCheckStars", ListOfCheckStars.Count)
        XmlFileWriter.SaveAttribute("NbrRefStars", ListOfRefStars.Count)
        XmlFileWriter.SaveAttribute("NbrCompStars", ListOfCompStars.Count)
        XmlFileWriter.StopElement()
    End Sub

    ''' <summary>
    ''' Writes reference stars, then check stars, then comparison stars. Each star goes to the VSX
    ''' variant when IsAAVSOcompStar accepts it, and to the extracted variant otherwise; both end in
    ''' WriteOneExtractedCompStar.
    ''' </summary>
    Private Sub WriteCompStars()
        On Error Resume Next

        ' Without this reset, a second save with the same instance would continue numbering, for
        ' example from RefStar-4 instead of RefStar-1.
        RefStarCounter = 0 : CompStarCounter = 0
        For Each mCompStar As FitsFile.PhoransoStar In ListOfRefStars
            If IsAAVSOcompStar(mCompStar) Then
                WriteOneVSXCompStar(mCompStar, "R")
            Else
                WriteOneExtractedCompStar(mCompStar, "R")
            End If
        Next
        ' Check stars use no counter; every one of them is written with the element name
        ' CheckStar-1.
        For Each mCompStar As FitsFile.PhoransoStar In ListOfCheckStars
            If IsAAVSOcompStar(mCompStar) Then
                WriteOneVSXCompStar(mCompStar, "Chk")
            Else
                WriteOneExtractedCompStar(mCompStar, "Chk")
            End If
        Next
        For Each mCompStar As FitsFile.PhoransoStar In ListOfCompStars
            If IsAAVSOcompStar(mCompStar) Then
                WriteOneVSXCompStar(mCompStar, "C")
            Else
                WriteOneExtractedCompStar(mCompStar, "C")
            End If
        Next
    End Sub

    Private Sub WriteOneVSXCompStar(mAAVSOCompStar As FitsFile.PhoransoStar, Usage As String)
        WriteOneExtractedCompStar(mAAVSOCompStar, Usage, True)
    End Sub

    Private Sub WriteOneExtractedCompStar(mCompStar As FitsFile.PhoransoStar, Usage As String, Optional IsVSXStar As Boolean = False)
        On Error Resume Next
        ' Runs before the band checks below, so any magnitude it sets on PCS is written like a
        ' catalog value.
        ComputeMissingMagnitudes(mCompStar.PCS)
        Select Case Usage
            Case "C" : CompStarCounter += 1 : XmlFileWriter.SaveElement("CompStar-" & CompStarCounter.ToString)
            Case "R" : RefStarCounter += 1 : XmlFileWriter.SaveElement("RefStar-" & RefStarCounter.ToString)
            Case "Chk" : XmlFileWriter.SaveElement("CheckStar-1")
            ' An unknown Usage leaves before any element is opened, so nothing is written and no
            ' counter moves.
            Case Else : Exit Sub
        End Select
        XmlFileWriter.SaveAttribute("Origin", mCompStar.PCS.Source.ToString)
        XmlFileWriter.SaveAttribute("Id", mCompStar.PCS.Id)
        XmlFileWriter.SaveAttribute("Label", mCompStar.PCS.Label)
        ' The star's own coordinate takes priority, and 0.0 counts as unset. For example, RAd=0.0
        ' with PCS.RAd=83.82 writes RA="83.82". A star genuinely at RA 0 is therefore written with
        ' its PCS value.
        If mCompStar.RAd = 0.0 Then
            XmlFileWriter.SaveAttribute("RA", mCompStar.PCS.RAd)
        Else
            XmlFileWriter.SaveAttribute("RA", mCompStar.RAd)
        End If
        If mCompStar.DEd = 0.0 Then
            XmlFileWriter.SaveAttribute("DEC", mCompStar.PCS.DEd)
        Else
            XmlFileWriter.SaveAttribute("DEC", mCompStar.DEd)
        End If
        ' In every band below, 0.0 means the magnitude is absent, and the magnitude, its error and
        ' its calc flag are all omitted. Magnitudes and errors are passed through
        ' FormatDoubleWithPrecision with precision 4.
        If mCompStar.PCS.BigUmag <> 0.0 Then
            XmlFileWriter.SaveAttribute("U", FormatDoubleWithPrecision(mCompStar.PCS.BigUmag, 4))
            XmlFileWriter.SaveAttribute("Uerr", FormatDoubleWithPrecision(mCompStar.PCS.BigU_sig, 4))
            XmlFileWriter.SaveAttribute("Ucalc", mCompStar.PCS.BigUcalc)
        End If
        If mCompStar.PCS.Bmag <> 0.0 Then
            XmlFileWriter.SaveAttribute("B", FormatDoubleWithPrecision(mCompStar.PCS.Bmag, 4))
            XmlFileWriter.SaveAttribute("Berr", FormatDoubleWithPrecision(mCompStar.PCS.B_sig, 4))
            XmlFileWriter.SaveAttribute("Bcalc", mCompStar.PCS.Bcalc)
        End If
        If mCompStar.PCS.Vmag <> 0.0 Then
            XmlFileWriter.SaveAttribute("V", FormatDoubleWithPrecision(mCompStar.PCS.Vmag, 4))
            XmlFileWriter.SaveAttribute("Verr", FormatDoubleWithPrecision(mCompStar.PCS.V_sig, 4))
            XmlFileWriter.SaveAttribute("Vcalc", mCompStar.PCS.Vcalc)
        End If
        If mCompStar.PCS.BigRmag <> 0.0 Then
            If IsVSXStar Then
                XmlFileWriter.SaveAttribute("Rc", FormatDoubleWithPrecision(mCompStar.PCS.BigRmag, 4))
                XmlFileWriter.SaveAttribute("Rcerr", FormatDoubleWithPrecision(mCompStar.PCS.BigR_sig, 4))
                XmlFileWriter.SaveAttribute("Rcalc", mCompStar.PCS.BigRcalc)
            Else
                XmlFileWriter.SaveAttribute("R", FormatDoubleWithPrecision(mCompStar.PCS.BigRmag, 4))
                XmlFileWriter.SaveAttribute("Rerr", FormatDoubleWithPrecision(mCompStar.PCS.BigR_sig, 4))
                XmlFileWriter.SaveAttribute("Rcalc", mCompStar.PCS.BigRcalc)
            End If
        End If
        If mCompStar.PCS.BigImag <> 0.0 Then
            If IsVSXStar Then
                XmlFileWriter.SaveAttribute("Ic", FormatDoubleWithPrecision(mCompStar.PCS.BigImag, 4))
                XmlFileWriter.SaveAttribute("Icerr", FormatDoubleWithPrecision(mCompStar.PCS.BigI_sig, 4))
                XmlFileWriter.SaveAttribute("Icalc", mCompStar.PCS.BigIcalc)
            Else
                XmlFileWriter.SaveAttribute("I", FormatDoubleWithPrecision(mCompStar.PCS.BigImag, 4))
                XmlFileWriter.SaveAttribute("Ierr", FormatDoubleWithPrecision(mCompStar.PCS.BigI_sig, 4))
                XmlFileWriter.SaveAttribute("Icalc", mCompStar.PCS.BigIcalc)
            End If
        End If
        If mCompStar.PCS.umag <> 0.0 Then
            XmlFileWriter.SaveAttribute("SU", FormatDoubleWithPrecision(mCompStar.PCS.umag, 4))
            XmlFileWriter.SaveAttribute("SUerr", FormatDoubleWithPrecision(mCompStar.PCS.u_sig, 4))
            XmlFileWriter.SaveAttribute("SUcalc", mCompStar.PCS.ucalc)
        End If
        If mCompStar.PCS.gmag <> 0.0 Then
            XmlFileWriter.SaveAttribute("SG", FormatDoubleWithPrecision(mCompStar.PCS.gmag, 4))
            XmlFileWriter.SaveAttribute("SGerr", FormatDoubleWithPrecision(mCompStar.PCS.g_sig, 4))
            XmlFileWriter.SaveAttribute("SGcalc", mCompStar.PCS.gcalc)
        End If
        If mCompStar.PCS.rmag <> 0.0 Then
            XmlFileWriter.SaveAttribute("SR", FormatDoubleWithPrecision(mCompStar.PCS.rmag, 4))
            XmlFileWriter.SaveAttribute("SRerr", FormatDoubleWithPrecision(mCompStar.PCS.r_sig, 4))
            XmlFileWriter.SaveAttribute("SRcalc", mCompStar.PCS.rcalc)
        End If
        If mCompStar.PCS.imag <> 0.0 Then
            XmlFileWriter.SaveAttribute("SI", FormatDoubleWithPrecision(mCompStar.PCS.imag, 4))
            XmlFileWriter.SaveAttribute("SIerr", FormatDoubleWithPrecision(mCompStar.PCS.i_sig, 4))
            XmlFileWriter.SaveAttribute("SIcalc", mCompStar.PCS.icalc)
        End If
        If mCompStar.PCS.zmag <> 0.0 Then
            XmlFileWriter.SaveAttribute("SZ", FormatDoubleWithPrecision(mCompStar.PCS.zmag, 4))
            XmlFileWriter.SaveAttribute("SZerr", FormatDoubleWithPrecision(mCompStar.PCS.z_sig, 4))
            XmlFileWriter.SaveAttribute("SZcalc", mCompStar.PCS.zcalc)
        End If
        ' The H, J and K bands carry no calc flag, only the magnitude and its error.
        If mCompStar.PCS.Hmag <> 0.0 Then
            XmlFileWriter.SaveAttribute("H", FormatDoubleWithPrecision(mCompStar.PCS.Hmag, 4))
            XmlFileWriter.SaveAttribute("Herr", FormatDoubleWithPrecision(mCompStar.PCS.H_sig, 4))
        End If
        If mCompStar.PCS.Jmag <> 0.0 Then
            XmlFileWriter.SaveAttribute("J", FormatDoubleWithPrecision(mCompStar.PCS.Jmag, 4))
            XmlFileWriter.SaveAttribute("Jerr", FormatDoubleWithPrecision(mCompStar.PCS.J_sig, 4))
        End If
        If mCompStar.PCS.Kmag <> 0.0 Then
            XmlFileWriter.SaveAttribute("K", FormatDoubleWithPrecision(mCompStar.PCS.Kmag, 4))
            XmlFileWriter.SaveAttribute("Kerr", FormatDoubleWithPrecision(mCompStar.PCS.K_sig, 4))
        End If
        ' Disabled comes from the PhoransoStar wrapper itself; every other value in this element
        ' comes from PCS or the wrapper's coordinates.
        XmlFileWriter.SaveAttribute("Disabled", mCompStar.Disabled)
        XmlFileWriter.SaveAttribute("Comment", mCompStar.PCS.Comment)
        XmlFileWriter.StopElement()
    End Sub

    Private Sub WriteOnePCS(mStar As PhotometricCatalogBase.PCS, Usage As String)
        On Error Resume Next
        ComputeMissingMagnitudes(mStar)
        Select Case Usage
            Case "C" : CompStarCounter += 1 : XmlFileWriter.SaveElement("CompStar-" & CompStarCounter.ToString)
            Case "R" : RefStarCounter += 1 : XmlFileWriter.SaveElement("RefStar-" & RefStarCounter.ToString)
            Case "Chk" : XmlFileWriter.SaveElement("CheckStar-1")
            Case Else : Exit Sub
        End Select
        XmlFileWriter.SaveAttribute("Origin", mStar.Source.ToString)
        XmlFileWriter.SaveAttribute("Id", mStar.Id)
        ' When the label is absent, the Label attribute is left out entirely rather than written
        ' with an empty value.
        If IsSomething(mStar.Label) = True Then
            XmlFileWriter.SaveAttribute("Label", mStar.Label)
        End If
        XmlFileWriter.SaveAttribute("RA", mStar.RAd)
        XmlFileWriter.SaveAttribute("DEC", mStar.DEd)

        If mStar.BigUmag <> 0.0 Then
            XmlFileWriter.SaveAttribute("U", FormatDoubleWithPrecision(mStar.BigUmag, 4))
            XmlFileWriter.SaveAttribute("Uerr", FormatDoubleWithPrecision(mStar.BigU_sig, 4))
            XmlFileWriter.SaveAttribute("Ucalc", mStar.BigUcalc)
        End If
        If mStar.Bmag <> 0.0 Then
            XmlFileWriter.SaveAttribute("B", FormatDoubleWithPrecision(mStar.Bmag, 4))
            XmlFileWriter.SaveAttribute("Berr", FormatDoubleWithPrecision(mStar.B_sig, 4))
            XmlFileWriter.SaveAttribute("Bcalc", mStar.Bcalc)
        End If
        If mStar.Vmag <> 0.0 Then
            XmlFileWriter.SaveAttribute("V", FormatDoubleWithPrecision(mStar.Vmag, 4))
            XmlFileWriter.SaveAttribute("Verr", FormatDoubleWithPrecision(mStar.V_sig, 4))
            XmlFileWriter.SaveAttribute("Vcalc", mStar.Vcalc)
        End If
        If mStar.BigRmag <> 0.0 Then
            XmlFileWriter.SaveAttribute("R", FormatDoubleWithPrecision(mStar.BigRmag, 4))
            XmlFileWriter.SaveAttribute("Rerr", FormatDoubleWithPrecision(mStar.BigR_sig, 4))
            XmlFileWriter.SaveAttribute("Rcalc", mStar.BigRcalc)
        End If
        If mStar.BigImag <> 0.0 Then
            XmlFileWriter.SaveAttribute("I", FormatDoubleWithPrecision(mStar.BigImag, 4))
            XmlFileWriter.SaveAttribute("Ierr", FormatDoubleWithPrecision(mStar.BigI_sig, 4))
            XmlFileWriter.SaveAttribute("Icalc", mStar.BigIcalc)
        End If
        If mStar.umag <> 0.0 Then
            XmlFileWriter.SaveAttribute("SU", FormatDoubleWithPrecision(mStar.umag, 4))
            XmlFileWriter.SaveAttribute("SUerr", FormatDoubleWithPrecision(mStar.u_sig, 4))
            XmlFileWriter.SaveAttribute("SUcalc", mStar.ucalc)
        End If
        If mStar.gmag <> 0.0 Then
            XmlFileWriter.SaveAttribute("SG", FormatDoubleWithPrecision(mStar.gmag, 4))
            XmlFileWriter.SaveAttribute("SGerr", FormatDoubleWithPrecision(mStar.g_sig, 4))
            XmlFileWriter.SaveAttribute("SGcalc", mStar.gcalc)
        End If
        If mStar.rmag <> 0.0 Then
            XmlFileWriter.SaveAttribute("SR", FormatDoubleWithPrecision(mStar.rmag, 4))
            XmlFileWriter.SaveAttribute("SRerr", FormatDoubleWithPrecision(mStar.r_sig, 4))
            XmlFileWriter.SaveAttribute("SRcalc", mStar.rcalc)
        End If
        If mStar.imag <> 0.0 Then
            XmlFileWriter.SaveAttribute("SI", FormatDoubleWithPrecision(mStar.imag, 4))
            XmlFileWriter.SaveAttribute("SIerr", FormatDoubleWithPrecision(mStar.i_sig, 4))
            XmlFileWriter.SaveAttribute("SIcalc", mStar.icalc)
        End If
        If mStar.zmag <> 0.0 Then
            XmlFileWriter.SaveAttribute("SZ", FormatDoubleWithPrecision(mStar.zmag, 4))
            XmlFileWriter.SaveAttribute("SZerr", FormatDoubleWithPrecision(mStar.z_sig, 4))
            XmlFileWriter.SaveAttribute("SZcalc", mStar.zcalc)
        End If
        If mStar.Hmag <> 0.0 Then
            XmlFileWriter.SaveAttribute("H", FormatDoubleWithPrecision(mStar.Hmag, 4))
            XmlFileWriter.SaveAttribute("Herr", FormatDoubleWithPrecision(mStar.H_sig, 4))
        End If
        If mStar.Jmag <> 0.0 Then
            XmlFileWriter.SaveAttribute("J", FormatDoubleWithPrecision(mStar.Jmag, 4))
            XmlFileWriter.SaveAttribute("Jerr", FormatDoubleWithPrecision(mStar.J_sig, 4))
        End If
        If mStar.Kmag <> 0.0 Then
            XmlFileWriter.SaveAttribute("K", FormatDoubleWithPrecision(mStar.Kmag, 4))
            XmlFileWriter.SaveAttribute("Kerr", FormatDoubleWithPrecision(mStar.K_sig, 4))
        End If
        ' As elsewhere, the Comment attribute is written unconditionally, and StopElement closes
        ' the element opened in the Select above.
        XmlFileWriter.SaveAttribute("Comment", mStar.Comment)
        XmlFileWriter.StopElement()
    End Sub

End Class
