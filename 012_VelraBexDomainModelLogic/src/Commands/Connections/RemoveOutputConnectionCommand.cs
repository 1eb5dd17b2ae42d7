/*
 * Mirror of the input removal. Here LogicItem holds the connection in Outputs and OtherLogicItem
 * in Inputs. Attach adds back the stored instance.
 */
using VelraBex.DomainModel.Logic.Abstract;
using VelraBex.DomainModel.Logic.Commands.Abstract;
using VelraBex.Infrastructure.Domain.Logic;
using System.Linq;

namespace VelraBex.DomainModel.Logic.Commands.Connections
{
    public class RemoveOutputConnectionCommand<T, TC> : RemoveConnectionCommand<T, TC> where T : LogicItem where TC : IConnection
    {
        public RemoveOutputConnectionCommand(T logicItem, T otherLogicItem, IConnection connection, LogicWorkspace logicWorkspace) : base(logicItem, otherLogicItem, connection, logicWorkspace)
        {
        }

        protected override void AttachItemConnections()
        {
            LogicItem.Outputs.Add(connection);
            OtherLogicItem.Inputs.Add(connection);
        }

        protected override void DetachItemConnections()
        {
            // The first entry with the same In and Out ends is removed, even if it is a different
            // connection object.
            LogicItem.Outputs.Remove(LogicItem.Outputs.FirstOrDefault(x => x.In == connection.In && x.Out == connection.Out));
            OtherLogicItem.Inputs.Remove(OtherLogicItem.Inputs.FirstOrDefault(x => x.In == connection.In && x.Out == connection.Out));
        }

    }
}
