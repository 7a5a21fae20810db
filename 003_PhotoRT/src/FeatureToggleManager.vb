Imports System.IO
Imports Newtonsoft.Json.Linq

Public Class FeatureToggleManager

    Private ReadOnly featureToggles As New Dictionary(Of String, Boolean)

    Public Sub New(FTfilePath As String)
        LoadFeatureTogglesFromFile(FTfilePath)

    End Sub

    ''' <summary>
    ''' Reads each top-level JSON property as a name and a Boolean. A missing file, bad JSON or a
    ''' non-Boolean value is traced and ends loading, keeping the entries read before it.
    ''' </summary>
    Private Sub LoadFeatureTogglesFromFile(filePath As String)
        Try
            Dim json As String = File.ReadAllText(filePath)
            Dim jsonObject As JObject = JObject.Parse(json)

            For Each prop As JProperty In jsonObject.Properties()
                Dim key As String = prop.Name
                Dim value As Boolean = Convert.ToBoolean(prop.Value)
                featureToggles(key) = value
            Next
        Catch ex As Exception
            System.Diagnostics.Trace.TraceError("Failed to load feature toggles from '" & filePath & "': " & ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Names never loaded, including after a failed load, count as disabled.
    ''' </summary>
    Public Function IsFeatureEnabled(featureName As String) As Boolean
        If featureToggles.ContainsKey(featureName) Then
            Return featureToggles(featureName)
        End If
        Return False
    End Function

End Class
