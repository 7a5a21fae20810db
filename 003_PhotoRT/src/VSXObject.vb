''' <summary>
''' Holds one catalog record read from XML by VSXObjectsToListConverter: coordinates and proper
''' motions as Doubles, an Integer OID, and the remaining fields as text. After deserialization the
''' converter calls ReplaceNullValues on each record, which turns every string property still
''' Nothing into "--"; numeric properties keep their defaults. MinMag starts out as an empty string,
''' so when its element is absent it stays that way instead of becoming "--".
''' </summary>
Public Class VSXObject
    Public Property Name As String
    Public Property AUID As String
    Public Property RA2000 As Double
    Public Property Declination2000 As Double
    Public Property ProperMotionRA As Double
    Public Property ProperMotionDec As Double
    Public Property VariabilityType As String
    Public Property Period As String
    Public Property Epoch As String
    Public Property MaxMag As String
    Public Property MinMag As String = ""
    Public Property SpectralType As String
    Public Property Discoverer As String
    Public Property Category As String
    Public Property OID As Integer
    Public Property Constellation As String

    Public Sub ReplaceNullValues()
        If Name Is Nothing Then Name = "--"
        If AUID Is Nothing Then AUID = "--"
        If VariabilityType Is Nothing Then VariabilityType = "--"
        If Period Is Nothing Then Period = "--"
        If Epoch Is Nothing Then Epoch = "--"
        If MaxMag Is Nothing Then MaxMag = "--"
        If MinMag Is Nothing Then MinMag = "--"
        If SpectralType Is Nothing Then SpectralType = "--"
        If Discoverer Is Nothing Then Discoverer = "--"
        If Category Is Nothing Then Category = "--"
        If Constellation Is Nothing Then Constellation = "--"
    End Sub

End Class
