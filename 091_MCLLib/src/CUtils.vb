' Defines the serializable data model for an MCL: version records, the cMCLData aggregate of
' configuration sections, IED details, and address and VLAN records. Every class derives from
' cDeepCopy, and each ICloneable.Clone delegates to CreateDeepClone, so a clone copies the whole
' object graph rather than sharing nested arrays or objects. Fields marked NonSerialized on
' cMCLData are not carried into clones. The version classes compare by value and print as
' "major.minor".
Option Strict On
Option Explicit On

Imports System.Xml
Imports SCLLib

<Serializable()> _
Public MustInherit Class cDeepCopy

    Protected Sub New()

    End Sub

    ''' <summary>
    ''' Serializes the entire reachable object graph into memory and reads it back, which yields
    ''' independent copies of nested objects and arrays. Every type reached this way must carry the
    ''' Serializable attribute, or Serialize throws.
    ''' </summary>
    Friend Function CreateDeepClone() As Object
        Dim ms As New IO.MemoryStream

        Dim bf As New Runtime.Serialization.Formatters.Binary.BinaryFormatter

        bf.Serialize(ms, Me)
        ' Rewinding is required because Serialize leaves the stream positioned at its end, and
        ' Deserialize would otherwise have nothing to read.
        ms.Seek(0, IO.SeekOrigin.Begin)

        Return bf.Deserialize(ms)
    End Function
End Class

<Serializable()> _
Public Class cMCL_Version_info
    Inherits cDeepCopy
    Implements ICloneable

    Public Major_version As MCL_Version
    Public Minor_version As Byte

    Public Overloads Overrides Function ToString() As String
        ' Casting the enum to Byte prints its underlying number, so a major value of 2 with minor
        ' 1 gives "2.1".
        Return CType(Me.Major_version, Byte).ToString + "." + Me.Minor_version.ToString()
    End Function

    ''' <summary>
    ''' Two instances are equal only when both the major and the minor values match. Any other type
    ''' falls back to the base Object comparison.
    ''' </summary>
    Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
        If TypeOf obj Is cMCL_Version_info Then
            Dim mclVer As cMCL_Version_info = TryCast(obj, cMCL_Version_info)
            If mclVer.Major_version = Me.Major_version AndAlso mclVer.Minor_version = Me.Minor_version Then
                Return True
            Else
                Return False
            End If
        Else

            Return MyBase.Equals(obj)
        End If
    End Function

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return Me.CreateDeepClone
    End Function
End Class

<Serializable()> _
Public Class cIEC_Version_info
    Inherits cDeepCopy
    Implements ICloneable

    Public Major_version As IEC_Version
    Public Minor_version As Byte

    Public Overloads Overrides Function ToString() As String
        Return CType(Me.Major_version, Byte).ToString + "." + Me.Minor_version.ToString()
    End Function

    Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
        If TypeOf obj Is cIEC_Version_info Then
            Dim mclVer As cIEC_Version_info = TryCast(obj, cIEC_Version_info)
            If mclVer.Major_version = Me.Major_version AndAlso mclVer.Minor_version = Me.Minor_version Then
                Return True
            Else
                Return False
            End If
        Else

            Return MyBase.Equals(obj)
        End If
    End Function

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return Me.CreateDeepClone
    End Function
End Class

<Serializable()> _
Public Class cMCLData
    Inherits cDeepCopy
    Implements ICloneable

    Public Version As New cMCL_Version_info
    Public IEC_Version As New cIEC_Version_info
    Public IEC_Ed As IEC_Edition

    Public IEDDetails As New cIEDDetails
    Public CommunicationsConfig As New cCommsConfig
    Public SNTPConfig As New cSNTPConfig
    Public Publishing As New cPublishing
    Public ExternalBinding As New cExternalSignals
    Public Dataset As New cDatasets
    Public ReportControlBlock As New cRCB_Configurations
    Public SampleValueSubscribing As New cSMV_Configurations
    Public Control_objects As New cControl_Configurations
    Public Configurable_DA As New cConfDA_configurations
    Public Measurements As New cMeasDA_configurations

    ''' <summary>
    ''' BinaryFormatter skips NonSerialized fields, and it runs neither constructors nor field
    ''' initializers on deserialization. After Clone, these fields therefore read Nothing or False
    ''' rather than String.Empty, and callers must set them again through the setters.
    ''' </summary>
    <NonSerialized()> _
    Private mInternallyModified As Boolean = False
    <NonSerialized()> _
    Private mVirtualInputsLN As String = String.Empty

    Public Function IsInternallyModified() As Boolean
        Return mInternallyModified
    End Function

    Public Sub SetInternallyModified(val As Boolean)
        mInternallyModified = val
    End Sub

    Public Function GetVirtualInputsLN() As String
        Return mVirtualInputsLN
    End Function

    Public Sub SetVirtualInputsLN(val As String)
        mVirtualInputsLN = val
    End Sub

    <NonSerialized()> _
    Private mUnqCtrlLN As String = String.Empty

    Public Function GetUnqCtrlLN() As String
        Return mUnqCtrlLN
    End Function

    Public Sub SetUnqCtrlLN(val As String)
        mUnqCtrlLN = val
    End Sub

    <NonSerialized()> _
    Private mAnalogInputsLN As String = String.Empty

    Public Function GetAnalogInputsLN() As String
        Return mAnalogInputsLN
    End Function

    Public Sub SetAnalogInputsLN(val As String)
        mAnalogInputsLN = val
    End Sub

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return Me.CreateDeepClone
    End Function

    ''' <summary>
    ''' Returns True when the major version's numeric value is above 2, or when it is V2_x with a
    ''' minor above 0. For example, V2_x with minor 0 gives False, while V2_x with minor 1 gives
    ''' True.
    ''' </summary>
    Public Function IsRejuvenated() As Boolean
        Dim ret As Boolean = False
        If CInt(Version.Major_version) > 2 Or _
            (Version.Major_version = MCL_Version.V2_x AndAlso _
            Version.Minor_version > 0) Then
            ret = True
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Starts with a single-element array holding the first subnet name. For rejuvenated versions,
    ''' it grows the array to two elements and adds SubNet2Name.
    ''' </summary>
    Public Function GetSubnetNames() As String()
        Dim ret() As String = {CommunicationsConfig.Subnetwork_name}

        If IsRejuvenated() Then
            ReDim Preserve ret(1)
            ret(1) = CommunicationsConfig.SubNet2Name
        End If

        Return ret
    End Function
End Class

<Serializable()> _
Public Class cIEDDetails
    Inherits cDeepCopy
    Implements ICloneable

    Public SCLID As String = String.Empty
    Public SCLVersion As String = String.Empty
    Public IEDName As String = String.Empty
    Public SavedIEDName As String = String.Empty
    Public UniqueID As String = String.Empty
    Public SCLRevision_ed2 As String = String.Empty
    Public FpnSupport As String = String.Empty
    Public PBSupported As Boolean = False
    Public VLANSupport As Boolean = False

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return Me.CreateDeepClone
    End Function

End Class

<Serializable()> _
Public Class cAddress
    Inherits cDeepCopy
    Implements ICloneable

    Public IPAddress As String = "0.0.0.0"
    Public SubNetMask As String = "0.0.0.0"
    Public Gateway As String = "0.0.0.0"
    ''' <summary>
    ''' The bound of -1 creates an empty array rather than Nothing, so Length checks work without a
    ''' null test.
    ''' </summary>
    Public PortsAssigned(-1) As Integer

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return Me.CreateDeepClone
    End Function

    Public Sub New()

    End Sub

    Public Sub New(ByVal Addr As cIPAddress)
        Convert(Addr)
    End Sub

    ''' <summary>
    ''' Only the three address strings are copied from the source. PortsAssigned keeps whatever
    ''' value it already had.
    ''' </summary>
    Public Sub Convert(ByVal Addr As cIPAddress)
        Me.IPAddress = Addr.IPAddress
        Me.SubNetMask = Addr.SubNetMask
        Me.Gateway = Addr.Gateway
    End Sub
End Class

''' <summary>
''' Clone is inherited from cAddress. Because serialization preserves the runtime type, cloning a
''' cVLANConfig returns a cVLANConfig, and callers cast it accordingly.
''' </summary>
<Serializable()> _
Public Class cVLANConfig
    Inherits cAddress

    Public VLANId As UInteger = 0
    Public VLANName As String = String.Empty

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Only the address fields come from Addr. VLANId and VLANName keep their defaults of 0 and
    ''' empty.
    ''' </summary>
    Public Sub New(ByVal Addr As cIPAddress)
        Convert(Addr)
    End Sub
End Class
