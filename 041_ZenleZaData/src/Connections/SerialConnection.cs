/*
 * Holds the settings for a device reached over a serial port, with defaults set by the
 * constructor, and copies them into a DataSerialConnection when asked.
 */
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Configuration.Connection;

namespace ZenleZa.Data.Connections
{
    public class SerialConnection : BaseConnection
    {
        public int BaudRate { get; set; }
        public string Port { get; set; }
        public int DataLength { get; set; }
        public int Parity { get; set; }

        /// <summary>
        /// The defaults are 19200 baud on COM1 with 8 data bits. Protocol is not set here, so it
        /// keeps the zero value of its enum.
        /// </summary>
        public SerialConnection()
        {
            this.BaudRate = 19200;
            this.Port = "COM1";
            this.DataLength = 8;
            this.Parity = 2;
            this.Address = 1;
            this.BusyCount = 0;
            this.BusyHoldoff = 0;
            this.GlobalTransmit = 15;
            this.ResetResponse = 100;
            this.Response = 20000;
            this.TransmitDelay = 0;
            this.TryCount = 2;
            this.PortType = PortTypeEnum.Serial;
        }

        /// <summary>
        /// Fields are copied across by name. DataLength goes to DataLen, and Address stays Address,
        /// unlike the Ethernet mapping. Port is passed through untrimmed, and Protocol is converted
        /// to an integer as in the Ethernet case.
        /// </summary>
        public override DataConnection ToDataObject()
        {
            DataSerialConnection connection = new DataSerialConnection(null)
            {
                BaudRate = this.BaudRate,
                Port = this.Port,
                DataLen = this.DataLength,
                Parity = this.Parity,
                Address = this.Address,
                BusyCount = this.BusyCount,
                BusyHoldoff = this.BusyHoldoff,
                GlobalTransmit = this.GlobalTransmit,
                ResetResponse = this.ResetResponse,
                Response = this.Response,
                TransmitDelay = this.TransmitDelay,
                TryCount = this.TryCount
            };
            ((DataConnection)connection).ContructProtocolType = (int)this.Protocol;
            return connection;
        }
    }
}
