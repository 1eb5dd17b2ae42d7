using System;

namespace Studio.Security
{
    /// <summary>
    /// Raised by <see cref="FilePasswordProvider"/> when the password file cannot be read or written.
    /// </summary>
    public class FilePasswordProviderException : Exception
    {
        public FilePasswordProviderException(string message, Exception innerException)
            : base(message, innerException)
        {
        }
    }
}
