// Stand-in for the Syncfusion Essential Diagram node classes (outside code, paid licence, not served).
// Nodes keep their geometry in their parent's coordinates (a group's children in the group's own
// coordinates), draw themselves with GDI+, and report every change to the model's history manager
// so it can be undone. Only the members the callers use.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Syncfusion.Windows.Forms.Diagram
{
    public enum FillStyleType { Color, Image, Texture }
    public enum PathGradientBrushStyle { RectangleCenter }
    public enum ZOrderUpdate { BringToFront }
    public enum ActivateStyle { OnMouseDoubleClick }

    [Serializable]
    public abstract class StyleBase
    {
        [NonSerialized] internal Node Owner;

        protected void Set<T>(ref T field, T value, string desc)
        {
            T old = field;
            if (Equals(old, value)) return;
            field = value;
            if (Owner != null) Owner.Changed(desc);
        }
    }

    [Serializable]
    public class EditStyle
    {
        public bool AllowSelect = true, AllowDelete = true, AllowMoveX = true, AllowMoveY = true;
        public bool AllowChangeWidth = true, AllowChangeHeight = true, AllowRotate = true;
        public bool HidePinPoint, HideRotationHandle, Enabled = true;
    }

    [Serializable]
    public class Port
    {
        public int ConnectionsLimit = -1;
    }

    [Serializable]
    public class LineStyle : StyleBase
    {
        private Color lineColor = Color.Black;
        private float lineWidth = 1;
        private float[] dashPattern;
        public Color LineColor { get { return lineColor; } set { Set(ref lineColor, value, "Line Color"); } }
        public float LineWidth { get { return lineWidth; } set { Set(ref lineWidth, value, "Line Width"); } }
        public float[] DashPattern { get { return dashPattern; } set { Set(ref dashPattern, value, "Dash Pattern"); } }

        internal Pen CreatePen()
        {
            Pen pen = new Pen(lineColor, lineWidth);
            if (dashPattern != null && dashPattern.Length > 0) pen.DashPattern = dashPattern;
            return pen;
        }
    }

    [Serializable]
    public class FillStyle : StyleBase
    {
        private Color color = Color.White, foreColor = Color.Black;
        private FillStyleType type = FillStyleType.Color;
        private Image texture;
        private WrapMode wrapMode = WrapMode.Tile;
        public Color Color { get { return color; } set { Set(ref color, value, "Fill Color"); } }
        public Color ForeColor { get { return foreColor; } set { Set(ref foreColor, value, "Fill Color"); } }
        public FillStyleType Type { get { return type; } set { Set(ref type, value, "Fill Type"); } }
        public Image Texture { get { return texture; } set { Set(ref texture, value, "Fill Texture"); } }
        public WrapMode TextureWrapMode { get { return wrapMode; } set { Set(ref wrapMode, value, "Fill Texture"); } }
        public PathGradientBrushStyle PathBrushStyle { get; set; }

        internal void Fill(Graphics g, RectangleF r, bool ellipse)
        {
            if ((type == FillStyleType.Texture || type == FillStyleType.Image) && texture != null)
            {
                if (ellipse) { using (GraphicsPath p = new GraphicsPath()) { p.AddEllipse(r); g.SetClip(p, CombineMode.Intersect); } }
                g.DrawImage(texture, r);
                g.ResetClip();
                return;
            }
            if (color.A == 0) return;
            using (Brush b = new SolidBrush(color))
            {
                if (ellipse) g.FillEllipse(b, r); else g.FillRectangle(b, r);
            }
        }
    }

    [Serializable]
    public class TextFontStyle : StyleBase
    {
        private string family = "Arial";
        private float size = 8;
        private bool bold;
        private System.Drawing.FontStyle style = System.Drawing.FontStyle.Regular;
        public string Family { get { return family; } set { Set(ref family, value, "Font"); } }
        public float Size { get { return size; } set { Set(ref size, value, "Font"); } }
        public bool Bold { get { return bold; } set { Set(ref bold, value, "Font"); } }
        public System.Drawing.FontStyle Style { get { return style; } set { Set(ref style, value, "Font"); } }

        internal Font CreateFont()
        {
            System.Drawing.FontStyle s = style;
            if (bold) s |= System.Drawing.FontStyle.Bold;
            return new Font(family, size <= 0 ? 1 : size, s, GraphicsUnit.Point);
        }
    }

    [Serializable]
    public class ColorStyle : StyleBase
    {
        private Color color = Color.Black;
        public Color Color { get { return color; } set { Set(ref color, value, "Color"); } }
    }

    [Serializable]
    public class ShadowStyle
    {
        public Color Color { get; set; }
        public Color ForeColor { get; set; }
    }

    [Serializable]
    public class BackgroundStyle
    {
        public Color Color { get; set; } = Color.White;
        public PathGradientBrushStyle PathBrushStyle { get; set; }
    }

    /// <summary>An end point of a line, in the line's parent coordinates.</summary>
    [Serializable]
    public class EndPoint
    {
        [NonSerialized] internal Line Owner;
        internal PointF location;
        public bool AllowMoveX = true, AllowMoveY = true;
        public PointF Location
        {
            get { return location; }
            set
            {
                PointF old = location;
                if (old == value) return;
                location = value;
                if (Owner != null) Owner.Record(() => location = old, () => location = value, "Move End Point");
            }
        }
    }

    [Serializable]
    public abstract class Node
    {
        private string name = "";
        private object tag;
        private bool visible = true;
        private bool enableCentralPort = true;
        private readonly EditStyle editStyle = new EditStyle();
        private readonly Port centralPort = new Port();
        private readonly LineStyle lineStyle = new LineStyle();
        [NonSerialized] internal Node ParentNode;
        [NonSerialized] internal Model OwnerModel;

        protected Node()
        {
            lineStyle.Owner = this;
        }

        public string Name { get { return name; } set { object o = name; name = value ?? ""; Record(() => name = (string)o, () => name = value ?? "", "Rename"); } }
        public object Tag { get { return tag; } set { object o = tag; tag = value; Record(() => tag = o, () => tag = value, "Tag"); } }
        public bool Visible { get { return visible; } set { bool o = visible; visible = value; Record(() => visible = o, () => visible = value, "Visible"); } }
        public EditStyle EditStyle { get { return editStyle; } }
        public Port CentralPort { get { return centralPort; } }
        public bool EnableCentralPort { get { return enableCentralPort; } set { enableCentralPort = value; } }
        public LineStyle LineStyle { get { return lineStyle; } }

        /// <summary>Bounds in the parent's coordinates.</summary>
        public abstract RectangleF BoundingRectangle { get; }

        public virtual PointF PinPoint
        {
            get { RectangleF r = BoundingRectangle; return new PointF(r.X + r.Width / 2, r.Y + r.Height / 2); }
            set
            {
                PointF old = PinPoint;
                float dx = value.X - old.X, dy = value.Y - old.Y;
                if (dx == 0 && dy == 0) return;
                Translate(dx, dy);
                Record(() => Translate(-dx, -dy), () => Translate(dx, dy), "Move Nodes");
                Model m = FindModel();
                if (m != null && ParentNode == null) m.EventSink.RaisePinPointChanged(this);
            }
        }

        public virtual SizeF Size
        {
            get { return BoundingRectangle.Size; }
            set
            {
                SizeF old = Size;
                if (old == value) return;
                Resize(value);
                Record(() => Resize(old), () => Resize(value), "Resize");
            }
        }

        protected internal abstract void Translate(float dx, float dy);
        protected internal abstract void Resize(SizeF size);
        protected internal abstract void Draw(Graphics g);

        internal Model FindModel()
        {
            Node n = this;
            while (n.ParentNode != null) n = n.ParentNode;
            return n.OwnerModel;
        }

        internal void Record(Action undo, Action redo, string desc)
        {
            Model m = FindModel();
            if (m != null) { m.HistoryManager.Record(undo, redo, desc); m.Changed(); }
        }

        internal void Changed(string desc)
        {
            Model m = FindModel();
            if (m != null) m.Changed();
        }

        internal virtual void Attach()
        {
            lineStyle.Owner = this;
        }
    }

    /// <summary>A node with a rectangular frame.</summary>
    [Serializable]
    public abstract class BoxNode : Node
    {
        internal RectangleF bounds;
        private readonly FillStyle fillStyle = new FillStyle();

        protected BoxNode(RectangleF r) { bounds = r; fillStyle.Owner = this; }

        public FillStyle FillStyle { get { return fillStyle; } }
        public override RectangleF BoundingRectangle { get { return bounds; } }
        protected internal override void Translate(float dx, float dy) { bounds.Offset(dx, dy); }
        protected internal override void Resize(SizeF size)
        {
            PointF c = new PointF(bounds.X + bounds.Width / 2, bounds.Y + bounds.Height / 2);
            bounds = new RectangleF(c.X - size.Width / 2, c.Y - size.Height / 2, size.Width, size.Height);
        }
        internal override void Attach() { base.Attach(); fillStyle.Owner = this; }
    }

    [Serializable]
    public abstract class FilledPath : BoxNode
    {
        protected FilledPath(RectangleF r) : base(r) { }
    }

    [Serializable]
    public class Rectangle : FilledPath
    {
        public Rectangle(float x, float y, float width, float height) : base(new RectangleF(x, y, width, height)) { }
        protected internal override void Draw(Graphics g)
        {
            FillStyle.Fill(g, bounds, false);
            if (LineStyle.LineColor.A != 0) using (Pen p = LineStyle.CreatePen()) g.DrawRectangle(p, bounds.X, bounds.Y, bounds.Width, bounds.Height);
        }
    }

    [Serializable]
    public class Ellipse : FilledPath
    {
        public Ellipse(float x, float y, float width, float height) : base(new RectangleF(x, y, width, height)) { }
        protected internal override void Draw(Graphics g)
        {
            FillStyle.Fill(g, bounds, true);
            if (LineStyle.LineColor.A != 0) using (Pen p = LineStyle.CreatePen()) g.DrawEllipse(p, bounds);
        }
    }

    [Serializable]
    public class TextNode : BoxNode
    {
        private string text = "";
        private bool readOnly;
        private StringAlignment hAlign = StringAlignment.Near, vAlign = StringAlignment.Near;
        private readonly TextFontStyle fontStyle = new TextFontStyle();
        private readonly ColorStyle fontColorStyle = new ColorStyle();

        public TextNode(string text) : this(text, new RectangleF(0, 0, 100, 20)) { }
        public TextNode(string text, RectangleF bounds) : base(bounds)
        {
            this.text = text ?? "";
            FillStyle.Color = Color.Transparent;
            Attach();
        }

        public string Text { get { return text; } set { string o = text; text = value ?? ""; Record(() => text = o, () => text = value ?? "", "Edit Text"); } }
        public bool ReadOnly { get { return readOnly; } set { readOnly = value; } }
        public StringAlignment HorizontalAlignment { get { return hAlign; } set { StringAlignment o = hAlign; hAlign = value; Record(() => hAlign = o, () => hAlign = value, "Alignment"); } }
        public StringAlignment VerticalAlignment { get { return vAlign; } set { StringAlignment o = vAlign; vAlign = value; Record(() => vAlign = o, () => vAlign = value, "Alignment"); } }
        public TextFontStyle FontStyle { get { return fontStyle; } }
        public ColorStyle FontColorStyle { get { return fontColorStyle; } }

        internal override void Attach() { base.Attach(); fontStyle.Owner = this; fontColorStyle.Owner = this; }

        protected internal override void Draw(Graphics g)
        {
            FillStyle.Fill(g, bounds, false);
            if (LineStyle.LineColor.A != 0) using (Pen p = LineStyle.CreatePen()) g.DrawRectangle(p, bounds.X, bounds.Y, bounds.Width, bounds.Height);
            using (Font f = fontStyle.CreateFont())
            using (Brush b = new SolidBrush(fontColorStyle.Color))
            using (StringFormat sf = new StringFormat { Alignment = hAlign, LineAlignment = vAlign })
                g.DrawString(text, f, b, bounds, sf);
        }
    }

    [Serializable]
    public class ControlNode : BoxNode
    {
        [NonSerialized] private System.Windows.Forms.Control control;
        public ControlNode(System.Windows.Forms.Control control, RectangleF bounds) : base(bounds) { this.control = control; }
        public ActivateStyle ActivateStyle { get; set; }
        public System.Windows.Forms.Control Control { get { return control; } }

        protected internal override void Draw(Graphics g)
        {
            if (control == null) return;
            using (Bitmap bmp = new Bitmap(Math.Max(1, (int)bounds.Width), Math.Max(1, (int)bounds.Height)))
            {
                control.Size = bmp.Size;
                control.DrawToBitmap(bmp, new System.Drawing.Rectangle(Point.Empty, bmp.Size));
                g.DrawImage(bmp, bounds);
            }
        }
    }

    [Serializable]
    public class Line : Node
    {
        private readonly EndPoint head = new EndPoint(), tail = new EndPoint();

        public Line(PointF tailPoint, PointF headPoint)
        {
            tail.location = tailPoint;
            head.location = headPoint;
            Attach();
        }

        public EndPoint HeadEndPoint { get { return head; } }
        public EndPoint TailEndPoint { get { return tail; } }

        internal override void Attach() { base.Attach(); head.Owner = this; tail.Owner = this; }

        public override RectangleF BoundingRectangle
        {
            get
            {
                float x = Math.Min(head.location.X, tail.location.X), y = Math.Min(head.location.Y, tail.location.Y);
                return new RectangleF(x, y, Math.Abs(head.location.X - tail.location.X), Math.Abs(head.location.Y - tail.location.Y));
            }
        }
        protected internal override void Translate(float dx, float dy)
        {
            head.location = new PointF(head.location.X + dx, head.location.Y + dy);
            tail.location = new PointF(tail.location.X + dx, tail.location.Y + dy);
        }
        protected internal override void Resize(SizeF size)
        {
            RectangleF r = BoundingRectangle;
            float sx = r.Width == 0 ? 1 : size.Width / r.Width, sy = r.Height == 0 ? 1 : size.Height / r.Height;
            head.location = new PointF(r.X + (head.location.X - r.X) * sx, r.Y + (head.location.Y - r.Y) * sy);
            tail.location = new PointF(r.X + (tail.location.X - r.X) * sx, r.Y + (tail.location.Y - r.Y) * sy);
        }
        protected internal override void Draw(Graphics g)
        {
            if (LineStyle.LineColor.A == 0) return;
            using (Pen p = LineStyle.CreatePen()) g.DrawLine(p, tail.location, head.location);
        }
    }

    [Serializable]
    public class PolylineNode : Node
    {
        private PointF[] points;
        public PolylineNode(PointF[] points) { this.points = (PointF[])points.Clone(); }

        public override RectangleF BoundingRectangle
        {
            get
            {
                if (points.Length == 0) return RectangleF.Empty;
                float x0 = float.MaxValue, y0 = float.MaxValue, x1 = float.MinValue, y1 = float.MinValue;
                foreach (PointF p in points) { x0 = Math.Min(x0, p.X); y0 = Math.Min(y0, p.Y); x1 = Math.Max(x1, p.X); y1 = Math.Max(y1, p.Y); }
                return RectangleF.FromLTRB(x0, y0, x1, y1);
            }
        }
        protected internal override void Translate(float dx, float dy)
        {
            for (int i = 0; i < points.Length; i++) points[i] = new PointF(points[i].X + dx, points[i].Y + dy);
        }
        protected internal override void Resize(SizeF size) { }
        protected internal override void Draw(Graphics g)
        {
            if (points.Length < 2 || LineStyle.LineColor.A == 0) return;
            using (Pen p = LineStyle.CreatePen()) g.DrawLines(p, points);
        }
    }

    /// <summary>A group of nodes; its children keep their coordinates relative to the group's origin.</summary>
    [Serializable]
    public class Group : Node
    {
        private readonly List<Node> children = new List<Node>();
        private PointF origin;
        private bool canUngroup = true;

        public int ChildCount { get { return children.Count; } }
        public bool CanUngroup { get { return canUngroup; } set { canUngroup = value; } }
        public Node GetChild(int index) { return children[index]; }

        public void AppendChild(Node child)
        {
            child.ParentNode = this;
            children.Add(child);
            Record(() => { children.Remove(child); child.ParentNode = null; }, () => { child.ParentNode = this; children.Add(child); }, "Append Child");
        }

        private RectangleF LocalBounds
        {
            get
            {
                if (children.Count == 0) return RectangleF.Empty;
                RectangleF r = children[0].BoundingRectangle;
                for (int i = 1; i < children.Count; i++) r = RectangleF.Union(r, children[i].BoundingRectangle);
                return r;
            }
        }

        public override RectangleF BoundingRectangle
        {
            get { RectangleF r = LocalBounds; r.Offset(origin); return r; }
        }

        /// <summary>Turns a point of the group's own coordinates into the coordinates the group lives in.</summary>
        public PointF ConvertToModelCoordinates(PointF pt)
        {
            PointF p = new PointF(pt.X + origin.X, pt.Y + origin.Y);
            for (Group g = ParentNode as Group; g != null; g = g.ParentNode as Group) p = new PointF(p.X + g.origin.X, p.Y + g.origin.Y);
            return p;
        }

        protected internal override void Translate(float dx, float dy) { origin = new PointF(origin.X + dx, origin.Y + dy); }
        protected internal override void Resize(SizeF size) { }

        internal override void Attach()
        {
            base.Attach();
            foreach (Node n in children) { n.ParentNode = this; n.Attach(); }
        }

        protected internal override void Draw(Graphics g)
        {
            if (!Visible) return;
            GraphicsState st = g.Save();
            g.TranslateTransform(origin.X, origin.Y);
            foreach (Node n in children) if (n.Visible) n.Draw(g);
            g.Restore(st);
        }
    }
}
