/*
 * Declares a separate FileVisitorException subtype with no extra members, so catch blocks can
 * single it out. Each constructor passes its arguments straight to the base.
 */
namespace Studio.Data.Model.Exceptions.FileVisitor
{
    using System;
    using System.Runtime.Serialization;

    [Serializable]
    public class FileVisitorElementExistsException : FileVisitorException
    {
        #region Constructors

        public FileVisitorElementExistsException(String message, Exception ex) : base(message, ex)
        {

        }
        public FileVisitorElementExistsException(String message) : base(message)
        {

        }
        public FileVisitorElementExistsException() : base()
        {

        }
        /// <summary>
        /// The runtime calls this protected constructor when it rebuilds a serialized instance.
        /// </summary>
        protected FileVisitorElementExistsException(SerializationInfo info, StreamingContext context) : base(info, context)
        {

        }

        #endregion
    }
}
