/*
 * Base exception for logic model failures, pairing the message with a CompilationError code that
 * is fixed at construction and exposed read-only.
 */
using System;
using VelraBex.DomainModel.Logic.Enums;

namespace VelraBex.DomainModel.Logic.Exceptions
{
    public class LogicException : Exception
    {
        public CompilationError CompilationError { get; }

        public LogicException(string message, CompilationError compilationError) : base(message)
        {
            CompilationError = compilationError;
        }
    }
}
