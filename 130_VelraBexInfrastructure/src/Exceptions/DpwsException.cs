using System;

namespace VelraBex.Infrastructure.Exceptions
{
    public class DpwsException : Exception
    {
        public DpwsException(string message) : base(message)
        {
        }
    }
}
