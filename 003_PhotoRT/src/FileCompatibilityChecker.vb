' Checks whether a set of FITS calibration frames can be combined into one master frame, and
' returns the average exposure and temperature of the set. The first loadable entry in FileList
' becomes the reference, and each later file is compared with it on image type, size, filter,
' binning, temperature and exposure. MinimalCheck and SuperficialCheck switch off the stricter
' comparisons. When a master flat is being built, the reference is also compared with the master
' dark named in MasterDarkFrameFileName. Option Compare Text makes the =, <> and InStr string
' comparisons in this file case-insensitive.
Option Compare Text

Public Class FileCompatibilityChecker
    ''' <summary>
    ''' Entries may be Nothing or empty. CheckCompatibility skips them, but GetMasterFileType reads
    ''' index 0 directly.
    ''' </summary>
    Private FileList As String()
    ''' <summary>
    ''' Set before every False return of CheckCompatibility. It is never cleared on success, so it
    ''' can still hold a message from an earlier call.
    ''' </summary>
    Public FailReason As String
    ''' <summary>
    ''' Must be set before CheckCompatibility whenever a reference type is present or a full flat
    ''' check runs. Otherwise ToUpper throws, and the call ends with the generic catch message.
    ''' </summary>
    Public MasterFileType As String
    Public MasterDarkFrameFileName As String
    ''' <summary>
    ''' When True, the temperature and exposure comparisons and the master dark check are skipped.
    ''' Size, binning, type and filter are still compared.
    ''' </summary>
    Public MinimalCheck As Boolean = False
    ''' <summary>
    ''' Skips everything MinimalCheck skips, plus the type and filter comparisons between files.
    ''' Size and binning are still compared, as is the reference type against MasterFileType.
    ''' </summary>
    Public SuperficialCheck As Boolean = False
    ''' <summary>
    ''' Status lines are written only when a form was passed in.
    ''' </summary>
    Private ParentCalibrateFilesForm As CalibrateFilesForm

    Sub New(ByVal mFileList As String(), Optional ByVal mParentCFForm As CalibrateFilesForm = Nothing)
        FileList = mFileList
        ParentCalibrateFilesForm = mParentCFForm
    End Sub

    ''' <summary>
    ''' The ByRef outputs are reset on entry. Filter is assigned only once a second file gets past
    ''' the filter check, so with a single usable file it stays empty. Passing False for
    ''' MasterDarkFrameForFlatChecked skips the master dark comparison.
    ''' </summary>
    Public Function CheckCompatibility(ByRef AverageExposure As Double, ByRef AverageTemp As Double, ByRef Filter As String, Optional ByVal MasterDarkFrameForFlatChecked As Boolean = True) As Boolean
        Dim lightExposure As Double
        Dim lightTemperature As Double
        Dim lightBinning As String
        Dim lightImageSize As String
        Dim lightFilter As String
        Dim lightImageType As String
        Dim LightFileFileNameOnly As String
        Try
            Dim FirstTime As Boolean = True
            Dim tempImageCounter As Integer = 1

            AverageExposure = 0
            AverageTemp = 0
            Filter = ""

            For Each File In FileList
                ' Skipped entries still count in FileList.Count for the progress total, but not in
                ' the averaging divisor.
                If IsSomething(File) = False OrElse File = "" Then Continue For

                ' The counter numbers only usable files, while the total is the full array length.
                If IsSomething(ParentCalibrateFilesForm) Then PhotoRT.WriteStatus(ParentCalibrateFilesForm, "Checking images compatibility for file " & tempImageCounter.ToString & " of " & FileList.Count.ToString, False, 3)
                tempImageCounter = tempImageCounter + 1

                'Check whether any of the light frames used to stack have different image parameters

                Dim LightFile As New FitsFile(False)
                ' One unreadable file rejects the whole set.
                If Not LightFile.LoadFile(File, False, "", False, False) Then
                    FailReason = "Problem loading " & ExtractFileNameFromPath(File) & vbCrLf & "Please check your FITS file"
                    Return False
                End If
                WaitCursor(True)

                ' The reference values are kept in the light* variables declared outside the loop,
                ' so later files and the master dark check after the loop are compared against the
                ' first usable file.
                If FirstTime = True Then


                    'Get image header parameters
                    lightExposure = 0.0#
                    ' Starts at -100 before the header read.
                    lightTemperature = -100.0#
                    lightBinning = ""
                    lightImageSize = ""
                    lightFilter = ""
                    lightImageType = ""
                    LightFileFileNameOnly = ""

                    LightFile.Exposure(lightExposure)
                    LightFile.Temperature(lightTemperature)
                    LightFile.ImageType(lightImageType)
                    LightFile.Binning(lightBinning)
                    LightFile.Filter(lightFilter)
                    LightFile.FileSize(lightImageSize)
                    LightFileFileNameOnly = ExtractFileNameFromPath(File)

                    AverageTemp = AverageTemp + lightTemperature
                    AverageExposure = AverageExposure + lightExposure

                    ' Header types are reduced to a keyword by substring, tested in the order
                    ' BIAS, DARK, FLAT. For example, "Dark Frame" becomes DARK, and text
                    ' containing none of the three stays unchanged.
                    If IsSomething(lightImageType) AndAlso lightImageType <> "" Then
                        Dim imageTypeUpperString As String = lightImageType.ToUpper
                        If InStr(imageTypeUpperString, "BIAS") Then
                            lightImageType = "BIAS"
                        ElseIf InStr(imageTypeUpperString, "DARK") Then
                            lightImageType = "DARK"
                        ElseIf InStr(imageTypeUpperString, "FLAT") Then
                            lightImageType = "FLAT"
                        End If

                        ' Only the reference file is checked against MasterFileType. Every later
                        ' file is instead checked against the reference type.
                        If Not InString(MasterFileType.ToUpper, lightImageType.ToUpper, True) Then
                            FailReason = "IMAGETYP keyword does not correspond with Master you are building. File: " & vbCrLf & LightFileFileNameOnly & ": " & lightImageType & vbCrLf & "Master type: " & MasterFileType
                            LightFile.Dispose()
                            WaitCursor(False)
                            Return False
                        End If
                    End If

                    FirstTime = False

                Else

                    'Get Master Frame 
                    Dim MfExposure As Double = 0.0#
                    Dim MfTemperature As Double = -100.0#
                    Dim MfBinning As String = ""
                    Dim MfImageSize As String = ""
                    Dim MFFilter As String = ""
                    Dim MFImageType As String = ""
                    Dim MFFileNameOnly As String = ""

                    LightFile.Exposure(MfExposure)
                    LightFile.Temperature(MfTemperature)
                    LightFile.ImageType(MFImageType)
                    LightFile.Binning(MfBinning)
                    LightFile.Filter(MFFilter)
                    LightFile.FileSize(MfImageSize)
                    MFFileNameOnly = ExtractFileNameFromPath(File)

                    AverageTemp = AverageTemp + MfTemperature
                    AverageExposure = AverageExposure + MfExposure

                    ' Types are compared only when both the reference and the current file have
                    ' one. A blank type on either side passes.
                    If IsSomething(MFImageType) AndAlso IsSomething(lightImageType) AndAlso lightImageType <> "" AndAlso MFImageType <> "" Then
                        Dim imageTypeUpperString As String = MFImageType.ToUpper
                        If InStr(imageTypeUpperString, "BIAS") Then
                            MFImageType = "BIAS"
                        ElseIf InStr(imageTypeUpperString, "DARK") Then
                            MFImageType = "DARK"
                        ElseIf InStr(imageTypeUpperString, "FLAT") Then
                            MFImageType = "FLAT"
                        End If

                        If MFImageType.ToUpper <> lightImageType.ToUpper AndAlso SuperficialCheck = False Then
                            FailReason = "Image types not identical. Files: " & vbCrLf & LightFileFileNameOnly & ": " & lightImageType & vbCrLf & MFFileNameOnly & ": " & MFImageType
                            LightFile.Dispose()
                            WaitCursor(False)
                            Return False
                        End If
                    End If

                    ' Size is compared regardless of MinimalCheck and SuperficialCheck.
                    If MfImageSize <> lightImageSize Then
                        FailReason = "Image sizes are not identical. Files: " & vbCrLf & LightFileFileNameOnly & ": " & lightImageSize & vbCrLf & MFFileNameOnly & ": " & MfImageSize
                        LightFile.Dispose()
                        WaitCursor(False)
                        Return False
                    End If

                    ' Filters matter only when the current file normalized to FLAT. If its type
                    ' was blank, MFImageType stays empty and the filter is not compared.
                    If MFFilter.ToUpper <> lightFilter.ToUpper AndAlso SuperficialCheck = False AndAlso MFImageType = "FLAT" Then
                        FailReason = "Image filters are not identical. Files: " & vbCrLf & LightFileFileNameOnly & ": " & lightFilter & vbCrLf & MFFileNameOnly & ": " & MFFilter
                        LightFile.Dispose()
                        WaitCursor(False)
                        Return False
                    End If
                    Filter = lightFilter

                    ' Binning is compared even when both values are empty strings, unlike the
                    ' master dark binning check below.
                    If MfBinning.ToUpper <> lightBinning.ToUpper Then
                        FailReason = "Image binnings are not identical. Files " & vbCrLf & LightFileFileNameOnly & ": " & lightBinning & vbCrLf & MFFileNameOnly & ": " & MfBinning
                        LightFile.Dispose()
                        WaitCursor(False)
                        Return False
                    End If

                    ' Frames whose reference type is BIAS are exempt from the temperature
                    ' tolerance. A blank reference type is always checked under a full check.
                    If IsSomething(lightImageType) AndAlso lightImageType <> "" Then
                        If MinimalCheck = False AndAlso SuperficialCheck = False AndAlso lightImageType.ToUpper <> "Bias".ToUpper AndAlso MatchingTemperatures(MfTemperature, lightTemperature, PhotoRT.PM.Calibration.TemperatureDifference) = False Then
                            FailReason = "Image temperatures are not identical. Files: " & vbCrLf & LightFileFileNameOnly & ": " & Math.Round(lightTemperature, 1).ToString & vbCrLf & MFFileNameOnly & ": " & Math.Round(MfTemperature, 1).ToString
                            LightFile.Dispose()
                            WaitCursor(False)
                            Return False
                        End If
                    Else
                        If MinimalCheck = False AndAlso SuperficialCheck = False AndAlso MatchingTemperatures(MfTemperature, lightTemperature, PhotoRT.PM.Calibration.TemperatureDifference) = False Then
                            FailReason = "Image temperatures are not identical. Files: " & vbCrLf & LightFileFileNameOnly & ": " & Math.Round(lightTemperature, 1).ToString & vbCrLf & MFFileNameOnly & ": " & Math.Round(MfTemperature, 1).ToString
                            LightFile.Dispose()
                            WaitCursor(False)
                            Return False
                        End If
                    End If
                    ' Exposure is not compared when the reference is FLAT. Other types must agree
                    ' within the configured ExposureDifference.
                    If MinimalCheck = False AndAlso SuperficialCheck = False AndAlso lightImageType.ToUpper <> "Flat".ToUpper AndAlso MatchingExposures(MfExposure, lightExposure, PhotoRT.PM.Calibration.ExposureDifference) = False Then
                        FailReason = "Image exposure durations are not identical. Files: " & vbCrLf & LightFileFileNameOnly & ": " & Math.Round(lightExposure, 1).ToString & vbCrLf & MFFileNameOnly & ": " & Math.Round(MfExposure, 1).ToString
                        LightFile.Dispose()
                        WaitCursor(False)
                        Return False
                    End If
                End If
                LightFile.Dispose()
            Next File
            ' The divisor is the number of usable files. For ["a", "", "b"] the counter ends at 3,
            ' so both sums are divided by 2. With no usable entry the divisor is 0, and the Double
            ' division yields NaN.
            AverageTemp = AverageTemp / (tempImageCounter - 1)
            AverageExposure = AverageExposure / (tempImageCounter - 1)

            ' Applies only to full checks while building a flat master.
            If MinimalCheck = False AndAlso SuperficialCheck = False AndAlso InString(MasterFileType.ToUpper, "FLAT", True) Then
                'Check that Master Flat frame and Master Dark frame have the same image size, binning and temperature
                If MasterDarkFrameForFlatChecked = False Then
                    ' Returns early, so no master dark is loaded.
                    Return True
                End If
                Dim DarkFile As New FitsFile(False)
                If MasterDarkFrameForFlatChecked AndAlso Not DarkFile.LoadFile(MasterDarkFrameFileName, False, "", False, False) Then
                    FailReason = "Problem loading Master Dark frame: " & MasterDarkFrameFileName
                    WaitCursor(False)
                    Return False
                End If

                Dim DarkBinning As String
                Dim DarkTemperature As Double
                Dim DarkImageSize As String

                DarkFile.Binning(DarkBinning)
                DarkFile.Temperature(DarkTemperature)
                DarkFile.FileSize(DarkImageSize)

                ' The master dark is compared with the reference file, not with each flat.
                If DarkImageSize <> lightImageSize Then
                    FailReason = "Image sizes are not identical. Files: " & vbCrLf & LightFileFileNameOnly & ": " & lightImageSize & vbCrLf & ExtractFileNameFromPath(MasterDarkFrameFileName) & ": " & DarkImageSize
                    DarkFile.Dispose()
                    WaitCursor(False)
                    Return False
                End If


                ' Binning is compared only when both sides report one.
                If IsSomething(DarkBinning) AndAlso DarkBinning <> "" AndAlso IsSomething(lightBinning) AndAlso lightBinning <> "" Then
                    If DarkBinning.ToUpper <> lightBinning.ToUpper Then
                        FailReason = "Image binnings are not identical. Files: " & vbCrLf & LightFileFileNameOnly & ": " & lightBinning & vbCrLf & ExtractFileNameFromPath(MasterDarkFrameFileName) & ": " & DarkBinning
                        DarkFile.Dispose()
                        WaitCursor(False)
                        Return False
                    End If
                End If

                ' The temperature tolerance is taken from the same calibration setting used
                ' between frames.
                If MatchingTemperatures(DarkTemperature, lightTemperature, PhotoRT.PM.Calibration.TemperatureDifference) = False Then
                    FailReason = "Image temperatures are not identical. Files: " & vbCrLf & LightFileFileNameOnly & ": " & Math.Round(lightTemperature, 1).ToString & vbCrLf & ExtractFileNameFromPath(MasterDarkFrameFileName) & ": " & Math.Round(DarkTemperature, 1).ToString
                    DarkFile.Dispose()
                    WaitCursor(False)
                    Return False
                End If
                DarkFile.Dispose()
            End If
            'Successs!
            Return True

        Catch ex As Exception
            ' Any exception, including a null MasterFileType, ends here with a generic reason
            ' instead of the specific cause.
            FailReason = "FileCompatibilityChecker: CheckCompatibility error"
            WaitCursor(False)
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Returns the image type text of the first array entry as read from its header, without the
    ''' BIAS/DARK/FLAT normalization used in CheckCompatibility.
    ''' </summary>
    Public Function GetMasterFileType() As String
        Try
            Dim ImageType As String
            Dim MFFile As New FitsFile(False)
            ' The LoadFile result is not checked. An empty array throws, and the catch turns that
            ' into an empty string.
            MFFile.LoadFile(FileList(0), False, "", False, False)
            MFFile.ImageType(ImageType)
            MFFile.Dispose()

            Return ImageType

        Catch ex As Exception
            Return ""
        End Try
    End Function

End Class
