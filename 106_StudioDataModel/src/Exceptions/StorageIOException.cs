/*
 * Signals a storage input or output failure; the type adds no state and forwards its message,
 * inner exception and serialization data to Exception.
 */
using System;

namespace Studio.Data.Model.Exceptions
{
    [Serializable]
    public class StorageIOException : Exception
    {
        public StorageIOException (string message, Exception ex)
            : base (message, ex)
        {
        }

        public StorageIOException (string message)
            : base (message)
        {
        }

        public StorageIOException ()
        {
        }

        protected StorageIOException (
          System.Runtime.Serialization.SerializationInfo info,
          System.Runtime.Serialization.StreamingContext context):
            base(info, context)
        {
        }
    }

}
