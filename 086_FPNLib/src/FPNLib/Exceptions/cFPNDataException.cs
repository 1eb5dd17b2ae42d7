/*
 * Four exception types that differ only by name, so callers can catch each failure category
 * separately; each passes just the message to Exception, with no inner exception.
 */
using System;

namespace FPNLib.Exceptions
{
    class cFPNDataException : Exception
    {
        public cFPNDataException(string errorMessage)
            : base(errorMessage)
        { }
    }

    class cFPNElementPathException : Exception
    {
        public cFPNElementPathException(string errorMessage)
            : base(errorMessage)
        { }
    }

    class cFPNMapException : Exception
    {
        public cFPNMapException(string errorMessage)
            : base(errorMessage)
        { }
    }

    class cFPNUnMapException : Exception
    {
        public cFPNUnMapException(string errorMessage)
            : base(errorMessage)
        { }
    }
}
