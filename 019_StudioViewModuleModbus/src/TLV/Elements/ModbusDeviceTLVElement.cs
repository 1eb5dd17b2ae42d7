using System.Drawing.Printing;
using System.Windows.Forms;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Model.Configuration;
using Studio.Infrastructure;
using Studio.View.Module.General.TLV;
using Studio.View.Module.General.TLV.Elements.Device;

namespace Studio.View.Module.Modbus.TLV.Elements
{
	/// <summary>
	/// Represents an ModbusDevice element in the TLV window
	/// </summary>
	public class ModbusDeviceTLVElement : DeviceTLVElement
	{
		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="el"></param>
		public ModbusDeviceTLVElement(IDeviceProxy el)
			: base(el)
		{
		}
	}
}
