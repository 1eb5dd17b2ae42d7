namespace VelraBex.Infrastructure.Services
{
    /// <summary>
    /// Packs and unpacks the logic workbench project archives.
    /// </summary>
    public interface IArchiveIsagrafCreator
    {
        bool Compress(string sourcePath, string destinationPath);
        void Decompress(string sourceFileName, string targetDirectory);
    }
}
