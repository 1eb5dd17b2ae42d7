using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Studio.Data.Driver.Modbus
{
  /// <summary>
  /// The cell types and the connection import of the modbus dll that its callers name.
  /// </summary>
  internal partial struct AModbusDll
  {
    /// <summary>
    /// Type of a settings cell value (ModbusMenuCellValue.Type); 0 while the value is not fetched.
    /// </summary>
    public enum MenuCellType : int
    {
      eMenuCellType_ASCII = 1,
      eMenuCellType_Binary,
      eMenuCellType_Float,
      eMenuCellType_FloatWithSetting,
      eMenuCellType_Hex,
      eMenuCellType_Int,
      eMenuCellType_IPaddress
    }

    /// <summary>
    /// Destroys the connection of the given descriptor (ModbusConnParameters.mConnDescr).
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public static extern int ModbusConnDestroy(
           int connDescr);
  }
}
