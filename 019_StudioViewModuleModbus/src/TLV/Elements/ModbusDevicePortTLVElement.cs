using Studio.Data.Driver.Modbus;
using Studio.View.Module.General.TLV.Elements.DevicePort;

namespace Studio.View.Module.Modbus.TLV.Elements
{
	/// <summary>
	/// Represents an ModbusDevicePort element in the TLV window
	/// </summary>
	public class ModbusDevicePortTLVElement : DevicePortTLVElement
	{
		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="el"></param>
		public ModbusDevicePortTLVElement(ModbusDevicePortProxy el)
			:base(el)
		{
		}
	}
}
