using System;
using System.Linq;
using System.Windows.Forms;
using Melrovex.Common;
using Melrovex.TreeListView;
using Xunit;

namespace Infrastructure.Tests
{
    public class TreeListViewTests
    {
        private class OnlyEnabledFilter : IFilter
        {
            public string Name { get { return "OnlyEnabled"; } }
            public bool Configurable { get { return true; } }
            public bool Enabled { get; set; }
            public bool IsExclusive { get { return true; } }
            public bool IsApplicable(object element) { return !(element as string).StartsWith("off"); }
        }

        private static TreeListNode Node(string text, string value)
        {
            TreeListNode node = new TreeListNode(text) { DataObject = value };
            node.SubItems.Add(value);
            return node;
        }

        [Fact]
        public void TreeListView_ExpandsCollapsesFiltersAndCopiesTheSelection()
        {
            using (Form form = new Form())
            {
                TreeListView view = new TreeListView { Dock = DockStyle.Fill, View = View.Details };
                view.Columns.Add("Name", 150);
                view.Columns.Add("Value", 100);
                // as the DNP3 document does: rows keep their tree order
                view.ListViewItemSorter = new TreeListViewSorter();
                form.Controls.Add(view);
                form.Show();
                for (int g = 0; g < 2; g++)
                {
                    TreeListNode group = Node("Group " + g, "on group");
                    view.Nodes.Add(group);
                    group.Nodes.Add(Node("Setting " + g + ".1", "on 1"));
                    TreeListNode sub = Node("Setting " + g + ".2", "off 2");
                    group.Nodes.Add(sub);
                    sub.Nodes.Add(Node("Setting " + g + ".2.1", "on 3"));
                }
                Assert.Equal(2, view.Items.Count);

                view.ExpandAll();
                Assert.Equal(new[] { "Group 0", "Setting 0.1", "Setting 0.2", "Setting 0.2.1", "Group 1", "Setting 1.1", "Setting 1.2", "Setting 1.2.1" },
                    view.Items.Cast<ListViewItem>().Select(i => i.Text));

                view.Items[4].Selected = true;
                view.CollapseSelected();
                Assert.Equal(5, view.Items.Count);
                view.CollapseAll();
                Assert.Equal(2, view.Items.Count);

                // an enabled filter hides the rejected node together with its children
                OnlyEnabledFilter filter = new OnlyEnabledFilter { Enabled = true };
                view.Filters.Add(filter);
                view.ExpandAll();
                view.UpdateNodesVisibility();
                Assert.Equal(new[] { "Group 0", "Setting 0.1", "Group 1", "Setting 1.1" }, view.Items.Cast<ListViewItem>().Select(i => i.Text));
                filter.Enabled = false;
                view.UpdateNodesVisibility();
                // a node that was hidden while all were expanded comes back collapsed
                Assert.Equal(new[] { "Group 0", "Setting 0.1", "Setting 0.2", "Group 1", "Setting 1.1", "Setting 1.2" },
                    view.Items.Cast<ListViewItem>().Select(i => i.Text));

                bool copied = false, pasted = false;
                view.DataCopied += (s, e) => copied = true;
                view.DataPasted += (s, e) => pasted = true;
                view.ExpandAll();
                view.SelectedItems.Clear();
                view.Items[1].Selected = true;
                view.Items[3].Selected = true;
                view.CopySelectionToClipborad();
                Assert.True(copied);
                Assert.Equal("\tSetting 0.1\ton 1\r\n\t\tSetting 0.2.1\ton 3\r\n", Clipboard.GetText());
                view.PasteSelectionFromClipborad();
                Assert.True(pasted);
            }
        }

        [Fact]
        public void TreeListView_ClearingChildrenKeepsOtherRowsAndAHiddenParentKeepsItsNewChild()
        {
            using (Form form = new Form())
            {
                TreeListView view = new TreeListView { Dock = DockStyle.Fill, View = View.Details };
                view.Columns.Add("Name", 150);
                form.Controls.Add(view);
                form.Show();
                TreeListNode group0 = new TreeListNode("Group 0");
                TreeListNode group1 = new TreeListNode("Group 1");
                view.Nodes.Add(group0);
                view.Nodes.Add(group1);
                group0.Nodes.Add(new TreeListNode("Setting 0.1"));
                group1.Nodes.Add(new TreeListNode("Setting 1.1"));
                view.ExpandAll();

                // only the cleared group's rows leave the list
                group0.Nodes.Clear();
                Assert.Equal(new[] { "Group 0", "Group 1", "Setting 1.1" }, view.Items.Cast<ListViewItem>().Select(i => i.Text));

                // a child added to an expanded group while it is hidden is shown under it when it comes back
                group1.Hidden = true;
                group1.Nodes.Add(new TreeListNode("Setting 1.2"));
                Assert.Equal(new[] { "Group 0" }, view.Items.Cast<ListViewItem>().Select(i => i.Text));
                group1.Hidden = false;
                Assert.Equal(new[] { "Group 0", "Group 1", "Setting 1.1", "Setting 1.2" }, view.Items.Cast<ListViewItem>().Select(i => i.Text));
            }
        }
    }
}
