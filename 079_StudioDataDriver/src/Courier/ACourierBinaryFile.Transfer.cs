using System.Runtime.InteropServices;

namespace Studio.Data.Driver.Courier
{
    /// <summary>
    /// Block transfer of the binary file to and from the device memory area (domain and
    /// subdomain) it belongs to, through the DNP bridge.
    /// </summary>
    public abstract partial class ACourierBinaryFile
    {
        /// <summary>
        /// Reads the file's domain and subdomain from the device into the file. Returns the
        /// bridge's result (0 when done).
        /// </summary>
        protected unsafe int ExtractFromDevice()
        {
            sbyte* pDomain = (sbyte*)Marshal.StringToHGlobalAnsi(Domain.ToString());
            sbyte* pSubdomain = (sbyte*)Marshal.StringToHGlobalAnsi(Subdomain.ToString());
            sbyte* pFileName = (sbyte*)Marshal.StringToHGlobalAnsi(FullFileName);
            int iResult;
            fixed (int* pProgress = &m_iProgress)
            {
                iResult = ACourierDNPDll.CourierDnpExtractFileUsingBlockTransfer(pDomain, pSubdomain, pFileName, pProgress);
            }
            Marshal.FreeHGlobal((System.IntPtr)pDomain);
            Marshal.FreeHGlobal((System.IntPtr)pSubdomain);
            Marshal.FreeHGlobal((System.IntPtr)pFileName);
            return iResult;
        }

        /// <summary>
        /// Writes the file to its domain and subdomain of the device. Returns the bridge's result
        /// (0 when done).
        /// </summary>
        protected unsafe int SendToDevice()
        {
            sbyte* pDomain = (sbyte*)Marshal.StringToHGlobalAnsi(Domain.ToString());
            sbyte* pSubdomain = (sbyte*)Marshal.StringToHGlobalAnsi(Subdomain.ToString());
            sbyte* pFileName = (sbyte*)Marshal.StringToHGlobalAnsi(FullFileName);
            int iResult;
            fixed (int* pProgress = &m_iProgress)
            {
                iResult = ACourierDNPDll.CourierDnpSendFileUsingBlockTransfer(pDomain, pSubdomain, pFileName, pProgress);
            }
            Marshal.FreeHGlobal((System.IntPtr)pDomain);
            Marshal.FreeHGlobal((System.IntPtr)pSubdomain);
            Marshal.FreeHGlobal((System.IntPtr)pFileName);
            return iResult;
        }
    }
}
