using Lorvenia.MVVM.Interface.Models;

namespace Lorvenia.MVVM.Interface.Services
{
    public interface IZipService
    {
        void Compress(ZipServiceParameter parameter);

        void Extract(string archiveFilePath, string directory);
    }
}
