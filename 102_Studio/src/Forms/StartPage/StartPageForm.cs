using System;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Forms.Main;
using Studio.Infrastructure;
using Studio.View.Library;
using WinFormsUI.Docking;

namespace Studio.Forms.StartPage
{
    /// <summary>
    /// The start page window. It stands in the main window's place (the application controller
    /// swaps the two) with its own menu strip (the StartPageMainMenuStrip site the modules put
    /// their shortcuts in), the links to the first steps and the recent-systems list.
    /// </summary>
    public sealed class StartPageForm : Form, IMainFormView
    {
        public static StartPageForm Instance { get { return SingletonCreator.Instance; } }

        private readonly StartPageFormPresenter mPresenter;
        private CloseButtonManager mCloseButtonManager;
        private bool mLockInterface;
        /// <summary>
        /// The ElementHost that holds the WPF RecentSystemsListControlWPF; null where WPF can't be
        /// loaded.
        /// </summary>
        private Control mRecentSystemsHost;

        #region singleton
        internal class SingletonCreator
        {
            static SingletonCreator() { }
            internal static readonly StartPageForm Instance = new StartPageForm();
        }

        private StartPageForm()
        {
            InitializeComponent();
            InitializeRecentSystems();

            CommandManager.GetCommand("ExitStartPage").InvokerAdd(this.mExitTSMI);
            CommandManager.GetCommand("DialogAboutShowStartPage").InvokerAdd(this.mAboutTSMI);
            CommandManager.GetCommand("DialogGettingStartedShow").InvokerAdd(this.mGettingStartedTSMI);
            CommandManager.GetCommand("DocumentHelpShow").InvokerAdd(this.mHelpContentsTSMI);

            mPresenter = new StartPageFormPresenter(this);
            mCloseButtonManager = new CloseButtonManager(this);

            ChangeLanguage(LanguageResources.Manager);
        }
        #endregion

        #region recent systems

        private void InitializeRecentSystems()
        {
            try
            {
                mRecentSystemsHost = CreateRecentSystemsHost();
                mContentLayout.Controls.Add(mRecentSystemsHost, 1, 0);
            }
            catch (System.IO.FileNotFoundException)
            {
                // WPF and its Windows Forms host are not there (Mono): the page goes on without
                // the list.
                mRecentSystemsHost = null;
            }
        }

        private static Control CreateRecentSystemsHost()
        {
            var list = new RecentSystemsListControlWPF();
            var host = new System.Windows.Forms.Integration.ElementHost { Dock = DockStyle.Fill, Child = list };
            list.SystemClicked += (sender, path) => Instance.mPresenter.OnOpenSystem(path);
            list.DeleteSystemClicked += (sender, path) =>
                {
                    Instance.mPresenter.OnDeleteSystem(path);
                    Instance.RefreshRecentSystems();
                };
            return host;
        }

        private void RefreshRecentSystems()
        {
            if (mRecentSystemsHost != null)
                RefreshRecentSystems(mRecentSystemsHost, mPresenter.GetLoadedSystemPath());
        }

        private static void RefreshRecentSystems(Control host, string loadedSystemPath)
        {
            ((RecentSystemsListControlWPF)((System.Windows.Forms.Integration.ElementHost)host).Child).RefreshList(loadedSystemPath);
        }

        #endregion

        #region overrides

        protected override void OnVisibleChanged(EventArgs e)
        {
            // The list is rebuilt each time the page comes back, so it shows the system just
            // loaded or closed.
            if (this.Visible)
                RefreshRecentSystems();
            base.OnVisibleChanged(e);
        }

        protected override void OnClosing(CancelEventArgs e)
        {
            // Closing the start page closes the program through the main window's protocol, and
            // takes over its answer.
            mPresenter.OnExit(this, e);
            base.OnClosing(e);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (mPresenter != null))
                mPresenter.Dispose();
            base.Dispose(disposing);
        }

        #endregion

        #region links

        private void OnQuickConnectLinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            mPresenter.OnQuickConnectClick();
        }

        private void OnScanNetworkLinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            mPresenter.OnScanNetworkClick();
        }

        private void OnNewSystemLinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            mPresenter.OnNewSystemClick();
        }

        private void OnBrowseSystemLinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            mPresenter.OnBrowseSystemClick();
        }

        private void OnSRLoginLinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            mPresenter.OnSRLoginClick();
        }

        private void OnMainPageLinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            mPresenter.OnMainPageClick();
        }

        #endregion

        #region IMainFormView Members

        public bool LockInterface
        {
            get { return mLockInterface; }
            set
            {
                mLockInterface = value;
                mCloseButtonManager.Enable = !value;
                mMainMenuStrip.Enabled = !value;
                mDockPanel.Enabled = !value;
            }
        }

        public DockPanel DockingPanel
        {
            get { return mDockPanel; }
        }

        public MenuStrip MenuStrip
        {
            get { return mMainMenuStrip; }
        }

        public TableLayoutPanel LayoutPanel
        {
            get { return mTableLayoutPanel; }
        }

        public IntPtr GetHandle()
        {
            if (this.IsDisposed || this.Disposing)
                return IntPtr.Zero;
            if (this.InvokeRequired)
                return (IntPtr)this.Invoke(new Func<IntPtr>(GetHandle));
            return this.Handle;
        }

        public void ChangeLanguage(IResourceManager rm)
        {
            if (rm == null)
                return;

            mFileTSMI.Text = rm.GetString("&File");
            mExitTSMI.Text = rm.GetString("&Exit");
            mViewTSMI.Text = rm.GetString("&View");
            mOptionsTSMI.Text = rm.GetString("&Options");
            mHelpTSMI.Text = rm.GetString("&Help");
            mAboutTSMI.Text = string.Format(CultureInfo.InvariantCulture, "{0}...", rm.GetString("About"));
            mGettingStartedTSMI.Text = rm.GetString("GettingStarted");
            mHelpContentsTSMI.Text = rm.GetString("Help");
            mQuickConnectLink.Text = rm.GetString("QuickConnect");
            mScanNetworkLink.Text = rm.GetString("ScanNetwork");
            mNewSystemLink.Text = rm.GetString("NewSystem");
            mBrowseSystemLink.Text = rm.GetString("OpenSystem");
            mSRLoginLink.Text = rm.GetString("SafeRepositoryLogin");
            mMainPageLink.Text = rm.GetString("MainPage");
        }

        #endregion

        #region InitializeComponent

        private void InitializeComponent()
        {
            this.mTableLayoutPanel = new TableLayoutPanel();
            this.mMainMenuStrip = new MenuStrip();
            this.mFileTSMI = new ToolStripMenuItem();
            this.mExitTSS = new ToolStripSeparator();
            this.mExitTSMI = new ToolStripMenuItem();
            this.mViewTSMI = new ToolStripMenuItem();
            this.mShowTSS2 = new ToolStripSeparator();
            this.mOptionsTSMI = new ToolStripMenuItem();
            this.mLanguageTSMI = new ToolStripMenuItem();
            this.mHelpTSMI = new ToolStripMenuItem();
            this.mHelpContentsTSMI = new ToolStripMenuItem();
            this.mGettingStartedTSMI = new ToolStripMenuItem();
            this.mAboutTSMI = new ToolStripMenuItem();
            this.mShortcutsTSMI = new ToolStripSeparator();
            this.mGreenBarPanel = new GreenBarPanel();
            this.mDockPanel = new DockPanel();
            this.mContentLayout = new TableLayoutPanel();
            this.mLinksPanel = new FlowLayoutPanel();
            this.mQuickConnectLink = new LinkLabel();
            this.mScanNetworkLink = new LinkLabel();
            this.mNewSystemLink = new LinkLabel();
            this.mBrowseSystemLink = new LinkLabel();
            this.mSRLoginLink = new LinkLabel();
            this.mMainPageLink = new LinkLabel();
            this.SuspendLayout();
            //
            // mMainMenuStrip
            //
            this.mMainMenuStrip.Dock = DockStyle.Fill;
            this.mMainMenuStrip.Font = new Font("Tahoma", 8.25F);
            this.mMainMenuStrip.MinimumSize = new Size(0, 33);
            this.mMainMenuStrip.Name = "mMainMenuStrip";
            this.mMainMenuStrip.Items.AddRange(new ToolStripItem[] {
                this.mFileTSMI, this.mViewTSMI, this.mOptionsTSMI, this.mHelpTSMI, this.mShortcutsTSMI });
            this.mFileTSMI.Name = "mFileTSMI";
            this.mFileTSMI.Text = "&File";
            this.mFileTSMI.Image = global::Studio.Properties.Resources.document_16x16;
            this.mFileTSMI.DropDownItems.AddRange(new ToolStripItem[] { this.mExitTSS, this.mExitTSMI });
            this.mExitTSS.Name = "mExitTSS";
            this.mExitTSMI.Name = "mExitTSMI";
            this.mExitTSMI.Text = "&Exit";
            this.mViewTSMI.Name = "mViewTSMI";
            this.mViewTSMI.Text = "&View";
            this.mViewTSMI.DropDownItems.Add(this.mShowTSS2);
            this.mShowTSS2.Name = "mShowTSS2";
            this.mOptionsTSMI.Name = "mOptionsTSMI";
            this.mOptionsTSMI.Text = "&Options";
            this.mOptionsTSMI.DropDownItems.Add(this.mLanguageTSMI);
            this.mLanguageTSMI.Name = "mLanguageTSMI";
            this.mLanguageTSMI.Text = "Language";
            this.mLanguageTSMI.Image = global::Studio.Properties.Resources.Web;
            this.mHelpTSMI.Name = "mHelpTSMI";
            this.mHelpTSMI.Text = "&Help";
            this.mHelpTSMI.DropDownItems.AddRange(new ToolStripItem[] { this.mHelpContentsTSMI, this.mGettingStartedTSMI, this.mAboutTSMI });
            this.mHelpContentsTSMI.Name = "mHelpContentsTSMI";
            this.mHelpContentsTSMI.Text = "Help";
            this.mHelpContentsTSMI.Image = global::Studio.Properties.Resources.Help;
            this.mGettingStartedTSMI.Name = "mGettingStartedTSMI";
            this.mGettingStartedTSMI.Text = "Getting started";
            this.mAboutTSMI.Name = "mAboutTSMI";
            this.mAboutTSMI.Text = "About...";
            this.mShortcutsTSMI.Name = "mShortcutsTSMI";
            //
            // links
            //
            InitializeLink(this.mQuickConnectLink, "mQuickConnectLink", "Quick connect", OnQuickConnectLinkClicked);
            InitializeLink(this.mScanNetworkLink, "mScanNetworkLink", "Scan network", OnScanNetworkLinkClicked);
            InitializeLink(this.mNewSystemLink, "mNewSystemLink", "New system", OnNewSystemLinkClicked);
            InitializeLink(this.mBrowseSystemLink, "mBrowseSystemLink", "Open system", OnBrowseSystemLinkClicked);
            InitializeLink(this.mSRLoginLink, "mSRLoginLink", "Safe repository login", OnSRLoginLinkClicked);
            InitializeLink(this.mMainPageLink, "mMainPageLink", "Main page", OnMainPageLinkClicked);
            this.mLinksPanel.Dock = DockStyle.Fill;
            this.mLinksPanel.FlowDirection = FlowDirection.TopDown;
            this.mLinksPanel.Padding = new Padding(20);
            this.mLinksPanel.Name = "mLinksPanel";
            this.mLinksPanel.Controls.AddRange(new Control[] {
                this.mQuickConnectLink, this.mScanNetworkLink, this.mNewSystemLink, this.mBrowseSystemLink, this.mSRLoginLink, this.mMainPageLink });
            //
            // mContentLayout: links on the left, recent systems on the right
            //
            this.mContentLayout.Dock = DockStyle.Fill;
            this.mContentLayout.ColumnCount = 2;
            this.mContentLayout.RowCount = 1;
            this.mContentLayout.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 260F));
            this.mContentLayout.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.mContentLayout.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            this.mContentLayout.Name = "mContentLayout";
            this.mContentLayout.Controls.Add(this.mLinksPanel, 0, 0);
            //
            // mDockPanel
            //
            this.mDockPanel.Dock = DockStyle.Fill;
            this.mDockPanel.BackColor = Color.White;
            this.mDockPanel.Name = "mDockPanel";
            this.mDockPanel.Controls.Add(this.mContentLayout);
            //
            // mGreenBarPanel
            //
            this.mGreenBarPanel.Dock = DockStyle.Fill;
            this.mGreenBarPanel.Margin = new Padding(0);
            this.mGreenBarPanel.Name = "mGreenBarPanel";
            //
            // mTableLayoutPanel
            //
            this.mTableLayoutPanel.Dock = DockStyle.Fill;
            this.mTableLayoutPanel.ColumnCount = 1;
            this.mTableLayoutPanel.RowCount = 3;
            this.mTableLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.mTableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 33F));
            this.mTableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 33F));
            this.mTableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            this.mTableLayoutPanel.Margin = new Padding(0);
            this.mTableLayoutPanel.Name = "mTableLayoutPanel";
            this.mTableLayoutPanel.Controls.Add(this.mMainMenuStrip, 0, 0);
            this.mTableLayoutPanel.Controls.Add(this.mGreenBarPanel, 0, 1);
            this.mTableLayoutPanel.Controls.Add(this.mDockPanel, 0, 2);
            //
            // StartPageForm
            //
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(784, 562);
            this.Controls.Add(this.mTableLayoutPanel);
            this.Font = new Font("Tahoma", 8.25F);
            this.Icon = global::Studio.Properties.Resources.studioIcon;
            this.MainMenuStrip = this.mMainMenuStrip;
            this.MinimumSize = new Size(800, 600);
            this.Name = "StartPageForm";
            this.ShowInTaskbar = true;
            this.Text = "Tortenor Studio";
            this.ResumeLayout(false);
        }

        private static void InitializeLink(LinkLabel link, string name, string text, LinkLabelLinkClickedEventHandler handler)
        {
            link.AutoSize = true;
            link.Font = new Font("Tahoma", 11F);
            link.Margin = new Padding(0, 0, 0, 12);
            link.Name = name;
            link.Text = text;
            link.LinkClicked += handler;
        }

        #endregion

        #region variable

        private TableLayoutPanel mTableLayoutPanel;
        private MenuStrip mMainMenuStrip;
        private ToolStripMenuItem mFileTSMI;
        private ToolStripSeparator mExitTSS;
        private ToolStripMenuItem mExitTSMI;
        private ToolStripMenuItem mViewTSMI;
        private ToolStripSeparator mShowTSS2;
        private ToolStripMenuItem mOptionsTSMI;
        private ToolStripMenuItem mLanguageTSMI;
        private ToolStripMenuItem mHelpTSMI;
        private ToolStripMenuItem mHelpContentsTSMI;
        private ToolStripMenuItem mGettingStartedTSMI;
        private ToolStripMenuItem mAboutTSMI;
        private ToolStripSeparator mShortcutsTSMI;
        private GreenBarPanel mGreenBarPanel;
        private DockPanel mDockPanel;
        private TableLayoutPanel mContentLayout;
        private FlowLayoutPanel mLinksPanel;
        private LinkLabel mQuickConnectLink;
        private LinkLabel mScanNetworkLink;
        private LinkLabel mNewSystemLink;
        private LinkLabel mBrowseSystemLink;
        private LinkLabel mSRLoginLink;
        private LinkLabel mMainPageLink;

        #endregion
    }
}
