using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.MsgBox;
using Studio.View.Library;
using Studio.View.Panel.Options.Pages;
using WinFormsUI.Docking;

namespace Studio.View.Panel.Options
{
    /// <summary>
    /// The preferences window: it creates the options pages and manages them (IOptionsPagesManager).
    /// Each page's category path (group and page resource keys) is a node of the tree on the left;
    /// the selected page is shown on the right. OK validates every page first; Cancel lets every
    /// page restore the stored data. The pages store their settings themselves.
    /// </summary>
    public class PanelOptions : DockContent, IOptionsPagesManager, IView
    {
        private readonly Dictionary<string, IOptionsPage> mPages = new Dictionary<string, IOptionsPage>();
        private readonly Dictionary<string, TreeNode> mPageNodes = new Dictionary<string, TreeNode>();
        private IOptionsPage mCurrentPage;

        private TreeView mCategoriesTreeView;
        private System.Windows.Forms.Panel mPagePanel;
        private Button mOKButton;
        private Button mCancelButton;

        public PanelOptions()
        {
            InitializeComponent();

            // The editors page comes before the file types page, which reads it when it is created.
            RegisterPanel(KnownOptionsPages.PanelApplicationOptions, new ApplicationOptionsPage(this));
            RegisterPanel(KnownOptionsPages.PanelExplorer, new ExplorerOptionsPage(this));
            RegisterPanel(KnownOptionsPages.PanelPrint, new PrintSetupPage(this));
            RegisterPanel(KnownOptionsPages.PanelEditors, new EditorsOptionsPage(this));
            RegisterPanel(KnownOptionsPages.PanelFileTypes, new FileTypesOptionsPage(this));
            RegisterPanel(KnownOptionsPages.PanelDefaultConnectionOptions, new DefaultConnectionOptionsPage(this));
            RegisterPanel(KnownOptionsPages.PanelPredefinedConnectionsOptions, new PredefinedConnectionPage(this));
            RegisterPanel(KnownOptionsPages.PanelIEC103Options, new IEC103OptionsPage(this));
            RegisterPanel(KnownOptionsPages.PanelModules, new ModulesPage(this));

            ChangeLanguage(LanguageResources.Manager);
        }

        #region IOptionsPagesManager

        public void RegisterPanel(string name, IOptionsPage optionsPanel)
        {
            UnregisterPanel(name);
            mPages[name] = optionsPanel;

            Control page = optionsPanel as Control;
            if (page != null)
            {
                page.Dock = DockStyle.Fill;
                page.Visible = false;
                mPagePanel.Controls.Add(page);
            }

            string[] category = optionsPanel.GetOptionsCategory();
            TreeNodeCollection nodes = mCategoriesTreeView.Nodes;
            TreeNode node = null;
            if (category != null)
            {
                foreach (string key in category)
                {
                    node = nodes.ContainsKey(key) ? nodes[key] : nodes.Add(key, LanguageResources.GetString(key));
                    nodes = node.Nodes;
                }
            }
            if (node == null)
                node = nodes.Add(name, name);
            node.Tag = name;
            mPageNodes[name] = node;
        }

        public void UnregisterPanel(string name)
        {
            IOptionsPage page;
            if (!mPages.TryGetValue(name, out page))
                return;

            if (page == mCurrentPage)
                mCurrentPage = null;
            mPages.Remove(name);
            Control control = page as Control;
            if (control != null)
                mPagePanel.Controls.Remove(control);

            TreeNode node = mPageNodes[name];
            mPageNodes.Remove(name);
            // the groups left empty go too
            while (node != null && node.Nodes.Count == 0)
            {
                TreeNode parent = node.Parent;
                node.Remove();
                node = parent;
            }
        }

        public object this[string name]
        {
            get
            {
                IOptionsPage page;
                return mPages.TryGetValue(name, out page) ? page : null;
            }
        }

        public bool Contains(string name)
        {
            return mPages.ContainsKey(name);
        }

        #endregion

        /// <summary>
        /// Shows the page registered under the name.
        /// </summary>
        public void ShowPage(string name)
        {
            TreeNode node;
            if (mPageNodes.TryGetValue(name, out node))
                mCategoriesTreeView.SelectedNode = node;
        }

        private void OnCategorySelected(object sender, TreeViewEventArgs e)
        {
            // a group shows its first page
            TreeNode node = e.Node;
            while (node.Tag == null && node.Nodes.Count > 0)
                node = node.Nodes[0];

            IOptionsPage page;
            if (node.Tag == null || !mPages.TryGetValue((string)node.Tag, out page) || page == mCurrentPage)
                return;

            if (mCurrentPage != null)
            {
                mCurrentPage.OnPageHide();
                ((Control)mCurrentPage).Visible = false;
            }
            mCurrentPage = page;
            page.UpdatePage();
            ((Control)page).Visible = true;
            page.OnPageShow();
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);

            mCategoriesTreeView.ExpandAll();
            if (mCurrentPage != null)
                mCurrentPage.UpdatePage();
            else if (mCategoriesTreeView.Nodes.Count > 0)
                mCategoriesTreeView.SelectedNode = mCategoriesTreeView.Nodes[0];
        }

        private void OnOKClick(object sender, EventArgs e)
        {
            foreach (KeyValuePair<string, IOptionsPage> page in mPages)
            {
                string errorMsg = string.Empty;
                if (!page.Value.ValidateConfiguration(ref errorMsg))
                {
                    ShowPage(page.Key);
                    StudioMessageBox.Show(this, errorMsg, LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }
            }
            DialogResult = DialogResult.OK;
            Close();
        }

        private void OnCancelClick(object sender, EventArgs e)
        {
            foreach (IOptionsPage page in mPages.Values)
            {
                AbstractOptionsPage optionsPage = page as AbstractOptionsPage;
                if (optionsPage != null)
                    optionsPage.RestoreData();
            }
            DialogResult = DialogResult.Cancel;
            Close();
        }

        public void ChangeLanguage(IResourceManager rm)
        {
            if (rm == null)
                return;
            Text = rm.GetString("Preferences");
            TabText = Text;
            mOKButton.Text = rm.GetString("OK");
            mCancelButton.Text = rm.GetString("Cancel");
        }

        private void InitializeComponent()
        {
            this.mCategoriesTreeView = new TreeView();
            this.mPagePanel = new System.Windows.Forms.Panel();
            this.mOKButton = new Button();
            this.mCancelButton = new Button();
            FlowLayoutPanel buttons = new FlowLayoutPanel();
            this.SuspendLayout();

            this.mCategoriesTreeView.Name = "mCategoriesTreeView";
            this.mCategoriesTreeView.Dock = DockStyle.Left;
            this.mCategoriesTreeView.Width = 200;
            this.mCategoriesTreeView.HideSelection = false;
            this.mCategoriesTreeView.AfterSelect += this.OnCategorySelected;

            this.mPagePanel.Name = "mPagePanel";
            this.mPagePanel.Dock = DockStyle.Fill;
            this.mPagePanel.BackColor = Color.White;

            this.mOKButton.Name = "mOKButton";
            this.mOKButton.Text = "OK";
            this.mOKButton.Click += this.OnOKClick;
            this.mCancelButton.Name = "mCancelButton";
            this.mCancelButton.Text = "Cancel";
            this.mCancelButton.Click += this.OnCancelClick;

            buttons.Dock = DockStyle.Bottom;
            buttons.FlowDirection = FlowDirection.RightToLeft;
            buttons.AutoSize = true;
            buttons.Controls.Add(this.mCancelButton);
            buttons.Controls.Add(this.mOKButton);

            this.Controls.Add(this.mPagePanel);
            this.Controls.Add(this.mCategoriesTreeView);
            this.Controls.Add(buttons);
            this.AcceptButton = this.mOKButton;
            this.CancelButton = this.mCancelButton;
            this.ClientSize = new Size(760, 540);
            this.Font = new Font("Tahoma", 8.25F);
            this.FormBorderStyle = FormBorderStyle.Sizable;
            this.MinimizeBox = false;
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.DockAreas = DockAreas.Float;
            this.HideOnClose = true;
            this.Name = "PanelOptions";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
