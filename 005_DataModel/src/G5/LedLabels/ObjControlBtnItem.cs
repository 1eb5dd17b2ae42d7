using static DataModel.G5.LedLabels.Enums;

namespace DataModel.G5.LedLabels
{
    /// <summary>
    /// Holds data for control buttons.
    /// </summary>
    public class ObjControlBtnItem: DescriptionItem
    {
        public ObjControlBtnItem(Parameter param) : base(param)
        {
        }

        /// <summary>
        /// Control button labels always report the Obj label type.
        /// </summary>
        public override LabelType Type => LabelType.Obj;
    }
}
