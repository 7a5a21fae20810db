''' <summary>
''' Presents a photometric catalog reported under the name "ATLAS" through the
''' PhotometricCatalogBase contract, overriding the call that fills the catalog star list from an
''' image's centre and radius and the call that looks up the catalog star nearest a given RA and
''' Dec.
''' </summary>
Public Class ATLASPhotometricCatalog
    Inherits PhotometricCatalogBase

    Public Sub New()

    End Sub

    Public Overrides Function Name() As String
        Return "ATLAS"
    End Function


    Public Overrides Function GetListOfCatalogStarsForImage(ByRef ParentFitsFile As FitsFile, PM As PersistentMemory, ByVal CenterRAd As Double, ByVal CenterDECd As Double, ByVal Radiusd As Double) As Boolean
        Try

        Catch ex As Exception

        End Try
    End Function

    Public Overrides Function FindNearestCatalogStar(RAd As Double, DECd As Double, ImageCenterRAd As Double, ImageCenterDEd As Double, ImageRadius As Double) As FitsFile.PhoransoStar
        Try

        Catch ex As Exception

        End Try

    End Function

End Class
