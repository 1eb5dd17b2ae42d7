using System;

namespace FennoZa.S1.Studio.DiagnosticTool.Information
{
    /// <summary>
    /// Signals that an information retrieval exception has occured.
    /// </summary>
    public class CollectingException : Exception
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="CollectingException"/> class fron
        /// another exception.
        /// </summary>
        /// <param name="e">Exception that represents the current error.</param>
        public CollectingException(Exception e)
            : base("Unable to retrieve information from the system.", e)
        {
        }
    }
}
