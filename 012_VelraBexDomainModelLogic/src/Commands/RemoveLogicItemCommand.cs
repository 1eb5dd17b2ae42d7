/*
 * Removes a plain logic item on Execute and re-adds it on UnExecute, either at its build index or
 * at the end. The logic script is not touched.
 */
using VelraBex.DomainModel.Logic.Abstract;
using VelraBex.DomainModel.Logic.Commands.Abstract;
using System.Collections.Generic;

namespace VelraBex.DomainModel.Logic.Commands
{
    public class RemoveLogicItemCommand<T> : OperationListCommand<T> where T : LogicItem
    {
        public RemoveLogicItemCommand(IList<T> items, T logicItem, LogicWorkspace logicWorkspace) : base(items, logicItem, logicWorkspace) { }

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
