using Studio.Data.Model;
using Studio.Data.Library;

namespace Studio.Data.Driver.NonMelrovex
{
    public class DriverModule : IDriverModule
    {
        /// <summary>
        /// Fixed at construction to UserProtocol, so this module is always identified by that
        /// protocol type.
        /// </summary>
        DriverId mDriverId;
        public DriverModule()
        {

            mDriverId = new DriverId(ProtocolTypeEnum.UserProtocol);
        }


        #region Base Driver Module API

        /// <summary>
        ///  Get Driver Manager, Driver Manager controls and performs all the communications with device.
        /// </summary>
        /// <returns> Returns Driver Manager, base interface to accomplish any device related operation. </returns>
        public virtual IDriverManager GetManager()
        {
            // Every module instance returns the same process-wide manager.
            return DriverManager.GetInstance();
        }

        /// <summary>
        /// Unique Driver Id bound to protocol type.
        /// </summary>
        public virtual DriverId Uid
        {
            get { return mDriverId; }
        }

        #endregion

    }
}
