' Builds the list of photometric reference stars for an image from UCAC4, or from APASS DR10 stars
' that have a UCAC4 counterpart nearby, and then serves position lookups against that list.
' GetListOfCatalogStarsForImage reads a UCAC4 region and fills the shared ListOfCatalogStars,
' either by converting every UCAC4 entry or by fetching DR10 stars over the UCAC4 bounding box and
' keeping only those that CorrelateStarLists matches through a k-d tree. The CatalogStarsCollected
' flag makes that collection happen once, so it must run before CalcXYPositionsOfCatalogStars or
' FindNearestCatalogStar give useful results. FindNearestCatalogStar does a linear scan whose
' radius comes from FindToleranceDegrees, which widens with distance from the image center. Option
' Compare Text makes the string comparisons here case-insensitive, including the DR10 filter-name
' lookups.
Option Compare Text

Imports StarCatalogues
Imports StarCatalogues.UCAC4
Imports System.Collections.Concurrent
Imports Accord.Collections
Imports System.Text

Public Class UCAC4PhotometricCatalog : Inherits PhotometricCatalogBase

    ''' <summary>
    ''' Result of the last UCAC4 read; it also sets the RA/Dec box for the DR10 query, so
    ''' GetRADECMinMaxValues only works after GetListOfCatalogStarsForImage has filled it.
    ''' </summary>
    Private RawListOfUCAC4Stars As New List(Of StarCatalogues.IStar)

    Private Logger As New Logger
    Const ERROR_PROCESS_SHARING_VIOLATION = &H80070020


    Public Overrides Function Name() As String
        Return "UCAC4"
    End Function

    ''' <summary>
    ''' Returns True at once if stars were already collected, so later calls reuse the first list
    ''' even when the center or radius differ. Returns False after telling the user when UCAC4 has
    ''' nothing, DR10 retrieval is cancelled, or an exception occurs.
    ''' </summary>
    Public Overrides Function GetListOfCatalogStarsForImage(ByRef ParentFitsFile As FitsFile, PM As PersistentMemory, ByVal CenterRAd As Double, ByVal CenterDECd As Double, ByVal Radiusd As Double) As Boolean
        Try
            If CatalogStarsCollected Then Return True
            Base.WaitCursor(True)

            Dim UC4 As New UCAC4Catalogue(PM.MainLevel.UCAC4ReferencePath & "\u4b", PhotoRT.DocumentsFolder)

            ' For optical filters use UCAC4 as reference catalog.
            ' Unfortunately UCAC4 only includes stars brighter than mag 18, so an optical filter image may contain more stars than can be referenced against UCAC4.
            ' If reading UCAC4 (up to magnitude 17) returns over 5,000 stars, reread with a lower magnitude filter, lather, rinse and repeat (decreasing magnitude filter by 1) until number of UCAC4 stars returned is under 5,000
            ' Limiting number of UCAC4 stars keeps UCAC4->image star correlation fast

            Dim ReadUpToMag As Double = 17

            RawListOfUCAC4Stars = UC4.GetStarsInRegion(CenterRAd, CenterDECd, Radiusd, ReadUpToMag, 2000) ' 2000 is year of observation
            If IsNothing(RawListOfUCAC4Stars) Then
                MsgBox("No UCAC4 stars found in image", MsgBoxStyle.Critical, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                Logger.Log(Logger.LogType.ErrorM, $"No UCAC4 stars found in immage ", Nothing)
                Base.WaitCursor(False)
                Return False
            End If

            ' Each pass rereads the whole region one magnitude brighter; for example 7,200 stars
            ' at mag 17 triggers a read at 16, and if that gives 4,100 the loop stops with
            ' ReadUpToMag = 16.
            While RawListOfUCAC4Stars.Count > 5000
                ReadUpToMag -= 1
                RawListOfUCAC4Stars = UC4.GetStarsInRegion(CenterRAd, CenterDECd, Radiusd, ReadUpToMag, 2000)
            End While

            'If user wants to use APASS DR10 stars, they are read into List(Of APASS_DR10.DR10Star)
            'and then correlated against the UCAC4 stars

            Dim ListOfGSCStarsTemp As New ConcurrentBag(Of FitsFile.PhoransoStar)
            ' Cleared before either branch fills it so stars from an earlier attempt are not mixed
            ' in.
            ListOfCatalogStars.Clear()
            Dim ListOfDR10StarsTemp As New List(Of APASS_DR10.DR10Star)

            If PM.MainLevel.UseAPASSDR10 = True Then '                                       user wants to use APASS dr10 stars
                ' Values come back in the order MinRA, MaxRA, MinDEC, MaxDEC, which is the
                ' argument order used below; an empty UCAC4 list yields no values, so indexing
                ' throws and the outer Catch reports it and returns False.
                Dim TempList As List(Of Double) = GetRADECMinMaxValues().ToList
                Dim DR10 As New APASS_DR10()
                ' Repeats the fetch while it returns Nothing: Yes tries again, No jumps to the
                ' UCAC4 conversion below, and any other answer abandons the whole request.
                Do
                    ListOfDR10StarsTemp = DR10.RetrieveAPASS10data(TempList(0), TempList(1), TempList(2), TempList(3))
                    If IsNothing(ListOfDR10StarsTemp) Then
                        Select Case MsgBox("Could not retrieve APASS DR10 data. Select Yes to retry, No to use APASS DR6 (UCAC4) instead, or Cancel?",
                                           MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Critical Or MsgBoxStyle.Question,
                                           "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                            Case MsgBoxResult.Yes
                                Continue Do
                            Case MsgBoxResult.No
                                GoTo UseUCAC4Stars
                            Case Else
                                Return False
                        End Select
                    Else
                        Exit Do
                    End If
                Loop
                ' A successful but empty DR10 result gets the same choice: fall back to UCAC4
                ' stars or cancel.
                If ListOfDR10StarsTemp.Count = 0 Then
                    Select Case MsgBox("APASS DR10 catalog data not available for your image field of view. Select Yes use APASS DR6 (UCAC4) instead, or No to cancel?",
                                       MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question,
                                       "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                        Case MsgBoxResult.Yes
                            GoTo UseUCAC4Stars
                        Case Else
                            Return False
                    End Select
                End If

                Dim TolerancePlusOrMinusTenArcSeconds As Double = 1 / 3600
                Dim RADArray = (From d In ListOfDR10StarsTemp Select New Double() {d.RA_J2000, d.DEC_J2000}).ToArray
                ListOfCatalogStars.Clear()
                ' The 5 is in arcseconds; CorrelateStarLists converts it to degrees and returns
                ' only DR10 stars within that distance of some UCAC4 star, replacing the list.
                ListOfCatalogStars = CorrelateStarLists(RawListOfUCAC4Stars, ListOfDR10StarsTemp, 5)

            Else
' Reached either when DR10 is not wanted or by GoTo from the DR10 failure paths; every UCAC4 entry
' is converted, with no correlation step.
UseUCAC4Stars:
                For Each UC4Star As UCAC4Entry In RawListOfUCAC4Stars '               User wants to use UCAC4 stars: (APASS DR6 dataset)
                    Dim NewStarToAdd As New FitsFile.PhoransoStar
                    CopyStarToUCAC4Star_APASSDR6(UC4Star, NewStarToAdd)
                    ListOfCatalogStars.Add(NewStarToAdd)
                Next

            End If

            If PM.MainLevel.UseAPASSDR10 = True Then  '   assume user wants DR10 stars
                Dim TolerancePlusOrMinusTenArcSeconds As Double = 1 / 3600 * 30
                Dim RADArray = (From d In RawListOfUCAC4Stars Select New Double() {d.RADeg, d.DEDeg}).ToArray
                For Each NewStarToAdd In ListOfGSCStarsTemp
                    ListOfCatalogStars.Add(NewStarToAdd)
                Next
            End If
            ' Covers the case where DR10 data existed but none of it matched UCAC4; answering Yes
            ' appends all UCAC4 stars, and on the second pass through this check the list is no
            ' longer empty, so the method goes on to succeed.
            If PM.MainLevel.UseAPASSDR10 = True AndAlso ListOfCatalogStars.Count = 0 Then
                Select Case MsgBox("APASS DR10 catalog data not available for your image field of view. Select Yes use APASS DR6 (UCAC4) instead, or No to cancel?",
                                   MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question,
                                   "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
                    Case MsgBoxResult.Yes
                        GoTo UseUCAC4Stars
                    Case Else
                        Return False
                End Select
            End If

            ' Set only on the success path, which is what makes later calls return immediately.
            CatalogStarsCollected = True
            ListOfDR10StarsTemp = Nothing
            Return True
        Catch ex As Exception
            MsgBox($"Unexpected error in GetListOfCatalogStarsForImage: {ex.Message}", MsgBoxStyle.Critical, "Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion())
            Logger.Log(Logger.LogType.ErrorM, $"UCAC4 GetListOfCatalogStarsForImage failed: {ex.Message}", Nothing)
            Base.WaitCursor(False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Matches each DR10 star to its nearest UCAC4 star and keeps it only if their angular
    ''' separation is at most Tolerance arcseconds; for Tolerance = 5 the limit is 5/3600 ≈ 0.00139
    ''' degrees. Each DR10 star is tested on its own, so two DR10 stars may carry the same UCAC4
    ''' cross-reference. Any exception makes it return Nothing instead of a partial list.
    ''' </summary>
    Function CorrelateStarLists(ByVal RawListOfUCAC4Stars As List(Of StarCatalogues.IStar), ByVal ListOfDR10Stars As List(Of APASS_DR10.DR10Star), ByVal Tolerance As Double) As List(Of FitsFile.PhoransoStar)

        Try

            Dim NewListOfStars As New List(Of FitsFile.PhoransoStar)

            Dim RADArray = (From star In RawListOfUCAC4Stars Select New Double() {star.RADeg, star.DEDeg}).ToArray

            Dim kdTree As New KDTree(Of String)(2)

            For i As Integer = 0 To RADArray.Length - 1
                ' Index i lines up RADArray with RawListOfUCAC4Stars because both come from the
                ' same list in the same order, so each tree point carries its own star number.
                kdTree.Add(RADArray(i), CStr(RawListOfUCAC4Stars(i).StarNo))
            Next

            Dim TolerancePlusOrMinusTenArcSeconds = Tolerance / 3600

            For Each DR10Star In ListOfDR10Stars

                Dim RAd = DR10Star.RA_J2000
                Dim DECd = DR10Star.DEC_J2000

                ' The tree finds the closest point in plain RA/Dec coordinates; the angular
                ' separation below then decides whether that neighbour is close enough on the sky.
                Dim NearestStar = kdTree.Nearest(New Double() {RAd, DECd})

                Dim sep = AngularSeparation(NearestStar.Position(0), NearestStar.Position(1), DR10Star.RA_J2000, DR10Star.DEC_J2000)

                If sep <= TolerancePlusOrMinusTenArcSeconds Then
                    Dim NewStarToAdd As New FitsFile.PhoransoStar
                    CopyStarToUCAC4Star_APASSDR10(DR10Star, NewStarToAdd)
                    ' The node value is the UCAC4 star number as text, reformatted before being
                    ' stored as the cross-reference.
                    NewStarToAdd.UCAC4CrossRefID = ReplaceFourthCharacterIfZero(NearestStar.Value)
                    NewListOfStars.Add(NewStarToAdd)
                End If

            Next
            Return NewListOfStars
        Catch
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Replaces the character at index 3 with a dash when it is a zero, so "1230456" becomes
    ''' "123-456"; other strings are returned unchanged, and a string shorter than four characters
    ''' throws.
    ''' </summary>
    Function ReplaceFourthCharacterIfZero(ByVal S As String) As String
        If S(3) = "0"c Then
            Dim sb As New StringBuilder(S)
            sb(3) = "-"c
            Return sb.ToString()
        Else
            Return S
        End If
    End Function

    ''' <summary>
    ''' Converts each catalog star's RA/Dec to pixel coordinates through the solver, passing the
    ''' star's X and Y as its output arguments; an exception stops the loop, logs it and returns
    ''' False, leaving later stars unconverted.
    ''' </summary>
    Public Overrides Function CalcXYPositionsOfCatalogStars(aSolver As AstrometricSolverBase) As Boolean

        Try
            For Each NS As FitsFile.PhoransoStar In ListOfCatalogStars
                aSolver.RADecDegreesToPixelXY(NS.PCS.RAd, NS.PCS.DEd, NS.X, NS.Y)
            Next
            Return True
        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, $"UCAC4 CalcXYPositionsOfCatalogStars failed: {ex.Message}", Nothing)
            Base.WaitCursor(False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns the catalog star closest to the target within a tolerance set by how far the target
    ''' lies from the image center, or Nothing if stars were not collected, none lie within
    ''' tolerance, or an exception occurs.
    ''' </summary>
    Public Overrides Function FindNearestCatalogStar(RAd As Double, DECd As Double, ImageCenterRAd As Double, ImageCenterDEd As Double, ImageRadius As Double) As FitsFile.PhoransoStar
        Try
            If Not CatalogStarsCollected Then Return Nothing

            Dim SeparationOfTargetFromImageCenter As Double = AngularSeparation(ImageCenterRAd, ImageCenterDEd, RAd, DECd)
            Dim ToleranceInDegrees = FindToleranceDegrees(SeparationOfTargetFromImageCenter, ImageRadius)

            '  Matching catalog entry must be within the target location tolerance
            Dim cosDECt = Math.Cos(DECd * Math.PI / 180.0)
            Dim SeparationInDEC As Double
            Dim SeparationInRAcC As Double

            ' Starting the best distance at the tolerance means only stars strictly inside it can
            ' win, and each new best shrinks the limit, so the cheap per-axis checks reject more
            ' stars as the scan goes on.
            Dim BestSeperation = ToleranceInDegrees
            Dim ReturnStar As FitsFile.PhoransoStar = Nothing
            For Each s In ListOfCatalogStars
                SeparationInDEC = Math.Abs(s.PCS.DEd - DECd)
                If SeparationInDEC > BestSeperation Then Continue For ' short circuit slow calc of actual separation
                SeparationInRAcC = s.PCS.RAd - RAd
                'If separation in RA > 180 or < -180, subtract 360 or add 360 respectively, to change range from -360 .. 360 to -180 .. +180
                If SeparationInRAcC > 180 Then SeparationInRAcC -= 360
                If SeparationInRAcC < -180 Then SeparationInRAcC += 360
                ' Scales the RA difference by cos(target Dec) to get an on-sky distance; at Dec
                ' 60° a 0.002° RA difference counts as 0.001°.
                SeparationInRAcC *= cosDECt
                If Math.Abs(SeparationInRAcC) > BestSeperation Then Continue For ' short circuit slow calc of actual separation
                ' A flat-sky distance, adequate because only stars within the small tolerance get
                ' this far.
                Dim NewSeperation = Math.Sqrt(SeparationInRAcC * SeparationInRAcC + SeparationInDEC * SeparationInDEC)
                If NewSeperation < BestSeperation Then
                    ' found a new best candidate
                    BestSeperation = NewSeperation
                    ReturnStar = s
                End If
            Next

            Return ReturnStar

        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Picks a fraction of MaxMatchDistanceDegrees by the target's relative distance from center:
    ''' above 0.66 of the radius it uses 1.2 times, above 0.4 half, otherwise a quarter. For
    ''' example, with MaxMatchDistanceDegrees = 0.01, a target 0.5° from center in a 1° radius gives
    ''' frac 0.5 and a tolerance of 0.005°.
    ''' </summary>
    Public Overrides Function FindToleranceDegrees(DistanceFromCenter As Double, ImageRadius As Double) As Double
        '   ImageRadius is in degrees
        '   This function assumes an image viewing angle of about 2.4 degrees X 1.6 degrees or more, but less than 155 degrees X 155 degrees (2.4 degrees = minimum 35mm focal length)
        '   Returns tolerance in degrees to use to find a target star or a catalog star that is a member of the desired catalog (e.g. UCAC4 or APASS_DR10)
        '   Tolerance MUST allow for proper motion, which is stored in the catalog at the catalog year / epoch. To allow for proper motion, tolerance MUST be at least 3 arc seconds
        '   Catalog star positions are "correct" at their catalog year / epoch. If the images were taken 10 years later, the star would have moved up to 30 arc seconds

        If ImageRadius <= 0 Then
            ' Without a usable radius the base distance is returned unscaled and is not held to
            ' the 0.1 degree cap below.
            Return MaxMatchDistanceDegrees
        End If
        'calc tolerance: This is in degrees
        Dim frac = DistanceFromCenter / ImageRadius
        Dim TolerancedegreesReturn As Double
        If frac > 0.66 Then '   0.66 determined to work well in testing: In AZ image, few stars were miss-read further than 66% of the image diameter from image center
            TolerancedegreesReturn = MaxMatchDistanceDegrees * 1.2
        ElseIf frac > 0.4 Then
            TolerancedegreesReturn = MaxMatchDistanceDegrees / 2
        Else
            TolerancedegreesReturn = MaxMatchDistanceDegrees / 4
        End If
        If TolerancedegreesReturn > 0.1 Then TolerancedegreesReturn = 0.1 '    6 arc minutes = 6/60 of a degree
        Return TolerancedegreesReturn
    End Function

    ''' <summary>
    ''' Fills a star from a UCAC4 entry: the H magnitude is scaled from its stored value by 1000 and
    ''' every sigma by 100, while the other magnitudes are used as the entry provides them. An
    ''' exception is swallowed, so the star may be left partly filled.
    ''' </summary>
    Private Sub CopyStarToUCAC4Star_APASSDR6(mStar As UCAC4Entry, ByRef mUCAC4Star As FitsFile.PhoransoStar)
        Try
            mUCAC4Star.PCS.Id = CStr(mStar.StarNo)
            mUCAC4Star.PCS.Source = PhotometricCatalogBase.CatalogSource.UCAC4
            mUCAC4Star.PCS.RAd = mStar.RAJ2000
            mUCAC4Star.PCS.DEd = mStar.DEJ2000
            mUCAC4Star.PCS.TwoMassId = mStar.TVM_pts_key
            mUCAC4Star.PCS.Jmag = mStar.MagJ
            mUCAC4Star.PCS.Hmag = mStar.TVM_h_m / 1000.0
            mUCAC4Star.PCS.Kmag = mStar.MagK
            mUCAC4Star.PCS.J_sig = mStar.TVM_e2mpho / 100.0
            mUCAC4Star.PCS.H_sig = mStar.TVM_e2mpho2 / 100.0
            mUCAC4Star.PCS.K_sig = mStar.TVM_e2mpho3 / 100.0

            mUCAC4Star.PCS.Bmag = mStar.MagB
            mUCAC4Star.PCS.Vmag = mStar.MagV
            mUCAC4Star.PCS.gmag = mStar.Mag_g
            mUCAC4Star.PCS.rmag = mStar.Mag_r
            mUCAC4Star.PCS.imag = mStar.Mag_i
            mUCAC4Star.PCS.B_sig = mStar.TVM_apase_B / 100.0
            mUCAC4Star.PCS.V_sig = mStar.TVM_apase_V / 100.0
            mUCAC4Star.PCS.g_sig = mStar.TVM_apase_g / 100.0
            mUCAC4Star.PCS.r_sig = mStar.TVM_apase_r / 100.0
            mUCAC4Star.PCS.i_sig = mStar.TVM_apase_i / 100.0

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fills a star from DR10 data, looking up each band by filter name; a band the star lacks
    ''' becomes NaN instead of failing, and an exception leaves the star partly filled.
    ''' </summary>
    Private Sub CopyStarToUCAC4Star_APASSDR10(DR10Star As APASS_DR10.DR10Star, ByRef mUCAC4Star As FitsFile.PhoransoStar)
        Try
            mUCAC4Star.PCS.Id = DR10Star.Name
            mUCAC4Star.PCS.Source = PhotometricCatalogBase.CatalogSource.APASS_DR10
            mUCAC4Star.PCS.RAd = DR10Star.RA_J2000
            mUCAC4Star.PCS.DEd = DR10Star.DEC_J2000

            mUCAC4Star.PCS.Bmag = GetFilterMag(DR10Star, "B")
            mUCAC4Star.PCS.Vmag = GetFilterMag(DR10Star, "V")
            mUCAC4Star.PCS.BigRmag = GetFilterMag(DR10Star, "R")
            mUCAC4Star.PCS.BigImag = GetFilterMag(DR10Star, "I")
            mUCAC4Star.PCS.gmag = GetFilterMag(DR10Star, "SG")
            mUCAC4Star.PCS.rmag = GetFilterMag(DR10Star, "SR")
            mUCAC4Star.PCS.imag = GetFilterMag(DR10Star, "SI")
            mUCAC4Star.PCS.zmag = GetFilterMag(DR10Star, "SZ")
            mUCAC4Star.PCS.B_sig = GetFilterMagErr(DR10Star, "B")
            mUCAC4Star.PCS.V_sig = GetFilterMagErr(DR10Star, "V")
            mUCAC4Star.PCS.BigR_sig = GetFilterMagErr(DR10Star, "R")
            mUCAC4Star.PCS.BigI_sig = GetFilterMagErr(DR10Star, "I")
            mUCAC4Star.PCS.g_sig = GetFilterMagErr(DR10Star, "SG")
            mUCAC4Star.PCS.r_sig = GetFilterMagErr(DR10Star, "SR")
            mUCAC4Star.PCS.i_sig = GetFilterMagErr(DR10Star, "SI")
            mUCAC4Star.PCS.z_sig = GetFilterMagErr(DR10Star, "SZ")
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Uses the first filter whose name matches, compared without regard to case under Option
    ''' Compare Text, and returns NaN when the star has no such band.
    ''' </summary>
    Private Function GetFilterMag(DR10Star As APASS_DR10.DR10Star, filterName As String) As Double
        Dim FoundFilter As APASS_DR10.DR10Filter = DR10Star.Filters.Find(Function(f) f.filterName = filterName)
        If FoundFilter IsNot Nothing Then
            Return FoundFilter.Mag
        Else
            Return Double.NaN
        End If
    End Function

    ''' <summary>
    ''' Same lookup as GetFilterMag, returning the band's magnitude error.
    ''' </summary>
    Private Function GetFilterMagErr(DR10Star As APASS_DR10.DR10Star, filterName As String) As Double
        Dim FoundFilter As APASS_DR10.DR10Filter = DR10Star.Filters.Find(Function(f) f.filterName = filterName)
        If FoundFilter IsNot Nothing Then
            Return FoundFilter.MagErr
        Else
            Return Double.NaN
        End If
    End Function

    ''' <summary>
    ''' Yields the bounding box of the UCAC4 stars as four values in a fixed order, or nothing at
    ''' all when the list is empty.
    ''' </summary>
    Private Iterator Function GetRADECMinMaxValues() As IEnumerable(Of Double)
        If RawListOfUCAC4Stars.Count = 0 Then Return
        Dim MinRA As Double = RawListOfUCAC4Stars.Min(Function(s) s.RADeg)
        Dim MaxRA As Double = RawListOfUCAC4Stars.Max(Function(s) s.RADeg)
        Dim MinDEC As Double = RawListOfUCAC4Stars.Min(Function(s) s.DEDeg)
        Dim MaxDEC As Double = RawListOfUCAC4Stars.Max(Function(s) s.DEDeg)
        Yield MinRA
        Yield MaxRA
        Yield MinDEC
        Yield MaxDEC
    End Function

End Class
