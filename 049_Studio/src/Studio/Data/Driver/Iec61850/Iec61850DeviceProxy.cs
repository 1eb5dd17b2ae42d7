using Studio.Data.Library.Device;

namespace Studio.Data.Driver.Iec61850
{
	/// <summary>
	/// Property-grid proxy of an IEC 61850 device.
	/// </summary>
	public class Iec61850DeviceProxy : AbstractDeviceProxy
	{
		public Iec61850DeviceProxy(Studio.Data.Model.Configuration.DataDevice element)
			: base(element)
		{
		}

		public override string DeviceProtocol
		{
			get
			{
				return "IEC 61850";
			}
		}

		public override void Validate()
		{
		}
	}
}
