namespace Lorvenia.MVVM.Interface.Services
{
    public interface IContentReaderService
    {
        string Key { get; set; }

        string ReadContent(string filePath);
    }
}
