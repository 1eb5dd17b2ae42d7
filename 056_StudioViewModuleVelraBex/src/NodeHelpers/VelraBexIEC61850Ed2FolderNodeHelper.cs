/*
 * Reuses the IEC61850Ed2 folder helper for EPro devices by appending the EPro value to its
 * compatible type. After each selection change it re-enables the add-existing-file, separator,
 * safe repository add, explore and show-properties commands.
 */
using Studio.View.Module.General.NodeHelper;
using System.Globalization;
using Studio.Data.Library;

namespace Studio.View.Module.VelraBex.NodeHelpers
{
    class VelraBexIEC61850Ed2FolderNodeHelper : IEC61850Ed2FolderNodeHelper
    {
        public override string CompatibleType
        {
            get
            {
                return string.Format(CultureInfo.InvariantCulture, "{0},{1}", base.CompatibleType, Data.Model.EProProtocol.EPro);
            }
        }

        protected override void OnSelectionChanged(IElementProxy proxy)
        {
            // These assignments come after the base handler, so they override whatever it set. The
            // add-existing entries and their separators are also made visible, while the remaining
            // entries are only enabled.
            base.OnSelectionChanged(proxy);
            mAddExistingFileTSB.Enabled = true;
            mAddExistingFileTSB.Visible = true;
            mAddExistingFileTSMI.Enabled = true;
            mAddExistingFileTSMI.Visible = true;
            mAddExistingSeparatorTSB.Enabled = true;
            mAddExistingSeparatorTSB.Visible = true;
            mAddExistingSeparatorTSMI.Enabled = true;
            mAddExistingSeparatorTSMI.Visible = true;
            mSafeRepositoryAddTSMI.Enabled = true;
            mExploreTSB.Enabled = true;
            mExploreTSMI.Enabled = true;
            mShowPropertiesTSB.Enabled = true;
            mShowPropertiesTSBS.Enabled = true;
            mShowPropertiesTSMI.Enabled = true;
        }
    }
}
