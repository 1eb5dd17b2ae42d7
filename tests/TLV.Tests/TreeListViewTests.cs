using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Melrovex.TLV.Tree;
using Melrovex.TLV.Tree.NodeControls;
using Xunit;

namespace TLV.Tests
{
    public class TreeListViewTests
    {
        /// <summary>
        /// An element with children, as the Studio and TORVATRA models hand them to the tree.
        /// </summary>
        private class Item
        {
            public Item(Item parent, string name)
            {
                Parent = parent;
                Name = name;
                if (parent != null)
                {
                    parent.Children.Add(this);
                }
            }

            public Item Parent { get; private set; }
            public List<Item> Children { get; } = new List<Item>();
            public string Name { get; set; }
            public CheckState IsSelected { get; set; }
            public int IconIdx { get; set; } = -1;
        }

        /// <summary>
        /// A model written the way the callers write theirs (TLVModel, TLVSyncModel, FileTypesModel).
        /// </summary>
        private class ItemModel : ITreeModel
        {
            public readonly List<Item> Roots = new List<Item>();

            public IEnumerable GetChildren(TreePath treePath)
            {
                return treePath.IsEmpty() ? Roots : ((Item)treePath.LastNode).Children;
            }

            public bool IsLeaf(TreePath treePath)
            {
                return ((Item)treePath.LastNode).Children.Count == 0;
            }

            public TreePath GetPath(Item item)
            {
                Stack<object> stack = new Stack<object>();
                for (; item != null; item = item.Parent)
                {
                    stack.Push(item);
                }

                return new TreePath(stack.ToArray());
            }

            public void Insert(Item item)
            {
                NodesInserted(this, new TreeModelEventArgs(GetPath(item.Parent), new[] { item.Parent.Children.IndexOf(item) }, new object[] { item }));
            }

            public void Remove(Item item)
            {
                item.Parent.Children.Remove(item);
                NodesRemoved(this, new TreeModelEventArgs(GetPath(item.Parent), new object[] { item }));
            }

            public void Reload()
            {
                StructureChanged(this, new TreePathEventArgs());
            }

            public event EventHandler<TreeModelEventArgs> NodesChanged;
            public event EventHandler<TreeModelEventArgs> NodesInserted;
            public event EventHandler<TreeModelEventArgs> NodesRemoved;
            public event EventHandler<TreePathEventArgs> StructureChanged;
        }

        /// <summary>
        /// Hands mouse and keyboard input to the control as a subclass does (TLVControl).
        /// </summary>
        private class InputTree : TreeListView
        {
            public void Click(Point point)
            {
                OnMouseDown(new MouseEventArgs(MouseButtons.Left, 1, point.X, point.Y, 0));
                OnMouseUp(new MouseEventArgs(MouseButtons.Left, 1, point.X, point.Y, 0));
            }

            public void Key(Keys key)
            {
                OnKeyDown(new KeyEventArgs(key));
            }
        }

        private static ItemModel CreateModel()
        {
            ItemModel model = new ItemModel();
            Item station = new Item(null, "Station");
            Item bay = new Item(station, "Bay 1");
            new Item(bay, "Relay A");
            new Item(bay, "Relay B");
            new Item(station, "Bay 2");
            model.Roots.Add(station);
            model.Roots.Add(new Item(null, "Templates"));
            return model;
        }

        private static InputTree CreateTree(Form form, ItemModel model, out NodeCheckBox check, out NodeTextBox text)
        {
            InputTree tree = new InputTree { Dock = DockStyle.Fill, UseColumns = true, FullRowSelect = true, SelectionMode = TreeSelectionMode.Multi };
            TreeColumn column = new TreeColumn { Text = "Name", Width = 250 };
            tree.Columns.Add(column);
            check = new NodeCheckBox { ParentColumn = column, EditEnabled = true, DataPropertyName = "IsSelected" };
            text = new NodeTextBox { ParentColumn = column, EditEnabled = true, DataPropertyName = "Name", LeftMargin = 3 };
            tree.NodeControls.Add(check);
            tree.NodeControls.Add(new NodeIcon { ParentColumn = column });
            tree.NodeControls.Add(text);
            form.ClientSize = new Size(300, 200);
            form.Controls.Add(tree);
            form.Show();
            tree.Model = model;
            return tree;
        }

        [Fact]
        public void TreeListView_ShowsTheModelAndDrawsItsRows()
        {
            using (Form form = new Form())
            {
                NodeCheckBox check;
                NodeTextBox text;
                TreeListView tree = CreateTree(form, CreateModel(), out check, out text);

                Assert.Equal(new[] { "Station", "Templates" }, tree.Root.Children.Select(n => ((Item)n.Tag).Name));
                Assert.Equal(2, tree.ItemCount);
                Assert.Equal(6, tree.AllNodes.Count());
                TreeNodeAdv relay = tree.AllNodes.Single(n => ((Item)n.Tag).Name == "Relay A");
                Assert.Equal(3, relay.Level);
                Assert.True(relay.IsLeaf);
                Assert.Same(relay, tree.FindNode(tree.GetPath(relay)));

                using (Bitmap bitmap = new Bitmap(tree.Width, tree.Height))
                {
                    tree.DrawToBitmap(bitmap, new Rectangle(Point.Empty, tree.Size));
                    Rectangle row = tree.GetNodeBound(tree.Root.Children[0]);
                    bool drawn = false;
                    for (int x = row.Left; x < row.Right && !drawn; x++)
                    {
                        for (int y = row.Top; y < row.Bottom && !drawn; y++)
                        {
                            drawn = bitmap.GetPixel(x, y).GetBrightness() < 0.3f;
                        }
                    }

                    Assert.True(drawn, "the first row shows its check box and text");
                }
            }
        }

        [Fact]
        public void TreeListView_ExpandsAndCollapsesByNodeAndByPlusMinus()
        {
            using (Form form = new Form())
            {
                NodeCheckBox check;
                NodeTextBox text;
                InputTree tree = CreateTree(form, CreateModel(), out check, out text);
                List<string> events = new List<string>();
                tree.Expanded += (s, e) => events.Add("+" + ((Item)e.Node.Tag).Name);
                tree.Collapsed += (s, e) => events.Add("-" + ((Item)e.Node.Tag).Name);

                TreeNodeAdv station = tree.Root.Children[0];
                station.Expand();
                Assert.Equal(4, tree.ItemCount);

                // a click on the plus sign of "Bay 1" (level 2) opens it
                TreeNodeAdv bay = station.Children[0];
                Rectangle row = tree.GetNodeBound(bay);
                tree.Click(new Point(row.Left + tree.Indent + tree.Indent / 2, row.Top + row.Height / 2));
                Assert.True(bay.IsExpanded);
                Assert.Equal(6, tree.ItemCount);

                station.Collapse();
                Assert.Equal(2, tree.ItemCount);
                tree.ExpandAll();
                Assert.Equal(6, tree.ItemCount);
                tree.CollapseAll();
                Assert.Equal(2, tree.ItemCount);
                Assert.Equal(new[] { "+Station", "+Bay 1", "-Station", "+Station", "-Station", "-Bay 1" }, events);
            }
        }

        [Fact]
        public void TreeListView_SelectsByCodeClickAndKeyboard()
        {
            using (Form form = new Form())
            {
                NodeCheckBox check;
                NodeTextBox text;
                InputTree tree = CreateTree(form, CreateModel(), out check, out text);
                int changes = 0;
                tree.SelectionChanged += (s, e) => changes++;
                tree.ExpandAll();

                TreeNodeAdv relayB = tree.AllNodes.Single(n => ((Item)n.Tag).Name == "Relay B");
                tree.SelectedNode = relayB;
                Assert.Same(relayB, tree.SelectedNode);
                Assert.True(relayB.IsSelected);
                Assert.Equal(1, changes);

                // in Multi mode, IsSelected adds to the selection as the sync dialog does
                TreeNodeAdv templates = tree.Root.Children[1];
                templates.IsSelected = true;
                Assert.Equal(new[] { relayB, templates }, tree.SelectedNodes);

                // a click on a row's text selects that row alone
                Rectangle row = tree.GetNodeBound(tree.Root.Children[0]);
                tree.Click(new Point(row.Left + 60, row.Top + row.Height / 2));
                Assert.Same(tree.Root.Children[0], tree.GetNodeAt(new Point(row.Left + 60, row.Top + 2)));
                Assert.Equal(new[] { tree.Root.Children[0] }, tree.SelectedNodes);

                tree.Key(Keys.Down);
                Assert.Equal("Bay 1", ((Item)tree.SelectedNode.Tag).Name);
                tree.Key(Keys.Left);
                Assert.False(tree.SelectedNode.IsExpanded);

                tree.ClearSelection();
                Assert.Empty(tree.SelectedNodes);
            }
        }

        [Fact]
        public void NodeTextBox_EditsTheCellAndWritesTheValueBack()
        {
            using (Form form = new Form())
            {
                NodeCheckBox check;
                NodeTextBox text;
                InputTree tree = CreateTree(form, CreateModel(), out check, out text);
                TreeNodeAdv templates = tree.Root.Children[1];
                tree.SelectedNode = templates;

                tree.Key(Keys.F2);
                TextBox editor = tree.Controls.OfType<TextBox>().Single();
                Assert.Equal("Templates", editor.Text);
                editor.Text = "Library";
                bool left = false;
                editor.Leave += (s, e) => left = true;

                // clicking elsewhere in the tree ends the edit and applies it; the editor is left
                // first, which the explorer's rename (TextBoxTLVControl) relies on
                Rectangle row = tree.GetNodeBound(tree.Root.Children[0]);
                tree.Click(new Point(row.Left + 60, row.Top + row.Height / 2));
                Assert.Empty(tree.Controls.OfType<TextBox>());
                Assert.Equal("Library", ((Item)templates.Tag).Name);
                Assert.True(left);

                // a control whose editing is off opens no editor
                text.EditEnabled = false;
                tree.SelectedNode = templates;
                tree.Key(Keys.F2);
                Assert.Empty(tree.Controls.OfType<TextBox>());
            }
        }

        [Fact]
        public void NodeCheckBox_ClickTogglesTheBoundCheckState()
        {
            using (Form form = new Form())
            {
                NodeCheckBox check;
                NodeTextBox text;
                InputTree tree = CreateTree(form, CreateModel(), out check, out text);
                List<TreePath> changed = new List<TreePath>();
                check.CheckStateChanged += (s, e) => changed.Add(e.Path);
                TreeNodeAdv templates = tree.Root.Children[1];
                Item item = (Item)templates.Tag;

                Rectangle row = tree.GetNodeBound(templates);
                Point box = new Point(row.Left + tree.Indent + 5, row.Top + row.Height / 2);
                tree.Click(box);
                Assert.Equal(CheckState.Checked, item.IsSelected);
                Assert.Same(item, changed.Single().LastNode);

                tree.Click(box);
                Assert.Equal(CheckState.Unchecked, item.IsSelected);

                check.EditEnabled = false;
                tree.Click(box);
                Assert.Equal(CheckState.Unchecked, item.IsSelected);
            }
        }

        [Fact]
        public void TreeListView_FollowsInsertRemoveAndStructureChangesOfTheModel()
        {
            using (Form form = new Form())
            {
                NodeCheckBox check;
                NodeTextBox text;
                ItemModel model = CreateModel();
                TreeListView tree = CreateTree(form, model, out check, out text);
                TreeNodeAdv station = tree.Root.Children[0];
                station.Expand();
                Item bay2 = (Item)station.Children[1].Tag;
                tree.SelectedNode = station.Children[1];

                Item bay3 = new Item(bay2.Parent, "Bay 3");
                model.Insert(bay3);
                Assert.Equal(new[] { "Bay 1", "Bay 2", "Bay 3" }, station.Children.Select(n => ((Item)n.Tag).Name));
                Assert.Same(station.Children[2], tree.FindNodeByTag(bay3));

                model.Remove(bay2);
                Assert.Equal(new[] { "Bay 1", "Bay 3" }, station.Children.Select(n => ((Item)n.Tag).Name));
                Assert.Empty(tree.SelectedNodes);

                // a reload keeps what was expanded and selected
                tree.SelectedNode = station.Children[1];
                model.Reload();
                TreeNodeAdv reloaded = tree.Root.Children[0];
                Assert.NotSame(station, reloaded);
                Assert.True(reloaded.IsExpanded);
                Assert.Same(bay3, tree.SelectedNode.Tag);
            }
        }

        [Fact]
        public void TreeListView_ScrollsToANodeAndFollowsAnotherTreesScrollPosition()
        {
            using (Form form = new Form())
            {
                NodeCheckBox check;
                NodeTextBox text;
                ItemModel model = new ItemModel();
                Item folder = new Item(null, "Folder");
                for (int i = 0; i < 100; i++)
                {
                    new Item(folder, "Setting " + i);
                }

                model.Roots.Add(folder);
                TreeListView tree = CreateTree(form, model, out check, out text);
                tree.Root.Children[0].Collapse();
                TreeNodeAdv setting = tree.Root.Children[0].Children[50];

                // ScrollTo opens the parents and puts the row at the top
                tree.ScrollTo(setting);
                Assert.True(tree.Root.Children[0].IsExpanded);
                Assert.Equal(51, tree.GetVScrollBarPosition());
                Rectangle row = tree.GetNodeBound(setting);
                Assert.Same(setting, tree.GetNodeAt(new Point(row.Left + 5, row.Top + 1)));

                // the synchronization dialog drives hidden-scrollbar trees by position
                tree.ShowVerticalScrollbar = false;
                tree.SetVScrollPosition(10);
                Assert.Equal(10, tree.GetVScrollBarPosition());
                tree.SetVScrollPosition(1000);
                TreeNodeAdv last = tree.Root.Children[0].Children[99];
                Assert.InRange(tree.GetVScrollBarPosition(), 80, 100);
                Assert.InRange(tree.GetNodeBound(last).Bottom, 0, tree.ClientSize.Height);
                tree.EnsureVisible(tree.Root.Children[0]);
                Assert.Equal(0, tree.GetVScrollBarPosition());
            }
        }
        private class ProbeIcon : NodeListStateIcon
        {
            public ProbeIcon(ImageList images) : base(images)
            {
            }

            public Color IconColor(TreeNodeAdv node)
            {
                return ((Bitmap)GetIcon(node)).GetPixel(0, 0);
            }
        }

        [Fact]
        public void NodeListStateIcon_PrefersTheBoundIndexElseTheNodeState()
        {
            using (Form form = new Form())
            using (ImageList images = new ImageList())
            {
                Color[] colors = { Color.Red, Color.Green, Color.Blue, Color.Yellow };
                foreach (Color color in colors)
                {
                    Bitmap bitmap = new Bitmap(16, 16);
                    using (Graphics graphics = Graphics.FromImage(bitmap))
                    {
                        graphics.Clear(color);
                    }

                    images.Images.Add(bitmap);
                }

                NodeCheckBox check;
                NodeTextBox text;
                TreeListView tree = CreateTree(form, CreateModel(), out check, out text);
                ProbeIcon icon = new ProbeIcon(images) { DataPropertyName = "IconIdx", LeafIconIdx = 1, OpenedIconIdx = 2, ClosedIconIdx = 3 };
                tree.NodeControls.Add(icon);
                TreeNodeAdv station = tree.Root.Children[0];

                Assert.Equal(Color.Yellow.ToArgb(), icon.IconColor(station).ToArgb());
                station.Expand();
                Assert.Equal(Color.Blue.ToArgb(), icon.IconColor(station).ToArgb());
                Assert.Equal(Color.Green.ToArgb(), icon.IconColor(tree.Root.Children[1]).ToArgb());
                ((Item)station.Tag).IconIdx = 0;
                Assert.Equal(Color.Red.ToArgb(), icon.IconColor(station).ToArgb());
            }
        }

        [Fact]
        public void NodeTextBox_DrawTextHandlersColourTheText()
        {
            using (Form form = new Form())
            {
                NodeCheckBox check;
                NodeTextBox text;
                TreeListView tree = CreateTree(form, CreateModel(), out check, out text);
                text.DrawText += (s, e) => e.TextColor = ((Item)e.Node.Tag).Name == "Templates" ? Color.Red : Color.Black;

                using (Bitmap bitmap = new Bitmap(tree.Width, tree.Height))
                {
                    tree.DrawToBitmap(bitmap, new Rectangle(Point.Empty, tree.Size));
                    Func<TreeNodeAdv, bool> hasRed = node =>
                    {
                        Rectangle row = tree.GetNodeBound(node);
                        for (int x = row.Left; x < row.Right; x++)
                        {
                            for (int y = row.Top; y < row.Bottom; y++)
                            {
                                Color c = bitmap.GetPixel(x, y);
                                if (c.R > 150 && c.G < 100 && c.B < 100)
                                {
                                    return true;
                                }
                            }
                        }

                        return false;
                    };

                    Assert.True(hasRed(tree.Root.Children[1]));
                    Assert.False(hasRed(tree.Root.Children[0]));
                }
            }
        }
    }
}
