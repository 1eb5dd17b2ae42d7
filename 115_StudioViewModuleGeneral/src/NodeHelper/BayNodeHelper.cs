/*
 * Supplies the toolbar and context menu for bay nodes, and creates the tree element that displays
 * a bay. The context menu adds optional send, extraction, data-model export and import entries
 * only when the base has created them, then adds cyclic scan and add-device. The import entry is
 * moved from the system-level command to the bay-level one, and Dispose moves it back. On
 * selection, add-device follows the bay's accessibility.
 */
using Studio.View.Module.General.TLV;
using Melrovex.Globalization;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Infrastructure;
using Studio.View.Module.General.TLV.Elements.Connection;
using Studio.View.Module.General.Properties;
using System.Windows.Forms;
using Studio.Security;
using System.Drawing;

namespace Studio.View.Module.General.NodeHelper
{
    /// <summary>
    /// Bay Node Helper.
    /// </summary>
    public sealed class BayNodeHelper : AbstractEditableNodeWithUserDataFolderHelper
    {
        #region Private fields
        /// <summary>
        /// Bound to the NodeAddDevice command in the build methods and unbound in Dispose.
        /// </summary>
        private ToolStripMenuItem mAddDeviceTSMI;
        private ToolStripButton mAddDeviceTSB;

        #endregion Private fields

        public BayNodeHelper()
            : base()
        {
        }
        /// <summary>
        /// Builds the context menu.
        /// </summary>
        protected override void BulidContextMenu()
        {
            mAddDeviceTSMI = new ToolStripMenuItem();

            // Each optional entry is null-checked because it may not exist, and a missing entry
            // simply does not appear.
            if (mSendTSMI != null)
            {
                NodeContextMenu.Items.AddRange(new ToolStripItem[] 
                { 
                    mSendTSMI, 
                    new ToolStripSeparator() 
                });
            }

            // Extraction commands
            if (mExtractAllRecordsTSMI != null)
            {
                NodeContextMenu.Items.Add(mExtractAllRecordsTSMI);
            }
            if (mExtractAllConfigurationsTSMI != null)
            {
                NodeContextMenu.Items.Add(mExtractAllConfigurationsTSMI);
            }
            // A single separator closes the extraction group when at least one extraction entry
            // was added. For example, with only the records entry present, the order is records,
            // then the separator.
            if (mExtractAllRecordsTSMI != null || mExtractAllConfigurationsTSMI != null)
            {
                NodeContextMenu.Items.Add(new ToolStripSeparator());
            }

            // Bay data models export (synchronization)
            if (mExportDataModelsTSMI != null)
            {
                NodeContextMenu.Items.Add(mExportDataModelsTSMI);
                if (mDataModelsTSS != null)
                {
                    NodeContextMenu.Items.Add(mDataModelsTSS);
                }
            }

            // Add import system elements TSMI.
            if (mImportSystemElementsTSMI != null)
            {
                NodeContextMenu.Items.Add(mImportSystemElementsTSMI);
                if (mImportSystemElementsTSS != null)
                {
                    NodeContextMenu.Items.Add(mImportSystemElementsTSS);
                }
            }

            // These entries are always added, after whichever optional groups were present.
            NodeContextMenu.Items.AddRange(new ToolStripItem[] 
            { 
                mCyclicSubstationScanTSMI,
                mCyclicSubstationScanTSS,
                mAddDeviceTSMI,
            });

            // 
            // mAddDeviceTSMI
            // 
            mAddDeviceTSMI.Name = "mAddDeviceTSMI";
            mAddDeviceTSMI.Text = LanguageResources.GetString("AddDevice");
            mAddDeviceTSMI.Image = Resources.NewDeviceHS;

            // Add command
            CommandManager.GetCommand("NodeAddDevice").InvokerAdd(mAddDeviceTSMI);

            // The base build runs after the bay entries are in place.
            base.BulidContextMenu();

            // Configure command
            CommandManager.GetCommand("NodeSystemImportSystemElements").InvokerRemove(mImportSystemElementsTSMI);
            CommandManager.GetCommand("NodeBayImportSystemElements").InvokerAdd(mImportSystemElementsTSMI);
        }
        /// <summary>
        /// Builds the tool bar.
        /// </summary>
        protected override void BuildToolBar()
        {
            mAddDeviceTSB = new ToolStripButton();

            // On the toolbar, send and its separator are added only when the base created the send
            // button.
            if (mSendTSB != null)
            {
                NodeToolStrip.Items.AddRange(new ToolStripItem[] 
                { 
                    mSendTSB,
                    new ToolStripSeparator()
                });
            }

            NodeToolStrip.Items.AddRange(new ToolStripItem[] 
            { 
                mAddDeviceTSB,
            });

            // 
            // mAddDeviceTSB
            // 
            mAddDeviceTSB.Name = "mAddDeviceTSB";
            mAddDeviceTSB.Text = LanguageResources.GetString("AddDevice");
            mAddDeviceTSB.Image = Resources.NewDeviceHS;
            mAddDeviceTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;

            // Add command
            CommandManager.GetCommand("NodeAddDevice").InvokerAdd(mAddDeviceTSB);

            base.BuildToolBar();
        }
        /// <summary>
        /// Ons the change language.
        /// </summary>
        protected override void OnChangeLanguage()
        {
            // The labels are refreshed with the same resource key used when the items were built.
            mAddDeviceTSMI.Text = LanguageResources.GetString("AddDevice");

            mAddDeviceTSB.Text = LanguageResources.GetString("AddDevice");

            base.OnChangeLanguage ();
        }
        /// <summary>
        /// Creates the TLV element.
        /// </summary>
        /// <param name="element"></param>
        /// <returns></returns>
        public override TLVElement CreateTLVElement(IElement element)
        {
            // Incompatible elements get null, so callers must check the result.
            if (this.IsCompatible(element))
            {
                // The proxy from DataFacade is cast to BayProxy, which throws if another proxy
                // type comes back. The element shares this helper's menu and toolbar instead of
                // getting copies.
                BayTLVElement tlvElement = new BayTLVElement((BayProxy)DataFacade.CreateProxy(element))
                {
                    Menu = NodeContextMenu,
                    Toolbar = NodeToolStrip
                };
                // Refresh is called so the new element shows the current data before it is
                // returned.
                tlvElement.Refresh();
                return tlvElement;
            }
            return null;
        }
		/// <summary>
		/// Gets the compatible type name.
		/// </summary>
		public override string CompatibleType
		{
			get
			{
				return typeof(DataBay).ToString();
			}
		}

		protected override void OnSelectionChanged(IElementProxy proxy)
		{
			// Change-level is made available before the base handler runs, so the base can still
			// hide it.
			mACChangeLevelTSB.Available = true;
			mACChangeLevelTSMI.Available = true;
			base.OnSelectionChanged(proxy);
			// Add-device depends only on accessibility, and only when the selected data is
			// compatible with this helper.
			if (proxy != null && this.IsCompatible(proxy.Data))
			{
                bool accessible = Tools.IsElementAccessible(proxy.Data);
                mAddDeviceTSB.Available = accessible;
                mAddDeviceTSMI.Available = accessible;
			}                   
		}

        /// <summary>
        /// Releases unmanaged and - optionally - managed resources
        /// </summary>
        /// <param name="disposing"><c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
        protected override void Dispose(bool disposing)
        {
            try
            {
                // The disposing branch undoes the build-time bindings: add-device is unbound, and
                // the import entry goes back to the system-level command.
                if (disposing)
                {
                    // Remove command
                    CommandManager.GetCommand("NodeAddDevice").InvokerRemove(mAddDeviceTSMI);
                    CommandManager.GetCommand("NodeAddDevice").InvokerRemove(mAddDeviceTSB);
                    CommandManager.GetCommand("NodeBayImportSystemElements").InvokerRemove(mImportSystemElementsTSMI);
                    CommandManager.GetCommand("NodeSystemImportSystemElements").InvokerAdd(mImportSystemElementsTSMI);
                }
            }
            finally
            {
                // Runs in finally, so base disposal happens even if a command call throws.
                base.Dispose(disposing);
            }
        }
    }
}
