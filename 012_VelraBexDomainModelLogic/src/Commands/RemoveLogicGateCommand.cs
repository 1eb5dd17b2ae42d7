/*
 * Removes a gate on Execute and re-adds it on UnExecute. The logic script is kept in step through
 * the hiding methods.
 */
using VelraBex.DomainModel.Logic.Abstract.LogicGates;
using VelraBex.DomainModel.Logic.Commands.Abstract;
using System.Collections.Generic;

namespace VelraBex.DomainModel.Logic.Commands
{
    public class RemoveLogicGateCommand<T> : LogicGateOperationListCommand<T> where T : LogicGate
    {
        public RemoveLogicGateCommand(IList<T> items, T logicItem, LogicWorkspace logicWorkspace) : base(items, logicItem, logicWorkspace) { }

        public override void Execute()
        {
            Remove();
        }

        public override void UnExecute()
        {
            Add();
        }

    }
}
