/*
 * Adds an input connection from OtherLogicItem to LogicItem on Execute and removes it on
 * UnExecute. The user-interaction flag is passed to the add call only. The base class then re-lays
 * out the gates after each step.
 */
using VelraBex.DomainModel.Logic.Abstract;
using VelraBex.DomainModel.Logic.Commands.Abstract;
using VelraBex.DomainModel.Logic.Enums;
using VelraBex.Infrastructure.Domain.Logic;

namespace VelraBex.DomainModel.Logic.Commands.Connections
{
    public class AddInputConnectionCommand<T, TC> : BaseConnectionCommand<T, TC> where T : LogicItem where TC : IConnection
    {
        public AddInputConnectionCommand(T logicItem, T otherLogicItem, bool isUserInteraction, CommandContext commandContext) : base(logicItem, otherLogicItem, isUserInteraction, commandContext)
        {
        }

        /// <summary>
        /// TC selects the connection type that LogicItem creates.
        /// </summary>
        public override void ExecuteCommand()
        {
            LogicItem.InternalAddInputConnection<TC>(OtherLogicItem, IsUserInteraction);
        }

        public override void UnExecuteCommand()
        {
            LogicItem.InternalRemoveInputConnection<TC>(OtherLogicItem);
        }

    }
}
