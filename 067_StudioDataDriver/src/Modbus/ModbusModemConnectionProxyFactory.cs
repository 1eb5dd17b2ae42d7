/*
 * Specializes the modem connection proxy factory for Modbus. Modem connection elements are wrapped
 * in Modbus modem proxies, and SupportedType appends the Modbus protocol number to the base key.
 */
using Studio.Data.Library.Connection;
using Studio.Data.Library;

namespace Studio.Data.Driver.Modbus
{
	/// <summary>
	/// Summary description for ModbusModemConnectionProxyFactory.
	/// </summary>
	public class ModbusModemConnectionProxyFactory : ModemConnectionProxyFactory
	{
		/// <summary>
		/// Constructor.
		/// </summary>
		public ModbusModemConnectionProxyFactory() : base()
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
			Model.Configuration.Connection.DataModemConnection obj = element as Model.Configuration.Connection.DataModemConnection;
			// The as-cast turns any other element, or null, into a null result.
			if (null != obj)
			{
				return new ModbusModemConnectionProxy(obj);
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
				// The base key is followed by a comma and the Modbus enum's integer value.
				return string.Format("{0},{1}", base.SupportedType, (int)Model.ProtocolTypeEnum.Modbus);
			}
		}
		#endregion
	}
}
