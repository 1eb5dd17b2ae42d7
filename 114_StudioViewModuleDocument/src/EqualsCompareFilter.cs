/*
 * Selects compare entries that are equal, meaning they are not conflicts and are not present only
 * in option A or only in option B. Enabled comes from the SettingsCompareRaportFilterEqual
 * setting, and IsApplicable returns false when the filter is disabled.
 */
using Melrovex.Common;
using Studio.Settings.Properties;

namespace Studio.View.Module.Document
{
    class EqualsCompareFilter : ConfigurableFilter<CompareInfo>
    {
        public EqualsCompareFilter(string name, bool enabled)
        {
            base.Name = name;
            base.Enabled = Studio.Settings.Properties.Settings.Default.SettingsCompareRaportFilterEqual;
        }

        public override bool IsApplicable(CompareInfo element)
        {
            return (this.Enabled && (element.IsConflict == false && element.IsOnlyOptionA == false && element.IsOnlyOptionB == false));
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
