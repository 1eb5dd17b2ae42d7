/*
 * Creates Iec103EthernetConnectionProxy instances for DataEthernetConnection elements and returns
 * null for any other element. SupportedType adds ",3" to the base type, matching the proxy's
 * ProtocolType; for example, "X" becomes "X,3".
 */
using System;
using Studio.Data.Library.Connection;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration.Connection;


namespace Studio.Data.Driver.Iec103
{
public class Iec103EthernetConnectionProxyFactory : EthernetConnectionProxyFactory
	{
		#region Feature access methods...
        public Iec103EthernetConnectionProxyFactory()
		{
		}

		public override IElementProxy Create(IElement element)
		{
            DataEthernetConnection tmpData = element as DataEthernetConnection;
			if (null != tmpData)
			{
                return new Iec103EthernetConnectionProxy(tmpData);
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
