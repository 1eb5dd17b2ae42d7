/*
 * Wraps an Ethernet connection element so that it reports the M_Socket protocol type and treats
 * setup as done without doing any work.
 */
using Studio.Data.Library;
using Studio.Data.Model;

namespace Studio.Data.Driver.VelraBex
{
    public class VelraBexEthernetConnectionProxy : EthernetConnectionProxy
    {
        #region Constructors

        public VelraBexEthernetConnectionProxy(Model.Configuration.Connection.DataEthernetConnection element)
            : base(element)
        {
        }

        #endregion

        #region Methods

        public override int ProtocolType
        {
            // This is the same value DriverManager lists as its only protocol.
            get { return (int)(ProtocolTypeEnum.M_Socket); }
        }

        public override int Setup()
        {
            // It's always successful for VelraBex connections
            return 0;
        }

        #endregion
    }
}
