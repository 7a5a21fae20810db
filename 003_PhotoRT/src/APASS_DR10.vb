''' <summary>
''' Wraps the APASS DR10 catalog: the constructor creates an APASS_Cache, which makes its cache
''' folder if absent, and RetrieveAPASS10data passes the RA/Dec box straight to it, getting stars
''' from a cached file or a fresh server query, or Nothing on failure. DR10Star and DR10Filter hold
''' each star's J2000 position and per-filter magnitude and error; their parameterless constructors
''' let XmlSerializer read and write them in the cache files.
''' </summary>
Public Class APASS_DR10
    Inherits UCAC4PhotometricCatalog

    Dim APASS_DR10_Cache As APASS_Cache

    Public Sub New()
        APASS_DR10_Cache = New APASS_Cache
    End Sub

    Public Overrides Function Name() As String
        Return "APASS DR10"
    End Function


    Public Function RetrieveAPASS10data(RAdegMin As Double, RADegMax As Double, DEdegMin As Double, DEdegMax As Double) As List(Of DR10Star)
        Return APASS_DR10_Cache.RetrieveAPASS10data(RAdegMin, RADegMax, DEdegMin, DEdegMax)
    End Function

    <Serializable()>
    Public Class DR10Star
        Public Name As String
        Public RA_J2000 As Double
        Public DEC_J2000 As Double
        Public Filters As List(Of DR10Filter)
        Public Sub New()
            Filters = New List(Of DR10Filter)
        End Sub
    End Class

    <Serializable()>
    Public Class DR10Filter
        Public filterName As String
        Public Mag As Double
        Public MagErr As Double
        Public Sub New()

        End Sub
    End Class

End Class
