/*
 * Supplies node behaviour for voltage-level elements. It adds add-device and add-bay entries to
 * both the context menu and the toolbar, and binds each entry to a named command. Matching
 * elements are wrapped in list elements that share the one menu and toolbar. The build methods
 * must run before the language, selection and disposal handlers, which use the fields directly.
 * For the helper's lifetime the inherited import item is attached to the voltage-level import
 * command, and Dispose returns it to the system-level command.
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
    public sealed class VoltageLevelNodeHelper : AbstractEditableNodeWithUserDataFolderHelper
    {
        #region Fields

        /// <summary>
        /// Menu entries, null until BulidContextMenu creates them.
        /// </summary>
        private ToolStripMenuItem mAddDeviceTSMI;
        private ToolStripMenuItem mAddBayTSMI;
        /// <summary>
        /// Icon-only toolbar counterparts of the menu entries, created in BuildToolBar. Each is
        /// bound to the same command as its menu entry.
        /// </summary>
        private ToolStripButton mAddDeviceTSB;
        private ToolStripButton mAddBayTSB;

        #endregion

        #region Constructors

        public VoltageLevelNodeHelper()
        {
        }

        #endregion

        #region Methods override

        /// <summary>
        /// Inherited entries are appended only when non-null, keeping the order send, extract,
        /// export and import. A single separator follows the extract entries whenever either one
        /// exists. After them come the cyclic-scan pair, add device and add bay, and then the base
        /// build.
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
            mAddBayTSMI = new ToolStripMenuItem();

            NodeContextMenu.Items.AddRange(new ToolStripItem[] {
                mCyclicSubstationScanTSMI,
                mCyclicSubstationScanTSS,
                mAddDeviceTSMI,
                mAddBayTSMI});

            //
            // mAddDeviceTSMI
            //
            mAddDeviceTSMI.Name = "mAddDeviceTSMI";
            mAddDeviceTSMI.Text = LanguageResources.GetString("AddDevice");
            mAddDeviceTSMI.Image = Properties.Resources.NewDeviceHS;

            //
            // mAddBayTSMI
            //
            mAddBayTSMI.Name = "mAddBayTSMI";
            mAddBayTSMI.Text = LanguageResources.GetString("NewBay");
            mAddBayTSMI.Image = Properties.Resources.NewBayHS;

            // Dispose removes each entry from the same command name it is added to here.
            CommandManager.GetCommand("NodeAddDevice").InvokerAdd(mAddDeviceTSMI);
            CommandManager.GetCommand("NodeAddBay").InvokerAdd(mAddBayTSMI);

            base.BulidContextMenu();

            // After the base build, the import entry switches from the system-level import command
            // to the voltage-level one. Dispose reverses this.
            CommandManager.GetCommand("NodeSystemImportSystemElements").InvokerRemove(mImportSystemElementsTSMI);
            CommandManager.GetCommand("NodeVoltageLevelImportSystemElements").InvokerAdd(mImportSystemElementsTSMI);
        }

        /// <summary>
        /// The send button and its separator appear only when the inherited button exists. The two
        /// add buttons follow, then the base build runs.
        /// </summary>
        protected override void BuildToolBar()
        {
            if (mSendTSB != null)
            {
                NodeToolStrip.Items.AddRange(new ToolStripItem[] { mSendTSB, new ToolStripSeparator() });
            }

            mAddDeviceTSB = new ToolStripButton();
            mAddBayTSB = new ToolStripButton();

            NodeToolStrip.Items.AddRange(new ToolStripItem[] {
                mAddDeviceTSB,
                mAddBayTSB});

            //
            // mAddDeviceTSB
            //
            mAddDeviceTSB.Name = "mAddDeviceTSB";
            mAddDeviceTSB.Text = LanguageResources.GetString("AddDevice");
            mAddDeviceTSB.Image = Properties.Resources.NewDeviceHS;
            mAddDeviceTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;

            //
            // mAddBayTSB
            //
            mAddBayTSB.Name = "mAddBayTSB";
            mAddBayTSB.Text = LanguageResources.GetString("NewBay");
            mAddBayTSB.Image = Properties.Resources.NewBayHS;
            mAddBayTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;

            CommandManager.GetCommand("NodeAddDevice").InvokerAdd(mAddDeviceTSB);
            CommandManager.GetCommand("NodeAddBay").InvokerAdd(mAddBayTSB);

            base.BuildToolBar();
        }

        /// <summary>
        /// Reapplies the localized captions after a language switch. The menu and toolbar pairs
        /// share the "NewBay" and "AddDevice" keys.
        /// </summary>
        protected override void OnChangeLanguage()
        {
            mAddBayTSMI.Text = LanguageResources.GetString("NewBay");
            mAddDeviceTSMI.Text = LanguageResources.GetString("AddDevice");
            mAddBayTSB.Text = LanguageResources.GetString("NewBay");
            mAddDeviceTSB.Text = LanguageResources.GetString("AddDevice");

            base.OnChangeLanguage();
        }

        /// <summary>
        /// Forces the three inherited items visible, then lets the base adjust them for this
        /// selection. A null or non-voltage-level proxy leaves the add entries as the previous
        /// selection set them. For a voltage level, all four follow whether
        /// Tools.IsElementAccessible allows its data.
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

                mAddBayTSMI.Available = available;
                mAddDeviceTSMI.Available = available;
                mAddBayTSB.Available = available;
                mAddDeviceTSB.Available = available;
            }
        }

        /// <summary>
        /// Returns null for an incompatible element. For a compatible one, DataFacade must produce
        /// a VoltageLevelProxy, or the cast throws InvalidCastException. The new element is
        /// refreshed before being returned.
        /// </summary>
        public override TLVElement CreateTLVElement(IElement element)
        {
            if (IsCompatible(element))
            {
                VoltageLevelTLVElement tlvElement = new VoltageLevelTLVElement((VoltageLevelProxy)DataFacade.CreateProxy(element))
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
            // The namespace-qualified name of DataVoltageLevel, as Type.ToString returns it.
            get { return (typeof(DataVoltageLevel)).ToString(); }
        }

        /// <summary>
        /// When disposing, releases the four add entries from their commands and moves the import
        /// entry back to the system-level command, undoing BulidContextMenu. The finally block
        /// makes base.Dispose run even if a command call throws.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing)
                {
                    CommandManager.GetCommand("NodeAddDevice").InvokerRemove(mAddDeviceTSMI);
                    CommandManager.GetCommand("NodeAddBay").InvokerRemove(mAddBayTSMI);
                    CommandManager.GetCommand("NodeAddDevice").InvokerRemove(mAddDeviceTSB);
                    CommandManager.GetCommand("NodeAddBay").InvokerRemove(mAddBayTSB);
                    CommandManager.GetCommand("NodeVoltageLevelImportSystemElements").InvokerRemove(mImportSystemElementsTSMI);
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
