/*
 * List add and remove for gates that also keep the logic script in step. The script is updated
 * after each list change.
 */
using System.Collections.Generic;
using VelraBex.DomainModel.Logic.Abstract.LogicGates;
using VelraBex.DomainModel.Logic.Abstract;

namespace VelraBex.DomainModel.Logic.Commands.Abstract
{
    public abstract class LogicGateOperationListCommand<T> : OperationListCommand<T> where T : LogicGate
    {
        protected LogicGateOperationListCommand(IList<T> items, T logicItem, LogicWorkspace logicWorkspace) : base(items, logicItem, logicWorkspace) { }

        /// <summary>
        /// The method hides the base Add rather than overriding it. Only calls made through this
        /// type or its subclasses reach the script update.
        /// </summary>
        public new void Add()
        {
            base.Add();
            LogicItem.AddLogicGateIntoLogicScript();
        }

        public new void Remove()
        {
            base.Remove();
            LogicItem.RemoveFromLogicScript();
        }
    }
}
