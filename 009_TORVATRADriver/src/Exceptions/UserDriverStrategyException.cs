using System;

namespace TORVATRA.Driver.Exceptions
{
    [Serializable]
    public class UserDriverStrategyException : Exception
    {
        public UserDriverStrategyException()
        {
        }

        public UserDriverStrategyException(string message)
            : base(message)
        {
        }

        public UserDriverStrategyException(string message, Exception innerException)
            : base(message, innerException)
        {
        }

        protected UserDriverStrategyException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
        }
    }
}
