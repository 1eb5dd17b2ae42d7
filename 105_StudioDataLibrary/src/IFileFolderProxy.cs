namespace Studio.Data.Library
{
    /// <summary>
    /// Proxy for a file folder element, covering its files, validation state and the operations it
    /// supports.
    /// </summary>
    public interface IFileFolderProxy : IElementProxy<Model.Configuration.DataFileFolder>, IElementProxy
    {
        /// <summary>
        /// Gets the number of files inside this element.
        /// </summary>
        int FilesCount { get; }

        /// <summary>
        /// Gets a string representation of the extensions for this element.
        /// </summary>
        string Extensions { get; }

        /// <summary>
        /// Gets the fullpath of this element.
        /// </summary>
        string Path { get; }

        /// <summary>
        /// Returns the next syncable file name store by this element.
        /// </summary>
        /// <returns>The file path.</returns>
        string GetNextFileName();

        /// <summary>
        /// IsSupported, IsInitialized and IsValidated can all be set by callers. The proxy does not
        /// work them out itself.
        /// </summary>
        bool IsSupported { get; set; }

        /// <summary>
        /// gets if this element was used at least one time
        /// </summary>
        bool IsInitialized { get; set; }

        /// <summary>
        /// gets if the files of this element was validated.
        /// Not lazy validation because the case when of S30 is more complex...
        /// </summary>
        bool IsValidated { get; set; }

        /// <summary>
        /// The value is expected to be a FileFolderOperationEnum value cast to int.
        /// </summary>
        bool IsOperationSupported(int operation);

        /// <summary>
        /// Validates every file pointed by this element and displays a message to the user if needed.
        /// </summary>
        void Validate();
    }
}
