/*
 * Carries the assembly that was just loaded to AssemblyLoaded handlers; the value is set once at
 * construction and is read-only.
 */
using System;
using System.Reflection;

namespace Melrovex.AssemblyLoader
{
    public class LoadedAssemblyEventArgs : EventArgs
    {
        private Assembly mAssembly;

        public Assembly Assembly
        {
            get { return mAssembly; }
        }

        public LoadedAssemblyEventArgs(Assembly assembly)
        {
            mAssembly = assembly;
        }
    }
}
