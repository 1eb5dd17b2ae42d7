/*
 * Sets a named property and restores it on undo. The target is propertyObject when one is given,
 * otherwise the logic item. Values are read and written by name through the property extension
 * methods.
 */
using VelraBex.Common.Common.Extensions;
using VelraBex.DomainModel.Logic.Abstract;
using VelraBex.DomainModel.Logic.Commands.Abstract;

namespace VelraBex.DomainModel.Logic.Commands
{
    public class ChangePropertyCommand<T> : LogicCommand<T> where T : LogicItem
    {
        private readonly string propertyName;
        private readonly object newValue;
        private readonly object propertyObject;

        private readonly object oldValue;

        public ChangePropertyCommand(T logicItem, string propertyName, object newValue, object propertyObject = null) : base(logicItem)
        {
            this.propertyName = propertyName;
            this.newValue = newValue;
            this.propertyObject = propertyObject;
            // The old value is captured at construction, so the command must be built before the
            // property is changed. Otherwise undo would restore the new value.
            oldValue = propertyObject != null ? propertyObject.GetPropertyValue(propertyName) : logicItem.GetPropertyValue(propertyName);
        }

        public override void Execute()
        {
            // The same choice of target is made on every run. A non-null propertyObject always
            // takes precedence over LogicItem.
            if (propertyObject != null)
            {
                propertyObject.SetPropertyValue(propertyName, newValue);
                return;
            }
            LogicItem.SetPropertyValue(propertyName, newValue);
        }

        public override void UnExecute()
        {
            if (propertyObject != null)
            {
                propertyObject.SetPropertyValue(propertyName, oldValue);
                return;
            }
            LogicItem.SetPropertyValue(propertyName, oldValue);
        }

    }
}
