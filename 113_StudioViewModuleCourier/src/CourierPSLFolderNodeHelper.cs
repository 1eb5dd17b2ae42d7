/*
 * Adds an Extract action to the Courier PSL folder node as an image-only toolbar button and a
 * context-menu item, both bound to the shared "DeviceTSIExtractPSL" command. BuildToolBar and
 * BulidContextMenu create the items. OnChangeLanguage, OnSelectionChanged and Dispose use them
 * afterwards without null checks, so the build methods must have run first. CreateTLVElement wraps
 * a Courier PSL folder proxy in its list element, sharing the node's menu and toolbar. Selection
 * shows the items only for an accessible, bridge-initialized PSL folder proxy under a non-template
 * device. Dispose unbinds both items from the command before disposing them.
 */
using System.Globalization;
using System.Windows.Forms;

using Studio.Data.Driver.Courier;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Infrastructure;
using Studio.Logger;
using Studio.View.Module.General.NodeHelper;
using Studio.View.Module.General.TLV;
using Studio.View.Module.Courier.Properties;
using Studio.View.Module.Courier.TLV.Elements;
using Melrovex.Globalization;
using Studio.Security;

namespace Studio.View.Module.Courier
{
    ///<summary>
    /// Class helper of node Courier PSL Folder
    ///</summary>
    ///<remarks>
    /// Responsabilities:
    /// - Provide specific comportment to the corresponding node in the Explorer Tree
    ///
    /// Collaborations:
    /// -Studio.View.Library.ExplorerTree: Contains the node
    /// -Studio.View.Module.General.NodeHelper.AbstractExFileFolderNodeHelper: Inherits of this class
    /// -Studio.View.Controls.PSLVariablesViewer: User can see PSL from the Device
    /// -Studio.Data.Model: Use methods and property of this class
    /// -Studio.Data.Driver.Courier: Data Layer for Courier
    ///</remarks>
    public class CourierPSLFolderNodeHelper : AbstractExFileFolderNodeHelper
    {
        #region Embedded components
        /// <summary>
        /// Assigned only by BuildToolBar and BulidContextMenu, and null before those run.
        /// </summary>
        private ToolStripButton mExtractPslTSB;
        private ToolStripMenuItem mExtractPslTSMI;
        #endregion Embedded components

        /// <see cref="Studio.View.Module.General.NodeHelper.AbstractExFileFolderNodeHelper.Dispose(bool)"/>
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing)
                {
                    // Both invokers are removed before disposal so the command does not keep
                    // references to disposed items.
                    CommandManager.GetCommand("DeviceTSIExtractPSL").InvokerRemove(mExtractPslTSMI);
                    CommandManager.GetCommand("DeviceTSIExtractPSL").InvokerRemove(mExtractPslTSB);

                    mExtractPslTSB.Dispose();
                    mExtractPslTSMI.Dispose();
                }
            }
            finally
            {
                // Runs in finally so base resources are released even if unbinding or disposing an
                // item throws.
                base.Dispose(disposing);
            }
        }

        /// <see cref="Studio.View.Module.General.NodeHelper.AbstractNodeHelper.CompatibleType"/>
        public override string CompatibleType
        {
            get
            {
                // Appends the literal 4 and the Courier protocol integer, so a base value "B"
                // yields "B,4," followed by that integer.
                return string.Format(CultureInfo.InvariantCulture, "{0},{1},{2}", base.CompatibleType, 4, (int)Studio.Data.Model.ProtocolTypeEnum.Courier);
            }
        }

        #region Methods

        /// <summary>
        /// Creates the TLVElement corresponding to this up folder node.
        /// </summary>
        /// <param name="element">The config data.</param>
        /// <returns>The new TLVElement builded.</returns>
        public override TLVElement CreateTLVElement(IElement element)
        {
            // Returns null when the created proxy is not a Courier PSL folder proxy.
            if (DataFacade.CreateProxy(element) is CourierPSLFolderProxy proxyUpFolders)
            {
                CourierPSLFolderTLVElement pslFolderTLVElement = new CourierPSLFolderTLVElement(proxyUpFolders)
                {
                        Menu = NodeContextMenu,
                        Toolbar = NodeToolStrip,
                };
                // Refresh runs after the shared menu and toolbar are attached, before the element
                // is returned.
                pslFolderTLVElement.Refresh();
                return pslFolderTLVElement;
            }
            return null;
        }

        /// <see cref="Studio.View.Module.General.NodeHelper.AbstractFolderNodeHelper.BuildToolBar"/>
        protected override void BuildToolBar()
        {
            base.BuildToolBar();

            // The text is not drawn with image-only display, but it still feeds the WinForms
            // automatic tooltip.
            mExtractPslTSB = new ToolStripButton
            {
                Name = "mExtractPslTSB",
                Image = Resources.DownloadHS,
                Text = LanguageResources.GetString("Extract"),
                DisplayStyle = ToolStripItemDisplayStyle.Image
            };
            InsertCustomItemsIntoToolBar(new ToolStripItem[] { mExtractPslTSB });
            CommandManager.GetCommand("DeviceTSIExtractPSL").InvokerAdd(mExtractPslTSB);
        }

        /// <see cref="Studio.View.Module.General.NodeHelper.AbstractFolderNodeHelper.BulidContextMenu"/>
        protected override void BulidContextMenu()
        {
            base.BulidContextMenu();
            mExtractPslTSMI = new ToolStripMenuItem
            {
                Name = "mExtractPslTSMI",
                Image = Resources.DownloadHS,
                Text = LanguageResources.GetString("Extract")
            };
            InsertCustomItemsIntoContextMenu(new ToolStripItem[] { mExtractPslTSMI });
            CommandManager.GetCommand("DeviceTSIExtractPSL").InvokerAdd(mExtractPslTSMI);
        }

        /// <see cref="Studio.View.Module.General.NodeHelper.AbstractExFileFolderNodeHelper.OnChangeLanguage"/>
        protected override void OnChangeLanguage()
        {
            base.OnChangeLanguage();
            mExtractPslTSB.Text = LanguageResources.GetString("Extract");
            mExtractPslTSMI.Text = LanguageResources.GetString("Extract");
        }

        /// <see cref="Studio.View.Module.General.NodeHelper.AbstractNodeHelper.OnSelectionChanged"/>
        protected override void OnSelectionChanged(IElementProxy proxy)
        {
            base.OnSelectionChanged(proxy);

            // Null or incompatible selections leave both items as the previous selection left
            // them.
            if (proxy != null && IsCompatible(proxy.Data))
            {
                bool isAccessible = Studio.Security.Tools.IsElementAccessible(proxy.Data);
                bool isEditMode = IsBridgeInitialized(proxy);

                bool isCourierPSLFolderProxy = false;
                bool isTemplate = false;

                CourierPSLFolderProxy courierPSLFolderProxy = proxy as CourierPSLFolderProxy;
                DataDevice dataDevice = proxy.Data.GetFirstParentByType<DataDevice>();

                // Unlike the DNP folder helper, a missing DataDevice ancestor or a proxy of
                // another type keeps isCourierPSLFolderProxy false, which hides both items.
                if(dataDevice != null && courierPSLFolderProxy != null)
                {
                    isCourierPSLFolderProxy = true;
                    isTemplate = dataDevice.IsTemplate;

                }

                // Example: an accessible PSL folder proxy with an initialized bridge on a
                // non-template device gives true && true && true && !false, so both items are
                // shown. The same folder on a template device hides them.
                mExtractPslTSB.Available = isAccessible && isCourierPSLFolderProxy && isEditMode && !isTemplate;
                mExtractPslTSMI.Available = isAccessible && isCourierPSLFolderProxy && isEditMode && !isTemplate;
            }
        }

        #endregion Methods
    }
}
