using System;

namespace VelraBex.Infrastructure.Exceptions
{
    /// <summary>
    /// A setting file or template that does not follow the VF2 layout.
    /// </summary>
    public class InvalidVF2TemplateException : Exception
    {
        public InvalidVF2TemplateException(string message) : base(message)
        {
        }
    }
}
