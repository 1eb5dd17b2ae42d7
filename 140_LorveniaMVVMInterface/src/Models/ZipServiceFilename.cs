namespace Lorvenia.MVVM.Interface.Models
{
    /// <summary>
    /// A file to put into an archive, under its own name or the optional one.
    /// </summary>
    public class ZipServiceFilename
    {
        public string Path { get; set; }

        public string OptionalZipName { get; set; }
    }
}
