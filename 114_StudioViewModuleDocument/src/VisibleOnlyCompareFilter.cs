using Melrovex.Common;
using Studio.Settings.Properties;

namespace Studio.View.Module.Document
{
    // this haven't anything at all to do with the Enabled settings as it does not provide Equals, Conflict ... options while the filters do.
    // VisibleOnly cannot therefore be configurable, that's why it was passed as a simple bool
    class VisibleOnlyCompareFilter : ConfigurableFilter<CompareInfo>
    {
        public VisibleOnlyCompareFilter(string name, bool enabled)
        {
            base.Name = name;
            // Unlike the other compare filters, Enabled comes straight from the argument.
            base.Enabled = enabled;
        }

        public override bool IsApplicable(CompareInfo element)
        {
            return (this.Enabled && element.IsVisible);
        }

        public override bool IsExclusive
        {
            get
            {
                // The only compare filter here reporting itself exclusive; the others return
                // false.
                return true;
            }
        }
    }
}
