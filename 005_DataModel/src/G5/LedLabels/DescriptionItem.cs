/*
 * Wraps a Parameter as a label entry keyed by its ItemName, with a grid row and column and a label
 * type that subclasses override.
 */
namespace DataModel.G5.LedLabels
{
    public class DescriptionItem
    {
        public DescriptionItem(Parameter param)
        {
            Param = param;
        }

        public string Key => Param.ItemName;

        public Parameter Param { get; private set; }

        public int RowNumber { get; set; }
        public int ColumnNumber { get; set; }
        public virtual Enums.LabelType Type => Enums.LabelType.Description;
    }
}
