using System.Drawing;
using Melrovex.TLV.Tree.NodeControls;

namespace Melrovex.TLV.Tree
{
    /// <summary>
    /// What a node control needs to draw one cell: the graphics, the cell bounds, the font and
    /// how the row is selected.
    /// </summary>
    public class DrawContext
    {
        public Graphics Graphics { get; set; }

        public Rectangle Bounds { get; set; }

        public Font Font { get; set; }

        public DrawSelectionMode DrawSelection { get; set; }

        public bool DrawFocus { get; set; }

        public bool Enabled { get; set; }

        public NodeControl CurrentEditorOwner { get; set; }
    }

    /// <summary>
    /// Where an editor opens: the cell bounds and the draw context.
    /// </summary>
    public class EditorContext
    {
        public Rectangle Bounds { get; set; }

        public DrawContext DrawContext { get; set; }
    }
}
