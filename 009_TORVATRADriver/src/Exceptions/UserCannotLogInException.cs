using System;

namespace TORVATRA.Driver.Exceptions
{
    [Serializable]
    public class UserCannotLogInException : Exception
    {
        public UserCannotLogInException()
        {
        }

        public UserCannotLogInException(string message)
            : base(message)
        {
        }

        public UserCannotLogInException(string message, Exception innerException)
            : base(message, innerException)
        {
        }

        protected UserCannotLogInException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
        }
    }
}
