/*
 * Declares an exception for the database adapter exceptions namespace. Each of its constructors
 * passes its arguments unchanged to DatabaseAdapterException, and the type adds no state or
 * behavior of its own.
 */
namespace Studio.Data.Model.Exceptions.DatabaseAdapter
{
    using System;
    using System.Runtime.Serialization;

    [Serializable]
    public class WrongFolderTypeException : DatabaseAdapterException
    {
        #region Constructors

        /// <summary>
        /// The overloads that take an IElement let the thrower attach the element involved to the
        /// message, and the base receives it as given.
        /// </summary>
        public WrongFolderTypeException(String message, IElement element) : base(message, element)
        {

        }
        public WrongFolderTypeException(String message, IElement element, Exception ex) : base(message, element, ex)
        {

        }
        public WrongFolderTypeException(String message, Exception ex) : base(message, ex)
        {

        }
        public WrongFolderTypeException(String message) : base(message)
        {

        }
        public WrongFolderTypeException() : base()
        {

        }
        /// <summary>
        /// The runtime uses this protected constructor when it rebuilds a serialized instance, so
        /// keep it if Serializable is to keep working.
        /// </summary>
        protected WrongFolderTypeException(SerializationInfo info, StreamingContext context) : base(info, context)
        {

        }

        #endregion
    }
}
