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
        /// <summary>Takes the licence key. The stand-in has no key it could accept: the library stays unlicensed,
        /// and a client refuses to open (see TElSimpleSFTPClient.Open).</summary>
        public static void SetLicenseKey(string key)
        {
            LicenseKey = key;
        }

        public static string LicenseKey { get; private set; }

        public static bool Licensed
        {
            get { return false; }
        }
    }
}
