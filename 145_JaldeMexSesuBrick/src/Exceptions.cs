using System;

namespace JaldeMex.SesuBrick
{
    /// <summary>
    /// The update server does not know the product code asked for.
    /// </summary>
    public class InvalidProductCodeException : Exception
    {
        public InvalidProductCodeException(string message, Exception innerException = null) : base(message, innerException) { }
    }

    /// <summary>
    /// The update server does not know the product version asked for.
    /// </summary>
    public class InvalidProductVersionException : Exception
    {
        public InvalidProductVersionException(string message, Exception innerException = null) : base(message, innerException) { }
    }

    /// <summary>
    /// The update server could not be reached.
    /// </summary>
    public class NoConnectionException : Exception
    {
        public NoConnectionException(string message, Exception innerException = null) : base(message, innerException) { }
    }

    /// <summary>
    /// The server answered, but the address is not an update server.
    /// </summary>
    public class WrongServerUrlException : Exception
    {
        public WrongServerUrlException(string message, Exception innerException = null) : base(message, innerException) { }
    }

    /// <summary>
    /// Any other failure of an update server request.
    /// </summary>
    public class UnknownSesuException : Exception
    {
        public UnknownSesuException(string message, Exception innerException = null) : base(message, innerException) { }
    }
}
