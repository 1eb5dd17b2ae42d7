namespace TORVATRA.Driver.Common
{
    using System;
    using System.Runtime.Serialization;

    /// <summary>
    /// 	TORVATRABoxException
    /// 	
    /// 	Class to represent any error that can occur in the application.
    /// </summary>
    [Serializable]
    public class TORVATRABoxException : Exception
    {
        /// <summary>
        /// 	Default constructor.
        /// </summary>
        public TORVATRABoxException()
            : base()
        {
        }

        /// <summary>
        /// 	Creates the exception with a message.
        /// </summary>
        /// <param name="sMessage">Specific data about the error.</param>
        public TORVATRABoxException(String sMessage)
            : base(sMessage)
        {
        }

        /// <summary>
        /// 	Creates the exception with a message and the exception that caused it.
        /// </summary>
        /// <param name="sMessage">Specific data about the error.</param>
        /// <param name="innerException"></param>
        public TORVATRABoxException(String sMessage, Exception innerException)
            : base(sMessage, (innerException as Exception))
        {
        }

        /// <summary>
        /// 	Used to serialize.
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        protected TORVATRABoxException(SerializationInfo info, StreamingContext context)
            : base(info, context) { }
    }
}
