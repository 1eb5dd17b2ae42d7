using Melrovex.AssemblyLoader.Interfaces;

namespace Melrovex.AssemblyLoader
{
    /// <summary>
    /// The application's one AssemblyLoaderService, reached statically by the main program.
    /// </summary>
    public static class AssemblyLoader
    {
        private static readonly AssemblyLoaderService mService = new AssemblyLoaderService();

        public static void AddPathProvider(IAssemblyPathProvider provider)
        {
            mService.AddPathProvider(provider);
        }
    }
}
