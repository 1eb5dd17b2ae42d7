/*
 * Builds and maintains the context menu and toolbar shown for storage (DataStorage) nodes in the
 * tree, and updates which of their items are visible or enabled whenever the selection changes.
 * BulidContextMenu and BuildToolBar create the storage-specific items, slot in items the base
 * class may already have created, bind each item to a named command through CommandManager, and
 * then defer to the base implementation. OnChangeLanguage re-reads every label, and
 * CreateTLVElement wraps compatible elements in a StorageTLVElement that shares this helper's
 * single menu and toolstrip. OnSelectionChanged derives login, rights and content flags from the
 * selected storage to drive item state. Dispose removes the same command bindings by the same
 * command names before disposing the items, so both build methods must have run before the
 * language, selection or dispose paths touch these fields.
 */
using System.Linq;
using System.Windows.Forms;
using Studio.Data.Facade;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Infrastructure;
using Studio.MsgBox;
using Studio.Security;
using Studio.View.Module.General.Properties;
using Studio.View.Module.General.TLV;
using Studio.View.Module.General.TLV.Elements;
using Studio.View.Module.General.Utils;
using Melrovex.Globalization;

namespace Studio.View.Module.General.NodeHelper
{
    /// <summary>
    /// Fournit l'intéraction avec les noeuds représentant les nodelabels
    /// </summary>
    public sealed class StorageNodeHelper : AbstractNodeHelper
    {
        /// <summary>
        /// Rename entries exist in both the context menu and the toolbar, and both are bound to the
        /// "NodeModify" command. The toolbar button gets a toolbar-sized, image-only counterpart.
        /// </summary>
        private ToolStripMenuItem mRenameTSMI;

        /// <summary>
        /// Bound to "NodeDeleteStorage", as is mDeleteTSB. "Close" (mCloseTSMI) is a separate entry
        /// bound to "NodeRemoveStorage".
        /// </summary>
        private ToolStripMenuItem mDeleteTSMI;

        private ToolStripButton mRenameTSB;

        private ToolStripButton mDeleteTSB;

        private ToolStripMenuItem mExportSystemTSMI;

        private ToolStripMenuItem mExportDevicesListTSMI;

        private ToolStripMenuItem mImportSystemElementsTSMI;
        
        private ToolStripMenuItem mCompactSystemTSMI;

        private ToolStripMenuItem mUpdateDataModelsTSMI;

        /// <summary>
        /// Separator after the access-control group. OnSelectionChanged shows it only when the
        /// storage is loaded and the access-control extension site is present.
        /// </summary>
        private ToolStripSeparator mSeparatorTSSAC;
        
        private ToolStripMenuItem mACControlPanelTSMI;

        private ToolStripMenuItem mACLoginTSMI;

        private ToolStripMenuItem mACLogoutTSMI;

        private ToolStripMenuItem mACChangePasswordTSMI;
        
        /// <summary>
        /// Separator after the add-device, add-substation and add-user-data-folder group. It is
        /// shown under the same condition as the add-device and add-substation items: loaded and
        /// element accessible.
        /// </summary>
        private ToolStripSeparator mSeparatorTSSAdd;

        private ToolStripMenuItem mAddSubstationTSMI;

        /// <summary>
        /// Bound to "NodeRemoveStorage". Its toolbar twin mCloseTSB is appended after the base
        /// toolbar items so that it ends up at the far end of the strip.
        /// </summary>
        private ToolStripMenuItem mCloseTSMI;

        private ToolStripButton mCloseTSB;
        
        private ToolStripMenuItem mAddDeviceTSMI;

        private ToolStripButton mAddDeviceTSB;
        
        private ToolStripButton mAddSubstationTSB;

        /// <summary>
        /// Follows mAddSubstationTSB's availability, so the separator disappears together with the
        /// add buttons it closes off.
        /// </summary>
        private ToolStripSeparator mSeparatorTSB;

        /// <summary>
        /// Follows mSynchronizeSystemTSB's availability, so no orphan separator remains when
        /// synchronization is hidden.
        /// </summary>
        private ToolStripSeparator mSeparatorSynchronizeTSB;

        private ToolStripMenuItem mAddUserDataFolderTSMI;

        private ToolStripButton mAddUserDataFolderTSB;

        private ToolStripButton mACControlPanelTSB;

        private ToolStripButton mSynchronizeSystemTSB;

        private ToolStripMenuItem mSynchronizeSystemTSMI;

        private ToolStripMenuItem mConvertSettingsFilesTSMI;

        /// <summary>
        /// Hidden by default on every selection and made available only when the storage contains
        /// at least one PX30 device.
        /// </summary>
        private ToolStripMenuItem mP30SaveInPrintFilesTSMI;

        /// <summary>
        /// Bound to the "ExportFiles" command. It is enabled only when some file in the storage
        /// sits directly in a folder whose FolderTypeId is 9 or 14.
        /// </summary>
        private ToolStripMenuItem mExportMCLCIDFilesTSMI;

        /// <summary>
        /// Constructeur de la classe StorageNodeHelper
        /// </summary>
        public StorageNodeHelper()
        {
        }

        /// <summary>
        /// Construit le menu contextuel commun à tous les noeuds 
        /// </summary>
        protected override void BulidContextMenu()
        {
            // Every storage item is instantiated before any AddRange call, because the fixed-order
            // array below would otherwise hold null references for these fields.
            mCloseTSMI = new ToolStripMenuItem();
            mDeleteTSMI = new ToolStripMenuItem();
            mExportSystemTSMI = new ToolStripMenuItem();
            mExportDevicesListTSMI = new ToolStripMenuItem();
            mImportSystemElementsTSMI = new ToolStripMenuItem();
            mCompactSystemTSMI = new ToolStripMenuItem();
            mSynchronizeSystemTSMI = new ToolStripMenuItem();
            mConvertSettingsFilesTSMI = new ToolStripMenuItem();
            mP30SaveInPrintFilesTSMI = new ToolStripMenuItem();
            mACControlPanelTSMI = new ToolStripMenuItem();
            mACLoginTSMI = new ToolStripMenuItem();
            mACLogoutTSMI = new ToolStripMenuItem();
            mACChangePasswordTSMI = new ToolStripMenuItem();
            mRenameTSMI = new ToolStripMenuItem();
            mAddDeviceTSMI = new ToolStripMenuItem();
            mAddSubstationTSMI = new ToolStripMenuItem();
            mAddUserDataFolderTSMI = new ToolStripMenuItem();
            mSeparatorTSSAdd = new ToolStripSeparator();
            mSeparatorTSSAC = new ToolStripSeparator();
            mUpdateDataModelsTSMI = new ToolStripMenuItem();
            mExportMCLCIDFilesTSMI = new ToolStripMenuItem();
            // mSendTSMI comes from the base class and may be null. When it exists, it is placed at
            // the top of the menu followed by its own separator.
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
            // A single separator closes the extraction group, and it is added only if at least one
            // extraction item exists. With both items null, no separator is added.
            if (mExtractAllRecordsTSMI != null || mExtractAllConfigurationsTSMI != null)
            {
                NodeContextMenu.Items.Add(new ToolStripSeparator());
            }
            if (mExportDataModelsTSMI != null)
            {
                NodeContextMenu.Items.Add(mExportDataModelsTSMI);
            }
            if (mExportDataModelsTSMI != null)
            {
                NodeContextMenu.Items.Add(mExportDataModelsTSMI);
            }
            // The update-data-models item is added unconditionally. Its enabled state is decided
            // later by DmmsUtils in OnSelectionChanged.
            NodeContextMenu.Items.Add(mUpdateDataModelsTSMI);
            if (mDataModelsTSS != null)
            {
                NodeContextMenu.Items.Add(mDataModelsTSS);
            }
            // The array order is the on-screen order of the menu. Items owned by the base class
            // (mDataModelsTSS, mCyclicSubstationScanTSMI, mCyclicSubstationScanTSS) are positioned
            // here among the storage items. Each separator created inline is a new instance, which
            // is why they need no field.
            NodeContextMenu.Items.AddRange(new ToolStripItem[] { 
                mDataModelsTSS, 
                mExportSystemTSMI, 
                mExportDevicesListTSMI, 
                mImportSystemElementsTSMI, 
                mExportMCLCIDFilesTSMI,
                mCompactSystemTSMI, 
                mSynchronizeSystemTSMI, 
                mConvertSettingsFilesTSMI,
                mP30SaveInPrintFilesTSMI,
                new ToolStripSeparator(),
                mACControlPanelTSMI, 
                mACLoginTSMI, 
                mACLogoutTSMI, 
                mACChangePasswordTSMI,
                mSeparatorTSSAC,
                mCyclicSubstationScanTSMI, 
                mCyclicSubstationScanTSS, 
                mAddDeviceTSMI, 
                mAddSubstationTSMI, 
                mAddUserDataFolderTSMI,
                mSeparatorTSSAdd,
                mRenameTSMI, 
                mCloseTSMI, 
                mDeleteTSMI, 
                new ToolStripSeparator() 
            });

            //
            // mDeleteTSMI
            //
            mDeleteTSMI.Image = Resources.DeleteHS;
            mDeleteTSMI.Name = "mDeleteTSMI";
            mDeleteTSMI.Text = LanguageResources.GetString("Delete");
            //
            // mExportSystemTSMI
            //
            mExportSystemTSMI.Image = Resources.MoveToFolderHS;
            mExportSystemTSMI.Name = "mExportSystemTSMI";
            // Labels of items that open a dialog get a trailing "...". OnChangeLanguage rebuilds
            // them with the same format, so the two places must stay in step.
            mExportSystemTSMI.Text = string.Format("{0}...", LanguageResources.GetString("ExportSystem"));
            //
            // mExportDevicesListTSMI
            //
            mExportDevicesListTSMI.Image = Resources.MoveToFolderHS;
            mExportDevicesListTSMI.Name = "mExportDevicesListTSMI";
            mExportDevicesListTSMI.Text = string.Format("{0}...", LanguageResources.GetString("ExportDevicesList"));
            //
            // mImportSystemElementsTSMI
            //
            mImportSystemElementsTSMI.Image = Resources.MoveToFolderHS;
            mImportSystemElementsTSMI.Name = "mImportSystemElementsTSMI";
            mImportSystemElementsTSMI.Text = string.Format("{0}...", LanguageResources.GetString("ImportSystemElements"));
            //
            // mCompactSystemTSMI
            //
            mCompactSystemTSMI.Image = Resources.gear_2;
            mCompactSystemTSMI.Name = "mCompactSystemTSMI";
            mCompactSystemTSMI.Text = string.Format("{0}...", LanguageResources.GetString("CompactSystem"));
            //
            // mSynchronizeSystemTSMI
            //
            mSynchronizeSystemTSMI.Image = Resources._20;
            mSynchronizeSystemTSMI.Name = "mSynchronizeSystem";
            mSynchronizeSystemTSMI.Text = string.Format("{0}...", LanguageResources.GetString("SynchronizeSystem"));
            //
            // mConvertSettingsFilesTSMI
            //
            mConvertSettingsFilesTSMI.Text = LanguageResources.GetString("ConvertSettingsFiles") + "...";
            // 
            // mP30SaveInPrintFilesTSMI
            // 
            mP30SaveInPrintFilesTSMI.Image = Resources.saveHS;
            mP30SaveInPrintFilesTSMI.Text = LanguageResources.GetString("SaveInPrintFiles") + "...";
            //
            // mUpdateDataModelsTSMI
            //
            mUpdateDataModelsTSMI.Name = "mUpdateDataModelsTSMI";
            mUpdateDataModelsTSMI.Text = string.Format("{0}...", LanguageResources.GetString("UpdateDataModels"));
            //
            // mCloseTSMI
            //
            mCloseTSMI.Image = Resources.DeleteFolderHS;
            mCloseTSMI.Name = "mCloseTSMI";
            mCloseTSMI.Text = LanguageResources.GetString("Close");
            //
            // mAddDeviceTSMI
            //
            mAddDeviceTSMI.Name = "mAddDeviceTSMI";
            mAddDeviceTSMI.Text = LanguageResources.GetString("AddDevice");
            mAddDeviceTSMI.Image = Resources.NewDeviceHS;
            //
            // mAddSubstationTSMI
            //
            mAddSubstationTSMI.Name = "mAddSubstationTSMI";
            mAddSubstationTSMI.Text = LanguageResources.GetString("NewSubstation");
            mAddSubstationTSMI.Image = Resources.NewSubStationHS;

            //
            // mAddUserDataFolderTSMI
            //
            mAddUserDataFolderTSMI.Name = "mAddUserDataFolderTSMI";
            mAddUserDataFolderTSMI.Text = LanguageResources.GetString("AddNewUserDataFolder");
            mAddUserDataFolderTSMI.Image = Resources.NewUDFHS;
            //
            // mRenameTSMI
            //
            mRenameTSMI.Name = "mRenameTSMI";
            mRenameTSMI.Text = LanguageResources.GetString("Rename");
            mRenameTSMI.Image = Resources.RenameFolderHS;
            //
            // mACControlPanelTSMI
            //
            mACControlPanelTSMI.Name = "mACControlPanelTSMI";
            mACControlPanelTSMI.Text = LanguageResources.GetString("AccessControl");
            mACControlPanelTSMI.Image = Resources.userAccounts;
            //
            // mACLoginTSMI
            //
            mACLoginTSMI.Name = "mACLoginTSMI";
            mACLoginTSMI.Text = LanguageResources.GetString("Login");
            mACLoginTSMI.Image = Resources.PrimaryKeyHS;
            //
            // mACLogoutTSMI
            //
            mACLogoutTSMI.Name = "mACLogoutTSMI";
            mACLogoutTSMI.Text = LanguageResources.GetString("Logout");
            mACLogoutTSMI.Image = Resources.PrimaryKeyHS;
            //
            // mACChangePasswordTSMI
            //
            mACChangePasswordTSMI.Name = "mACChangePasswordTSMI";
            mACChangePasswordTSMI.Text = LanguageResources.GetString("ChangePassword");
            mACChangePasswordTSMI.Image = Resources.PrimaryKeyHS;

            mExportMCLCIDFilesTSMI.Image = Resources.MoveToFolderHS;
            mExportMCLCIDFilesTSMI.Text = LanguageResources.GetString("ExportMCLCIDFiles") + "...";

            // Each item is registered as an invoker of a command looked up by name. Dispose
            // removes these registrations by the same names, so renaming a command here requires
            // the matching change there.
            CommandManager.GetCommand("NodeRemoveStorage").InvokerAdd(mCloseTSMI);
            CommandManager.GetCommand("NodeDeleteStorage").InvokerAdd(mDeleteTSMI);
            CommandManager.GetCommand("NodeExportSystem").InvokerAdd(mExportSystemTSMI);
            CommandManager.GetCommand("NodeExportDevicesList").InvokerAdd(mExportDevicesListTSMI);
            CommandManager.GetCommand("NodeSystemImportSystemElements").InvokerAdd(mImportSystemElementsTSMI);
            CommandManager.GetCommand("NodeCompactStorage").InvokerAdd(mCompactSystemTSMI);
            CommandManager.GetCommand("SynchronizeSystem").InvokerAdd(mSynchronizeSystemTSMI);
            CommandManager.GetCommand("ConvertSettingsFiles").InvokerAdd(mConvertSettingsFilesTSMI);
            CommandManager.GetCommand("P30SaveInPrintFiles").InvokerAdd(mP30SaveInPrintFilesTSMI);
            CommandManager.GetCommand("NodeUpdateDataModels").InvokerAdd(mUpdateDataModelsTSMI);
            CommandManager.GetCommand("PanelAccessControlShow").InvokerAdd(mACControlPanelTSMI);
            CommandManager.GetCommand("StorageLogin").InvokerAdd(mACLoginTSMI);
            CommandManager.GetCommand("StorageLogout").InvokerAdd(mACLogoutTSMI);
            CommandManager.GetCommand("StorageChPassword").InvokerAdd(mACChangePasswordTSMI);
            CommandManager.GetCommand("NodeAddSubstation").InvokerAdd(mAddSubstationTSMI);
            CommandManager.GetCommand("NodeModify").InvokerAdd(mRenameTSMI);
            CommandManager.GetCommand("NodeAddDevice").InvokerAdd(mAddDeviceTSMI);
            CommandManager.GetCommand("NodeAddUserDataFolder").InvokerAdd(mAddUserDataFolderTSMI);
            CommandManager.GetCommand("ExportFiles").InvokerAdd(mExportMCLCIDFilesTSMI);

            // The base menu construction runs only after all storage items have been added and
            // bound.
            base.BulidContextMenu();
        }

        /// <summary>
        /// Construit la barre d'outils commune à tous les noeuds 
        /// </summary>
        protected override void BuildToolBar()
        {
            // Toolbar buttons are created first because the AddRange below stores these references
            // directly.
            mAddDeviceTSB = new ToolStripButton();
            mAddSubstationTSB = new ToolStripButton();
            mAddUserDataFolderTSB = new ToolStripButton();
            mSynchronizeSystemTSB = new ToolStripButton();
            mSeparatorSynchronizeTSB = new ToolStripSeparator();
            mRenameTSB = new ToolStripButton();
            mSeparatorTSB = new ToolStripSeparator();
            mCloseTSB = new ToolStripButton();
            mDeleteTSB = new ToolStripButton();
            mACControlPanelTSB = new ToolStripButton();
            // Mirrors the menu: the base-provided send button, when present, leads the strip with
            // its own separator.
            if (mSendTSB != null)
            {
                NodeToolStrip.Items.AddRange(new ToolStripItem[] { mSendTSB, new ToolStripSeparator() });
            }
            // Fixed left-to-right order of the storage buttons. The close button is deliberately
            // absent from this list and is appended after the base items instead.
            NodeToolStrip.Items.AddRange(new ToolStripItem[] { 
                mACControlPanelTSB,
                mAddDeviceTSB, 
                mAddSubstationTSB, 
                mAddUserDataFolderTSB,
                mSeparatorTSB,
                mSynchronizeSystemTSB,
                mSeparatorSynchronizeTSB,
                mRenameTSB,
                mDeleteTSB,
                new ToolStripSeparator() 
            });

            //
            //mAddSubstationTSB
            //
            mAddSubstationTSB.Name = "mAddSubstationTSB";
            // Toolbar buttons use DisplayStyle Image, so Text acts only as the button's accessible
            // name and tooltip source, not as visible text.
            mAddSubstationTSB.Text = LanguageResources.GetString("NewSubstation");
            mAddSubstationTSB.Image = Resources.NewSubStationHS;
            mAddSubstationTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;
            //
            //mRenameTSB
            //
            mRenameTSB.Name = "mRenameTSB";
            mRenameTSB.Text = LanguageResources.GetString("Rename");
            mRenameTSB.Image = Resources.RenameFolderHS;
            mRenameTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;
            //
            // mCloseTSB
            //
            mCloseTSB.Name = "mCloseTSB";
            mCloseTSB.Text = LanguageResources.GetString("Close");
            mCloseTSB.Image = Resources.DeleteFolderHS;
            mCloseTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;
            //
            // mDeleteTSB
            //
            mDeleteTSB.Name = "mDeleteTSB";
            mDeleteTSB.Text = LanguageResources.GetString("Delete");
            mDeleteTSB.Image = Resources.DeleteHS;
            mDeleteTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;
            //
            // mACControlPanelTSB
            //
            mACControlPanelTSB.Name = "mACControlPanelTSB";
            mACControlPanelTSB.Text = LanguageResources.GetString("AccessControl");
            mACControlPanelTSB.Image = Resources.userAccounts;
            mACControlPanelTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;
            //
            // mAddDeviceTSB
            //
            mAddDeviceTSB.Name = "mAddDeviceTSB";
            mAddDeviceTSB.Text = LanguageResources.GetString("AddDevice");
            mAddDeviceTSB.Image = Resources.NewDeviceHS;
            mAddDeviceTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;
            //
            // mAddUserDataFolderTSB
            //
            mAddUserDataFolderTSB.Name = "mAddUserDataFolderTSB";
            mAddUserDataFolderTSB.Text = LanguageResources.GetString("AddNewUserDataFolder");
            mAddUserDataFolderTSB.Image = Resources.NewUDFHS;
            mAddUserDataFolderTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;
            //
            // mSynchronizeSystemTSB
            //
            mSynchronizeSystemTSB.Name = "mSynchronizeSystemTSB";
            mSynchronizeSystemTSB.Text = LanguageResources.GetString("SynchronizeSystem");
            mSynchronizeSystemTSB.Image = Resources._20;
            mSynchronizeSystemTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;

            // Toolbar buttons share their commands with the matching menu items. For example, both
            // mCloseTSMI and mCloseTSB invoke "NodeRemoveStorage".
            CommandManager.GetCommand("NodeRemoveStorage").InvokerAdd(mCloseTSB);
            CommandManager.GetCommand("NodeDeleteStorage").InvokerAdd(mDeleteTSB);
            CommandManager.GetCommand("NodeAddSubstation").InvokerAdd(mAddSubstationTSB);
            CommandManager.GetCommand("NodeModify").InvokerAdd(mRenameTSB);
            CommandManager.GetCommand("PanelAccessControlShow").InvokerAdd(mACControlPanelTSB);
            CommandManager.GetCommand("NodeAddDevice").InvokerAdd(mAddDeviceTSB);
            CommandManager.GetCommand("NodeAddUserDataFolder").InvokerAdd(mAddUserDataFolderTSB);
            CommandManager.GetCommand("SynchronizeSystem").InvokerAdd(mSynchronizeSystemTSB);

            // Because AddRange appends, whatever the base adds to NodeToolStrip lands between the
            // storage buttons and the trailing separator plus close button added next.
            base.BuildToolBar();
            NodeToolStrip.Items.AddRange(new ToolStripItem[] { 
                new ToolStripSeparator(), 
                mCloseTSB 
            });
        }

        /// <summary>
        /// Fournit les actions suite à un changement de langage de l'interface de laSTUDIO
        /// </summary>
        protected override void OnChangeLanguage()
        {
            // Every text is re-read from LanguageResources using the same keys and "..." suffixes
            // as the build methods. Images and names do not depend on the language, so they are
            // left untouched.
            mCloseTSMI.Text = LanguageResources.GetString("Close");
            mDeleteTSMI.Text = LanguageResources.GetString("Delete");
            mRenameTSMI.Text = LanguageResources.GetString("Rename");
            mExportSystemTSMI.Text = string.Format("{0}...", LanguageResources.GetString("ExportSystem"));
            mExportDevicesListTSMI.Text = string.Format("{0}...", LanguageResources.GetString("ExportDevicesList"));
            mImportSystemElementsTSMI.Text = string.Format("{0}...", LanguageResources.GetString("ImportSystemElements"));
            mCompactSystemTSMI.Text = string.Format("{0}...", LanguageResources.GetString("CompactSystem"));
            mSynchronizeSystemTSMI.Text = string.Format("{0}...", LanguageResources.GetString("SynchronizeSystem"));
            mConvertSettingsFilesTSMI.Text = LanguageResources.GetString("ConvertSettingsFiles") + "...";
            mP30SaveInPrintFilesTSMI.Text = LanguageResources.GetString("SaveInPrintFiles") + "...";
            mUpdateDataModelsTSMI.Text = string.Format("{0}...", LanguageResources.GetString("UpdateDataModels"));
            mACControlPanelTSMI.Text = LanguageResources.GetString("AccessControl");
            mACLoginTSMI.Text = LanguageResources.GetString("Login");
            mACLogoutTSMI.Text = LanguageResources.GetString("Logout");
            mACChangePasswordTSMI.Text = LanguageResources.GetString("ChangePassword");
            //
            // mCloseTSB
            //
            mCloseTSB.Text = LanguageResources.GetString("Close");
            //
            // mDeleteTSB
            //
            mDeleteTSB.Text = LanguageResources.GetString("Delete");
            //
            // mRenameTSB
            //
            mRenameTSB.Text = LanguageResources.GetString("Rename");
            //
            // mACControlPanelTSB
            //
            mACControlPanelTSB.Text = LanguageResources.GetString("AccessControl");
            //
            // mSynchronizeSystemTSB
            //
            mSynchronizeSystemTSB.Text = LanguageResources.GetString("SynchronizeSystem");

            // Paired menu and toolbar entries share one resource key so that both always show the
            // same wording.
            mAddSubstationTSMI.Text = LanguageResources.GetString("NewSubstation");
            mAddSubstationTSB.Text = LanguageResources.GetString("NewSubstation");

            mAddDeviceTSMI.Text = LanguageResources.GetString("AddDevice");
            mAddDeviceTSB.Text = LanguageResources.GetString("AddDevice");

            mAddUserDataFolderTSMI.Text = LanguageResources.GetString("AddNewUserDataFolder");
            mAddUserDataFolderTSB.Text = LanguageResources.GetString("AddNewUserDataFolder");

            mExportMCLCIDFilesTSMI.Text = LanguageResources.GetString("ExportMCLCIDFiles") + "...";

            // The base refresh runs last, after the storage-specific labels have been updated.
            base.OnChangeLanguage();
        }

        /// <summary>
        /// Crée l'objet @see Element associé au proxy donné
        /// </summary>
        /// <param name="element"> element</param>
        /// <returns> Noeud TLV construit par le NodeHelper. Peut être null si le LabelProvider ne prend pas
        /// le proxy en charge</returns>
        public override TLVElement CreateTLVElement(IElement element)
        {
            // Returns null for any element this helper does not handle, which lets the caller try
            // another helper.
            if (IsCompatible(element))
            {
                // The proxy returned by DataFacade is cast to StorageProxy. Every storage node
                // created here shares this helper's single NodeContextMenu and NodeToolStrip
                // instances rather than getting its own copies.
                StorageTLVElement storageTLVElement = new StorageTLVElement((StorageProxy)DataFacade.CreateProxy(element))
                {
                    Menu = NodeContextMenu,
                    Toolbar = NodeToolStrip
                };

                // Refresh is called before the element is returned, so the node is populated when
                // the caller receives it.
                storageTLVElement.Refresh();
                return storageTLVElement;
            }
            return null;
        }

        /// <summary>
        /// doit on traiter le noeud sélectionné
        /// </summary>
        /// <param name="proxy">noeud sélectionné</param>
        protected override void OnSelectionChanged(IElementProxy proxy)
        {
            // The base selection handling runs first. Storage-specific state is applied afterwards
            // and therefore overrides base settings for the shared items.
            base.OnSelectionChanged(proxy);
            // When the proxy is null or not a storage, nothing below runs, and the storage items
            // keep whatever state the previous selection left them in.
            if (proxy != null && IsCompatible(proxy.Data))
            {
                StorageProxy storageProxy = (StorageProxy)proxy;
                bool isLoaded = storageProxy.TypedData.IsLoaded;
                bool isLogged = storageProxy.TypedData.IsLogged;
                bool isAdministrator = Tools.IsAdministratorLogOn(proxy.Data);
                bool isElementAccessible = Tools.IsElementAccessible(proxy.Data);
                bool securityModule = ExtenstionSites.Contains(KnownExtensionSites.PanelAccessControl);
                bool containsDevices = GetNodesUtils().ContainsDevices(proxy);
                // A storage counts as empty when it has no children of any IElement type. Only
                // then is "Export system" disabled.
                bool isStorageEmpty = proxy.Data.GetAllChildrenByType<IElement>().Length == 0;
                // This check is true when at least one DataFile has a DataFileFolder parent with
                // FolderTypeId 9 or 14. For example, one file inside a folder of type 14 makes it
                // true, while a file whose parent is not a DataFileFolder is ignored.
                var hasProgFiles = proxy.Data.GetAllChildrenByType<DataFile>().Where(f =>
                    {
                        var parentFolder = f.Parent as DataFileFolder;
                        return parentFolder != null &&
                               (parentFolder.FolderTypeId == 9 ||
                                parentFolder.FolderTypeId == 14);
                    }).Count() > 0;

                // Unlike the toolbar twin set further down, the control-panel menu item requires
                // only administrator rights and a loaded storage. It does not require the security
                // extension site.
                mACControlPanelTSMI.Available = isAdministrator && isLoaded;
                // Login and logout are mutually exclusive through isLogged. For example, a loaded
                // storage with the security module and no login shows Login and hides Logout and
                // Change password.
                mACLoginTSMI.Available = !isLogged && isLoaded && securityModule;
                mACLogoutTSMI.Available = isLogged && isLoaded && securityModule;
                mACChangePasswordTSMI.Available = isLogged && isLoaded && securityModule;
                mSeparatorTSSAC.Available = isLoaded && securityModule;
                mAddDeviceTSMI.Available = isLoaded && isElementAccessible;
                mAddSubstationTSMI.Available = isLoaded && isElementAccessible;
                mSeparatorTSSAdd.Available = isLoaded && isElementAccessible;
                mACChangeLevelTSMI.Available = isAdministrator && isLoaded && securityModule;
                mACChangeLevelTSB.Available = isAdministrator && isLoaded && securityModule;
                mACChangeLevelTSB.Available = isAdministrator && isLoaded && securityModule;
                mACShowLevelTSB.Available = isLoaded && securityModule;
                mACControlPanelTSB.Available = isAdministrator && isLoaded && securityModule;
                mAddDeviceTSB.Available = isLoaded && isElementAccessible;
                mSynchronizeSystemTSB.Available = isLoaded && isElementAccessible;
                mAddSubstationTSB.Available = isLoaded && isElementAccessible;
                // The separators copy the availability of the button just before them, so hiding
                // that button also hides the separator.
                mSeparatorTSB.Available = mAddSubstationTSB.Available;
                mSeparatorSynchronizeTSB.Available = mSynchronizeSystemTSB.Available;
                // Enabled, unlike Available, keeps these items visible but greyed out. For
                // example, a storage with no devices still shows "Export devices list", but it
                // cannot be clicked.
                mExportDevicesListTSMI.Enabled = containsDevices;
                mExportSystemTSMI.Enabled = !isStorageEmpty;
                mExportMCLCIDFilesTSMI.Enabled = hasProgFiles;
                // Whether data models can be updated depends on the Torvatra service check,
                // evaluated in the selected-node device scope.
                mUpdateDataModelsTSMI.Enabled = DmmsUtils.CanUseTorvatraService(DataFacade, DmmsUtils.DeviceScopeContext.dscSelectedNode);
                // The add-user-data-folder entries are hidden as soon as the storage already has a
                // user data folder. The toolbar button follows the menu item.
                mAddUserDataFolderTSMI.Available = !IsExistsUserDataFolder(proxy.Data);
                mAddUserDataFolderTSB.Available = mAddUserDataFolderTSMI.Available;
                mConvertSettingsFilesTSMI.Enabled = containsDevices;

                // The item is reset to hidden on every selection, so a storage without PX30
                // devices never inherits the visible state from a previously selected storage.
                mP30SaveInPrintFilesTSMI.Available = false;
                // Only PX30 devices make the item visible. When there are none,
                // the block below is skipped and the item stays hidden.
                var p30devs = proxy.Data.GetAllChildrenByType<DataDevice>().Where(dev => dev.DeviceType == (int)DeviceTypeEnum.PX30);
                if (p30devs.Count() > 0)
                {
                    // Once PX30 devices exist, the item starts out visible, enabled and without a
                    // tooltip. These values clear any disabled state left over from an earlier
                    // selection.
                    mP30SaveInPrintFilesTSMI.Available = true;
                    mP30SaveInPrintFilesTSMI.Enabled = true;
                    mP30SaveInPrintFilesTSMI.ToolTipText = string.Empty;
                    // This check looks for settings-folder files whose protocol is IEC103 or
                    // IEC103ExtPlatform. Files outside a DataFileFolder, or in other folder types,
                    // are ignored.
                    var hasP30DebuggerData = proxy.Data.GetAllChildrenByType<DataFile>().Where(f =>
                    {
                        var parentFolder = f.Parent as DataFileFolder;
                        return parentFolder != null &&
                               parentFolder.FolderTypeId == (int)FileFolderEnum.Settings &&
                               (f.ProtocolType == (int)ProtocolTypeEnum.IEC103 || f.ProtocolType == (int)ProtocolTypeEnum.IEC103ExtPlatform);
                    }).Count() > 0;
                    // With PX30 devices but no such settings file, the item stays visible but
                    // disabled, and its tooltip gives the localized reason followed by a period.
                    if (!hasP30DebuggerData)
                    {
                        mP30SaveInPrintFilesTSMI.Enabled = false;
                        mP30SaveInPrintFilesTSMI.ToolTipText = LanguageResources.GetString("NoP30SettingsFileInSystem") + ".";
                    }
                }
            }
        }

        /// <summary>
        /// Fournit le type élément géré par ce NodeHelper
        /// </summary>
        /// <returns>Type</returns>
        public override string CompatibleType
        {
            get 
            { 
                // Returns the full type name of DataStorage as given by Type.ToString, that is,
                // the namespace-qualified class name.
                return typeof(DataStorage).ToString(); 
            }
        }

        /// <summary>
        /// Dispose
        /// </summary>
        /// <param name="disposing">disposing</param>
        protected override void Dispose(bool disposing)
        {
            // The finally block guarantees that base.Dispose runs even if unregistering a command
            // or disposing an item throws.
            try
            {
                if (disposing)
                {
                    // Command registrations are removed first, by the same command names used in
                    // the build methods, and only then are the items disposed.
                    CommandManager.GetCommand("NodeRemoveStorage").InvokerRemove(mCloseTSMI);
                    CommandManager.GetCommand("NodeDeleteStorage").InvokerRemove(mDeleteTSMI);
                    CommandManager.GetCommand("NodeExportSystem").InvokerRemove(mExportSystemTSMI);
                    CommandManager.GetCommand("NodeExportDevicesList").InvokerRemove(mExportDevicesListTSMI);
                    CommandManager.GetCommand("NodeSystemImportSystemElements").InvokerRemove(mImportSystemElementsTSMI);
                    CommandManager.GetCommand("NodeCompactStorage").InvokerRemove(mCompactSystemTSMI);
                    CommandManager.GetCommand("SynchronizeSystem").InvokerRemove(mSynchronizeSystemTSMI);
                    CommandManager.GetCommand("ConvertSettingsFiles").InvokerRemove(mConvertSettingsFilesTSMI);
                    CommandManager.GetCommand("P30SaveInPrintFiles").InvokerRemove(mP30SaveInPrintFilesTSMI);
                    CommandManager.GetCommand("SynchronizeSystem").InvokerRemove(mSynchronizeSystemTSB);
                    CommandManager.GetCommand("NodeUpdateDataModels").InvokerRemove(mUpdateDataModelsTSMI);
                    CommandManager.GetCommand("PanelAccessControlShow").InvokerRemove(mACControlPanelTSMI);
                    CommandManager.GetCommand("StorageLogin").InvokerRemove(mACLoginTSMI);
                    CommandManager.GetCommand("StorageLogout").InvokerRemove(mACLogoutTSMI);
                    CommandManager.GetCommand("StorageChPassword").InvokerRemove(mACChangePasswordTSMI);
                    CommandManager.GetCommand("NodeAddSubstation").InvokerRemove(mAddSubstationTSMI);
                    CommandManager.GetCommand("NodeModify").InvokerRemove(mRenameTSMI);
                    CommandManager.GetCommand("NodeRemoveStorage").InvokerRemove(mCloseTSB);
                    CommandManager.GetCommand("NodeDeleteStorage").InvokerRemove(mDeleteTSB);
                    CommandManager.GetCommand("NodeAddSubstation").InvokerRemove(mAddSubstationTSB);
                    CommandManager.GetCommand("NodeModify").InvokerRemove(mRenameTSB);
                    CommandManager.GetCommand("PanelAccessControlShow").InvokerRemove(mACControlPanelTSB);
                    CommandManager.GetCommand("NodeAddDevice").InvokerRemove(mAddDeviceTSMI);
                    CommandManager.GetCommand("NodeAddDevice").InvokerRemove(mAddDeviceTSB);
                    CommandManager.GetCommand("NodeAddUserDataFolder").InvokerRemove(mAddUserDataFolderTSMI);
                    CommandManager.GetCommand("NodeAddUserDataFolder").InvokerRemove(mAddUserDataFolderTSB);
                    CommandManager.GetCommand("ExportFiles").InvokerRemove(mExportMCLCIDFilesTSMI);

                    // Items are disposed only on the explicit disposing path. On the finalizer
                    // path (disposing false), only the base cleanup runs.
                    mCloseTSMI.Dispose();
                    mDeleteTSMI.Dispose();
                    mExportSystemTSMI.Dispose();
                    mExportDevicesListTSMI.Dispose();
                    mImportSystemElementsTSMI.Dispose();
                    mCompactSystemTSMI.Dispose();
                    mSynchronizeSystemTSMI.Dispose();
                    mConvertSettingsFilesTSMI.Dispose();
                    mP30SaveInPrintFilesTSMI.Dispose();
                    mUpdateDataModelsTSMI.Dispose();
                    mACControlPanelTSMI.Dispose();
                    mACLoginTSMI.Dispose();
                    mACLogoutTSMI.Dispose();
                    mACChangePasswordTSMI.Dispose();
                    mAddSubstationTSMI.Dispose();
                    mRenameTSMI.Dispose();
                    mCloseTSB.Dispose();
                    mDeleteTSB.Dispose();
                    mAddSubstationTSB.Dispose();
                    mRenameTSB.Dispose();
                    mACControlPanelTSB.Dispose();
                    mAddDeviceTSMI.Dispose();
                    mAddDeviceTSB.Dispose();
                    mAddUserDataFolderTSMI.Dispose();
                    mAddUserDataFolderTSB.Dispose();
                    mExportMCLCIDFilesTSMI.Dispose();
                }
            }
            finally  
            {
                // The base class is disposed last, after the storage-specific cleanup.
                base.Dispose(disposing);
            }
        }
    }
}
