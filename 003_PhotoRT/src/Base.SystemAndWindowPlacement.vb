' Collects general helpers for the application: checks that websites and the Gaia DR3 service
' answer, reads system facts through WMI and Windows identity, edits bitmaps, and reads and writes
' per-user values under the HKEY_CURRENT_USER\Phoranso registry key. Most helpers catch their own
' exceptions and return a fallback such as False, Nothing, NaN, -1 or "not found", so callers
' should test results rather than expect exceptions. The window-placement routines turn a parent
' form's bounds and an eWindowPlacementMethod into a manual Location for a child form. With Option
' Compare Text, string comparisons made with = in this module ignore case.
Option Compare Text
Option Explicit On

Imports System.Drawing.Drawing2D
Imports System.Runtime.CompilerServices
Imports System.IO
Imports System.Text
Imports System.Management
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Microsoft.WindowsAPICodePack.Taskbar
Imports System.Security.Principal
Imports AstroNET

Partial Public Module Base


    ''' <summary>
    ''' Returns True as soon as one request to URL gets a response within 2 seconds; the
    ''' SkipInternetTests feature toggle returns True without any network call.
    ''' </summary>
    Public Function WebSiteIsUp(URL As String, Optional ByVal NbrRetries As Integer = 1) As Boolean
        If PhotoRT.FeatureToggleManager.IsFeatureEnabled("SkipInternetTests") Then
            Return True
        End If
        ' Counts failed attempts: with NbrRetries = 3, the first two failures each wait 0.5 s and
        ' the third returns False. With NbrRetries of 0 or less the loop never runs and the
        ' function returns the Boolean default, False.
        Dim i As Integer = 1
        For Attempt As Integer = 1 To NbrRetries
            Try
                Dim request As Net.WebRequest = Net.WebRequest.Create(URL)
                request.Timeout = 2000
                Dim response As Net.WebResponse = request.GetResponse()
                response.Close()
                Return True
            Catch ex As Exception
                i = i + 1
                If i > NbrRetries Then
                    Return False
                End If
                Wait(0.5, False)
            End Try
        Next
    End Function

    ''' <summary>
    ''' checks existence of URL https://gaia.aip.de/tap/availability
    ''' </summary>
    ''' <returns>Returns flag status of https://gaia.aip.de/tap/availability (http=200 (ok) and message&available = true). Any other URL issue returns false</returns>
    Public Function GaiaDR3WebSiteIsUp() As Boolean
        ' The availability document of the configured Gaia server is expected to hold an available
        ' element set to true.
        Dim TestURL As String = PhotoRT.PM.MainLevel.GaiaDR3Server & "/availability"
        Try
            Dim request As Net.HttpWebRequest = Net.WebRequest.Create(TestURL)
            request.Method = "GET"
            request.Timeout = 2500
            ' A non-success HTTP status makes GetResponse throw, so it ends up in the empty Catch
            ' and the function returns False, like a timeout or a bad address.
            Using response As Net.WebResponse = request.GetResponse()
                Using reader As StreamReader = New StreamReader(response.GetResponseStream(), System.Text.Encoding.UTF8)
                    Dim XMLdoc As String = reader.ReadToEnd()
                    ' Accepts the element either with the vosi namespace prefix or without it.
                    If XMLdoc.Contains("<vosi:available>true</vosi:available>") OrElse XMLdoc.Contains("<available>true</available>") Then
                        Return True
                    Else
                        Return False
                    End If
                End Using
            End Using
        Catch ex As Exception
        End Try
    End Function

    Public Function IsSomething(ByVal x As Object) As Boolean
        Return Not IsNothing(x)
    End Function

    Public Function RandomString() As String
        Return Guid.NewGuid.ToString("N")
    End Function

    Public Sub Swap(ByRef x As Object, ByRef y As Object)
        Dim tmp As Object = x
        x = y
        y = tmp
    End Sub

    ''' <summary>
    ''' Returns true if more than one monitor is attached to the PC
    ''' </summary>
    Public Function OnDualMonitors() As Boolean
        Return Screen.AllScreens.Count > 1
    End Function

    ''' <summary>
    ''' Queries the SecurityCenter2 WMI namespace and returns the display name and the raw
    ''' productState number of the first antivirus product listed. A failed query, which is common
    ''' on server editions of Windows, returns "not found".
    ''' </summary>
    Public Function GetNameAntiVirusSoftware() As String
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
        Try
            Dim querySearch As New ManagementObjectSearcher("root\SecurityCenter2", "SELECT * FROM AntiVirusProduct")
            For Each virusChecker As ManagementObject In querySearch.Get()
                Return (virusChecker("displayname") + " " + virusChecker("productState").ToString())
            Next
        Catch ex As Exception
            Return "not found"
        End Try
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
    End Function

    ''' <summary>
    ''' Reads DPI from a Graphics object for the desktop window handle. Because Option Compare Text
    ''' is on, axis matches "x" or "X" and "y" or "Y". Any exception returns -1.
    ''' </summary>
    Public Function GetDPI(Screen As Screen, axis As String) As Integer
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
        Try
            Dim g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
            Dim dpiX, dpiY As Single
            If axis.ToUpper = "X" Then
                dpiX = g.DpiX
                g.Dispose()
                Return dpiX
            ElseIf axis.ToUpper = "Y" Then
                dpiY = g.DpiY
                g.Dispose()
                Return dpiY
            Else
                g.Dispose()
                Exit Function
            End If
        Catch ex As Exception
            Return -1
        End Try
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
    End Function

    ''' <summary>
    ''' Takes the first signed number in the text, with an optional fraction after a comma or a
    ''' period. For example, "Exp -12.5s" gives "-12.5", which is implicitly converted to Double. If
    ''' nothing matches, Matches(...)(0) throws and NaN is returned.
    ''' </summary>
    Public Function ExtractDoubleFromString(ByVal mStr As String) As Double
        Try
            Return RegularExpressions.Regex.Matches(mStr, "(-?[0-9]+(?:[,.][0-9]+)?)")(0).ToString()
        Catch ex As Exception
            Return Double.NaN
        End Try
    End Function

    ''' <summary>
    ''' Replaces the caller's bitmap reference with a new Bitmap built from the inverted FastBitmap.
    ''' The copy is made before the wrapper is disposed, so the result does not depend on the
    ''' wrapper.
    ''' </summary>
    Public Function InvertImageColors(ByRef imgSource As Bitmap) As Boolean
        Try
            Dim imgConverted As New FastBitmap(imgSource)
            imgConverted.InvertColors(True)
            imgSource = New Bitmap(imgConverted.BaseBitmap())
            imgConverted.Dispose()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns a width×height region centred on (centerX, centerY), or Nothing if the region lies
    ''' fully outside the image or an error occurs.
    ''' </summary>
    Public Function CropBitMap(sourceBitmap As Bitmap, centerX As Integer, centerY As Integer, width As Integer, height As Integer) As Bitmap
        Try
            ' Calculate the bounding box for the specified constant-sized rectangle
            Dim left As Integer = CInt(centerX - width / 2)
            ' CInt rounds half to even: with centerX = 100 and width = 51, 100 - 25.5 = 74.5 gives
            ' left = 74.
            Dim top As Integer = CInt(centerY - height / 2)

            Dim cropRectangle As New Rectangle(left, top, width, height)

            ' Adjust the crop rectangle if it exceeds the source bitmap's dimensions
            If cropRectangle.Left < 0 OrElse cropRectangle.Top < 0 OrElse
           cropRectangle.Right > sourceBitmap.Width OrElse
           cropRectangle.Bottom > sourceBitmap.Height Then
                ' Clipping shrinks the result instead of shifting it. With a center of (10,10) and
                ' a 40×40 request, (-10,-10,40,40) becomes (0,0,30,30), so the crop is smaller and
                ' no longer centred.
                cropRectangle.Intersect(New Rectangle(0, 0, sourceBitmap.Width, sourceBitmap.Height))
                If cropRectangle.Width <= 0 OrElse cropRectangle.Height <= 0 Then
                    Return Nothing ' Handle invalid cropRectangle here
                End If
            End If

            ' Create a new bitmap for the cropped image
            Dim croppedBitmap As New Bitmap(cropRectangle.Width, cropRectangle.Height)

            ' Create a graphics object for drawing into the cropped image
            Using g As Graphics = Graphics.FromImage(croppedBitmap)
                ' Draw the cropped portion of the source bitmap into the cropped image
                g.DrawImage(sourceBitmap, _
                New Rectangle(0, 0, cropRectangle.Width, cropRectangle.Height), _
                cropRectangle, GraphicsUnit.Pixel)
            End Using
            Return croppedBitmap
        Catch ex As Exception
            Return Nothing ' Handle any exception that occurs during cropping
        End Try
    End Function

    ''' <summary>
    ''' Treats 0 as "not set", so a real value of zero can never be returned in place of TheDefault.
    ''' </summary>
    Public Function SetDefaultValueInt(TheVal As Integer, TheDefault As Integer) As Integer
        If TheVal = 0 Then
            Return TheDefault
        Else
            Return TheVal
        End If
    End Function

    ''' <summary>
    ''' Converts Structure to string
    ''' </summary>
    ''' <param name="obj">Structure</param>
    Public Function StructToString(obj As Object) As String
        ' Joins only public fields, not properties, separated by single spaces. A field holding
        ' Nothing adds an empty item between the spaces.
        Return String.Join(" ", obj.[GetType]().GetFields().[Select](Function(field) field.GetValue(obj)))
    End Function

#Region "Icon From Bitmap"
    Public Function IconFromResourceBmp(ByVal BmpName As Bitmap, _
    Optional ByVal Width As Integer = 20, _
    Optional ByVal Height As Integer = 20) As Icon
        Dim source_bm As New Bitmap(BmpName)
        ' The target size is passed through SX and SY and is not used as raw pixels.
        Dim resized_bm As New Bitmap(source_bm, SX(Width), SY(Height))
        source_bm.Dispose()
        ' The Icon is built from the HICON handle made before the resized bitmap is disposed.
        Dim result As Icon = Icon.FromHandle(resized_bm.GetHicon)
        resized_bm.Dispose()
        Return result
    End Function
#End Region

#Region "Convert Phoranso version to Autoupdater version"
    ''' <summary>
    ''' Converts Phoranso product version to Autoupdater version
    ''' </summary>
    Public Function ConvertPhoransoProductVersionToAutoUpdaterVersion() As String
        Dim CurrentVersionPhoranso As String = AddTrailingZeroesFrac(PhotoRT.PhoransoProductVersion, 3)
        ConvertPhoransoProductVersionToAutoUpdaterVersion = Left(CurrentVersionPhoranso, 1) + "." + Mid(CurrentVersionPhoranso, 3, 1) + "." + Mid(CurrentVersionPhoranso, 4, 1) + "." + Mid(CurrentVersionPhoranso, 5, 1)
    End Function
#End Region

#Region "Generic CatchError Routine"
    ''' <summary>
    ''' Shows nothing unless DebugMode is on. Allways_Bypass suppresses even that, so exceptions
    ''' passed here are otherwise ignored.
    ''' </summary>
    Public Sub PhoransothrowError(ByVal ex As Exception, Optional ByVal Allways_Bypass As Boolean = False)
        If Allways_Bypass = True Then Exit Sub
        If PhotoRT.DebugMode = True Then MsgBox(ex.StackTrace + vbCrLf + ex.Message, , "CatchError trapped")
    End Sub
#End Region

#Region "Environment Variables in Registry"

    Public Function GetEnvVarStr(ByVal EnvVarName As String) As String
        ' A missing value name returns the default 0. If the Phoranso key itself is missing,
        ' Registry.GetValue returns Nothing.
        Return My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Phoranso", EnvVarName, 0)
    End Function

    ' Calling Sub SetEnvVarStr("Debug", "1")
    Public Sub SetEnvVarStr(ByVal EnvVarName As String, ByVal TValue As String)
        ' Makes sure the Phoranso key exists (an existing key is opened) before the value is
        ' written as a string.
        My.Computer.Registry.CurrentUser.CreateSubKey("Phoranso")
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Phoranso", EnvVarName, TValue)
    End Sub
#End Region

#Region "Get Unique Description Key StickyNote"
    Public Function GetUniqueStickyNoteKey() As String
        Return GetUniqueString()
    End Function

    Public Function GetUniqueString() As String
        ' Returns 32 hex digits with no hyphens, the same format as RandomString.
        Return Guid.NewGuid.ToString("N")
    End Function

#End Region

    ''' <summary>
    ''' Copies through an RTF file so formatting survives, not just the plain text. The fixed temp
    ''' file name is overwritten on every call. Any I/O error ends the copy silently and can leave
    ''' RTB2 unchanged.
    ''' </summary>
    Public Sub CopyRichTextBoxContents(RTB1 As RichTextBox, ByRef RTB2 As RichTextBox)
        Try
            ' Save the contents of the source RichTextBox to a temporary file
            RTB1.SaveFile(Path.GetTempPath & "Foo.rtf")
            ' Now load the contents into another RichTextBox
            RTB2.LoadFile(Path.GetTempPath & "Foo.rtf")
            File.Delete(Path.GetTempPath & "Foo.rtf")
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' copy a control into a bitmap 
    ''' </summary>
    Public Function ControlToBitmap(ctrl As Control, clientAreaOnly As Boolean) As Bitmap
        ' Captures from the screen, so any window covering the control appears in the bitmap. A
        ' zero-sized area makes the Bitmap constructor throw, which returns Nothing.
        Try
            If ctrl Is Nothing Then
                Return Nothing
            End If
            Dim area As Rectangle
            If clientAreaOnly Then
                ' Client area only
                area = ctrl.RectangleToScreen(ctrl.ClientRectangle)
            Else
                ' Whole window
                area = If(ctrl.Parent Is Nothing, ctrl.Bounds, ctrl.Parent.RectangleToScreen(ctrl.Bounds))
            End If
            Dim bmp As New Bitmap(area.Width, area.Height)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.CopyFromScreen(area.Location, Point.Empty, bmp.Size)
            End Using
            Return bmp
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

#Region "CheckIfDebugLogFileIsNeeded"
    Public Sub CheckIfDebugLogFileIsNeeded()
        Try
            ' Debug logging is turned on only when a Log.txt file already exists in the documents
            ' folder, so creating that file acts as the switch.
            Dim LogFilePath = PhotoRT.DocumentsFolder + "\Log.txt"
            PhotoRT.DebugLogger = FileIO.FileSystem.FileExists(LogFilePath)
        Catch ex As Exception
            MsgBox("Access denied to create logging file. Please report this issue to support.example", vbCritical, "Logging error")
        End Try
    End Sub
#End Region

#Region "Get Name of Variable"
    ''' <summary>
    ''' sets the variable name on the fly
    ''' </summary>
    Public Function GMN(
        <CallerMemberName()> Optional memberName As String = Nothing
    ) As String
        ' The compiler fills memberName with the calling member's name, so calling GMN() from
        ' inside WebSiteIsUp returns "WebSiteIsUp".
        Return memberName
    End Function
#End Region

#Region "Sort Dictionary by its items"
    ''' <summary>
    ''' Sorts on a property read by reflection from each KeyValuePair(Of String, T), so functionName
    ''' must be a KeyValuePair property such as "Key" or "Value". Returns True on success, including
    ''' for a null or empty dictionary, and False if the property is missing or any other error
    ''' occurs.
    ''' </summary>
    Public Function SortDictionaryByFunction(Of T)(dict As Dictionary(Of String, T), functionName As String, SortAscending As Boolean) As Boolean
        Try
            If SortAscending = True Then
                If Not dict Is Nothing Then
                    If dict.Count > 0 Then
                        Dim SortedDict = (From entry In dict Order By entry.GetType.GetProperty(functionName).GetValue(entry) Ascending)
                        ' ToDictionary materializes the lazy LINQ query before Clear; without this
                        ' step, clearing would empty the query's own source.
                        Dim newDict As Dictionary(Of String, T) = New Dictionary(Of String, T)(SortedDict.ToDictionary(Function(pair) pair.Key, Function(pair) pair.Value))
                        dict.Clear()
                        ' Entries are re-added in sorted order so that enumerating dict afterwards
                        ' follows the new order, while the caller keeps the same dictionary
                        ' instance.
                        For Each pair In newDict
                            dict.Add(key:=pair.Key, value:=pair.Value)
                        Next
                    End If
                End If
            Else
                If Not dict Is Nothing Then
                    If dict.Count > 0 Then
                        Dim SortedDict = (From entry In dict Order By entry.GetType.GetProperty(functionName).GetValue(entry) Descending)
                        Dim newDict As Dictionary(Of String, T) = New Dictionary(Of String, T)(SortedDict.ToDictionary(Function(pair) pair.Key, Function(pair) pair.Value))
                        dict.Clear()
                        For Each pair As KeyValuePair(Of String, T) In newDict
                            dict.Add(key:=pair.Key, value:=pair.Value)
                        Next
                    End If
                End If
            End If
            Return True
        Catch ex As Exception
        End Try
    End Function
#End Region

#Region "Admin check"
    Public Sub CheckIfElevationRequired()
        Try
            If Not IsRunningAsAdministrator() Then
                ' The registry read is expected to throw UnauthorizedAccessException when
                ' elevation is needed; its return value is ignored.
                My.Computer.Registry.GetValue(STR77, STR7, 0)
            End If
        Catch ex As UnauthorizedAccessException
            Dim mDialogResult = MessageBox.Show("Phoranso has detected a configuration issue on your PC that requires Administrator rights. Please restart Phoranso with Administrator rights",
                             "Configuration issue",
                             MessageBoxButtons.OK,
                             MessageBoxIcon.Exclamation)
            End
        End Try
    End Sub
    Private Function IsRunningAsAdministrator() As Boolean
        Dim mIdentity As WindowsIdentity = WindowsIdentity.GetCurrent()
        Dim mPrincipal As WindowsPrincipal = New WindowsPrincipal(mIdentity)
        ' Under UAC, an administrator account whose process is not elevated is not in the
        ' Administrator role here.
        Return mPrincipal.IsInRole(WindowsBuiltInRole.Administrator)
    End Function
#End Region

#Region "TheoreticalClockSpeed"
    ''' <summary>
    ''' computes the theoritical clockspeed (ie GHz)x(#Cores/CPU). returns -1 on error.
    ''' </summary>
    Public Function TheoreticalClockSpeed() As Long
        Try
            ' Create a Management object searcher query
            Dim objSearcher As New ManagementObjectSearcher("SELECT * FROM Win32_Processor")
            ' Get the result collection
            Dim objItems As ManagementObjectCollection = objSearcher.Get
            ' For each processor, multiplies MaxClockSpeed in MHz by NumberOfCores, e.g. 3600 × 8
            ' = 28800. The value returned is the one from the last processor in the collection.
            Dim TotalMHz As UInt32
            ' Iterate through the collection
            For Each objItem As ManagementObject In objItems
                Dim ClockMHz As UInt32 = CType(objItem("MaxClockSpeed"), UInt32)
                Dim NbrCoresTemp As UInt32 = CType(objItem("NumberOfCores"), UInt32)
                TotalMHz = ClockMHz * NbrCoresTemp
            Next objItem
            Return TotalMHz
        Catch ex As Exception
            Return -1
        End Try
    End Function
#End Region

#Region "Is an external app receiving the TaskBar Progress Bar"
    Public Function ExternalAppHasFocus() As Boolean
        Try
            ' Form.ActiveForm is Nothing when none of this application's forms is active, so
            ' reading .Name throws and the Catch returns True.
            Dim X As String = Form.ActiveForm.Name
            Return False
        Catch ex As Exception
            Return True
        End Try
    End Function
#End Region

#Region "Get Array of Forms of Class type"
    ''' <summary>
    ''' Returns visible open forms of type T, including subclasses, in Application.OpenForms order;
    ''' hidden forms are left out.
    ''' </summary>
    Public Function GetVisibleFormsOfType(Of T As Form)() As List(Of T)
        Dim SearchForm As List(Of T) = New List(Of T)
        For Each FormEnum As Form In Application.OpenForms
            ' Use the Is operator to determine if this form is of the derived type
            If TypeOf FormEnum Is T Then
                If FormEnum.Visible Then SearchForm.Add(DirectCast(FormEnum, T))
            End If
        Next

        Return SearchForm
    End Function
#End Region

#Region "Position Form1 Relative to ParentForm and with respect to DualMonitor"
    ''' <summary>
    ''' The values select how ParentChildWindowPlacement and the related routines place a child
    ''' form: beside the parent's left edge, beside its right edge, or centred on it.
    ''' </summary>
    Public Enum eWindowPlacementMethod
        cTopLeftPlacement = 0
        cTopRightPlacement = 1
        cCenteredPlacement = 2
    End Enum
    ''' <summary>
    ''' overload ParentChildWindowPlacement to support MDI Child windows (with ParentForm.IsMdiContainer = True)
    ''' </summary>
    Public Sub ParentChildWindowPlacement(parentForm As Form, childForm As Form, placement As eWindowPlacementMethod)
        ' MDI child case: position inside the MdiClient (child's parent is the main form & parentForm.IsMdiContainer = True)
        If childForm.MdiParent Is parentForm Then
            ' For an MDI child, coordinates are relative to the MdiClient's display area, not the
            ' screen.
            Dim mdiClient As MdiClient = parentForm.Controls.OfType(Of MdiClient)().FirstOrDefault()
            If mdiClient Is Nothing Then Throw New InvalidOperationException("Parent has no MdiClient")

            Dim clientArea As Rectangle = mdiClient.DisplayRectangle
            Dim w As Integer = childForm.Width
            Dim h As Integer = childForm.Height

            'Local
            Dim x As Integer, y As Integer
            Select Case placement
                Case eWindowPlacementMethod.cTopLeftPlacement
                    ' Placing the child fully left of the area only serves as a start value: the
                    ' clamp below pulls it back to clientArea.Left, so top-left lands at the
                    ' area's top-left corner.
                    x = clientArea.Left - w
                    y = clientArea.Top
                Case eWindowPlacementMethod.cTopRightPlacement
                    ' Likewise, the clamp turns Right into Right - w: with an 800-wide area and w
                    ' = 200, x becomes 600, flush with the top-right corner.
                    x = clientArea.Right
                    y = clientArea.Top
                Case eWindowPlacementMethod.cCenteredPlacement
                    x = clientArea.Left + (clientArea.Width - w) \ 2
                    y = clientArea.Top + (clientArea.Height - h) \ 2
            End Select

            ' Clamp inside the client area
            x = Math.Max(clientArea.Left, Math.Min(x, clientArea.Right - w))
            ' Math.Max is applied last, so a child larger than the area is pinned to the area's
            ' left or top edge.
            y = Math.Max(clientArea.Top, Math.Min(y, clientArea.Bottom - h))

            ' StartPosition must be Manual, or showing the form would override Location.
            childForm.StartPosition = FormStartPosition.Manual
            childForm.Location = New Point(x, y)

            Return
        End If

        ' Regular case (or MDIParent)
        Dim parentWidth As Integer = parentForm.Bounds.Width
        Dim parentHeight As Integer = parentForm.Bounds.Height
        Dim parentLeft As Integer = parentForm.Bounds.Left
        Dim parentTop As Integer = parentForm.Bounds.Top

        Dim childWidth As Integer = childForm.Width
        Dim childHeight As Integer = childForm.Height
        Dim x2 As Integer
        Dim y2 As Integer

        Select Case placement
            Case eWindowPlacementMethod.cTopLeftPlacement
                ' For top-level forms, the child goes immediately left of the parent (x2 =
                ' -childWidth) or immediately right of it (x2 = parentWidth), with tops aligned.
                x2 = -childWidth
                y2 = 0
            Case eWindowPlacementMethod.cTopRightPlacement
                x2 = parentWidth
                y2 = 0
            Case eWindowPlacementMethod.cCenteredPlacement
                x2 = (parentWidth - childWidth) \ 2
                y2 = (parentHeight - childHeight) \ 2
        End Select

        Dim absX As Integer = parentLeft + x2
        Dim absY As Integer = parentTop + y2

        ' Final clamp: For MDI child on main form (or top-level cases)
        If childForm.MdiParent Is parentForm Then
            Dim pScreen = Screen.FromControl(parentForm)
            Dim wa = pScreen.WorkingArea

            absX = Math.Max(wa.Left, Math.Min(absX, wa.Right - childWidth))
            absY = Math.Max(wa.Top, Math.Min(absY, wa.Bottom - childHeight))
        End If

        childForm.StartPosition = FormStartPosition.Manual
        childForm.Location = New Point(absX, absY)
    End Sub
    ''' <summary>
    ''' Places an active window object relative to the parent form coordinates
    ''' Resolution independent by using relative coordinates 
    ''' </summary>
    Public Sub ParentChildWindowPlacement_old(ParentForm As Form, ChildForm As Form, PlacementMethod As eWindowPlacementMethod)
        ' Uses only the primary screen's bounds, and a gap of SX(1) between the parent and the
        ' child.
        Dim ScreenWidth As Integer = My.Computer.Screen.Bounds.Size.Width
        Dim ScreenHeight As Integer = My.Computer.Screen.Bounds.Size.Height
        Dim NewChildPosX, NewChildPosY As Integer


        Select Case PlacementMethod
            Case eWindowPlacementMethod.cTopLeftPlacement
                'ExposureTimeWin/PhotoRT
                NewChildPosX = ParentForm.Left - ChildForm.Width - SX(1)
                NewChildPosY = ParentForm.Top
                ' Only the left screen edge is checked for top-left placement, and only the right
                ' edge for top-right.
                If NewChildPosX < 0 Then NewChildPosX = 0

            Case eWindowPlacementMethod.cTopRightPlacement
                NewChildPosX = ParentForm.Left + ParentForm.Width + SX(1)
                If NewChildPosX + ChildForm.Width > ScreenWidth Then
                    NewChildPosX = ScreenWidth - ChildForm.Width
                End If
                NewChildPosY = ParentForm.Top

            Case eWindowPlacementMethod.cCenteredPlacement
                NewChildPosX = CInt(ParentForm.Left + ParentForm.Width / 2 - ChildForm.Width / 2)
                NewChildPosY = CInt(ParentForm.Top + ParentForm.Height / 2 - ChildForm.Height / 2)

        End Select

        ChildForm.Top = NewChildPosY
        ChildForm.Left = NewChildPosX

    End Sub
    ''' <summary>
    ''' Places an active window object relative to the parent form coordinates
    ''' Resolution independent by using relative coordinates with memory so 
    ''' multiple forms open overlapping
    ''' </summary>
    Public Sub ParentChildWindowPlacementWithMemory(ParentForm As Form, ChildForm As Form, PlacementMethod As eWindowPlacementMethod)
        Dim ScreenWidth As Integer = My.Computer.Screen.Bounds.Size.Width
        Dim ScreenHeight As Integer = My.Computer.Screen.Bounds.Size.Height
        Dim NewChildPosX, NewChildPosY As Integer
        ' Store the frequency of invocations of a form for placements
        Static placementCounts As New Dictionary(Of eWindowPlacementMethod, Integer) From {{eWindowPlacementMethod.cTopLeftPlacement, 0}, {eWindowPlacementMethod.cTopRightPlacement, 0}, {eWindowPlacementMethod.cCenteredPlacement, 0}}
        Dim IsFirstTime = (placementCounts(PlacementMethod) = 0)

        Select Case PlacementMethod
            Case eWindowPlacementMethod.cTopLeftPlacement
                'ExposureTimeWin/PhotoRT
                NewChildPosX = ParentForm.Left - ChildForm.Width - SX(1)
                NewChildPosY = ParentForm.Top
                If NewChildPosX < 0 Then NewChildPosX = 0

            Case eWindowPlacementMethod.cTopRightPlacement
                NewChildPosX = ParentForm.Left + ParentForm.Width + SX(1)
                If NewChildPosX + ChildForm.Width > ScreenWidth Then
                    NewChildPosX = ScreenWidth - ChildForm.Width
                End If
                NewChildPosY = ParentForm.Top

            Case eWindowPlacementMethod.cCenteredPlacement
                NewChildPosX = CInt(ParentForm.Left + ParentForm.Width / 2 - ChildForm.Width / 2)
                NewChildPosY = CInt(ParentForm.Top + ParentForm.Height / 2 - ChildForm.Height / 2)

        End Select
        If Not IsFirstTime Then
            ' Each earlier call with the same method shifts the child 30 px right and down, so the
            ' third centred window is offset by 60,60 and open windows cascade.
            NewChildPosX = NewChildPosX + (placementCounts(PlacementMethod) * 30)
            NewChildPosY = NewChildPosY + (placementCounts(PlacementMethod) * 30)
        End If

        ' Clamps against the primary screen's right and bottom edges only, after the cascade
        ' offset is added.
        If NewChildPosX + ChildForm.Width > ScreenWidth Then NewChildPosX = ScreenWidth - ChildForm.Width
        If NewChildPosY + ChildForm.Height > ScreenHeight Then NewChildPosY = ScreenHeight - ChildForm.Height

        placementCounts(PlacementMethod) += 1

        ChildForm.StartPosition = FormStartPosition.Manual
        ChildForm.Top = NewChildPosY
        ChildForm.Left = NewChildPosX

    End Sub
#End Region

#Region "Scroll a RichtextBox to the Bottom"
    Sub ScrollToBottom(ByVal MyRichTextBox As RichTextBox)
        ' Sends WM_VSCROLL with SB_PAGEBOTTOM so the vertical scroll bar moves to the end of the
        ' text.
        SendMessage(MyRichTextBox.Handle, WM_VSCROLL, CType(SB_PAGEBOTTOM, IntPtr), IntPtr.Zero)
    End Sub
#End Region

#Region "Distribute a button evenly,horizontally in a panel of a form"
    Public Sub DistributeButtonsHorizontally(ByVal form As Form, panel As Panel, buttons As List(Of Button), buttonWidth As Integer)
        Dim numButtons As Integer = buttons.Count
        Dim divisionWidth = panel.Width  ' Exclude scroll bar width
        If Not form.HorizontalScroll.Visible Then
            divisionWidth -= SystemInformation.VerticalScrollBarWidth
        End If
        ' Spaces the buttons evenly, with equal gaps at both ends. For example, a 483-px division
        ' width with 3 buttons of 100 px gives (483 - 300) / 4 = 45.75, rounded to 46, so the
        ' buttons start at 46, 192 and 338.
        Dim buttonSpacing As Integer = CInt((divisionWidth - buttonWidth * numButtons) / (numButtons + 1))
        Dim xOffset As Integer = buttonSpacing

        For Each button As Button In buttons
            button.Width = buttonWidth
            button.Left = xOffset
            xOffset += buttonWidth + buttonSpacing
        Next
    End Sub
#End Region

#Region "Mouse Cursor shows WaitState"
    Public Sub WaitCursor(IsOn As Boolean)
        ' Cursor changes must run on the UI thread, so calls from other threads re-enter through
        ' Invoke.
        If PhotoRT.InvokeRequired Then
            PhotoRT.Invoke(New MethodInvoker(Sub() WaitCursor(IsOn)))
        Else
            If IsOn Then
                PhotoRT.Cursor = Cursors.WaitCursor
            Else
                PhotoRT.Cursor = Cursors.Arrow
            End If
        End If
    End Sub
#End Region

End Module
