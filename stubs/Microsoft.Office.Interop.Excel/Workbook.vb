' Stands in for Microsoft Excel's automation interface (Microsoft.Office.Interop.Excel), a host program that is not
' to be had here. Plain stand-in: it keeps the cell values written to it; Save writes those values as a CSV file
' beside the workbook's file (<name>.values.csv), since no .xlsx can be written. A workbook opened from a file
' (.xlsx) brings the charts the file holds, each with its series' names; its cell values are not read.
Imports System.Globalization
Imports System.IO
Imports System.IO.Compression
Imports System.Runtime.InteropServices
Imports System.Text

<ProgId("Excel.Application")>
Public Class Application
    Public ReadOnly Property Workbooks As New Workbooks
    Public Property ScreenUpdating As Boolean = True
    Public Property Calculation As XlCalculation = XlCalculation.xlCalculationAutomatic
    Public Property EnableEvents As Boolean = True
    Public Property DisplayAlerts As Boolean = True
    ''' <summary>The stand-in has no window.</summary>
    Public ReadOnly Property Hwnd As IntPtr = IntPtr.Zero

    Public Sub Quit()
        Workbooks.Clear()
    End Sub
End Class

Public Class Workbooks
    Private ReadOnly Books As New List(Of Workbook)

    Public Function Add() As Workbook
        Dim WB As New Workbook(Me, "")
        Books.Add(WB)
        Return WB
    End Function

    Public Function Open(Filename As String) As Workbook
        If Not File.Exists(Filename) Then Throw New FileNotFoundException("Workbook not found", Filename)
        Dim WB As New Workbook(Me, Path.GetFullPath(Filename))
        Dim C As Xml.Linq.XNamespace = "http://schemas.openxmlformats.org/drawingml/2006/chart"
        Using Zip As ZipArchive = ZipFile.OpenRead(Filename)
            For Each Part As ZipArchiveEntry In Zip.Entries.Where(Function(E) E.FullName.StartsWith("xl/charts/chart"))
                Dim Chart As New ChartObject
                Using S As Stream = Part.Open()
                    For Each Ser As Xml.Linq.XElement In Xml.Linq.XDocument.Load(S).Descendants(C + "ser")
                        CType(Chart.Chart.SeriesCollection(), SeriesCollection).NewSeries().Name = Ser.Element(C + "tx")?.Descendants(C + "v").FirstOrDefault()?.Value
                    Next
                End Using
                WB.Sheets(1).Charts.Items.Add(Chart)
            Next
        End Using
        Books.Add(WB)
        Return WB
    End Function

    Friend Sub Remove(WB As Workbook)
        Books.Remove(WB)
    End Sub

    Friend Sub Clear()
        Books.Clear()
    End Sub
End Class

Public Class Workbook
    Private ReadOnly Owner As Workbooks
    Private ReadOnly Sheet1 As Worksheet
    Private ReadOnly Window1 As New Window

    Friend Sub New(mOwner As Workbooks, mFullName As String)
        Owner = mOwner
        FullName = mFullName
        Sheet1 = New Worksheet(Me)
    End Sub

    Public ReadOnly Property FullName As String

    ''' <summary>The workbook's one sheet (index 1).</summary>
    Public ReadOnly Property Sheets(Index As Object) As Worksheet
        Get
            If CInt(Index) <> 1 Then Throw New ArgumentOutOfRangeException(NameOf(Index))
            Return Sheet1
        End Get
    End Property

    Public ReadOnly Property Windows(Index As Object) As Window
        Get
            Return Window1
        End Get
    End Property

    ''' <summary>Writes the sheet's values to &lt;name&gt;.values.csv beside the workbook's file.</summary>
    Public Sub Save()
        If FullName = "" Then Exit Sub
        File.WriteAllText(Path.ChangeExtension(FullName, ".values.csv"), Sheet1.ToCsv(), Encoding.UTF8)
    End Sub

    Public Sub Close(Optional SaveChanges As Object = Nothing)
        If SaveChanges IsNot Nothing AndAlso CBool(SaveChanges) Then Save()
        Owner.Remove(Me)
    End Sub
End Class

Public Class Window
    Public Property Zoom As Object = 100
End Class

Public Class Worksheet
    Friend Const MaxRows As Integer = 1048576, MaxCols As Integer = 16384
    Friend ReadOnly Values As New Dictionary(Of Long, Object)

    Friend Sub New(mParent As Workbook)
        Parent = mParent
    End Sub

    Public ReadOnly Property Parent As Workbook
    Public Property EnableCalculation As Boolean = True
    Public ReadOnly Property StandardHeight As Double = 15
    Public ReadOnly Property Cells As Range
        Get
            Return New Range(Me, 1, 1, MaxRows, MaxCols)
        End Get
    End Property
    Public ReadOnly Property Rows As Range
        Get
            Return New Range(Me, 1, 1, MaxRows, MaxCols, Global.Microsoft.Office.Interop.Excel.Range.Kind.Rows)
        End Get
    End Property
    Public ReadOnly Property Columns As Range
        Get
            Return New Range(Me, 1, 1, MaxRows, MaxCols, Global.Microsoft.Office.Interop.Excel.Range.Kind.Columns)
        End Get
    End Property

    ''' <summary>The rectangle spanning Cell1 and Cell2 (both ranges of this sheet).</summary>
    Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
        Get
            Dim A As Range = CType(Cell1, Range), B As Range = If(Cell2 Is Nothing, A, CType(Cell2, Range))
            Return New Range(Me, Math.Min(A.Row1, B.Row1), Math.Min(A.Col1, B.Col1), Math.Max(A.Row2, B.Row2), Math.Max(A.Col2, B.Col2))
        End Get
    End Property

    Friend ReadOnly Charts As New ChartObjects

    ''' <summary>The chart objects on the sheet.</summary>
    Public Function ChartObjects() As ChartObjects
        Return Charts
    End Function

    Friend Shared Function Key(Row As Integer, Col As Integer) As Long
        Return (CLng(Row) << 16) Or Col
    End Function

    Friend Function ToCsv() As String
        Dim LastRow As Integer = 0, LastCol As Integer = 0
        For Each K In Values.Keys
            LastRow = Math.Max(LastRow, CInt(K >> 16))
            LastCol = Math.Max(LastCol, CInt(K And &HFFFF))
        Next
        Dim SB As New StringBuilder
        For R As Integer = 1 To LastRow
            Dim Fields As New List(Of String)
            For C As Integer = 1 To LastCol
                Dim V As Object = Nothing
                Values.TryGetValue(Key(R, C), V)
                Dim S As String = Convert.ToString(V, CultureInfo.InvariantCulture)
                If S.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then S = """" & S.Replace("""", """""") & """"
                Fields.Add(S)
            Next
            SB.AppendLine(String.Join(",", Fields))
        Next
        Return SB.ToString()
    End Function
End Class
