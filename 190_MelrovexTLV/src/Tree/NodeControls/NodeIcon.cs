using System.Drawing;

namespace Melrovex.TLV.Tree.NodeControls
{
    /// <summary>
    /// Draws the bound Image, centred in the row.
    /// </summary>
    public class NodeIcon : BindableControl
    {
        protected virtual Image GetIcon(TreeNodeAdv node)
        {
            return GetValue(node) as Image;
        }

        public override Size MeasureSize(TreeNodeAdv node, DrawContext context)
        {
            Image image = GetIcon(node);
            return image == null ? new Size(16, 16) : image.Size;
        }

        public override void Draw(TreeNodeAdv node, DrawContext context)
        {
            Image image = GetIcon(node);
            if (image != null)
            {
                Rectangle bounds = GetBounds(node, context);
                int y = bounds.Y + (bounds.Height - image.Height) / 2;
                context.Graphics.DrawImage(image, new Rectangle(bounds.X, y, image.Width, image.Height));
            }
        }
    }

    /// <summary>
    /// An icon that depends on the node's state; subclasses choose it in GetIcon.
    /// </summary>
    public class NodeStateIcon : NodeIcon
    {
    }

    /// <summary>
    /// Draws an image of an ImageList: the bound index when it is a valid one, else the leaf,
    /// opened or closed index by the node's state.
    /// </summary>
    public class NodeListStateIcon : NodeStateIcon
    {
        private readonly System.Windows.Forms.ImageList mImages;

        public NodeListStateIcon(System.Windows.Forms.ImageList images)
        {
            mImages = images;
            LeafIconIdx = -1;
            OpenedIconIdx = -1;
            ClosedIconIdx = -1;
        }

        public int LeafIconIdx { get; set; }

        public int OpenedIconIdx { get; set; }

        public int ClosedIconIdx { get; set; }

        protected override Image GetIcon(TreeNodeAdv node)
        {
            object value = GetValue(node);
            int index = value is int ? (int)value : -1;
            if (index < 0)
            {
                index = node.IsLeaf || !node.CanExpand ? LeafIconIdx : (node.IsExpanded ? OpenedIconIdx : ClosedIconIdx);
            }

            if (mImages == null || index < 0 || index >= mImages.Images.Count)
            {
                return null;
            }

            return mImages.Images[index];
        }
    }
}
