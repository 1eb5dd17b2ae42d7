/*
 * Checks at startup that two native libraries can be loaded from the folder of the running
 * executable. Init reports the first one that fails through missingDll and returns false. The
 * toolbox library's handle is kept in a static field until UnInit frees it.
 */
using System;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace P746RHMI.InitCS 
{
    public static class InitClass
    {
        [DllImport("kernel32", SetLastError=true)]
        static extern IntPtr LoadLibrary(string lpFileName);

        [DllImport("kernel32.dll", CharSet = CharSet.Unicode)]
        static extern bool FreeLibrary(IntPtr hModule);

        /// <summary>
        /// Non-zero only from a successful toolbox load until UnInit; zero means nothing is held.
        /// </summary>
        private static IntPtr SEGenToolbox_dll = IntPtr.Zero;
        private static IntPtr Oncrpc_dll = IntPtr.Zero;
        private static readonly string SEGenToolbox_dll_name = "SEGenToolbox.dll";
        private static readonly string Oncrpc_dll_name = "oncrpc.dll";

        public static bool Init(ref string missingDll)
        {
            try
            {
                // Both libraries are loaded by full path in the entry executable's folder.
                string InstallPath = Path.GetDirectoryName(Assembly.GetEntryAssembly().Location);

                SEGenToolbox_dll = LoadLibrary( Path.Combine(InstallPath, InitClass.SEGenToolbox_dll_name));
                if (SEGenToolbox_dll == IntPtr.Zero)
                {
                    missingDll = InitClass.SEGenToolbox_dll_name;
                    return false;
                }

                Oncrpc_dll = LoadLibrary(Path.Combine(InstallPath, InitClass.Oncrpc_dll_name));
                if (Oncrpc_dll == IntPtr.Zero)
                {
                    missingDll = InitClass.Oncrpc_dll_name;
                    return false;
                }

                // oncrpc is only checked for loadability, so its handle is released at once.
                FreeLibrary(Oncrpc_dll);
                Oncrpc_dll = IntPtr.Zero;

                return true;
            }
            catch (Exception )
            {
               
            }
            // Reached after any exception, and missingDll is left unchanged in that case.
            return false;
        }

        public static void UnInit()
        {
            if( SEGenToolbox_dll != IntPtr.Zero )
                FreeLibrary(SEGenToolbox_dll);
            // Resetting the field makes a repeated UnInit call do nothing.
            SEGenToolbox_dll = IntPtr.Zero;
        }
    }
}
