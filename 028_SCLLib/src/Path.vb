' Holds plain data classes for SCL configuration items: object paths, report and log control block
' settings, SNTP servers, measurement limits, IP addresses, report clients, sampled value
' definitions and header data. cPath builds slash-and-dot SCL names and dollar-separated MMS names
' from its logical device, logical node, functional constraint and data names. cRCB_definition
' nests a cPath location, trigger and optional-field flags, and a cRptEnabled that lists
' cReportClientLN entries, each with its own cIPAddress. cDeepCopy gives cPath a deep clone by
' binary serialization.
Imports System.Runtime.Serialization.Formatters.Binary
'Represents Path [as in SCL] of a DO, a DA,a FC, a VARIABLE, a LNODE
<Serializable()> _
Public Class cPath
    Inherits cDeepCopy
    Implements ICloneable
    Public LD As New cLogicalDeviceID
    Public LN As New cLogicalNodeID
    Public DOName As String = String.Empty
    Public DAName As String = String.Empty
    Public FC As String = String.Empty
    Public nDACount As UInteger = 0
    ''' <summary>
    ''' Each separator is emitted only when the part after it is non-empty; e.g. LD.Inst "LD0",
    ''' empty prefix, class "XCBR", inst "1", FC "ST", DO "Pos", DA "stVal" gives
    ''' "LD0/XCBR1.ST.Pos.stVal".
    ''' </summary>
    Public ReadOnly Property SCL_name() As String
        Get
            Dim sDOSep As String = IIf(String.IsNullOrEmpty(DOName), "", ".")
            Dim sDASep As String = IIf(String.IsNullOrEmpty(DAName), "", ".")
            Dim sFCSep As String = IIf(String.IsNullOrEmpty(FC), "", ".")
            Return LD.Inst & "/" & LN.Prefix & LN.lnClass & LN.Inst & sFCSep & FC & sDOSep & DOName & sDASep & DAName
        End Get
    End Property

    ''' <summary>
    ''' Same layout as SCL_name but with "$" separators, and dots inside DOName and DAName also
    ''' become "$"; the example above yields "LD0/XCBR1$ST$Pos$stVal".
    ''' </summary>
    Public ReadOnly Property MMS_name() As String
        Get
            Dim sDOSep As String = IIf(String.IsNullOrEmpty(DOName), "", "$")
            Dim sDASep As String = IIf(String.IsNullOrEmpty(DAName), "", "$")
            Dim sFCSep As String = IIf(String.IsNullOrEmpty(FC), "", "$")
            Return LD.Inst & "/" & LN.Prefix & LN.lnClass & LN.Inst & sFCSep & FC & sDOSep & DOName.Replace("."c, "$"c) & sDASep & DAName.Replace("."c, "$"c)
        End Get
    End Property

    ''' <summary>
    ''' The copy is made by serializing the whole object, so LD and LN come back as new instances
    ''' rather than shared references.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return Me.CreateDeepClone
    End Function

End Class

''' <summary>
''' Nullable flags let Nothing mean an option that was not set, as distinct from an explicit False.
''' </summary>
Public Class cRCB_Trig_ops
    Public Data_change As Boolean?
    Public Quality_change As Boolean?
    Public Data_update As Boolean?
    Public Integrity_period As Boolean?
    Public General_interrogation As Boolean?
End Class

Public Class cRCB_Opt_fields
    Public Seq_num_included As Boolean?
    Public Timestamp_included As Boolean?
    Public Dataset_included As Boolean?
    Public Reason_code_included As Boolean?
    Public DataRef_included As Boolean?
    Public EntryID_included As Boolean?
    Public Config_revision_included As Boolean?
    Public Buffer_overflow_included As Boolean?
End Class

'This class is used for Report Control Blocks and Log Control Blocks
Public Class cRCB_definition
    Public Name As String = String.Empty
    Public OriName As String = String.Empty
    ''' <summary>
    ''' Nullable so an absent buffer time or integrity period stays Nothing instead of reading as
    ''' zero.
    ''' </summary>
    Public BufTime As UInteger?
    Public IntgPd As UInteger?
    Public Report_id As String = String.Empty
    Public Dataset As String = String.Empty
    Public ConfRev As UInteger = 0
    Public Buffered As Boolean = False
    Public Description As String = String.Empty
    Public Location As New cPath
    Public Trigger_options As New cRCB_Trig_ops
    Public Option_fields As New cRCB_Opt_fields
    Public RptEnabled As New cRptEnabled
    Public bSingleClient As Boolean = False

    ''' <summary>
    ''' Uses backslashes and ends with the control block Name; e.g. "LD0\XCBR1\brcb01".
    ''' </summary>
    Public ReadOnly Property SCL_name() As String
        Get
            Return Location.LD.Inst & "\" & Location.LN.Prefix & Location.LN.lnClass & Location.LN.Inst & "\" & Name
        End Get
    End Property
End Class

<Serializable()> _
Public Class cSNTPServer
    Public Connected As Boolean = False
    Public SubNetworkName As String = String.Empty
    Public IPAddress As String = String.Empty
    Public IEDName As String = String.Empty
    Public APName As String = String.Empty
End Class

'Represent a setting/measurement low and/or high limit as configured in SCD
'to calculate the ranges and the deadbands
<Serializable()> _
Public Class MeasurementsLimit
    Public Name As String = String.Empty
    Public MinLimit As String = String.Empty
    Public MaxLimit As String = String.Empty
End Class

Public Class cIPAddress

    Public IPAddress As String = "0.0.0.0"
    Public SubNetMask As String = "0.0.0.0"
    Public Gateway As String = "0.0.0.0"

    Shared Function ParseAddress(ByVal Address As String) As String
        Dim NewAddress As String = String.Empty
        Try
            DecodeIPAddress(Address)
            NewAddress = Address
        Catch ex As Exception
            NewAddress = DefaultAddress
        End Try
        Return NewAddress
    End Function

    Public Shared Function DecodeIPAddress(ByVal Address As String) As UInteger
        Dim IPAddress As UInteger = 0
        Dim ArrayAddress() As String = Address.Split("."c)
        IPAddress = CLng(ArrayAddress(0)) << 24
        IPAddress += CLng(ArrayAddress(1)) << 16
        IPAddress += CLng(ArrayAddress(2)) << 8
        IPAddress += CDbl(ArrayAddress(3))
        Return IPAddress
    End Function
    Public Shared ReadOnly Property DefaultAddress As String
        Get
            Return "0.0.0.0"
        End Get
    End Property
End Class

Public Class cReportClientLN
    Public IEDName As String = String.Empty
    Public APRef As String = String.Empty
    Public LD_inst As String = String.Empty
    Public LN_prefix As String = String.Empty
    Public LN_class As String = String.Empty
    Public LN_inst As String = String.Empty
    Public Description As String = String.Empty
    Public Address As New cIPAddress
End Class

Public Class cRptEnabled
    Public IsDefined As Boolean = False
    Public Max As UInteger = 1
    ''' <summary>
    ''' Starts as an empty array rather than Nothing, so callers can loop over it without a null
    ''' check.
    ''' </summary>
    Public ReportClients() As cReportClientLN = {}
End Class

Public Class cSMV_definition
    Public IntAddr As String = String.Empty
    Public ServiceType As String = String.Empty
    Public Desc As String = String.Empty
    Public IedName As String = String.Empty
    Public LdInst As String = String.Empty
    Public LnClass As String = String.Empty
    Public LnInst As String = String.Empty
    Public DoName As String = String.Empty
    Public DaName As String = String.Empty
    Public SrcCBName As String = String.Empty

    Public Const MUNumberIndex As UInteger = 3
    Public Const DatasetPositionIndex As UInteger = 4
    Public Const IsConfiguredIndex As UInteger = 11
    ''' <summary>
    ''' Splits IntAddr on ":", replaces one field and joins it back; "a:b:c:d" with index 3 and "7"
    ''' becomes "a:b:c:7". An index past the last field leaves IntAddr unchanged, so with
    ''' IsConfiguredIndex the string needs at least twelve fields for the update to take effect.
    ''' </summary>
    Public Sub ChangeIntAddrValueAtIndex(ByVal Index As UInteger, ByVal Value As String)
        Dim IntAddrArr() As String = IntAddr.Split(":"c)
        If Index < IntAddrArr.Length Then
            IntAddrArr(Index) = Value
            IntAddr = String.Join(":", IntAddrArr)
        End If
    End Sub

    ''' <summary>
    ''' Definitions of the same IED count as the same sampled value source.
    ''' </summary>
    Public Function IsSameAs(ByVal Other As cSMV_definition) As Boolean
        ' Only the IED name is compared, case-sensitively; a Nothing argument throws.
        Return String.Equals(IedName, Other.IedName)
    End Function


End Class

<Serializable()> _
Public Class cSCLHeaderData
    Public HeaderID As String = String.Empty
    Public HeaderVersion As String = String.Empty
    Public HeaderRevision As String = String.Empty
    Public HeaderToolID As String = String.Empty
    Public HeaderText As String = String.Empty
End Class

<Serializable()> _
Public MustInherit Class cDeepCopy
    ''' <summary>
    ''' Writes Me to a memory stream, then reads back a new object graph; the rewind is needed
    ''' because Serialize leaves the stream at its end. Every type reachable from the object must be
    ''' serializable, or Serialize throws.
    ''' </summary>
    Friend Function CreateDeepClone() As Object
        Dim m As New System.IO.MemoryStream()
        Dim b As New BinaryFormatter()
        b.Serialize(m, Me)
        m.Seek(0, System.IO.SeekOrigin.Begin)
        Return b.Deserialize(m)
    End Function

End Class
