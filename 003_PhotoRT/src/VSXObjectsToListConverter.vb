' Deserializes, via XmlSerializer, an XML string with a VSXObjects root and repeated VSXObject
' children into a list of records. It then runs ReplaceNullValues on each record, so absent text
' fields read "--".
Imports System.IO
Imports System.Xml.Serialization

Public Class VSXObjectsToListConverter

    Public Function ConvertXmlToList(ByVal xmlString As String) As List(Of VSXObject)
        Dim serializer As New XmlSerializer(GetType(VSXObjectList))
        Dim vsxObjects As List(Of VSXObject) = Nothing

        Try
            Using reader As TextReader = New StringReader(xmlString)
                Dim objectList = CType(serializer.Deserialize(reader), VSXObjectList)

                vsxObjects = objectList.VSXObjects
                For Each obj As VSXObject In vsxObjects
                    obj.ReplaceNullValues()
                Next
            End Using
        Catch ex As Exception
            ' Handle deserialization exception
        End Try

        ' This stays Nothing when the string cannot be deserialized, because the Catch swallows
        ' the error.
        Return vsxObjects
    End Function

End Class

<XmlRoot("VSXObjects")>
Public Class VSXObjectList
    <XmlElement("VSXObject")>
    Public Property VSXObjects As List(Of VSXObject)
End Class
