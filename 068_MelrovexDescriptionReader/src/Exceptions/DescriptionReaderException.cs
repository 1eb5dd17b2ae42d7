/*
 * Exception type for this reader, carrying a message and optionally an inner exception, and marked
 * serializable for runtime serialization.
 */
using System;

namespace Melrovex.DescriptionReader.Exceptions
{
    [Serializable]
    public class DescriptionReaderException : Exception
    {
        public DescriptionReaderException(string message)
            : base(message)
        {

        }
        public DescriptionReaderException(string message, Exception inner)
            : base(message, inner)
        {

        }

        public DescriptionReaderException()
        {

        }
    }
}
