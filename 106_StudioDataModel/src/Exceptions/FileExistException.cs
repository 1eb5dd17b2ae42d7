namespace Studio.Data.Model.Exceptions
{
    using System;

    /// <summary>
    ///	Thrown when a file already exists.
    /// </summary>
    [Serializable]
    public class FileExistException : Exception
    {
        #region Public Properties
        /// <summary>
        ///	Contains the file path.
        /// </summary>
        public string Path { get; private set; }
        #endregion
        #region Constructors
        /// <summary>
        /// No message is passed to the base exception, so the path is available only through the
        /// Path property.
        /// </summary>
        public FileExistException(string path)
        {
            Path = path;
        }
        #endregion
    }
}
