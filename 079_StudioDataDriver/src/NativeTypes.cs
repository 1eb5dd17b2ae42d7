// The native types of the Courier bridge DLLs (Studio.CourierSARBridge.dll, CourierDNP.dll,
// Studio.CourierPSLBridge.dll) that the imports and callbacks name, written from their callers.
// Structures the code only passes by pointer are filled and owned by the native side.
using System.Runtime.InteropServices;

/// <summary>
/// Kind of file a device type, model or language list is asked for.
/// </summary>
public enum CFWFileType
{
    cftBinary,
    eCFWDataModelFile,
    CFW_MDB_DATAMODEL_FILE,
    CFW_MDB_MEASUREMENT_FILE,
    CF_RDF_EXT,
    CFWFileType_BK1
}

/// <summary>
/// Data type of a setting cell.
/// </summary>
public enum CFWDataType
{
    CFW_TYPE_VALUE_INT,
    CFW_TYPE_VALUE_BIN,
    CFW_TYPE_VALUE_BIN_OBJECT,
    CFW_TYPE_VALUE_BYTE,
    CFW_TYPE_VALUE_BYTES,
    CFW_TYPE_VALUE_SBYTE,
    CFW_TYPE_VALUE_UBYTE,
    CFW_TYPE_VALUE_WORD,
    CFW_TYPE_VALUE_WORDS,
    CFW_TYPE_VALUE_SWORD,
    CFW_TYPE_VALUE_UWORD,
    CFW_TYPE_VALUE_DWORD,
    CFW_TYPE_VALUE_DWORDS,
    CFW_TYPE_VALUE_DWORDS_DYNAMIC,
    CFW_TYPE_VALUE_SDWORD,
    CFW_TYPE_VALUE_SDWORDS,
    CFW_TYPE_VALUE_UDWORD,
    CFW_TYPE_VALUE_UDWORDS,
    CFW_TYPE_VALUE_FLOAT32,
    CFW_TYPE_VALUE_FLOAT64,
    CFW_TYPE_VALUE_WEIGHT_MATRIXS
}

/// <summary>
/// Which value of a setting cell is read.
/// </summary>
public enum CFWValueId
{
    CFW_INFO_VALUE,
    CFW_INFO_MIN,
    CFW_INFO_MAX,
    CFW_INFO_STEP
}

/// <summary>
/// Which flag of a group or setting cell is read.
/// </summary>
public enum CFWFlagId
{
    CFW_FLAG_VISIBLE,
    CFW_FLAG_ENABLED,
    eCFW_FLG_ACCESSIBLE
}

/// <summary>
/// Steps of loading a settings file, as the progress percentage tells them.
/// </summary>
public enum LoadProgressEnums
{
    NoStep,
    ReadHeader,
    SetSettingsFile,
    SetDefSettingsFile,
    SetDepFile,
    LoadSettings,
    LoadDependencies,
    MergedFaceplate,
    CompareRatings,
    ValidateOnChange,
    VisibilityOnChange,
    GeneratesGroupHeadings
}

[StructLayout(LayoutKind.Sequential)]
public struct CourierMenuCellLocation
{
    public int groupId;
    public int columnId;
    public int rowId;
}

[StructLayout(LayoutKind.Sequential)]
public struct CourierColumnLocation
{
    public int groupId;
    public int columnId;
}

[StructLayout(LayoutKind.Sequential)]
public unsafe struct CourierLocations
{
    public CourierMenuCellLocation* cells;
    public int cellsCount;
    public CourierColumnLocation* columns;
    public int columnsCount;
}

[StructLayout(LayoutKind.Sequential)]
public unsafe struct CourierBreakerList
{
    public int count;
    public int* ids;
}

/// <summary>
/// The device a password callback asks for.
/// </summary>
[StructLayout(LayoutKind.Sequential)]
public unsafe struct DeviceInfo
{
    public sbyte* type;
    public sbyte* softwareVersion;
    public sbyte* serialNumber;
}

[StructLayout(LayoutKind.Sequential)]
public struct globalErrorListItemPos
{
}

[StructLayout(LayoutKind.Sequential)]
public struct globalErrorListItem
{
}

/// <summary>
/// A cell read from or written to the device: its text (the cell name), its data type and its
/// value bytes (least significant first). The bridge allocates what it reads; CFWFreeValueStruct
/// releases it.
/// </summary>
[StructLayout(LayoutKind.Sequential)]
public unsafe struct CourierValue
{
    public CFWDataType type;
    public int size;
    public byte* data;
    public char* text;
}

[StructLayout(LayoutKind.Sequential)]
public struct CourierValueLimits
{
    public CourierValue min;
    public CourierValue max;
    public CourierValue step;
}

[StructLayout(LayoutKind.Sequential)]
public struct CourierDnpFileInfo
{
    public int version;
}

/// <summary>
/// What the DNP bridge tells of an item of a points file: its name, prompt type (a setting type), the
/// unit and limits of its value and the texts of an enumerated value.
/// </summary>
[StructLayout(LayoutKind.Sequential)]
public unsafe struct CourierDnpItemDesc
{
    public sbyte* name;
    public int type;
    public sbyte* unit;
    public sbyte* minValue;
    public sbyte* maxValue;
    public sbyte* step;
    public int indexStringsCount;
    public sbyte** indexStrings;
}

/// <summary>
/// The configuration of a configured point: the master point it maps, its class, deadband,
/// display and frozen flag, and its value text. CourierDnpDestroyValueStr releases what the
/// bridge allocated.
/// </summary>
[StructLayout(LayoutKind.Sequential)]
public unsafe struct CourierDnpItemValue
{
    public int masterIndex;
    public int classId;
    public float deadband;
    public int displayId;
    public int frozen;
    public sbyte* text;
}

[StructLayout(LayoutKind.Sequential)]
public struct CourierDnpBool
{
    public int value;
}

/// <summary>
/// Domain of a binary file transfer (the area of the device's memory it fills).
/// </summary>
public enum eCourierDomain
{
    PslSetting,
    PslConfig,
    Iec61870,
    MCL,
    MCLintegTable,
    MenuTextUserFile,
    MenuTextCommonFile,
    IEDConfiguration
}

public enum eCourierPslSettingsSubdomain
{
    Group1,
    Group2,
    Group3,
    Group4
}

public enum eCourierPslConfigSubdomain
{
    Group1,
    Group2,
    Group3,
    Group4
}

public enum eCourierIEDConfigSubdomain
{
    ConfigurationActive,
    ConfigurationInactive
}

/// <summary>
/// Result of switching the active configuration bank.
/// </summary>
public enum eCourierSwitchActiveBankErr
{
    eCourierSwitchABErrDone,
    eCourierSwitchABErrUserDenied,
    eCourierSwitchABErrDialogBoxesOff,
    eCourierSwitchABGeneralFailure,
    eCourierSwitchABErrChangeValue,
    eCourierSwitchABErrWriteConfirm,
    eCourierSwitchABErrCommandOK
}

/// <summary>
/// Failure of comparing two files in the bridge (a count of differences is 0 or more).
/// </summary>
public enum eBridgeCompareError
{
    NativeInvalidParams = -1,
    NativeReadHeaderFail = -2,
    NativeModelsDontMatch = -3,
    NativeCreateComparisonReportFailed = -4,
    NativeWriteComparisonReportFailed = -5
}
