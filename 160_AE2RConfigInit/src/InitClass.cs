using System;
using System.IO;
using System.Reflection;

namespace AE2RConfig.Init
{
    /// <summary>
    /// Sets the search paths of the program's libraries to its install folder: managed assemblies
    /// through AssemblyResolve, native DLLs through the PATH of the process.
    /// </summary>
    public static class InitClass
    {
        private static string installPath;

        /// <summary>
        /// On failure, errorMessage names what could not be set up.
        /// </summary>
        public static bool Init(ref string errorMessage)
        {
            try
            {
                installPath = Path.GetDirectoryName(Assembly.GetEntryAssembly().Location);
                AppDomain.CurrentDomain.AssemblyResolve += OnAssemblyResolve;
                Environment.SetEnvironmentVariable("PATH", installPath + Path.PathSeparator + Environment.GetEnvironmentVariable("PATH"));
                return true;
            }
            catch (Exception)
            {
                errorMessage = "AE2RConfig.Init";
            }
            return false;
        }

        public static void UnInit()
        {
            AppDomain.CurrentDomain.AssemblyResolve -= OnAssemblyResolve;
        }

        private static Assembly OnAssemblyResolve(object sender, ResolveEventArgs args)
        {
            string path = Path.Combine(installPath, new AssemblyName(args.Name).Name + ".dll");
            return File.Exists(path) ? Assembly.LoadFrom(path) : null;
        }
    }
}
