namespace Studio.Data.Library
{
    /// <summary>
    /// Proxy for a single file element. It reports the file's state on disk and the protocol type
    /// from IProtocolType.
    /// </summary>
    public interface IFileProxy : IElementProxy<Model.Configuration.DataFile>, IElementProxy, Studio.Data.Model.IProtocolType
    {
        /// <summary>
        /// gets if the file exist on disk
        /// </summary>
        bool FileExistOnDisk { get; }

        /// <summary>
        /// determines if the file is read only
        /// </summary>
        bool FileIsReadOnly { get; }

        /// <summary>
        /// determines if the file is hidden or not
        /// </summary>
        bool FileIsHidden { get; }

        /// <summary>
        /// The full path of the file on disk.
        /// </summary>
        string Path { get; }

        /// <summary>
        /// returns the extensions supported by the file
        /// </summary>
        string[] Filter { get; }

        /// <summary>
        /// determines if the file is a temporary file created by Studio
        /// </summary>
        bool FileIsTemporary { get; set; }
    }
}
