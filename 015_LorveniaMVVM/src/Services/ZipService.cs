using System.IO;
using System.IO.Compression;
using Lorvenia.MVVM.Interface.Models;
using Lorvenia.MVVM.Interface.Services;

namespace Lorvenia.MVVM.Services
{
    /// <summary>
    /// Packs files into a zip archive (each under its optional name, else its own) and unpacks one.
    /// </summary>
    public class ZipService : IZipService
    {
        public void Compress(ZipServiceParameter parameter)
        {
            if (File.Exists(parameter.Output))
            {
                File.Delete(parameter.Output);
            }
            using (ZipArchive archive = ZipFile.Open(parameter.Output, ZipArchiveMode.Create))
            {
                foreach (ZipServiceFilename file in parameter.PathsInclude)
                {
                    archive.CreateEntryFromFile(file.Path, string.IsNullOrEmpty(file.OptionalZipName) ? Path.GetFileName(file.Path) : file.OptionalZipName);
                }
            }
        }

        public void Extract(string archiveFilePath, string directory)
        {
            Directory.CreateDirectory(directory);
            ZipFile.ExtractToDirectory(archiveFilePath, directory);
        }
    }
}
