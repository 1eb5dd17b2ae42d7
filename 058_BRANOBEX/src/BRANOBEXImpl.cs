/*
 * Exposes TLS tunnels to callers through opaque IntPtr handles. OpenTunnel builds and opens a
 * TlsTunnel, pins a reference to it in a GCHandle and returns that handle's pointer; each
 * handle-taking method turns the pointer back into the tunnel before delegating to it. A handle is
 * valid from a successful OpenTunnel until CloseTunnel frees it. Each handle-taking method catches
 * exceptions, logs them through AdvDiag and reports failure through its return value, while the
 * tunnel's packed error code is read with GetLastError.
 */
using System;
using System.Net;
using System.Runtime.InteropServices;
using System.Security.Cryptography.X509Certificates;

namespace BRANOBEX
{
    public class BRANOBEXImpl : ISESC
    {
        /// <summary>
        /// Counts tunnels opened minus tunnels closed by this instance; the value is only written
        /// to the diagnostic log.
        /// </summary>
        private int mTunnelCount;
        private const short _MAJOR_VERSION = 1;
        private const short _MINOR_VERSION = 0;

        public static bool mAdvDiag = false;

        public BRANOBEXImpl()
        {
            // Sets the process-wide ServicePointManager protocol set, which every other user of
            // ServicePointManager in the process shares.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls | SecurityProtocolType.Tls11 | SecurityProtocolType.Tls12;
            AdvDiag.Init();
        }

        ~BRANOBEXImpl()
        {
        }

        #region ISESC data

        public ushort GetVersion()
        {
            // Puts the major version in the high byte and the minor in the low byte: (1 << 8) | 0
            // gives 0x0100, that is 256.
            return (ushort)((_MAJOR_VERSION << 8) | _MINOR_VERSION);
        }

        public IntPtr OpenTunnel
        (
            uint IEDAddr,
            uint BayAddr,
            string IPAddr,
            PATUT_LEGACY_PROTOCOL Protocol,
            uint Port
        )
        {
            AdvDiag.Log($"BRANOBEXImpl OpenTunnel() started with parameters IEDAddr: {IEDAddr}, " +
                $"BayAddr: {BayAddr}, IPAddr: {IPAddr}, Protocol: {Protocol}, Port: {Port}");

            IntPtr handle = default(IntPtr);

            try
            {
                // Port becomes the local port that the tunnel's TcpClient binds to, and any value
                // outside 1..65535 maps to 0 so the operating system picks one. The server port is
                // fixed in TlsTunnelData, and Protocol is only logged.
                int port = (Port > 0 && Port <= UInt16.MaxValue) ? (int) Port : 0;
                TlsTunnel tunnel = new TlsTunnel(IEDAddr, BayAddr, IPAddr, port);
                if (tunnel.Open())
                {
                    // The GCHandle keeps the tunnel reachable while only the caller holds its
                    // pointer. It is allocated only after Open succeeds, so a failed open returns
                    // a zero handle.
                    handle = GCHandle.ToIntPtr(GCHandle.Alloc(tunnel));
                    mTunnelCount++;              
                    AdvDiag.Log($"BRANOBEXImpl OpenTunnel() tunnel added, tunnelCount: {mTunnelCount}, handle: {handle}");
                }
            }
            catch (Exception ex)
            {
                AdvDiag.Log($"BRANOBEXImpl OpenTunnel() exception: {ex.Message}");
            }

            AdvDiag.Log($"BRANOBEXImpl OpenTunnel() ended with handle: {handle}");
            return handle;
        }

        public void CloseTunnel(IntPtr hTunnelHandle)
        {
            try
            {
                AdvDiag.Log($"BRANOBEXImpl CloseTunnel() started hTunnelHandle: {hTunnelHandle}");
                // A zero pointer makes FromIntPtr throw, and the catch below logs the exception.
                GCHandle handle = GCHandle.FromIntPtr(hTunnelHandle);
                TlsTunnel tunnel = handle.Target as TlsTunnel;
                if (null != tunnel)
                {
                    tunnel.Close();
                    mTunnelCount--;
                    AdvDiag.Log($"BRANOBEXImpl CloseTunnel() tunnel closed, mTunnelCount: {mTunnelCount} hTunnelHandle: {hTunnelHandle}.");
                }

                // The handle is freed whether or not its target was a tunnel, so the pointer must
                // not be passed to any method again.
                handle.Free();
            }
            catch (Exception ex)
            {
                AdvDiag.Log($"BRANOBEXImpl CloseTunnel() exception: {ex.Message}");
            }

            AdvDiag.Log("BRANOBEXImpl CloseTunnel() ended");
        }

        public void SetTimeouts(IntPtr hTunnelHandle, uint dwRetryTimeout, uint dwTotalTimeout)
        {
            AdvDiag.Log($"BRANOBEXImpl SetTimeouts() started with hTunnelHandle:{hTunnelHandle}, " +
                $"dwRetryTimeout: {dwRetryTimeout}, dwTotalTimeout: {dwTotalTimeout}");

            try
            {
                GCHandle handle = GCHandle.FromIntPtr(hTunnelHandle);
                TlsTunnel tunnel = handle.Target as TlsTunnel;
                if (null != tunnel)
                {
                    AdvDiag.Log($"BRANOBEXImpl SetTimeouts() setting timeout to {dwTotalTimeout}");
                    // Only the total timeout is applied, to both send and receive on the socket
                    // and the TLS stream; dwRetryTimeout is logged and not otherwise used.
                    tunnel.SetTimeouts((int) dwTotalTimeout);
                }
                else
                {
                    AdvDiag.Log("BRANOBEXImpl SetTimeouts() hTunnelHandle == null");
                }
            }
            catch (Exception ex)
            {
                AdvDiag.Log($"BRANOBEXImpl SetTimeouts() exception: {ex.Message}");
            }

            AdvDiag.Log("BRANOBEXImpl SetTimeouts() ended");
        }
        
        public bool WriteBuffer(IntPtr hTunnelHandle, byte[] lpBuf, uint dwToWrite, ref uint dwWritten)
        {
            bool status = false;

            AdvDiag.Log($"BRANOBEXImpl WriteBuffer() started with hTunnelHandle: {hTunnelHandle},  dwToWrite: {dwToWrite}");

            try
            {
                GCHandle handle = GCHandle.FromIntPtr(hTunnelHandle);
                TlsTunnel tunnel = handle.Target as TlsTunnel;
                if (null != tunnel)
                {
                    // Returns true only when the whole buffer was written. After a connection
                    // reset the tunnel reconnects but the data is not resent, so false is returned
                    // and GetLastError reports the reset.
                    status = tunnel.Write(lpBuf, dwToWrite, ref dwWritten);
                }
                else
                {
                    AdvDiag.Log("BRANOBEXImpl WriteBuffer() hTunnelHandle == null");
                }
            }
            catch (Exception ex)
            {
                AdvDiag.Log($"BRANOBEXImpl WriteBuffer() exception: {ex.Message}");
            }

            AdvDiag.Log($"BRANOBEXImpl WriteBuffer() ended with writeStatus: {status}");
            return status;
        }

        public bool ReadBuffer
        (
            IntPtr hTunnelHandle,
            ref byte[] lpBuf,
            uint dwToRead,
            ref uint dwRead,
            uint dwTimeout,
            bool bRemoveBlock,
            ref uint dwRxTimestamp
        )
        {
            bool status = true;

            try
            {
                AdvDiag.Log($"BRANOBEXImpl ReadBuffer() started with hTunnelHandle: {hTunnelHandle}, " +
                    $"dwToRead: {dwToRead}, dwTimeout: {dwTimeout}, bRemoveBlock: {bRemoveBlock}");

                GCHandle handle = GCHandle.FromIntPtr(hTunnelHandle);
                TlsTunnel tunnel = handle.Target as TlsTunnel;
                if (null != tunnel)
                {
                    // The tunnel fills the caller's existing array from index 0, and neither lpBuf
                    // nor dwRxTimestamp is assigned here. dwTimeout becomes the receive timeout
                    // for this read.
                    status = tunnel.Read(lpBuf, (int) dwToRead, ref dwRead, bRemoveBlock, (int) dwTimeout);
                }
                else
                {
                    AdvDiag.Log("BRANOBEXImpl ReadBuffer() hTunnelHandle == null");
                }
            }
            catch (Exception)
            {
                status = false;
            }
            
            AdvDiag.Log($"BRANOBEXImpl ReadBuffer() ended with status: {status}");
            return status;
        }

        public uint GetLastError(IntPtr hTunnelHandle)
        {
            try
            {
                AdvDiag.Log("BRANOBEXImpl GetLastError() started");
                GCHandle handle = GCHandle.FromIntPtr(hTunnelHandle);
                TlsTunnel tunnel = handle.Target as TlsTunnel;
                if (null != tunnel)
                {
                    // Returns the packed code from TlsTunnelData: the tunnel error sits in the
                    // high 16 bits and the driver error in the low 16 bits, and the value is 0
                    // when the last tunnel call set neither.
                    return tunnel.LastError;
                }
                else
                {
                    AdvDiag.Log("BRANOBEXImpl GetLastError() hTunnelHandle == null");
                }
            }
            catch (Exception ex)
            {
                AdvDiag.Log($"BRANOBEXImpl GetLastError() exception: {ex.Message}");
            }

            AdvDiag.Log("BRANOBEXImpl GetLastError() ended");
            // 0 is also returned for a bad handle, so that case cannot be told apart from "no
            // error".
            return 0;
        }
        #endregion
    }
}
