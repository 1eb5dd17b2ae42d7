/*
 * Declares a subtype of FileVisitorException that adds no state. Catch blocks can handle it
 * separately or through its base, and every constructor forwards its arguments to the base
 * unchanged.
 */
namespace Studio.Data.Model.Exceptions.FileVisitor
{
    using System;
    using System.Runtime.Serialization;

    [Serializable]
    public class FileVisitorArgumentException : FileVisitorException
    {
        #region Constructors

        public FileVisitorArgumentException(String message, Exception ex) : base(message, ex)
        {

        }
        public FileVisitorArgumentException(String message) : base(message)
        {

        }
        public FileVisitorArgumentException() : base()
        {

        }
        /// <summary>
        /// This is the deserialization constructor that Serializable relies on.
        /// </summary>
        protected FileVisitorArgumentException(SerializationInfo info, StreamingContext context) : base(info, context)
        {

        }

        #endregion
    }
}
