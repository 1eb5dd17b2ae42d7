/*
 * A description item that reports its label type as FunctionBtn.
 */
namespace DataModel.G5.LedLabels
{
    public class FunctionBtnItem : DescriptionItem
    {
        public FunctionBtnItem(Parameter param) : base(param) { }
        public override Enums.LabelType Type => Enums.LabelType.FunctionBtn;
    }
}
