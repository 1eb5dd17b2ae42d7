using Studio.Data.Library;
using Studio.Data.Model;

namespace Studio.Data.Driver.Iec61850
{
	public class Iec61850DeviceProxyFactory : IElementProxyFactory
	{
		#region IElementProxyFactory Members
		public virtual IElementProxy Create(IElement element)
		{
			// Only DataDevice elements are handled; any other element type, or null, gives null.
			Model.Configuration.DataDevice obj = element as Model.Configuration.DataDevice;
			if (null != obj)
			{
				return new Iec61850DeviceProxy(obj);
			}

			return null;
		}

		public virtual string SupportedType
		{
			get
			{
				return string.Format("{0},{1}", typeof(Model.Configuration.DataDevice).ToString(),
					(int)Model.ProtocolTypeEnum.IEC61850);
			}
		}
		#endregion
	}
}
