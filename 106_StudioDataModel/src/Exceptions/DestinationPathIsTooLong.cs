/*
 * Signals a destination path that is too long; the type adds no members and only forwards message,
 * inner exception and serialization data to Exception.
 */
using System;

namespace Studio.Data.Model.Exceptions
{
    public class DestinationPathIsTooLong : Exception
    {
        public DestinationPathIsTooLong (string message, Exception ex)
            : base (message, ex)
        {
        }

        public DestinationPathIsTooLong (string message)
            : base (message)
        {
        }

        public DestinationPathIsTooLong ()
        {
        }

        protected DestinationPathIsTooLong (
          System.Runtime.Serialization.SerializationInfo info,
          System.Runtime.Serialization.StreamingContext context) :
            base(info, context)
        {
        }
    }
}
