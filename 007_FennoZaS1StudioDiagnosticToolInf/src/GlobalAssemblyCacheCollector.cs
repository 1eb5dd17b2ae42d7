/*
 * Lists the global assembly cache and queues one item per assembly: its simple name as title and
 * its full display name as message. OnCollect uses GetGACInfo, which scans the assembly folder
 * beside the system directory and reads metadata from each file. GetGACInfoAPI and GetAssemblyName
 * build a similar list through the assembly cache enumeration API instead. The file-based list is
 * sorted by full name before reporting.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.GAC;

namespace FennoZa.S1.Studio.DiagnosticTool.Information
{
    public class GlobalAssemblyCacheCollector : AbstractCollector
    {
        #region Public methods
        public GlobalAssemblyCacheCollector() : base("Global Assembly Cache Information")
        {
        }

        protected override void OnCollect()
        {
            // An assembly present in several versions or cultures yields several items with the
            // same title.
            foreach (AssemblyName assemblyName in GetGACInfo())
            {
                Report(assemblyName.Name, assemblyName.FullName);
            }
        }
        #endregion // Public Methods

        #region Private methods
        // Utility methods
        [Obsolete]
        static AssemblyName GetAssemblyName(IAssemblyName nameRef)
        {
            AssemblyName name = new AssemblyName();

            name.Name = AssemblyCache.GetName(nameRef);
            name.Version = AssemblyCache.GetVersion(nameRef);
            name.CultureInfo = AssemblyCache.GetCulture(nameRef);
            name.SetPublicKeyToken(AssemblyCache.GetPublicKeyToken(nameRef));

            return name;
        }

        // retrieve GAC entries using the Assembly Cache API
        [Obsolete]
        static List<AssemblyName> GetGACInfoAPI()
        {
            List<AssemblyName> assemblies = new List<AssemblyName>();
            IAssemblyName nameRef;
            IAssemblyEnum assemblyEnum = AssemblyCache.CreateGACEnum();
            int count = 0;

            // Enumeration goes on while the call returns zero and stops at the first non-zero
            // result.
            while (AssemblyCache.GetNextAssembly(assemblyEnum, out nameRef) == 0)
            {
                assemblies.Add(GetAssemblyName(nameRef));
                count++;
            }

            return assemblies;
        }
		
        // reconstruct GAC entries from the file system
        static List<AssemblyName> GetGACInfo()
        {
            List<AssemblyName> assemblies = new List<AssemblyName>();
            DirectoryInfo winSysDir = new DirectoryInfo(Environment.SystemDirectory);
            // For a system directory of C:\Windows\System32 this gives C:\Windows\assembly.
            DirectoryInfo assemblyDir =
                new DirectoryInfo(winSysDir.Parent.FullName + @"\assembly");
            // Takes every file in all subfolders, and non-assembly files are dropped by the
            // catches below. A failure here, such as a missing folder, is not caught locally and
            // reaches Collect, which wraps it in CollectingException.
            FileInfo[] files = assemblyDir.GetFiles("*.*",
                SearchOption.AllDirectories);
            int count = 0;

            foreach (FileInfo f in files)
            {
                try
                {
                    AssemblyName name = AssemblyName.GetAssemblyName(f.FullName);
                    assemblies.Add(name);
                    count++;
                }
                catch (FileNotFoundException)
                {
                    // might be a CodeBase dependency
                    continue;
                }
                catch (BadImageFormatException)
                {
                    // probably a native DLL
                    continue;
                }
                catch (FileLoadException)
                {
                    // file is inaccessible and locked by another process
                    continue;
                }
            }
            assemblies.Sort(CompareAssemblyByFullName);
            return assemblies;
        }

        // compares two assembly names using their fully qualified names
        private static int CompareAssemblyByFullName(AssemblyName x, AssemblyName y)
        {
            // A null sorts before any name and two nulls are equal. Otherwise the order follows
            // String.CompareTo on full names.
            if (x == null)
            {
                if (y == null)
                    return 0;
                return -1;
            }

            if (y == null)
                return 1;

            int ret = x.FullName.CompareTo(y.FullName);
            if (ret != 0)
                return ret;

            return x.FullName.CompareTo(y.FullName);
        }

        #endregion // Private methods
    }
}
