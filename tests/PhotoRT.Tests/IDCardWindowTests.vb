Imports System.IO
Imports System.Reflection
Imports Xunit

''' <summary>
''' Tools > Import Torviren star sequences, through the window's own handlers.
''' </summary>
<Collection("Program windows")>
Public Class IDCardWindowTests

    Private Shared ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "PhotoRT.IDCardWindowTests." & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Main.ScaleX = 1 : Main.ScaleY = 1
        ' The program's own feature file: with no network here, its internet test is skipped.
        Directory.CreateDirectory(Folder)
        File.WriteAllText(Path.Combine(Folder, "PhoransoFeatures.json"), "{""SkipInternetTests"": true}")
        Main.FeatureToggleManager = New FeatureToggleManager(Path.Combine(Folder, "PhoransoFeatures.json"))
        ' The folders as the program's start sets them; the cards memory always reads these.
        Main.DocumentsFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Phoranso")
        Main.IDCardsFolder = Path.Combine(Main.DocumentsFolder, "IDCards")
        Directory.CreateDirectory(Path.Combine(Main.IDCardsFolder, "Inactives"))
        Main.mIDCardsMemory = New IDCardsMemory(Main.IDCardsFolder, New Logger)
        Main.mIDCardsMemory.InitializeIDCardsMemory()
    End Sub

    ''' <summary>Runs the handler Name of Window as its control's event does.</summary>
    Private Shared Sub Handler(Window As Object, Name As String, Optional Args As EventArgs = Nothing)
        Window.GetType().GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Window, {Nothing, If(Args, EventArgs.Empty)})
    End Sub

    Private Shared Function Member(Target As Object, Name As String) As Object
        Return Target.GetType().GetField(Name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase).GetValue(Target)
    End Function

    <Fact>
    Public Sub TorvirenImport_OfASequenceFile_CreatesItsCard()
        ' One target record (fields 1-2 names, 3 designation, 4 chart, 6-7 RA/Dec, 18-27 usage of the
        ' comparison lines that follow, 28 comment) and its three comparison records.
        File.Delete(Path.Combine(Main.IDCardsFolder, "SS Cyg.xml"))
        Main.mIDCardsMemory.InitializeIDCardsMemory()
        Dim Usage As String() = {"R", "CK", "C", "", "", "", "", "", "", ""}
        Dim Target As String = "Target#SS Cyg#SS Cyg#000-BCP-220#X1#x#21 42 42.8#+43 35 09.9" & String.Concat(Enumerable.Repeat("#", 10)) & "#" & String.Join("#", Usage) & "#this is a comment"
        Dim Comp As Func(Of String, String, String, String, String) =
            Function(Name, Label, Ra, V) $"Comparison#{Name}#{Label}#{Ra}#+43 34 30.0#12.5#{V}#11.9#11.6##c####13.0#12.2#11.8#11.7"
        Dim SeqFile As String = Path.Combine(Folder, "sequences.txt")
        File.WriteAllLines(SeqFile, {Target, Comp("000-BCP-301", "119", "21 42 47.0", "11.870"), Comp("000-BCP-302", "124", "21 42 30.0", "12.401"), Comp("000-BCP-303", "130", "21 42 36.0", "13.010")})
        Main.PM.LPImportForm.LPExportFilePath = SeqFile
        ClickMenu(Main, "ImportTorvirenPhotometryStarSequences_TSMI_Click")
        Dim Form As TorvirenPhotometryImportForm = CType(Member(Main, "mTorvirenPhotometryImportForm"), TorvirenPhotometryImportForm)
        Using Answer As New ModalAnswerer
            Handler(Form, "Import_Btn_Click")
            Assert.Equal("Successfully created 1 new ID Cards", Answer.Said.Single)
        End Using
        Dim Card As IDCard = Nothing
        Assert.True(Main.mIDCardsMemory.IDCardExists("SS Cyg", Card))
        Assert.Equal("Imported from TorvirenPhotometry", Card.Comment)
        Assert.Equal("000-BCP-301", Card.ListOfRefStars.Single.ID)
        Assert.Equal("000-BCP-302", Card.CheckStar.ID)
        Assert.Equal(12.401, Card.CheckStar.V, 3)
        Assert.Equal("000-BCP-303", Card.ListOfCompStars.Single.ID)
        Assert.Equal(325.67833, Card.TargetStar.RAd, 3)
    End Sub
End Class
