/*
 * Adds a Log Off Device item and a separator to the Courier device node's context menu and binds
 * the item to the shared "LogOffDevice" command. The TLV element for the node is built in the
 * other part of this partial class. BulidContextMenu must run before OnChangeLanguage,
 * OnSelectionChanged and Dispose, which use the two fields without null checks. Selection hides
 * the item and its separator for template devices. Disposal unregisters the item from the command
 * before disposing it.
 */
using System.Globalization;
using System.Windows.Forms;

using Melrovex.Globalization;
using Studio.Infrastructure;
using Studio.Logger;
using Studio.View.Module.General.NodeHelper;

namespace Studio.View.Module.Courier
{
    /// <summary>
    /// Class helper of Courier Device node
    /// </summary>
    /// <remarks>
    /// Responsabilities:
    /// - Provide specific comportment to the corresponding node in the Explorer Tree
    ///
    /// Collaborations:
    /// -Studio.View.Library.ExplorerTree: Contains the node
    /// -Studio.View.Module.General.NodeHelper.AbstractDeviceNodeHelper: Inherits of this class
    /// -Studio.Connection: Connection related methods
    /// -Studio.Data.Driver.Courier: Data Layer for Courier
    /// </remarks>
    public partial class CourierDeviceNodeHelper : AbstractDeviceNodeHelper
    {
        #region Embedded components
        private ToolStripMenuItem mLogOffDeviceTSMI;
        private ToolStripSeparator mLogOffDeviceSeparatorTSMI;
        #endregion Embedded components

        #region Node methods

        /// <see cref="Studio.View.Module.General.NodeHelper.AbstractNodeHelper.CompatibleType"/>
        public override string CompatibleType
        {
            get
            {
                // Appends the literal 1 to the base type string, so a base value "B" yields "B,1".
                return string.Format(CultureInfo.InvariantCulture, "{0},1", base.CompatibleType);
            }
        }

        #endregion Node methods

        #region Explorer Tree methods

        /// <see cref="Studio.View.Module.General.NodeHelper.AbstractDeviceNodeHelper.BulidContextMenu"/>
        protected override void BulidContextMenu()
        {
            base.BulidContextMenu();

            // Both components are created here rather than at construction, so they exist only
            // after this override runs.
            mLogOffDeviceTSMI = new ToolStripMenuItem();
            mLogOffDeviceSeparatorTSMI = new ToolStripSeparator();

            mLogOffDeviceTSMI.Name = "mLogOffDeviceTSMI";
            mLogOffDeviceTSMI.Text = LanguageResources.GetString("LogOffDevice");
            mLogOffDeviceTSMI.Image = Properties.Resources.DownloadHS;

            base.InsertItemsIntoContextMenu(new ToolStripItem[] { mLogOffDeviceTSMI, mLogOffDeviceSeparatorTSMI });

            CommandManager.GetCommand("LogOffDevice").InvokerAdd(mLogOffDeviceTSMI);
        }

        protected override void OnChangeLanguage()
        {
            // Unlike the folder helpers, this override updates its own item before delegating to
            // the base class.
            mLogOffDeviceTSMI.Text = LanguageResources.GetString("LogOffDevice");
            base.OnChangeLanguage();
        }

        /// <see cref="Studio.View.Module.General.NodeHelper.AbstractDeviceNodeHelper.OnSelectionChanged"/>
        protected override void OnSelectionChanged(Data.Library.IElementProxy proxy)
        {
            // The finally block makes the base selection handling run even if updating the items
            // throws, and it always runs after those updates.
            try
            {
                bool accessibility = true;

                // For templates, both the item and its separator are hidden. For any other
                // selection they are shown again.
                if (proxy is Data.Library.Device.IDeviceProxy deviceProxy && deviceProxy.IsTemplate)
                {
                    // A null proxy, or one that is not a device proxy, falls to the visible
                    // branch.
                    mLogOffDeviceTSMI.Visible = false;
                    mLogOffDeviceSeparatorTSMI.Visible = false;
                }
                else
                {
                    mLogOffDeviceTSMI.Visible = true;
                    mLogOffDeviceSeparatorTSMI.Visible = true;
                }

                mLogOffDeviceTSMI.Enabled = accessibility;
            }
            finally
            {
                base.OnSelectionChanged(proxy);
            }
        }

        /// <see cref="Studio.View.Module.General.NodeHelper.AbstractDeviceNodeHelper.Dispose(bool)"/>
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing)
                {
                    // The item is unregistered from the command before it is disposed, so the
                    // command no longer holds a disposed invoker.
                    CommandManager.GetCommand("LogOffDevice").InvokerRemove(mLogOffDeviceTSMI);
                    mLogOffDeviceTSMI.Dispose();
                    mLogOffDeviceSeparatorTSMI.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }
        #endregion Explorer Tree methods
    }
}
