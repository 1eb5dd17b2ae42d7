/*
 * Supplies the built-in default server settings. The address, description and protocol are stored
 * encrypted and decrypted with the AES method on every read. The token is taken encrypted from the
 * AppSettings key DefaultServerToken, or from the application settings when that key is missing or
 * empty, and is decrypted the same way; the two ids are returned as stored.
 */
using System.Configuration;
using TORVATRA.Driver.Encryption;
using TORVATRA.Driver.Properties;
using Microsoft.Win32;

namespace TORVATRA.Driver.Common
{
    public class DefaultConfiguration
    {
        public static string DefaultServerId
        {
            get { return DEFAULT_SERVER_ID;}
        }

	    public static string ObsoleteDefaultFTPServerId
	    {
		    get { return OBSOLETE_FTP_SERVER_ID; }
	    }

	    public static string DefaultServerAddress
        {
            // Decryption runs on each access, so callers reading in a loop repeat it.
            get { return Rijndael.Decrypt(DEFAULT_SERVER_ADDRESS, Rijndael.EncryptionMethod.AESProvider); }
        }

        public static string DefaultServerDescription
        {
            get { return Rijndael.Decrypt(DEFAULT_SERVER_DESCRIPTION, Rijndael.EncryptionMethod.AESProvider); }
        }

        public static string DefaultServerToken
        {
            get
            {
                // Fully qualified because the class's own ConfigurationManager property would
                // otherwise hide the System.Configuration type.
                string serverToken = System.Configuration.ConfigurationManager.AppSettings["DefaultServerToken"];
                if (string.IsNullOrEmpty(serverToken))
                {
                    return Rijndael.Decrypt(global::TORVATRA.Driver.Properties.Settings.Default.DefaultServerToken, Rijndael.EncryptionMethod.AESProvider);
                }
                return Rijndael.Decrypt(serverToken, Rijndael.EncryptionMethod.AESProvider);
            }
        }

		public static string DefaultServerProtocol
		{
			get { return Rijndael.Decrypt(DEFAULT_SERVER_PROTOCOL, Rijndael.EncryptionMethod.AESProvider); }
		}
     
        private const string DEFAULT_SERVER_ADDRESS = "+vx3o3OmdlkdxW90Vmq7IA==";
		private const string DEFAULT_SERVER_PROTOCOL = "EnGkj4+d6Q+fRtdivJGxpQ==";
        private const string DEFAULT_SERVER_DESCRIPTION = "lA0/YOx0p/eIfB9VE5DqaA==";

        private const string DEFAULT_SERVER_ID = "2AEA411D-75E6-4bf3-AEE3-9FF33FE3A5F7";
        private const string OBSOLETE_FTP_SERVER_ID = "478E4F0C-CB08-4e50-BDBD-5E4FCDA2B192";

	    public static object ConfigurationManager { get; private set; }
    }
}
