/*
 * Declares the common base of both FileVisitor exceptions shown here, derived directly from
 * System.Exception. Catching it handles either subtype.
 */
namespace Studio.Data.Model.Exceptions.FileVisitor
{
    using System;
    using System.Runtime.Serialization;

    [Serializable]
    public class FileVisitorException : Exception
    {
        #region Constructors

        /// <summary>
        /// The original cause stays available through InnerException.
        /// </summary>
        public FileVisitorException(String message, Exception ex) : base(message, ex)
        {

        }
        public FileVisitorException(String message) : base(message)
        {

        }
        public FileVisitorException() : base()
        {

        }
        protected FileVisitorException(SerializationInfo info, StreamingContext context) : base(info, context)
        {

        }

        #endregion
    }
}
