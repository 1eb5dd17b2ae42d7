// Stand-in for the MindFusion.Diagramming items (commercial, not served): nodes, shape nodes, links and
// anchor points with the members the PSL editor calls. Anchor points are placed in percent (0..100) of
// their node's bounds; links are drawn as polylines through their control points.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using MindFusion.Drawing;

namespace MindFusion.Diagramming
{
    public enum MarkStyle
    {
        None,
        Cross,
        X,
        Circle,
        Rectangle,
        Custom
    }

    public enum FitSize
    {
        KeepRatio,
        KeepHeight,
        KeepWidth
    }

    [Flags]
    public enum AdjustmentHandles
    {
        None = 0,
        Move = 256,
        All = 511
    }

    public abstract class DiagramItem : IPersists
    {
        protected DiagramItem()
        {
            Visible = true;
        }

        protected DiagramItem(Diagram parent) : this()
        {
            Parent = parent;
        }

        public Diagram Parent { get; internal set; }

        public object Tag { get; set; }

        public bool Visible { get; set; }

        public string Text { get; set; } = "";

        public Font Font { get; set; }

        public Drawing.Brush Brush { get; set; }

        public Drawing.Pen Pen { get; set; }

        public bool Selected
        {
            get { return Parent != null && Parent.Selection.Items.Contains(this); }
        }

        public abstract RectangleF GetBounds();

        /// <summary>
        /// Moves the item so that its bounds start at the given point.
        /// </summary>
        public virtual void Move(double x, double y)
        {
        }

        public bool Intersects(DiagramItem item)
        {
            return item != null && GetBounds().IntersectsWith(item.GetBounds());
        }

        public virtual void Draw(IGraphics graphics, RenderOptions options)
        {
        }

        public void Invalidate()
        {
            Parent?.Invalidate();
        }

        public void Repaint()
        {
            Parent?.Invalidate();
        }

        protected virtual void SaveTo(BinaryWriter writer, PersistContext context)
        {
            writer.Write(Visible);
            writer.Write(Text ?? "");
        }

        protected virtual void LoadFrom(BinaryReader reader, PersistContext context)
        {
            Parent = context.Diagram;
            Visible = reader.ReadBoolean();
            Text = reader.ReadString();
        }

        void IPersists.SaveTo(BinaryWriter writer, PersistContext context)
        {
            SaveTo(writer, context);
        }

        void IPersists.LoadFrom(BinaryReader reader, PersistContext context)
        {
            LoadFrom(reader, context);
        }

        internal System.Drawing.Pen CreateGdiPen(Color fallback)
        {
            if (Pen != null)
            {
                return Pen.CreateGdiPen();
            }
            Style style = Parent?.Theme.GetStyle(GetType());
            if (style?.Stroke is Drawing.SolidBrush stroke)
            {
                return new System.Drawing.Pen(stroke.Color);
            }
            return new System.Drawing.Pen(fallback);
        }
    }

    public class DiagramNode : DiagramItem
    {
        private RectangleF mBounds = new RectangleF(0, 0, 20, 20);

        public DiagramNode()
        {
        }

        public DiagramNode(Diagram parent) : base(parent)
        {
        }

        public RectangleF Bounds
        {
            get { return mBounds; }
            set
            {
                mBounds = value;
                UpdateLinks();
            }
        }

        public AnchorPattern AnchorPattern { get; set; }

        /// <summary>
        /// The container node this node was put in, if any.
        /// </summary>
        public ContainerNode Container { get; }

        public AdjustmentHandles EnabledHandles { get; set; } = AdjustmentHandles.All;

        public bool AllowIncomingLinks { get; set; } = true;

        public bool AllowOutgoingLinks { get; set; } = true;

        public DiagramLinkCollection IncomingLinks
        {
            get { return new DiagramLinkCollection(Parent?.Links.Where(l => l.Destination == this)); }
        }

        public override RectangleF GetBounds()
        {
            return Bounds;
        }

        public virtual void SetBounds(RectangleF bounds, bool updateLinks, bool updateLayout)
        {
            mBounds = bounds;
            if (updateLinks)
            {
                UpdateLinks();
            }
        }

        public override void Move(double x, double y)
        {
            Bounds = new RectangleF((float)x, (float)y, mBounds.Width, mBounds.Height);
        }

        public PointF GetCenter()
        {
            return new PointF(mBounds.X + mBounds.Width / 2, mBounds.Y + mBounds.Height / 2);
        }

        /// <summary>
        /// The incoming links, then the outgoing ones.
        /// </summary>
        public DiagramLinkCollection GetAllLinks()
        {
            DiagramLinkCollection links = new DiagramLinkCollection();
            if (Parent != null)
            {
                links.AddRange(Parent.Links.Where(l => l.Destination == this));
                links.AddRange(Parent.Links.Where(l => l.Origin == this && l.Destination != this));
            }
            return links;
        }

        /// <summary>
        /// The position of an anchor point of this node, in diagram units.
        /// </summary>
        public PointF GetAnchorPosition(int anchor)
        {
            if (AnchorPattern == null || anchor < 0 || anchor >= AnchorPattern.Points.Count)
            {
                return GetCenter();
            }
            AnchorPoint point = AnchorPattern.Points[anchor];
            return new PointF(mBounds.X + mBounds.Width * point.X / 100f, mBounds.Y + mBounds.Height * point.Y / 100f);
        }

        public void ReassignAnchorPoints()
        {
            foreach (DiagramLink link in GetAllLinks())
            {
                link.Route();
            }
        }

        internal void UpdateLinks()
        {
            if (Parent == null)
            {
                return;
            }
            foreach (DiagramLink link in GetAllLinks())
            {
                link.Route();
            }
        }

        public override void Draw(IGraphics graphics, RenderOptions options)
        {
            DrawAnchors(graphics);
        }

        protected void DrawAnchors(IGraphics graphics)
        {
            if (AnchorPattern == null)
            {
                return;
            }
            for (int i = 0; i < AnchorPattern.Points.Count; i++)
            {
                AnchorPoint point = AnchorPattern.Points[i];
                if (point.MarkStyle == MarkStyle.None)
                {
                    continue;
                }
                PointF p = GetAnchorPosition(i);
                using (System.Drawing.Pen pen = new System.Drawing.Pen(point.Color))
                {
                    if (point.MarkStyle == MarkStyle.Circle)
                    {
                        graphics.Graphics.DrawEllipse(pen, p.X - 2, p.Y - 2, 4, 4);
                    }
                    else
                    {
                        graphics.Graphics.DrawRectangle(pen, p.X - 2, p.Y - 2, 4, 4);
                    }
                }
            }
        }

        protected override void SaveTo(BinaryWriter writer, PersistContext context)
        {
            base.SaveTo(writer, context);
            writer.Write(mBounds.X);
            writer.Write(mBounds.Y);
            writer.Write(mBounds.Width);
            writer.Write(mBounds.Height);
            writer.Write(AnchorPattern != null);
            if (AnchorPattern != null)
            {
                writer.Write(AnchorPattern.Points.Count);
                foreach (AnchorPoint point in AnchorPattern.Points)
                {
                    Diagram.WriteItem(writer, context, point);
                }
            }
        }

        protected override void LoadFrom(BinaryReader reader, PersistContext context)
        {
            base.LoadFrom(reader, context);
            mBounds = new RectangleF(reader.ReadSingle(), reader.ReadSingle(), reader.ReadSingle(), reader.ReadSingle());
            if (reader.ReadBoolean())
            {
                AnchorPattern = new AnchorPattern();
                int count = reader.ReadInt32();
                for (int i = 0; i < count; i++)
                {
                    AnchorPattern.Points.Add((AnchorPoint)Diagram.ReadItem(reader, context));
                }
            }
            else
            {
                AnchorPattern = null;
            }
        }
    }

    /// <summary>
    /// A rectangular node drawn with its brush and pen, its text centred in it.
    /// </summary>
    public class ShapeNode : DiagramNode
    {
        public ShapeNode()
        {
        }

        public ShapeNode(Diagram parent) : base(parent)
        {
        }

        /// <summary>
        /// The node's rotation in degrees; the node's own drawing reads it.
        /// </summary>
        public float RotationAngle { get; set; }

        /// <summary>
        /// Sizes the node to its text in its font; KeepHeight changes only the width, KeepWidth only
        /// the height.
        /// </summary>
        public void ResizeToFitText(FitSize fit)
        {
            SizeF size = TextRenderer.MeasureText(Text ?? "", Font ?? SystemFonts.DefaultFont);
            RectangleF bounds = Bounds;
            float width = fit == FitSize.KeepWidth ? bounds.Width : size.Width + 4;
            float height = fit == FitSize.KeepHeight ? bounds.Height : size.Height + 4;
            Bounds = new RectangleF(bounds.X, bounds.Y, width, height);
        }

        public StringFormat TextFormat { get; set; } = new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center };

        public override void Draw(IGraphics graphics, RenderOptions options)
        {
            Graphics g = graphics.Graphics;
            RectangleF bounds = Bounds;
            if (Brush != null)
            {
                using (System.Drawing.Brush brush = Brush.CreateGdiBrush())
                {
                    g.FillRectangle(brush, bounds);
                }
            }
            using (System.Drawing.Pen pen = CreateGdiPen(Color.Black))
            {
                g.DrawRectangle(pen, bounds.X, bounds.Y, bounds.Width, bounds.Height);
            }
            DrawText(graphics);
            DrawAnchors(graphics);
        }

        protected void DrawText(IGraphics graphics)
        {
            if (string.IsNullOrEmpty(Text))
            {
                return;
            }
            Font font = Font ?? SystemFonts.DefaultFont;
            using (System.Drawing.Brush brush = new System.Drawing.SolidBrush(Color.Black))
            {
                graphics.Graphics.DrawString(Text, font, brush, Bounds, TextFormat);
            }
        }
    }

    /// <summary>
    /// A node that holds other nodes.
    /// </summary>
    public class ContainerNode : ShapeNode
    {
        public List<DiagramNode> Children { get; } = new List<DiagramNode>();
    }

    public class AnchorPoint : IPersists
    {
        public AnchorPoint()
        {
            AllowIncoming = true;
            AllowOutgoing = true;
            Color = Color.Black;
        }

        public AnchorPoint(float x, float y) : this()
        {
            X = x;
            Y = y;
        }

        public AnchorPoint(float x, float y, bool allowIncoming, bool allowOutgoing) : this(x, y)
        {
            AllowIncoming = allowIncoming;
            AllowOutgoing = allowOutgoing;
        }

        /// <summary>Horizontal position, in percent of the node's width.</summary>
        public float X { get; set; }

        /// <summary>Vertical position, in percent of the node's height.</summary>
        public float Y { get; set; }

        public bool AllowIncoming { get; set; }

        public bool AllowOutgoing { get; set; }

        public MarkStyle MarkStyle { get; set; }

        public Color Color { get; set; }

        public object Tag { get; set; }

        protected virtual void SaveTo(BinaryWriter writer, PersistContext context)
        {
            writer.Write(X);
            writer.Write(Y);
            writer.Write(AllowIncoming);
            writer.Write(AllowOutgoing);
            writer.Write((int)MarkStyle);
            writer.Write(Color.ToArgb());
        }

        protected virtual void LoadFrom(BinaryReader reader, PersistContext context)
        {
            X = reader.ReadSingle();
            Y = reader.ReadSingle();
            AllowIncoming = reader.ReadBoolean();
            AllowOutgoing = reader.ReadBoolean();
            MarkStyle = (MarkStyle)reader.ReadInt32();
            Color = Color.FromArgb(reader.ReadInt32());
        }

        void IPersists.SaveTo(BinaryWriter writer, PersistContext context)
        {
            SaveTo(writer, context);
        }

        void IPersists.LoadFrom(BinaryReader reader, PersistContext context)
        {
            LoadFrom(reader, context);
        }
    }

    public class AnchorPointCollection : List<AnchorPoint>
    {
        public AnchorPointCollection()
        {
        }

        public AnchorPointCollection(IEnumerable<AnchorPoint> points) : base(points)
        {
        }
    }

    public class AnchorPattern
    {
        public AnchorPattern()
        {
            Points = new AnchorPointCollection();
        }

        public AnchorPattern(AnchorPoint[] points)
        {
            Points = new AnchorPointCollection(points);
        }

        public AnchorPointCollection Points { get; set; }
    }

    /// <summary>
    /// The nodes of a diagram; adding a node sets its parent and repaints the diagram.
    /// </summary>
    public class DiagramNodeCollection : Collection<DiagramNode>
    {
        private readonly Diagram mDiagram;

        public DiagramNodeCollection()
        {
        }

        internal DiagramNodeCollection(Diagram diagram)
        {
            mDiagram = diagram;
        }

        protected override void InsertItem(int index, DiagramNode item)
        {
            base.InsertItem(index, item);
            if (mDiagram != null)
            {
                item.Parent = mDiagram;
                mDiagram.Invalidate();
            }
        }

        protected override void RemoveItem(int index)
        {
            DiagramNode node = this[index];
            base.RemoveItem(index);
            if (mDiagram != null)
            {
                // A removed node takes its links with it.
                foreach (DiagramLink link in mDiagram.Links.Where(l => l.Origin == node || l.Destination == node).ToList())
                {
                    mDiagram.Links.Remove(link);
                }
                mDiagram.Selection.RemoveItem(node);
                mDiagram.Invalidate();
            }
        }

        protected override void ClearItems()
        {
            while (Count > 0)
            {
                RemoveItem(Count - 1);
            }
        }
    }

    /// <summary>
    /// The links of a diagram, or a plain list of links when made by a caller.
    /// </summary>
    public class DiagramLinkCollection : Collection<DiagramLink>
    {
        private readonly Diagram mDiagram;

        public DiagramLinkCollection()
        {
        }

        internal DiagramLinkCollection(IEnumerable<DiagramLink> links)
        {
            if (links != null)
            {
                AddRange(links);
            }
        }

        internal DiagramLinkCollection(Diagram diagram)
        {
            mDiagram = diagram;
        }

        public void AddRange(IEnumerable<DiagramLink> links)
        {
            foreach (DiagramLink link in links.ToList())
            {
                Add(link);
            }
        }

        protected override void InsertItem(int index, DiagramLink item)
        {
            base.InsertItem(index, item);
            if (mDiagram != null)
            {
                item.Parent = mDiagram;
                mDiagram.Invalidate();
            }
        }

        protected override void RemoveItem(int index)
        {
            DiagramLink link = this[index];
            base.RemoveItem(index);
            if (mDiagram != null)
            {
                mDiagram.Selection.RemoveItem(link);
                mDiagram.Invalidate();
            }
        }
    }

    public class NodeEventArgs : EventArgs
    {
        public NodeEventArgs(DiagramNode node)
        {
            Node = node;
        }

        public DiagramNode Node { get; }
    }

    public class NodeValidationEventArgs : NodeEventArgs
    {
        public NodeValidationEventArgs(DiagramNode node) : base(node)
        {
        }

        public bool Cancel { get; set; }
    }

    public class LinkEventArgs : EventArgs
    {
        public LinkEventArgs(DiagramLink link)
        {
            Link = link;
        }

        public DiagramLink Link { get; }
    }

    public class LinkValidationEventArgs : LinkEventArgs
    {
        public LinkValidationEventArgs(DiagramLink link) : base(link)
        {
            Origin = link.Origin;
            Destination = link.Destination;
            Node = link.Destination;
        }

        public DiagramNode Origin { get; }

        public DiagramNode Destination { get; }

        /// <summary>
        /// The node the link is being drawn to (null when there is none).
        /// </summary>
        public DiagramNode Node { get; }

        public bool Cancel { get; set; }
    }
}
