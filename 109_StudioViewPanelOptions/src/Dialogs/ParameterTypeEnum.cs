/*
 * Lists the communication parameter kinds as one enum, grouped by blank lines into type choice, a
 * built-in flag, identity, serial line settings, busy and response timing, retry and transmit
 * timing, bay, IP address, telegram recording and TCP port settings.
 */
namespace Studio.View.Panel.Options.Dialogs
{
    /// <summary>
    /// No member has an explicit value, so they number from zero in declaration order, and
    /// inserting a member shifts every later value.
    /// </summary>
    enum ParameterTypeEnum
    {
        ProtocolType,
        DeviceType,
        PortType,

        BuildIn,

        Name,
        Password,
        DeviceAddress,

        ComPort, 
        BaudRate,
        Framing,
        Parity,
        DataBits,
        StopBits,
        ActiveRTS,
        ActiveRTSOnSend,
        ActiveDTR,

        BusyHoldOff,
        BusyCount,
        ResetResponse,
        ResponseTime,

        TryCount,
        TransmitDelayTime,
        GlobalTransmitTime,

        BayAddres,
        DeviceAttachedToBay,

        IPAddress,

        TelegramRecordingToFile,
        FileName,

        ResetComunicationUnit, 
        UseFixedIncomingTCPPort,
        FixedIncomingPort,
    }
}
