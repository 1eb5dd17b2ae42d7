/*
 * Creates Iec103ModemConnectionProxy instances for DataModemConnection elements and returns null
 * for any other element. SupportedType adds ",3" to the base type, which matches the proxy's
 * ProtocolType; for example, "X" becomes "X,3".
 */
using System;
using Studio.Data.Library;
using Studio.Data.Model.Configuration.Connection;
using Studio.Data.Library.Connection;
using Studio.Data.Model;

namespace Studio.Data.Driver.Iec103
{
	public class Iec103ModemConnectionProxyFactory : ModemConnectionProxyFactory
	{
		#region Feature access methods...
        public Iec103ModemConnectionProxyFactory()
		{
		}
		
        public override IElementProxy Create(IElement element)
		{
            DataModemConnection tmpData = element as DataModemConnection;

			if (null != tmpData)
			{
                return new Iec103ModemConnectionProxy(tmpData);
			}

			return null;
		}
		
		public override String SupportedType
		{
			get
			{
                return string.Format("{0},3", base.SupportedType);
			}
		} 
		#endregion Feature access methods...
	}
}
