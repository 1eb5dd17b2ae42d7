using Studio.Data.Model;

namespace Studio.Data.Driver.Iec61850
{
	/// <summary>
	/// Entry point the host uses to reach the IEC61850 driver.
	/// </summary>
	public class DriverModule : IDriverModule
	{
		private DriverId mDriverId;

        /// <summary>
        /// Constructor
        /// </summary>
        public DriverModule()
        {
            this.mDriverId = new DriverId(ProtocolTypeEnum.Iec61850);
        }

        /// <summary>
        /// Returns the instance of the driver manager
        /// </summary>
        /// <returns>The driver manager instance</returns>
        public virtual IDriverManager GetManager()
        {
            // Every module instance shares the same process-wide DriverManager.
            return DriverManager.GetInstance();
        }

        /// <summary>
        /// Returns a unique identifier for this driver
        /// </summary>
        public virtual DriverId Uid
        {
            get { return this.mDriverId; }
        }
    }
}
