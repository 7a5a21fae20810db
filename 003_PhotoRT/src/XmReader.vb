' Reads a settings file back through two separate routes. LoadConnect parses the whole file into
' xmlDoc. LoadElement opens a forward-only XmR on the same path, positions it on a named element
' and remembers that name, which LoadAttribute and Load then use to query xmlDoc. LoadConnect must
' precede LoadElement, and LoadElement must precede LoadAttribute. Option Compare Text makes VB
' string = comparisons here case-insensitive.
Option Compare Text
Imports System.IO
Imports System.Xml

Public Class XmReader

    Private XmReaderSettings As New XmlReaderSettings() With {.CloseInput = True}
    Private XmR As XmlReader
    Public XMLFile As String
    Public LastReadElement As String
    Private xmlDoc As New XmlDocument()

    Public Sub LoadConnect(ByVal TheFile As String)
        Try
            XmReaderSettings.CloseInput = True
            XMLFile = TheFile
            xmlDoc.Load(XMLFile)
        Catch ex As Exception
            PhoransothrowError(ex, False)
        End Try
    End Sub

    Public Sub LoadDisconnect()
        Try
            XmR.Close()
            XmR.Dispose()
            XmR = Nothing
        Catch ex As Exception
            PhoransothrowError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Each call reopens the file from the top, so sections can be visited in any order. For
    ''' example, LoadElement("Camera") stops on the first &lt;Camera&gt; or &lt;camera&gt; and sets
    ''' LastReadElement. If no match exists, the reader reaches end of file and LastReadElement
    ''' keeps its earlier value.
    ''' </summary>
    Public Sub LoadElement(ByVal ElementName As String)
        StopElement()
        XmR = XmlReader.Create((XMLFile), XmReaderSettings)
        Try
            While XmR.Read
                If XmR.NodeType = XmlNodeType.EndElement Then
                Else
                    If XmR.NodeType = XmlNodeType.Element Then
                        If XmR.Name = ElementName Then
                            LastReadElement = ElementName
                            Exit While
                        End If
                    End If
                End If
            End While
        Catch ex As Exception
            LoadDisconnect()
            PhoransothrowError(ex, True)
        End Try
    End Sub

    Public Sub StopElement(Optional ByVal ElementName As String = "")
        If Not IsNothing(XmR) Then
            XmR.Close()
            XmR.Dispose()
            XmR = Nothing
        End If
    End Sub

    Private Sub ReloadLastElement()
        LoadElement(LastReadElement)
    End Sub

    ''' <summary>
    ''' Scans forward from the reader's position for an element named ElementString and returns its
    ''' text. If end of file comes first, it reopens at LastReadElement and scans once more, because
    ''' bare allows exactly one retry. Exit Try skips the line that would blank a found value.
    ''' </summary>
    Public Function LoadAttribute_old(ByVal ElementString As String) As String
        Dim TheResult As String
        Try
            Dim bare As Boolean = True
            While True
                While XmR.Read
                    If XmR.NodeType = XmlNodeType.EndElement Then
                    Else
                        If XmR.NodeType = XmlNodeType.Element And XmR.Name = ElementString Then
                            Dim ReadStr As String = XmR.ReadElementString
                            TheResult = ReadStr
                            Exit Try
                        End If
                    End If
                End While
                If bare = False Then Exit While
                bare = False
                ReloadLastElement()
            End While
            TheResult = ""
        Catch ex As Exception
            XmR.Close()
            PhoransothrowError(ex, False)
            TheResult = 1
        End Try
        Return TheResult
    End Function

    ''' <summary>
    ''' Despite its name, this reads child element text, which is what XmWriter.SaveAttribute
    ''' writes. It takes the first element named LastReadElement anywhere in xmlDoc, so a section
    ''' name that appears twice resolves to the first one. XPath matching is case-sensitive, unlike
    ''' LoadElement. A missing section or child yields the empty TheResult.
    ''' </summary>
    Public Function LoadAttribute(ByVal attributeName As String) As String

        Dim TheResult As String = ""
        ' Find the node with the given attribute name
        Dim node As XmlNode = xmlDoc.SelectSingleNode($"//{LastReadElement}")

        If node IsNot Nothing Then

            ' Retrieve the attribute's value
            Dim attributeNode As XmlNode = node.SelectSingleNode($"./{attributeName}")
            If attributeNode IsNot Nothing Then
                TheResult = attributeNode.InnerText
            Else
                ' Attribute not found
            End If
        Else
            ' Node not found
        End If

        Return TheResult
    End Function

    ''' <summary>
    ''' Counterpart of XmWriter.Save. It dispatches on the exact runtime type name, so subclassed
    ''' controls are not restored. An empty or non-numeric stored value makes CInt, CDec or CBool
    ''' throw, and nothing here catches it.
    ''' </summary>
    Public Sub Load(ByVal AttrName As String, ByRef AttrCtl As Windows.Forms.Control)
        Dim rType As Type = AttrCtl.GetType
        Dim CtlName As String = rType.Name.ToLower
        If CtlName = "checkbox" Then
            ' CInt maps the stored enum number back to a CheckState; for example, "1" becomes
            ' Checked.
            CType(AttrCtl, CheckBox).CheckState = CInt(LoadAttribute(AttrName)) : Exit Sub
        End If
        If CtlName = "textbox" Then
            CType(AttrCtl, TextBox).Text = LoadAttribute(AttrName) : Exit Sub
        End If
        If CtlName = "radiobutton" Then
            CType(AttrCtl, RadioButton).Checked = CBool(LoadAttribute(AttrName)) : Exit Sub
        End If
        If CtlName = "combobox" Then
            ' A stored -1 clears the selection, and an index past the item count throws.
            CType(AttrCtl, ComboBox).SelectedIndex = CInt(LoadAttribute(AttrName)) : Exit Sub
        End If
        If CtlName = "numericupdown" Then
            ' The stored Decimal text is converted by CDec, so "2.5" restores as 2.5. A value outside
            ' Minimum..Maximum throws.
            CType(AttrCtl, NumericUpDown).Value = CDec(LoadAttribute(AttrName)) : Exit Sub
        End If
        Dim dummy As String = "a"
        dummy = dummy
    End Sub

    ''' <summary>
    ''' Read, ValueRead and NameRead act on XmR and need a prior LoadElement, because StopElement
    ''' leaves XmR as Nothing.
    ''' </summary>
    Public Function Read() As Boolean
        Return XmR.Read
    End Function

    Public Function ValueRead() As String
        Return XmR.Value
    End Function

    Public Function NameRead() As String
        Return XmR.Name
    End Function

End Class
