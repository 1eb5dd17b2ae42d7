namespace Melrovex.AssemblyLoader.Interfaces
{
    /// <summary>
    /// Interface for implementing path providers that are used to resolve path of assemblies that need to be loaded.
    /// </summary>
    public interface IAssemblyPathProvider
    {
        /// <summary>
        /// Returns a file path for the given full module name, or null or empty when this provider
        /// cannot supply it.
        /// </summary>
        string ResolvePath(string assemblyName);
    }
}
