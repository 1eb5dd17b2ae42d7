/*
 * Narrows the settings folder helper to the IEC103 type. On selection, it disables settings
 * extraction when the owning device allows file transfer mode operations.
 */
#region Namespace(s)

using System.Globalization;
using Studio.Data.Driver.Iec103;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.View.Module.General.NodeHelper;

#endregion

namespace Studio.View.Module.IEC103
{
    public class IEC103SettingsFolderNodeHelper : SettingsFolderNodeHelper
    {
        #region Implementation of IRecentElementNodeHelper

        public override string CompatibleType => string.Format(CultureInfo.InvariantCulture, "{0},{1}", base.CompatibleType, 3);

        #endregion

        protected override void OnSelectionChanged(Studio.Data.Library.IElementProxy proxy)
        {
            base.OnSelectionChanged(proxy);

            // A null or incompatible proxy leaves the extract items as base left them.
            if (proxy != null && this.IsCompatible(proxy.Data))
            {
                bool isFileTransfersOnly = false;
                // With no DataDevice ancestor the flag stays false and extraction stays enabled.
                // If AllowFileTransferModeOperations is true, both items are disabled.
                var dataDevice = proxy.Data.GetFirstParentByType<DataDevice>();
                if (dataDevice != null)
                {
                    isFileTransfersOnly = dataDevice.AllowFileTransferModeOperations;
                }

                mExtractSettingsTSB.Enabled = !isFileTransfersOnly;
                mExtractSettingsTSMI.Enabled = !isFileTransfersOnly;
            }
        }
    }
}
