using System;
using System.Runtime.InteropServices;

namespace Studio.Data.Driver.Courier
{
    /// <summary>
    /// The wide-string buffers and global value names the bridge calls take.
    /// </summary>
    public partial class ACourierDll
    {
        // Names of the bridge's global offline values; allocated once for the process, as the
        // bridge may keep the name it is given.
        public static readonly unsafe char* CfwSetDataModelsPathKey = Key("DataModelsPath");
        public static readonly unsafe char* CfwDnpDataModelsPathKey = Key("DnpDataModelsPath");
        public static readonly unsafe char* CfwPslDataModelsPathKey = Key("PslDataModelsPath");
        public static readonly unsafe char* CfwLngDataModelsPathKey = Key("LngDataModelsPath");
        public static readonly unsafe char* CfwCelDataModelsPathKey = Key("CelDataModelsPath");
        public static readonly unsafe char* CfwGslDataModelsPathKey = Key("GslDataModelsPath");
        public static readonly unsafe char* CfwRdfPathKey = Key("RdfPath");
        public static readonly unsafe char* CfwPslRdfPathKey = Key("PslRdfPath");
        public static readonly unsafe char* CfwSnRCourierPathKey = Key("SnRCourierPath");
        public static readonly unsafe char* CfwInstallPathKey = Key("InstallPath");

        private static unsafe char* Key(string name)
        {
            return (char*)Marshal.StringToHGlobalUni(name);
        }

        /// <summary>
        /// A null-terminated wide copy of the string, or null for null; freed by CourierMemFree.
        /// </summary>
        public static unsafe char* StrToPsz(string text)
        {
            if (text == null)
            {
                return null;
            }
            return (char*)Marshal.StringToHGlobalUni(text);
        }

        public static unsafe void* CourierMemAlloc(uint size)
        {
            return (void*)Marshal.AllocHGlobal((int)size);
        }

        public static unsafe void CourierMemFree(void* buffer)
        {
            if (buffer != null)
            {
                Marshal.FreeHGlobal((IntPtr)buffer);
            }
        }
    }
}
