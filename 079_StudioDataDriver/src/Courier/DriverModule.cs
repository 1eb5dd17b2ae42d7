/*
 * Registers the Courier protocol with the driver framework: each module instance holds a DriverId
 * built for ProtocolTypeEnum.Courier and hands out the shared DriverManager instance.
 */
using Studio.Data.Library.Device.Connection;

namespace Studio.Data.Driver.Courier
{
    public class DriverModule : IDriverModule
    {
        public DriverModule()
        {
            mDriverId = new DriverId(
                Model.ProtocolTypeEnum.Courier);
        }

        #region IDriverModule Members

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

        #endregion

        #region private variables
        private DriverId mDriverId;
        #endregion

    }

}
