namespace Studio.Data.Driver.Modbus
{
	/// <summary>
	/// Result codes of the Modbus bridge that the driver tells apart.
	/// </summary>
	public partial class AModbusErrorList
	{
		/// <summary>
		/// MODBUS_OK.
		/// </summary>
		public const int OK = 0;

		/// <summary>
		/// No device is connected; setting parameters and closing still succeed.
		/// </summary>
		public const int CONN_DEVICE_NOT_CONNECTED = -9;
	}
}
