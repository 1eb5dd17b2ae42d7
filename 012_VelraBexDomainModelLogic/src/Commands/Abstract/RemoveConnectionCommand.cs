/*
 * Removes an existing connection instance. It always counts as user interaction and takes the
 * workspace's current CommandContext. Execute drops the connection from the script and then
 * detaches it from the two items. UnExecute re-adds the same instance to the script and then
 * reattaches it.
 */
using VelraBex.DomainModel.Logic.Abstract;
using VelraBex.Infrastructure.Domain.Logic;

namespace VelraBex.DomainModel.Logic.Commands.Abstract
{
    public abstract class RemoveConnectionCommand<T, TC> : BaseConnectionCommand<T, TC> where T : LogicItem where TC : IConnection
    {
        protected readonly IConnection connection;
        private readonly LogicWorkspace logicWorkspace;

        protected RemoveConnectionCommand(T logicItem, T otherLogicItem, IConnection connection, LogicWorkspace logicWorkspace) : base(logicItem, otherLogicItem, true, logicWorkspace.CommandContext)
        {
            this.connection = connection;
            this.logicWorkspace = logicWorkspace;
        }

        public override void ExecuteCommand()
        {
            LogicScriptConnectionManager.RemoveConnection(logicWorkspace.LogicScript, connection);
            DetachItemConnections();
        }

        public override void UnExecuteCommand()
        {
            LogicScriptConnectionManager.AddConnection(logicWorkspace.LogicScript, connection);
            AttachItemConnections();
        }

        /// <summary>
        /// Subclasses decide which item's Inputs or Outputs list holds each side of the connection.
        /// </summary>
        protected abstract void AttachItemConnections();
        protected abstract void DetachItemConnections();

    }
}
