/*
 * Declares a LogicException subtype whose only constructor forwards its message and compilation
 * error unchanged to the base.
 */
namespace VelraBex.DomainModel.Logic.Exceptions
{
    public class WriteLogicException : LogicException
    {
        public WriteLogicException(string message, Enums.CompilationError compilationError)
            : base(message, compilationError)
        {
        }
    }
}
