// The native types of the Modbus bridge DLL (Studio.ModbusBridge.dll) that its imports name,
// written from their callers. Iterators are opaque: the bridge creates, fills and destroys them.
using System.Runtime.InteropServices;

/// <summary>
/// Boolean of the bridge, passed with the native int size.
/// </summary>
public struct ModbusBool
{
    public enum EnumType
    {
        bFalse = 0,
        bTrue = 1
    }
}

/// <summary>
/// C runtime broken-down time, handed to ModbusDeviceSetDateTime.
/// </summary>
[StructLayout(LayoutKind.Sequential)]
public struct tm
{
    public int tm_sec;
    public int tm_min;
    public int tm_hour;
    public int tm_mday;
    public int tm_mon;
    public int tm_year;
    public int tm_wday;
    public int tm_yday;
    public int tm_isdst;
}

/// <summary>
/// Progress and cancel flag the bridge updates during a long operation; callers may pass null.
/// </summary>
[StructLayout(LayoutKind.Sequential)]
public struct ModbusProgressDesc
{
    public int Progress;
    public int Cancel;
}

/// <summary>
/// Serial connection parameters; mConnDescr is the descriptor of the bridge's connection.
/// </summary>
[StructLayout(LayoutKind.Sequential)]
public unsafe struct ModbusConnParameters
{
    public int mConnDescr;
    public fixed sbyte mPort[32];
    public int mBaudRate;
    public int mParity;
    public int mDataBits;
    public int mStopBits;
    public int mAddress;
    public int mTransmitDelay;
}

[StructLayout(LayoutKind.Sequential)]
public struct ModbusDeviceIterator
{
}

[StructLayout(LayoutKind.Sequential)]
public struct ModbusModelIterator
{
}

[StructLayout(LayoutKind.Sequential)]
public struct ModbusMenuIterator
{
}

[StructLayout(LayoutKind.Sequential)]
public struct ModbusMenuCellIterator
{
}

/// <summary>
/// Description of a settings cell: its address and how it is shown.
/// </summary>
[StructLayout(LayoutKind.Sequential)]
public struct ModbusMenuCellDescription
{
    public int Address;
    public int IsVisible;
    public int IsEditable;
}

/// <summary>
/// Value of a settings cell in its unmanaged form (see ModbusMenuCellIterGetValueStruct); Type is
/// an AModbusDll.MenuCellType, 0 while not fetched.
/// </summary>
[StructLayout(LayoutKind.Sequential)]
public unsafe struct ModbusMenuCellValue
{
    public int Type;
    public int isValid;
    public sbyte* pstrValue;
    public sbyte* pstrUnit;
    public sbyte* pstrMin;
    public sbyte* pstrMax;
    public sbyte* pstrStep;
    public int IndexStringsCount;
    public sbyte** ppstrIndexStrings;
}

/// <summary>
/// A measurement cell of the readout; SCADA_ID is its address.
/// </summary>
[StructLayout(LayoutKind.Sequential)]
public struct ModbusMeasureCell
{
    public int SCADA_ID;
}

[StructLayout(LayoutKind.Sequential)]
public unsafe struct ModbusEventsDescription
{
    public uint EventsCount;
    public sbyte* pstrVersion;
    public sbyte* pstrRelayIdent;
}

[StructLayout(LayoutKind.Sequential)]
public unsafe struct ModbusEventsItemDescription
{
    public int LinesCount;
    public sbyte* pstrHeader;
}

[StructLayout(LayoutKind.Sequential)]
public struct ModbusDRListDescription
{
    public uint RecordsCount;
}

[StructLayout(LayoutKind.Sequential)]
public unsafe struct ModbusDRecordDescription
{
    public int ID;
    public sbyte* pstrTitle;
}

[StructLayout(LayoutKind.Sequential)]
public struct ModbusCommandGroupListDesc
{
    public uint GroupsCount;
}

[StructLayout(LayoutKind.Sequential)]
public unsafe struct ModbusCommandGroupDesc
{
    public uint CommandsCount;
    public sbyte* pstrName;
}

[StructLayout(LayoutKind.Sequential)]
public unsafe struct ModbusCommandDesc
{
    public int CommandId;
    public sbyte* pstrName;
}

/// <summary>
/// A model the settings can be converted to (see ModbusConvertModelsNextItem).
/// </summary>
[StructLayout(LayoutKind.Sequential)]
public unsafe struct ModbusConvertModelItem
{
    public int Idx;
    public sbyte* pstrModelName;
}
