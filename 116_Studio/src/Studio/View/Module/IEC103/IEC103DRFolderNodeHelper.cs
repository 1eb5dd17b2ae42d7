/*
 * Extends the disturbances folder helper for CS103 devices. It adds an import menu item and binds
 * the inherited extract-disturbances button and menu item to IEC103 commands. BulidContextMenu
 * creates the import item, and Dispose, OnSelectionChanged and OnChangeLanguage all dereference
 * it, so the menu must be built before they run. Every item bound with InvokerAdd in BuildToolBar
 * or BulidContextMenu is unbound with InvokerRemove on dispose.
 */
using System;
using System.Text;
using System.Windows.Forms;
using Studio.View.Module.General.NodeHelper;
using System.Globalization;
using Studio.Data.Model;
using Studio.Data.Facade;
using Studio.Data.Model.Configuration;
using Studio.Data.Driver.Iec103;
using Studio.Infrastructure;
using Studio.View.Library;
using Studio.Data.Library;
using Studio.View.Module.Document;
using Studio.Data.Library.Device;

namespace Studio.View.Module.IEC103
{
    public class IEC103DRFolderNodeHelper : DisturbancesFolderNodeHelper
    {
        /// <summary>
        /// Created in BulidContextMenu and disposed in Dispose after it is detached from its
        /// command.
        /// </summary>
        private ToolStripMenuItem mImportSfdTSMI;

        #region Constructor and destructor

        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing)
                {
                    // Detaches the three bound items before the base disposal runs; the finally
                    // block still calls the base if one of these calls throws.
                    CommandManager.GetCommand("DeviceIEC103ExtractDisturbances").InvokerRemove(mExtractDisturbancesTSB);
                    CommandManager.GetCommand("DeviceIEC103ExtractDisturbances").InvokerRemove(mExtractDisturbancesTSMI);
                    CommandManager.GetCommand("DeviceIEC103ImportSfd").InvokerRemove(mImportSfdTSMI);
                    mImportSfdTSMI.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }

        }

        #endregion

        #region Public properties

        public override string CompatibleType
        {
            // Appends the CS103 category byte to the inherited key, using invariant culture.
            get { return String.Format(CultureInfo.InvariantCulture, "{0},{1}", base.CompatibleType, (byte)Iec103DataServiceCategory.CS103); }
        }

        #endregion

        protected override void BuildToolBar()
        {
            base.BuildToolBar();
            
            CommandManager.GetCommand("DeviceIEC103ExtractDisturbances").InvokerAdd(mExtractDisturbancesTSB);

        }

        protected override void BulidContextMenu()
        {
            base.BulidContextMenu();
            mImportSfdTSMI = new ToolStripMenuItem();
            mImportSfdTSMI.Name = "mImportSfdTSMI";
            mImportSfdTSMI.Text = String.Format("{0}...", Melrovex.Globalization.LanguageResources.GetString("ImportSfdFile"));
            mImportSfdTSMI.Image = Properties.Resources.MoveToFolderHS;
            // The inherited extract item and the new import item are placed together in the custom
            // section of the menu.
            this.InsertCustomItemsIntoContextMenu( new ToolStripItem[] { mExtractDisturbancesTSMI, mImportSfdTSMI});

            CommandManager.GetCommand("DeviceIEC103ImportSfd").InvokerAdd(mImportSfdTSMI);
            CommandManager.GetCommand("DeviceIEC103ExtractDisturbances").InvokerAdd(mExtractDisturbancesTSMI);
        }

        protected override void OnSelectionChanged(IElementProxy proxy)
        {
            base.OnSelectionChanged(proxy);

            // For an incompatible or null selection, the states set by the base call are left
            // unchanged.
            if (proxy != null && IsCompatible(proxy.Data))
            {
                // These defaults apply when no parent device or device proxy is found: extraction
                // stays available and enabled.
                bool modelSupportOk = true;
                bool templateMode = false;
                bool transferMode = false;

                DataDevice device = proxy.Data.GetFirstParentByType<DataDevice>();
                if (device != null)
                {
                    IDeviceProxy deviceProxy = DataFacade.Proxies[device] as IDeviceProxy;
                    if (deviceProxy != null)
                    {
                        // Model support needs both the model and the type of the device to be
                        // supported.
                        modelSupportOk = (deviceProxy.IsModelSupported && deviceProxy.IsTypeSupported);
                        templateMode = device.IsTemplate;
                    }
                    // Read whenever a device exists, even without a proxy, unlike template mode.
                    transferMode = device.AllowFileTransferModeOperations;
                }

                // Extraction is hidden for unsupported or template devices and disabled while file
                // transfer mode is allowed. For example, a supported, non-template device in
                // transfer mode shows the items greyed out.
                mExtractDisturbancesTSB.Available = modelSupportOk && !templateMode;
                mExtractDisturbancesTSB.Enabled = !transferMode;
                mExtractDisturbancesTSMI.Available = modelSupportOk && !templateMode;
                mExtractDisturbancesTSMI.Enabled = !transferMode;

                // Adding files and importing are offered for every compatible folder, whatever the
                // device state.
                mAddExistingFileTSB.Available = true;
                mAddExistingFileTSMI.Available = true;
                mImportSfdTSMI.Available = true;
            }
        }

        protected override void OnChangeLanguage()
        {
            base.OnChangeLanguage();
            // Rebuilds the localized label with the same formula as BulidContextMenu so the item
            // follows a language switch.
            mImportSfdTSMI.Text = String.Format("{0}...", Melrovex.Globalization.LanguageResources.GetString("ImportSfdFile"));
        }
    }
}
