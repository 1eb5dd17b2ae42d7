/*
 * Supplies node behaviour for substation elements. It builds a context menu and a toolbar whose
 * add-device and add-voltage-level items are registered with commands looked up by name, and it
 * wraps matching elements in list elements that all share that one menu and toolbar. The build
 * methods create the fields that OnChangeLanguage, OnSelectionChanged and Dispose dereference
 * without checks, so they must run first. While the helper lives, the inherited import item is
 * bound to the substation-level import command rather than the system-level one, and Dispose binds
 * it back.
 */
using System.Collections.Generic;
using System.Windows.Forms;
using Studio.Infrastructure;
using Melrovex.Globalization;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.View.Module.General.TLV;
using Studio.View.Module.General.TLV.Elements;
using Studio.Security;

namespace Studio.View.Module.General.NodeHelper
{
    public sealed class SubStationNodeHelper : AbstractEditableNodeWithUserDataFolderHelper
    {
        #region Fields

        /// <summary>
        /// Menu items created in BulidContextMenu rather than the constructor, so they stay null
        /// until the menu has been built.
        /// </summary>
        private ToolStripMenuItem mAddDeviceTSMI;
        private ToolStripMenuItem mAddVoltageLevelTSMI;
        /// <summary>
        /// Toolbar twins of the menu items, with the same captions and images. They are shown as
        /// icons only, so the caption is seen as the tooltip.
        /// </summary>
        private ToolStripButton mAddDeviceTSB;
        private ToolStripButton mAddVoltageLevelTSB;

        #endregion

        #region Constructors

        public SubStationNodeHelper()
        {
        }

        #endregion

        #region Methods override

        /// <summary>
        /// Inherited items are optional, and each is appended only when it is non-null. The
        /// separator after the extract items appears if at least one of the two exists. For
        /// example, with send, export and import present but no extract items, the menu starts with
        /// send, a separator, export, mDataModelsTSS, import and mImportSystemElementsTSS, followed
        /// by the cyclic-scan pair and the two add items.
        /// </summary>
        protected override void BulidContextMenu()
        {
            if (mSendTSMI != null)
            {
                NodeContextMenu.Items.AddRange(new ToolStripItem[] { mSendTSMI, new ToolStripSeparator() });
            }

            if (mExtractAllRecordsTSMI != null)
            {
                NodeContextMenu.Items.Add(mExtractAllRecordsTSMI);
            }
            if (mExtractAllConfigurationsTSMI != null)
            {
                NodeContextMenu.Items.Add(mExtractAllConfigurationsTSMI);
            }
            if (mExtractAllRecordsTSMI != null || mExtractAllConfigurationsTSMI != null)
            {
                NodeContextMenu.Items.Add(new ToolStripSeparator());
            }

            if (mExportDataModelsTSMI != null)
            {
                NodeContextMenu.Items.Add(mExportDataModelsTSMI);
                if (mDataModelsTSS != null)
                {
                    NodeContextMenu.Items.Add(mDataModelsTSS);
                }
            }
            if (mImportSystemElementsTSMI != null)
            {
                NodeContextMenu.Items.Add(mImportSystemElementsTSMI);
                if (mImportSystemElementsTSS != null)
                {
                    NodeContextMenu.Items.Add(mImportSystemElementsTSS);
                }
            }

            mAddDeviceTSMI = new ToolStripMenuItem();
            mAddVoltageLevelTSMI = new ToolStripMenuItem();

            NodeContextMenu.Items.AddRange(new ToolStripItem[] {
                mCyclicSubstationScanTSMI,
                mCyclicSubstationScanTSS,
                mAddDeviceTSMI,
                mAddVoltageLevelTSMI});

            //
            // mAddDeviceTSMI
            //
            mAddDeviceTSMI.Name = "mAddDeviceTSMI";
            mAddDeviceTSMI.Text = LanguageResources.GetString("AddDevice");
            mAddDeviceTSMI.Image = Properties.Resources.NewDeviceHS;

            //
            // mAddVoltageLevelTSMI
            //
            mAddVoltageLevelTSMI.Name = "mAddVoltageLevelTSMI";
            mAddVoltageLevelTSMI.Text = LanguageResources.GetString("NewVoltageLevel");
            mAddVoltageLevelTSMI.Image = Properties.Resources.NewVoltageLevelHS;

            // Each item is registered as an invoker of a command fetched by name. Dispose removes
            // the same item from the same command name, so the names here and there must stay
            // matched.
            CommandManager.GetCommand("NodeAddDevice").InvokerAdd(mAddDeviceTSMI);
            CommandManager.GetCommand("NodeAddVoltageLevel").InvokerAdd(mAddVoltageLevelTSMI);

            base.BulidContextMenu();

            // Moves the import item from the system-level import command to the substation-level
            // one. This runs after the base build, and Dispose performs the reverse pair.
            CommandManager.GetCommand("NodeSystemImportSystemElements").InvokerRemove(mImportSystemElementsTSMI);
            CommandManager.GetCommand("NodeSubstationImportSystemElements").InvokerAdd(mImportSystemElementsTSMI);
        }

        /// <summary>
        /// Mirrors the menu. The optional send button and a separator come first, then the two add
        /// buttons, then the base build. Each button joins the same command as its menu twin.
        /// </summary>
        protected override void BuildToolBar()
        {
            if (mSendTSB != null)
            {
                NodeToolStrip.Items.AddRange(new ToolStripItem[] { mSendTSB, new ToolStripSeparator() });
            }

            mAddDeviceTSB = new ToolStripButton();
            mAddVoltageLevelTSB = new ToolStripButton();

            NodeToolStrip.Items.AddRange(new ToolStripItem[] {
                mAddDeviceTSB,
                mAddVoltageLevelTSB});

            //
            // mAddDeviceTSB
            //
            mAddDeviceTSB.Name = "mAddDeviceTSB";
            mAddDeviceTSB.Text = LanguageResources.GetString("AddDevice");
            mAddDeviceTSB.Image = Properties.Resources.NewDeviceHS;
            mAddDeviceTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;

            //
            // mAddVoltageLevelTSB
            //
            mAddVoltageLevelTSB.Name = "mAddVoltageLevelTSB";
            mAddVoltageLevelTSB.Text = LanguageResources.GetString("NewVoltageLevel");
            mAddVoltageLevelTSB.Image = Properties.Resources.NewVoltageLevelHS;
            mAddVoltageLevelTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;

            CommandManager.GetCommand("NodeAddVoltageLevel").InvokerAdd(mAddVoltageLevelTSB);
            CommandManager.GetCommand("NodeAddDevice").InvokerAdd(mAddDeviceTSB);

            base.BuildToolBar();
        }

        /// <summary>
        /// Refreshes the four local captions after a language switch, then lets the base refresh
        /// its own items.
        /// </summary>
        protected override void OnChangeLanguage()
        {
            mAddVoltageLevelTSMI.Text = LanguageResources.GetString("NewVoltageLevel");
            mAddDeviceTSMI.Text = LanguageResources.GetString("AddDevice");
            mAddDeviceTSB.Text = LanguageResources.GetString("AddDevice");
            mAddVoltageLevelTSB.Text = LanguageResources.GetString("NewVoltageLevel");

            base.OnChangeLanguage();
        }

        /// <summary>
        /// The three inherited items are made available before the base call, so the base still has
        /// the last word on them. When the proxy is null or is not a substation, the add items keep
        /// the availability left from the previous selection. Otherwise all four follow
        /// Tools.IsElementAccessible for the selected data.
        /// </summary>
        protected override void OnSelectionChanged(IElementProxy proxy)
        {
            mACChangeLevelTSB.Available = true;
            mACChangeLevelTSMI.Available = true;
            mExportDataModelsTSMI.Available = true;

            base.OnSelectionChanged(proxy);

            if (proxy != null && IsCompatible(proxy.Data))
            {
                bool available = Tools.IsElementAccessible(proxy.Data);

                mAddVoltageLevelTSMI.Available = available;
                mAddDeviceTSMI.Available = available;
                mAddDeviceTSB.Available = available;
                mAddVoltageLevelTSB.Available = available;
            }
        }

        /// <summary>
        /// Returns null for an element whose type does not match. Otherwise the proxy from
        /// DataFacade must be a SubStationProxy, or the cast throws InvalidCastException. The
        /// element receives this helper's single menu and toolbar, and is refreshed before it is
        /// returned.
        /// </summary>
        public override TLVElement CreateTLVElement(IElement element)
        {
            if (IsCompatible(element))
            {
                SubstationTLVElement tlvElement = new SubstationTLVElement((SubStationProxy)DataFacade.CreateProxy(element))
                {
                    Menu = NodeContextMenu,
                    Toolbar = NodeToolStrip
                };

                tlvElement.Refresh();

                return tlvElement;
            }

            return null;
        }

        public override string CompatibleType
        {
            // Type.ToString yields the namespace-qualified name of DataSubStation, the data type
            // this helper accepts.
            get { return (typeof(DataSubStation)).ToString(); }
        }

        /// <summary>
        /// On explicit disposal, each add item leaves its command, and the import item returns from
        /// the substation-level command to the system-level one. The finally block runs
        /// base.Dispose even if a lookup or removal throws.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing)
                {
                    CommandManager.GetCommand("NodeAddDevice").InvokerRemove(mAddDeviceTSMI);
                    CommandManager.GetCommand("NodeAddVoltageLevel").InvokerRemove(mAddVoltageLevelTSMI);
                    CommandManager.GetCommand("NodeAddVoltageLevel").InvokerRemove(mAddVoltageLevelTSB);
                    CommandManager.GetCommand("NodeAddDevice").InvokerRemove(mAddDeviceTSB);
                    CommandManager.GetCommand("NodeSubstationImportSystemElements").InvokerRemove(mImportSystemElementsTSMI);
                    CommandManager.GetCommand("NodeSystemImportSystemElements").InvokerAdd(mImportSystemElementsTSMI);
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        #endregion
    }
}
