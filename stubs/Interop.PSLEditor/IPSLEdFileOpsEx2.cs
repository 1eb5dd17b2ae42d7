// Stand-in for the PSL editor's COM interface (the editor program is not in the code base): the
// file operations the Courier driver calls. The relay transfers need the editor's link to a
// device, so the stand-in's PSLFactory refuses them.
namespace Studio.Data.Model
{
    public interface IPSLEdFileOpsEx2
    {
        void CheckFileValidity(string fileName, ref bool isValid);

        void ReceiveFileFromRelay(string fileName, string password, int deviceAddress, int groupId, int crcMap, int keepConnection,
            string comPort, int baudRate, int framing, int parity, int busyCount, int busyHoldOff, int globalTransmitTime,
            int resetResponse, int responseTime, int transmitDelayTime, int tryCount, int portType, string reserved1, int reserved2,
            string reserved3, int reserved4, string reserved5, string reserved6, string reserved7, string ipAddress, int bayAddress,
            int useFixedIncomingTcpPort, int fixedIncomingPort);

        void SendFileToRelay(string fileName, string password, int deviceAddress, int groupId, string referenceId, int crcMap,
            int keepConnection, string comPort, int baudRate, int framing, int parity, int busyCount, int busyHoldOff,
            int globalTransmitTime, int resetResponse, int responseTime, int transmitDelayTime, int tryCount, int portType,
            string reserved1, int reserved2, string reserved3, int reserved4, string reserved5, string reserved6, string reserved7,
            string ipAddress, int bayAddress, int useFixedIncomingTcpPort, int fixedIncomingPort);

        void CloseConnection();

        void Close();
    }
}
