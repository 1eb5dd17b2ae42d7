/*
 * Specializes the shared Ethernet connection proxy factory for Modbus. Ethernet connection
 * elements become Modbus Ethernet proxies, and the key string extends the base factory's
 * SupportedType.
 */
using Studio.Data.Library;
using Studio.Data.Library.Connection;

namespace Studio.Data.Driver.Modbus
{
	/// <summary>
	/// Summary description for ModbusEthernetConnectionProxyFactory.
	/// </summary>
	public class ModbusEthernetConnectionProxyFactory : EthernetConnectionProxyFactory
	{
		/// <summary>
		/// Constructor.
		/// </summary>
		public ModbusEthernetConnectionProxyFactory() : base()
		{
		}

		#region IElementProxyFactory Members

		/// <summary>
		///
		/// </summary>
		/// <param name="element"></param>
		/// <returns></returns>
		public override IElementProxy Create(Model.IElement element)
		{
			Model.Configuration.Connection.DataEthernetConnection obj = element as Model.Configuration.Connection.DataEthernetConnection;
			// A non-Ethernet or null element gives null, so callers must handle a null result.
			if (null != obj)
			{
				return new ModbusEthernetConnectionProxy(obj);
			}

			return null;
		}

		/// <summary>
		///
		/// </summary>
		public override string SupportedType
		{
			get
			{
				// Appending a comma and the Modbus integer makes this key differ from the base
				// factory's own key.
				return string.Format("{0},{1}", base.SupportedType, (int)Model.ProtocolTypeEnum.Modbus);
			}
		}
		#endregion
	}
}
