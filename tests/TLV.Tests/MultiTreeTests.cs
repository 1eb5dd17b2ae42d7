using System.Collections;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;
using MultiTree = gMultiTree.gMultiTree.TreeView;

namespace TLV.Tests
{
    public class MultiTreeTests
    {
        private class Tree : MultiTree
        {
            public void PressCtrlA() => OnKeyUp(new KeyEventArgs(Keys.Control | Keys.A));

            /// <summary>Selects the node with Ctrl held, as Mono's X11 keyboard records the key for ModifierKeys.</summary>
            public void CtrlSelect(TreeNode node)
            {
                object keyboard = typeof(Control).Assembly.GetType("System.Windows.Forms.XplatUIX11").GetField("Keyboard", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null);
                byte[] keys = (byte[])keyboard.GetType().GetField("key_state_table", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(keyboard);
                keys[(int)Keys.ControlKey] = 0x80;
                try { SelectedNode = node; } finally { keys[(int)Keys.ControlKey] = 0; }
            }
        }

        [Fact]
        public void CtrlAAddsEachNodeTheHandlerTakesOnce()
        {
            var tree = new Tree { MultiSelectMode = MultiTree.MultiSelectionMode.With_FontHighlighting };
            tree.Nodes.Add("Bay 1").Nodes.Add("IED1");
            tree.Multiselect_Node_added += (object s, ref MultiTree.Multiselect_node_EventArgs e) => e.Cancel = e.Node.Level == 0;

            tree.PressCtrlA();
            tree.PressCtrlA();

            Assert.Equal(new[] { "IED1" }, tree.SelectedNodes.Cast<TreeNode>().Select(n => n.Text));
        }

        [Fact]
        public void CtrlAHighlightsARootNodeWithoutChildren()
        {
            var tree = new Tree { MultiSelectMode = MultiTree.MultiSelectionMode.With_FontHighlighting, SelectedNodeFontColor = Color.Red };
            TreeNode node = tree.Nodes.Add("IED1");

            tree.PressCtrlA();

            Assert.Equal(Color.Red, node.ForeColor);
        }

        [Fact]
        public void CtrlClickOffersTheNodeToTheHandlersOnce()
        {
            var tree = new Tree { MultiSelectMode = MultiTree.MultiSelectionMode.With_FontHighlighting };
            tree.CreateControl();
            TreeNode bay = tree.Nodes.Add("Bay 1"), ied = tree.Nodes.Add("IED1");
            tree.SelectedNode = bay;
            int offers = 0;
            tree.Multiselect_Node_added += (object s, ref MultiTree.Multiselect_node_EventArgs e) => offers++;

            tree.CtrlSelect(ied);

            Assert.Equal(1, offers);
            Assert.Equal(new[] { bay, ied }, tree.SelectedNodes.Cast<TreeNode>());
        }

        [Fact]
        public void SwitchingToNoModeClearsTheHighlight()
        {
            var tree = new Tree { MultiSelectMode = MultiTree.MultiSelectionMode.With_FontHighlighting, SelectedNodeFontColor = Color.Red };
            TreeNode node = tree.Nodes.Add("IED1");
            tree.SelectedNodes = new ArrayList { node };
            Assert.Equal(Color.Red, node.ForeColor);

            tree.MultiSelectMode = MultiTree.MultiSelectionMode.None;

            Assert.Equal(tree.ForeColor, node.ForeColor);
            Assert.Empty(tree.SelectedNodes);
        }
    }

    public class WatermarkTextboxTests
    {
        [Fact]
        public void TextSetFromCodeLeavesTheFocusWhereItIs()
        {
            using (Form form = new Form())
            {
                var other = new TextBox();
                var box = new gWatermarkTextBox.WatermarkTextbox { Watermark = "Filter", Top = 30 };
                form.Controls.Add(other);
                form.Controls.Add(box);
                form.Show();
                other.Focus();

                box.Text = "IED1";

                Assert.True(other.Focused);
                Assert.Empty(box.Controls);
            }
        }
    }
}
