/*
 * Exception types for repository failures: a base type carrying only a message, plus subclasses
 * for unauthorized, not found, forbidden and connection failures. Callers can catch the base type
 * to handle every case at once, or catch one subclass to handle just that case.
 */
using System;
namespace Studio.Data.Facade.SafeRepository
{
    public class SafeRepositoryException : Exception
    {
        public SafeRepositoryException(string message) : base(message)
        {
        }
    }

    public class SafeRepositoryUnauthorizedException : SafeRepositoryException
    {
        public SafeRepositoryUnauthorizedException(string message) : base(message)
        {
        }
    }

    public class SafeRepositoryNotFoundException : SafeRepositoryException
    {
        private string address;

        /// <summary>
        /// The not-found case also records the address that was requested, kept as given.
        /// </summary>
        public SafeRepositoryNotFoundException(string message, string address) : base(message)
        {
            this.address = address;
        }

        /// <summary>
        /// Read-only; the value is fixed when the exception is constructed.
        /// </summary>
        public string Address
        {
            get { return address; }
        }
    }

    public class SafeRepositoryForbiddenException : SafeRepositoryException
    {
        public SafeRepositoryForbiddenException(string message) : base(message)
        {
        }
    }

    public class SafeRepositoryConnectionException : SafeRepositoryException
    {
        public SafeRepositoryConnectionException(string message) : base(message)
        {
        }
    }
}
