Imports System.Xml.XPath
Imports System.IO
Imports System.Text
Imports System.Runtime.Serialization.Formatters.Binary
Partial Public Class cSCL
    Partial Private Class cASN1_Processing
        Private m_Parser As cSCL
        Private m_IED As String

        Public Function Get_ASN1_byte_count_for_DA(ByRef DA As cPath) As Integer
            Dim da_size As Integer = 0

            Dim Dref As String = String.Empty
            Dim val_type As String = m_Parser.GetDataElementType(m_IED, DA, Dref, "")
            ' When an enumeration type name comes back, its size decides the byte count and
            ' val_type is ignored. ENUM_INT8/16/32 give 1, 2 or 4 value bytes.
            If Not String.IsNullOrEmpty(Dref) Then
                Select Case m_Parser.DetermineEnumerationSize(Dref)
                    Case ENUM_SIZE.ENUM_INT8
                        da_size = 1
                    Case ENUM_SIZE.ENUM_INT16
                        da_size = 2
                    Case ENUM_SIZE.ENUM_INT32
                        da_size = 4
                End Select
            Else
                Select Case val_type
                    Case "BOOLEAN", "INT8", "INT8U", "Enum", "Tcmd", "Dbpos", "Check"
                        da_size = 1
                    Case "INT16", "INT16U"
                        da_size = 2
                    Case "INT24", "INT24U", "Quality"
                        da_size = 3
                    Case "INT32", "INT32U"
                        da_size = 4
                    Case "FLOAT64", "Timestamp", "EntryTime"
                        da_size = 8
                    Case "FLOAT32"
                        da_size = 5
                    Case "INT128"
                        da_size = 16
                    Case "VisString32"
                        da_size = 32
                    Case "VisString64", "Octet64"
                        da_size = 64
                    Case "VisString129"
                        da_size = 129
                    Case "VisString255"
                        da_size = 255
                    Case "Unicode255"
                        da_size = 510
                End Select
            End If
            ' Each data attribute adds 2 bytes on top of its value, one tag and one length byte.
            ' So INT16 gives 4, Quality gives 5 and Unicode255 gives 512. A type not listed, or an
            ' enumeration size not matched, still counts as 2.
            Return (da_size + 2)
        End Function

        Public Function Get_ASN1_byte_count_for_DO(ByRef [DO] As cPath) As Integer
            Dim do_size As Integer = 0

            Dim DO_type_id As String = String.Empty

            'No DO size, find data type
            Dim FC_data_attr_type As String = m_Parser.GetDataElementType(m_IED, [DO], String.Empty, DO_type_id)
            ' A non-empty DO type id replaces the returned attribute type as the element type to
            ' expand.
            If Not String.IsNullOrEmpty(DO_type_id) Then FC_data_attr_type = DO_type_id

            Dim DO_LN_contents As cLogicalNode_contents = Nothing
            ' Passing Nothing as the root marks DO_root as the top of its own tree.
            Dim DO_root As New cLogicalNode_contents(DO_LN_contents)
            DO_root.Element_type = FC_data_attr_type
            DO_root.id = [DO]
            ' Must run before the attribute walk below. Until it runs DO_root has no Nodes, so
            ' only the DO itself could be collected as a leaf.
            m_Parser.Expand_LN_attribute_contents(DO_root)

            Dim DAs_in_DO() As cPath = {}
            Get_DAs_contained_in_DO(DO_root, DAs_in_DO, [DO].FC)

            'Add the size of each DA 
            For Each DA As cPath In DAs_in_DO
                If String.Equals(DA.FC, [DO].FC) Then
                    do_size += Get_ASN1_byte_count_for_DA(DA)
                End If
            Next

            'Now add the overhead contributed by the DO structure
            do_size += Calculate_DO_structure_size(DO_root, [DO].FC)

            Return do_size
        End Function

        Public Function Get_ASN1_byte_count_for_FC(ByRef [DO] As cPath) As Integer
            Dim FC_size As Integer = 0
            Dim nodes() = m_Parser.GetLogicalNodeContents(m_IED, [DO])
            Dim DA_list() As cPath = {}
            For Each node In nodes
                Dim node_das() As cPath = {}
                Get_DAs_contained_in_DO(node, node_das, [DO].FC)
                'If any DA with this FC we have a structured DO size
                Dim DO_size As Integer = Calculate_DO_structure_size(node, [DO].FC)
                If DO_size > 0 Then
                    'Add the DO structure membership
                    FC_size += (DO_size + 2)
                Else
                    'May be a complex type but with no subattributes of requested FC
                    If node_das.Length Then
                        'Size of complex type variable is here...
                        FC_size += 2
                    End If
                End If
                If node_das.Length Then
                    ' Grows the list by node_das.Length and copies the new items into the tail.
                    ' Starting from an empty list, 3 found attributes give upper bound 2 and are
                    ' copied to index 0.
                    ReDim Preserve DA_list(DA_list.Length + node_das.Length - 1)
                    Array.Copy(node_das, 0, DA_list, DA_list.Length - node_das.Length, node_das.Length)
                End If
            Next

            'Now add in the size of all simple elements
            For Each DA As cPath In DA_list
                FC_size += Get_ASN1_byte_count_for_DA(DA)
            Next

            Return FC_size
        End Function

        ''' <summary>
        ''' Recursive depth-first walk that collects only leaves, in tree order. A node with no
        ''' children is itself returned when its FC matches.
        ''' </summary>
        Private Sub Get_DAs_contained_in_DO(ByVal Attr As cLogicalNode_contents, ByRef pDA() As cPath, ByVal Filter_FC As String)
            'Just returns a list of the DAs directly contained in the DO - and the DO may be structured
            'Returns only those DAs belonging to the given FC
            If Attr.Nodes.Length = 0 Then
                If String.Equals(Attr.id.FC, Filter_FC) Then
                    ' ReDim Preserve allocates a new array one element longer. pDA must stay ByRef
                    ' or the caller keeps the old, shorter array.
                    ReDim Preserve pDA(pDA.Length)
                    pDA(pDA.Length - 1) = Attr.id
                End If
            Else
                For Each a In Attr.Nodes
                    Get_DAs_contained_in_DO(a, pDA, Filter_FC)
                Next
            End If
        End Sub

        Private Function Calculate_DO_structure_size(ByVal Attr As cLogicalNode_contents, ByVal Filter_FC As String) As Integer
            'Assumes top level DO is already present
            'Searches for sub tags (does not to add in DO overhead for top level DO itself)
            Dim total_bytes As Integer = 0
            Dim DA_of_required_FC_found As Boolean = False

            'DO ? (Must be present as tests occur as soon as children are found)
            If Attr.Nodes.Length = 0 Then
                ' A node with no children adds no structure overhead. The caller decides
                ' separately whether such a leaf is counted as a plain attribute.
                Return 0
            Else
                For Each sub_Attr In Attr.Nodes
                    If sub_Attr.Nodes.Length Then
                        'It's a DO
                        Dim sub_Attr_size As Integer = Calculate_DO_structure_size(sub_Attr, Filter_FC)
                        If sub_Attr_size > 0 Then
                            total_bytes += sub_Attr_size
                            'Next sub_attribute test doesn't need to worry about this level
                            DA_of_required_FC_found = True
                        End If
                    Else
                        'found a DA
                        If String.Equals(Attr.id.FC, Filter_FC) AndAlso String.Equals(sub_Attr.id.FC, Filter_FC) Then
                            DA_of_required_FC_found = True
                        End If
                    End If
                Next
                ' The 2-byte structure overhead is added once per level, not once per child. A DO
                ' whose only matching content sits one level down counts 2 for the inner level
                ' plus 2 for itself, so 4.
                If DA_of_required_FC_found Then
                    'DO overhead is defined here, and only once
                    total_bytes += 2
                End If

                Return total_bytes
            End If
        End Function
    End Class

    ''' <summary>
    ''' The values are selectors, not byte counts. They map to 1, 2 and 4 bytes.
    ''' </summary>
    Public Enum ENUM_SIZE As Integer
        ENUM_INT8 = 0
        ENUM_INT16 = 1
        ENUM_INT32 = 2
    End Enum
End Class


#Region "Configuration classes"
''' <summary>
''' Holds configurable Ethernet properties (per Sub-Network)
''' </summary>
''' <remarks></remarks>
Public Class cVLANConfiguration
    Public VLANName As String = String.Empty
    ''' <summary>
    ''' The numeric 0 is converted to the string "0".
    ''' </summary>
    Public VLANId As String = 0
    Public IPAddress As String = String.Empty
    Public SubNetMask As String = String.Empty
    Public Gateway As String = String.Empty
    Public Ports() As Integer = {}
End Class

''' <summary>
''' Holds configurable Ethernet properties (per Sub-Network)
''' </summary>
''' <remarks></remarks>
Public Class cEthConfiguration
    Public SubNetWorkName As String = String.Empty
    Public IPAddress As String = String.Empty
    Public SubNetMask As String = String.Empty
    Public Gateway As String = String.Empty
    Public DefaultMedia As String = String.Empty
    Public Timeout As String = String.Empty
    Public Connected As Boolean = False
    Public Ports() As Integer = {}
End Class

''' <summary>
''' Combines a configurable variable and its configuration
''' </summary>
''' <remarks></remarks>
Public Class cConfItem
    Private m_Id As New cPath
    Private m_Configurable As Boolean = False
    Private m_Val_obj As Object

    ''' <summary>
    ''' There is no parameterless constructor, so every item must be given its default value when
    ''' created.
    ''' </summary>
    Sub New(ByVal Default_value As Object)
        m_Val_obj = Default_value
    End Sub

    Public Property id() As cPath
        Get
            Return m_Id
        End Get
        Set(ByVal value As cPath)
            m_Id = value
        End Set
    End Property

    Public Property Configurable() As Boolean
        Get
            Return m_Configurable
        End Get
        Set(ByVal value As Boolean)
            m_Configurable = value
        End Set
    End Property

    Public Property Value() As Object
        Get
            Return m_Val_obj
        End Get
        Set(ByVal value As Object)
            m_Val_obj = value
        End Set
    End Property
End Class

''' <summary>
''' Class controlObject defines a Data Object Ref that is the Control Object
''' and interesting properties of the LN that defines that Control Object
''' </summary>
''' <remarks></remarks>
Public Class cControlObject
    Public Const DEFAULT_SBO_TIMEOUT As Long = 30000
    Public Const DEFAULT_CONTROL_MODEL As String = "status-only"

    Public id As New cPath

    'For future expansion capabilities
    Public ctlModel As New cConfItem(DEFAULT_CONTROL_MODEL)
    ''' <summary>
    ''' The value is stored boxed as a Long, so readers must convert it rather than unbox it as
    ''' Integer.
    ''' </summary>
    Public sboTimeout As New cConfItem(DEFAULT_SBO_TIMEOUT)
End Class

Public Class cDataSet_definition
    Public Name As String = String.Empty
    Public Description As String = String.Empty
    Public Location As New cPath
    Public FCDA_elements() As cPath = {}
    Public nAttrCount As UInteger = 0
End Class

Public Class cDataSet_reference
    Public Name As String = String.Empty
    Public Description As String = String.Empty
    Public APName As String = String.Empty
    Public DataSetLocation As New cPath
    Public Indexes As New cElementIndexes
End Class

Public Class cElementIndexes
    '* These are 1-based to match the SCL file and 61850 where one object in the dataset corresponds to DA 1
    Public DataObjectIndex As Integer = 1       'used for Report & GOOSE (logical node ID etc.). 1 means index from the DO in the data set
    Public DataAttributeIndex As Integer = 1    'used for Report & GOOSE (logical data item ID)
    Public QualityObjectIndex As Integer = 1    'used if there is an associated quality object
End Class

Public Class cEnumAttr
    Public Ordinal As Integer = 0
    Public Text As String = String.Empty
End Class

Public Class cExternalBoundSignal
    Public ExtRef As New cExternalReference
    Public LDName As New cLogicalDeviceID
    Public LNName As New cLogicalNodeID

    Public Binding_type As String = String.Empty
End Class

Public Class cExternalReference
    Public SrcIEDName As String = String.Empty
    Public SrcPath As New cPath
    Public InternalAddress As String = String.Empty
    Public InternalAddress_FC As String = String.Empty
    Public Binding_type As String = String.Empty
    Public Service_type As String = String.Empty

    'GOOSE publishing received signal parameters
    Public Const DEFAULT_MAC As String = "01-0C-CD-01-00-00"
    Public DsRef As String = String.Empty
    Public GooseID As String = String.Empty
    Public Multiplier As String = ""
    Public SIUnit As String = ""
    Public MACAddress As String = DEFAULT_MAC
    Public AppID As UInteger = 0
    Public ConfRev As UInteger = 0
    Public DataObjectIndex As UInteger = 1          '*
    Public DataAttributeIndex As UInteger = 1       '*
    Public DataType As enumGSEBaseType = enumGSEBaseType.Unknown
    Public QualObjectFlag As Boolean = False
    Public QualObjectIndex As UInteger = 0          '*
    Public QualAttributeIndex As UInteger = 0       '*
    Public Expression As enumExpression = enumExpression.EQUAL
    Public TargetValue As Integer = 1               'Index of the associated dataset
    Public DefaultValue As enumDefaultValue = enumDefaultValue.False
    Public Quality_mask As UInteger = 0
End Class

''' <summary>
''' Holds configurable Ethernet properties (per GOOSE publishing)
''' </summary>
''' <remarks></remarks>
<Serializable()>
Public Class cGooseAddressConfiguration
    Public SubNetWorkName As String = String.Empty   '* Name of the associated subnet
    Public MACAddress As String = String.Empty
    Public AppID As String = String.Empty
    Public VLANPriority As String = String.Empty  '* optional
    Public VLANIdentifier As String = String.Empty  '* optional
    Public MinTime As String = String.Empty                 'When state change
    Public MaxTime As String = String.Empty                 'When stable
    Public Connected As Boolean = False

    Public Increment As UInteger = 900        'msecs
    Public bPublish As Boolean = False        '* Not used?
End Class

<Serializable()>
Public Class cGooseControlBlock
    Public Name As String = String.Empty
    Public Desc As String = String.Empty '* optional 
    Public DataSet As String = String.Empty
    Public ConfRev As String = String.Empty
    Public Type As String = String.Empty
    Public GoID As String = String.Empty          '* optional
    Public fixedOffs As String = String.Empty     '* optional
    Public LDName As New cLogicalDeviceID
    Public LNName As New cLogicalNodeID   'advises which LN publishes the beast
    '* Deprecated in Ed2
    Public OriName As String       '* optional (internally generated whenever publisher or cRed update this IED in a SCD)
    Public OriGoID As String       '* optional
End Class

Public Class cIEC_Version         ' cIEC_Versions contains all (unique) versions of an IEC61131 library
    Public Major_version As Byte
    Public Minor_version As Byte

    Public Overrides Function ToString() As String
        Return Major_version.ToString & "." & Minor_version.ToString
    End Function
End Class

<Serializable()>
Public Class cIEDIdentification
    Implements ICloneable

    '* start of tag properties
    Public Filename As String = String.Empty
    Public SCLHeader As New cSCLHeaderData
    Public MelrovexIED As Boolean = False
    Public SubNetworkName As String = String.Empty
    Public SubNetName2 As String = String.Empty
    Public bRejuv As Boolean = False
    Public Connected As Boolean = False
    Public IEDName As String = String.Empty             '* not '? for Ed2
    Public IEDDescription As String = String.Empty
    Public IEDType As String = String.Empty
    Public IEDManufacturer As String = String.Empty
    Public ConfigRev As String = String.Empty             '* optional/deprecated in Ed2
    Public ClockSource As Boolean = False     '* Boolean. Determined from AccessPoint Name
    Public APName As String = String.Empty                '* optional/deprecated in Ed2
    Public APDescription As String = String.Empty         '* optional/deprecated in Ed2
    Public ModelNumbers() As String = {}
    Public FpnSupport As String = String.Empty
    Public VLANSupport As Boolean = False

    ''' <summary>
    ''' MemberwiseClone copies fields shallowly. Any reference-type field added later besides
    ''' strings must be copied here as well, or the clone will share it.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        '* Performs a deep copy (the header and the model numbers are copied, the rest are values or strings)
        Dim copy As cIEDIdentification = DirectCast(Me.MemberwiseClone(), cIEDIdentification)
        If SCLHeader IsNot Nothing Then
            ' Copies the header field by field, so a new field in cSCLHeaderData must be added
            ' here too.
            copy.SCLHeader = New cSCLHeaderData With {.HeaderID = SCLHeader.HeaderID, .HeaderVersion = SCLHeader.HeaderVersion, .HeaderRevision = SCLHeader.HeaderRevision, .HeaderToolID = SCLHeader.HeaderToolID, .HeaderText = SCLHeader.HeaderText}
        End If
        If ModelNumbers IsNot Nothing Then copy.ModelNumbers = DirectCast(ModelNumbers.Clone(), String())
        Return copy
    End Function

    Public Function GetSubnetNames() As String()
        ' Always returns at least one entry. The second name is added only when bRejuv is set and
        ' may be empty.
        Dim sn_names() As String = {SubNetworkName}
        If bRejuv Then
            ReDim Preserve sn_names(1)
            sn_names(1) = SubNetName2
        End If
        Return sn_names
    End Function
End Class

<Serializable()>
Public Class cLogicalDeviceID
    Public Inst As String = String.Empty
End Class

<Serializable()>
Public Class cLogicalNodeID
    Public Prefix As String = String.Empty
    Public lnClass As String = String.Empty
    Public Inst As String = String.Empty

    Public Publishing_PB_Dataset As Boolean = False

    Public ReadOnly Property SCL_name() As String
        Get
            ' Joined with no separator, so prefix "", class "XCBR" and instance "1" give "XCBR1".
            Return Prefix & lnClass & Inst
        End Get
    End Property
End Class

Public Class cLogicalNode_contents
    Public Name As String = String.Empty
    Public id As cPath = New cPath
    Public Element_type As String = String.Empty
    Public Nodes() As cLogicalNode_contents = {}
    Public Root_node As cLogicalNode_contents


    ''' <summary>
    ''' Root_node is Nothing for a top-level node.
    ''' </summary>
    Public Sub New(ByRef The_root_node As cLogicalNode_contents)
        Root_node = The_root_node
    End Sub
End Class

Public Class cMCL_Version         'cMCL_Versions contains all unique versions of the 61870 common model
    Public Major_version As Byte
    Public Minor_version As Byte

    Public Overrides Function ToString() As String
        Return Major_version.ToString & "." & Minor_version.ToString
    End Function
End Class

<Serializable()>
Public Class cModellingToolInfo
    Public ModellingToolID As String = String.Empty
    Public ModellingToolVersion As String = String.Empty
End Class

Public Class cMU_definition
    Public Type As String = String.Empty  'M = ampere
    Public Value As String = String.Empty '={ "A", "C", "F", "H", "Hz", "J", "Pa", "S", "Sa", "V", "VA", "VAh", "VAr", "VArh", "W", "Wb", "Wh", "a", "deg", "ha", "kat", "kg", "l", "lx", "m", "m/s2", "m/s", "m2", "m3", "min", "s", "ﾃ[" ,"W/m2K"}
End Class

<Serializable()>
Public Class cPath
    Inherits cDeepCopy
    Implements ICloneable

    ''' <summary>
    ''' cLogicalDeviceID and cLogicalNodeID must stay Serializable because Clone serializes the
    ''' whole path.
    ''' </summary>
    Public LD As New cLogicalDeviceID
    Public LN As New cLogicalNodeID
    Public DOName As String = String.Empty
    Public DAName As String = String.Empty
    Public FC As String = String.Empty
    Public nDACount As UInteger = 0

    Public ReadOnly Property SCL_name() As String
        Get
            ' Example: LD "LD0", LN "MMXU1", FC "MX", DO "A.phsA" gives "LD0/MMXU1.MX.A.phsA".
            ' Empty parts drop both the part and its separator.
            Return LD.Inst & "/" & _
            LN.Prefix & LN.lnClass & LN.Inst & _
            IIf(String.IsNullOrEmpty(FC), "", ".") & FC & _
            IIf(String.IsNullOrEmpty(DOName), "", ".") & DOName & _
            IIf(String.IsNullOrEmpty(DAName), "", ".") & DAName
        End Get
    End Property

    Public ReadOnly Property MMS_name() As String
        Get
            ' Same order as SCL_name but with "$" separators, and dots inside DOName and DAName
            ' also become "$". Example: "LD0/MMXU1$MX$A$phsA". DOName and DAName must not be
            ' Nothing, or Replace throws.
            Return LD.Inst & "/" & _
            LN.Prefix & LN.lnClass & LN.Inst & _
            IIf(String.IsNullOrEmpty(FC), "", "$") & FC & _
            IIf(String.IsNullOrEmpty(DOName), "", "$") & DOName.Replace("."c, "$"c) & _
            IIf(String.IsNullOrEmpty(DAName), "", "$") & DAName.Replace("."c, "$"c)
        End Get
    End Property

    ''' <summary>
    ''' Cloning goes through binary serialization. Every object reachable from cPath, including LD
    ''' and LN, must be marked Serializable or the clone throws.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return Me.CreateDeepClone
    End Function
End Class

Public Class cRCB_Trig_ops
    Public Data_change As Boolean = False
    Public Quality_change As Boolean = False
    Public Data_update As Boolean = False
    Public Integrity_period As Boolean = False
End Class

Public Class cRCB_Opt_fields
    Public Seq_num_included As Boolean = False
    Public Timestamp_included As Boolean = False
    Public Dataset_included As Boolean = False
    Public Reason_code_included As Boolean = False
    Public DataRef_included As Boolean = False
    Public EntryID_included As Boolean = False
    Public Config_revision_included As Boolean = False
End Class

Public Class cIPAddress
    Public IPAddress As String = "0.0.0.0"
    Public SubNetMask As String = "0.0.0.0"
    Public Gateway As String = "0.0.0.0"

    Shared ReadOnly Property DefaultAddress() As String
        Get
            Return "0.0.0.0"
        End Get
    End Property

    Public Shared Function ParseAddress(ByVal Address As String) As String
        Dim ret As String = String.Empty
        Try
            DecodeIPAddress(Address)
            'Valid
            ret = Address
        Catch
            'Invalid
            ret = DefaultAddress
        End Try
        Return ret
    End Function

    Public Shared Function DecodeIPAddress(ByVal Address As String) As UInteger
        Dim addr() As String = Address.Split(New Char() {"."c})
        Return CUInt(CUInt(CUInt(CLng(addr(0)) << 24) + (CLng(addr(1)) << 16)) + (CLng(addr(2)) << 8)) + CDbl(addr(3))
    End Function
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
    Public Max As UInteger = 1          '1..n, basically an unisgned int where 0 probably has a special meaning. 
    Public ReportClients() As cReportClientLN = {}
End Class

Public Class cRCB_definition
    Public Name As String = String.Empty
    Public OriName As String = String.Empty     '* optional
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

    ReadOnly Property SCL_name() As String
        Get
            ' Uses backslash separators, unlike cPath. Example: "LD0\LLN0\brcb01".
            Return Location.LD.Inst & "\" & _
            Location.LN.Prefix & Location.LN.lnClass & Location.LN.Inst & "\" & _
            Name
        End Get
    End Property
End Class

<Serializable()>
Public Class cSCLHeaderData
    Public HeaderID As String = String.Empty
    Public HeaderVersion As String = String.Empty
    Public HeaderRevision As String = String.Empty
    Public HeaderToolID As String = String.Empty
    Public HeaderText As String = String.Empty
End Class

Public Class cSMV_definition
    Public IntAddr As String = String.Empty
    Public ServiceType As String = String.Empty
    Public Desc As String = String.Empty
End Class

<Serializable()>
Public Class cSNTPServer
    Public Connected As Boolean = False
    Public SubNetworkName As String = String.Empty
    Public IPAddress As String = String.Empty
    Public IEDName As String = String.Empty
    Public APName As String = String.Empty
End Class

<Serializable()>
Public Class MeasurementsLimit
    Public Name As String = String.Empty
    Public MinLimit As String = String.Empty
    Public MaxLimit As String = String.Empty
End Class

#End Region

#Region "Miscellaneous classes"
<Serializable()>
Public MustInherit Class cDeepCopy
    ''' <summary>
    ''' Serializes and reads back the whole object graph, so the copy shares no references with the
    ''' source. Any non-serializable field makes Serialize throw.
    ''' </summary>
    Friend Function CreateDeepClone() As Object
        Dim ms As New MemoryStream
        Dim bf As New BinaryFormatter
        bf.Serialize(ms, Me)
        ms.Seek(0, SeekOrigin.Begin) '* Resets curent stream position (read_back start point)
        ' Without the earlier Seek the stream would be read from its end and Deserialize would
        ' fail.
        Return bf.Deserialize(ms)
    End Function
End Class

Public Class UpperCaseUTF8Encoding
    Inherits UTF8Encoding

    Private Shared upperCaseUtf8Encoding As UpperCaseUTF8Encoding

    Public Overrides ReadOnly Property WebName() As String
        Get
            ' UTF8Encoding reports "utf-8", and this returns "UTF-8", for example in a written XML
            ' declaration. The parameterless base constructor means no byte order mark is emitted.
            Return MyBase.WebName.ToUpper()
        End Get
    End Property

    Public Shared ReadOnly Property UpperCaseUTF8() As UpperCaseUTF8Encoding
        Get
            ' Created on first use and then reused for every later call.
            If upperCaseUtf8Encoding Is Nothing Then
                upperCaseUtf8Encoding = New UpperCaseUTF8Encoding()
            End If

            Return upperCaseUtf8Encoding
        End Get
    End Property
End Class

#End Region
