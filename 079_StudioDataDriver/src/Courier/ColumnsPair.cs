/*
 * Pairs the reference and the target settings group that share a column number. They are stored in
 * the ElementsPair fields, so IsComplete reports which sides were found.
 */
namespace Studio.Data.Driver.Courier
{
    using Studio.Data.Driver.File;

    public class ColumnsPair : ElementsPair
    {
        public ASettingsGroup ReferenceColumn
        {
            get
            {
                return (ASettingsGroup) this.referenceElement;
            }
            set
            {
                this.referenceElement = value;
            }
        }

        public ASettingsGroup TargetColumn
        {
            get
            {
                return (ASettingsGroup) this.targetElement;
            }
            set
            {
                this.targetElement = value;
            }
        }
    }
}
