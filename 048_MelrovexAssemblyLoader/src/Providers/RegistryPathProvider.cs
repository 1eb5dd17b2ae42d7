/*
 * Resolves an assembly request by looking in one folder named by a registry value. It tries the
 * requested simple name with .dll, then with .exe, and returns a file only when that file's full
 * assembly name equals the requested name exactly. Errors during the lookup yield null.
 */
using Melrovex.AssemblyLoader.Interfaces;
using Microsoft.Win32;
using System;
using System.IO;
using System.Reflection;

namespace Melrovex.AssemblyLoader.Providers
{
    public class RegistryPathProvider : IAssemblyPathProvider
    {
        private string mValueKey;
        private string mRegistryKey;

        public string ValueKey
        {
            get { return mValueKey; }
        }

        public string RegistryKey
        {
            get { return mRegistryKey; }
        }

        public RegistryPathProvider(string registryKey, string valueKey)
        {
            mRegistryKey = registryKey;
            mValueKey = valueKey;
        }

        public string ResolvePath(string assemblyName)
        {
            string assemblyFullName = new AssemblyName(assemblyName).Name;
            try
            {
                // GetValue gives null when the key is absent and the empty default when the value
                // is absent, and as turns a non-string value into null; each of these cases ends
                // in null here.
                string path = Registry.GetValue(mRegistryKey, mValueKey, string.Empty) as string;
                if (!string.IsNullOrEmpty(path) && Directory.Exists(path))
                {
                    string file = Path.Combine(path, assemblyFullName + ".dll");
                    if (File.Exists(file))
                    {
                        try
                        {
                            var assemblyFromFile = AssemblyName.GetAssemblyName(file);
                            if (assemblyFromFile.FullName == assemblyName)
                            {
                                return file;
                            }
                        }
                        catch (Exception)
                        {
                            
                        }
                    }
                    file = Path.Combine(path, assemblyFullName + ".exe");
                    if (File.Exists(file))
                    {
                        try
                        {
                            var assemblyFromFile = AssemblyName.GetAssemblyName(file);
                            if (assemblyFromFile.FullName == assemblyName)
                            {
                                return file;
                            }
                        }
                        catch (Exception)
                        {

                        }
                    }
                }

            }
            catch (Exception)
            {
            }
            return null;
        }
    }
}
