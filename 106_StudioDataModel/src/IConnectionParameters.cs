namespace Studio.Data.Model
{
    /// <summary>
    /// Interface for connection parameters.
    /// </summary>
    public interface IConnectionParameters
    {
        /// <summary>
        /// Bit mask for enabled Modification/Access communication protocols.
        /// </summary>
        int ProtocolType { get; set; }
        /// <summary>
        /// Currently selected command interpreter.
        /// </summary>
        int DeviceType { get; set; }
        /// <summary>
        /// Bit mask for enabled communication ports.
        /// </summary>
        int PortType { get; set;}

        /// <summary>
        /// IED's built in command interpreter.
        /// </summary>
        bool BuildIn { get; set; }

        /// <summary>
        /// Credential used when connecting to the device. Its per-field type flag is TypePassword,
        /// which follows the same pattern as the other Type properties in this interface. Each
        /// communication setting here has such an int companion, so adding a settable field means
        /// deciding whether it needs a matching Type property too.
        /// </summary>
        string Password { get; set; }
        /// <summary>
        /// Account name sent along with Password when connecting. Unlike Password, it has no Type
        /// companion among the flag properties below, so any code that walks the value and flag
        /// properties in pairs will find no flag for it.
        /// </summary>
        string Username { get; set; }

        /// <summary>
        /// Enables user to name object.
        /// </summary>
        string Name { get; set; }

        /// <summary>
        /// Communication address for current device.
        /// </summary>
        int DeviceAddress { get; set; }
        /// <summary>
        /// Lower device address for multidrop mode.
        /// </summary>
        int DeviceAddressFrom { get; set; }
        /// <summary>
        /// Upper device address for multidrop mode.
        /// </summary>
        int DeviceAddressTo { get; set; }
        /// <summary>
        /// Name of selected comm port.
        /// </summary>
        string ComPort { get; set; }
        /// <summary>
        /// Number of comm port selected by comm port property.
        /// </summary>
        string FixedComPort { get; }
        /// <summary>
        /// Communication speed for comm port.
        /// </summary>
        int BaudRate { get; set; }
        /// <summary>
        /// Lower speed for comm port in multidrop mode.
        /// </summary>
        int BaudRateFrom { get; set; }
        /// <summary>
        /// Upper speed for comm port in multidrop mode.
        /// </summary>
        int BaudRateTo { get; set; }

        /// <summary>
        /// Not used, left with value 0.
        /// </summary>
        int Framing { get; set; }
        /// <summary>
        /// Delay time between two consequent telegram frames.
        /// </summary>
        int BusyHoldOff { get; set; }
        /// <summary>
        /// Not used.
        /// </summary>
        int BusyCount { get; set; }
        /// <summary>
        /// Time to await in order to reset the device (plugin) after requess/reject.
        /// </summary>
        int ResetResponse { get; set; }
        /// <summary>
        /// Time to await for an answer from device (plugin).
        /// </summary>
        int ResponseTime { get; set; }
        /// <summary>
        /// Number of retries for reaching the device.
        /// </summary>
        int TryCount { get; set; }
        /// <summary>
        /// Not used.
        /// </summary>
        int TransmitDelayTime { get; set; }
        /// <summary>
        /// Not used.
        /// </summary>
        int GlobalTransmitTime { get; set; }

        
        /// <summary>
        /// Indicates that the devie is attached to the fdfined bay and not on the line.
        /// </summary>
        bool DeviceAttachedToBay { get; set; }
        /// <summary>
        /// Device's IP address.
        /// </summary>
        string IPAddress { get; set; }
        /// <summary>
        /// Lower IP address in multidrop mode.
        /// </summary>
        string IPAddressFrom { get; set; }
        /// <summary>
        /// Upper IP address in multidrop mode.
        /// </summary>
        string IPAddressTo { get; set; }
        /// <summary>
        /// Bay address.
        /// </summary>
        int BayAddres { get; set; }

        /// <summary>
        /// Parity comm port option.
        /// </summary>
        int Parity { get; set; }
        /// <summary>
        /// Parity bit value fixed for protocol (Courier).
        /// </summary>
        int ParityCourierPSL { get; }

        /// <summary>
        /// Telegram recording to file flag.
        /// </summary>
        bool TelegramRecordingToFile { get; set; }
        /// <summary>
        /// File name for telegram recording.
        /// </summary>
        string FileName { get; set; }

        /// <summary>
        /// RTS comm port flag.
        /// </summary>
        bool ActiveRTS { get; set;}
        /// <summary>
        /// Not used.
        /// </summary>
        bool ActiveRTSOnSend { get; set;}
        /// <summary>
        /// DTR comm port flag.
        /// </summary>
        bool ActiveDTR { get; set;}
        /// <summary>
        /// IED reset bit for specific protocols.
        /// </summary>
        bool ResetComunicationUnit { get; set;}
        /// <summary>
        /// Number of data bits comm port setting.
        /// </summary>
        int DataBits {get; set;}
        /// <summary>
        /// Number of stop bits comm port setting.
        /// </summary>
        int StopBits {get; set;}

        /// <summary>
        /// Split device from bay connection port to multidrop group for easier management.
        /// </summary>
        bool UseFixedIncomingTCPPort { get; set;}
        /// <summary>
        /// TCP port on line side, group management.
        /// </summary>
        int FixedIncomingPort { get; set;}
        /// <summary>
        /// Selected modem.
        /// </summary>
        string AvailableModem { get; set;}
        /// <summary>
        /// Phone number.
        /// </summary>
        string LineAddress {get; set;}
        /// <summary>
        /// Phone number.
        /// </summary>
        string PhoneNumber { get; set;}
        /// <summary>
        /// Phone number.
        /// </summary>
        string Location { get; set;}
        /// <summary>
        /// Phone number.
        /// </summary>
        string CountryCode { get; set;}
        /// <summary>
        /// Phone number.
        /// </summary>
        string AreaCode { get; set;}
        /// <summary>
        /// Phone number.
        /// </summary>
        bool UseCountryAndAreaCode { get; set; }
        
        /// <summary>
        /// Client interface type of flag.
        /// </summary>
        int TypeProtocolType { get; set; }
        /// <summary>
        /// Client interface type of flag.
        /// </summary>
        int TypeDeviceType { get; set; }
        /// <summary>
        /// Client interface type of flag.
        /// </summary>
        int TypePortType { get; set; }
        /// <summary>
        /// Client interface type of flag.
        /// </summary>
        int TypeBuildIn { get; set; }
        /// <summary>
        /// Client interface type of flag.
        /// </summary>
        int TypePassword { get; set; }
        /// <summary>
        /// Client interface type of flag.
        /// </summary>
        int TypeName { get; set; }
        /// <summary>
        /// Client interface type of flag.
        /// </summary>
        int TypeDeviceAddress { get; set; }
        /// <summary>
        /// Client interface type of flag.
        /// </summary>
        int TypeComPort { get; set; }
        /// <summary>
        /// Client interface type of flag.
        /// </summary>
        int TypeBaudRate { get; set; }
        /// <summary>
        /// Client interface type of flag.
        /// </summary>
        int TypeFraming { get; set; }
        /// <summary>
        /// Client interface type of flag.
        /// </summary>
        int TypeBusyHoldOff { get; set; }
        /// <summary>
        /// Client interface type of flag.
        /// </summary>
        int TypeBusyCount { get; set; }
        /// <summary>
        /// Client interface type of flag.
        /// </summary>
        int TypeResetResponse { get; set; }
        /// <summary>
        /// Client interface type of flag.
        /// </summary>
        int TypeResponseTime { get; set; }
        /// <summary>
        /// Client interface type of flag.
        /// </summary>
        int TypeTryCount { get; set;}
        /// <summary>
        /// Client interface type of flag.
        /// </summary>
        int TypeTransmitDelayTime { get; set; }
        /// <summary>
        /// Client interface type of flag.
        /// </summary>
        int TypeGlobalTransmitTime { get; set; }
        /// <summary>
        /// Client interface type of flag.
        /// </summary>
        int TypeDeviceAttachedToBay { get; set; }
        /// <summary>
        /// Client interface type of flag.
        /// </summary>
        int TypeIPAddress { get; set; }
        /// <summary>
        /// Client interface type of flag.
        /// </summary>
        int TypeBayAddres { get; set;}
        /// <summary>
        /// Client interface type of flag.
        /// </summary>
        int TypeParity { get; set; }
        /// <summary>
        /// Client interface type of flag.
        /// </summary>
        int TypeTelegramRecordingToFile { get; set; }
        /// <summary>
        /// Client interface type of flag.
        /// </summary>
        int TypeFileName { get; set; }
        /// <summary>
        /// Client interface type of flag.
        /// </summary>
        int TypeActiveRTS { get; set;}
        /// <summary>
        /// Client interface type of flag.
        /// </summary>
        int TypeActiveRTSOnSend { get; set; }
        /// <summary>
        /// Client interface type of flag.
        /// </summary>
        int TypeActiveDTR { get; set; }
        /// <summary>
        /// Client interface type of flag.
        /// </summary>
        int TypeResetComunicationUnit { get; set;}
        /// <summary>
        /// Client interface type of flag.
        /// </summary>
        int TypeDataBits { get; set;}
        /// <summary>
        /// Client interface type of flag.
        /// </summary>
        int TypeStopBits { get; set;}

        /// <summary>
        /// Client interface type of flag.
        /// </summary>
        int TypeUseFixedIncomingTCPPort { get; set; }
        /// <summary>
        /// Client interface type of flag.
        /// </summary>
        int TypeFixedIncomingPort { get; set; }
        /// <summary>
        /// Client interface type of flag.
        /// </summary>
        int TypeAvailableModem { get; set; }
        /// <summary>
        /// Client interface type of flag.
        /// </summary>
        int TypeLineAddress { get; set; }
        /// <summary>
        /// Client interface type of flag.
        /// </summary>
        int TypePhoneNumber { get; set; }
        /// <summary>
        /// Client interface type of flag.
        /// </summary>
        int TypeLocation { get; set; }
        /// <summary>
        /// Client interface type of flag.
        /// </summary>
        int TypeCountryCode { get; set; }
        /// <summary>
        /// Client interface type of flag.
        /// </summary>
        int TypeAreaCode { get; set;}
        /// <summary>
        /// Client interface type of flag.
        /// </summary>
        int TypeUseCountryAndAreaCode { get; set; }
    }
}
