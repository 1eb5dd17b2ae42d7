/*
 * Declares the tunnel contract that BRANOBEXImpl implements and the legacy protocol codes passed
 * to OpenTunnel.
 */
using System;

namespace BRANOBEX
{
    public interface ISESC
    {
        ushort GetVersion();
        /// <summary>
        /// Returns a zero pointer on failure; a nonzero pointer must later go to CloseTunnel.
        /// </summary>
        IntPtr OpenTunnel
        (
            uint IEDAddr,
            uint BayAddr,
            string IPAddr,
            PATUT_LEGACY_PROTOCOL Protocol,
            uint Port
        );

        void CloseTunnel(IntPtr hTunnelHandle);
        void SetTimeouts(IntPtr hTunnelHandle, uint dwRetryTimeout, uint dwTotalTimeout);
        bool WriteBuffer(IntPtr hTunnelHandle, byte[] lpBuf, uint dwToWrite, ref uint dwWritten);
        bool ReadBuffer
        (
            IntPtr hTunnelHandle,
            ref byte[] lpBuf,
            uint dwToRead,
            ref uint dwRead,
            uint dwTimeout,
            bool bRemoveBlock,
            ref uint dwRxTimestamp
        );
        /// <summary>
        /// Returns 0 both when there is no error and when the handle is invalid.
        /// </summary>
        uint GetLastError(IntPtr hTunnelHandle);
    }


    /// <summary>
    /// Each value is a fixed number; BRANOBEXImpl.OpenTunnel only logs the chosen one.
    /// </summary>
    public enum PATUT_LEGACY_PROTOCOL
    {
        PATUE_PROT_MODBUS = 1,
        PATUE_PROT_T103 = 2,
        PATUE_PROT_DNP3 = 3,
        PATUE_PROT_T101 = 4,
        PATUE_PROT_COURIER = 5,
        PATUE_PROT_UNKNOWN = 0x200
    }
}
