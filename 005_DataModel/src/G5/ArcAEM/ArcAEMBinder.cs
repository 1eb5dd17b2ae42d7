using System.Collections.ObjectModel;

namespace DataModel.G5.ArcAEM
{
    /// <summary>
    /// Binds one field of one unit of an arc AEM table (a collection of unit maps, kept as the
    /// parameter's values) for reading and writing.
    /// </summary>
    public class ArcAEMBinder
    {
        private readonly ObservableCollection<ArcAEMUnitMap> units;
        private readonly int index;
        private readonly ArcAEMConfiFieldIndex field;

        public ArcAEMBinder(ref ObservableCollection<ArcAEMUnitMap> units, Parameter parameter, int index, ArcAEMConfiFieldIndex field, Parameter[] optionItems)
        {
            this.units = units;
            this.index = index;
            this.field = field;
            Parameter = parameter;
            OptionItems = optionItems;
        }

        public Parameter Parameter { get; }

        /// <summary>
        /// The option lists of the table's choice fields.
        /// </summary>
        public Parameter[] OptionItems { get; }

        /// <summary>
        /// The field's text in the unit; null when there is no such unit.
        /// </summary>
        public string GetFieldMappedValue(bool isUserValue)
        {
            return units != null && index < units.Count ? units[index].GetFieldValue(field) : null;
        }

        public void SetFieldMappedValue(bool isUserValue, string value)
        {
            if (units != null && index < units.Count)
            {
                units[index] = units[index].SetFieldValue(value, field);
            }
        }
    }
}
