/*
 * Serial counterpart of the Ethernet proxy: it reports the same M_Socket protocol type over a
 * serial line, and its setup returns 0 at once.
 */
using Studio.Data.Library;
using Studio.Data.Model;

namespace Studio.Data.Driver.VelraBex
{
    public class VelraBexSerialConnectionProxy : SerialConnectionProxy
    {
        #region Constructors

        public VelraBexSerialConnectionProxy(Model.Configuration.Connection.DataSerialConnection element)
            : base(element)
        {
        }

        #endregion

        #region Methods

        public override int ProtocolType
        {
            // This matches the Ethernet proxy.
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
