/*
 * Adds an output connection from LogicItem to OtherLogicItem, and removes it on undo. After either
 * step, the connections of OtherLogicItem are refreshed when it is a LogicOutput. This private
 * refresh runs inside ExecuteCommand, so it comes before the base class's gate layout step.
 */
using VelraBex.DomainModel.Logic.Abstract;
using VelraBex.DomainModel.Logic.Commands.Abstract;
using VelraBex.DomainModel.Logic.Enums;
using VelraBex.Infrastructure.Domain.Logic;

namespace VelraBex.DomainModel.Logic.Commands.Connections
{
    public class AddOutputConnectionCommand<T, TC> : BaseConnectionCommand<T, TC> where T : LogicItem where TC : IConnection
    {
        public AddOutputConnectionCommand(T logicItem, T otherLogicItem, bool isUserInteraction, CommandContext commandContext) : base(logicItem, otherLogicItem, isUserInteraction, commandContext)
        {
        }

        public override void ExecuteCommand()
        {
            LogicItem.InternalAddOutputConnection<TC>(OtherLogicItem, IsUserInteraction);
            PostConnectionChangeOperation();
        }

        public override void UnExecuteCommand()
        {
            LogicItem.InternalRemoveOutputConnection<TC>(OtherLogicItem);
            PostConnectionChangeOperation();
        }

        /// <summary>
        /// This private method is separate from the base class's private method of the same name.
        /// The null-conditional skips any item that is not a LogicOutput.
        /// </summary>
        private void PostConnectionChangeOperation()
        {
            (OtherLogicItem as LogicOutput)?.UpdateConnections();
        }
    }
}
