using System;
using Studio.Data.Library;
using Studio.Data.Library.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration.Connection;

namespace Studio.Data.Driver.Iec103
{
	/// <summary>
	/// Iec103 S30 serial connection proxy factory.
	/// </summary>
	public class Iec103S30SerialConnectionProxyFactory : S30SerialConnectionProxyFactory
	{
		/// <summary>
		/// Creates an Iec103S30SerialConnectionProxy proxy.
		/// </summary>
		/// <returns>Iec103S30SerialConnectionProxy</returns>
		/// <param name="element">DataS30SerialConnection element</param>
		public override IElementProxy Create (IElement element)
		{
			DataS30SerialConnection connection = element as DataS30SerialConnection;
			if (connection != null)
				return new Iec103S30SerialConnectionProxy (connection);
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
