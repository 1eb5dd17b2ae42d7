// Stand-in for the SecureBlackbox SFTP client library (commercial, not served): the members SyvaLin
// calls. The transfer itself is handed to SSH.NET.
namespace SBUtils
{
    public enum TSBFileTransferMode
    {
        ftmOverwrite,
        ftmBinary
    }

    public static class __Global
    {
        /// <summary>Takes the licence key; the stand-in needs none and checks none.</summary>
        public static void SetLicenseKey(string key)
        {
        }
    }
}
