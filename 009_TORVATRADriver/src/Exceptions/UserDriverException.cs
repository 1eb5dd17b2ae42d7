using System;

namespace TORVATRA.Driver.Exceptions
{
    [Serializable]
    public class UserDriverException : Exception
    {
        public UserDriverException()
        {
        }

        public UserDriverException(string message)
            : base(message)
        {
        }

        public UserDriverException(string message, Exception innerException)
            : base(message, innerException)
        {
        }

        protected UserDriverException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
        }
    }
}
