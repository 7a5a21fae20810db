' Calibrates every raw FITS image found under a root folder with master bias, dark and flat frames
' picked from a calibration-group file, and can plate-solve each calibrated result.
' CalibrateImages runs in one of two modes. Under a BackgroundWorker it takes its settings from
' e.Argument, reports progress through ParentCalibrateFilesForm and honours cancellation. In batch
' mode it takes its settings from AltGlobalVars and writes status to the main form when Verbose is
' set. The public folder-name fields and SolveDuringCalibration are read but never assigned here,
' so they must be set before the call. A failure on one image is logged and the loop moves on to
' the next image. A failure outside the per-image block ends the run.
Option Compare Text
Imports System.ComponentModel
Imports System.IO
Imports MyFITS

Public Class ImageCalibration
    ''' <summary>
    ''' Describes one frame: either an entry deserialized from a calibration-group file, or the
    ''' science image being calibrated. CalibrationBase.SelectMasterImages compares these fields to
    ''' choose matching masters.
    ''' </summary>
    Public Class MasterImageItem
        Public Selected As Boolean
        Public FileName As String
        Public FileType As String ' currently can be BIAS/DARK/FLAT/SCIENCE
        Public Filter As String
        Public FileSize As String ' concatenation of naxis1 + naxis2
        Public Binning As String ' can be 1x1, 2x2, 3x3, 4x4, or mixed (reserved)
        Public Exposure As Double
        Public Temperature As Double
    End Class
    Private RawImagesFolder As String
    Public CalibratedFilesFolderName As String
    Public MasterFilesFolderName As String
    Public ParentCalibrateFilesForm As CalibrateFilesForm ' this is necessary in the actual implementation class
    Public Abort As Boolean = False
    Public SolveDuringCalibration As Boolean
    Private CalibrationGroupFolder As String
    Private TimeKeeper As New TimeKeeper
    Private Logger As Logger
    ''' <summary>
    ''' Run settings, replaced at the start of each CalibrateImages call. They supply the group
    ''' location, the calibration method and the PM tolerances.
    ''' </summary>
    Public mGlobalVars As CalibrateFilesForm.VariablesToBePassedToBGW

    Public Sub New(mRawImagesFolder As String, mLogger As Logger)
        RawImagesFolder = mRawImagesFolder
        Logger = mLogger
        Abort = False
    End Sub

    ''' <summary>
    ''' BGWSupplied chooses between worker reporting and batch-mode output. When it is False,
    ''' BGWorker and e are not read before the loop, and AltGlobalVars must be supplied.
    ''' </summary>
    Public Sub CalibrateImages(BGWorker As BackgroundWorker, e As DoWorkEventArgs, Optional BGWSupplied As Boolean = True, Optional AltGlobalVars As CalibrateFilesForm.VariablesToBePassedToBGW = Nothing, Optional Verbose As Boolean = False)

        Try

            If BGWSupplied Then
                mGlobalVars = CType(e.Argument, CalibrateFilesForm.VariablesToBePassedToBGW)
            Else
                mGlobalVars = AltGlobalVars
            End If
            CalibrationGroupFolder = mGlobalVars.CalibrationGroupFolder
            ' Joins the folder and group name with a backslash. For example, folder C:\Cal and
            ' name G1 give C:\Cal\G1, the XML file holding the candidate master frames.
            Dim CalibrationGroupFullPath As String = CalibrationGroupFolder & "\" & mGlobalVars.CalibrationGroupName ' this is the file that holds the images to be used (it is also favorites)
            If BGWSupplied Then
                Logger.Log(Logger.LogType.ClearScreen, "", Nothing)
                Base.Wait(0.5, False)
            End If

            Dim CalibrationGroupList As List(Of MasterImageItem)
            Dim mutexName = "Phoranso_ImageCalibration_CalibrateImages"
            ' The group file is read while holding a named cross-process mutex. Other code that
            ' takes the same name cannot hold it during this read. The mutex is released as soon
            ' as the list is deserialized.
            Using _mutex = New CrossProcessMutex(mutexName, -1)
                Using MyStreamReader As StreamReader = My.Computer.FileSystem.OpenTextFileReader(CalibrationGroupFullPath)
                    CalibrationGroupList = Base.Deserialize_ListOf_ImageCalibration_MasterImageItems_FromXMLString(MyStreamReader.ReadToEnd)
                End Using
            End Using
            Dim MasterFilesFolder As String
            Dim CalibratedFilesFolder As String


            ' calibrate raw images, initialize progressbar = number of lights
            Dim RawImagesToBeCalibrated As List(Of String) = CalibrationBase.GetFitsFilesInRootFolder(RawImagesFolder, CalibratedFilesFolderName, MasterFilesFolderName, False, SolveDuringCalibration, True)
            Dim NumRawImagesToBeCalibrated As Long = RawImagesToBeCalibrated.Count

            If BGWSupplied Then
                ' The progress bar is driven by three text messages. "Init N" sets the total,
                ' "Update R T" gives the remaining count and the median time per image, and
                ' "Finish" ends the run.
                ParentCalibrateFilesForm.BgwReportProgress(CalibrateFilesForm.Recipient.ProgressBar_PB, "Init " & NumRawImagesToBeCalibrated.ToString)
                ParentCalibrateFilesForm.BgwReportProgress(CalibrateFilesForm.Recipient.Status2_TB, "Initializing images calibration...")
                ParentCalibrateFilesForm.BgwReportProgress(CalibrateFilesForm.Recipient.ShowLogFileButton, "")
                Logger.Log(Logger.LogType.ProgressM, "Initializing images calibration", Nothing)
            Else
                If Verbose Then My.Forms.PhotoRT.BatchModeWriteStatus("Initializing images calibration")
            End If

            Dim MyMessage As String
            ' Subfolder setup runs only when the subfolder differs from the previous image's.
            ' Images from one subfolder are handled with one setup while they come in a row in the
            ' list.
            Dim PreviousSubfolder As String = ""
            ' Counts both skipped images and images that reached calibration; the remaining count
            ' is the total minus this value. For example, with 10 images, 3 already calibrated and
            ' 2 just processed, the update reads "Update 5".
            Dim NumAlreadyCalibratedFiles As Long = 0
            For Each RawImageFullPath In RawImagesToBeCalibrated
                Dim RawImageFile As String = ExtractFileNameFromPath(RawImageFullPath)
                ' An image whose calibrated output already exists is skipped, and it still counts
                ' as done for the progress figures.
                If CalibrationBase.CalibratedFileExists(RawImageFullPath, CalibratedFilesFolderName,
                                                        SolveDuringCalibration) Then
                    MyMessage = RawImageFile & ": already calibrated"
                    If BGWSupplied Then
                        Logger.Log(Logger.LogType.ProgressM, MyMessage, Nothing)
                    Else
                        If Verbose Then My.Forms.PhotoRT.BatchModeWriteStatus(MyMessage)
                    End If
                    NumAlreadyCalibratedFiles += 1
                    If BGWSupplied Then
                        ParentCalibrateFilesForm.BgwReportProgress(CalibrateFilesForm.Recipient.Status2_TB, MyMessage)
                        ParentCalibrateFilesForm.BgwReportProgress(CalibrateFilesForm.Recipient.ProgressBar_PB,
                        "Update " & (NumRawImagesToBeCalibrated - NumAlreadyCalibratedFiles).ToString & " " &
                        TimeKeeper.Photometry_Median().ToString)
                    End If
                Else
                    If BGWSupplied Then
                        ' Cancellation is checked before any work on the image. Leaving with
                        ' e.Cancel set ends the run without the finishing messages.
                        If BGWorker.CancellationPending Then
                            e.Cancel = True
                            Exit Sub
                        End If
                    End If
                    ' Each Photometry_Start is paired with a Photometry_Stop on both the success
                    ' path and the Catch path. This keeps the median time used in the progress
                    ' updates valid.
                    TimeKeeper.Photometry_Start()
                    Dim RawImagesSubFolder As String = ExtractPathFromFileName(RawImageFullPath)
                    If RawImagesSubFolder <> PreviousSubfolder Then
                        PreviousSubfolder = RawImagesSubFolder

                        ' create folder structure, if not already there, in result folder
                        PhotometryBase.CreateCalibratedImagesAndMasterImagesSubfolders(RawImagesSubFolder,
                                CalibratedFilesFolderName,
                                MasterFilesFolderName,
                                                                                       CalibratedFilesFolder,
                                                                                       MasterFilesFolder, False,
                                                                                       False)
                        MyMessage = "Starting images calibration of subfolder " & RawImagesSubFolder
                        If BGWSupplied Then
                            Logger.Log(Logger.LogType.ProgressM, "", Nothing)
                            Logger.Log(Logger.LogType.ProgressM, MyMessage, Nothing)
                        Else
                            If Verbose Then My.Forms.PhotoRT.BatchModeWriteStatus(MyMessage)
                        End If
                    End If

                    Try
                        Dim CalibrateImage As New FITSImage(RawImageFullPath, Nothing, True, True, False, True)
                        Dim CalibrateFile As New FitsFile(CalibrateImage, mGlobalVars.PM, FitsFile.ePhotometryMode.SingleFile)

                        Dim ScienceImageItem As New MasterImageItem
                        ' Fills the science item from the opened FITS file, so it can be matched
                        ' against the group list.
                        CalibrationBase.FillScienceImageItemFields(CalibrateFile, ScienceImageItem)
                        Dim MaxTemperatureDifference As Double = mGlobalVars.PM.Calibration.TemperatureDifference
                        Dim MaxExposureDifference As Double = mGlobalVars.PM.Calibration.ExposureDifference
                        Dim BiasImageFullPath As String
                        Dim DarkImageFullPath As String
                        Dim FlatImageFullPath As String

                        ' Each of the three paths can come back empty. Only when all three are
                        ' empty is the image treated as uncalibratable; otherwise it is calibrated
                        ' with whatever masters were found.
                        CalibrationBase.SelectMasterImages(ScienceImageItem, MaxTemperatureDifference, MaxExposureDifference, CalibrationGroupList, BiasImageFullPath, DarkImageFullPath, FlatImageFullPath, MasterFilesFolder, mGlobalVars.CalibrationMethod, Logger)

                        If BGWSupplied Then
                            If BGWorker.CancellationPending Then
                                e.Cancel = True
                                Exit Sub
                            End If
                        End If
                        If BiasImageFullPath = "" AndAlso DarkImageFullPath = "" AndAlso FlatImageFullPath = "" Then
                            MyMessage = RawImageFile & " no matching bias-dark-flat found. Check your Calibration Group"
                            If BGWSupplied Then
                                Logger.Log(Logger.LogType.ErrorM, MyMessage, Nothing)
                            Else
                                If Verbose Then My.Forms.PhotoRT.BatchModeWriteStatus(MyMessage)
                            End If
                            ' Jumps to the Catch below. That Catch logs a second failure line,
                            ' stops the timer, and the loop continues with the next image.
                            Throw New Exception("Calibration failed")
                        Else
                            ' Incremented before calibrating, so the message shows a 1-based
                            ' index. For example, with 3 files skipped, the first processed file
                            ' reads "Calibrating raw image 4 of 10".
                            NumAlreadyCalibratedFiles += 1
                            MyMessage = "Calibrating raw image " & NumAlreadyCalibratedFiles.ToString & " of " & NumRawImagesToBeCalibrated.ToString & ": " &
                                ExtractFileNameFromPath(RawImageFullPath)
                            If BGWSupplied Then
                                ParentCalibrateFilesForm.BgwReportProgress(CalibrateFilesForm.Recipient.Status2_TB, MyMessage)
                            Else
                                If Verbose Then My.Forms.PhotoRT.BatchModeWriteStatus(MyMessage)
                            End If

                            Dim CalibratedFile As FITSImage
                            Dim CalibStatus As String = ""

                            ' CalibStatus comes back as a short code, which CalibStatusToLong
                            ' expands for the log message.
                            Dim CalibrationSucceeded As Boolean = CalibrationBase.CalibrateOneImage(CalibrateImage, CalibratedFilesFolderName, mGlobalVars,
                                BiasImageFullPath, DarkImageFullPath, FlatImageFullPath, mGlobalVars.CalibrationMethod,
                                mGlobalVars.CustomCalibrationMethod, CalibratedFile, False, CalibStatus, BGWorker, e)
                            If CalibrationSucceeded Then
                                MyMessage = RawImageFile & ": calibration succeeded (" & CalibrationBase.CalibStatusToLong(CalibStatus) & ")"
                                If BGWSupplied Then
                                    Logger.Log(Logger.LogType.ProgressM, MyMessage, Nothing)
                                Else
                                    If Verbose Then My.Forms.PhotoRT.BatchModeWriteStatus(MyMessage)
                                End If
                            Else
                                MyMessage = RawImageFile & ": calibration failed"
                                If BGWSupplied Then
                                    Logger.Log(Logger.LogType.ErrorM, MyMessage, Nothing)
                                Else
                                    If Verbose Then My.Forms.PhotoRT.BatchModeWriteStatus(MyMessage)
                                End If
                            End If

                            If BGWSupplied Then
                                If BGWorker.CancellationPending Then
                                    e.Cancel = True
                                    Exit Sub
                                End If
                            End If

                            ' Solving has its own Try, so a solving failure is reported separately
                            ' and does not change the calibration result or stop the loop.
                            Try
                                If SolveDuringCalibration AndAlso CalibrationSucceeded Then
                                    ' Reopens the calibrated output from its saved file with the
                                    ' fifth constructor flag set to True, where the raw image was
                                    ' opened with False. The solve then works on the written
                                    ' result.
                                    CalibratedFile = New FITSImage(CalibratedFile.FullFileName, Nothing, True, True, True, True)
                                    CalibrateFile = New FitsFile(CalibratedFile, mGlobalVars.PM, FitsFile.ePhotometryMode.SingleFile)
                                    ParentCalibrateFilesForm.BgwReportProgress(CalibrateFilesForm.Recipient.Status2Append_TB, "Solving calibrated image...")
                                    If Verbose Then My.Forms.PhotoRT.BatchModeWriteStatus("Solving calibrated image...")
                                    Dim SolveSucceeded As Boolean = CalibrateFile.Solve(Nothing)
                                    If Not SolveSucceeded Then
                                        Throw New Exception("Solving failed")
                                    Else
                                        MyMessage = RawImageFile & ": solving succeeded"
                                        If BGWSupplied Then
                                            Logger.Log(Logger.LogType.ProgressM, MyMessage, Nothing)
                                        Else
                                            If Verbose Then My.Forms.PhotoRT.BatchModeWriteStatus(MyMessage)
                                        End If
                                    End If
                                End If
                            Catch ex1 As Exception
                                ParentCalibrateFilesForm.BgwReportProgress(CalibrateFilesForm.Recipient.Status2_TB,
                                                                           "Solving of calibrated image " & RawImageFile & " - FAILED" & vbCrLf & ex1.Message)
                                MyMessage = RawImageFile & ": solving failed"
                                If BGWSupplied Then
                                    Logger.Log(Logger.LogType.ErrorM, MyMessage, Nothing)
                                Else
                                    If Verbose Then My.Forms.PhotoRT.BatchModeWriteStatus(MyMessage)
                                End If
                            End Try

                            TimeKeeper.Photometry_Stop()
                            ' Sends the progress update only after calibration and solving are
                            ' both done, so the remaining count and median cover the whole step.
                            ParentCalibrateFilesForm.BgwReportProgress(CalibrateFilesForm.Recipient.ProgressBar_PB,
                                   "Update " &
                                   (NumRawImagesToBeCalibrated - NumAlreadyCalibratedFiles).ToString & " " &
                                   TimeKeeper.Photometry_Median().ToString)
                        End If
                    Catch ex As Exception
                        ' Reached for any error inside the per-image block. No progress update is
                        ' sent here, so the remaining count does not go down for this image.
                        TimeKeeper.Photometry_Stop()
                        MyMessage = RawImageFile & ": calibration failed"
                        If BGWSupplied Then
                            ParentCalibrateFilesForm.BgwReportProgress(CalibrateFilesForm.Recipient.Status2_TB, "Calibrating raw image " & NumAlreadyCalibratedFiles.ToString & " of " & NumRawImagesToBeCalibrated.ToString & ": " & ExtractFileNameFromPath(RawImageFullPath) & " - FAILED" & vbCrLf & ex.Message)
                            Logger.Log(Logger.LogType.ErrorM, MyMessage, Nothing)
                        Else
                            If Verbose Then My.Forms.PhotoRT.BatchModeWriteStatus(MyMessage)
                        End If
                    End Try

                    If BGWSupplied Then
                        If BGWorker.CancellationPending Then
                            e.Cancel = True
                            Exit Sub
                        End If
                    End If
                End If

            Next
            ' The closing status and the "Finish" message are sent only in worker mode. Batch mode
            ' returns silently.
            If BGWSupplied Then
                If SolveDuringCalibration Then
                    ParentCalibrateFilesForm.BgwReportProgress(CalibrateFilesForm.Recipient.Status2_TB, "Images calibration and solving finished")
                    Logger.Log(Logger.LogType.ProgressM, "Images calibration and solving finished", Nothing)
                    If Verbose Then My.Forms.PhotoRT.BatchModeWriteStatus("Images calibration and solving finished")
                Else
                    ParentCalibrateFilesForm.BgwReportProgress(CalibrateFilesForm.Recipient.Status2_TB, "Images calibration finished")
                    Logger.Log(Logger.LogType.ProgressM, "Images calibration finished", Nothing)
                    If Verbose Then My.Forms.PhotoRT.BatchModeWriteStatus(("Images calibration finished"))
                End If
                ParentCalibrateFilesForm.BgwReportProgress(CalibrateFilesForm.Recipient.ProgressBar_PB, "Finish")
            End If
        Catch ex2 As Exception
            If BGWSupplied Then
                ' A user abort is recognised only by this phrase in the exception text. Any
                ' exception whose message lacks it is reported as a failure. In batch mode, errors
                ' that reach this Catch go on to the caller.
                If ex2.Message.Contains("aborted by user") Then
                    ParentCalibrateFilesForm.BgwReportProgress(CalibrateFilesForm.Recipient.Status2_TB, "Images calibration aborted by user")
                    Logger.Log(Logger.LogType.ProgressM, "Images calibration aborted by user", Nothing)
                    Logger.Log(Logger.LogType.WriteToFile, "", Nothing)
                Else
                    Logger.Log(Logger.LogType.ErrorM, "Images calibration failed: " & ex2.Message, Nothing)
                    Logger.Log(Logger.LogType.WriteToFile, "", Nothing)
                    ParentCalibrateFilesForm.BgwReportProgress(CalibrateFilesForm.Recipient.Status2_TB, "Images calibration failed: " & ex2.Message)
                End If
            Else
                ' In batch mode, Throw passes the original exception to the caller unchanged.
                Throw
            End If
        End Try

    End Sub
End Class
