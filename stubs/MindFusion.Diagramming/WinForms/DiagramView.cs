// Stand-in for MindFusion.Diagramming.WinForms.DiagramView (commercial, not served): a real Windows Forms
// control that paints its diagram with GDI+, selects and double-clicks items, draws links between anchor
// points by dragging, moves nodes, deletes the selection with the Delete key and zooms.
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace MindFusion.Diagramming.WinForms
{
    public class DiagramView : ScrollableControl
    {
        private Diagram mDiagram;
        private DiagramNode mDragNode;
        private PointF mDragOffset;
        private DiagramNode mLinkOrigin;
        private int mLinkOriginAnchor = -1;
        private float mZoomFactor = 100;

        public DiagramView()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint | ControlStyles.ResizeRedraw, true);
            AutoScroll = true;
            Diagram = new Diagram();
        }

        public Diagram Diagram
        {
            get { return mDiagram; }
            set
            {
                if (mDiagram != null)
                {
                    mDiagram.Repaint -= OnDiagramRepaint;
                }
                mDiagram = value;
                if (mDiagram != null)
                {
                    mDiagram.Repaint += OnDiagramRepaint;
                }
                OnDiagramRepaint(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// The scale the diagram is shown at, in percent (100 is one diagram unit per pixel).
        /// </summary>
        public float ZoomFactor
        {
            get { return mZoomFactor; }
            set
            {
                mZoomFactor = Math.Max(1, value);
                OnDiagramRepaint(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Sets the zoom so that the whole diagram fits the visible area.
        /// </summary>
        public void ZoomToFit()
        {
            RectangleF bounds = mDiagram.Bounds;
            ZoomFactor = 100 * Math.Min(ClientSize.Width / (bounds.Right + 10), ClientSize.Height / (bounds.Bottom + 10));
        }

        public void SaveToStream(Stream stream, bool saveOnlyDiagram)
        {
            mDiagram.SaveToStream(stream);
        }

        public void LoadFromStream(Stream stream)
        {
            mDiagram.LoadFromStream(stream);
        }

        private void OnDiagramRepaint(object sender, EventArgs e)
        {
            if (mDiagram != null)
            {
                RectangleF bounds = mDiagram.Bounds;
                float scale = mZoomFactor / 100;
                AutoScrollMinSize = new Size((int)Math.Ceiling((bounds.Right + 10) * scale), (int)Math.Ceiling((bounds.Bottom + 10) * scale));
            }
            Invalidate();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (mDiagram == null)
            {
                return;
            }
            float scale = mZoomFactor / 100;
            e.Graphics.TranslateTransform(AutoScrollPosition.X, AutoScrollPosition.Y);
            e.Graphics.ScaleTransform(scale, scale);
            mDiagram.Draw(e.Graphics, new RectangleF(-AutoScrollPosition.X / scale, -AutoScrollPosition.Y / scale, ClientSize.Width / scale, ClientSize.Height / scale));
            foreach (DiagramItem item in mDiagram.Selection.Items)
            {
                RectangleF r = item.GetBounds();
                using (Pen pen = new Pen(SystemColors.Highlight) { DashStyle = System.Drawing.Drawing2D.DashStyle.Dot })
                {
                    e.Graphics.DrawRectangle(pen, r.X - 1, r.Y - 1, r.Width + 2, r.Height + 2);
                }
            }
        }

        public PointF ClientToDoc(Point point)
        {
            float scale = mZoomFactor / 100;
            return new PointF((point.X - AutoScrollPosition.X) / scale, (point.Y - AutoScrollPosition.Y) / scale);
        }

        private int GetAnchorAt(DiagramNode node, PointF point)
        {
            if (node.AnchorPattern == null)
            {
                return -1;
            }
            for (int i = 0; i < node.AnchorPattern.Points.Count; i++)
            {
                PointF anchor = node.GetAnchorPosition(i);
                if (Math.Abs(anchor.X - point.X) <= 4 && Math.Abs(anchor.Y - point.Y) <= 4)
                {
                    return i;
                }
            }
            return -1;
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (mDiagram == null || e.Button != MouseButtons.Left)
            {
                return;
            }
            Focus();
            PointF point = ClientToDoc(e.Location);
            DiagramNode node = mDiagram.GetNodeAt(point);
            mDiagram.Selection.Clear();
            if (node != null)
            {
                int anchor = GetAnchorAt(node, point);
                if (anchor >= 0 && node.AnchorPattern.Points[anchor].AllowOutgoing && node.AllowOutgoingLinks)
                {
                    mLinkOrigin = node;
                    mLinkOriginAnchor = anchor;
                    return;
                }
                mDiagram.ActiveItem = node;
                mDiagram.Selection.AddItem(node);
                if ((node.EnabledHandles & AdjustmentHandles.Move) != 0)
                {
                    mDragNode = node;
                    mDragOffset = new PointF(point.X - node.Bounds.X, point.Y - node.Bounds.Y);
                }
                return;
            }
            DiagramLink link = mDiagram.GetLinkAt(point, 3);
            if (link != null)
            {
                mDiagram.ActiveItem = link;
                mDiagram.Selection.AddItem(link);
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (mDragNode != null)
            {
                PointF point = ClientToDoc(e.Location);
                mDragNode.Move(point.X - mDragOffset.X, point.Y - mDragOffset.Y);
                mDiagram.Invalidate();
            }
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            mDragNode = null;
            if (mLinkOrigin != null)
            {
                PointF point = ClientToDoc(e.Location);
                DiagramNode target = mDiagram.GetNodeAt(point);
                int anchor = target != null ? GetAnchorAt(target, point) : -1;
                if (target != null && target != mLinkOrigin && anchor >= 0 && target.AllowIncomingLinks && target.AnchorPattern.Points[anchor].AllowIncoming)
                {
                    mDiagram.CreateLink(mLinkOrigin, mLinkOriginAnchor, target, anchor);
                }
                mLinkOrigin = null;
                mLinkOriginAnchor = -1;
            }
        }

        protected override void OnMouseDoubleClick(MouseEventArgs e)
        {
            base.OnMouseDoubleClick(e);
            if (mDiagram == null)
            {
                return;
            }
            PointF point = ClientToDoc(e.Location);
            DiagramNode node = mDiagram.GetNodeAt(point);
            if (node != null)
            {
                mDiagram.RaiseNodeDoubleClicked(node);
                return;
            }
            DiagramLink link = mDiagram.GetLinkAt(point, 3);
            if (link != null)
            {
                mDiagram.RaiseLinkDoubleClicked(link);
            }
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (mDiagram != null && e.KeyCode == Keys.Delete)
            {
                foreach (DiagramItem item in mDiagram.Selection.Items.ToList())
                {
                    if (item is DiagramNode node)
                    {
                        mDiagram.DeleteNode(node);
                    }
                    else if (item is DiagramLink link)
                    {
                        mDiagram.DeleteLink(link);
                    }
                }
            }
        }
    }
}
