/*
 * Base for commands that insert or remove LogicItem in a given list. After an insert, the item is
 * set up against the workspace.
 */
using VelraBex.DomainModel.Logic.Abstract;
using VelraBex.DomainModel.Logic.Commands.Abstract;
using System.Collections.Generic;

namespace VelraBex.DomainModel.Logic.Commands
{
    public abstract class OperationListCommand<T> : LogicCommand<T> where T : LogicItem
    {
        protected readonly LogicWorkspace LogicWorkspace;
        protected readonly IList<T> Items;

        protected OperationListCommand(IList<T> items, T logicItem, LogicWorkspace logicWorkspace) : base(logicItem)
        {
            Items = items;
            this.LogicWorkspace = logicWorkspace;
        }
        
        protected void Add()
        {
            // The item goes back to its ItemsBuildIndex when that index is not -1 and is less than
            // Count, otherwise it is appended. For example, index 2 with Count 5 inserts at 2,
            // while index 5 with Count 5 appends.
            if (LogicItem.ItemsBuildIndex != -1 && LogicItem.ItemsBuildIndex < Items.Count)
                Items.Insert(LogicItem.ItemsBuildIndex, LogicItem);
            else
            {
                Items.Add(LogicItem);
            }
            LogicItem.Setup(this.LogicWorkspace);
        }

        protected void Remove()
        {
            // Only the first equal entry is removed. Setup is not reversed here.
            Items.Remove(LogicItem);
        }

    }
}
