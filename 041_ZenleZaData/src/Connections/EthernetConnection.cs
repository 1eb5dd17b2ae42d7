/*
 * Holds the settings for a device reached over Ethernet, with defaults set by the constructor, and
 * copies them into a DataEthernetConnection when asked.
 */
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Configuration.Connection;

namespace ZenleZa.Data.Connections
{
    public class EthernetConnection : BaseConnection
    {
        public string EthernetAddress { get; set; }
        public bool DeviceAttachedToBay { get; set; }
        public int Bus { get; set; }
        public int FixedPortNumber { get; set; }

        /// <summary>
        /// Defaults differ from the serial ones: ResetResponse is 10000 rather than 100, and
        /// TryCount is 4 rather than 2. Protocol is not set here, so it keeps the zero value of its
        /// enum.
        /// </summary>
        public EthernetConnection()
        {
            this.Address = 1;
            this.BusyCount = 0;
            this.BusyHoldoff = 0;
            this.GlobalTransmit = 15;
            this.ResetResponse = 10000;
            this.Response = 20000;
            this.TransmitDelay = 0;
            this.TryCount = 4;
            this.EthernetAddress = "0.0.0.0";
            this.DeviceAttachedToBay = false;
            this.Bus = 0;
            this.FixedPortNumber = 0;
            this.PortType = PortTypeEnum.Ethernet;
        }

        public override DataConnection ToDataObject()
        {
            DataEthernetConnection connection = new DataEthernetConnection(null)
            {
                DeviceAddress = this.Address,
                BusyCount = this.BusyCount,
                BusyHoldoff = this.BusyHoldoff,
                GlobalTransmit = this.GlobalTransmit,
                ResetResponse = this.ResetResponse,
                Response = this.Response,
                TransmitDelay = this.TransmitDelay,
                TryCount = this.TryCount,
                EthernetAddress = this.EthernetAddress.Trim(),
                DeviceAttachedToBay = this.DeviceAttachedToBay,
                Bus = this.Bus,
                EthernetPort = this.FixedPortNumber
            };
            ((DataConnection)connection).ContructProtocolType = (int)this.Protocol;
            return connection;
        }
    }
}
