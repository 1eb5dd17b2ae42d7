/*
 * Result codes for compiling logic. OK is 0 and the members after it number upward in declaration
 * order, so inserting a member shifts the value of every later one.
 */
namespace VelraBex.DomainModel.Logic.Enums
{
    public enum CompilationError
    {
        OK = 0,
        UserCancelled,
        InternalError,
        LoopDetected,
        JumpConnection,
        InvalidConnection,
        MultiUseOfOutput,
        UncompilableLogic,
        TooBigMajorOrder,
        TooBigMinorOrder,
        FailedToEncode,
        DuplicatedElement,
        BuilderError,
        UnmappedElements,
        InvalidWorkspace,
        ConnectionExists,
        NotSupportedConnection,
        OnlyOneConnectionLogicOutput,
        InputSignalMaxCountReached,
        LogicOutputMaxCountReached,
        LogicGatesMemoryLimitReached
    }
}
