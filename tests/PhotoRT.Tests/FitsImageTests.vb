Imports System.IO
Imports System.Reflection
Imports Xunit

''' <summary>
''' Opening, viewing, saving and editing FITS images through the program's own classes, as its File
''' menu, light curve window, header tools and Split window join them, on small star fields written
''' here card by card.
''' </summary>
Public Class FitsImageTests

    Private Shared ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "PhotoRT.FitsImageTests." & Guid.NewGuid().ToString("N"))

    ''' <summary>The program's main window, the one its own code reaches as PhotoRT.</summary>
    Private Shared ReadOnly Property Main As Global.PhotoRT.PhotoRT
        Get
            Return DefaultInstance
        End Get
    End Property

    ''' <summary>
    ''' Writes a 40 x 30 16-bit image (BZERO 32768) of background 1000 with a star at (10, 12), or
    ''' with NAXIS3 = 3 planes scaled 1, 0.5 and 0.25.
    ''' </summary>
    Private Shared Function WriteStarField(Name As String, Optional Planes As Integer = 1, Optional Extra As String() = Nothing) As String
        Directory.CreateDirectory(Folder)
        Dim FileName As String = Path.Combine(Folder, Name)
        Dim Cards As New List(Of String) From {"SIMPLE  =                    T", "BITPIX  =                   16",
            "NAXIS   =                    " & If(Planes = 1, "2", "3"), "NAXIS1  =                   40", "NAXIS2  =                   30"}
        If Planes > 1 Then Cards.Add("NAXIS3  =                    " & Planes)
        Cards.AddRange({"BZERO   =                32768", "BSCALE  =                    1", "OBJECT  = 'TEST FIELD'         / synthetic",
                        "EXPTIME =                   60 / seconds", "DATE-OBS= '2024-03-01T22:10:00'", "FILTER  = 'V       '"})
        If Extra IsNot Nothing Then Cards.AddRange(Extra)
        Cards.Add("END")
        Using W As New BinaryWriter(File.Create(FileName))
            For Each Card As String In Cards
                W.Write(Text.Encoding.ASCII.GetBytes(Card.PadRight(80)))
            Next
            W.Write(Text.Encoding.ASCII.GetBytes(New String(" "c, 2880 - Cards.Count * 80)))
            For p As Integer = 0 To Planes - 1
                For y As Integer = 0 To 29
                    For x As Integer = 0 To 39
                        Dim v As Double = (1000 + 5000 * Math.Exp(-((x - 10) ^ 2 + (y - 12) ^ 2) / 4.5)) / (2 ^ p)
                        Dim Raw As Short = CShort(Math.Round(v) - 32768)
                        W.Write(CByte((Raw >> 8) And &HFF))
                        W.Write(CByte(Raw And &HFF))
                    Next
                Next
            Next
            W.Write(New Byte((2880 - (W.BaseStream.Length Mod 2880)) Mod 2880 - 1) {})
        End Using
        Return FileName
    End Function

    Private Shared Function Load(FileName As String) As FitsFile
        Dim ff As New FitsFile(False) With {.PM = Main.PM}
        Dim ErrMsg As String = ""
        Assert.True(ff.LoadFile(FileName, True, ErrMsg, True, False), ErrMsg)
        Return ff
    End Function

    <Fact>
    Public Sub OpenFitsFile_ThenSaveAs_OpensAgainWithTheSamePixelsAndHeader()
        Dim Source As String = WriteStarField("open16.fits")
        ' File > Open FITS file: the image comes up in a new image window of the main window.
        Main.OpenFITSimage(Source)
        Dim Viewer As IDCardForm = Main.ListOfIDCardForms.Last
        Assert.Equal(Source, Viewer.FitsFile.FileName)
        Dim Image As MyFITS.FITSImage = Viewer.FitsFile.MyFitsImage
        Assert.Equal(40, Image.Width)
        Assert.Equal(30, Image.Height)
        Assert.Equal(6000, Image.Image(10, 12), 0)
        Assert.Equal(1000, Image.Median(), 0)

        ' File > Save FITS file as: the image window's image is written where the dialog points.
        Dim Saved As String = Path.Combine(Folder, "saved16.fits")
        Base.FitsImage_WriteImage(Main.PM, Image, 0, Saved)
        Dim Again As FitsFile = Load(Saved)
        Assert.Equal(Image.Image, Again.MyFitsImage.Image)
        Assert.Equal("16", Again.GetKeyValue("BITPIX"))
        Assert.Equal("TEST FIELD", Again.GetKeyValue("OBJECT"))
        Assert.Equal(60, CDbl(Again.GetKeyValue("EXPTIME")))
        Assert.Equal("2024-03-01T22:10:00", Again.GetKeyValue("DATE-OBS"))
    End Sub

    <Fact>
    Public Sub OpenFitsFile_OfAFileThatIsNotFits_IsRefused()
        Directory.CreateDirectory(Folder)
        Dim NotFits As String = Path.Combine(Folder, "notfits.fits")
        File.WriteAllText(NotFits, String.Join(vbLf, Enumerable.Repeat("this is not a FITS file", 200)))
        ' The load the image window makes; on False it shows ErrMsg and opens no image.
        Dim ff As New FitsFile(False) With {.PM = Main.PM}
        Dim ErrMsg As String = ""
        Assert.False(ff.LoadFile(NotFits, True, ErrMsg, True, False))
        Assert.NotEqual("", ErrMsg)
    End Sub

    <Fact>
    Public Sub HeaderEditor_ChangesAndDeletesCards_AndTheHeaderViewShowsThem()
        Dim FileName As String = WriteStarField("edit16.fits", Extra:={"OBSERVER= 'NOBODY  '           / who"})
        Dim Before As Byte() = File.ReadAllBytes(FileName)
        Dim Editor As New HeaderEditorForm
        ' A text card changed keeps its comment; a number card is written right-justified.
        Assert.True(Editor.ModifyFitsHeaderKeyword(FileName, "observer", HeaderEditorForm.FitsHeaderOperation.UpdateKeyword, "J. O'Brien", True))
        Assert.True(Editor.ModifyFitsHeaderKeyword(FileName, "EXPTIME", HeaderEditorForm.FitsHeaderOperation.UpdateKeyword, "120", False, "s"))
        Assert.True(Editor.ModifyFitsHeaderKeyword(FileName, "FILTER", HeaderEditorForm.FitsHeaderOperation.DeleteKeyword))

        Dim After As Byte() = File.ReadAllBytes(FileName)
        Dim Header As String = Text.Encoding.ASCII.GetString(After, 0, 2880)
        Assert.Contains("OBSERVER= 'J. O''Brien'        / who".PadRight(80), Header)
        Assert.Contains("EXPTIME =                  120 / s".PadRight(80), Header)
        Assert.DoesNotContain("FILTER", Header)
        Assert.Equal(Before.Skip(2880), After.Skip(2880))

        ' The FITS header view of the image window lists the cards as the file now holds them, at the
        ' screen scale the main window sets at start.
        Main.ScaleX = 1 : Main.ScaleY = 1
        Main.OpenFITSimage(FileName)
        Dim Viewer As IDCardForm = Main.ListOfIDCardForms.Last
        Dim View As New FitsHeaderForm
        View.Initialize(Viewer)
        Dim Grid As DataGridView = View.Controls.Find("DGV", True).OfType(Of DataGridView).Single
        Dim Rows = Grid.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).ToDictionary(Function(r) CStr(r.Cells(0).Value).Trim, Function(r) CStr(r.Cells(1).Value).Trim)
        Assert.Equal("J. O'Brien", Rows("OBSERVER").Trim("'"c).Replace("''", "'").Trim)
        Assert.Equal("120", Rows("EXPTIME"))
        Assert.False(Rows.ContainsKey("FILTER"))
    End Sub

    <Fact>
    Public Sub LightCurveWindow_RightClickMenu_FullViewPropertiesAndSaveImageToPng()
        ' The window as the photometry window makes it: the form and its ObsWindow joined both ways.
        Dim Form As New ObsWindowForm With {.Text = "Light curve of TEST", .MdiParent = Main}
        Dim Win As New ObsWindow
        Form.ParentObsWin = Win
        Form.Show()
        Win.RegisterObsWindowForm(Form)
        Dim Obs As New List(Of LightCurveBroker.BrokerItem)
        For i As Integer = 0 To 9
            Dim Item As New LightCurveBroker.BrokerItem With {.TargetStarName = "TEST", .Filter = "V", .JDMidExp = 2460371.4 + i * 0.01,
                .FitsFilePath = Path.Combine(Folder, "obs" & i & ".fits"), .CheckStarId = "CHK"}
            Item.TargetStar.StarMag = 12 + 0.3 * Math.Sin(i)
            Item.TargetStar.StarMagError = 0.02
            Item.CheckStar.StarMag = 11.5
            Obs.Add(Item)
        Next
        Assert.True(Win.DrawLightCurve(Obs))
        Assert.Equal(10, Win.NbrObs)

        ' The main window's right-click menu, opened by a right click on the chart away from the points.
        Dim Menu As ContextMenuStrip = CType(GetType(Global.PhotoRT.PhotoRT).GetProperty("RightMouseClickPopUp_CMS", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Main), ContextMenuStrip)
        Dim Choose = Sub(ItemName As String)
                         GetType(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(GetType(ObsWindowForm).GetProperty("Chart1").GetValue(Form), {New MouseEventArgs(MouseButtons.Right, 1, 3, 3, 0)})
                         Assert.Same(Form, Menu.SourceControl)
                         Menu.Items(ItemName).PerformClick()
                         Menu.Close()
                     End Sub

        ' Full view.
        Win.ZoomArea(2460371.42, 2460371.45, 13, 11)
        Win.ZoomMode = True
        Choose("RightClick_FullView")
        Assert.False(Win.ZoomMode)
        Assert.Equal(Win.XAxisMinOvershootValue, Win.XAxisMinZoomValue)
        Assert.True(Win.XAxisMinZoomValue < 2460371.4 AndAlso Win.XAxisMaxZoomValue > 2460371.49)

        ' Properties.
        Choose("RightClick_Properties")
        Assert.True(Form.ObsWinPropertiesFormVisible)
        Assert.Contains(AllControls(Form.ObsWinPropertiesForm), Function(c) TypeOf c Is LSComboBoxCSharp.LineStyleComboBox AndAlso CType(c, ComboBox).Items.Count = 5)
        Form.ObsWinPropertiesForm.Close()

        ' Save image to png file: the picture its handler writes. (Under Mono it is the window's
        ' background only: DrawToBitmap there paints no child controls.)
        Directory.CreateDirectory(Folder)
        Dim Png As String = Path.Combine(Folder, "lightcurve.png")
        Using Bmp As Bitmap = Form.CopyChartAndLabelsToBmp()
            Bmp.Save(Png, Imaging.ImageFormat.Png)
            Using Back As New Bitmap(Png)
                Assert.Equal(Bmp.Size, Back.Size)
                Assert.True(Back.Width > 100 AndAlso Back.Height > 100)
            End Using
        End Using
        Assert.Equal({&H89, &H50, &H4E, &H47}, File.ReadAllBytes(Png).Take(4).Select(Function(b) CInt(b)).ToArray)
        Form.Close()
    End Sub

    Private Shared Function AllControls(Parent As Control) As IEnumerable(Of Control)
        Return Parent.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    <Fact>
    Public Sub SplitColorFitsFile_ThreePlanes_GivesOneFilePerChannel()
        Dim Source As String = WriteStarField("rgb.fits", Planes:=3)
        Dim R As String = Path.Combine(Folder, "R"), G As String = Path.Combine(Folder, "G"), B As String = Path.Combine(Folder, "B")
        For Each d In {R, G, B}
            Directory.CreateDirectory(d)
        Next
        ' One file of the Split button's loop.
        Dim Converter As New FitsColorConverter(Source, New ProgressBar)
        Assert.True(Converter.SplitColorFitsFile(R, G, B, "Bayer Binning", Path.Combine(Folder, "SplitLogFile.txt")))
        Dim Peaks As New List(Of Double)
        For Each d In {R, G, B}
            Dim Channel As FitsFile = Load(Directory.GetFiles(d).Single)
            Assert.Equal(40, Channel.MyFitsImage.Width)
            Peaks.Add(Channel.MyFitsImage.Image(10, 12))
        Next
        Assert.Equal({6000.0, 3000.0, 1500.0}, Peaks.ToArray)
    End Sub

End Class
