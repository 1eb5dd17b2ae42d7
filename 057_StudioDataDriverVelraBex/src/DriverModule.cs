using Studio.Data.Model;

namespace Studio.Data.Driver.VelraBex
{
    public class DriverModule : IDriverModule
    {
        #region Fields

        /// <summary>
        /// Identifier object of this module.
        /// </summary>
        private readonly DriverId mId;

        #endregion

        #region Constructors

        /// <summary>
        /// Constructor.
        /// </summary>
        public DriverModule()
        {
            // Both this module and the manager identify themselves by ProtocolTypeEnum.M_Socket,
            // so the studio matches them through that single protocol value.
            mId = new DriverId(ProtocolTypeEnum.M_Socket);
        }

        #endregion

        #region Methods

        /// <summary>
        /// Identifier object of this driver.
        /// </summary>
        public DriverId Uid
        {
            get { return mId; }
        }

        /// <summary>
        /// Gets Driver Manager
        /// </summary>
        /// <returns>Driver Manager instance as IDriverManager</returns>
        public IDriverManager GetManager()
        {
            // Returns the shared manager instance rather than a new one, so every caller sees the
            // same proxy factories and feature list.
            return DriverManager.GetInstance();
        }

        #endregion
    }
}
