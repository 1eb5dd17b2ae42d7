using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.View.Library;
using Studio.View.Panel.Startup.Panels.VS2010;
using WinFormsUI.Docking;

namespace Studio.View.Panel.Startup
{
    /// <summary>
    /// The start page document: the recent systems on the left and, on the right, the pages
    /// (Get started, Tools) chosen with the buttons above them, over a gradient background.
    /// </summary>
    public class DocumentStartup : DockContent, IView
    {
        private readonly DocumentStartupPresenter mPresenter;
        private readonly List<IPage> mPages = new List<IPage>();
        private GradientPanel mBackgroundPanel;
        private RecentSystemsPart mRecentSystemsPart;
        private ToolStrip mPagesToolStrip;
        private System.Windows.Forms.Panel mPageHostPanel;

        public DocumentStartup()
        {
            InitializeComponent();

            AddPage(new GetStartedPage());
            AddPage(new ToolsPage());
            ShowPage(mPages[0]);

            mPresenter = new DocumentStartupPresenter(this);
            LanguageResources.Manager.LanguageChanged += OnLanguageChanged;
            ChangeLanguage(null);
        }

        private void InitializeComponent()
        {
            mBackgroundPanel = new GradientPanel();
            mRecentSystemsPart = new RecentSystemsPart();
            mPagesToolStrip = new ToolStrip();
            mPageHostPanel = new System.Windows.Forms.Panel();
            mBackgroundPanel.SuspendLayout();
            SuspendLayout();

            mRecentSystemsPart.Dock = DockStyle.Left;
            mRecentSystemsPart.Name = "mRecentSystemsPart";
            mRecentSystemsPart.Width = 280;

            mPagesToolStrip.Dock = DockStyle.Top;
            mPagesToolStrip.GripStyle = ToolStripGripStyle.Hidden;
            mPagesToolStrip.Name = "mPagesToolStrip";
            mPagesToolStrip.Renderer = new CustomToolStripRenderer();
            mPagesToolStrip.BackColor = Color.Transparent;

            mPageHostPanel.Dock = DockStyle.Fill;
            mPageHostPanel.Name = "mPageHostPanel";
            mPageHostPanel.BackColor = Color.Transparent;
            mPageHostPanel.Padding = new Padding(10);

            mBackgroundPanel.Dock = DockStyle.Fill;
            mBackgroundPanel.Name = "mBackgroundPanel";
            mBackgroundPanel.Controls.Add(mPageHostPanel);
            mBackgroundPanel.Controls.Add(mPagesToolStrip);
            mBackgroundPanel.Controls.Add(mRecentSystemsPart);

            Controls.Add(mBackgroundPanel);
            DockAreas = DockAreas.Document;
            HideOnClose = true;
            Name = "DocumentStartup";
            ClientSize = new Size(800, 560);
            Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
            mBackgroundPanel.ResumeLayout(false);
            mBackgroundPanel.PerformLayout();
            ResumeLayout(false);
        }

        private void AddPage(IPage page)
        {
            mPages.Add(page);
            Control control = page.AsControl();
            control.Dock = DockStyle.Fill;
            control.Visible = false;
            mPageHostPanel.Controls.Add(control);

            ToolStripButton button = new ToolStripButton();
            button.Name = "m" + page.Id + "TSB";
            button.Tag = page;
            button.Click += (sender, e) => ShowPage((IPage)((ToolStripItem)sender).Tag);
            mPagesToolStrip.Items.Add(button);
        }

        private void ShowPage(IPage page)
        {
            foreach (IPage item in mPages)
                item.AsControl().Visible = item == page;
            foreach (ToolStripItem item in mPagesToolStrip.Items)
            {
                ToolStripButton button = item as ToolStripButton;
                if (button != null)
                    button.Checked = button.Tag == page;
            }
        }

        private void OnLanguageChanged(object sender, EventArgs e)
        {
            ChangeLanguage(null);
        }

        public void ChangeLanguage(IResourceManager rm)
        {
            Text = LanguageResources.GetString("StartPage");
            foreach (ToolStripItem item in mPagesToolStrip.Items)
            {
                IPage page = item.Tag as IPage;
                if (page != null)
                    item.Text = page.Title;
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                LanguageResources.Manager.LanguageChanged -= OnLanguageChanged;
                mPresenter.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
