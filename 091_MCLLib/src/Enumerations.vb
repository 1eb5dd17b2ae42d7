' Defines the shared enumerations for CID file versions, IEC 61850 edition and version codes,
' network media, binding kinds, communication services, data attribute and GSE base types, default
' values, comparison operators and SNTP stratum options. Members that need readable text carry a
' System.ComponentModel Description attribute, which holds display text apart from the member
' identifier. Every member has an explicit Integer value, so reordering members does not change
' the stored numbers.
Imports System.ComponentModel

''' <summary>CID file major version.</summary>
Public Enum CIDMajorVersion As Integer
    Unknown = 0
    V3_x = 3
End Enum

''' <summary>CID file minor version.</summary>
Public Enum CIDMinorVersion As Integer
    V3_Min = 0
End Enum

''' <summary>IEC 61850 edition.</summary>
Public Enum IEC_Edition As Integer
    Unknown = 0
    Edition_1 = 1
    Edition_2 = 2
End Enum

''' <summary>IEC 61850 version.</summary>
Public Enum IEC_Version As Integer
    ''' <summary>
    ''' Unlike IEC_Edition, where Edition_2 is 2, this enumeration gives Edition_2 the value 3, so
    ''' an integer from one cannot be cast to the other.
    ''' </summary>
    Unknown = 0
    Edition_1 = 1
    Edition_2 = 3
End Enum

''' <summary>MCL version.</summary>
Public Enum MCL_Version As Integer
    Unknown = 0
    V1_x = 1
    V2_x = 2
End Enum

''' <summary>Network media type.</summary>
Public Enum MediaType As Integer
    ''' <summary>
    ''' The Description text groups copper and redundant boards under BaseT10, so the display label
    ''' is broader than the member name.
    ''' </summary>
    <Description("Fibre")>
    FOC = 0
    <Description("Copper or redundant board")>
    BaseT10 = 1
End Enum

''' <summary>Binding type.</summary>
<Flags>
Public Enum eBindingType As Integer
    ''' <summary>
    ''' With the Flags attribute, zero is the value with no bits set, and ToString on 0 yields
    ''' UNKNOWN.
    ''' </summary>
    UNKNOWN = 0
    VIRTUAL_INPUTS = 1
    UNIQUENESS_OF_CONTROL = 2
    ANALOG_INPUTS = 4
    GOOSE_SUBSCRIPTION = 5
End Enum

''' <summary>Communication service.</summary>
Public Enum eCommsService As Integer
    GOOSE = 0
    GSSE = 1
End Enum

''' <summary>Data attribute base type.</summary>
Public Enum enumBaseDataType As Integer
    ''' <summary>
    ''' Values run consecutively from 0 to 23 and do not line up with enumGSEBaseType.
    ''' </summary>
    UNKNOWN = 0
    [BOOLEAN] = 1
    INT8 = 2
    INT16 = 3
    INT24 = 4
    INT32 = 5
    INT128 = 6
    INT8U = 7
    INT16U = 8
    INT24U = 9
    INT32U = 10
    FLOAT32 = 11
    FLOAT64 = 12
    [ENUM] = 13
    Dbpos = 14
    Tcmd = 15
    Timestamp = 16
    VisString32 = 17
    VisString64 = 18
    VisString255 = 19
    Octet64 = 20
    Struct = 21
    EntryTime = 22
    Unicode255 = 23
End Enum

''' <summary>Default value.</summary>
Public Enum enumDefaultValue As Integer
    ''' <summary>
    ''' Members 3 to 6 cover the four two-bit double point states in the bit order given by their
    ''' descriptions, after the two single point values and LastKnown.
    ''' </summary>
    <Description("False")>
    [False] = 0
    <Description("True")>
    [True] = 1
    <Description("Last Known value")>
    LastKnown = 2
    <Description("Double Point: Intermediate (00)")>
    Intermediate = 3
    <Description("Double Point: Off (01)")>
    Off = 4
    <Description("Double Point: On (10)")>
    [On] = 5
    <Description("Double Point: Bad state (11)")>
    Bad = 6
End Enum

''' <summary>Comparison expression.</summary>
Public Enum enumExpression As Integer
    <Description("Equal to")>
    EQUAL = 0
    <Description("Not equal to")>
    NOTEQUAL = 1
    <Description("Greater than")>
    GREATERTHAN = 2
    <Description("Less than")>
    LESSTHAN = 3
    <Description("Pass through")>
    PASSTHROUGH = 4
End Enum

''' <summary>GSE base type.</summary>
Public Enum enumGSEBaseType As Integer
    ''' <summary>
    ''' Numbering differs from enumBaseDataType; for example Int32 is 4 here but INT32 is 5 there,
    ''' so converting between the two needs an explicit mapping rather than a cast.
    ''' </summary>
    <Description("Unknown")>
    Unknown = 0
    <Description("Boolean")>
    [Boolean] = 1
    <Description("Int8")>
    Int8 = 2
    <Description("Int16")>
    Int16 = 3
    <Description("Int32")>
    Int32 = 4
    <Description("UInt8")>
    UInt8 = 5
    <Description("UInt16")>
    UInt16 = 6
    <Description("UInt32")>
    UInt32 = 7
    <Description("Float32")>
    Float32 = 8
    <Description("Quality")>
    Quality = 9
    <Description("BStr2")>
    BStr2 = 10
    <Description("SPS")>
    SPS = 11
    <Description("DPS")>
    DPS = 12
    <Description("SPC")>
    SPC = 13
    <Description("DPC")>
    DPC = 14
End Enum

''' <summary>SNTP accepted stratum.</summary>
Public Enum enumSNTP_AcceptedStratum As Integer
    ''' <summary>
    ''' Zero accepts every stratum from 0 to 15, and 1 excludes stratum 0.
    ''' </summary>
    <Description("All levels (0 - 15)")>
    All_levels = 0
    <Description("Primary and secondary references only (1 - 15)")>
    Primary_and_secondary_references_only = 1
End Enum
