/*
 * Adds an Extract action to the Courier DNP folder node, as an image-only toolbar button and a
 * context-menu item that both invoke the shared "DeviceCourierExtractDNP" command. The base class
 * drives the lifecycle. BuildToolBar and BulidContextMenu create the two items, and
 * OnChangeLanguage, OnSelectionChanged and Dispose use them afterwards, so those three assume both
 * build methods have already run. CreateTLVElement wraps a Courier DNP folder proxy in its list
 * element, wired to the node's own menu and toolbar. On each compatible selection the two items
 * are shown only when the element is accessible, its bridge is initialized and its device is not a
 * template.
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
    /// Class helper of node Courier DNP Folder
    ///</summary>
    ///<remarks>
    /// Responsabilities:
    /// - Provide specific comportment to the corresponding node in the Explorer Tree
    ///
    /// Collaborations:
    /// -Studio.View.Library.ExplorerTree: Contains the node
    /// -Studio.View.Module.General.NodeHelper.AbstractExFileFolderNodeHelper: Inherits of this class
    /// -Studio.View.Controls.DNPVariablesViewer: User can see DNP from the Device
    /// -Studio.Data.Model: Use methods and property of this class
    /// -Studio.Data.Driver.Courier: Data Layer for Courier
    ///</remarks>
    public class CourierDNPFolderNodeHelper : AbstractExFileFolderNodeHelper
    {
        #region Embedded components
        /// <summary>
        /// Both fields stay null until BuildToolBar and BulidContextMenu assign them, and every
        /// later member dereferences them without a null check.
        /// </summary>
        private ToolStripButton mExtractDnpTSB;
        private ToolStripMenuItem mExtractDnpTSMI;

        #endregion Embedded components

        /// <see cref="Studio.View.Module.General.NodeHelper.AbstractExFileFolderNodeHelper.Dispose(bool)"/>
        protected override void Dispose(bool disposing)
        {
            // The finally block makes the base class release its own resources even if disposing
            // either item throws.
            try
            {
                if (disposing)
                {
                    mExtractDnpTSB.Dispose();
                    mExtractDnpTSMI.Dispose();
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
                // Appends the literal 6 and the integer value of the Courier protocol to the base
                // type string, comma-separated, so a base value "B" yields "B,6," followed by that
                // integer.
                return string.Format(CultureInfo.InvariantCulture, "{0},{1},{2}", base.CompatibleType, 6, (int)Studio.Data.Model.ProtocolTypeEnum.Courier);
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
            // Returns null when the facade yields no proxy of the Courier DNP folder type, so
            // callers must handle a missing element.
            if (DataFacade.CreateProxy(element) is CourierDNPFolderProxy proxyUpFolders)
            {
                CourierDNPFolderTLVElement dnpFolderTLVElement = new CourierDNPFolderTLVElement(proxyUpFolders)
                {
                    Menu = NodeContextMenu,
                    Toolbar = NodeToolStrip
                };
                // Refresh runs once the shared menu and toolbar are attached, before the element
                // is handed back.
                dnpFolderTLVElement.Refresh();
                return dnpFolderTLVElement;
            }
            return null;
        }

        /// <see cref="Studio.View.Module.General.NodeHelper.AbstractFolderNodeHelper.BuildToolBar"/>
        protected override void BuildToolBar()
        {
            base.BuildToolBar();
            // With image-only display the localized text is not drawn on the button, but WinForms
            // still uses it for the button's automatic tooltip.
            mExtractDnpTSB = new ToolStripButton
            {
                Name = "mExtractDnpTSB",
                Text = LanguageResources.GetString("Extract"),
                Image = Resources.DownloadHS,
                DisplayStyle = ToolStripItemDisplayStyle.Image
            };
            InsertCustomItemsIntoToolBar(new ToolStripItem[] { mExtractDnpTSB });
            CommandManager.GetCommand("DeviceCourierExtractDNP").InvokerAdd(mExtractDnpTSB);
        }

        /// <see cref="Studio.View.Module.General.NodeHelper.AbstractFolderNodeHelper.BulidContextMenu"/>
        protected override void BulidContextMenu()
        {
            base.BulidContextMenu();
            mExtractDnpTSMI = new ToolStripMenuItem
            {
                Name = "mExtractSettingsTSMI",
                Text = LanguageResources.GetString("Extract"),
                Image = Resources.DownloadHS
            };
            InsertCustomItemsIntoContextMenu(new ToolStripItem[] { mExtractDnpTSMI });
            CommandManager.GetCommand("DeviceCourierExtractDNP").InvokerAdd(mExtractDnpTSMI);
        }

        /// <see cref="Studio.View.Module.General.NodeHelper.AbstractExFileFolderNodeHelper.OnChangeLanguage"/>
        protected override void OnChangeLanguage()
        {
            base.OnChangeLanguage();
            mExtractDnpTSB.Text = LanguageResources.GetString("Extract");
            mExtractDnpTSMI.Text = LanguageResources.GetString("Extract");
        }

        /// <see cref="Studio.View.Module.General.NodeHelper.AbstractNodeHelper.OnSelectionChanged"/>
        protected override void OnSelectionChanged(IElementProxy proxy)
        {
            base.OnSelectionChanged(proxy);

            // A null or incompatible proxy leaves both items' Available values as the previous
            // selection set them.
            if (proxy != null && IsCompatible(proxy.Data))
            {
                bool isAccessible = Studio.Security.Tools.IsElementAccessible(proxy.Data);
                bool isEditMode = IsBridgeInitialized(proxy);

                DataDevice dataDevice = proxy.Data.GetFirstParentByType<DataDevice>();

                bool isTemplate = false;
                if (dataDevice != null)
                {
                    isTemplate = dataDevice.IsTemplate;
                }

                // Example: an accessible element with an initialized bridge under a template
                // device gives true && true && !true, so both items are removed from layout. With
                // no DataDevice ancestor, isTemplate stays false and only the first two tests
                // decide.
                mExtractDnpTSB.Available = isAccessible && isEditMode && !isTemplate;
                mExtractDnpTSMI.Available = isAccessible && isEditMode && !isTemplate;
            }
        }

        #endregion Methods
    }
}
