/*
 * Keeps the link settings shared by serial and Ethernet devices, and each subclass turns its
 * settings into the matching DataConnection through ToDataObject.
 */
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using System.Xml.Serialization;

namespace ZenleZa.Data.Connections
{
    /// <summary>
    /// Lets XmlSerializer write and read a BaseConnection reference as either derived type.
    /// </summary>
    [XmlInclude(typeof(EthernetConnection))]
    [XmlInclude(typeof(SerialConnection))]
    public abstract class BaseConnection
    {
        public int Address { get; set; }
        public int BusyCount { get; set; }
        public int BusyHoldoff { get; set; }
        public int GlobalTransmit { get; set; }
        public int ResetResponse { get; set; }
        public int Response { get; set; }
        public int TransmitDelay { get; set; }
        public int TryCount { get; set; }
        public ProtocolTypeEnum Protocol { get; set; }

        public PortTypeEnum PortType { get; set; }

        public abstract DataConnection ToDataObject();
    }
}
