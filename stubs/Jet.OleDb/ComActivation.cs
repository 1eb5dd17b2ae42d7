// Stand-in for COM activation on Windows (Type.GetTypeFromProgID and Marshal.ReleaseComObject of a
// created object), which Mono lacks ("Unmanaged activation is not supported"): a ProgID names the
// class of the program whose ProgId attribute or full name it is, so the stand-ins of COM classes
// plug in. The callers call it, or alias Type/Marshal to it in their project files (044, 094).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;

namespace Jet.OleDb
{
    public static class ComActivation
    {
        /// <summary>The class registered under the ProgID among the loaded assemblies, then those of the
        /// program's folder (where the registered COM servers of the install lie), else null.</summary>
        public static Type GetTypeFromProgID(string progID)
        {
            return Find(progID, AppDomain.CurrentDomain.GetAssemblies())
                ?? Find(progID, Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll").Select(file =>
                   {
                       try { return Assembly.LoadFrom(file); }
                       catch (Exception) { return null; }
                   }).Where(assembly => assembly != null));
        }

        private static Type Find(string progID, IEnumerable<Assembly> assemblies)
        {
            foreach (Assembly assembly in assemblies)
            {
                Type[] types;
                try
                {
                    types = assembly.IsDynamic ? Type.EmptyTypes : assembly.GetExportedTypes();
                }
                catch (Exception)
                {
                    continue;
                }
                foreach (Type type in types)
                {
                    ProgIdAttribute attribute = type.GetCustomAttribute<ProgIdAttribute>();
                    if (type.FullName == progID || (attribute != null && attribute.Value == progID))
                    {
                        return type;
                    }
                }
            }
            return null;
        }

        /// <summary>Lets go of a created object: nothing else holds it, so its count is 0.</summary>
        public static int ReleaseComObject(object o)
        {
            return 0;
        }
    }
}
