/*
 * A description item for an LED, carrying its colour and LED text.
 */
namespace DataModel.G5.LedLabels
{
    public class LedLabelItem : DescriptionItem
    {
        public LedLabelItem(Parameter param, Enums.LedColor ledType, string ledDesc) : base(param)
        {
            // An unset colour (None, value 0) defaults to Green.
            Led = (byte)ledType == 0 ? Enums.LedColor.Green : ledType;
            LedDesc = ledDesc;
        }

        public Enums.LedColor Led { get; private set; }

        public string LedDesc { get; private set; }
        public override Enums.LabelType Type => Enums.LabelType.Led;
    }
}
