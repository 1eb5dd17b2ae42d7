using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace TORVATRA.Driver.Common
{
	/// <summary>
	/// Checksum helpers for data model files.
	/// </summary>
	public static class ChecksumUtils
	{
		///######################################################################
		///
		/// Public / Internal Methods
		///
		///######################################################################

		/// <summary>
		/// Computes the MD5 hash of a file as a lowercase hex string.
		/// </summary>
		public static string GetMD5HashFromFile(string fileName)
		{
            // Any failure, such as a missing or locked file, gives an empty string instead of an
            // exception, so callers must treat empty as "no checksum".
            try
            {
                FileStream file = new FileStream(fileName, FileMode.Open, FileAccess.Read);
                MD5 md5Provider = new MD5CryptoServiceProvider();
                byte[] retVal = md5Provider.ComputeHash(file);
                // The stream is closed only on success; if hashing throws, it is left to the
                // finalizer.
                file.Close();

                StringBuilder result = new StringBuilder();
                for (int i = 0; i < retVal.Length; i++)
                {
                    // "x2" gives two lowercase hex digits per byte, so the 16-byte digest becomes
                    // 32 characters.
                    result.Append(retVal[i].ToString("x2"));
                }
                return result.ToString();
            }
            catch (Exception)
            {
                return string.Empty;
            }
		}
	}
}
