using System;

namespace TORVATRA.Driver.Exceptions
{
    [Serializable]
    public class FileIndexerException : Exception
    {
        public FileIndexerException()
        {
        }

        public FileIndexerException(string message)
            : base(message)
        {
        }

        public FileIndexerException(string message, Exception innerException)
            : base(message, innerException)
        {
        }

        protected FileIndexerException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
        }
    }
}
