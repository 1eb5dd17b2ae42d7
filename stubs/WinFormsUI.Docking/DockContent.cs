// Stand-in for WinFormsUI.Docking.DockContent (the program's renamed fork of DockPanelSuite): a Form that a
// DockPanel shows as a tab of one of its panes (document area, a side, or a floating window).
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace WinFormsUI.Docking
{
    public class DockContent : Form, IDockContent
    {
        private readonly DockContentHandler mDockHandler;
        private DockPanel mDockPanel;
        private DockPane mPane;
        private DockState mVisibleState = DockState.Unknown;
        private bool mIsHidden = true;
        private string mTabText;
        private string mToolTipText;
        private TabPage mTabPage;

        public DockContent()
        {
            mDockHandler = new DockContentHandler(this);
            DockAreas = DockAreas.Float | DockAreas.DockLeft | DockAreas.DockRight | DockAreas.DockTop | DockAreas.DockBottom | DockAreas.Document;
            ShowHint = DockState.Unknown;
            CloseButton = true;
        }

        [Browsable(false)]
        public DockContentHandler DockHandler
        {
            get { return mDockHandler; }
        }

        public DockAreas DockAreas { get; set; }

        /// <summary>The state Show(DockPanel) docks the content in the first time.</summary>
        public DockState ShowHint { get; set; }

        /// <summary>Closing the content only hides it, so the same instance can be shown again.</summary>
        public bool HideOnClose { get; set; }

        /// <summary>Whether the pane's Close command may close this content.</summary>
        public bool CloseButton { get; set; }

        public string TabText
        {
            get { return mTabText ?? Text; }
            set
            {
                mTabText = value;
                RefreshTab();
            }
        }

        public string ToolTipText
        {
            get { return mToolTipText; }
            set
            {
                mToolTipText = value;
                RefreshTab();
            }
        }

        [Browsable(false)]
        public DockPanel DockPanel
        {
            get { return mDockPanel; }
        }

        /// <summary>The pane holding the content, null until it is shown in a panel.</summary>
        [Browsable(false)]
        public DockPane Pane
        {
            get { return mPane; }
        }

        /// <summary>The pane holding the content when that pane is inside the panel (not floating).</summary>
        [Browsable(false)]
        public DockPane PanelPane
        {
            get { return mPane != null && mPane.DockState != DockState.Float ? mPane : null; }
        }

        /// <summary>The state the content is shown in, kept while it is hidden.</summary>
        [Browsable(false)]
        public DockState VisibleState
        {
            get { return mVisibleState; }
        }

        [Browsable(false)]
        public DockState DockState
        {
            get
            {
                if (mDockPanel == null)
                    return DockState.Unknown;
                return mIsHidden ? DockState.Hidden : mVisibleState;
            }
        }

        [Browsable(false)]
        public bool IsHidden
        {
            get { return mIsHidden; }
        }

        [Browsable(false)]
        public bool IsActivated
        {
            get { return mDockPanel != null && mDockPanel.ActiveContent == this; }
        }

        internal TabPage TabPage
        {
            get
            {
                if (mTabPage == null)
                {
                    TopLevel = false;
                    FormBorderStyle = FormBorderStyle.None;
                    Dock = DockStyle.Fill;
                    mTabPage = new TabPage();
                    mTabPage.Controls.Add(this);
                    RefreshTab();
                }
                return mTabPage;
            }
        }

        /// <summary>The name a saved layout keeps for this content.</summary>
        internal string PersistString
        {
            get { return GetType().ToString(); }
        }

        public void Show(DockPanel dockPanel)
        {
            if (mDockPanel == dockPanel && mPane != null)
                dockPanel.ShowContent(this, mPane, mVisibleState);
            else
                Show(dockPanel, ShowHint != DockState.Unknown ? ShowHint : FirstAllowedState());
        }

        public void Show(DockPanel dockPanel, DockState dockState)
        {
            if (mDockPanel != null && mDockPanel != dockPanel)
                mDockPanel.RemoveContent(this);
            dockPanel.ShowContent(this, null, dockState);
        }

        /// <summary>Docks the content in a new pane beside another, taking the given part of its size.</summary>
        public void Show(DockPane previousPane, DockAlignment alignment, double proportion)
        {
            if (mDockPanel != null && mDockPanel != previousPane.DockPanel)
                mDockPanel.RemoveContent(this);
            previousPane.DockPanel.ShowBeside(this, previousPane, alignment, proportion);
        }

        /// <summary>Brings the content's tab to the front of its pane and makes it the panel's active content.</summary>
        public new void Activate()
        {
            if (mPane == null)
            {
                base.Activate();
                return;
            }
            mDockPanel.ShowContent(this, mPane, mVisibleState);
            Form host = mPane.FindForm();
            if (host is FloatWindow)
                host.Activate();
            Focus();
        }

        /// <summary>Takes the content's tab out of its pane; it stays in the panel's contents.</summary>
        public new void Hide()
        {
            if (mPane == null)
                base.Hide();
            else if (!mIsHidden)
                mDockPanel.HideContent(this);
        }

        protected virtual void OnDockStateChanged(EventArgs e)
        {
        }

        internal void SetDockState(DockPanel dockPanel, DockPane pane, DockState visibleState, bool isHidden)
        {
            DockState oldState = DockState;
            mDockPanel = dockPanel;
            mPane = pane;
            mVisibleState = visibleState;
            mIsHidden = isHidden;
            if (DockState != oldState)
                OnDockStateChanged(EventArgs.Empty);
        }

        private DockState FirstAllowedState()
        {
            if ((DockAreas & DockAreas.Document) != 0)
                return DockState.Document;
            if ((DockAreas & DockAreas.DockLeft) != 0)
                return DockState.DockLeft;
            if ((DockAreas & DockAreas.DockRight) != 0)
                return DockState.DockRight;
            if ((DockAreas & DockAreas.DockTop) != 0)
                return DockState.DockTop;
            if ((DockAreas & DockAreas.DockBottom) != 0)
                return DockState.DockBottom;
            return DockState.Float;
        }

        private void RefreshTab()
        {
            if (mTabPage == null)
                return;
            mTabPage.Text = TabText;
            mTabPage.ToolTipText = ToolTipText;
            if (mPane != null && mPane.DockState == DockState.Float)
                mPane.FindForm().Text = TabText;
        }

        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);
            RefreshTab();
        }

        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            base.OnFormClosing(e);
            if (!e.Cancel && HideOnClose && mPane != null && e.CloseReason == CloseReason.UserClosing)
            {
                e.Cancel = true;
                Hide();
            }
        }

        protected override void OnFormClosed(FormClosedEventArgs e)
        {
            if (mDockPanel != null)
                mDockPanel.RemoveContent(this);
            base.OnFormClosed(e);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && mDockPanel != null && !mDockPanel.Disposing && !mDockPanel.IsDisposed)
                mDockPanel.RemoveContent(this);
            if (disposing && mTabPage != null)
            {
                mTabPage.Controls.Remove(this);
                mTabPage.Dispose();
                mTabPage = null;
            }
            base.Dispose(disposing);
        }
    }
}
