/*
 * Undo-redo for removing an input connection. LogicItem holds the connection in Inputs and
 * OtherLogicItem in Outputs. Attach adds back the stored instance.
 */
using System.Linq;
using VelraBex.DomainModel.Logic.Abstract;
using VelraBex.DomainModel.Logic.Commands.Abstract;
using VelraBex.Infrastructure.Domain.Logic;

namespace VelraBex.DomainModel.Logic.Commands.Connections
{
    public class RemoveInputConnectionCommand<T, TC> : RemoveConnectionCommand<T, TC> where T : LogicItem where TC : IConnection
    {
        public RemoveInputConnectionCommand(T logicItem, T otherLogicItem, IConnection connection, LogicWorkspace logicWorkspace) : base(logicItem, otherLogicItem, connection, logicWorkspace)
        {
        }

        protected override void AttachItemConnections()
        {
            LogicItem.Inputs.Add(connection);
            OtherLogicItem.Outputs.Add(connection);
        }

        protected override void DetachItemConnections()
        {
            // Detach matches by the In and Out endpoints, not by instance, and removes only the
            // first match from each list.
            LogicItem.Inputs.Remove(LogicItem.Inputs.FirstOrDefault(x => x.In == connection.In && x.Out == connection.Out));
            OtherLogicItem.Outputs.Remove(OtherLogicItem.Outputs.FirstOrDefault(x => x.In == connection.In && x.Out == connection.Out));
        }
    }
}
