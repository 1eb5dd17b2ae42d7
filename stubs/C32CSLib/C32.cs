// Stand-in for the Courier engine C32CS (the COM library C32CSLib), which can't be had here. It holds
// only the members c32cs_net_wrapper and MelbeZo's CourierWrapper call. No device is reached yet:
// OpenComms opens the named serial port, and every Courier transaction (and every Ethernet link)
// answers CommsError, the engine's code when no device replies. Inputs are taken by value, as
// callers pass them to the COM engine; what the engine hands back is by ref.
using System.IO.Ports;
using System.Runtime.InteropServices;

namespace C32CSLib
{
    /// <summary>The engine's codes for a cell write and its data collection.</summary>
    public enum C32CSCodes
    {
        OK_CODE = 0,
        OK_BUF_REFRESHED = 1,
        ERR_BAD_PASSWORD = 18
    }

    /// <summary>The Courier reply codes asking for a login (password incorrect, open and closed).</summary>
    public enum CourierHeaderCodes
    {
        BAD_SECURITY_CODE = 1553,
        SECURITY_NOT_ENABLED_BY_FW = 3345
    }

    public delegate void DataCollectionEventHandler(object Status);

    public delegate void ProgressEventHandler(object CurrentStep, object TotalStep);

    /// <summary>The engine's Courier calls; each returns the engine's status code.</summary>
    public interface IC32
    {
        int OpenComms(object Port, object Settings);
        int CloseComms();
        int SetTransactionManagementValues(object BusyHoldOff, object BusyCount, object ResetResponseTime, object ResponseTime, object TryCount, object TxDelayTime, object GlobalTxTime);
        int AbortCommand();
        int GetValue(object Address, object CellRef, ref object CellType, ref object CellLength, ref object CellData);
        int GetText(ref object Address, ref object CellRef, ref object CellText);
        int GetSettingLimits(object Address, object CellRef, ref object LimitData);
        int GetStrings(ref object Address, ref object CellRef);
        int GetStringsData(ref object StringsData);
        int SetValue(object Address, object CellRef, object CellData);
        int SetBlockedValue(ref object Address, ref object CellRef, ref object CellData);
        int SetValues(ref object Address, ref object CellRefs, ref object CellValues);
        int SetValuesData(ref object ReplyCodes);
        int ChangeSetting(object Address, object CellRef, object CellData);
        int ResetCell(object Address, object CellRef);
        int GetDeviceStatus(object Address, ref object Status);
        int SetRealTime(ref object Address, ref object CourierTime);
        int ChangeDeviceAddress(ref object OldAddress, ref object NewAddress, ref object SerialNumber);
        int GetColumnHeadings(object Address);
        int GetColumnHeadingsData(ref object CellRefs, ref object CellText);
        int GetColumnValues(ref object Address, ref object Column);
        int GetColumnValuesData(ref object CellRefs, ref object CellValues);
        int GetColumnTextAndValues(ref object Address, ref object Column);
        int GetColumnTextAndValuesData(ref object CellRefs, ref object CellText, ref object CellValues);
        int GetEvent(ref object Address, ref object EventType, ref object EventData, ref object More);
        int TestAvailableDisturbanceRecord(ref object Address, ref object Availability);
        int GetDisturbanceRecordConfiguration(ref object Address, ref object RecordNumber);
        int GetDisturbanceRecordConfigurationData(ref object GenericRefs, ref object GenericData, ref object AnalogueChannels, ref object BinaryChannels);
        int GetDisturbanceRecordValues(ref object Address);
        int GetDisturbanceRecordValuesData(ref object ChannelRefs, ref object ChannelData);
        int GetValues(object Address, object CellRefs, ref object CellValues);
        int GetColumnSettingLimits(object Address, object Column);
        int GetColumnSettingLimitsData(ref object CellRefs, ref object LimitData);
        int GetAvailableDeviceAddresses(object MinUnit, object MaxUnit);
        int GetAvailableDeviceAddressesData(ref object Addresses);
        int OpenNextCommsSC(object ConnectionString, object Settings, ref object IsSecure, ref uint ConnAddress);
        int CloseNextComms(ref uint ConnAddress);
        int SwitchDefaultComms(ref uint ConnAddress);
    }

    /// <summary>The engine with its events: the end of a data collection and the progress of a transfer.</summary>
    public interface C32 : IC32
    {
        event DataCollectionEventHandler DataCollection;
        event ProgressEventHandler Progress;
    }

    /// <summary>The engine's COM class, ProgID SE.C32.</summary>
    [ProgId("SE.C32")]
    public class C32Class : C32
    {
        /// <summary>The engine's code when no device replies.</summary>
        public const int CommsError = 8;

        private SerialPort port;

        public event DataCollectionEventHandler DataCollection;
        public event ProgressEventHandler Progress;

        /// <summary>Settings is the "baud,parity,data bits,stop bits" text; only the port is opened here.</summary>
        public int OpenComms(object Port, object Settings)
        {
            CloseComms();
            try
            {
                port = new SerialPort((string)Port);
                port.Open();
                return 0;
            }
            catch (System.Exception)
            {
                port = null;
                return CommsError;
            }
        }

        public int CloseComms()
        {
            if (port != null)
            {
                port.Close();
                port = null;
            }
            return 0;
        }

        public int SetTransactionManagementValues(object BusyHoldOff, object BusyCount, object ResetResponseTime, object ResponseTime, object TryCount, object TxDelayTime, object GlobalTxTime) { return 0; }
        public int AbortCommand() { return 0; }
        public int GetValue(object Address, object CellRef, ref object CellType, ref object CellLength, ref object CellData) { return CommsError; }
        public int GetText(ref object Address, ref object CellRef, ref object CellText) { return CommsError; }
        public int GetSettingLimits(object Address, object CellRef, ref object LimitData) { return CommsError; }
        public int GetStrings(ref object Address, ref object CellRef) { return CommsError; }
        public int GetStringsData(ref object StringsData) { return CommsError; }
        public int SetValue(object Address, object CellRef, object CellData) { return CommsError; }
        public int SetBlockedValue(ref object Address, ref object CellRef, ref object CellData) { return CommsError; }
        public int SetValues(ref object Address, ref object CellRefs, ref object CellValues) { return CommsError; }
        public int SetValuesData(ref object ReplyCodes) { return CommsError; }
        public int ChangeSetting(object Address, object CellRef, object CellData) { return CommsError; }
        public int ResetCell(object Address, object CellRef) { return CommsError; }
        public int GetDeviceStatus(object Address, ref object Status) { return CommsError; }
        public int SetRealTime(ref object Address, ref object CourierTime) { return CommsError; }
        public int ChangeDeviceAddress(ref object OldAddress, ref object NewAddress, ref object SerialNumber) { return CommsError; }
        public int GetColumnHeadings(object Address) { return CommsError; }
        public int GetColumnHeadingsData(ref object CellRefs, ref object CellText) { return CommsError; }
        public int GetColumnValues(ref object Address, ref object Column) { return CommsError; }
        public int GetColumnValuesData(ref object CellRefs, ref object CellValues) { return CommsError; }
        public int GetColumnTextAndValues(ref object Address, ref object Column) { return CommsError; }
        public int GetColumnTextAndValuesData(ref object CellRefs, ref object CellText, ref object CellValues) { return CommsError; }
        public int GetEvent(ref object Address, ref object EventType, ref object EventData, ref object More) { return CommsError; }
        public int TestAvailableDisturbanceRecord(ref object Address, ref object Availability) { return CommsError; }
        public int GetDisturbanceRecordConfiguration(ref object Address, ref object RecordNumber) { return CommsError; }
        public int GetDisturbanceRecordConfigurationData(ref object GenericRefs, ref object GenericData, ref object AnalogueChannels, ref object BinaryChannels) { return CommsError; }
        public int GetDisturbanceRecordValues(ref object Address) { return CommsError; }
        public int GetDisturbanceRecordValuesData(ref object ChannelRefs, ref object ChannelData) { return CommsError; }
        public int GetValues(object Address, object CellRefs, ref object CellValues) { return CommsError; }
        public int GetColumnSettingLimits(object Address, object Column) { return CommsError; }
        public int GetColumnSettingLimitsData(ref object CellRefs, ref object LimitData) { return CommsError; }
        public int GetAvailableDeviceAddresses(object MinUnit, object MaxUnit) { return CommsError; }
        public int GetAvailableDeviceAddressesData(ref object Addresses) { return CommsError; }

        /// <summary>An Ethernet link to a device (the "TNLC=..." connection text): no device answers here.</summary>
        public int OpenNextCommsSC(object ConnectionString, object Settings, ref object IsSecure, ref uint ConnAddress) { return CommsError; }
        public int CloseNextComms(ref uint ConnAddress) { return 0; }
        public int SwitchDefaultComms(ref uint ConnAddress) { return CommsError; }
    }
}
