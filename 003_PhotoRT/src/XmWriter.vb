' Writes control values to an indented XML settings file that XmReader reads back. Calls must
' follow a fixed order. Initialize sets the path, and SaveConnect creates the file and opens the
' Settings root. Each section is a SaveElement, then Save or SaveAttribute calls, then a
' StopElement. Finally, SaveDisconnect closes the root and the file. Each value becomes a child
' element with text rather than an XML attribute.
Option Compare Text
Imports System.Xml
Public Class XmWriter
    Private XmWriterSettings As New XmlWriterSettings() With {.CloseOutput = True}
    Private XmW As XmlWriter
    Public TheStorageFile As String

    Public Sub Initialize(ByVal TheFile As String)
        TheStorageFile = TheFile
    End Sub

    Public Sub SaveConnect()
        Try
            XmWriterSettings.Indent = True
            XmWriterSettings.NewLineOnAttributes = True
            XmWriterSettings.CloseOutput = True
            ' Creating the writer replaces any existing file at TheStorageFile.
            XmW = XmlWriter.Create((TheStorageFile), XmWriterSettings)
            XmW.WriteStartDocument()
            SaveElement("Settings")
        Catch ex As Exception
            ' A file that can't be created is the caller's to report.
            Throw
        End Try
    End Sub

    Public Sub SaveDisconnect()
        Try
            StopElement()
            XmW.WriteEndDocument()
            XmW.Flush()
            XmW.Close()
            ' Because the path is cleared here, Initialize must be called again before the next
            ' SaveConnect.
            TheStorageFile = ""
        Catch ex As Exception
            PhoransothrowError(ex, False)
        End Try
    End Sub

    Public Sub SaveElement(ByVal ElementName As String)
        Try
            XmW.WriteStartElement(ElementName)
        Catch ex As Exception
            PhoransothrowError(ex, False)
        End Try
    End Sub

    Public Sub StopElement()
        Try
            XmW.WriteEndElement()
        Catch ex As Exception
            PhoransothrowError(ex, False)
        End Try
    End Sub

    Public Sub SaveAttribute(ByVal ElementString As String, ByVal TheVal As Object)
        Try
            ' TheVal is converted to String by VB. Enums become their number and Decimals use
            ' current-culture text, which CDec in XmReader parses with the same culture.
            XmW.WriteElementString(ElementString, TheVal)
        Catch ex As Exception
            PhoransothrowError(ex, False)
        End Try
    End Sub

    Public Sub Save(ByVal AttrName As String, ByRef AttrCtl As Windows.Forms.Control)
        Dim rType As Type = AttrCtl.GetType
        Dim CtlName As String = rType.Name.ToLower
        If CtlName = "checkbox" Then
            SaveAttribute(AttrName, CType(AttrCtl, CheckBox).CheckState) : Exit Sub
        End If
        If CtlName = "textbox" Then
            SaveAttribute(AttrName, CType(AttrCtl, TextBox).Text) : Exit Sub
        End If
        If CtlName = "numericupdown" Then
            SaveAttribute(AttrName, CType(AttrCtl, NumericUpDown).Value) : Exit Sub
        End If
        If CtlName = "combobox" Then
            ' SelectedIndex is -1 when nothing is selected, and that -1 is stored unchanged.
            SaveAttribute(AttrName, CType(AttrCtl, ComboBox).SelectedIndex) : Exit Sub
        End If
        If CtlName = "groupbox" Then
            SaveAttribute(AttrName, CType(AttrCtl, GroupBox).Text) : Exit Sub
        End If
        If CtlName = "radiobutton" Then
            ' This is stored as "True" or "False", which CBool in XmReader.Load parses back.
            SaveAttribute(AttrName, CType(AttrCtl, RadioButton).Checked.ToString) : Exit Sub
        End If
        Dim dummy As String = "a"
        dummy = dummy
    End Sub

End Class
