/*
 * Defines an exception family for database adapter failures: DatabaseAdapterException is the base
 * and carries the element the failure concerns, while AdapterNotContainsException and
 * DatabaseErrorException add no state and forward each constructor to it. A handler for the base
 * type catches both subtypes.
 */
using System;

namespace Studio.Data.Model.Exceptions.DatabaseAdapter
{
    [Serializable]
    public class AdapterNotContainsException : DatabaseAdapterException
    {
        public AdapterNotContainsException (string message, IElement element)
            : base (message, element)
        {
        }

        /// <summary>
        /// Passes both the element and the underlying cause up to the base, which stores the
        /// element and wraps the cause as the inner exception.
        /// </summary>
        public AdapterNotContainsException (string message, IElement element, Exception ex)
            : base (message, element, ex)
        {
        }

        public AdapterNotContainsException (string message, Exception ex)
            : base (message, ex)
        {
        }

        public AdapterNotContainsException (string message)
            : base (message)
        {
        }

        public AdapterNotContainsException ()
        {
        }

        protected AdapterNotContainsException (
          System.Runtime.Serialization.SerializationInfo info,
          System.Runtime.Serialization.StreamingContext context) :
            base(info, context)
        {
        }
    }

    /// <summary>
    /// Базовое исключение для адаптера бд
    /// </summary>
    [Serializable]
    public class DatabaseAdapterException : Exception
    {
        /// <summary>
        /// Set only by the constructors that take an element; every other constructor leaves it
        /// null.
        /// </summary>
        public IElement Element { get; private set; }

        public DatabaseAdapterException (string message, IElement element, Exception ex)
            : base (message, ex)
        {
            this.Element = element;
        }

        /// <summary>
        /// Chains with a null inner exception, so it behaves like the three-argument form without a
        /// cause.
        /// </summary>
        public DatabaseAdapterException (string message, IElement element) :
            this (message, element, null) { }

        public DatabaseAdapterException (string message, Exception ex)
            : base (message, ex)
        {
        }

        public DatabaseAdapterException (string message)
            : base (message)
        {
        }

        public DatabaseAdapterException ()
        {
        }

        /// <summary>
        /// Used by the runtime to deserialize instances of this [Serializable] type; both derived
        /// classes chain to it.
        /// </summary>
        protected DatabaseAdapterException (
          System.Runtime.Serialization.SerializationInfo info,
          System.Runtime.Serialization.StreamingContext context) :
            base(info, context)
        {
        }
    }

    /// <summary>
    /// Adds no members; handlers can tell it apart from AdapterNotContainsException by type, while
    /// a handler for the base catches both.
    /// </summary>
    [Serializable ()]
    public class DatabaseErrorException : DatabaseAdapterException
    {
        public DatabaseErrorException (string message, IElement element)
            : base (message, element)
        {
        }

        public DatabaseErrorException (string message, IElement element, Exception ex)
            : base (message, element, ex)
        {
        }

        public DatabaseErrorException (string message, Exception ex)
            : base (message, ex)
        {
        }

        public DatabaseErrorException (string message)
            : base (message)
        {
        }

        public DatabaseErrorException ()
        {
        }

        protected DatabaseErrorException (
          System.Runtime.Serialization.SerializationInfo info,
          System.Runtime.Serialization.StreamingContext context) :
            base(info, context)
        {
        }
    }

}
