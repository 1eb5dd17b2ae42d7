using System;

namespace TORVATRA.Driver.Exceptions
{
    [Serializable]
    public class SourceDriverStrategyException : Exception
    {
        public SourceDriverStrategyException()
        {
        }

        public SourceDriverStrategyException(string message)
            : base(message)
        {
        }

        public SourceDriverStrategyException(string message, Exception innerException)
            : base(message, innerException)
        {
        }

        protected SourceDriverStrategyException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
        }
    }
}
