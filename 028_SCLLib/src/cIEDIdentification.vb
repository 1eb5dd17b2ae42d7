''' <summary>
''' Serializable record of one IED as read from an SCL file: source file, header data, subnetwork
''' names, identity text, configuration revision, access point and extra fields for list display.
''' Clone produces an independent copy through an in-memory serialization round trip. GetSubnetNames
''' returns one or two subnet names depending on bRejuv.
''' </summary>
<Serializable>
Public Class cIEDIdentification
    Implements ICloneable

    Public Filename As String = String.Empty
    Public SCLHeader As New cSCLHeaderData
    Public MelrovexIED As Boolean = False
    Public SubNetworkName As String = String.Empty
    Public SubNetName2 As String = String.Empty
    Public bRejuv As Boolean = False
    Public Connected As Boolean = False
    Public IEDName As String = String.Empty
    Public IEDDescription As String = String.Empty
    Public IEDType As String = String.Empty
    Public IEDManufacturer As String = String.Empty
    Public ConfigRev As String = String.Empty
    Public ClockSource As Boolean = False

    ' LNode and lower node attributes
    Public APName As String = String.Empty
    Public APDescription As String = String.Empty

    ' Used for cRDBIED list in List form only
    Public ModelNumbers As String() = {}
    Public FpnTemplateVersion As String = String.Empty
    Public UniqueID As String = String.Empty
    Public HasServer As Boolean = False
    Public FpnSupport As String = String.Empty

    ' FPN20
    Public VLANSupport As Boolean = False

    ''' <summary>
    ''' Serializes the whole object with BinaryFormatter into memory, rewinds the stream and
    ''' deserializes it. Nested objects such as SCLHeader therefore come back as new instances
    ''' rather than shared references, and every type reachable from this object must be
    ''' serializable or the call throws.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim ms As New IO.MemoryStream()
        Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        bf.Serialize(ms, Me)
        ms.Seek(0, IO.SeekOrigin.Begin)
        Return bf.Deserialize(ms)
    End Function

    ''' <summary>
    ''' The result always starts with SubNetworkName. When bRejuv is set, the array grows to two
    ''' elements and SubNetName2 fills index 1, so "A" and "B" give {"A","B"}; otherwise the result
    ''' is {"A"}.
    ''' </summary>
    Public Function GetSubnetNames() As String()
        Dim tmpNames() As String = {SubNetworkName}
        If bRejuv Then
            ReDim Preserve tmpNames(1)
            tmpNames(1) = SubNetName2
        End If
        Return tmpNames
    End Function

End Class
