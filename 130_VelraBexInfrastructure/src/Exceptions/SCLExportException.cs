using System;

namespace VelraBex.Infrastructure.Exceptions
{
    /// <summary>
    /// An SCL file cannot be written; the message is "KIND|details|...", for the GUI to format.
    /// </summary>
    public class SCLExportException : Exception
    {
        public SCLExportException(string message) : base(message)
        {
        }
    }
}
