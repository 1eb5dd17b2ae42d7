// Stand-in for WinFormsUI.Docking.DockPane (the program's renamed fork of DockPanelSuite): a tab control
// holding the contents docked together in one place of a DockPanel; its tabs' context menu closes the front one.
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace WinFormsUI.Docking
{
    public class DockPane : UserControl
    {
        private readonly TabControl mTabs = new TabControl();
        private readonly ToolStripMenuItem mCloseItem = new ToolStripMenuItem();

        internal DockPane(DockPanel dockPanel, DockState dockState)
        {
            DockPanel = dockPanel;
            DockState = dockState;
            Contents = new List<DockContent>();

            mTabs.Dock = DockStyle.Fill;
            mTabs.ShowToolTips = true;
            if (dockState != DockState.Document)
                mTabs.Alignment = TabAlignment.Bottom;
            mTabs.SelectedIndexChanged += delegate
            {
                if (ActiveContent != null)
                    DockPanel.SetActiveContent(ActiveContent);
            };

            var menu = new ContextMenuStrip();
            menu.Items.Add(mCloseItem);
            menu.Opening += delegate
            {
                var content = ActiveContent as DockContent;
                mCloseItem.Text = DockPanel.CloseText;
                mCloseItem.Enabled = content != null && content.CloseButton;
            };
            mCloseItem.Click += delegate
            {
                var content = ActiveContent as DockContent;
                if (content != null)
                    content.Close();
            };
            // On the tabs only: the contents' own right clicks (the explorer's menus) must not close them.
            mTabs.MouseUp += delegate(object sender, MouseEventArgs e)
            {
                if (e.Button == MouseButtons.Right && Enumerable.Range(0, mTabs.TabCount).Any(i => mTabs.GetTabRect(i).Contains(e.Location)))
                    menu.Show(mTabs, e.Location);
            };
            Controls.Add(mTabs);
        }

        internal DockPanel DockPanel { get; private set; }

        /// <summary>Document, a side (DockLeft, DockRight, DockTop, DockBottom) or Float.</summary>
        internal DockState DockState { get; private set; }

        /// <summary>Every content of the pane, hidden ones included.</summary>
        internal List<DockContent> Contents { get; private set; }

        /// <summary>The pane it was docked beside, with the side and part of that pane's size it took.</summary>
        internal DockPane BesidePane { get; set; }
        internal DockAlignment Alignment { get; set; }
        internal double Proportion { get; set; }
        internal Splitter Splitter { get; set; }

        internal bool HasVisibleContent
        {
            get { return mTabs.TabCount > 0; }
        }

        /// <summary>The content whose tab is in front, null when all are hidden.</summary>
        public IDockContent ActiveContent
        {
            get { return mTabs.SelectedTab == null ? null : (IDockContent)mTabs.SelectedTab.Controls[0]; }
        }

        public void Activate()
        {
            var content = ActiveContent as DockContent;
            if (content != null)
                content.Activate();
        }

        internal void ShowTab(DockContent content)
        {
            TabPage page = content.TabPage;
            if (!mTabs.TabPages.Contains(page))
                mTabs.TabPages.Add(page);
            content.Visible = true;
            mTabs.SelectedTab = page;
            DockPanel.SetActiveContent(content);
        }

        internal void HideTab(DockContent content)
        {
            // Mono's tab control reads its old selection while the last page (holding the focus) leaves.
            if (mTabs.TabCount == 1 && mTabs.TabPages.Contains(content.TabPage))
                mTabs.SelectedIndex = -1;
            mTabs.TabPages.Remove(content.TabPage);
        }
    }

    /// <summary>The tool window holding a floating pane; closing it closes its contents.</summary>
    internal class FloatWindow : Form
    {
        internal FloatWindow(DockPanel dockPanel)
        {
            FormBorderStyle = FormBorderStyle.SizableToolWindow;
            ShowInTaskbar = false;
            Size = dockPanel.DefaultFloatWindowSize;
            Owner = dockPanel.FindForm();
        }

        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            base.OnFormClosing(e);
            if (e.CloseReason != CloseReason.UserClosing)
                return;
            e.Cancel = true;
            foreach (DockPane pane in Controls.OfType<DockPane>().ToArray())
                foreach (DockContent content in pane.Contents.Where(c => !c.IsHidden).ToArray())
                    content.Close();
        }
    }
}
