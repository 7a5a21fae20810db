Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Xml.Linq
Imports System.Xml.Serialization


''' <summary>
''' Serves APASS DR10 star lists for RA/Dec boxes. Each cache file is an XML-serialized List(Of
''' DR10Star), and its name encodes the box's four bounds, so a lookup only needs the filenames.
''' </summary>
Public Class APASS_Cache

    Dim CacheFolder As String

    Public Sub New()
        ' Every *.xml file in this folder is treated as a cache file, and its name is decoded as
        ' bounds by CacheFileExists.
        CacheFolder = PhotoRT.DocumentsFolder + "\APASS_DR10_Cache\"
        If Not Directory.Exists(CacheFolder) Then
            CreateSubfolderWithPermissionsOfParentFolder(CacheFolder)
        End If
    End Sub

    ''' <summary>
    ''' First checks if the data are available in a locally stored cache file that covers (at least) the requested area.
    ''' If that is not the case, it will query the APASS DR10 server and store the retrieved data in the local cache for future use.
    ''' </summary>
    Public Function RetrieveAPASS10data(RAdegMin As Double, RAdegMax As Double, DEdegMin As Double, DEdegMax As Double) As List(Of APASS_DR10.DR10Star)
        ' Any exception ends in Nothing, whether it comes from the lookup, deserialization, the
        ' download or the cache write. Callers must test for Nothing rather than for an empty
        ' list.
        Try
            DebugLogger.DebugLog_Add(GMN("RetrieveAPASS10data"), "in")

            ' The lookup uses the bounds as passed, before the swap and the 0.1 degree widening
            ' below.
            Dim cacheFile As String = CacheFileExists(RAdegMin, RAdegMax, DEdegMin, DEdegMax)

            If IsSomething(cacheFile) Then
                'A file with sufficient data was found. Retrieve its content.
                DebugLogger.DebugLog_Add(GMN("RetrieveAPASS10data"), "cache file found")
                Using cacheFileStream As New FileStream(cacheFile, FileMode.Open)
                    Dim xmlSerializer As New XmlSerializer(GetType(List(Of APASS_DR10.DR10Star)))
                    Return DirectCast(xmlSerializer.Deserialize(cacheFileStream), List(Of APASS_DR10.DR10Star))
                End Using
            End If

            'Neither suitable local cache files were found, nor cache file contents loaded. 
            'Check for the following due to the APASS bug where sometimes no data are returned (even when some stars are there),
            'and DR10.aspx server even fails to send an error message.
            Dim RepeatedQueryToHopefullyFetchSomeDataBecauseAPASS10serverDoesntSendAnythingWhenQueryFails As Boolean = False

            DebugLogger.DebugLog_Add(GMN("RetrieveAPASS10data"), "query DR10 server")
            ' The first failed answer sets the flag and loops once more, and the second one exits,
            ' so the server is queried at most twice. Because the swap and widening sit inside the
            ' loop, the repeat query is widened by 0.2 degrees in total.
            Do 'this loop repeats the query only once if the first query fails because of (a) communications error, or (b) APASS10 server sends no data

                'Add a few tenth of a degree to retrieved region not to miss something on accuracy issues
                Dim ExpandRegion As Double = 0.1
                'If RA min and Ra max are such that RAmin is at the right of RAmax (e.g. the case for image with 11 14 04 and 11 26 13) then "swap". 
                'That way they will get downloaded and cached in proper order.
                If IsRaminRightOfRamax(RAdegMin, RAdegMax) Then
                    Swap(RAdegMin, RAdegMax)
                End If
                ' The cache file is named after these widened bounds. A repeat of the same
                ' request, e.g. RA 10.0-10.5 stored as 9.9-10.6, therefore falls inside it. RA is
                ' not wrapped here, so 0.05 becomes -0.05.
                RAdegMin -= ExpandRegion
                RAdegMax += ExpandRegion
                DEdegMin -= ExpandRegion
                DEdegMax += ExpandRegion
                ' Only a response for which IsSomething is false leads to the retry path.
                Dim data As String = AAVSO_RetrieveAPASS10data(RAdegMin, RAdegMax, DEdegMin, DEdegMax)
                If IsSomething(data) Then
                    Dim ListOfDR10Stars As New List(Of APASS_DR10.DR10Star)
                    ' If parsing fails this is Nothing. The Count below then throws, and the outer
                    ' Catch returns Nothing before any cache file is written.
                    ListOfDR10Stars = StringToListOfAPASSstars(data)
                    DebugLogger.DebugLog_Add(GMN("RetrieveAPASS10data"), "ListOfDR10Stars.count = " & ListOfDR10Stars.Count.ToString)

                    'Cache the retrieved data
                    Dim Filename As String = EncodeToFilename(RAdegMin, RAdegMax, DEdegMin, DEdegMax) & ".xml"
                    ' FileMode.Create overwrites a file with identical bounds, since the name
                    ' depends only on the four doubles.
                    Using cacheFileStream As New FileStream(System.IO.Path.Combine(CacheFolder, Filename), FileMode.Create, FileAccess.Write)
                        Dim xmlSerializer As New XmlSerializer(GetType(List(Of APASS_DR10.DR10Star)))
                        xmlSerializer.Serialize(cacheFileStream, ListOfDR10Stars)
                    End Using
                    DebugLogger.DebugLog_Add(GMN("RetrieveAPASS10data"), "Cachfile written")

                    'Return the retrieved data
                    DebugLogger.DebugLog_Add(GMN("RetrieveAPASS10data"), "out")
                    ' A response that parses to zero stars is still cached and returned. Later
                    ' requests inside that box then get an empty list without querying the server.
                    Return ListOfDR10Stars
                Else
                    'No data retrieved. Check if you want to repeat the query.
                    If RepeatedQueryToHopefullyFetchSomeDataBecauseAPASS10serverDoesntSendAnythingWhenQueryFails Then
                        'ha this was the last time either the first or the second time around
                        Exit Do
                    Else
                        'Exit the loop for now but I want to repeat the query
                        RepeatedQueryToHopefullyFetchSomeDataBecauseAPASS10serverDoesntSendAnythingWhenQueryFails = True
                    End If
                End If
            Loop
            DebugLogger.DebugLog_Add(GMN("RetrieveAPASS10data"), "out Nothing")
            Return Nothing
        Catch ex As Exception
            ' The " False" suffix separates the exception path in the log from the normal failure
            ' at the end of the loop.
            DebugLogger.DebugLog_Add(GMN("RetrieveAPASS10data") + " False", "out")
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns true if Raminn is at the east of RAmax. 
    ''' Not to be used outside of this module!!!
    ''' </summary>
    Private Function IsRaminRightOfRamax(raMin As Double, raMax As Double) As Boolean
        ' Normalize the RA values to be within the range [0, 360)
        Dim normalizedRaMin As Double = ((raMin Mod 360) + 360) Mod 360
        ' VB Mod keeps the sign of the dividend, so -10 Mod 360 is -10. Adding 360 and taking Mod
        ' again gives 350.
        Dim normalizedRaMax As Double = ((raMax Mod 360) + 360) Mod 360

        ' Calculate the distances to the right and left (modular arithmetic)
        Dim distanceToRight As Double = (normalizedRaMin - normalizedRaMax + 360) Mod 360
        ' Example: raMin 2.08 and raMax 357.64 give a right distance of 4.44 and a left distance
        ' of 355.56, so the result is True. Swapping the inputs gives False. Equal values, or
        ' values exactly 180 apart, also give False.
        Dim distanceToLeft As Double = (normalizedRaMax - normalizedRaMin + 360) Mod 360

        ' Return true if raMin is closer to the right (using real number comparison)
        Return distanceToRight < distanceToLeft
    End Function

    ''' <summary>
    ''' Checks if there is a cached file that contains data within the specified RA and DEC bounds.
    ''' </summary>
    ''' <param name="RAdegMin">The minimum RA value (in degrees) for the query.</param>
    ''' <param name="RADegMax">The maximum RA value (in degrees) for the query.</param>
    ''' <param name="DEdegMin">The minimum DEC value (in degrees) for the query.</param>
    ''' <param name="DEdegMax">The maximum DEC value (in degrees) for the query.</param>
    ''' <returns>Returns the filename of the cached file that contains the requested data if such a file exists. Otherwise, returns Nothing.</returns>
    Private Function CacheFileExists(RAdegMin As Double, RADegMax As Double, DEdegMin As Double, DEdegMax As Double) As String
        Try
            'Get the files in CacheFolder one by one
            'Parse the filename (which encodes RA/Dec parameters) to decode the RA min, max, Dec min, max parameters
            'If file has the larger area than what we seek, then return the file

            'NOTE: RAdegMin may be on the east of RAdegMax, for example RAdegMin= 2.08 and RAdegMax = 357.64
            'NOTE: in such a case, you will be queried for every array  corresponding to region [what you seek MIN_to_+infinity] and [-infinity_to_what_you_seek_MAX]
            'NOTE: when you decode the fielglob parameters from the filename, 2 cases must be checked:
            '1. RA_min <= RA_max (easy case), and 
            '2. RA_min > RA_max (makes this difficult)


            Dim fileNames As String() = Directory.GetFiles(CacheFolder, "*.xml")
            ' The first file that covers the box wins. GetFiles guarantees no order, so when
            ' several files overlap, which one is used is not fixed.
            For Each fileName In fileNames
                ' A name decoding to fewer than 32 bytes yields Nothing here. Item1 then throws,
                ' and the whole search returns Nothing.
                Dim coordsTuple = DecodeFromFilename(System.IO.Path.GetFileNameWithoutExtension(fileName))
                Dim CachedFileRAdegMin = coordsTuple.Item1
                Dim CachedFileRAdegMax = coordsTuple.Item2
                Dim CachedFileDEdegMin = coordsTuple.Item3
                Dim CachedFileDEdegMax = coordsTuple.Item4

                'Handle the scenario where RA_min is on the left of  
                'RA_max (e.g., RA_min = 358, RA_max = 3)
                If CachedFileRAdegMax < CachedFileRAdegMin Then
                    ' A cached box of 357.5 to 2.5 becomes 357.5 to 362.5, so it can be compared
                    ' as one increasing interval.
                    CachedFileRAdegMax += 360
                End If

                'Handle the scenario where RAdegMax is on the left of
                'RAdegMin (e.g., RAdegMin = 358, RAdegMax = 3).
                'Adjust RADegMax 
                If RADegMax < RAdegMin Then
                    ' Example: a request of 358 to 3 becomes 358 to 363. Once shifted, RADegMax
                    ' stays larger for all later files, so the shift happens only once.
                    RADegMax += 360
                End If

                'Finally check if what is desired is inside the coordinates covered by the file
                If InBetween(RAdegMin, CachedFileRAdegMin, CachedFileRAdegMax, False) AndAlso
                    InBetween(RADegMax, CachedFileRAdegMin, CachedFileRAdegMax, False) AndAlso
                    InBetween(DEdegMin, CachedFileDEdegMin, CachedFileDEdegMax, False) AndAlso
                    InBetween(DEdegMax, CachedFileDEdegMin, CachedFileDEdegMax, False) Then
                    ' This is the full path from GetFiles, which the caller opens directly.
                    Return fileName
                End If
            Next
            Return Nothing
        Catch ex As Exception
            ' Any error, such as a missing folder or an undecodable name, reports no cache file,
            ' so the caller falls back to the server.
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Use XElement to parse an XML string from AAVSO APASS DR10 server
    ''' </summary>
    Private Function StringToListOfAPASSstars_foo(ByVal DownloadedString As String) As List(Of APASS_DR10.DR10Star)
        ' Reads VSXObject elements with RA2000 and Declination2000 children. Any missing element
        ' or unparsable number turns the whole result into Nothing.
        Try
            Dim xDoc As XElement = XElement.Parse(DownloadedString)
            Dim listOfStars As New List(Of APASS_DR10.DR10Star)
            For Each objectElement As XElement In xDoc.Elements("VSXObject")
                Dim newStar As New APASS_DR10.DR10Star With {
                    .Name = objectElement.Element("Name").Value,
                    .RA_J2000 = Double.Parse(objectElement.Element("RA2000").Value),
                    .DEC_J2000 = Double.Parse(objectElement.Element("Declination2000").Value),
                    .Filters = New List(Of APASS_DR10.DR10Filter)
                }
                ' Parse filters
                For Each filterElement As XElement In objectElement.Element("filters").Elements("filter")
                    Dim fa() As String = filterElement.Value.Split(","c)
                    ' Entries without exactly four comma-separated parts are dropped silently, and
                    ' the fourth part is never read.
                    If fa.Length = 4 Then
                        Dim newFilter As New APASS_DR10.DR10Filter() With {
                            .filterName = fa(0),        '//filter name
                            .Mag = Double.Parse(fa(1)), '//mean apparent magnitude
                            .MagErr = Double.Parse(fa(2))   '//standard deviation of the magnitude
                        }
                        newStar.Filters.Add(newFilter)
                    End If
                Next
                listOfStars.Add(newStar)
            Next
            Return listOfStars
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Use XDocument order to parse an XML string from AAVSO APASS DR10 server
    ''' </summary>
    Private Function StringToListOfAPASSstars(ByVal DownloadedString As String) As List(Of APASS_DR10.DR10Star)
        ' A star lacking Name, RA_J2000, DEC_J2000 or filters throws here. That makes the whole
        ' response Nothing rather than skipping the one star.
        Try
            Dim xDoc As XDocument = XDocument.Parse(DownloadedString)
            Dim listOfStars As New List(Of APASS_DR10.DR10Star)

            For Each objectElement As XElement In xDoc.Descendants("Object")
                ' Double.Parse uses the invariant culture, so the server's dot-decimal numbers are
                ' read the same regardless of the machine's settings.
                Dim newStar As New APASS_DR10.DR10Star With {
                    .Name = objectElement.Element("Name").Value,
                    .RA_J2000 = Double.Parse(objectElement.Element("RA_J2000").Value, CultureInfo.InvariantCulture),
                    .DEC_J2000 = Double.Parse(objectElement.Element("DEC_J2000").Value, CultureInfo.InvariantCulture),
                    .Filters = New List(Of APASS_DR10.DR10Filter)
                }
                ' Parse filters
                For Each filterElement As XElement In objectElement.Element("filters").Elements("filter")
                    Dim fa() As String = filterElement.Value.Split(","c)
                    ' Entries without exactly four comma-separated parts are dropped silently.
                    If fa.Length = 4 Then
                        Dim newFilter As New APASS_DR10.DR10Filter() With {
                            .filterName = fa(0),        '//filter name
                            .Mag = Double.Parse(fa(1), CultureInfo.InvariantCulture), '//mean apparent magnitude
                            .MagErr = Double.Parse(fa(2), CultureInfo.InvariantCulture)   '//standard deviation of the magnitude
                        }
                        newStar.Filters.Add(newFilter)
                    End If
                Next
                listOfStars.Add(newStar)
            Next
            Return listOfStars
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Combines four 8-byte doubles into one 32-byte array and encodes it as a filename-safe base64 string
    ''' </summary>
    Private Function EncodeToFilename(RA1 As Double, RA2 As Double, DE1 As Double, DE2 As Double) As String
        ' 32 bytes encode to 44 base64 characters, one of them a trailing "=". After trimming,
        ' names are 43 characters long plus ".xml".
        Dim ByteArray() As Byte = BitConverter.GetBytes(RA1).Concat(BitConverter.GetBytes(RA2)).Concat(BitConverter.GetBytes(DE1)).Concat(BitConverter.GetBytes(DE2)).ToArray
        Dim myBase64 As String = Convert.ToBase64String(ByteArray)
        ' "/" is a path separator and "+" and "=" are awkward in filenames, so they are mapped to
        ' "_" and "-" or removed.
        Return myBase64.Replace("/", "_").Replace("+", "-").Replace("=", "")
    End Function

    Private Function DecodeFromFilename(filename As String) As Tuple(Of Double, Double, Double, Double)

        ' Restores the trimmed padding: 43 characters gives (43+3)\4*4 = 44, so one "=" is
        ' appended.
        Dim originalString As String = filename.PadRight((filename.Length + 3) \ 4 * 4, "="c)
        originalString = originalString.Replace("_", "/").Replace("-", "+")

        Dim myBase64 As String = originalString
        If myBase64.Length Mod 4 <> 0 Then
            myBase64 = myBase64.PadRight(myBase64.Length + (4 - (myBase64.Length Mod 4)), "="c)
        End If

        ' Names that are not valid base64 throw a FormatException here. That exception reaches
        ' CacheFileExists' Catch.
        Dim byteArray() As Byte = Convert.FromBase64String(myBase64)

        If byteArray.Length < 32 Then
            Return Nothing
        End If

        ' The order RA1, RA2, DE1, DE2 and BitConverter's machine byte order must match
        ' EncodeToFilename.
        Dim RA1 As Double = BitConverter.ToDouble(byteArray, 0)
        Dim RA2 As Double = BitConverter.ToDouble(byteArray, 8)
        Dim DE1 As Double = BitConverter.ToDouble(byteArray, 16)
        Dim DE2 As Double = BitConverter.ToDouble(byteArray, 24)

        Return Tuple.Create(RA1, RA2, DE1, DE2)
    End Function


End Class
