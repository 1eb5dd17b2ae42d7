/*
 * Selects compare entries present only in option A. Its Enabled state is read from the
 * SettingsCompareRaportFilterLeftOnly setting when the filter is constructed, and IsApplicable
 * returns false whenever the filter is disabled. It reports itself as not exclusive.
 */
using Melrovex.Common;
using Studio.Settings.Properties;

namespace Studio.View.Module.Document
{
    class LeftOnlyCompareFilter : ConfigurableFilter<CompareInfo>
    {
        public LeftOnlyCompareFilter(string name, bool enabled)
        {
            base.Name = name;
            base.Enabled = Studio.Settings.Properties.Settings.Default.SettingsCompareRaportFilterLeftOnly;
        }

        public override bool IsApplicable(CompareInfo element)
        {
            return (this.Enabled && element.IsOnlyOptionA);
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
