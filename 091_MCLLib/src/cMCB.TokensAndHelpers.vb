Imports System.IO
Imports System.Text.RegularExpressions
Imports SCLLib

Public Partial Class cMCB

#Region "Class constants"

#Region "Courier protocol header definitions"
    ''' <summary>
    ''' The encoder writes the subdomain as active bank + 1 = 1. The decoder accepts 0 or 1.
    ''' </summary>
    Private Const COURIER_DOMAIN As Integer = 5
    Private Const COURIER_SUBDOMAIN_ACTIVE_BANK As Integer = 0
    Private Const COURIER_SUBDOMAIN_INACTIVE_BANK As Integer = 1
#End Region

#Region "MCB header definitions"

    ''' <summary>
    ''' These three byte values frame every group and the whole body. Every read loop compares each
    ''' identifier byte it reads against them.
    ''' </summary>
    Private Const GROUP_HEADER_TOKEN As Integer = 254
    Private Const GROUP_FOOTER_TOKEN As Integer = 253
    Private Const FILE_FOOTER_TOKEN As Integer = 255
#End Region
#Region "IED Identification Class"
    ' IED Identification class group tokens
    Private Const GROUPTOKEN_SCLVERSION As Integer = 1
    ''' <summary>
    ''' Group ids are stored in files, so existing numbers must not change. Data token numbers
    ''' restart at 1 in every group, so the meaning of a data token depends on the group id before
    ''' it.
    ''' </summary>
    Private Const GROUPTOKEN_ETHERNETCONFIG As Integer = 2
    Private Const GROUPTOKEN_ETHERNETCONFIG_2 As Integer = 11
    Private Const GROUPTOKEN_FLAT_SNTPCONFIG As Integer = 3
    Private Const GROUPTOKEN_PUBLISHING As Integer = 4
    Private Const GROUPTOKEN_EXTERNALBINDING As Integer = 5
    Private Const GROUPTOKEN_CONFATTR As Integer = 6
    Private Const GROUPTOKEN_DATASET_FULL As Integer = 7
    Private Const GROUPTOKEN_DATASET_FC As Integer = 8
    Private Const GROUPTOKEN_RCB_CONFIG As Integer = 9
    Private Const GROUPTOKEN_STRUCT_SNTPCONFIG As Integer = 10
    ' SCL Version data tokens
    Private Const DATATOKEN_SCLVERSION_FILEIDENTIFIER As Integer = 1
    Private Const DATATOKEN_SCLVERSION_FILEVERSION As Integer = 2
    Private Const DATATOKEN_UNIQUE_ID As Integer = 3
    ' Ethernet config data tokens
    Private Const DATATOKEN_ETHERNETCONFIG_IPADDDRESS As Integer = 1
    Private Const DATATOKEN_ETHERNETCONFIG_SUBNETMASK As Integer = 2
    Private Const DATATOKEN_ETHERNETCONFIG_GATEWAY As Integer = 3
    Private Const DATATOKEN_ETHERNETCONFIG_DEFAULTMEDIA As Integer = 4
    Private Const DATATOKEN_ETHERNETCONFIG_TIMEOUT As Integer = 5
    Private Const DATATOKEN_ETHERNETCONFIG_IEDNAME As Integer = 6
    Private Const DATATOKEN_ETHERNETCONFIG_TCPKEEPALIVE As Integer = 7
    ''' <summary>
    ''' Tokens added later take new numbers. A decoder that does not know them skips them by their
    ''' length prefix.
    ''' </summary>
    Private Const DATATOKEN_ETHERNETCONFIG_SUBNETWORK As Integer = 8 'V1.1
    Private Const DATATOKEN_ETHERNETCONFIG_APNAME As Integer = 9 'V1.1

    ' SNTP config data tokens
    Private Const DATATOKEN_SNTPCONFIG_IPADDRESS As Integer = 1
    Private Const DATATOKEN_SNTPCONFIG_POLLRATE As Integer = 2
    Private Const DATATOKEN_SNTPCONFIG_IS_SERVER As Integer = 3
    ' Setup Publishing config data tokens
    Private Const DATATOKEN_PUBLISHING_TYPE As Integer = 1
    Private Const DATATOKEN_PUBLISHING_APPID As Integer = 2
    Private Const DATATOKEN_PUBLISHING_GOID As Integer = 3
    Private Const DATATOKEN_PUBLISHING_MACADDR As Integer = 4
    Private Const DATATOKEN_PUBLISHING_DATASET As Integer = 5 'optional parameter
    Private Const DATATOKEN_PUBLISHING_CONFREV As Integer = 6
    Private Const DATATOKEN_PUBLISHING_VLANIDENTIFIER As Integer = 7
    Private Const DATATOKEN_PUBLISHING_VLANPRIORITY As Integer = 8
    Private Const DATATOKEN_PUBLISHING_MINTIME As Integer = 9
    Private Const DATATOKEN_PUBLISHING_MAXTIME As Integer = 10
    Private Const DATATOKEN_PUBLISHING_INCREMENT As Integer = 11
    Private Const DATATOKEN_PUBLISHING_GCBNAME As Integer = 12
    'V1.1 added.
    Private Const DATATOKEN_PUBLISHING_MACADDR_2 As Integer = 13
    Private Const DATATOKEN_PUBLISHING_APPID_2 As Integer = 14
    Private Const DATATOKEN_PUBLISHING_VLANIDENTIFIER_2 As Integer = 15
    Private Const DATATOKEN_PUBLISHING_VLANPRIORITY_2 As Integer = 16
    Private Const DATATOKEN_PUBLISHING_IX_1 As Integer = 17
    Private Const DATATOKEN_PUBLISHING_IX_2 As Integer = 18
    ' setup ExternalBinding data tokens
    Private Const DATATOKEN_EXTERNALBINDING_TYPE As Integer = 1
    Private Const DATATOKEN_EXTERNALBINDING_APPID As Integer = 2
    Private Const DATATOKEN_EXTERNALBINDING_GOID As Integer = 3
    Private Const DATATOKEN_EXTERNALBINDING_DATASET As Integer = 4
    Private Const DATATOKEN_EXTERNALBINDING_CONFREV As Integer = 5
    Private Const DATATOKEN_EXTERNALBINDING_DESTPATH As Integer = 6
    Private Const DATATOKEN_EXTERNALBINDING_ATTRIBINDEX As Integer = 7
    Private Const DATATOKEN_EXTERNALBINDING_OBJECTINDEX As Integer = 8
    Private Const DATATOKEN_EXTERNALBINDING_DATATYPE As Integer = 9
    Private Const DATATOKEN_EXTERNALBINDING_TARGETVALUE As Integer = 10
    Private Const DATATOKEN_EXTERNALBINDING_DEFAULTVALUE As Integer = 11
    Private Const DATATOKEN_EXTERNALBINDING_EXPRESSION As Integer = 12
    Private Const DATATOKEN_EXTERNALBINDING_BINDTYPE As Integer = 13
    Private Const DATATOKEN_EXTERNALBINDING_MACADDR As Integer = 14
    Private Const DATATOKEN_EXTERNALBINDING_SRCPATH As Integer = 15
    Private Const DATATOKEN_EXTERNALBINDING_QUAL_OBJINDEX As Integer = 16
    Private Const DATATOKEN_EXTERNALBINDING_QUAL_ATTINDEX As Integer = 17
    Private Const DATATOKEN_EXTERNALBINDING_QUAL_MASK As Integer = 18
    ' Setup confirm data object tokens
    Private Const DATATOKEN_CONF_DA_PATH As Integer = 1
    Private Const DATATOKEN_CONF_DA_TYPE As Integer = 2
    Private Const DATATOKEN_CONF_DA_ENUM_NAME As Integer = 3
    Private Const DATATOKEN_CONF_DA_VALUE As Integer = 4
    Private Const DATATOKEN_CONF_DA_KIND As Integer = 5

    ' datatokens for full paths
    Private Const DATATOKEN_DATASET_FULL_NAME As Integer = 1
    Private Const DATATOKEN_DATASET_FULL_DOMAIN As Integer = 2
    Private Const DATATOKEN_DATASET_FULL_ITEM As Integer = 3


    ' datatokens for FC paths
    Private Const DATATOKEN_DATASET_FC_NAME As Integer = 1
    Private Const DATATOKEN_DATASET_FC_DOMAIN As Integer = 2
    Private Const DATATOKEN_DATASET_FC_FC As Integer = 3

    ' Setup RCB configuration tokens
    Private Const DATATOKEN_RCB_DOMAIN As Integer = 1
    Private Const DATATOKEN_RCB_LN As Integer = 2
    Private Const DATATOKEN_RCB_NAME As Integer = 3
    Private Const DATATOKEN_RCB_TYPE As Integer = 4
    Private Const DATATOKEN_RCB_DATASET As Integer = 5
    Private Const DATATOKEN_RCB_CONFREV As Integer = 6
    'V1.1 Added.
    Private Const DATATOKEN_RCB_RPTID As Integer = 7
    Private Const DATATOKEN_RCB_BUFTIME As Integer = 8
    Private Const DATATOKEN_RCB_INTGPD As Integer = 9
    Private Const DATATOKEN_RCB_TRGOPT As Integer = 10
    Private Const DATATOKEN_RCB_OPTFIELDS As Integer = 11
    ' Ethernet Default media enumerations
    Private Const ENUM_DEFAULTMEDIA_FOC As Byte = 1
    Private Const ENUM_DEFAULTMEDIA_10BASET As Byte = 2
    ' Confirm data object boolean values
    Private Const ENUM_BOOLEAN_TRUE As Byte = 1
    Private Const ENUM_BOOLEAN_FALSE As Byte = 2
    ' enumerations for expression enumeration values (mus mirror LogDefs.xml file enum value
    Private Const ENUM_EXPRESSION_EQUAL As Byte = 1
    Private Const ENUM_EXPRESSION_NOTEQUAL As Byte = 2
    Private Const ENUM_EXPRESSION_GREATERTHAN As Byte = 3
    Private Const ENUM_EXPRESSION_LESSTHAN As Byte = 4
    'V1.1 Pass thru now has a new expression value
    Private Const ENUM_EXPRESSION_PASS_THROUGH As Byte = 5
    ' enumerations for default value enumeration values (mus mirror LogDefs.xml file enum value
    Private Const ENUM_DEFAULT_VALUE_TRUE As Byte = 1
    Private Const ENUM_DEFAULT_VALUE_FALSE As Byte = 2
    Private Const ENUM_DEFAULT_VALUE_LAST As Byte = 3
    'V1.1 DPC has new default values
    Private Const ENUM_DEFAULT_VALUE_DPC_INTER As Byte = 4
    Private Const ENUM_DEFAULT_VALUE_DPC_OFF As Byte = 5
    Private Const ENUM_DEFAULT_VALUE_DPC_ON As Byte = 6
    Private Const ENUM_DEFAULT_VALUE_DPC_BAD As Byte = 7
    ' ext binding enumerations for gseservice enumeration values (mus mirror LogDefs.xml file enum value
    Private Const ENUM_SERVICE_GOOSE As Byte = 1
    Private Const ENUM_SERVICE_GSSE As Byte = 2
    ' ext binding enumerations for data type enumeration values
    Private Const ENUM_GSEDATATYPE_UNKNOWN As Byte = 0
    Private Const ENUM_GSEDATATYPE_BSTR2 As Byte = 1
    Private Const ENUM_GSEDATATYPE_BOOLEAN As Byte = 2
    Private Const ENUM_GSEDATATYPE_INT8 As Byte = 3
    Private Const ENUM_GSEDATATYPE_INT16 As Byte = 4
    Private Const ENUM_GSEDATATYPE_INT32 As Byte = 5
    Private Const ENUM_GSEDATATYPE_UINT8 As Byte = 6
    Private Const ENUM_GSEDATATYPE_UINT16 As Byte = 7
    Private Const ENUM_GSEDATATYPE_UINT32 As Byte = 8
    Private Const ENUM_GSEDATATYPE_SPS As Byte = 9
    Private Const ENUM_GSEDATATYPE_DPS As Byte = 10
    Private Const ENUM_GSEDATATYPE_SPC As Byte = 11
    Private Const ENUM_GSEDATATYPE_DPC As Byte = 12
    ' 07/12/2007 - enumerations for RCB Types (unbuffered or buffered)
    Private Const ENUM_RCB_TYPE_UNBUFFERED As Byte = 1
    Private Const ENUM_RCB_TYPE_BUFFERED As Byte = 2
    ' V1.1 Binding types in V1_1 external binding group only.
    'This is a new field in the existing group token
    ' Consultation suggested that this token should be OPTIONAL as
    'applications will depricate dependent on the new token usage.
    ' This enums indicate above provided optional field. Set by default value for backward V1_0 compatibility
    Private Const ENUM_BINDTYPE_UNKNOWN As Byte = 0
    Private Const ENUM_BINDTYPE_VI As Byte = 1
    Private Const ENUM_BINDTYPE_ORDRUN As Byte = 2
    ' V1.1 Enumerations from IEC61850-7-2 & 7-3 for extref destpath objects
    Private Const ENUM_DATATYPE_BOOLEAN As Byte = 1
    Private Const ENUM_DATATYPE_INT8 As Byte = 2
    Private Const ENUM_DATATYPE_INT16 As Byte = 3
    Private Const ENUM_DATATYPE_INT24 As Byte = 4
    Private Const ENUM_DATATYPE_INT32 As Byte = 5
    Private Const ENUM_DATATYPE_INT128 As Byte = 6
    Private Const ENUM_DATATYPE_INT8U As Byte = 7
    Private Const ENUM_DATATYPE_INT16U As Byte = 8
    Private Const ENUM_DATATYPE_INT24U As Byte = 9
    Private Const ENUM_DATATYPE_INT32U As Byte = 10
    Private Const ENUM_DATATYPE_FLOAT32 As Byte = 11
    Private Const ENUM_DATATYPE_FLOAT64 As Byte = 12
    ''' <summary>
    ''' Write_ConfDataAttribute tests for the literal 13 to decide whether to write the enum name,
    ''' so this value must stay 13.
    ''' </summary>
    Private Const ENUM_DATATYPE_ENUM As Byte = 13
    Private Const ENUM_DATATYPE_Dbpos As Byte = 14
    Private Const ENUM_DATATYPE_Tcmd As Byte = 15
    ''' <summary>
    ''' Neither Convert_base_datatype overload has a case for this code.
    ''' </summary>
    Private Const ENUM_DATATYPE_Quality As Byte = 16
    Private Const ENUM_DATATYPE_Timestamp As Byte = 17
    Private Const ENUM_DATATYPE_VisString32 As Byte = 18
    Private Const ENUM_DATATYPE_VisString64 As Byte = 19
    Private Const ENUM_DATATYPE_VisString255 As Byte = 20
    Private Const ENUM_DATATYPE_Octet64 As Byte = 21
    Private Const ENUM_DATATYPE_Struct As Byte = 22
    Private Const ENUM_DATATYPE_EntryTime As Byte = 23
    Private Const ENUM_DATATYPE_Unicode255 As Byte = 24

    ' value kind enumerations
    Private Const ENUM_VALKIND_RO As Byte = 1
    Private Const ENUM_VALKIND_SET As Byte = 2
    ' MCL V1.1 SNTP Strata enumeration (Server or Client)
    Private Const ENUM_SNTP_STRATUM_ALL_LEVELS As Byte = 1
    Private Const ENUM_SNTP_STRATUM_PRI_SEC_LEVELS As Byte = 2

#End Region
#End Region

#Region "Member Variables"
    ' V1.1 includes harware IED identification...
    ' set private members for version 1.1 of mcl
    ' these values will be subject to change only when some part of the file is changed in same version
    Dim m_Configurable_dataset_allowed As Boolean = False
    ''' <summary>
    ''' These three flags are set True by Allow_V1_1_features while the MCB header is read. They are
    ''' copied into the decoded object after dataset, RCB and publishing groups.
    ''' </summary>
    Dim m_Configurable_RCBs_allowed As Boolean = False
    Dim m_Configurable_GCB_dataset_allowed As Boolean = False
#End Region


#Region "Helper Functions"

#Region "Write data elements"


    ''' <summary>
    ''' Expects six hyphen-separated hex pairs, for example "00-1A-2B-3C-4D-5E". Fewer parts or
    ''' non-hex text throws. The result is written as a 6-byte array behind its length prefix.
    ''' </summary>
    Private Sub WriteMACAddress(ByVal bWriter As BinaryWriter, ByVal MACAddress As String)
        Dim sSplit() As String = MACAddress.Split("-"c)
        Dim bMAC(5) As Byte
        bMAC(0) = Convert.ToByte(sSplit(0), 16)
        bMAC(1) = Convert.ToByte(sSplit(1), 16)
        bMAC(2) = Convert.ToByte(sSplit(2), 16)
        bMAC(3) = Convert.ToByte(sSplit(3), 16)
        bMAC(4) = Convert.ToByte(sSplit(4), 16)
        bMAC(5) = Convert.ToByte(sSplit(5), 16)

        WriteDataElementData(bWriter, bMAC)
    End Sub
    Private Sub ReadMACAddress(ByVal bReader As BinaryReader, ByRef MACAddress As String)
        Dim bMAC(5) As Byte
        ReadDataElementData(bReader, bMAC)
        ' Rebuilt as upper-case two-digit pairs joined by '-'. For example, "0-1a-2b-3c-4d-5e"
        ' written earlier comes back as "00-1A-2B-3C-4D-5E". A stored element shorter than 6 bytes
        ' throws.
        MACAddress = Convert.ToString(bMAC(0), 16).ToUpperInvariant.PadLeft(2, "0"c) & "-" & Convert.ToString(bMAC(1), 16).ToUpperInvariant.PadLeft(2, "0"c) & "-" & Convert.ToString(bMAC(2), 16).ToUpperInvariant.PadLeft(2, "0"c) & "-" & Convert.ToString(bMAC(3), 16).ToUpperInvariant.PadLeft(2, "0"c) & "-" & Convert.ToString(bMAC(4), 16).ToUpperInvariant.PadLeft(2, "0"c) & "-" & Convert.ToString(bMAC(5), 16).ToUpperInvariant.PadLeft(2, "0"c)
    End Sub
    Private Sub WriteIPAddress(ByVal bWriter As BinaryWriter, ByVal IPAddress As String)
        Dim nIPAddress As UInt32 = DecodeIPAddressAsUInt32(IPAddress)
        Dim bIP(3) As Byte

        bIP(0) = (nIPAddress And &HFF000000) >> 24
        bIP(1) = (nIPAddress And &HFF0000) >> 16
        bIP(2) = (nIPAddress And &HFF00) >> 8
        bIP(3) = (nIPAddress And &HFF)
        WriteDataElementData(bWriter, bIP)

    End Sub
    Private Sub ReadIPAddress(ByVal bReader As BinaryReader, ByRef IPAddress As String)
        Dim bIP(3) As Byte
        ReadDataElementData(bReader, bIP)
        ' ReadDataElementData replaces bIP with an array of the stored length, so an element
        ' shorter than 4 bytes throws here.
        IPAddress = bIP(0).ToString & "." & bIP(1).ToString & "." & bIP(2).ToString & "." & bIP(3).ToString
    End Sub
    Private Sub WriteIdentifierToken(ByVal bWriter As BinaryWriter, ByVal Token As Byte)
        bWriter.Write(Token)
    End Sub
    ''' <summary>
    ''' Reading past the end of the stream throws. A truncated file is therefore handled by the
    ''' outer Catch in DecodeMCLFromMCB.
    ''' </summary>
    Private Function ReadIdentifierToken(ByVal bReader As BinaryReader) As Byte
        Return bReader.ReadByte
    End Function
    Private Sub WriteGroupHeaderToken(ByVal bWriter As BinaryWriter)
        bWriter.Write(CByte(GROUP_HEADER_TOKEN))
    End Sub
    ''' <summary>
    ''' Returns the group id that follows GROUP_HEADER_TOKEN; the caller has already read the header
    ''' byte.
    ''' </summary>
    Private Function ReadGroupHeaderToken(ByVal bReader As BinaryReader) As Byte
        Return bReader.ReadByte
    End Function
    Private Sub WriteGroupFooterToken(ByVal bWriter As BinaryWriter)
        bWriter.Write(CByte(GROUP_FOOTER_TOKEN))
    End Sub
    Private Sub WriteFileFooterToken(ByVal bWriter As BinaryWriter)
        bWriter.Write(CByte(FILE_FOOTER_TOKEN))
    End Sub

    ''' <summary>
    ''' Writes one group per attribute: PATH, TYPE, ENUM_NAME (only for code 13), VALUE and KIND.
    ''' </summary>
    Private Sub Write_ConfDataAttribute(ByVal bWriter As BinaryWriter, _
                                        ByVal ObjRef As String, _
                                        ByVal Datatype As Byte, _
                                        ByVal Enum_name As String, _
                                        ByVal Value As Object, _
                                        ByVal ValKind As Byte, _
                                        Optional ByRef pValidator As cMCL_version_validator = Nothing)
        WriteGroupHeaderToken(bWriter)
        WriteIdentifierToken(bWriter, GROUPTOKEN_CONFATTR)

        ' conf obj path datatoken
        WriteIdentifierToken(bWriter, DATATOKEN_CONF_DA_PATH)
        WriteDataElementData(bWriter, ObjRef)
        ' conf obj Datatype
        WriteIdentifierToken(bWriter, DATATOKEN_CONF_DA_TYPE)
        WriteDataElementData(bWriter, Datatype)
        ' conf obj enumerated name datatoken
        If Datatype = 13 Then
            'Only enumerates will have this field
            WriteIdentifierToken(bWriter, DATATOKEN_CONF_DA_ENUM_NAME)
            WriteDataElementData(bWriter, Enum_name)
        End If

        ' conf obj value datatoken
        WriteIdentifierToken(bWriter, DATATOKEN_CONF_DA_VALUE)
        Select Case Datatype
            Case _
            ENUM_DATATYPE_INT8, ENUM_DATATYPE_INT16, _
            ENUM_DATATYPE_INT24, ENUM_DATATYPE_INT32, _
            ENUM_DATATYPE_INT128, ENUM_DATATYPE_ENUM 'slight naming inconsistency

                ' CInt throws for values outside the Int32 range, failing the encode.
                WriteDataElementVariableSizedNumber(bWriter, CInt(Value))

            Case _
            ENUM_DATATYPE_INT8U, ENUM_DATATYPE_INT16U, _
            ENUM_DATATYPE_INT24U, ENUM_DATATYPE_INT32U
                'Selector switch IED IEC58750_Ed_1 CIDs thought not to have negative ENUM attributes
                WriteDataElementVariableSizedNumber(bWriter, CUInt(Value)) '11/04/08

            Case ENUM_DATATYPE_BOOLEAN
                ' True is written as 1 and False as 2.
                Dim nData As Byte = IIf(CBool(Value) = True, ENUM_BOOLEAN_TRUE, ENUM_BOOLEAN_FALSE)
                WriteDataElementData(bWriter, nData)

            Case _
            ENUM_DATATYPE_VisString32, ENUM_DATATYPE_VisString64, _
            ENUM_DATATYPE_VisString255, ENUM_DATATYPE_Octet64, ENUM_DATATYPE_Unicode255

                ' A string longer than 65,535 characters overflows the length prefix and throws.
                WriteDataElementData(bWriter, CStr(Value))

            Case ENUM_DATATYPE_FLOAT32
                WriteDataElementData(bWriter, CSng(Value))

            Case ENUM_DATATYPE_FLOAT64
                WriteDataElementData(bWriter, CDbl(Value))

        End Select

        ' conf obj valkind datatoken
        WriteIdentifierToken(bWriter, DATATOKEN_CONF_DA_KIND)
        WriteDataElementData(bWriter, ValKind)

        WriteGroupFooterToken(bWriter)
    End Sub


#Region "Private variable size encoding routines"

#Region "data from 0 to 65,535 encoded as mcl ushort"


    'This function writes the ushort data to the binary stream.
    Private Sub WriteDataElementData(ByVal bWriter As BinaryWriter, ByVal Value As UInt16)

        ' Every data element is a UInt16 length prefix followed by that many bytes, both written
        ' little-endian by BinaryWriter. A ushort of 300 is written as 02 00 2C 01.
        Dim barray() As Byte
        Dim packed_size As UInt16

        barray = BitConverter.GetBytes(Value)
        packed_size = CType(barray.Length, UInt16)
        bWriter.Write(packed_size)
        bWriter.Write(barray)
    End Sub
    'This function reads the ushort data. (little endian format)
    Private Sub ReadDataElementData(ByVal bReader As BinaryReader, ByRef Value As UInt16)

        ' Reads as many bytes as the prefix gives but converts only the first two.
        Dim total_size As UInt16 = bReader.ReadUInt16
        Dim barray() As Byte
        barray = bReader.ReadBytes(total_size)
        Value = BitConverter.ToUInt16(barray, 0)

    End Sub

#End Region

#Region "Data with values echoing to IEEE-754 single (floats)"

    'This function writes the float data
    Private Sub WriteDataElementData(ByVal bWriter As BinaryWriter, ByVal Value As Single)


        Dim barray() As Byte
        Dim packed_size As UInt16

        barray = BitConverter.GetBytes(Value)
        packed_size = CType(barray.Length, UInt16)
        bWriter.Write(packed_size)
        bWriter.Write(barray)
    End Sub
    'This function reads the float data
    Private Sub ReadDataElementData(ByVal bReader As BinaryReader, ByRef Value As Single)

        Dim total_size As UInt16 = bReader.ReadUInt16
        Dim barray() As Byte
        barray = bReader.ReadBytes(total_size)
        Value = BitConverter.ToSingle(barray, 0)

    End Sub

#End Region

#Region "Data with values echoing to IEEE-754 double"

    'This writes double data
    Private Sub WriteDataElementData(ByVal bWriter As BinaryWriter, ByVal Value As Double)

        Dim barray() As Byte
        Dim packed_size As UInt16

        barray = BitConverter.GetBytes(Value)
        packed_size = CType(barray.Length, UInt16)
        bWriter.Write(packed_size)
        bWriter.Write(barray)
    End Sub
    'this reads double data
    Private Sub ReadDataElementData(ByVal bReader As BinaryReader, ByRef Value As Double)

        Dim total_size As UInt16 = bReader.ReadUInt16
        Dim barray() As Byte
        barray = bReader.ReadBytes(total_size)
        Value = BitConverter.ToDouble(barray, 0)

    End Sub

#End Region

#Region "string values eg. QID strings"
    'This places the string data in to the data
    Private Sub WriteDataElementData(ByVal bWriter As BinaryWriter, ByVal Value As String)

        ' The prefix counts characters, not bytes. ReadChars reads the same number of characters
        ' back, so reader and writer stay in step even when a character takes more than one byte.
        Dim bchars() As Char = Value
        ' A string longer than UInt16.MaxValue characters throws on this conversion.
        Dim total_size As UInt16 = CType(bchars.Length, UInt16)

        ' write the total number of chars to file first
        bWriter.Write(total_size)
        ' followed by dtring itself
        bWriter.Write(bchars)


    End Sub
    'This is reading back in the string to get the length of the bytes
    Private Sub ReadDataElementData(ByVal bReader As BinaryReader, ByRef Value As String)

        Value = bReader.ReadChars(bReader.ReadUInt16)

    End Sub

#End Region

#Region "single byte value"

    'this function place the single byte value. With the common format definition
    Private Sub WriteDataElementData(ByVal bWriter As BinaryWriter, ByVal Value As Byte)

        Dim total_size As UInt16 = 1
        ' write total length of value followed by the value...
        bWriter.Write(total_size)
        bWriter.Write(Value)

    End Sub
    Private Sub ReadDataElementData(ByVal bReader As BinaryReader, ByRef Value As Byte)
        ' total size of value if 1
        bReader.ReadUInt16()
        ' The prefix is read and ignored; exactly one byte is taken whatever it says.
        Value = bReader.ReadByte

    End Sub

#End Region

#Region "byte[] values"
    Private Sub WriteDataElementData(ByVal bWriter As BinaryWriter, ByVal Value() As Byte)

        Dim total_size As UInt16 = CType(Value.Length, UInt16)
        ' write total length of byte array,  followed by the byte array itself
        bWriter.Write(total_size)
        bWriter.Write(Value)
    End Sub

    Private Sub ReadDataElementData(ByVal bReader As BinaryReader, ByRef Value() As Byte)

        ' read in total length of byte array, then array 
        Value = bReader.ReadBytes(bReader.ReadUInt16)
    End Sub
#End Region

#End Region

#Region "Variable sized encoding of integer values"

    ''' <summary>
    ''' This function writes a variable size unsigned integer to the data stream
    '''   for smaller numbers a smaller number of bytes are used.
    ''' A 4 byte integer that would otherwise use 4 bytes consumes only 1 or 2
    '''   bytes when the size of the number can be accurately represented in
    '''   less bytes.
    ''' </summary>
    ''' <param name="bWriter">Binary Writer stream to be used to store data</param>
    ''' <param name="Value">unsigned int that is to be encoded</param>
    ''' <remarks>
    ''' The first 2 bytes of the encoded data is always the integer value and this
    '''   value indicates the number of bytes that have been used to represent the
    '''   unsigned int number. Therefore the maximum integer that can be represented
    '''   is &HFFFFFFFF whereas the encoded value can never exceed 6 bytes total.
    ''' </remarks>
    Private Sub WriteDataElementVariableSizedNumber(ByVal bWriter As BinaryWriter, ByVal Value As UInt32)

        ' Examples: 200 is written as 01 00 C8 (3 bytes), 300 as 02 00 2C 01 (4 bytes), and 70000
        ' as 04 00 70 11 01 00 (6 bytes).
        Dim byte_size As UInt16
        Dim Packed_value As Object

        If Value <= Byte.MaxValue Then
            Packed_value = CType(Value, Byte)
            byte_size = 1
        ElseIf Value <= UInt16.MaxValue Then
            Packed_value = CType(Value, UInt16)
            byte_size = 2
        Else
            Packed_value = CType(Value, UInt32)
            byte_size = 4
        End If
        ' write bytes used to represent value followed by value
        bWriter.Write(byte_size)
        ' Packed_value is an Object, so the BinaryWriter overload is chosen at run time from the
        ' boxed type. That is what makes this write 1, 2 or 4 bytes.
        bWriter.Write(Packed_value)

    End Sub
    Private Sub WriteDataElementVariableSizedNumber(ByVal bWriter As BinaryWriter, ByVal Value As Int32)

        ' Values from 1 to 127 use the unsigned form. Other values use signed widths: 0, -1 and 127
        ' take 1 byte, 200 and -200 take 2, and 40000 and -40000 take 4.
        If Value > 0 AndAlso Value <= SByte.MaxValue Then
            WriteDataElementVariableSizedNumber(bWriter, System.Convert.ToUInt32(Value))
            Exit Sub
        End If

        Dim byte_size As UInt16
        Dim Packed_value As Object

        If Value >= SByte.MinValue AndAlso Value <= SByte.MaxValue Then
            Packed_value = CType(Value, SByte)
            byte_size = 1
        ElseIf Value >= Int16.MinValue AndAlso Value <= Int16.MaxValue Then
            Packed_value = CType(Value, Int16)
            byte_size = 2
        Else
            Packed_value = CType(Value, Int32)
            byte_size = 4
        End If
        ' write bytes used to represent value followed by value
        bWriter.Write(byte_size)
        bWriter.Write(Packed_value)

    End Sub


    Private Sub ReadDataElementVariableSizedNumber(ByVal bReader As BinaryReader, ByRef Value As UInt32)
        ' Wraps the plain UInt32 in a nullable so that the nullable overload does the actual
        ' reading.
        Dim size As New UInt32?(Value)
        ReadDataElementVariableSizedNumber(bReader, size)
        Value = size.Value
    End Sub

    Private Sub ReadDataElementVariableSizedNumber(ByVal bReader As BinaryReader, ByRef Value As UInt32?)

        Dim nSize As UInt16

        nSize = CType(bReader.ReadUInt16, UInt16)
        ' Any size other than 1 or 2 reads 4 bytes.
        If nSize = 1 Then
            Value = CType(bReader.ReadByte, UInt32)
        ElseIf nSize = 2 Then
            Value = CType(bReader.ReadUInt16, UInt32)
        Else
            Value = bReader.ReadUInt32

        End If

    End Sub

    Private Sub ReadDataElementVariableSizedNumber(ByVal bReader As BinaryReader, ByRef Value As Int32)

        Dim nSize As UInt16
        nSize = CType(bReader.ReadUInt16, UInt16)
        ' A size of 1 is read as a signed byte and a size of 2 as Int16, matching the widths of
        ' the negative branch of the writer.
        If nSize = 1 Then
            Value = CType(bReader.ReadSByte, Int32)
        ElseIf nSize = 2 Then
            Value = CType(bReader.ReadInt16, Int32)
        Else
            Value = bReader.ReadInt32

        End If

    End Sub

#End Region
#Region "Handle reading of unknown data"

    ''' <summary>
    ''' Relies on every data element carrying a UInt16 length prefix, and skips that many bytes.
    ''' ReadBytes returns fewer bytes at the end of the stream without throwing, so only a missing
    ''' prefix makes this return False.
    ''' </summary>
    Private Function Skip_unsupported_token(ByVal bReader As BinaryReader) As Boolean


        Try
            ' unknown to device - need to skip past unknown data...
            Dim nDataSize As UInt16
            nDataSize = bReader.ReadUInt16
            bReader.ReadBytes(CInt(nDataSize))
            Return True
        Catch ex As Exception
            ' should never happen but in case - abandon attempt to read unknown data...
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The caller has already read the nested group's id byte. This reads tokens up to and
    ''' including the group's footer.
    ''' </summary>
    Private Function Skip_unsupported_group(ByVal bReader As BinaryReader) As Boolean


        Dim nCurrentToken As Byte = ReadIdentifierToken(bReader)
        Dim bReturn As Boolean = True

        'read group of unknown or unsupported data until group footer found
        Try
            While nCurrentToken <> GROUP_FOOTER_TOKEN And bReturn <> False
                ' read each unknown token - return true when reach end of unsupported groups
                bReturn = Skip_unsupported_token(bReader)
                nCurrentToken = ReadIdentifierToken(bReader)
            End While
        Catch ex As Exception
            ' should never happen because of end pointer but in case - abandon attempt to read unknown data...
            Return False
        End Try
        Return bReturn
    End Function

#End Region
#Region "Decode IP Address to unsigned int"
    ''' <summary>
    ''' Needs at least four dot-separated numeric parts; a missing or non-numeric part throws.
    ''' </summary>
    Private Function DecodeIPAddressAsUInt32(ByVal Address As String) As UInt32

        Dim splitAddress() As String = Address.Split("."c)
        'Added 10/04/08
        DecodeIPAddressAsUInt32 = CUInt(CLng(splitAddress(0)) << 24)
        DecodeIPAddressAsUInt32 += CLng(splitAddress(1)) << 16
        DecodeIPAddressAsUInt32 += CLng(splitAddress(2)) << 8
        DecodeIPAddressAsUInt32 += CDbl(splitAddress(3))
    End Function
#End Region

#Region "Courier protocolheader"

    ''' <summary>
    ''' Writes lines separated by LF: APP, TYPE, FORMAT, one MODEL line per model number, VERSION,
    ''' DOMAIN, SUBDOMAIN. These are followed by CR LF and Chr(26). The minor in VERSION is always
    ''' 0; the real minor is in the MCB header that follows.
    ''' </summary>
    Private Sub EncodeCourierProtocolHeader(ByVal bWriter As BinaryWriter, ByVal Version As cMCL_Version_info, _
                                            ByVal IED As cIEDIdentification)

        Dim bDomain As Byte = COURIER_DOMAIN
        ' increase value by 1. (0 is not valid domain, only 1 to 15 allowed)
        Dim bSubDomain As Byte = COURIER_SUBDOMAIN_ACTIVE_BANK + 1


        Dim protocolheader_major_version As Byte = Convert.ToByte(Version.Major_version)
        Dim protocolheader_minor_version As Byte = 0
        Dim str_protocolheader As String = "APP: Courier" & vbLf & "TYPE: Binary" & vbLf & "FORMAT: 1.0" & vbLf

        For Each model As String In IED.ModelNumbers
            If model.IndexOf("(") <> -1 Then
                model = model.Substring(0, model.IndexOf("(")).TrimEnd()
            End If
            ' Example: "AB*" becomes "AB?", then is padded to "AB?????????????" (15 characters).
            model = model.Replace("*", "?")
            model = model.PadRight(15, "?"c)
            str_protocolheader = str_protocolheader & "MODEL: " & model & vbLf
        Next
        str_protocolheader = str_protocolheader & "VERSION: " & protocolheader_major_version.ToString() & "." & protocolheader_minor_version.ToString() & vbLf & _
                             "DOMAIN: " & bDomain.ToString() & vbLf & _
                              "SUBDOMAIN: " & bSubDomain.ToString() & vbLf & vbCrLf & Chr(26)
        bWriter.Write(System.Text.Encoding.ASCII.GetBytes(str_protocolheader))

    End Sub
    Private Function DecodeCourierProtocolHeader(ByVal bReader As BinaryReader, ByRef MCLObject As cMCLData, ByRef IED As cIEDIdentification) As Boolean
        Dim bReturn As Boolean

        ' Each fixed line is read as its text plus one LF; Trim removes the LF before the
        ' comparison.
        Dim str_data As String = New String(bReader.ReadChars("APP: Courier".Length + 1))
        If String.Equals(str_data.ToString.Trim(vbLf), "APP: Courier") Then
            str_data = New String(bReader.ReadChars("TYPE: Binary".Length + 1))
            If String.Equals(str_data.ToString.Trim(vbLf), "TYPE: Binary") Then
                str_data = New String(bReader.ReadChars("FORMAT: 1.0".Length + 1))
                If String.Equals(str_data.ToString.Trim(vbLf), "FORMAT: 1.0") Then
                    Dim d() As Char = {}
                    Dim l As Integer = 0
                    ' Reads one character at a time up to and including Chr(26); the MCB marker
                    ' bytes start right after it. Without a Chr(26) the loop runs to the end of
                    ' the stream and throws.
                    Do
                        ReDim Preserve d(d.Length)
                        d(l) = bReader.ReadChar
                        l += 1
                    Loop Until d(l - 1) = Chr(26)
                    str_data = New String(d)
                    Dim models As MatchCollection = Regex.Matches(str_data, "MODEL:[?0-9a-zA-Z ]+")
                    ReDim Preserve IED.ModelNumbers(models.Count - 1)
                    l = 0
                    For Each nextmodel As Match In models
                        IED.ModelNumbers(l) = Regex.Replace(nextmodel.Value, "MODEL:(.(^[ \t]+ )?)", "")
                        l += 1
                    Next
                    ' Regex.Match returns the first hit, and "SUBDOMAIN: n" also contains "DOMAIN:
                    ' n". The DOMAIN line must therefore come before SUBDOMAIN, as the encoder
                    ' writes it. A missing DOMAIN line makes Substring throw.
                    Dim iDomain As Byte = Convert.ToByte(Regex.Match(str_data, "DOMAIN: [0-9]+").Value.Substring("DOMAIN: ".Length).Trim())
                    If iDomain = COURIER_DOMAIN Then
                        Dim substring As String = Regex.Match(str_data, "SUBDOMAIN: [0-9]+").Value
                        Dim iSubDomain As Byte = Convert.ToByte(substring.Substring("SUBDOMAIN: ".Length).Trim())
                        ' Accepts 0 or 1, although the encoder always writes 1.
                        If iSubDomain = COURIER_SUBDOMAIN_ACTIVE_BANK Or iSubDomain = COURIER_SUBDOMAIN_INACTIVE_BANK Then
                            Dim strVersion As String = Regex.Match(str_data, "VERSION: [0-9.]+").Value
                            If Not String.IsNullOrEmpty(strVersion) Then
                                ' This version is provisional: Decode_MCB_Header reads the version
                                ' bytes next and overwrites both fields.
                                MCLObject.Version.Major_version = Convert.ToByte(Regex.Match(strVersion, "[0-9]+").Value)
                                MCLObject.Version.Minor_version = Convert.ToByte(Regex.Match(strVersion, "(?<=\.)[0-9]+").Value)
                                ' A major other than V1_x or V2_x leaves bReturn at its default,
                                ' False.
                                If MCLObject.Version.Major_version = MCL_Version.V1_x Then
                                    If MCLObject.Version.Minor_version <= m_MCL_Version1_Minor Then
                                        bReturn = True
                                    Else
                                        bReturn = False
                                    End If
                                ElseIf MCLObject.Version.Major_version = MCL_Version.V2_x Then
                                    If MCLObject.Version.Minor_version <= m_MCL_Version2_Minor Then
                                        bReturn = True
                                    Else
                                        bReturn = False
                                    End If

                                End If
                            End If
                            Return bReturn

                        End If

                        ' this MCB file has a subdomain set to 0 (active) or 1 (inactive)...
                    End If

                    ' this MCB file has a domain setting of COURIER_DOMAIN...
                End If

                ' this MCB file is protocol header format 1.0...
            End If

            ' this MCB file protocol header has type binary...
        End If

        ' this MCB file has an app name of Courier
        Return False

    End Function
#End Region

#End Region
#End Region


End Class
