using System;
using System.Runtime.Serialization;

namespace Lorvenia.SettingConverter.Rules
{
    /// <summary>
    /// An exception in a setting rule evaluation.
    /// </summary>
    [Serializable()]
    public class ExpressionException : Exception
    {
        /// <summary>
        /// Gets the type of the exception.
        /// </summary>
        public ExpressionExceptionType Type { get; }

        /// <summary>
        /// Initializes a new instance of the <see cref="ExpressionException"/> class.
        /// </summary>
        public ExpressionException()
        {
            // All constructors that take no type argument report the Unknown type.
            this.Type = ExpressionExceptionType.Unknown;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ExpressionException"/> class.
        /// </summary>
        /// <param name="message">The message.</param>
        public ExpressionException(string message) : base(message)
        {
            this.Type = ExpressionExceptionType.Unknown;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ExpressionException"/> class.
        /// </summary>
        /// <param name="message">The message.</param>
        /// <param name="innerException">The inner exception.</param>
        public ExpressionException(string message, Exception innerException) : base(message, innerException)
        {
            this.Type = ExpressionExceptionType.Unknown;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ExpressionException"/> class.
        /// </summary>
        /// <param name="info">The information.</param>
        /// <param name="context">The context.</param>
        protected ExpressionException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            // The type is not read back from the serialization info, so a deserialized exception
            // always reports Unknown.
            this.Type = ExpressionExceptionType.Unknown;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ExpressionException"/> class.
        /// </summary>
        /// <param name="type">The type.</param>
        /// <param name="message">The message.</param>
        public ExpressionException(ExpressionExceptionType type, string message) : base(message)
        {
            // This is the only constructor that sets a type other than Unknown.
            this.Type = type;
        }
    }
}
