// Stand-in for the PSL editor's COM class (the editor program is not in the code base). A PSL file
// counts as valid when it exists and is not empty; sending to or receiving from a relay fails as
// the editor does when it reaches no device.
using System.IO;
using System.Runtime.InteropServices;

namespace Studio.Data.Model
{
    public class PSLFactory : IPSLEdFileOpsEx2
    {
        private const int E_FAIL = unchecked((int)0x80004005);

        public void CheckFileValidity(string fileName, ref bool isValid)
        {
            isValid = File.Exists(fileName) && new FileInfo(fileName).Length > 0;
        }

        public void ReceiveFileFromRelay(string fileName, string password, int deviceAddress, int groupId, int crcMap, int keepConnection,
            string comPort, int baudRate, int framing, int parity, int busyCount, int busyHoldOff, int globalTransmitTime,
            int resetResponse, int responseTime, int transmitDelayTime, int tryCount, int portType, string reserved1, int reserved2,
            string reserved3, int reserved4, string reserved5, string reserved6, string reserved7, string ipAddress, int bayAddress,
            int useFixedIncomingTcpPort, int fixedIncomingPort)
        {
            throw new COMException("No connection to the relay.", E_FAIL);
        }

        public void SendFileToRelay(string fileName, string password, int deviceAddress, int groupId, string referenceId, int crcMap,
            int keepConnection, string comPort, int baudRate, int framing, int parity, int busyCount, int busyHoldOff,
            int globalTransmitTime, int resetResponse, int responseTime, int transmitDelayTime, int tryCount, int portType,
            string reserved1, int reserved2, string reserved3, int reserved4, string reserved5, string reserved6, string reserved7,
            string ipAddress, int bayAddress, int useFixedIncomingTcpPort, int fixedIncomingPort)
        {
            throw new COMException("No connection to the relay.", E_FAIL);
        }

        public void CloseConnection()
        {
        }

        public void Close()
        {
        }
    }
}
