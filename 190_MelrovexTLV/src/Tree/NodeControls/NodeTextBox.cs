using System.Windows.Forms;

namespace Melrovex.TLV.Tree.NodeControls
{
    /// <summary>
    /// Text cell edited in a TextBox; the typed text is written back to the bound property.
    /// </summary>
    public class NodeTextBox : BaseTextControl
    {
        protected virtual TextBox CreateTextBox()
        {
            return new TextBox();
        }

        protected override Control CreateEditor(TreeNodeAdv node)
        {
            TextBox textBox = CreateTextBox();
            textBox.TextAlign = TextAlign;
            textBox.Text = GetLabel(node);
            textBox.Font = Font;
            return textBox;
        }

        protected override void DoApplyChanges(TreeNodeAdv node, Control editor)
        {
            SetLabel(node, ((TextBox)editor).Text);
        }
    }
}
