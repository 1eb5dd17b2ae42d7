/*
 * Serial-link settings for IConnectionParameter; the constructor presets 8 data bits, no parity,
 * one stop bit and no handshake, with Parity, StopBits and Handshake held as strings.
 */
using VelraBex.Infrastructure.Domain.Connection;

namespace DataModel.Connection
{
    public class SerialConnectionParameter : IConnectionParameter
    {
        public SerialConnectionParameter()
        {
            // No port is chosen by default, so PortName stays null until a caller sets it.
            PortName = null;
            Baudrate = 187500;
            Parity = "None";
            DataBits = 8;
            StopBits = "One";
            Handshake = "None";
        }

        public string PortName { get; set; }
        public int Baudrate { get; set; }
        public string Parity { get; set; }
        public int DataBits { get; set; }
        public string StopBits { get; set; }
        public string Handshake { get; set; }
    }
}
