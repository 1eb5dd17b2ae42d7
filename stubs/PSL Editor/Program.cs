// Stand-in for the PSL Editor COM server (<install>\Courier\PSL\PSL Editor.exe), which is not
// here. It does only what Melrovex.Diagnostics.ComponentRegistration asks of it: "/regserver"
// registers its class, LocalServer32 = its own path, in the registry (Mono's, under Mono).
using System;
using Microsoft.Win32;

namespace PSLEditor
{
    class Program
    {
        private const string LOCAL_SERVER_KEY = @"CLSID\{13BF7353-851B-4FC7-9C62-382BBBDC4E0F}\LocalServer32";

        static int Main(string[] args)
        {
            if (args.Length == 1 && string.Equals(args[0], "/regserver", StringComparison.OrdinalIgnoreCase))
            {
                using (RegistryKey key = Registry.ClassesRoot.CreateSubKey(LOCAL_SERVER_KEY))
                {
                    key.SetValue(string.Empty, typeof(Program).Assembly.Location);
                }
                return 0;
            }
            return -1;
        }
    }
}
