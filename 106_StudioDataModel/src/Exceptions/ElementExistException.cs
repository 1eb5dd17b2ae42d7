/*
 * Signals that an element already exists; the type adds no state and forwards its message, inner
 * exception and serialization data to Exception.
 */
using System;

namespace Studio.Data.Model.Exceptions
{
    [Serializable]
    public class ElementExistException : Exception
    {
        public ElementExistException (string message, Exception ex)
            : base (message, ex)
        {
        }

        public ElementExistException (string message)
            : base (message)
        {
        }

        public ElementExistException ()
        {
        }

        protected ElementExistException (
          System.Runtime.Serialization.SerializationInfo info,
          System.Runtime.Serialization.StreamingContext context) :
            base(info, context)
        {
        }
    }
}
