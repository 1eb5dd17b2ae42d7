// Stand-in for System.GAC, a wrapper of the Windows fusion API (fusion.dll) that enumerates the
// global assembly cache; there is no fusion API here. It enumerates the assemblies stored under
// the runtime's own assembly cache folder instead; only the members the callers use are declared.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Reflection;

namespace System.GAC
{
    /// <summary>
    /// One assembly of the cache.
    /// </summary>
    public interface IAssemblyName
    {
    }

    /// <summary>
    /// An enumeration of the cache's assemblies.
    /// </summary>
    public interface IAssemblyEnum
    {
    }

    public static class AssemblyCache
    {
        private class CacheName : IAssemblyName
        {
            public AssemblyName Name;
        }

        private class CacheEnum : IAssemblyEnum
        {
            public readonly Queue<string> Files = new Queue<string>();
        }

        /// <summary>
        /// Starts an enumeration of the assembly files under the cache folder (the GAC beside the
        /// runtime's mscorlib, or the Windows assembly folder).
        /// </summary>
        public static IAssemblyEnum CreateGACEnum()
        {
            CacheEnum assemblyEnum = new CacheEnum();
            DirectoryInfo runtimeDir = new DirectoryInfo(Path.GetDirectoryName(typeof(object).Assembly.Location));
            string[] roots =
            {
                Path.Combine(runtimeDir.Parent.FullName, "gac"),
                Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Windows), "assembly")
            };
            foreach (string root in roots)
            {
                if (Directory.Exists(root))
                {
                    foreach (string file in Directory.GetFiles(root, "*.dll", SearchOption.AllDirectories))
                        assemblyEnum.Files.Enqueue(file);
                }
            }
            return assemblyEnum;
        }

        /// <summary>
        /// 0 with the next assembly, 1 at the end of the enumeration.
        /// </summary>
        public static int GetNextAssembly(IAssemblyEnum assemblyEnum, out IAssemblyName name)
        {
            CacheEnum cacheEnum = (CacheEnum)assemblyEnum;
            while (cacheEnum.Files.Count > 0)
            {
                string file = cacheEnum.Files.Dequeue();
                try
                {
                    name = new CacheName { Name = AssemblyName.GetAssemblyName(file) };
                    return 0;
                }
                catch (BadImageFormatException)
                {
                }
                catch (IOException)
                {
                }
            }
            name = null;
            return 1;
        }

        public static string GetName(IAssemblyName name)
        {
            return ((CacheName)name).Name.Name;
        }

        public static Version GetVersion(IAssemblyName name)
        {
            return ((CacheName)name).Name.Version;
        }

        public static CultureInfo GetCulture(IAssemblyName name)
        {
            return ((CacheName)name).Name.CultureInfo;
        }

        public static byte[] GetPublicKeyToken(IAssemblyName name)
        {
            return ((CacheName)name).Name.GetPublicKeyToken();
        }
    }
}
