/*
 * Wraps configuration devices in Modbus device proxies. It is one of the factories DriverManager
 * adds to its proxy list, and its SupportedType pairs the device class's full name with the Modbus
 * protocol number.
 */
using Studio.Data.Library;
using Studio.Data.Model;

namespace Studio.Data.Driver.Modbus
{
	/// <summary>
	/// Summary description for ModbusDeviceProxyFactory.
	/// </summary>
	public class ModbusDeviceProxyFactory : IElementProxyFactory
	{
		/// <summary>
		/// Constructor.
		/// </summary>
		public ModbusDeviceProxyFactory() : base()
		{
		}

		#region IElementProxyFactory Members
		/// <summary>
		///
		/// </summary>
		/// <param name="element"></param>
		/// <returns></returns>
		public virtual IElementProxy Create(IElement element)
		{
			Model.Configuration.DataDevice obj = element as Model.Configuration.DataDevice;
			// Elements that are not a DataDevice, including null, produce null.
			if (null != obj)
			{
				return new ModbusDeviceProxy(obj);
			}

			return null;
		}

		/// <summary>
		///
		/// </summary>
		public virtual string SupportedType
		{
			get
			{
				return string.Format("{0},{1}", typeof(Model.Configuration.DataDevice).ToString(),
					(int)Model.ProtocolTypeEnum.Modbus);
			}
		}
		#endregion
	}
}
