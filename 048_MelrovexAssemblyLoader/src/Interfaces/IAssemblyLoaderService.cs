/*
 * Contract for loading assemblies from files or folders, registering path providers, and reporting
 * each loaded assembly through an event.
 */
using System;

namespace Melrovex.AssemblyLoader.Interfaces
{
    public interface IAssemblyLoaderService
    {
        void LoadFromDir(string pathToDir);

        void AddPathProvider(IAssemblyPathProvider provider);        

        void Load(string assemblyPath);

        event EventHandler<LoadedAssemblyEventArgs> AssemblyLoaded;
    }
}
