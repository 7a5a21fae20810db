''' <summary>
''' Wraps a System.Array whose lower bound is 1, so valid indexes run from 1 to Length. The base
''' class holds the array in the public cArray field and reports its bounds. Each subclass fixes the
''' element type to Double, Integer or Boolean and reads and writes through cSet and cGet. The
''' parameterless constructor leaves cArray as Nothing, so the bound methods need a sized
''' constructor to have run first.
''' </summary>
Public Class CArray

    Public cArray As Array

    Public Sub New()
        '' Place holder
    End Sub

    '' 1-based array
    Public Sub New(ByVal Length As Integer)
        cArray = Array.CreateInstance(GetType(Object), {Length}, {1})
    End Sub 'New

    Public Function cGetUpperBound() As Integer
        ' For Length 5 the stored bounds are 1 and 5; this returns 5, and cGetLowerBound returns
        ' 1.
        Return cArray.GetUpperBound(0)
    End Function

    Public Function cGetLowerBound() As Integer
        Return cArray.GetLowerBound(0)
    End Function
End Class

Public Class CArrayDouble
    Inherits CArray
    ''' 1-based array
    Public Sub New(ByVal Length As Integer)
        cArray = Array.CreateInstance(GetType(Double), {Length}, {1})
    End Sub 'New

    Public Sub cSet(ByVal Index As Integer, ByVal Value As Double)
        cArray.SetValue(Value, Index)
    End Sub

    Public Function cGet(ByVal Index As Integer) As Double
        ' GetValue returns an Object that is converted back to Double on return; an index of 0 or
        ' Length + 1 lies outside the bounds and raises an exception.
        Return cArray.GetValue(Index)
    End Function
End Class

Public Class CArrayInteger
    Inherits CArray
    ''' 1-based array
    Public Sub New(ByVal Length As Integer)
        cArray = Array.CreateInstance(GetType(Integer), {Length}, {1})
    End Sub 'New

    Public Sub cSet(ByVal Index As Integer, ByVal Value As Integer)
        cArray.SetValue(Value, Index)
    End Sub

    Public Function cGet(ByVal Index As Integer) As Integer
        Return cArray.GetValue(Index)
    End Function
End Class

Public Class CArrayBoolean
    Inherits CArray
    ''' 1-based array
    Public Sub New(ByVal Length As Integer)
        cArray = Array.CreateInstance(GetType(Boolean), {Length}, {1})
    End Sub 'New

    Public Sub cSet(ByVal Index As Integer, ByVal Value As Boolean)
        cArray.SetValue(Value, Index)
    End Sub

    Public Function cGet(ByVal Index As Integer) As Boolean
        Return cArray.GetValue(Index)
    End Function
End Class
