namespace Studio.Data.Library
{
    /// <summary>
    /// Connection of the device bridges; its port types number the ports as PortTypeEnum does.
    /// </summary>
    public interface IConnection
    {
        public enum PortType
        {
            PT_SERIAL_FRONT = 1,
            PT_SERIAL_BACK = 2,
            PT_USB_FRONT = 3,
            PT_GENERIC = 4,
            PT_MODEM = 5,
            PT_LAN_FRONT = 6,
            PT_LAN_BACK = 7,
            PT_LAN = 8,
            PT_RSB = 9,
            PT_FILE_TRANSFER_SER = 10,
            PT_FILE_TRANSFER_ETH = 11,
            PT_SSERIAL = 12,
            PT_SMODEM = 13
        }
    }
}
