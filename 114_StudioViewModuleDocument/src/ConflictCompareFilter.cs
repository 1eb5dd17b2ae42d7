/*
 * Selects compare entries that are conflicts. Its Enabled state is read from the
 * SettingsCompareRaportFilterNotEqual setting when the filter is constructed, and IsApplicable
 * returns false whenever the filter is disabled. It reports itself as not exclusive.
 */
using Melrovex.Common;
using Studio.Settings.Properties;

namespace Studio.View.Module.Document
{
    class ConflictCompareFilter : ConfigurableFilter<CompareInfo>
    {
        public ConflictCompareFilter(string name, bool enabled)
        {
            base.Name = name;
            base.Enabled = Studio.Settings.Properties.Settings.Default.SettingsCompareRaportFilterNotEqual;
        }

        public override bool IsApplicable(CompareInfo element)
        {
            return (this.Enabled && element.IsConflict);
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
