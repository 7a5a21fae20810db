''' <summary>
''' Base for photometric catalogs. The defaults return False, Nothing or 0, so a subclass that
''' overrides nothing reports no stars.
''' </summary>
Public MustInherit Class PhotometricCatalogBase

    Public CatalogStarsCollected As Boolean = False
    Public ListOfCatalogStars As New List(Of FitsFile.PhoransoStar)

    Public Overridable Function Name() As String
        Return "None"
    End Function

    ''' <summary>
    ''' Members take the values 0-4 in declared order, so reordering them changes their numeric
    ''' values.
    ''' </summary>
    Public Enum CatalogSource
        UCAC4
        AUID
        APASS_DR10
        Panstarrs
        Gaia
    End Enum

    ''' <summary>
    '''  Call its appropriale function to populate the List of Catalog stars.
    '''  In the end, there should be another function that populates them with
    ''' their RA/Dec and their PR/Dec
    ''' </summary>
    Public Overridable Function GetListOfCatalogStarsForImage(ByRef ParentFitsFile As FitsFile, PM As PersistentMemory, ByVal CenterRAd As Double, ByVal CenterDECd As Double, ByVal Radiusd As Double) As Boolean
        ' False means no catalog stars were collected.
        Return False
    End Function

    Public MaxMatchDistanceDegrees As Double

    Public Overridable Function CalcXYPositionsOfCatalogStars(aSolver As AstrometricSolverBase) As Boolean
        Return False
    End Function

    Public Overridable Function FindNearestCatalogStar(ByVal RAd As Double, ByVal DECd As Double, ByVal ImageCenterRAd As Double, ByVal ImageCenterDEd As Double, ByVal ImageRadius As Double) As FitsFile.PhoransoStar
        Return Nothing
    End Function

    ''' <summary>
    ''' The default tolerance of 0 degrees matches nothing unless a subclass overrides it.
    ''' </summary>
    Public Overridable Function FindToleranceDegrees(DistanceFromCenter As Double, ImageRadius As Double) As Double
        Return 0
    End Function

    ''' <summary>
    ''' One catalog star with all bands. Any magnitude or sigma that is never set stays 0, the
    ''' Double default, so a 0 cannot by itself mark a missing value.
    ''' </summary>
    Public Class PCS
        ' found on catalog stars lists - also on 2MASS
        Public Id As String ' AUIDs start "APASS10:", apass dr10 have Name, twomass id (if any), u,g,r,i,z mags with sigmas
        Public Source As PhotometricCatalogBase.CatalogSource
        Public Label As String
        Public RAd As Double
        Public DEd As Double

        ' added for 2mass stars
        Public TwoMassId As Integer
        Public Jmag As Double
        Public Hmag As Double
        Public Kmag As Double
        Public J_sig As Double
        Public H_sig As Double
        Public K_sig As Double

        Public BigUmag As Double
        Public Bmag As Double
        Public Vmag As Double
        Public BigRmag As Double
        Public BigImag As Double

        Public umag As Double
        Public gmag As Double
        Public rmag As Double
        Public imag As Double
        Public zmag As Double

        Public BigU_sig As Double
        Public B_sig As Double
        Public V_sig As Double
        Public BigR_sig As Double
        Public BigI_sig As Double

        Public u_sig As Double
        Public g_sig As Double
        Public r_sig As Double
        Public i_sig As Double
        Public z_sig As Double
        Public BigUcalc As Boolean
        Public Bcalc As Boolean
        Public Vcalc As Boolean
        Public BigRcalc As Boolean
        Public BigIcalc As Boolean
        Public ucalc As Boolean
        Public gcalc As Boolean
        Public rcalc As Boolean
        Public icalc As Boolean
        Public zcalc As Boolean
        Public Comment As String
    End Class

End Class
