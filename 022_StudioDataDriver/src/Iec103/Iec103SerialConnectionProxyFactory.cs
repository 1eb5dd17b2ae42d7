using System;
using Studio.Data.Library;
using Studio.Data.Library.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration.Connection;

namespace Studio.Data.Driver.Iec103
{
	/// <summary>
	/// Iec103 serial connection proxy factory.
	/// </summary>
	public class Iec103SerialConnectionProxyFactory : SerialConnectionProxyFactory
	{
		/// <summary>
		/// Creates an Iec103SerialConnectionProxy proxy.
		/// </summary>
		/// <returns>element proxy</returns>
		/// <param name="element">element</param>
		public override IElementProxy Create (IElement element)
		{
			DataSerialConnection connection = element as DataSerialConnection;
			if (connection != null)
				return new Iec103SerialConnectionProxy (connection);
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
