''' <summary>
''' Declares the enumerations for parameter kinds, GSE base types, comparison expressions, default
''' values and IEC edition. Description attributes give each member its display text. Members take
''' numeric values from 0 in declaration order, so inserting or reordering members changes the
''' numbers behind every existing member.
''' </summary>
Public Enum EXT_SIG_P_TYPES
    MAC_ADDR
    APP_ID
    CONF_REV
    DT_IDX
    ELM_IDX
    DEF_INPUT
    DT_TYPE
    QUAL_FLAG
    QUAL_IDX
    QUAL_ELM_IDX
    EXPR
    TARGET_VAL
    QUAL_BITS
    CONFIGURED_STATUS
    NAME
End Enum

''' <summary>
''' The Description text can be read through reflection to show a friendly name. The numeric values
''' run from Unknown = 0 to DPC = 14.
''' </summary>
Public Enum enumGSEBaseType
    <ComponentModel.Description("Unknown")>
    Unknown
    <ComponentModel.Description("Boolean")>
    [Boolean]
    <ComponentModel.Description("Int8")>
    Int8
    <ComponentModel.Description("Int16")>
    Int16
    <ComponentModel.Description("Int32")>
    Int32
    <ComponentModel.Description("UInt8")>
    UInt8
    <ComponentModel.Description("UInt16")>
    UInt16
    <ComponentModel.Description("UInt32")>
    UInt32
    <ComponentModel.Description("Float32")>
    Float32
    <ComponentModel.Description("Quality")>
    Quality
    <ComponentModel.Description("BStr2")>
    BStr2
    <ComponentModel.Description("SPS")>
    SPS
    <ComponentModel.Description("DPS")>
    DPS
    <ComponentModel.Description("SPC")>
    SPC
    <ComponentModel.Description("DPC")>
    DPC
End Enum

Public Enum enumExpression
    <ComponentModel.Description("Equal to")>
    EQUAL
    <ComponentModel.Description("Not equal to")>
    NOTEQUAL
    <ComponentModel.Description("Greater than")>
    GREATERTHAN
    <ComponentModel.Description("Less than")>
    LESSTHAN
    <ComponentModel.Description("Pass through")>
    PASSTHROUGH
End Enum

''' <summary>
''' The two-bit codes in the double-point descriptions are display text only, not the member values.
''' Intermediate is 3 and Bad is 6, while their descriptions show 00 and 11.
''' </summary>
Public Enum enumDefaultValue
    <ComponentModel.Description("False")>
    [False]
    <ComponentModel.Description("True")>
    [True]
    <ComponentModel.Description("Last Known value")>
    LastKnown
    <ComponentModel.Description("Double Point: Intermediate (00)")>
    Intermediate
    <ComponentModel.Description("Double Point: Off (01)")>
    Off
    <ComponentModel.Description("Double Point: On (10)")>
    [On]
    <ComponentModel.Description("Double Point: Bad state (11)")>
    Bad
End Enum

Public Enum IEC_Edition
    Unknown
    Edition_1
    Edition_2
End Enum
