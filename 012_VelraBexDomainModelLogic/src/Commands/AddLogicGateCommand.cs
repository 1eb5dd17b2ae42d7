/*
 * Adds a gate on Execute and removes it on UnExecute. Both calls go through the hiding methods, so
 * the logic script is updated along with the list.
 */
using System.Collections.Generic;
using VelraBex.DomainModel.Logic.Abstract.LogicGates;
using VelraBex.DomainModel.Logic.Commands.Abstract;

namespace VelraBex.DomainModel.Logic.Commands
{
    public class AddLogicGateCommand<T> : LogicGateOperationListCommand<T> where T : LogicGate
    {
        public AddLogicGateCommand(IList<T> items, T logicItem, LogicWorkspace logicWorkspace) : base(items, logicItem, logicWorkspace) { }

        public override void Execute()
        {
            Add();
        }

        public override void UnExecute()
        {
            Remove();
        }

    }
}
