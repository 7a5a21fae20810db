Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports Newtonsoft.Json

Public Class FitsPathManager
    Private ReadOnly MappingFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Phoranso", "TransientsDetection_FitsPathMapping.json")
    Private _mappings As Dictionary(Of String, String)
    Private _loadFailed As Boolean

    Public Sub New()
        If File.Exists(MappingFile) Then
            Try
                Dim json As String = File.ReadAllText(MappingFile)
                _mappings = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(json)
            Catch
                _loadFailed = True
                _mappings = New Dictionary(Of String, String)
            End Try
        Else
            _mappings = New Dictionary(Of String, String)
        End If
    End Sub

    ' Generates a 32-character hash for a full path and records the mapping
    Public Function GetHash(path As String) As String
        Using sha As SHA256 = SHA256.Create()
            Dim hashBytes As Byte() = sha.ComputeHash(Encoding.UTF8.GetBytes(path))
            Dim hashHex As String = BitConverter.ToString(hashBytes).Replace("-", "").Substring(0, 32)
            If Not _mappings.ContainsKey(hashHex) Then
                _mappings(hashHex) = path
                Save()
            End If
            Return hashHex
        End Using
    End Function

    ' Returns the full path for a given hash
    Public Function GetPath(hash As String) As String
        Return If(_mappings.ContainsKey(hash), _mappings(hash), Nothing)
    End Function

    ' Saves the mapping table
    Private Sub Save()
        ' Keep the existing file untouched if it could not be loaded
        If _loadFailed Then Return
        File.WriteAllText(MappingFile, JsonConvert.SerializeObject(_mappings, Formatting.Indented))
    End Sub
End Class
