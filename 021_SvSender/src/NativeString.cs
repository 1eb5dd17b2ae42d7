using System;
using System.Runtime.InteropServices;
using System.Text;

namespace SvSender
{
    /// <summary>
    /// Owns a block of unmanaged memory passed to native calls as a char buffer; the finalizer
    /// frees it if Dispose is never called.
    /// </summary>
    internal class NativeString : IDisposable
    {
        public IntPtr Buffer { get; private set; }
        public uint BufferSize { get; private set; }

        public NativeString(uint size)
        {
            Buffer = Marshal.AllocHGlobal((int)size);
            BufferSize = size;
        }

        /// <summary>
        /// A null source yields a zero buffer and size, so native code sees a null pointer rather
        /// than an empty string.
        /// </summary>
        public NativeString(string src)
        {
            if (src == null)
            {
                Buffer = IntPtr.Zero;
                BufferSize = 0;
                return;
            }

            // Encodes as UTF-8 and appends one zero byte, so "abc" takes 4 bytes and BufferSize is
            // 4.
            byte[] strBytes = Encoding.UTF8.GetBytes(src);
            Buffer = Marshal.AllocHGlobal(strBytes.Length + 1);
            Marshal.Copy(strBytes, 0, Buffer, strBytes.Length);
            Marshal.WriteByte(Buffer, strBytes.Length, 0);
            BufferSize = (uint)strBytes.Length + 1;
        }

        ~NativeString() 
        { 
            Dispose(false);
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Idempotent: the disposed flag and zeroing Buffer keep a second call from freeing the
        /// same block twice.
        /// </summary>
        private void Dispose(bool disposing)
        {
            if (!disposed)
            {
                if (Buffer != IntPtr.Zero)
                {
                    Marshal.FreeHGlobal(Buffer);
                    Buffer = IntPtr.Zero;
                }

                disposed = true;
            }
        }

        public override string ToString()
        {
            return Utf8ToString(Buffer);
        }

        /// <summary>
        /// Scans byte by byte up to the first zero, so the buffer must contain a terminator or the
        /// read runs past its end.
        /// </summary>
        public static string Utf8ToString(IntPtr utfString)
        {
            if (utfString == IntPtr.Zero)
            {
                return null;
            }

            int strLength = 0;
            while (Marshal.ReadByte(utfString, strLength) != 0)
            {
                strLength++;
            }

            if (strLength == 0)
            {
                return string.Empty;
            }

            byte[] strBytes = new byte[strLength];
            Marshal.Copy(utfString, strBytes, 0, strLength);

            return Encoding.UTF8.GetString(strBytes);
        }

        private bool disposed = false;
    }
}
