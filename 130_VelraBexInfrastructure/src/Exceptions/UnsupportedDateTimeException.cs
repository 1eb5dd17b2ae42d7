using System;

namespace VelraBex.Infrastructure.Exceptions
{
    public class UnsupportedDateTimeException : Exception
    {
        public UnsupportedDateTimeException(string message) : base(message)
        {
        }
    }
}
