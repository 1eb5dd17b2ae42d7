/*
 * Builds and maintains the context menu and toolbar shown for a selected explorer node, and leaves
 * the compatible type id and the TLV element creation to subclasses. The constructor only
 * instantiates the items. Initialize then runs the overridable build steps, which place, label and
 * bind each item to a named command through CommandManager, and afterwards registers command
 * handlers and injects the services. Clicks therefore go to those commands rather than to code
 * here. Select passes a proxy to OnSelectionChanged on the UI thread, which recomputes enabled,
 * available and checked states from the clipboard context, the element's data and storage, the
 * logged-on role and the settings. Settings changes and the ChangeLanguage command keep check
 * marks and labels current until Dispose detaches them.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using Melrovex.Globalization;

using Studio.Data.Library;
using Studio.Data.Facade;
using Studio.Data.Facade.Context.CommonContexts;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Facade.Connection;
using Studio.Infrastructure;
using Studio.Security;

using Studio.View.Module.General.Properties;
using Studio.View.Module.General.TLV;
using Studio.View.Module.General.Utils;

namespace Studio.View.Module.General.NodeHelper
{
    using Settings = Studio.Settings.Properties.Settings;

    /// <summary>
    /// Base for per-type node helpers. Subclasses supply CompatibleType and CreateTLVElement, can
    /// override the build steps and OnSelectionChanged, and can use the Insert helpers to place
    /// extra items before an existing one.
    /// </summary>
    public abstract class AbstractNodeHelper : INodeHelper, IDisposable
    {
        #region Fields

        /// <summary>
        /// Exposed as NodeContextMenu. Its Opening event refreshes every item from
        /// DataFacade.SelectedElement just before the menu appears.
        /// </summary>
        private ContextMenuStrip mContextMenu;
        /// <summary>
        /// Exposed as NodeToolStrip. AllowMerge lets a host ToolStrip merge these items into its
        /// own.
        /// </summary>
        private ToolStrip mToolStrip;

        /// <summary>
        /// Protected so subclasses can place or toggle these items. The base menu build labels
        /// mSendTSMI and the two extract items and binds them to commands, but it does not add them
        /// to the menu.
        /// </summary>
        protected ToolStripMenuItem mSendTSMI;
        protected ToolStripMenuItem mExtractAllRecordsTSMI;
        protected ToolStripMenuItem mExtractAllConfigurationsTSMI;
        protected ToolStripMenuItem mShowPropertiesTSMI;
        protected ToolStripMenuItem mExploreTSMI;
        protected ToolStripMenuItem mPasteTSMI;
        /// <summary>
        /// Private, so its visibility is decided solely by OnSelectionChanged.
        /// </summary>
        private ToolStripMenuItem mDeleteTSMI;
        /// <summary>
        /// Parent of the four access-level entries. It starts unavailable in BulidContextMenu.
        /// </summary>
        protected ToolStripMenuItem mACChangeLevelTSMI;
        protected ToolStripMenuItem mAccessLevelDTSMI;
        /// <summary>
        /// The numbered level items and the default item carry their level in Tag (-1 for default,
        /// then 0, 1, 2). All four are invokers of the same AccessLevel command, so the Tag is what
        /// tells them apart.
        /// </summary>
        protected ToolStripMenuItem mAccessLevel0TSMI;
        protected ToolStripMenuItem mAccessLevel1TSMI;
        protected ToolStripMenuItem mAccessLevel2TSMI;

        /// <summary>
        /// Toolbar counterparts of the menu items. Their access-level Checked states are copied
        /// from the menu items in OnSelectionChanged.
        /// </summary>
        protected ToolStripButton mSendTSB;
        protected ToolStripButton mShowPropertiesTSB;
        protected ToolStripButton mExploreTSB;
        protected ToolStripButton mPasteTSB;
        protected ToolStripDropDownButton mACChangeLevelTSB;
        protected ToolStripMenuItem mAccessLevelDTSB;
        protected ToolStripMenuItem mAccessLevel0TSB;
        protected ToolStripMenuItem mAccessLevel1TSB;
        protected ToolStripMenuItem mAccessLevel2TSB;
        /// <summary>
        /// Drop-down holding the explorer display toggles. Their Checked states follow
        /// Settings.Default through OnPropertyChanged.
        /// </summary>
        protected ToolStripDropDownButton mOptionsTSB;
        protected ToolStripMenuItem mShowPrecedessorTSB;
        protected ToolStripMenuItem mACShowLevelTSB;
        protected ToolStripMenuItem mShowTreeViewLinesTSB;
        protected ToolStripMenuItem mDisplayLongFileNamesTSB;

        /// <summary>
        /// Separators placed between groups in the menu and in the toolbar.
        /// </summary>
        protected ToolStripSeparator mPasteTSMIS;
        protected ToolStripSeparator mPasteTSBS;
        protected ToolStripSeparator mShowPropertiesTSBS;
        protected ToolStripSeparator mCyclicSubstationScanTSS;

        // cyclic scan
        protected ToolStripMenuItem mCyclicSubstationScanTSMI;
        /// <summary>
        /// Enabled from a DmmsUtils check scoped to the selected node whenever a proxy is selected.
        /// </summary>
        protected ToolStripMenuItem mExportDataModelsTSMI;
        protected ToolStripSeparator mDataModelsTSS;

        // safe repository
        protected ToolStripMenuItem mSafeRepositoryBrowseTSMI;
        /// <summary>
        /// These items are placed in the context menu and bound to commands, but OnSelectionChanged
        /// hides all four at its end. A subclass that wants them shown has to set Available after
        /// calling the base method.
        /// </summary>
        protected ToolStripMenuItem mSafeRepositorySendTSMI;
        protected ToolStripSeparator mSafeRepositorySeparator;
        protected ToolStripMenuItem mSafeRepositoryAddTSMI;


        /// <summary>
        /// Runs the device checks on the selection that drive the send, extract and cyclic scan
        /// items. Subclasses reach it through GetNodesUtils.
        /// </summary>
        private NodesUtils nodesUtils;
        #endregion

        #region INodeHelper Members

        /// <summary>
        /// Builds the TLV element for an element of this helper's type.
        /// </summary>
        public abstract TLVElement CreateTLVElement(IElement element);

        /// <summary>
        /// Type id that IsCompatible compares with an element's TypeId.
        /// </summary>
        public abstract string CompatibleType { get; }

        #endregion

        #region Services

        /// <summary>
        /// Backing fields for the injected services. ServicesManager.InjectService(this) in
        /// Initialize is expected to set them, so DataFacade is not available before Initialize
        /// runs, yet both the menu Opening handler and OnSelectionChanged read it.
        /// </summary>
        private IDataFacade mDataFacade;
        private IFilesManager mFilesManager;
        private IConnectionsManager mConnectionsManager;
        private IExtensionSiteManager mExtensionSiteManager;

        [ServiceInjection(typeof(IDataFacade))]
        public IDataFacade DataFacade
        {
            get { return mDataFacade; }
            set { mDataFacade = value; }
        }

        [ServiceInjection(typeof(IFilesManager))]
        public IFilesManager FilesManager
        {
            get { return mFilesManager; }
            set { mFilesManager = value; }
        }

        [ServiceInjection(typeof(IConnectionsManager))]
        public IConnectionsManager ConnectionsManager
        {
            get { return mConnectionsManager; }
            set { mConnectionsManager = value; }
        }

        /// <summary>
        /// The property keeps the name ExtenstionSites and is exposed as it stands.
        /// </summary>
        [ServiceInjection(typeof(IExtensionSiteManager))]
        public IExtensionSiteManager ExtenstionSites
        {
            get { return mExtensionSiteManager; }
            set { mExtensionSiteManager = value; }
        }
        #endregion

        #region CTOR

        /// <summary>
        /// Creates all items and fonts and subscribes to Settings.Default.PropertyChanged. That
        /// static event holds a reference to this helper until Dispose removes the handler.
        /// </summary>
        protected AbstractNodeHelper()
        {
            this.nodesUtils = new NodesUtils();

            // Events Subscription
            Settings.Default.PropertyChanged += OnPropertyChanged;

            // Items are only instantiated here. Their text, images, tags and command bindings are
            // assigned by the build steps that Initialize runs.
            mSendTSMI = new ToolStripMenuItem();
            mExtractAllConfigurationsTSMI = new ToolStripMenuItem();
            mExtractAllRecordsTSMI = new ToolStripMenuItem();

            mShowPropertiesTSMI = new ToolStripMenuItem();
            mExploreTSMI = new ToolStripMenuItem();
            mPasteTSMI = new ToolStripMenuItem();
            mDeleteTSMI = new ToolStripMenuItem();
            mACChangeLevelTSMI = new ToolStripMenuItem();
            mAccessLevelDTSMI = new ToolStripMenuItem();
            mAccessLevel0TSMI = new ToolStripMenuItem();
            mAccessLevel1TSMI = new ToolStripMenuItem();
            mAccessLevel2TSMI = new ToolStripMenuItem();

            mSendTSB = new ToolStripButton();
            mPasteTSB = new ToolStripButton();
            mShowPropertiesTSB = new ToolStripButton();
            mExploreTSB = new ToolStripButton();
            mACChangeLevelTSB = new ToolStripDropDownButton();
            mAccessLevelDTSB = new ToolStripMenuItem();
            mAccessLevel0TSB = new ToolStripMenuItem();
            mAccessLevel1TSB = new ToolStripMenuItem();
            mAccessLevel2TSB = new ToolStripMenuItem();
            mOptionsTSB = new ToolStripDropDownButton();
            mShowPrecedessorTSB = new ToolStripMenuItem();
            mACShowLevelTSB = new ToolStripMenuItem();
            mShowTreeViewLinesTSB = new ToolStripMenuItem();
            mDisplayLongFileNamesTSB = new ToolStripMenuItem();

            mContextMenu = new ContextMenuStrip();
            // Refreshes the item states from the current selection each time the menu opens, so
            // they are correct even if Select was not called for that element.
            mContextMenu.Opening += (sender, e) => Select(DataFacade.SelectedElement);
            // This font is owned by the helper and is disposed explicitly in Dispose before the
            // menu itself.
            mContextMenu.Font = new Font("Tahoma", 8.25F,
                                                      FontStyle.Regular, GraphicsUnit.Point,
                                                      ((byte)(238)));

            // Stretch makes the strip fill the width of its container row. The font below is
            // disposed in Dispose, as the menu font is.
            mToolStrip = new ToolStrip {AllowMerge = true, Stretch = true };
            mToolStrip.Font = new Font("Tahoma", 8.25F,
                                                    FontStyle.Regular, GraphicsUnit.Point,
                                                    ((byte)(238)));

            mPasteTSMIS = new ToolStripSeparator();
            mPasteTSBS = new ToolStripSeparator();
            mShowPropertiesTSBS = new ToolStripSeparator();
            // The cyclic scan item and its separator are not placed by this class.
            // OnSelectionChanged sets their availability when a proxy is selected.
            mCyclicSubstationScanTSMI = new ToolStripMenuItem();
            mCyclicSubstationScanTSS = new ToolStripSeparator();
            mExportDataModelsTSMI = new ToolStripMenuItem();
            mDataModelsTSS = new ToolStripSeparator();

            mSafeRepositoryBrowseTSMI = new ToolStripMenuItem();
            mSafeRepositorySendTSMI = new ToolStripMenuItem();
            mSafeRepositoryAddTSMI = new ToolStripMenuItem();
            mSafeRepositorySeparator = new ToolStripSeparator();

        }
        #endregion

        #region Properties

        /// <summary>
        /// Menu that the host shows for the node. Its items are filled by BulidContextMenu and by
        /// subclass overrides.
        /// </summary>
        public ContextMenuStrip NodeContextMenu
        {
            get { return mContextMenu; }
        }


        /// <summary>
        /// Toolbar that the host shows for the node. Its items are filled by BuildToolBar and by
        /// subclass overrides.
        /// </summary>
        public ToolStrip NodeToolStrip
        {
            get { return mToolStrip; }
        }
        #endregion

        #region Protected methods

        /// <summary>
        /// Inserts item directly before indexItem. If indexItem is not on the toolbar, it inserts
        /// at position 0. Example: with [Paste, Sep, AccessLevel], inserting X before AccessLevel
        /// (index 2) gives [Paste, Sep, X, AccessLevel].
        /// </summary>
        protected void InsertItemIntoToolBar(ToolStripItem indexItem, ToolStripItem item)
        {
            int i = NodeToolStrip.Items.IndexOf(indexItem);
            if (i == -1)
                i = 0;
            NodeToolStrip.Items.Insert(i, item);
        }

        /// <summary>
        /// The index is looked up again for each item, so when indexItem is present the items keep
        /// array order ([A, B] becomes ..., A, B, indexItem). When indexItem is missing, each item
        /// goes to position 0, so the array ends up reversed at the front.
        /// </summary>
        protected void InsertItemsIntoToolBar(ToolStripItem indexItem, ToolStripItem[] items)
        {
            foreach (ToolStripItem item in items)
                InsertItemIntoToolBar(indexItem, item);
        }

        /// <summary>
        /// Same rule as InsertItemIntoToolBar, applied to the context menu. A missing indexItem
        /// means insertion at the top.
        /// </summary>
        protected void InsertItemIntoContextMenu(ToolStripItem indexItem, ToolStripItem item)
        {
            int i = NodeContextMenu.Items.IndexOf(indexItem);
            if (i == -1)
                i = 0;
            NodeContextMenu.Items.Insert(i, item);
        }

        /// <summary>
        /// As with the toolbar variant, array order is kept only when indexItem is present.
        /// Otherwise the items end up reversed at the top.
        /// </summary>
        protected void InsertItemsIntoContextMenu(ToolStripItem indexItem, ToolStripItem[] items)
        {
            foreach (ToolStripItem item in items)
                InsertItemIntoContextMenu(indexItem, item);
        }

        /// <summary>
        /// Lays out the menu as paste, delete and separator, then the safe repository group, then
        /// access level, explore and properties. It then labels the items and binds them to
        /// commands. An override that skips the base call leaves these items unlabelled and
        /// unbound.
        /// </summary>
        protected virtual void BulidContextMenu()
        {
            // Submenu order is levels 0, 1 and 2, then a separator, then the default entry.
            mACChangeLevelTSMI.DropDownItems.AddRange(new ToolStripItem[]
                                                          {
                                                              mAccessLevel0TSMI,
                                                              mAccessLevel1TSMI,
                                                              mAccessLevel2TSMI,
                                                              new ToolStripSeparator(),
                                                              mAccessLevelDTSMI,
                                                          });
            mContextMenu.Items.AddRange(new ToolStripItem[] { mPasteTSMI, mDeleteTSMI, mPasteTSMIS });
            mContextMenu.Items.AddRange(new ToolStripItem[] { mSafeRepositoryBrowseTSMI, mSafeRepositorySendTSMI, mSafeRepositoryAddTSMI, mSafeRepositorySeparator });
            mContextMenu.Items.AddRange(new ToolStripItem[] { mACChangeLevelTSMI, mExploreTSMI, mShowPropertiesTSMI });

            mSendTSMI.Name = "mSendTSMI";
            // The localized label gets a trailing ellipsis. The invariant culture only affects the
            // format string, not the looked-up text.
            mSendTSMI.Text = string.Format(CultureInfo.InvariantCulture, "{0}...", LanguageResources.GetString("Send"));
            mSendTSMI.Image = Resources.UploadHS;

            mExtractAllConfigurationsTSMI.Name = "mExtractAllConfigurationsTSMI";
            mExtractAllConfigurationsTSMI.Text = string.Format(CultureInfo.InvariantCulture, "{0}...", LanguageResources.GetString("Extract All Configurations"));
            mExtractAllConfigurationsTSMI.Image = Resources.DownloadHS;

            mExtractAllRecordsTSMI.Name = "mExtractAllRecordsTSMI";
            mExtractAllRecordsTSMI.Text = string.Format(CultureInfo.InvariantCulture, "{0}...", LanguageResources.GetString("Extract All Records"));
            mExtractAllRecordsTSMI.Image = Resources.DownloadHS;

            mPasteTSMI.Image = Resources.PasteHS;
            mPasteTSMI.Name = "mPasteTSMI";
            mPasteTSMI.Text = LanguageResources.GetString("Paste");

            mDeleteTSMI.Image = Resources.DeleteHS;
            mDeleteTSMI.Name = "mDeleteTSMI";
            mDeleteTSMI.Text = LanguageResources.GetString("Delete");

            mExploreTSMI.Name = "mExploreTSMI";
            mExploreTSMI.Text = LanguageResources.GetString("Explore");
            mExploreTSMI.Image = Resources.OpenHS;

            mShowPropertiesTSMI.Name = "mShowPropertiesTSMI";
            mShowPropertiesTSMI.Text = LanguageResources.GetString("Properties");
            mShowPropertiesTSMI.Image = Resources.PropertiesHS;

            mACChangeLevelTSMI.Name = "mACChangeLevelTSMI";
            mACChangeLevelTSMI.Text = LanguageResources.GetString("AccessLevel");
            mACChangeLevelTSMI.Image = Resources.PrimaryKeyHS;
            // Starts hidden. OnSelectionChanged sets it to false for non-administrators and
            // otherwise leaves its availability unchanged.
            mACChangeLevelTSMI.Tag = false;
            mACChangeLevelTSMI.Available = false;

            mAccessLevelDTSMI.Name = "mAccessLevelDTSMI";
            mAccessLevelDTSMI.Text = LanguageResources.GetString("ElementLevelDefault");
            // Tag -1 matches the case in OnSelectionChanged where the default entry is checked for
            // any ACLevel other than 0, 1 or 2.
            mAccessLevelDTSMI.Tag = -1;

            mAccessLevel0TSMI.Name = "mAccessLevel0TSMI";
            mAccessLevel0TSMI.Text = LanguageResources.GetString("ElementLevel0");
            mAccessLevel0TSMI.Tag = 0;

            mAccessLevel1TSMI.Name = "mAccessLevel1TSMI";
            mAccessLevel1TSMI.Text = LanguageResources.GetString("ElementLevel1");
            mAccessLevel1TSMI.Tag = 1;

            mAccessLevel2TSMI.Name = "mAccessLevel2TSMI";
            mAccessLevel2TSMI.Text = LanguageResources.GetString("ElementLevel2");
            mAccessLevel2TSMI.Tag = 2;

            // Cyclic scan
            mCyclicSubstationScanTSMI.Name = "mCyclicSubstationScanTSMI";
            mCyclicSubstationScanTSMI.Text = LanguageResources.GetString("CyclicSubstationScan");
            mCyclicSubstationScanTSMI.Image = Resources.DownloadHS;

            // Export DataModels
            mExportDataModelsTSMI.Name = "mExportDataModelsTSMI";
            mExportDataModelsTSMI.Text = string.Format("{0}...", LanguageResources.GetString("ExportDataModels"));

            mSafeRepositoryBrowseTSMI.Name = "mSafeRepositoryBrowseTSMI";
            mSafeRepositoryBrowseTSMI.Text = string.Format(CultureInfo.InvariantCulture, "{0}...", LanguageResources.GetString("BrowseSafeRepository"));
            mSafeRepositoryBrowseTSMI.Image = Resources.SRBrowse;

            mSafeRepositorySendTSMI.Name = "mSafeRepositorySendTSMI";
            mSafeRepositorySendTSMI.Text = string.Format(CultureInfo.InvariantCulture, "{0}...", LanguageResources.GetString("SendSafeRepository"));
            mSafeRepositorySendTSMI.Image = Resources.SRSend;

            mSafeRepositoryAddTSMI.Name = "mSafeRepositoryAddTSMI";
            mSafeRepositoryAddTSMI.Text = string.Format(CultureInfo.InvariantCulture, "{0}...", LanguageResources.GetString("AddFilesFromSafeRepository"));
            mSafeRepositoryAddTSMI.Image = Resources.SRBrowse;

            // Each InvokerAdd attaches the item to a named command, so the command, not this
            // class, reacts to clicks. Dispose removes these attachments with InvokerRemove.
            CommandManager.GetCommand("DeviceUpload").InvokerAdd(mSendTSMI);
            CommandManager.GetCommand("DeviceDownloadAllConfigs").InvokerAdd(mExtractAllConfigurationsTSMI);
            CommandManager.GetCommand("DeviceDownloadAllRecords").InvokerAdd(mExtractAllRecordsTSMI);
            CommandManager.GetCommand("PanelPropertiesShow").InvokerAdd(mShowPropertiesTSMI);
            CommandManager.GetCommand("FolderExplore").InvokerAdd(mExploreTSMI);
            CommandManager.GetCommand("PasteElement").InvokerAdd(mPasteTSMI);
            CommandManager.GetCommand("@S30DeleteStation").InvokerAdd(mDeleteTSMI);
            // The same AccessLevel command receives four invokers, one per level item.
            CommandManager.GetCommand("AccessLevel").InvokerAdd(mAccessLevelDTSMI);
            CommandManager.GetCommand("AccessLevel").InvokerAdd(mAccessLevel0TSMI);
            CommandManager.GetCommand("AccessLevel").InvokerAdd(mAccessLevel1TSMI);
            CommandManager.GetCommand("AccessLevel").InvokerAdd(mAccessLevel2TSMI);
            CommandManager.GetCommand("CyclicSubstationScan").InvokerAdd(mCyclicSubstationScanTSMI);
            CommandManager.GetCommand("NodeExportDataModels").InvokerAdd(mExportDataModelsTSMI);
            CommandManager.GetCommand("SafeRepositoryBrowse").InvokerAdd(mSafeRepositoryBrowseTSMI);
            CommandManager.GetCommand("SafeRepositorySend").InvokerAdd(mSafeRepositorySendTSMI);
            CommandManager.GetCommand("SafeRepositoryAdd").InvokerAdd(mSafeRepositoryAddTSMI);
        }

        /// <summary>
        /// Toolbar order is paste, separator, access level drop-down, explore, properties,
        /// separator, options. mSendTSB is configured and bound below but is not in this list. An
        /// override that skips the base call leaves the toolbar empty.
        /// </summary>
        protected virtual void BuildToolBar()
        {
            // Layout is suspended while items are added and configured. ResumeLayout(false) at the
            // end resumes it without forcing an immediate layout pass.
            NodeToolStrip.SuspendLayout();
            NodeToolStrip.Items.AddRange(new ToolStripItem[]
                                             {
                                                 mPasteTSB,
                                                 mPasteTSBS,
                                                 mACChangeLevelTSB,
                                                 mExploreTSB,
                                                 mShowPropertiesTSB,
                                                 mShowPropertiesTSBS,
                                                 mOptionsTSB,
                                             });

            // Options drop-down with two visibility toggles, then the tree line toggle and the
            // file name toggle, each group split by a separator.
            mOptionsTSB.DropDownItems.AddRange(new ToolStripItem[]
                                                   {
                                                       mShowPrecedessorTSB,
                                                       mACShowLevelTSB,
                                                       new ToolStripSeparator(), mShowTreeViewLinesTSB,
                                                       new ToolStripSeparator(), mDisplayLongFileNamesTSB
                                                   });

            // Same order as the menu submenu: levels 0, 1 and 2, a separator, then the default
            // entry.
            mACChangeLevelTSB.DropDownItems.AddRange(new ToolStripItem[]
                                                         {
                                                             mAccessLevel0TSB,
                                                             mAccessLevel1TSB,
                                                             mAccessLevel2TSB,
                                                             new ToolStripSeparator(),
                                                             mAccessLevelDTSB,
                                                         });

            mSendTSB.Name = "mSendTSB";
            mSendTSB.Text = string.Format(CultureInfo.InvariantCulture, "{0}...", LanguageResources.GetString("Send"));
            mSendTSB.Image = Resources.UploadHS;
            // Shown as an image only, so the localized Text is not painted on the button.
            mSendTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;

            mOptionsTSB.Name = "mOptionsTSB";
            mOptionsTSB.Text = LanguageResources.GetString("Options");
            mOptionsTSB.Image = Resources.form;
            mOptionsTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;

            mPasteTSB.Name = "mPasteTSB";
            mPasteTSB.Text = LanguageResources.GetString("Paste");
            mPasteTSB.Image = Resources.PasteHS;
            mPasteTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;

            mExploreTSB.Name = "mExploreTSB";
            mExploreTSB.Text = LanguageResources.GetString("Explore");
            mExploreTSB.Image = Resources.OpenHS;
            // Black pixels in the Explore image are drawn transparent.
            mExploreTSB.ImageTransparentColor = Color.Black;
            mExploreTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;

            mShowPropertiesTSB.Name = "mShowPropertiesTSB";
            mShowPropertiesTSB.Text = LanguageResources.GetString("Properties");
            mShowPropertiesTSB.Image = Resources.PropertiesHS;
            mShowPropertiesTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;

            mACChangeLevelTSB.Name = "mACChangeLevelTSB";
            mACChangeLevelTSB.Text = LanguageResources.GetString("AccessLevel");
            mACChangeLevelTSB.Image = Resources.PrimaryKeyHS;
            mACChangeLevelTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;
            mACChangeLevelTSB.Available = false;
            // Like its menu counterpart, it starts hidden and is only ever set hidden by
            // OnSelectionChanged.
            mACChangeLevelTSB.Tag = false;

            mAccessLevelDTSB.Name = "mAccessLevelDTSB";
            mAccessLevelDTSB.Text = LanguageResources.GetString("ElementLevelDefault");
            mAccessLevelDTSB.Tag = -1;

            mAccessLevel0TSB.Name = "mAccessLevel0TSB";
            mAccessLevel0TSB.Text = LanguageResources.GetString("ElementLevel0");
            mAccessLevel0TSB.Tag = 0;

            mAccessLevel1TSB.Name = "mAccessLevel1TSB";
            mAccessLevel1TSB.Text = LanguageResources.GetString("ElementLevel1");
            mAccessLevel1TSB.Tag = 1;

            mAccessLevel2TSB.Name = "mAccessLevel2TSB";
            mAccessLevel2TSB.Text = LanguageResources.GetString("ElementLevel2");
            mAccessLevel2TSB.Tag = 2;

            mShowPrecedessorTSB.Name = "mShowPrecedessorTSB";
            mShowPrecedessorTSB.Text = LanguageResources.GetString("ShowItemPredecessor");
            // Initial check state comes from the setting. OnPropertyChanged keeps it in step
            // afterwards.
            mShowPrecedessorTSB.Checked = Settings.Default.ExplorerItemShowPredecessor;

            mACShowLevelTSB.Name = "mACShowLevelTSB";
            mACShowLevelTSB.Text = LanguageResources.GetString("ShowAccessLevel");
            mACShowLevelTSB.Checked = Settings.Default.ExplorerItemShowACLevel;

            mShowTreeViewLinesTSB.Name = "mShowTreeViewLinesTSB";
            mShowTreeViewLinesTSB.Text = LanguageResources.GetString("ShowExplorerViewLines");
            mShowTreeViewLinesTSB.Checked = Settings.Default.ExplorerShowTreeViewLines;

            mDisplayLongFileNamesTSB.Name = "mDisplayShortFileNamesTSB";
            mDisplayLongFileNamesTSB.Text = LanguageResources.GetString("DisplayLongFilesNames");
            // Reflects the ExplorerDisplayLongFileNames setting, while the command bound below is
            // named DisplayShortFileNames.
            mDisplayLongFileNamesTSB.Checked = Settings.Default.ExplorerDisplayLongFileNames;

            NodeToolStrip.ResumeLayout(false);

            // Toolbar bindings mirror the menu ones, with the options toggles bound to their own
            // visibility commands.
            CommandManager.GetCommand("DeviceUpload").InvokerAdd(mSendTSB);
            CommandManager.GetCommand("PredecessorVisibleToogle").InvokerAdd(mShowPrecedessorTSB);
            CommandManager.GetCommand("PasteElement").InvokerAdd(mPasteTSB);
            CommandManager.GetCommand("FolderExplore").InvokerAdd(mExploreTSB);
            CommandManager.GetCommand("PanelPropertiesShow").InvokerAdd(mShowPropertiesTSB);
            CommandManager.GetCommand("AccessLevelVisibleToogle").InvokerAdd(mACShowLevelTSB);
            CommandManager.GetCommand("ExplorerShowLines").InvokerAdd(mShowTreeViewLinesTSB);
            CommandManager.GetCommand("DisplayShortFileNames").InvokerAdd(mDisplayLongFileNamesTSB);

            CommandManager.GetCommand("AccessLevel").InvokerAdd(mAccessLevelDTSB);
            CommandManager.GetCommand("AccessLevel").InvokerAdd(mAccessLevel0TSB);
            CommandManager.GetCommand("AccessLevel").InvokerAdd(mAccessLevel1TSB);
            CommandManager.GetCommand("AccessLevel").InvokerAdd(mAccessLevel2TSB);
        }

        /// <summary>
        /// Empty hook that runs after the toolbar is built and before command handlers are
        /// registered and services injected.
        /// </summary>
        protected virtual void BuildMisc()
        {
        }

        /// <summary>
        /// Re-reads every localized label and uses the same "{0}..." suffixes as the build steps so
        /// the texts stay identical after a language switch. It is reached through the
        /// ChangeLanguage command handler.
        /// </summary>
        protected virtual void OnChangeLanguage()
        {
            if (mExploreTSMI != null)
            {
                mExploreTSMI.Text = LanguageResources.GetString("Explore");
            }

            if (mShowPropertiesTSMI != null)
            {
                mShowPropertiesTSMI.Text = LanguageResources.GetString("Properties");
            }

            if (mPasteTSMI != null)
            {
                mPasteTSMI.Text = LanguageResources.GetString("Paste");
            }

            if (mDeleteTSMI != null)
            {
                mDeleteTSMI.Text = LanguageResources.GetString("Delete");
            }

            if (mSendTSMI != null)
            {
                mSendTSMI.Text = string.Format(CultureInfo.InvariantCulture, "{0}...", LanguageResources.GetString("Send"));
            }

            if (mExtractAllConfigurationsTSMI != null)
            {
                mExtractAllConfigurationsTSMI.Text = string.Format(CultureInfo.InvariantCulture, "{0}...", LanguageResources.GetString("Extract All Configurations"));
            }

            if (mExtractAllRecordsTSMI != null)
            {
                mExtractAllRecordsTSMI.Text = string.Format(CultureInfo.InvariantCulture, "{0}...", LanguageResources.GetString("Extract All Records"));
            }

            if (mSendTSB.Text != null)
            {
                mSendTSB.Text = string.Format(CultureInfo.InvariantCulture, "{0}...", LanguageResources.GetString("Send"));
            }

            // These items are always created in the constructor, so they are updated without null
            // checks.
            mACChangeLevelTSMI.Text = LanguageResources.GetString("AccessLevel");
            mAccessLevelDTSMI.Text = LanguageResources.GetString("ElementLevelDefault");
            mAccessLevel0TSMI.Text = LanguageResources.GetString("ElementLevel0");
            mAccessLevel1TSMI.Text = LanguageResources.GetString("ElementLevel1");
            mAccessLevel2TSMI.Text = LanguageResources.GetString("ElementLevel2");

            if (mExploreTSB != null)
            {
                mExploreTSB.Text = LanguageResources.GetString("Explore");
            }

            if (mShowPropertiesTSB != null)
            {
                mShowPropertiesTSB.Text = LanguageResources.GetString("Properties");
            }

            if (mPasteTSB != null)
            {
                mPasteTSB.Text = LanguageResources.GetString("Paste");
            }

            mACChangeLevelTSB.Text = LanguageResources.GetString("AccessLevel");
            mAccessLevelDTSB.Text = LanguageResources.GetString("ElementLevelDefault");
            mAccessLevel0TSB.Text = LanguageResources.GetString("ElementLevel0");
            mAccessLevel1TSB.Text = LanguageResources.GetString("ElementLevel1");
            mAccessLevel2TSB.Text = LanguageResources.GetString("ElementLevel2");
            mOptionsTSB.Text = LanguageResources.GetString("Options");
            mShowPrecedessorTSB.Text = LanguageResources.GetString("ShowItemPredecessor");
            mACShowLevelTSB.Text = LanguageResources.GetString("ShowAccessLevel");
            mDisplayLongFileNamesTSB.Text = LanguageResources.GetString("DisplayLongFilesNames");
            mShowTreeViewLinesTSB.Text = LanguageResources.GetString("ShowExplorerViewLines");
            mCyclicSubstationScanTSMI.Text = LanguageResources.GetString("CyclicSubstationScan");
            mExportDataModelsTSMI.Text = string.Format(CultureInfo.InvariantCulture, "{0}...", LanguageResources.GetString("ExportDataModels"));
            mSafeRepositoryBrowseTSMI.Text = string.Format(CultureInfo.InvariantCulture, "{0}...", LanguageResources.GetString("BrowseSafeRepository"));
            mSafeRepositorySendTSMI.Text = string.Format(CultureInfo.InvariantCulture, "{0}...", LanguageResources.GetString("SendSafeRepository"));
            mSafeRepositoryAddTSMI.Text = string.Format(CultureInfo.InvariantCulture, "{0}...", LanguageResources.GetString("AddFilesFromSafeRepository"));
        }

        /// <summary>
        /// Recomputes the item states for the given proxy. Most states inside the proxy check are
        /// left untouched when proxy is null, so they keep the values from the previous selection.
        /// Overrides that call the base first can still adjust any item afterwards.
        /// </summary>
        protected virtual void OnSelectionChanged(IElementProxy proxy)
        {
            // A copy-as-template entry takes precedence over a plain copy entry. A cut entry is
            // considered only when neither copy entry exists.
            var copiedProxy = DataFacade.ContextElements.GetElementAt<ToCopyContextElementAsTemplate>() ??
                              DataFacade.ContextElements.GetElementAt<ToCopyContextElement>();
            var cutProxy = DataFacade.ContextElements.GetElementAt<ToCutContextElement>();
            // True only when a cut entry exists and no copy entry does. Example: no copy and
            // element X cut gives true, while X copied and Y cut gives false.
            bool pastedElementIsCut = copiedProxy == null && cutProxy != null;

            IElementProxy elementRelativeProxy = copiedProxy ?? cutProxy;

            // Paste needs a selected proxy, a clipboard element with data, type compatibility,
            // proxy.CanPaste and access to the target. The last clause blocks pasting a cut
            // element back into the parent it was cut from: if device D is cut from folder F,
            // selecting F disables Paste, and selecting another compatible folder G enables it.
            bool pasteTSMIEnabled =

                proxy != null
                && elementRelativeProxy != null
                && elementRelativeProxy.Data != null
                && proxy.Data.Elements.IsCompatible(elementRelativeProxy.Data)
                && proxy.CanPaste
                && Tools.IsElementAccessible(proxy.Data)
                && (!pastedElementIsCut || elementRelativeProxy.Data.Parent != proxy.Data);

            if (mPasteTSB != null)
            {
                this.mPasteTSB.Enabled = pasteTSMIEnabled;
            }
            if (mPasteTSMI != null)
            {
                this.mPasteTSMI.Enabled = pasteTSMIEnabled;
            }

            // Delete is shown only for a DataFileFolder of type INVENTORY whose parent is a
            // DataFileFolder of type LOCAL. A null proxy or any other element hides it.
            bool deleteAvailable = false;
            if (proxy != null)
            {
                // Trash
                var selectedFolder = proxy.Data as DataFileFolder;
                if (selectedFolder != null)
                {
                    var parent = selectedFolder.Parent as DataFileFolder;
                    if (parent != null)
                    {
                        deleteAvailable = (selectedFolder.FolderTypeId == (int)FolderType.INVENTORY &&
                                           parent.FolderTypeId == (int)FolderType.LOCAL);
                    }
                }
            }
            mDeleteTSMI.Available = deleteAvailable;

            // Depends only on whether the main container holds any element, not on the selection.
            var available = DataFacade.MainContainer.Container.Elements.Count > 0;
            mShowPrecedessorTSB.Available = available;

            // Enable Explore item
            bool exploreEnabled = Settings.Default.ExplorerItemShowExplorer;
            // Both Explore items follow the ExplorerItemShowExplorer setting on every call,
            // including with a null proxy.
            mExploreTSB.Available = mExploreTSMI.Available = exploreEnabled;

            // The show-access-level option needs a DataStorage that is loaded and has security
            // enabled. A null proxy or any other storage type hides it.
            DataStorage dataStorage = null;
            if (proxy != null)
            {
                dataStorage = proxy.Data.Storage as DataStorage;
            }
            mACShowLevelTSB.Available = (dataStorage != null && dataStorage.IsLoaded && dataStorage.SecurityEnabled);

            // Use acccess level icon for select element
            if (proxy != null)
            {
                // Non-administrators get both access-level menus hidden. For an administrator, the
                // current availability is left as it is.
                bool displayAccessLevelMenu = Tools.IsAdministratorLogOn(proxy.Data);
                if (!displayAccessLevelMenu)
                {
                    mACChangeLevelTSB.Available = displayAccessLevelMenu;
                    mACChangeLevelTSMI.Available = displayAccessLevelMenu;
                }

                // Exactly one of the four entries ends up checked. Example: ACLevel 1 checks only
                // level 1, and ACLevel -1 (or any value other than 0, 1, 2) checks only the
                // default entry.
                mAccessLevelDTSMI.Checked = !(proxy.Data.ACLevel == 0 ||
                                              proxy.Data.ACLevel == 1 ||
                                              proxy.Data.ACLevel == 2);
                mAccessLevel0TSMI.Checked = proxy.Data.ACLevel == 0;
                mAccessLevel1TSMI.Checked = proxy.Data.ACLevel == 1;
                mAccessLevel2TSMI.Checked = proxy.Data.ACLevel == 2;
                // Toolbar entries copy the menu entries so both show the same level.
                mAccessLevelDTSB.Checked = mAccessLevelDTSMI.Checked;
                mAccessLevel0TSB.Checked = mAccessLevel0TSMI.Checked;
                mAccessLevel1TSB.Checked = mAccessLevel1TSMI.Checked;
                mAccessLevel2TSB.Checked = mAccessLevel2TSMI.Checked;

                // Send and the two extract items need both conditions at once: at least one device
                // not in file transfer mode and at least one device matching
                // ContainsAtLeastOneFTMDevice. If either check is false, all four items are
                // disabled.
                bool containsAtLeastOneDeviceNotInFileTransferMode = nodesUtils.ContainsAtLeastOneDeviceNotInFileTransferMode(proxy);
                bool containsAtLeastOneFTMDevice = nodesUtils.ContainsAtLeastOneFTMDevice(proxy);

                this.mExtractAllConfigurationsTSMI.Enabled = containsAtLeastOneDeviceNotInFileTransferMode && containsAtLeastOneFTMDevice;
                this.mExtractAllRecordsTSMI.Enabled = containsAtLeastOneDeviceNotInFileTransferMode && containsAtLeastOneFTMDevice;
                this.mSendTSMI.Enabled = containsAtLeastOneDeviceNotInFileTransferMode && containsAtLeastOneFTMDevice;
                this.mSendTSB.Enabled = containsAtLeastOneDeviceNotInFileTransferMode && containsAtLeastOneFTMDevice;

                // The cyclic scan item and its separator are shown only when the corresponding
                // NodesUtils device check finds a match under the selection.
                bool containsAtLeastOneMiCOMS30Device = nodesUtils.ContainsAtLeastOneMiCOMS30Device(proxy);
                mCyclicSubstationScanTSMI.Available = containsAtLeastOneMiCOMS30Device;
                mCyclicSubstationScanTSS.Available = containsAtLeastOneMiCOMS30Device;

                // Any non-null selection re-enables Properties and Explore in the menu. With a
                // null proxy they keep their previous Enabled state.
                mShowPropertiesTSMI.Enabled = true;
                mExploreTSMI.Enabled = true;

                mExportDataModelsTSMI.Enabled = DmmsUtils.CanUseTorvatraService(DataFacade, DmmsUtils.DeviceScopeContext.dscSelectedNode);
            }

            // Runs after the proxy branch, so the safe repository group is hidden on every call,
            // including with a null proxy.
            mSafeRepositorySeparator.Available = false;
            mSafeRepositoryBrowseTSMI.Available = false;
            mSafeRepositorySendTSMI.Available = false;
            mSafeRepositoryAddTSMI.Available = false;

        }
        #endregion

        #region Public methods

        /// <summary>
        /// Build order is menu, toolbar, then the extra hook. Handler registration and service
        /// injection come last, so the build steps run before the services are set.
        /// </summary>
        public void Initialize()
        {
            BulidContextMenu();
            BuildToolBar();
            BuildMisc();

            // Registers the CommandHandler-marked methods of this object, such as ChangeLanguage,
            // with the command system.
            CommandManager.RegisterHandlers(this);
            ServicesManager.InjectService(this);
        }

        /// <summary>
        /// Marshals to the UI thread through whichever control needs it, checking the toolbar
        /// first. Control.Invoke blocks until OnSelectionChanged has finished.
        /// </summary>
        public void Select(IElementProxy proxy)
        {
            if (NodeToolStrip.InvokeRequired)
            {
                var args = new object[] { proxy };
                NodeToolStrip.Invoke(new Action<IElementProxy>(OnSelectionChanged), args);
            }
            else if (NodeContextMenu.InvokeRequired)
            {
                var args = new object[] { proxy };
                NodeContextMenu.Invoke(new Action<IElementProxy>(OnSelectionChanged), args);
            }
            else
            {
                OnSelectionChanged(proxy);
            }
        }

        /// <summary>
        /// Returns false for null. Otherwise it requires TypeId to equal CompatibleType through
        /// Equals.
        /// </summary>
        public virtual bool IsCompatible(IElement element)
        {
            return (element != null) && (element.TypeId.Equals(CompatibleType));
        }

        /// <summary>
        /// Invoked by the ChangeLanguage command once RegisterHandlers has run in Initialize.
        /// </summary>
        [CommandHandler("ChangeLanguage")]
        public void ChangeLanguage(object sender, EventArgs args)
        {
            OnChangeLanguage();
        }

        #endregion

        #region Events Handlers
        /// <summary>
        /// Copies four explorer settings into the matching option checks and ignores any other
        /// property name. It runs on whatever thread raises the settings event.
        /// </summary>
        private void OnPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "ExplorerItemShowPredecessor")
            {
                if (mShowPrecedessorTSB != null)
                {
                    mShowPrecedessorTSB.Checked = Settings.Default.ExplorerItemShowPredecessor;
                }
            }
            else if (e.PropertyName == "ExplorerItemShowACLevel")
            {
                if (mACShowLevelTSB != null)
                {
                    mACShowLevelTSB.Checked = Settings.Default.ExplorerItemShowACLevel;
                }
            }
            else if (e.PropertyName == "ExplorerShowTreeViewLines")
            {
                if (mShowTreeViewLinesTSB != null)
                {
                    mShowTreeViewLinesTSB.Checked = Settings.Default.ExplorerShowTreeViewLines;
                }
            }
            else if (e.PropertyName == "ExplorerDisplayLongFileNames")
            {
                if (mDisplayLongFileNamesTSB != null)
                {
                    mDisplayLongFileNamesTSB.Checked = Settings.Default.ExplorerDisplayLongFileNames;
                }
            }
        }
        #endregion

        /// <summary>
        /// Looks for a DataFileFolder flagged IsUserDataFolder. When the first child is a
        /// DataDevicePort, only that first port's children are searched; otherwise the element's
        /// direct children are searched. An element with no children returns false.
        /// </summary>
        public virtual bool IsExistsUserDataFolder(IElement element)
        {
            // pas de port dans oDevice
            if (element.Elements.Count == 0)
                return false;

            // device en fichier
            if (element.Elements[0] is DataDevicePort)
            {
                // element.Elements[0] == port
                foreach (IElement child in element.Elements[0].Elements)
                {
                    var dff = child as DataFileFolder;
                    if (dff != null && dff.IsUserDataFolder)
                        return true;
                }
            }
            else // device en message
            {
                foreach (IElement child in element.Elements)
                {
                    var dff = child as DataFileFolder;
                    if (dff != null && dff.IsUserDataFolder)
                        return true;
                }
            }
            return false;
        }

        #region IDisposable Membres

        /// <summary>
        /// Standard dispose pattern: releases everything through Dispose(true) and then skips
        /// finalization.
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);

            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// With disposing true, it detaches from the settings event, removes the listed command
        /// invokers, and disposes the items, fonts and strips listed below. With disposing false it
        /// does nothing.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Removed first so that a settings change cannot reach items that are about to be
                // disposed, and so the static settings object no longer holds this helper.
                Settings.Default.PropertyChanged -= OnPropertyChanged;

                CommandManager.GetCommand("DeviceUpload").InvokerRemove(mSendTSMI);
                CommandManager.GetCommand("DeviceUpload").InvokerRemove(mSendTSB);
                CommandManager.GetCommand("DeviceDownloadAllConfigs").InvokerRemove(mExtractAllConfigurationsTSMI);
                CommandManager.GetCommand("DeviceDownloadAllRecords").InvokerRemove(mExtractAllRecordsTSMI);
                CommandManager.GetCommand("PanelPropertiesShow").InvokerRemove(mShowPropertiesTSMI);
                CommandManager.GetCommand("FolderExplore").InvokerRemove(mExploreTSMI);
                CommandManager.GetCommand("PasteElement").InvokerRemove(mPasteTSMI);
                CommandManager.GetCommand("AccessLevel").InvokerRemove(mAccessLevelDTSMI);
                CommandManager.GetCommand("AccessLevel").InvokerRemove(mAccessLevel0TSMI);
                CommandManager.GetCommand("AccessLevel").InvokerRemove(mAccessLevel1TSMI);
                CommandManager.GetCommand("AccessLevel").InvokerRemove(mAccessLevel2TSMI);

                CommandManager.GetCommand("PredecessorVisibleToogle").InvokerRemove(mShowPrecedessorTSB);
                CommandManager.GetCommand("PasteElement").InvokerRemove(mPasteTSB);
                CommandManager.GetCommand("FolderExplore").InvokerRemove(mExploreTSB);
                CommandManager.GetCommand("PanelPropertiesShow").InvokerRemove(mShowPropertiesTSB);
                CommandManager.GetCommand("AccessLevelVisibleToogle").InvokerRemove(mACShowLevelTSB);
                CommandManager.GetCommand("ExplorerShowLines").InvokerRemove(mShowTreeViewLinesTSB);
                CommandManager.GetCommand("DisplayShortFileNames").InvokerRemove(mDisplayLongFileNamesTSB);
                CommandManager.GetCommand("AccessLevel").InvokerRemove(mAccessLevelDTSB);
                CommandManager.GetCommand("AccessLevel").InvokerRemove(mAccessLevel0TSB);
                CommandManager.GetCommand("AccessLevel").InvokerRemove(mAccessLevel1TSB);
                CommandManager.GetCommand("AccessLevel").InvokerRemove(mAccessLevel2TSB);

                CommandManager.GetCommand("NodeExportDataModels").InvokerRemove(mExportDataModelsTSMI);
                CommandManager.GetCommand("SafeRepositoryAdd").InvokerRemove(mSafeRepositoryAddTSMI);

                this.mSendTSMI.Dispose();
                this.mExtractAllConfigurationsTSMI.Dispose();
                this.mExtractAllRecordsTSMI.Dispose();
                this.mShowPropertiesTSMI.Dispose();
                this.mExploreTSMI.Dispose();
                this.mPasteTSMI.Dispose();
                this.mACChangeLevelTSMI.Dispose();
                this.mAccessLevelDTSMI.Dispose();
                this.mAccessLevel0TSMI.Dispose();
                this.mAccessLevel1TSMI.Dispose();
                this.mAccessLevel2TSMI.Dispose();

                this.mSendTSB.Dispose();
                this.mShowPropertiesTSB.Dispose();
                this.mExploreTSB.Dispose();
                this.mPasteTSB.Dispose();
                this.mACChangeLevelTSB.Dispose();
                this.mAccessLevelDTSB.Dispose();
                this.mAccessLevel0TSB.Dispose();
                this.mAccessLevel1TSB.Dispose();
                this.mAccessLevel2TSB.Dispose();

                this.mOptionsTSB.Dispose();
                this.mShowPrecedessorTSB.Dispose();
                this.mACShowLevelTSB.Dispose();
                this.mShowTreeViewLinesTSB.Dispose();
                this.mDisplayLongFileNamesTSB.Dispose();

                this.mPasteTSMIS.Dispose();
                this.mPasteTSBS.Dispose();
                this.mShowPropertiesTSBS.Dispose();

                // The fonts created in the constructor are disposed explicitly here, each before
                // its strip.
                this.mContextMenu.Font.Dispose();
                this.mContextMenu.Dispose();

                this.mToolStrip.Font.Dispose();
                this.mToolStrip.Dispose();

                this.mExportDataModelsTSMI.Dispose();
                this.mDataModelsTSS.Dispose();

                this.mSafeRepositoryAddTSMI.Dispose();
                this.mSafeRepositorySeparator.Dispose();
            }
        }
        #endregion

        #region Getter/Setter

        /// <summary>
        /// Lets subclasses run the same device checks on the selection that OnSelectionChanged
        /// uses.
        /// </summary>
        protected NodesUtils GetNodesUtils()
        {
            return this.nodesUtils;
        }

        #endregion

    }
}
