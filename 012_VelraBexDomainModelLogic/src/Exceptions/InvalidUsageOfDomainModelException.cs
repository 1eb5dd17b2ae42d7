/*
 * Exception for misuse of the domain model, always tagged with CompilationError.InvalidConnection.
 */
using VelraBex.DomainModel.Logic.Enums;

namespace VelraBex.DomainModel.Logic.Exceptions
{
    public class InvalidUsageOfDomainModelException : LogicException
    {
        public InvalidUsageOfDomainModelException(string message) : base(message, CompilationError.InvalidConnection)
        {
        }
    }
}
