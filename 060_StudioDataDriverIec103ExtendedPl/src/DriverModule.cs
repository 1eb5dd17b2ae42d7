/*
 * Ties this driver to IEC 870-5-103 by building its driver id from that protocol type, and returns
 * the shared DriverManager singleton as its manager.
 */
using Studio.Data.Driver;
using Studio.Data.Model;

namespace Studio.Data.Driver.Iec103.ExtendedPlatform
{
	public class DriverModule : IDriverModule
	{
		private DriverId mDriverId;

		public DriverModule()
		{
			mDriverId = new DriverId(ProtocolTypeEnum.IEC870_5_103);
		}

		public virtual IDriverManager GetManager()
		{
			return DriverManager.GetInstance();
		}

		public virtual DriverId Uid
		{
			get
			{
				return mDriverId;
			}
		}
	}
}
