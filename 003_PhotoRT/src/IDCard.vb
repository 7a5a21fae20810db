' Serializable record of one photometric target. It holds the target name, catalogue text fields,
' the target and check stars, and lists of reference and comparison stars. The Get methods each
' return a single value. MaxMag, Period and CreationDate are text, so their getters parse them
' into numbers, and the star getters return an empty string when no star exists.
Option Strict On

Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.Win32
Imports APR = PhotoRT.AperturePhotometryRoutines
Imports PhotoRT.Base

<System.Serializable()> _
Public Class IDCard
    Public TargetName As String
    Public NbrRefStars As Integer
    Public NbrCompStars As Integer
    'FILE BASED
    Public TargetStar As APR.PhotometricStar = New APR.PhotometricStar
    Public CheckStar As APR.PhotometricStar = New APR.PhotometricStar
    Public ListOfRefStars As List(Of APR.PhotometricStar) = New List(Of APR.PhotometricStar)
    Public ListOfCompStars As List(Of APR.PhotometricStar) = New List(Of APR.PhotometricStar)

    Public ChartID As String
    Public Comment As String
    Public Origin As String
    Public Designation As String
    Public VariabilityType As String
    Public MinMag As String
    Public MaxMag As String
    Public Period As String
    Public Active As Boolean = True
    Public TargetStarBmV As Double

    Public CreationDate As String
    Public CreatedWith As String
    Public FilePath As String
    ''' <summary>
    ''' Link to another IDCard; nothing here sets or reads it.
    ''' </summary>
    Public IsHomogeneousWith As IDCard
    Public Function GetTargetName() As String
        Return TargetName
    End Function
    Public Function GetStatus() As String
        Return Active.ToString
    End Function


    Public Function GetRAd() As Double
        Return TargetStar.RAd
    End Function
    Public Function GetDEd() As Double
        Return TargetStar.DEd
    End Function
    Public Function GetVarType() As String
        Return VariabilityType
    End Function
    ''' <summary>
    ''' Parses the number in front of MaxMag's first space, falling back to the text before a colon.
    ''' For example, "8.5 V" gives 8.5, and "8.5: V" fails on "8.5:" and then gives 8.5 from the
    ''' colon cut. If the colon step fails too, the result is -1. With no space, no Return runs, so
    ''' the function yields the Double default of 0.
    ''' </summary>
    Public Function GetMagRange() As Double
        Dim d As Double
        Dim i As Integer = MaxMag.IndexOf(" ")
        If Not i < 0 Then
            Dim s As String = MaxMag.Substring(0, i)
            If Double.TryParse(s, d) Then
                Return d
            Else
                Dim j As Integer = MaxMag.IndexOf(":")
                If Not j < 0 Then
                    Dim t As String = MaxMag.Substring(0, j)
                    If Double.TryParse(t, d) Then
                        Return d
                    Else
                        Return -1.0
                    End If
                Else
                    Return -1.0
                End If
            End If
        Else
        End If
    End Function
    Public Function GetPeriod() As Double
        Dim d As Double
        ' A Period that is Nothing or non-numeric makes TryParse fail, so -1 marks a missing
        ' period.
        If Double.TryParse(Period, d) Then
            Return d
        Else
            Return -1.0
        End If
    End Function
    Public Function GetDesignation() As String
        Return Designation
    End Function
    ''' <summary>
    ''' Reports only the ID of the first reference star; the same holds for the first comparison
    ''' star below.
    ''' </summary>
    Public Function GetRefStars() As String
        If IsSomething(ListOfRefStars) AndAlso ListOfRefStars.Count > 0 Then
            Return ListOfRefStars.Item(0).ID
        Else
            Return ""
        End If
    End Function
    Public Function GetCheckStar() As String
        If IsSomething(CheckStar) Then
            Return CheckStar.ID
        Else
            Return ""
        End If
    End Function

    Public Function GetCompStars() As String
        If IsSomething(ListOfCompStars) AndAlso ListOfCompStars.Count > 0 Then
            Return ListOfCompStars.Item(0).ID
        Else
            Return ""
        End If
    End Function

    Public Function GetCreationDate() As Double
        ' The conversion is done by JDfromDateString on the stored CreationDate text.
        GetCreationDate = JDfromDateString(CreationDate)
    End Function
    Public Function GetComment() As String
        GetComment = Comment
    End Function

End Class
