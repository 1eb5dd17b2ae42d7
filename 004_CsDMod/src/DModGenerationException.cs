/*
 * Declares an exception type with no members of its own; its constructors pass any message and
 * inner exception straight to Exception.
 */
using System;

namespace CsDMod
{
    public class DModGenerationException : Exception
    {
        public DModGenerationException()
        {
        }

        public DModGenerationException(string message)
            : base(message)
        {
        }

        public DModGenerationException(string message, Exception inner)
            : base(message, inner)
        {
        }
    }
}
