using System;

namespace TORVATRA.Driver.Exceptions
{
    [Serializable]
    public class IndexNotFoundException : Exception
    {
        public IndexNotFoundException()
        {
        }

        public IndexNotFoundException(string message)
            : base(message)
        {
        }

        public IndexNotFoundException(string message, Exception innerException)
            : base(message, innerException)
        {
        }

        protected IndexNotFoundException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
        }
    }
}
