using System;

namespace TORVATRA.Driver.Exceptions
{
    [Serializable]
    public class NotEnoughSpaceException : Exception
    {
        public NotEnoughSpaceException()
        {
        }

        public NotEnoughSpaceException(string message)
            : base(message)
        {
        }

        public NotEnoughSpaceException(string message, Exception innerException)
            : base(message, innerException)
        {
        }

        protected NotEnoughSpaceException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
        }
    }
}
