/*
 * Holds a username and a password for a device, reading the password through the native Decrypt
 * export each time it is asked for. Encrypt and Decrypt pass a string to exports of
 * ZenleZa.Helper.dll, which are bound by ordinal, and turn the returned pointer back into a
 * managed string.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;
using System.Xml.Serialization;

namespace ZenleZa.Data.Authorization
{
    [XmlInclude(typeof(Authorization))]
    public class Authorization
    {
        private string pass;

        [DllImport("ZenleZa.Helper.dll", EntryPoint = "#1", CallingConvention = CallingConvention.Cdecl)]
        private static extern IntPtr Enc([MarshalAs(UnmanagedType.LPStr)] string input);

        [DllImport("ZenleZa.Helper.dll", EntryPoint = "#2", CallingConvention = CallingConvention.Cdecl)]
        public static extern IntPtr Dec([MarshalAs(UnmanagedType.LPStr)] string input);

        public static string Encrypt(string str)
        {
            return PtrToStringUtf8(Enc(str));
        }

        public static string Decrypt(string str)
        {
            return PtrToStringUtf8(Dec(str));
        }
        /// <summary>
        /// Finds the length by reading bytes until the first zero, then copies that many bytes and
        /// decodes them as UTF-8, so bytes 61 62 00 give "ab"; a null pointer or an immediate zero
        /// gives "".
        /// </summary>
        private static string PtrToStringUtf8(IntPtr ptr)
        {
            if (ptr == IntPtr.Zero)
                return "";

            int len = 0;
            while (Marshal.ReadByte(ptr, len) != 0) ++len;
            if (len == 0)
                return "";

            var buf = new byte[len];
            Marshal.Copy(ptr, buf, 0, len);
            return Encoding.UTF8.GetString(buf);
        }

        public string Password
        {
            get {
                // The stored value is passed through Decrypt on every read, and an empty result,
                // including one from a null pointer, is returned as "_".
                string result = Decrypt(pass);

                if (result.Length > 0)
                {
                    return result;
                }
                return "_";
            }
            set {
                pass = value;
            }
        }

        public string Username { get; set; } = String.Empty;

        public Authorization()
        {
            // Makes the stored value start as an empty string rather than null.
            Password = "";
        }
    }
}
