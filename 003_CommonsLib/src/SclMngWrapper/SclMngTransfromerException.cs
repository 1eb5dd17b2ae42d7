using System;

namespace CommonsLib.SclMngWrapper
{
    /// <summary>
    /// Thrown by <see cref="SclMngTransformer"/> when the SCL file itself cannot be transformed: the engine refused
    /// it (schema validation, an unknown or failing transformation). Failures while preparing the run surface as
    /// other exceptions.
    /// </summary>
    public class SclMngTransfromerException : Exception
    {
        public SclMngTransfromerException(string message)
            : base(message)
        {
        }
    }
}
