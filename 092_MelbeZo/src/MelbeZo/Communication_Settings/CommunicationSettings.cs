/*
 * Keeps process-wide mutable settings in static fields: port settings for front serial, rear
 * serial and one Ethernet link per phase A to C. Transaction values exist per link kind, with only
 * one Ethernet entry against three Ethernet port settings.
 */
namespace MelbeZo.Communication_Settings
{
    public static class CommunicationSettings
    {
        public static SerialPortSettings gFrontSerialSettings;
        public static SerialPortSettings gRearSerialSettings;

        public static EthernetPortSettings gEthernetSettingsPhaseA;
        public static EthernetPortSettings gEthernetSettingsPhaseB;
        public static EthernetPortSettings gEthernetSettingsPhaseC;

        public static TransactionValues gFrontSerialTransactionValues;
        public static TransactionValues gRearSerialTransactionValues;
        public static TransactionValues gEthernetTransactionValues; 
    }
}
