/*
 * Logic exception always tagged with CompilationError.JumpConnection, raised with a
 * caller-supplied message.
 */
using VelraBex.DomainModel.Logic.Enums;

namespace VelraBex.DomainModel.Logic.Exceptions
{
    public class SuggestIntermediateLogicGateException : LogicException
    {
        public SuggestIntermediateLogicGateException(string message) : base(message, CompilationError.JumpConnection)
        {
        }
    }
}
