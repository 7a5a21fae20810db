Public Class ObsSet
    Implements ICloneable

    ''' <summary>
    ''' the key is one of 3 things:
    '''
    ''' 1. for files with the J.D. header file: "P" + TheObs object number in list of files (A00001 for the 1st object file in the list, A00002 for the 2nd obejct in the filelist, and so on and so forth)
    ''' 2. for files without J.D. header file (cal2.txt, uband.txt, etc.): "U" + TheObs object number in list of files (A00001 for the 1st object file in the list, A00002 for the 2nd obejct in the filelist, and so on and so forth)
    ''' 3. remote tcvs observations from the AAVSO
    ''' </summary>
    ''' <remarks></remarks>
    Public Key As String

    ''' <summary>
    ''' name of the star, irrespective of possibly different name spellings from different observations
    ''' </summary>
    ''' <remarks></remarks>
    Public StarName As String

    Public ParentObsWin As ObsWindow

    Public Description As String

    Public Observer As String

    Public HeliocentricCorrected As Boolean

    Public MagErrorColor As Color
    Public MagErrorVisible As Boolean = True


    Public MarkerColor As Color
    Public MarkerSize As Integer


    ''' <summary>
    ''' array containing all observations of the dataset
    ''' </summary>
    ''' <remarks></remarks>
    Public obs() As Observation

    ''' <summary>
    ''' Observation is a Structure, so obs(i) passed to a method or returned is a copy. Only writes
    ''' through obs(i) itself, as in ToggleActive, change the stored measurement.
    ''' </summary>
    Public Structure Observation

        ''' <summary>
        ''' the Julian Date of the measurement
        ''' </summary>
        Public jd As Double
        ''' <summary>
        ''' the magnitude (brightness) of the measurement
        ''' </summary>
        Public mag As Double
        ''' <summary>
        ''' The magnitude error of the measurement.
        ''' </summary>
        ''' <remarks></remarks>
        Public mag_error As Double

        ''' <summary>
        ''' shows, if the given point is beyond the minimal JD difference from the selected frame ("active").
        ''' Frames that aren't active aren't considered in calculations and plots.
        ''' </summary>    
        Public Active As Boolean


        ''' <summary>
        ''' if TRUE, the observation was marked by the user as "too faint to be visible"
        ''' </summary>        
        Public FainterThan As Boolean


        ''' <summary>
        ''' the Filter under which the observation was made
        ''' </summary>    
        Public Filter As String

        ''' <summary>
        ''' the Key of the obs set the measurement belongs to
        ''' </summary>
        Public ObsSetKey As String

        ''' <summary>
        ''' the observer (initials) who made the observation
        ''' </summary>
        Public ObsCode As String


        ''' <summary>
        ''' the path to the FITS image file the measurement was taken from
        ''' </summary>    
        Public FitsFilePath As String

    End Structure

    ''' <summary>
    ''' returns, if the given observation is "active", which is the case, if it is not beyond the defined JD difference from the last selected frame
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ObsIsActive(obs As Observation) As Boolean
        Return Regular_ObsIsActive(obs)
    End Function


    Public Function ObsIsVisible(obs As Observation, xmin As Double, xmax As Double, ymin As Double, ymax As Double) As Boolean
        Return Regular_ObsIsVisible(obs, xmin, xmax, ymin, ymax)

    End Function

    ''' <summary>
    ''' returns, if the given observation is marked as "fainter than"
    ''' </summary>
    ''' <param name="obs"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ObsIsFainterThan(obs As Observation) As Boolean
        Return Regular_ObsIsFainterThan(obs)
    End Function


    ''' <summary>
    ''' These are "no value yet" markers: MinJD starts above any real JD and MaxJD below, so the
    ''' first AdaptMinMaxJD call sets both. On an empty set MinJD stays greater than MaxJD.
    ''' </summary>
    Public MinJD As Double = 9.99E+101
    Public MaxJD As Double = -9.99E+101

    Private Function Regular_ObsIsFainterThan(obs As Observation) As Boolean
        Return obs.FainterThan
    End Function

    Private Function Regular_ObsIsVisible(obs As Observation, xmin As Double, xmax As Double, ymin As Double, ymax As Double) As Boolean
        ' With HideInactiveData off, inactive obs inside the rectangle still count as visible.
        If Me.ParentObsWin.ObsWinForm.HideInactiveData AndAlso Not obs.Active Then Return False
        Return IsInRectangle(obs.jd, obs.mag, xmin, xmax, ymin, ymax)
    End Function

    Private Function Regular_ObsIsActive(obs As Observation) As Boolean
        Return obs.Active
    End Function

    Public Function ObsIsActiveNotFainterThan(obs As Observation) As Boolean
        Return Regular_ObsIsActiveNotFainterThan(obs)
    End Function
    Private Function Regular_ObsIsActiveNotFainterThan(obs As Observation) As Boolean
        ' Both conditions must hold: an active fainter-than observation is excluded.
        Return Not obs.FainterThan AndAlso obs.Active
    End Function

    ''' <summary>
    ''' Returns the number of ACTIVE obs of the ObsSet
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function NbrActiveObs() As Int64
        Dim Result As Int64 = 0L
        For i As Int64 = 0L To NbrObs() - 1L
            If ObsIsActive(obs(i)) Then Result += 1L
        Next
        Return Result
    End Function
    ''' <summary>
    ''' Returns the number of FAINTER THAN obs of the ObsSet
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function NbrFainterThanObs() As Int64
        Dim Result As Int64 = 0L
        For i As Int64 = 0L To NbrObs() - 1L
            If ObsIsFainterThan(obs(i)) Then Result += 1L
        Next
        Return Result
    End Function
    ''' <summary>
    ''' returns the number of observations that are inside the borders of the given observation window
    ''' </summary>
    ''' <param name="xmin"></param>
    ''' <param name="xmax"></param>
    ''' <param name="ymin"></param>
    ''' <param name="ymax"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function NbrVisibleObs(xmin As Double, xmax As Double, ymin As Double, ymax As Double) As Int64
        Try
            Dim Result As Int64
            For i As Int64 = 0L To NbrObs() - 1L
                If ObsIsVisible(obs(i), xmin, xmax, ymin, ymax) Then Result = Result + 1L
            Next
            Return Result
        Catch ex As Exception
            ' Any exception, for example a missing ParentObsWin or ObsWinForm, gives a count of 0.
            Return 0L
        End Try
    End Function

    ''' <summary>
    ''' returns the number of active observations that are inside the borders of the given observation window
    ''' </summary>
    ''' <param name="xmin"></param>
    ''' <param name="xmax"></param>
    ''' <param name="ymin"></param>
    ''' <param name="ymax"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function NbrVisibleActiveObs(xmin As Double, xmax As Double, ymin As Double, ymax As Double) As Int64
        Try
            Dim Result As Int64
            For i As Int64 = 0L To NbrObs() - 1L
                If ObsIsActive(obs(i)) AndAlso ObsIsVisible(obs(i), xmin, xmax, ymin, ymax) Then Result = Result + 1L
            Next
            Return Result
        Catch ex As Exception
            ' After the error is reported, the function ends without a Return and so yields 0.
            Base.PhoransothrowError(ex, False)
        End Try
    End Function
    ''' <summary>
    ''' returns the number of FAINTER THAN observations that are inside the borders of the given observation window
    ''' </summary>
    ''' <param name="xmin"></param>
    ''' <param name="xmax"></param>
    ''' <param name="ymin"></param>
    ''' <param name="ymax"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function NbrVisibleFainterThanObs(xmin As Double, xmax As Double, ymin As Double, ymax As Double) As Int64
        Try
            Dim Result As Int64
            For i As Int64 = 0L To NbrObs() - 1L
                If ObsIsFainterThan(obs(i)) AndAlso ObsIsVisible(obs(i), xmin, xmax, ymin, ymax) Then Result = Result + 1L
            Next
            Return Result
        Catch ex As Exception
            Base.PhoransothrowError(ex, False)
        End Try
    End Function


    ''' <summary>
    ''' returns the sum of magnitude, sum of magnitude*magnitude of all ACTIVE observations
    ''' </summary>
    ''' <param name="SumMag"></param>
    ''' <param name="SumMagSquare"></param>
    ''' <remarks></remarks>
    Public Sub SumMagSumMagSquare(ByRef SumMag As Double, ByRef SumMagSquare As Double)
        Try
            SumMag = 0.0
            SumMagSquare = 0.0
            For i As Int64 = 0L To NbrObs() - 1L
                ' Fainter-than obs are skipped even when active, so the matching count is active
                ' obs that are not fainter-than, not NbrActiveObs. For mags 10 and 12 this gives
                ' SumMag 22 and SumMagSquare 244.
                If ObsIsActiveNotFainterThan(obs(i)) Then
                    SumMag = SumMag + obs(i).mag
                    SumMagSquare = SumMagSquare + obs(i).mag ^ 2
                End If
            Next
        Catch ex As Exception
            Base.PhoransothrowError(ex, False)
        End Try
    End Sub


    ''' <summary>
    ''' returns the lowest JD value of all ACTIVE obs
    ''' </summary>
    ''' <returns>the JD</returns>
    ''' <remarks></remarks>
    Public Function JDActiveMin() As Double
        Try
            ' Only active obs that are not fainter-than are considered. With none, the marker
            ' 9.99E+101 is returned.
            Dim Result As Double = 9.99E+101
            For i As Int64 = 0L To NbrObs() - 1L
                If ObsIsActiveNotFainterThan(obs(i)) Then
                    Result = Min(Result, obs(i).jd)
                End If
            Next

            Return Result
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' returns the highest JD value of all ACTIVE obs
    ''' </summary>
    ''' <returns>the JD</returns>
    ''' <remarks></remarks>
    Public Function JDActiveMax() As Double
        Try
            Dim Result As Double = -9.99E+101
            For i As Int64 = 0L To NbrObs() - 1L
                If ObsIsActiveNotFainterThan(obs(i)) Then
                    Result = Max(Result, obs(i).jd)
                End If
            Next
            Return Result

        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' returns the lowest magnitude value of all obs
    ''' </summary>
    Public Function MinMag() As Double
        Try
            Dim Result As Double = 9.99E+101
            For i As Int64 = 0L To NbrObs() - 1L
                ' All obs count here, including inactive and fainter-than ones. An empty set
                ' returns 9.99E+101.
                If obs(i).mag < Result Then Result = obs(i).mag
            Next
            Return Result
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' returns the highest magnitude value of all obs
    ''' </summary>
    Public Function MaxMag() As Double
        Try
            Dim Result As Double = -9.99E+101
            For i As Int64 = 0L To NbrObs() - 1L
                If obs(i).mag > Result Then Result = obs(i).mag
            Next
            Return Result
        Catch ex As Exception
        End Try
    End Function


    ''' <summary>
    ''' updates the ObsSet.MinJD and ObsSet.MaxJD members.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ResetMinMaxJDMag()
        Try
            MinJD = 9.99E+101
            MaxJD = -9.99E+101

            For i As Int64 = 0L To NbrObs() - 1L
                AdaptMinMaxJD(obs(i).jd)
                AdaptMinMaxMag(obs(i).mag)
            Next
        Catch
        End Try
    End Sub

    Public Sub AdaptMinMaxJD(JDVal As Double)
        ' A value equal in size to the marker is ignored, so passing back the result of
        ' JDActiveMin or JDActiveMax on a set without usable obs does not widen the range.
        If Math.Abs(JDVal) = 9.99E+101 Then Return
        If JDVal < MinJD Then MinJD = JDVal
        If JDVal > MaxJD Then MaxJD = JDVal
    End Sub
    Public Sub AdaptMinMaxMag(MagVal As Double)
        If Math.Abs(MagVal) = 9.99E+101 Then Return
    End Sub

    ''' <summary>
    ''' deletes all observations from this obsset
    ''' </summary>    
    Public Sub DeleteObs()
        ' An empty array is left, so NbrObs reports 0.
        Me.obs = New Observation() {}
    End Sub

    Public Sub ToggleActive(JDstart As Double, JDend As Double, MagStart As Double, MagEnd As Double, Optional Override As Boolean = False, Optional OverrideToActive As Boolean = False)
        Try
            'this method makes active obs inactive and vice versa, but only those obs in the given rectangle

            Dim JDMin As Double = Min(JDstart, JDend)
            Dim JDmax As Double = Max(JDstart, JDend)
            Dim MagMin As Double = Min(MagStart, MagEnd)
            Dim MagMax As Double = Max(MagStart, MagEnd)

            For i As Int64 = 0L To NbrObs() - 1L
                If IsInRectangle(obs(i).jd, obs(i).mag, JDMin, JDmax, MagMin, MagMax) Then
                    ' With Override, every obs in the rectangle is set to OverrideToActive, so
                    ' repeating the call leaves the same result instead of flipping back.
                    If Override Then
                        obs(i).Active = OverrideToActive
                    Else
                        obs(i).Active = Not obs(i).Active
                    End If
                End If
            Next

        Catch
        End Try
    End Sub
    ''' <summary>
    ''' returns the number of observations the given observation set consists of
    ''' </summary>    
    Public Function NbrObs() As Int64
        Try
            ' UBound throws when obs is Nothing, and the Catch turns that into 0, so an unassigned
            ' array counts as an empty set.
            Return UBound(Me.obs) + 1L
        Catch
            Return 0L

        End Try
    End Function


    Public Function Clone() As Object Implements ICloneable.Clone
        ' MemberwiseClone makes a shallow copy, so the clone shares the same obs array with this
        ' set. Toggling Active or changing a measurement in one also changes it in the other.
        Return DirectCast(MemberwiseClone(), ObsSet)
    End Function

    ''' <summary>
    ''' checks, if the ObsSet fits in any way inside the boundaries of the given XAxisMin / XAxisMax values
    ''' </summary>
    ''' <param name="XAxisMin"></param>
    ''' <param name="XAxisMax"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ObsSetFitsInObsWinBoundaries(XAxisMin As Double, XAxisMax As Double) As Boolean
        ' This only tests whether either end of the active JD range falls inside the axis range. A
        ' set that starts before and ends after both axis limits gives False here, and that case
        ' is covered by ObsWinBoundariesFitInObsSet.
        Return InBetween(JDActiveMin, XAxisMin, XAxisMax, False) OrElse InBetween(JDActiveMax, XAxisMin, XAxisMax, False)
    End Function

    ''' <summary>
    ''' checks, if the given XAxisMin / XAxisMax values fit inside the ObsSet
    ''' </summary>
    ''' <param name="XAxisMin"></param>
    ''' <param name="XAxisMax"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ObsWinBoundariesFitInObsSet(XAxisMin As Double, XAxisMax As Double) As Boolean
        Return InBetween(XAxisMin, JDActiveMin, JDActiveMax, False) AndAlso InBetween(XAxisMax, JDActiveMin, JDActiveMax, False)
    End Function


    Public Function LeftMostActiveObsInBetween(XAxisMin As Double, XAxisMax As Double) As Observation
        Try
            If IsNothing(Me.obs) Then
                Return Nothing
            Else
                ' This returns the first match in array order, which is the lowest JD only when
                ' obs is sorted by jd. Unlike JDActiveMin, fainter-than observations can match
                ' here.
                For i As Int64 = 0L To Me.obs.Count - 1L
                    If ObsIsActive(obs(i)) AndAlso InBetween(obs(i).jd, XAxisMin, XAxisMax, False) Then
                        Return obs(i)
                    End If
                Next

                ' Return Nothing on a Structure gives a default Observation (jd 0, Active False),
                ' so callers cannot test the result with IsNothing to detect "no match".
                Return Nothing
            End If
        Catch
        End Try
    End Function

    Public Sub DrawOnForm(TheForm As ObsWindowForm)
        DrawOnFormInt(TheForm, False)
    End Sub
    Public Sub DrawOnFormInt(TheForm As ObsWindowForm, DrawInGrayScale As Boolean)
        Try
            Dim xmin As Double = TheForm.ParentObsWin.GetXAxisMinOvershootValue
            Dim xmax As Double = TheForm.ParentObsWin.GetXAxisMaxOvershootValue
            Dim ymin As Double = TheForm.ParentObsWin.GetYAxisMinOvershootValue
            Dim ymax As Double = TheForm.ParentObsWin.GetYAxisMaxOvershootValue

            Dim i As Int64, MarkerColor As Color
            MarkerColor = Me.MarkerColor
            Dim MagErrorColor As Color
            MagErrorColor = Me.MagErrorColor
            Dim MagErrorVisible As Boolean
            MagErrorVisible = Me.MagErrorVisible
            For i = 0L To NbrObs() - 1L
                ' Only the rectangle is tested, so inactive points are drawn too, whatever
                ' HideInactiveData is set to.
                If IsInRectangle(obs(i).jd, obs(i).mag, xmin, xmax, ymin, ymax) Then
                    ' CShort throws for a MarkerSize above 32767. The empty Catch then ends the
                    ' loop, and the remaining points are not drawn.
                    TheForm.DrawOneObs(obs(i), MarkerColor, CShort(MarkerSize), MagErrorColor, MagErrorVisible, DrawInGrayScale)
                End If
            Next
        Catch
        End Try

    End Sub
    Public Sub SaveToLayoutFile(Counter As Int16, WinID As Int32)
        ' Each failing write is skipped and the rest are still attempted, so a partly written
        ' element gives no error.
        On Error Resume Next

        ParentObsWin.ObsWinForm.LayoutFileWriter.SaveElement("ObsSet_" & CStr(Counter) & "_" & CStr(WinID))
        ParentObsWin.ObsWinForm.LayoutFileWriter.SaveAttribute("Key", Key)
        ParentObsWin.ObsWinForm.LayoutFileWriter.SaveAttribute("StarName", StarName)
        ParentObsWin.ObsWinForm.LayoutFileWriter.SaveAttribute("Description", Description)
        ParentObsWin.ObsWinForm.LayoutFileWriter.SaveAttribute("Observer", Observer)
        ' MinJD and MaxJD are written as last set by ResetMinMaxJDMag or AdaptMinMaxJD, not
        ' recomputed. MinMag and MaxMag are recomputed over all obs.
        ParentObsWin.ObsWinForm.LayoutFileWriter.SaveAttribute("MinJD", MinJD)
        ParentObsWin.ObsWinForm.LayoutFileWriter.SaveAttribute("MaxJD", MaxJD)
        ParentObsWin.ObsWinForm.LayoutFileWriter.SaveAttribute("MinMag", MinMag())
        ParentObsWin.ObsWinForm.LayoutFileWriter.SaveAttribute("MaxMag", MaxMag())
        ParentObsWin.ObsWinForm.LayoutFileWriter.SaveAttribute("HeliocentricCorrected", HeliocentricCorrected)

        ParentObsWin.ObsWinForm.LayoutFileWriter.SaveAttribute("MarkerColor", MarkerColor.Name)
        ParentObsWin.ObsWinForm.LayoutFileWriter.SaveAttribute("MarkerSize", CStr(MarkerSize))
        ParentObsWin.ObsWinForm.LayoutFileWriter.SaveAttribute("MagErrorColor", MagErrorColor.Name)
        ParentObsWin.ObsWinForm.LayoutFileWriter.SaveAttribute("MagErrorVisible", MagErrorVisible)

        ParentObsWin.ObsWinForm.LayoutFileWriter.SaveAttribute("LinearTrendLineIsVisible", 0)

        ParentObsWin.ObsWinForm.LayoutFileWriter.SaveAttribute("IsASASSNObsSet", False)
        ParentObsWin.ObsWinForm.LayoutFileWriter.SaveAttribute("IsASASObsSet", False)
        ParentObsWin.ObsWinForm.LayoutFileWriter.SaveAttribute("IsBinnedObsSet", False)
        ParentObsWin.ObsWinForm.LayoutFileWriter.SaveAttribute("NbrObs", CStr(NbrObs()))
        WaitCursor(True)

        ' An empty set is saved with NbrObs 0 and no Obs attribute.
        If NbrObs() > 0 Then
            ParentObsWin.ObsWinForm.LayoutFileWriter.SaveAttribute("Obs", SerializeArrayToXMLString(obs))
        End If

        ParentObsWin.ObsWinForm.LayoutFileWriter.StopElement()
    End Sub


End Class
