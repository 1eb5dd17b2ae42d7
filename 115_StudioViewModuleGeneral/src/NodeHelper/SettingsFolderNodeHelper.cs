/*
 * Supplies the tree-list node behaviour for settings folders and adds an extract-settings button
 * and menu item, both bound to the "DeviceTSIExtractSettings" command. The builders create and
 * bind the two items. OnChangeLanguage and OnSelectionChanged then update them, and Dispose
 * unbinds and disposes them, so the builders must run before any of those. On each compatible
 * selection the items are shown only when all three hold: the element is accessible, the parent
 * device's proxy reports a supported model, and the device is not a template.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Infrastructure;
using Studio.View.Module.Document;
using Studio.View.Module.General.Properties;
using Studio.View.Module.General.TLV;
using Studio.View.Module.General.TLV.Elements.FileFolder;
using Studio.View.Module.Security;
using Studio.Data.Library.Device;
using Studio.Security;

namespace Studio.View.Module.General.NodeHelper
{
    /// <summary>
    /// Defines a helper to manage GUI element(s).
    /// </summary>
    public class SettingsFolderNodeHelper : AbstractExFileFolderNodeHelper
    {
        #region Attributes

        protected ToolStripButton mExtractSettingsTSB;

        protected ToolStripMenuItem mExtractSettingsTSMI;

        #endregion

        #region Constructor(s), Destructor and Releaser

        /// <summary>
        /// Releases unused resources. When overridden in a derived class, releases the unmanaged resources used by the 
        /// derived class and optionally releases the managed resources.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Both items are unbound from the command before they are disposed. The finally block
            // makes base.Dispose run even if one of these calls throws.
            try
            {
                if (disposing)
                {
                    CommandManager.GetCommand("DeviceTSIExtractSettings").InvokerRemove(mExtractSettingsTSMI);
                    CommandManager.GetCommand("DeviceTSIExtractSettings").InvokerRemove(mExtractSettingsTSB);
                    mExtractSettingsTSB.Dispose();
                    mExtractSettingsTSMI.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        #endregion

        #region Getters / Setters

        public override String CompatibleType
        {
            get
            {
                // The base compatibility string gains a comma and the integer of
                // FileFolderEnum.Settings, formatted with InvariantCulture.
                return String.Format(CultureInfo.InvariantCulture, "{0},{1}", base.CompatibleType, (int)FileFolderEnum.Settings);
            }
        }

        #endregion

        #region TLVElement

        /// <see cref="Studio.View.Module.General.TLV.AbstractNodeHelper.CreateTLVElement"/>
        public override TLVElement CreateTLVElement(IElement element)
        {
            // Returns null when the created proxy is not a settings folder proxy.
            SettingsFolderProxy proxy = DataFacade.CreateProxy(element) as SettingsFolderProxy;
            if (proxy != null)
            {
                SettingsFolderTLVElement folder = new SettingsFolderTLVElement(proxy) { Menu = base.NodeContextMenu, Toolbar = base.NodeToolStrip };
                folder.Refresh();
                return folder;
            }
            return null;
        }

        #endregion

        #region Method(s)

        protected override void BuildToolBar()
        {
            base.BuildToolBar();

            mExtractSettingsTSB = new ToolStripButton();

            #region mExtractSettingsTSB

            mExtractSettingsTSB.Name = "mExtractSettingsTSB";
            mExtractSettingsTSB.Text = LanguageResources.GetString("ExtractSettings");
            mExtractSettingsTSB.Image = Resources.DownloadHS;
            mExtractSettingsTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;

            #endregion
            
            //Add custom items
            InsertCustomItemsIntoToolBar(new ToolStripItem[] { mExtractSettingsTSB });

            #region Command Binding

            // Bound after insertion. Dispose removes this invoker and the menu item's invoker.
            CommandManager.GetCommand("DeviceTSIExtractSettings").InvokerAdd(mExtractSettingsTSB);

            #endregion
        }
        
        protected override void BulidContextMenu()
        {
            base.BulidContextMenu();

            mExtractSettingsTSMI = new ToolStripMenuItem();

            #region mExtractSettingsTSMI

            mExtractSettingsTSMI.Name = "mExtractSettingsTSMI";
            mExtractSettingsTSMI.Text = LanguageResources.GetString("ExtractSettings");
            mExtractSettingsTSMI.Image = Resources.DownloadHS;

            #endregion
            //Add custom items
            base.InsertCustomItemsIntoContextMenu(new ToolStripItem[] { mExtractSettingsTSMI });

            #region Command Binding

            CommandManager.GetCommand("DeviceTSIExtractSettings").InvokerAdd(mExtractSettingsTSMI);

            #endregion
        }

        protected override void OnChangeLanguage()
        {
            base.OnChangeLanguage();

            // Both items must already exist, which the two builders ensure.
            mExtractSettingsTSB.Text = LanguageResources.GetString("ExtractSettings");
            mExtractSettingsTSMI.Text = LanguageResources.GetString("ExtractSettings");
        }

        protected override void OnSelectionChanged(IElementProxy proxy)
        {
            base.OnSelectionChanged(proxy);

            if (proxy != null && base.IsCompatible(proxy.Data))
            {
                bool accessibility = Tools.IsElementAccessible(proxy.Data);
                bool modelSupported = false;
                bool bIsTemplate = false;

                DataDevice device = proxy.Data.GetFirstParentByType<DataDevice>();

                // The device must exist and be present in DataFacade.Proxies before the indexer is
                // read. The direct cast then requires that entry to implement IDeviceProxy,
                // otherwise an InvalidCastException is thrown. Without a device or an entry, both
                // flags stay false.
                if (device != null && DataFacade.Proxies.Contains(device))
                {                    
                    modelSupported = ((IDeviceProxy)DataFacade.Proxies[device]).IsModelSupported;

                    if (DataFacade.Proxies.Contains(device))
                    {
                        bIsTemplate = device.IsTemplate;
                    }
                }

                // For example, an accessible element on a supported-model device that is a
                // template hides both items. The same device that is not a template shows them.
                mExtractSettingsTSMI.Available = (accessibility && modelSupported && (!bIsTemplate));
                mExtractSettingsTSB.Available = (accessibility && modelSupported && (!bIsTemplate));
            }
        }

        #endregion
    }
}
