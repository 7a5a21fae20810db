' Loads variable-star ID cards stored as custom XML into IDCard objects. IDCardReaderFast reads
' each file once with a forward-only XmlReader and tracks which section and which star element is
' open, so that repeated child names such as RA or Comment land on the right object. Star
' photometry fields go through SetPSvalue and DoubleParse. IDCardReader turns a star name into a
' file path and keeps the result in IDCardInfo, while LoadAllIDCardsParallel reads a whole folder
' at once. Option Compare Text makes the Select Case name matching and the section tests below
' case-insensitive.
Option Compare Text
Option Strict On
Option Explicit On
Imports System.Collections.Concurrent
Imports System.IO
Imports System.Threading.Tasks
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Xml
Imports PhotoRT.ATR_Classes
Imports PhotoRT.PhotometricCatalogBase
Imports Photorometry2
Imports RectangleFinderTypes
Imports PhotoRT.SearchWithinList
Imports Accord.Statistics
Imports Newtonsoft.Json.Linq
''' <summary>
''' Wraps the fast reader and keeps the last card read, so callers get a success flag instead of an
''' exception.
''' </summary>
Public Class IDCardReader
    ''' <summary>
    ''' Never left Nothing by this class: the constructor sets it, and each read first replaces it
    ''' with an empty card before parsing.
    ''' </summary>
    Public IDCardInfo As IDCard

    Public Sub New()
        IDCardInfo = New IDCard()
    End Sub

    ''' <summary>
    ''' Builds the path as IDCardsFolder\&lt;sanitized name&gt;.xml. For example, a name containing
    ''' characters that are invalid in file names is converted before the lookup. It returns False
    ''' on any failure, such as a missing file or bad content.
    ''' </summary>
    Public Function ReadIDCard(ByVal StarName As String) As Boolean
        Try
            ' replace invalid file name characters in StarName
            Dim Starname1 As String = Base.ConvertToValidFileName(StarName, False)

            Dim idcardFile As String = PhotoRT.IDCardsFolder & "\" & Starname1 & ".xml"

            ' If parsing throws, the assignment on the next line never happens, so IDCardInfo
            ' stays this empty card rather than keeping the previous star's data.
            IDCardInfo = New IDCard()
            IDCardInfo = IDCardReaderFast.ReadIDCardFromCustomXmlFile_XmlReader(idcardFile)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same as ReadIDCard, but takes a full file path and does no name conversion or folder lookup.
    ''' </summary>
    Public Function ReadIDCardFromFolder(ByVal StarNamePath As String) As Boolean
        Try

            IDCardInfo = New IDCard()
            IDCardInfo = IDCardReaderFast.ReadIDCardFromCustomXmlFile_XmlReader(StarNamePath)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class

''' <summary>
''' Stateless parser. All parsing state lives in locals, so separate files can be read concurrently,
''' as LoadAllIDCardsParallel does.
''' </summary>
Public Class IDCardReaderFast
    Public Shared Function ReadIDCardFromCustomXmlFile_XmlReader(filePath As String) As IDCard
        Dim card As New IDCard()
        Dim currentSection As String = ""
        ' Reference star whose RefStar- element is open. It is added to ListOfRefStars when that
        ' element closes.
        Dim currentStar As APR.PhotometricStar = Nothing
        Dim currentCompStar As APR.PhotometricStar = Nothing
        ' Once a CheckStar- element starts this stays True for the rest of the file. Later fields
        ' with no ref or comp star open therefore go to card.CheckStar.
        Dim currentCheckstar As Boolean = False

        Dim currentPos As Double = -1
        Dim currentMaginfo As Double = -1
        ' Set when a ReadElementContent call has already moved the reader to the next node.
        Dim skipRead As Boolean = False

        Using reader As XmlReader = XmlReader.Create(filePath)
            While skipRead OrElse reader.Read()
                skipRead = False
                If reader.NodeType = XmlNodeType.Element Then
                    ' Assume the element's content will be consumed by one of the cases. Container
                    ' elements set this back to False so the reader steps into their children.
                    skipRead = True
                    Select Case reader.Name

                        ' Section names are remembered but never cleared on their end tag, so a
                        ' section stays current until the next one starts.
                        Case "AAVSOinfo", "CompStarsInfo", "ClosingInfo"
                            currentSection = reader.Name
                            skipRead = False

                        Case "TargetName"
                            card.TargetName = reader.ReadElementContentAsString()
                        Case "RA"
                            ' Throws if the text is not a valid XML double. That aborts the whole
                            ' file, and the callers report it as failure or skip it.
                            Dim ra As Double = reader.ReadElementContentAsDouble()
                            ' The AAVSOinfo section takes priority over any open star. After it, a
                            ' ref star wins over a comp star, which wins over the check star.
                            ' Unmatched RA values are discarded.
                            If currentSection = "AAVSOinfo" Then
                                card.TargetStar.RAd = ra
                            ElseIf currentStar IsNot Nothing Then
                                currentStar.RAd = ra
                            ElseIf currentCompStar IsNot Nothing Then
                                currentCompStar.RAd = ra
                            ElseIf currentCheckstar Then
                                card.CheckStar.RAd = ra
                            End If
                        ' Both element names are accepted and write the same declination field.
                        Case "DE", "DEC" ' DE is Depreciated - here for compatibility purposes only
                            Dim de As Double = reader.ReadElementContentAsDouble()
                            If currentSection = "AAVSOinfo" Then
                                card.TargetStar.DEd = de
                            ElseIf currentStar IsNot Nothing Then
                                currentStar.DEd = de
                            ElseIf currentCompStar IsNot Nothing Then
                                currentCompStar.DEd = de
                            ElseIf currentCheckstar Then
                                card.CheckStar.DEd = de
                            End If
                        Case "Designation"
                            card.Designation = reader.ReadElementContentAsString()
                        Case "ChartID"
                            card.ChartID = reader.ReadElementContentAsString()
                        Case "VarType"
                            card.VariabilityType = reader.ReadElementContentAsString()
                        Case "MinMag"
                            card.MinMag = reader.ReadElementContentAsString()
                        Case "MaxMag"
                            card.MaxMag = reader.ReadElementContentAsString()
                        Case "Period"
                            card.Period = reader.ReadElementContentAsString()
                        Case "Comment"
                            Dim comment As String = reader.ReadElementContentAsString()
                            If currentStar IsNot Nothing Then
                                currentStar.Comment = comment
                            ElseIf currentCompStar IsNot Nothing Then
                                currentCompStar.Comment = comment
                            ElseIf currentCheckstar Then
                                card.CheckStar.Comment = comment
                            Else
                                If currentSection = "AAVSOinfo" Then
                                    card.Comment = comment
                                End If
                            End If

                        Case "TargetStarBmV"
                            card.TargetStarBmV = reader.ReadElementContentAsDouble
                        Case "CreationDate"
                            card.CreationDate = reader.ReadElementContentAsString()
                        Case "CreatedWith"
                            card.CreatedWith = reader.ReadElementContentAsString()
                        Case "NbrRefStars"
                            card.NbrRefStars = reader.ReadElementContentAsInt()

                        ' Both names write NbrCompStars, so whichever appears later in the file
                        ' sets the final value.
                        Case "NbrCompStars", "NbrCheckStars"
                            card.NbrCompStars = reader.ReadElementContentAsInt()

                        Case Else
                            ' Star containers and Settings are not consumed, so the loop goes on
                            ' into their child elements.
                            skipRead = False

                            If reader.Name.StartsWith("RefStar-") Then
                                currentStar = New APR.PhotometricStar()

                            ElseIf reader.Name.StartsWith("CheckStar-") Then
                                ' The check star is stored directly on the card and is not
                                ' collected in a list, so a second CheckStar- element replaces the
                                ' first.
                                card.CheckStar = New APR.PhotometricStar()
                                currentCheckstar = True
                            ElseIf reader.Name.StartsWith("CompStar-") Then
                                currentCompStar = New APR.PhotometricStar()

                            ElseIf reader.Name = "Settings" Then
                                ' Settings element is skipped

                            Else
                                ' Capture the name before reading, because
                                ' ReadElementContentAsString moves the reader off this element.
                                Dim fieldName As String = reader.Name
                                Dim value As String = reader.ReadElementContentAsString()
                                skipRead = True

                                ' Same priority as for RA: ref star, then comp star, then check
                                ' star. Fields that arrive when no star is open are read and
                                ' thrown away.
                                Dim targetStar As APR.PhotometricStar = If(currentStar, If(currentCompStar, If(currentCheckstar, card.CheckStar, Nothing)))
                                If targetStar IsNot Nothing Then
                                    SetPSvalue(fieldName, value, targetStar)
                                End If
                            End If
                    End Select

                ElseIf reader.NodeType = XmlNodeType.EndElement Then
                    ' Only ref and comp stars are committed on their end tag. StartsWith is a .NET
                    ' call and is case-sensitive, unlike the Select Case matching above.
                    If reader.Name.StartsWith("RefStar-") Then
                        If currentStar IsNot Nothing Then
                            card.ListOfRefStars.Add(currentStar)
                        End If
                        currentStar = Nothing
                        currentPos = -1
                        currentMaginfo = -1
                    ElseIf reader.Name.StartsWith("CompStar-") Then
                        If currentCompStar IsNot Nothing Then
                            card.ListOfCompStars.Add(currentCompStar)
                        End If
                        currentCompStar = Nothing
                        currentPos = -1
                        currentMaginfo = -1
                    End If
                End If
            End While
        End Using

        Return card
    End Function

    ''' <summary>
    ''' Maps one child element name to a star property. Names with no case here, including the
    ''' listed H/J/K/Z bands, leave the star unchanged.
    ''' </summary>
    Private Shared Sub SetPSvalue(fieldName As String, value As String, ByRef star As APR.PhotometricStar)
        Select Case fieldName
            Case "U"
                star.U = DoubleParse(value)
            Case "Uerr"
                star.Uerr = DoubleParse(value)
            Case "Ucalc"
                star.Ucalc = Base.TrueFalseToTF(value)
            Case "B"
                star.B = DoubleParse(value)
            Case "Berr"
                star.Berr = DoubleParse(value)
            Case "Bcalc"
                star.Bcalc = Base.TrueFalseToTF(value)
            Case "V"
                star.V = DoubleParse(value)
            Case "Verr"
                star.Verr = DoubleParse(value)
            Case "Vcalc"
                star.Vcalc = Base.TrueFalseToTF(value)
            ' Rc/R and Ic/I are aliases that fill the same property.
            Case "Rc", "R"
                star.R = DoubleParse(value)
            Case "Rcerr", "Rerr"
                star.Rerr = DoubleParse(value)
            Case "Rcalc"
                star.Rcalc = Base.TrueFalseToTF(value)
            Case "Ic", "I"
                star.I = DoubleParse(value)
            Case "Icerr", "Ierr"
                star.Ierr = DoubleParse(value)
            Case "Icalc"
                star.Icalc = Base.TrueFalseToTF(value)
            Case "SU"
                star.SU = DoubleParse(value)
            Case "SUerr"
                star.SUerr = DoubleParse(value)
            Case "SUcalc"
                star.SUcalc = Base.TrueFalseToTF(value)
            Case "SG"
                star.SG = DoubleParse(value)
            Case "SGerr"
                star.SGerr = DoubleParse(value)
            Case "SGcalc"
                star.SGcalc = Base.TrueFalseToTF(value)
            Case "SR"
                star.SR = DoubleParse(value)
            Case "SRerr"
                star.SRerr = DoubleParse(value)
            Case "SRcalc"
                star.SRcalc = Base.TrueFalseToTF(value)
            Case "SI"
                star.SI = DoubleParse(value)
            Case "SIerr"
                star.SIerr = DoubleParse(value)
            Case "SIcalc"
                star.SIcalc = Base.TrueFalseToTF(value)
            Case "SZ"
                star.SZ = DoubleParse(value)
            Case "SZerr"
                star.SZerr = DoubleParse(value)
            Case "SZcalc"
                star.SZcalc = Base.TrueFalseToTF(value)
            Case "Disabled"
                star.Disabled = Base.TrueFalseToTF(value)
            Case "Origin"
                Dim origin As PhotometricCatalogBase.CatalogSource
                ' Parsed case-insensitively; an unknown source name leaves Origin at its existing
                ' value.
                If [Enum].TryParse(value, True, origin) Then star.Origin = origin
            Case "Id" : star.ID = value
            Case "Label" : star.Label = value
            Case "H", "Herr", "J", "Jerr", "K", "Kerr", "Z"

                Return
        End Select
    End Sub

    ''' <summary>
    ''' Returns NaN instead of throwing. Blank input gives NaN, " 12.5 " gives 12.5, and "12,5"
    ''' gives NaN, because the invariant culture uses '.' and Float style does not allow thousands
    ''' separators.
    ''' </summary>
    Private Shared Function DoubleParse(input As String) As Double
        If String.IsNullOrWhiteSpace(input) Then Return Double.NaN

        Dim result As Double
        If Double.TryParse(input.Trim(), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, result) Then
            Return result
        Else
            Return Double.NaN
        End If
    End Function

    'Loads all the variable star id cards from custom xml format in folder
    Public Shared Function LoadAllIDCardsParallel(folderPath As String) As List(Of IDCard)
        Try
            Dim xmlFiles As String() = Directory.GetFiles(folderPath, "*.xml")
            Dim idCardsBag As New ConcurrentBag(Of IDCard)()

            ' Files are parsed on several threads. ConcurrentBag gives thread-safe adds, but the
            ' resulting list order does not follow the file order.
            Parallel.ForEach(xmlFiles, Sub(xmlFile)
                                           Try
                                               Dim card As IDCard = ReadIDCardFromCustomXmlFile_XmlReader(xmlFile)
                                               ' FilePath is set only by this loader, not by the
                                               ' single-file read.
                                               card.FilePath = xmlFile
                                               idCardsBag.Add(card)
                                           Catch
                                               ' Skip invalid files
                                           End Try
                                       End Sub)

            Return idCardsBag.ToList()
        Catch
            ' Returns Nothing, not an empty list, if the folder cannot be listed, so callers must
            ' check for Nothing.
            Return Nothing
        End Try
    End Function

End Class
