// Stand-in for MindFusion.Diagramming.DiagramLink (commercial, not served): a link between two anchor
// points of two nodes, routed as an orthogonal polyline and drawn with GDI+.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using MindFusion.Drawing;

namespace MindFusion.Diagramming
{
    public class PointCollection : List<PointF>
    {
        public PointCollection()
        {
        }

        public PointCollection(IEnumerable<PointF> points) : base(points)
        {
        }
    }

    public class DiagramLink : DiagramItem
    {
        private DiagramNode mOrigin;
        private DiagramNode mDestination;

        public DiagramLink(Diagram parent) : base(parent)
        {
            ControlPoints = new PointCollection();
            OriginAnchor = -1;
            DestinationAnchor = -1;
        }

        public DiagramLink(Diagram parent, DiagramNode origin, DiagramNode destination) : this(parent)
        {
            mOrigin = origin;
            mDestination = destination;
        }

        /// <summary>
        /// A copy of a link's look and anchors between other end nodes.
        /// </summary>
        public DiagramLink(DiagramLink prototype, DiagramNode origin, DiagramNode destination) : this(prototype.Parent, origin, destination)
        {
            OriginAnchor = prototype.OriginAnchor;
            DestinationAnchor = prototype.DestinationAnchor;
            Pen = prototype.Pen;
            Brush = prototype.Brush;
            Text = prototype.Text;
            ControlPoints = new PointCollection(prototype.ControlPoints);
        }

        public DiagramNode Origin
        {
            get { return mOrigin; }
            set { mOrigin = value; }
        }

        public DiagramNode Destination
        {
            get { return mDestination; }
            set { mDestination = value; }
        }

        public int OriginAnchor { get; set; }

        public int DestinationAnchor { get; set; }

        /// <summary>The anchor point index at the origin end.</summary>
        public int OriginIndex
        {
            get { return OriginAnchor; }
        }

        /// <summary>The anchor point index at the destination end.</summary>
        public int DestinationIndex
        {
            get { return DestinationAnchor; }
        }

        public PointCollection ControlPoints { get; set; }

        public override RectangleF GetBounds()
        {
            if (ControlPoints.Count == 0)
            {
                return RectangleF.Empty;
            }
            float left = float.MaxValue, top = float.MaxValue, right = float.MinValue, bottom = float.MinValue;
            foreach (PointF p in ControlPoints)
            {
                left = Math.Min(left, p.X);
                top = Math.Min(top, p.Y);
                right = Math.Max(right, p.X);
                bottom = Math.Max(bottom, p.Y);
            }
            return RectangleF.FromLTRB(left, top, right, bottom);
        }

        /// <summary>
        /// Lays the link out from its origin anchor to its destination anchor: straight when both are
        /// level, otherwise with a vertical segment half way (start, two bends, end).
        /// </summary>
        public void Route()
        {
            if (mOrigin == null || mDestination == null)
            {
                return;
            }
            PointF start = mOrigin.GetAnchorPosition(OriginAnchor);
            PointF end = mDestination.GetAnchorPosition(DestinationAnchor);
            PointCollection points = new PointCollection();
            points.Add(start);
            if (Math.Abs(start.Y - end.Y) > 0.01f)
            {
                float middle = (start.X + end.X) / 2;
                points.Add(new PointF(middle, start.Y));
                points.Add(new PointF(middle, end.Y));
            }
            points.Add(end);
            ControlPoints = points;
        }

        /// <summary>
        /// Keeps the inner control points and moves the ends onto the current anchor positions.
        /// </summary>
        public void UpdateFromPoints()
        {
            if (ControlPoints.Count < 2 || mOrigin == null || mDestination == null)
            {
                Route();
                return;
            }
            ControlPoints[0] = mOrigin.GetAnchorPosition(OriginAnchor);
            ControlPoints[ControlPoints.Count - 1] = mDestination.GetAnchorPosition(DestinationAnchor);
        }

        public override void Move(double x, double y)
        {
            RectangleF bounds = GetBounds();
            float dx = (float)x - bounds.X;
            float dy = (float)y - bounds.Y;
            for (int i = 0; i < ControlPoints.Count; i++)
            {
                ControlPoints[i] = new PointF(ControlPoints[i].X + dx, ControlPoints[i].Y + dy);
            }
        }

        public bool HitTest(PointF point, float tolerance)
        {
            for (int i = 0; i + 1 < ControlPoints.Count; i++)
            {
                RectangleF segment = RectangleF.FromLTRB(
                    Math.Min(ControlPoints[i].X, ControlPoints[i + 1].X) - tolerance,
                    Math.Min(ControlPoints[i].Y, ControlPoints[i + 1].Y) - tolerance,
                    Math.Max(ControlPoints[i].X, ControlPoints[i + 1].X) + tolerance,
                    Math.Max(ControlPoints[i].Y, ControlPoints[i + 1].Y) + tolerance);
                if (segment.Contains(point))
                {
                    return true;
                }
            }
            return false;
        }

        internal void Detach()
        {
            mOrigin = null;
            mDestination = null;
        }

        public override void Draw(IGraphics graphics, RenderOptions options)
        {
            if (ControlPoints.Count < 2)
            {
                Route();
            }
            if (ControlPoints.Count < 2)
            {
                return;
            }
            using (System.Drawing.Pen pen = CreateGdiPen(Color.Black))
            {
                graphics.Graphics.DrawLines(pen, ControlPoints.ToArray());
            }
        }

        protected override void SaveTo(BinaryWriter writer, PersistContext context)
        {
            base.SaveTo(writer, context);
            writer.Write(OriginAnchor);
            writer.Write(DestinationAnchor);
            writer.Write(ControlPoints.Count);
            foreach (PointF p in ControlPoints)
            {
                writer.Write(p.X);
                writer.Write(p.Y);
            }
        }

        protected override void LoadFrom(BinaryReader reader, PersistContext context)
        {
            base.LoadFrom(reader, context);
            OriginAnchor = reader.ReadInt32();
            DestinationAnchor = reader.ReadInt32();
            int count = reader.ReadInt32();
            ControlPoints = new PointCollection();
            for (int i = 0; i < count; i++)
            {
                ControlPoints.Add(new PointF(reader.ReadSingle(), reader.ReadSingle()));
            }
        }
    }
}
