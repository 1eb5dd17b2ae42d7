/*
 * Exposes the Modbus driver to its host: it carries a driver id built from the Modbus protocol
 * value and hands out the shared DriverManager.
 */
using Studio.Data.Model;

namespace Studio.Data.Driver.Modbus
{
	/// <summary>
	/// Summary description for DriverModule.
	/// </summary>
	public class DriverModule : IDriverModule
	{
		private DriverId mDriverId;
		public DriverModule()
		{
			mDriverId = new DriverId(ProtocolTypeEnum.Modbus);
		}

		#region IDriverModule Members

		/// <summary>
		///
		/// </summary>
		/// <returns></returns>
		public virtual IDriverManager GetManager()
		{
			// Every call returns the same lazily created singleton.
			return DriverManager.GetInstance();
		}

		/// <summary>
		///
		/// </summary>
		public virtual DriverId Uid
		{
			get
			{
				return mDriverId;
			}
		}
		#endregion
	}
}
