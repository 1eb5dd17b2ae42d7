namespace Studio.Data.Model.Configuration
{
    /// <summary>
    /// Тип коммуникационного порта
    /// </summary>
    public enum PortTypeEnum
    {
        /// <summary>
        /// Коммуникационный порт не существует или не определён
        /// </summary>
        None,
        /// <summary>
        /// Передний последовательный порт (терминал)
        /// </summary>
        FrontSerial,
        /// <summary>
        /// Задний последовательный порт (терминал)
        /// </summary>
        RearSerial,
        /// <summary>
        /// Передний порт терминала P740
        /// </summary>        
        P740Front,
        /// <summary>
        /// Выбор соединения последовательным каналом (при устройстве подключённом к внутренним типам соединения)
        /// </summary>
        Serial,
        /// <summary>
        /// Выбор соединения через модем (при устройстве подключённом к внутренним типам соединения)
        /// </summary>
        SerialViaModem,
        /// <summary>
        /// Передний Ethernet
        /// </summary>
        FrontEthernet,
        /// <summary>
        /// Задний Ethernet
        /// </summary>
        RearEthernet,
        /// <summary>
        /// Выбор соединения через Ethernet (при устройстве подключённом к внутренним типам соединения)
        /// </summary>
        Ethernet,
        /// <summary>
        /// Передний USB
        /// </summary>
        FrontUsb,
        /// <summary>
        /// Последовательный канал устройства подключённого к платформе
        /// </summary>
        SerialExtPlatform,
        /// <summary>
        /// SFTP устройства подключённого к платформе
        /// </summary>
        SFTPExtPlatform,
        /// <summary>
        /// Тип коммуникационного порта для устройства S30
        /// </summary>
        S30Serial,
        /// <summary>
        /// Тип коммуникационного порта для S30 через модем
        /// </summary>
        S30Modem,
        // Names the other parts use: the ports above under their names, then further port types
        Undefined = None,
        Unknown = None,
        Modem = SerialViaModem,
        ModemConnection = SerialViaModem,
        USB = Serial,
        RS232 = Ethernet,
        COM = Serial,
        SerialComPort = Serial,
        Parallel = 14,
        RS463 = Parallel + 2,
        RS485,
        RS485_103_1_1,
        MODBUS_RS485,
        USB_103_1_1,
        SerialCom1,
        SerialCom2,
        SerialCom3,
        ShortPinDirectConnection,
        Px30MainFileTransfer,
        IE_CID_CURRENT_LOOP,
        IE_CID_HID,
        IE_CID_USB
    }
}
