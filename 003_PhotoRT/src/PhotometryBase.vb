Option Explicit On
Option Strict Off

Imports CSharpFITS


Module PhotometryBase

    Public Function BuildReportingMemoryFileName(SubFolder As String, PM As PersistentMemory) As String

        Dim FName, P1, PT As String
        Dim RBC, RA, CF, MP, LS, HA, EA, TC As String

        'this function returns the name of a prt memory file
        'use to compare any prt file against the current time series setup
        'to see where they differ at a glance
        'use same routine to ensure equivalency in building the string
        'user can then rename or delete the prt files easily

        Try

            ' The name lands in the Memory subfolder of SubFolder, the folder that
            ' CreateCalibratedImagesAndMasterImagesSubfolders creates beside the raw images.
            P1 = SubFolder & "\Memory\Phoranso_Report_"
            'Skip the date and time portions of the string

            'multiple ring sets
            PT = ""
            If PM.MainLevel.MultipleRingsetsEnabled Then
                'ring 1
                Dim R1, R2, S1 As Double

                R1 = PM.MainLevel.MultipleRingsetsFromPixels
                R2 = PM.MainLevel.MultipleRingsetsToPixels
                S1 = PM.MainLevel.MultipleRingsetsStepSize
                ' Lists every aperture from the start to the end radius. For example, 2 to 4 in
                ' steps of 1 gives "Ap2_Ap3_Ap4_".
                For i As Double = R1 To R2 Step S1
                    PT &= "Ap" & i.ToString & "_"
                Next
            Else
                If PM.MainLevel.StarAperturePix_RBChecked Then
                    PT = "Ap" & PM.MainLevel.ApertureRings_Aperture.ToString & "_"
                Else
                    PT = "Af" & PM.MainLevel.StarApertureFWHMfactor.ToString & "_"
                End If
            End If
            PT &= "G" & PM.MainLevel.ApertureRings_Gap.ToString & "_"
            PT &= "AN" & PM.MainLevel.ApertureRings_Annulus.ToString & "__"

            'Reference star methodology [Master, Mean (with/without error checking), etc]
            If PM.MainLevel.EnsembleMasterRBChecked Then
                RBC = "Ma__"
            ElseIf PM.MainLevel.EnsembleMeanRBChecked Then
                RBC = "Me__"
            Else : RBC = "WM__"
            End If

            'Do Exclude any stars? [yes or no flag]
            '20X variables
            If PM.IDCard.ExcludeStars Then
                RA = "ES_"
            Else : RA = "NN_"
            End If
            'Allow Fainter Than stars [yes or no flag]
            If PM.MainLevel.AllowFainterThan Then
                RA = RA & "FT_"
            Else : RA = RA & "NN_"
            End If
            'variable length filter (same magnitude stars)
            If PM.MainLevel.PositionApertureOnCoordinates OrElse PM.MainLevel.HighProperMotionTargetStar Then
                RA = RA & "VF_"
            Else : RA = RA & "NN_"
            End If
            RA = RA & PM.PhotometryForm.FilterMapping_Clear_CB & "__"

            'Sky Background: Mean[+3sigma-clipping] or Median?
            If PM.MainLevel.SkyBGMedianChecked Then
                CF = "Md__"
            Else : CF = "Me__"
            End If


            'Pedestal
            If PM.MainLevel.PedestalChecked Then
                MP = "T_"
            Else : MP = "F_"
            End If
            MP = MP & PM.MainLevel.Pedestal.ToString & "__"

            'Leap seconds and time Systems
            If PM.MainLevel.TimeJD Then
                LS = "JD_"
            ElseIf PM.MainLevel.TimeHJD Then
                LS = "HJD_"
            ElseIf PM.MainLevel.TimeBJD Then
                LS = "BJD_"
            End If
            LS = LS & PM.MainLevel.LeapSecs.ToString & "__"

            'extra legacy field
            HA = "HA__"

            'Extinction and Transformation Coefficient: Do these corrections? [yes or no flag]
            If PM.MainLevel.ApplyExtinctionCorrection Then
                EA = "T_"
            Else : EA = "F_"
            End If
            If PM.MainLevel.ApplyTransformationCorrection Then
                EA = EA & "T"
            Else : EA = EA & "F"
            End If
            EA = EA & "__"

            'To Calibrate flag
            TC = "F"
            If Not PM.PhotometryForm.CalibrateImages Then
                TC = "T"
            End If

            ' Field order and separators must stay fixed, since saved files are compared by name:
            ' single underscores split values within a group, double underscores end a group. For
            ' example, "Phoranso_Report_Ap5_G3_AN8__Ma__..." begins the name.
            FName = P1 & PT & RBC & RA & CF & MP & LS & HA & EA & TC & ".prt"

        Catch ex As Exception
            ' Any failure while building the name returns an empty string rather than throwing, so
            ' callers must check for it.
            FName = ""
        End Try

        Return FName
    End Function
    ''' <summary>
    ''' When starting with calibrated files, the raw folder doubles as the calibrated folder and no
    ''' calibrated or master subfolders are made. Errors are swallowed, so the ByRef folders may
    ''' come back unchanged.
    ''' </summary>
    Public Sub CreateCalibratedImagesAndMasterImagesSubfolders _
        (RawImagesFolder As String, CalibratedFilesFolderName As String, MasterFilesFolderName As String, ByRef CalibratedImagesFolder As String,
         ByRef MasterImagesFolder As String, Optional CreateMemoryFolder As Boolean = True, Optional StartsWithCalibratedFiles As Boolean = False)

        Try

            Dim S As String = ""

            S = RawImagesFolder & "\Memory"

            If StartsWithCalibratedFiles Then
                CalibratedImagesFolder = RawImagesFolder
            Else
                CalibratedImagesFolder = CreateSubfolderWithPermissionsOfParentFolder(RawImagesFolder, CalibratedFilesFolderName)
                MasterImagesFolder = CreateSubfolderWithPermissionsOfParentFolder(RawImagesFolder, MasterFilesFolderName)
            End If

            ' This folder name must match the "\Memory" path used when building report file names.
            If CreateMemoryFolder Then CreateSubfolderWithPermissionsOfParentFolder(RawImagesFolder, "Memory")

        Catch ex As Exception
        End Try


    End Sub

End Module
