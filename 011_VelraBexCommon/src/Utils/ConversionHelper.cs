/*
 * Small static conversions: "true"/"false" text to Yes/No labels, hex text to bytes, and plain
 * strings to and from SecureString.
 */
using System;
using System.Runtime.InteropServices;
using System.Security;

namespace VelraBex.Common.Utils
{
    public static class ConversionHelper
    {
        public const string Yes = "Yes";
        public const string No = "No";

        public static string ConvertToYesNo(string value)
        {
            // Matching is exact and case-sensitive, so "True" or null gives an empty string.
            return value switch
            {
                "true" => Yes,
                "false" => No,
                _ => string.Empty,
            };
        }


        public static byte[] ConvertHexStringToByteArray(string hexString)
        {
            if (string.IsNullOrWhiteSpace(hexString))
            {
                return null;
            }
            // Two hex digits make one byte, read in base 16, e.g. "0aFF" gives {0x0A, 0xFF};
            // Convert.ToByte accepts either letter case.
            var hexByte = new byte[hexString.Length / 2];
            for (var index = 0; index < hexString.Length; index += 2)
            {
                hexByte[index / 2] = Convert.ToByte(hexString.Substring(index, 2), 16);
            }
            return hexByte;
        }

        
        /// <summary>
        /// Copies each character into a new SecureString, which is returned still writable because
        /// it is not made read-only.
        /// </summary>
        public static SecureString StringToSecureString(string str)
        {
            var res = new SecureString();
            foreach (var ch in str)
            {
                res.AppendChar(ch);
            }

            return res;
        }

        public static string SecureStringToString(SecureString value)
        {
            if (value == null) return null;
            
            IntPtr valuePtr = IntPtr.Zero;
            try
            {
                // The secret is copied into unmanaged memory so it can be read back as a string;
                // the finally block zeroes and frees that copy even if reading fails.
                valuePtr = Marshal.SecureStringToGlobalAllocUnicode(value);
                return Marshal.PtrToStringUni(valuePtr);
            }
            finally
            {
                Marshal.ZeroFreeGlobalAllocUnicode(valuePtr);
            }
        }
    }
}
