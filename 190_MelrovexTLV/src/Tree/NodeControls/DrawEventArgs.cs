using System;
using System.Drawing;

namespace Melrovex.TLV.Tree.NodeControls
{
    /// <summary>
    /// Lets a text control's DrawText handlers change the font and colour of one cell's text.
    /// </summary>
    public class DrawEventArgs : EventArgs
    {
        public DrawEventArgs(TreeNodeAdv node, string text)
        {
            Node = node;
            Text = text;
        }

        public TreeNodeAdv Node { get; private set; }

        public string Text { get; set; }

        public Font Font { get; set; }

        public Color TextColor { get; set; }
    }
}
