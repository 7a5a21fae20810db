' Stands in for Excel's chart objects and constants (Microsoft.Office.Interop.Excel), a host program that is not to
' be had here. Plain stand-in: a chart keeps the series and settings given to it and draws nothing.

''' <summary>The charts of a sheet.</summary>
Public Class ChartObjects
    Implements IEnumerable
    Friend ReadOnly Items As New List(Of ChartObject)
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Items.GetEnumerator()
    End Function
End Class

Public Class ChartObject
    Public Property Top As Double
    Public Property Left As Double
    Public ReadOnly Property Chart As New Chart
End Class

Public Class Chart
    Private ReadOnly Series As New SeriesCollection
    Private ReadOnly AxisList As New Dictionary(Of XlAxisType, Axis)
    Public Property HasLegend As Boolean
    Public ReadOnly Property Legend As New Legend
    Public Property HasTitle As Boolean
    Public ReadOnly Property ChartTitle As New ChartTitle

    ''' <summary>Without an index the collection of series; with one, the series at that 1-based index.</summary>
    Public Function SeriesCollection(Optional Index As Object = Nothing) As Object
        If Index Is Nothing Then Return Series
        Return Series(CInt(Index))
    End Function

    Public Function Axes(Type As XlAxisType, Optional AxisGroup As XlAxisGroup = XlAxisGroup.xlPrimary) As Axis
        If Not AxisList.ContainsKey(Type) Then AxisList(Type) = New Axis
        Return AxisList(Type)
    End Function
End Class

Public Class SeriesCollection
    Implements IEnumerable
    Private ReadOnly Items As New List(Of Series)
    Default Public ReadOnly Property Item(Index As Integer) As Series
        Get
            Return Items(Index - 1)
        End Get
    End Property
    Public Function NewSeries() As Series
        Dim S As New Series
        Items.Add(S)
        Return S
    End Function
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Items.GetEnumerator()
    End Function
End Class

Public Class Series
    Private mXValues, mValues As Object
    Public Property Name As String
    Public Property ChartType As XlChartType
    Public Property MarkerStyle As XlMarkerStyle
    Public Property MarkerSize As Integer = 5
    Public Property MarkerForegroundColor As Integer
    Public Property MarkerBackgroundColor As Integer
    Public ReadOnly Property Border As New Border

    ''' <summary>Set to a Range or an array; read back as an array of the values.</summary>
    Public Property XValues As Object
        Get
            Return mXValues
        End Get
        Set(value As Object)
            mXValues = If(TypeOf value Is Range, CType(value, Range).ValuesList(), value)
        End Set
    End Property
    Public Property Values As Object
        Get
            Return mValues
        End Get
        Set(value As Object)
            mValues = If(TypeOf value Is Range, CType(value, Range).ValuesList(), value)
        End Set
    End Property

    Public Function ErrorBar(Direction As XlErrorBarDirection, Include As XlErrorBarInclude, Type As XlErrorBarType, Optional Amount As Object = Nothing, Optional MinusValues As Object = Nothing) As Object
        Return Nothing
    End Function
End Class

Public Class Axis
    Public Property MinimumScale As Double
    Public Property MaximumScale As Double
    Public Property MajorUnit As Double
    Public Property CrossesAt As Double
    Public Property MajorTickMark As XlTickMark
    Public ReadOnly Property TickLabels As New TickLabels
End Class

Public Class TickLabels
    Public Property NumberFormat As Object
End Class

Public Class Legend
    Public Property Position As XlLegendPosition
End Class

Public Class ChartTitle
    Public Property Text As String
End Class

Public Enum XlCalculation
    xlCalculationAutomatic
    xlCalculationManual
End Enum
Public Enum XlHAlign
    xlHAlignLeft
    xlHAlignCenter
End Enum
Public Enum XlBordersIndex
    xlEdgeBottom
End Enum
Public Enum XlLineStyle
    xlContinuous
End Enum
Public Enum XlBorderWeight
    xlHairline
    xlThin
    xlMedium
    xlThick
End Enum
Public Enum XlRgbColor
    rgbBlack = 0
End Enum
Public Enum XlChartType
    xlXYScatterSmooth
End Enum
Public Enum XlMarkerStyle
    xlMarkerStyleNone
    xlMarkerStyleTriangle
    xlMarkerStyleStar
End Enum
Public Enum XlLegendPosition
    xlLegendPositionRight
End Enum
Public Enum XlAxisType
    xlCategory
    xlValue
End Enum
Public Enum XlAxisGroup
    xlPrimary
End Enum
Public Enum XlTickMark
    xlTickMarkCross
End Enum
Public Enum XlErrorBarDirection
    xlY
End Enum
Public Enum XlErrorBarInclude
    xlErrorBarIncludeBoth
End Enum
Public Enum XlErrorBarType
    xlErrorBarTypeCustom
End Enum
