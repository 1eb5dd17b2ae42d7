/*
 * Adds a plain logic item to the list on Execute and removes it on UnExecute. Unlike the gate
 * variant, it does not touch the logic script.
 */
using VelraBex.DomainModel.Logic.Abstract;
using VelraBex.DomainModel.Logic.Commands.Abstract;
using System.Collections.Generic;

namespace VelraBex.DomainModel.Logic.Commands
{
    public class AddLogicItemCommand<T> : OperationListCommand<T> where T : LogicItem
    {
        public AddLogicItemCommand(IList<T> items, T logicItem, LogicWorkspace logicWorkspace) : base(items, logicItem, logicWorkspace) { }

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
