using System;
using Studio.Data.Library;
using Studio.Data.Library.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration.Connection;

namespace Studio.Data.Driver.Iec103
{
	/// <summary>
	/// Iec103 S30 Modem Connection Proxy Factory.
	/// </summary>
	public class Iec103S30ModemConnectionProxyFactory : S30ModemConnectionProxyFactory
	{
		/// <summary>
		/// Creating an Iec103S30ModemConnectionProxy proxy.
		/// </summary>
		/// <returns>element proxy</returns>
		/// <param name="element">element</param>
		public override IElementProxy Create (IElement element)
		{
			DataS30ModemConnection connection = element as DataS30ModemConnection;
			if (connection != null)
				return new Iec103S30ModemConnectionProxy (connection);
			else
				return null;
		}
		
		public override string SupportedType	
		{
			get
			{
				return String.Format ("{0},3", base.SupportedType);
			}
		}
	};
}
