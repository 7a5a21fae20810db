' Builds and manages one light-curve plot window for the photometry results: it turns a list of
' per-frame broker items into observation sets and keeps the plot ranges and layout for its form.
' DrawLightCurve drives the work. Step1 creates the sets, steps 2a to 2d fill them for the target,
' check, reference and comparison stars, then the axis ranges are recomputed and the form redraws.
' The per-filter target sets, the ObsSets list, the zoom and overshoot bounds and the first-call
' flags are shared by all methods. RegisterObsWindowForm must link a form before any set is
' registered, because registration and drawing go through ObsWinForm. Option Compare Text makes
' the "=" and Select Case string tests case-insensitive (filter letters, set keys);
' String.Contains calls are not affected.
Option Compare Text

Imports System.IO
Imports System.Windows.Forms.DataVisualization.Charting
Imports PhotoRT.Base
Imports PhotoRT.Reports
Imports System.Threading

Public Class ObsWindow
    ''' <summary>
    ''' Every registration, drawing, loading and saving path dereferences this form, so it has to be
    ''' assigned through RegisterObsWindowForm before sets are created.
    ''' </summary>
    Public ObsWinForm As ObsWindowForm 'Handle to the corresponding Observation Window Form
    ''' <summary>
    ''' Set to the form's caption at the moment the form is linked; it does not follow later caption
    ''' changes.
    ''' </summary>
    Public Key As String
    Public CreationDateJD As Double
    ''' <summary>
    ''' Holds every registered set, including the check, reference and comparison sets. Most
    ''' aggregate queries below count only sets whose Description contains "Target star".
    ''' </summary>
    Public ObsSets As New List(Of ObsSet)

    ''' <summary>
    ''' Goes up on each registration and down on each successful unregister. Set keys are not built
    ''' from it; they come from the free-key search in RegisterObsSet.
    ''' </summary>
    Public ObsSetCounter As Integer

    ''' <summary>
    ''' Data range padded by one tenth of its span on each side, filled by RecalcAxesMinMaxValues. X
    ''' is Julian date and Y is magnitude.
    ''' </summary>
    Public XAxisMinOvershootValue As Double
    Public XAxisMaxOvershootValue As Double
    Public YAxisMinOvershootValue As Double
    Public YAxisMaxOvershootValue As Double

    ''' <summary>
    ''' User-selected rectangle set by ZoomArea. ResetZoomArea copies the overshoot bounds back into
    ''' these four fields.
    ''' </summary>
    Public XAxisMinZoomValue As Double
    Public XAxisMaxZoomValue As Double
    Public YAxisMinZoomValue As Double
    Public YAxisMaxZoomValue As Double

    ''' <summary>
    ''' Chooses which pair (zoom or overshoot) the Get...OvershootValue accessors hand to the form.
    ''' </summary>
    Public ZoomMode As Boolean
    Public CircularWaitCursorCanceled As Boolean = False
    Public LoadLayoutOngoing As Boolean = False
    ''' <summary>
    ''' Dirty flag: raised by UnRegisterObsSet or ContentsHaveChanged, cleared by SaveLayout after
    ''' the window has been written.
    ''' </summary>
    Private ContentsChanged As Boolean = False

    'Links to other windows
    Public ConnectedPhotometryForm As PhotometryForm
    Public ConnectedTargetStar As PhotometryForm.TargetStarDescriptor

    Structure JDMagPair
        Dim JD As Double
        Dim Mag As Double
    End Structure

    Structure JDMagFainterFlagTripple
        Dim JD As Double
        Dim Mag As Double
        Dim FainterThan As Boolean
    End Structure

    ''' <summary>
    ''' Guards the one-time creation of the check, reference and comparison sets in Step1. After the
    ''' first pass those lists are fixed, so star lists in later broker items are not read again.
    ''' </summary>
    Private FirstTimeCall As Boolean = True
    ''' <summary>
    ''' Runs the drawing pipeline on the full list of broker items, one item per frame; item 0
    ''' supplies the check, reference and comparison star identities. Each step returns False on
    ''' failure and stops the remaining steps, and any exception also yields False, so the form is
    ''' redrawn only after every step has succeeded.
    ''' </summary>
    Public Function DrawLightCurve(TargetStar As List(Of LightCurveBroker.BrokerItem)) As Boolean

        Try

            If Not DrawLightCurve_Step1(TargetStar) Then
                Return False
            End If

            If Not DrawLightCurve_AddObservations_TargetStar_Step2a(TargetStar) Then
                Return False
            End If

            If Not DrawLightCurve_AddObservations_CheckStar_Step2b(TargetStar) Then
                Return False
            End If

            If Not DrawLightCurve_AddObservations_RefStars_Step2c(TargetStar) Then
                Return False
            End If

            If Not DrawLightCurve_AddObservations_CompStars_Step2d(TargetStar) Then
                Return False
            End If

            ' Recomputed only after all sets are filled, so the padded range covers the frames
            ' just added.
            RecalcAxesMinMaxValues()
            ' Only the first successful draw resets the zoom. Later calls with more frames keep
            ' whatever area the user has zoomed into.
            If FirstTimeDrawLCCall Then
                ResetZoomArea()
                FirstTimeDrawLCCall = False
            End If
            ' The picture is cleared first so points from the previous draw do not remain under
            ' the new ones.
            ObsWinForm.DataPicture_Cls()
            ObsWinForm.DrawForm(True)

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Filters that already own a target set. Checking this list keeps CreateObsSet from
    ''' registering the same per-filter set a second time on later calls. List.Contains uses the
    ''' string's own equality and ignores Option Compare Text.
    ''' </summary>
    Private UsedFiltersList As New List(Of String)
    ''' <summary>
    ''' One fixed target set per standard filter letter, plus this one, which
    ''' GetTargetStarObsSetForFilter returns for any other filter value. Because these are fields,
    ''' each instance is registered into ObsSets at most once through UsedFiltersList.
    ''' </summary>
    Private TargetStarObsSetCV As New ObsSet
    Private TargetStarObsSetU As New ObsSet
    Private TargetStarObsSetB As New ObsSet
    Private TargetStarObsSetV As New ObsSet
    Private TargetStarObsSetR As New ObsSet
    Private TargetStarObsSetI As New ObsSet
    ''' <summary>
    ''' Reference and comparison sets are created in item 0's id order. Steps 2c and 2d use that
    ''' same position to pick each frame's measurement.
    ''' </summary>
    Private CheckStarObsSet As New ObsSet
    Private CompStarsObsSetList As New List(Of ObsSet)
    Private RefStarsObsSetList As New List(Of ObsSet)
    ''' <summary>
    ''' Creates the plot sets needed by the incoming frames. For items in filters V, V, B, a V
    ''' target set is created at the first item and a B set at the third; the second adds nothing.
    ''' On the first call only, it also creates the check set and one set per reference and
    ''' comparison id of item 0. Re-assigning StarName on a new filter's set uses the name carried
    ''' by that item.
    ''' </summary>
    Private Function DrawLightCurve_Step1(TargetStar As List(Of LightCurveBroker.BrokerItem)) As Boolean
        Dim TheFilter As String
        Dim CurrentTargetStarObsSet As ObsSet

        Try
            For Each Obs As LightCurveBroker.BrokerItem In TargetStar
                TheFilter = Obs.Filter
                If Not UsedFiltersList.Contains(TheFilter) Then
                    UsedFiltersList.Add(TheFilter)
                    CurrentTargetStarObsSet = GetTargetStarObsSetForFilter(TheFilter)
                    CreateObsSet(CurrentTargetStarObsSet, "Target star " & TheFilter, "", GetColorForFilter(TheFilter), 5, Color.Silver, True, False)
                    CurrentTargetStarObsSet.StarName = Obs.TargetStarName
                    CurrentTargetStarObsSet.ParentObsWin = Me
                End If
            Next

            'Check star and Comp/Ref star
            If FirstTimeCall Then
                CreateObsSet(CheckStarObsSet, "Check star", "", Color.SkyBlue, 5, Color.Silver, False, False)
                ' Reading item 0 throws on an empty list; the Catch then turns that into a False
                ' result and DrawLightCurve stops.
                CheckStarObsSet.StarName = TargetStar(0).CheckStarId
                CheckStarObsSet.ParentObsWin = Me

                ' The order of RefStarsObsSetList follows RefStarsIds of item 0. Step2c relies on
                ' this when it indexes RefStars(RefIndex) in every frame.
                For Each CompId As String In TargetStar(0).RefStarsIds
                    Dim NewObsSet As New ObsSet
                    CreateObsSet(NewObsSet, "Ref star", "", Color.Red, 5, Color.Silver, False, False)
                    NewObsSet.StarName = CompId
                    NewObsSet.ParentObsWin = Me
                    RefStarsObsSetList.Add(NewObsSet)
                Next

                ' Same pattern for comparison stars; CompStarsObsSetList positions line up with
                ' CompStars of each broker item in Step2d.
                For Each CompId As String In TargetStar(0).CompStarsIds
                    Dim NewObsSet As New ObsSet
                    CreateObsSet(NewObsSet, "Comp star", "", Color.DarkOrange, 5, Color.Silver, False, False)
                    NewObsSet.StarName = CompId
                    NewObsSet.ParentObsWin = Me
                    CompStarsObsSetList.Add(NewObsSet)
                Next
                ' Cleared only after all three groups have been created, so an exception part way
                ' leaves the flag set and the next call creates them again.
                FirstTimeCall = False

            End If

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Report-based variant of Step1. On the first call it scans every report line for new filters.
    ''' On later calls it looks only at the last report line, assuming one line has been added since
    ''' the previous call.
    ''' </summary>
    Private Function DrawLightCurve_Step1_old(TargetStar As ReportingEngine.TargetStarReport) As Boolean
        Dim TheFilter As String
        Dim CurrentTargetStarObsSet As ObsSet

        Try
            If FirstTimeCall Then

                For Each Obs As ReportingEngine.ReportLineInfo In TargetStar.mReportLines
                    TheFilter = Obs.Filter
                    If Not UsedFiltersList.Contains(TheFilter) Then
                        UsedFiltersList.Add(TheFilter)
                        CurrentTargetStarObsSet = GetTargetStarObsSetForFilter(TheFilter)
                        CreateObsSet(CurrentTargetStarObsSet, "Target star " & TheFilter, "", GetColorForFilter(TheFilter), 5, Color.Silver, True, False)
                        CurrentTargetStarObsSet.StarName = TargetStar.TargetName
                        CurrentTargetStarObsSet.ParentObsWin = Me
                    End If
                Next

            Else

                ' Index Count - 1 is the most recent line; an empty report throws here and the
                ' Catch returns False.
                TheFilter = TargetStar.mReportLines(TargetStar.mReportLines.Count - 1).Filter
                If Not UsedFiltersList.Contains(TheFilter) Then
                    UsedFiltersList.Add(TheFilter)
                    CurrentTargetStarObsSet = GetTargetStarObsSetForFilter(TheFilter)
                    CreateObsSet(CurrentTargetStarObsSet, "Target star " & TheFilter, "", GetColorForFilter(TheFilter), 5, Color.Silver, True, False)
                    CurrentTargetStarObsSet.StarName = TargetStar.TargetName
                    CurrentTargetStarObsSet.ParentObsWin = Me
                End If
            End If

            If FirstTimeCall Then
                'Check star and Comp/Ref star
                CreateObsSet(CheckStarObsSet, "Check star", "", Color.SkyBlue, 5, Color.Silver, False, False)
                ' The check star id comes from the report's global info rather than from a report
                ' line, unlike the reference and comparison names below.
                CheckStarObsSet.StarName = TargetStar.mGlobalReportInfo.CheckStar.PhotometricCatalogID
                CheckStarObsSet.ParentObsWin = Me

                For Each CompId As String In TargetStar.mReportLines(0).RefsNames
                    Dim NewObsSet As New ObsSet
                    CreateObsSet(NewObsSet, "Ref star", "", Color.Red, 5, Color.Silver, False, False)
                    NewObsSet.StarName = CompId
                    NewObsSet.ParentObsWin = Me
                    RefStarsObsSetList.Add(NewObsSet)
                Next

                For Each CompId As String In TargetStar.mReportLines(0).CompsNames
                    Dim NewObsSet As New ObsSet
                    CreateObsSet(NewObsSet, "Comp star", "", Color.DarkOrange, 5, Color.Silver, False, False)
                    NewObsSet.StarName = CompId
                    NewObsSet.ParentObsWin = Me
                    CompStarsObsSetList.Add(NewObsSet)
                Next

                FirstTimeCall = False

            End If

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Marker colour per standard filter letter. Select Case obeys Option Compare Text, so "v"
    ''' matches "V"; any other value is drawn black.
    ''' </summary>
    Private Function GetColorForFilter(TheFilter As String) As Color
        Select Case TheFilter
            Case "U"
                Return Color.Cyan
            Case "B"
                Return Color.Blue
            Case "V"
                Return Color.Lime
            Case "R"
                Return Color.Red
            Case "I"
                Return Color.HotPink
            Case Else
                Return Color.Black
        End Select
    End Function

    Private Function GetTargetStarObsSetForFilter(TheFilter As String) As ObsSet
        Select Case TheFilter
            Case "U"
                Return TargetStarObsSetU
            Case "B"
                Return TargetStarObsSetB
            Case "V"
                Return TargetStarObsSetV
            Case "R"
                Return TargetStarObsSetR
            Case "I"
                Return TargetStarObsSetI
            Case Else
                Return TargetStarObsSetCV
        End Select
    End Function

    ''' <summary>
    ''' Appends target star points. Unlike steps 2b to 2d it walks all items on every call and
    ''' relies on JDIsPresent to skip frames already added, growing the set's obs array by exactly
    ''' one element per new frame.
    ''' </summary>
    Private Function DrawLightCurve_AddObservations_TargetStar_Step2a(TargetStar As List(Of LightCurveBroker.BrokerItem)) As Boolean
        Dim ObsSetIndex As Integer
        Dim CurrentTargetStarObsSet As ObsSet
        Dim ObsIndex As Integer

        Try

            'Target star
            For ObsSetIndex = 0 To TargetStar.Count - 1
                ' Frames with an invalid target magnitude or a zero mid-exposure JD are left out
                ' entirely, and steps 2b to 2d apply the same test, so no star gets a point for
                ' such a frame.
                If InvalidDouble(TargetStar(ObsSetIndex).TargetStar.StarMag) OrElse TargetStar(ObsSetIndex).JDMidExp = 0.0R Then Continue For
                CurrentTargetStarObsSet = GetTargetStarObsSetForFilter(TargetStar(ObsSetIndex).Filter)

                'Exclude RAW FITS file star, if already present
                ObsIndex = 0
                ' ObsIndex becomes the current length, so the ReDim Preserve below grows the array
                ' by one element. A set with no array yet gets index 0 and a one-element array.
                If IsSomething(CurrentTargetStarObsSet.obs) Then ObsIndex = CurrentTargetStarObsSet.obs.Count
                ' Duplicate detection is an exact JD match within the same filter's set. Of two
                ' frames with identical JD in one filter, only the first is plotted.
                If JDIsPresent(CurrentTargetStarObsSet.obs, TargetStar(ObsSetIndex).JDMidExp) Then Continue For
                ReDim Preserve CurrentTargetStarObsSet.obs(ObsIndex)

                'Add the specified RAW FITS file to the active target LC observations
                CurrentTargetStarObsSet.obs(ObsIndex).jd = TargetStar(ObsSetIndex).JDMidExp
                CurrentTargetStarObsSet.obs(ObsIndex).mag = TargetStar(ObsSetIndex).TargetStar.StarMag
                CurrentTargetStarObsSet.obs(ObsIndex).mag_error = TargetStar(ObsSetIndex).TargetStar.StarMagError
                CurrentTargetStarObsSet.obs(ObsIndex).Active = True
                CurrentTargetStarObsSet.obs(ObsIndex).Filter = TargetStar(ObsSetIndex).Filter
                CurrentTargetStarObsSet.obs(ObsIndex).FainterThan = TargetStar(ObsSetIndex).TargetStar.FainterThan
                ' A fainter-than point is plotted at the frame's limiting magnitude. The min/max
                ' magnitude range below is still widened with the measured StarMag.
                If CurrentTargetStarObsSet.obs(ObsIndex).FainterThan Then CurrentTargetStarObsSet.obs(ObsIndex).mag = TargetStar(ObsSetIndex).LimMag
                CurrentTargetStarObsSet.obs(ObsIndex).ObsSetKey = CurrentTargetStarObsSet.Key
                CurrentTargetStarObsSet.obs(ObsIndex).FitsFilePath = TargetStar(ObsSetIndex).FitsFilePath
                ' Text shown for the point, e.g. "Target star: " followed by the set's StarName
                ' taken from Step1.
                CurrentTargetStarObsSet.obs(ObsIndex).ObsCode = "Target star: " & CurrentTargetStarObsSet.StarName
                ' Keeps the set's own JD and magnitude extremes current; the window-wide ranges
                ' are rebuilt from these in RecalcAxesMinMaxValues.
                CurrentTargetStarObsSet.AdaptMinMaxJD(TargetStar(ObsSetIndex).JDMidExp)
                CurrentTargetStarObsSet.AdaptMinMaxMag(TargetStar(ObsSetIndex).TargetStar.StarMag)
            Next

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Linear scan with exact floating-point equality. A missing array returns False, and so does
    ''' any exception.
    ''' </summary>
    Private Function JDIsPresent(ObsArray As ObsSet.Observation(), JDValue As Double) As Boolean
        Try
            If IsSomething(ObsArray) Then
                For Each O As ObsSet.Observation In ObsArray
                    If O.jd = JDValue Then Return True
                Next
            End If
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the check star points from items NbrObsDrawn + 1 onward. The array is first sized
    ''' to the item count, filled from index 0, then trimmed to the number actually used. Example:
    ''' NbrObsDrawn = -1, five items, the third one invalid. The array is sized to indices 0..4,
    ''' four points are written and the array is trimmed to 0..3.
    ''' </summary>
    Private Function DrawLightCurve_AddObservations_CheckStar_Step2b(TargetStar As List(Of LightCurveBroker.BrokerItem)) As Boolean
        Dim ObsSetIndex As Integer
        Dim LastIndex As Integer
        Dim ObsIndex As Integer


        Try
            LastIndex = TargetStar.Count - 1
            ObsIndex = -1
            ' Sizing to the last item index guarantees room for every frame before any is skipped.
            ReDim Preserve CheckStarObsSet.obs(LastIndex)
            For ObsSetIndex = NbrObsDrawn + 1 To LastIndex
                ' A frame is skipped when either the target or the check star measurement is
                ' invalid, so the check curve never shows frames missing from the target curve.
                If InvalidDouble(TargetStar(ObsSetIndex).TargetStar.StarMag) OrElse TargetStar(ObsSetIndex).JDMidExp = 0.0R Then Continue For
                If InvalidDouble(TargetStar(ObsSetIndex).CheckStar.StarMag) Then Continue For
                ObsIndex += 1

                'Add the specified RAW FITS file to the active target LC observations
                CheckStarObsSet.obs(ObsIndex).jd = TargetStar(ObsSetIndex).JDMidExp
                CheckStarObsSet.obs(ObsIndex).mag = TargetStar(ObsSetIndex).CheckStar.StarMag
                CheckStarObsSet.obs(ObsIndex).mag_error = TargetStar(ObsSetIndex).CheckStar.StarMagError
                CheckStarObsSet.obs(ObsIndex).Active = True
                CheckStarObsSet.obs(ObsIndex).Filter = TargetStar(ObsSetIndex).Filter
                CheckStarObsSet.obs(ObsIndex).ObsSetKey = CheckStarObsSet.Key
                CheckStarObsSet.obs(ObsIndex).FitsFilePath = TargetStar(ObsSetIndex).FitsFilePath
                CheckStarObsSet.obs(ObsIndex).ObsCode = "Check star: " & CheckStarObsSet.StarName
                CheckStarObsSet.AdaptMinMaxJD(TargetStar(ObsSetIndex).JDMidExp)
                CheckStarObsSet.AdaptMinMaxMag(TargetStar(ObsSetIndex).CheckStar.StarMag)
            Next

            ' With no valid frame ObsIndex is still -1, and ReDim Preserve to -1 leaves an empty
            ' array rather than Nothing.
            ReDim Preserve CheckStarObsSet.obs(ObsIndex)


            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fills one set per reference star. The outer loop runs once per entry in item 0's RefStars,
    ''' and RefIndex selects both the set built in Step1 and the matching entry in each frame's
    ''' RefStars list. Each frame contributes at most one point per star.
    ''' </summary>
    Private Function DrawLightCurve_AddObservations_RefStars_Step2c(TargetStar As List(Of LightCurveBroker.BrokerItem)) As Boolean
        Dim LastIndex As Integer
        Dim ObsIndex As Integer
        Dim RefIndex As Integer


        Try
            LastIndex = TargetStar.Count - 1
            ObsIndex = -1
            RefIndex = 0

            For Each RefStarObs As LightCurveBroker.BrokerObs In TargetStar(0).RefStars

                For ObsSetIndex = NbrObsDrawn + 1 To LastIndex

                    If InvalidDouble(TargetStar(ObsSetIndex).TargetStar.StarMag) OrElse TargetStar(ObsSetIndex).JDMidExp = 0.0R Then Continue For
                    ' Validity is judged from item 0's entry for this reference star, so the test
                    ' gives the same answer for every frame of that star.
                    If InvalidDouble(RefStarObs.StarMag) Then Continue For
                    ObsIndex += 1

                    'Add the specified RAW FITS file to the active target LC observations
                    ReDim Preserve RefStarsObsSetList(RefIndex).obs(LastIndex)
                    RefStarsObsSetList(RefIndex).obs(ObsIndex).jd = TargetStar(ObsSetIndex).JDMidExp
                    RefStarsObsSetList(RefIndex).obs(ObsIndex).mag = TargetStar(ObsSetIndex).RefStars(RefIndex).StarMag
                    RefStarsObsSetList(RefIndex).obs(ObsIndex).mag_error = TargetStar(ObsSetIndex).RefStars(RefIndex).StarMagError
                    RefStarsObsSetList(RefIndex).obs(ObsIndex).Active = True
                    RefStarsObsSetList(RefIndex).obs(ObsIndex).Filter = TargetStar(ObsSetIndex).Filter
                    RefStarsObsSetList(RefIndex).obs(ObsIndex).ObsSetKey = RefStarsObsSetList(RefIndex).Key
                    RefStarsObsSetList(RefIndex).obs(ObsIndex).FitsFilePath = TargetStar(ObsSetIndex).FitsFilePath
                    RefStarsObsSetList(RefIndex).obs(ObsIndex).ObsCode = "Ref star: " & RefStarsObsSetList(RefIndex).StarName
                    RefStarsObsSetList(RefIndex).AdaptMinMaxJD(TargetStar(ObsSetIndex).JDMidExp)
                    ' The range is widened with the magnitude stored just above.
                    RefStarsObsSetList(RefIndex).AdaptMinMaxMag(TargetStar(ObsSetIndex).RefStars(RefIndex).StarMag)
                Next
                ' Trims to the points written. A star with no valid frame ends with an empty
                ' array.
                ReDim Preserve RefStarsObsSetList(RefIndex).obs(ObsIndex)


                RefIndex += 1
                ' Reset so the next reference star's set is written from index 0.
                ObsIndex = -1
            Next

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same layout as Step2c for comparison stars. CompIndex ties item 0's CompStars order to
    ''' CompStarsObsSetList and to each frame's CompStars entry, so every item must list its
    ''' comparison stars in the same order.
    ''' </summary>
    Private Function DrawLightCurve_AddObservations_CompStars_Step2d(TargetStar As List(Of LightCurveBroker.BrokerItem)) As Boolean
        Dim LastIndex As Integer
        Dim ObsIndex As Integer
        Dim CompIndex As Integer


        Try
            LastIndex = TargetStar.Count - 1
            ObsIndex = -1
            CompIndex = 0

            For Each CompStarObs As LightCurveBroker.BrokerObs In TargetStar(0).CompStars

                For ObsSetIndex = NbrObsDrawn + 1 To LastIndex

                    If InvalidDouble(TargetStar(ObsSetIndex).TargetStar.StarMag) OrElse TargetStar(ObsSetIndex).JDMidExp = 0.0R Then Continue For
                    ' As with reference stars, this test uses item 0's measurement of the
                    ' comparison star, not the current frame's.
                    If InvalidDouble(CompStarObs.StarMag) Then Continue For
                    ObsIndex += 1

                    'Add the specified RAW FITS file to the active target LC observations
                    ReDim Preserve CompStarsObsSetList(CompIndex).obs(LastIndex)
                    CompStarsObsSetList(CompIndex).obs(ObsIndex).jd = TargetStar(ObsSetIndex).JDMidExp
                    CompStarsObsSetList(CompIndex).obs(ObsIndex).mag = TargetStar(ObsSetIndex).CompStars(CompIndex).StarMag
                    CompStarsObsSetList(CompIndex).obs(ObsIndex).mag_error = TargetStar(ObsSetIndex).CompStars(CompIndex).StarMagError
                    CompStarsObsSetList(CompIndex).obs(ObsIndex).Active = True
                    CompStarsObsSetList(CompIndex).obs(ObsIndex).Filter = TargetStar(ObsSetIndex).Filter
                    CompStarsObsSetList(CompIndex).obs(ObsIndex).ObsSetKey = CompStarsObsSetList(CompIndex).Key
                    CompStarsObsSetList(CompIndex).obs(ObsIndex).FitsFilePath = TargetStar(ObsSetIndex).FitsFilePath
                    CompStarsObsSetList(CompIndex).obs(ObsIndex).ObsCode = "Comp star: " & CompStarsObsSetList(CompIndex).StarName
                    CompStarsObsSetList(CompIndex).AdaptMinMaxJD(TargetStar(ObsSetIndex).JDMidExp)
                    CompStarsObsSetList(CompIndex).AdaptMinMaxMag(TargetStar(ObsSetIndex).CompStars(CompIndex).StarMag)
                Next
                ' Trim to the filled length; an all-invalid star leaves an empty array.
                ReDim Preserve CompStarsObsSetList(CompIndex).obs(ObsIndex)


                CompIndex += 1
                ObsIndex = -1
            Next

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Ensures the zoom area is reset only after the first successful draw, not on each refresh.
    ''' </summary>
    Private FirstTimeDrawLCCall As Boolean = True

    'Starting at this index, the observations are added to the list of observations
    Public NbrObsDrawn As Integer = -1

    Public Sub ContentsHaveChanged()
        ContentsChanged = True
    End Sub

    Public Sub ContentsNotChanged()
        ContentsChanged = False
    End Sub


    Public Function HaveContentsChanged() As Boolean
        Return ContentsChanged
    End Function

    'Clone the contents of an existing ObsWindow into this one
    Public Sub CloneFrom(DonorObsWin As ObsWindow)
        Dim NewCopy As ObsSet
        Dim NewObsSet As ObsSet

        Try

            'Clone the ObsSets
            For Each ObsSet As ObsSet In DonorObsWin.ObsSets
                NewObsSet = New ObsSet

                NewCopy = ObsSet.Clone
                NewCopy.ParentObsWin = Me

                RegisterObsSet(NewCopy)
            Next

            'Clone the values for Zoom and Overshoot
            XAxisMinOvershootValue = DonorObsWin.XAxisMinOvershootValue
            XAxisMaxOvershootValue = DonorObsWin.XAxisMaxOvershootValue
            YAxisMinOvershootValue = DonorObsWin.YAxisMinOvershootValue
            YAxisMaxOvershootValue = DonorObsWin.YAxisMaxOvershootValue

            XAxisMinZoomValue = DonorObsWin.XAxisMinZoomValue
            XAxisMaxZoomValue = DonorObsWin.XAxisMaxZoomValue
            YAxisMinZoomValue = DonorObsWin.YAxisMinZoomValue
            YAxisMaxZoomValue = DonorObsWin.YAxisMaxZoomValue


        Catch ex As Exception
        End Try

    End Sub

    'Link an ObswinForm to this ObsWindow
    Public Sub RegisterObsWindowForm(cObsWinForm As ObsWindowForm)
        Me.ObsWinForm = cObsWinForm
        Me.Key = cObsWinForm.Text
    End Sub

    ''' <summary>
    ''' Fills the display properties and registers the set. The same object then sits both in
    ''' ObsSets and in the caller's variable or field, so later changes through either are visible
    ''' in both.
    ''' </summary>
    Public Sub CreateObsSet(ByRef NewObsSet As ObsSet, Description As String, Observer As String,
                            MagColor As Color, MagDotSize As Int16, MagErrorColor As Color, MagErrorBarVisible As Boolean, HelioCorrected As Boolean)
        Try

            NewObsSet.ParentObsWin = Me
            NewObsSet.Description = Description
            NewObsSet.Observer = Observer
            NewObsSet.MarkerColor = MagColor
            NewObsSet.MarkerSize = MagDotSize
            NewObsSet.HeliocentricCorrected = HelioCorrected
            NewObsSet.MagErrorColor = MagErrorColor
            NewObsSet.MagErrorVisible = MagErrorBarVisible

            RegisterObsSet(NewObsSet)

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Gives the set the first free key of the form "ObsSet #n", searching upward from 1. With
    ''' "ObsSet #1" and "ObsSet #3" present, the new set becomes "ObsSet #2". Trim turns the counter
    ''' into text without a leading space. Key comparison is case-insensitive under Option Compare
    ''' Text.
    ''' </summary>
    Public Sub RegisterObsSet(NewObsSet As ObsSet)
        Dim KeyIsOK As Boolean = False
        Dim KeyCounter As Integer = 0
        Dim NewKey As String

        Try

            ' Incremented before the key search, independent of the key number finally chosen.
            ObsSetCounter += 1
            Do Until KeyIsOK
                KeyCounter += 1
                NewKey = "ObsSet #" & Trim(KeyCounter)
                KeyIsOK = KeyIsUnique(NewKey)
            Loop
            NewObsSet.ParentObsWin = Me
            NewObsSet.Key = NewKey

            'Add this ObsSet to the list of ObsSets for this ObsWindow
            ObsSets.Add(NewObsSet)

            ' The newly registered set becomes the form's active set. Any exception, including an
            ' unlinked form, goes to PhoransothrowError with False.
            ObsWinForm.SetActiveObsSet(NewObsSet)

        Catch ex As Exception
            PhoransothrowError(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Calls DeleteObs on the first set with this key, then RemoveAll drops every set with that
    ''' key. An unknown key still returns True, recomputes the ranges and marks the window changed,
    ''' but leaves ObsSetCounter unchanged.
    ''' </summary>
    Public Function UnRegisterObsSet(Key As String) As Boolean
        Try

            For Each ObsSet As ObsSet In ObsSets
                If ObsSet.Key = Key Then
                    ObsSet.DeleteObs()
                    ObsSetCounter -= 1
                    Exit For
                End If
            Next

            'Remove this ObsSet from the list of ObsSets for this ObsWindow
            If ObsSets.Count > 0 Then ObsSets.RemoveAll(Function(ObsSet) ObsSet.Key = Key)

            ' Ranges are recomputed after removal so the padding no longer includes the deleted
            ' points.
            RecalcAxesMinMaxValues()

            ContentsHaveChanged()
            Return True

        Catch ex As Exception
            PhoransothrowError(ex, False)

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Smallest JD over target star sets only. With no such set the large starting value comes back
    ''' unchanged, which the Get...OvershootValue accessors treat as unset.
    ''' </summary>
    Public Function JDMin() As Double
        Dim Temp As Double = 99.99 * 10 ^ 100

        Try
            For Each ObsSet As ObsSet In ObsSets
                If ObsSet.Description.Contains("Target star") Then
                    If ObsSet.MinJD < Temp Then Temp = ObsSet.MinJD
                End If
            Next
            Return Temp
        Catch ex As Exception
        End Try
    End Function


    Public Function JDMax() As Double
        Dim Temp As Double = -99.99 * 10 ^ 100

        Try
            For Each ObsSet As ObsSet In ObsSets
                If ObsSet.Description.Contains("Target star") Then
                    If ObsSet.MaxJD > Temp Then Temp = ObsSet.MaxJD
                End If
            Next
            Return Temp
        Catch ex As Exception
        End Try
    End Function


    ''' <summary>
    ''' Unlike the JD queries, magnitude extremes include every set, so check, reference and
    ''' comparison stars widen the magnitude range too.
    ''' </summary>
    Public Function MagMin() As Double
        Dim Temp As Double = 99.99 * 10 ^ 100

        Try
            For Each ObsSet As ObsSet In ObsSets
                Temp = Min(Temp, ObsSet.MinMag)
            Next
            Return Temp
        Catch ex As Exception
        End Try
    End Function


    Public Function MagMax() As Double
        Dim Temp As Double = -99.99 * 10 ^ 100

        Try
            For Each ObsSet As ObsSet In ObsSets
                Temp = Max(Temp, ObsSet.MaxMag)
            Next
            Return Temp
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Earliest JD among active observations of the target sets, as reported by each set's
    ''' JDActiveMin.
    ''' </summary>
    Public Function JDActiveMin() As Double
        Dim Temp As Double = 99.99 * 10 ^ 100

        Try
            For Each ObsSet As ObsSet In ObsSets
                If ObsSet.Description.Contains("Target star") Then
                    If ObsSet.JDActiveMin < Temp Then Temp = ObsSet.JDActiveMin
                End If
            Next
            Return Temp
        Catch ex As Exception
        End Try
    End Function

    Public Function JDActiveMax() As Double
        Dim Temp As Double = -99.99 * 10 ^ 100

        Try
            For Each ObsSet As ObsSet In ObsSets
                If ObsSet.Description.Contains("Target star") Then
                    If ObsSet.JDActiveMax > Temp Then Temp = ObsSet.JDActiveMax
                End If
            Next
            Return Temp
        Catch ex As Exception
        End Try
    End Function

    'Sums the values mag and mag square of the entire light curve
    Public Sub SumMagSumMagSquare(ByRef SumMag As Double, ByRef SumMagSquare As Double)
        Dim TempMag As Double
        Dim TempMagSquare As Double

        Try
            SumMag = 0.0R
            SumMagSquare = 0.0R

            For Each ObsSet As ObsSet In ObsSets
                If ObsSet.Description.Contains("Target star") Then
                    ObsSet.SumMagSumMagSquare(TempMag, TempMagSquare)
                    SumMag = SumMag + TempMag
                    SumMagSquare = SumMagSquare + TempMagSquare
                End If
            Next

        Catch ex As Exception
        End Try
    End Sub

    'Toggle the active status of all obs within the passed rectangle
    Public Sub ToggleActive(JDstart As Double, JDend As Double, MagStart As Double, MagEnd As Double,
                            Optional Override As Boolean = False, Optional OverrideToActive As Boolean = False)
        Try
            For Each ObsSet As ObsSet In ObsSets
                If ObsSet.Description.Contains("Target star") Then
                    ObsSet.ToggleActive(JDstart, JDend, MagStart, MagEnd, Override, OverrideToActive)
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    'Return the pointer to the most left positionned ObsSet within the ObsWindow
    Public Function LeftMostObsSetInObsWindow() As ObsSet
        Dim JDLow As Double
        Dim JDHigh As Double
        Dim ActiveObs As ObsSet.Observation
        Dim MinJD As Double = 99.99 * 10 ^ 100
        Dim MinObsSet As ObsSet = Nothing
        Dim NbrObsSets As Integer

        Try
            NbrObsSets = Me.NbrObsSets

            If NbrObsSets = 1 Then Return Me.ObsSets(0)

            ' The visible range follows ZoomMode through the accessors, so the answer changes when
            ' the user zooms.
            JDLow = Me.GetXAxisMinOvershootValue
            JDHigh = Me.GetXAxisMaxOvershootValue

            For Each FOFC As ObsSet In ObsSets
                If FOFC.Description.Contains("Target star") Then
                    If FOFC.ObsSetFitsInObsWinBoundaries(JDLow, JDHigh) OrElse FOFC.ObsWinBoundariesFitInObsSet(JDLow, JDHigh) Then
                        ActiveObs = FOFC.LeftMostActiveObsInBetween(JDLow, JDHigh)
                        ' MinJD starts at a very large value, so the first qualifying set is
                        ' always taken and later sets replace it only with a strictly smaller JD.
                        If ActiveObs.jd < MinJD Then
                            MinJD = ActiveObs.jd
                            MinObsSet = FOFC
                        End If
                    End If
                End If
            Next
            Return MinObsSet

        Catch ex As Exception
        End Try
    End Function

    'Return the number of obs in all obs sets
    Public Function NbrObs() As Long
        Dim Sum As Long

        For Each ObsSet As ObsSet In ObsSets
            If ObsSet.Description.Contains("Target star") Then
                Sum += ObsSet.NbrObs
            End If
        Next
        Return Sum
    End Function

    'Return the number of active obs in all obs sets
    Public Function NbrActiveObs() As Long
        Dim Sum As Long

        For Each ObsSet As ObsSet In ObsSets
            If ObsSet.Description.Contains("Target star") Then
                Sum += ObsSet.NbrActiveObs
            End If
        Next
        Return Sum
    End Function

    'Return the number of obs set in this ObsWindow
    Public Function NbrObsSets() As Integer
        If IsNothing(ObsSets) Then
            Return 0
        Else
            Return ObsSets.Count
        End If
    End Function

    'Return the number of fainter than obs in all obs sets
    Public Function NbrFainterThanObs() As Long
        Dim Sum As Long

        For Each ObsSet As ObsSet In ObsSets
            If ObsSet.Description.Contains("Target star") Then
                Sum += ObsSet.NbrFainterThanObs
            End If
        Next
        Return Sum
    End Function

    'Return the number of visible obs in all obs sets
    Public Function NbrVisibleObs(xmin As Double, xmax As Double, ymin As Double, ymax As Double) As Long
        Dim Sum As Long

        For Each ObsSet As ObsSet In ObsSets
            If ObsSet.Description.Contains("Target star") Then
                Sum += ObsSet.NbrVisibleObs(xmin, xmax, ymin, ymax)
            End If
        Next
        Return Sum
    End Function

    'Return the number of visible active obs in all obs sets
    Public Function NbrVisibleActiveObs(xmin As Double, xmax As Double, ymin As Double, ymax As Double) As Long
        Dim Sum As Long

        For Each ObsSet As ObsSet In ObsSets
            If ObsSet.Description.Contains("Target star") Then
                Sum += ObsSet.NbrVisibleActiveObs(xmin, xmax, ymin, ymax)
            End If
        Next
        Return Sum
    End Function

    Public Function NbrVisibleFainterThanObs(xmin As Double, xmax As Double, ymin As Double, ymax As Double) As Long
        Dim Sum As Long

        For Each ObsSet As ObsSet In ObsSets
            If ObsSet.Description.Contains("Target star") Then
                Sum += ObsSet.NbrVisibleFainterThanObs(xmin, xmax, ymin, ymax)
            End If
        Next
        Return Sum
    End Function

    'Zoom a certain area
    Public Sub ZoomArea(JDstart As Double, JDend As Double, MagStart As Double, MagEnd As Double)

        Dim XDiff As Double
        Dim YDiff As Double

        Try
            If Math.Abs(JDstart - JDend) < 0.0001 OrElse Math.Abs(MagStart - MagEnd) < 0.0001 Then Exit Sub

            XDiff = Math.Abs(XAxisMinOvershootValue - XAxisMaxOvershootValue)
            If Math.Abs(JDstart - JDend) > 10 * XDiff Then Exit Sub


            YDiff = Math.Abs(YAxisMinOvershootValue - YAxisMaxOvershootValue)
            If Math.Abs(MagStart - MagEnd) > 50 * YDiff Then Exit Sub

            ' Min and Max order the corners, so a drag from right to left gives the same area as
            ' left to right.
            XAxisMinZoomValue = Min(JDstart, JDend)
            XAxisMaxZoomValue = Max(JDstart, JDend)
            YAxisMinZoomValue = Min(MagStart, MagEnd)
            YAxisMaxZoomValue = Max(MagStart, MagEnd)

        Catch ex As Exception
        End Try
    End Sub

    'Reset to the default zoom area
    Public Sub ResetZoomArea()

        Try

            ' Copying the overshoot bounds and clearing ZoomMode makes every accessor return the
            ' full padded range again.
            XAxisMinZoomValue = XAxisMinOvershootValue
            XAxisMaxZoomValue = XAxisMaxOvershootValue
            YAxisMinZoomValue = YAxisMinOvershootValue
            YAxisMaxZoomValue = YAxisMaxOvershootValue

            ZoomMode = False
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Pads the data extremes by a tenth of their span. For JD 100 to 110 the X range becomes 99 to
    ''' 111. A zero span gets a fixed 0.1 margin instead: a single point at JD 100 and magnitude
    ''' 12.3 yields X from 99.9 to 100.1 and Y from 12.2 to 12.4, so the plot never has an empty
    ''' range.
    ''' </summary>
    Public Sub RecalcAxesMinMaxValues()
        Try
            XAxisMinOvershootValue = FindXAxisMinOvershootValue()
            XAxisMaxOvershootValue = FindXAxisMaxOvershootValue()
            YAxisMinOvershootValue = FindYAxisMinOvershootValue()
            YAxisMaxOvershootValue = FindYAxisMaxOvershootValue()

            If XAxisMinOvershootValue = XAxisMaxOvershootValue Then
                XAxisMinOvershootValue -= 0.1
                XAxisMaxOvershootValue += 0.1
            End If

            If YAxisMinOvershootValue = YAxisMaxOvershootValue Then
                YAxisMinOvershootValue -= 0.1
                YAxisMaxOvershootValue += 0.1
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' In zoom mode the zoom bound is used unless it is still below the negative starting sentinel,
    ''' meaning never set, in which case the overshoot bound is used. Outside zoom mode the
    ''' overshoot bound is used unless it holds that sentinel.
    ''' </summary>
    Public Function GetXAxisMaxOvershootValue() As Double
        Try
            If ZoomMode Then
                If XAxisMaxZoomValue < -99.99 * (10.0R ^ 100.0R) Then
                    Return XAxisMaxOvershootValue
                Else
                    Return XAxisMaxZoomValue
                End If
            Else
                If XAxisMaxOvershootValue < -99.99 * (10.0R ^ 100.0R) Then
                    Return XAxisMaxZoomValue
                Else
                    Return XAxisMaxOvershootValue
                End If
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Mirror of the upper X accessor: a bound above the positive starting sentinel counts as unset
    ''' and the other pair's value is returned.
    ''' </summary>
    Public Function GetXAxisMinOvershootValue() As Double
        Try
            If ZoomMode Then
                If XAxisMinZoomValue > 99.99 * (10.0R ^ 100.0R) Then
                    Return XAxisMinOvershootValue
                Else
                    Return XAxisMinZoomValue
                End If
            Else
                If XAxisMinOvershootValue > 99.99 * (10.0R ^ 100.0R) Then
                    Return XAxisMinZoomValue
                Else
                    Return XAxisMinOvershootValue
                End If
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' In zoom mode a zoom value below the negative sentinel falls back to the overshoot value.
    ''' Outside zoom mode the overshoot value is returned unless it exceeds the positive sentinel.
    ''' </summary>
    Public Function GetYAxisMaxOvershootValue() As Double
        Try
            If ZoomMode Then
                If YAxisMaxZoomValue < -99.99 * (10.0R ^ 100.0R) Then
                    Return YAxisMaxOvershootValue
                Else
                    Return YAxisMaxZoomValue
                End If
            Else
                If YAxisMaxOvershootValue > 99.99 * (10.0R ^ 100.0R) Then
                    Return YAxisMaxZoomValue
                Else
                    Return YAxisMaxOvershootValue
                End If
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Lower magnitude bound: a zoom value above the positive sentinel falls back to the overshoot
    ''' value. Outside zoom mode a value below the negative sentinel falls back to the zoom value.
    ''' </summary>
    Public Function GetYAxisMinOvershootValue() As Double
        Try
            If ZoomMode Then
                If YAxisMinZoomValue > 99.99 * (10.0R ^ 100.0R) Then
                    Return YAxisMinOvershootValue
                Else
                    Return YAxisMinZoomValue
                End If
            Else
                If YAxisMinOvershootValue < -99.99 * (10.0R ^ 100.0R) Then
                    Return YAxisMinZoomValue
                Else
                    Return YAxisMinOvershootValue
                End If
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Computes the same value as JDMin and is kept private for the padding calculations.
    ''' </summary>
    Private Function FindXAxisMinValue() As Double
        Dim Temp As Double = 99.99 * 10 ^ 100

        Try
            For Each ObsSet As ObsSet In ObsSets
                If ObsSet.Description.Contains("Target star") Then
                    If ObsSet.MinJD < Temp Then Temp = ObsSet.MinJD
                End If
            Next
            Return Temp
        Catch ex As Exception
        End Try
    End Function

    Private Function FindXAxisMaxValue() As Double
        Dim Temp As Double = -99.99 * 10 ^ 100

        Try
            For Each ObsSet As ObsSet In ObsSets
                If ObsSet.Description.Contains("Target star") Then
                    If ObsSet.MaxJD > Temp Then Temp = ObsSet.MaxJD
                End If
            Next
            Return Temp
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Starts at 0, so the returned maximum is never below 0 even when all magnitudes are negative.
    ''' </summary>
    Private Function FindYAxisMaxValue() As Double
        Dim Temp As Double = 0

        Try
            For Each ObsSet As ObsSet In ObsSets
                If ObsSet.MaxMag > Temp Then Temp = ObsSet.MaxMag

            Next
            Return Temp
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Starts at 30, so the returned minimum is never above 30; every set, not just target sets,
    ''' takes part.
    ''' </summary>
    Private Function FindYAxisMinValue() As Double
        Dim Temp As Double = 30

        Try
            For Each ObsSet As ObsSet In ObsSets
                If ObsSet.MinMag < Temp Then Temp = ObsSet.MinMag
            Next
            Return Temp
        Catch ex As Exception
        End Try
    End Function

    Private Function FindXAxisMinOvershootValue() As Double
        Dim XAxisMin As Double
        Dim XAxisMax As Double

        Try
            XAxisMin = FindXAxisMinValue()
            XAxisMax = FindXAxisMaxValue()

            ' Padding equals one tenth of the data span, applied below the lowest JD.
            Return XAxisMin - ((XAxisMax - XAxisMin) / 10)

        Catch ex As Exception
        End Try
    End Function

    Private Function FindXAxisMaxOvershootValue() As Double
        Dim XAxisMin As Double
        Dim XAxisMax As Double

        Try
            XAxisMin = FindXAxisMinValue()
            XAxisMax = FindXAxisMaxValue()

            Return XAxisMax + ((XAxisMax - XAxisMin) / 10)

        Catch ex As Exception
        End Try
    End Function

    Private Function FindYAxisMinOvershootValue() As Double
        Dim YAxisMin As Double
        Dim YAxisMax As Double

        Try
            YAxisMin = FindYAxisMinValue()
            YAxisMax = FindYAxisMaxValue()

            ' Same one-tenth padding on the magnitude axis, taken from all sets.
            Return YAxisMin - ((YAxisMax - YAxisMin) / 10)

        Catch ex As Exception
        End Try
    End Function

    Private Function FindYAxisMaxOvershootValue() As Double
        Dim YAxisMin As Double
        Dim YAxisMax As Double

        Try
            YAxisMin = FindYAxisMinValue()
            YAxisMax = FindYAxisMaxValue()

            Return YAxisMax + ((YAxisMax - YAxisMin) / 10)

        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Draws every set in registration order, so sets registered later paint over earlier ones
    ''' where points overlap.
    ''' </summary>
    Public Sub DrawObsSetsOnForm(TheForm As ObsWindowForm)
        Try
            For Each ObsSet As ObsSet In ObsSets
                ObsSet.DrawOnForm(TheForm)
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Applies saved look-and-feel defaults from ObsWinDefaults.xml in the documents folder, which
    ''' SaveAsDefault writes. On Error Resume Next means a missing file or attribute silently skips
    ''' only that assignment. Strings are converted implicitly to Boolean or number, so the values
    ''' must be written in a form those conversions accept.
    ''' </summary>
    Public Sub LoadDefault()
        On Error Resume Next

        WaitCursor(True)

        My.Forms.PhotoRT.LayoutFileReader2.LoadConnect(My.Forms.PhotoRT.DocumentsFolder & "\ObsWinDefaults.xml")

        My.Forms.PhotoRT.LayoutFileReader2.LoadElement("Settings")

        ObsWinForm.BackColor = My.Forms.PhotoRT.CM.ColorFromString(My.Forms.PhotoRT.LayoutFileReader2.LoadAttribute("WindowBackColor"))
        ' The chart takes the window's colour so no border of a different colour shows around it.
        ObsWinForm.Chart1.BackColor = ObsWinForm.BackColor

        ObsWinForm.TitleLabel.Visible = My.Forms.PhotoRT.LayoutFileReader2.LoadAttribute("TitleLabelVisible")
        ObsWinForm.TitleLabel.Font = FontFromString(My.Forms.PhotoRT.LayoutFileReader2.LoadAttribute("TitleLabelFont"))
        ObsWinForm.TitleLabel.ForeColor = My.Forms.PhotoRT.CM.ColorFromString(My.Forms.PhotoRT.LayoutFileReader2.LoadAttribute("TitleLabelColor"))

        ObsWinForm.XAxisTitleLabel.Visible = My.Forms.PhotoRT.LayoutFileReader2.LoadAttribute("XAxisTitleLabelVisible")
        ObsWinForm.XAxisTitleLabel.Font = FontFromString(My.Forms.PhotoRT.LayoutFileReader2.LoadAttribute("XAxisTitleLabelFont"))
        ObsWinForm.XAxisTitleLabel.ForeColor = My.Forms.PhotoRT.CM.ColorFromString(My.Forms.PhotoRT.LayoutFileReader2.LoadAttribute("XAxisTitleLabelColor"))

        ObsWinForm.YAxisTitleLabel.Visible = My.Forms.PhotoRT.LayoutFileReader2.LoadAttribute("YAxisTitleLabelVisible")
        ObsWinForm.YAxisTitleLabel.Font = FontFromString(My.Forms.PhotoRT.LayoutFileReader2.LoadAttribute("YAxisTitleLabelFont"))
        ObsWinForm.YAxisTitleLabel.ForeColor = My.Forms.PhotoRT.CM.ColorFromString(My.Forms.PhotoRT.LayoutFileReader2.LoadAttribute("YAxisTitleLabelColor"))

        ObsWinForm.MouseLabel.Visible = My.Forms.PhotoRT.LayoutFileReader2.LoadAttribute("MouseLabelVisible")
        ObsWinForm.MouseLabel.Font = FontFromString(My.Forms.PhotoRT.LayoutFileReader2.LoadAttribute("MouseLabelFont"))
        ObsWinForm.MouseLabelDefaultColor = My.Forms.PhotoRT.CM.ColorFromString(My.Forms.PhotoRT.LayoutFileReader2.LoadAttribute("MouseLabelColor"))

        ObsWinForm.ParentObsWin.ZoomMode = My.Forms.PhotoRT.LayoutFileReader2.LoadAttribute("ZoomMode")
        ObsWinForm.HideInactiveData = TrueFalseToTF(My.Forms.PhotoRT.LayoutFileReader2.LoadAttribute("HideInactiveData"))
        ObsWinForm.HideObsInfoCallOut = TrueFalseToTF(My.Forms.PhotoRT.LayoutFileReader2.LoadAttribute("HideObsInfoCallOut"))

        ' This only switches the tool strip on; a False default leaves its current visibility
        ' unchanged.
        If (My.Forms.PhotoRT.LayoutFileReader2.LoadAttribute("ToolStripVisibile")) Then ObsWinForm.ToolStrip1.Visible = True

        ObsWinForm.ReverseYAxis = My.Forms.PhotoRT.LayoutFileReader2.LoadAttribute("ReverseYAxis")

        ' Grid colour is stored by name, matching the GridColor.Name written by both save
        ' routines.
        ObsWinForm.GridColor = Color.FromName(My.Forms.PhotoRT.LayoutFileReader2.LoadAttribute("GridColor"))
        ObsWinForm.GridLengthXAxis = My.Forms.PhotoRT.LayoutFileReader2.LoadAttribute("GridLengthXAxis")
        ObsWinForm.GridLengthYAxis = My.Forms.PhotoRT.LayoutFileReader2.LoadAttribute("GridLengthYAxis")
        ObsWinForm.GridLineWidth = My.Forms.PhotoRT.LayoutFileReader2.LoadAttribute("GridLineWidth")
        ObsWinForm.GridLineStyle = LineStyleComboBox_DashStyleFromIndex(My.Forms.PhotoRT.LayoutFileReader2.LoadAttribute("GridLineStyle"))

        My.Forms.PhotoRT.LayoutFileReader2.LoadDisconnect()

        WaitCursor(False)

    End Sub

    ''' <summary>
    ''' Linear search over the registered keys; with Option Compare Text, keys differing only in
    ''' letter case count as equal.
    ''' </summary>
    Private Function KeyIsUnique(TheKey As String) As Boolean
        For Each ObsSet As ObsSet In Me.ObsSets
            If ObsSet.Key = TheKey Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Writes this window as element "ObsWin_" plus the id, then its target sets inside it, then
    ''' clears the dirty flag. The thread culture is switched to en-US first so numbers are written
    ''' with a dot decimal separator, and it stays switched after return. Many attributes are
    ''' written with fixed values so the layout file carries the full attribute set for this
    ''' light-curve kind, marked by IsLPReportLightCurve = True.
    ''' </summary>
    Public Sub SaveLayout(NewWinID As Int16)
        WaitCursor(True)

        System.Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.CreateSpecificCulture("en-US")

        ' From here on a failing attribute write is skipped and the rest of the layout is still
        ' written.
        On Error Resume Next

        ObsWinForm.LayoutFileWriter.SaveElement("ObsWin_" & NewWinID)

        ObsWinForm.LayoutFileWriter.SaveAttribute("WinID", NewWinID)
        ObsWinForm.LayoutFileWriter.SaveAttribute("CreationDateJD", JDNow)
        ObsWinForm.LayoutFileWriter.SaveAttribute("ParentObsWinCreationDateJD", 0)
        ObsWinForm.LayoutFileWriter.SaveAttribute("Top", ObsWinForm.Location.Y)
        ObsWinForm.LayoutFileWriter.SaveAttribute("Left", ObsWinForm.Location.X)
        ' Size goes through InvSX and InvSY, while position is written as read from the form.
        ObsWinForm.LayoutFileWriter.SaveAttribute("Width", InvSX(ObsWinForm.Size.Width))
        ObsWinForm.LayoutFileWriter.SaveAttribute("Height", InvSY(ObsWinForm.Size.Height))
        ObsWinForm.LayoutFileWriter.SaveAttribute("WindowState", ObsWinForm.WindowState)
        ObsWinForm.LayoutFileWriter.SaveAttribute("WindowBackColor", My.Forms.PhotoRT.CM.ColorToString(ObsWinForm.BackColor))
        ObsWinForm.LayoutFileWriter.SaveAttribute("TitleLabelText", ObsWinForm.TitleLabel.Text)
        ObsWinForm.LayoutFileWriter.SaveAttribute("TitleLabelVisible", ObsWinForm.TitleLabel.Visible)
        ObsWinForm.LayoutFileWriter.SaveAttribute("TitleLabelFont", FontToString(ObsWinForm.TitleLabel.Font))
        ObsWinForm.LayoutFileWriter.SaveAttribute("TitleLabelColor", My.Forms.PhotoRT.CM.ColorToString(ObsWinForm.TitleLabel.ForeColor))

        ObsWinForm.LayoutFileWriter.SaveAttribute("XAxisTitleLabelPrefix", ObsWinForm.XAxisTitleLabelPrefix)
        ObsWinForm.LayoutFileWriter.SaveAttribute("XAxisTitleLabelFont", FontToString(ObsWinForm.XAxisTitleLabel.Font))
        ObsWinForm.LayoutFileWriter.SaveAttribute("XAxisTitleLabelColor", My.Forms.PhotoRT.CM.ColorToString(ObsWinForm.XAxisTitleLabel.ForeColor))
        ObsWinForm.LayoutFileWriter.SaveAttribute("YAxisTitleLabelPrefix", ObsWinForm.YAxisTitleLabelPrefix)
        ObsWinForm.LayoutFileWriter.SaveAttribute("YAxisTitleLabelFont", FontToString(ObsWinForm.YAxisTitleLabel.Font))
        ObsWinForm.LayoutFileWriter.SaveAttribute("YAxisTitleLabelColor", My.Forms.PhotoRT.CM.ColorToString(ObsWinForm.YAxisTitleLabel.ForeColor))

        ObsWinForm.LayoutFileWriter.SaveAttribute("MouseLabelFont", FontToString(ObsWinForm.MouseLabel.Font))
        ObsWinForm.LayoutFileWriter.SaveAttribute("MouseLabelColor", My.Forms.PhotoRT.CM.ColorToString(ObsWinForm.MouseLabelDefaultColor))

        ObsWinForm.LayoutFileWriter.SaveAttribute("ZoomMode", ZoomMode)
        ObsWinForm.LayoutFileWriter.SaveAttribute("HideInactiveData", ObsWinForm.HideInactiveData)
        ObsWinForm.LayoutFileWriter.SaveAttribute("HideObsInfoCallOut", ObsWinForm.HideObsInfoCallOut)
        ObsWinForm.LayoutFileWriter.SaveAttribute("ToolStripVisibile", ObsWinForm.ToolStrip1.Visible)
        ObsWinForm.LayoutFileWriter.SaveAttribute("ReverseYAxis", ObsWinForm.ReverseYAxis)

        ObsWinForm.LayoutFileWriter.SaveAttribute("XAxisMinOvershootValue", XAxisMinOvershootValue)
        ObsWinForm.LayoutFileWriter.SaveAttribute("XAxisMaxOvershootValue", XAxisMaxOvershootValue)
        ObsWinForm.LayoutFileWriter.SaveAttribute("YAxisMinOvershootValue", YAxisMinOvershootValue)
        ObsWinForm.LayoutFileWriter.SaveAttribute("YAxisMaxOvershootValue", YAxisMaxOvershootValue)
        ObsWinForm.LayoutFileWriter.SaveAttribute("XAxisMinZoomValue", XAxisMinZoomValue)
        ObsWinForm.LayoutFileWriter.SaveAttribute("XAxisMaxZoomValue", XAxisMaxZoomValue)
        ObsWinForm.LayoutFileWriter.SaveAttribute("YAxisMinZoomValue", YAxisMinZoomValue)
        ObsWinForm.LayoutFileWriter.SaveAttribute("YAxisMaxZoomValue", YAxisMaxZoomValue)

        ObsWinForm.LayoutFileWriter.SaveAttribute("GrayScaleObs", False)
        ObsWinForm.LayoutFileWriter.SaveAttribute("ScrollButtonsVisible", False)

        ObsWinForm.LayoutFileWriter.SaveAttribute("IsAAVSOLightCurve", False)
        ObsWinForm.LayoutFileWriter.SaveAttribute("IsASASSNLightCurve", False)
        ObsWinForm.LayoutFileWriter.SaveAttribute("IsAIP4Win2LightCurve", False)
        ObsWinForm.LayoutFileWriter.SaveAttribute("IsAAVSOeffLightCurve", False)
        ObsWinForm.LayoutFileWriter.SaveAttribute("IsLPReportLightCurve", True)
        ObsWinForm.LayoutFileWriter.SaveAttribute("IsDASCHLightCurve", False)
        ObsWinForm.LayoutFileWriter.SaveAttribute("IsGaiaAlertsLightCurve", False)

        ObsWinForm.LayoutFileWriter.SaveAttribute("DASCH_AFLAGS_Filter", "")
        ObsWinForm.LayoutFileWriter.SaveAttribute("DASCH_QFLAGS_Filter", "")

        ObsWinForm.LayoutFileWriter.SaveAttribute("LeftMarginCursorVisible", False)
        ObsWinForm.LayoutFileWriter.SaveAttribute("RightMarginCursorVisible", False)
        ObsWinForm.LayoutFileWriter.SaveAttribute("LeftMarginCursorJD", -1)
        ObsWinForm.LayoutFileWriter.SaveAttribute("RightMarginCursorJD", -1)
        ObsWinForm.LayoutFileWriter.SaveAttribute("ExtremumCursorVisible", False)
        ObsWinForm.LayoutFileWriter.SaveAttribute("ExtremumCursorJD", -1)
        ObsWinForm.LayoutFileWriter.SaveAttribute("ExtremumCursorJDErr", -1)
        ObsWinForm.LayoutFileWriter.SaveAttribute("GridColor", ObsWinForm.GridColor.Name)
        ObsWinForm.LayoutFileWriter.SaveAttribute("GridLengthXAxis", ObsWinForm.GridLengthXAxis)
        ObsWinForm.LayoutFileWriter.SaveAttribute("GridLengthYAxis", ObsWinForm.GridLengthYAxis)
        ObsWinForm.LayoutFileWriter.SaveAttribute("GridLineWidth", ObsWinForm.GridLineWidth)
        ObsWinForm.LayoutFileWriter.SaveAttribute("GridLineStyle", LineStyleComboBox_IndexFromDashStyle(ObsWinForm.GridLineStyle))

        ObsWinForm.LayoutFileWriter.SaveAttribute("MarginCursorColor", "Lime")
        ObsWinForm.LayoutFileWriter.SaveAttribute("MarginCursorLineWidth", 2)
        ObsWinForm.LayoutFileWriter.SaveAttribute("MarginCursorLineStyle", System.Drawing.Drawing2D.DashStyle.Dot)

        ObsWinForm.LayoutFileWriter.SaveAttribute("ExtremumColor", "Red")
        ObsWinForm.LayoutFileWriter.SaveAttribute("ExtremumLineWidth", 2)
        ObsWinForm.LayoutFileWriter.SaveAttribute("ExtremumLineStyle", System.Drawing.Drawing2D.DashStyle.Dot)

        ObsWinForm.LayoutFileWriter.SaveAttribute("TrendlineColor", "Blue")
        ObsWinForm.LayoutFileWriter.SaveAttribute("TrendlineLineWidth", 2)
        ObsWinForm.LayoutFileWriter.SaveAttribute("TrendlineLineStyle", System.Drawing.Drawing2D.DashStyle.Solid)

        ObsWinForm.LayoutFileWriter.SaveAttribute("ModelFunctionColor", "Gray")
        ObsWinForm.LayoutFileWriter.SaveAttribute("ModelFunctionLineWidth", 2)
        ObsWinForm.LayoutFileWriter.SaveAttribute("ModelFunctionLineStyle", System.Drawing.Drawing2D.DashStyle.Dot)

        ObsWinForm.LayoutFileWriter.SaveAttribute("ResidualsColor", "Fuchsia")
        ObsWinForm.LayoutFileWriter.SaveAttribute("ResidualsLineWidth", 2)

        ObsWinForm.LayoutFileWriter.SaveAttribute("StickyNoteKey", "")

        ' Called while the window element is still open, so the sets are nested inside it;
        ' StopElement closes the element afterwards.
        SaveObsSets(NewWinID)

        WaitCursor(False)

        WaitCursor(False)

        Me.ContentsChanged = False
        ObsWinForm.LayoutFileWriter.StopElement()
    End Sub

    ''' <summary>
    ''' Writes only target star sets that hold observations, in the fixed order CV, U, B, V, R, I.
    ''' They are counted first so NbrObsSets precedes the sets, then numbered from 1. Example: only
    ''' B and V filled gives NbrObsSets 2, B saved as 1 and V as 2. Check, reference and comparison
    ''' sets are not written.
    ''' </summary>
    Private Sub SaveObsSets(ObsWinID As Integer)

        Dim ObsSetsCounter As Int16

        Try

            ObsWinForm.LayoutFileWriter.SaveElement("ObsSets_" & ObsWinID)
            'No idea how many ObsSets, so we count...
            If IsSomething(TargetStarObsSetCV.obs) Then ObsSetsCounter += 1
            If IsSomething(TargetStarObsSetU.obs) Then ObsSetsCounter += 1
            If IsSomething(TargetStarObsSetB.obs) Then ObsSetsCounter += 1
            If IsSomething(TargetStarObsSetV.obs) Then ObsSetsCounter += 1
            If IsSomething(TargetStarObsSetR.obs) Then ObsSetsCounter += 1
            If IsSomething(TargetStarObsSetI.obs) Then ObsSetsCounter += 1

            ObsWinForm.LayoutFileWriter.SaveAttribute("NbrObsSets", ObsSetsCounter.ToString)

            WaitCursor(True)
            ObsSetsCounter = 0
            ' In a single-line If, both statements after the colon belong to the condition, so the
            ' counter and the save stay together.
            If IsSomething(TargetStarObsSetCV.obs) Then ObsSetsCounter += 1 : TargetStarObsSetCV.SaveToLayoutFile(ObsSetsCounter, ObsWinID)
            If IsSomething(TargetStarObsSetU.obs) Then ObsSetsCounter += 1 : TargetStarObsSetU.SaveToLayoutFile(ObsSetsCounter, ObsWinID)
            If IsSomething(TargetStarObsSetB.obs) Then ObsSetsCounter += 1 : TargetStarObsSetB.SaveToLayoutFile(ObsSetsCounter, ObsWinID)
            If IsSomething(TargetStarObsSetV.obs) Then ObsSetsCounter += 1 : TargetStarObsSetV.SaveToLayoutFile(ObsSetsCounter, ObsWinID)
            If IsSomething(TargetStarObsSetR.obs) Then ObsSetsCounter += 1 : TargetStarObsSetR.SaveToLayoutFile(ObsSetsCounter, ObsWinID)
            If IsSomething(TargetStarObsSetI.obs) Then ObsSetsCounter += 1 : TargetStarObsSetI.SaveToLayoutFile(ObsSetsCounter, ObsWinID)

            ObsWinForm.LayoutFileWriter.StopElement()

            WaitCursor(False)
        Catch ex As Exception
            WaitCursor(False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes only the look-and-feel subset that LoadDefault reads back, to ObsWinDefaults.xml in
    ''' the documents folder. No window geometry, data or zoom bounds are included. On Error Resume
    ''' Next lets the remaining attributes still be written if one fails.
    ''' </summary>
    Public Sub SaveAsDefault()
        On Error Resume Next

        ObsWinForm.LayoutFileWriter.Initialize(My.Forms.PhotoRT.DocumentsFolder & "\ObsWinDefaults.xml")
        ObsWinForm.LayoutFileWriter.SaveConnect()

        ObsWinForm.LayoutFileWriter.SaveAttribute("WindowBackColor", My.Forms.PhotoRT.CM.ColorToString(ObsWinForm.BackColor))
        ObsWinForm.LayoutFileWriter.SaveAttribute("TitleLabelVisible", ObsWinForm.TitleLabel.Visible)
        ObsWinForm.LayoutFileWriter.SaveAttribute("TitleLabelFont", FontToString(ObsWinForm.TitleLabel.Font))
        ObsWinForm.LayoutFileWriter.SaveAttribute("TitleLabelColor", My.Forms.PhotoRT.CM.ColorToString(ObsWinForm.TitleLabel.ForeColor))
        ObsWinForm.LayoutFileWriter.SaveAttribute("XAxisTitleLabelVisible", ObsWinForm.XAxisTitleLabel.Visible)
        ObsWinForm.LayoutFileWriter.SaveAttribute("XAxisTitleLabelFont", FontToString(ObsWinForm.XAxisTitleLabel.Font))
        ObsWinForm.LayoutFileWriter.SaveAttribute("XAxisTitleLabelColor", My.Forms.PhotoRT.CM.ColorToString(ObsWinForm.XAxisTitleLabel.ForeColor))
        ObsWinForm.LayoutFileWriter.SaveAttribute("YAxisTitleLabelVisible", ObsWinForm.YAxisTitleLabel.Visible)
        ObsWinForm.LayoutFileWriter.SaveAttribute("YAxisTitleLabelFont", FontToString(ObsWinForm.YAxisTitleLabel.Font))
        ObsWinForm.LayoutFileWriter.SaveAttribute("YAxisTitleLabelColor", My.Forms.PhotoRT.CM.ColorToString(ObsWinForm.YAxisTitleLabel.ForeColor))
        ObsWinForm.LayoutFileWriter.SaveAttribute("MouseLabelVisible", ObsWinForm.MouseLabel.Visible)
        ObsWinForm.LayoutFileWriter.SaveAttribute("MouseLabelFont", FontToString(ObsWinForm.MouseLabel.Font))
        ObsWinForm.LayoutFileWriter.SaveAttribute("MouseLabelColor", My.Forms.PhotoRT.CM.ColorToString(ObsWinForm.MouseLabelDefaultColor))

        ' ZoomMode is read through the form's ParentObsWin link, the same path LoadDefault uses to
        ' restore it.
        ObsWinForm.LayoutFileWriter.SaveAttribute("ZoomMode", ObsWinForm.ParentObsWin.ZoomMode)
        ObsWinForm.LayoutFileWriter.SaveAttribute("HideInactiveData", ObsWinForm.HideInactiveData)
        ObsWinForm.LayoutFileWriter.SaveAttribute("HideObsInfoCallOut", ObsWinForm.HideObsInfoCallOut)
        ObsWinForm.LayoutFileWriter.SaveAttribute("ToolStripVisibile", ObsWinForm.ToolStrip1.Visible)
        ObsWinForm.LayoutFileWriter.SaveAttribute("ReverseYAxis", ObsWinForm.ReverseYAxis)
        ObsWinForm.LayoutFileWriter.SaveAttribute("GridColor", ObsWinForm.GridColor.Name)
        ObsWinForm.LayoutFileWriter.SaveAttribute("GridLengthXAxis", ObsWinForm.GridLengthXAxis)
        ObsWinForm.LayoutFileWriter.SaveAttribute("GridLengthYAxis", ObsWinForm.GridLengthYAxis)
        ObsWinForm.LayoutFileWriter.SaveAttribute("GridLineWidth", ObsWinForm.GridLineWidth)
        ObsWinForm.LayoutFileWriter.SaveAttribute("GridLineStyle", LineStyleComboBox_IndexFromDashStyle(ObsWinForm.GridLineStyle))

        ObsWinForm.LayoutFileWriter.SaveDisconnect()
    End Sub

End Class
