using System;
using System.IO.Ports;

using Syncfusion.Windows.Forms.Diagram;

namespace MelbeZo.Communication_Settings
{
    #region Connection Settings
    /// <summary>
    /// Defines the properties for Serial HMI communication.
    /// </summary>
    public struct SerialPortSettings
    { 
        /// <summary>
        /// Stores the Com Port number
        /// </summary>
        public byte bComPortNo;
        /// <summary>
        /// Stores the Baud rate
        /// </summary>
        public UInt16 u16BaudRate;
        /// <summary>
        /// Stores the parity information
        /// </summary>
        public char cParity;
        /// <summary>
        /// Stores the device address
        /// </summary>
        public byte bDevAddress;
        /// <summary>
        /// Constructor for the <see cref="SerialPortSettings"/> structure
        /// </summary>
        /// <param name="bComPortNumber">Value aassigned to <see cref="bComPortNo"/></param>
        /// <param name="u16BaudRateValue">Value aassigned to <see cref="u16BaudRate"/></param>
        /// <param name="cParityType">Value aassigned to <see cref="cParity"/></param>
        /// <param name="bDeviceAddress">Value aassigned to <see cref="bDevAddress"/></param>
        public SerialPortSettings(byte bComPortNumber, UInt16 u16BaudRateValue, char cParityType, byte bDeviceAddress)
        {
            // Because this is a struct, assigning a default such as
            // DefaultConnectionsSettings.SerialPortSettings to gRS232Settings copies the fields.
            // Later edits to the active copy therefore leave the default unchanged.
            bComPortNo = bComPortNumber;
            // The baud rate is held as a UInt16, so only rates up to 65535 fit. The default of
            // 19200 is fine, but 115200 would not fit, and a narrowing cast to UInt16 would wrap
            // it.
            u16BaudRate = u16BaudRateValue;
            // The parity is a single character rather than a System.IO.Ports.Parity value, and the
            // default uses 'E'. Any mapping to Parity has to be done by whatever code reads this
            // field.
            cParity = cParityType;
            // The device address is a byte, so it ranges from 0 to 255. The default is 1.
            bDevAddress = bDeviceAddress;
        }
    }
    /// <summary>
    /// Defines the properties for Ethernet HMI communication
    /// </summary>
    public struct EthernetPortSettings
    {
        /// <summary>
        /// Stores the IP address
        /// </summary>
        public string strIpAddr;
        /// <summary>
        /// Indicates whether to use a specified TCP port
        /// </summary>
        public bool boFixedTcpPort;
        /// <summary>
        /// Stores the TCP port to use
        /// </summary>
        public UInt16 u16TcpPortNo;
        /// <summary>
        /// Indicates if the device is attached to a Bay Unit
        /// </summary>
        public bool boAttachedToBayUnit;
        /// <summary>
        /// Stores the Bay Address
        /// </summary>
        public byte bBayAddr;
        /// <summary>
        /// Stores the device address
        /// </summary>
        public byte bDevAddress;
        /// <summary>
        /// Constructor for the <see cref="EthernetPortSettings"/> structure
        /// </summary>
        /// <param name="strIpAddress">Value assigned to <see cref="strIpAddr"/></param>
        /// <param name="boFixedTcpPortStatus">Value assigned to <see cref="boFixedTcpPort"/></param>
        /// <param name="u16TcpPortNoUsed">Value assigned to <see cref="u16TcpPortNo"/></param>
        /// <param name="boAttachedToBayUnitStatus">Value assigned to <see cref="boAttachedToBayUnit"/></param>
        /// <param name="bBayAddress">Value assigned to <see cref="bBayAddr"/></param>
        /// <param name="bDeviceAddress">Value assigned to <see cref="bDevAddress"/></param>
        public EthernetPortSettings(string strIpAddress, bool boFixedTcpPortStatus, UInt16 u16TcpPortNoUsed, bool boAttachedToBayUnitStatus, byte bBayAddress, byte bDeviceAddress)
        {
            strIpAddr = strIpAddress;
            // The Ethernet default pairs false here with a port number of 0 on the next field.
            boFixedTcpPort = boFixedTcpPortStatus;
            // A port number is a UInt16, so it ranges from 0 to 65535.
            u16TcpPortNo = u16TcpPortNoUsed;
            // The Ethernet default leaves this false.
            boAttachedToBayUnit = boAttachedToBayUnitStatus;
            // The Ethernet default sets this to 0x01 even though boAttachedToBayUnit is false.
            bBayAddr = bBayAddress;
            // This is a byte, the same as the serial device address, so it ranges from 0 to 255.
            bDevAddress = bDeviceAddress;
        }
    }
    /// <summary>
    /// Defines the timer settings used in transactions
    /// </summary>
    public struct TransactionValues
    { 
        /// <summary>
        /// Stores the Busy Holdoff time
        /// </summary>
        public UInt16 u16BusyHoldoffTime; //ms
        /// <summary>
        /// Stores the Busy Count
        /// </summary>
        public UInt16 u16BusyCount;       //no
        /// <summary>
        /// Stores the reset response time
        /// </summary>
        public UInt16 u16ResetResponseTime; //ms
        /// <summary>
        /// Stors the response time
        /// </summary>
        public UInt16 u16ResponseTime; //ms
        /// <summary>
        /// Stores the retry count
        /// </summary>
        public UInt16 u16RetryCount;      //no
        /// <summary>
        /// Stores the transmit delay time
        /// </summary>
        public UInt16 u16TransmitDelayTime; //ms
        /// <summary>
        /// Stores the Global transmit time
        /// </summary>
        public UInt16 u16GlobalTransmitTime; //ms
        /// <summary>
        /// Constructor for the <see cref="TransactionValues"/> structure.
        /// </summary>
        /// <param name="u16BusyHoldoffTime_ms">Value aassigned to <see cref="u16BusyHoldoffTime"/></param>
        /// <param name="u16BusyCount_no">Value aassigned to <see cref="u16BusyCount"/></param>
        /// <param name="u16ResetResponseTime_ms">Value aassigned to <see cref="u16ResetResponseTime"/></param>
        /// <param name="u16ResponseTime_ms">Value aassigned to <see cref="u16ResponseTime"/></param>
        /// <param name="u16RetryCount_no">Value aassigned to <see cref="u16RetryCount"/></param>
        /// <param name="u16TransmitDelayTime_ms">Value aassigned to <see cref="u16TransmitDelayTime"/></param>
        /// <param name="u16GlobalTransmitTime_ms">Value aassigned to <see cref="u16GlobalTransmitTime"/></param>
        public TransactionValues(UInt16 u16BusyHoldoffTime_ms, UInt16 u16BusyCount_no, UInt16 u16ResetResponseTime_ms, UInt16 u16ResponseTime_ms, UInt16 u16RetryCount_no, UInt16 u16TransmitDelayTime_ms, UInt16 u16GlobalTransmitTime_ms)
        {
            // Every parameter is a UInt16, so passing values in the wrong order still compiles
            // without warning. The rear serial defaults, for example, rely on this exact order:
            // holdoff 50, busy count 100, reset response 100, response 100, retries 3, transmit
            // delay 5, global transmit 15.
            u16BusyHoldoffTime = u16BusyHoldoffTime_ms;
            // This is a count, not a time in milliseconds, unlike the fields on either side of it.
            u16BusyCount = u16BusyCount_no;
            // The value is in milliseconds. The serial defaults use 100 and the Ethernet default
            // uses 10000.
            u16ResetResponseTime = u16ResetResponseTime_ms;
            // The value is in milliseconds and capped at 65535 by UInt16, which is about 65.5
            // seconds. The Ethernet default of 20000 fits, but a timeout above 65535 cannot be
            // stored.
            u16ResponseTime = u16ResponseTime_ms;
            // This is a count, not a time. The front and rear serial defaults use 3 and the
            // Ethernet defaults use 4.
            u16RetryCount = u16RetryCount_no;
            // The value is in milliseconds. Only the rear serial defaults set a nonzero delay,
            // which is 5.
            u16TransmitDelayTime = u16TransmitDelayTime_ms;
            // The value is in milliseconds. Every shown default uses 15 for all three link types.
            u16GlobalTransmitTime = u16GlobalTransmitTime_ms;
        }
    }
    /// <summary>
    /// Defines the default commuication setting for the HMI.
    /// </summary>
    public static class DefaultConnectionsSettings
    {
        /// <summary>
        /// Default serial port settings.
        /// </summary>
        public static SerialPortSettings SerialPortSettings = new SerialPortSettings(1, 19200, 'E', 1);
        /// <summary>
        /// Default ethernet port settings.
        /// </summary>
        public static EthernetPortSettings EthernetPortSettings = new EthernetPortSettings("0.0.0.0", false, 0, false, 0x01, 0x01);
        /// <summary>
        /// Default front serial timer settings.
        /// </summary>
        public static TransactionValues FrontSerialTransactionValues = new TransactionValues(0, 0, 100, 5000, 3, 0, 15);
        /// <summary>
        /// Default rear serial timer settings.
        /// </summary>
        public static TransactionValues RearSerialTransactionValues = new TransactionValues(50, 100, 100, 100, 3, 5, 15);
        /// <summary>
        /// Default ethernet timer settings.
        /// </summary>
        public static TransactionValues EthernetTransactionValues = new TransactionValues(0, 0, 10000, 20000, 4, 0, 15);
    }
    /// <summary>
    /// Defines the communication settings defining active communication
    /// between this and external apps.
    /// </summary>
    public static class ActiveCommunicationSettings
    {
        /// <summary>
        /// The communication scheme being used
        /// </summary>
        public static CommunicationScheme gActiveCommScheme = CommunicationScheme.FRONT_SERIAL;
        /// <summary>
        /// The communication medium being used
        /// </summary>
        public static CommunicationType gActiveCommType = CommunicationType.SERIAL;
        /// <summary>
        /// Stores the transaction values being used
        /// </summary>
        public static TransactionValues gTransactionValues;
        /// <summary>
        /// Stores the serial settings being used
        /// </summary>
        public static SerialPortSettings gRS232Settings;
        /// <summary>
        /// The address of phase A
        /// </summary>
        public static byte gDevicePhaseAAddress = 0x01;
        /// <summary>
        /// The address of phase B
        /// </summary>
        public static byte gDevicePhaseBAddress = 0x01;
        /// <summary>
        /// The address of phase C
        /// </summary>
        public static byte gDevicePhaseCAddress = 0x01;
        /// <summary>
        /// Indicates if phase B communication is enabled
        /// </summary>
        public static bool gP746PhaseBEnabled = false;
        /// <summary>
        /// Indicates if phase C communication is enabled
        /// </summary>
        public static bool gP746PhaseCEnabled = false;
    }
    #endregion
}
