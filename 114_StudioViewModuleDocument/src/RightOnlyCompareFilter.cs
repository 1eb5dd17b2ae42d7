/*
 * Selects compare entries present only in option B. Its Enabled state is read from the
 * SettingsCompareRaportFilterRightOnly setting when the filter is constructed, and IsApplicable
 * returns false whenever the filter is disabled. It reports itself as not exclusive.
 */
using Melrovex.Common;
using Studio.Settings.Properties;

namespace Studio.View.Module.Document
{
    class RightOnlyCompareFilter : ConfigurableFilter<CompareInfo>
    {
        public RightOnlyCompareFilter(string name, bool enabled)
        {
            base.Name = name;
            base.Enabled = Studio.Settings.Properties.Settings.Default.SettingsCompareRaportFilterRightOnly;
        }

        public override bool IsApplicable(CompareInfo element)
        {
            return (this.Enabled && element.IsOnlyOptionB);
        }

        public override bool IsExclusive
        {
            get
            {
                return false;
            }
        }
    }
}
