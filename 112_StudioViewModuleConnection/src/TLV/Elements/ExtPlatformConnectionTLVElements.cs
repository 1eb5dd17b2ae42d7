using Studio.Data.Library;
using Studio.View.Module.Connection.TLV.Elements.Connection;

namespace Studio.View.Module.Connection.TLV.Elements
{
    /// <summary>
    /// The tree elements of the extended platform (serial and SFTP) connections.
    /// </summary>
    public class SerialExtPlatformConnectionTLVElement : ConnectionTLVElement
    {
        public SerialExtPlatformConnectionTLVElement(SerialExtPlatformConnectionProxy el)
            : base(el)
        {
        }
    }

    public class SFTPExtPlatformConnectionTLVElement : ConnectionTLVElement
    {
        public SFTPExtPlatformConnectionTLVElement(SFTPExtPlatformConnectionProxy el)
            : base(el)
        {
        }
    }
}
