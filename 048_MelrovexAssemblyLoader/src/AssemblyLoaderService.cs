/*
 * Loads assemblies into the current application domain from a file or a folder. It also resolves
 * assemblies the runtime cannot find by asking the registered path providers for a file path, in
 * the order they were added. Every load, whether explicit or through resolution, raises
 * AssemblyLoaded.
 */
using Melrovex.AssemblyLoader.Interfaces;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;

namespace Melrovex.AssemblyLoader
{
    public class AssemblyLoaderService : IAssemblyLoaderService
    {
        private List<IAssemblyPathProvider> providers = new List<IAssemblyPathProvider>();
        public AssemblyLoaderService()
        {
            // Subscribing at construction makes provider resolution apply to the whole domain from
            // the start; until a provider is added, the handler returns null and resolution fails
            // as usual.
            AppDomain.CurrentDomain.AssemblyResolve += CurrentDomain_AssemblyResolve;
        }

        
        public event EventHandler<LoadedAssemblyEventArgs> AssemblyLoaded;
        

        private Assembly CurrentDomain_AssemblyResolve(object sender, ResolveEventArgs args)
        {
            string path = null;
            foreach (IAssemblyPathProvider provider in providers)
            {
                // The first provider returning a non-empty path wins and later providers are not
                // asked; exceptions from LoadFrom are not caught here.
                if (!string.IsNullOrEmpty(path = provider.ResolvePath(args.Name)))
                {
                    Assembly loadedAssembly = null;
                    loadedAssembly = Assembly.LoadFrom(path);
                    if (AssemblyLoaded != null)
                    {
                        AssemblyLoaded.Invoke(this, new LoadedAssemblyEventArgs(loadedAssembly));
                    }
                    return loadedAssembly;
                }
            }
            return null;
        }

        public void LoadFromDir(string pathToDir)
        {
            // A missing folder is ignored; top-level .dll files load before .exe files, and any
            // failing load throws out of the loop.
            if (Directory.Exists(pathToDir))
            {
                string[] dllFiles = Directory.GetFiles(pathToDir, "*.dll");                
                foreach (var file in dllFiles)
                {
                    Load(file);
                }
                
                string[] exeFiles = Directory.GetFiles(pathToDir, "*.exe");

                foreach (var file in exeFiles)
                {
                    Load(file);
                }                
            }
        }

        public void Load(string assemblyPath)
        {
            try
            {
                Assembly assembly = Assembly.LoadFrom(assemblyPath);                
                if (AssemblyLoaded != null)
                {
                    AssemblyLoaded.Invoke(this, new LoadedAssemblyEventArgs(assembly));
                }
            }
            catch (Exception)
            {

                throw;
            }
        }

        public void AddPathProvider(IAssemblyPathProvider provider)
        {
            // An equal provider is added only once, so the query order is set by its first
            // addition.
            if (!providers.Contains(provider))
            {
                providers.Add(provider);
            }
        }
    }
}
