/*
 * Wraps configuration device ports in Modbus port proxies. DriverManager adds one instance to its
 * shared factory list, and SupportedType joins the port class's full name with the Modbus protocol
 * number.
 */
using Studio.Data.Library;
using Studio.Data.Model;

namespace Studio.Data.Driver.Modbus
{
	/// <summary>
	/// Summary description for ModbusDevicePortProxyFactory.
	/// </summary>
	public class ModbusDevicePortProxyFactory : IElementProxyFactory
	{
		/// <summary>
		/// Constructor.
		/// </summary>
		public ModbusDevicePortProxyFactory() : base()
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
			Model.Configuration.DataDevicePort obj = element as Model.Configuration.DataDevicePort;
			// Any other element type, or null, yields null rather than an exception.
			if (null != obj)
			{
				return new ModbusDevicePortProxy(obj);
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
				// The key is the type name, a comma, then the enum's integer value.
				return string.Format("{0},{1}", typeof(Model.Configuration.DataDevicePort).ToString(),
					(int)Model.ProtocolTypeEnum.Modbus);
			}
		}
		#endregion
	}
}
