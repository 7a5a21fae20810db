' Stands in for Excel's Range and its formatting objects (Microsoft.Office.Interop.Excel), a host program that is
' not to be had here. Values go to the sheet; formatting is accepted and kept on the Range object only.

''' <summary>A rectangle of cells (or the rows or columns of a sheet) from Row1/Col1 to Row2/Col2, 1-based.</summary>
Public Class Range
    Friend Enum Kind
        Cells
        Rows
        Columns
    End Enum

    Private ReadOnly Sheet As Worksheet
    Private ReadOnly CountBy As Kind
    Friend ReadOnly Row1, Col1, Row2, Col2 As Integer

    Friend Sub New(mSheet As Worksheet, R1 As Integer, C1 As Integer, R2 As Integer, C2 As Integer, Optional mCountBy As Kind = Kind.Cells)
        Sheet = mSheet : Row1 = R1 : Col1 = C1 : Row2 = R2 : Col2 = C2 : CountBy = mCountBy
    End Sub

    ''' <summary>A cell relative to the top-left cell; of a Rows or Columns range, the row or column. Setting it sets
    ''' the cell's value.</summary>
    Default Public Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Object
        Get
            If ColumnIndex Is Nothing Then
                Dim I As Integer = CInt(RowIndex) - 1
                If CountBy = Kind.Columns Then Return New Range(Sheet, Row1, Col1 + I, Row2, Col1 + I)
                If CountBy = Kind.Rows Then Return New Range(Sheet, Row1 + I, Col1, Row1 + I, Col2)
                Dim W As Integer = Col2 - Col1 + 1
                Return New Range(Sheet, Row1 + I \ W, Col1 + I Mod W, Row1 + I \ W, Col1 + I Mod W)
            End If
            Dim R As Integer = Row1 + CInt(RowIndex) - 1, C As Integer = Col1 + CInt(ColumnIndex) - 1
            Return New Range(Sheet, R, C, R, C)
        End Get
        Set(value As Object)
            CType(Item(RowIndex, ColumnIndex), Range).Value = value
        End Set
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Select Case CountBy
                Case Kind.Rows : Return Row2 - Row1 + 1
                Case Kind.Columns : Return Col2 - Col1 + 1
                Case Else : Return (Row2 - Row1 + 1) * (Col2 - Col1 + 1)
            End Select
        End Get
    End Property

    ''' <summary>One cell: its value. Several: a 2-D array, 1-based as Excel gives it. Setting a 2-D array fills
    ''' the range from its top-left cell; setting a single value fills every cell.</summary>
    Public Property Value(Optional RangeValueDataType As Object = Nothing) As Object
        Get
            If Row1 = Row2 AndAlso Col1 = Col2 Then Return CellValue(Row1, Col1)
            Dim A As Array = Array.CreateInstance(GetType(Object), {Row2 - Row1 + 1, Col2 - Col1 + 1}, {1, 1})
            For R As Integer = Row1 To Row2
                For C As Integer = Col1 To Col2
                    A.SetValue(CellValue(R, C), R - Row1 + 1, C - Col1 + 1)
                Next
            Next
            Return A
        End Get
        Set(value As Object)
            Dim A As Array = TryCast(value, Array)
            If A IsNot Nothing AndAlso A.Rank = 2 Then
                For I As Integer = 0 To Math.Min(A.GetLength(0), Row2 - Row1 + 1) - 1
                    For J As Integer = 0 To Math.Min(A.GetLength(1), Col2 - Col1 + 1) - 1
                        SetCell(Row1 + I, Col1 + J, A.GetValue(A.GetLowerBound(0) + I, A.GetLowerBound(1) + J))
                    Next
                Next
            Else
                For R As Integer = Row1 To Row2
                    For C As Integer = Col1 To Col2
                        SetCell(R, C, value)
                    Next
                Next
            End If
        End Set
    End Property

    ''' <summary>The values of the range, row by row (what a chart series plots). Excel gives them 1-based; here they
    ''' are 0-based, as Mono's LINQ takes a 1-based 1-D array for an IList(Of Object) and aborts the process.</summary>
    Friend Function ValuesList() As Array
        Dim L As New List(Of Object)
        For R As Integer = Row1 To Row2
            For C As Integer = Col1 To Col2
                L.Add(CellValue(R, C))
            Next
        Next
        Return L.ToArray()
    End Function

    Public Sub ClearContents()
        For R As Integer = Row1 To Math.Min(Row2, Row1 + 65535)
            For C As Integer = Col1 To Col2
                Sheet.Values.Remove(Worksheet.Key(R, C))
            Next
        Next
    End Sub

    Private Function CellValue(R As Integer, C As Integer) As Object
        Dim V As Object = Nothing
        Sheet.Values.TryGetValue(Worksheet.Key(R, C), V)
        Return V
    End Function

    Private Sub SetCell(R As Integer, C As Integer, V As Object)
        If V Is Nothing Then Sheet.Values.Remove(Worksheet.Key(R, C)) Else Sheet.Values(Worksheet.Key(R, C)) = V
    End Sub

    ''' <summary>Position in points, with Excel's default row height and column width.</summary>
    Public ReadOnly Property Top As Double
        Get
            Return (Row1 - 1) * Sheet.StandardHeight
        End Get
    End Property
    Public ReadOnly Property Left As Double
        Get
            Return (Col1 - 1) * 48.0
        End Get
    End Property

    Public Property NumberFormat As Object
    Public Property HorizontalAlignment As Object
    Public Property ColumnWidth As Object
    Public ReadOnly Property Font As New Font
    Public ReadOnly Property Interior As New Interior
    Private ReadOnly BorderList As New Dictionary(Of XlBordersIndex, Border)
    Public ReadOnly Property Borders(Index As XlBordersIndex) As Border
        Get
            If Not BorderList.ContainsKey(Index) Then BorderList(Index) = New Border
            Return BorderList(Index)
        End Get
    End Property
End Class

Public Class Font
    Public Property Bold As Object
    Public Property Italic As Object
    Public Property Size As Object
    Public Property Color As Object
End Class

Public Class Interior
    Public Property Color As Object
End Class

Public Class Border
    Public Property LineStyle As Object
    Public Property Color As Object
    Public Property TintAndShade As Object
    Public Property Weight As Object
End Class
