/*
 * Adds an Extract Full Settings item to the Courier settings folder's context menu and binds it to
 * the shared "DeviceTSIExtractDefaultSettings" command; no toolbar button is added.
 * BulidContextMenu creates the item, and OnChangeLanguage, OnSelectionChanged and Dispose use it
 * afterwards without a null check. On a compatible selection the item is available only when the
 * element is accessible and its bridge is initialized. Its device, if any, must also be neither of
 * the KITZ201 type nor a template registered with the facade.
 */
using System.Globalization;
using System.Windows.Forms;

using Studio.Data.Library;
using Studio.Data.Model.Configuration;

using Studio.View.Module.General;
using Studio.Infrastructure;
using Studio.Logger;
using Studio.View.Module.Courier.Properties;
using Studio.View.Module.General.NodeHelper;
using Melrovex.Globalization;
using Studio.Security;

namespace Studio.View.Module.Courier
{
    ///<summary>
    /// Class helper of node Courier Settings Folder
    ///</summary>
    ///<remarks>
    /// Responsabilities:
    /// - Provide specific comportment to the corresponding node in the Explorer Tree
    ///
    /// Collaborations:
    /// -Studio.View.Library.ExplorerTree: Contains the node
    /// -Studio.View.Module.General.NodeHelper.SettingsFolderNodeHelper: Inherits of this class
    /// -Studio.Data.Model.Configuration: Use methods and property of this class
    /// -Studio.Data.Driver.Courier: Data Layer for Courier
    ///</remarks>
    public class CourierSettingsFolderNodeHelper : SettingsFolderNodeHelper
    {
        /// <summary>
        /// Device type for which the extraction item is never made available, compared ignoring
        /// case.
        /// </summary>
        private const string KITZ201 = "KITZ201";

        private ToolStripMenuItem mExtractDefaultSettingsTSMI;

        #region Explorer tree methods

        /// <see cref="Studio.View.Module.General.NodeHelper.SettingsFolderNodeHelper.Dispose(bool)"/>
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing)
                {
                    // Unbinding precedes disposal so the command keeps no reference to a disposed
                    // item.
                    CommandManager.GetCommand("DeviceTSIExtractDefaultSettings").InvokerRemove(mExtractDefaultSettingsTSMI);
                    mExtractDefaultSettingsTSMI.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        /// <see cref="Studio.View.Module.General.NodeHelper.AbstractNodeHelper.CompatibleType"/>
        public override string CompatibleType
        {
            get
            {
                // Appends the Courier protocol integer, so a base value "B" yields "B," followed
                // by that integer.
                return string.Format(CultureInfo.InvariantCulture, "{0},{1}", base.CompatibleType, (int)Studio.Data.Model.ProtocolTypeEnum.Courier);
            }
        }

        /// <summary>
        /// Makes the context menu specific menu items referring to the node.
        /// </summary>
        protected override void BulidContextMenu()
        {
            base.BulidContextMenu();

            mExtractDefaultSettingsTSMI = new ToolStripMenuItem();

            mExtractDefaultSettingsTSMI.Name = "mExtractDefaultSettingsTSMI";
            mExtractDefaultSettingsTSMI.Image = Resources.DownloadHS;
            mExtractDefaultSettingsTSMI.Text = LanguageResources.GetString("ExtractFullSettings");

            InsertCustomItemsIntoContextMenu(new ToolStripItem[] { mExtractDefaultSettingsTSMI });

            CommandManager.GetCommand("DeviceTSIExtractDefaultSettings").InvokerAdd(mExtractDefaultSettingsTSMI);
        }

        /// <summary>
        /// Changes the language used to display informations in Explorer Tree Node
        /// </summary>
        protected override void OnChangeLanguage()
        {
            base.OnChangeLanguage();
            mExtractDefaultSettingsTSMI.Text = LanguageResources.GetString("ExtractFullSettings");
        }

        /// <see cref="Studio.View.Module.General.NodeHelper.AbstractNodeHelper.OnSelectionChanged"/>
        protected override void OnSelectionChanged(IElementProxy proxy)
        {
            base.OnSelectionChanged(proxy);

            if (proxy != null && IsCompatible(proxy.Data))
            {
                bool isAccessible = Studio.Security.Tools.IsElementAccessible(proxy.Data);
                bool isEditMode = IsBridgeInitialized(proxy);
                // Both flags default to permissive values, so with no DataDevice ancestor only
                // accessibility and bridge state decide.
                bool isNotKiTZ201 = true;
                bool isTemplate = false;
                DataDevice dataDevice = proxy.Data.GetFirstParentByType<DataDevice>();


                if(dataDevice != null)
                {
                    // Example: a device type of "kitz201" matches under
                    // InvariantCultureIgnoreCase, making the flag false and hiding the item.
                    isNotKiTZ201 = !dataDevice.Type.Equals(KITZ201, System.StringComparison.InvariantCultureIgnoreCase);
                    // The template flag is read only for devices found in the facade's proxies,
                    // and any other device is treated as non-template.
                    if (DataFacade.Proxies.Contains(dataDevice))
                    {
                        isTemplate = dataDevice.IsTemplate;
                    }
                }

                // Setting Available to false removes the item from the menu layout rather than
                // just greying it out.
                mExtractDefaultSettingsTSMI.Available = isAccessible && isEditMode && isNotKiTZ201 && !isTemplate;
            }
        }

        #endregion Explorer tree methods
    }
}
