using System;

namespace TORVATRA.Driver.Exceptions
{
    [Serializable]
    public class SourceDriverException : Exception
    {
        public SourceDriverException()
        {
        }

        public SourceDriverException(string message)
            : base(message)
        {
        }

        public SourceDriverException(string message, Exception innerException)
            : base(message, innerException)
        {
        }

        protected SourceDriverException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
        }
    }
}
