using System;

namespace TORVATRA.Driver.Exceptions
{
    [Serializable]
    public class DataModelDriverException : Exception
    {
        public DataModelDriverException()
        {
        }

        public DataModelDriverException(string message)
            : base(message)
        {
        }

        public DataModelDriverException(string message, Exception innerException)
            : base(message, innerException)
        {
        }

        protected DataModelDriverException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
        }
    }
}
