/*
 * Maps a FunctionBlock's LogicGateType to a new concrete LogicGate built from that block, and
 * WorkspaceBuilder calls it once per function block. Most types map to the gate class of the same
 * name. The types that are not handled throw NotSupportedException.
 */
using System;
using DataModel.Logic;
using VelraBex.DomainModel.Logic.Abstract.LogicGates;
using VelraBex.DomainModel.Logic.ConcreteLogicGates;
using VelraBex.Infrastructure.Enums.Logic;

namespace VelraBex.DomainModel.Logic.Factories
{
    public static class LogicGateFactory
    {
        public static LogicGate CreateLogicGate(FunctionBlock functionBlock)
        {
            switch (functionBlock.Type)
            {
                case LogicGateType.And:
                    return new AndLogicGate(functionBlock);
                case LogicGateType.Or:
                    return new OrLogicGate(functionBlock);
                case LogicGateType.Rs:
                    return new RsLogicGate(functionBlock);
                case LogicGateType.Ct:
                    return new CtLogicGate(functionBlock);
                case LogicGateType.Rsdl:
					return new RsdlLogicGate(functionBlock);
                case LogicGateType.Xor:
                    return new XorLogicGate(functionBlock);
                case LogicGateType.OrAnd:
                    return new OrAndLogicGate(functionBlock);
                case LogicGateType.AndOr:
					return new AndOrLogicGate(functionBlock);
                case LogicGateType.Invand:
                    return new InvandLogicGate(functionBlock);
                case LogicGateType.Invor:
                    return new InvorLogicGate(functionBlock);
                // Ear blocks are built as a plain AndLogicGate; no separate gate class is used for
                // them.
                case LogicGateType.Ear:
                    return new AndLogicGate(functionBlock);
                // Ba, like any type not listed, throws NotSupportedException with no message, and
                // WorkspaceBuilder.BuildWorkspace does not catch it.
                case LogicGateType.Ba:
                    throw new NotSupportedException();
                default:
                    throw new NotSupportedException();
            }
        }
    }
}
